' Manages rows of Productos_x_Items_Presupuestos, each linking a product to a budget item, and
' keeps one row's values in String fields. Setters normalise keys through CLng and the save method
' inserts them. Lookup methods join with Productos, copy the columns into the fields, and the Long
' getters convert them back. Every database method builds SQL by concatenation on a new
' conPostgreSQL object declared outside the class. After nuevoProducto_x_Item_Presupuesto all
' fields are empty strings, so the Long getters raise InvalidCastException until a lookup or
' setter fills them.
Option Strict Off

Public Class clsProducto_x_Item_Presupuesto

    Private MensajedeError As String
    Private query As String

    Private v_id_producto_x_item_presupuesto As String
    Private v_fk_id_item_presupuesto As String
    Private v_fk_id_producto As String
    Private v_des_producto As String
    Private v_cod_producto As String


    Private util As clsUtilidades = New clsUtilidades
    ''' <summary>
    ''' Prepara el objeto para su uso
    ''' </summary>
    Public Sub nuevoProducto_x_Item_Presupuesto()

        ' Every field is reset to an empty string, so product text from an earlier lookup does not
        ' survive into the next use.
        v_id_producto_x_item_presupuesto = ""
        v_des_producto = ""
        v_fk_id_producto = ""
        v_fk_id_item_presupuesto = ""
        v_cod_producto = ""
    End Sub

    ''' <summary>
    ''' Permite guardar un producto_x_Item_Presupuesto
    ''' </summary>
    Public Function guardarProducto_x_Item_Presupuesto() As Boolean

        ' The query is built before the connection opens; CLng succeeds because the setters
        ' already stored normalised whole numbers, and fails only if a field is still empty.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        query = "INSERT INTO Productos_x_Items_Presupuestos "
        query = query & "(fk_id_producto, "
        query = query & "fk_id_item_presupuesto) "
        ' For example, setfk_id_producto("0042") stored "42", so this produces VALUES (42, ...).
        query = query & "VALUES (" & CLng(v_fk_id_producto) & ", "
        query = query & CLng(v_fk_id_item_presupuesto) & ") "


        conPostgreSQL.openConection("")
        ' Returns what insercion reports; the new id_producto_x_item_presupuesto is not read back
        ' into the object.
        guardarProducto_x_Item_Presupuesto = conPostgreSQL.insercion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Retorna el Mensaje de Error almacenado
    ''' </summary>
    ''' <returns>cadena de caracteres con el mensaje de error</returns>
    Public Function getMensajedeError() As String
        getMensajedeError = MensajedeError
    End Function

    ''' <summary>
    ''' Permite limpiar los errores del objeto
    ''' </summary>
    Public Sub limpiarMensajedeError()

        MensajedeError = ""
    End Sub

    Public Sub setfk_id_producto(ByVal fk_id_producto As String)
        ' CLng validates and normalises the text at set time: "0042" becomes 42 and is stored back
        ' as "42", and a non-numeric value raises InvalidCastException here rather than at save.
        v_fk_id_producto = CLng(fk_id_producto)
    End Sub

    Public Sub setfk_id_item_presupuesto(ByVal fk_id_item_presupuesto As String)
        v_fk_id_item_presupuesto = CLng(fk_id_item_presupuesto)
    End Sub


    ''' <summary>
    '''  Obtiene el Producto_x_Item_Presupuesto con el identificador
    ''' </summary>
    ''' <param name="id_producto_x_item_presupuesto">identificador</param>
    Public Sub getProducto_x_Item_Presupuesto(ByVal id_producto_x_item_presupuesto As Long)

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' The inner join with Productos means a link whose product row is missing returns no row.
        query = "SELECT pip.id_producto_x_item_presupuesto, "
        query = query & "pip.fk_id_producto, "
        query = query & "pip.fk_id_item_presupuesto, "
        query = query & "p.des_producto "
        query = query & "FROM Productos_x_Items_Presupuestos AS pip, "
        query = query & "Productos AS p "
        query = query & "WHERE pip.fk_id_producto = p.id_producto "
        query = query & "AND pip.id_producto_x_item_presupuesto = " & id_producto_x_item_presupuesto & " "

        conPostgreSQL.consultas(query)

        ' Columns are read after closeConection, relying on the connection object keeping the
        ' fetched row.
        conPostgreSQL.closeConection()

        v_id_producto_x_item_presupuesto = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_Producto_x_item_presupuesto"))
        v_fk_id_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto"))
        v_fk_id_item_presupuesto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_item_presupuesto"))
        v_des_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto"))
    End Sub

    ''' <summary>
    ''' Permite saber si existe un producto en un item de presupuesto
    ''' </summary>
    ''' <param name="idItemPresupuesto">identificador único</param>
    ''' <returns>Devuelve un valor bool con el resultado de la operación</returns>
    Public Function existeProducto_x_Item_en_Presupuestos(ByVal idItemPresupuesto As Long) As Boolean

        ' Looks up by budget item rather than by link id and loads the fields only when a row is
        ' found; on False the previous values remain.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT pip.id_producto_x_item_presupuesto, "
        query = query & "pip.fk_id_producto, "
        query = query & "pip.fk_id_item_presupuesto, "
        query = query & "p.des_producto "
        query = query & "FROM Productos_x_Items_Presupuestos AS pip, "
        query = query & "Productos AS p "
        query = query & "WHERE pip.fk_id_producto = p.id_producto "
        ' If an item has several products, no ORDER BY decides which row's values are copied.
        query = query & "AND pip.fk_id_item_presupuesto = " & idItemPresupuesto & " "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existeProducto_x_Item_en_Presupuestos = False
        Else
            v_id_producto_x_item_presupuesto = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_producto_x_item_presupuesto"))
            v_fk_id_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto"))
            v_fk_id_item_presupuesto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_item_presupuesto"))
            v_des_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto"))
            existeProducto_x_Item_en_Presupuestos = True
        End If

        conPostgreSQL.closeConection()


    End Function

    ''' <summary>
    ''' Permite devolver el nombre completo del producto
    ''' </summary>
    Public Function getcod_producto_y_des_producto_x_Item_Presupuesto(ByVal id_item_presupuesto As Long) As String


        ' Returns code and description joined by " - ", for example cod_producto "A12" and
        ' des_producto "Tornillo" give "A12 - Tornillo".
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query = query & "p.id_producto, "
        query = query & "p.cod_producto, "
        query = query & "p.des_producto "
        query = query & "FROM Productos_x_Items_Presupuestos AS pip, "
        query = query & "Productos AS p "
        query = query & "WHERE pip.fk_id_producto = p.id_producto "
        query = query & "AND pip.fk_id_item_presupuesto = " & id_item_presupuesto & " "

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        ' Side effect: v_fk_id_producto is overwritten with the product id of this item, so later
        ' getfk_id_producto calls return it.
        v_fk_id_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_producto"))


        Return util.obtenerValorNoNulo(conPostgreSQL.getCampo("cod_producto")) & " - " & util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto"))

    End Function

#Region "getters de Producto_x_Item_Presupuesto"

    ''' <summary>
    ''' With Option Strict Off the String field is converted to Long on return, so an empty string
    ''' left by nuevoProducto_x_Item_Presupuesto raises InvalidCastException; the other Long getters
    ''' behave the same.
    ''' </summary>
    Public Function getid_producto_x_item_presupuesto() As Long
        getid_producto_x_item_presupuesto = v_id_producto_x_item_presupuesto
    End Function

    Public Function getdes_producto() As String
        getdes_producto = v_des_producto
    End Function

    Public Function getfk_id_producto() As Long
        getfk_id_producto = v_fk_id_producto
    End Function

    Public Function getfk_id_item_presupuesto() As Long
        getfk_id_item_presupuesto = v_fk_id_item_presupuesto
    End Function

#End Region

    ''' <summary>
    ''' Permite la eliminación de un registro
    ''' </summary>
    Public Function eliminarProducto_x_Item_Presupuesto(ByVal idItem_presupuesto As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' Removes all product links of the given budget item in one statement, not a single link.
        query = "DELETE "
        query = query & "FROM Productos_x_Items_Presupuestos "
        query = query & "WHERE (fk_id_item_presupuesto = " & idItem_presupuesto & ") "

        eliminarProducto_x_Item_Presupuesto = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Permite saber si existe un producto depende de otros en un item_presupuesto
    ''' </summary>
    ''' <param name="idProducto">identificador</param>
    ''' <returns>Devuelve un valor bool con el resultado de la operación</returns>
    Public Function existeProducto_en_Item_Presupuesto(ByVal idProducto As Long) As Boolean

        ' True when at least one item row references idProducto; SELECT * is fetched only to test
        ' whether the result is empty.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM Productos_x_Items_Presupuestos "
        query = query & "WHERE (fk_id_producto = " & idProducto & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existeProducto_en_Item_Presupuesto = False
        Else
            existeProducto_en_Item_Presupuesto = True
        End If

        conPostgreSQL.closeConection()

    End Function


End Class
