' Queries productos_demanda_no_satisfecha, whose rows link a client, a product and a date, joined
' to clientes, productos, marcas and rubros. It returns the result as a DataSet with caption
' aliases, newest date first. Each method opens a fresh connection on the shared
' mdlClasesSistema.conPostgreSQL, runs one query and closes it, and MaximoValor reads its result
' from that object after closing.
Imports ClasesConexionGestionIntegral
Public Class clsProductos_Demanda_No_Satisfecha

#Region "Declaraciones"
    Dim query As String
#End Region

#Region "Constructor"
    Public Sub New()
    End Sub
#End Region

#Region "Operaciones"
    ''' <summary>
    ''' Returns the highest id as text. The alias idPCPP is the same one the supplier cost class
    ''' uses, double-quoted to keep its case.
    ''' </summary>
    Public Function MaximoValor() As String
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT MAX(id_producto_demanda_no_satisfecha) AS ""idPCPP"" FROM productos_demanda_no_satisfecha"
        mdlClasesSistema.conPostgreSQL.consultas(query)
        mdlClasesSistema.conPostgreSQL.closeConection()

        MaximoValor = mdlClasesSistema.conPostgreSQL.getCampo("idPCPP")
    End Function

    ''' <summary>
    ''' Every id filter treats 0 as "no filter", and the Stock column is the constant 0.0 on every
    ''' row.
    ''' </summary>
    Public Function getProductos_DataSet(Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal IDCliente As Long = 0, Optional ByVal IDProducto As Long = 0, Optional ByVal idRubro As Long = 0, Optional ByVal idMarca As Long = 0, Optional ByVal strFiltro As String = "") As DataSet
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT pdns.id_producto_demanda_no_satisfecha AS ""ID"", "
        query += "p.id_producto AS ""IDProducto"", "
        query += "pdns.fec_producto_demanda_no_satisfecha AS ""Fecha"", "
        query += "c.raz_soc_cliente AS ""Cliente"", "
        query += "0.0 AS ""Stock"", "
        query += "p.cod_producto AS ""Código"", "
        query += "p.des_producto AS ""Detalle"", "
        query += "pm.des_producto_marca AS ""Marca"", "
        query += "pr.des_producto_rubro AS ""Rubro"" "
        query += "FROM productos_demanda_no_satisfecha pdns, "
        query += "clientes c, "
        query += "productos p, "
        query += "productos_marcas AS pm, "
        query += "productos_rubros AS pr "
        query += "WHERE pdns.fk_id_producto = p.id_producto "
        query += "AND pdns.fk_id_cliente = c.id_cliente "
        query += "AND p.fk_id_producto_rubro = pr.id_producto_rubro "
        query += "AND p.fk_id_producto_marca = pm.id_producto_marca "
        If IDProducto <> 0 Then
            query += "AND pdns.fk_id_producto = " & IDProducto & " "
        End If
        If IDCliente <> 0 Then
            query += "AND pdns.fk_id_cliente = " & IDCliente & " "
        End If
        If idRubro <> 0 Then
            query += "AND p.fk_id_producto_rubro = " & idRubro & " "
        End If
        If idMarca <> 0 Then
            query += "AND p.fk_id_producto_marca = " & idMarca & " "
        End If
        If strFiltro <> "" Then
            ' The text filter doubles single quotes and wraps the text in percent signs. ILIKE
            ' then finds it anywhere in the product description, product code or client name,
            ' ignoring case.
            strFiltro = "%" & Replace(strFiltro, "'", "''") & "%"
            query += "AND ((p.des_producto ILIKE '" & strFiltro & "') "
            query += "OR (p.cod_producto ILIKE '" & strFiltro & "') "
            query += "OR (c.raz_soc_cliente ILIKE '" & strFiltro & "')) "
        End If

        ' Both dates are needed for the range, which runs inclusively from midnight of fechaDesde
        ' to 23:59:59 of fechaHasta. CDate throws on text it cannot parse, and with no Try here
        ' the exception leaves the method directly.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"

            query += "AND (pdns.fec_producto_demanda_no_satisfecha BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If
        query += "ORDER BY pdns.fec_producto_demanda_no_satisfecha DESC"

        Dim dtsDataSet As DataSet = mdlClasesSistema.conPostgreSQL.consultas_DataSet(query)
        mdlClasesSistema.conPostgreSQL.closeConection()

        Return dtsDataSet
    End Function

#End Region

End Class
