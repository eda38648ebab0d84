' Loads, inserts, deletes and adjusts rows of productos_stocks, which hold the stock of one
' product in one depot. Values are kept as strings in private fields: setters fill them before
' guardarProductoStock, and getProductoStock fills them for the getters. Every database method
' replaces the shared conPostgreSQL with a new connection, runs a single statement and closes it.
' actualizarStockProducto changes the quantity in SQL rather than from the loaded fields.
Imports ClasesConexionGestionIntegral
Imports System.Globalization

Public Class clsProducto_Stock

    Dim util As clsUtilidades
    Dim MensajedeError As String
    Dim query As String

    ''' <summary>
    ''' Numeric values are held as text and converted only when SQL is built, so bad input surfaces
    ''' as a cast exception at save time.
    ''' </summary>
    Dim v_stock_producto As String
    Dim v_id_producto_stock As String
    Dim v_fk_id_producto As String
    Dim v_des_producto As String
    Dim v_fk_id_producto_deposito As String
    Dim v_des_prodcuto_deposito As String

    Public Sub New()
        util = New clsUtilidades
    End Sub

    ''' <summary>
    ''' Clears the id, stock and foreign keys before a new row is entered. The two description
    ''' fields are left unchanged.
    ''' </summary>
    Public Sub nuevoProductoStock()
        v_id_producto_stock = ""
        v_stock_producto = ""
        v_fk_id_producto = ""
        v_fk_id_producto_deposito = ""
    End Sub

    ''' <summary>
    ''' CDbl and CLng run on the stored strings, so an empty or non-numeric value throws before the
    ''' connection is opened. The id column is not inserted.
    ''' </summary>
    Public Function guardarProductoStock() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL

        query = "INSERT INTO productos_stocks "
        query &= "(stock_producto, "
        query &= "fk_id_producto_deposito, "
        query &= "fk_id_producto) "
        ' CDbl parses with the current culture, and the output is written with InvariantCulture:
        ' on a comma-decimal system "12,5" becomes 12.5 in the SQL.
        query &= "VALUES (" & CDbl(v_stock_producto).ToString(CultureInfo.InvariantCulture) & ", "
        query &= CLng(v_fk_id_producto_deposito) & ", "
        query &= CLng(v_fk_id_producto) & ") "

        conPostgreSQL.openConection("")
        guardarProductoStock = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
    End Function

    Public Function getMensajedeError() As String
        getMensajedeError = MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setstock_producto(ByVal stock_producto As String)
        v_stock_producto = stock_producto
    End Sub

    Public Sub setfk_id_producto(ByVal fk_id_producto As String)
        v_fk_id_producto = fk_id_producto
    End Sub

    Public Sub setfk_id_producto_deposito(ByVal fk_id_producto_deposito As String)
        v_fk_id_producto_deposito = fk_id_producto_deposito
    End Sub

    Public Function getid_producto_stock() As String
        getid_producto_stock = v_id_producto_stock
    End Function

    Public Function getdes_producto() As String
        getdes_producto = v_des_producto
    End Function

    Public Function getstock_producto() As String
        getstock_producto = v_stock_producto
    End Function

    Public Function getfk_id_producto() As String
        getfk_id_producto = v_fk_id_producto
    End Function

    Public Function getfk_id_producto_deposito() As String
        getfk_id_producto_deposito = v_fk_id_producto_deposito
    End Function

    Public Function getdes_prodcuto_deposito() As String
        getdes_prodcuto_deposito = v_des_prodcuto_deposito
    End Function

    ''' <summary>
    ''' Loads one stock row by id together with the product and depot descriptions. The implicit
    ''' joins drop the row if its product or depot is missing.
    ''' </summary>
    Public Sub getProductoStock(ByVal idPS As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT ps.id_producto_stock, "
        query &= "p.des_producto, "
        query &= "ps.fk_id_producto, "
        query &= "ps.stock_producto, "
        query &= "ps.fk_id_producto_deposito, "
        query &= "pd.des_producto_deposito "
        query &= "FROM productos_stocks ps, "
        query &= "productos_depositos pd, "
        query &= "productos p "
        query &= "WHERE ps.fk_id_producto = p.id_producto "
        query &= "AND ps.fk_id_producto_deposito = pd.id_producto_deposito "
        query &= "AND ps.id_producto_stock = " & idPS & " "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        ' The fields are read after closeConection, from the result that conPostgreSQL keeps from
        ' the query above.
        v_id_producto_stock = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_producto_stock"))
        v_stock_producto = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("stock_producto"))
        v_fk_id_producto_deposito = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto_deposito"))
        v_fk_id_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto"))
        v_des_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto"))
        v_des_prodcuto_deposito = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto_deposito"))

    End Sub

    Public Function eliminarProductoStock(ByVal idPS As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query &= "FROM productos_stocks "
        query &= "WHERE (id_producto_stock = " & idPS & ") "

        eliminarProductoStock = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Removes every depot's stock row for the product, typically before the product itself is
    ''' deleted.
    ''' </summary>
    Public Function eliminarProductoStock_xIDProducto(ByVal idP As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query &= "FROM productos_stocks "
        query &= "WHERE (fk_id_producto = " & idP & ") "

        eliminarProductoStock_xIDProducto = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' True when at least one row, in any depot, references the product.
    ''' </summary>
    Public Function existeProducto_enProductoStock(ByVal idP As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM productos_stocks "
        query &= "WHERE (fk_id_producto = " & idP & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existeProducto_enProductoStock = False
        Else
            existeProducto_enProductoStock = True
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' The arithmetic runs in SQL on the stored value: with stock 10, dblCantidad 2.5 and boolSuma
    ''' False, the row becomes 7.5. All rows matching both product and depot change. If none exist,
    ''' nothing is created.
    ''' </summary>
    Public Function actualizarStockProducto(ByVal idProducto As Long, ByVal idDeposito As Long, ByVal dblCantidad As Double, ByVal boolSuma As Boolean) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE productos_stocks "
        If boolSuma = True Then
            query &= "SET stock_producto = stock_producto + " & dblCantidad.ToString(CultureInfo.InvariantCulture) & " "
        Else
            query &= "SET stock_producto = stock_producto - " & dblCantidad.ToString(CultureInfo.InvariantCulture) & " "
        End If
        query &= "WHERE (fk_id_producto = " & idProducto & ") "
        query &= "AND (fk_id_producto_deposito = " & idDeposito & ") "

        actualizarStockProducto = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Function

End Class
