''' <summary>
''' Maps one supplier purchase-order item between this object and the
''' Items_Ordenes_de_Compras_Proveedores table in PostgreSQL. Values are held as strings in private
''' fields, filled either by the setters or by getItem_Orden_de_Compra_Proveedor.
''' guardarItem_Orden_de_Compra_Proveedor inserts a row from those fields. actualizarEstado and
''' eliminarItem_Orden_de_Compra_x_idOrdenDeCompraProveedor work straight on the table from their
''' arguments and do not read the fields. Each database method assigns a new clsConectarPostgreSQL
''' to conPostgreSQL, opens it, runs one SQL string built by concatenation in the shared query
''' field, and closes it.
''' </summary>
Public Class clsItem_Orden_de_Compra_Proveedor
    Dim util As New clsUtilidades
    Dim MensajedeError As String

    Dim query As String

    'Atributos de bd
    Dim v_id_item_orden_de_compra_proveedor As String
    ''' <summary>
    ''' Numeric columns are kept as text and converted with CDbl or CLng only when saved or read
    ''' through a getter, so an empty or non-numeric value is accepted by its setter and throws
    ''' later, at conversion.
    ''' </summary>
    Dim v_can_item_orden_de_compra_proveedor As String
    Dim v_imp_neto_item_orden_de_compra_proveedor As String
    Dim v_porc_iva_item_orden_de_compra_proveedor As String
    Dim v_porc_desc_item_orden_de_compra_proveedor As String
    Dim v_estado_item_orden_de_compra_proveedor As String
    Dim v_obs_item_orden_de_compra_proveedor As String
    Dim v_detalle As String
    Dim v_tipo As String
    Dim v_fk_id_orden_de_compra_proveedor As String

    ''' <summary>
    ''' Blanks every field set here and marks the item ACTIVO; CDbl("") and CLng("") throw
    ''' InvalidCastException, so quantity, net amount, VAT, discount and order id must all be set
    ''' before guardarItem_Orden_de_Compra_Proveedor is called.
    ''' </summary>
    Sub nuevoItem_Orden_de_Compra()
        v_id_item_orden_de_compra_proveedor = ""
        v_can_item_orden_de_compra_proveedor = ""
        v_imp_neto_item_orden_de_compra_proveedor = ""
        v_porc_desc_item_orden_de_compra_proveedor = ""
        v_fk_id_orden_de_compra_proveedor = ""
        v_porc_iva_item_orden_de_compra_proveedor = ""
        v_estado_item_orden_de_compra_proveedor = "ACTIVO"
        v_obs_item_orden_de_compra_proveedor = ""
    End Sub
    Function guardarItem_Orden_de_Compra_Proveedor() As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        query = "INSERT INTO Items_Ordenes_de_Compras_Proveedores "
        query = query & "(can_item_orden_de_compra_proveedor, "
        query = query & "porc_iva_item_orden_de_compra_proveedor, "
        query = query & "porc_desc_item_orden_de_compra_proveedor, "
        query = query & "imp_neto_item_orden_de_compra_proveedor, "
        query = query & "estado_item_orden_de_compra_proveedor, "
        query = query & "fk_id_orden_de_compra_proveedor) "
        ' CDbl parses with the current culture, but InvariantCulture writes a dot separator for
        ' SQL; for example "12,5" under a comma-decimal culture becomes 12.5 and is written as
        ' 12.5, not 12,5.
        query = query & "VALUES (" & CDbl(v_can_item_orden_de_compra_proveedor).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & CDbl(v_porc_iva_item_orden_de_compra_proveedor).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & CDbl(v_porc_desc_item_orden_de_compra_proveedor).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & CDbl(v_imp_neto_item_orden_de_compra_proveedor).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        ' Single quotes are doubled so the text stays one SQL literal; O'Brien is written as
        ' 'O''Brien'.
        query = query & "'" & Replace(v_estado_item_orden_de_compra_proveedor, "'", "''") & "', "
        query = query & CLng(v_fk_id_orden_de_compra_proveedor) & ") "

        ' The connection is opened only after the query is built, so a failed CDbl or CLng throws
        ' before any connection is opened.
        conPostgreSQL.openConection("")
        ' The method returns whatever insercion returns.
        guardarItem_Orden_de_Compra_Proveedor = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
    End Function

    Function actualizarEstado(idIOC As Long, strEstado As String, strObs As String) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE Items_Ordenes_de_Compras_Proveedores "
        ' The state is quoted and has its single quotes doubled.
        query = query & "SET estado_item_orden_de_compra_proveedor = '" & Replace(strEstado, "'", "''") & "' "
        ' An empty observation leaves the stored observation unchanged, so this method cannot
        ' blank that column.
        If strObs <> "" Then
            query = query & ", obs_item_orden_de_compra_proveedor = '" & Replace(strObs, "'", "''") & "' "
        End If
        ' idIOC is a Long, so it goes into the SQL as digits without quotes.
        query = query & "WHERE (id_item_orden_de_compra_proveedor = " & idIOC & ")"


        actualizarEstado = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Function

    Function getMensajedeError() As String
        getMensajedeError = MensajedeError
    End Function
    Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub
    Sub setimp_neto_item_orden_de_compra_proveedor(imp_neto_item_orden_de_compra_proveedor As String)
        v_imp_neto_item_orden_de_compra_proveedor = imp_neto_item_orden_de_compra_proveedor
    End Sub
    Sub setcan_item_orden_de_compra_proveedor(can_item_orden_de_compra_proveedor As String)
        v_can_item_orden_de_compra_proveedor = can_item_orden_de_compra_proveedor
    End Sub

    Sub setfk_id_orden_de_compra_proveedor(fk_id_orden_de_compra_proveedor As String)
        v_fk_id_orden_de_compra_proveedor = fk_id_orden_de_compra_proveedor
    End Sub

    Sub setporc_iva_item_orden_de_compra_proveedor(porc_iva_item_orden_de_compra_proveedor As String)
        v_porc_iva_item_orden_de_compra_proveedor = porc_iva_item_orden_de_compra_proveedor
    End Sub
    Sub setporc_desc_item_orden_de_compra_proveedor(porc_desc_item_orden_de_compra_proveedor As String)
        v_porc_desc_item_orden_de_compra_proveedor = porc_desc_item_orden_de_compra_proveedor
    End Sub
    Sub getItem_Orden_de_Compra_Proveedor(id_item_orden_de_compra_proveedor As Long)
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT ioc.id_item_orden_de_compra_proveedor, "
        ' The UNION merges the description reached through the concept link table with the one
        ' reached through the product link table; UNION removes duplicates, and with neither link
        ' the value is NULL.
        query = query & "((SELECT con.des_concepto_orden_de_compra_proveedor "
        query = query & "FROM conceptos_x_items_ordenes_de_compras_proveedores cioc, conceptos_ordenes_de_compras_proveedores con "
        query = query & "WHERE ioc.id_item_orden_de_compra_proveedor = cioc.fk_id_item_orden_de_compra_proveedor "
        query = query & "AND cioc.fk_id_concepto_orden_de_compra_proveedor = con.id_concepto_orden_de_compra_proveedor) "
        query = query & "UNION "
        query = query & "(SELECT p.des_producto "
        query = query & "FROM productos_x_items_ordenes_de_compras_proveedores pioc, productos p "
        query = query & "WHERE ioc.id_item_orden_de_compra_proveedor = pioc.fk_id_item_orden_de_compra_proveedor "
        query = query & "AND pioc.fk_id_producto = p.id_producto)) "
        query = query & "AS ""detalle"", "
        ' Yields the literal CONCEPTO or PRODUCTO depending on which link table has a row for the
        ' item, so tipo tells the caller which source detalle came from.
        query = query & "((SELECT 'CONCEPTO' "
        query = query & "FROM conceptos_x_items_ordenes_de_compras_proveedores cioc, conceptos_ordenes_de_compras_proveedores con "
        query = query & "WHERE ioc.id_item_orden_de_compra_proveedor = cioc.fk_id_item_orden_de_compra_proveedor "
        query = query & "AND cioc.fk_id_concepto_orden_de_compra_proveedor = con.id_concepto_orden_de_compra_proveedor) "
        query = query & " UNION "
        query = query & "(SELECT 'PRODUCTO' "
        query = query & "FROM productos_x_items_ordenes_de_compras_proveedores pioc, productos p "
        query = query & "WHERE ioc.id_item_orden_de_compra_proveedor = pioc.fk_id_item_orden_de_compra_proveedor "
        query = query & "AND pioc.fk_id_producto = p.id_producto)  "
        query = query & ") "
        query = query & "AS ""tipo"", "
        query = query & "ioc.can_item_orden_de_compra_proveedor, "
        query = query & "ioc.porc_iva_item_orden_de_compra_proveedor, "
        query = query & "ioc.porc_desc_item_orden_de_compra_proveedor, "
        query = query & "ioc.obs_item_orden_de_compra_proveedor, "
        query = query & "ioc.estado_item_orden_de_compra_proveedor, "
        query = query & "ioc.imp_neto_item_orden_de_compra_proveedor, "
        query = query & "ioc.fk_id_orden_de_compra_proveedor "
        query = query & "FROM Items_Ordenes_de_Compras_Proveedores AS ioc "
        query = query & "WHERE ioc.id_item_orden_de_compra_proveedor = " & id_item_orden_de_compra_proveedor & " "

        ' The connection is closed before any field is read; the getCampo calls below take their
        ' values from the result that consultas loaded.
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        ' Each column passes through a util helper before it is stored. These stored strings are
        ' later converted by the getters, so the getters can fail with a cast exception on a
        ' stored value that does not parse.
        v_id_item_orden_de_compra_proveedor = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_item_orden_de_compra_proveedor"))
        v_can_item_orden_de_compra_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("can_item_orden_de_compra_proveedor"))
        v_imp_neto_item_orden_de_compra_proveedor = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_neto_item_orden_de_compra_proveedor"))
        v_porc_iva_item_orden_de_compra_proveedor = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("porc_iva_item_orden_de_compra_proveedor"))
        v_porc_desc_item_orden_de_compra_proveedor = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("porc_desc_item_orden_de_compra_proveedor"))
        v_estado_item_orden_de_compra_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("estado_item_orden_de_compra_proveedor"))
        v_obs_item_orden_de_compra_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("obs_item_orden_de_compra_proveedor"))
        v_fk_id_orden_de_compra_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_orden_de_compra_proveedor"))
        v_tipo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("tipo"))
        v_detalle = util.obtenerValorNoNulo(conPostgreSQL.getCampo("detalle"))
    End Sub
    ''' <summary>
    ''' CLng and CDbl in these getters throw on an empty or non-numeric stored string, for example
    ''' right after nuevoItem_Orden_de_Compra.
    ''' </summary>
    Function getid_item_orden_de_compra_proveedor() As Long
        getid_item_orden_de_compra_proveedor = CLng(v_id_item_orden_de_compra_proveedor)
    End Function
    Function getimp_neto_item_orden_de_compra_proveedor() As Double
        getimp_neto_item_orden_de_compra_proveedor = CDbl(v_imp_neto_item_orden_de_compra_proveedor)
    End Function
    Function getcan_item_orden_de_compra_proveedor() As Double
        getcan_item_orden_de_compra_proveedor = CDbl(v_can_item_orden_de_compra_proveedor)
    End Function
    Function getporc_iva_item_orden_de_compra_proveedor() As Double
        getporc_iva_item_orden_de_compra_proveedor = CDbl(v_porc_iva_item_orden_de_compra_proveedor)
    End Function
    Function getporc_desc_item_orden_de_compra_proveedor() As Double
        getporc_desc_item_orden_de_compra_proveedor = CDbl(v_porc_desc_item_orden_de_compra_proveedor)
    End Function
    Function getfk_id_orden_de_compra_proveedor() As Long
        getfk_id_orden_de_compra_proveedor = CLng(v_fk_id_orden_de_compra_proveedor)
    End Function
    Function gettipo() As String
        gettipo = v_tipo
    End Function

    Function getdetalle() As String
        getdetalle = v_detalle
    End Function
    Function getestado_item_orden_de_compra_proveedor() As String
        getestado_item_orden_de_compra_proveedor = v_estado_item_orden_de_compra_proveedor
    End Function
    Function getobs_item_orden_de_compra_proveedor() As String
        getobs_item_orden_de_compra_proveedor = v_obs_item_orden_de_compra_proveedor
    End Function
    ''' <summary>
    ''' Deletes every item row whose order foreign key matches, so all items of that order are
    ''' removed in one statement; the Boolean is what eliminacion returns.
    ''' </summary>
    Function eliminarItem_Orden_de_Compra_x_idOrdenDeCompraProveedor(idOrdenDeCompraProveedor As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM Items_Ordenes_de_Compras_Proveedores "
        query = query & "WHERE (fk_id_orden_de_compra_proveedor = " & idOrdenDeCompraProveedor & ") "

        eliminarItem_Orden_de_Compra_x_idOrdenDeCompraProveedor = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function
End Class
