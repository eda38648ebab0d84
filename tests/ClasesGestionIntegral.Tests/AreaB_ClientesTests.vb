''' <summary>
''' Area B: clients, suppliers, orders, budgets and delivery notes, through the library as its
''' callers use it. Rows use ids from 9000 up and are deleted at the end of each test.
''' </summary>
Public Class AreaB_ClientesTests

    ''' <summary>Catalogue rows the client and order joins need (ids 9001...).</summary>
    Private Sub Maestros()
        Limpiar()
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
        Ejecutar("INSERT INTO productos_tipos (id_producto_tipo, des_producto_tipo) VALUES (9001, 'PTIPO B')")
        Ejecutar("INSERT INTO productos (id_producto, cod_producto, des_producto, fk_id_producto_rubro, fk_id_producto_marca, fk_id_producto_tipo) VALUES (9001, 'P1', 'TORNILLO', 9001, 9001, 9001), (9002, 'P2', 'TUERCA', 9001, 9001, 9001)")
    End Sub

    Private Sub Limpiar()
        For Each t As String In {"productos_x_items_pedidos", "conceptos_x_items_pedidos", "items_pedidos", "pedidos", "pedidos_carrito", "log_pedidos_remotos",
                                 "clientes_descuentos_x_rubros", "clientes_visitas", "clientes_domicilios", "clientes", "ctas_ctes_clientes_temp"}
            Ejecutar("DELETE FROM " & t)
        Next
        Ejecutar("DELETE FROM productos WHERE id_producto >= 9000")
        For Each t As String In {"provincias", "transportes", "clientes_zonas", "clientes_tipos", "clientes_tipos_contribuyentes_muni", "condiciones_venta",
                                 "tipos_documentos", "tipos_iva", "listas_precios", "operarios", "productos_depositos", "tipos_pedidos",
                                 "productos_rubros", "productos_marcas", "productos_tipos"}
            Dim id As String = Valor("SELECT a.attname AS valor FROM pg_index i JOIN pg_attribute a ON a.attrelid = i.indrelid AND a.attnum = ANY(i.indkey) WHERE i.indrelid = '" & t & "'::regclass AND i.indisprimary")
            Ejecutar("DELETE FROM " & t & " WHERE " & id & " >= 9000")
        Next
    End Sub

    ''' <summary>A full client as the client screen fills it, saved through guardarCliente.</summary>
    Private Function NuevoCliente(ByVal doc As String, ByVal razSoc As String) As clsCliente
        Dim c As New clsCliente
        c.nuevoCliente()
        c.setdoc_cliente(doc)
        c.setraz_soc_cliente(razSoc)
        c.setnom_fan_cliente("FANTASIA " & razSoc)
        c.setcalle_cliente("CALLE") : c.setnro_casa_cliente("10") : c.setpiso_cliente("") : c.setdpto_cliente("")
        c.setbarrio_cliente("CENTRO") : c.setmail1_cliente("A@B.COM") : c.setmail2_cliente("")
        c.setcp_cliente("3000") : c.setloc_cliente("SANTA FE") : c.setcel_cliente("") : c.setfax_cliente("")
        c.setib_cliente("12-3") : c.setfec_ing_cliente("2024-03-01") : c.settel_cliente("4550000") : c.setcont_cliente("")
        c.setes_activo("True") : c.setes_mipymes("False") : c.setno_inlcuir_reportes_deudas("False") : c.setbloquear_fac("False")
        c.setmotivo_bloqueo_fac("") : c.setfk_id_provincia("9001") : c.setfk_id_transporte("9001") : c.setfk_id_cliente_zona("9001")
        c.setfk_id_cliente_tipo("9001") : c.setfk_id_tipo_documento("9001") : c.setfk_id_lista_precio("9001")
        c.setfk_id_cliente_tipo_contribuyente_muni("9001") : c.setfk_id_condicion_venta("9001") : c.setweb_cliente("")
        c.setobs_cliente("") : c.setred_social_cliente("") : c.setpais_cliente("ARGENTINA") : c.setorden_cliente("")
        c.setporcentaje_descuento("5") : c.setfk_id_operario("9001") : c.setporcentaje_comision_recibos("1")
        c.setporcentaje_comision_ventas("2") : c.setporcentaje_descuento_valor_declarado_rv("0")
        c.setprimer_control_dias_credito("30") : c.setsegundo_control_dias_credito("60") : c.sethorario_cliente("")
        c.setlimite_credito("1000") : c.setcodigo_verificador_cliente("") : c.setfk_id_tipo_iva("9001")
        Assert.True(c.guardarCliente())
        Assert.True(c.esDocumentoRepetido(c.getdoc_cliente()))
        Return c
    End Function

    <Fact>
    Public Sub ProgramaLoginCarritoYPedidoRemoto()
        Maestros()
        Dim cliente As clsCliente = NuevoCliente("20-11111111-2", "CLIENTE WEB")
        Dim idCliente As Long = CLng(cliente.getid_cliente())
        cliente.actualizarClave(idCliente, " secreta ")
        cliente.actualizarPorcGanancia(idCliente, 12.5)

        ' Login: wrong key, then right key (the saved key is trimmed).
        Dim login As New clsCliente
        Assert.False(login.validarLogueo("20111111112", "otra"))
        Assert.Contains("Incorrecto", login.getMensajedeError())
        Assert.True(login.validarLogueo("20111111112", "secreta"))
        Assert.Equal(CStr(idCliente), login.getid_cliente())
        Assert.Equal("CLIENTE WEB", login.getraz_soc_cliente())
        Assert.Equal("9001", login.getfk_id_condicion_venta())
        Assert.Equal(12.5, CDbl(login.getporc_ganancia_cliente()))
        Assert.Equal(5.0, CDbl(login.getporcentaje_descuento()))

        ' Cart: two products, the second added twice sums its quantity.
        Dim carrito As New clsPedido_Carrito
        For Each prod As Long In {9001, 9002}
            carrito.nuevoPedido()
            carrito.setcan_pedido("2") : carrito.setfec_pedido(Date.Now.ToString()) : carrito.setfk_id_cliente(idCliente)
            carrito.setporc_desc_pedido("0") : carrito.setporc_iva_pedido("21") : carrito.setimp_neto_pedido("0")
            carrito.setimp_int_pedido("0") : carrito.setfk_id_producto(prod)
            Assert.True(carrito.guardarPedidoCarriro())
        Next
        Assert.True(carrito.esProducto_en_PedidoCarrito(9002, idCliente))
        Assert.True(carrito.sumarCantidad(carrito.getid_pedido_carrito(), 3))
        Assert.False(carrito.esProducto_en_PedidoCarrito(9002, idCliente + 1))
        Dim lista As New clsPedidos_Carrito
        Assert.Equal(2, lista.getCantidadPedidos(idCliente))
        Dim dsCarrito As DataSet = lista.getPedidos_Carrito_DataSet(idCliente)
        Assert.Equal("TUERCA", dsCarrito.Tables(0).Rows(1).Item("Detalle"))
        Assert.Equal(5D, CDec(dsCarrito.Tables(0).Rows(1).Item("Cantidad")))
        Assert.Equal("RUBRO B", dsCarrito.Tables(0).Rows(0).Item("Rubro"))

        ' Order from the cart, as frmAltaPedido writes it.
        Dim pedido As New clsPedido
        Dim nro As Long = pedido.getMayor_Nro_Comprobante(7, 9001) + 1
        Assert.Equal(1L, nro)
        pedido.nuevoPedido()
        pedido.setfec_fac_pedido(Date.Now) : pedido.setfec_pedido(Date.Now) : pedido.setfk_id_cliente(idCliente)
        pedido.setfk_id_condicion_venta(9001) : pedido.setfk_id_operario(9001) : pedido.setfk_id_producto_deposito(9001)
        pedido.setfk_id_tipo_pedido(9001) : pedido.setnro_pedido(nro) : pedido.setnro_suc_pedido(7)
        pedido.setrepetir(False) : pedido.setrepetir_dia(1) : pedido.setporc_desc_pedido("0")
        pedido.setobs_pedido("urgente, d'acuerdo") : pedido.setorden_compra_pedido("") : pedido.setes_remoto(True)
        Assert.True(pedido.guardarPedido())
        Dim idPedido As Long = CLng(New clsPedidos().MaximoValor(True))
        Assert.Equal("", New clsPedidos().MaximoValor(False))
        For Each fila As DataRow In dsCarrito.Tables(0).Rows
            Dim item As New clsItem_Pedido
            item.nuevoItem_Pedido()
            item.setcan_item_pedido(fila.Item("Cantidad")) : item.setimp_int_item_pedido("0") : item.setimp_neto_item_pedido("0")
            item.setporc_desc_item_pedido("0") : item.setporc_iva_item_pedido(fila.Item("IVA")) : item.setfk_id_pedido(idPedido)
            Assert.True(item.guardarItem_Pedido())
            Dim pxi As New clsProducto_x_Item_Pedido
            pxi.nuevoProducto_x_Item_Pedido()
            pxi.setfk_id_item_pedido(New clsItems_Pedidos().MaximoValor)
            pxi.setfk_id_producto(CLng(fila.Item("IDProducto")))
            Assert.True(pxi.guardarProducto_x_Item_Pedido())
        Next
        Assert.True(carrito.eliminarPedidosCarrito_x_IDCliente(idCliente))
        Assert.Equal(0, lista.getCantidadPedidos(idCliente))
        Assert.True(New clsLog_Pedido_Remoto().guardarLog(Date.Now.ToString(), "PEDIDO ENVIADO", idCliente))

        ' Read back: the order with its joins, its items and products, the next number, the log.
        pedido.getPedido(idPedido)
        Assert.Equal("CLIENTE WEB", pedido.getraz_soc_cliente())
        Assert.Equal("PEDIDO B", pedido.getdes_tipo_pedido())
        Assert.Equal("PENDIENTE", pedido.getestado_pedido())
        Assert.Equal("urgente, d'acuerdo", pedido.getobs_pedido())
        Assert.Equal("True", pedido.getes_remoto())
        Assert.Equal(2L, pedido.traerCantidadItemsPorPedido(idPedido))
        Assert.Equal(2L, pedido.getMayor_Nro_Comprobante(7, 9001) + 1)
        Assert.True(pedido.existePedido(7, 1, 9001))
        Dim remotos As DataSet = New clsItems_Pedidos().getItems_Pedidos_Remotos_DataSet(idPedido)
        Assert.Equal(2, remotos.Tables(0).Rows.Count)
        Assert.Equal("P1", remotos.Tables(0).Select("IDProducto = 9001")(0).Item("Código"))
        Assert.Equal(1, New clsItems_Pedidos().getItems_Pedidos_Remotos_DataSet(idPedido, True).Tables(0).Rows.Count)
        Dim logs As DataSet = New clsLogs_Pedidos_Remotos().getLogs_DataSet(Date.Today.ToString(), Date.Today.ToString(), "enviado", "web")
        Assert.Equal(1, logs.Tables(0).Rows.Count)
        Assert.Equal(0, New clsLogs_Pedidos_Remotos().getLogs_DataSet("", "", "otro").Tables(0).Rows.Count)
        Limpiar()
    End Sub

End Class
