' Keeps one line item of a production order in string fields and stores it in
' Ordenes_Produccion_Items, each item pointing to an order, a product and a deposit. Callers clear
' it with nuevoOrdenProduccionItem, fill it with the set methods and call
' guardarOrdenProduccionItem, which converts the strings to numbers only while building the
' INSERT. getOrdenProduccionItem loads one item together with its product and deposit descriptions
' for the get methods. existeProducto_en_Item checks all items in the table, and
' eliminarOrdenProduccionItem_x_idOrdenProduccion deletes all items of one order. Each database
' method opens and closes its own connection.
Imports System.Data.OleDb

Public Class clsOrden_Produccion_Item


    Dim util As clsUtilidades
    Private MensajedeError As String
    Private query As String

    ''' <summary>
    ''' Values are kept as strings. The numeric get methods convert with CDbl or CLng on every call,
    ''' so an empty field raises InvalidCastException when read.
    ''' </summary>
    Dim v_id_orden_produccion_item As String
    Dim v_can_orden_produccion_item As String
    Dim v_item_orden_produccion_item As String
    Dim v_imp_neto_orden_produccion_item As String
    Dim v_porc_iva_orden_produccion_item As String
    Dim v_fk_id_orden_produccion As String
    Dim v_fk_id_producto As String
    Dim v_obs_orden_produccion_item As String

    ''' <summary>
    ''' Filled only by getOrdenProduccionItem; these values are never saved.
    ''' </summary>
    Dim v_des_producto As String
    Dim v_cod_producto As String

    Dim v_fk_id_producto_deposito As String
    Dim v_des_producto_deposito As String

    Public Sub New()
        util = New clsUtilidades()
    End Sub

    '-------------------------------------------------------------------------------------------------------------------------------
    ' Limpia las variables de la clase
    '-------------------------------------------------------------------------------------------------------------------------------
    Public Sub nuevoOrdenProduccionItem()


        ' Clears the editable fields only. v_id_orden_produccion_item, v_des_producto,
        ' v_cod_producto and v_des_producto_deposito are not cleared and keep the values of the
        ' last load.
        v_obs_orden_produccion_item = ""

        v_can_orden_produccion_item = ""
        v_imp_neto_orden_produccion_item = ""
        v_fk_id_orden_produccion = ""
        v_fk_id_producto = ""
        v_porc_iva_orden_produccion_item = ""
        v_item_orden_produccion_item = ""
        v_fk_id_producto_deposito = ""

    End Sub
    '-------------------------------------------------------------------------------------
    Public Function guardarOrdenProduccionItem() As Boolean

        ' The statement is built completely before the connection is created, so a failing
        ' conversion stops the method before any connection exists. id_orden_produccion_item is
        ' not supplied and comes from the database side.
        query = "INSERT INTO Ordenes_Produccion_Items "
        query = query & "("
        query = query & "can_orden_produccion_item, "
        query = query & "item_orden_produccion_item, "
        query = query & "porc_iva_orden_produccion_item, "
        query = query & "imp_neto_orden_produccion_item, "
        query = query & "obs_orden_produccion_item, "
        query = query & "fk_id_producto_deposito, "
        query = query & "fk_id_orden_produccion, "
        query = query & "fk_id_producto"
        query = query & ") "
        query = query & "VALUES ("
        ' Quantities, percentages and amounts are parsed with the current culture and written with
        ' InvariantCulture. For example, 21,5 on a comma-decimal culture is written as 21.5.
        query = query & CDbl(v_can_orden_produccion_item).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        ' CInt rounds with ties to even, so 2.5 becomes 2. It raises OverflowException outside the
        ' Integer range.
        query = query & CInt(v_item_orden_produccion_item) & ", "
        query = query & CDbl(v_porc_iva_orden_produccion_item).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & CDbl(v_imp_neto_orden_produccion_item).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        ' The observation text has its single quotes doubled so it stays inside its SQL literal.
        query = query & "'" & Replace(v_obs_orden_produccion_item, "'", "''") & "', "
        query = query & CLng(v_fk_id_producto_deposito) & ", "
        query = query & CLng(v_fk_id_orden_produccion) & ", "
        query = query & CLng(v_fk_id_producto) & ") "

        ' The connection exists only for this insert, and the Boolean from insercion is returned
        ' directly.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        guardarOrdenProduccionItem = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()

    End Function

    '-------------------------------------------------------------------------------------------------------------------------------
    ' Funciones para limpiar y obtener el mensaje de error
    '-------------------------------------------------------------------------------------------------------------------------------
    Public Function getMensajedeError() As String
        getMensajedeError = Me.MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        Me.MensajedeError = ""
    End Sub
    '---------------------------------------------------------------------------------------------------------
    Public Sub setfk_id_producto_deposito(fk_id_producto_deposito As String)
        v_fk_id_producto_deposito = fk_id_producto_deposito
    End Sub


    Public Sub setimp_neto_orden_produccion_item(imp_neto_orden_produccion_item As String)
        v_imp_neto_orden_produccion_item = imp_neto_orden_produccion_item
    End Sub

    Public Sub setcan_orden_produccion_item(can_orden_produccion_item As String)
        v_can_orden_produccion_item = can_orden_produccion_item
    End Sub

    Public Sub setfk_id_orden_produccion(fk_id_orden_produccion As String)
        v_fk_id_orden_produccion = fk_id_orden_produccion
    End Sub

    Public Sub setfk_id_producto(fk_id_producto As String)
        v_fk_id_producto = fk_id_producto
    End Sub

    Public Sub setporc_iva_orden_produccion_item(porc_iva_orden_produccion_item As String)
        v_porc_iva_orden_produccion_item = porc_iva_orden_produccion_item
    End Sub

    Public Sub setobs_orden_produccion_item(obs_orden_produccion_item As String)
        v_obs_orden_produccion_item = obs_orden_produccion_item
    End Sub

    Public Sub setitem_orden_produccion_item(item_orden_produccion_item As String)
        v_item_orden_produccion_item = item_orden_produccion_item
    End Sub
    '---------------------------------------------------------------------------------------------------------
    ' Funciones para obtener los datos
    '---------------------------------------------------------------------------------------------------------
    Public Sub getOrdenProduccionItem(id_orden_produccion_item As Long)

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' Also joins Ordenes_Produccion, although none of its columns is selected. An item is
        ' therefore returned only when its parent order, product and deposit all exist.
        query = "SELECT opi.id_orden_produccion_item, "
        query = query & "opi.can_orden_produccion_item, "
        query = query & "opi.item_orden_produccion_item, "
        query = query & "opi.porc_iva_orden_produccion_item, "
        query = query & "opi.imp_neto_orden_produccion_item, "
        query = query & "opi.obs_orden_produccion_item, "
        query = query & "opi.fk_id_orden_produccion, "
        query = query & "opi.fk_id_producto_deposito, "
        query = query & "pd.des_producto_deposito, "
        query = query & "opi.fk_id_producto, "
        query = query & "p.cod_producto, "
        query = query & "p.des_producto "
        query = query & "FROM Ordenes_Produccion_Items AS opi, "
        query = query & "Productos AS p, "
        query = query & "Productos_Depositos AS pd, "
        query = query & "Ordenes_Produccion AS op "
        query = query & "WHERE opi.fk_id_orden_produccion = op.id_orden_produccion "
        query = query & "AND opi.fk_id_producto = p.id_producto "
        query = query & "AND opi.fk_id_producto_deposito = pd.id_producto_deposito "
        query = query & "AND opi.id_orden_produccion_item = " & id_orden_produccion_item & " "

        conPostgreSQL.consultas(query)
        ' The connection is closed before the getCampo reads, which depend on the row consultas
        ' already retrieved.
        conPostgreSQL.closeConection()

        ' Only the id goes through obtenerNumeroNoNulo. The other numeric columns are stored
        ' through obtenerValorNoNulo and converted later by their get methods.
        v_id_orden_produccion_item = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_orden_produccion_item"))
        v_can_orden_produccion_item = util.obtenerValorNoNulo(conPostgreSQL.getCampo("can_orden_produccion_item"))
        v_imp_neto_orden_produccion_item = util.obtenerValorNoNulo(conPostgreSQL.getCampo("imp_neto_orden_produccion_item"))
        v_porc_iva_orden_produccion_item = util.obtenerValorNoNulo(conPostgreSQL.getCampo("porc_iva_orden_produccion_item"))
        v_fk_id_orden_produccion = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_orden_produccion"))
        v_fk_id_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto"))
        v_item_orden_produccion_item = util.obtenerValorNoNulo(conPostgreSQL.getCampo("item_orden_produccion_item"))
        v_obs_orden_produccion_item = util.obtenerValorNoNulo(conPostgreSQL.getCampo("obs_orden_produccion_item"))

        v_des_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto"))
        v_cod_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cod_producto"))

        v_fk_id_producto_deposito = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto_deposito"))
        v_des_producto_deposito = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto_deposito"))


    End Sub

    Public Function getdes_producto() As String
        getdes_producto = v_des_producto
    End Function

    Public Function getid_orden_produccion_item() As Long
        getid_orden_produccion_item = CLng(v_id_orden_produccion_item)
    End Function

    Public Function getimp_neto_orden_produccion_item() As Double
        ' Converted on each call with CDbl, which parses using the current culture.
        getimp_neto_orden_produccion_item = CDbl(v_imp_neto_orden_produccion_item)
    End Function

    Public Function getcan_orden_produccion_item() As Double
        getcan_orden_produccion_item = CDbl(v_can_orden_produccion_item)
    End Function

    Public Function getporc_iva_orden_produccion_item() As Double
        getporc_iva_orden_produccion_item = CDbl(v_porc_iva_orden_produccion_item)
    End Function

    Public Function getfk_id_orden_produccion() As Long
        ' CLng raises InvalidCastException when no item has been loaded since
        ' nuevoOrdenProduccionItem.
        getfk_id_orden_produccion = CLng(v_fk_id_orden_produccion)
    End Function

    Public Function getfk_id_producto() As Long
        getfk_id_producto = CLng(v_fk_id_producto)
    End Function

    Public Function getitem_orden_produccion_item() As String
        ' Returned as the stored string, unlike the quantity and amounts, which are converted to
        ' Double.
        getitem_orden_produccion_item = v_item_orden_produccion_item
    End Function

    Public Function getobs_orden_produccion_item() As String
        getobs_orden_produccion_item = v_obs_orden_produccion_item
    End Function

    Public Function getcod_producto() As String
        getcod_producto = v_cod_producto
    End Function

    Public Function getdes_producto_deposito() As String
        getdes_producto_deposito = v_des_producto_deposito
    End Function

    Public Function getfk_id_producto_deposito() As String
        getfk_id_producto_deposito = v_fk_id_producto_deposito
    End Function
    '---------------------------------------------------------------------------------------------------------

    '---------------------------------------------------------------------------------------------------------
    ' Funciones para validar existencia de valores
    '---------------------------------------------------------------------------------------------------------
    Public Function existeProducto_en_Item(ByVal idProducto As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' Returns True when any item of any order references the product and False when none does.
        ' MensajedeError is not set here.
        query = "SELECT * "
        query = query & "FROM Ordenes_Produccion_Items "
        query = query & "WHERE (fk_id_producto = " & idProducto & ") "
        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existeProducto_en_Item = False
        Else
            existeProducto_en_Item = True
        End If
        conPostgreSQL.closeConection()

    End Function
    '---------------------------------------------------------------------------------------------------------
    ' ************************ ELIMINAR ITEMS DE UNA ORDEN DE PRODUCCION ***********************
    '---------------------------------------------------------------------------------------------------------
    Public Function eliminarOrdenProduccionItem_x_idOrdenProduccion(idOrdenProduccion As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' Deletes every item of the given order in one statement and returns the Boolean from
        ' eliminacion. An order with no items runs a DELETE that matches no rows.
        query = "DELETE "
        query = query & "FROM Ordenes_Produccion_Items "
        query = query & "WHERE (fk_id_orden_produccion = " & idOrdenProduccion & ") "

        eliminarOrdenProduccionItem_x_idOrdenProduccion = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

    End Function
    '---------------------------------------------------------------------------------------------------------


End Class
