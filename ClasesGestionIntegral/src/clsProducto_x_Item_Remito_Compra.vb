''' <summary>
''' Links products to purchase delivery-note items in the Productos_x_Items_Remitos_Compras table,
''' keeping the ids and product text as strings on the instance. Callers set both ids through the
''' setters, which round them with CLng, then call guardar to build an INSERT from those fields. The
''' two loaders fill the fields from a join with Productos, and the getters turn the strings back
''' into Long. Other queries return a value directly and leave the fields alone. Every database
''' method replaces the shared mdlClasesSistema.conPostgreSQL, opens it, runs one statement and
''' closes it, so each call stands on its own.
''' </summary>
Public Class clsProducto_x_Item_Remito_Compra
    Dim util As clsUtilidades = New clsUtilidades
    Dim MensajedeError As String
    ''' <summary>
    ''' Shared by every method and rebuilt from scratch in each one, so a query never carries over
    ''' text from an earlier call.
    ''' </summary>
    Dim query As String

    ''' <summary>
    ''' Ids are kept as text and turned into Long only by the getters and by guardar, so a bad value
    ''' fails when it is read, not when it is stored.
    ''' </summary>
    Dim v_id_producto_x_item_remito_compra As String
    Dim v_fk_id_item_remito_compra As String
    Dim v_fk_id_producto As String
    Dim v_des_producto As String
    Dim v_cod_producto As String

    ''' <summary>
    ''' Resets the record fields to "" but leaves MensajedeError and the query field untouched.
    ''' </summary>
    Public Sub nuevoProducto_x_Item_Remito_Compra()
        v_id_producto_x_item_remito_compra = ""
        v_des_producto = ""
        v_fk_id_producto = ""
        v_fk_id_item_remito_compra = ""
        v_cod_producto = ""
    End Sub

    Public Function guardarProducto_x_Item_Remito_Compra() As Boolean

        ' Every method replaces the shared connection object with a new one and closes it
        ' before returning.
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        query = "INSERT INTO Productos_x_Items_Remitos_Compras "
        query = query + "(fk_id_producto, "
        query = query + "fk_id_item_remito_compra) "
        ' Requires setfk_id_producto and setfk_id_item_remito_compra first. After nuevo the
        ' ids are "", and CLng("") throws InvalidCastException.
        query = query + "VALUES (" & CLng(v_fk_id_producto) & ", "
        ' Both ids go into the SQL as Long values, so only digits and a sign can reach the
        ' statement text.
        query = query & CLng(v_fk_id_item_remito_compra) & ") "

        ' The connection is opened only after the INSERT text is built, so a CLng failure above
        ' throws before any connection is opened.
        mdlClasesSistema.conPostgreSQL.openConection("")
        ' The Boolean from insercion is kept and returned only after the connection is closed.
        Dim resultado As Boolean = conPostgreSQL.insercion(query)

        conPostgreSQL.closeConection()
        Return resultado
    End Function

    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setfk_id_producto(ByVal fk_id_producto As String)
        ' CLng rounds before storing as text. Example: "7.5" becomes "8" and "6.5" becomes
        ' "6". Non-numeric text throws.
        v_fk_id_producto = CLng(fk_id_producto)
    End Sub

    ''' <summary>
    ''' Rounds the same way as setfk_id_producto. Example: "3.5" becomes "4" and "2.5" becomes "2".
    ''' </summary>
    Public Sub setfk_id_item_remito_compra(ByVal fk_id_item_remito_compra As String)
        v_fk_id_item_remito_compra = CLng(fk_id_item_remito_compra)
    End Sub

    ''' <summary>
    ''' Looks up one link by its own id. The inner join with Productos means a link whose product
    ''' row is missing is treated as no match.
    ''' </summary>
    Public Sub getProducto_x_Item_Remito_Compra(ByVal id_producto_x_item_remito_compra As Long)

        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT pirc.id_producto_x_item_remito_compra, "
        query = query + "pirc.fk_id_producto, "
        query = query + "pirc.fk_id_item_remito_compra, "
        query = query + "p.des_producto "
        query = query + "FROM Productos_x_Items_Remitos_Compras AS pirc, "
        query = query + "Productos AS p "
        query = query + "WHERE pirc.fk_id_producto = p.id_producto "
        query = query + "AND pirc.id_producto_x_item_remito_compra = " & id_producto_x_item_remito_compra & " "
        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        ' Assigned whether or not a row matched. cod_producto is not loaded.
        v_id_producto_x_item_remito_compra = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_Producto_x_item_remito_compra"))
        v_fk_id_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto"))
        v_fk_id_item_remito_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_item_remito_compra"))
        v_des_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto"))

    End Sub

    ''' <summary>
    ''' Keyed by the item id, not the link id, and it changes no field on the instance.
    ''' </summary>
    Public Function getdes_producto_y_cod_producto_x_Item_Remito_Compra(ByVal id_item_remito_compra As Long) As String

        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT "
        query = query + "p.cod_producto, "
        query = query + "p.des_producto "
        query = query + "FROM Productos_x_Items_Remitos_Compras AS pirc, "
        query = query + "Productos AS p "
        query = query + "WHERE pirc.fk_id_producto = p.id_producto "
        query = query + "AND pirc.fk_id_item_remito_compra = " & id_item_remito_compra & " "
        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        ' The order is description then code, the reverse of the sale class. Example: "Bolt -
        ' P1".
        Return util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto")) & " - " & util.obtenerValorNoNulo(conPostgreSQL.getCampo("cod_producto"))

    End Function

    ''' <summary>
    ''' Also keyed by the item id. Because of the join, p.id_producto equals the link's
    ''' fk_id_producto, and no instance field is touched.
    ''' </summary>
    Public Function getidProducto_x_Item_Remito_Compra(ByVal id_item_remito_compra As Long) As Long

        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT "
        query = query + "p.id_producto "
        query = query + "FROM Productos_x_Items_Remitos_Compras AS pirc, "
        query = query + "Productos AS p "
        query = query + "WHERE pirc.fk_id_producto = p.id_producto "
        query = query + "AND pirc.fk_id_item_remito_compra = " & id_item_remito_compra & " "

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        ' Read as text and converted implicitly to the Long return type.
        Return util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_producto"))

    End Function

    ''' <summary>
    ''' Only getProducto_x_Item_Remito_Compra and
    ''' existeProducto_en_Item_Remito_Compra_x_IDItemRemitoCompra fill this field. nuevo leaves it
    ''' as "".
    ''' </summary>
    Public Function getid_producto_x_item_remito_compra() As Long
        Return v_id_producto_x_item_remito_compra
    End Function

    ''' <summary>
    ''' Filled by both loaders and reset to "" by nuevo.
    ''' </summary>
    Public Function getdes_producto() As String
        Return v_des_producto
    End Function

    Public Function getfk_id_producto() As Long
        ' String fields convert implicitly to Long. After nuevo, the empty string throws
        ' InvalidCastException.
        Return v_fk_id_producto
    End Function

    Public Function getfk_id_item_remito_compra() As Long
        Return v_fk_id_item_remito_compra
    End Function

    Public Function eliminarProducto_x_Item_Remito_Compra(ByVal idItem_remito_compra As Long) As Boolean
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "DELETE "
        query = query + "FROM Productos_x_Items_Remitos_Compras "
        ' Removes every link of the delivery-note item, not one link by its own id.
        query = query + "WHERE (fk_id_item_remito_compra = " & idItem_remito_compra & ") "
        ' Returns whatever eliminacion reports, after the connection is closed.
        Dim resultado As Boolean = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()
        Return resultado
    End Function

    ''' <summary>
    ''' Checks whether the product is still linked to any delivery-note line. SELECT * is used only
    ''' to test whether any row exists.
    ''' </summary>
    Public Function existeProducto_en_Item_Remito_Compra(ByVal idProducto As Long) As Boolean

        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        ' Every column is fetched, but only estaVacio is checked.
        query = "SELECT * "
        query = query + "FROM Productos_x_Items_Remitos_Compras "
        ' True when any delivery-note line links this product.
        query = query + "WHERE (fk_id_producto = " & idProducto & ") "
        conPostgreSQL.consultas(query)

        Dim resultado As Boolean
        If conPostgreSQL.estaVacio = True Then
            resultado = False
        Else
            resultado = True
        End If
        conPostgreSQL.closeConection()

        Return resultado

    End Function

    ''' <summary>
    ''' Loads the link by item id, unlike getProducto_x_Item_Remito_Compra, which uses the link id.
    ''' It returns whether a link exists.
    ''' </summary>
    Public Function existeProducto_en_Item_Remito_Compra_x_IDItemRemitoCompra(ByVal idIRC As Long) As Boolean

        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT pirc.id_producto_x_item_remito_compra, "
        query = query + "pirc.fk_id_producto, "
        query = query + "pirc.fk_id_item_remito_compra, "
        query = query + "p.des_producto, "
        query = query + "p.cod_producto "
        query = query + "FROM Productos_x_Items_Remitos_Compras AS pirc, "
        query = query + "Productos AS p "
        query = query + "WHERE pirc.fk_id_producto = p.id_producto "
        query = query + "AND (fk_id_item_remito_compra = " & idIRC & ") "

        conPostgreSQL.consultas(query)

        Dim resultado As Boolean
        If conPostgreSQL.estaVacio = True Then
            resultado = False
        Else
            resultado = True
            ' Fields change only when a row is found. On False the earlier values remain.
            v_id_producto_x_item_remito_compra = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_Producto_x_item_remito_compra"))
            v_fk_id_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto"))
            v_fk_id_item_remito_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_item_remito_compra"))
            v_des_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto"))

        End If
        ' Closed in both branches, after the fields have been read from the result.
        conPostgreSQL.closeConection()

        Return resultado

    End Function

End Class
