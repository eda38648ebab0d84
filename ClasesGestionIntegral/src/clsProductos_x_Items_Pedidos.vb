' Runs read queries on Productos_x_Items_Pedidos, which links products to order items, and joins
' it with orders, clients, brands and categories to build sales reports. Each query method
' replaces conPostgreSQL with a new clsConectarPostgreSQL, opens it, runs one statement and closes
' it; the two report methods close it in a Finally block. Queries run through consultas leave
' their result in conPostgreSQL, where siguiente, estaVacio, primero, CantidadRegistros and
' getid_producto_x_item_pedido read it. Any later query from this class or from clsPedido_Carrito
' replaces that result.
Imports System.Data
Imports ClasesConexionGestionIntegral

Public Class clsProductos_x_Items_Pedidos

    '-------------------------------------------
    '   PRIVATE ATRIBUTES
    '-------------------------------------------
    Dim query As String
    Dim util As New clsUtilidades


    '-------------------------------------------
    '   PUBLIC FUNCTIONS
    '-------------------------------------------
    Public Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT MAX(id_producto_x_item_pedido) AS id_producto_x_item_pedido FROM Productos_x_Items_Pedidos"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        Return conPostgreSQL.getCampo("id_producto_x_item_pedido")
    End Function

    ''' <summary>
    ''' The comma join with the WHERE condition works as an inner join, so links whose product row
    ''' is missing are left out.
    ''' </summary>
    Public Function getProductos_x_Items_Pedidos_DataSet() As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT pip.id_producto_x_item_pedido, "
        query += "pip.fk_id_producto, "
        query += "pip.fk_id_item_pedido, "
        query += "p.des_producto, "
        query += "p.cod_producto "
        query += "FROM Productos_x_Items_Pedidos AS pip, "
        query += "Productos AS p "
        query += "WHERE pip.fk_id_producto = p.id_producto "
        getProductos_x_Items_Pedidos_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' A zero id or an empty string switches each optional filter off, and only the date range
    ''' always applies. Client type, zone and vendor filter on the order's client, nroSuc and
    ''' strEstado filter on the order, and idRubro and idMarca filter on the product.
    ''' </summary>
    Public Function getProductosEnPedidos_DataSet(ByVal fechaDesde As String, ByVal fechaHasta As String, Optional ByVal Filtro As String = "", Optional ByVal idRubro As Long = 0, Optional ByVal idMarca As Long = 0 _
                                                  , Optional ByVal idZona As Long = 0, Optional ByVal idVendedor As Long = 0, Optional ByVal idClienteTipo As Long = 0, Optional ByVal strEstado As String = "" _
                                                  , Optional ByVal nroSuc As Long = 0) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try
        query = "SELECT "
        query += "p.id_producto AS ""ID"", "
        query += "p.cod_producto AS ""Código"", "
        query += "p.des_producto AS ""Detalle"", "
        query += "pr.des_producto_rubro AS ""Rubro"", "
        query += "SUM(ip.can_item_pedido) AS ""Cantidad"", "
        query += "p.costo_producto AS ""Costo"", "
        ' Stock is always 0.0 in this result, because the query reads no stock data.
        query += "0.0 AS ""Stock"", "
        ' For each item line, base = quantity * net price. The item percentage adds base *
        ' porc_desc_item_pedido / 100, and the order percentage adds that subtotal *
        ' porc_desc_pedido / 100; SUM then totals per product. Example: 2 units at 50 give 100, 10
        ' percent on the item gives 110, and 5 percent on the order gives 115.5. Negative
        ' percentages lower the total.
        query += "SUM(((ip.can_item_pedido * ip.imp_neto_item_pedido) + ((ip.porc_desc_item_pedido * (ip.can_item_pedido * ip.imp_neto_item_pedido)) / 100)) "
        query += "+ "
        query += "(pe.porc_desc_pedido * "
        query += "((ip.can_item_pedido * ip.imp_neto_item_pedido) + ((ip.porc_desc_item_pedido * (ip.can_item_pedido * ip.imp_neto_item_pedido)) / 100)) "
        query += "/ 100) ) "
        query += "As ""Total Neto"" "
        query += "FROM Productos_x_Items_Pedidos AS pip, "
        query += "Items_Pedidos AS ip, "
        query += "Pedidos AS pe, "
        query += "Productos_Rubros AS pr, "
        ' Clientes and Productos_Marcas are always joined, even without filters, so an order whose
        ' client row is missing, or a product whose brand row is missing, drops out of the totals.
        query += "Clientes AS c, "
        query += "Productos_Marcas AS pm, "
        query += "Productos AS p "
        query += "WHERE pip.fk_id_producto = p.id_producto "
        query += "AND p.fk_id_producto_rubro = pr.id_producto_rubro "
        query += "AND p.fk_id_producto_marca = pm.id_producto_marca "
        query += "AND pip.fk_id_item_pedido = ip.id_item_pedido "
        query += "AND ip.fk_id_pedido = pe.id_pedido "
        query += "AND pe.fk_id_cliente = c.id_cliente "
        If idClienteTipo <> 0 Then
            query += "AND c.fk_id_cliente_tipo = " + CStr(idClienteTipo) + " "
        End If
        If idZona <> 0 Then
            query += "AND c.fk_id_cliente_zona = " + CStr(idZona) + " "
        End If
        If idVendedor <> 0 Then
            query += "AND c.fk_id_operario = " + CStr(idVendedor) + " "
        End If
        If nroSuc <> 0 Then
            query += "AND pe.nro_suc_pedido = " + CStr(nroSuc) + " "
        End If
        If strEstado <> "" Then
            ' Single quotes are doubled so the value stays inside the SQL string literal.
            query += "AND (pe.estado_pedido = '" + Replace(strEstado, "'", "''") + "') "
        End If
        If Filtro <> "" Then
            ' The text is wrapped for a substring match: ab'c becomes %ab''c%. ILIKE ignores case,
            ' and a product is included if any one of the listed columns matches.
            Filtro = "%" + Replace(Filtro, "'", "''") + "%"
            query += "AND ((p.des_producto ILIKE '" + Filtro + "') "
            query += "or (text(p.costo_producto) ILIKE '" + Filtro + "') "
            query += "or (p.cod_producto ILIKE '" + Filtro + "') "
            query += "or (p.obs_producto ILIKE '" + Filtro + "') "
            query += "or (p.pre_producto ILIKE '" + Filtro + "') "
            query += "or (pm.des_producto_marca ILIKE '" + Filtro + "') "
            query += "or (pr.des_producto_rubro ILIKE '" + Filtro + "')) "
        End If
        If idRubro <> 0 Then
            query += "AND p.fk_id_producto_rubro = " + CStr(idRubro) + " "
        End If
        If idMarca <> 0 Then
            query += "AND p.fk_id_producto_marca = " + CStr(idMarca) + " "
        End If
        ' Both ends are widened to whole days, from 00:00:00 to 23:59:59, and BETWEEN includes
        ' both bounds. If CDate throws on unreadable text, the Finally block still closes the
        ' connection.
        fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") + " 00:00:00"
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") + " 23:59:59"
        query += "AND (pe.fec_pedido BETWEEN '" + fechaDesde + "' AND '" + fechaHasta + "') "
        ' Grouping on p.id_producto gives one row per product. The other grouped columns let the
        ' selected product and category fields appear beside the sums.
        query += "GROUP BY "
        query += "p.id_producto, "
        query += "p.cod_producto, "
        query += "p.des_producto, "
        query += "pr.des_producto_rubro, "
        query += "p.costo_producto, "
        query += "p.costo_comparativa "
        query += "ORDER BY p.cod_producto "
        getProductosEnPedidos_DataSet = conPostgreSQL.consultas_DataSet(query)
        Finally
        conPostgreSQL.closeConection()
        End Try
    End Function

    ''' <summary>
    ''' Sums the ordered quantity of one product within the dates, optionally for one client and one
    ''' fk_id_cliente_domicilio. It uses the report's joins, so with no optional filters it counts
    ''' the same item lines as that product's Cantidad in getProductosEnPedidos_DataSet.
    ''' </summary>
    Public Function traerCantidadPedidaPorProducto(ByVal fechaDesde As String, ByVal fechaHasta As String, ByVal IDProducto As Long, Optional ByVal IDCliente As Long = 0, Optional ByVal IDClienteDomicilio As Long = 0) As Double
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try
        query = "SELECT "
        query += "SUM(ip.can_item_pedido) AS ""Cantidad"" "
        query += "FROM Productos_x_Items_Pedidos AS pip, "
        query += "Items_Pedidos AS ip, "
        query += "Pedidos AS pe, "
        query += "Productos_Rubros AS pr, "
        query += "Clientes AS c, "
        query += "Productos_Marcas AS pm, "
        query += "Productos AS p "
        query += "WHERE pip.fk_id_producto = p.id_producto "
        query += "AND p.fk_id_producto_rubro = pr.id_producto_rubro "
        query += "AND p.fk_id_producto_marca = pm.id_producto_marca "
        query += "AND pip.fk_id_item_pedido = ip.id_item_pedido "
        query += "AND ip.fk_id_pedido = pe.id_pedido "
        query += "AND pe.fk_id_cliente = c.id_cliente "
        query += "AND p.id_producto = " + CStr(IDProducto) + " "
        If IDCliente <> 0 Then
            query += "AND pe.fk_id_cliente = " + CStr(IDCliente) + " "
        End If
        If IDClienteDomicilio <> 0 Then
            query += "AND pe.fk_id_cliente_domicilio = " + CStr(IDClienteDomicilio) + " "
        End If
        fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") + " 00:00:00"
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") + " 23:59:59"
        query += "AND (pe.fec_pedido BETWEEN '" + fechaDesde + "' AND '" + fechaHasta + "') "
        conPostgreSQL.consultas(query)
        ' SUM without GROUP BY returns one row even when nothing matches, and that row holds NULL.
        ' The value therefore goes through util.obtenerNumeroNoNulo before CDbl, and the Else
        ' branch covers a result with no rows.
        If conPostgreSQL.estaVacio() = False Then
            traerCantidadPedidaPorProducto = CDbl(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Cantidad")))
        Else
            traerCantidadPedidaPorProducto = 0
        End If
        Finally
        conPostgreSQL.closeConection()
        End Try
    End Function

    ''' <summary>
    ''' Reads the current row of the last consultas result. Of this class's queries, only the one
    ''' MaximoValor runs has this column.
    ''' </summary>
    Public Function getid_producto_x_item_pedido() As Long
        getid_producto_x_item_pedido = CLng(conPostgreSQL.getCampo("id_producto_x_item_pedido"))
    End Function

    ''' <summary>
    ''' Moves to the next row of the result the last consultas call left in conPostgreSQL.
    ''' </summary>
    Public Function siguiente() As Boolean
        siguiente = conPostgreSQL.Siguiente()
    End Function

    Public Function estaVacio() As Boolean
        estaVacio = conPostgreSQL.estaVacio()
    End Function

    ''' <summary>
    ''' Goes back to the first row of that same result.
    ''' </summary>
    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub

    ''' <summary>
    ''' Counts the rows of that result as TotalFilas reports them.
    ''' </summary>
    Public Function CantidadRegistros() As Long
        CantidadRegistros = conPostgreSQL.TotalFilas
    End Function

End Class
