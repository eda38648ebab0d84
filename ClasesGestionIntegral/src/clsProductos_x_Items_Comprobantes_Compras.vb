''' <summary>
''' Reads a product's purchases by joining Productos_x_Items_Comprobantes_Compras to the purchase
''' items, their invoices and the product. It returns either the total quantity bought in a date
''' range or the purchase items with quantity and a net amount, newest invoice first and optionally
''' capped. Each query method creates a new conPostgreSQL object, concatenates its arguments into
''' query, runs it and closes the connection. getid_producto_x_item_comprobante_compra and the
''' navigation methods read the result of the last consultas call.
''' </summary>
Public Class clsProductos_x_Items_Comprobantes_Compras

    Private query As String

    ''' <summary>
    ''' Used only by traerCantidadCompradaPorProducto to turn a possibly NULL sum into a number.
    ''' </summary>
    Private util As clsUtilidades

    Sub New()
        util = New clsUtilidades
    End Sub

#Region "Funciones y Procedimientos Públicos"

    ''' <summary>
    ''' The MAX is aliased with the column name that getid_producto_x_item_comprobante_compra reads,
    ''' so that method can read this result too.
    ''' </summary>
    Public Function MaximoValor() As String

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT MAX(id_producto_x_item_comprobante_compra) AS id_producto_x_item_comprobante_compra FROM Productos_x_Items_Comprobantes_Compras"

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        Return conPostgreSQL.getCampo("id_producto_x_item_comprobante_compra")

    End Function

    ''' <summary>
    ''' Sums the quantity of every purchase item linked to the product whose invoice date is in the
    ''' range. Invoices for 4 and 6 units give 10.
    ''' </summary>
    Public Function traerCantidadCompradaPorProducto(ByVal fechaDesde As String, ByVal fechaHasta As String, ByVal IDProducto As Long) As Double

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "SUM(icc.can_item_comprobante_compra) AS ""Cantidad"" "
        query &= "FROM Productos_x_Items_Comprobantes_Compras AS picc, "
        query &= "Items_Comprobantes_Compras AS icc, "
        query &= "Comprobantes_Compras AS cc, "
        query &= "Productos AS p "
        query &= "WHERE picc.fk_id_producto = p.id_producto "
        query &= "AND picc.fk_id_item_comprobante_compra = icc.id_item_comprobante_compra "
        query &= "AND icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query &= "AND p.id_producto = " & IDProducto & " "

        ' Both dates are required, because CDate throws on empty or unreadable text. Setting
        ' 00:00:00 and 23:59:59 includes both days fully.
        fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"

        query &= "AND (cc.fec_comprobante_compra BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "

        conPostgreSQL.consultas(query)

        ' SUM returns one NULL row when nothing matches, so obtenerNumeroNoNulo handles that case,
        ' not the Else branch.
        If Not conPostgreSQL.estaVacio Then
            traerCantidadCompradaPorProducto = CDbl(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Cantidad")))
        Else
            traerCantidadCompradaPorProducto = 0
        End If

        conPostgreSQL.closeConection()

    End Function

    Public Function getProductos_x_Items_Comprobantes_Compras_DataSet(ByVal IDProducto As Long) As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT picc.id_producto_x_item_comprobante_compra, "
        query &= "picc.fk_id_producto, "
        query &= "picc.fk_id_item_comprobante_compra, "
        query &= "p.des_producto, "
        query &= "p.cod_producto, "
        query &= "icc.can_item_comprobante_compra AS ""Cantidad"", "
        ' Neto applies the item percentage, then the invoice percentage, each to the running
        ' value. Net 100 with item -10 gives 90, and invoice 5 then gives 90 + 5*90/100 = 94.5.
        query &= " ((icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.imp_neto_item_comprobante_compra)) / 100) "
        query &= "+ "
        query &= "(cc.porc_desc_comprobante_compra * "
        query &= "((icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.imp_neto_item_comprobante_compra)) / 100)) "
        query &= "/ 100)) "
        query &= "As ""Neto"" "
        query &= "FROM Productos_x_Items_Comprobantes_Compras AS picc, "
        query &= "Items_Comprobantes_Compras AS icc, "
        query &= "Comprobantes_Compras AS cc, "
        query &= "Productos AS p "
        query &= "WHERE picc.fk_id_producto = p.id_producto "
        query &= "AND picc.fk_id_item_comprobante_compra = icc.id_item_comprobante_compra "
        query &= "AND icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query &= "AND picc.fk_id_producto = " & IDProducto & " "
        query &= "ORDER BY "
        query &= "cc.fec_comprobante_compra DESC "

        getProductos_x_Items_Comprobantes_Compras_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function

    Public Function getProductos_x_Items_Comprobantes_Compras_ConLimite_DataSet(ByVal IDProducto As Long, ByVal limite As Integer) As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT picc.id_producto_x_item_comprobante_compra, "
        query &= "picc.fk_id_producto, "
        query &= "picc.fk_id_item_comprobante_compra, "
        query &= "p.des_producto, "
        query &= "p.cod_producto, "
        query &= "icc.can_item_comprobante_compra AS ""Cantidad"", "
        query &= " ((icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.imp_neto_item_comprobante_compra)) / 100) "
        query &= "+ "
        query &= "(cc.porc_desc_comprobante_compra * "
        query &= "((icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.imp_neto_item_comprobante_compra)) / 100)) "
        query &= "/ 100)) "
        query &= "As ""Neto"" "
        query &= "FROM Productos_x_Items_Comprobantes_Compras AS picc, "
        query &= "Items_Comprobantes_Compras AS icc, "
        query &= "Comprobantes_Compras AS cc, "
        query &= "Productos AS p "
        query &= "WHERE picc.fk_id_producto = p.id_producto "
        query &= "AND picc.fk_id_item_comprobante_compra = icc.id_item_comprobante_compra "
        query &= "AND icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query &= "AND picc.fk_id_producto = " & IDProducto & " "
        query &= "ORDER BY "
        query &= "cc.fec_comprobante_compra desc "
        ' LIMIT follows the descending ORDER BY, so limite 3 returns items from the three latest
        ' rows. PostgreSQL returns no rows for 0 and rejects a negative limit.
        query &= "limit " & limite & " "

        getProductos_x_Items_Comprobantes_Compras_ConLimite_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Converts the id from the current row of the last consultas result with CLng, which fails on
    ''' a non-numeric field.
    ''' </summary>
    Public Function getid_producto_x_item_comprobante_compra() As Long

        getid_producto_x_item_comprobante_compra = CLng(conPostgreSQL.getCampo("id_producto_x_item_comprobante_compra"))

    End Function

    Public Function siguiente() As Boolean
        siguiente = conPostgreSQL.Siguiente
    End Function

    Public Function estaVacio() As Boolean
        estaVacio = conPostgreSQL.estaVacio
    End Function

    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub

    Public Function CantidadRegistros() As Long
        CantidadRegistros = conPostgreSQL.TotalFilas
    End Function

#End Region

End Class
