''' <summary>
''' Stores one link between a sales concept and an item of a sales voucher, and reads or writes it
''' in Conceptos_x_Items_Comprobantes_Ventas. Each database call puts a fresh connection object in
''' conPostgreSQL, opens it, runs one SQL statement built by concatenation and closes it. Writing
''' takes nuevo..., both setters, then guardar.... Reading goes through getConcepto... or existe...
''' before the getters. The Long getters convert the string fields with CLng, so they need a field
''' that was set or loaded.
''' </summary>
Public Class clsConcepto_x_Item_Comprobante_Venta
    Private util As clsUtilidades
    Private MensajedeError As String
    Private query As String

    Private v_id_concepto_x_item_comprobante_venta As String
    Private v_fk_id_item_comprobante_venta As String
    Private v_fk_id_concepto_venta As String
    Private v_des_concepto_venta As String

    Public Sub New()
        util = New clsUtilidades
    End Sub

    ''' <summary>
    ''' Leaves every field as an empty string. Any Long getter called before the field is refilled
    ''' throws InvalidCastException from CLng("").
    ''' </summary>
    Public Sub nuevoConcepto_x_Item_Comprobante_Venta()
        v_id_concepto_x_item_comprobante_venta = ""
        v_des_concepto_venta = ""
        v_fk_id_concepto_venta = ""
        v_fk_id_item_comprobante_venta = ""
    End Sub

    ''' <summary>
    ''' The link id column is omitted, so the table default supplies it. Both foreign keys must
    ''' contain numeric text, since CLng throws on anything else while the connection is already
    ''' open. The Boolean comes from insercion.
    ''' </summary>
    Public Function guardarConcepto_x_Item_Comprobante_Venta() As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "INSERT INTO Conceptos_x_Items_Comprobantes_Ventas "
        query = query & "(fk_id_concepto_venta, "
        query = query & "fk_id_item_comprobante_venta) "
        query = query & "VALUES (" & CLng(v_fk_id_concepto_venta) & ", "
        query = query & CLng(v_fk_id_item_comprobante_venta) & ") "
        guardarConcepto_x_Item_Comprobante_Venta = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
    End Function

    Public Function getMensajedeError() As String
        getMensajedeError = MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    ''' <summary>
    ''' The text goes through CLng and is stored back as a string. "15" stays "15", "3.5" rounds to
    ''' the even value "4", and non-numeric text throws.
    ''' </summary>
    Public Sub setfk_id_concepto_venta(ByVal fk_id_concepto_venta As String)
        v_fk_id_concepto_venta = CLng(fk_id_concepto_venta)
    End Sub

    Public Sub setfk_id_item_comprobante_venta(ByVal fk_id_item_comprobante_venta As String)
        v_fk_id_item_comprobante_venta = CLng(fk_id_item_comprobante_venta)
    End Sub

    ''' <summary>
    ''' Finds one link by its own id. It is joined to Conceptos_Ventas through the WHERE clause, so
    ''' a link without a matching concept row gives no result.
    ''' </summary>
    Public Sub getConcepto_x_Item_Comprobante_Venta(ByVal id_concepto_x_item_comprobante_venta As Long)
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT cicv.id_concepto_x_item_comprobante_venta, "
        query = query & "cicv.fk_id_concepto_venta, "
        query = query & "cicv.fk_id_item_comprobante_venta, "
        query = query & "cv.des_concepto_venta "
        query = query & "FROM Conceptos_x_Items_Comprobantes_Ventas AS cicv, "
        query = query & "Conceptos_Ventas AS cv "
        query = query & "WHERE cicv.fk_id_concepto_venta = cv.id_concepto_venta "
        query = query & "AND cicv.id_concepto_x_item_comprobante_venta = " & id_concepto_x_item_comprobante_venta & " "
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        ' The fields are filled after closeConection, from the results that consultas left in
        ' conPostgreSQL.
        v_id_concepto_x_item_comprobante_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_concepto_x_item_comprobante_venta"))
        v_fk_id_concepto_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_concepto_venta"))
        v_fk_id_item_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_item_comprobante_venta"))
        v_des_concepto_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_concepto_venta"))
    End Sub

    ''' <summary>
    ''' Matches by item id, not link id, and returns True if any row comes back. Only the
    ''' description and the concept id are copied. Here the concept id goes through
    ''' obtenerNumeroNoNulo, while getConcepto... uses obtenerValorNoNulo for it.
    ''' </summary>
    Public Function existeConcepto_x_Item_Comprobante_Venta(ByVal id_item_comprobante_venta As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT cicv.id_concepto_x_item_comprobante_venta, "
        query = query & "cicv.fk_id_concepto_venta, "
        query = query & "cv.des_concepto_venta "
        query = query & "FROM Conceptos_x_Items_Comprobantes_Ventas AS cicv, "
        query = query & "Conceptos_Ventas AS cv "
        query = query & "WHERE cicv.fk_id_concepto_venta = cv.id_concepto_venta "
        query = query & "AND cicv.fk_id_item_comprobante_venta = " & id_item_comprobante_venta & " "
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        If conPostgreSQL.estaVacio Then
            existeConcepto_x_Item_Comprobante_Venta = False
        Else
            existeConcepto_x_Item_Comprobante_Venta = True
            v_des_concepto_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_concepto_venta"))
            v_fk_id_concepto_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_concepto_venta"))
        End If
    End Function

    Public Function getid_concepto_x_item_comprobante_venta() As Long
        getid_concepto_x_item_comprobante_venta = CLng(v_id_concepto_x_item_comprobante_venta)
    End Function

    Public Function getdes_concepto_venta() As String
        getdes_concepto_venta = v_des_concepto_venta
    End Function

    Public Function getfk_id_concepto_venta() As Long
        getfk_id_concepto_venta = CLng(v_fk_id_concepto_venta)
    End Function

    Public Function getfk_id_item_comprobante_venta() As Long
        getfk_id_item_comprobante_venta = CLng(v_fk_id_item_comprobante_venta)
    End Function

    ''' <summary>
    ''' Removes all links belonging to the given item in one DELETE and returns the result of
    ''' eliminacion.
    ''' </summary>
    Public Function eliminarConcepto_x_Item_Comprobante_Venta(ByVal iditem_comprobante_venta As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        query = query & "FROM Conceptos_x_Items_Comprobantes_Ventas "
        query = query & "WHERE (fk_id_item_comprobante_venta = " & iditem_comprobante_venta & ") "
        eliminarConcepto_x_Item_Comprobante_Venta = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function

End Class
