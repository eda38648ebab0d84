''' <summary>
''' Manages rows of Productos_x_Items_Remitos_Transito, each linking a product from Productos to an
''' item id, and keeps one link with its product description in memory. The ids are stored as
''' strings: the setters fill them with Long-converted text, and the getters and the save convert
''' them back with CType. A link is loaded either by link id through
''' getProducto_x_Item_Remito_Transito or by item id through existeProducto_x_Item_Remito_Transito.
''' Two further lookups by item id return the product text or id directly. Each database call
''' replaces the shared conPostgreSQL object with a new one before opening it.
''' </summary>
Public Class clsProducto_x_Item_Remito_Transito


#Region "Variables Locales"
    'Controladores
    Private util As clsUtilidades 'objeto para obtener valores no nulos

    'Datos de Errores
    Private MensajedeError As String

    'Datos
    Private query As String

    'Datos de Remito
    Private v_id_producto_x_item_remito_transito As String
    Private v_fk_id_item_remito_transito As String
    Private v_fk_id_producto As String 'Clave foranea del producto
    Private v_des_producto As String 'Descripcion del Producto
    Private v_cod_producto As String 'Codigo del Producto
#End Region

#Region "Constructor"
    Public Sub New()
        Me.util = New clsUtilidades
    End Sub
#End Region

#Region "Creacion y persistencia"
    ''' <summary>
    ''' Resets every field to an empty string; the Long getters and the save throw
    ''' InvalidCastException on these empty values until the setters or a load replace them.
    ''' </summary>
    Public Sub nuevoProducto_x_Item_Remito_Transito()
        Me.v_id_producto_x_item_remito_transito = ""
        Me.v_des_producto = ""
        Me.v_fk_id_producto = ""
        Me.v_fk_id_item_remito_transito = ""
        Me.v_cod_producto = ""
    End Sub
    Public Function guardarProducto_x_Item_Remito_Transito() As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        Me.query = "INSERT INTO Productos_x_Items_Remitos_Transito "
        Me.query += "(fk_id_producto, "
        Me.query += "fk_id_item_remito_transito) "
        ' The ids are converted to Long while the SQL is built and before openConection, so an
        ' empty or non-numeric value throws before any connection is opened; e.g. product 7 and
        ' item 42 give VALUES (7, 42).
        Me.query += "VALUES (" & CType(Me.v_fk_id_producto, Long) & ", "
        Me.query += CType(Me.v_fk_id_item_remito_transito, Long) & ") "
        conPostgreSQL.openConection("")
        guardarProducto_x_Item_Remito_Transito = conPostgreSQL.insercion(Me.query)
        conPostgreSQL.closeConection()
    End Function
#End Region

#Region "Manejo de Errores"
    Public Function getMensajedeError() As String
        getMensajedeError = Me.MensajedeError
    End Function
    Public Sub limpiarMensajedeError()
        Me.MensajedeError = ""
    End Sub
#End Region

#Region "Seters"
    Public Sub setfk_id_producto(ByVal fk_id_producto As String)
        ' Parses to Long and stores the decimal text, e.g. "0012" becomes "12"; invalid text
        ' throws here.
        Me.v_fk_id_producto = CType(fk_id_producto, Long)
    End Sub
    Public Sub setfk_id_item_remito_transito(ByVal fk_id_item_remito_transito As String)
        Me.v_fk_id_item_remito_transito = CType(fk_id_item_remito_transito, Long)
    End Sub
#End Region

#Region "Getters"
    Public Sub getProducto_x_Item_Remito_Transito(ByVal id_producto_x_item_remito_transito As Long)
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Me.query = "SELECT pirt.id_producto_x_item_remito_transito, "
        Me.query += "pirt.fk_id_producto, "
        Me.query += "pirt.fk_id_item_remito_transito, "
        Me.query += "p.des_producto "
        Me.query += "FROM Productos_x_Items_Remitos_Transito AS pirt, "
        Me.query += "Productos AS p "
        ' The WHERE acts as an inner join, so a link whose product has no row in Productos returns
        ' nothing.
        Me.query += "WHERE pirt.fk_id_producto = p.id_producto "
        Me.query += "AND pirt.id_producto_x_item_remito_transito = " & id_producto_x_item_remito_transito & " "
        conPostgreSQL.consultas(Me.query)
        conPostgreSQL.closeConection()
        ' All four fields are overwritten from the current row of the result; the id uses
        ' obtenerNumeroNoNulo, the others obtenerValorNoNulo.
        Me.v_id_producto_x_item_remito_transito = Me.util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_Producto_x_item_remito_transito"))
        Me.v_fk_id_producto = Me.util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto"))
        Me.v_fk_id_item_remito_transito = Me.util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_item_remito_transito"))
        Me.v_des_producto = Me.util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto"))
    End Sub
    ''' <summary>
    ''' Looks up the product linked to an item and returns its description and code joined by " - ",
    ''' e.g. Tornillo and T100 give "Tornillo - T100".
    ''' </summary>
    Public Function getdes_producto_y_cod_producto_x_Item_Remito_Transito(ByVal id_item_remito_transito As Long) As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Me.query = "SELECT "
        Me.query += "p.id_producto, "
        Me.query += "p.cod_producto, "
        Me.query += "p.des_producto "
        Me.query += "FROM Productos_x_Items_Remitos_Transito AS pirt, "
        Me.query += "Productos AS p "
        Me.query += "WHERE pirt.fk_id_producto = p.id_producto "
        Me.query += "AND pirt.fk_id_item_remito_transito = " & id_item_remito_transito & " "
        conPostgreSQL.consultas(Me.query)
        conPostgreSQL.closeConection()
        ' As a side effect the product id is kept in v_fk_id_producto, so getfk_id_producto
        ' returns it afterwards.
        Me.v_fk_id_producto = Me.util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_producto"))
        Return Me.util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto")) & " - " & Me.util.obtenerValorNoNulo(conPostgreSQL.getCampo("cod_producto"))
    End Function
    ''' <summary>
    ''' Returns the product id of the item's link without touching the in-memory fields; the value
    ''' from obtenerValorNoNulo is converted implicitly to Long on return.
    ''' </summary>
    Public Function getidProducto_x_Item_Remito_Transito(ByVal id_item_remito_transito As Long) As Long
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Me.query = "SELECT "
        Me.query += "p.id_producto "
        Me.query += "FROM Productos_x_Items_Remitos_Transito AS pirt, "
        Me.query += "Productos AS p "
        Me.query += "WHERE pirt.fk_id_producto = p.id_producto "
        Me.query += "AND pirt.fk_id_item_remito_transito = " & id_item_remito_transito & " "
        conPostgreSQL.consultas(Me.query)
        conPostgreSQL.closeConection()
        Return Me.util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_producto"))
    End Function
    ''' <summary>
    ''' Converts the stored text back to Long; the empty field left by
    ''' nuevoProducto_x_Item_Remito_Transito throws here.
    ''' </summary>
    Public Function getid_producto_x_item_remito_transito() As Long
        getid_producto_x_item_remito_transito = CType(Me.v_id_producto_x_item_remito_transito, Long)
    End Function
    Public Function getdes_producto() As String
        getdes_producto = Me.v_des_producto
    End Function
    Public Function getfk_id_producto() As Long
        getfk_id_producto = CType(Me.v_fk_id_producto, Long)
    End Function
    Public Function getfk_id_item_remito_transito() As Long
        getfk_id_item_remito_transito = CType(Me.v_fk_id_item_remito_transito, Long)
    End Function
#End Region

#Region "Eliminacion"
    Public Function eliminarProducto_x_Item_Remito_Transito(ByVal idItem_remito_transito As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Me.query = "DELETE "
        Me.query += "FROM Productos_x_Items_Remitos_Transito "
        ' Deletes every product link of the given item, not a single link row, e.g. all rows with
        ' fk_id_item_remito_transito = 42.
        Me.query += "WHERE (fk_id_item_remito_transito = " & idItem_remito_transito & ") "
        eliminarProducto_x_Item_Remito_Transito = conPostgreSQL.eliminacion(Me.query)
        conPostgreSQL.closeConection()
    End Function
#End Region

#Region "Existencia"
    Public Function existeProducto_x_Item_Remito_Transito(ByVal idItemRV As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Me.query = "SELECT pirt.id_producto_x_item_remito_transito, "
        Me.query += "pirt.fk_id_producto, "
        Me.query += "pirt.fk_id_item_remito_transito, "
        Me.query += "p.des_producto "
        Me.query += "FROM Productos_x_Items_Remitos_Transito AS pirt, "
        Me.query += "Productos AS p "
        Me.query += "WHERE pirt.fk_id_producto = p.id_producto "
        ' Looks up by item id; when several links match, the fields come from the row getCampo is
        ' on, and the query does not order the rows.
        Me.query += "AND pirt.fk_id_item_remito_transito = " & idItemRV & " "
        conPostgreSQL.consultas(Me.query)
        If conPostgreSQL.estaVacio Then
            existeProducto_x_Item_Remito_Transito = False
        Else
            ' All four link fields are refreshed from the found row; v_cod_producto is not
            ' touched.
            Me.v_id_producto_x_item_remito_transito = Me.util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_producto_x_item_remito_transito"))
            Me.v_fk_id_producto = Me.util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto"))
            Me.v_fk_id_item_remito_transito = Me.util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_item_remito_transito"))
            Me.v_des_producto = Me.util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto"))
            existeProducto_x_Item_Remito_Transito = True
        End If
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Reports whether at least one link row references the product, in any item; SELECT * is used
    ''' only to test for rows, and no field is read.
    ''' </summary>
    Public Function existeProducto_en_Item_Remito_Transito(ByVal idProducto As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Me.query = "SELECT * "
        Me.query += "FROM Productos_x_Items_Remitos_Transito "
        Me.query += "WHERE (fk_id_producto = " & idProducto & ") "
        conPostgreSQL.consultas(Me.query)
        If conPostgreSQL.estaVacio Then
            existeProducto_en_Item_Remito_Transito = False
        Else
            existeProducto_en_Item_Remito_Transito = True
        End If
        conPostgreSQL.closeConection()
    End Function
#End Region

End Class
