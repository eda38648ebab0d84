' Reads VAT rate rows from the Alicuotas_IVA table through the shared conPostgreSQL connection
' object, which every query method here replaces with a new instance, opens and closes again.
' clsAlicuotas_IVA returns whole lists as a DataSet, optionally filtered by the compras and ventas
' flags, and its cursor methods delegate to whatever result conPostgreSQL holds at that moment.
' clsAlicuota_IVA loads a single rate, by id or by amount, into string fields read back through
' its getters, falling back to fixed defaults when nothing matches.
Imports ClasesConexionGestionIntegral
Public Class clsAlicuotas_IVA
    Private query As String

    ''' <summary>
    ''' Each filter argument is either empty, meaning no filter, or a string CBool can convert, such
    ''' as "true" or "0"; any other text raises InvalidCastException before the query runs.
    ''' </summary>
    Public Function getAlicuotas_IVA(Optional ByVal esBoolVentas As String = "", Optional ByVal esBoolCompras As String = "") As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT ai.id_alicuota_iva AS ""ID"", "
        query = query & "ai.des_alicuota_iva AS ""Descripción"", "
        query = query & "ai.cod_alicuota_iva AS ""Código"", "
        query = query & "ai.imp_alicuota_iva AS ""Importe"" "
        query = query & "FROM Alicuotas_IVA AS ai "
        ' The always-true condition lets each optional filter be appended with a leading AND
        ' whatever the other filter did; with both arguments empty every row is returned.
        query = query & "WHERE 1=1 "

        If esBoolCompras <> "" Then
            ' The Boolean is concatenated as True or False, so esBoolCompras "1" yields AND
            ' ai.compras = True.
            query = query & "AND ai.compras = " & CBool(esBoolCompras) & " "
        End If
        If esBoolVentas <> "" Then
            query = query & "AND ai.ventas = " & CBool(esBoolVentas) & " "
        End If
        Dim dsAlicuotas_IVA As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return dsAlicuotas_IVA

    End Function

    ''' <summary>
    ''' These cursor helpers act on conPostgreSQL as left by the last code that assigned it, not on
    ''' the DataSet returned by getAlicuotas_IVA.
    ''' </summary>
    Function siguiente() As Boolean
        Return conPostgreSQL.Siguiente
    End Function
    Function estaVacio() As Boolean
        Return conPostgreSQL.estaVacio
    End Function
    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub
    Function CantidadRegistros() As Long
        Return conPostgreSQL.TotalFilas
    End Function

End Class

Public Class clsAlicuota_IVA
    Private util As New clsUtilidades
    Private query As String

    Private v_id_alicuota_iva As String
    Private v_des_alicuota_iva As String
    Private v_cod_alicuota_iva As String
    Private v_imp_alicuota_iva As String

    Public Sub getAlicuotaIVA(ByVal idAlicuotaIVA As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT ai.id_alicuota_iva, "
        query = query & "ai.des_alicuota_iva, "
        query = query & "ai.cod_alicuota_iva, "
        query = query & "ai.imp_alicuota_iva "
        query = query & "FROM Alicuotas_IVA AS ai "
        query = query & "WHERE ai.id_alicuota_iva = " & idAlicuotaIVA & " "
        conPostgreSQL.consultas(query)

        ' When no row has that id the fields get the fixed defaults below instead of keeping an
        ' earlier load, so the getters alone never show that the id was missing.
        If Not conPostgreSQL.estaVacio Then
            v_id_alicuota_iva = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_alicuota_iva"))
            v_des_alicuota_iva = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_alicuota_iva"))
            v_cod_alicuota_iva = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cod_alicuota_iva"))
            v_imp_alicuota_iva = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_alicuota_iva"))
        Else
            '   No existe, por defecto
            v_id_alicuota_iva = "1"
            v_des_alicuota_iva = "21 %"
            v_cod_alicuota_iva = "5"
            v_imp_alicuota_iva = "21"

        End If
        conPostgreSQL.closeConection()

    End Sub

    Public Function existeAlicuotaIVA_x_Importe(ByVal dblImporte As Double) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT ai.id_alicuota_iva, "
        query = query & "ai.des_alicuota_iva, "
        query = query & "ai.cod_alicuota_iva, "
        query = query & "ai.imp_alicuota_iva "
        query = query & "FROM Alicuotas_IVA AS ai "
        ' InvariantCulture keeps a period as decimal separator, so 10.5 is written 10.5 in the SQL
        ' even under a locale that would print 10,5.
        query = query & "WHERE ai.imp_alicuota_iva = " & dblImporte.ToString(System.Globalization.CultureInfo.InvariantCulture) & " "
        conPostgreSQL.consultas(query)

        If Not conPostgreSQL.estaVacio Then
            existeAlicuotaIVA_x_Importe = True
            v_id_alicuota_iva = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_alicuota_iva"))
            v_des_alicuota_iva = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_alicuota_iva"))
            v_cod_alicuota_iva = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cod_alicuota_iva"))
            v_imp_alicuota_iva = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_alicuota_iva"))
        Else
            '   No existe, por defecto
            existeAlicuotaIVA_x_Importe = False
            ' A False result still loads the default rate, so getters called afterwards describe
            ' that default and not dblImporte.
            v_id_alicuota_iva = "1"
            v_des_alicuota_iva = "21 %"
            v_cod_alicuota_iva = "5"
            v_imp_alicuota_iva = "21"
        End If
        conPostgreSQL.closeConection()

    End Function

    Public Function getid_alicuota_iva() As String
        Return v_id_alicuota_iva
    End Function
    Public Function getdes_alicuota_iva() As String
        Return v_des_alicuota_iva
    End Function
    Public Function getcod_alicuota_iva() As String
        Return v_cod_alicuota_iva
    End Function
    Public Function getimp_alicuota_iva() As String
        Return v_imp_alicuota_iva
    End Function
End Class
