' Queries order items in bulk. It offers the highest item id, an order's items as a DataSet (plain
' or joined to their products), and an item count per order. Every method reassigns, opens and
' closes the shared conPostgreSQL, and the only state kept is the query text and a utility object.
Imports ClasesConexionGestionIntegral

Public Class clsItems_Pedidos

    Private query As String
    Private util As clsUtilidades

    Sub New()

        util = New clsUtilidades

    End Sub

    ''' <summary>
    ''' Returns the raw getCampo value of the highest item id. The quoted alias keeps its case, so
    ''' the lookup key must match it exactly.
    ''' </summary>
    Public Function MaximoValor() As String
        Dim idItemPedido As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT MAX(id_item_pedido) AS ""idItemPedido"" FROM Items_Pedidos"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        idItemPedido = conPostgreSQL.getCampo("idItemPedido")

        Return idItemPedido
    End Function

    Public Function getItems_Pedidos_DataSet(ByVal idPedido As Long, Optional ByVal boolTraerSoloPrimero As Boolean = False) As DataSet
        Dim ds As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' The quoted aliases become the DataSet column names, so callers must read "ID",
        ' "Cantidad", "IVA" and the rest, not the table's column names.
        query = "SELECT ip.id_item_pedido AS ""ID"", "
        query &= "ip.can_item_pedido AS ""Cantidad"", "
        query &= "ip.porc_iva_item_pedido AS ""IVA"", "
        query &= "ip.imp_neto_item_pedido AS ""Neto"", "
        query &= "ip.imp_int_item_pedido AS ""ImpInt"", "
        query &= "ip.porc_desc_item_pedido AS ""DescRec"", "
        query &= "ip.fk_id_pedido AS ""IDPedido"" "
        query &= "FROM Items_Pedidos AS ip "
        query &= "WHERE ip.fk_id_pedido = " & idPedido & " "

        ' With the flag set, ORDER BY plus LIMIT 1 returns only the lowest-id item of the order.
        ' Without it no ORDER BY is added, and the database decides the row order.
        If boolTraerSoloPrimero Then
            query &= "ORDER BY ip.id_item_pedido ASC "
            query &= "LIMIT 1 "
        End If

        ds = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return ds
    End Function


    ''' <summary>
    ''' The WHERE clause acts as inner joins through productos_x_items_pedidos, Productos,
    ''' productos_marcas and productos_rubros. An item with no product link, or whose product lacks
    ''' a matching brand or category row, is left out of the result.
    ''' </summary>
    Public Function getItems_Pedidos_Remotos_DataSet(ByVal idPedido As Long, Optional ByVal boolTraerSoloPrimero As Boolean = False) As DataSet
        Dim ds As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT ip.id_item_pedido AS ""ID"", "
        query &= "ip.can_item_pedido AS ""Cantidad"", "
        query &= "p.id_producto AS ""IDProducto"", "
        query &= "p.cod_producto AS ""Código"", "
        query &= "p.des_producto AS ""Detalle"", "
        query &= "pm.des_producto_marca AS ""Marca"", "
        query &= "pr.des_producto_rubro AS ""Rubro"""
        query &= "FROM Items_Pedidos AS ip, "
        query &= "productos_x_items_pedidos AS pip, "
        query &= "Productos AS p, "
        query &= "productos_marcas AS pm, "
        query &= "productos_rubros AS pr "
        query &= "WHERE ip.id_item_pedido = pip.fk_id_item_pedido "
        query &= "AND pip.fk_id_producto = p.id_producto "
        query &= "AND p.fk_id_producto_rubro = pr.id_producto_rubro "
        query &= "AND p.fk_id_producto_marca = pm.id_producto_marca "
        query &= "AND ip.fk_id_pedido = " & idPedido & " "

        If boolTraerSoloPrimero Then
            query &= "ORDER BY ip.id_item_pedido ASC "
            query &= "LIMIT 1 "
        End If

        ds = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return ds
    End Function

    Public Function traerTotalItemsPorPedido(ByVal idPedido As Long) As Integer
        Dim intRetorno As Integer

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' COUNT without GROUP BY returns a single row even when the order has no items, giving 0
        ' in that case.
        query = "SELECT COUNT(ip.id_item_pedido) AS ""Cantidad"" "
        query &= "FROM Items_Pedidos AS ip "
        query &= "WHERE ip.fk_id_pedido = " & idPedido & " "

        conPostgreSQL.consultas(query)

        If Not conPostgreSQL.estaVacio Then
            intRetorno = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Cantidad"))
        Else
            intRetorno = 0
        End If

        ' Unlike the other methods, this one closes the connection only after the value has been
        ' read.
        conPostgreSQL.closeConection()

        Return intRetorno
    End Function

End Class
