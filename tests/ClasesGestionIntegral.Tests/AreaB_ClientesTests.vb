''' <summary>
''' Area B: clients, suppliers, orders, budgets and delivery notes, through the library as its
''' callers use it. Rows use ids from 9000 up and are deleted at the end of each test.
''' </summary>
Public Class AreaB_ClientesTests

    ''' <summary>Catalogue rows the client and order joins need (ids 9001...).</summary>
    Private Sub Maestros()
        ' Limpiar runs first so that rows left by an earlier run that stopped before its closing
        ' Limpiar cannot collide with the fixed ids 9001 and 9002 inserted below.
        Limpiar()
        ' Every catalogue row uses id 9001, so clients, orders and notes can point at it with a
        ' constant, and Limpiar's sweep of ids 9000 and up removes it again.
        Ejecutar("INSERT INTO provincias (id_provincia, des_provincia, cod_provincia, en_uso) VALUES (9001, 'PROV B', 91, True)")
        Ejecutar("INSERT INTO transportes (id_transporte, des_transporte, tel_transporte, dir_transporte, loc_transporte) VALUES (9001, 'TRANS B', '111', 'DIR 1', 'LOC 1')")
        Ejecutar("INSERT INTO clientes_zonas (id_cliente_zona, des_cliente_zona) VALUES (9001, 'ZONA B')")
        Ejecutar("INSERT INTO clientes_tipos (id_cliente_tipo, des_cliente_tipo) VALUES (9001, 'TIPO B')")
        Ejecutar("INSERT INTO clientes_tipos_contribuyentes_muni (id_cliente_tipo_contribuyente_muni, des_cliente_tipo_contribuyente_muni, porc_alicuota_percepcion, porc_alicuota_retencion, predeterminado) VALUES (9001, 'MUNI B', 1.5, 2.5, False)")
        Ejecutar("INSERT INTO condiciones_venta (id_condicion_venta, des_condicion_venta, dias_condicion_venta, ctacte) VALUES (9001, 'CONTADO B', 30, True)")
        Ejecutar("INSERT INTO tipos_documentos (id_tipo_documento, des_tipo_documento) VALUES (9001, 'CUIT B')")
        Ejecutar("INSERT INTO tipos_iva (id_tipo_iva, des_tipo_iva, letra_comprobante_venta, tas_gen_iva, tas_dif_iva, requiere_cuit) VALUES (9001, 'RI B', 'A', 21, 10.5, True)")
        Ejecutar("INSERT INTO listas_precios (id_lista_precio, des_lista_precio) VALUES (9001, 'LISTA B')")
        Ejecutar("INSERT INTO operarios (id_operario, des_operario) VALUES (9001, 'OPERARIO B')")
        Ejecutar("INSERT INTO productos_depositos (id_producto_deposito, des_producto_deposito) VALUES (9001, 'DEPOSITO B')")
        Ejecutar("INSERT INTO tipos_pedidos (id_tipo_pedido, des_tipo_pedido, es_ctacte, es_activo) VALUES (9001, 'PEDIDO B', True, True)")
        Ejecutar("INSERT INTO productos_rubros (id_producto_rubro, des_producto_rubro) VALUES (9001, 'RUBRO B')")
        Ejecutar("INSERT INTO productos_marcas (id_producto_marca, des_producto_marca) VALUES (9001, 'MARCA B')")
        Ejecutar("INSERT INTO monedas (id_moneda, des_moneda, imp_moneda) VALUES (9001, 'PESOS B', 1)")
        Ejecutar("INSERT INTO productos_tipos (id_producto_tipo, des_producto_tipo) VALUES (9001, 'PTIPO B')")
        ' Both products point at the rubro, marca and tipo 9001 inserted just above, so those
        ' inserts must come first. Later tests rely on product 9001 being coded P1 (TORNILLO) and
        ' 9002 being coded P2 (TUERCA).
        Ejecutar("INSERT INTO productos (id_producto, cod_producto, des_producto, fk_id_producto_rubro, fk_id_producto_marca, fk_id_producto_tipo) VALUES (9001, 'P1', 'TORNILLO', 9001, 9001, 9001), (9002, 'P2', 'TUERCA', 9001, 9001, 9001)")
    End Sub

    Private Sub Limpiar()
        ' These tables are emptied completely, not only above 9000, so the tests expect them to
        ' hold nothing but their own rows. Within each group, item links come before items and
        ' items before headers, so no delete hits a row that is still referenced.
        For Each t As String In {"productos_x_items_pedidos", "conceptos_x_items_pedidos", "items_pedidos", "pedidos", "pedidos_carrito", "log_pedidos_remotos",
                                 "productos_x_items_presupuestos", "conceptos_x_items_presupuesto", "items_presupuesto", "presupuestos_adjuntos",
                                 "presupuestos_x_clientes", "presupuestos", "conceptos_presupuestos",
                                 "productos_x_items_remitos_ventas", "conceptos_x_items_remitos_ventas", "items_remitos_ventas", "remitos_ventas",
                                 "productos_x_items_remitos_compras", "conceptos_x_items_remitos_compras", "items_remitos_compras", "remitos_compras",
                                 "productos_x_items_remitos_transito", "conceptos_x_items_remitos_transito", "items_remitos_transito", "remitos_transito",
                                 "conceptos_remitos_transito", "proveedores", "proveedores_viajantes", "condiciones_compra",
                                 "clientes_descuentos_x_rubros", "clientes_visitas", "clientes_domicilios", "clientes", "ctas_ctes_clientes_temp"}
            ' The table name is joined into the SQL text. This is only possible because the names
            ' come from the fixed list above.
            Ejecutar("DELETE FROM " & t)
        Next
        ' Only the test products are removed, because the products table can hold rows that are
        ' not test rows.
        Ejecutar("DELETE FROM productos WHERE id_producto >= 9000")
        For Each t As String In {"provincias", "transportes", "clientes_zonas", "clientes_tipos", "clientes_tipos_contribuyentes_muni", "condiciones_venta",
                                 "tipos_documentos", "tipos_iva", "listas_precios", "operarios", "productos_depositos", "tipos_pedidos",
                                 "productos_rubros", "productos_marcas", "productos_tipos", "monedas", "conceptos_ventas", "conceptos_compras",
                                 "retenciones_ganancias_alicuotas", "cuentas_imputacion_items_compras", "planes_de_cuentas"}
            ' The catalogue tables each name their key differently (id_provincia, id_transporte
            ' and so on). This query asks the PostgreSQL system catalogue for the primary-key
            ' column of table t, resolving the name through ::regclass.
            Dim id As String = Valor("SELECT a.attname AS valor FROM pg_index i JOIN pg_attribute a ON a.attrelid = i.indrelid AND a.attnum = ANY(i.indkey) WHERE i.indrelid = '" & t & "'::regclass AND i.indisprimary")
            ' Only ids of 9000 and up are deleted, so catalogue rows below that range survive
            ' every test.
            Ejecutar("DELETE FROM " & t & " WHERE " & id & " >= 9000")
        Next
    End Sub

    ''' <summary>A full client as the client screen fills it, saved through guardarCliente.</summary>
    Private Function NuevoCliente(ByVal doc As String, ByVal razSoc As String) As clsCliente
        ' Llenar only fills the object, so NuevoCliente adds the save. The test at 198 reuses
        ' Llenar without a save to build an update.
        Dim c As clsCliente = Llenar(doc, razSoc)
        Assert.True(c.guardarCliente())
        ' The saved client's own document now counts as repeated, which confirms the row landed
        ' before any id is read from the object.
        Assert.True(c.esDocumentoRepetido(c.getdoc_cliente()))
        Return c
    End Function

    Private Function Llenar(ByVal doc As String, ByVal razSoc As String) As clsCliente
        Dim c As New clsCliente
        ' nuevoCliente is called before any setter. It puts the object into the state for a new
        ' record, so that guardarCliente inserts rather than reusing earlier fields.
        c.nuevoCliente()
        c.setdoc_cliente(doc)
        c.setraz_soc_cliente(razSoc)
        c.setnom_fan_cliente("FANTASIA " & razSoc)
        ' Every foreign key here is 9001, so Maestros must have run first. The spelling
        ' no_inlcuir_reportes_deudas is the setter's real name and must stay as written for
        ' CallByName to find it.
        Poner(c, "calle_cliente=CALLE;nro_casa_cliente=10;barrio_cliente=CENTRO;mail1_cliente=A@B.COM;cp_cliente=3000;" &
              "loc_cliente=SANTA FE;ib_cliente=12-3;fec_ing_cliente=2024-03-01;tel_cliente=4550000;es_activo=True;" &
              "es_mipymes=False;no_inlcuir_reportes_deudas=False;bloquear_fac=False;fk_id_provincia=9001;" &
              "fk_id_transporte=9001;fk_id_cliente_zona=9001;fk_id_cliente_tipo=9001;fk_id_tipo_documento=9001;" &
              "fk_id_lista_precio=9001;fk_id_cliente_tipo_contribuyente_muni=9001;fk_id_condicion_venta=9001;" &
              "pais_cliente=ARGENTINA;porcentaje_descuento=5;fk_id_operario=9001;porcentaje_comision_recibos=1;" &
              "porcentaje_comision_ventas=2;porcentaje_descuento_valor_declarado_rv=0;" &
              "primer_control_dias_credito=30;segundo_control_dias_credito=60;limite_credito=1000;" &
              "fk_id_tipo_iva=9001")
        Return c
    End Function

    ''' <summary>Calls set&lt;name&gt;(value) for each "name=value" of the list, as a screen fills a record.</summary>
    Private Sub Poner(ByVal registro As Object, ByVal valores As String)
        ' Each pair splits at its first "=" and everything after a second "=" is dropped. A value
        ' must contain neither ";" nor "=", and the list must not end in ";", since an empty pair
        ' has no kv(1).
        For Each par As String In valores.Split(";"c)
            Dim kv() As String = par.Split("="c)
            ' The setter is found by name at run time, so a misspelled field name compiles but
            ' fails only when the test runs. Every value arrives as a string, and the setter must
            ' accept or convert it.
            CallByName(registro, "set" & kv(0), CallType.Method, kv(1))
        Next
    End Sub

    <Fact>
    Public Sub ProgramaLoginCarritoYPedidoRemoto()
        Maestros()
        Dim cliente As clsCliente = NuevoCliente("20-11111111-2", "CLIENTE WEB")
        Dim idCliente As Long = CLng(cliente.getid_cliente())
        cliente.actualizarClave(idCliente, " secreta ")
        cliente.actualizarPorcGanancia(idCliente, 12.5)

        ' Login: wrong key, then right key (the saved key is trimmed).
        Dim login As New clsCliente
        ' The document is passed without its dashes, although it was saved as 20-11111111-2. A
        ' wrong key returns False and leaves a message containing "Incorrecto".
        Assert.False(login.validarLogueo("20111111112", "otra"))
        Assert.Contains("Incorrecto", login.getMensajedeError())
        ' A successful login also loads the client into the object. That is why the id, the sale
        ' condition 9001 and the 12.5 gain percentage set at 91 can be read back right after.
        Assert.True(login.validarLogueo("20111111112", "secreta"))
        Assert.Equal(CStr(idCliente), login.getid_cliente())
        Assert.Equal("9001", login.getfk_id_condicion_venta())
        Assert.Equal(12.5, CDbl(login.getporc_ganancia_cliente()))

        ' Cart: two products, the second added twice sums its quantity.
        Dim carrito As New clsPedido_Carrito
        ' One object is reused for both products. nuevoPedido resets it before each save, so each
        ' pass inserts a separate cart row with quantity 2.
        For Each prod As Long In {9001, 9002}
            carrito.nuevoPedido()
            carrito.setcan_pedido("2") : carrito.setfec_pedido(Date.Now.ToString()) : carrito.setfk_id_cliente(idCliente)
            Poner(carrito, "porc_desc_pedido=0;porc_iva_pedido=21;imp_neto_pedido=0;imp_int_pedido=0")
            carrito.setfk_id_producto(prod)
            Assert.True(carrito.guardarPedidoCarriro())
        Next
        Assert.True(carrito.esProducto_en_PedidoCarrito(9002, idCliente))
        ' getid_pedido_carrito holds the id of the last saved row, which is product 9002's. Adding
        ' 3 to its quantity of 2 gives the 5 checked at 118.
        Assert.True(carrito.sumarCantidad(carrito.getid_pedido_carrito(), 3))
        ' The lookup is per client, so the same product under another client id reports no cart
        ' row.
        Assert.False(carrito.esProducto_en_PedidoCarrito(9002, idCliente + 1))
        Dim lista As New clsPedidos_Carrito
        Assert.Equal(2, lista.getCantidadPedidos(idCliente))
        Dim dsCarrito As DataSet = lista.getPedidos_Carrito_DataSet(idCliente)
        ' The test expects the second row of the cart listing to be TUERCA, product 9002, and its
        ' Cantidad to reflect the sum from 112.
        Assert.Equal("TUERCA", dsCarrito.Tables(0).Rows(1).Item("Detalle"))
        Assert.Equal(5D, CDec(dsCarrito.Tables(0).Rows(1).Item("Cantidad")))

        ' Order from the cart, as frmAltaPedido writes it.
        Dim pedido As New clsPedido
        ' With no order yet for branch 7 and order type 9001, the highest number comes back as 0,
        ' so the first number is 0 + 1 = 1.
        Dim nro As Long = pedido.getMayor_Nro_Comprobante(7, 9001) + 1
        Assert.Equal(1L, nro)
        pedido.nuevoPedido()
        pedido.setfec_fac_pedido(Date.Now) : pedido.setfec_pedido(Date.Now) : pedido.setfk_id_cliente(idCliente)
        pedido.setfk_id_condicion_venta(9001) : pedido.setfk_id_operario(9001) : pedido.setfk_id_producto_deposito(9001)
        pedido.setfk_id_tipo_pedido(9001) : pedido.setnro_pedido(nro) : pedido.setnro_suc_pedido(7)
        pedido.setporc_desc_pedido("0") : pedido.setrepetir(False) : pedido.setrepetir_dia(1)
        pedido.setobs_pedido("urgente, d'acuerdo") : pedido.setes_remoto(True)
        Assert.True(pedido.guardarPedido())
        ' MaximoValor(True) gives the newest remote order's id. MaximoValor(False) returns an
        ' empty string here because no non-remote order exists yet.
        Dim idPedido As Long = CLng(New clsPedidos().MaximoValor(True))
        Assert.Equal("", New clsPedidos().MaximoValor(False))
        ' Each cart row becomes one order item, copying its quantity and VAT. The product link is
        ' then saved against the newest item id.
        For Each fila As DataRow In dsCarrito.Tables(0).Rows
            Dim item As New clsItem_Pedido
            item.nuevoItem_Pedido()
            Poner(item, "imp_int_item_pedido=0;imp_neto_item_pedido=0")
            item.setcan_item_pedido(fila.Item("Cantidad"))
            item.setporc_desc_item_pedido("0") : item.setporc_iva_item_pedido(fila.Item("IVA")) : item.setfk_id_pedido(idPedido)
            Assert.True(item.guardarItem_Pedido())
            Dim pxi As New clsProducto_x_Item_Pedido
            pxi.nuevoProducto_x_Item_Pedido()
            ' MaximoValor is read right after the item's save, so the link attaches to the item
            ' just written. Moving this after the next loop pass would attach it to the wrong
            ' item.
            pxi.setfk_id_item_pedido(New clsItems_Pedidos().MaximoValor)
            pxi.setfk_id_producto(CLng(fila.Item("IDProducto")))
            Assert.True(pxi.guardarProducto_x_Item_Pedido())
        Next
        ' Once the order holds the items, the client's cart is emptied, and the count drops from 2
        ' to 0.
        Assert.True(carrito.eliminarPedidosCarrito_x_IDCliente(idCliente))
        Assert.Equal(0, lista.getCantidadPedidos(idCliente))
        Assert.True(New clsLog_Pedido_Remoto().guardarLog(Date.Now.ToString(), "PEDIDO ENVIADO", idCliente))

        ' Read back: the order with its joins, its items and products, the next number, the log.
        pedido.getPedido(idPedido)
        Assert.Equal("CLIENTE WEB", pedido.getraz_soc_cliente())
        Assert.Equal("PEDIDO B", pedido.getdes_tipo_pedido())
        ' No state was ever set on this order, yet it reads back as PENDIENTE. That is the state a
        ' newly saved order is given.
        Assert.Equal("PENDIENTE", pedido.getestado_pedido())
        Assert.Equal("urgente, d'acuerdo", pedido.getobs_pedido())
        Assert.Equal(2L, pedido.traerCantidadItemsPorPedido(idPedido))
        ' With order 1 now saved for branch 7 and type 9001, the highest number is 1, so the next
        ' would be 2.
        Assert.Equal(2L, pedido.getMayor_Nro_Comprobante(7, 9001) + 1)
        Assert.True(pedido.existePedido(7, 1, 9001))
        Dim remotos As DataSet = New clsItems_Pedidos().getItems_Pedidos_Remotos_DataSet(idPedido)
        Assert.Equal(2, remotos.Tables(0).Rows.Count)
        ' Rows are picked by IDProducto rather than by position, so the check does not depend on
        ' the order of the remote item listing.
        Assert.Equal("P1", remotos.Tables(0).Select("IDProducto = 9001")(0).Item("Código"))
        ' The date range is today to today. The text "enviado" matches the saved "PEDIDO ENVIADO"
        ' even though the letter case differs.
        Dim logs As DataSet = New clsLogs_Pedidos_Remotos().getLogs_DataSet(Date.Today.ToString(), Date.Today.ToString(), "enviado", "web")
        Assert.Equal(1, logs.Tables(0).Rows.Count)
        ' Empty dates with a non-matching text give an empty table rather than an error.
        Assert.Equal(0, New clsLogs_Pedidos_Remotos().getLogs_DataSet("", "", "otro").Tables(0).Rows.Count)
        Limpiar()
    End Sub

    <Fact>
    Public Sub ClienteGuardarActualizarConsultarYEliminar()
        Maestros()
        ' The apostrophe in the business name goes through saving, the duplicate checks at 177–179
        ' and the text filter at 217.
        Dim c As clsCliente = NuevoCliente("30-22222222-7", "FERRETERIA O'HARA")
        Dim idCliente As Long = CLng(c.getid_cliente())
        ' A second client gives the duplicate-document check at 180 and the list counts at 213 and
        ' 228 another row to find.
        NuevoCliente("30-33333333-1", "OTRO CLIENTE")

        ' Duplicate checks: same name and phone, same document; an update of the same client is no duplicate.
        Dim chk As New clsCliente
        ' A match on both name and phone counts as a duplicate and sets a message naming both
        ' fields.
        Assert.True(chk.esClienteRepetido("FERRETERIA O'HARA", "4550000"))
        Assert.Contains("Nombre y Tel", chk.getMensajedeError())
        ' The update variants leave out the given id. The client's own name and phone are
        ' therefore no duplicate, while another client's document at 180 still is.
        Assert.False(chk.esClienteRepetidoActualizar("FERRETERIA O'HARA", "4550000", idCliente))
        Assert.True(chk.esDocumentoRepetidoActualizar("30333333331", idCliente))
        Assert.False(chk.esDocumentoRepetido("99999999999"))

        ' Look up one with its joins, then update and look up again.
        Dim leido As New clsCliente
        ' getCliente fills the object with the client row plus its joined catalogue texts: zona,
        ' municipal contributor type and its rates, province, sale condition with its days, and
        ' the invoice letter of the VAT type.
        leido.getCliente(idCliente)
        Assert.Equal("FERRETERIA O'HARA", leido.getraz_soc_cliente())
        Assert.Equal("ZONA B", leido.getdes_cliente_zona())
        Assert.Equal("MUNI B", leido.getdes_cliente_tipo_contribuyente_muni())
        Assert.Equal(1.5, CDbl(leido.getporc_alicuota_percepcion()))
        Assert.Equal("PROV B", leido.getdes_provincia())
        Assert.Equal("CONTADO B", leido.getdes_condicion_venta())
        Assert.Equal(30.0, CDbl(leido.getdias_condicion_venta()))
        Assert.Equal("A", leido.getletra_comprobante_venta())
        ' The 21 here is the tas_gen_iva of VAT type 9001 set in Maestros, found through the
        ' client id.
        Assert.Equal(21.0, leido.getTasa_General_IVA(idCliente))
        Assert.True(leido.existeCliente(idCliente))
        Assert.False(leido.existeCliente(idCliente + 1000))

        ' Llenar is called with the same document so the update does not trip the
        ' duplicate-document rule. The update then writes every field of this new object over the
        ' stored client.
        Dim cambio As clsCliente = Llenar("30-22222222-7", "FERRETERIA NUEVA")
        Poner(cambio, "fec_nac_cliente=1980-05-20;fec_caducidad_desc_gral=2030-01-31;porcentaje_descuento_items=3")
        Assert.True(cambio.actualizarCliente(idCliente))
        ' These single-field updates work by client id on any instance. They neither need nor
        ' change the fields loaded into leido.
        Assert.True(leido.actualizarMail1(idCliente, "nuevo@b.com"))
        Assert.True(leido.actualizarLocalidad(idCliente, "RAFAELA"))
        Dim otra As New clsCliente
        ' A fresh object re-reads the row, so the checks see what the database holds rather than
        ' values cached in cambio or leido.
        otra.getCliente(idCliente)
        Assert.Equal("FERRETERIA NUEVA", otra.getraz_soc_cliente())
        Assert.Equal("nuevo@b.com", otra.getmail1_cliente())
        Assert.Equal("RAFAELA", otra.getloc_cliente())
        Assert.Equal(New Date(1980, 5, 20), CDate(otra.getfec_nac_cliente()))
        Assert.Equal(New Date(2030, 1, 31), CDate(otra.getFechaCaducidadDescuentoGeneral(idCliente)))

        ' List to a DataSet: all, a text filter (quote inside) and the filter by active flag.
        Dim lista As New clsClientes
        Assert.Equal(2, lista.getClientes_DataSet().Tables(0).Rows.Count)
        ' The filter "rafaela" matches the locality changed at 202 regardless of letter case, so
        ' only the updated client is returned.
        Dim filtrado As DataTable = lista.getClientes_DataSet("rafaela").Tables(0)
        Assert.Equal(1, filtrado.Rows.Count)
        Assert.Equal(idCliente, CLng(filtrado.Rows(0).Item("ID")))
        ' The client is now named FERRETERIA NUEVA, so a filter holding a quote runs and returns
        ' no rows instead of failing.
        Assert.Equal(0, lista.getClientes_DataSet("O'HARA").Tables(0).Rows.Count)
        ' Both clients were saved with es_activo True, so asking for inactive ones gives none.
        Assert.Equal(0, lista.getClientes_DataSet(strEsClienteActivo:="False").Tables(0).Rows.Count)
        ' Both clients carry every catalogue id 9001, so the active count for 9001 is 2.
        Assert.Equal(2L, lista.traerCantidadClientesActivos(9001))
        ' An empty expiry date clears the general discount's date.
        cambio.setfec_caducidad_desc_gral("")
        Assert.True(cambio.actualizarCliente(idCliente))
        ' Once the expiry date is cleared, reading it returns an empty string rather than a date.
        Assert.Equal("", otra.getFechaCaducidadDescuentoGeneral(idCliente))

        ' Delete one.
        Assert.True(c.eliminarCliente(idCliente))
        ' Once the client is deleted, its document is free again, and only the second client
        ' remains in the list.
        Assert.False(c.esDocumentoRepetido("30222222227"))
        Assert.Equal(1, lista.getClientes_DataSet().Tables(0).Rows.Count)
        Limpiar()
    End Sub

    <Fact>
    Public Sub ClienteDomiciliosVisitasYDescuentosPorRubro()
        Maestros()
        Dim idCliente As Long = CLng(NuevoCliente("20-44444444-4", "CLIENTE DOMICILIOS").getid_cliente())

        ' Two addresses: the first is the invoice default, the second the delivery-note default.
        Dim d As New clsCliente_Domicilio
        For Each datos As String() In {New String() {"CASA CENTRAL", "True", "False"}, New String() {"DEPOSITO", "False", "True"}}
            ' The same domicilio object saves both rows. nuevoClienteDomicilio resets it before
            ' each pass, so the flags from the first row do not carry into the second.
            d.nuevoClienteDomicilio()
            d.setcalle_cliente("SAN MARTIN") : d.setfk_id_cliente(idCliente) : d.setdes_cliente_domicilio(datos(0))
            Poner(d, "nro_casa_cliente=100;mail1_cliente=X@Y.COM;cp_cliente=3000;loc_cliente=SANTA FE;fk_id_provincia=9001")
            ' The flags go in as the strings "True" and "False". The first address becomes the
            ' invoice default and the second the delivery-note default.
            d.setpredeterminado(datos(1)) : d.setpredeterminado_remitos(datos(2))
            Assert.True(d.guardarClienteDomicilio())
        Next
        Dim idFactura As Long = d.getIDClienteDomicilioPredeterminado(idCliente)
        Dim idRemitos As Long = d.getIDClienteDomicilioPredeterminadoRemitos(idCliente)
        Assert.NotEqual(0L, idFactura)
        Assert.NotEqual(idFactura, idRemitos)
        ' The test expects the object to report DEPOSITO, the second address, after these two
        ' lookups.
        Assert.Equal("DEPOSITO", d.getdes_cliente_domicilio())
        ' Given the remitos default's id, the check finds another default address for the same
        ' client: the invoice one.
        Assert.True(d.existeClienteDomicilio_Predeterminado_Diferente(idRemitos, idCliente))
        ' The locality is changed by client id, and the invoice address read back at 254 carries
        ' the new value.
        Assert.True(d.actualizarLocalidad(idCliente, "ESPERANZA"))
        d.getClienteDomicilio(idFactura)
        Assert.Equal("ESPERANZA", d.getloc_cliente())
        d.setdes_cliente_domicilio("NO CAMBIA")
        Assert.True(d.actualizarClienteDomicilio(idFactura, False))
        d.getClienteDomicilio(idFactura)
        Assert.Equal("CASA CENTRAL", d.getdes_cliente_domicilio())
        Assert.Equal("True", d.getpredeterminado())
        Dim doms As DataTable = New clsClientes_Domicilios().getClientesDomicilios_DataSet(idCliente).Tables(0)
        Assert.Equal(2, doms.Rows.Count)

        ' Visits: one per day, listed by the client's salesman and date.
        Dim v As New clsCliente_Visita
        v.nuevoClienteVisita()
        Poner(v, "fec_cliente_visita=2024-06-10;obs_cliente_visita=llevar catalogo")
        v.setfk_id_cliente(idCliente)
        Assert.True(v.guardarClienteVisita())
        ' The lookup compares days only: a 15:00 time on the visit's date matches, and the next
        ' day at 270 does not.
        Assert.True(v.existeClienteVisita(idCliente, New Date(2024, 6, 10, 15, 0, 0)))
        Assert.False(v.existeClienteVisita(idCliente, New Date(2024, 6, 11)))
        ' Visits are listed by operario 9001, the client's salesman from Llenar, and by day. The
        ' Obs. column carries the visit's note.
        Dim visitas As DataTable = New clsClientes_Visitas().getClientesVisitas_DataSet(9001, New Date(2024, 6, 10)).Tables(0)
        Assert.Equal(1, visitas.Rows.Count)
        Assert.Equal("llevar catalogo", visitas.Rows(0).Item("Obs."))
        Assert.True(v.eliminarClienteVisita_x_IDCliente(idCliente))
        Assert.False(v.existeClienteVisita(idCliente, New Date(2024, 6, 10)))

        ' Discounts per rubro, marca and tipo: save, duplicate check, the discount of a product.
        Dim desc As New clsCliente_Descuento_x_Rubro
        desc.nuevoClienteDescuento_x_Rubro()
        Poner(desc, "porcentaje=7.5;fk_id_producto_rubro=9001")
        desc.setfk_id_cliente(idCliente)
        ' The setters can be called in any order before the save, so the rubro, client, tipo and
        ' marca are split across calls here.
        Poner(desc, "fk_id_producto_tipo=9001;fk_id_producto_marca=9001")
        Assert.True(desc.guardarClienteDescuento_x_Rubro())
        ' The same rubro, marca, tipo and client combination counts as repeated, with a message
        ' starting "Ya existe".
        Assert.True(desc.esRubroClienteRepetido(9001, 9001, 9001, idCliente))
        Assert.Contains("Ya existe", desc.getMensajedeError())
        ' The save writes the new id back into the object. The test expects it to equal the
        ' table's MaximoValor, returned as a string.
        Dim idDesc As Long = CLng(desc.getid_cliente_descuento_x_rubro())
        Assert.Equal(CStr(idDesc), New clsClientes_Descuentos_x_Rubros().MaximoValor())
        Assert.False(desc.esRubroClienteRepetidoActualizar(9001, 9001, 9001, idCliente, idDesc))
        Dim descuentos As New clsClientes_Descuentos_x_Rubros
        ' Product 9001 has rubro, marca and tipo 9001, so the discount row applies and gives 7.5.
        ' Another client has no row and gets 0.
        Assert.Equal(7.5, descuentos.getPorcentaje(idCliente, 9001))
        Assert.Equal(0.0, descuentos.getPorcentaje(idCliente + 1, 9001))
        desc.setporcentaje("10")
        Assert.True(desc.actualizarClienteDescuento_x_Rubro(idDesc))
        Assert.Equal(10.0, descuentos.getPorcentaje(idCliente, 9001))
        ' Deleting by client removes the row, and the product's discount falls back to 0.
        Assert.True(desc.eliminarClienteDescuento_x_Rubro_x_idCliente(idCliente))
        Assert.Equal(0.0, descuentos.getPorcentaje(idCliente, 9001))
        ' Under a comma-decimal culture a fractional percentage is saved and updated as typed.
        Dim cultura As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-AR")
        Try
            desc.setporcentaje("3,5")
            ' The earlier row was deleted at 295, so saving the same object again inserts a new
            ' discount row rather than hitting the duplicate check.
            Assert.True(desc.guardarClienteDescuento_x_Rubro())
            Assert.Equal(3.5, descuentos.getPorcentaje(idCliente, 9001))
            desc.setporcentaje("4,25")
            ' The new row's id comes from MaximoValor, since the id inside desc still belongs to
            ' the deleted row.
            Assert.True(desc.actualizarClienteDescuento_x_Rubro(CLng(New clsClientes_Descuentos_x_Rubros().MaximoValor())))
            Assert.Equal(4.25, descuentos.getPorcentaje(idCliente, 9001))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = cultura
        End Try
        Assert.True(desc.eliminarClienteDescuento_x_Rubro_x_idCliente(idCliente))
        Limpiar()
    End Sub

    <Fact>
    Public Sub ZonasTiposContribuyentesMuniYCuentaCorrienteTemporal()
        Maestros()
        Dim z As New clsCliente_Zona
        z.nuevaZona() : z.setdes_cliente_zona("NORTE B")
        Assert.True(z.guardarZona())
        ' After the save, the same description counts as repeated, and the message mentions Zona.
        Assert.True(z.esZonaRepetida("NORTE B"))
        Assert.Contains("Zona", z.getMensajedeError())
        Dim idZona As Long = CLng(z.getid_cliente_zona())
        ' Excluding its own id, the zone's name is no duplicate. ZONA B belongs to 9001, so at 324
        ' it still is one.
        Assert.False(z.esZonaRepetidaActualizar("NORTE B", idZona))
        Assert.True(z.esZonaRepetidaActualizar("ZONA B", idZona))
        z.setdes_cliente_zona("NORTE B2") : z.actualizarZona(idZona)
        z.getZona(idZona)
        Assert.Equal("NORTE B2", z.getdes_cliente_zona())
        Dim zonas As DataTable = New clsClientes_Zonas().getZonas_DataSet().Tables(0)
        ' The count of 2 assumes the table holds only ZONA B and this zone.
        Assert.Equal(2, zonas.Rows.Count)
        z.eliminarZona(idZona)

        Dim t As New clsCliente_Tipo
        t.nuevaTipo() : t.setdes_cliente_tipo("MAYORISTA B")
        Assert.True(t.guardarTipo())
        Assert.True(t.esTipoRepetida("MAYORISTA B"))
        ' Saving with an explicit id of 9002 puts the row inside Limpiar's sweep, and getTipo
        ' reads it back by that id.
        Assert.True(t.guardarTipoConID(9002))
        t.getTipo(9002)
        Assert.Equal("MAYORISTA B", t.getdes_cliente_tipo())

        Dim m As New clsCliente_Tipo_Contribuyente_Muni
        m.nuevoCliente_Tipo_Contribuyente_Muni()
        Poner(m, "des_cliente_tipo_contribuyente_muni=CONVENIO B;predeterminado=False;porc_alicuota_retencion=3.5;" &
              "porc_alicuota_percepcion=1.5")
        m.guardarCliente_Tipo_Contribuyente_Muni()
        Assert.True(m.existeCliente_Tipo_Contribuyente_Muni("CONVENIO B"))
        ' The municipal type's id is not kept by the object here, so it is found by its
        ' description.
        m.getCliente_Tipo_Contribuyente_Muni(CLng(Valor("SELECT id_cliente_tipo_contribuyente_muni AS valor FROM clientes_tipos_contribuyentes_muni " &
                                                        "WHERE des_cliente_tipo_contribuyente_muni = 'CONVENIO B'")))
        Assert.Equal(3.5, CDbl(m.getporc_alicuota_retencion()))
        Assert.Equal(1.5, CDbl(m.getporc_alicuota_percepcion()))

        ' Temporary current account: two movements saved, then all removed.
        Dim idCliente As Long = CLng(NuevoCliente("20-55555555-5", "CLIENTE CTA CTE").getid_cliente())
        Dim cc As New clsCta_Cte_Cliente_Temp
        ' Both movements share every field except the number. Each has saldo 100, so their sum is
        ' 200.
        For Each nro As String In {"10", "11"}
            cc.nuevaCtaCteCliente()
            Poner(cc, "fecha_comp=2024-01-10;fecha_venc=2024-02-10;fecha_generacion=2024-01-10 10:30:00;letra=A;" &
                  "tipo=FACTURA;importe=121.5;saldo=100;id_tipo=1;nro_suc_comprobante=2")
            cc.setnro_comprobante(nro) : cc.setfk_id_cliente(idCliente)
            Assert.True(cc.guardarCtaCteCliente())
        Next
        ' The ::int cast makes the sum come back as "200" instead of a decimal text.
        Assert.Equal("200", Valor("SELECT SUM(saldo)::int AS valor FROM ctas_ctes_clientes_temp WHERE fk_id_cliente = @p0", idCliente))
        ' The temporary account is emptied as a whole, not per client, so the count of every row
        ' falls to 0.
        Assert.True(cc.eliminarCtasCtesClientes())
        Assert.Equal("0", Valor("SELECT COUNT(*) AS valor FROM ctas_ctes_clientes_temp"))
        ' These rows were saved with generated ids that the sweep of 9000 and up need not reach,
        ' so they are removed by description.
        Ejecutar("DELETE FROM clientes_zonas WHERE des_cliente_zona LIKE 'NORTE%'")
        Ejecutar("DELETE FROM clientes_tipos WHERE des_cliente_tipo = 'MAYORISTA B'")
        Ejecutar("DELETE FROM clientes_tipos_contribuyentes_muni WHERE des_cliente_tipo_contribuyente_muni = 'CONVENIO B'")
        Limpiar()
    End Sub

    <Fact>
    Public Sub ProveedoresViajantesTransportesProvinciasYCondiciones()
        Maestros()
        ' These three catalogue rows are only needed by the supplier below. Limpiar's second list
        ' sweeps their tables by id from 9000.
        Ejecutar("INSERT INTO retenciones_ganancias_alicuotas (id_retencion_ganancia_alicuota, porc_insc_retencion_ganancia_alicuota, porc_no_insc_retencion_ganancia_alicuota, imp_minimo_retencion_ganancia_alicuota) VALUES (9001, 2, 28, 400)")
        Ejecutar("INSERT INTO cuentas_imputacion_items_compras (id_cuenta_imputacion_item_compra, des_cuenta_imputacion_item_compra) VALUES (9001, 'MERCADERIA B')")
        Ejecutar("INSERT INTO planes_de_cuentas (id_plan_de_cuenta, des_plan_de_cuenta) VALUES (9001, 'PROVEEDORES B')")

        ' Sale and purchase conditions: save, duplicate name, the default one.
        Dim cv As New clsCondicion_Venta
        cv.nuevaCondicionVenta()
        Poner(cv, "des_condicion_venta=CTA CTE 60;ctacte=True;cargar_recibo_efectivo_automatico=False;" &
              "cargar_recibo_tarjeta_automatico=False;advertir_venta_sin_descuento=False;predeterminado=True;" &
              "dias_condicion_venta=60")
        Assert.True(cv.guardarCondicionVenta())
        Assert.True(cv.esCondicionVentaRepetido("CTA CTE 60"))
        Dim idCV As Long = cv.getIDCondicionVentaPredeterminado()
        Assert.False(cv.esCondicionVentaRepetidoActualizar("CTA CTE 60", idCV))
        cv.getCondicionVenta(idCV)
        Assert.Equal(60.0, CDbl(cv.getdias_condicion_venta()))
        Assert.True(cv.existeCondicionVenta(idCV))
        Assert.False(cv.existeCondicionVenta(idCV + 1000))
        ' The list holds CONTADO B from Maestros and CTA CTE 60.
        Assert.Equal(2, New clsCondiciones_Venta().getCondiciones_Venta_DataSet().Tables(0).Rows.Count)
        Assert.True(cv.eliminarCondicionVenta(idCV))

        Dim cc As New clsCondicion_Compra
        cc.nuevaCondicionCompra()
        Poner(cc, "des_condicion_compra=CONTADO COMPRA;ctacte=False;genera_cta_cte=False;predeterminado=True;" &
              "dias_condicion_compra=0")
        Assert.True(cc.guardarCondicionCompra())
        Assert.True(cc.esCondicionCompraRepetido("CONTADO COMPRA"))
        Dim idCC As Long = cc.getIDCondicionCompraPredeterminado()
        Assert.NotEqual(0L, idCC)

        ' Transports and provinces.
        Dim t As New clsTransporte
        ' The method's name is spelled nuevoTrasnporte and is used as it stands.
        t.nuevoTrasnporte()
        Poner(t, "des_transporte=EXPRESO B;dir_transporte=RUTA 1;loc_transporte=PARANA;tel_transporte=343;" &
              "prov_transporte=ENTRE RIOS")
        t.guardarTransporte()
        Assert.True(t.esTransporteRepetido("EXPRESO B"))
        Dim prov As New clsProvincia
        ' Provinces are found by their code 91, not their id. The lookup also loads the row, so
        ' its id 9001 can be read at 412.
        Assert.True(prov.existeProvincia(91))
        Assert.Equal("9001", prov.getid_provincia())
        ' With "True", the listing keeps provinces in use, and the test expects PROV B in the
        ' first row.
        Assert.Equal("PROV B", New clsProvincias().getProvincias_Dataset("True").Tables(0).Rows(0).Item("Descripción"))

        ' Travelling salesman and supplier.
        Dim via As New clsProveedor_Viajante
        via.nuevoProveedorViajante()
        Poner(via, "info_proveedor_viajante=cel 123;des_proveedor_viajante=JUAN VIAJANTE")
        Assert.True(via.guardarProveedorViajante())
        Assert.True(via.esProveedorViajanteRepetido("JUAN VIAJANTE"))
        Dim idVia As Long = CLng(New clsProveedores_Viajantes().MaximoValor())

        Dim p As New clsProveedor
        p.nuevoProveedor()
        Poner(p, "cuit_proveedor=30-71111111-9;raz_soc_proveedor=DISTRIBUIDORA SUR;nom_fan_proveedor=SUR;" &
              "calle_proveedor=BELGRANO;nro_casa_proveedor=50;cp_proveedor=2000;loc_proveedor=ROSARIO;" &
              "prov_proveedor=SANTA FE;fec_ing_proveedor=2024-02-01;tel_proveedor=341;es_activo=True;" &
              "incluir_en_reportes_de_deudas=True;genera_retencion_ganancia=True;" &
              "porcentaje_descuento_pago_termino=0;porc_bon_1_proveedor=10;porc_bon_2_proveedor=5;" &
              "porc_bon_3_proveedor=0;porc_bon_4_proveedor=0;porc_bon_total_escalonado_proveedor=14.5;" &
              "fk_id_tipo_comprobante_compra=0;fk_id_transporte=9001;fk_id_plan_de_cuenta=9001;fk_id_tipo_documento=9001;fk_id_retencion_ganancia_alicuota=9001")
        ' The purchase condition's id is only known at run time, so it goes through the typed
        ' setter rather than the Poner text.
        p.setfk_id_condicion_compra(idCC)
        Poner(p, "fk_id_cuenta_imputacion_item_compra=9001;fk_id_tipo_iva=9001")
        p.setfk_id_proveedor_viajante(idVia)
        Assert.True(p.guardarProveedor())
        Assert.True(p.esProveedorRepetido("DISTRIBUIDORA SUR", "341"))
        ' The supplier was saved with a dashed CUIT, but the document check matches the bare
        ' digits. Excluding its own id at 439, it is no duplicate.
        Assert.True(p.esDocumentoRepetido("30711111119"))
        Dim idProv As Long = CLng(New clsProveedores().MaximoValor())
        Assert.False(p.esDocumentoRepetidoActualizar("30711111119", idProv))
        Assert.True(p.existeViajante_en_Proveedores(idVia))

        Dim leido As New clsProveedor
        leido.getProveedor(idProv)
        Assert.Equal("DISTRIBUIDORA SUR", leido.getraz_soc_proveedor())
        Assert.Equal("CONTADO COMPRA", leido.getdes_condicion_compra())
        ' The 400 comes from the joined retenciones_ganancias_alicuotas row 9001 inserted at 373.
        Assert.Equal(400.0, CDbl(leido.getimp_minimo_retencion_ganancia_alicuota()))
        Assert.Equal(14.5, CDbl(leido.getporc_bon_total_escalonado_proveedor()))

        p.setraz_soc_proveedor("DISTRIBUIDORA NORTE")
        p.actualizarProveedor(idProv)
        ' A single-column update sets the tiered bonus to 20 over the 14.5 saved before. It
        ' returns True, unlike actualizarProveedor, whose result is not checked.
        Assert.True(p.actualizarProveedorporc_bon_total_escalonado_proveedor(idProv, 20))
        leido.getProveedor(idProv)
        Assert.Equal("DISTRIBUIDORA NORTE", leido.getraz_soc_proveedor())
        Assert.Equal(20.0, CDbl(leido.getporc_bon_total_escalonado_proveedor()))
        Dim lista As DataTable = New clsProveedores().getProveedores_DataSet("norte").Tables(0)
        Assert.Equal(1, lista.Rows.Count)
        ' The supplier is active, so asking for inactive ones matching "sur" gives no rows.
        Assert.Equal(0, New clsProveedores().getProveedores_DataSet("sur", strEsProveedorActivo:="False").Tables(0).Rows.Count)

        Assert.True(p.eliminarProveedor(idProv))
        Assert.False(p.existeProveedor(idProv))
        Assert.True(via.eliminarProveedorViajante(idVia))
        ' The transport was saved with a generated id, so the id passed to the delete is found by
        ' its description.
        Assert.True(t.eliminarTransporte(CLng(Valor("SELECT id_transporte AS valor FROM transportes WHERE des_transporte = 'EXPRESO B'"))))
        Limpiar()
    End Sub

    <Fact>
    Public Sub PresupuestoConItemsProductosConceptosAdjuntosYCliente()
        Maestros()
        Dim idCliente As Long = CLng(NuevoCliente("20-66666666-6", "CLIENTE PRESUPUESTO").getid_cliente())
        Dim pre As New clsPresupuesto
        pre.nuevoPresupuesto()
        Poner(pre, "fec_presupuesto=2024-07-01;fec_vig_presupuesto=2024-07-31;" &
              "fec_cambio_estado_presupuesto=2024-07-01 09:00:00;cliente_presupuesto=CLIENTE PRESUPUESTO;" &
              "obs_presupuesto=obs;sumarizar_presupuesto=False;stock=False;porc_desc_presupuesto=-10;" &
              "estado_presupuesto=PENDIENTE;fk_id_moneda=9001;fk_id_operario=9001")
        Assert.True(pre.guardarPresupuesto())
        Dim idPre As Long = CLng(New clsPresupuestos().MaximoValor())
        ' A quote without lines totals zero.
        Assert.Equal(0.0, New clsItems_Presupuestos().getImporteTotalPresupuesto(idPre))
        Dim vacio As New clsItem_Presupuesto
        vacio.getSumaItems(idPre)
        Assert.Equal(0.0, vacio.getimporteTotal())

        ' A concept, then two items: 2 x 100 with 10% surcharge and 21% VAT (product), 1 x 50 at 10.5% (concept).
        Dim con As New clsConcepto_Presupuesto
        con.nuevoConcepto_Presupuesto() : con.setdes_concepto_presupuesto("FLETE")
        Assert.True(con.guardarConcepto_Presupuesto())
        Dim idCon As Long = CLng(New clsConceptos_Presupuestos().MaximoValor())
        Assert.Equal("FLETE", con.getdes_concepto(idCon))
        Dim items As New clsItems_Presupuestos
        ' Each array is quantity, unit net, percentage, VAT rate and internal tax. Item 1: 2 × 100
        ' = 200 plus 10% = 220, VAT 21% = 46.2, internal tax 2 × 5 = 10. Item 2: 50 at 10.5% VAT =
        ' 5.25.
        For Each datos As Double() In {New Double() {2, 100, 10, 21, 5}, New Double() {1, 50, 0, 10.5, 0}}
            Dim it As New clsItem_Presupuesto
            it.nuevoItem_Presupuesto()
            it.setcan_item_presupuesto(datos(0)) : it.setimp_neto_item_presupuesto(datos(1)) : it.setporc_desc_item_presupuesto(datos(2))
            it.setporc_iva_item_presupuesto(datos(3)) : it.setimp_int_item_presupuesto(datos(4)) : it.setfk_id_presupuesto(idPre)
            Assert.True(it.guardarItem_Presupuesto())
        Next
        ' The first item's id is the newest minus one. This assumes the two items just saved got
        ' consecutive ids.
        Dim idItem1 As Long = CLng(items.MaximoValor()) - 1
        Dim pxi As New clsProducto_x_Item_Presupuesto
        pxi.nuevoProducto_x_Item_Presupuesto() : pxi.setfk_id_producto("9001") : pxi.setfk_id_item_presupuesto(idItem1)
        Assert.True(pxi.guardarProducto_x_Item_Presupuesto())
        Dim cxi As New clsConcepto_x_Item_Presupuesto
        cxi.nuevoConcepto_x_Item_Presupuesto() : cxi.setfk_id_concepto_presupuesto(idCon) : cxi.setfk_id_item_presupuesto(idItem1 + 1)
        Assert.True(cxi.guardarConcepto_x_Item_Presupuesto())
        ' The product link exists only for item 1 and the concept link only for item 2, so each
        ' check is true for its own item alone.
        Assert.True(pxi.existeProducto_x_Item_en_Presupuestos(idItem1))
        Assert.False(pxi.existeProducto_x_Item_en_Presupuestos(idItem1 + 1))
        Assert.True(cxi.existeConcepto_x_Item_Presupuesto(idItem1 + 1))

        ' Totals: net 220 + 50 = 270, surcharge 20, VAT 46.2 + 5.25, internal tax 10, total 331.45.
        Dim suma As New clsItem_Presupuesto
        suma.getSumaItems(idPre)
        ' The sums run in floating point, so they are compared to 6 decimal places. The total is
        ' 270 + 46.2 + 5.25 + 10 = 331.45.
        Assert.Equal(270.0, suma.getimporteNeto(), 6)
        Assert.Equal(20.0, suma.getimporteDescuentoRecargo(), 6)
        Assert.Equal(51.45, suma.getimporteIVA(), 6)
        Assert.Equal(10.0, suma.getimporteImpuestosInternos(), 6)
        Assert.Equal(331.45, suma.getimporteTotal(), 6)
        Assert.Equal(331.45, items.getImporteTotalPresupuesto(idPre), 6)

        ' Attachment and client link.
        Dim adj As New clsPresupuesto_Adjunto
        adj.nuevaPresupuesto_Adjunto() : adj.setpath_presupuesto_adjunto("C:\docs\plano 'A'.pdf") : adj.setfk_id_presupuesto(idPre)
        Assert.True(adj.guardarPresupuesto_Adjunto())
        Dim adjuntos As New clsPresupuestos_Adjuntos
        Assert.True(adjuntos.existenAdjuntosEnPresupuesto(idPre))
        Assert.Equal("C:\docs\plano 'A'.pdf", adjuntos.getPresupuestosAdjuntos(idPre).Tables(0).Rows(0).Item("Archivo"))
        Dim pxc As New clsPresupuesto_x_Cliente
        pxc.nuevoPresupuesto_x_Cliente() : pxc.setfk_id_cliente(idCliente) : pxc.setfk_id_presupuesto(idPre)
        Assert.True(pxc.guardarPresupuesto_x_Cliente())
        Assert.True(pxc.existePresupuesto_x_Cliente_x_idPresupuesto(idPre))
        Assert.Equal("a@b.com", pxc.getmail1_cliente())

        ' Look up, list (a product filter keeps only that item; the budget-level -10% applies) and update the state.
        Dim leido As New clsPresupuesto
        leido.getPresupuesto(idPre)
        Assert.Equal("CLIENTE PRESUPUESTO", leido.getcliente_presupuesto())
        Assert.Equal("OPERARIO B", leido.getdes_operario())
        ' The product filter keeps only item 1. Its net row of 198 carries the client type reached
        ' through the client link at 528.
        Dim lista As DataTable = New clsPresupuestos().getPresupuestos_DataSet(FiltroProducto:="tornillo").Tables(0)
        Assert.Equal(1, lista.Rows.Count)
        Assert.Equal(198.0, CDbl(lista.Rows(0).Item("Neto")), 6)
        Assert.Equal("TIPO B", lista.Rows(0).Item("Tipo Cliente"))
        ' The concept filter matches "flete" against FLETE regardless of letter case, through the
        ' concept linked to item 2.
        Assert.Equal(1, New clsPresupuestos().getPresupuestos_DataSet(FiltroConcepto:="flete").Tables(0).Rows.Count)
        pre.setestado_presupuesto("ACEPTADO")
        Assert.True(pre.actualizarPresupuesto(idPre))
        Assert.Equal(1, New clsPresupuestos().getPresupuestos_DataSet(FiltroEstado:="ACEPTADO").Tables(0).Rows.Count)

        ' Delete with its children.
        Assert.True(adj.eliminarPresupuestoAdjuntos(idPre))
        Assert.True(pxc.eliminarPresupuesto_x_Cliente(idPre))
        Assert.True(pxi.eliminarProducto_x_Item_Presupuesto(idItem1))
        Assert.True(cxi.eliminarConcepto_x_Item_Presupuesto(idItem1 + 1))
        Assert.True(suma.eliminarItem_Presupuesto_x_idPresupuesto(idPre))
        Assert.True(pre.eliminarPresupuesto(idPre))
        Assert.False(pre.existePresupuesto(idPre))
        Limpiar()
    End Sub

    <Fact>
    Public Sub RemitosDeVentaCompraYTransitoConItems()
        Maestros()
        Ejecutar("INSERT INTO conceptos_ventas (id_concepto_venta, des_concepto_venta) VALUES (9001, 'ARMADO B')")
        Dim idCliente As Long = CLng(NuevoCliente("20-77777777-7", "CLIENTE REMITO").getid_cliente())
        Dim dom As New clsCliente_Domicilio
        dom.nuevoClienteDomicilio()
        Poner(dom, "des_cliente_domicilio=LOCAL;calle_cliente=MITRE;nro_casa_cliente=1")
        dom.setfk_id_cliente(idCliente)
        Poner(dom, "loc_cliente=SANTO TOME;fk_id_provincia=9001;predeterminado=True;predeterminado_remitos=True")
        Assert.True(dom.guardarClienteDomicilio())
        Dim idDom As Long = dom.getIDClienteDomicilioPredeterminadoRemitos(idCliente)

        ' Sale note: saved without number (0 -> NULL), numbered later, two items (product, concept).
        Dim rv As New clsRemito_Venta
        rv.nuevoRemito_Venta()
        ' A note number of 0 is stored as NULL, which Valor reads back as an empty string.
        Poner(rv, "fec_remito_venta=2024-08-05 11:00:00;nro_suc_remito_venta=3;nro_remito_venta=0;" &
              "obs_remito_venta=fragil;estado_remito_venta=PENDIENTE;descuenta_stock=True;" &
              "tipo_bulto_remito_venta=CAJA;orden_compra_remito_venta=OC-1;fk_id_producto_deposito=9001;" &
              "fk_id_transporte=9001;valor_declarado=1500;cantidad_bultos=2;fk_id_operario=9001")
        rv.setfk_id_cliente_domicilio(idDom) : rv.setfk_id_cliente(idCliente)
        Assert.True(rv.guardarRemito_Venta())
        Dim idRV As Long = CLng(New clsRemitos_Ventas().MaximoValor())
        Assert.Equal("", Valor("SELECT nro_remito_venta AS valor FROM remitos_ventas WHERE id_remito_venta = @p0", idRV))
        ' Loaded and saved again before it is numbered, the note still has no number.
        rv.getRemito_Venta(idRV)
        Assert.True(rv.actualizarRemitoVenta(idRV))
        Assert.Equal("", Valor("SELECT nro_remito_venta AS valor FROM remitos_ventas WHERE id_remito_venta = @p0", idRV))
        Assert.True(rv.existeRemitoNoImpreso(3))
        rv.actualizarNumero_Remito_Venta(idRV, 3, 125)
        Dim itemsRV As New clsItems_Remitos_Ventas
        For Each cant As String In {"4", "1"}
            Dim it As New clsItem_Remito_Venta
            it.nuevoItem_Remito_Venta()
            Poner(it, "bul_item_remito_venta=1;imp_item_remito_venta=10")
            it.setcan_item_remito_venta(cant) : it.setfk_id_remito_venta(idRV)
            Assert.True(it.guardarItem_Remito_Venta())
        Next
        ' The first of the two items is the newest id minus one. It gets the product, and the next
        ' one gets the concept.
        Dim idItemRV As Long = CLng(itemsRV.MaximoValor()) - 1
        Dim pxrv As New clsProducto_x_Item_Remito_Venta
        pxrv.nuevoProducto_x_Item_Remito_Venta() : pxrv.setfk_id_producto("9001") : pxrv.setfk_id_item_remito_venta(idItemRV) : pxrv.setfk_id_pedido("0")
        Assert.True(pxrv.guardarProducto_x_Item_Remito_Venta())
        ' Order 0 is stored as NULL and read back as 0.
        pxrv.getProducto_x_Item_Remito_Venta(CLng(Valor("SELECT id_producto_x_item_remito_venta AS valor FROM productos_x_items_remitos_ventas WHERE fk_id_item_remito_venta = @p0", idItemRV)))
        Assert.Equal(0L, pxrv.getfk_id_pedido())
        Dim cxrv As New clsConcepto_x_Item_Remito_Venta
        cxrv.nuevoConcepto_x_Item_Remito_Venta() : cxrv.setfk_id_concepto_venta("9001") : cxrv.setfk_id_item_remito_venta(idItemRV + 1)
        Assert.True(cxrv.guardarConcepto_x_Item_Remito_Venta())

        rv.getRemito_Venta(idRV)
        Assert.Equal("125", rv.getnro_remito_venta())
        Assert.Equal("CLIENTE REMITO", rv.getraz_soc_cliente())
        Dim lista As DataTable = New clsRemitos_Ventas().getRemitos_Ventas_DataSet(FiltroTexto:="oc-1").Tables(0)
        Assert.Equal(1, lista.Rows.Count)
        ' Sale notes list the branch padded to four digits and the number to eight, giving
        ' 0003-00000125.
        Assert.Equal("0003-00000125", lista.Rows(0).Item("Remito"))
        Assert.Equal(1, itemsRV.getItems_En_Remitos_Ventas_DataSet(FiltroNroRemitoVenta:="125").Tables(0).Rows.Count)
        Assert.Equal(2L, CLng(lista.Rows(0).Item("Items")))
        Assert.Equal("LOCAL MITRE 1 SANTO TOME PROV B", lista.Rows(0).Item("Domicilio"))
        ' Stock counts only the product item of notes not cancelled, and not for a non-account call.
        Assert.Equal(4.0, itemsRV.traerCantidad_Vendida_HastaFecha("True", 9001, 9001))
        Assert.Equal(0.0, itemsRV.traerCantidad_Vendida_HastaFecha("False", 9001, 9001))
        ' Once the note is cancelled, its product item no longer counts toward the quantity sold,
        ' and the note appears among cancelled ones only.
        Assert.True(rv.pasarRemitoVenta_a_ANULADO(idRV))
        Assert.Equal(0.0, itemsRV.traerCantidad_Vendida_HastaFecha("True", 9001, 9001))
        Assert.Equal(1, New clsRemitos_Ventas().getRemitos_Ventas_DataSet(MostrarSoloAnulados:=True).Tables(0).Rows.Count)

        ' Purchase note from a supplier: number check, item with its product, cancel once.
        Ejecutar("INSERT INTO proveedores (id_proveedor, raz_soc_proveedor, nom_fan_proveedor) VALUES (9001, 'PROVEEDOR REMITO', 'PR')")
        Dim rc As New clsRemito_Compra
        rc.nuevoRemito_Compra()
        Poner(rc, "fec_remito_compra=2024-08-06 08:00:00;nro_suc_remito_compra=1;nro_remito_compra=77;suma_stock=True;" &
              "fk_id_producto_deposito=9001;fk_id_proveedor=9001")
        Assert.True(rc.guardarRemito_Compra())
        Assert.True(rc.existeRemito_Compra(1, 77))
        Dim idRC As Long = CLng(New clsRemitos_Compras().MaximoValor())
        ' Branch 1's highest purchase note number is the 77 just saved.
        Assert.Equal(77L, rc.getMayor_Nro_Remito(1))
        Dim irc As New clsItem_Remito_Compra
        irc.nuevoItem_Remito_Compra() : irc.setcan_item_remito_compra("12") : irc.setfk_id_remito_compra(idRC)
        Assert.True(irc.guardarItem_Remito_Compra())
        Dim idIRC As Long = CLng(New clsItems_Remitos_Compras().MaximoValor())
        Dim pxrc As New clsProducto_x_Item_Remito_Compra
        pxrc.nuevoProducto_x_Item_Remito_Compra() : pxrc.setfk_id_producto("9002") : pxrc.setfk_id_item_remito_compra(idIRC)
        Assert.True(pxrc.guardarProducto_x_Item_Remito_Compra())
        Assert.Equal(12.0, New clsItems_Remitos_Compras().traerCantidad_Comprada_HastaFecha("True", 9002, 9001))
        ' The parameter is named FiltroNroRemitoVenta even on the purchase items listing. The
        ' value "77" is the purchase note's number.
        Assert.Equal(1, New clsItems_Remitos_Compras().getItems_En_Remitos_Compras_DataSet(FiltroNroRemitoVenta:="77").Tables(0).Rows.Count)
        rc.getRemito_Compra(idRC)
        Assert.Equal("PROVEEDOR REMITO", rc.getraz_soc_proveedor())
        Assert.Equal("activo", rc.getestado_remito_compra())
        Assert.Equal("1-77", New clsRemitos_Compras().getRemitos_Compras_DataSet(FiltroProveedor:="remito").Tables(0).Rows(0).Item("Remito"))
        Assert.True(rc.esPosible_Anular_Remito_Compra(idRC))
        rc.anularRemito_Compra(idRC)
        Assert.False(rc.esPosible_Anular_Remito_Compra(idRC))
        Assert.Contains("anulado", rc.getMensajedeError())

        ' Transit note with a concept of its own and an item.
        Dim crt As New clsConcepto_Remito_Transito
        ' The transit concept class saves through methods named nuevoConcepto_Venta and
        ' guardarConcepto_Venta. They are used as they stand.
        crt.nuevoConcepto_Venta() : crt.setdes_concepto_remito_transito("TRASLADO")
        Assert.True(crt.guardarConcepto_Venta())
        Dim idCRT As Long = CLng(New clsConceptos_Remitos_Transito().MaximoValor())
        Dim rt As New clsRemito_Transito
        rt.nuevoRemito_Transito()
        Poner(rt, "fec_remito_transito=2024-08-07 10:00:00;nro_suc_remito_transito=2;nro_remito_transito=5;" &
              "des_destinatario_remito_transito=SUCURSAL NORTE;dir_destinatario_remito_transito=RUTA 11;" &
              "sit_iva_destinatario_remito_transito=RI;doc_destinatario_remito_transito=30-1;stock=False;" &
              "fk_id_producto_deposito=9001;fk_id_transporte=9001;valor_declarado=0;cantidad_bultos=1;" &
              "es_ingreso=False;fk_id_operario=9001")
        Assert.True(rt.guardarRemito_Transito())
        Dim idRT As Long = CLng(New clsRemitos_Transito().MaximoValor())
        Dim irt As New clsItem_Remito_Transito
        irt.nuevoItem_Remito_Transito() : irt.setcan_item_remito_transito("3") : irt.setbul_item_remito_transito("1")
        irt.setimp_item_remito_transito("0") : irt.setfk_id_remito_transito(idRT)
        Assert.True(irt.guardarItem_Remito_Transito())
        Dim idIRT As Long = CLng(New clsItems_Remitos_Transito().MaximoValor())
        Dim cxrt As New clsConcepto_x_Item_Remito_Transito
        cxrt.nuevoConcepto_x_Item_Remito_Transito() : cxrt.setfk_id_concepto_remito_transito(idCRT) : cxrt.setfk_id_item_remito_transito(idIRT)
        Assert.True(cxrt.guardarConcepto_x_Item_Remito_Transito())
        Dim pxrt As New clsProducto_x_Item_Remito_Transito
        pxrt.nuevoProducto_x_Item_Remito_Transito() : pxrt.setfk_id_producto("9001") : pxrt.setfk_id_item_remito_transito(idIRT)
        Assert.True(pxrt.guardarProducto_x_Item_Remito_Transito())
        Assert.Equal(1, New clsItems_Remitos_Transito().getItems_En_Remitos_Transito_DataSet(FiltroNroRemitoTransito:="5").Tables(0).Rows.Count)
        rt.getRemito_Transito(idRT)
        Assert.Equal("SUCURSAL NORTE", rt.getdes_destinatario_remito_transito())
        ' The recipient filter matches "norte" within SUCURSAL NORTE regardless of letter case.
        Assert.Equal(1, New clsRemitos_Transito().getRemitos_Transito_DataSet(FiltroDestinatario:="norte").Tables(0).Rows.Count)
        Limpiar()
    End Sub

    <Fact>
    Public Sub PedidoActualizarEstadosConceptosTiposYEliminar()
        Maestros()
        Ejecutar("INSERT INTO conceptos_ventas (id_concepto_venta, des_concepto_venta) VALUES (9001, 'ARMADO B')")
        ' Order type 9002 is active but not current-account, and 9003 is inactive. Together they
        ' test the listing filters at 751–752.
        Ejecutar("INSERT INTO tipos_pedidos (id_tipo_pedido, des_tipo_pedido, es_ctacte, es_activo) VALUES (9002, 'CONTADO B', False, True), (9003, 'INACTIVO B', True, False)")
        Dim idCliente As Long = CLng(NuevoCliente("20-88888888-8", "CLIENTE PEDIDO").getid_cliente())
        Dim pedido As New clsPedido
        pedido.nuevoPedido()
        Poner(pedido, "fec_fac_pedido=2024-09-02 10:00:00;fec_pedido=2024-09-02 10:00:00")
        pedido.setfk_id_cliente(idCliente)
        pedido.setfk_id_condicion_venta(9001) : pedido.setfk_id_operario(9001) : pedido.setfk_id_producto_deposito(9001)
        pedido.setfk_id_tipo_pedido(9001) : pedido.setnro_pedido(40) : pedido.setnro_suc_pedido(2) : pedido.setrepetir(False)
        pedido.setporc_desc_pedido("0") : pedido.setrepetir_dia(0)
        Assert.True(pedido.guardarPedido())
        ' This order was not marked remote, so MaximoValor(False) finds it.
        Dim idPedido As Long = CLng(New clsPedidos().MaximoValor(False))
        ' Branch 2, number 40 and type 9001 now exist, and the check leaves a message containing
        ' "ya ha sido cargado". Excluding the order's own id at 699, it is no repeat.
        Assert.True(pedido.existePedido(2, 40, 9001))
        Assert.Contains("ya ha sido cargado", pedido.getMensajedeError())
        Assert.False(pedido.existePedido_Actualizar(2, 40, idPedido))
        Assert.True(pedido.existeCliente_en_Pedidos(idCliente))

        ' One item with a concept and one with a product; the product quantity is found by date.
        For Each cant As String In {"1", "6"}
            Dim it As New clsItem_Pedido
            it.nuevoItem_Pedido()
            Poner(it, "imp_int_item_pedido=0;imp_neto_item_pedido=100")
            it.setcan_item_pedido(cant)
            Poner(it, "porc_desc_item_pedido=0;porc_iva_item_pedido=21")
            it.setfk_id_pedido(idPedido)
            Assert.True(it.guardarItem_Pedido())
        Next
        ' The newest item is the quantity-6 one, which gets product 9002. The quantity-1 item just
        ' before it gets the concept.
        Dim idItem As Long = CLng(New clsItems_Pedidos().MaximoValor())
        Dim cxi As New clsConcepto_x_Item_Pedido
        cxi.nuevoConcepto_x_item_pedido() : cxi.setfk_id_concepto_venta("9001") : cxi.setfk_id_item_pedido(idItem - 1)
        Assert.True(cxi.guardarConcepto_x_item_pedido())
        Assert.True(cxi.existeConcepto_x_item_pedido(idItem - 1))
        Assert.Equal("ARMADO B", New clsConceptos_x_Items_Pedidos().getConceptos_x_Items_Pedidos_DataSet().Tables(0).Rows(0).Item("des_concepto_venta"))
        Dim pxi As New clsProducto_x_Item_Pedido
        pxi.nuevoProducto_x_Item_Pedido() : pxi.setfk_id_producto("9002") : pxi.setfk_id_item_pedido(idItem)
        Assert.True(pxi.guardarProducto_x_Item_Pedido())
        Assert.True(pxi.existeProducto_en_Item_Pedido(9002))
        ' A product without presentation keeps its description when the presentation is shown.
        Assert.Equal("P2 - TUERCA ", pxi.getcod_producto_y_des_producto_x_Item_Pedido(idItem, True))
        Dim ppp As New clsProductos_x_Items_Pedidos
        ' The order dated in September holds 6 of product 9002, so the September range gives 6 and
        ' October gives 0.
        Assert.Equal(6.0, ppp.traerCantidadPedidaPorProducto("2024-09-01", "2024-09-30", 9002))
        Assert.Equal(0.0, ppp.traerCantidadPedidaPorProducto("2024-10-01", "2024-10-31", 9002))
        Dim enPedidos As DataTable = ppp.getProductosEnPedidos_DataSet("2024-09-01", "2024-09-30", "tuerca").Tables(0)
        Assert.Equal(1, enPedidos.Rows.Count)
        ' The product line's total net is 6 × 100 = 600.
        Assert.Equal(600.0, CDbl(enPedidos.Rows(0).Item("Total Neto")), 6)
        Assert.Equal(2, New clsItems_Pedidos().traerTotalItemsPorPedido(idPedido))

        ' Update, read flag and state.
        pedido.getPedido(idPedido)
        Poner(pedido, "fec_fac_pedido=2024-09-03 12:00:00;fec_pedido=2024-09-03 12:00:00;obs_pedido=cambiado")
        ' The number is changed to 41. It reads back as the string "41", and 40 is free again.
        pedido.setnro_pedido(41)
        Assert.True(pedido.actualizarPedido(idPedido))
        pedido.getPedido(idPedido)
        Assert.Equal("cambiado", pedido.getobs_pedido())
        Assert.Equal("41", pedido.getnro_pedido())
        Assert.False(pedido.esPedidoLeido(idPedido))
        ' The read flag goes on and off with the two calls. esPedidoLeido follows each change.
        Assert.True(pedido.actualizarPedidoALeido(idPedido, "2024-09-04 08:00:00", 9001))
        Assert.True(pedido.esPedidoLeido(idPedido))
        Assert.True(pedido.actualizarPedidoANoLeido(idPedido))
        Assert.False(pedido.esPedidoLeido(idPedido))
        Assert.True(pedido.actualizarEstadoPedido(idPedido, "ENTREGADO"))
        Assert.True(pedido.existePedidoEnEstado(idPedido, "ENTREGADO"))

        ' Order types: only active ones (the shipped remote order type and two here), optionally by
        ' current account.
        Dim tipos As New clsTipos_Pedidos
        Assert.Equal(3, tipos.getTipos_Pedidos_DataSet("").Tables(0).Rows.Count)
        ' With "False", only active types that are not current-account remain, so CONTADO B comes
        ' first.
        Assert.Equal("CONTADO B", tipos.getTipos_Pedidos_DataSet("False").Tables(0).Rows(0).Item("Comprobante"))
        Dim tipo As New clsTipo_Pedido
        tipo.getTipo_Pedido(9001)
        Assert.Equal("PEDIDO B", tipo.getdes_tipo_pedido())

        ' Delete with its children.
        Assert.True(cxi.eliminarConcepto_x_item_pedido(idItem - 1))
        Assert.True(pxi.eliminarProducto_x_Item_Pedido(idItem))
        Assert.True(New clsItem_Pedido().eliminarItem_Pedido_x_idPedido(idPedido))
        Assert.True(pedido.eliminarPedido(idPedido))
        Assert.False(pedido.existeCliente_en_Pedidos(idCliente))
        Limpiar()
    End Sub

End Class
