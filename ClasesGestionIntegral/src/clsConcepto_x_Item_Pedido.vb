' Same pattern as the voucher-item link class, here for the link between a sales concept and an
' order item in Conceptos_x_Items_Pedidos. Four String fields hold the state.
' nuevoConcepto_x_item_pedido clears them, the setters fill the foreign keys for guardar, and the
' get and existe methods refill the fields from a join with Conceptos_Ventas. Each database method
' reassigns the shared conPostgreSQL, opens it, runs one statement and closes it.
Imports ClasesConexionGestionIntegral

Public Class clsConcepto_x_Item_Pedido

    Private util As New clsUtilidades
    Private MensajedeError As String
    Private query As String

    ''' <summary>
    ''' The fields are String but returned as Long by the getters, so reading one while it is still
    ''' empty after nuevo... throws.
    ''' </summary>
    Private v_id_concepto_x_item_pedido As String
    Private v_fk_id_item_pedido As String
    Private v_fk_id_concepto_venta As String
    Private v_des_concepto_venta As String

    Public Sub nuevoConcepto_x_item_pedido()
        v_id_concepto_x_item_pedido = ""
        v_des_concepto_venta = ""
        v_fk_id_concepto_venta = ""
        v_fk_id_item_pedido = ""
    End Sub

    ''' <summary>
    ''' Only the two foreign keys are inserted, so the link id comes from the table. Both setters
    ''' must have been called, since CLng on an empty string throws.
    ''' </summary>
    Public Function guardarConcepto_x_item_pedido() As Boolean
        Dim boolRetorno As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "INSERT INTO Conceptos_x_Items_Pedidos "
        query &= "(fk_id_concepto_venta, "
        query &= "fk_id_item_pedido) "
        query &= "VALUES (" & CLng(v_fk_id_concepto_venta) & ", "
        query &= CLng(v_fk_id_item_pedido) & ") "

        boolRetorno = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()

        Return boolRetorno

    End Function

    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub
    ''' <summary>
    ''' Converting here makes bad input fail on set. The stored value is the normalised digit
    ''' string, so " 7" is kept as "7".
    ''' </summary>
    Public Sub setfk_id_concepto_venta(ByVal fk_id_concepto_venta As String)
        v_fk_id_concepto_venta = CLng(fk_id_concepto_venta)
    End Sub

    Public Sub setfk_id_item_pedido(ByVal fk_id_item_pedido As String)
        v_fk_id_item_pedido = CLng(fk_id_item_pedido)
    End Sub

    ''' <summary>
    ''' The row values are taken after closeConection from what consultas kept in conPostgreSQL.
    ''' Only the id goes through obtenerNumeroNoNulo.
    ''' </summary>
    Public Sub getConcepto_x_item_pedido(ByVal id_concepto_x_item_pedido As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT cicv.id_concepto_x_item_pedido, "
        query &= "cicv.fk_id_concepto_venta, "
        query &= "cicv.fk_id_item_pedido, "
        query &= "cv.des_concepto_venta "
        query &= "FROM Conceptos_x_Items_Pedidos AS cicv, "
        query &= "Conceptos_Ventas AS cv "
        query &= "WHERE cicv.fk_id_concepto_venta = cv.id_concepto_venta "
        query &= "AND cicv.id_concepto_x_item_pedido = " & id_concepto_x_item_pedido & " "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        v_id_concepto_x_item_pedido = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_concepto_x_item_pedido"))
        v_fk_id_concepto_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_concepto_venta"))
        v_fk_id_item_pedido = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_item_pedido"))
        v_des_concepto_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_concepto_venta"))

    End Sub

    ''' <summary>
    ''' Searches by order item id and, on a match, refreshes only the description and concept id. It
    ''' returns False and leaves every field untouched when the item has no linked concept.
    ''' </summary>
    Public Function existeConcepto_x_item_pedido(ByVal id_item_pedido As Long) As Boolean
        Dim boolRetorno As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT cicv.id_concepto_x_item_pedido, "
        query &= "cicv.fk_id_concepto_venta, "
        query &= "cv.des_concepto_venta "
        query &= "FROM Conceptos_x_Items_Pedidos AS cicv, "
        query &= "Conceptos_Ventas AS cv "
        query &= "WHERE cicv.fk_id_concepto_venta = cv.id_concepto_venta "
        query &= "AND cicv.fk_id_item_pedido = " & id_item_pedido & " "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        If conPostgreSQL.estaVacio Then
            boolRetorno = False
        Else
            boolRetorno = True
            v_des_concepto_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_concepto_venta"))
            v_fk_id_concepto_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_concepto_venta"))
        End If

        Return boolRetorno
    End Function

    Public Function getid_concepto_x_item_pedido() As Long
        Return v_id_concepto_x_item_pedido
    End Function

    Public Function getdes_concepto_venta() As String
        Return v_des_concepto_venta
    End Function

    Public Function getfk_id_concepto_venta() As Long
        Return v_fk_id_concepto_venta
    End Function

    Public Function getfk_id_item_pedido() As Long
        Return v_fk_id_item_pedido
    End Function

    ''' <summary>
    ''' Removes all concept links of one order item in one statement.
    ''' </summary>
    Public Function eliminarConcepto_x_item_pedido(ByVal iditem_pedido As Long) As Boolean
        Dim boolRetorno As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query &= "FROM Conceptos_x_Items_Pedidos "
        query &= "WHERE (fk_id_item_pedido = " & iditem_pedido & ") "

        boolRetorno = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

        Return boolRetorno
    End Function

End Class
