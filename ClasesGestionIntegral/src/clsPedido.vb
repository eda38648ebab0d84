' Holds one order (pedido) as a set of String fields and moves it to and from the Pedidos table by
' building SQL text and running it through clsConectarPostgreSQL. To create an order, call
' nuevoPedido to reset the defaults, fill the fields with the set… methods, then call
' guardarPedido. To edit one, call getPedido, change fields with the setters, then call
' actualizarPedido with the row id. Every database method assigns a fresh clsConectarPostgreSQL to
' the shared conPostgreSQL variable, opens it, runs one statement and closes it. Other methods
' check references and duplicate numbers, count items, find the highest number, delete, and change
' status or read marks on one row by id.
Imports ClasesConexionGestionIntegral

''' <summary>
''' Ids, flags, numbers and dates are all kept as String. Most values are converted to SQL types
''' only when a statement is built, so a bad value usually fails at save time, not when it is set.
''' </summary>
Public Class clsPedido

    ''' <summary>
    ''' Used by getPedido, traerCantidadItemsPorPedido, existePedido, existePedido_Actualizar and
    ''' getMayor_Nro_Comprobante to normalise field values read back from the result.
    ''' </summary>
    Private util As New clsUtilidades
    ''' <summary>
    ''' Set only by existePedido and existePedido_Actualizar when they find a duplicate number. It
    ''' keeps that text until limpiarMensajedeError empties it, because nuevoPedido does not reset
    ''' it.
    ''' </summary>
    Private MensajedeError As String
    ''' <summary>
    ''' Scratch buffer for the SQL text. Each database method overwrites it with its first
    ''' assignment, so nothing carries over between calls.
    ''' </summary>
    Dim query As String

    ''' <summary>
    ''' Filled by getPedido and by the duplicate checks, never by guardarPedido. getid_pedido reads
    ''' it as Long.
    ''' </summary>
    Dim v_id_pedido As String
    Dim v_fec_pedido As String
    Dim v_fec_fac_pedido As String
    Dim v_nro_suc_pedido As String
    Dim v_nro_pedido As String
    Dim v_repetir As String
    Dim v_orden_compra_pedido As String
    Dim v_obs_pedido As String
    Dim v_nota_pedido As String
    Dim v_repetir_dia As String
    Dim v_fk_id_tipo_pedido As String
    Dim v_fk_id_cliente As String
    Dim v_fk_id_condicion_venta As String
    Dim v_porc_desc_pedido As String
    Dim v_es_remoto As String

    ''' <summary>
    ''' These lookup descriptions, like v_des_tipo_pedido, v_es_ctacte, v_des_operario and
    ''' v_des_producto_deposito below, are filled only by getPedido from the joined tables and are
    ''' never written back by any statement here.
    ''' </summary>
    Dim v_raz_soc_cliente As String
    Dim v_des_condicion_venta As String

    ''' <summary>
    ''' Reset only by nuevoPedido. The read mark goes straight to the table through
    ''' actualizarPedidoALeido and actualizarPedidoANoLeido, not through these fields.
    ''' </summary>
    Dim v_fec_leido_pedido As String
    Dim v_fk_id_operario_leido As String

    Dim v_des_tipo_pedido As String
    Dim v_es_ctacte As String

    Dim v_fk_id_operario As String
    Dim v_des_operario As String

    Dim v_fk_id_producto_deposito As String
    Dim v_des_producto_deposito As String

    Dim v_fk_id_vendedor As String

    ''' <summary>
    ''' Status text such as PENDIENTE or FACTURADO. Its companion date holds any text CDate can
    ''' parse and is reformatted only when an INSERT or UPDATE is built.
    ''' </summary>
    Dim v_estado_pedido As String
    Dim v_fec_estado_pedido As String

    Dim v_fk_id_tipo_comprobante_venta As String
    Dim v_nro_remito As String

    ''' <summary>
    ''' nuevoPedido sets this to 0, and guardarPedido writes null only for an empty string. A new
    ''' order therefore stores 0 here unless the setter clears it.
    ''' </summary>
    Dim v_fk_id_cliente_domicilio As String

    ''' <summary>
    ''' nuevoPedido leaves this empty, and guardarPedido sends an empty value as null.
    ''' </summary>
    Dim v_fk_id_transporte As String

    ''' <summary>
    ''' Doubles every single quote so the text can sit inside a quoted SQL literal; for example,
    ''' it's becomes it''s. Callers still add the surrounding quotes themselves.
    ''' </summary>
    Private Function textoSQL(ByVal valor As String) As String
        textoSQL = Replace(valor, "'", "''")
    End Function

    ''' <summary>
    ''' Resets the object for a new order. Most fields become empty, and guardarPedido cannot
    ''' convert an empty string with CLng, CInt, CBool or CDbl. Before saving, the caller must
    ''' therefore set nro_pedido, nro_suc_pedido, repetir_dia, repetir, porc_desc_pedido, and the
    ''' keys for tipo_pedido, cliente, condicion_venta, producto_deposito and operario.
    ''' </summary>
    Public Sub nuevoPedido()

        v_fk_id_transporte = ""

        v_nro_remito = ""
        ' tipo_comprobante_venta and vendedor start at 0, so guardarPedido can convert them even
        ' if their setters are never called.
        v_fk_id_tipo_comprobante_venta = "0"

        v_estado_pedido = "PENDIENTE"
        ' Assigning Now to a String stores it in the current culture's date format. guardarPedido
        ' later parses it back with CDate and rewrites it as yyyy-MM-dd HH:mm:ss.
        v_fec_estado_pedido = DateTime.Now

        v_fk_id_vendedor = "0"

        ' Kept as Boolean text so that CBool in guardarPedido can read it.
        v_es_remoto = "False"
        v_porc_desc_pedido = ""

        v_id_pedido = ""
        v_fec_pedido = ""

        v_nro_suc_pedido = ""

        v_des_tipo_pedido = ""
        v_nro_pedido = ""
        v_repetir_dia = ""
        v_fk_id_operario = ""
        v_fk_id_cliente = ""
        v_fk_id_condicion_venta = ""
        v_fk_id_tipo_pedido = ""
        v_fk_id_producto_deposito = ""
        v_repetir = ""
        v_obs_pedido = ""
        v_nota_pedido = ""
        v_fec_fac_pedido = ""
        v_orden_compra_pedido = ""
        v_fec_leido_pedido = ""
        v_fk_id_operario_leido = ""

        v_fk_id_cliente_domicilio = "0"

    End Sub

    ''' <summary>
    ''' Inserts the current fields as a new row and returns the Boolean that insercion gives back.
    ''' The column list and the VALUES list must stay in the same order, so a new column goes at the
    ''' matching position in both. The whole statement is built before the connection opens, so a
    ''' conversion error on any field is raised before any database work starts.
    ''' </summary>
    Public Function guardarPedido() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL

        query = "INSERT INTO Pedidos "
        query = query & "(fec_pedido, "
        query = query & "fec_fac_pedido, "
        query = query & "nro_pedido, "
        query = query & "nro_suc_pedido, "
        query = query & "repetir_dia, "
        query = query & "repetir, "
        query = query & "orden_compra_pedido, "
        query = query & "nro_remito, "
        query = query & "estado_pedido, "
        query = query & "fec_estado_pedido, "
        query = query & "obs_pedido, "
        query = query & "nota_pedido, "
        query = query & "es_remoto, "
        query = query & "porc_desc_pedido, "
        query = query & "fk_id_tipo_comprobante_venta, "
        query = query & "fk_id_producto_deposito, "
        query = query & "fk_id_operario, "
        query = query & "fk_id_vendedor, "
        query = query & "fk_id_transporte, "
        query = query & "fk_id_tipo_pedido, "
        query = query & "fk_id_cliente_domicilio, "
        query = query & "fk_id_cliente, "
        query = query & "fk_id_condicion_venta) "
        ' The dates are sent exactly as setfec_pedido and setfec_fac_pedido formatted them. If
        ' those setters were never called, an empty string is sent inside the quotes.
        query = query & "VALUES ('" + v_fec_pedido + "', "
        query = query & "'" + v_fec_fac_pedido + "', "
        ' Numbers are written without quotes. CLng throws InvalidCastException on empty or
        ' non-numeric text, which is why the nuevoPedido defaults alone cannot satisfy these
        ' fields.
        query = query & CLng(v_nro_pedido) & ", "
        query = query & CLng(v_nro_suc_pedido) & ", "
        query = query & CInt(v_repetir_dia) & ", "
        ' Concatenating a Boolean to a string yields True or False, which PostgreSQL accepts as
        ' boolean literals. For example, v_repetir = "true" is written as True.
        query = query & CBool(v_repetir) & ", "
        query = query & "'" + textoSQL(v_orden_compra_pedido) + "', "
        query = query & "'" + textoSQL(v_nro_remito) + "', "
        query = query & "'" + textoSQL(v_estado_pedido) + "', "

        ' Overwrites the field with the normalised text, so after a save getfec_estado_pedido
        ' returns the yyyy-MM-dd HH:mm:ss form rather than the value that was set.
        v_fec_estado_pedido = Format(CDate(v_fec_estado_pedido), "yyyy-MM-dd HH:mm:ss")
        query = query & "'" + v_fec_estado_pedido + "', "

        query = query & "'" + textoSQL(v_obs_pedido) + "', "
        query = query & "'" + textoSQL(v_nota_pedido) + "', "
        query = query & CBool(v_es_remoto) & ", "
        ' The value is parsed with the current culture but written with the invariant one, so the
        ' SQL always gets a decimal point. In a culture that uses commas, "12,5" is read as 12.5
        ' and written as 12.5.
        query = query & CDbl(v_porc_desc_pedido).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & CLng(v_fk_id_tipo_comprobante_venta) & ", "
        query = query & CLng(v_fk_id_producto_deposito) & ", "
        query = query & CLng(v_fk_id_operario) & ", "
        query = query & CLng(v_fk_id_vendedor) & ", "
        ' An empty transporte means no carrier and is written as null. Any other value must be
        ' numeric.
        If v_fk_id_transporte = "" Then
            query = query & "null" & ", "
        Else
            query = query & CLng(v_fk_id_transporte) & ", "
        End If
        query = query & CLng(v_fk_id_tipo_pedido) & ", "
        ' The same null rule applies to the domicilio. Because nuevoPedido sets it to 0, this
        ' branch is reached only when the setter passed an empty string.
        If v_fk_id_cliente_domicilio = "" Then
            query = query & "null" & ", "
        Else
            query = query & CLng(v_fk_id_cliente_domicilio) & ", "
        End If

        query = query & CLng(v_fk_id_cliente) & ", "
        query = query & CLng(v_fk_id_condicion_venta) & ") "

        ' Opened with an empty argument, as in every method in this class. The Boolean from
        ' insercion becomes the function result.
        conPostgreSQL.openConection("")
        guardarPedido = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
    End Function

    Public Function getMensajedeError() As String
        getMensajedeError = MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    ''' <summary>
    ''' Expects text that CBool can read, such as True or False. es_remoto is written by
    ''' guardarPedido only, because actualizarPedido leaves that column out.
    ''' </summary>
    Public Sub setes_remoto(ByVal es_remoto As String)
        v_es_remoto = es_remoto
    End Sub

    Public Sub setfk_id_operario(ByVal fk_id_operario As String)
        v_fk_id_operario = fk_id_operario
    End Sub

    Public Sub setnro_suc_pedido(ByVal nro_suc_pedido As String)
        v_nro_suc_pedido = nro_suc_pedido
    End Sub

    Public Sub setnro_pedido(ByVal nro_pedido As String)
        v_nro_pedido = nro_pedido
    End Sub

    Public Sub setfk_id_producto_deposito(ByVal fk_id_producto_deposito As String)
        v_fk_id_producto_deposito = fk_id_producto_deposito
    End Sub

    Public Sub setfk_id_tipo_comprobante_venta(ByVal fk_id_tipo_comprobante_venta As String)
        v_fk_id_tipo_comprobante_venta = fk_id_tipo_comprobante_venta
    End Sub

    ''' <summary>
    ''' Expects text that CBool can read; both guardarPedido and actualizarPedido convert it.
    ''' </summary>
    Public Sub setrepetir(ByVal repetir As String)
        v_repetir = repetir
    End Sub

    Public Sub setobs_pedido(ByVal obs_pedido As String)
        v_obs_pedido = obs_pedido
    End Sub

    Public Sub setnota_pedido(ByVal nota_pedido As String)
        v_nota_pedido = nota_pedido
    End Sub

    ''' <summary>
    ''' Kept exactly as entered, then parsed with the current culture when either statement is
    ''' built.
    ''' </summary>
    Public Sub setporc_desc_pedido(ByVal porc_desc_pedido As String)
        v_porc_desc_pedido = porc_desc_pedido
    End Sub

    Public Sub setrepetir_dia(ByVal repetir_dia As String)
        v_repetir_dia = repetir_dia
    End Sub

    ''' <summary>
    ''' Unlike most setters, this one converts immediately. CDate parses the text with the current
    ''' culture and Format stores it as yyyy-MM-dd HH:mm:ss, so an unparsable value throws here
    ''' rather than at save time.
    ''' </summary>
    Public Sub setfec_pedido(ByVal fec_pedido As String)
        v_fec_pedido = Format(CDate(fec_pedido), "yyyy-MM-dd HH:mm:ss")
    End Sub

    Public Sub setfec_fac_pedido(ByVal fec_fac_pedido As String)
        v_fec_fac_pedido = Format(CDate(fec_fac_pedido), "yyyy-MM-dd HH:mm:ss")
    End Sub

    ''' <summary>
    ''' Stored as given. guardarPedido and actualizarPedido reformat it through CDate, and
    ''' actualizarPedido leaves the column out when the value is empty.
    ''' </summary>
    Public Sub setfec_estado_pedido(ByVal fec_estado_pedido As String)
        v_fec_estado_pedido = fec_estado_pedido
    End Sub

    Public Sub setfk_id_tipo_pedido(ByVal fk_id_tipo_pedido As String)
        v_fk_id_tipo_pedido = fk_id_tipo_pedido
    End Sub

    Public Sub setfk_id_condicion_venta(ByVal fk_id_condicion_venta As String)
        v_fk_id_condicion_venta = fk_id_condicion_venta
    End Sub

    Public Sub setfk_id_cliente(ByVal fk_id_cliente As String)
        v_fk_id_cliente = fk_id_cliente
    End Sub

    Public Sub setorden_compra_pedido(ByVal orden_compra_pedido As String)
        v_orden_compra_pedido = orden_compra_pedido
    End Sub

    Public Sub setnro_remito(ByVal nro_remito As String)
        v_nro_remito = nro_remito
    End Sub

    Public Sub setestado_pedido(ByVal estado_pedido As String)
        v_estado_pedido = estado_pedido
    End Sub

    ''' <summary>
    ''' Changes only the field; the row keeps its old status until guardarPedido or actualizarPedido
    ''' runs. actualizarEstadoPedido_a_FACTURADO_Desde_Facturacion sets the same status directly in
    ''' the table instead.
    ''' </summary>
    Public Sub setestado_pedido_FACTURADO()
        v_estado_pedido = "FACTURADO"
    End Sub

    Public Sub setfk_id_vendedor(ByVal fk_id_vendedor As String)
        v_fk_id_vendedor = fk_id_vendedor
    End Sub

    Public Sub setfk_id_cliente_domicilio(ByVal fk_id_cliente_domicilio As String)
        v_fk_id_cliente_domicilio = fk_id_cliente_domicilio
    End Sub

    Public Sub setfk_id_transporte(ByVal fk_id_transporte As String)
        v_fk_id_transporte = fk_id_transporte
    End Sub

    ''' <summary>
    ''' Writes the current fields over the row whose id_pedido equals the argument and returns the
    ''' Boolean from actualizacion. The id comes from the argument, not from v_id_pedido, so a
    ''' loaded object can be written to a different row. Unlike guardarPedido, transporte and
    ''' cliente_domicilio have no null branch here and go straight through CLng, so both must hold
    ''' numbers.
    ''' </summary>
    Public Function actualizarPedido(ByVal id_pedido As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL

        query = "UPDATE Pedidos "
        query = query + "SET nro_pedido = " & CLng(v_nro_pedido) & ", "
        query = query + "nro_suc_pedido = " & CLng(v_nro_suc_pedido) & ", "
        query = query + "fec_pedido = '" + v_fec_pedido + "', "
        query = query + "fec_fac_pedido = '" + v_fec_fac_pedido + "', "
        query = query + "estado_pedido = '" + textoSQL(v_estado_pedido) + "', "
        ' An empty status date leaves the stored fec_estado_pedido unchanged. A non-empty one is
        ' normalised, written to the table, and also stored back in the field.
        If v_fec_estado_pedido <> "" Then

            v_fec_estado_pedido = Format(CDate(v_fec_estado_pedido), "yyyy-MM-dd HH:mm:ss")

            query = query + "fec_estado_pedido = '" + v_fec_estado_pedido + "', "
        End If

        query = query + "fk_id_tipo_pedido = " & CLng(v_fk_id_tipo_pedido) & ", "
        query = query + "fk_id_condicion_venta = " & CLng(v_fk_id_condicion_venta) & ", "
        query = query + "fk_id_producto_deposito = " & CLng(v_fk_id_producto_deposito) & ", "
        query = query + "fk_id_tipo_comprobante_venta = " & CLng(v_fk_id_tipo_comprobante_venta) & ", "
        query = query + "fk_id_operario = " & CLng(v_fk_id_operario) & ", "

        query = query + "fk_id_cliente_domicilio = " & CLng(v_fk_id_cliente_domicilio) & ", "

        query = query + "fk_id_cliente = " & CLng(v_fk_id_cliente) & ", "
        query = query + "fk_id_vendedor = " & CLng(v_fk_id_vendedor) & ", "

        query = query + "fk_id_transporte = " & CLng(v_fk_id_transporte) & ", "

        query = query + "porc_desc_pedido = " & CDbl(v_porc_desc_pedido).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query + "obs_pedido = '" + textoSQL(v_obs_pedido) + "', "
        query = query + "nota_pedido = '" + textoSQL(v_nota_pedido) + "', "
        query = query + "repetir = " & CBool(v_repetir) & ", "
        query = query + "repetir_dia = " & CInt(v_repetir_dia) & ", "
        query = query + "nro_remito = '" & textoSQL(v_nro_remito) & "', "
        query = query + "orden_compra_pedido = '" + textoSQL(v_orden_compra_pedido) + "' "
        query = query + "WHERE (id_pedido = " + CStr(id_pedido) + ")"

        conPostgreSQL.openConection("")
        actualizarPedido = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Function

    '-------------------------------------------------
    Public Function existeCondicionVenta_en_Pedidos(ByVal idCV As Long) As Boolean
        ' Returns True when any Pedidos row has this fk_id_condicion_venta. The other
        ' exist…_en_Pedidos methods follow the same SELECT-then-estaVacio pattern.
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query = query & "FROM Pedidos "
        query = query + "WHERE (fk_id_condicion_venta = " + CStr(idCV) + ") "

        conPostgreSQL.consultas(query)

        ' estaVacio reports whether the last consultas call returned no rows. An empty result
        ' means no order uses this condicion.
        If conPostgreSQL.estaVacio() Then
            existeCondicionVenta_en_Pedidos = False
        Else
            existeCondicionVenta_en_Pedidos = True
        End If
        conPostgreSQL.closeConection()
    End Function
    '-------------------------------------------------

    '-------------------------------------------------
    Public Function existeCliente_en_Pedidos(ByVal idCliente As Long) As Boolean
        ' The same check for a cliente: returns True when any order has it in fk_id_cliente.
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query = query & "FROM Pedidos "
        query = query + "WHERE (fk_id_cliente = " + CStr(idCliente) + ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            existeCliente_en_Pedidos = False
        Else
            existeCliente_en_Pedidos = True
        End If
        conPostgreSQL.closeConection()

    End Function
    '-------------------------------------------------

    Public Sub getPedido(ByVal id_pedido As Long)
        ' Loads one order and its lookup descriptions into the fields. The query is an inner join
        ' over five tables, so if the order's tipo, operario, deposito, cliente or condicion row
        ' is missing, no row comes back at all. fk_id_transporte and fk_id_cliente_domicilio are
        ' read from Pedidos without a join, so they need no matching row.
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query = query & "p.id_pedido, "
        query = query & "p.fec_pedido, "
        query = query & "p.fec_fac_pedido, "
        query = query & "p.nro_pedido, "
        query = query & "p.nro_suc_pedido, "
        query = query & "p.repetir_dia, "
        query = query & "p.repetir, "
        query = query & "p.es_remoto, "
        query = query & "p.orden_compra_pedido, "
        query = query & "p.fk_id_cliente_domicilio, "
        query = query & "p.fk_id_transporte, "
        query = query & "p.nro_remito, "
        query = query & "p.obs_pedido, "
        query = query & "p.nota_pedido, "
        query = query & "p.porc_desc_pedido, "
        ' PostgreSQL folds unquoted identifiers to lower case, so P here is the same alias as p.
        query = query & "P.estado_pedido, "
        query = query & "P.fec_estado_pedido, "
        query = query & "p.fk_id_cliente, "
        query = query & "c.raz_soc_cliente, "
        query = query & "p.fk_id_producto_deposito, "
        query = query & "pd.des_producto_deposito, "
        query = query & "p.fk_id_tipo_pedido, "
        query = query & "tp.des_tipo_pedido, "
        query = query & "p.fk_id_tipo_comprobante_venta, "
        ' es_ctacte comes from Tipos_Pedidos, not from Pedidos, so it can be read through
        ' getes_ctacte but is never saved.
        query = query & "tp.es_ctacte, "
        query = query & "p.fk_id_condicion_venta, "
        query = query & "p.fk_id_operario, "
        query = query & "p.fk_id_vendedor, "
        query = query & "o.des_operario, "
        query = query & "cov.des_condicion_venta "
        query = query & "FROM Pedidos AS p, "
        query = query & "Productos_Depositos AS pd, "
        query = query & "Operarios AS o, "
        query = query & "Tipos_Pedidos AS tp, "
        query = query & "Clientes AS c,"
        query = query & "Condiciones_Venta AS cov "
        query = query & "WHERE p.fk_id_tipo_pedido = tp.id_tipo_pedido "
        query = query & "AND p.fk_id_operario = o.id_operario "
        query = query & "AND p.fk_id_producto_deposito = pd.id_producto_deposito "
        query = query & "AND p.fk_id_cliente = c.id_cliente "
        query = query & "AND p.fk_id_condicion_venta = cov.id_condicion_venta "
        query = query & "AND p.id_pedido = " & CStr(id_pedido) & " "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        v_id_pedido = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_pedido"))
        ' Unlike their setters, the two order dates are not passed through Format here.
        ' actualizarPedido then sends v_fec_pedido and v_fec_fac_pedido exactly as they were
        ' stored at this point.
        v_fec_pedido = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_pedido"))
        v_fec_fac_pedido = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_fac_pedido"))
        v_nro_suc_pedido = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_suc_pedido"))
        v_nro_pedido = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_pedido"))
        v_repetir = util.obtenerValorNoNulo(conPostgreSQL.getCampo("repetir"))
        v_orden_compra_pedido = util.obtenerValorNoNulo(conPostgreSQL.getCampo("orden_compra_pedido"))
        v_nro_remito = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_remito"))
        v_porc_desc_pedido = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("porc_desc_pedido"))
        v_obs_pedido = util.obtenerValorNoNulo(conPostgreSQL.getCampo("obs_pedido"))
        v_nota_pedido = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nota_pedido"))
        v_repetir_dia = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("repetir_dia"))
        v_fk_id_tipo_pedido = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_tipo_pedido"))
        v_des_tipo_pedido = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_tipo_pedido"))
        v_des_tipo_pedido = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_tipo_pedido"))
        v_fk_id_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cliente"))
        v_raz_soc_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("raz_soc_cliente"))
        v_fk_id_condicion_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_condicion_venta"))
        v_des_condicion_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_condicion_venta"))
        v_es_ctacte = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_ctacte"))
        v_es_remoto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_remoto"))
        v_fk_id_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_operario"))
        v_fk_id_vendedor = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_vendedor"))
        v_des_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_operario"))
        v_fk_id_producto_deposito = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto_deposito"))
        v_des_producto_deposito = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto_deposito"))
        ' The status date is taken as read. actualizarPedido parses it with CDate before writing
        ' it back, so it must be text CDate understands.
        v_fec_estado_pedido = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_estado_pedido"))
        v_estado_pedido = util.obtenerValorNoNulo(conPostgreSQL.getCampo("estado_pedido"))
        v_fk_id_tipo_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_tipo_comprobante_venta"))
        v_fk_id_cliente_domicilio = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_cliente_domicilio"))
        v_fk_id_transporte = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_transporte"))

    End Sub

    ''' <summary>
    ''' Counts the order's rows in Items_Pedidos. COUNT always yields exactly one row, giving 0 for
    ''' an order with no items. The quoted alias keeps the column name Items with its capital
    ''' letter, which is the name passed to getCampo.
    ''' </summary>
    Public Function traerCantidadItemsPorPedido(ByVal idPedido As Long) As Long
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT COUNT(ip.id_item_pedido) AS ""Items"" "
        query = query & "FROM Items_Pedidos AS ip "
        query = query + "WHERE fk_id_pedido = " + CStr(idPedido) + " "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        traerCantidadItemsPorPedido = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Items"))

    End Function

    ''' <summary>
    ''' Getters typed Long convert their String field implicitly. They throw InvalidCastException
    ''' while the field is empty; for example, getid_pedido right after nuevoPedido.
    ''' </summary>
    Public Function getfk_id_cliente_domicilio() As Long
        getfk_id_cliente_domicilio = v_fk_id_cliente_domicilio
    End Function

    Public Function getid_pedido() As Long
        getid_pedido = v_id_pedido
    End Function

    Public Function getes_remoto() As String
        getes_remoto = v_es_remoto
    End Function

    Public Function getnro_pedido() As String
        getnro_pedido = v_nro_pedido
    End Function

    Public Function getnro_suc_pedido() As Long
        getnro_suc_pedido = v_nro_suc_pedido
    End Function

    Public Function getfec_pedido() As String
        getfec_pedido = v_fec_pedido
    End Function

    Public Function getfec_fac_pedido() As String
        getfec_fac_pedido = v_fec_fac_pedido
    End Function

    Public Function getrepetir_dia() As String
        getrepetir_dia = v_repetir_dia
    End Function

    Public Function getrepetir() As String
        getrepetir = v_repetir
    End Function

    Public Function getobs_pedido() As String
        getobs_pedido = v_obs_pedido
    End Function

    Public Function getnota_pedido() As String
        getnota_pedido = v_nota_pedido
    End Function

    Public Function getfk_id_tipo_pedido() As Long
        getfk_id_tipo_pedido = v_fk_id_tipo_pedido
    End Function

    Public Function getdes_tipo_pedido() As String
        getdes_tipo_pedido = v_des_tipo_pedido
    End Function

    Public Function getfk_id_cliente() As Long
        getfk_id_cliente = v_fk_id_cliente
    End Function

    Public Function getraz_soc_cliente() As String
        getraz_soc_cliente = v_raz_soc_cliente
    End Function

    Public Function getfk_id_condicion_venta() As Long
        getfk_id_condicion_venta = v_fk_id_condicion_venta
    End Function

    Public Function getdes_condicion_venta() As String
        getdes_condicion_venta = v_des_condicion_venta
    End Function

    Public Function getes_ctacte() As String
        getes_ctacte = v_es_ctacte
    End Function

    Public Function getporc_desc_pedido() As String
        getporc_desc_pedido = v_porc_desc_pedido
    End Function

    Public Function getdes_operario() As String
        getdes_operario = v_des_operario
    End Function

    Public Function getorden_compra_pedido() As String
        getorden_compra_pedido = v_orden_compra_pedido
    End Function

    Public Function getnro_remito() As String
        getnro_remito = v_nro_remito
    End Function

    Public Function getdes_producto_deposito() As String
        getdes_producto_deposito = v_des_producto_deposito
    End Function

    Public Function getfk_id_producto_deposito() As String
        getfk_id_producto_deposito = v_fk_id_producto_deposito
    End Function

    Public Function getfk_id_tipo_comprobante_venta() As String
        getfk_id_tipo_comprobante_venta = v_fk_id_tipo_comprobante_venta
    End Function

    Public Function getfk_id_vendedor() As String
        getfk_id_vendedor = v_fk_id_vendedor
    End Function

    Public Function getestado_pedido() As String
        getestado_pedido = v_estado_pedido
    End Function

    Public Function getfec_estado_pedido() As String
        getfec_estado_pedido = v_fec_estado_pedido
    End Function

    Public Function getfk_id_transporte() As String
        getfk_id_transporte = v_fk_id_transporte
    End Function

    ''' <summary>
    ''' Checks whether an order with this sucursal and number already exists, limited to one tipo
    ''' unless IDTipo is 0. On a match it also sets MensajedeError and copies the matching row's id
    ''' into v_id_pedido, replacing the id the object held. With no match, both are left as they
    ''' were.
    ''' </summary>
    Public Function existePedido(ByVal nro_suc As Long, ByVal nro As Long, ByVal IDTipo As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT p.id_pedido "
        query = query + "FROM Pedidos AS p, "
        query = query + "Tipos_Pedidos AS tp "
        query = query + "WHERE p.fk_id_tipo_pedido = tp.id_tipo_pedido "
        query = query + "AND (p.nro_pedido = " & CStr(nro) & ") "
        query = query + "AND (p.nro_suc_pedido = " & CStr(nro_suc) & ") "
        ' IDTipo 0 means any tipo. With sucursal 1, number 25 and IDTipo 0, an existing order of
        ' any tipo with that sucursal and number counts as a duplicate.
        If IDTipo <> 0 Then
            query = query + "AND p.fk_id_tipo_pedido = " + CStr(IDTipo) + " "
        End If
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio() Then
            existePedido = False
        Else
            MensajedeError = "El Pedido con este número ya ha sido cargado !"
            v_id_pedido = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_pedido"))
            existePedido = True
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' The same duplicate test for edits. The row being edited, idPedido, is excluded so an order
    ''' does not clash with its own number. On a match it has the same side effects on
    ''' MensajedeError and v_id_pedido as existePedido.
    ''' </summary>
    Public Function existePedido_Actualizar(ByVal nro_suc As Long, ByVal nro As Long, ByVal idPedido As Long, _
                                            Optional ByVal idTipoPedido As Long = 0) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT p.id_pedido "
        query = query + "FROM Pedidos AS p, "
        query = query + "Tipos_Pedidos AS tp "
        query = query + "WHERE (p.fk_id_tipo_pedido = tp.id_tipo_pedido) "
        query = query + "AND (p.nro_pedido = " & CStr(nro) & ") "
        query = query + "AND (p.nro_suc_pedido = " & CStr(nro_suc) & ") "
        query = query + "AND (p.id_pedido <> " & CStr(idPedido) & ") "
        If idTipoPedido <> 0 Then
            query = query + "AND (p.fk_id_tipo_pedido = " + CStr(idTipoPedido) + ") "
        End If

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio() Then
            existePedido_Actualizar = False
        Else
            MensajedeError = "El Pedido con este número ya ha sido cargado !"
            v_id_pedido = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_pedido"))
            existePedido_Actualizar = True
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Deletes the order row by id and returns the Boolean from eliminacion. This method issues no
    ''' statement against Items_Pedidos.
    ''' </summary>
    Public Function eliminarPedido(ByVal id_pedido As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        query = query & "FROM Pedidos "
        query = query + "WHERE (id_pedido = " + CStr(id_pedido) + ") "

        eliminarPedido = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function


    ''' <summary>
    ''' Returns True when the sucursal has any order, of the given tipo unless IDTipo is 0. This
    ''' separates out the no-orders case, in which the MAX in getMayor_Nro_Comprobante has nothing
    ''' to aggregate and yields null.
    ''' </summary>
    Public Function existeComprobante_del_Tipo(ByVal nro_suc As Long, _
                           Optional ByVal IDTipo As Long = 0) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query = query + "FROM Pedidos AS p, "
        query = query + "Tipos_Pedidos AS tp "
        query = query + "WHERE p.fk_id_tipo_pedido = tp.id_tipo_pedido "
        query = query + "AND (p.nro_suc_pedido = " & CStr(nro_suc) & ") "
        If IDTipo <> 0 Then
            query = query + "AND (p.fk_id_tipo_pedido = " + CStr(IDTipo) + ") "
        End If
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio() Then
            existeComprobante_del_Tipo = False
        Else
            existeComprobante_del_Tipo = True
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns the highest nro_pedido for the sucursal and the optional tipo. MAX yields one row
    ''' even when nothing matches, holding null, and that value goes through obtenerNumeroNoNulo.
    ''' With existing numbers 3, 7 and 41 it returns 41.
    ''' </summary>
    Public Function getMayor_Nro_Comprobante(ByVal nro_suc As Long, _
                       Optional ByVal IDTipo As Long = 0) As Long
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT MAX(p.nro_pedido) AS ""nroPedido"" "
        query = query + "FROM Pedidos AS p, "
        query = query + "Tipos_Pedidos AS tp "
        query = query + "WHERE p.fk_id_tipo_pedido = tp.id_tipo_pedido "
        query = query + "AND (p.nro_suc_pedido = " & CStr(nro_suc) & ") "
        If IDTipo <> 0 Then
            query = query + "AND (p.fk_id_tipo_pedido = " + CStr(IDTipo) + ") "
        End If
        conPostgreSQL.consultas(query)
        getMayor_Nro_Comprobante = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("nroPedido"))
        conPostgreSQL.closeConection()
    End Function

    '-------------------------------------------------
    Public Function existeOperario_en_Pedidos(ByVal idOperario As Long) As Boolean
        ' Returns True when any order has this id in fk_id_operario.
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query = query & "FROM Pedidos "
        query = query + "WHERE fk_id_operario = " + CStr(idOperario) + " "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            existeOperario_en_Pedidos = False
        Else
            existeOperario_en_Pedidos = True
        End If
        conPostgreSQL.closeConection()
    End Function
    '-------------------------------------------------
    '--------------------------------------------------------------
    Public Function existeDeposito_en_Pedidos(ByVal idDeposito As Long) As Boolean
        ' Returns True when any order has this id in fk_id_producto_deposito.
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query = query & "FROM Pedidos "
        query = query + "WHERE (fk_id_producto_deposito = " + CStr(idDeposito) + ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            existeDeposito_en_Pedidos = False
        Else
            existeDeposito_en_Pedidos = True
        End If
        conPostgreSQL.closeConection()

    End Function
    '--------------------------------------------------------------


    Public Function actualizarEstadoPedido_a_FACTURADO_Desde_Facturacion(ByVal id_pedido As Long, _
                                                                         ByVal IDCV As Long) As Boolean
        ' Sets the order to FACTURADO in a single UPDATE. It stamps fec_estado_pedido and links
        ' the order to IDCV through fk_id_comprobante_venta, a column that guardarPedido and
        ' actualizarPedido never write. The object's own fields are not changed, so a later
        ' actualizarPedido writes the estado_pedido still held in v_estado_pedido.
        Dim strFechaCambioEstado As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' The timestamp comes from this machine's clock, not from the database server.
        strFechaCambioEstado = Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss")

        query = "UPDATE Pedidos "
        query = query + "SET fec_estado_pedido = '" + strFechaCambioEstado + "', "
        query = query + "fk_id_comprobante_venta = " + CStr(IDCV) + ", "
        query = query + "estado_pedido = 'FACTURADO' "
        query = query + "WHERE (id_pedido = " + CStr(id_pedido) + ")"

        actualizarEstadoPedido_a_FACTURADO_Desde_Facturacion = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Function

    Public Function actualizarEstadoPedido(ByVal id_pedido As Long, _
                                           ByVal strEstado As String) As Boolean
        ' Sets any status text together with a fresh local timestamp. strEstado is only escaped
        ' with textoSQL and is not checked against a list of states.
        Dim strFechaCambioEstado As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        strFechaCambioEstado = Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss")

        query = "UPDATE Pedidos "
        query = query + "SET fec_estado_pedido = '" + strFechaCambioEstado + "', "
        query = query + "estado_pedido = '" + textoSQL(strEstado) + "' "
        query = query + "WHERE (id_pedido = " + CStr(id_pedido) + ")"

        actualizarEstadoPedido = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Sets the read mark; strFechaLeido must be parsable by CDate. With IDOperario 0,
    ''' fk_id_operario_leido keeps its old value and only the date changes. The optional column's
    ''' fragment starts with its comma, so the SET list stays valid whichever branch runs.
    ''' </summary>
    Public Function actualizarPedidoALeido(ByVal id_pedido As Long, _
                                            ByVal strFechaLeido As String, _
                                            ByVal IDOperario As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        strFechaLeido = Format(CDate(strFechaLeido), "yyyy-MM-dd HH:mm:ss")

        query = "UPDATE Pedidos "
        query = query + "SET fec_leido_pedido = '" + strFechaLeido + "' "
        If IDOperario <> 0 Then
            query = query + ", fk_id_operario_leido = " + CStr(IDOperario) + " "
        End If

        query = query + "WHERE (id_pedido = " + CStr(id_pedido) + ")"

        actualizarPedidoALeido = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Clears both read columns, so esPedidoLeido returns False for this order afterwards.
    ''' </summary>
    Public Function actualizarPedidoANoLeido(ByVal id_pedido As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE Pedidos "
        query = query + "SET fec_leido_pedido = null, "
        query = query + "fk_id_operario_leido = null "
        query = query + "WHERE (id_pedido = " + CStr(id_pedido) + ")"

        actualizarPedidoANoLeido = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' NOT combined with PostgreSQL's postfix ISNULL matches only when fec_leido_pedido has a
    ''' value. fk_id_operario_leido is not checked, so a mark set with IDOperario 0 still counts as
    ''' read.
    ''' </summary>
    Public Function esPedidoLeido(ByVal idPedido As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT p.id_pedido "
        query = query + "FROM Pedidos AS p "
        query = query + "WHERE NOT p.fec_leido_pedido ISNULL "
        query = query + "AND (p.id_pedido = " + CStr(idPedido) + ") "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio() Then
            esPedidoLeido = False
        Else
            esPedidoLeido = True
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns True when the order's stored status equals strEstado exactly. PostgreSQL text
    ''' equality is case-sensitive, so facturado does not match FACTURADO.
    ''' </summary>
    Public Function existePedidoEnEstado(ByVal idPedido As Long, _
                                         ByVal strEstado As String) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT p.id_pedido "
        query = query + "FROM Pedidos AS p "
        query = query + "WHERE p.id_pedido = " + CStr(idPedido) + " "
        query = query + "AND p.estado_pedido = '" + textoSQL(strEstado) + "' "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio() Then
            existePedidoEnEstado = False
        Else
            existePedidoEnEstado = True
        End If
        conPostgreSQL.closeConection()
    End Function

End Class
