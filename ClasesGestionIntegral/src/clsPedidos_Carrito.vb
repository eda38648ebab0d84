Imports ClasesConexionGestionIntegral

''' <summary>
''' Queries over a client's cart lines in Pedidos_Carrito. Each method replaces conPostgreSQL with
''' a new connection object.
''' </summary>
Public Class clsPedidos_Carrito

    ''' <summary>
    ''' Shared by both methods and overwritten on each call, so it holds only the last query text.
    ''' </summary>
    Private query As String

    Public Function getCantidadPedidos(ByVal idCliente As Long) As Integer
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' COUNT(*) always returns one row, so a client with no cart lines gives 0 rather than an
        ' empty result. The id is passed as @p0 instead of being pasted into the text.
        query = "SELECT COUNT(*) AS ""Cantidad"" FROM Pedidos_Carrito WHERE fk_id_cliente = @p0"
        conPostgreSQL.consultas(query, idCliente)
        conPostgreSQL.closeConection()

        ' The field is read after closeConection, from the result that consultas left in
        ' conPostgreSQL.
        Return CInt(conPostgreSQL.getCampo("Cantidad"))
    End Function

    Public Function getPedidos_Carrito_DataSet(ByVal idCliente As Long) As DataSet
        Dim ds As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT pc.id_pedido_carrito AS ""ID"", "
        query &= "pc.porc_iva_pedido AS ""IVA"", "
        query &= "pc.fk_id_producto AS ""IDProducto"", "
        query &= "pc.fec_pedido AS ""Fecha"", "
        query &= "p.cod_producto AS ""Código"", "
        query &= "p.des_producto AS ""Detalle"", "
        query &= "pr.des_producto_rubro AS ""Rubro"", "
        query &= "pm.des_producto_marca AS ""Marca"", "
        query &= "pc.can_pedido AS ""Cantidad"" "
        ' The inner joins drop any cart line whose product has no matching rubro or marca, so this
        ' can return fewer rows than getCantidadPedidos counts.
        query &= "FROM Pedidos_Carrito AS pc "
        query &= "INNER JOIN Productos AS p ON p.id_producto = pc.fk_id_producto "
        query &= "INNER JOIN Productos_Rubros AS pr ON pr.id_producto_rubro = p.fk_id_producto_rubro "
        query &= "INNER JOIN Productos_Marcas AS pm ON pm.id_producto_marca = p.fk_id_producto_marca "
        query &= "WHERE pc.fk_id_cliente = @p0 "
        query &= "ORDER BY pc.id_pedido_carrito"

        ds = conPostgreSQL.consultas_DataSet(query, idCliente)
        conPostgreSQL.closeConection()

        Return ds
    End Function

End Class
