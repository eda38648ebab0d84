''' <summary>
''' Area D: purchase vouchers, credit notes, purchase orders, supplier payments and income tax
''' withholdings, through the library as a caller uses it. Rows of other areas that the joins need
''' are set up with ids from 4001 and removed afterwards, with everything area D wrote.
''' </summary>
Public Class AreaD_ComprasTests
    Implements IDisposable

    ''' <summary>
    ''' Every table listed here is emptied completely, not only the rows with ids from 4001. Tests
    ''' lean on that: SELECT MAX(...) and MaximoValor() return the row the test just saved, and
    ''' COUNT(*) and unfiltered SELECTs see only the current test's rows. A new area D table that
    ''' tests write to belongs in this list, or its rows will outlive the test.
    ''' </summary>
    Private Shared ReadOnly TablasD As String() = {
        "ajustes_cuenta_corriente_proveedores", "cheques_en_pagos", "cheques_propios_en_pagos", "comprobantes_compras",
        "conceptos_compras", "conceptos_ordenes_de_compras_proveedores", "conceptos_x_items_comprobantes_compras",
        "conceptos_x_items_ordenes_de_compras_proveedores", "cuentas_imputacion_items_compras", "cuentas_imputacion_pagos_x_pagos",
        "efectivo_deposito_bancario_en_pagos", "efectivo_medio_de_pago_en_pagos", "impuestos_compras", "items_comprobantes_compras",
        "items_ordenes_de_compras_proveedores", "movimientos_cuenta_bancaria_en_pagos", "notas_creditos_compras",
        "notas_creditos_compras_en_pagos", "ordenes_de_compras_proveedores", "otro_medio_de_pago_en_pagos", "pagos",
        "pagos_en_ajustes_cuenta_corriente_proveedores", "pagos_en_comprobantes_compras", "pagos_saldos_sin_imputar_en_pago",
        "productos_x_items_comprobantes_compras", "productos_x_items_ordenes_de_compras_proveedores", "regimenes_especiales",
        "regimenes_especiales_x_comprobantes_compras", "retenciones_ganancias", "retenciones_ganancias_alicuotas",
        "tarjetas_creditos_propias_en_pagos", "tipos_comprobantes_compras", "tipos_no_gravados_compras", "tipos_pagos",
        "tipos_regimenes_compras"}

    ''' <summary>
    ''' Each entry is "table|id column". Limpiar splits it on the bar and deletes only rows whose id
    ''' is 4001 or more, so lower ids in these shared tables are left alone. A reference table that
    ''' a test inserts into with a fixed id from 4001 has to be listed here, or the row stays behind
    ''' for later tests.
    ''' </summary>
    Private Shared ReadOnly Referencias As String() = {
        "proveedores|id_proveedor", "operarios|id_operario", "productos_depositos|id_producto_deposito",
        "condiciones_compra|id_condicion_compra", "monedas|id_moneda", "planes_de_cuentas|id_plan_de_cuenta",
        "productos|id_producto", "transportes|id_transporte", "cajas|id_caja", "efectivo_medio_de_pago|id_efectivo_medio_de_pago",
        "cheques|id_cheque", "cheques_propios|id_cheque_propio", "movimientos_cuentas_bancarias|id_movimiento_cuenta_bancaria",
        "cuentas_bancarias|id_cuenta_bancaria", "bancos|id_banco", "otro_medio_de_pago|id_otro_medio_de_pago",
        "efectivo_deposito_bancario|id_efectivo_deposito_bancario"}

    ''' <summary>
    ''' xUnit builds a new instance of this class for each test, so this runs before every test.
    ''' Limpiar comes first so leftovers of an earlier run don't clash with the fixed ids inserted
    ''' next. The inserts are the shared reference rows that every helper below points at with
    ''' "4001".
    ''' </summary>
    Public Sub New()
        Limpiar()
        ' Supplier 4001 is the one every voucher, payment and withholding helper uses. Its
        ' business name and first mail are read back through joins in the voucher, order and
        ' withholding tests.
        Ejecutar("INSERT INTO proveedores (id_proveedor, raz_soc_proveedor, nom_fan_proveedor, cuit_proveedor, mail1_proveedor, mail2_proveedor) VALUES (4001, 'PROVEEDOR UNO', 'UNO', '20-1', 'a@b', 'c@d')")
        Ejecutar("INSERT INTO operarios (id_operario, des_operario) VALUES (4001, 'OPERARIO')")
        Ejecutar("INSERT INTO productos_depositos (id_producto_deposito, des_producto_deposito) VALUES (4001, 'CENTRAL')")
        Ejecutar("INSERT INTO condiciones_compra (id_condicion_compra, des_condicion_compra) VALUES (4001, 'CONTADO')")
        Ejecutar("INSERT INTO monedas (id_moneda, des_moneda) VALUES (4001, 'PESO')")
        Ejecutar("INSERT INTO planes_de_cuentas (id_plan_de_cuenta, des_plan_de_cuenta, cod_plan_de_cuenta) VALUES (4001, 'COMPRAS', '51')")
        Ejecutar("INSERT INTO productos (id_producto, cod_producto, des_producto) VALUES (4001, 'P1', 'TORNILLO'), (4002, 'P2', 'TUERCA')")
        ' Type 4001 is an invoice and type 4002 a credit note (es_nc true,
        ' en_cuenta_corriente_suma false). Both have letter A and es_ctacte true, which is why the
        ' listing filtered by "True" returns two types and the credit-note filter returns only
        ' 'NOTA CREDITO A'.
        Ejecutar("INSERT INTO tipos_comprobantes_compras (id_tipo_comprobante_compra, des_tipo_comprobante_compra, letra, es_nc, es_ctacte, stock, en_cuenta_corriente_suma, discrimina_iva, se_incluye_en_libro_iva) " &
                 "VALUES (4001, 'FACTURA A', 'A', false, true, true, true, true, true), (4002, 'NOTA CREDITO A', 'A', true, true, true, false, true, true)")
        ' GuardarPago always uses type 4001, the current-account one. The card test moves one
        ' payment to 4002, so totals filtered by "True" drop that payment's 30.
        Ejecutar("INSERT INTO tipos_pagos (id_tipo_pago, des_tipo_pago, es_ctacte) VALUES (4001, 'ORDEN DE PAGO', true), (4002, 'PAGO CONTADO', false)")
    End Sub

    ''' <summary>
    ''' xUnit disposes the test instance after each test, whether it passed or failed, so the rows a
    ''' test wrote are removed even when an assertion stops it early.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Limpiar()
    End Sub

    ''' <summary>
    ''' TablasD is cleared before Referencias. By the time a reference row such as supplier 4001 is
    ''' deleted, no area D row still points at it.
    ''' </summary>
    Private Shared Sub Limpiar()
        For Each t In TablasD
            ' The table name comes from the fixed array above; no outside value reaches this
            ' statement.
            Ejecutar("DELETE FROM " & t)
        Next
        For Each r In Referencias
            Dim p = r.Split("|"c)
            ' For "monedas|id_moneda" this runs "DELETE FROM monedas WHERE id_moneda >= 4001".
            Ejecutar("DELETE FROM " & p(0) & " WHERE " & p(1) & " >= 4001")
        Next
        ' The own card gets a serial id, so it goes by its description.
        Ejecutar("DELETE FROM tarjetas_creditos_propias WHERE des_tarjeta_credito_propia = 'CORPORATIVA D'")
    End Sub

    ''' <summary>Saves a voucher of the type given with its number and returns its id.</summary>
    Private Function GuardarComprobante(ByVal idTipo As Long, ByVal nro As Long, ByVal porcDesc As String) As Long
        ' The helper uses a fresh object, so no field set by an earlier save carries over. Every
        ' save in this file calls the matching nuevo... method before any setter, and the tests
        ' keep that order.
        Dim cc As New clsComprobante_Compra
        cc.nuevoComprobante_Compra()
        ' All dates are ISO strings. The voucher date falls inside the March range of the
        ' imputation report test. The reports test moves single vouchers with an UPDATE because
        ' this date is fixed.
        cc.setfec_comprobante_compra("2024-03-05")
        cc.setfec_contab_comprobante_compra("2024-03-06")
        cc.setfec_venc_comprobante_compra("2024-04-05")
        ' Branch "3" is the one the duplicate and highest-number checks query with.
        cc.setnro_suc_comprobante_compra("3")
        cc.setnro_comprobante_compra(CStr(nro))
        ' The state is read back as "activo". Voiding changes it, after which the voucher can't be
        ' voided again and its total reads 0.
        cc.setestado_comprobante_compra_a_activo()
        cc.setnro_remito_comprobante_compra("R-1")
        ' The single quote is deliberate: the first test reads "O'Brien" back unchanged, so a
        ' quote in free text has to survive both save and load.
        cc.setobs_comprobante_compra("O'Brien")
        ' porcDesc is the voucher-level discount. The first test passes "5" and the worked total
        ' depends on it; every other caller passes "0".
        cc.setporc_desc_comprobante_compra(porcDesc)
        cc.setporcentaje_descuento_pago_termino("0")
        ' Flags go in as the strings "True"/"False"; the setters take strings, not Booleans.
        cc.setstock("True")
        cc.setgenera_cta_cte("True")
        cc.setfk_id_moneda("4001")
        cc.setimp_moneda("1")
        cc.setfk_id_operario("4001")
        cc.setfk_id_producto_deposito("4001")
        ' The caller picks 4001 for an invoice or 4002 for a credit note. The type decides esNC
        ' and which lists and sums the voucher shows up in.
        cc.setfk_id_tipo_comprobante_compra(CStr(idTipo))
        cc.setfk_id_proveedor("4001")
        cc.setfk_id_condicion_compra("4001")
        ' The assert sits inside the helper, so a failed save stops the test here rather than
        ' returning a wrong id.
        Assert.True(cc.guardarComprobante_Compra())
        ' The id is taken as the largest voucher id. That is right only because
        ' comprobantes_compras starts empty and this is the row just saved.
        Return CLng(New clsComprobantes_Compras().MaximoValor())
    End Function

    ''' <summary>Saves one item of a voucher and returns its id.</summary>
    Private Function GuardarItem(ByVal idCC As Long, ByVal can As String, ByVal neto As String, ByVal iva As String, ByVal interno As String, ByVal desc As String, ByVal idCuenta As Long, ByVal idNoGravado As String) As Long
        ' Amounts go in as strings exactly as the caller wrote them. The discount percentage is
        ' passed through unchanged, and the tests use both negative and positive values.
        Dim it As New clsItem_Comprobante_Compra
        it.nuevoItem_Comprobante_Compra()
        it.setcan_item_comprobante_compra(can)
        it.setimp_neto_item_comprobante_compra(neto)
        it.setporc_iva_item_comprobante_compra(iva)
        it.setimp_int_item_comprobante_compra(interno)
        it.setporc_desc_item_comprobante_compra(desc)
        it.setfk_id_comprobante_compra(CStr(idCC))
        ' Callers pass "" when the item has no non-taxed type. The first test checks that such an
        ' item still saves, reads back "" in that column and still loads.
        it.setfk_id_tipo_no_gravado_compra(idNoGravado)
        ' Plan 4001 is 'COMPRAS', which the item reads back as its plan description through a
        ' join.
        it.setfk_id_plan_de_cuenta("4001")
        ' idCuenta has to be a saved imputation account. The account tests use this link to decide
        ' whether an account is in use by any item.
        it.setfk_id_cuenta_imputacion_item_compra(CStr(idCuenta))
        Assert.True(it.guardarItem_Comprobante_Compra())
        ' Same largest-id rule as for vouchers: items_comprobantes_compras is emptied before each
        ' test.
        Return CLng(New clsItems_Comprobantes_Compras().MaximoValor())
    End Function

    ''' <summary>
    ''' The save result isn't asserted here. The id comes from MAX over
    ''' cuentas_imputacion_items_compras, which Limpiar empties, so it is the account just written.
    ''' </summary>
    Private Function GuardarCuentaImputacion(ByVal des As String) As Long
        Dim ci As New clsCuenta_Imputacion_Items_Compras
        ci.nuevaCuenta_Imputacion_Item_Compra()
        ci.setdes_cuenta_imputacion_item_compra(des)
        ci.setdes_grupo_estado_resultado("GASTOS")
        ci.setorden_grupo_estado_resultado("1")
        ci.guardarCuenta_Imputacion_Item_Compra()
        Return CLng(Valor("SELECT MAX(id_cuenta_imputacion_item_compra) AS valor FROM cuentas_imputacion_items_compras"))
    End Function

    ''' <summary>
    ''' Covers the voucher's full life: items with product and concept links, a special regime, the
    ''' computed total, loading, updating, voiding and deleting.
    ''' </summary>
    <Fact>
    Public Sub ComprobanteCompraConItemsProductosConceptosRegimenYTotal()
        Dim idCuenta = GuardarCuentaImputacion("MERCADERIA")
        ' The non-taxed type exists only so item 1 has one to point at. Its id is read back with
        ' MAX because the save returns none.
        Dim ngc As New clsTipo_No_Gravado_Compra
        ngc.nuevoTipo_No_Gravado_Compra()
        ngc.setdes_tipo_no_gravado_compra("EXENTO")
        ngc.setfk_id_plan_de_cuenta("4001")
        ngc.guardarTipo_No_Gravado_Compra()
        Dim idNG = Valor("SELECT MAX(id_tipo_no_gravado_compra) AS valor FROM tipos_no_gravados_compras")

        ' Type 4001, number 12, with a 5 % voucher discount that goes into both items' amounts.
        Dim idCC = GuardarComprobante(4001, 12, "5")
        ' The example of getImporteTotalComprobante: 2 x 100, item -10 %, voucher 5 %, IVA 21 %,
        ' internal tax 3 a unit: 189 + 39.69 + 6 = 234.69; a second item 1 x 50 with IVA 10.5 %.
        Dim idItem1 = GuardarItem(idCC, "2", "100", "21", "3", "-10", idCuenta, idNG)
        ' For this second item: 50 with the 5 % voucher discount is 52.5, and with 10.5 % IVA it
        ' is 58.0125.
        Dim idItem2 = GuardarItem(idCC, "1", "50", "10.5", "0", "0", idCuenta, "")
        ' The column is read straight from the table, with no join, to see what was stored for an
        ' item saved without a non-taxed type.
        Assert.Equal("", Valor("SELECT fk_id_tipo_no_gravado_compra AS valor FROM items_comprobantes_compras WHERE id_item_comprobante_compra = " & idItem2))

        ' Only item 1 gets a product link.
        Dim pxi As New clsProducto_x_Item_Comprobante_Compra
        pxi.nuevoProducto_x_Item_Comprobante_Compra()
        pxi.setfk_id_producto("4001")
        pxi.setfk_id_item_comprobante_compra(CStr(idItem1))
        Assert.True(pxi.guardarProducto_x_Item_Comprobante_Compra())
        ' The check runs with product ids. 4001 is linked and 4002 exists in productos but has no
        ' link, so a true result needs the link, not just the product.
        Assert.True(pxi.existeProducto_en_Item_Comprobante_Compra(4001))
        Assert.False(pxi.existeProducto_en_Item_Comprobante_Compra(4002))

        ' The concept's id is read through MaximoValor of its collection class, the same
        ' largest-id pattern as vouchers.
        Dim concepto As New clsConcepto_Compra
        concepto.nuevoConcepto_Compra()
        concepto.setdes_concepto_compra("FLETE")
        Assert.True(concepto.guardarConcepto_Compra())
        Dim idConcepto = CLng(New clsConceptos_Compras().MaximoValor())
        Dim cxi As New clsConcepto_x_Item_Comprobante_Compra
        cxi.nuevoConcepto_x_Item_Comprobante_Compra()
        cxi.setfk_id_concepto_compra(CStr(idConcepto))
        cxi.setfk_id_item_comprobante_compra(CStr(idItem2))
        Assert.True(cxi.guardarConcepto_x_Item_Comprobante_Compra())
        ' This check takes the item id; item 2 is the one the concept was linked to.
        Assert.True(cxi.existeConcepto_x_Item_Comprobante_Compra(idItem2))
        Assert.Equal("FLETE", concepto.getdes_concepto(idConcepto))

        ' The tax and the regime type are saved only so the special regime has rows to point at;
        ' both ids are read back with MAX.
        Dim imp As New clsImpuesto_Compra
        imp.nuevoImpuesto_Compra()
        imp.setdes_impuesto_compra("INGRESOS BRUTOS")
        imp.guardarImpuesto_Compra()
        Dim trc As New clsTipo_Regimen_Compra
        trc.nuevoTipo_Regimen_Compra()
        trc.setdes_tipo_regimen_compra("PERCEPCION")
        trc.guardarTipo_Regimen_Compra()
        Dim re As New clsRegimen_Especial
        re.nuevoRegimenEspecial()
        re.setcod_regimen_especial("IB1")
        re.setdes_regimen_especial("PERCEPCION IB")
        re.setfk_id_plan_de_cuenta("4001")
        re.setfk_id_impuesto_compra(Valor("SELECT MAX(id_impuesto_compra) AS valor FROM impuestos_compras"))
        re.setfk_id_tipo_regimen_compra(Valor("SELECT MAX(id_tipo_regimen_compra) AS valor FROM tipos_regimenes_compras"))
        re.guardarRegimenEspecial()
        Dim idRE = Valor("SELECT MAX(id_regimen_especial) AS valor FROM regimenes_especiales")
        ' The voucher-to-regime link carries the amount 10 that the voucher total adds once.
        Dim rxc As New clsRegimen_Especial_x_Comprobante_Compra
        rxc.nuevoregimen_especial_x_comprobante_compra()
        rxc.setfk_id_comprobante_compra(CStr(idCC))
        rxc.setfk_id_regimen_especial(idRE)
        rxc.setimp_regimen_especial_x_comprobante_compra("10")
        rxc.guardarRegimen_Especial_x_Comprobante_Compra()

        ' 234.69 + (50 + 2.5 voucher %) * 1.105 = 292.7025, plus the special regime 10 once.
        Dim items As New clsItems_Comprobantes_Compras
        ' The last argument is xUnit's precision, here four decimal places, which absorbs
        ' floating-point error in 302.7025.
        Assert.Equal(302.7025, items.getImporteTotalComprobante(idCC), 4)
        ' The item DataSet names its table "TablaMultiple", and it has one row per item: two here.
        Assert.Equal(2, items.getItems_Comprobantes_Compras_DataSet(idCC).Tables("TablaMultiple").Rows.Count)
        ' A second link of 4 on the same regime; each link is loaded by its own id.
        Dim idRxc1 = CLng(Valor("SELECT MAX(id_regimen_especial_x_comprobante_compra) AS valor FROM regimenes_especiales_x_comprobantes_compras"))
        ' The same object is saved again with only the amount changed, without calling nuevo. This
        ' produces a second link row, as the new MAX id read just after shows.
        rxc.setimp_regimen_especial_x_comprobante_compra("4")
        rxc.guardarRegimen_Especial_x_Comprobante_Compra()
        Dim idRxc2 = CLng(Valor("SELECT MAX(id_regimen_especial_x_comprobante_compra) AS valor FROM regimenes_especiales_x_comprobantes_compras"))
        ' Loading link 1 while the object still holds the 4 set above must give back 10. So this
        ' load overwrites the object's fields from the stored row.
        rxc.getregimen_especial_x_comprobante_compra(idRxc1)
        Assert.Equal(idRxc1 & "|10", rxc.getid_regimen_especial_x_comprobante_compra() & "|" & rxc.getimp_regimen_especial_x_comprobante_compra())
        rxc.getregimen_especial_x_comprobante_compra(idRxc2)
        Assert.Equal(idRxc2 & "|4", rxc.getid_regimen_especial_x_comprobante_compra() & "|" & rxc.getimp_regimen_especial_x_comprobante_compra())

        ' A separate object is loaded by id. The supplier's name comes from a join with
        ' proveedores.
        Dim cc As New clsComprobante_Compra
        cc.getComprobante_Compra(idCC)
        Assert.Equal("PROVEEDOR UNO", cc.getraz_soc_proveedor())
        Assert.Equal("O'Brien", cc.getobs_comprobante_compra())
        Assert.Equal("activo", cc.getestado_comprobante_compra())
        ' esNC goes by the voucher's type: 4001 has es_nc false.
        Assert.False(cc.esNC(idCC))

        Dim item As New clsItem_Comprobante_Compra
        item.getItem_Comprobante_Compra(idItem1)
        ' The quantity saved as "2" comes back as the number 2.0.
        Assert.Equal(2.0, item.getcan_item_comprobante_compra())
        ' The account and plan descriptions come from joins through the item's account and plan
        ' ids.
        Assert.Equal("MERCADERIA", item.getdes_cuenta_imputacion_item_compra())
        Assert.Equal("COMPRAS", item.getdes_plan_de_cuenta())
        ' The second item has no non-taxed type and still loads.
        item.getItem_Comprobante_Compra(idItem2)
        ' Reloading the same object with item 2 replaces the id and net amount it held for item 1.
        Assert.Equal(idItem2, item.getid_item_comprobante_compra())
        Assert.Equal(50.0, item.getimp_neto_item_comprobante_compra())
        ' Both items use idCuenta, so the check is true.
        Assert.True(item.existeCuentaImputacion_en_Item(idCuenta))

        ' The voucher is listed for its supplier, updated, then voided: a voided voucher has no total.
        Dim lista = New clsComprobantes_Compras().getComprobantes_Compras_DataSet("True")
        ' Only one voucher exists in this test, so the list has one row.
        Assert.Equal(1, lista.Tables(0).Rows.Count)
        ' The number changes to 13. The three dates are set again in ISO form before the update
        ' instead of relying on what the load left in the object.
        cc.setnro_comprobante_compra("13")
        cc.setfec_comprobante_compra("2024-03-05")
        cc.setfec_contab_comprobante_compra("2024-03-06")
        cc.setfec_venc_comprobante_compra("2024-04-05")
        Assert.True(cc.actualizarComprobante_Compra(idCC))
        ' The SELECT has no WHERE because the table holds only this voucher.
        Assert.Equal("13", Valor("SELECT nro_comprobante_compra AS valor FROM comprobantes_compras"))
        ' An active voucher can be voided. Once voided, the same check reports false and the total
        ' built from its items drops to 0.
        Assert.True(cc.esPosible_Anular_Comprobante_Compra(idCC))
        cc.anularComprobante_Compra(idCC)
        Assert.False(cc.esPosible_Anular_Comprobante_Compra(idCC))
        Assert.Equal(0.0, items.getImporteTotalComprobante(idCC))

        ' Items are removed by voucher id before the voucher they belong to.
        Assert.True(item.eliminarItem_Comprobante_Compra_x_idComprobanteCompra(idCC))
        Assert.True(cc.eliminarComprobante_Compra(idCC))
        ' Valor returns the single column aliased valor as text, so the count compares with "0".
        Assert.Equal("0", Valor("SELECT COUNT(*) AS valor FROM comprobantes_compras"))
    End Sub

    <Fact>
    Public Sub ComprobanteRepetidoCuentaYTiposRepetidos()
        ' The account is saved under the description "SERVICIOS", which the repeat check looks up
        ' below.
        Dim idCuenta = GuardarCuentaImputacion("SERVICIOS")
        Dim ci As New clsCuenta_Imputacion_Items_Compras
        ' The repeat check matches on the description text; "OTRA" was never saved.
        Assert.True(ci.esCuenta_Imputacion_Item_CompraRepetida("SERVICIOS"))
        Assert.False(ci.esCuenta_Imputacion_Item_CompraRepetida("OTRA"))
        ' The account isn't yet used by any item, so the check is false before the item below is
        ' saved.
        Assert.False(ci.existeItem_en_Cuenta_Imputacion_Item_Compra(idCuenta))

        Dim idCC = GuardarComprobante(4001, 50, "0")
        GuardarItem(idCC, "1", "10", "21", "0", "0", idCuenta, "")
        ' The account is now used by an item, so the check reports it.
        Assert.True(ci.existeItem_en_Cuenta_Imputacion_Item_Compra(idCuenta))

        ' Same number, branch, type, letter and supplier is a duplicate; the voucher itself is not
        ' a duplicate of itself when it is edited.
        Dim cc As New clsComprobante_Compra
        ' Arguments are branch 3, number 50 and letter "A", followed by two ids that are both 4001
        ' here (the type and the supplier GuardarComprobante uses), so this call doesn't tell
        ' those two apart.
        Assert.True(cc.existeComprobante_Compra(3, 50, "A", 4001, 4001))
        ' After a duplicate is found, the message is kept on the object and compared word for
        ' word, including the space before "!".
        Assert.Equal("El comprobante con este número ya ha sido cargado !", cc.getMensajedeError())
        ' Changing only the number (51) or only the letter ("B") is enough for no duplicate to be
        ' found.
        Assert.False(cc.existeComprobante_Compra(3, 51, "A", 4001, 4001))
        Assert.False(cc.existeComprobante_Compra(3, 50, "B", 4001, 4001))
        ' Passing the voucher's own id leaves that row out of the search, so editing voucher 50
        ' doesn't flag itself.
        Assert.False(cc.existeComprobante_Compra_Actualizar(3, 50, "A", 4001, 4001, idCC))
        ' This variant takes no letter, only branch, number and the two ids.
        Assert.True(cc.existeComprobante_Compra_x_Proveedor(3, 50, 4001, 4001))
        ' A lower number (40) is saved after 50, so the next line has to return the highest
        ' number, not the latest one saved.
        GuardarComprobante(4001, 40, "0")
        Assert.Equal(50L, cc.getMayor_Nro_Comprobante(3, "A"))
        ' A branch with no vouchers gives 0.
        Assert.Equal(0L, cc.getMayor_Nro_Comprobante(9, "A"))

        Dim ngc As New clsTipo_No_Gravado_Compra
        ngc.nuevoTipo_No_Gravado_Compra()
        ngc.setdes_tipo_no_gravado_compra("EXENTO")
        ngc.setfk_id_plan_de_cuenta("4001")
        ngc.guardarTipo_No_Gravado_Compra()
        ' Non-taxed types and taxes are checked for repeats by description.
        Assert.True(ngc.esTipoRepetido("EXENTO"))
        Assert.False(ngc.esTipoRepetido("NO GRAVADO"))
        Dim imp As New clsImpuesto_Compra
        imp.nuevoImpuesto_Compra()
        imp.setdes_impuesto_compra("IVA")
        imp.guardarImpuesto_Compra()
        Assert.True(imp.esTipoRepetido("IVA"))
        Dim re As New clsRegimen_Especial
        re.nuevoRegimenEspecial()
        re.setcod_regimen_especial("R1")
        re.setdes_regimen_especial("RETENCION IVA")
        re.setfk_id_plan_de_cuenta("4001")
        re.setfk_id_impuesto_compra(Valor("SELECT MAX(id_impuesto_compra) AS valor FROM impuestos_compras"))
        ' The regime type id is "0" here; the code/description check below doesn't use it.
        re.setfk_id_tipo_regimen_compra("0")
        re.guardarRegimenEspecial()
        ' The check is true for code "R1" even though "OTRO" differs from the saved description,
        ' so in this case a matching code alone is enough.
        Assert.True(re.existeRegimen_Especial("R1", "OTRO"))
        Assert.False(re.existeRegimen_Especial("R2", "OTRO"))
        ' Types listed for current account, then only the credit-note ones.
        Dim tipos As New clsTipos_Comprobantes_Compras
        ' With "True" both seeded types come back, since both have es_ctacte true.
        Assert.Equal(2, tipos.getTipos_Comprobantes_Compras_DataSet("True").Tables(0).Rows.Count)
        ' Passing "" first and "True" second selects the credit-note types. The description comes
        ' back under the column alias "Comprobante".
        Assert.Equal("NOTA CREDITO A", tipos.getTipos_Comprobantes_Compras_DataSet("", "True").Tables(0).Rows(0).Item("Comprobante"))
    End Sub

    ''' <summary>Saves a special regime of the amount given on a voucher.</summary>
    Private Sub GuardarRegimen(ByVal idCC As Long, ByVal importe As String)
        ' The regime id is "0". The tests that use this helper check only how the amount is added
        ' into totals and payments.
        Dim rxc As New clsRegimen_Especial_x_Comprobante_Compra
        rxc.nuevoregimen_especial_x_comprobante_compra()
        rxc.setfk_id_comprobante_compra(CStr(idCC))
        rxc.setfk_id_regimen_especial("0")
        rxc.setimp_regimen_especial_x_comprobante_compra(importe)
        rxc.guardarRegimen_Especial_x_Comprobante_Compra()
    End Sub

    ''' <summary>
    ''' The regime has to be added once per voucher and not once per item line, in grouped totals,
    ''' province groups and the supplier ranking; the supplier's list is ordered by date.
    ''' </summary>
    <Fact>
    Public Sub InformesDeComprasRegimenUnaVezPorComprobanteYOrdenPorFecha()
        ' Supplier 4002 gets a province and 4001 has none, which gives two groups when grouping by
        ' PROVINCIA. Limpiar removes it with the other ids from 4001.
        Ejecutar("INSERT INTO proveedores (id_proveedor, raz_soc_proveedor, cuit_proveedor, prov_proveedor) VALUES (4002, 'PROVEEDOR DOS', '20-2', 'SANTA FE')")
        Dim idCuenta = GuardarCuentaImputacion("MERCADERIA")
        ' Supplier 4001: two items of 10 with a regime of 15 in March, one item of 5 in February
        ' (40 in all); supplier 4002: one item of 45.
        Dim idMarzo = GuardarComprobante(4001, 60, "0")
        GuardarItem(idMarzo, "1", "10", "0", "0", "0", idCuenta, "")
        GuardarItem(idMarzo, "1", "10", "0", "0", "0", idCuenta, "")
        GuardarRegimen(idMarzo, "15")
        Dim idFebrero = GuardarComprobante(4001, 61, "0")
        GuardarItem(idFebrero, "1", "5", "0", "0", "0", idCuenta, "")
        ' GuardarComprobante always dates vouchers 2024-03-05, so the February voucher is moved by
        ' a direct UPDATE.
        Ejecutar("UPDATE comprobantes_compras SET fec_comprobante_compra = '2024-02-10' WHERE id_comprobante_compra = " & idFebrero)
        Dim idDos = GuardarComprobante(4001, 62, "0")
        GuardarItem(idDos, "1", "45", "0", "0", "0", idCuenta, "")
        ' The helper always uses supplier 4001, so this voucher is moved to 4002 after saving.
        Ejecutar("UPDATE comprobantes_compras SET fk_id_proveedor = 4002 WHERE id_comprobante_compra = " & idDos)

        Dim compras As New clsComprobantes_Compras
        ' Without a grouping field the totals come in one row; the regime counts once.
        Dim total As DataTable = compras.getComprobantes_Compras_Agrupadas_DataSet("True").Tables(0)
        Assert.Equal(1, total.Rows.Count)
        ' Named columns like "Reg. Esp." and "Total" are the report's aliases, so renaming them in
        ' the query breaks these reads.
        Assert.Equal(15.0, CDbl(total.Rows(0).Item("Reg. Esp.")), 6)
        Assert.Equal(85.0, CDbl(total.Rows(0).Item("Total")), 6)
        ' The two empty arguments skip optional parameters. The assertion fixes the row order as
        ' 45 for 4002, then 40 for 4001 (10 + 10 + 5 + the regime 15).
        Dim porProvincia As DataTable = compras.getComprobantes_Compras_Agrupadas_DataSet("True", , , "PROVINCIA").Tables(0)
        Assert.Equal({45.0, 40.0}, porProvincia.Rows.Cast(Of DataRow).Select(Function(r) CDbl(r.Item("Total"))).ToArray())

        ' The supplier's vouchers come by date, February before March.
        Dim lista = compras.getComprobantes_Compras_x_idProveedor_DesdeFecha_DataSet(4001, False, "", "True").Tables(0)
        ' Vouchers come back by ID in date order: the February one first, though it was saved
        ' after the March one.
        Assert.Equal({idFebrero, idMarzo}, lista.Rows.Cast(Of DataRow).Select(Function(r) CLng(r.Item("ID"))).ToArray())

        ' Ranked by net plus regimes: 4002 with 45 before 4001 with 40.
        Dim top = New clsItems_Comprobantes_Compras().getTopComprasProveedores_Dataset("True", #2/1/2024#, #3/31/2024#, 10).Tables(0)
        ' 4002 ranks first with 45; 4001 has 10 + 10 + 5 + 15 = 40, again with the regime counted
        ' once.
        Assert.Equal({4002L, 4001L}, top.Rows.Cast(Of DataRow).Select(Function(r) CLng(r.Item("ID"))).ToArray())
    End Sub

    <Fact>
    Public Sub ImputacionesPorEstadoResultadoSinCuentaCorriente()
        ' Type 4003 has es_ctacte false, unlike the seeded types, so the report's include flag has
        ' something to exclude.
        Ejecutar("INSERT INTO tipos_comprobantes_compras (id_tipo_comprobante_compra, des_tipo_comprobante_compra, letra, es_nc, es_ctacte, stock, en_cuenta_corriente_suma, discrimina_iva, se_incluye_en_libro_iva) " &
                 "VALUES (4003, 'TICKET', 'X', false, false, true, false, false, true)")
        Dim idCuenta = GuardarCuentaImputacion("MERCADERIA")
        ' The invoice item is 100 net with 21 % IVA. The report's Total is 100, so it sums net
        ' amounts without IVA.
        GuardarItem(GuardarComprobante(4001, 80, "0"), "1", "100", "21", "0", "0", idCuenta, "")
        GuardarItem(GuardarComprobante(4003, 81, "0"), "1", "40", "0", "0", "0", idCuenta, "")

        ' Without current-account types included only the current-account voucher counts.
        Dim ci As New clsCuentas_Imputacion_Items_Compras
        ' With False only the current-account voucher counts. Both vouchers use the same account,
        ' so there is one row either way.
        Dim sinCtaCte = ci.getImputacionesContablesCompras_x_EstadoResultado_DataSet("2024-03-01", "2024-03-31", False, "", "").Tables(0)
        Assert.Equal(1, sinCtaCte.Rows.Count)
        Assert.Equal(100.0, CDbl(sinCtaCte.Rows(0).Item("Total")), 6)
        ' With True the ticket's 40 is added: 100 + 40 = 140.
        Dim todos = ci.getImputacionesContablesCompras_x_EstadoResultado_DataSet("2024-03-01", "2024-03-31", True, "", "").Tables(0)
        Assert.Equal(140.0, CDbl(todos.Rows(0).Item("Total")), 6)
    End Sub

    <Fact>
    Public Sub NotaCreditoCompraSobreUnComprobante()
        Dim idCuenta = GuardarCuentaImputacion("MERCADERIA")
        Dim idOriginal = GuardarComprobante(4001, 70, "0")
        ' The original's own items don't enter any of the note sums below; they sum only the notes
        ' linked to it.
        GuardarItem(idOriginal, "3", "100", "21", "0", "0", idCuenta, "")
        ' Type 4002 makes this voucher a credit note for esNC and the credit-note lists.
        Dim idNC = GuardarComprobante(4002, 1, "0")
        ' The example of getSumaImporte: 2 x 100, IVA 21, 10 %, internal 5 = 272; a second item 1 x 10.
        GuardarItem(idNC, "2", "100", "21", "5", "10", idCuenta, "")
        ' The note is 272 + 10 = 282, the sum checked below.
        GuardarItem(idNC, "1", "10", "0", "0", "0", idCuenta, "")

        Dim nc As New clsNota_Credito_Compra
        nc.nuevaNota_Credito_Compra()
        ' The link row ties the note's voucher to the original voucher it credits.
        nc.setfk_id_comprobante_compra(CStr(idOriginal))
        nc.setfk_id_comprobante_nota_credito_compra(CStr(idNC))
        Assert.True(nc.guardarNota_Credito_Compra())
        Assert.True(nc.existeNotaCredito_x_Comprobante_Compras(idOriginal))
        Assert.True(nc.existeNota_Credito_Activa_x_Comprobante_Compras(idOriginal))
        ' Looking up by the note's voucher id returns the original's id.
        Assert.Equal(idOriginal, nc.traer_idComprobanteOriginal_x_id_comprobante_nota_credito(idNC))
        Assert.True(New clsComprobante_Compra().esNC(idNC))
        Dim notas As New clsNotas_Creditos_Compras
        Assert.Equal(282.0, notas.getSumaImporte_Notas_Creditos_Compras_x_ComprobanteCompra(idOriginal), 6)
        ' The editing variant leaves out the note given. It is the only note, so the sum is 0.
        Assert.Equal(0.0, notas.getSumaImporte_Notas_Creditos_Compras_x_ComprobanteCompraEditar(idOriginal, idNC), 6)
        ' Only the note is listed for supplier 4001; the original is type 4001 and is not a credit
        ' note.
        Assert.Equal(1, New clsComprobantes_Compras().getNotas_Creditos_Compras_x_Proveedor_DataSet("True", 4001).Tables(0).Rows.Count)

        ' A note marked as used in a payment but in none is set back to free.
        Assert.True(nc.actualizarNotaCreditoCompra_en_Pago_TRUE(idNC))
        ' The flag is read straight from the table and comes back as the text "True".
        Assert.Equal("True", Valor("SELECT en_pago AS valor FROM notas_creditos_compras"))
        ' No notas_creditos_compras_en_pago row exists in this test, so the sweep finds the note
        ' marked but used nowhere and resets it.
        nc.actualizarNotasCreditosCompras_Sueltas()
        Assert.Equal("False", Valor("SELECT en_pago AS valor FROM notas_creditos_compras"))

        ' A voided note no longer counts against the voucher.
        Dim cc As New clsComprobante_Compra
        ' A note is voided through the voucher class, by the note's voucher id.
        cc.anularComprobante_Compra(idNC)
        Assert.False(nc.existeNota_Credito_Activa_x_Comprobante_Compras(idOriginal))
        Assert.Equal(0.0, notas.getSumaImporte_Notas_Creditos_Compras_x_ComprobanteCompra(idOriginal))
        ' Deletion also goes by the note's voucher id, and the link to the original goes with it.
        Assert.True(nc.eliminarNota_Credito_Compra(idNC))
        Assert.False(nc.existeNotaCredito_x_Comprobante_Compras(idOriginal))
    End Sub

    <Fact>
    Public Sub OrdenDeCompraConItemsProductosConceptosYTotal()
        ' The transport row exists only so the order's join can return 'EXPRESO'. Limpiar removes
        ' it through the transportes entry.
        Ejecutar("INSERT INTO transportes (id_transporte, des_transporte) VALUES (4001, 'EXPRESO')")
        Dim oc As New clsOrden_de_Compra_Proveedor
        oc.nuevoOrden_de_Compra()
        oc.setfec_orden_de_compra_proveedor("2024-05-02")
        oc.setfec_ent_orden_de_compra_proveedor("2024-05-20")
        oc.setnro_orden_de_compra_proveedor("77")
        oc.setporc_desc_orden_de_compra_proveedor("5")
        ' The order starts as "PENDIENTE" and is later set to "CUMPLIDA". The state filter below
        ' must then find it only under the new state.
        oc.setestado_orden_de_compra_proveedor("PENDIENTE")
        oc.setobs_orden_de_compra_proveedor("urgente")
        oc.setreferencia_orden_de_compra_proveedor("REF")
        oc.setdestino_orden_de_compra_proveedor("DEPOSITO")
        oc.setnota_orden_de_compra_proveedor("NOTA")
        oc.setlugar_entrega_orden_de_compra_proveedor("PLANTA")
        oc.setimp_moneda("1")
        oc.setfk_id_moneda("4001")
        oc.setfk_id_operario("4001")
        oc.setfk_id_transporte("4001")
        oc.setfk_id_proveedor("4001")
        oc.setfk_id_condicion_compra("4001")
        ' The order id is read through MaximoValor, the same largest-id pattern as vouchers.
        Assert.True(oc.guardarOrden_de_Compra_Proveedor())
        Dim idOC = CLng(New clsOrdenes_de_Compras_Proveedores().MaximoValor())
        ' The existence check goes by order number (77), not by id.
        Assert.True(oc.existeOCP(77))
        Assert.False(oc.existeOCP(78))

        Dim concepto As New clsConcepto_Orden_de_Compra_Proveedor
        concepto.nuevoConcepto_Orden_de_compra_proveedor()
        concepto.setdes_Concepto_Orden_de_Compra_Proveedor("ARMADO")
        concepto.guardarConcepto_Orden_de_Compra_Proveedor()
        ' Valor's text result goes straight into the concept setter, which takes a string.
        Dim idConcepto = Valor("SELECT MAX(id_concepto_orden_de_compra_proveedor) AS valor FROM conceptos_ordenes_de_compras_proveedores")
        ' The example of getImporteTotalOrdenDeCompraProveedor: 2 x 100 + 10 % = 220, order 5 %
        ' = 231, IVA 21 % = 279.51; a second line 1 x 100 without IVA = 105.
        Dim ids As New List(Of Long)
        ' Each array is quantity, net, IVA % and discount % in that order; a new item object is
        ' made for each line.
        For Each linea In {({"2", "100", "21", "10"}), ({"1", "100", "0", "0"})}
            Dim it As New clsItem_Orden_de_Compra_Proveedor
            it.nuevoItem_Orden_de_Compra()
            it.setcan_item_orden_de_compra_proveedor(linea(0))
            it.setimp_neto_item_orden_de_compra_proveedor(linea(1))
            it.setporc_iva_item_orden_de_compra_proveedor(linea(2))
            it.setporc_desc_item_orden_de_compra_proveedor(linea(3))
            it.setfk_id_orden_de_compra_proveedor(CStr(idOC))
            Assert.True(it.guardarItem_Orden_de_Compra_Proveedor())
            ' ids keeps the item ids in line order: ids(0) is the line with IVA, ids(1) the one
            ' without.
            ids.Add(CLng(New clsItems_Ordenes_de_Compras_Proveedores().MaximoValor()))
        Next
        Dim pxi As New clsProducto_x_Item_Orden_de_Compra_Proveedor
        pxi.nuevoProducto_x_Item_Orden_de_Compra_Proveedor()
        pxi.setfk_id_producto("4001")
        pxi.setfk_id_item_orden_de_compra_proveedor(CStr(ids(0)))
        Assert.True(pxi.guardarProducto_x_Item_Orden_de_Compra_Proveedor())
        ' This check takes the item id: only the first line has a product.
        Assert.True(pxi.existeProducto_x_Item_Orden_de_Compra(ids(0)))
        Assert.False(pxi.existeProducto_x_Item_Orden_de_Compra(ids(1)))
        Dim cxi As New clsConcepto_x_Item_Orden_de_Compra_Proveedor
        cxi.nuevoConcepto_x_Item_orden_de_compra_proveedor()
        cxi.setfk_id_concepto_orden_de_compra_proveedor(idConcepto)
        cxi.setfk_id_item_orden_de_compra_proveedor(CStr(ids(1)))
        Assert.True(cxi.guardarConcepto_x_Item_orden_de_compra_proveedor())
        Assert.True(cxi.existeConcepto_x_Item_orden_de_compra_proveedor(ids(1)))

        Dim items As New clsItems_Ordenes_de_Compras_Proveedores
        ' The two lines add up: 279.51 + 105 = 384.51.
        Assert.Equal(384.51, items.getImporteTotalOrdenDeCompraProveedor(idOC), 6)
        Assert.Equal(2, items.getItems_Ordenes_de_Compras_Proveedores_DataSet(idOC).Tables(0).Rows.Count)

        ' Loading the order joins supplier name, transport and supplier mail into the object.
        oc.getOrden_de_Compra_Proveedor(idOC)
        Assert.Equal("PROVEEDOR UNO", oc.getraz_soc_proveedor())
        Assert.Equal("EXPRESO", oc.getdes_transporte())
        Assert.Equal("a@b", oc.getmail1_proveedor())
        Assert.True(oc.actualizarEstadoOrden_de_Compra_Proveedor(idOC, "CUMPLIDA"))
        ' The state filter is passed by name; the other parameters keep their defaults.
        Assert.Equal(1, New clsOrdenes_de_Compras_Proveedores().getOrdenes_de_Compras_Proveedores_DataSet(strEstado:="CUMPLIDA").Tables(0).Rows.Count)
        Assert.Equal(0, New clsOrdenes_de_Compras_Proveedores().getOrdenes_de_Compras_Proveedores_DataSet(strEstado:="PENDIENTE").Tables(0).Rows.Count)

        Dim item As New clsItem_Orden_de_Compra_Proveedor
        ' The item's state is changed by item id, and the reload shows "RECIBIDO".
        Assert.True(item.actualizarEstado(ids(0), "RECIBIDO", "ok"))
        item.getItem_Orden_de_Compra_Proveedor(ids(0))
        Assert.Equal("RECIBIDO", item.getestado_item_orden_de_compra_proveedor())
        ' Items are removed by order id before the order itself.
        Assert.True(item.eliminarItem_Orden_de_Compra_x_idOrdenDeCompraProveedor(idOC))
        Assert.True(oc.eliminarOrden_de_Compra(idOC))
        Assert.Equal("0", Valor("SELECT COUNT(*) AS valor FROM ordenes_de_compras_proveedores"))
    End Sub

    ''' <summary>
    ''' Every payment is branch "1", dated 2024-06-10, for supplier 4001 and of type 4001. Tests
    ''' that need a different date or type change it afterwards with actualizarPago.
    ''' </summary>
    Private Function GuardarPago(ByVal nro As String) As Long
        Dim pago As New clsPago
        pago.nuevoPago()
        pago.setfec_pago("2024-06-10")
        pago.setnro_suc_pago("1")
        pago.setnro_pago(nro)
        ' The note holds a single quote, so a quote in free text passes through the payment save.
        pago.setobs_pago("pago d'prueba")
        pago.setfk_id_proveedor("4001")
        pago.setfk_id_operario("4001")
        pago.setfk_id_tipo_pago("4001")
        Assert.True(pago.guardarPago())
        ' The payment id is read as the largest one; pagos starts empty in each test.
        Return CLng(New clsPagos().MaximoValor())
    End Function

    ''' <summary>Saves the own credit card "CORPORATIVA D", which Limpiar removes, and returns its id.</summary>
    Private Function GuardarTarjetaPropia() As Long
        With New clsTarjeta_Credito_Propia
            ' The With block sets several fields per line, separated by colons, on an object that
            ' is never named.
            .setdes_tarjeta_credito_propia("CORPORATIVA D") : .setfk_id_plan_de_cuenta("4001") : .setes_activa("True")
            .setobs_tarjeta_credito_propia("") : .setfec_venc_tarjeta_credito_propia("2028-12-31")
            Assert.True(.guardarTarjeta_Credito_Propia())
        End With
        ' Card ids are serial and don't start at 4001, which is why Limpiar removes this card by
        ' its description.
        Return CLng(Valor("SELECT MAX(id_tarjeta_credito_propia) AS valor FROM tarjetas_creditos_propias"))
    End Function

    ''' <summary>
    ''' Box 4001 is not seeded in the constructor, so each test that calls this inserts it first.
    ''' The cbte text appears in the card listing's detail after the card description.
    ''' </summary>
    Private Sub GuardarPagoConTarjetaPropia(ByVal idPago As Long, ByVal idTarjeta As Long, ByVal importe As String, ByVal cbte As String)
        Dim tc As New clsTarjeta_Credito_Propia_en_Pago
        tc.nuevotarjeta_credito_propia_en_pago() : tc.setfk_id_pago(CStr(idPago)) : tc.setfk_id_caja("4001") : tc.setfk_id_tarjeta_credito_propia(CStr(idTarjeta))
        tc.setimp_tarjeta_credito_propia_en_pago(importe) : tc.setcbte_tarjeta_credito_propia_en_pago(cbte) : tc.setobs_tarjeta_credito_propia_en_pago("")
        Assert.True(tc.guardarTarjeta_Credito_Propia_en_Pago())
    End Sub

    ''' <summary>
    ''' This helper returns the save result instead of asserting, so the caller decides what to
    ''' expect.
    ''' </summary>
    Private Function GuardarRetencion(ByVal idPago As Long, ByVal nro As String, ByVal importe As String) As Boolean
        Dim rg = NuevaRetencion(nro, importe)
        rg.setfk_id_pago(CStr(idPago))
        Return rg.guardarRetencionGanancia()
    End Function

    ''' <summary>A withholding of supplier 4001 on 2024-06-10, every field but the payment set.</summary>
    Private Function NuevaRetencion(ByVal nro As String, ByVal importe As String) As clsRetencion_Ganancia
        ' The object comes back unsaved, so one caller can attach a payment and save it while
        ' another saves it with no payment at all.
        Dim rg As New clsRetencion_Ganancia
        rg.nuevoRetencionGanancia()
        rg.setfec_retencion_ganancia("2024-06-10")
        rg.setimp_retencion(importe)
        rg.setimp_presente_pago("1000")
        rg.setimp_neto_presente_pago("826.45")
        rg.setimp_pagos_anteriores("0")
        rg.setimp_minimo_imponible("224000")
        rg.setimp_base_calculo("0")
        rg.setporc_retencion_ganancia("2")
        rg.setimp_retenciones_anteriores("0")
        ' The amount to withhold is set to the same value as the withholding amount; both come
        ' from the caller's importe.
        rg.setimp_a_retener(importe)
        rg.setnro_retencion_ganancia(nro)
        rg.setfk_id_proveedor("4001")
        Return rg
    End Function

    <Fact>
    Public Sub PagoConSusMediosImputadoAComprobanteYAjuste()
        ' Box 4001 is inserted here because every means of payment below is recorded against it.
        Ejecutar("INSERT INTO cajas (id_caja, des_caja) VALUES (4001, 'CAJA')")
        ' Cash of 50 with equivalent 2 counts as 100 in the payment; the deposit below has
        ' equivalent 1, so it counts as 60.
        Ejecutar("INSERT INTO efectivo_medio_de_pago (id_efectivo_medio_de_pago, imp_efectivo_medio_de_pago, imp_equivalente_peso) VALUES (4001, 50, 2)")
        Ejecutar("INSERT INTO cheques (id_cheque, imp_cheque, estado_cheque) VALUES (4001, 200, 'entregado')")
        Ejecutar("INSERT INTO cheques_propios (id_cheque_propio, imp_cheque_propio, estado_cheque_propio) VALUES (4001, 300, 'emitido')")
        Ejecutar("INSERT INTO movimientos_cuentas_bancarias (id_movimiento_cuenta_bancaria, imp_movimiento_cuenta_bancaria) VALUES (4001, 400)")
        Ejecutar("INSERT INTO otro_medio_de_pago (id_otro_medio_de_pago, imp_otro_medio_de_pago, des_otro_medio_de_pago) VALUES (4001, 50, 'COMPENSACION')")
        Ejecutar("INSERT INTO efectivo_deposito_bancario (id_efectivo_deposito_bancario, imp_efectivo_deposito_bancario, imp_equivalente_peso) VALUES (4001, 60, 1)")
        Dim idTarjeta = GuardarTarjetaPropia()
        Dim idCuenta = GuardarCuentaImputacion("MERCADERIA")
        ' The voucher is 1000 plus 21 % IVA, which is 1210.
        Dim idCC = GuardarComprobante(4001, 90, "0")
        GuardarItem(idCC, "1", "1000", "21", "0", "0", idCuenta, "")
        ' The credit note of 20 without IVA, added to the payment, takes 20 off its amount.
        Dim idNC = GuardarComprobante(4002, 2, "0")
        GuardarItem(idNC, "1", "20", "0", "0", "0", idCuenta, "")

        Dim idPago = GuardarPago("15")
        Dim e As New clsEfectivo_Medio_De_Pago_en_Pago
        e.nuevoEfectivo_Medio_de_Pago_en_Pago() : e.setfk_id_pago(CStr(idPago)) : e.setfk_id_caja("4001") : e.setfk_id_efectivo_medio_de_pago("4001")
        Assert.True(e.guardarEfectivo_Medio_de_Pago_en_Pago())
        Dim ch As New clsCheque_en_Pago
        ch.nuevoCheque_en_Pago() : ch.setfk_id_pago(CStr(idPago)) : ch.setfk_id_caja("4001") : ch.setfk_id_cheque("4001")
        Assert.True(ch.guardarCheque_en_Pago())
        Dim cp As New clsCheque_Propio_en_Pago
        cp.nuevoCheque_Propio_en_Pago() : cp.setfk_id_pago(CStr(idPago)) : cp.setfk_id_caja("4001") : cp.setfk_id_cheque_propio("4001")
        Assert.True(cp.guardarCheque_Propio_en_Pago())
        Dim mcb As New clsMovimiento_Cuenta_Bancaria_en_Pago
        mcb.nuevoMovimiento_Cuenta_Bancaria_en_Pago() : mcb.setfk_id_pago(CStr(idPago)) : mcb.setfk_id_caja("4001") : mcb.setfk_id_movimiento_cuenta_bancaria("4001")
        Assert.True(mcb.guardarMovimiento_Cuenta_Bancaria_en_Pago())
        Dim omp As New clsOtro_Medio_De_Pago_en_Pago
        omp.nuevoOtro_Medio_de_Pago_en_Pago() : omp.setfk_id_pago(CStr(idPago)) : omp.setfk_id_caja("4001") : omp.setfk_id_otro_medio_de_pago("4001")
        Assert.True(omp.guardarOtro_Medio_de_Pago_en_Pago())
        Dim edb As New clsEfectivo_Deposito_Bancario_en_Pagos
        edb.nuevoEfectivo_Deposito_Bancario_en_Pago() : edb.setfk_id_pago(CStr(idPago)) : edb.setfk_id_caja("4001") : edb.setfk_id_efectivo_deposito_bancario("4001")
        Assert.True(edb.guardarEfectivo_Deposito_Bancario_en_Pago())
        GuardarPagoConTarjetaPropia(idPago, idTarjeta, "70", "C-1")
        Dim ncp As New clsNota_Credito_Compra_en_Pago
        ncp.nuevoNotaCreditoCompra_en_Pago() : ncp.setfk_id_pago(CStr(idPago)) : ncp.setfk_id_caja("4001") : ncp.setfk_id_comprobante_compra(CStr(idNC))
        Assert.True(ncp.guardarNotaCreditoCompra_en_Pago())
        Assert.True(GuardarRetencion(idPago, "501", "30"))

        ' Withholding 30 + cash 50 x 2 + other 50 + transfer 400 + cheque 200 + own cheque 300
        ' + bank deposit 60 + own card 70 - credit note 20.
        Dim pago As New clsPago
        ' All nine means are added up.
        Assert.Equal(1190.0, pago.traerImportePago(idPago), 6)

        Dim pcc As New clsPago_en_Comprobante_Compra
        pcc.nuevoPago_en_Comprobante_Compra()
        pcc.setfk_id_pago(CStr(idPago)) : pcc.setfk_id_comprobante_compra(CStr(idCC))
        ' 500 of the payment is applied to the voucher, marked as not being an earlier payment's
        ' balance.
        pcc.setimp_pago_en_comprobante_compra("500") : pcc.setimp_neto_pago_en_comprobante_compra("413.22") : pcc.setes_saldo_pago_anterior("False")
        Assert.True(pcc.guardarPago_en_Comprobante_Compra())
        Dim aj As New clsAjuste_Cuenta_Corriente_Proveedores
        aj.nuevoAjuste_Cuenta_Corriente_Proveedor()
        aj.setdes_ajuste_cuenta_corriente_proveedor("DIFERENCIA")
        aj.setfec_ajuste_cuenta_corriente_proveedor("2024-06-01")
        aj.setfk_id_proveedor("4001")
        ' A current-account adjustment of 100 for supplier 4001, which the payment then also
        ' covers.
        aj.setes_ctacte("True")
        aj.setimp_ajuste_cuenta_corriente_proveedor("100")
        Assert.True(aj.guardarAjuste_Cuenta_Corriente_Proveedor())
        Dim idAjuste = CLng(Valor("SELECT MAX(id_ajuste_cuenta_corriente_proveedor) AS valor FROM ajustes_cuenta_corriente_proveedores"))
        Dim paj As New clsPago_en_Ajuste_Cuenta_Corriente_Proveedor
        paj.nuevoPago_en_Ajuste_Cuenta_Corriente_Proveedor()
        paj.setfk_id_pago(CStr(idPago)) : paj.setfk_id_ajuste_cuenta_corriente_proveedor(CStr(idAjuste))
        paj.setimp_pago_en_ajuste_cuenta_corriente_proveedor("100") : paj.setes_saldo_pago_anterior("False")
        Assert.True(paj.guardarPago_en_Ajuste_Cuenta_Corriente_Proveedor())

        ' Unapplied: the amount less 500 and 100 applied.
        Assert.Equal(590.0, pago.traerImportePagoSinImputar(idPago), 6)
        ' The lists of a voucher's and an adjustment's payments show the same amount.
        Assert.Equal(1190.0, CDbl(New clsPagos_en_Comprobantes_Compras().getPagos_en_Comprobantes_Compras_idCC_Dataset(idCC).Tables(0).Rows(0).Item("Importe")), 6)
        ' Like the voucher's list, the adjustment's list shows the payment's full 1190, not the
        ' 100 applied to it.
        Assert.Equal(1190.0, CDbl(New clsPagos_en_Ajustes_Cuentas_Corrientes_Proveedores().getPagos_en_Ajustes_Cuenta_Corriente_Proveedores_idACCP_Dataset(idAjuste).Tables(0).Rows(0).Item("Importe")), 6)
        ' Both checks are true only while the application rows exist; they are deleted below.
        Assert.True(pcc.existeImputaciones_en_Pago(idPago))
        Assert.True(paj.existeImputaciones_en_Ajuste(idAjuste))
        ' The voucher (1210) keeps 710 to pay.
        Dim impagos = New clsComprobantes_Compras().getComprobantes_Compras_Impagos_DataSet("True", 4001)
        ' One voucher of supplier 4001 is still unpaid.
        Assert.Equal(1, impagos.Tables(0).Rows.Count)
        ' 1210 - 500 applied = 710. The credit note inside the payment doesn't lower the voucher's
        ' balance any further.
        Assert.Equal(710.0, CDbl(impagos.Tables(0).Rows(0).Item("Saldo")), 6)

        pago.getPago(idPago)
        Assert.Equal("PROVEEDOR UNO", pago.getraz_soc_proveedor())
        Assert.Equal("ORDEN DE PAGO", pago.getdes_tipo_pago())
        ' The payment's type 4001 has es_ctacte true, so it is listed under "True" and not under
        ' "False".
        Assert.Equal(1, New clsPagos().getPagos_DataSet("True").Tables(0).Rows.Count)
        Assert.Equal(0, New clsPagos().getPagos_DataSet("False").Tables(0).Rows.Count)

        ' Unapplying frees the payment again.
        Assert.True(pcc.eliminarPago_en_Comprobante_Compra_x_idPago(idPago))
        ' With both applications deleted by payment id, nothing is applied and the unapplied
        ' amount is the full 1190 again.
        Assert.True(paj.eliminarPago_en_Ajuste_Cuenta_Corriente_proveedor_x_idPago(idPago))
        Assert.Equal(1190.0, pago.traerImportePagoSinImputar(idPago), 6)
        ' Delete count must be zero afterwards; the check reads the pagos table directly.
        Assert.True(pago.eliminarPago(idPago))
        Assert.Equal("0", Valor("SELECT COUNT(*) AS valor FROM pagos"))
    End Sub

    <Fact>
    Public Sub PagoConNotaDeVariosItemsYRegimenCuentaElRegimenUnaVez()
        Ejecutar("INSERT INTO cajas (id_caja, des_caja) VALUES (4001, 'CAJA')")
        Ejecutar("INSERT INTO efectivo_medio_de_pago (id_efectivo_medio_de_pago, imp_efectivo_medio_de_pago, imp_equivalente_peso) VALUES (4001, 50, 2)")
        Dim idCuenta = GuardarCuentaImputacion("MERCADERIA")
        ' The voucher of 100 has no IVA, so its amounts stay simple for the applications below.
        Dim idCC = GuardarComprobante(4001, 95, "0")
        GuardarItem(idCC, "1", "100", "0", "0", "0", idCuenta, "")
        ' A credit note of two items of 20 and a regime of 30: 70 off cash of 100.
        Dim idNC = GuardarComprobante(4002, 4, "0")
        GuardarItem(idNC, "1", "20", "0", "0", "0", idCuenta, "")
        GuardarItem(idNC, "1", "20", "0", "0", "0", idCuenta, "")
        GuardarRegimen(idNC, "30")

        Dim idPago = GuardarPago("17")
        Dim e As New clsEfectivo_Medio_De_Pago_en_Pago
        e.nuevoEfectivo_Medio_de_Pago_en_Pago() : e.setfk_id_pago(CStr(idPago)) : e.setfk_id_caja("4001") : e.setfk_id_efectivo_medio_de_pago("4001")
        Assert.True(e.guardarEfectivo_Medio_de_Pago_en_Pago())
        Dim ncp As New clsNota_Credito_Compra_en_Pago
        ncp.nuevoNotaCreditoCompra_en_Pago() : ncp.setfk_id_pago(CStr(idPago)) : ncp.setfk_id_caja("4001") : ncp.setfk_id_comprobante_compra(CStr(idNC))
        Assert.True(ncp.guardarNotaCreditoCompra_en_Pago())
        ' Cash 100 - (20 + 20 + 30) = 30. Adding the regime once per item would make the note 100
        ' and the payment 0.
        Assert.Equal(30.0, New clsPago().traerImportePago(idPago), 6)

        Dim pcc As New clsPago_en_Comprobante_Compra
        pcc.nuevoPago_en_Comprobante_Compra()
        pcc.setfk_id_pago(CStr(idPago)) : pcc.setfk_id_comprobante_compra(CStr(idCC))
        ' Unlike the first payment test, this application and the adjustment's leave
        ' es_saldo_pago_anterior unset.
        pcc.setimp_pago_en_comprobante_compra("20") : pcc.setimp_neto_pago_en_comprobante_compra("20")
        Assert.True(pcc.guardarPago_en_Comprobante_Compra())
        Dim aj As New clsAjuste_Cuenta_Corriente_Proveedores
        aj.nuevoAjuste_Cuenta_Corriente_Proveedor()
        aj.setdes_ajuste_cuenta_corriente_proveedor("DIFERENCIA")
        aj.setfec_ajuste_cuenta_corriente_proveedor("2024-06-01")
        aj.setfk_id_proveedor("4001")
        aj.setes_ctacte("True")
        aj.setimp_ajuste_cuenta_corriente_proveedor("10")
        Assert.True(aj.guardarAjuste_Cuenta_Corriente_Proveedor())
        Dim idAjuste = CLng(Valor("SELECT MAX(id_ajuste_cuenta_corriente_proveedor) AS valor FROM ajustes_cuenta_corriente_proveedores"))
        Dim paj As New clsPago_en_Ajuste_Cuenta_Corriente_Proveedor
        paj.nuevoPago_en_Ajuste_Cuenta_Corriente_Proveedor()
        paj.setfk_id_pago(CStr(idPago)) : paj.setfk_id_ajuste_cuenta_corriente_proveedor(CStr(idAjuste))
        paj.setimp_pago_en_ajuste_cuenta_corriente_proveedor("10")
        Assert.True(paj.guardarPago_en_Ajuste_Cuenta_Corriente_Proveedor())

        ' The payment lists of the voucher and of the adjustment show the same 30.
        Assert.Equal(30.0, CDbl(New clsPagos_en_Comprobantes_Compras().getPagos_en_Comprobantes_Compras_idCC_Dataset(idCC).Tables(0).Rows(0).Item("Importe")), 6)
        ' Both lists show the payment's 30, not the 20 or 10 applied to each.
        Assert.Equal(30.0, CDbl(New clsPagos_en_Ajustes_Cuentas_Corrientes_Proveedores().getPagos_en_Ajustes_Cuenta_Corriente_Proveedores_idACCP_Dataset(idAjuste).Tables(0).Rows(0).Item("Importe")), 6)
    End Sub

    <Fact>
    Public Sub ImputacionesDePagosEnCajaNotaConRegimenUnaVez()
        ' No voucher is paid here; the payment is imputed straight to a purchase account.
        Ejecutar("INSERT INTO cajas (id_caja, des_caja) VALUES (4001, 'CAJA')")
        Ejecutar("INSERT INTO efectivo_medio_de_pago (id_efectivo_medio_de_pago, imp_efectivo_medio_de_pago, imp_equivalente_peso) VALUES (4001, 50, 2)")
        Dim idCuenta = GuardarCuentaImputacion("MERCADERIA")
        ' A credit note of two items of 20 and a regime of 30: 70 against cash of 100 in the box.
        Dim idNC = GuardarComprobante(4002, 3, "0")
        GuardarItem(idNC, "1", "20", "0", "0", "0", idCuenta, "")
        GuardarItem(idNC, "1", "20", "0", "0", "0", idCuenta, "")
        GuardarRegimen(idNC, "30")

        Dim idPago = GuardarPago("16")
        Dim e As New clsEfectivo_Medio_De_Pago_en_Pago
        e.nuevoEfectivo_Medio_de_Pago_en_Pago() : e.setfk_id_pago(CStr(idPago)) : e.setfk_id_caja("4001") : e.setfk_id_efectivo_medio_de_pago("4001")
        Assert.True(e.guardarEfectivo_Medio_de_Pago_en_Pago())
        Dim ncp As New clsNota_Credito_Compra_en_Pago
        ncp.nuevoNotaCreditoCompra_en_Pago() : ncp.setfk_id_pago(CStr(idPago)) : ncp.setfk_id_caja("4001") : ncp.setfk_id_comprobante_compra(CStr(idNC))
        Assert.True(ncp.guardarNotaCreditoCompra_en_Pago())
        Dim cipp As New clsCuenta_Imputacion_Pago_x_Pago
        cipp.nuevaCuentaImputacionPago_x_Pago() : cipp.setimp_cuenta_imputacion_pago_x_pago("30")
        cipp.setfk_id_cuenta_imputacion_item_compra(CStr(idCuenta)) : cipp.setfk_id_pago(CStr(idPago))
        ' The account gets exactly the 30 the payment holds.
        Assert.True(cipp.guardarCuentaImputacionPago_x_Pago())

        ' 100 - 70 leaves 30 in the box, so the payment is listed.
        Dim detalle As DataSet = New clsCuentas_Imputacion_Pagos_x_Pagos().getCuentasImputacionPagosDetallado_DataSet(idCaja:=4001)
        ' The listing is filtered by box through a named argument, and its only row carries the
        ' payment's id.
        Assert.Equal(1, detalle.Tables(0).Rows.Count)
        Assert.Equal(idPago, CLng(detalle.Tables(0).Rows(0).Item("ID")))
    End Sub

    <Fact>
    Public Sub PagoRepetidoNumeroMayorYSaldoSinImputar()
        ' Number 8 is saved after 15, so the highest-number check must return 15, not the latest.
        Dim idPago = GuardarPago("15")
        GuardarPago("8")
        Dim pago As New clsPago
        ' Arguments are branch, number and supplier; supplier 4002 has no payment 15, so that call
        ' is false.
        Assert.True(pago.existePago("1", "15", 4001))
        ' The duplicate message is kept on the object after a hit and compared word for word.
        Assert.Equal("El pago con este número ya ha sido cargado !", pago.getMensajedeError())
        Assert.False(pago.existePago("1", "15", 4002))
        ' Empty branch and number find nothing.
        Assert.False(pago.existePago("", "", 4001))
        ' Passing the payment's own id leaves it out, so editing payment 15 doesn't flag itself.
        Assert.False(pago.existePago_Actualizar("1", "15", 4001, idPago))
        Assert.Equal(15L, pago.getMayor_Nro_Pago(1, 4001))
        ' A payment with no means has nothing to apply.
        Assert.Equal(0.0, pago.traerImportePagoSinImputar(idPago))

        ' A balance carried from an earlier payment is stored against the new one.
        Dim idNuevo = GuardarPago("16")
        Dim s As New clsPago_Saldo_Sin_Imputar_En_Pago
        s.nuevoPago_Saldo_Sin_Imputar_En_Pago()
        ' The new payment is the one carrying the balance, and fk_id_pago_con_saldo points at the
        ' payment the balance came from.
        s.setfk_id_pago(CStr(idNuevo)) : s.setfk_id_pago_con_saldo(CStr(idPago))
        s.setimp_pago_saldo_sin_imputar_en_pago("25") : s.setdes_pago_saldo_sin_imputar_en_pago("saldo anterior")
        Assert.True(s.guardarPago_Saldo_Sin_Imputar_En_Pago())
        ' The amount is read back as text by the earlier payment's id.
        Assert.Equal("25", Valor("SELECT imp_pago_saldo_sin_imputar_en_pago AS valor FROM pagos_saldos_sin_imputar_en_pago WHERE fk_id_pago_con_saldo = " & idPago))

        ' A payment without vouchers is imputed to purchase accounts instead.
        Dim idCuenta = GuardarCuentaImputacion("ALQUILER")
        Dim cip As New clsCuenta_Imputacion_Pago_x_Pago
        ' One object saves both rows; nuevo before each save starts each row clean.
        For Each importe In {"100", "40"}
            cip.nuevaCuentaImputacionPago_x_Pago()
            cip.setfk_id_pago(CStr(idNuevo)) : cip.setfk_id_cuenta_imputacion_item_compra(CStr(idCuenta))
            cip.setimp_cuenta_imputacion_pago_x_pago(importe)
            Assert.True(cip.guardarCuentaImputacionPago_x_Pago())
        Next
        Assert.True(cip.existeCuentaImputacionPago_x_Pago(idNuevo))
        ' Both rows, 100 and 40, are listed for the payment.
        Assert.Equal(2, New clsCuentas_Imputacion_Pagos_x_Pagos().getCuentasImputacionPagos_x_idPago_DataSet(idNuevo).Tables(0).Rows.Count)
        ' Deletion by payment id removes both rows, so the existence check turns false.
        Assert.True(cip.eliminarCuentaImputacionPago_x_Pago(idNuevo))
        Assert.False(cip.existeCuentaImputacionPago_x_Pago(idNuevo))

        ' The payment is loaded first so the update keeps the fields it doesn't change; only the
        ' number and date are set.
        pago.getPago(idNuevo)
        pago.setnro_pago("17")
        pago.setfec_pago("2024-06-11")
        Assert.True(pago.actualizarPago(idNuevo))
        Assert.True(pago.existePago("1", "17", 4001))
    End Sub

    <Fact>
    Public Sub TarjetaPropiaEnPagosTotalesYListado()
        ' Box 4001 is inserted here because each card use is recorded against it.
        Ejecutar("INSERT INTO cajas (id_caja, des_caja) VALUES (4001, 'CAJA')")
        Dim idTarjeta = GuardarTarjetaPropia()
        ' An order of payment on 2024-06-10 with 70 on the card, a cash payment on 2024-06-20 with 30.
        GuardarPagoConTarjetaPropia(GuardarPago("30"), idTarjeta, "70", "C-1")
        Dim idContado = GuardarPago("31")
        Dim pago As New clsPago
        pago.getPago(idContado)
        ' The second payment is moved to 2024-06-20 and type 4002, which has es_ctacte false.
        pago.setfec_pago("2024-06-20") : pago.setfk_id_tipo_pago("4002")
        Assert.True(pago.actualizarPago(idContado))
        GuardarPagoConTarjetaPropia(idContado, idTarjeta, "30", "C-2")

        Dim tarjetas As New clsTarjetas_Creditos_Propias_en_Pagos
        ' The "True" filter with supplier 4001 keeps only the current-account payment's 70.
        Assert.Equal(70.0, tarjetas.traerImporte_Tarjetas_Creditos_Propias_en_Pagos("True", "", "", 4001), 6)
        ' With no type filter and dates 06-01 to 06-20, both uses count: 70 + 30 = 100. So a use
        ' dated on the last day given is included here.
        Assert.Equal(100.0, tarjetas.traerImporte_Tarjetas_Creditos_Propias_en_Pagos("", "2024-06-01", "2024-06-20"), 6)
        ' Up to the start of the day given.
        Assert.Equal(70.0, tarjetas.traerImporte_Tarjetas_Creditos_Propias_en_Pagos_FechaHasta("2024-06-20", 4001), 6)
        ' Dates 06-11 to 06-20 leave out the 06-10 payment, so one row of 30 remains.
        Dim listado = tarjetas.getTarjetas_Creditos_Propias_en_Pagos_Dataset("2024-06-11", "2024-06-20", 4001).Tables(0)
        Assert.Equal(1, listado.Rows.Count)
        Assert.Equal(30.0, CDbl(listado.Rows(0).Item("Importe")), 6)
        ' The detail joins the card description and the voucher text with one space.
        Assert.Equal("CORPORATIVA D C-2", listado.Rows(0).Item("Detalle"))
        ' The box listing by payment number shows only that payment.
        Dim pagosCaja = New clsPagos().getPagosCaja_DataSet("", FiltroNroPago:="31").Tables(0)
        Assert.Equal(1, pagosCaja.Rows.Count)
        Assert.Equal(idContado, CLng(pagosCaja.Rows(0).Item("ID")))

        ' The card amounts count in the supplier's payment totals, balances and the day's outgoings.
        Dim pagos As New clsPagos
        ' Only the current-account payment is listed under "True". It has no applications, so the
        ' whole 70 is unapplied.
        Dim conSaldo = pagos.getPagosConSaldo_x_Proveedor_DataSet(4001, "True").Tables(0)
        Assert.Equal(1, conSaldo.Rows.Count)
        Assert.Equal(70.0, CDbl(conSaldo.Rows(0).Item("Importe")), 6)
        Assert.Equal(70.0, CDbl(conSaldo.Rows(0).Item("SinImputar")), 6)
        ' Up to 06-15 only the 06-10 payment counts: 70.
        Assert.Equal(70.0, pagos.traerImportePagos_x_Proveedor_HastaFecha(4001, "", "2024-06-15"), 6)
        Dim desde = pagos.getPagos_x_idProveedor_DesdeFecha_DataSet(4001, "2024-06-01", "").Tables(0)
        ' Both payments come from 06-01 on, the 06-20 one second with 30; this column alias is
        ' lowercase "importe".
        Assert.Equal(2, desde.Rows.Count)
        Assert.Equal(30.0, CDbl(desde.Rows(1).Item("importe")), 6)
        ' The day's outgoings for 06-20 are the 30 paid by card that day.
        Assert.Equal(30.0, pagos.getEstadisticaEgresosPorDia("", "2024-06-20", "2024-06-20"), 6)
    End Sub

    <Fact>
    Public Sub RetencionGananciaNumeroRepetidoImporteDelMesYAlicuotas()
        Dim idPago = GuardarPago("20")
        ' Two withholdings on the same payment, 45.5 + 4.5 = 50, for the monthly sum below.
        Assert.True(GuardarRetencion(idPago, "700", "45.5"))
        Assert.True(GuardarRetencion(idPago, "701", "4.5"))
        Dim rg As New clsRetencion_Ganancia
        ' The repeat check goes by withholding number alone.
        Assert.True(rg.esNumeroRetencionGanancia_Repetido(700))
        Assert.False(rg.esNumeroRetencionGanancia_Repetido(702))
        Assert.True(rg.existeRetenciones_Ganancias_en_Pago(idPago))
        ' Both withholdings are dated June 2024, so July finds none.
        Assert.True(rg.existeRetenciones_Ganancias_x_MesAno(2024, 6))
        Assert.False(rg.existeRetenciones_Ganancias_x_MesAno(2024, 7))

        Dim rgs As New clsRetenciones_Ganancias
        ' Arguments are supplier, month, year; May has none and gives 0.
        Assert.Equal(50.0, rgs.traerImporteRetencionesGanancias_x_Proveedor_PorMes(4001, 6, 2024), 6)
        Assert.Equal(0.0, rgs.traerImporteRetencionesGanancias_x_Proveedor_PorMes(4001, 5, 2024))
        Assert.Equal(2, rgs.getComprobantes_Retenciones_Ganancias_DataSet().Tables(0).Rows.Count)
        ' The withholdings count in the payment's amount.
        Assert.Equal(50.0, New clsPago().traerImportePago(idPago), 6)

        ' The largest id is the last one saved, number 701 with 4.5, as the next lines confirm.
        Dim idRG = CLng(rgs.MaximoValor())
        rg.getRetencion_Ganancia(idRG)
        Assert.Equal(4.5, CDbl(rg.getimp_retencion()), 6)
        Assert.True(rg.eliminarRetencion_Ganancia(idRG))
        ' Deleting by payment id removes the remaining withholding, 700.
        Assert.True(rg.eliminarRetencion_Ganancia_x_idPago(idPago))
        Assert.False(rg.existeRetenciones_Ganancias_en_Pago(idPago))

        ' Two rates are inserted directly, one enabled and one not, to test the enabled filter.
        Ejecutar("INSERT INTO retenciones_ganancias_alicuotas (cod_retencion_ganancia_alicuota, des_retencion_ganancia_alicuota, porc_insc_retencion_ganancia_alicuota, porc_no_insc_retencion_ganancia_alicuota, imp_minimo_retencion_ganancia_alicuota, habilitada) " &
                 "VALUES ('78', 'ENAJENACION', 2, 10, 224000, true), ('94', 'LOCACIONES', 6, 28, 0, false)")
        Dim al As New clsRetenciones_Ganancias_Alicuotas
        Assert.Equal(2, al.getRetenciones_Ganancias_Alicuotas_DataSet().Tables(0).Rows.Count)
        ' Passing "True" keeps only the enabled rate; its code comes back under the alias
        ' "Código".
        Dim habilitadas = al.getRetenciones_Ganancias_Alicuotas_DataSet("True").Tables(0)
        Assert.Equal(1, habilitadas.Rows.Count)
        Assert.Equal("78", habilitadas.Rows(0).Item("Código"))
    End Sub

    <Fact>
    Public Sub RetencionGananciaSinPagoYActualizada()
        Dim rg = NuevaRetencion("800", "12.5")
        ' This save stores the withholding with no payment; the rest of the test checks that.
        Assert.True(rg.guardarRetencion_Ganancia_SinPago())

        Dim idRG = CLng(New clsRetenciones_Ganancias().MaximoValor())
        rg.getRetencion_Ganancia(idRG)
        ' The number saved as text comes back as the Long 800.
        Assert.Equal(800L, rg.getnro_retencion_ganancia())
        Assert.Equal(12.5, CDbl(rg.getimp_retencion()), 6)
        Assert.Equal(826.45, CDbl(rg.getimp_neto_presente_pago()), 6)
        Assert.Equal("PROVEEDOR UNO", rg.getraz_soc_proveedor())
        ' With no payment, the payment number reads "", while the next line checks that fk_id_pago
        ' is NULL in the table.
        Assert.Equal("", rg.getnro_pago())
        ' Valor here binds idRG to @p0 instead of joining it into the SQL text, and checks the
        ' date stored on save.
        Assert.Equal("1", Valor("SELECT COUNT(*) AS valor FROM retenciones_ganancias WHERE id_retencion_ganancia = @p0 AND fk_id_pago IS NULL AND fec_retencion_ganancia = '2024-06-10'", idRG))

        ' The arguments map to present payment 2000, withholding 40.25, number 801 and date, as
        ' the reads below show.
        Assert.True(rg.actualizarRetencion_Ganancia(idRG, 2000, 40.25, 801, "2024-07-15"))
        rg.getRetencion_Ganancia(idRG)
        Assert.Equal(801L, rg.getnro_retencion_ganancia())
        Assert.Equal(40.25, CDbl(rg.getimp_retencion()), 6)
        Assert.Equal(2000.0, CDbl(rg.getimp_presente_pago()), 6)
        ' to_char turns the stored date into text, so the comparison doesn't depend on how the
        ' date column comes back.
        Assert.Equal("2024-07-15", Valor("SELECT to_char(fec_retencion_ganancia, 'YYYY-MM-DD') AS valor FROM retenciones_ganancias WHERE id_retencion_ganancia = @p0", idRG))
    End Sub

End Class
