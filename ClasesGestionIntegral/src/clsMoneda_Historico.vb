' Reads and writes rows of the monedas_historicos table, where each row records a currency
' description with an amount, a price amount, a timestamp and a default flag. Callers fill the
' fields through the set methods and then call guardarMonedaHistorico to insert them.
' getMonedaHistorico loads one row back into the same fields for the get methods. Every database
' method assigns a new clsConectarPostgreSQL to conPostgreSQL, a variable declared outside this
' class, opens it, runs one SQL text built by concatenation, and closes it. MensajedeError is set
' only by the duplicate check, and the caller reads or clears it.
Imports System.Math
Imports ClasesConexionGestionIntegral


Public Class clsMoneda_Historico
    Dim util As New clsUtilidades
    Private MensajedeError As String
    Dim query As String

    ''' <summary>
    ''' All values are kept as text and converted only while the SQL is built, so a bad value
    ''' surfaces as a conversion exception inside the save method.
    ''' </summary>
    Dim v_id_moneda_historico As String
    Dim v_des_moneda As String
    Dim v_imp_moneda As String
    Dim v_es_predeterminada As String
    Dim v_imp_moneda_precio As String
    Dim v_cod_moneda As String
    Dim v_fec_moneda_historico As String
    Dim v_fk_id_moneda As String
    Dim v_fk_id_operario As String

    ''' <summary>
    ''' Resets every field to empty text. Until the ids and amounts are set again,
    ''' guardarMonedaHistorico throws, because CLng and CDbl cannot convert empty text.
    ''' </summary>
    Public Sub nuevaMonedaHistorico()
        v_id_moneda_historico = ""
        v_des_moneda = ""
        v_imp_moneda = ""
        v_es_predeterminada = ""
        v_imp_moneda_precio = ""
        v_cod_moneda = ""
        v_fec_moneda_historico = ""
        v_fk_id_moneda = ""
        v_fk_id_operario = ""
    End Sub

    ''' <summary>
    ''' Inserts the staged values as a new row and returns whatever conPostgreSQL.insercion reports.
    ''' Both foreign keys and both amounts must hold numeric text, and the date should have come
    ''' through setfec_moneda_historico.
    ''' </summary>
    Public Function guardarMonedaHistorico() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL

        query = "INSERT INTO monedas_historicos "
        query = query & "(des_moneda, "
        query = query & "fk_id_moneda, "
        query = query & "fk_id_operario, "
        query = query & "imp_moneda, "
        query = query & "imp_moneda_precio, "
        query = query & "fec_moneda_historico, "
        query = query & "es_predeterminada) "


        ' Single quotes in the description are doubled so the text stays one SQL literal: a'b is
        ' written as 'a''b'.
        query = query & "VALUES ('" & Replace(v_des_moneda, "'", "''") & "', "
        query = query & CLng(v_fk_id_moneda) & ", "
        query = query & CLng(v_fk_id_operario) & ", "
        ' Formatting with the invariant culture always uses a dot as the decimal separator. Under
        ' a comma-decimal culture the input "1,5" becomes 1.5 in SQL instead of 1,5, which would
        ' read as two separate values.
        query = query & CDbl(v_imp_moneda).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & CDbl(v_imp_moneda_precio).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        ' The date is inserted as already formatted by the setter, so it is not converted again
        ' here.
        query = query & "'" & v_fec_moneda_historico & "', "
        query = query & "'" & Replace(v_es_predeterminada, "'", "''") & "') "

        Dim rtdo As Boolean
        conPostgreSQL.openConection("")
        rtdo = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()

        Return rtdo
    End Function


    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setdes_moneda(des_moneda As String)
        v_des_moneda = des_moneda
    End Sub
    Public Sub setimp_moneda(imp_moneda As String)
        v_imp_moneda = imp_moneda
    End Sub
    Public Sub setimp_moneda_precio(imp_moneda_precio As String)
        v_imp_moneda_precio = imp_moneda_precio
    End Sub
    Public Sub setes_predeterminada(es_predeterminada As String)
        v_es_predeterminada = es_predeterminada
    End Sub
    Public Sub setfec_moneda_historico(fec_moneda_historico As String)
        ' Converts any text that CDate accepts into the fixed yyyy-MM-dd HH:mm:ss shape, so the
        ' SQL literal does not depend on the current culture. Text that cannot be parsed throws
        ' here rather than at save time.
        v_fec_moneda_historico = Format(CDate(fec_moneda_historico), "yyyy-MM-dd HH:mm:ss")
    End Sub
    Public Sub setfk_id_moneda(fk_id_moneda As String)
        v_fk_id_moneda = fk_id_moneda
    End Sub
    Public Sub setfk_id_operario(fk_id_operario As String)
        v_fk_id_operario = fk_id_operario
    End Sub

    Public Function getid_moneda_historico() As String
        Return v_id_moneda_historico
    End Function
    Public Function getdes_moneda() As String
        Return v_des_moneda
    End Function
    Public Function getes_predeterminada() As String
        Return v_es_predeterminada
    End Function
    Public Function getimp_moneda() As String
        Return v_imp_moneda
    End Function
    Public Function getimp_moneda_precio() As String
        Return v_imp_moneda_precio
    End Function

    ''' <summary>
    ''' Only id, description, both amounts and the default flag are selected. The date and the
    ''' foreign-key fields keep whatever values they held before this call.
    ''' </summary>
    Public Sub getMonedaHistorico(idMonedaHistorico As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT m.id_moneda_historico, "
        query = query & "m.des_moneda, "
        query = query & "m.imp_moneda, "
        query = query & "m.imp_moneda_precio, "
        query = query & "m.es_predeterminada "
        query = query & "FROM monedas_historicos AS m "
        query = query & "WHERE m.id_moneda_historico = " & idMonedaHistorico & " "
        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        ' These values are read from conPostgreSQL after closeConection has already run.
        v_id_moneda_historico = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_moneda_historico"))
        v_des_moneda = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_moneda"))
        v_es_predeterminada = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_predeterminada"))
        v_imp_moneda = util.obtenerValorNoNulo(conPostgreSQL.getCampo("imp_moneda"))
        v_imp_moneda_precio = util.obtenerValorNoNulo(conPostgreSQL.getCampo("imp_moneda_precio"))
    End Sub

    ''' <summary>
    ''' Returns imp_moneda from the newest row with this description, optionally limited to rows at
    ''' or before a cutoff. With rows for 100 (older) and 120 (newer), no cutoff gives 120, a cutoff
    ''' between them gives 100, and no matching row gives 1.
    ''' </summary>
    Public Function getImporteMonedaHistorico(strDesMonedaHistorico As String, Optional strFechaHasta As String = "") As Double
        conPostgreSQL = New clsConectarPostgreSQL

        query = "SELECT imp_moneda "
        query = query & "FROM monedas_historicos "
        query = query & "WHERE des_moneda = '" & Replace(strDesMonedaHistorico, "'", "''") & "' "
        If strFechaHasta <> "" Then
            ' The cutoff is normalized to the same shape the setter uses before it is compared
            ' with fec_moneda_historico.
            strFechaHasta = Format(CDate(strFechaHasta), "yyyy-MM-dd HH:mm:ss")
            query = query & "AND (fec_moneda_historico <= '" & strFechaHasta & "') "
        End If
        query = query & "ORDER BY fec_moneda_historico DESC "
        query = query & "LIMIT 1 "
        conPostgreSQL.openConection("")
        conPostgreSQL.consultas(query)

        Dim importe As Double
        ' When no row matches, the method falls back to 1 instead of 0.
        If conPostgreSQL.estaVacio Then
            importe = 1
        Else
            importe = Me.util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_moneda"))
        End If

        conPostgreSQL.closeConection()

        Return importe
    End Function

    ''' <summary>
    ''' Returns true when a different row already uses this description, and stores a message in
    ''' MensajedeError. Excluding the record's own id lets a record keep its current name while it
    ''' is updated.
    ''' </summary>
    Public Function esMonedaHistoricoRepetidaActualizar(des_moneda As String, id_moneda_historico As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM monedas_historicos "
        query = query & "WHERE (des_moneda = '" & Replace(des_moneda, "'", "''") & "')"
        query = query & "AND (id_moneda_historico <> " & id_moneda_historico & ") "

        conPostgreSQL.consultas(query)
        Dim bol As Boolean
        If conPostgreSQL.estaVacio Then
            bol = False
        Else
            MensajedeError = "Ya hay una MonedaHistorico cargada con ese nombre !!"
            bol = True
        End If

        conPostgreSQL.closeConection()
        Return bol
    End Function


    ''' <summary>
    ''' Deletes the row with this id and returns conPostgreSQL.eliminacion's result.
    ''' </summary>
    Public Function eliminarMonedaHistorico(idMonedaHistorico As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM monedas_historicos "
        query = query & "WHERE (id_moneda_historico = " & idMonedaHistorico & ")"
        Dim rtdo As Boolean
        rtdo = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
        Return rtdo
    End Function

    ''' <summary>
    ''' Returns the id of a row flagged es_predeterminada, or 0 when none is flagged. The text from
    ''' obtenerValorNoNulo is converted implicitly into the Long.
    ''' </summary>
    Public Function getIDMonedaHistoricoPredeterminada() As Long
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM monedas_historicos "
        query = query & "WHERE (es_predeterminada = True)"

        conPostgreSQL.consultas(query)
        Dim ID As Long
        If conPostgreSQL.estaVacio Then
            ID = 0
        Else
            ID = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_moneda_historico"))
        End If

        conPostgreSQL.closeConection()
        Return ID
    End Function

End Class
