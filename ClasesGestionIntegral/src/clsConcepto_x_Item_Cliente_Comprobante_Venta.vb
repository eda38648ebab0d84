' Stores and reads the link between a sales concept and an item of a customer sales voucher, kept
' in Conceptos_x_Items_Clientes_Comprobantes_Ventas. State lives in four String fields.
' nuevoConcepto_x_Item_Comprobante_Venta clears them, and the setters fill the two foreign keys
' for guardar to insert. The get and existe methods reload the fields from a join with
' Conceptos_Ventas, and the typed getters return them. Every database method replaces the
' conPostgreSQL object shared with the other classes, opens it, runs one statement and closes it,
' so no connection stays open between calls.
Imports ClasesConexionGestionIntegral

Public Class clsConcepto_x_Item_Cliente_Comprobante_Venta

    Private util As New clsUtilidades
    Private MensajedeError As String
    Private query As String

    ''' <summary>
    ''' The fields are held as String and turned into Long by the getters through implicit
    ''' conversion. A getter called while its field is still the empty string left by nuevo...
    ''' therefore throws instead of returning 0.
    ''' </summary>
    Private v_id_concepto_x_item_cliente_comprobante_venta As String
    Private v_fk_id_item_cliente_comprobante_venta As String
    Private v_fk_id_concepto_venta As String
    Private v_des_concepto_venta As String

    Public Sub nuevoConcepto_x_Item_Comprobante_Venta()
        v_id_concepto_x_item_cliente_comprobante_venta = ""
        v_des_concepto_venta = ""
        v_fk_id_concepto_venta = ""
        v_fk_id_item_cliente_comprobante_venta = ""
    End Sub

    ''' <summary>
    ''' Inserts only the two foreign keys, so the link's own id is left to the table's default. Both
    ''' setters must have run first, because CLng on the empty strings that nuevo... leaves throws
    ''' before the statement is built. Returns whatever insercion reports.
    ''' </summary>
    Public Function guardarConcepto_x_Item_Comprobante_Venta() As Boolean
        Dim boolRetorno As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "INSERT INTO Conceptos_x_Items_Clientes_Comprobantes_Ventas "
        query &= "(fk_id_concepto_venta, "
        query &= "fk_id_item_cliente_comprobante_venta) "
        query &= "VALUES (" & CLng(v_fk_id_concepto_venta) & ", "
        query &= CLng(v_fk_id_item_cliente_comprobante_venta) & ") "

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
    ''' CLng runs here, so a non-numeric id fails at set time rather than at insert. The Long is
    ''' stored back as its digit string: "0042" becomes "42".
    ''' </summary>
    Public Sub setfk_id_concepto_venta(ByVal fk_id_concepto_venta As String)
        v_fk_id_concepto_venta = CLng(fk_id_concepto_venta)
    End Sub

    Public Sub setfk_id_item_cliente_comprobante_venta(ByVal fk_id_item_cliente_comprobante_venta As String)
        v_fk_id_item_cliente_comprobante_venta = CLng(fk_id_item_cliente_comprobante_venta)
    End Sub

    ''' <summary>
    ''' Loads one link by its own id, joined to Conceptos_Ventas to bring the concept description as
    ''' well. The fields are read after closeConection, from the result that consultas left in
    ''' conPostgreSQL. The id goes through obtenerNumeroNoNulo and the other three values through
    ''' obtenerValorNoNulo.
    ''' </summary>
    Public Sub getConcepto_x_Item_Comprobante_Venta(ByVal id_concepto_x_item_cliente_comprobante_venta As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT ciccv.id_concepto_x_item_cliente_comprobante_venta, "
        query &= "ciccv.fk_id_concepto_venta, "
        query &= "ciccv.fk_id_item_cliente_comprobante_venta, "
        query &= "cv.des_concepto_venta "
        query &= "FROM Conceptos_x_Items_Clientes_Comprobantes_Ventas AS ciccv, "
        query &= "Conceptos_Ventas AS cv "
        query &= "WHERE ciccv.fk_id_concepto_venta = cv.id_concepto_venta "
        query &= "AND ciccv.id_concepto_x_item_cliente_comprobante_venta = " & id_concepto_x_item_cliente_comprobante_venta & " "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        v_id_concepto_x_item_cliente_comprobante_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_concepto_x_item_cliente_comprobante_venta"))
        v_fk_id_concepto_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_concepto_venta"))
        v_fk_id_item_cliente_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_item_cliente_comprobante_venta"))
        v_des_concepto_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_concepto_venta"))

    End Sub

    ''' <summary>
    ''' Looks the link up by item id, not link id, and fills only the description and concept id.
    ''' The link id and item id fields keep their earlier values. On no match it returns False and
    ''' changes no field. If several links share the item, the values come from whichever row
    ''' getCampo exposes.
    ''' </summary>
    Public Function existeConcepto_x_Item_Cliente_Comprobante_Venta(ByVal id_item_cliente_comprobante_venta As Long) As Boolean
        Dim boolRetorno As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT ciccv.id_concepto_x_item_cliente_comprobante_venta, "
        query &= "ciccv.fk_id_concepto_venta, "
        query &= "cv.des_concepto_venta "
        query &= "FROM Conceptos_x_Items_Clientes_Comprobantes_Ventas AS ciccv, "
        query &= "Conceptos_Ventas AS cv "
        query &= "WHERE ciccv.fk_id_concepto_venta = cv.id_concepto_venta "
        query &= "AND ciccv.fk_id_item_cliente_comprobante_venta = " & id_item_cliente_comprobante_venta & " "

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

    Public Function getid_concepto_x_item_cliente_comprobante_venta() As Long
        Return v_id_concepto_x_item_cliente_comprobante_venta
    End Function

    Public Function getdes_concepto_venta() As String
        Return v_des_concepto_venta
    End Function

    Public Function getfk_id_concepto_venta() As Long
        Return v_fk_id_concepto_venta
    End Function

    Public Function getfk_id_item_cliente_comprobante_venta() As Long
        Return v_fk_id_item_cliente_comprobante_venta
    End Function

    ''' <summary>
    ''' Deletes every link of the given item, not a single link by its own id.
    ''' </summary>
    Public Function eliminarConcepto_x_Item_Cliente_Comprobante_Venta(ByVal iditem_cliente_comprobante_venta As Long) As Boolean
        Dim boolRetorno As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query &= "FROM Conceptos_x_Items_Clientes_Comprobantes_Ventas "
        query &= "WHERE (fk_id_item_cliente_comprobante_venta = " & iditem_cliente_comprobante_venta & ") "

        boolRetorno = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

        Return boolRetorno
    End Function

    ''' <summary>
    ''' In one statement, the IN subquery deletes the links of every item whose row in
    ''' items_clientes_comprobantes_ventas carries this customer id. A customer with no items
    ''' deletes nothing, and the result still comes from eliminacion.
    ''' </summary>
    Public Function eliminarConcepto_x_Item_Cliente_Comprobante_Venta_xIDCliente(ByVal idCliente As Long) As Boolean
        Dim boolRetorno As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query &= "FROM Conceptos_x_Items_Clientes_Comprobantes_Ventas "
        query &= "WHERE fk_id_item_cliente_comprobante_venta IN (SELECT id_item_cliente_comprobante_venta "
        query &= "FROM items_clientes_comprobantes_ventas "
        query &= "WHERE (fk_id_cliente = " & idCliente & ")) "

        boolRetorno = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

        Return boolRetorno
    End Function

End Class
