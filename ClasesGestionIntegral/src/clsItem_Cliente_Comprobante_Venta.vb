' Holds one client's sale item (quantity, VAT percentage, net amount, expiry date and client id)
' as strings and moves it to and from items_clientes_comprobantes_ventas. Values come in as text
' through the setters or are loaded by getItemClienteComprobanteVenta. They become numbers only
' when the INSERT is built or a getter is called, and guardarItemClienteComprobanteVenta writes
' them. actualizarImporte and eliminarItemClienteComprobanteVenta_x_idCliente change rows directly
' by id and leave the fields untouched. Call nuevoItemClienteComprobanteVenta before filling a new
' item so that no value left from an earlier load gets saved.
Imports ClasesConexionGestionIntegral
Imports System.Globalization
Public Class clsItem_Cliente_Comprobante_Venta

    Private util As New clsUtilidades

    Private MensajedeError As String
    Private query As String
    ''' <summary>
    ''' Only getItemClienteComprobanteVenta fills the id. guardarItemClienteComprobanteVenta leaves
    ''' it out of the INSERT, so after a save it still holds its previous value.
    ''' </summary>
    Private v_id_item_cliente_comprobante_venta As String
    Private v_can_item_cliente_comprobante_venta As String
    Private v_imp_neto_item_cliente_comprobante_venta As String
    Private v_porc_iva_item_cliente_comprobante_venta As String
    Private v_fk_id_cliente As String
    Private v_fec_caducidad_item_cliente_comprobante_venta As String

    ''' <summary>
    ''' Empties every field, so an expiry date that is never set stays "" and is saved as NULL.
    ''' </summary>
    Public Sub nuevoItemClienteComprobanteVenta()
        v_id_item_cliente_comprobante_venta = ""
        v_can_item_cliente_comprobante_venta = ""
        v_imp_neto_item_cliente_comprobante_venta = ""
        v_fk_id_cliente = ""
        v_porc_iva_item_cliente_comprobante_venta = ""
        v_fec_caducidad_item_cliente_comprobante_venta = ""
    End Sub

    ''' <summary>
    ''' Funcion que permite registrar un nuevo Item_Cliente_Comprobante_Venta
    ''' </summary>
    ''' <returns>Devuelve TRUE en caso de realizar el registro del Item_Cliente_Comprobante_Venta o FALSE si NO se realizo el registro</returns>
    Public Function guardarItemClienteComprobanteVenta() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "INSERT INTO items_clientes_comprobantes_ventas "
        query &= "(can_item_cliente_comprobante_venta, "
        query &= "porc_iva_item_cliente_comprobante_venta, "
        query &= "imp_neto_item_cliente_comprobante_venta, "
        query &= "fec_caducidad_item_cliente_comprobante_venta, "
        query &= "fk_id_cliente) "
        ' CDbl parses each text value with the current culture, and ToString writes it back with
        ' the invariant culture, so the SQL always gets a decimal point. For example, "10,5" typed
        ' under a culture that uses a comma becomes 10.5, whereas a comma in the SQL would split
        ' the value into two columns. Empty or non-numeric text makes CDbl throw before the INSERT
        ' runs.
        query &= "VALUES (" & CDbl(v_can_item_cliente_comprobante_venta).ToString(CultureInfo.InvariantCulture) & ", "
        query &= "" & CDbl(v_porc_iva_item_cliente_comprobante_venta).ToString(CultureInfo.InvariantCulture) & ", "
        query &= "" & CDbl(v_imp_neto_item_cliente_comprobante_venta).ToString(CultureInfo.InvariantCulture) & ", "

        ' In VB a string that was never assigned compares equal to "", so both an unset date and
        ' an empty one are written as NULL.
        If v_fec_caducidad_item_cliente_comprobante_venta = "" Then
            query &= "NULL, "
        Else
            ' Doubling each single quote keeps the text inside the SQL string literal.
            query &= "'" & Replace(v_fec_caducidad_item_cliente_comprobante_venta, "'", "''") & "', "
        End If

        ' CLng throws on empty or non-numeric text, so every save needs a client id.
        query &= "" & CLng(v_fk_id_cliente) & ") "
        Dim blnResultado As Boolean = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return blnResultado
    End Function

    ''' <summary>
    ''' Changes only the net amount of the row with the given id, directly in the table. The
    ''' object's fields are not updated, so getimp_neto_item_cliente_comprobante_venta returns the
    ''' old value until the item is loaded again.
    ''' </summary>
    Public Function actualizarImporte(ByVal IDItemClienteCV As Int64, ByVal dblImporte As Double) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "UPDATE items_clientes_comprobantes_ventas "
        ' The invariant culture makes the decimal separator a point whatever the machine's culture
        ' is.
        query &= "SET imp_neto_item_cliente_comprobante_venta = " & dblImporte.ToString(CultureInfo.InvariantCulture) & " "
        query &= "WHERE (id_item_cliente_comprobante_venta = " & IDItemClienteCV & ")"

        Dim blnResultado As Boolean = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
        Return blnResultado
    End Function

    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function
    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setimp_neto_item_cliente_comprobante_venta(ByVal imp_neto_item_cliente_comprobante_venta As String)
        Me.v_imp_neto_item_cliente_comprobante_venta = imp_neto_item_cliente_comprobante_venta
    End Sub

    Public Sub setcan_item_cliente_comprobante_venta(ByVal can_item_cliente_comprobante_venta As String)
        Me.v_can_item_cliente_comprobante_venta = can_item_cliente_comprobante_venta
    End Sub

    Public Sub setfk_id_cliente(ByVal fk_id_cliente As String)
        Me.v_fk_id_cliente = fk_id_cliente
    End Sub

    Public Sub setporc_iva_item_cliente_comprobante_venta(ByVal porc_iva_item_cliente_comprobante_venta As String)
        Me.v_porc_iva_item_cliente_comprobante_venta = porc_iva_item_cliente_comprobante_venta
    End Sub

    Public Sub setfec_caducidad_item_cliente_comprobante_venta(ByVal fec_caducidad_item_cliente_comprobante_venta As String)
        ' CDate parses the text with the current culture, and Format rewrites it as a four-digit
        ' year, month and day joined by dashes. PostgreSQL reads that form unambiguously in a
        ' quoted date literal. Empty or unparseable text makes CDate throw, so clearing the date
        ' has to go through nuevoItemClienteComprobanteVenta and not through this setter.
        Me.v_fec_caducidad_item_cliente_comprobante_venta = Format(CDate(fec_caducidad_item_cliente_comprobante_venta), "yyyy-MM-dd")
    End Sub

    ''' <summary>
    ''' Funcion que permite obtener todos los datos de un Item_Cliente_Comprobante_Venta
    ''' </summary>
    ''' <param name="id_item_cliente_comprobante_venta">Identificador del Item_Cliente_Comprobante_Venta</param>
    Public Sub getItemClienteComprobanteVenta(ByVal id_item_cliente_comprobante_venta As Int64)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT id_item_cliente_comprobante_venta, "
        query &= "can_item_cliente_comprobante_venta, "
        query &= "porc_iva_item_cliente_comprobante_venta, "
        query &= "imp_neto_item_cliente_comprobante_venta, "
        query &= "fec_caducidad_item_cliente_comprobante_venta, "
        query &= "fk_id_cliente "
        query &= "FROM items_clientes_comprobantes_ventas "
        query &= "WHERE id_item_cliente_comprobante_venta = " & id_item_cliente_comprobante_venta & " "
        ' The fields are copied after closeConection, from the result that consultas left on
        ' conPostgreSQL.
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        v_id_item_cliente_comprobante_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_item_cliente_comprobante_venta"))
        v_can_item_cliente_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("can_item_cliente_comprobante_venta"))
        v_imp_neto_item_cliente_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("imp_neto_item_cliente_comprobante_venta"))
        v_porc_iva_item_cliente_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("porc_iva_item_cliente_comprobante_venta"))
        v_fk_id_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cliente"))
        v_fec_caducidad_item_cliente_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_caducidad_item_cliente_comprobante_venta"))
    End Sub

    ''' <summary>
    ''' The number getters convert on every call. Right after nuevoItemClienteComprobanteVenta the fields
    ''' are empty, so they throw.
    ''' </summary>
    Public Function getid_item_cliente_comprobante_venta() As Int64
        getid_item_cliente_comprobante_venta = CLng(v_id_item_cliente_comprobante_venta)
    End Function
    Public Function getimp_neto_item_cliente_comprobante_venta() As Double
        getimp_neto_item_cliente_comprobante_venta = CDbl(v_imp_neto_item_cliente_comprobante_venta)
    End Function
    Public Function getcan_item_cliente_comprobante_venta() As Double
        getcan_item_cliente_comprobante_venta = CDbl(v_can_item_cliente_comprobante_venta)
    End Function
    Public Function getporc_iva_item_cliente_comprobante_venta() As Double
        getporc_iva_item_cliente_comprobante_venta = CDbl(v_porc_iva_item_cliente_comprobante_venta)
    End Function
    Public Function getfk_id_cliente() As Int64
        getfk_id_cliente = CLng(v_fk_id_cliente)
    End Function
    Public Function getfec_caducidad_item_cliente_comprobante_venta() As String
        ' Trim raises a NullReferenceException while the field is still unset, which is the case
        ' until nuevoItemClienteComprobanteVenta or getItemClienteComprobanteVenta has run.
        getfec_caducidad_item_cliente_comprobante_venta = v_fec_caducidad_item_cliente_comprobante_venta.Trim
    End Function

    ''' <summary>
    ''' Funcion que permite eliminar un Item_Cliente_Comprobante_Venta dado su CLIENTE
    ''' </summary>
    ''' <param name="idCliente">Identificador del Cliente</param>
    ''' <returns>Devuelve TRUE en caso de realizar la eliminacion del Item_Cliente_Comprobante_Venta o FALSE en caso de no realizar la eliminacion</returns>
    Public Function eliminarItemClienteComprobanteVenta_x_idCliente(ByVal idCliente As Int64) As Boolean
        ' Deletes every item of the client in one statement. The link rows in
        ' Productos_x_Items_Clientes_Comprobantes_Ventas must be removed first with
        ' eliminarProducto_x_Item_Cliente_Comprobante_Venta_x_IDCliente, because that method finds
        ' them through this table and matches nothing once the items are gone.
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        query &= "FROM items_clientes_comprobantes_ventas "
        query &= "WHERE (fk_id_cliente = " & idCliente & ") "
        Dim blnResultado As Boolean = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
        Return blnResultado
    End Function

End Class
