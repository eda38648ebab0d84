' Holds one order line of Items_Pedidos: quantity, net amount, VAT and discount percentages, an
' amount named imp_int, and the owning order id. Setters keep the raw text, and guardarItem_Pedido
' converts and inserts it. getItem_Pedido reloads every field from one row, and the typed getters
' convert the stored text back to Double or Long. eliminarItem_Pedido_x_idPedido works on a whole
' order at once. Each database call reassigns, opens and closes the shared conPostgreSQL.
Imports ClasesConexionGestionIntegral

Public Class clsItem_Pedido

    Private util As New clsUtilidades
    Private MensajedeError As String
    Private query As String

    ''' <summary>
    ''' All values are kept as String; nuevoItem_Pedido resets them to empty, which both the getters
    ''' and guardar reject with a conversion error.
    ''' </summary>
    Private v_id_item_pedido As String
    Private v_can_item_pedido As String
    Private v_imp_neto_item_pedido As String
    Private v_porc_iva_item_pedido As String
    Private v_imp_int_item_pedido As String
    Private v_porc_desc_item_pedido As String
    Private v_fk_id_pedido As String

    Public Sub nuevoItem_Pedido()
        v_id_item_pedido = ""
        v_can_item_pedido = ""
        v_imp_neto_item_pedido = ""
        v_imp_int_item_pedido = ""
        v_fk_id_pedido = ""
        v_porc_iva_item_pedido = ""
        v_porc_desc_item_pedido = ""
    End Sub

    ''' <summary>
    ''' Builds the full statement before opening the connection. Every setter must have been called,
    ''' because CDbl and CLng throw on the empty strings left by nuevoItem_Pedido. The item id is
    ''' not in the column list and is left to the table default.
    ''' </summary>
    Public Function guardarItem_Pedido() As Boolean
        Dim boolRetorno As Boolean

        query = "INSERT INTO Items_Pedidos "
        query &= "(can_item_pedido, "
        query &= "porc_iva_item_pedido, "
        query &= "imp_neto_item_pedido, "
        query &= "imp_int_item_pedido, "
        query &= "porc_desc_item_pedido, "
        query &= "fk_id_pedido) "
        ' CDbl parses the stored text with the current culture, and ToString with InvariantCulture
        ' always writes a dot decimal. In a comma-decimal culture, "21,5" becomes 21.5 in the SQL,
        ' where a comma would have split it into two values.
        query &= "VALUES (" & CDbl(v_can_item_pedido).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= CDbl(v_porc_iva_item_pedido).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= CDbl(v_imp_neto_item_pedido).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= CDbl(v_imp_int_item_pedido).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= CDbl(v_porc_desc_item_pedido).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        ' The order id is sent as a whole number, so "12" is accepted but "12,5" is converted by
        ' CLng rather than kept as entered.
        query &= CLng(v_fk_id_pedido) & ") "

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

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
    ''' The setters store text without checking it, so a bad value only surfaces later, when
    ''' guardarItem_Pedido or a getter converts it.
    ''' </summary>
    Public Sub setimp_neto_item_pedido(ByVal imp_neto_item_pedido As String)
        v_imp_neto_item_pedido = imp_neto_item_pedido
    End Sub
    Public Sub setimp_int_item_pedido(ByVal imp_int_item_pedido As String)
        v_imp_int_item_pedido = imp_int_item_pedido
    End Sub
    Public Sub setporc_desc_item_pedido(ByVal porc_desc_item_pedido As String)
        v_porc_desc_item_pedido = porc_desc_item_pedido
    End Sub

    Public Sub setcan_item_pedido(ByVal can_item_pedido As String)
        v_can_item_pedido = can_item_pedido
    End Sub
    Public Sub setfk_id_pedido(ByVal fk_id_pedido As String)
        v_fk_id_pedido = fk_id_pedido
    End Sub
    Public Sub setporc_iva_item_pedido(ByVal porc_iva_item_pedido As String)
        v_porc_iva_item_pedido = porc_iva_item_pedido
    End Sub

    ''' <summary>
    ''' Fills all seven fields from the row with this id, read after closeConection from the result
    ''' that consultas kept. The id goes through obtenerNumeroNoNulo and the others through
    ''' obtenerValorNoNulo.
    ''' </summary>
    Public Sub getItem_Pedido(ByVal id_item_pedido As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT ip.id_item_pedido, "
        query &= "ip.can_item_pedido, "
        query &= "ip.porc_iva_item_pedido, "
        query &= "ip.imp_neto_item_pedido, "
        query &= "ip.imp_int_item_pedido, "
        query &= "ip.porc_desc_item_pedido, "
        query &= "ip.fk_id_pedido "
        query &= "FROM Items_Pedidos AS ip "
        query &= "WHERE ip.id_item_pedido = " & id_item_pedido & " "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        v_id_item_pedido = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_item_pedido"))
        v_can_item_pedido = util.obtenerValorNoNulo(conPostgreSQL.getCampo("can_item_pedido"))
        v_imp_neto_item_pedido = util.obtenerValorNoNulo(conPostgreSQL.getCampo("imp_neto_item_pedido"))
        v_porc_iva_item_pedido = util.obtenerValorNoNulo(conPostgreSQL.getCampo("porc_iva_item_pedido"))
        v_imp_int_item_pedido = util.obtenerValorNoNulo(conPostgreSQL.getCampo("imp_int_item_pedido"))
        v_porc_desc_item_pedido = util.obtenerValorNoNulo(conPostgreSQL.getCampo("porc_desc_item_pedido"))
        v_fk_id_pedido = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_pedido"))

    End Sub

    Public Function getid_item_pedido() As Long
        Return v_id_item_pedido
    End Function

    ''' <summary>
    ''' Implicit String to Double conversion follows the current culture, the same rule CDbl uses in
    ''' guardarItem_Pedido.
    ''' </summary>
    Public Function getimp_neto_item_pedido() As Double
        Return v_imp_neto_item_pedido
    End Function

    Public Function getcan_item_pedido() As Double
        Return v_can_item_pedido
    End Function
    Public Function getimp_int_item_pedido() As Double
        Return v_imp_int_item_pedido
    End Function
    Public Function getporc_desc_item_pedido() As Double
        Return v_porc_desc_item_pedido
    End Function

    Public Function getporc_iva_item_pedido() As Double
        Return v_porc_iva_item_pedido
    End Function

    Public Function getfk_id_pedido() As Long
        Return v_fk_id_pedido
    End Function

    ''' <summary>
    ''' Deletes every item of the order in one statement. Concept links in Conceptos_x_Items_Pedidos
    ''' are removed separately, one item id at a time, through clsConcepto_x_Item_Pedido.
    ''' </summary>
    Public Function eliminarItem_Pedido_x_idPedido(ByVal idPedido As Long) As Boolean
        Dim boolRetorno As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query &= "FROM Items_Pedidos "
        query &= "WHERE (fk_id_pedido = " & idPedido & ") "

        boolRetorno = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

        Return boolRetorno
    End Function

End Class
