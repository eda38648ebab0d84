''' <summary>
''' Area C: sale vouchers with their items and totals, electronic data and access tickets, credit
''' and MiPyME debit notes, the sales VAT book, sale concepts and voucher types, and the tax tables.
''' The reference rows use ids 9001 and up; each test removes the rows it creates.
''' </summary>
Public Class AreaC_VentasTests

    ''' <summary>
    ''' Base builds a fixed set of reference rows that the helpers and tests point at by id: branch
    ''' 9 and ids 9001 to 9003. Type 9001 is a plain invoice, 9002 has es_nc set, and 9003 has es_nd
    ''' and es_fce set with stock off. Rate 9001 (21 %) is for sales and purchases, while 9002 (27
    ''' %) is for purchases only. Later assertions rely on these flags.
    ''' </summary>
    Private Shared Sub Base()
        ' Clears any rows left by an earlier run that stopped halfway, so the inserts below do not
        ' collide on the fixed keys 9, 9001, 9002 and 9003.
        Quitar()
        For Each orden As String In {
            "INSERT INTO tipos_comprobantes_ventas (id_tipo_comprobante_venta, des_tipo_comprobante_venta, letra, stock, en_cuenta_corriente_suma, es_nc, es_nd, es_fce, es_ctacte, es_recibo, es_fiscal, es_activo, imprime, se_incluye_en_libro_iva, nro_comprobante_citiventas) VALUES " &
                "(9001, 'Factura Z', 'Z', True, True, False, False, False, True, False, True, True, True, True, '001'), " &
                "(9002, 'Nota Credito Z', 'Z', True, False, True, False, False, True, False, True, True, True, True, '003'), " &
                "(9003, 'Nota Debito Z MiPyME', 'Z', False, True, False, True, True, True, False, True, True, True, True, '002')",
            "INSERT INTO tipos_iva (id_tipo_iva, des_tipo_iva, requiere_cuit) VALUES (9001, 'RESP. INSCRIPTO C', True)",
            "INSERT INTO tipos_documentos (id_tipo_documento, des_tipo_documento, cod_tipo_documento, en_uso, can_caracteres_tipo_documento) VALUES (9001, 'CUIT C', '80', True, 11)",
            "INSERT INTO clientes (id_cliente, raz_soc_cliente, doc_cliente, loc_cliente, fk_id_tipo_iva, fk_id_tipo_documento, fk_id_operario, fk_id_provincia) VALUES (9001, 'CLIENTE AREA C', '20111111112', 'CORDOBA', 9001, 9001, 9001, 9001)",
            "INSERT INTO clientes_domicilios (id_cliente_domicilio, des_cliente_domicilio, calle_cliente, nro_casa_cliente, loc_cliente, fk_id_provincia) VALUES (9001, 'CENTRAL', 'SAN MARTIN', '100', 'CORDOBA', 9001)",
            "INSERT INTO operarios (id_operario, des_operario) VALUES (9001, 'VENDEDOR C')",
            "INSERT INTO productos_depositos (id_producto_deposito, des_producto_deposito) VALUES (9001, 'DEPOSITO C')",
            "INSERT INTO condiciones_venta (id_condicion_venta, des_condicion_venta, ctacte) VALUES (9001, 'CTA CTE C', True)",
            "INSERT INTO provincias (id_provincia, des_provincia) VALUES (9001, 'PROVINCIA C')",
            "INSERT INTO alicuotas_iva (id_alicuota_iva, des_alicuota_iva, cod_alicuota_iva, imp_alicuota_iva, ventas, compras) VALUES (9001, '21 % C', '5', 21, True, True), (9002, '27 % C', '6', 27, False, True)",
            "INSERT INTO planes_de_cuentas (id_plan_de_cuenta, cod_plan_de_cuenta, des_plan_de_cuenta) VALUES (9001, '41', 'VENTAS C')",
            "INSERT INTO cuentas_imputacion_items_ventas (id_cuenta_imputacion_item_venta, des_cuenta_imputacion_item_venta) VALUES (9001, 'MERCADERIA C')",
            "INSERT INTO actividades_liquidacion_iva (id_actividad_liquidacion_iva, des_actividad_liquidacion_iva, cod_actividad_liquidacion_iva, activo, predeterminada) VALUES (9001, 'COMERCIO C', '9001', True, False)",
            "INSERT INTO actividades_liquidacion_dgr (id_actividad_liquidacion_dgr, des_actividad_liquidacion_dgr, cod_actividad_liquidacion_dgr, activo, predeterminada) VALUES (9001, 'COMERCIO DGR C', '9001', True, False)",
            "INSERT INTO productos (id_producto, cod_producto, des_producto, pre_producto) VALUES (9001, 'PC1', 'TORNILLO C', 'CAJA')",
            "INSERT INTO percepciones (id_percepcion, habilitado, des_percepcion) VALUES (9001, True, 'IIBB C')",
            "INSERT INTO conceptos_incluidos (id_concepto_incluido, cod_concepto_incluido, des_concepto_incluido, dias_vencimiento_servicio, habilitado, es_servicio) VALUES (9001, '1', 'PRODUCTOS C', 0, True, False)",
            "INSERT INTO monedas (id_moneda, des_moneda, cod_moneda) VALUES (9001, 'PESOS C', 'PES')",
            "INSERT INTO sucursales (nro_sucursal, es_factura_electronica, es_bono_fiscal) VALUES (9, True, False)"}
            ' Statements run one at a time in array order, each with its own Ejecutar call.
            Ejecutar(orden)
        Next
    End Sub

    ''' <summary>Removes the reference rows of Base.</summary>
    Private Shared Sub Quitar()
        ' Each space-separated entry is a "table.key_column" pair, and one pass visits every table
        ' Base fills. sucursales is keyed by nro_sucursal, which is why 9 is in the id list below.
        For Each tc As String In "tipos_comprobantes_ventas.id_tipo_comprobante_venta tipos_iva.id_tipo_iva tipos_documentos.id_tipo_documento clientes.id_cliente clientes_domicilios.id_cliente_domicilio operarios.id_operario productos_depositos.id_producto_deposito condiciones_venta.id_condicion_venta provincias.id_provincia alicuotas_iva.id_alicuota_iva planes_de_cuentas.id_plan_de_cuenta cuentas_imputacion_items_ventas.id_cuenta_imputacion_item_venta actividades_liquidacion_iva.id_actividad_liquidacion_iva actividades_liquidacion_dgr.id_actividad_liquidacion_dgr productos.id_producto percepciones.id_percepcion conceptos_incluidos.id_concepto_incluido monedas.id_moneda sucursales.nro_sucursal".Split(" "c)
            ' Replacing the dot turns "clientes.id_cliente" into "DELETE FROM clientes WHERE
            ' id_cliente IN (9, 9001, 9002, 9003)". Only the fixed reference ids are removed, so
            ' rows that tests save with generated ids must be removed by those tests.
            Ejecutar("DELETE FROM " & tc.Replace(".", " WHERE ") & " IN (9, 9001, 9002, 9003)")
        Next
    End Sub

    ''' <summary>
    ''' Limpiar empties the voucher tables with no WHERE clause, so any rows in them are lost.
    ''' Tables that point at a voucher or item come first and comprobantes_ventas comes last, so no
    ''' child row is left pointing at a deleted voucher.
    ''' </summary>
    Private Shared Sub Limpiar()
        For Each t As String In "percepciones_x_ conceptos_x_items_ productos_x_items_ items_ comprobantes_ventas_electronicos comprobantes_ventas_relacionados notas_creditos_ventas notas_debitos_ventas_mipymes comprobantes_ventas".Split(" "c)
            ' An entry ending in "_" is a prefix: "items_" becomes items_comprobantes_ventas and
            ' "percepciones_x_" becomes percepciones_x_comprobantes_ventas. Other entries are used
            ' as written.
            Ejecutar("DELETE FROM " & If(t.EndsWith("_"), t & "comprobantes_ventas", t))
        Next
    End Sub

    ''' <summary>Saves a voucher of type 9001 (or the one given) and returns its id.</summary>
    Private Shared Function NuevoComprobante(nro As String, Optional tipo As String = "9001", Optional porcDesc As String = "0", Optional fecha As String = "2024-03-10") As Long
        ' Fills every field the save needs. Each field points at a Base row, and the branch is
        ' always 9, so the voucher numbers print as "0009-…". Only the number, type, voucher
        ' discount and date vary between calls.
        Dim cv As New clsComprobante_Venta
        cv.nuevoComprobante_Venta()
        cv.setfec_comprobante_venta(fecha)
        cv.setfec_contab_comprobante_venta(fecha)
        ' The due date is fixed whatever fecha is. The overdue assertions depend on it: 2024-05-01
        ' is past 2024-04-10, so the voucher counts as overdue, while 2024-04-01 is before it, so
        ' nothing counts yet.
        cv.setfec_venc_comprobante_venta("2024-04-10")
        cv.setnro_comprobante_venta(nro)
        cv.setnro_suc_comprobante_venta("9")
        ' Every new voucher starts active and unpaid. The annulment and overdue tests change or
        ' read exactly these two states.
        cv.setestado_comprobante_venta_a_activo()
        cv.setpago_comprobante_venta_a_impago()
        cv.setstock("True")
        cv.setincluir_en_reparto("False")
        cv.setgenera_cta_cte("True")
        cv.setporcentaje_comision("0")
        ' The tests' expectations show the sign rule. A value of "-10" lowers a net of 240 to 216,
        ' while "10" raises 121 to 133.1 on the debit note.
        cv.setporc_desc_comprobante_venta(porcDesc)
        cv.setfk_id_provincia("9001")
        cv.setfk_id_producto_deposito("9001")
        cv.setfk_id_operario("9001")
        cv.setfk_id_tipo_comprobante_venta(tipo)
        cv.setfk_id_cliente_domicilio("9001")
        cv.setfk_id_cliente("9001")
        cv.setfk_id_condicion_venta("9001")
        ' Asserting inside the helper stops a test where setup fails, rather than at a later total
        ' that would be hard to trace.
        Assert.True(cv.guardarComprobante_Venta())
        ' The new voucher's id is taken as the highest id in the table. This only holds if nothing
        ' else inserts vouchers at the same time.
        Return CLng(New clsComprobantes_Ventas().MaximoValor())
    End Function

    ''' <summary>Saves an item of the voucher and returns its id.</summary>
    Private Shared Function NuevoItem(idCV As Long, cantidad As String, neto As String, Optional impInt As String = "0", Optional porcDesc As String = "0") As Long
        ' Every item uses VAT 21 % with rate 9001, cost 50 and a currency factor of 1. The neto
        ' argument is a unit price: "2", "100" yields a 200 line.
        Dim it As New clsItem_Comprobante_Venta
        it.nuevoItem_Comprobante_Venta()
        it.setcan_item_comprobante_venta(cantidad)
        ' The 21 here and the 21 of rate 9001 drive every VAT figure in the tests, for example 216
        ' × 0.21 = 45.36.
        it.setporc_iva_item_comprobante_venta("21")
        it.setimp_neto_item_comprobante_venta(neto)
        it.setimp_int_item_comprobante_venta(impInt)
        it.setcosto_item_comprobante_venta("50")
        it.setimp_moneda_costo_item_comprobante_venta("1")
        it.setporc_desc_item_comprobante_venta(porcDesc)
        it.setfk_id_alicuota_iva("9001")
        it.setfk_id_actividad_liquidacion_dgr("9001")
        it.setfk_id_actividad_liquidacion_iva("9001")
        it.setfk_id_comprobante_venta(CStr(idCV))
        it.setfk_id_cuenta_imputacion_item_venta("9001")
        it.setfk_id_plan_de_cuenta("9001")
        Assert.True(it.guardarItem_Comprobante_Venta())
        ' Same highest-id rule as for vouchers, applied to the item table.
        Return CLng(New clsItems_Comprobantes_Ventas().MaximoValor())
    End Function

    ''' <summary>
    ''' The taxable base and rate are fixed; only the amount varies. The totals in the tests add the
    ''' amount as given (30, not 1234.56 × 3 % ≈ 37.04), so the amount is not derived from base and
    ''' rate.
    ''' </summary>
    Private Shared Sub NuevaPercepcion(idCV As Long, importe As String)
        Dim p As New clsPercepcion_x_Comprobante_Venta
        p.nuevoPercepcion_x_Comprobante_Venta()
        p.setfk_id_comprobante_venta(CStr(idCV))
        p.setfk_id_percepcion("9001")
        ' This base is read back exactly in the first test, which checks that the decimal value
        ' survives the round trip.
        p.setimp_base_imponible("1234.56")
        p.setporc_alicuota("3")
        p.setimp_percepcion(importe)
        p.setanio_aplicacion("2024")
        p.setnro_percepcion("7")
        Assert.True(p.guardarPercepcion_x_Comprobante_Venta())
    End Sub

    ''' <summary>
    ''' One invoice is built with two items, a product link, a concept link and a perception. The
    ''' test checks each total along the way, then deletes the children before the voucher.
    ''' </summary>
    <Fact>
    Public Sub ComprobanteConItemsProductosConceptosYPercepcionesDaSusTotales()
        ' Base restores the reference rows and Limpiar empties the voucher tables, so the counts
        ' and sums below see only this test's rows.
        Base() : Limpiar()
        ' Voucher discount -10 %; item 1: 2 x 100, item 2: 1 x 50 with -20 % and 5 of internal tax.
        Dim idCV As Long = NuevoComprobante("101", porcDesc:="-10")
        Dim item1 As Long = NuevoItem(idCV, "2", "100")
        ' The second line's own -20 % turns 50 into 40 before the voucher discount applies. Its
        ' internal tax of 5 goes into the total but not into the net.
        Dim item2 As Long = NuevoItem(idCV, "1", "50", impInt:="5", porcDesc:="-20")
        Dim pxi As New clsProducto_x_Item_Comprobante_Venta
        pxi.nuevoProducto_x_Item_Comprobante_Venta()
        pxi.setfk_id_producto("9001")
        pxi.setfk_id_item_comprobante_venta(CStr(item1))
        Assert.True(pxi.guardarProducto_x_Item_Comprobante_Venta())
        ' No order was set on the link, so the stored order reads back empty.
        Assert.Equal("", Valor("SELECT fk_id_pedido AS valor FROM productos_x_items_comprobantes_ventas"))
        ' Read back, the link without an order gives order 0.
        Dim leido As New clsProducto_x_Item_Comprobante_Venta
        ' Limpiar left only this one link in the table, so the single value read is its id.
        leido.getProducto_x_Item_Comprobante_Venta(CLng(Valor("SELECT id_producto_x_item_comprobante_venta AS valor FROM productos_x_items_comprobantes_ventas")))
        ' The empty order comes back as 0 from the getter rather than as an error.
        Assert.Equal(0L, leido.getfk_id_pedido())
        ' Code, description and presentation from product 9001 are joined as "code - description
        ' presentation".
        Assert.Equal("PC1 - TORNILLO C CAJA", pxi.getcod_producto_y_des_producto_x_Item_Comprobante_Venta(item1, True))
        Dim con As New clsConcepto_Venta
        con.nuevoConcepto_Venta()
        con.setdes_concepto_venta("FLETE C")
        Assert.True(con.guardarConcepto_Venta())
        ' The concept's id comes from the highest-id rule, like vouchers and items.
        Dim idCon As Long = CLng(New clsConceptos_Ventas().MaximoValor())
        Dim cxi As New clsConcepto_x_Item_Comprobante_Venta
        cxi.nuevoConcepto_x_Item_Comprobante_Venta()
        cxi.setfk_id_concepto_venta(CStr(idCon))
        cxi.setfk_id_item_comprobante_venta(CStr(item2))
        Assert.True(cxi.guardarConcepto_x_Item_Comprobante_Venta())
        ' Loading the link also brings in the linked concept's description, read on the next line.
        Assert.True(cxi.existeConcepto_x_Item_Comprobante_Venta(item2))
        Assert.Equal("FLETE C", cxi.getdes_concepto_venta())
        ' Before the first perception the client has no first perception date.
        Assert.Equal("", New clsPercepciones_x_Comprobantes_Ventas().traerFechaPrimerPercepcionPorCliente(9001))
        NuevaPercepcion(idCV, "30")
        ' The client is reached through the voucher, so the first perception date is the voucher's
        ' date of 2024-03-10.
        Assert.Equal(#3/10/2024#, CDate(New clsPercepciones_x_Comprobantes_Ventas().traerFechaPrimerPercepcionPorCliente(9001)))

        ' Lines: 200 and 40 (50 - 20 %), net 240 - 10 % = 216, VAT 45.36, internal tax 5, perception 30.
        Dim items As New clsItems_Comprobantes_Ventas
        Assert.Equal(2, items.getItems_Comprobantes_Ventas_DataSet(idCV).Tables(0).Rows.Count)
        ' Net = (2 × 100 + 50 × 0.8) × 0.9 = 240 × 0.9 = 216.
        Assert.Equal(216.0, items.getImporteNetoComprobante(idCV), 6)
        ' VAT is worked out on the discounted net only: 216 × 0.21 = 45.36. The internal tax adds
        ' no VAT.
        Assert.Equal(45.36, items.getImporteTotaLIVA(idCV), 6)
        ' Total = 216 + 45.36 + 5 + 30 = 296.36, so the internal tax and the perception are
        ' included.
        Assert.Equal(296.36, items.getImporteTotalComprobante(idCV), 6)
        Assert.Equal(30.0, New clsPercepciones_x_Comprobantes_Ventas().traerImporteTotalPercepciones(idCV), 6)
        Dim per As New clsPercepcion_x_Comprobante_Venta
        ' The perception list names its key column "ID". Its first row is the only perception of
        ' the voucher.
        per.getPercepcion_x_Comprobante_Venta(CLng(New clsPercepciones_x_Comprobantes_Ventas().getPercepciones_x_Comprobantes_Ventas_DataSet(idCV).Tables(0).Rows(0).Item("ID")))
        Assert.Equal(1234.56, CDbl(per.getimp_base_imponible()), 6)
        ' The list is filtered by the "True" argument and the number 101, and this voucher is the
        ' only match.
        Dim lista As DataTable = New clsComprobantes_Ventas().getComprobantes_Ventas_DataSet("True", FiltroNroComprobanteVenta:="101").Tables(0)
        Assert.Equal(1, lista.Rows.Count)
        ' The Comprobante column joins the type name to the branch padded to 4 digits and the
        ' number padded to 8.
        Assert.Equal("Factura Z 0009-00000101", lista.Rows(0).Item("Comprobante"))
        Assert.Equal(2L, CLng(lista.Rows(0).Item("Items")))
        ' The list's Total matches the item-level total above, with discount, VAT, internal tax
        ' and perception all included.
        Assert.Equal(296.36, CDbl(lista.Rows(0).Item("Total")), 6)
        ' Domicilio joins the address description, street, house number, locality and province
        ' name.
        Assert.Equal("CENTRAL SAN MARTIN 100 CORDOBA PROVINCIA C", lista.Rows(0).Item("Domicilio"))
        ' No voucher has been annulled yet, so the annulled-only list is empty.
        Assert.Equal(0, New clsComprobantes_Ventas().getComprobantes_Ventas_DataSet("True", MostrarSoloAnulados:=True).Tables(0).Rows.Count)

        Dim cv As New clsComprobante_Venta
        cv.getComprobante_Venta(idCV)
        Assert.Equal("CLIENTE AREA C", cv.getraz_soc_cliente())
        ' Reading the voucher back also loads the client's name, the type's letter and the
        ' operator's name, checked around this line.
        Assert.Equal("activo", cv.getestado_comprobante_venta())
        Assert.Equal("Z", cv.getletra())
        Assert.Equal("VENDEDOR C", cv.getdes_vendedor())

        ' Removing the children and the voucher.
        Assert.True(cxi.eliminarConcepto_x_Item_Comprobante_Venta(item2))
        Assert.True(pxi.eliminarProducto_x_Item_Comprobante_Venta(item1))
        Assert.True(New clsPercepcion_x_Comprobante_Venta().eliminarPercepcion_x_Comprobante_Venta(idCV))
        Assert.True(New clsItem_Comprobante_Venta().eliminarItem_Comprobante_Venta_x_idComprobanteVenta(idCV))
        Assert.True(cv.eliminarComprobante_Venta(idCV))
        ' The item count comes back as text, hence the string "0".
        Assert.Equal("0", Valor("SELECT COUNT(*) AS valor FROM items_comprobantes_ventas"))
        ' The concept lives in conceptos_ventas, which Limpiar does not touch, so it is removed by
        ' hand.
        Assert.True(con.eliminarConcepto_Venta(idCon))
        ' Every test that creates vouchers ends like this, so the next test starts from empty
        ' tables.
        Limpiar() : Quitar()
    End Sub

    ''' <summary>
    ''' The last invoice has two identical lines for the product. The test expects the unit price of
    ''' one line, not the sum of both.
    ''' </summary>
    <Fact>
    Public Sub UltimaVentaDelProductoAlClienteDaSuPrecioUnitario()
        Base() : Limpiar()
        ' The last invoice has the product on two equal lines of 1 x 100 with VAT 21 %.
        Dim idCV As Long = NuevoComprobante("121")
        For Each idItem As Long In {NuevoItem(idCV, "1", "100"), NuevoItem(idCV, "1", "100")}
            Dim pxi As New clsProducto_x_Item_Comprobante_Venta
            pxi.nuevoProducto_x_Item_Comprobante_Venta()
            pxi.setfk_id_producto("9001")
            pxi.setfk_id_item_comprobante_venta(CStr(idItem))
            Assert.True(pxi.guardarProducto_x_Item_Comprobante_Venta())
        Next
        Dim ultima As New clsProducto_x_Item_Comprobante_Venta
        ' The client id and the product id are both 9001, so this call does not check their
        ' argument order.
        Assert.True(ultima.existeUltima_Venta_x_Cliente_x_Producto(9001, 9001))
        Assert.Equal(100.0, CDbl(ultima.getUnitarioNeto()), 6)
        ' The expected total unit price is 100 × 1.21 = 121, the net unit price plus 21 % VAT.
        Assert.Equal(121.0, CDbl(ultima.getUnitarioTotal()), 6)
        Limpiar() : Quitar()
    End Sub

    ''' <summary>
    ''' Two perception rows on a voucher with two items must each be added once. Net 200 + VAT 42 +
    ''' perceptions 30 = 272; adding them once per item would give 302.
    ''' </summary>
    <Fact>
    Public Sub SaldoDelClienteCuentaLaPercepcionUnaVezPorComprobante()
        Base() : Limpiar()
        ' Two items (2 x 50 and 1 x 100) and perceptions of 20 and 10: 200 + 42 of VAT + 30, and 3 units.
        Dim idCV As Long = NuevoComprobante("111")
        NuevoItem(idCV, "2", "50")
        NuevoItem(idCV, "1", "100")
        NuevaPercepcion(idCV, "20")
        NuevaPercepcion(idCV, "10")
        Dim items As New clsItems_Comprobantes_Ventas
        ' All three balance queries expect the same 272. The voucher is dated March 2024 and falls
        ' due on 2024-04-10, so it falls within each query's range.
        Assert.Equal(272.0, items.traerImporteComprobantes_Ventas_x_Cliente_HastaFecha(9001, False, "True"), 6)
        Assert.Equal(272.0, items.traerImporteComprobantes_Ventas_x_Cliente_PorMes(9001, False, "True", 3, 2024), 6)
        Assert.Equal(272.0, items.traerImporteComprobantes_Ventas_x_Cliente_HastaFechaVencimiento(9001, False), 6)
        ' This figure adds up units sold in March (2 + 1), not money.
        Assert.Equal(3.0, items.getTotalEvolucionVentas_x_Cliente("", New Date(2024, 3, 1), New Date(2024, 3, 31), 9001), 6)
        Limpiar() : Quitar()
    End Sub

    ''' <summary>
    ''' The test covers number lookups, duplicate checks, updates and annulment of vouchers on
    ''' branch 9.
    ''' </summary>
    <Fact>
    Public Sub NumeracionDuplicadosActualizacionYAnulacion()
        Base() : Limpiar()
        Dim id1 As Long = NuevoComprobante("7")
        Dim id2 As Long = NuevoComprobante("8")
        ' A number of 0 is stored as NULL: the voucher counts as not yet printed once it has items.
        Dim id3 As Long = NuevoComprobante("0")
        ' @p0 is bound to id3, and the NULL number reads back as an empty string.
        Assert.Equal("", Valor("SELECT nro_comprobante_venta AS valor FROM comprobantes_ventas WHERE id_comprobante_venta = @p0", id3))
        Dim cv As New clsComprobante_Venta
        ' A voucher with no number but also no items does not yet count as unprinted.
        Assert.False(cv.existeComprobanteNoImpreso(9))
        NuevoItem(id3, "1", "10")
        Assert.True(cv.existeComprobanteNoImpreso(9))
        ' The existence check also stores the id of the voucher it found.
        Assert.Equal(id3, cv.getid_comprobante_venta())

        ' The highest number on branch 9 with letter Z is 8; the NULL number of id3 does not raise
        ' it.
        Assert.Equal(8L, cv.getMayor_Nro_Comprobante(9, "Z"))
        ' The arguments are branch, number, letter and voucher type. A match both sets the
        ' duplicate message and stores the id of the matching voucher.
        Assert.True(cv.existeComprobante_Venta(9, 7, "Z", 9001))
        Assert.Equal("El comprobante con este número ya ha sido cargado !", cv.getMensajedeError())
        Assert.Equal(id1, cv.getid_comprobante_venta())
        ' Number 7 is under type 9001 only, so asking under type 9002 finds nothing.
        Assert.False(cv.existeComprobante_Venta(9, 7, "Z", 9002))
        ' Editing: the voucher itself does not count, an empty letter drops the letter filter.
        Assert.False(cv.existeComprobante_Venta_Actualizar(9, 7, "Z", id1))
        Assert.True(cv.existeComprobante_Venta_Actualizar(9, 7, "", id2))
        ' The arguments are branch, letter and type. So far only type 9001 has vouchers.
        Assert.True(cv.existeComprobante_del_Tipo(9, "Z", 9001))
        Assert.False(cv.existeComprobante_del_Tipo(9, "Z", 9002))

        ' Update: the number "Null" clears it, remito and observations are written.
        cv.getComprobante_Venta(id2)
        cv.setfec_comprobante_venta("2024-03-11")
        cv.setfec_contab_comprobante_venta("2024-03-11")
        cv.setfec_venc_comprobante_venta("2024-04-11")
        ' The literal text "Null" is what clears the number here, unlike "0" on save.
        cv.setnro_comprobante_venta("Null")
        cv.setobs_comprobante_venta("cambiada")
        Assert.True(cv.actualizarComprobante_Venta(id2))
        ' COALESCE turns a NULL number into '', so "|cambiada" proves both that the number was
        ' cleared and that the observation was written.
        Assert.Equal("|cambiada", Valor("SELECT COALESCE(nro_comprobante_venta::text, '') || '|' || obs_comprobante_venta AS valor FROM comprobantes_ventas WHERE id_comprobante_venta = @p0", id2))
        ' The number is then set directly to 9.
        Assert.True(cv.actualizarNumeroComprobanteVenta(id2, 9))
        Assert.True(cv.actualizarNroRemito(id2, "R-0001"))
        Assert.True(cv.actualizarComprobante_Venta_VisadoTRUE(id2))
        Assert.True(cv.esComprobanteVentaVisado(id2))

        ' Annulment: only an active voucher can be annulled.
        Assert.True(cv.esPosible_Anular_Comprobante_Venta(id1))
        Assert.True(cv.anularComprobante_Venta(id1))
        Assert.True(cv.esComprobante_Venta_Anulado(id1))
        ' Clearing the message first makes sure the message checked next comes from the second
        ' annulment check.
        cv.limpiarMensajedeError()
        Assert.False(cv.esPosible_Anular_Comprobante_Venta(id1))
        Assert.Equal("El comprobante con este número ya ha sido anulado.!", cv.getMensajedeError())
        ' The arguments are branch, number and two ids that are both 9001. The test expects
        ' annulled vouchers to be skipped and found again once reactivated.
        Assert.False(cv.existeComprobante_Venta_x_Cliente(9, 7, 9001, 9001))
        cv.activarComprobante_Venta(id1)
        Assert.True(cv.existeComprobante_Venta_x_Cliente(9, 7, 9001, 9001))
        Assert.True(cv.existeCliente_en_Comprobantes_Ventas(9001))
        Limpiar() : Quitar()
    End Sub

    ''' <summary>
    ''' A credit note is linked to an invoice and unlinked again. The test then checks the overdue,
    ''' unpaid and up-to-date amounts with a perception and a receipt, and finally overdue number
    ''' ranges.
    ''' </summary>
    <Fact>
    Public Sub RelacionadosVencidosYCuentaCorriente()
        Base() : Limpiar()
        Dim idFac As Long = NuevoComprobante("20")
        NuevoItem(idFac, "1", "100")
        Dim idNC As Long = NuevoComprobante("21", tipo:="9002")
        Dim rel As New clsComprobante_Venta_Relacionado
        rel.nuevaComprobante_Relacionado()
        rel.setfk_id_comprobante_venta(CStr(idFac))
        rel.setfk_id_comprobante_relacionado(CStr(idNC))
        Assert.True(rel.guardarComprobante_Relacionado())
        ' Given the credit note's id, the link returns the original invoice's id.
        Assert.Equal(idFac, rel.traer_idComprobanteOriginal_x_id_comprobante_relacionado(idNC))
        Assert.True(rel.existeComprobanteRelacionado_x_Comprobante_Ventas(idFac))
        Assert.True(rel.existeComprobanteRelacionado_Activo_x_Comprobante_Ventas(idFac))
        ' Annulling the note removes it from the active-link check, but the link row stays, as the
        ' count of 1 below shows.
        Call New clsComprobante_Venta().anularComprobante_Venta(idNC)
        Assert.False(rel.existeComprobanteRelacionado_Activo_x_Comprobante_Ventas(idFac))
        Assert.Equal(1, New clsComprobantes_Ventas_Relacionados().getComprobantes_Ventas_Relacionados(idFac).Tables(0).Rows.Count)
        ' Being a credit note depends on the voucher's type: 9002 has es_nc set, 9001 does not.
        Assert.True(New clsComprobante_Venta().esNC(idNC))
        Assert.False(New clsComprobante_Venta().esNC(idFac))
        Assert.True(rel.eliminarComprobante_Relacionado(idFac))
        Assert.False(rel.existeComprobanteRelacionado_x_Comprobante_Ventas(idFac))

        ' Overdue amount up to a date: 121 of the invoice plus a perception of 10, less 50 received.
        NuevaPercepcion(idFac, "10")
        ' Receipts are written by plain SQL, with @p0 bound to the invoice id.
        Ejecutar("INSERT INTO recibos_en_comprobantes_ventas (fk_id_comprobante_venta, imp_recibo_en_comprobante_venta) VALUES (@p0, 50)", idFac)
        Dim cvs As New clsComprobantes_Ventas
        ' By 2024-05-01 the invoice, due on 2024-04-10, is overdue for 81. By 2024-04-01 it is not
        ' yet due, so the result is 0.
        Assert.Equal(81.0, cvs.traerImporteVencidoComprobantes_Ventas_x_Cliente_HastaFecha(9001, "2024-05-01"), 6)
        Assert.Equal(0.0, cvs.traerImporteVencidoComprobantes_Ventas_x_Cliente_HastaFecha(9001, "2024-04-01"), 6)
        ' The unpaid list holds only the invoice; its balance of 81 is net of the receipt.
        Dim impagos As DataTable = cvs.getComprobantes_Ventas_Impagos_DataSet("True", 9001).Tables(0)
        Assert.Equal(1, impagos.Rows.Count)
        Assert.Equal(81.0, CDbl(impagos.Rows(0).Item("Saldo")), 6)
        ' This up-to-date figure is 121 + 10 = 131, so the receipt is not subtracted. The annulled
        ' credit note has no items and adds nothing.
        Assert.Equal(131.0, New clsItems_Comprobantes_Ventas().traerImporteComprobantes_Ventas_x_Cliente_HastaFecha(9001, False, "True", "2024-03-31"), 6)
        Dim idAnterior As Long = NuevoComprobante("22", fecha:="2024-03-01")
        Dim idPosterior As Long = NuevoComprobante("23", fecha:="2024-03-20")
        ' The voucher of 03-20 has unpaid vouchers dated earlier (03-01 and 03-10). The one of
        ' 03-01 has none earlier than itself.
        Assert.True(cvs.existenComprobantesImpagosAnteriores(idPosterior, 9001))
        Assert.False(cvs.existenComprobantesImpagosAnteriores(idAnterior, 9001))
        ' Limpiar does not empty recibos_en_comprobantes_ventas, so the receipt is removed here.
        Ejecutar("DELETE FROM recibos_en_comprobantes_ventas WHERE fk_id_comprobante_venta = @p0", idFac)

        ' Overdue number ranges of a branch and type.
        Dim ven As New clsComprobante_Venta_Vencido
        ven.nuevoComprobante_Venta_Vencido()
        ven.setfec_comprobante_venta("2024-03-01")
        ven.setfec_contab_comprobante_venta("2024-03-01")
        ven.setnro_comprobante_venta_desde("100")
        ven.setnro_comprobante_venta_hasta("150")
        ven.setnro_suc_comprobante_venta("9")
        ven.setfk_id_operario("9001")
        ven.setfk_id_tipo_comprobante_venta("9001")
        Assert.True(ven.guardarComprobante_Venta_Vencido())
        ' The arguments are branch, number and type. 120 lies inside the range and 151 is past its
        ' upper end.
        Assert.True(ven.existeComprobante_Venta_Vencido(9, 120, 9001))
        Assert.False(ven.existeComprobante_Venta_Vencido(9, 151, 9001))
        ' After the save the object holds its new id, so the highest-id rule is not needed here.
        Dim idVen As Long = ven.getid_comprobante_venta_vencido()
        ven.getComprobante_Venta_Vencido(idVen)
        Assert.Equal("VENDEDOR C", ven.getdes_operario())
        ' The book entry is keyed by the accounting date's month and year, both taken from
        ' 2024-03-01.
        Dim libro As DataTable = New clsComprobantes_Ventas_Vencidos().getComprobantes_Ventas_Vencidos_LibroIVA_DataSet(3, 2024).Tables(0)
        ' The range prints as branch-from followed by "a" and the to-number, with the to-number
        ' padded to 8 digits.
        Assert.Equal("0009-00000100 a 00000150", libro.Rows(0).Item("Número"))
        ' Type 9001 prints as "FC" plus its letter.
        Assert.Equal("FC Z", libro.Rows(0).Item("Tipo"))
        Assert.True(ven.eliminarComprobante_Venta_Vencido(idVen))
        Limpiar() : Quitar()
    End Sub

    ''' <summary>
    ''' The electronic data of a voucher goes through error, CAE, validation reset and deletion.
    ''' Then come access tickets chosen by point of sale and service, and FCE types filtered by use.
    ''' </summary>
    <Fact>
    Public Sub ComprobanteElectronicoCAEYTicketDeAcceso()
        Base() : Limpiar()
        ' Saving "0" gives the voucher no number until it is authorised, matching the number set
        ' after the CAE below.
        Dim idCV As Long = NuevoComprobante("0")
        Dim cve As New clsComprobante_Venta_Electronico
        cve.nuevoComprobanteVentaElectronico()
        cve.setfec_servicio_desde("2024-03-01")
        cve.setfec_servicio_hasta("2024-03-31")
        cve.setfec_pago("2024-04-10")
        cve.setcbu_emisor("0110000000000000000001")
        cve.setalias_cbu_emisor("alias.c")
        cve.settipo_fce("SCA")
        cve.setfk_id_moneda("9001")
        cve.setfk_id_comprobante_venta(CStr(idCV))
        cve.setfk_id_concepto_incluido("9001")
        Assert.True(cve.guardarComprobanteVentaElectronico())
        Dim cv As New clsComprobante_Venta
        ' The electronic row exists but has no CAE yet, so the voucher counts as not yet
        ' validated.
        Assert.True(cv.esComprobanteElectronicoSinValidar(idCV))

        ' A failed authorisation, then the CAE granted with its expiry.
        Assert.True(cve.actualizarError(idCV, "rechazo 'x'"))
        ' This check is true once the electronic row exists, even with an empty CAE. It also loads
        ' the error and CAE that are read next.
        Assert.True(cve.existeCAE(idCV))
        Assert.Equal("rechazo ""x""", cve.geterror())
        Assert.Equal("", cve.getcae())
        ' CAE, its expiry as yyyymmdd, and an empty last argument.
        Assert.True(cve.actualizarCAE(idCV, "74123456789012", "20240320", ""))
        Assert.True(cv.actualizarNumeroComprobanteVenta(idCV, 31))
        ' With both the CAE and the number 31 set, the voucher is no longer unvalidated.
        Assert.False(cv.esComprobanteElectronicoSinValidar(idCV))
        Assert.True(cve.esComprobanteElectronico(idCV))
        Assert.Equal("74123456789012", cve.getcae())
        ' The test expects the electronic flag as the text "True", matching the
        ' es_factura_electronica value of branch 9.
        Assert.Equal("True", cve.getes_factura_electronica())

        cve.getComprobante_Venta_Electronico(idCV)
        Assert.Equal("PESOS C", cve.getdes_moneda())
        Assert.Equal("PRODUCTOS C", cve.getdes_concepto_incluido())
        Assert.Equal("74123456789012", cve.getcae())
        ' A granted CAE leaves the rejected flag as "N".
        Assert.Equal("N", cve.getes_comprobante_rechazado())
        cv.getComprobante_Venta_Electronico(idCV)
        ' Document code "80" comes from tipos_documentos 9001 through client 9001.
        Assert.Equal("80", cv.getcod_tipo_documento())
        Assert.Equal("74123456789012", cv.getcae())
        ' The date of the last voucher is 2024-03-10, the only voucher date in this test.
        Assert.Equal(New Date(2024, 3, 10), cve.getFechaUltimoComprobante())

        ' Setting the validation values to NULL makes the voucher unvalidated again.
        Assert.True(cve.actualizarValoresValidacionNULL(idCV))
        Assert.True(cv.esComprobanteElectronicoSinValidar(idCV))
        Assert.True(cve.eliminarComprobante_Venta_Electronico(idCV))
        ' After deletion, the CAE lookup finds no row.
        Assert.False(cve.existeCAE(idCV))

        ' Access tickets: the last one saved for the service, by point of sale or for any.
        Ejecutar("DELETE FROM tickets_de_acceso_afip")
        ' Each pair is a token and a point of sale. The tickets are saved in order, and point 1
        ' gets two of them (tok1, then tok3).
        For Each datos In {({"tok1", "1"}), ({"tok2", "2"}), ({"tok3", "1"})}
            Dim ta As New clsTicketDeAccesoAFIP
            ta.nuevoTA()
            ta.settoken(datos(0))
            ta.setsign("firma")
            ta.setnro_punto_venta(datos(1))
            ta.setservicio("wsfe")
            ta.setuniqueid("u-" & datos(0))
            ta.setgenerationtime("2024-03-10T10:00:00-03:00")
            ta.setexpirationtime("2024-03-10T22:00:00-03:00")
            Assert.True(ta.guardarTA())
        Next
        Dim ult As New clsTicketDeAccesoAFIP
        ' For point 2 the only ticket is tok2. Point 0 matches any point and yields the last one
        ' saved, tok3.
        Assert.True(ult.getUltimoTA(2, "wsfe"))
        Assert.Equal("tok2", ult.gettoken())
        Assert.Equal("2024-03-10T22:00:00-03:00", ult.getexpirationTime())
        Assert.True(ult.getUltimoTA(0, "wsfe"))
        Assert.Equal("tok3", ult.gettoken())
        ' There is no ticket for point 3 and none for service wsmtxca, so both lookups return
        ' False.
        Assert.False(ult.getUltimoTA(3, "wsfe"))
        Assert.False(ult.getUltimoTA(0, "wsmtxca"))
        Ejecutar("DELETE FROM tickets_de_acceso_afip")

        ' FCE types.
        Ejecutar("INSERT INTO tipos_fce (id_tipo_fce, des_tipo_fce, cod_tipo_fce, en_uso) VALUES (9001, 'Sistema de Circulacion Abierta', 'SCA', True), (9002, 'Agente de Deposito', 'ADC', False)")
        Assert.Equal(1, New clsTipos_FCE().getTipos_FCE_Dataset("True").Tables(0).Rows.Count)
        Dim fce As New clsTipo_FCE
        fce.getTipoFCE(9002)
        Assert.Equal("ADC", fce.getcod_tipo_fce())
        Ejecutar("DELETE FROM tipos_fce")
        Limpiar() : Quitar()
    End Sub

    ''' <summary>
    ''' A credit note and a MiPyME debit note are linked to an invoice of 1000. The test checks how
    ''' much each adds back to the invoice and how annulling or adding lines changes that.
    ''' </summary>
    <Fact>
    Public Sub NotasDeCreditoYDebitoMipymeConSusImportes()
        Base() : Limpiar()
        Dim idFac As Long = NuevoComprobante("40")
        NuevoItem(idFac, "1", "1000")
        Dim idNC As Long = NuevoComprobante("41", tipo:="9002")
        ' The note's lines: 2 × 100 and 1 × 50 with 5 of internal tax, plus a perception of 10.
        NuevoItem(idNC, "2", "100")
        NuevoItem(idNC, "1", "50", impInt:="5")
        NuevaPercepcion(idNC, "10")
        Dim nc As New clsNota_Credito_Venta
        nc.nuevaNota_Credito_Venta()
        nc.setfk_id_comprobante_venta(CStr(idFac))
        nc.setfk_id_comprobante_nota_credito_venta(CStr(idNC))
        Assert.True(nc.guardarNota_Credito_Venta())
        Assert.Equal(idFac, nc.traer_idComprobanteOriginal_x_id_comprobante_nota_credito(idNC))
        Assert.True(nc.existeNotaCredito_x_Comprobante_Ventas(idFac))
        Assert.True(nc.existeNota_Credito_Activa_x_Comprobante_Ventas(idFac))
        ' 250 of net, 52.5 of VAT, 5 of internal tax and the perception once for the note (10).
        Assert.Equal(317.5, New clsNotas_Creditos_Ventas().getSumaImporte_Notas_Creditos_Ventas_x_ComprobanteVenta(idFac), 6)

        ' en_recibo: a new note is outside any receipt until it is flagged.
        Assert.True(nc.existeNota_Credito_Sin_Incluir_En_recibo_x_IDCliente(9001))
        ' Flagging the note as part of a receipt takes client 9001 out of the "notes outside a
        ' receipt" check.
        Assert.True(nc.actualizarNotaCreditoVenta_en_Recibo_TRUE(idNC))
        Assert.False(nc.existeNota_Credito_Sin_Incluir_En_recibo_x_IDCliente(9001))
        ' The test expects that after this call the note counts as outside a receipt again.
        Assert.True(nc.eliminarNota_Credito_Venta_enRecibosSinRecibos())
        Assert.True(nc.existeNota_Credito_Sin_Incluir_En_recibo_x_IDCliente(9001))

        Call New clsComprobante_Venta().anularComprobante_Venta(idNC)
        Assert.False(nc.existeNota_Credito_Activa_x_Comprobante_Ventas(idFac))
        ' An annulled credit note adds nothing to the invoice's sum.
        Assert.Equal(0.0, New clsNotas_Creditos_Ventas().getSumaImporte_Notas_Creditos_Ventas_x_ComprobanteVenta(idFac), 6)
        Assert.True(nc.eliminarNota_Credito_Venta(idNC))
        Assert.False(nc.existeNotaCredito_x_Comprobante_Ventas(idFac))

        ' MiPyME debit note with a voucher discount of 10 %: (100 + 21) + 12.1.
        Dim idND As Long = NuevoComprobante("42", tipo:="9003", porcDesc:="10")
        NuevoItem(idND, "1", "100")
        Dim nd As New clsNota_Debito_Venta_Mipyme
        nd.nuevaNota_Debito_Venta_Mipyme()
        nd.setfk_id_comprobante_venta(CStr(idFac))
        nd.setfk_id_comprobante_nota_debito_venta(CStr(idND))
        Assert.True(nd.guardarNota_Debito_Venta_Mipyme())
        Assert.Equal(idFac, nd.traer_idComprobanteOriginal_x_id_comprobante_nota_debito(idND))
        ' These checks carry credit-note names but are called on the debit-note link. The test
        ' expects them to find this link.
        Assert.True(nd.existeNotaCredito_x_Comprobante_Ventas(idFac))
        Assert.True(nd.existeNota_Credito_Activa_x_Comprobante_Ventas(idFac))
        Assert.Equal(133.1, New clsNotas_Debitos_Ventas_Mipymes().getSumaImporte_Notas_Debitos_Ventas_Mipymes_x_ComprobanteVenta(idFac), 6)
        ' A second item and a perception of 10: (242 + 24.2) + 10, the perception once for the note.
        NuevoItem(idND, "1", "100")
        NuevaPercepcion(idND, "10")
        Assert.Equal(276.2, New clsNotas_Debitos_Ventas_Mipymes().getSumaImporte_Notas_Debitos_Ventas_Mipymes_x_ComprobanteVenta(idFac), 6)
        Assert.True(nd.eliminarNota_Debito_Venta_Mipyme(idND))
        Assert.False(nd.existeNotaCredito_x_Comprobante_Ventas(idFac))
        Limpiar() : Quitar()
    End Sub

    ''' <summary>
    ''' Notes with different voucher discounts on the same invoice must add up correctly: 121 for
    ''' the note at 0 % and 133.1 for the note at 10 % make 254.1.
    ''' </summary>
    <Fact>
    Public Sub NotasDeCreditoYDebitoConDistintoDescuentoSeSuman()
        Base() : Limpiar()
        Dim idFac As Long = NuevoComprobante("49")
        NuevoItem(idFac, "1", "1000")
        ' Two notes of each kind, without and with a voucher discount of 10 %: 121 + 133.1.
        For Each porcDesc As String In {"0", "10"}
            ' Building the number from the discount gives distinct numbers per note: 50 and 510
            ' for the credit notes, 60 and 610 for the debit notes.
            Dim idNC As Long = NuevoComprobante("5" & porcDesc, tipo:="9002", porcDesc:=porcDesc)
            NuevoItem(idNC, "1", "100")
            Dim nc As New clsNota_Credito_Venta
            nc.nuevaNota_Credito_Venta()
            nc.setfk_id_comprobante_venta(CStr(idFac))
            nc.setfk_id_comprobante_nota_credito_venta(CStr(idNC))
            Assert.True(nc.guardarNota_Credito_Venta())
            ' Each debit note has the same single 100 line, so both kinds of note expect the same
            ' sum.
            Dim idND As Long = NuevoComprobante("6" & porcDesc, tipo:="9003", porcDesc:=porcDesc)
            NuevoItem(idND, "1", "100")
            Dim nd As New clsNota_Debito_Venta_Mipyme
            nd.nuevaNota_Debito_Venta_Mipyme()
            nd.setfk_id_comprobante_venta(CStr(idFac))
            nd.setfk_id_comprobante_nota_debito_venta(CStr(idND))
            Assert.True(nd.guardarNota_Debito_Venta_Mipyme())
        Next
        Assert.Equal(254.1, New clsNotas_Creditos_Ventas().getSumaImporte_Notas_Creditos_Ventas_x_ComprobanteVenta(idFac), 6)
        Assert.Equal(254.1, New clsNotas_Debitos_Ventas_Mipymes().getSumaImporte_Notas_Debitos_Ventas_Mipymes_x_ComprobanteVenta(idFac), 6)
        Limpiar() : Quitar()
    End Sub

    ''' <summary>
    ''' A sales VAT book is guarded against repeats, and the vouchers and totals of March 2024 are
    ''' checked.
    ''' </summary>
    <Fact>
    Public Sub LibroIVAVentasDelPeriodo()
        Base() : Limpiar()
        Dim libro As New clsLibroIVAVenta
        libro.nuevoLibroIVAVenta()
        libro.setfec_libro_iva_venta("2024-04-05")
        libro.setprimer_nro_libro_iva_venta("15")
        libro.setmes_libro_iva_venta("3")
        libro.setano_libro_iva_venta("2024")
        libro.setcant_hojas_libro_iva_venta("2")
        Assert.False(libro.esLibroIVAVentaRepetido(3, 2024))
        ' The save's result is not asserted. The repeat check after it shows that the book was
        ' stored.
        libro.guardarLibroIVAVenta()
        Assert.True(libro.esLibroIVAVentaRepetido(3, 2024))
        Assert.Equal("Este libro de IVA Venta ya esta impreso !!", libro.getMensajedeError())
        ' The book's id comes from the highest-id rule.
        Dim idLibro As Long = CLng(New clsLibrosIVAVenta().MaximoValor())
        libro.getLibroIVAVenta(idLibro)
        Assert.Equal("15", libro.getprimer_nro_libro_iva_venta())

        ' Two invoices of March (one annulled) and one of April, plus a credit note of March.
        Dim id1 As Long = NuevoComprobante("51")
        NuevoItem(id1, "2", "100")
        NuevaPercepcion(id1, "6")
        Dim id2 As Long = NuevoComprobante("52")
        NuevoItem(id2, "1", "100")
        Call New clsComprobante_Venta().anularComprobante_Venta(id2)
        NuevoItem(NuevoComprobante("53", fecha:="2024-04-02"), "1", "100")
        NuevoItem(NuevoComprobante("54", tipo:="9002"), "1", "10")
        ' A voucher with no items in September still adds a month to the month list.
        NuevoComprobante("55", fecha:="2024-09-02")
        Dim meses As DataTable = New clsComprobantes_Ventas().getMeses_Contabilizacion_Comprobantes_Ventas_DataSet().Tables(0)
        ' Each month appears once and in date order even though March has several vouchers. The
        ' trimmed names are compared, so padding around a name does not matter.
        Assert.Equal({"MARZO", "ABRIL", "SEPTIEMBRE"}, meses.Rows.Cast(Of DataRow).Select(Function(r) CStr(r.Item("NombreMes")).Trim()).ToArray())
        Dim filas As DataTable = New clsComprobantes_Ventas().getComprobantes_Ventas_LibroIVA_DataSet(3, 2024).Tables(0)
        ' March holds three rows: invoice 51, the annulled 52 and credit note 54. So annulled
        ' vouchers stay in the book listing.
        Assert.Equal(3, filas.Rows.Count)
        Dim fila As DataRow = filas.Select("ID = " & id1)(0)
        Assert.Equal("0009-00000051", fila.Item("Número"))
        Assert.Equal("FC Z", fila.Item("Tipo"))
        Assert.Equal(248.0, CDbl(fila.Item("Total")), 6)
        Assert.Equal(1, filas.Select("Tipo = 'NC Z'").Length)
        ' Totals of the active invoices by VAT situation and rate, without credit notes.
        Dim tot As DataTable = New clsComprobantes_Ventas().getTotales_Comprobantes_Ventas_LibroIVA_DataSet(3, 2024, False).Tables(0)
        Assert.Equal(1, tot.Rows.Count)
        Assert.Equal(200.0, CDbl(tot.Rows(0).Item("Neto")), 6)
        Assert.Equal(42.0, CDbl(tot.Rows(0).Item("IVA")), 6)
        Assert.Equal(6.0, CDbl(New clsPercepciones_x_Comprobantes_Ventas().getTotalesPercepciones_LibroIVA_DataSet(3, 2024).Tables(0).Rows(0).Item("Importe")), 6)
        ' Deleting the book allows the same month and year again.
        libro.eliminarlibro_iva_venta(idLibro)
        Assert.False(libro.esLibroIVAVentaRepetido(3, 2024))
        Limpiar() : Quitar()
    End Sub

    ''' <summary>
    ''' This test touches no voucher tables, so it calls only Base and Quitar and skips Limpiar.
    ''' </summary>
    <Fact>
    Public Sub ConceptosDeVentaYTiposDeComprobante()
        Base()
        ' Standard concepts: repeated name, update excluding itself.
        Dim est As New clsConcepto_Venta_Estandar
        est.nuevoConceptoVentaEstandar()
        ' The description contains single quotes, and the repeat check below uses the same quoted
        ' text.
        est.setdes_concepto_venta_estandar("Kg 'neto'")
        est.setiva_inluido("True")
        est.guardarConceptoVentaEstandar()
        Dim idEst As Long = CLng(New clsConceptos_Ventas_Estandares().MaximoValor())
        Assert.True(est.esConceptoVentaEstandarRepetido("Kg 'neto'"))
        Assert.Equal("Ya hay un Concepto con ese nombre !!", est.getMensajedeError())
        ' When the concept's own id is excluded, its name is not a repeat.
        Assert.False(est.esConceptoVentaEstandarRepetidoActualizar("Kg 'neto'", idEst))
        est.setdes_concepto_venta_estandar("Kg bruto")
        est.setiva_inluido("False")
        est.actualizarConceptoVentaEstandar(idEst)
        est.getConceptoVentaEstandar(idEst)
        Assert.Equal("Kg bruto", est.getdes_concepto_venta_estandar())
        Assert.Equal("False", est.getiva_inluido())
        ' The test expects this concept to be the only standard concept in its table.
        Assert.Equal(1, New clsConceptos_Ventas_Estandares().getConceptosVentasEstandares_DataSet().Tables(0).Rows.Count)
        est.eliminarConceptoVentaEstandar(idEst)

        ' Variable concepts: only the active ones when asked.
        For Each datos In {({"Caja 'A'", "True"}), ({"Caja B", "False"})}
            Dim var As New clsConcepto_Venta_Variable
            var.nuevoConceptoVentaVariable()
            var.setdes_concepto_venta_variable(datos(0))
            var.setimp_neto_concepto_venta_variable("150")
            var.setes_activo(datos(1))
            var.guardarConceptoVentaVariable()
        Next
        Dim vars As New clsConceptos_Ventas_Variables
        ' True lists only active concepts; False lists all.
        Assert.Equal(1, vars.getConceptosVentasVariables_DataSet(True).Tables(0).Rows.Count)
        Assert.Equal(2, vars.getConceptosVentasVariables_DataSet(False).Tables(0).Rows.Count)
        Dim idVar As Long = CLng(vars.MaximoValor())
        Dim v As New clsConcepto_Venta_Variable
        Assert.True(v.esConceptoVentaVariableRepetido("Caja 'A'"))
        ' "Caja B" is checked while excluding its own id, so it is not a repeat.
        Assert.False(v.esConceptoVentaVariableRepetidoActualizar("Caja B", idVar))
        v.getConceptoVentaVariable(idVar)
        ' Loading first keeps the other fields, so only the active flag changes. Then both
        ' concepts are active.
        v.setes_activo("True")
        Assert.True(v.actualizarConceptoVentaVariable(idVar))
        Assert.Equal(2, vars.getConceptosVentasVariables_DataSet(True).Tables(0).Rows.Count)

        ' A client item with a variable concept.
        Dim ic As New clsItem_Cliente_Comprobante_Venta
        ic.nuevoItemClienteComprobanteVenta()
        ic.setcan_item_cliente_comprobante_venta("1")
        ic.setporc_iva_item_cliente_comprobante_venta("21")
        ic.setimp_neto_item_cliente_comprobante_venta("150")
        ic.setfk_id_cliente("9001")
        ic.setfec_caducidad_item_cliente_comprobante_venta("2030-01-31")
        ' Before the save the date reads back exactly as it was set.
        Assert.Equal("2030-01-31", ic.getfec_caducidad_item_cliente_comprobante_venta())
        Assert.True(ic.guardarItemClienteComprobanteVenta())
        Dim idIC As Long = CLng(New clsItems_Clientes_Comprobantes_Ventas().MaximoValor())
        ic.getItemClienteComprobanteVenta(idIC)
        ' After the reload the value is converted with CDate, since the date may come back in a
        ' different text form.
        Assert.Equal(New Date(2030, 1, 31), CDate(ic.getfec_caducidad_item_cliente_comprobante_venta()))
        ' The new amount of 175 shows up as the Neto of the client's item list below.
        Assert.True(ic.actualizarImporte(idIC, 175))
        Dim cvx As New clsConcepto_Variable_x_Item_Cliente_Comprobante_Venta
        cvx.nuevoConcepto_Variable_x_Item_Comprobante_Venta()
        cvx.setfk_id_concepto_venta_variable(CStr(idVar))
        cvx.setfk_id_item_cliente_comprobante_venta(CStr(idIC))
        Assert.True(cvx.guardarConcepto_Variable_x_Item_Comprobante_Venta())
        Dim fila As DataRow = New clsConceptos_Variables_x_Items_Clientes_Comprobantes_Ventas().getConceptos_Variables_x_Items_Clientes_Comprobantes_Ventas_DataSet(IDCliente:=9001).Tables(0).Rows(0)
        Assert.Equal("Caja B", fila.Item("des_concepto_venta_variable"))
        Assert.Equal(175.0, CDbl(New clsItems_Clientes_Comprobantes_Ventas().getItemsClientesComprobantesVentas_DataSet(9001).Tables(0).Rows(0).Item("Neto")), 6)
        ' Links and client items are removed by client id. The variable concepts are then cleared
        ' with plain SQL.
        Assert.True(cvx.eliminarConcepto_Variable_x_Item_Cliente_Comprobante_Venta_x_IDCLiente(9001))
        Assert.True(ic.eliminarItemClienteComprobanteVenta_x_idCliente(9001))
        Ejecutar("DELETE FROM conceptos_ventas_variables")

        ' Included concepts and voucher types.
        Assert.Equal("1 PRODUCTOS C", New clsConceptos_Incluidos().getConceptosIncluidos_Combo_DataSet("True").Tables(0).Rows(0).Item("Descripción"))
        Dim tipo As New clsTipo_Comprobante_Venta
        ' With "True", type 9002 is returned, the only type with es_nc set. With "False", "True",
        ' type 9003 is returned, whose es_nd and es_fce are both set.
        tipo.getTipo_Comprobante_Venta_x_Letra("Z", "True")
        Assert.Equal(9002L, tipo.getid_tipo_comprobante_venta())
        tipo.getTipo_Comprobante_Venta_x_Letra("Z", "False", "True")
        Assert.Equal(9003L, tipo.getid_tipo_comprobante_venta())
        Assert.True(tipo.esNC(9002))
        Assert.False(tipo.esNC(9001))
        Assert.True(tipo.esFCE(9003))
        tipo.getTipo_Comprobante_Venta(9001)
        Assert.Equal("Factura Z", tipo.getdes_tipo_comprobante_venta())
        Dim tipos As New clsTipos_Comprobantes_Ventas
        ' With "True" as its second argument, the list contains credit-note type 9002 but not
        ' invoice type 9001.
        Assert.True(tipos.getTipos_Comprobantes_Ventas_DataSet("", "True").Tables(0).Select("ID = 9002").Length = 1)
        Assert.Equal(0, tipos.getTipos_Comprobantes_Ventas_DataSet("", "True").Tables(0).Select("ID = 9001").Length)
        Quitar()
    End Sub

    ''' <summary>
    ''' Covers tax tables: sales VAT rates, VAT and DGR settlement activities with their default,
    ''' document types in use, and taxes by active flag.
    ''' </summary>
    <Fact>
    Public Sub TablasDeImpuestosActividadesYDocumentos()
        Base()
        ' VAT rates for sales only, and the 21 % fallback of an unknown rate.
        Dim alic As DataTable = New clsAlicuotas_IVA().getAlicuotas_IVA("True").Tables(0)
        ' The "True" list keeps rate 9001, which is for sales, and leaves out 9002, which is for
        ' purchases only.
        Assert.Equal(1, alic.Select("ID = 9001").Length)
        Assert.Equal(0, alic.Select("ID = 9002").Length)
        Dim a As New clsAlicuota_IVA
        ' The lookup by rate value finds 27 even though that rate is not for sales. No rate has
        ' the value 13.
        Assert.True(a.existeAlicuotaIVA_x_Importe(27))
        Assert.False(a.existeAlicuotaIVA_x_Importe(13))
        ' This only asks for at least one row, since the table may already hold rows other than
        ' 9001.
        Assert.True(New clsTiposIVA().getTiposIVA_DataSet().Tables(0).Rows.Count >= 1)

        ' VAT settlement activities: repeated name and code, the single default.
        Dim iva As New clsActividad_Liquidacion_IVA
        iva.nuevaActividad_Liquidacion_IVA()
        iva.setdes_actividad_liquidacion_iva("SERVICIOS C")
        iva.setcod_actividad_liquidacion_iva("9002")
        iva.setactivo("True")
        iva.setpredeterminada("True")
        iva.guardarActividad_Liquidacion_IVA()
        ' New activities get generated ids below 9000, so the highest id under 9000 belongs to
        ' this one.
        Dim idIva As Long = CLng(Valor("SELECT MAX(id_actividad_liquidacion_iva) AS valor FROM actividades_liquidacion_iva WHERE id_actividad_liquidacion_iva < 9000"))
        Assert.True(iva.esActividad_Liquidacion_IVARepetida("SERVICIOS C"))
        Assert.Equal("Ya hay una Actividad cargada con ese nombre !!", iva.getMensajedeError())
        ' Code "9001" belongs to activity 9001 from Base.
        Assert.True(iva.esCodigoActividad_Liquidacion_IVARepetida("9001"))
        Assert.False(iva.esCodigoActividad_Liquidacion_IVARepetidaActualizar("9002", idIva))
        ' The new activity is the only default (9001 from Base is not), so its id is returned.
        Assert.Equal(idIva, iva.getIDCodigoActividadPredeterminada())
        Assert.False(iva.existeActividad_Liquidacion_IVA_Predeterminada_Diferente(idIva))
        ' Asking from 9001's side finds the new activity as a different default.
        Assert.True(iva.existeActividad_Liquidacion_IVA_Predeterminada_Diferente(9001))
        iva.actualizarActividadPredeterminadaEnTodas("False")
        ' After every default flag is cleared, the lookup returns 0.
        Assert.Equal(0L, iva.getIDCodigoActividadPredeterminada())
        ' The combo text joins the code and the description with a space.
        Assert.Equal("9001 COMERCIO C", New clsActividades_Liquidacion_IVA().getActividadesLiquidacionIVA_Combo_DataSet().Tables(0).Select("ID = 9001")(0).Item("Descripción"))
        iva.eliminarActividadLiquidacionIVA(idIva)
        Assert.False(iva.existeActividad_Liquidacion_IVA(idIva))

        ' Provincial (DGR) activities.
        Dim dgr As New clsActividad_Liquidacion_DGR
        Assert.True(dgr.existeActividad_Liquidacion_DGR(9001))
        dgr.getActividad_Liquidacion_DGR(9001)
        dgr.setpredeterminada("True")
        dgr.actualizarActividad_Liquidacion_DGR(9001)
        Assert.Equal(9001L, dgr.getIDCodigoActividadPredeterminada())
        Assert.True(dgr.esActividad_Liquidacion_DGRRepetida("COMERCIO DGR C"))
        Assert.False(dgr.esActividad_Liquidacion_DGRRepetidaActualizar("COMERCIO DGR C", 9001))
        ' The test expects activity 9001 to be the only DGR activity.
        Assert.Equal(1, New clsActividades_Liquidacion_DGR().getActividadesLiquidacionDGR_DataSet().Tables(0).Rows.Count)

        ' Document types.
        Dim td As New clsTipo_Documento
        td.nuevoTipo_Documento()
        td.setdes_tipo_documento("DNI C")
        td.setcod_tipo_documento("96")
        td.seten_uso("False")
        td.setcan_caracteres_tipo_documento("8")
        ' The document type is stored as not in use, so the "True" list leaves it out until the
        ' update below.
        Assert.False(td.esTipoDocumentoRepetido("DNI C"))
        Assert.True(td.guardarTipo_Documento())
        Assert.True(td.esTipoDocumentoRepetido("DNI C"))
        ' As with activities, the new id is the highest one below 9000.
        Dim idTD As Long = CLng(Valor("SELECT MAX(id_tipo_documento) AS valor FROM tipos_documentos WHERE id_tipo_documento < 9000"))
        Assert.False(td.esTipoDocumentoRepetidaActualizar("DNI C", idTD))
        Assert.Equal(0, New clsTipos_Documentos().getTipos_Documentos_Dataset("True").Tables(0).Select("ID = " & idTD).Length)
        td.seten_uso("True")
        td.actualizarTipoDocumento(idTD)
        td.getTipoDocumento(idTD)
        Assert.Equal("True", td.geten_uso())
        Assert.Equal(1, New clsTipos_Documentos().getTipos_Documentos_Dataset("True").Tables(0).Select("ID = " & idTD).Length)
        td.eliminarTipoDocumento(idTD)

        ' Taxes with their type and account.
        Ejecutar("INSERT INTO tributos_tipos (id_tributo_tipo, cod_tributo_tipo, des_tributo_tipo) VALUES (9001, '99', 'OTROS C')")
        Ejecutar("INSERT INTO tributos (id_tributo, des_tributo, es_activo, fk_id_plan_de_cuenta, fk_id_tributo_tipo) VALUES (9001, 'TASA C', True, 9001, 9001), (9002, 'VIEJA C', False, 9001, 9001)")
        Assert.Equal(1, New clsTributos().getTributos_DataSet("True").Tables(0).Rows.Count)
        Assert.Equal(2, New clsTributos().getTributos_DataSet().Tables(0).Rows.Count)
        ' Taxes go before their types because each tax points at a type.
        Ejecutar("DELETE FROM tributos") : Ejecutar("DELETE FROM tributos_tipos")
        Quitar()
    End Sub

    ''' <summary>
    ''' Sales are totalled by ledger account over a date range, leaving out annulled vouchers.
    ''' Internal tax counts once per unit.
    ''' </summary>
    <Fact>
    Public Sub ImputacionContableDeLasVentas()
        Base() : Limpiar()
        Dim id1 As Long = NuevoComprobante("61")
        ' An internal tax of 3 on a quantity of 2 comes to 6, so it is per unit, as the totals
        ' below show.
        NuevoItem(id1, "2", "100", impInt:="3")
        NuevaPercepcion(id1, "4")
        Dim id2 As Long = NuevoComprobante("62")
        NuevoItem(id2, "1", "50")
        Call New clsComprobante_Venta().anularComprobante_Venta(id2)
        Dim cta As New clsCuentas_Imputacion_Items_Ventas
        Dim tot As DataTable = cta.getImputacionesContablesVentas_DataSet("2024-03-01", "2024-03-31").Tables(0)
        ' 200 net + 6 internal tax = 206. Neither VAT nor perception is included, and the annulled
        ' 50 is left out.
        Assert.Equal(206.0, CDbl(tot.Select("ID = 9001")(0).Item("Total")), 6)
        Dim det As DataTable = cta.getImputacionesContablesVentasDetallado_DataSet("2024-03-01", "2024-03-31", 9001, True).Tables(0)
        Assert.Equal(1, det.Rows.Count)
        Assert.Equal("Factura Z 0009-00000061", det.Rows(0).Item("Comprobante"))
        ' The detailed row adds VAT and perception: 200 + 42 + 6 + 4 = 252.
        Assert.Equal(252.0, CDbl(det.Rows(0).Item("Total")), 6)
        ' No vouchers fall in April, so there are no rows.
        Assert.Equal(0, cta.getImputacionesContablesVentas_DataSet("2024-04-01", "2024-04-30").Tables(0).Rows.Count)
        Limpiar() : Quitar()
    End Sub

    ''' <summary>
    ''' Products sold to a client over a period: two invoices each sell 2 of the same product, and
    ''' the second is annulled.
    ''' </summary>
    <Fact>
    Public Sub ProductosVendidosAlClienteSinLosComprobantesAnulados()
        Base() : Limpiar()
        ' Two invoices of 2 x 100 of the same product; the second one is cancelled.
        For Each nro As String In {"81", "82"}
            Dim idCV As Long = NuevoComprobante(nro)
            Dim pxi As New clsProducto_x_Item_Comprobante_Venta
            pxi.nuevoProducto_x_Item_Comprobante_Venta()
            pxi.setfk_id_producto("9001")
            pxi.setfk_id_item_comprobante_venta(CStr(NuevoItem(idCV, "2", "100")))
            Assert.True(pxi.guardarProducto_x_Item_Comprobante_Venta())
            ' The annulled invoice must not add its 2 units, leaving one row with a quantity of 2.
            If nro = "82" Then Assert.True(New clsComprobante_Venta().anularComprobante_Venta(idCV))
        Next
        Dim vendidos As DataTable = New clsProductos_x_Items_Comprobantes_Ventas().getProductosVendidosPorCliente_DataSet("True", "2024-03-01", "2024-03-31", 9001).Tables(0)
        Assert.Equal(1, vendidos.Rows.Count)
        Assert.Equal(2.0, CDbl(vendidos.Rows(0).Item("Cantidad")), 6)
        Limpiar() : Quitar()
    End Sub

    ''' <summary>
    ''' Several sales reports must add each perception row once per voucher, not once per item. 10
    ''' repeated for two items would give 20 and a total of 262.
    ''' </summary>
    <Fact>
    Public Sub InformesDeVentasSumanLasPercepcionesUnaVezPorComprobante()
        Base() : Limpiar()
        ' One invoice of two items of 1 x 100 (net 200, VAT 42) with two perception rows of 4 and 6.
        Dim idCV As Long = NuevoComprobante("71")
        NuevoItem(idCV, "1", "100")
        NuevoItem(idCV, "1", "100")
        NuevaPercepcion(idCV, "4")
        NuevaPercepcion(idCV, "6")
        Dim cvs As New clsComprobantes_Ventas
        ' Grouping by "PROVINCIA" names each row after the province; PROVINCIA C is province 9001
        ' from Base.
        Dim fila As DataRow = cvs.getComprobantes_Ventas_Agrupadas_DataSet("True", "2024-03-01", "2024-03-31", "PROVINCIA").Tables(0).Select("Provincia = 'PROVINCIA C'")(0)
        Assert.Equal(10.0, CDbl(fila.Item("Percepciones")), 6)
        Assert.Equal(252.0, CDbl(fila.Item("Total")), 6)
        fila = cvs.getComprobantes_Ventas_Agrupadas_por_Provincias_DataSet("2024-03-01", "2024-03-31").Tables(0).Select("Provincia = 'PROVINCIA C'")(0)
        Assert.Equal(10.0, CDbl(fila.Item("Percepciones")), 6)
        Assert.Equal(252.0, CDbl(fila.Item("Total")), 6)
        fila = cvs.getTotales_Comprobantes_Ventas_LibroIVA_DataSet(3, 2024, False).Tables(0).Rows(0)
        Assert.Equal(10.0, CDbl(fila.Item("Percepciones")), 6)
        Assert.Equal(252.0, CDbl(fila.Item("Total")), 6)
        ' This client listing shows the same 252 as the grouped reports.
        fila = cvs.getComprobantes_Ventas_x_idCliente_DesdeFechaPorTipoFecha_DataSet(9001, False, "").Tables(0).Rows(0)
        Assert.Equal(252.0, CDbl(fila.Item("Importe")), 6)
        ' Grouping by VAT status uses the name of tipos_iva 9001.
        fila = cvs.getComprobantes_Ventas_Agrupadas_Por_SituacionIVA_DataSet("True", "2024-03-01", "2024-03-31").Tables(0).Select("[Situación IVA] = 'RESP. INSCRIPTO C'")(0)
        Assert.Equal(10.0, CDbl(fila.Item("Percepciones")), 6)
        Assert.Equal(252.0, CDbl(fila.Item("Total")), 6)

        ' Overdue amount: 252 less a receipt of 50, each counted once for the two item rows.
        Ejecutar("INSERT INTO recibos_en_comprobantes_ventas (fk_id_comprobante_venta, imp_recibo_en_comprobante_venta) VALUES (@p0, 50)", idCV)
        ' 252 − 50 = 202: both the voucher total and the receipt count once even with two item
        ' rows.
        Assert.Equal(202.0, cvs.traerImporteVencidoComprobantes_Ventas_x_Cliente_HastaFecha(9001, "2024-05-01"), 6)
        Ejecutar("DELETE FROM recibos_en_comprobantes_ventas WHERE fk_id_comprobante_venta = @p0", idCV)

        ' An invoice issued in February and booked in March counts in the March group by VAT status.
        Dim idFeb As Long = NuevoComprobante("72", fecha:="2024-03-05")
        NuevoItem(idFeb, "1", "100")
        Ejecutar("UPDATE comprobantes_ventas SET fec_comprobante_venta = '2024-02-25' WHERE id_comprobante_venta = @p0", idFeb)
        fila = cvs.getComprobantes_Ventas_Agrupadas_Por_SituacionIVA_DataSet("True", "2024-03-01", "2024-03-31").Tables(0).Select("[Situación IVA] = 'RESP. INSCRIPTO C'")(0)
        Assert.Equal(2L, CLng(fila.Item("Cantidad")))
        ' The March group now counts 2 vouchers and 200 + 100 = 300 of net, so the grouping
        ' follows the accounting date.
        Assert.Equal(300.0, CDbl(fila.Item("Neto")), 6)
        Limpiar() : Quitar()
    End Sub

End Class
