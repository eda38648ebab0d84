' Reads and writes rows of the cierres_mensuales_contables table, one monthly accounting close per
' row. Callers fill the fields through the setters, or through getCierreMensualContable, and then
' persist, check or delete a row. Each database method opens a fresh conPostgreSQL, builds SQL by
' concatenating field values, runs it and closes the connection. All values are held as strings
' and are converted to numbers only while the INSERT is being built.
Imports ClasesConexionGestionIntegral.clsConectarPostgreSQL

Public Class clsCierreMensualContable

#Region "Variables"
    Private util As New ClasesGestionIntegral.clsUtilidades
    Private MensajedeError As String

    Private query As String

    Private v_id_cierre_mensual_contable As String
    Private v_fec_cierre_mensual_contable As String
    Private v_mes_cierre_mensual_contable As String
    Private v_ano_cierre_mensual_contable As String
    Private v_fk_id_operario As String
    ''' <summary>
    ''' Filled only by getCierreMensualContable through the join with operarios.
    ''' nuevoCierreMensualContable does not reset it, so it keeps the last name that was loaded.
    ''' </summary>
    Private v_des_operario As String
#End Region

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Clears the fields to empty strings. Call the operator, month and year setters before
    ''' guardarCierreMensualContable, because CLng and CInt throw on an empty string.
    ''' </summary>
    Public Sub nuevoCierreMensualContable()
        v_id_cierre_mensual_contable = ""
        v_fk_id_operario = ""
        v_mes_cierre_mensual_contable = ""
        v_ano_cierre_mensual_contable = ""
        v_fec_cierre_mensual_contable = ""
    End Sub

    ''' <summary>
    ''' The INSERT leaves out id_cierre_mensual_contable, so the database assigns it and
    ''' v_id_cierre_mensual_contable stays unchanged. The result is whatever insercion reports.
    ''' </summary>
    Public Function guardarCierreMensualContable() As Boolean

        query = "INSERT INTO cierres_mensuales_contables "
        query &= "(fk_id_operario, "
        query &= "mes_cierre_mensual_contable, "
        query &= "ano_cierre_mensual_contable, "
        query &= "fec_cierre_mensual_contable) "
        ' The conversions run before any connection is opened, so non-numeric text throws with no
        ' database work done. For example, "7" is written as the bare literal 7.
        query &= "VALUES (" & CLng(v_fk_id_operario) & ", "
        query &= CInt(v_mes_cierre_mensual_contable) & ", "
        query &= CInt(v_ano_cierre_mensual_contable) & ", "
        ' The date is the only quoted value, and its text is already in the form produced by
        ' setfec_cierre_mensual_contable.
        query &= "'" & v_fec_cierre_mensual_contable & "') "

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Dim aux As Boolean = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return aux
    End Function

    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setfk_id_operario(ByVal fk_id_operario As String)
        v_fk_id_operario = fk_id_operario
    End Sub

    Public Sub setano_cierre_mensual_contable(ByVal ano_cierre_mensual_contable As String)
        v_ano_cierre_mensual_contable = ano_cierre_mensual_contable
    End Sub

    Public Sub setmes_cierre_mensual_contable(ByVal mes_cierre_mensual_contable As String)
        v_mes_cierre_mensual_contable = mes_cierre_mensual_contable
    End Sub

    Public Sub setfec_cierre_mensual_contable(ByVal fec_cierre_mensual_contable As String)
        ' CDate parses the text with the current culture and throws if it cannot. Format then
        ' rewrites it as yyyy-MM-dd HH:mm:ss, so the quoted SQL literal has a fixed field order
        ' whatever the input style.
        v_fec_cierre_mensual_contable = Format(CDate(fec_cierre_mensual_contable), "yyyy-MM-dd HH:mm:ss")
    End Sub

    Public Function getid_cierre_mensual_contable() As String
        Return v_id_cierre_mensual_contable
    End Function

    Public Function getfk_id_operario() As String
        Return v_fk_id_operario
    End Function

    Public Function getano_cierre_mensual_contable() As String
        Return v_ano_cierre_mensual_contable
    End Function

    Public Function getmes_cierre_mensual_contable() As String
        Return v_mes_cierre_mensual_contable
    End Function

    Public Function getfec_cierre_mensual_contable() As String
        Return v_fec_cierre_mensual_contable
    End Function

    Public Function getdes_operario() As String
        Return v_des_operario
    End Function

    ''' <summary>
    ''' Loads one close together with its operator's name. The WHERE clause joins on fk_id_operario,
    ''' so a close with no matching operarios row returns no row.
    ''' </summary>
    Public Sub getCierreMensualContable(ByVal idCierreMensualContable As Long)
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT cmc.id_cierre_mensual_contable, "
        query &= "cmc.fk_id_operario, "
        query &= "cmc.mes_cierre_mensual_contable, "
        query &= "cmc.ano_cierre_mensual_contable, "
        query &= "cmc.fec_cierre_mensual_contable, "
        query &= "o.des_operario "
        query &= "FROM cierres_mensuales_contables AS cmc, "
        query &= "operarios AS o "
        query &= "WHERE cmc.fk_id_operario = o.id_operario "
        query &= "AND cmc.id_cierre_mensual_contable = " & idCierreMensualContable & " "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        ' The fields are read after closeConection, relying on getCampo to return the result kept
        ' from consultas. Each value passes through obtenerValorNoNulo.
        v_id_cierre_mensual_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_cierre_mensual_contable"))
        v_fk_id_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_operario"))
        v_mes_cierre_mensual_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("mes_cierre_mensual_contable"))
        v_ano_cierre_mensual_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("ano_cierre_mensual_contable"))
        v_fec_cierre_mensual_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_cierre_mensual_contable"))
        v_des_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_operario"))
    End Sub

    ''' <summary>
    ''' Returns True when at least one row has the given month and year, which lets a caller detect
    ''' an existing close before inserting. For example, mes 3 and ano 2024 produce WHERE ... = 3
    ''' AND ... = 2024.
    ''' </summary>
    Public Function existeCierreMensualContable(ByVal mes As Integer, ByVal ano As Integer) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM cierres_mensuales_contables AS cm "
        query &= "WHERE cm.mes_cierre_mensual_contable = " & CStr(mes) & " "
        query &= "AND cm.ano_cierre_mensual_contable = " & CStr(ano) & " "

        conPostgreSQL.consultas(query)
        Dim aux As Boolean
        ' Emptiness is tested before the connection is closed.
        If conPostgreSQL.estaVacio() Then
            aux = False
        Else
            aux = True
        End If
        conPostgreSQL.closeConection()
        Return aux
    End Function

    ''' <summary>
    ''' Deletes by primary key and returns nothing, so an id with no row simply deletes nothing.
    ''' </summary>
    Public Sub eliminarCierreMensualContable(ByVal idCierreMensualContable As Long)
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query &= "FROM cierres_mensuales_contables "
        query &= "WHERE (id_cierre_mensual_contable = " & idCierreMensualContable & ")"

        conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Sub

End Class
