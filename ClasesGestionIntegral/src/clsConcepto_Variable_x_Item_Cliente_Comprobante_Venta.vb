' Represents one link between a sales-receipt item and a variable sales concept in
' Conceptos_Variables_x_Items_Clientes_Comprobantes_Ventas. The two setters pass their input
' through CLng, the save method inserts the pair, and the two lookups join
' Conceptos_Ventas_Variables to bring back the concept description as well. Ids are held as
' strings, but the Long getters convert them with CLng, so numeric text must be loaded or set
' before they are called. Each database method opens a new module-level conPostgreSQL and closes
' it, and the lookups read their fields from that object afterwards.
Imports ClasesConexionGestionIntegral

Public Class clsConcepto_Variable_x_Item_Cliente_Comprobante_Venta : Inherits Object
    Private util As New clsUtilidades
    Private MensajedeError As String
    Private query As String

    Private v_id_concepto_variable_x_item_cliente_comprobante_venta As String
    Private v_fk_id_item_cliente_comprobante_venta As String
    Private v_fk_id_concepto_venta_variable As String
    Private v_des_concepto_venta_variable As String

    ''' <summary>
    ''' Blanks all four fields; until new values are set or loaded, the Long getters throw an
    ''' InvalidCastException because CLng cannot convert an empty string.
    ''' </summary>
    Public Sub nuevoConcepto_Variable_x_Item_Comprobante_Venta()
        v_id_concepto_variable_x_item_cliente_comprobante_venta = ""
        v_des_concepto_venta_variable = ""
        v_fk_id_concepto_venta_variable = ""
        v_fk_id_item_cliente_comprobante_venta = ""
    End Sub

    Public Function guardarConcepto_Variable_x_Item_Comprobante_Venta() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "INSERT INTO Conceptos_Variables_x_Items_Clientes_Comprobantes_Ventas "
        query &= "(fk_id_concepto_venta_variable, "
        query &= "fk_id_item_cliente_comprobante_venta) "
        ' CLng runs again on values the setters already converted; a field left empty by the reset
        ' method throws here, before the insert.
        query &= "VALUES (" & CLng(v_fk_id_concepto_venta_variable) & ", "
        query &= CLng(v_fk_id_item_cliente_comprobante_venta) & ") "

        guardarConcepto_Variable_x_Item_Comprobante_Venta = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()

    End Function

#Region "Validaciones"
    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub
#End Region

#Region "Defininciones de Tipos"
    Public Sub setfk_id_concepto_venta_variable(fk_id_concepto_venta_variable As String)
        ' CLng throws an InvalidCastException on non-numeric text; the Long result is converted
        ' back to String when it is stored in the field.
        v_fk_id_concepto_venta_variable = CLng(fk_id_concepto_venta_variable)
    End Sub

    Public Sub setfk_id_item_cliente_comprobante_venta(fk_id_item_cliente_comprobante_venta As String)
        ' Same conversion as the concept setter: non-numeric text throws, and numeric text is
        ' stored as the string form of the Long.
        v_fk_id_item_cliente_comprobante_venta = CLng(fk_id_item_cliente_comprobante_venta)
    End Sub
#End Region

#Region "Manejo de la BBDD..."

    ''' <summary>
    ''' Inner join with Conceptos_Ventas_Variables: a link whose concept row is absent yields no
    ''' row.
    ''' </summary>
    Public Sub getConcepto_Variable_x_Item_Comprobante_Venta(id_concepto_variable_x_item_cliente_comprobante_venta As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT ciccv.id_concepto_variable_x_item_cliente_comprobante_venta, "
        query &= "ciccv.fk_id_concepto_venta_variable, "
        query &= "ciccv.fk_id_item_cliente_comprobante_venta, "
        query &= "cv.des_concepto_venta_variable "
        query &= "FROM Conceptos_Variables_x_Items_Clientes_Comprobantes_Ventas AS ciccv, "
        query &= "Conceptos_Ventas_Variables AS cv "
        query &= "WHERE ciccv.fk_id_concepto_venta_variable = cv.id_concepto_venta_variable "
        query &= "AND ciccv.id_concepto_variable_x_item_cliente_comprobante_venta = " & id_concepto_variable_x_item_cliente_comprobante_venta & " "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        ' The link id goes through obtenerNumeroNoNulo and the other fields through
        ' obtenerValorNoNulo, all read from the conPostgreSQL object after it was closed.
        v_id_concepto_variable_x_item_cliente_comprobante_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_concepto_variable_x_item_cliente_comprobante_venta"))
        v_fk_id_concepto_venta_variable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_concepto_venta_variable"))
        v_fk_id_item_cliente_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_item_cliente_comprobante_venta"))
        v_des_concepto_venta_variable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_concepto_venta_variable"))
    End Sub

    ''' <summary>
    ''' Answers whether an item has a variable concept attached. If it has, the method loads that
    ''' concept's description and id into the fields, and with several linked concepts it keeps only
    ''' the row getCampo returns. The link id and the item id fields are not changed.
    ''' </summary>
    Public Function existeConcepto_Variable_x_Item_Cliente_Comprobante_Venta(id_item_cliente_comprobante_venta As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT ciccv.id_concepto_variable_x_item_cliente_comprobante_venta, "
        query &= "ciccv.fk_id_concepto_venta_variable, "
        query &= "cv.des_concepto_venta_variable "
        query &= "FROM Conceptos_Variables_x_Items_Clientes_Comprobantes_Ventas AS ciccv, "
        query &= "Conceptos_Ventas_Variables AS cv "
        query &= "WHERE ciccv.fk_id_concepto_venta_variable = cv.id_concepto_venta_variable "
        query &= "AND ciccv.fk_id_item_cliente_comprobante_venta = " & id_item_cliente_comprobante_venta & " "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        ' estaVacio is checked on the same object after closeConection.
        If conPostgreSQL.estaVacio() Then
            existeConcepto_Variable_x_Item_Cliente_Comprobante_Venta = False
        Else
            existeConcepto_Variable_x_Item_Cliente_Comprobante_Venta = True
            v_des_concepto_venta_variable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_concepto_venta_variable"))
            v_fk_id_concepto_venta_variable = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_concepto_venta_variable"))
        End If

    End Function

    Public Function getid_concepto_variable_x_item_cliente_comprobante_venta() As Long
        Return CLng(v_id_concepto_variable_x_item_cliente_comprobante_venta)
    End Function

    Public Function getdes_concepto_venta_variable() As String
        Return v_des_concepto_venta_variable
    End Function

    Public Function getfk_id_concepto_venta_variable() As Long
        Return CLng(v_fk_id_concepto_venta_variable)
    End Function

    Public Function getfk_id_item_cliente_comprobante_venta() As Long
        Return CLng(v_fk_id_item_cliente_comprobante_venta)
    End Function

    ''' <summary>
    ''' Deletes every link of the given item, not a single link by its own id.
    ''' </summary>
    Public Function eliminarConcepto_Variable_x_Item_Cliente_Comprobante_Venta(iditem_cliente_comprobante_venta As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query &= "FROM Conceptos_Variables_x_Items_Clientes_Comprobantes_Ventas "
        query &= "WHERE (fk_id_item_cliente_comprobante_venta = " & iditem_cliente_comprobante_venta & ") "

        eliminarConcepto_Variable_x_Item_Cliente_Comprobante_Venta = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Deletes, through a subquery on items_clientes_comprobantes_ventas, the links of all items
    ''' whose fk_id_cliente is this customer. Call it before those items are deleted; otherwise the
    ''' subquery finds no items and the links stay.
    ''' </summary>
    Public Function eliminarConcepto_Variable_x_Item_Cliente_Comprobante_Venta_x_IDCLiente(idCliente As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query &= "FROM Conceptos_Variables_x_Items_Clientes_Comprobantes_Ventas "
        query &= "WHERE fk_id_item_cliente_comprobante_venta IN (SELECT id_item_cliente_comprobante_venta "
        query &= "FROM items_clientes_comprobantes_ventas "
        query &= "WHERE (fk_id_cliente = " & idCliente & ")) "

        eliminarConcepto_Variable_x_Item_Cliente_Comprobante_Venta_x_IDCLiente = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

    End Function
#End Region

End Class
