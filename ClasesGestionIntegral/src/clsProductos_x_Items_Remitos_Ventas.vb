''' <summary>
''' Reads productos_x_items_remitos_ventas, the link from sales delivery-note items to products, and
''' totals how much of a product was delivered in a date range. The rows come either as a DataSet
''' joined with product description and code, or through cursor methods over conPostgreSQL. The
''' cursor methods (siguiente, primero, estaVacio, CantidadRegistros,
''' getid_producto_x_item_remito_venta) act on whatever query last replaced conPostgreSQL.
''' </summary>
Public Class clsProductos_x_Items_Remitos_Ventas
    Private query As String
    Private util As New clsUtilidades

    Public Sub New()

    End Sub

    Public Function MaximoValor() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT MAX(id_producto_x_item_remito_venta) AS idProducto_x_item_remito_venta FROM Productos_x_Items_Remitos_Ventas"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        Return conPostgreSQL.getCampo("idProducto_x_item_remito_venta")
    End Function

    Public Function getProductos_x_Items_Remitos_Ventas_DataSet() As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT pirv.id_producto_x_item_remito_venta, "
        query &= "pirv.fk_id_producto, "
        query &= "pirv.fk_id_item_remito_venta, "
        query &= "p.des_producto, "
        query &= "p.cod_producto "
        query &= "FROM Productos_x_Items_Remitos_Ventas AS pirv, "
        query &= "Productos AS p "
        query &= "WHERE pirv.fk_id_producto = p.id_producto "

        Dim dsProductos_x_Items_Remitos_Ventas As DataSet
        dsProductos_x_Items_Remitos_Ventas = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return dsProductos_x_Items_Remitos_Ventas
    End Function
    ''' <summary>
    ''' Sums can_item_remito_venta for one product over delivery notes not marked ANULADO. A value
    ''' of 0 in IDCliente or IDClienteDomicilio leaves that filter out; for example, IDCliente 0
    ''' with IDClienteDomicilio 7 adds only the domicile condition.
    ''' </summary>
    Public Function traerCantidadRemitadaPorProducto(ByVal fechaDesde As String, ByVal fechaHasta As String, ByVal IDProducto As Long, Optional ByVal IDCliente As Long = 0, Optional ByVal IDClienteDomicilio As Long = 0) As Double
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        ' The double-quoted alias keeps its capital C in PostgreSQL, which matches
        ' getCampo("Cantidad") below.
        query &= "SUM(irv.can_item_remito_venta) AS ""Cantidad"" "
        query &= "FROM Items_Remitos_Ventas AS irv, "
        query &= "productos_x_items_remitos_ventas AS pirv, "
        ' Joining clientes counts only delivery notes whose client row exists.
        query &= "clientes AS c, "
        query &= "remitos_ventas AS rv "
        query &= "WHERE irv.fk_id_remito_venta = rv.id_remito_venta "
        query &= "AND irv.id_item_remito_venta = pirv.fk_id_item_remito_venta "
        query &= "AND pirv.fk_id_producto = " & IDProducto & " "
        query &= "AND rv.fk_id_cliente = c.id_cliente "
        query &= "AND rv.estado_remito_venta <> 'ANULADO' "

        If IDCliente <> 0 Then query &= "AND rv.fk_id_cliente = " & IDCliente & " "
        If IDClienteDomicilio <> 0 Then query &= "AND rv.fk_id_cliente_domicilio = " & IDClienteDomicilio & " "
        ' Both bounds are widened to whole days, 00:00:00 to 23:59:59, and BETWEEN includes both
        ' ends, so passing the same day twice covers that entire day.
        fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
        query &= "AND (rv.fec_remito_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "

        conPostgreSQL.consultas(query)
        Dim Cantidad As Double
        ' SUM over no matching rows still returns one row holding NULL, so this branch also
        ' handles the no-delivery case; the 0 branch applies only when no row comes back at all.
        If Not conPostgreSQL.estaVacio() Then
            Cantidad = CDbl(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Cantidad")))
        Else
            Cantidad = 0
        End If
        conPostgreSQL.closeConection()

        Return Cantidad
    End Function
    Public Function getid_producto_x_item_remito_venta() As Long
        Return CLng(conPostgreSQL.getCampo("id_producto_x_item_remito_venta"))
    End Function

    Public Function siguiente() As Boolean
        Return conPostgreSQL.Siguiente()
    End Function

    Public Function estaVacio() As Boolean
        Return conPostgreSQL.estaVacio()
    End Function

    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub

    Public Function CantidadRegistros() As Long
        Return conPostgreSQL.TotalFilas
    End Function
End Class
