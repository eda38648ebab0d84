''' <summary>
''' Area E: receipts with their means of payment, receipts applied to sale vouchers and to client
''' current-account adjustments, withholding vouchers received and receipt account imputation.
''' Rows of other areas' tables use ids 9501-9599 and every test removes what it wrote.
''' </summary>
Public Class AreaE_CobranzasTests
    Implements IDisposable

    Private Const Desde As String = "2026-03-01"
    Private Const Hasta As String = "2026-03-31"

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this constructor runs before every test. It
    ''' first clears leftovers, so that rows left by an aborted earlier run cannot collide with the
    ''' fixed ids inserted next.
    ''' </summary>
    Public Sub New()
        Limpiar()
        ' These are the shared reference rows. The two clients share one operator, zone and
        ' province. Receipt type 9501 is current-account and fiscal with order 2, and 9502 is
        ' neither, with order 1, so an ordered list puts RX E first. Sale voucher type 9502 is the
        ' credit note (es_nc True). Account 9501 carries code 119, which the withholding type
        ' listing shows as "RETENCIONES E - 119".
        Ejecutar("INSERT INTO operarios (id_operario, des_operario) VALUES (9501, 'OPE E');" &
                 "INSERT INTO clientes_zonas (id_cliente_zona, des_cliente_zona) VALUES (9501, 'ZONA E');" &
                 "INSERT INTO provincias (id_provincia, des_provincia) VALUES (9501, 'PROV E');" &
                 "INSERT INTO clientes (id_cliente, raz_soc_cliente, nom_fan_cliente, doc_cliente, fk_id_operario, fk_id_provincia, fk_id_cliente_zona, porcentaje_comision_ventas) " &
                 "VALUES (9501, 'CLIENTE E UNO', 'FANTASIA E', '20-9501', 9501, 9501, 9501, 5), (9502, 'CLIENTE E DOS', 'OTRA E', '20-9502', 9501, 9501, 9501, 5);" &
                 "INSERT INTO tipos_recibos (id_tipo_recibo, des_tipo_recibo, es_ctacte, es_fiscal, nro_orden_tipo_recibo) VALUES (9501, 'RC E', True, True, 2), (9502, 'RX E', False, False, 1);" &
                 "INSERT INTO cajas (id_caja, des_caja) VALUES (9501, 'CAJA E'), (9502, 'CAJA E DOS');" &
                 "INSERT INTO monedas (id_moneda, des_moneda) VALUES (9501, 'PESO E');" &
                 "INSERT INTO planes_de_cuentas (id_plan_de_cuenta, des_plan_de_cuenta, cod_plan_de_cuenta) VALUES (9501, 'RETENCIONES E', '119');" &
                 "INSERT INTO condiciones_venta (id_condicion_venta) VALUES (9501);" &
                 "INSERT INTO tipos_comprobantes_ventas (id_tipo_comprobante_venta, des_tipo_comprobante_venta, es_nc) VALUES (9501, 'FA E', False), (9502, 'NC E', True);" &
                 "INSERT INTO cuentas_imputacion_items_ventas (id_cuenta_imputacion_item_venta, des_cuenta_imputacion_item_venta) VALUES (9501, 'CTA E UNO'), (9502, 'CTA E DOS')")
    End Sub

    ''' <summary>
    ''' xUnit calls Dispose after each test, even one whose assertion failed, so the same cleanup
    ''' removes whatever that test wrote.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Limpiar()
    End Sub

    ''' <summary>
    ''' All deletes go out as one SQL batch built in a fixed order. Link rows are found through
    ''' their receipt's client, so they must go while the receipts still exist. After that come the
    ''' receipts, the client-owned rows, and finally the reserved-range rows.
    ''' </summary>
    Private Sub Limpiar()
        ' This subquery reaches every receipt of the two test clients. It is reused as the WHERE
        ' clause of each link table below, and it only works while those receipts are still
        ' present.
        Dim deRecibos As String = "fk_id_recibo IN (SELECT id_recibo FROM recibos WHERE fk_id_cliente IN (9501, 9502))"
        Dim sql As String = ""
        ' Each of these eleven tables has an fk_id_recibo column. They hold the means of payment,
        ' the credit notes, the withholdings, the account lines and the voucher or adjustment
        ' links of a receipt.
        For Each tabla In {"efectivo_medio_de_pago_en_recibos", "otro_medio_de_pago_en_recibos", "cheques_en_recibos",
                           "movimientos_cuenta_bancaria_en_recibos", "movimientos_tarjeta_credito_en_recibos",
                           "notas_creditos_ventas_en_recibos", "comprobantes_retenciones_en_recibos",
                           "cuentas_imputacion_recibos_x_recibos", "recibos_en_comprobantes_ventas",
                           "recibos_en_ajustes_cuenta_corriente_clientes", "ajustes_cuenta_corriente_clientes_en_recibos"}
            sql &= "DELETE FROM " & tabla & " WHERE " & deRecibos & ";"
        Next
        ' After the receipts are gone, adjustment links are deleted again, this time by
        ' adjustment. This catches links to the test clients' adjustments whose receipt was not
        ' found through the client filter. Withholding types made by the program are removed by
        ' their 'E RET' name prefix, because their ids do not come from the reserved range.
        sql &= "DELETE FROM recibos WHERE fk_id_cliente IN (9501, 9502);" &
               "DELETE FROM recibos_en_ajustes_cuenta_corriente_clientes WHERE fk_id_ajuste_cuenta_corriente_cliente IN " &
               "(SELECT id_ajuste_cuenta_corriente_cliente FROM ajustes_cuenta_corriente_clientes WHERE fk_id_cliente IN (9501, 9502));" &
               "DELETE FROM ajustes_cuenta_corriente_clientes WHERE fk_id_cliente IN (9501, 9502);" &
               "DELETE FROM comprobantes_retenciones WHERE fk_id_cliente IN (9501, 9502);" &
               "DELETE FROM tipos_comprobantes_retenciones WHERE des_tipo_comprobante_retencion LIKE 'E RET%';" &
               "DELETE FROM items_comprobantes_ventas WHERE fk_id_comprobante_venta BETWEEN 9501 AND 9599;" &
               "DELETE FROM percepciones_x_comprobantes_ventas WHERE fk_id_comprobante_venta BETWEEN 9501 AND 9599;" &
               "DELETE FROM cheques_en_pagos WHERE fk_id_cheque BETWEEN 9501 AND 9599;"
        ' Each entry is "table:key column". It is split on the colon, and rows whose key lies in
        ' the reserved range 9501-9599 are deleted.
        For Each par In {"operarios:id_operario", "clientes_zonas:id_cliente_zona", "provincias:id_provincia", "clientes:id_cliente",
                         "tipos_recibos:id_tipo_recibo", "cajas:id_caja", "monedas:id_moneda", "planes_de_cuentas:id_plan_de_cuenta",
                         "condiciones_venta:id_condicion_venta", "tipos_comprobantes_ventas:id_tipo_comprobante_venta",
                         "cuentas_imputacion_items_ventas:id_cuenta_imputacion_item_venta", "comprobantes_ventas:id_comprobante_venta",
                         "efectivo_medio_de_pago:id_efectivo_medio_de_pago", "otro_medio_de_pago:id_otro_medio_de_pago",
                         "cheques:id_cheque", "bancos:id_banco", "cuentas_bancarias:id_cuenta_bancaria",
                         "movimientos_cuentas_bancarias:id_movimiento_cuenta_bancaria", "tarjetas_credito:id_tarjeta_credito",
                         "movimientos_tarjeta_credito:id_movimiento_tarjeta_credito"}
            Dim p() As String = par.Split(":"c)
            sql &= "DELETE FROM " & p(0) & " WHERE " & p(1) & " BETWEEN 9501 AND 9599;"
        Next
        Ejecutar(sql)
    End Sub

    ''' <summary>Saves a receipt as the program does and returns its id.</summary>
    Private Function NuevoRecibo(ByVal idCliente As Long, ByVal idTipo As Long, ByVal nro As String,
                                 Optional ByVal fecha As String = "2026-03-15 10:00:00", Optional ByVal nroSuc As String = "95") As Long
        ' The receipt is filled through the program's setters and saved with guardarRecibo. The
        ' observation holds an apostrophe, and the numbering test reads it back unchanged.
        Dim r As New clsRecibo
        r.nuevoRecibo()
        r.setfec_recibo(fecha)
        r.setfec_comision_recibo(fecha)
        r.setnro_suc_recibo(nroSuc)
        r.setnro_recibo(nro)
        r.setobs_recibo("pago d'prueba")
        r.setporcentaje_comision("2")
        r.setfk_id_cliente(CStr(idCliente))
        r.setfk_id_operario("9501")
        r.setfk_id_tipo_recibo(CStr(idTipo))
        Assert.True(r.guardarRecibo())
        ' The save returns only True or False, so the new id is read back as the highest receipt
        ' id. This relies on no other receipt being saved between the two calls.
        Return CLng(New clsRecibos().MaximoValor())
    End Function

    ''' <summary>A cash row of the treasury area, linked to the receipt through this area's class.</summary>
    Private Sub Efectivo(ByVal id As Integer, ByVal idRecibo As Long, ByVal idCaja As Long, ByVal importe As String, ByVal equivalente As String)
        ' The cash row is written straight into the treasury table in currency 9501. The receipt
        ' counts importe times equivalente: 10 at 350 counts as 3500, and 100 at 1 counts as 100.
        Ejecutar("INSERT INTO efectivo_medio_de_pago (id_efectivo_medio_de_pago, imp_efectivo_medio_de_pago, imp_equivalente_peso, fk_id_moneda) VALUES (" & id & ", " & importe & ", " & equivalente & ", 9501)")
        ' The link row ties that cash row to the receipt and to a cash box. The per-box totals are
        ' later grouped by this box.
        Dim e As New clsEfectivo_Medio_De_Pago_en_Recibo
        e.nuevoEfectivo_Medio_de_Pago_en_Recibo()
        e.setfk_id_recibo(CStr(idRecibo))
        e.setfk_id_caja(CStr(idCaja))
        e.setfk_id_efectivo_medio_de_pago(CStr(id))
        Assert.True(e.guardarEfectivo_Medio_de_Pago_en_Recibo())
    End Sub

    ''' <summary>A sale voucher of the sales area with one item of cantidad x neto at 21% VAT.</summary>
    Private Sub Comprobante(ByVal id As Integer, ByVal idTipo As Integer, ByVal estado As String, ByVal cantidad As Integer, ByVal neto As Integer)
        ' The voucher number equals its id, on branch 3, so voucher 9501 of type FA E shows as "FA
        ' E 0003-00009501". It has no discount and belongs to client 9501. Its single item is
        ' cantidad x neto plus 21% VAT, so 2 x 100 gives 242.
        Ejecutar("INSERT INTO comprobantes_ventas (id_comprobante_venta, fec_comprobante_venta, nro_suc_comprobante_venta, nro_comprobante_venta, porc_desc_comprobante_venta, estado_comprobante_venta, fk_id_tipo_comprobante_venta, fk_id_cliente, fk_id_condicion_venta) " &
                 "VALUES (" & id & ", '2026-03-01', 3, " & id & ", 0, '" & estado & "', " & idTipo & ", 9501, 9501);" &
                 "INSERT INTO items_comprobantes_ventas (fk_id_comprobante_venta, can_item_comprobante_venta, imp_neto_item_comprobante_venta, porc_desc_item_comprobante_venta, porc_iva_item_comprobante_venta, imp_int_item_comprobante_venta) " &
                 "VALUES (" & id & ", " & cantidad & ", " & neto & ", 0, 21, 0)")
    End Sub

    ''' <summary>
    ''' Fila returns the one row whose column text equals valor's text. Comparing text lets a Long
    ''' id match a numeric column. Single throws when there are none or several, so every lookup
    ''' also asserts that the row is unique.
    ''' </summary>
    Private Function Fila(ByVal ds As DataSet, ByVal columna As String, ByVal valor As Object) As DataRow
        Return ds.Tables(0).Rows.Cast(Of DataRow)().Single(Function(f) f(columna).ToString() = valor.ToString())
    End Function

    ''' <summary>
    ''' Celda reads one field of that unique row as Double; CDbl throws if the field is DBNull.
    ''' </summary>
    Private Function Celda(ByVal ds As DataSet, ByVal columna As String, ByVal valor As Object, ByVal campo As String) As Double
        Return CDbl(Fila(ds, columna, valor)(campo))
    End Function

    <Fact>
    Public Sub ReciboConTodosSusMediosTotalizaPorCajaYSeBorraConSusEnlaces()
        ' Receipt number 15 on the default branch 95 with type RC E. Later it is shown as "RC E
        ' 0095-00000015".
        Dim id As Long = NuevoRecibo(9501, 9501, "15")
        ' Two cash rows go into different boxes: 100 at rate 1 in box 9501, and 10 at rate 350 in
        ' box 9502. This split is what makes the per-box totals differ.
        Efectivo(9501, id, 9501, "100", "1")
        Efectivo(9502, id, 9502, "10", "350")
        ' One row is added for each remaining mean: a voucher of 50, an active check of 300, a
        ' transfer of 200 on account 9501, and a pending card coupon of 400.
        Ejecutar("INSERT INTO otro_medio_de_pago (id_otro_medio_de_pago, des_otro_medio_de_pago, imp_otro_medio_de_pago) VALUES (9501, 'VALE', 50);" &
                 "INSERT INTO cheques (id_cheque, estado_cheque, imp_cheque) VALUES (9501, 'Activo', 300);" &
                 "INSERT INTO bancos (id_banco, des_banco) VALUES (9501, 'BANCO E');" &
                 "INSERT INTO cuentas_bancarias (id_cuenta_bancaria, tipo_cuenta_bancaria, nro_cuenta_bancaria, fk_id_banco) VALUES (9501, 'CC', '123', 9501);" &
                 "INSERT INTO movimientos_cuentas_bancarias (id_movimiento_cuenta_bancaria, nro_movimiento_cuenta_bancaria, imp_movimiento_cuenta_bancaria, fk_id_cuenta_bancaria) VALUES (9501, 'TR-1', 200, 9501);" &
                 "INSERT INTO tarjetas_credito (id_tarjeta_credito, des_tarjeta_credito) VALUES (9501, 'VISA E');" &
                 "INSERT INTO movimientos_tarjeta_credito (id_movimiento_tarjeta_credito, nro_movimiento_tarjeta_credito, estado_movimiento_tarjeta_credito, imp_movimiento_tarjeta_credito, fk_id_tarjeta_credito) VALUES (9501, 'CUPON-1', 'Pendiente', 400, 9501)")
        ' The credit note starts with 1 x 50 at 21% VAT, that is 60.5. The next batch adds the
        ' second item and the perception.
        Comprobante(9502, 9502, "activo", 1, 50)
        ' A second item and a perception of 10 make the credit note 2 x 60.5 + 10 = 131.
        Ejecutar("INSERT INTO items_comprobantes_ventas (fk_id_comprobante_venta, can_item_comprobante_venta, imp_neto_item_comprobante_venta, porc_desc_item_comprobante_venta, porc_iva_item_comprobante_venta, imp_int_item_comprobante_venta) VALUES (9502, 1, 50, 0, 21, 0);" &
                 "INSERT INTO percepciones_x_comprobantes_ventas (fk_id_comprobante_venta, imp_percepcion) VALUES (9502, 10)")

        ' Each mean is linked through its own link class, all in box 9501. Each save is asserted
        ' so that a failed link stops the test before the totals are read.
        Dim o As New clsOtro_Medio_De_Pago_en_Recibo
        o.nuevoOtro_Medio_de_Pago_en_Recibo() : o.setfk_id_recibo(CStr(id)) : o.setfk_id_caja("9501") : o.setfk_id_otro_medio_de_pago("9501")
        Assert.True(o.guardarOtro_Medio_de_Pago_en_Recibo())
        Dim ch As New clsCheque_en_Recibo
        ch.nuevoCheque_en_Recibo() : ch.setfk_id_recibo(CStr(id)) : ch.setfk_id_caja("9501") : ch.setfk_id_cheque("9501")
        Assert.True(ch.guardarCheque_en_Recibo())
        Dim mcb As New clsMovimiento_Cuenta_Bancaria_en_Recibo
        mcb.nuevoMovimiento_Cuenta_Bancaria_en_Recibo() : mcb.setfk_id_recibo(CStr(id)) : mcb.setfk_id_caja("9501") : mcb.setfk_id_movimiento_cuenta_bancaria("9501")
        Assert.True(mcb.guardarMovimiento_Cuenta_Bancaria_en_Recibo())
        Dim mtc As New clsMovimiento_Tarjeta_Credito_en_Recibo
        mtc.nuevoMovimiento_Tarjeta_Credito_en_Recibo() : mtc.setfk_id_recibo(CStr(id)) : mtc.setfk_id_caja("9501") : mtc.setfk_id_movimiento_tarjeta_credito("9501")
        Assert.True(mtc.guardarMovimiento_Tarjeta_Credito_en_Recibo())
        Dim nc As New clsNota_Credito_Venta_en_Recibo
        ' The credit note is linked with -131, its full total with a negative sign, because it
        ' lowers what the receipt collects.
        nc.nuevoNotaCreditoVenta_en_Recibo() : nc.setfk_id_recibo(CStr(id)) : nc.setfk_id_caja("9501") : nc.setfk_id_comprobante_venta("9502") : nc.setimp_comprobante_venta("-131")
        Assert.True(nc.guardarNotaCreditoVenta_en_Recibo())
        ' The withholding of 25 is saved through its own class. It is then linked to the receipt
        ' using the highest withholding id as its id.
        Dim ret As New clsComprobante_Retencion
        ret.nuevoComprobante_Retencion()
        ret.setfec_comprobante_retencion("2026-03-15") : ret.setfec_contab_comprobante_retencion("2026-03-15") : ret.setnro_comprobante_retencion("R-1")
        ret.setimp_comprobante_retencion("25") : ret.setfk_id_tipo_comprobante_retencion("0") : ret.setfk_id_cliente("9501")
        Assert.True(ret.guardarComprobante_Retencion())
        Dim retEnRecibo As New clsComprobante_Retencion_en_Recibo
        retEnRecibo.nuevoComprobante_Retencion_en_Recibo() : retEnRecibo.setfk_id_recibo(CStr(id)) : retEnRecibo.setfk_id_caja("9501")
        retEnRecibo.setfk_id_comprobante_retencion(New clsComprobantes_Retenciones().MaximoValor())
        Assert.True(retEnRecibo.guardarComprobante_Retencion_en_Recibo())

        ' Cash counts at its peso rate (100 + 10 x 350), withholdings by their size, the credit note subtracts
        ' with its perception counted once.
        Dim total As Double = 100 + 3500 + 50 + 300 + 200 + 400 + 25 - 131
        ' 100 + 3500 + 50 + 300 + 200 + 400 + 25 - 131 = 4444. Nothing is applied to vouchers yet,
        ' so the unapplied amount equals the full amount.
        Assert.Equal(total, New clsRecibo().traerImporteRecibo(id), 6)
        Assert.Equal(total, New clsRecibo().traerImporteReciboSinImputar(id), 6)
        Dim recibos As New clsRecibos
        ' Filter "True" keeps current-account receipts, and RC E is one, so it gives 4444 while
        ' "False" gives 0. With the fifth argument "True", the result is 4444 + 131 = 4575, that
        ' is, the credit note is not subtracted.
        Assert.Equal(total, recibos.traerImporteRecibos_x_Cliente_HastaFecha(9501, "True", "2026-03-16"), 6)
        Assert.Equal(total + 131, recibos.traerImporteRecibos_x_Cliente_HastaFecha(9501, "", "2026-03-16", "", "True"), 6)
        Assert.Equal(0.0, recibos.traerImporteRecibos_x_Cliente_HastaFecha(9501, "False", "2026-03-16"), 6)
        ' The lower-case client filter "e uno" must match "CLIENTE E UNO", so the listing is
        ' expected to match without regard to case.
        Assert.Equal(total, Celda(recibos.getRecibos_DataSet("True", Desde, Hasta, "15", "e uno"), "ID", id, "Importe"), 6)
        Assert.Equal(total, Celda(recibos.getSaldosRecibos_x_idClienteOLD_DesdeFecha_DataSet(9501, Desde, "True"), "ID", id, "Importe"), 6)

        ' Per cash box: the second box only holds the foreign cash.
        Dim caja2 As DataRow = Fila(recibos.getRecibosCaja_DataSet("", Desde, Hasta, 9502), "ID", id)
        Assert.Equal(3500.0, CDbl(caja2("Efectivo")), 6)
        Assert.Equal(3500.0, CDbl(caja2("Importe")), 6)
        Dim caja1 As DataRow = Fila(recibos.getRecibosCaja_DataSet("", Desde, Hasta, 9501), "ID", id)
        Assert.Equal(total - 3500, CDbl(caja1("Importe")), 6)
        Assert.Equal(-131.0, CDbl(caja1("N.C.")), 6)
        ' The expected 110 is the raw cash 100 + 10, not converted. The Pesos column of the next
        ' listing gives the converted 100 + 3500 = 3600 on the row with ID 9501.
        Assert.Equal(110.0, New clsEfectivos_Medio_De_Pago_en_Recibos().traerImporte_Efectivo_enRecibos(Desde, Hasta, 0, 9501), 6)
        Assert.Equal(3600.0, Celda(New clsEfectivos_Medio_De_Pago_en_Recibos().getEfectivo_Medio_de_Pago_en_Recibos_Dataset("True", Desde, Hasta), "ID", 9501, "Pesos"), 6)
        Assert.Equal(300.0, New clsCheques_en_Recibos().traerImporte_Cheques_en_Recibos_HastaFecha("True", "2026-03-16", 9501), 6)
        ' With no day given, the totals up to a day take every receipt.
        Assert.Equal(300.0, New clsCheques_en_Recibos().traerImporte_Cheques_en_Recibos_HastaFecha("True", FiltroIDCaja:=9501), 6)
        Assert.Equal(50.0, New clsOtros_Medio_De_Pago_en_Recibos().traerImporte_Otros_en_Recibos_HastaFecha(FiltroIDCaja:=9501), 6)
        Assert.Equal(200.0, New clsMovimientos_Cuenta_Bancaria_en_Recibos().traerImporte_Movimientos_Cuenta_Bancaria_en_Recibos("", Desde, Hasta, 9501), 6)
        Assert.Equal(400.0, New clsMovimientos_Tarjeta_Credito_en_Recibos().traerImporte_Movimientos_Tarjeta_Credito_en_Recibos("", Desde, Hasta, 9501), 6)
        Assert.Equal(50.0, New clsOtros_Medio_De_Pago_en_Recibos().traerImporte_Otro_Medio_de_Pago_en_Recibos("True", Desde, Hasta, 9501), 6)

        ' Where each mean is found again, and the checks that guard deleting a receipt.
        Dim emp As New clsEfectivo_Medio_De_Pago_en_Recibo
        ' The cash link is looked up by the cash row id 9502. That lookup loads the box name and a
        ' detail made of the type, the branch padded to four digits, the number padded to eight,
        ' and the client name.
        Assert.True(emp.existeEMP_en_Recibo(9502))
        Assert.Equal("CAJA E DOS", emp.getdes_caja())
        Assert.Equal("RC E 0095-00000015: CLIENTE E UNO", emp.getdetalle())
        ' The coupon was inserted as 'Pendiente', so it counts as not ready, and its movement id
        ' 9501 is returned for the receipt.
        Assert.True(mtc.existenCuponNoListoEnRecibo(id))
        Assert.Equal(9501L, mtc.getIDMovimientoTarjetaCredito(id))
        ' While the check is active and in no payment, it may leave the receipt. Both a payment
        ' link and the 'Rechazado' state are then set in one batch, so the test does not show
        ' which one alone blocks the removal.
        Dim cheques As New clsCheques_en_Recibos
        Assert.True(cheques.puedeEliminarseChequeDeRecibo(id))
        Assert.False(cheques.existenChequesRechazadosEnRecibo(id))
        Ejecutar("INSERT INTO cheques_en_pagos (fk_id_cheque) VALUES (9501); UPDATE cheques SET estado_cheque = 'Rechazado' WHERE id_cheque = 9501")
        Assert.False(cheques.puedeEliminarseChequeDeRecibo(id))
        Assert.True(cheques.existenChequesRechazadosEnRecibo(id))

        ' Moving the receipt's means to another box, then deleting everything of the receipt.
        Assert.True(ch.actualizarCaja_x_IDRecibo(id, 9502))
        Assert.True(ch.getCheque_en_Recibo_x_idCheque(9501))
        Assert.Equal(9502L, ch.getfk_id_caja())
        ' Every mean is deleted by receipt id before the receipt itself. Once all are gone, the
        ' receipt's amount reads 0.
        Assert.True(emp.eliminarEfectivo_Medio_de_Pago_en_Recibo_x_idRecibo(id))
        Assert.True(o.eliminarOtro_Medio_de_Pago_en_Recibo_x_idRecibo(id))
        Assert.True(ch.eliminarCheque_en_Recibo_x_idRecibo(id))
        Assert.True(mcb.eliminarMovimiento_Cuenta_Bancaria_en_Recibo_x_idRecibo(id))
        Assert.True(mtc.eliminarMovimiento_Tarjeta_Credito_en_Recibo_x_idRecibo(id))
        Assert.True(nc.eliminarNotaCreditoVenta_en_Recibo_x_idRecibo(id))
        Assert.True(retEnRecibo.eliminarComprobante_Retencion_en_Recibo_x_idRecibo(id))
        Assert.Equal(0.0, New clsRecibo().traerImporteRecibo(id), 6)
        Assert.False(emp.existeEMP_en_Recibo_x_IDRecibo(id))
        Dim r As New clsRecibo
        Assert.True(r.eliminarRecibo(id))
        Assert.False(r.existeRecibo_xID(id))
    End Sub

    <Fact>
    Public Sub ReciboNumeracionDuplicadosActualizacionYTipos()
        Dim r As New clsRecibo
        ' A receipt saved with number 0 is kept unnumbered (not printed yet).
        Dim idSinNumero As Long = NuevoRecibo(9501, 9501, "0")
        Assert.True(r.existeReciboNoImpreso(95))
        Assert.Equal(idSinNumero, r.getid_recibo())
        ' getRecibo also fills fields joined from other tables: the client name, the type
        ' description, and es_ctacte as the text "True".
        r.getRecibo(idSinNumero)
        Assert.Equal(0L, r.getnro_recibo())
        Assert.Equal("pago d'prueba", r.getobs_recibo())
        Assert.Equal("CLIENTE E UNO", r.getraz_soc_cliente())
        Assert.Equal("RC E", r.getdes_tipo_recibo())
        Assert.Equal("True", r.getes_ctacte())

        ' Updating numbers it; the highest number per branch and type follows.
        r.setnro_recibo("7") : r.setobs_recibo("numerado") : r.setfec_recibo("2026-03-20 09:30:00") : r.setfec_comision_recibo("2026-03-20")
        Assert.True(r.actualizarRecibo(idSinNumero))
        Assert.False(r.existeReciboNoImpreso(95))
        r.getRecibo(idSinNumero)
        Assert.Equal(7L, r.getnro_recibo())
        Assert.Equal("numerado", r.getobs_recibo())
        Assert.Equal(#3/20/2026 9:30:00 AM#, CDate(r.getfec_recibo()))
        ' A second receipt of type 9502 gets number 8. The highest number is kept per branch and
        ' type: 7 for type 9501, 8 for type 9502, and 0 for branch 96, which has none.
        Dim idOtroTipo As Long = NuevoRecibo(9501, 9502, "8")
        Assert.Equal(7L, r.getMayor_Nro_Recibo(95, 9501))
        Assert.Equal(8L, r.getMayor_Nro_Recibo(95, 9502))
        Assert.Equal(0L, r.getMayor_Nro_Recibo(96, 9501))

        ' Duplicate number: type 0 checks every type, the update check skips the receipt itself.
        r.limpiarMensajedeError()
        Assert.False(r.existeRecibo(95, 8, 9501))
        Assert.Equal("", r.getMensajedeError())
        Assert.True(r.existeRecibo(95, 8, 0))
        Assert.Equal(idOtroTipo, r.getid_recibo())
        Assert.Equal("El recibo con este número ya ha sido cargado !", r.getMensajedeError())
        ' The update check leaves out the given receipt. Number 7 of type 9501 belongs only to
        ' that receipt itself, so it is no duplicate; number 8 of type 9502 belongs to another
        ' receipt.
        Assert.False(r.existeRecibo_Actualizar(95, 7, 9501, idSinNumero))
        Assert.True(r.existeRecibo_Actualizar(95, 8, 9502, idSinNumero))
        ' Only the receipt of type RX E, whose es_ctacte is False, is reported as a
        ' non-current-account receipt.
        Assert.True(r.existeRecibo_EsCtaCteFalse(idOtroTipo))
        Assert.False(r.existeRecibo_EsCtaCteFalse(idSinNumero))

        ' Receipts from the handheld: found by their PDA number, shown as branch-number.
        r.nuevoRecibo()
        r.setfec_recibo("2026-03-21") : r.setfec_comision_recibo("2026-03-21") : r.setnro_suc_recibo("95") : r.setnro_recibo("9")
        r.setnro_recibo_pda("PDA-77") : r.setobs_recibo("") : r.setporcentaje_comision("0") : r.setfk_id_cliente("9502") : r.setfk_id_operario("9501") : r.setfk_id_tipo_recibo("9501")
        ' Finding it by "PDA-77" loads it. The PDA number getter then returns the branch and
        ' number as "0095-00000009", and the seller reads back as the operator 9501.
        Assert.True(r.guardarReciboPDA())
        Assert.False(r.existeReciboPDA("PDA-00"))
        Assert.True(r.existeReciboPDA("PDA-77"))
        Assert.Equal("0095-00000009", r.getnro_recibo_pda())
        Assert.Equal(9502L, r.getfk_id_cliente())
        Assert.Equal("9501", r.getfk_id_vendedor())

        ' Receipt types, filtered by current account and ordered by their order number.
        Dim tipos As DataSet = New clsTipos_Recibos().getTipos_Recibos_DataSet("")
        Dim nombres = tipos.Tables(0).Rows.Cast(Of DataRow)().Select(Function(f) f("Comprobante").ToString()).ToList()
        Assert.True(nombres.IndexOf("RX E") < nombres.IndexOf("RC E"))
        Dim ctaCte = New clsTipos_Recibos().getTipos_Recibos_DataSet("True").Tables(0).Rows.Cast(Of DataRow)().Select(Function(f) f("Comprobante").ToString()).ToList()
        Assert.Contains("RC E", ctaCte)
        Assert.DoesNotContain("RX E", ctaCte)
        Dim tipo As New clsTipo_Recibo
        tipo.getTipo_Recibo(9502)
        Assert.Equal("RX E", tipo.getdes_tipo_recibo())
        Assert.Equal("False", tipo.getes_ctacte())

        ' Listing with and without the number filter, and the commissions list.
        Dim recibos As New clsRecibos
        Assert.Equal(2, recibos.getRecibos_DataSet("", IDCliente:=9501, nroSuc:=95).Tables(0).Rows.Count)
        Assert.Equal(1, recibos.getRecibos_DataSet("", FiltroNroRecibo:="8", IDCliente:=9501).Tables(0).Rows.Count)
        Assert.Equal(2, recibos.getComisionesPorCobranzas_DataSet("", FiltroCliente:="fantasia e").Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub ReciboImputadoAComprobantesDeVentaYLoQueElClienteDebe()
        ' Receipt 21 holds 500 in cash. Voucher 9501 is active at 2 x 100 + 21% = 242, and voucher
        ' 9503 is annulled.
        Dim id As Long = NuevoRecibo(9501, 9501, "21")
        Efectivo(9501, id, 9501, "500", "1")
        Comprobante(9501, 9501, "activo", 2, 100)
        Comprobante(9503, 9501, "anulado", 1, 100)
        Dim imputacion As New clsRecibo_en_Comprobante_Venta
        ' Each "voucher:amount" pair is split on the colon: 200 goes to the invoice and 50 to the
        ' annulled voucher.
        For Each par In {"9501:200", "9503:50"}
            imputacion.nuevoRecibo_en_Comprobante_Venta()
            imputacion.setfk_id_recibo(CStr(id))
            imputacion.setfk_id_comprobante_venta(par.Split(":"c)(0))
            imputacion.setimp_recibo_en_comprobante_venta(par.Split(":"c)(1))
            Assert.True(imputacion.guardarRecibo_en_Comprobante_Venta())
        Next

        ' The invoice is 2 x 100 + 21% VAT = 242; 200 of the receipt pays it, so 42 is still owed.
        Dim enlaces As New clsRecibos_en_Comprobantes_Ventas
        ' The annulled voucher reads 0 linked even though 50 was stored for it, and the receipt's
        ' voucher list below has a single row. The annulled voucher is therefore expected to be
        ' left out of both.
        Assert.Equal(200.0, enlaces.traerRecibosEnlazadosPorComprobanteVenta(9501), 6)
        Assert.Equal(0.0, enlaces.traerRecibosEnlazadosPorComprobanteVenta(9503), 6)
        Dim factura As DataRow = Fila(enlaces.getRecibos_en_Comprobantes_Ventas_idRecibo_Dataset(id), "ID", 9501)
        Assert.Equal(1, factura.Table.Rows.Count)
        Assert.Equal(42.0, CDbl(factura("Importe")) - CDbl(factura("Recibo")), 6)
        Assert.Equal("FA E 0003-00009501", factura("Comprobante"))
        Dim pago As DataRow = Fila(enlaces.getRecibos_en_Comprobantes_Ventas_idCV_Dataset(9501), "ID", id)
        Assert.Equal(500.0, CDbl(pago("Importe")), 6)
        Assert.Equal(200.0, CDbl(pago("Imputado")), 6)

        ' What the receipt still has to apply, and the client's applied totals.
        Assert.Equal(250.0, New clsRecibo().traerImporteReciboSinImputar(id), 6)
        Dim recibos As New clsRecibos
        Dim conSaldo As DataRow = Fila(recibos.getRecibosConSaldo_x_Cliente_DataSet(9501, "True"), "ID", id)
        Assert.Equal(250.0, CDbl(conSaldo("TotalImputado")), 6)
        Assert.Equal(250.0, CDbl(conSaldo("SinImputar")), 6)
        Assert.Equal(250.0, Celda(recibos.getSaldosRecibos_x_idCliente_DesdeFecha_DataSet(9501, Desde, "True"), "ID", id, "Importe"), 6)
        ' Links to vouchers total 200 for filter "" and for "True", because RC E is a
        ' current-account type, and 0 for "False".
        Assert.Equal(200.0, recibos.traerSaldoRecibosEnlazadosComprobantes_Ventas_x_Cliente_HastaFecha(9501, "", "2026-04-01"), 6)
        Assert.Equal(200.0, recibos.traerSaldoRecibosEnlazadosComprobantes_Ventas_x_Cliente_HastaFecha(9501, "True", "2026-04-01"), 6)
        Assert.Equal(0.0, recibos.traerSaldoRecibosEnlazadosComprobantes_Ventas_x_Cliente_HastaFecha(9501, "False", "2026-04-01"), 6)
        ' A linked receipt is left out of the opening balance of unlinked receipts.
        Assert.Equal(500.0, recibos.traerImporteRecibos_x_Cliente_HastaFecha(9501, "", "2026-04-01"), 6)
        Assert.Equal(0.0, recibos.traerImporteRecibos_x_Cliente_HastaFecha(9501, "", "2026-04-01", "True"), 6)
        ' The Imputado column of the general listing shows the same 250, that is, both links.
        Assert.Equal(250.0, Celda(recibos.getRecibos_DataSet("", IDCliente:=9501), "ID", id, "Imputado"), 6)

        ' Removing the links, first by voucher then by receipt.
        Assert.True(imputacion.existeImputaciones_en_ComprobantesVentas(9501))
        Assert.Equal(id, imputacion.getfk_id_recibo())
        Assert.True(imputacion.eliminarRecibo_en_Comprobante_Venta_x_idCV(9501))
        Assert.False(imputacion.existeImputaciones_en_ComprobantesVentas(9501))
        Assert.True(imputacion.existeImputaciones_en_Recibo(id))
        Assert.True(imputacion.eliminarRecibo_en_Comprobante_Venta_x_idRecibo(id))
        Assert.False(imputacion.existeImputaciones_en_Recibo(id))
        Assert.Equal(500.0, New clsRecibo().traerImporteReciboSinImputar(id), 6)
    End Sub

    <Fact>
    Public Sub AjustesDeCuentaCorrienteConRecibosAplicadosYSaldo()
        ' The first adjustment is 80, current-account, dated February, and its id is read back as
        ' the highest adjustment id. The second is 40, not current-account, dated March.
        Dim ajuste As New clsAjuste_Cuenta_Corriente_Clientes
        Dim ajustes As New clsAjustes_Cuenta_Corriente_Clientes
        ajuste.nuevoAjuste_Cuenta_Corriente_Cliente()
        ajuste.setdes_ajuste_cuenta_corriente_cliente("Interes d'mora") : ajuste.setfec_ajuste_cuenta_corriente_cliente("2026-02-10")
        ajuste.setfk_id_cliente("9501") : ajuste.setes_ctacte("True") : ajuste.setimp_ajuste_cuenta_corriente_cliente("80")
        Assert.True(ajuste.guardarAjuste_Cuenta_Corriente_Cliente())
        Dim idAjuste As Long = CLng(ajustes.MaximoValor())
        ajuste.nuevoAjuste_Cuenta_Corriente_Cliente()
        ajuste.setdes_ajuste_cuenta_corriente_cliente("Redondeo") : ajuste.setfec_ajuste_cuenta_corriente_cliente("2026-03-05")
        ajuste.setfk_id_cliente("9501") : ajuste.setes_ctacte("False") : ajuste.setimp_ajuste_cuenta_corriente_cliente("40")
        Assert.True(ajuste.guardarAjuste_Cuenta_Corriente_Cliente())

        ajuste.getAjuste_Cuenta_Corriente_Cliente(idAjuste)
        Assert.Equal("Interes d'mora", ajuste.getdes_ajuste_cuenta_corriente_cliente())
        Assert.Equal("CLIENTE E UNO", ajuste.getraz_soc_cliente())
        ' The amount is updated to 90 and reloaded. The totals that follow use 90, not 80.
        ajuste.setimp_ajuste_cuenta_corriente_cliente("90")
        Assert.True(ajuste.actualizarAjuste_Cuenta_Corriente_Cliente(idAjuste))
        ajuste.getAjuste_Cuenta_Corriente_Cliente(idAjuste)
        Assert.Equal(90.0, ajuste.getimp_ajuste_cuenta_corriente_cliente(), 6)
        Assert.Equal(2, ajustes.getAjustes_Cuenta_Corriente_Clientes_DataSet(9501).Tables(0).Rows.Count)
        ' Up to year end, current-account gives 90 and all give 90 + 40 = 130. Up to 2026-03-01,
        ' only the February 90 counts. March 2026 alone gives the 40.
        Assert.Equal(90.0, ajustes.traerImporteAjustes_Cuenta_Corriente_Clientes_x_Cliente_HastaFecha("True", 9501, "2026-12-31"), 6)
        Assert.Equal(130.0, ajustes.traerImporteAjustes_Cuenta_Corriente_Clientes_x_Cliente_HastaFecha("", 9501, "2026-12-31"), 6)
        Assert.Equal(90.0, ajustes.traerImporteAjustes_Cuenta_Corriente_Clientes_x_Cliente_HastaFecha("", 9501, "2026-03-01"), 6)
        Assert.Equal(40.0, ajustes.traerImporteAjustes_Cuenta_Corriente_Clientes_x_Cliente_PorMes("", 9501, 3, 2026), 6)

        ' A receipt of 100 pays 30 of the adjustment: 60 still owed, 70 of the receipt unapplied.
        Dim id As Long = NuevoRecibo(9501, 9501, "31")
        Efectivo(9501, id, 9501, "100", "1")
        Dim aplicado As New clsRecibo_en_Ajuste_Cuenta_Corriente_Cliente
        aplicado.nuevoRecibo_en_Ajuste_Cuenta_Corriente_Cliente()
        aplicado.setfk_id_recibo(CStr(id)) : aplicado.setfk_id_ajuste_cuenta_corriente_cliente(CStr(idAjuste)) : aplicado.setimp_recibo_en_ajuste_cuenta_corriente_cliente("30")
        Assert.True(aplicado.guardarRecibo_en_Ajuste_Cuenta_Corriente_Cliente())
        ' 30 of the 90 is paid, so the unpaid list shows a balance of 60. The client listing shows
        ' the payment as -30 in its Recibo column.
        Assert.Equal(60.0, Celda(ajustes.getAjustes_Cuenta_Corrientes_Clientes_Impagos_DataSet("True", 9501), "ID", idAjuste, "Saldo"), 6)
        Assert.Equal(-30.0, Celda(ajustes.getAjustes_Cuenta_Corriente_Clientes_x_idCliente_DesdeFecha_DataSet("", 9501, "2026-01-01"), "ID", idAjuste, "Recibo"), 6)
        ' The adjustment with a link counts whole as imputed, 90, and the other as not imputed,
        ' 40.
        Assert.Equal(90.0, ajustes.traerImporteAjustes_Cuenta_Corriente_Clientes_x_Cliente_Imputados_HastaFecha("", 9501), 6)
        Assert.Equal(40.0, ajustes.traerImporteAjustes_Cuenta_Corriente_Clientes_x_Cliente_No_Imputados_HastaFecha("", 9501), 6)
        Dim enlaces As New clsRecibos_en_Ajustes_Cuenta_Corriente_Clientes
        Assert.Equal(30.0, enlaces.traerRecibosEnlazadosPorAjuste(idAjuste), 6)
        Dim pago As DataRow = Fila(enlaces.getRecibos_en_Ajustes_Cuenta_Corriente_Clientes_idACCC_Dataset(idAjuste), "ID", id)
        Assert.Equal(100.0, CDbl(pago("Importe")), 6)
        Assert.Equal(30.0, CDbl(pago("Imputado")), 6)
        Assert.Equal(30.0, Celda(enlaces.getRecibos_en_Ajustes_Cuenta_Corriente_Clientes_IDRecibo_Dataset(id), "ID", idAjuste, "Recibo"), 6)
        ' The receipt keeps 100 - 30 = 70 unapplied. Its current-account links add up to 30.
        Assert.Equal(70.0, New clsRecibo().traerImporteReciboSinImputar(id), 6)
        Assert.Equal(30.0, New clsRecibos().traerSaldoRecibosEnlazadosAjustesCuentaCorriente_x_Cliente_HastaFecha(9501, "True"), 6)

        ' Paying the remaining 60 settles it: it leaves the unpaid list.
        aplicado.setimp_recibo_en_ajuste_cuenta_corriente_cliente("60")
        Assert.True(aplicado.guardarRecibo_en_Ajuste_Cuenta_Corriente_Cliente())
        Assert.Equal(0, ajustes.getAjustes_Cuenta_Corrientes_Clientes_Impagos_DataSet("True", 9501).Tables(0).Rows.Count)
        Assert.Equal(1, ajustes.getAjustes_Cuenta_Corrientes_Clientes_Impagos_DataSet("", 9501).Tables(0).Rows.Count)

        ' An adjustment voucher taken inside a receipt.
        Dim enRecibo As New clsAjuste_Cuenta_Corriente_Cliente_en_Recibo
        enRecibo.nuevoAjusteCuentaCorrienteClientes_en_Recibo()
        ' The link is stored and found by voucher id 9504. It is then removed by that same id.
        enRecibo.setfk_id_recibo(CStr(id)) : enRecibo.setfk_id_caja("9501") : enRecibo.setfk_id_comprobante_venta("9504")
        Assert.True(enRecibo.guardarAjusteCuentaCorrienteClientes_en_Recibo())
        Assert.True(enRecibo.existeAjusteCuentaCorrienteClientes_en_Recibo(9504))
        Assert.Equal(id, enRecibo.getfk_id_recibo())
        Assert.Equal(1, New clsAjustes_Cuenta_Corriente_Clientes_en_Recibos().getAjustes_Cuenta_Corriente_Clientes_en_Recibos_idRecibo_Dataset(id).Tables(0).Rows.Count)
        Assert.True(enRecibo.eliminarAjusteCuentaCorrienteClientes_en_Recibo(9504))
        Assert.False(enRecibo.existeAjusteCuentaCorrienteClientes_en_Recibo(9504))

        ' Deleting: links of the adjustment first, then the adjustments of the client.
        Assert.True(aplicado.existeImputaciones_en_Ajuste(idAjuste))
        Assert.True(aplicado.eliminarRecibo_en_Ajuste_Cuenta_Corriente_Cliente_x_idACCC(idAjuste))
        Assert.False(aplicado.existeImputaciones_en_Recibo(id))
        Assert.True(ajuste.eliminarAjuste_Cuenta_Corriente_Cliente(idAjuste))
        Assert.True(ajuste.eliminarAjuste_Cuenta_Corriente_Cliente(CLng(ajustes.MaximoValor())))
        Assert.False(ajuste.existeCliente_en_AjustesCtaCte(9501))
    End Sub

    <Fact>
    Public Sub ComprobantesDeRetencionRecibidosSusTiposYDuplicados()
        ' The type is tied to account 9501 and flagged for the sales VAT book. A name counts as
        ' repeated only after it has been saved.
        Dim tipo As New clsTipo_Comprobante_Retencion
        Dim tipos As New clsTipos_Comprobantes_Retenciones
        tipo.nuevoTipo_Comprobante_Retencion()
        tipo.setdes_tipo_comprobante_retencion("E RET IIBB") : tipo.setabrev_tipo_comprobante_retencion("IB")
        tipo.setfk_id_plan_de_cuenta("9501") : tipo.setse_incluye_en_libro_iva_ventas("True")
        Assert.False(tipo.esTipo_Comprobante_Retencion_Repetido("E RET IIBB"))
        Assert.True(tipo.guardarTipo_Comprobante_Retencion())
        Assert.True(tipo.esTipo_Comprobante_Retencion_Repetido("E RET IIBB"))
        ' Saving the same object again under a new name adds a second type. Both are then found in
        ' the listing by name, which gives their ids.
        tipo.setdes_tipo_comprobante_retencion("E RET IVA") : tipo.setabrev_tipo_comprobante_retencion("IVA")
        Assert.True(tipo.guardarTipo_Comprobante_Retencion())
        Dim lista As DataSet = tipos.getTipos_Comprobantes_Retenciones_DataSet()
        Dim idIIBB As Long = CLng(Fila(lista, "Comprobante", "E RET IIBB")("ID"))
        Dim idIVA As Long = CLng(Fila(lista, "Comprobante", "E RET IVA")("ID"))
        Assert.Equal("RETENCIONES E - 119", Fila(lista, "Comprobante", "E RET IVA")("Cuenta"))

        ' Renaming a type: its own name is no duplicate, another type's name is.
        tipo.getTipo_Comprobante_Retencion(idIIBB)
        Assert.Equal("IB", tipo.getabrev_tipo_comprobante_retencion())
        tipo.setdes_tipo_comprobante_retencion("E RET GANANCIAS") : tipo.setse_incluye_en_libro_iva_ventas("False")
        Assert.False(tipo.esTipo_Comprobante_Retencion_RepetidoActualizar("E RET GANANCIAS", idIIBB))
        Assert.True(tipo.esTipo_Comprobante_Retencion_RepetidoActualizar("E RET IVA", idIIBB))
        tipo.actualizarTipo_Comprobante_Retencion(idIIBB)
        tipo.getTipo_Comprobante_Retencion(idIIBB)
        Assert.Equal("E RET GANANCIAS", tipo.getdes_tipo_comprobante_retencion())
        Assert.Equal("False", tipo.getse_incluye_en_libro_iva_ventas())

        ' Vouchers are stored negated; the number repeats only within client and type.
        Dim ret As New clsComprobante_Retencion
        Dim rets As New clsComprobantes_Retenciones
        ' Each entry is "type:number:amount". The numbers contain a dash but no colon, so the
        ' split always gives three parts.
        For Each datos In {idIIBB & ":0001-100:150.5", idIVA & ":0001-200:20"}
            Dim d() As String = datos.Split(":"c)
            ret.nuevoComprobante_Retencion()
            ret.setfec_comprobante_retencion("2026-03-10") : ret.setfec_contab_comprobante_retencion("2026-03-12")
            ret.setfk_id_tipo_comprobante_retencion(d(0)) : ret.setnro_comprobante_retencion(d(1)) : ret.setimp_comprobante_retencion(d(2)) : ret.setfk_id_cliente("9501")
            Assert.False(ret.esNumeroRetencion_Repetido(d(1), CLng(d(0)), 9501))
            Assert.True(ret.guardarComprobante_Retencion())
        Next
        Dim idRet As Long = CLng(rets.MaximoValor())
        ' A number is repeated only for the same number, type and client. Changing the client or
        ' the type clears it, and the update check skips the voucher itself.
        Assert.True(ret.esNumeroRetencion_Repetido("0001-200", idIVA, 9501))
        Assert.False(ret.esNumeroRetencion_Repetido("0001-200", idIVA, 9502))
        Assert.False(ret.esNumeroRetencion_Repetido("0001-200", idIIBB, 9501))
        Assert.False(ret.esNumeroRetencion_RepetidoActualizar("0001-200", idIVA, 9501, idRet))
        ' The 20 reads back as -20, and the type name is joined in. The number is then changed to
        ' 0001-201.
        ret.getComprobante_Retencion(idRet)
        Assert.Equal(-20.0, ret.getimp_comprobante_retencion(), 6)
        Assert.Equal("E RET IVA", ret.getdes_tipo_comprobante_retencion())
        ret.setnro_comprobante_retencion("0001-201")
        ret.actualizarComprobante_Retencion(idRet)
        Assert.True(ret.esNumeroRetencion_Repetido("0001-201", idIVA, 9501))

        ' An empty amount is refused before anything is written.
        ret.nuevoComprobante_Retencion()
        ret.setfk_id_tipo_comprobante_retencion(CStr(idIVA)) : ret.setfk_id_cliente("9501")
        Assert.Throws(Of InvalidCastException)(Function() ret.guardarComprobante_Retencion())

        ' Listings: filters, the sales VAT book only takes flagged types.
        Dim listado As DataSet = rets.getComprobantes_Retenciones_DataSet(Desde, Hasta, "CONTABILIZACION", "0001", "e uno")
        Assert.Equal(2, listado.Tables(0).Rows.Count)
        Assert.Equal(150.5, Celda(listado, "Comprobante", "E RET GANANCIAS 0001-100", "Importe"), 6)
        Assert.Equal(1, rets.getComprobantes_Retenciones_DataSet(idTipoCR:=idIVA, FiltroCliente:="fantasia").Tables(0).Rows.Count)
        ' The March book keeps only types flagged for the VAT book. GANANCIAS is now unflagged, so
        ' 0001-100 is absent. The kept row shows the client's province, and its total stays
        ' negative at -20.
        Dim libro As DataSet = rets.getComprobantesRetenciones_LibroIVA_DataSet(3, 2026)
        Assert.Equal("PROV E", Fila(libro, "Número", "0001-201")("Provincia"))
        Assert.DoesNotContain(libro.Tables(0).Rows.Cast(Of DataRow)(), Function(f) f("Número").ToString() = "0001-100")
        Assert.Equal(-20.0, Celda(rets.getTotalesComprobantesRetenciones_LibroIVA_DataSet(3, 2026), "Tipo", "E RET IVA", "Importe"), 6)

        ' Received in a receipt: they add by their size to the receipt and the cash box.
        Dim id As Long = NuevoRecibo(9501, 9501, "41", "2026-03-12 12:00:00")
        Dim enRecibo As New clsComprobante_Retencion_en_Recibo
        For Each idR In {idRet - 1, idRet}
            enRecibo.nuevoComprobante_Retencion_en_Recibo()
            enRecibo.setfk_id_recibo(CStr(id)) : enRecibo.setfk_id_caja("9501") : enRecibo.setfk_id_comprobante_retencion(CStr(idR))
            Assert.True(enRecibo.guardarComprobante_Retencion_en_Recibo())
        Next
        Assert.Equal(170.5, New clsRecibo().traerImporteRecibo(id), 6)
        Dim enRecibos As New clsComprobantes_Retenciones_en_Recibos
        Assert.Equal(170.5, enRecibos.traerImporte_Comprobantes_Retenciones_en_Recibos("True", Desde, Hasta, 9501), 6)
        Assert.Equal(0.0, enRecibos.traerImporte_Comprobantes_Retenciones_en_Recibos("True", Desde, Hasta, 9502), 6)
        Assert.Equal(2, enRecibos.getComprobantes_Retenciones_en_Recibos_idRecibo_Dataset(id).Tables(0).Rows.Count)
        Assert.True(enRecibo.existeComprobanteRetencion_en_Recibo(idRet))
        Assert.Equal(id, enRecibo.getfk_id_recibo())
        ' Removing the link of the 20 voucher brings the receipt back to 150.5. The withholdings
        ' themselves are deleted only afterwards.
        Assert.True(enRecibo.eliminarComprobante_Retencion_en_Recibo(idRet))
        Assert.False(enRecibo.existeComprobanteRetencion_en_Recibo(idRet))
        Assert.Equal(150.5, New clsRecibo().traerImporteRecibo(id), 6)

        Assert.True(ret.eliminarComprobante_Retencion(idRet))
        Assert.True(ret.eliminarComprobante_Retencion(idRet - 1))
        Assert.False(ret.existeCliente_en_Comprobantes_Retenciones(9501))
    End Sub

    <Fact>
    Public Sub ImputacionDelReciboACuentasDeVenta()
        ' Receipt 51 holds 300 in cash. Two account lines are added from "account:amount" pairs:
        ' 100 to account 9501 and 50.25 to account 9502.
        Dim id As Long = NuevoRecibo(9501, 9501, "51")
        Efectivo(9501, id, 9501, "300", "1")
        Dim cuenta As New clsCuenta_Imputacion_Recibo_x_Recibo
        For Each par In {"9501:100", "9502:50.25"}
            cuenta.nuevaCuentaImputacionRecibo_x_Recibo()
            cuenta.setfk_id_recibo(CStr(id))
            cuenta.setfk_id_cuenta_imputacion_item_venta(par.Split(":"c)(0))
            cuenta.setimp_cuenta_imputacion_recibo_x_recibo(par.Split(":"c)(1))
            Assert.True(cuenta.guardarCuentaImputacionRecibo_x_Recibo())
        Next
        ' The save does not return an id, so the newest line id is read as the highest one.
        Dim idLinea As Long = CLng(Valor("SELECT MAX(id_cuenta_imputacion_recibo_x_recibo) AS valor FROM cuentas_imputacion_recibos_x_recibos"))
        cuenta.getCuentaImputacionRecibo_x_Recibo(idLinea)
        Assert.Equal("9502", cuenta.getfk_id_cuenta_imputacion_item_venta())
        Assert.Equal(50.25, CDbl(cuenta.getimp_cuenta_imputacion_recibo_x_recibo()), 6)
        Assert.Equal(id, cuenta.getfk_id_recibo())

        Dim cuentas As New clsCuentas_Imputacion_Recibos_x_Recibos
        Dim porRecibo As DataSet = cuentas.getCuentasImputacionRecibos_x_idRecibo_DataSet(id)
        ' The per-receipt list shows 100 on CTA E UNO. The receipt listing's A Cuentas column
        ' shows 100 + 50.25 = 150.25.
        Assert.Equal(100.0, Celda(porRecibo, "Cuenta", "CTA E UNO", "Importe"), 6)
        Assert.Equal(150.25, Celda(New clsRecibos().getRecibos_DataSet("", IDCliente:=9501), "ID", id, "A Cuentas"), 6)
        ' Detailed: one row per account line; a cash box keeps only receipts with money in it.
        Assert.Equal(2, cuentas.getCuentasImputacionRecibosDetallado_DataSet(Desde, Hasta, 0, 9501, 9501).Tables(0).Rows.Count)
        Assert.Equal(1, cuentas.getCuentasImputacionRecibosDetallado_DataSet(Desde, Hasta, 9502).Tables(0).Rows.Count)
        Assert.Equal(0, cuentas.getCuentasImputacionRecibosDetallado_DataSet(Desde, Hasta, 0, 0, 9502).Tables(0).Rows.Count)
        ' A credit note of two items (121) with a perception of 100 lowers the box to 79, not below zero;
        ' a second perception row of 10 leaves 69.
        Comprobante(9503, 9502, "activo", 1, 50)
        Ejecutar("INSERT INTO items_comprobantes_ventas (fk_id_comprobante_venta, can_item_comprobante_venta, imp_neto_item_comprobante_venta, porc_desc_item_comprobante_venta, porc_iva_item_comprobante_venta, imp_int_item_comprobante_venta) VALUES (9503, 1, 50, 0, 21, 0);" &
                 "INSERT INTO percepciones_x_comprobantes_ventas (fk_id_comprobante_venta, imp_percepcion) VALUES (9503, 100)")
        ' The credit note is linked to the receipt by plain SQL with -221. The detailed listing
        ' keeps its two account rows afterwards.
        Ejecutar("INSERT INTO notas_creditos_ventas_en_recibos (fk_id_recibo, fk_id_caja, fk_id_comprobante_venta, imp_comprobante_venta) VALUES (@p0, 9501, 9503, -221)", id)
        Assert.Equal(2, cuentas.getCuentasImputacionRecibosDetallado_DataSet(Desde, Hasta, 0, 9501, 9501).Tables(0).Rows.Count)
        ' A second perception of 10 on the same credit note still leaves two rows.
        Ejecutar("INSERT INTO percepciones_x_comprobantes_ventas (fk_id_comprobante_venta, imp_percepcion) VALUES (9503, 10)")
        Assert.Equal(2, cuentas.getCuentasImputacionRecibosDetallado_DataSet(Desde, Hasta, 0, 9501, 9501).Tables(0).Rows.Count)

        ' Deleting by receipt id removes both account lines at once.
        Assert.True(cuenta.existeCuentaImputacionRecibo_x_Recibo(id))
        Assert.True(cuenta.eliminarCuentaImputacionRecibo_x_Recibo(id))
        Assert.False(cuenta.existeCuentaImputacionRecibo_x_Recibo(id))
    End Sub

End Class
