''' <summary>
''' Area G: chart of accounts, journal entries and monthly closings; operators, areas, actions and
''' the system log; warranties; clsUtilidades (checks, connected users, EnviarMail over a loopback
''' SMTP receiver). Every test deletes the rows it inserts.
''' </summary>
Public Class AreaG_ContabilidadTests

    Private Function NuevoOperario(ByVal nombre As String, ByVal usuario As String, ByVal habilitado As String) As Long
        Dim op As New clsOperario
        op.nuevoOperario()
        op.setdes_operario(nombre)
        op.setnombre_usuario(usuario)
        op.setcontrasena_usuario("clave")
        op.setcontacto_usuario("contacto de " & nombre)
        op.sethabilitado(habilitado)
        op.setpermitir_modificar_precios("True")
        op.setpermitir_ver_costos_stock("False")
        op.setpermitir_editar_costos_productos_abm("False")
        op.setpermitir_eliminar_costos_productos("False")
        op.setpermitir_realizar_transferencias_entre_cajas("False")
        op.setpermitir_adm_cv_cta_cte("False")
        op.setpermitir_adm_cv_stock("False")
        op.setpermitir_eliminar_factura_electronica("False")
        op.setpermitir_cambiar_lista_precios_en_facturador("False")
        op.setmostrar_imagenes_productos_predeterminado("False")
        op.setmostrar_total_facturacion("False")
        op.setmostrar_disponibilidad_total("False")
        op.setagregar_lista_usuarios_en_facturador("True")
        op.setlimitar_caja_desposito_punto_venta_local("False")
        op.setutilizar_mail_usuario_para_envio("False")
        op.setfk_id_caja("1")
        op.setfk_id_deposito("2")
        op.setnro_sucursal("3")
        op.setmail_usuario(usuario & "@prueba.com")
        op.setcontrasena_mail_usuario("x")
        Assert.True(op.guardarOperario())
        Return CLng(Valor("SELECT MAX(id_operario) AS valor FROM operarios"))
    End Function

    Private Function NuevaCuenta(ByVal des As String, ByVal cod As String, Optional ByVal resultado As String = "False", Optional ByVal patrimonial As String = "True") As Long
        Dim pc As New clsPlan_de_Cuenta
        pc.nuevoPlanDeCuenta()
        pc.setdes_plan_de_cuenta(des)
        pc.setcod_plan_de_cuenta(cod)
        pc.setimputable("True")
        pc.setes_resultado(resultado)
        pc.setes_patrimonial(patrimonial)
        pc.setes_activo("True")
        Assert.True(pc.guardarPlanDeCuenta())
        Return CLng(Valor("SELECT MAX(id_plan_de_cuenta) AS valor FROM planes_de_cuentas"))
    End Function

    Private Function Movimiento(ByVal idAsiento As Long, ByVal idCuenta As Long, ByVal importe As String, ByVal debe As Boolean) As Long
        Dim m As New clsAsiento_Contable_Movimiento
        m.nuevoAsientoContableMovimiento()
        m.setfk_id_asiento_contable(CStr(idAsiento))
        m.setfk_id_plan_de_cuenta(CStr(idCuenta))
        m.setimp_asiento_contable_movimiento(importe)
        m.setes_debe(debe)
        m.setes_haber(Not debe)
        m.setobs_asiento_contable_movimiento("línea " & importe)
        Assert.True(m.guardarAsientoContableMovimiento())
        Return CLng(Valor("SELECT MAX(id_asiento_contable_movimiento) AS valor FROM asientos_contables_movimientos"))
    End Function

    Private Function Asiento(ByVal idOperario As Long, ByVal fecha As String, ByVal detalle As String, ByVal idRecibo As Long) As Long
        Dim ac As New clsAsiento_Contable
        ac.nuevoAsientoContable()
        ac.setfec_asiento_contable(fecha)
        ac.setdes_asiento_contable(detalle)
        ac.setnro_grupo_asiento_contable("7")
        ac.setfk_id_operario(CStr(idOperario))
        ac.setfk_id_recibo(CStr(idRecibo))
        Assert.True(ac.guardarAsientoContable_de_Recibo())
        Assert.True(ac.existeAsientoContable_x_idRecibo(idRecibo))
        Return CLng(ac.getid_asiento_contable())
    End Function

    Private Sub Limpiar()
        For Each tabla As String In {"asientos_contables_movimientos", "asientos_contables", "planes_de_cuentas", "cierres_mensuales_contables",
                                     "areas_acciones_x_operarios", "areas_x_operarios", "areas_acciones_x_areas", "areas_acciones", "areas",
                                     "logs_sistema", "garantias_items", "garantias", "operarios"}
            Ejecutar("DELETE FROM " & tabla)
        Next
    End Sub

    ' ---------------------------------------------------------------- 1. Contabilidad

    <Fact>
    Public Sub PlanDeCuentasGuardaBuscaListaYControlaRepetidos()
        Limpiar()
        Try
            Dim idCaja As Long = NuevaCuenta("Caja", "110101")
            Dim idVentas As Long = NuevaCuenta("Ventas", "410101", "True", "False")
            NuevaCuenta("Alquileres", "510101", "True", "False")
            Dim pc As New clsPlan_de_Cuenta
            pc.getPlanDeCuenta(idCaja)
            Assert.Equal("Caja", pc.getdes_plan_de_cuenta())
            Assert.Equal("110101", pc.getcod_plan_de_cuenta())
            Assert.Equal("True", pc.getimputable())

            ' Repeated code, repeated detail, both together; the edited row is not its own duplicate.
            Assert.True(pc.esCodigoRepetido(410101))
            Assert.Equal(idVentas, CLng(pc.getid_plan_de_cuenta()))
            Assert.Equal("Ya hay un Plan de Cuenta con ese Código !!", pc.getMensajedeError())
            Assert.True(pc.esDetalleRepetido("Caja"))
            Assert.True(pc.esPlanDeCuentaRepetido("Caja", 110101))
            Assert.False(pc.esPlanDeCuentaRepetido("Caja", 410101))
            Assert.False(pc.esCodigoRepetidoActualizar(110101, idCaja))
            Assert.True(pc.esCodigoRepetidoActualizar(110101, idVentas))
            Assert.False(pc.esPlanDeCuentaRepetidoActualizar("Caja", 110101, idCaja))

            pc.getPlanDeCuenta(idCaja)
            pc.setdes_plan_de_cuenta("Caja en pesos")
            pc.setimputable("")
            Assert.True(pc.actualizarPlanDeCuenta(idCaja))
            pc.getPlanDeCuenta(idCaja)
            Assert.Equal("Caja en pesos", pc.getdes_plan_de_cuenta())
            Assert.Equal("False", pc.getimputable())
            ' An empty code is refused before any SQL is sent.
            pc.setcod_plan_de_cuenta("")
            Assert.Throws(Of InvalidCastException)(Function() pc.actualizarPlanDeCuenta(idCaja))

            Dim lista As New clsPlanes_de_Cuentas
            Dim tabla As DataTable = lista.getPlanesDeCuentas_DataSet().Tables("TablaMultiple")
            Assert.Equal(3, tabla.Rows.Count)
            Assert.Equal("1-1-01-01", CStr(tabla.Rows(0)("Código")).Trim())
            Assert.Equal(1, lista.getPlanesDeCuentas_DataSet("venta").Tables(0).Rows.Count)
            Assert.Equal(1, lista.getPlanesDeCuentas_DataSet("4101").Tables(0).Rows.Count)
            ' Caja is no longer postable; the rest by code or by description.
            Dim imputables As DataTable = lista.getPlanesDeCuentasImputables_DataSet().Tables(0)
            Assert.Equal(2, imputables.Rows.Count)
            Assert.Equal("Ventas - 410101", imputables.Rows(0)("Plan"))
            Assert.Equal("Alquileres", lista.getPlanesDeCuentasImputables_DataSet(False).Tables(0).Rows(0)("Descripción"))

            ' Default accounts live in row 1 of planes_de_cuentas_config.
            Dim cfg As New clsPlan_de_Cuenta_Config
            cfg.nuevoPlanDeCuentaConfig()
            cfg.setfk_id_plan_de_cuenta_cliente(CStr(idCaja))
            For Each setter As Action(Of String) In New Action(Of String)() {AddressOf cfg.setfk_id_plan_de_cuenta_debitofiscal, AddressOf cfg.setfk_id_plan_de_cuenta_efectivo,
                    AddressOf cfg.setfk_id_plan_de_cuenta_cheques_terceros, AddressOf cfg.setfk_id_plan_de_cuenta_nota_credito,
                    AddressOf cfg.setfk_id_plan_de_cuenta_otro, AddressOf cfg.setfk_id_plan_de_cuenta_proveedor,
                    AddressOf cfg.setfk_id_plan_de_cuenta_creditofiscal, AddressOf cfg.setfk_id_plan_de_cuenta_ret_ganancias,
                    AddressOf cfg.setfk_id_plan_de_cuenta_sicore_ganancias, AddressOf cfg.setfk_id_plan_de_cuenta_ajustesctacte_proveedor,
                    AddressOf cfg.setfk_id_plan_de_cuenta_ajustesctacte_cliente, AddressOf cfg.setfk_id_plan_de_cuenta_tarjeta_credito,
                    AddressOf cfg.setfk_id_plan_de_cuenta_ajustes_caja, AddressOf cfg.setfk_id_plan_de_cuenta_facturacion_lotes,
                    AddressOf cfg.setfk_id_plan_de_cuenta_intereses_ganados}
                setter(CStr(idVentas))
            Next
            cfg.setfk_id_plan_de_cuenta_resultado("99")
            cfg.actualizarPlanDeCuentaConfig()
            Dim leida As New clsPlan_de_Cuenta_Config
            leida.getPlanDeCuentaConfig()
            Assert.Equal(CStr(idCaja), leida.getfk_id_plan_de_cuenta_cliente())
            Assert.Equal(CStr(idVentas), leida.getfk_id_plan_de_cuenta_intereses_ganados())
            Assert.Equal(CStr(idVentas), leida.getfk_id_plan_de_cuenta_ajustes_caja())
            Assert.Equal("99", leida.getfk_id_plan_de_cuenta_resultado())

            pc.eliminarPlanDeCuenta(idCaja)
            Assert.Equal(2, lista.getPlanesDeCuentas_DataSet().Tables(0).Rows.Count)
        Finally
            Ejecutar("UPDATE planes_de_cuentas_config SET fk_id_plan_de_cuenta_cliente = NULL")
            Limpiar()
        End Try
    End Sub

    <Fact>
    Public Sub AsientoConMovimientosBalanceaYMayorCalculaSaldos()
        Limpiar()
        Try
            Dim idOp As Long = NuevoOperario("Contador", "conta", "True")
            Dim idCaja As Long = NuevaCuenta("Caja", "110101")
            Dim idVentas As Long = NuevaCuenta("Ventas", "410101", "True", "False")

            ' February: opening balance. March: the period.
            Dim idFeb As Long = Asiento(idOp, "2024-02-10", "apertura", 501)
            Movimiento(idFeb, idCaja, "1000", True)
            Movimiento(idFeb, idVentas, "1000", False)
            Dim idMar As Long = Asiento(idOp, "2024-03-05 14:30", "Venta en depósito", 502)
            Movimiento(idMar, idCaja, "-1500", True)
            Dim idMovHaber As Long = Movimiento(idMar, idVentas, "1499.5", False)

            Dim ac As New clsAsiento_Contable
            Assert.False(ac.esAsientoBalanceado(idMar))
            Assert.Equal(0.5, CDbl(ac.getdiferencia()))
            ac.getAsientoContable(idMar)
            Assert.Equal("VENTA EN DEPOSITO", ac.getdes_asiento_contable())
            Assert.Equal("Contador", ac.getdes_operario())
            Assert.Equal(1500.0, CDbl(ac.getimporte_debe()))
            Assert.Equal(1499.5, CDbl(ac.getimporte_haber()))
            Assert.Equal("502", CStr(ac.getfk_id_recibo()))
            Assert.Equal("False", ac.getvisado())

            ' Fix the credit line and the entry balances.
            Dim mov As New clsAsiento_Contable_Movimiento
            mov.getAsientoContableMovimiento(idMovHaber)
            Assert.Equal("Ventas", mov.getdes_plan_de_cuenta())
            Assert.Equal("410101", mov.getcod_plan_de_cuenta())
            Assert.Equal("True", mov.getes_haber())
            mov.setimp_asiento_contable_movimiento("1500")
            Assert.True(mov.actualizarAsientoContableMovimiento(idMovHaber))
            Assert.True(ac.esAsientoBalanceado(idMar))
            Assert.True(mov.existeAsientoContableMovimiento_x_PlanDeCuenta_entreFechas(idVentas, "2024-03-01", "2024-03-31"))
            Assert.False(mov.existeAsientoContableMovimiento_x_PlanDeCuenta_entreFechas(idVentas, "2024-04-01", "2024-04-30"))

            Assert.True(ac.visarAsiento(idMar))
            ac.getSumasDebeHaber("2024-03-01", "2024-03-31", "venta", "Si")
            Assert.Equal(1500.0, CDbl(ac.getimporte_debe()))
            ' Without filters the sums cover both entries; "No" keeps the unapproved one.
            ac.getSumasDebeHaber()
            Assert.Equal(2500.0, CDbl(ac.getimporte_debe()))
            Assert.Equal(2500.0, CDbl(ac.getimporte_haber()))
            ac.getSumasDebeHaber("", "", "", "No")
            Assert.Equal(1000.0, CDbl(ac.getimporte_haber()))
            Assert.True(ac.actualizarDetalleAsientoContable(idMar, "venta contado"))
            Assert.True(ac.actualizarFechaAsientoContable(idMar, "2024-03-06"))
            ac.getAsientoContable(idMar)
            Assert.Equal("VENTA CONTADO", ac.getdes_asiento_contable())
            Assert.Equal("True", ac.getvisado())

            ' Journal listings.
            Dim movs As New clsAsientos_Contables_Movimientos
            Assert.Equal(2, movs.getAsientosContablesMovimientos_x_AsientoContable_DataSet(idMar).Tables(0).Rows.Count)
            Assert.Equal(4, movs.getAsientosContablesMovimientos_DataSet().Tables(0).Rows.Count)
            Assert.Equal(2, movs.getAsientosContablesMovimientos_DataSet("2024-03-01", "2024-03-31").Tables(0).Rows.Count)
            Assert.Equal(1, movs.getAsientosContablesMovimientos_DataSet("", "", "contado", "", idCaja).Tables(0).Rows.Count)
            Dim mayorCaja As DataTable = movs.getAsientosContablesMovimientos_x_PlanDeCuenta_DataSet("", "", idCaja).Tables(0)
            Assert.Equal(2, mayorCaja.Rows.Count)
            Assert.Equal(1500.0, CDbl(mayorCaja.Rows(1)("Debe")))
            Assert.True(IsDBNull(mayorCaja.Rows(1)("Haber")))
            Assert.Equal(CStr(idMovHaber), movs.MaximoValor())
            Ejecutar("UPDATE planes_de_cuentas SET des_planilla_gasto = 'CAJA', des_planilla_gasto_grupo = 'DISPONIBLE' WHERE id_plan_de_cuenta = @p0", idCaja)
            Assert.Equal(2500.0, movs.getImporteAsientosPlanillaGastos_EntreMesAno(2, 2024, 3, 2024, "CAJA", True, False, False))
            Assert.Equal(1500.0, movs.getImporteAsientosPlanillaGastos_EntreMesAno(3, 2024, 3, 2024, "DISPONIBLE", True, False, True))
            Assert.Equal(0.0, movs.getImporteAsientosPlanillaGastos_EntreMesAno(2, 2024, 3, 2024, "CAJA", False, True, False))

            ' General ledger for March: Caja opens at 1000 debit and adds 1500; Ventas the opposite.
            Dim planes As New clsPlanes_de_Cuentas
            Dim mayor As DataTable = planes.getPlanesDeCuentas_MayorGeneral_DataSet("2024-03-01", "2024-03-31").Tables(0)
            Assert.Equal(2, mayor.Rows.Count)
            Assert.Equal(1000.0, CDbl(mayor.Rows(0)("Saldo Inicial")))
            Assert.Equal(1500.0, CDbl(mayor.Rows(0)("Debe")))
            Assert.Equal(0.0, CDbl(mayor.Rows(0)("Haber")))
            Assert.Equal(2500.0, CDbl(mayor.Rows(0)("Saldo Acumulado")))
            Assert.Equal(-2500.0, CDbl(mayor.Rows(1)("Saldo Acumulado")))
            Dim mayorMes As DataTable = planes.getPlanesDeCuentas_MayorGeneral_AnioMes_DataSet(3, 2024, 3, 2024, idVentas).Tables(0)
            Assert.Equal(1, mayorMes.Rows.Count)
            Assert.Equal(-1000.0, CDbl(mayorMes.Rows(0)("Saldo Inicial")))
            Assert.Equal(-1500.0, CDbl(mayorMes.Rows(0)("Saldo Período")))
            Assert.Equal(-1000.0, CDbl(planes.getPlanesDeCuentas_MayorGeneral_SaldoInicial_DataSet("2024-03-01", idVentas).Tables(0).Rows(0)("Saldo Inicial")))
            Assert.Equal(1000.0, CDbl(planes.getPlanesDeCuentas_MayorGeneral_SaldoInicial_MesAno_DataSet(3, 2024).Tables(0).Rows(0)("Saldo Inicial")))
            Dim resultado As DataTable = planes.getSaldos_CuentasResultado_DataSet("2024-01-01", "2024-12-31").Tables(0)
            Assert.Equal(1, resultado.Rows.Count)
            Assert.Equal(-2500.0, CDbl(resultado.Rows(0)("Saldo Acumulado")))
            Assert.Equal(2500.0, CDbl(planes.getSaldos_CuentasPatrimoniales_DataSet("2024-01-01", "2024-12-31").Tables(0).Rows(0)("Saldo Acumulado")))

            ' Deleting by receipt removes the lines, then the header.
            Dim m As New clsAsiento_Contable_Movimiento
            Assert.True(m.eliminarAsientoContableMovimiento_x_idRecibo(502))
            Assert.True(ac.eliminarAsientoContable_x_idRecibo(502))
            Assert.False(ac.existeAsientoContable_x_idRecibo(502))
            Assert.Equal("2", Valor("SELECT COUNT(*) AS valor FROM asientos_contables_movimientos"))
        Finally
            Limpiar()
        End Try
    End Sub

    <Fact>
    Public Sub AsientosPorOrigenSeGuardanBuscanYBorranPorSuVinculo()
        Limpiar()
        Try
            Dim idOp As Long = NuevoOperario("Origenes", "origenes", "True")
            Dim idCaja As Long = NuevaCuenta("Caja", "110101")
            ' {suffix of guardarAsientoContable_de_, link field, suffix of the _x_id lookups}
            Dim origenes As String()() = {
                New String() {"TransferenciaEntreCuentasBancarias", "transferencia_entre_cuenta_bancaria", "TransferenciaEntreCuentaBancaria"},
                New String() {"MovimientoCaja", "movimiento_caja", "MovimientoCaja"},
                New String() {"DepositoEfectivo", "deposito_efectivo_a_cuenta_bancaria", "DepositoEfectivo"},
                New String() {"ExtraccionEfectivo", "extraccion_efectivo_de_cuenta_bancaria", "ExtraccionEfectivo"},
                New String() {"MovimientoCuentaBancaria", "movimiento_cuenta_bancaria", "MovimientoCuentaBancaria"},
                New String() {"AjusteCtaCteCliente", "ajuste_cuenta_corriente_cliente", "AjusteCtaCteCliente"},
                New String() {"MovimientoFondo", "movimiento_fondo", "MovimientoFondo"},
                New String() {"AjusteCtaCteProveedor", "ajuste_cuenta_corriente_proveedor", "AjusteCtaCteProveedor"},
                New String() {"Pago", "pago", "Pago"},
                New String() {"PlazoFijo", "plazo_fijo", "PlazoFijo"},
                New String() {"ComprobanteVenta", "comprobante_venta", "ComprobanteVenta"},
                New String() {"ComprobanteCompra", "comprobante_compra", "ComprobanteCompra"},
                New String() {"ChequeTercero", "cheque", "Cheque"},
                New String() {"OtroAsientoContable", "asiento_contable", "fkidAsientoContable"}}
            Dim ac As New clsAsiento_Contable
            Dim mov As New clsAsiento_Contable_Movimiento
            For i As Integer = 0 To origenes.Length - 1
                Dim o As String() = origenes(i)
                Dim idOrigen As Long = 700 + i
                Dim buscar As String = If(o(2).StartsWith("fk"), "_x_", "_x_id") & o(2)
                ac.nuevoAsientoContable()
                ac.setfec_asiento_contable("2024-06-0" & (1 + i Mod 9))
                ac.setdes_asiento_contable("origen " & o(0))
                ac.setnro_grupo_asiento_contable(CStr(i))
                ac.setfk_id_operario(CStr(idOp))
                CallByName(ac, "setfk_id_" & o(1), CallType.Method, CStr(idOrigen))
                Assert.True(CallByName(ac, "guardarAsientoContable_de_" & o(0), CallType.Method), o(0))
                Assert.True(CallByName(ac, "existeAsientoContable" & buscar, CallType.Method, idOrigen), o(0))
                Dim idAsiento As Long = CLng(ac.getid_asiento_contable())
                Movimiento(idAsiento, idCaja, "10", True)
                ac.getAsientoContable(idAsiento)
                Assert.Equal(CStr(idOrigen), CStr(CallByName(ac, "getfk_id_" & o(1), CallType.Method)))
                Assert.Equal("ORIGEN " & o(0).ToUpper(), ac.getdes_asiento_contable())
                Assert.True(CallByName(mov, "eliminarAsientoContableMovimiento" & buscar, CallType.Method, idOrigen), o(0))
                Assert.Equal("0", Valor("SELECT COUNT(*) AS valor FROM asientos_contables_movimientos WHERE fk_id_asiento_contable = @p0", idAsiento))
                Assert.True(CallByName(ac, "eliminarAsientoContable" & buscar, CallType.Method, idOrigen), o(0))
                Assert.False(CallByName(ac, "existeAsientoContable" & buscar, CallType.Method, idOrigen), o(0))
            Next
            Assert.Equal("0", Valor("SELECT COUNT(*) AS valor FROM asientos_contables"))

            ' A payment entry moved to a cancelled own cheque.
            ac.nuevoAsientoContable()
            ac.setfec_asiento_contable("2024-07-01")
            ac.setdes_asiento_contable("pago con cheque")
            ac.setnro_grupo_asiento_contable("1")
            ac.setfk_id_operario(CStr(idOp))
            ac.setfk_id_pago("800")
            Assert.True(ac.guardarAsientoContable_de_Pago())
            Assert.True(ac.existeAsientoContable_x_idPago(800))
            Dim idPago As Long = CLng(ac.getid_asiento_contable())
            Assert.True(ac.actualizarAsientoContable_porChequeAnulado(idPago, 801))
            Assert.False(ac.existeAsientoContable_x_idPago(800))
            Assert.True(ac.existeAsientoContable_x_idChequePropio(801))
            Assert.Equal("801", CStr(ac.getfk_id_cheque_propio()))
            ' Own cheque entries, automatic and manual.
            ac.setfk_id_cheque_propio("802")
            Assert.True(ac.guardarAsientoContable_de_ChequePropio())
            ac.setnro_orden_manual_asiento_contable("5")
            ac.setfk_id_cheque_propio("803")
            ac.setmanual_aTrue()
            Assert.True(ac.guardarAsientoContable_Manual_conCheque())
            Assert.True(ac.existeAsientoContable_x_idChequePropio(803))
            Dim idManual As Long = CLng(ac.getid_asiento_contable())
            ac.getAsientoContable(idManual)
            Assert.Equal("True", ac.getmanual())
            Assert.Equal("5", ac.getnro_orden_manual_asiento_contable())
            ac.setfec_asiento_contable("2024-07-02")
            ac.setdes_asiento_contable("manual corregido")
            ac.setes_ctacte("False")
            ac.setmodulo("AJUSTES")
            Assert.True(ac.actualizarAsientoManual(idManual))
            Assert.True(ac.actualizarNroGrupoAsientoContable(idManual, "9"))
            Assert.True(ac.actualizarNroOrdenManualAsientoContable(idManual, "6"))
            ac.setdes_asiento_contable("manual final")
            Assert.True(ac.actualizarAsientoContable(idManual))
            Assert.True(ac.visarAsiento(idManual))
            Assert.True(ac.desvisarAsiento(idManual))
            ac.getAsientoContable(idManual)
            Assert.Equal("MANUAL FINAL|False|AJUSTES|9|6|False", String.Join("|", ac.getdes_asiento_contable(), ac.getes_ctacte(), ac.getmodulo(),
                ac.getnro_grupo_asiento_contable(), ac.getnro_orden_manual_asiento_contable(), ac.getvisado()))
            Assert.StartsWith("2024-07-02", CDate(ac.getfec_asiento_contable()).ToString("yyyy-MM-dd"))
            Dim idMov As Long = Movimiento(idManual, idCaja, "5", True)
            Movimiento(idManual, idCaja, "5", False)
            Assert.True(mov.eliminarAsientoContableMovimiento(idMov))
            Assert.True(mov.eliminarAsientoContableMovimiento_x_idAsientoContable(idManual))
            Assert.True(ac.eliminarAsientoContable(idManual))
            Assert.Equal("2", Valor("SELECT COUNT(*) AS valor FROM asientos_contables"))
        Finally
            Limpiar()
        End Try
    End Sub

    <Fact>
    Public Sub AsientoManualModulosYCierreMensual()
        Limpiar()
        Try
            Dim idOp As Long = NuevoOperario("Cierre", "cierre", "True")
            Dim ac As New clsAsiento_Contable
            ac.nuevoAsientoContable()
            ac.setfec_asiento_contable("2024-05-20")
            ac.setdes_asiento_contable("ajuste manual")
            ac.setnro_grupo_asiento_contable("1")
            ac.setnro_orden_manual_asiento_contable("12")
            ac.setmodulo("CONTABLE")
            ac.setmanual_aTrue()
            ac.setfk_id_operario(CStr(idOp))
            Assert.True(ac.guardarAsientoContable_Manual())
            ' An automatic entry of the same month, and a results closing.
            ac.nuevoAsientoContable()
            ac.setfec_asiento_contable("2024-05-31")
            ac.setdes_asiento_contable("cierre de resultados")
            ac.setnro_grupo_asiento_contable("2")
            ac.setfk_id_operario(CStr(idOp))
            ac.setEsCierreResultado_aTrue()
            Assert.True(ac.guardarAsientoContable())
            Assert.True(ac.existeAsientoContable_DeCierreResultado("2024-05-01", "2024-05-31"))
            Assert.False(ac.existeAsientoContable_DeCierrePatrimonial("2024-05-01", "2024-05-31"))

            ac.setfk_id_comprobante_venta("41")
            Assert.True(ac.guardarAsientoContable_de_ComprobanteVenta())
            ac.setfk_id_comprobante_compra("42")
            Assert.True(ac.guardarAsientoContable_de_ComprobanteCompra())
            Assert.True(ac.actualizarModulo_Fondos(5, 2024))
            Assert.True(ac.actualizarModulo_Ventas(5, 2024))
            Assert.True(ac.actualizarModulo_Compras(5, 2024))
            Assert.Equal("CONTABLE,FONDOS,VENTAS,COMPRAS", Valor("SELECT string_agg(modulo, ',' ORDER BY id_asiento_contable) AS valor FROM asientos_contables"))
            ' An entry left empty is refused before any SQL is sent.
            ac.nuevoAsientoContable()
            Assert.Throws(Of InvalidCastException)(Function() ac.guardarAsientoContable())

            Dim cierre As New clsCierreMensualContable
            Assert.False(cierre.existeCierreMensualContable(5, 2024))
            cierre.nuevoCierreMensualContable()
            Assert.Throws(Of InvalidCastException)(Function() cierre.guardarCierreMensualContable())
            For Each mes As String In {"4", "5"}
                cierre.setfk_id_operario(CStr(idOp))
                cierre.setmes_cierre_mensual_contable(mes)
                cierre.setano_cierre_mensual_contable("2024")
                cierre.setfec_cierre_mensual_contable("2024-0" & mes & "-30 18:00")
                Assert.True(cierre.guardarCierreMensualContable())
            Next
            Assert.True(cierre.existeCierreMensualContable(5, 2024))
            Dim cierres As New clsCierresMensualesContables
            Dim tabla As DataTable = cierres.getCierresMensualesContables_DataSet().Tables(0)
            Assert.Equal(2, tabla.Rows.Count)
            Assert.Equal("5/2024", tabla.Rows(0)("Período"))
            Assert.Equal("Cierre", tabla.Rows(0)("Usuario"))
            Dim idCierre As Long = CLng(cierres.MaximoValor())
            cierre.getCierreMensualContable(idCierre)
            Assert.Equal("5", cierre.getmes_cierre_mensual_contable())
            Assert.Equal("Cierre", cierre.getdes_operario())
            cierre.eliminarCierreMensualContable(idCierre)
            Assert.False(cierre.existeCierreMensualContable(5, 2024))
        Finally
            Limpiar()
        End Try
    End Sub

    ' ---------------------------------------------------------------- 2. Operarios y permisos

    <Fact>
    Public Sub OperariosGuardaValidaActualizaYControlaRepetidos()
        Limpiar()
        Try
            Dim idAna As Long = NuevoOperario("Ana", "ana", "True")
            Dim idBeto As Long = NuevoOperario("Beto", "beto", "False")
            Dim op As New clsOperario
            Assert.True(op.esOperarioRepetido("Ana"))
            Assert.Equal("Ya hay un operario con ese nombre !!", op.getMensajedeError())
            Assert.False(op.esOperarioRepetido("Carla"))
            Assert.True(op.esNombreUsuarioRepetido("beto"))
            Assert.False(op.esOperarioRepetidoActualizar("Ana", idAna))
            Assert.True(op.esNombreUsuarioRepetidoActualizar("ana", idBeto))

            Assert.True(op.validarOperario("ana", "clave"))
            Assert.Equal(CStr(idAna), op.getid_operario())
            Assert.False(op.validarOperario("ana", "otra"))
            Assert.Equal("Incorrecto!!. Verifique nombre de usuario y contraseña.", op.getMensajedeError())
            Assert.False(op.validarOperarioEsHabilitado("beto", "clave"))
            Assert.Equal("Usuario Inhabilitado!!.", op.getMensajedeError())

            op.getOperario(idBeto)
            Assert.Equal("Beto", op.getdes_operario())
            Assert.Equal("False", op.gethabilitado())
            Assert.Equal("True", op.getpermitir_modificar_precios())
            Assert.Equal("3", CStr(op.getnro_sucursal()))
            Assert.Equal("beto@prueba.com", op.getmail_usuario())
            op.sethabilitado("True")
            op.setdes_operario("Beto O'Hara")
            Assert.True(op.actualizarOperario(idBeto))
            Assert.True(op.validarOperarioEsHabilitado("beto", "clave"))
            Assert.Equal("Beto O'Hara", op.getdes_operario())
            op.setcontrasena_usuario("nueva")
            op.actualizarContrasenaOperario(idBeto)
            Assert.True(op.validarOperario("beto", "nueva"))
            ' A flag left empty is refused before any SQL is sent.
            op.sethabilitado("")
            Assert.Throws(Of InvalidCastException)(Function() op.actualizarOperario(idBeto))

            Dim lista As New clsOperarios
            Assert.Equal(2, lista.getOperarios_DataSet("").Tables(0).Rows.Count)
            Ejecutar("UPDATE operarios SET habilitado = False WHERE id_operario = @p0", idAna)
            Dim habilitados As DataTable = lista.getOperarios_DataSet("True", "True").Tables(0)
            Assert.Equal(1, habilitados.Rows.Count)
            Assert.Equal("beto", habilitados.Rows(0)("Usuario"))
            Assert.Equal(CStr(idBeto), lista.MaximoValor())
            Ejecutar("INSERT INTO clientes (id_cliente, raz_soc_cliente, fk_id_operario) VALUES (990001, 'CLIENTE G', @p0)", idAna)
            Ejecutar("INSERT INTO presupuestos (fk_id_operario) VALUES (@p0), (@p0)", idBeto)
            Ejecutar("INSERT INTO comprobantes_ventas (fk_id_vendedor) VALUES (@p0)", idBeto)
            Assert.Equal("Ana", lista.getOperariosConRelacionClientes_DataSet().Tables(0).Rows(0)("Descripción"))
            Assert.Equal(1, lista.getOperariosConRelacionPresupuestos_DataSet().Tables(0).Rows.Count)
            Assert.Equal(1, lista.getOperariosConRelacionComisiones_DataSet().Tables(0).Rows.Count)

            Assert.True(op.eliminarOperario(idAna))
            Assert.False(op.esOperarioRepetido("Ana"))
        Finally
            Ejecutar("DELETE FROM clientes WHERE id_cliente = 990001")
            Ejecutar("DELETE FROM presupuestos")
            Ejecutar("DELETE FROM comprobantes_ventas")
            Limpiar()
        End Try
    End Sub

    <Fact>
    Public Sub PermisosPorAreaYAccionYLogDelSistema()
        Limpiar()
        Try
            Dim idOp As Long = NuevoOperario("Permisos", "permisos", "True")
            Ejecutar("INSERT INTO areas (des_area) VALUES ('VENTAS'), ('COMPRAS')")
            Ejecutar("INSERT INTO areas_acciones (des_area_accion) VALUES ('ALTA'), ('BAJA')")
            Dim areas As New clsAreas
            Dim idCompras As Long = CLng(areas.MaximoValor())
            Dim idVentas As Long = idCompras - 1
            Dim acciones As New clsAreas_Acciones
            Dim idBaja As Long = CLng(acciones.MaximoValor())
            Dim idAlta As Long = idBaja - 1
            Ejecutar("INSERT INTO areas_acciones_x_areas (fk_id_area_accion, fk_id_area) VALUES (@p0, @p2), (@p1, @p2)", idAlta, idBaja, idVentas)
            Assert.Equal("COMPRAS", areas.getAreas_DataSet().Tables(0).Rows(0)("area"))
            Assert.Equal("ALTA", acciones.getAreasAcciones_DataSet().Tables(0).Rows(0)("accion"))
            Assert.Equal(2, New clsAreas_Acciones_x_Areas().getAreasAcciones_x_Areas_DataSet(idVentas).Tables(0).Rows.Count)
            Dim accion As New clsArea_Accion
            accion.getArea_Accion(idBaja)
            Assert.Equal("BAJA", accion.getdes_area_accion())

            ' The operator gets the VENTAS area and its ALTA action.
            Dim axo As New clsArea_x_Operario
            Assert.False(axo.existeArea_x_Operario(idOp, idVentas))
            axo.nuevoArea_x_Operario()
            Assert.Throws(Of InvalidCastException)(Function() axo.guardarArea_x_Operario())
            axo.setfk_id_area(CStr(idVentas))
            axo.setfk_id_operario(CStr(idOp))
            Assert.True(axo.guardarArea_x_Operario())
            Assert.True(axo.existeArea_x_Operario(idOp, idVentas))
            Dim idAxo As Long = CLng(axo.getid_area_x_operario())
            Dim otra As New clsArea_x_Operario
            otra.getArea_x_Operario(idAxo)
            Assert.Equal(CStr(idVentas), otra.getfk_id_area())
            Dim areasOp As DataTable = New clsAreas_x_Operario().getAreas_x_Operario_DataSet(idOp).Tables(0)
            Assert.Equal(1, areasOp.Rows.Count)
            Assert.Equal("VENTAS", areasOp.Rows(0)("area"))

            Dim aao As New clsArea_Accion_x_Operario
            aao.nuevoAreaAccion_x_Operario()
            aao.setfk_id_area(CStr(idVentas))
            aao.setfk_id_area_accion(CStr(idAlta))
            aao.setfk_id_operario(CStr(idOp))
            Assert.True(aao.guardarAreaAccion_x_Operario())
            Assert.True(aao.existeAreaAccion_x_Operario(idOp, idVentas, idAlta))
            Assert.False(aao.existeAreaAccion_x_Operario(idOp, idVentas, idBaja))
            Dim accionesOp As DataTable = New clsAreas_Acciones_x_Operarios().getAreasAcciones_x_Operario_x_idOperario_DataSet(idOp, idVentas).Tables(0)
            Assert.Equal(1, accionesOp.Rows.Count)
            Assert.Equal("ALTA", accionesOp.Rows(0)("desareaaccion"))
            aao.getAreaAccion_x_Operario(CLng(accionesOp.Rows(0)("id")))
            Assert.Equal(CStr(idAlta), aao.getfk_id_area_accion())

            Assert.True(aao.eliminarAreasAcciones_x_Operario(idOp))
            Assert.True(axo.eliminarAreas_x_Operario(idOp))
            Assert.False(aao.existeAreaAccion_x_Operario(idOp, idVentas, idAlta))
            Assert.False(axo.existeArea_x_Operario(idOp, idVentas))

            ' System log.
            Dim log As New clsLog_Sistema
            Assert.True(log.guardarLog_Sistema("BAJA", "FACTURA", "borró la factura 'A'", idOp, 33, "frmPrueba"))
            Assert.Equal("borró la factura 'A'|FACTURA|33", Valor("SELECT detalle_log_sistema || '|' || tipo_cbte_log_sistema || '|' || fk_id_tipo AS valor FROM logs_sistema"))
            Dim idLog As Long = CLng(Valor("SELECT id_log_sistema AS valor FROM logs_sistema"))
            Assert.True(log.eliminarLog_Sistema(idLog))
            Assert.Equal("0", Valor("SELECT COUNT(*) AS valor FROM logs_sistema"))
        Finally
            Limpiar()
        End Try
    End Sub

    ' ---------------------------------------------------------------- 3. Garantías

    <Fact>
    Public Sub GarantiaConItemsSeGuardaListaFiltraYBorra()
        Limpiar()
        Try
            Dim idOp As Long = NuevoOperario("Taller", "taller", "True")
            Ejecutar("INSERT INTO clientes (id_cliente, raz_soc_cliente, tel_cliente) VALUES (990002, 'PEREZ HNOS', '4444')")
            Dim g As New clsGarantia
            For Each datos As String() In {New String() {"Ford", "Focus", "AAA111", "2024-01-10", "345"},
                                          New String() {"Fiat", "Palio", "BBB222", "2024-02-10", "346"}}
                g.nuevaGarantia()
                g.setmarca(datos(0))
                g.setvehiculo(datos(1))
                g.setpatente(datos(2))
                g.setfec_vta_garantia(datos(3))
                g.setfec_vto_garantia(CDate(datos(3)).AddYears(1).ToString("yyyy-MM-dd"))
                g.setnro_suc_comprobante("12")
                g.setnro_comprobante(datos(4))
                g.setobs_garantia("cubiertas")
                g.setfk_id_operario(CStr(idOp))
                g.setfk_id_cliente("990002")
                Assert.True(g.guardarGarantia())
            Next
            ' A warranty with no receipt number is refused before any SQL is sent.
            g.nuevaGarantia()
            Assert.Throws(Of InvalidCastException)(Function() g.guardarGarantia())

            Dim lista As New clsGarantias
            Dim idFiat As Long = CLng(lista.MaximoValor())
            Dim todas As DataTable = lista.getGarantias_DataSet().Tables(0)
            Assert.Equal(2, todas.Rows.Count)
            Assert.Equal("0012-00000345", todas.Rows(0)("Comprobante"))
            Assert.Equal("PEREZ HNOS", todas.Rows(0)("Cliente"))
            Assert.Equal(1, lista.getGarantias_DataSet("", "", "", "palio").Tables(0).Rows.Count)
            Assert.Equal(1, lista.getGarantias_DataSet("", "", "", "345").Tables(0).Rows.Count)
            Assert.Equal("Fiat", lista.getGarantias_DataSet("2025-02-01", "2025-02-28", "VENCIMIENTO").Tables(0).Rows(0)("Marca"))
            Assert.Equal(0, lista.getGarantias_DataSet("2025-02-01", "2025-02-28", "VENTA").Tables(0).Rows.Count)
            Assert.Equal(2, lista.getVehiculos_DataSet().Tables(0).Rows.Count)
            Assert.Equal("Fiat", lista.getMarcas_DataSet().Tables(0).Rows(0)("Marca"))
            Assert.True(g.existeCliente_en_Garantias(990002))
            Assert.False(g.existeCliente_en_Garantias(990003))

            g.getGarantia(idFiat)
            Assert.Equal("Palio", g.getvehiculo())
            Assert.Equal(12.0, g.getnro_suc_comprobante())
            Assert.Equal("Taller", g.getdes_operario())
            g.setpatente("CCC333")
            g.setfec_vta_garantia("2024-02-11")
            g.setfec_vto_garantia("2025-02-11")
            g.actualizarGarantia(idFiat)
            g.getGarantia(idFiat)
            Assert.Equal("CCC333", g.getpatente())

            ' Follow-up entries.
            Dim item As New clsGarantia_Item
            For Each fecha As String In {"2024-03-01", "2024-04-01"}
                item.nuevaGarantiaItem()
                item.setfec_garantia_item(fecha)
                item.setgenerador_garantia("cliente")
                item.setobs_garantia("revisión " & fecha)
                item.setfk_id_operario(CStr(idOp))
                item.setfk_id_garantia(CStr(idFiat))
                Assert.True(item.guardarGarantiaItem())
            Next
            Dim items As DataTable = New clsGarantias_Items().getGarantias_DataSet(idFiat).Tables(0)
            Assert.Equal(2, items.Rows.Count)
            Assert.Equal("revisión 2024-03-01", items.Rows(0)("Obs."))
            Dim idItem As Long = CLng(items.Rows(1)("ID"))
            item.getGarantia(idItem)
            Assert.Equal(idFiat, item.getfk_id_garantia())
            item.setobs_garantia("cambio de válvula")
            item.actualizarGarantia(idItem)
            item.getGarantia(idItem)
            Assert.Equal("cambio de válvula", item.getobs_garantia())
            Assert.True(item.eliminarGarantiaItem(idItem))
            Assert.True(item.eliminarGarantiaItems(idFiat))
            Assert.Equal(0, New clsGarantias_Items().getGarantias_DataSet(idFiat).Tables(0).Rows.Count)
            Assert.True(g.eliminarGarantia(idFiat))
            Assert.Equal(1, lista.getGarantias_DataSet().Tables(0).Rows.Count)
        Finally
            Ejecutar("DELETE FROM clientes WHERE id_cliente = 990002")
            Limpiar()
        End Try
    End Sub

    ' ---------------------------------------------------------------- 4. Utilidades

    <Fact>
    Public Sub UtilidadesControlanNumerosTextosFechasMailsYCbu()
        Dim u As New clsUtilidades
        Assert.True(u.esNumero("12.5"))
        Assert.False(u.esNumero("doce"))
        Assert.Equal("La número ingresado no es válido.!", u.getMensajeError())
        Assert.False(u.esNumero(""))
        Assert.True(u.esNumeroPositivo("3"))
        Assert.False(u.esNumeroPositivo("0"))
        Assert.True(u.esNumeroCero_o_Positivo("0"))
        Assert.False(u.esNumeroCero_o_Positivo("-1"))
        Assert.True(u.esNumeroCero_o_Negativo("-1"))
        Assert.False(u.esNumeroCero_o_Negativo("1"))
        Assert.True(u.esPorcentaje("100"))
        Assert.False(u.esPorcentaje("100.5"))
        Assert.True(u.esPorcentajePositivo_o_Negativo("-100"))
        Assert.False(u.esPorcentajePositivo_o_Negativo("1001"))
        Assert.True(u.esCadenaVacia(""))
        Assert.Equal("El texto ingresado no es válido.!", u.getMensajeError())
        Assert.False(u.esCadenaVacia("x"))
        Assert.True(u.esFecha("2024-02-29"))
        Assert.False(u.esFecha("2023-02-29"))
        Assert.Equal("La fecha ingresada no es válida.!", u.getMensajeError())
        Assert.True(u.esDiaActual(Date.Now.ToString("yyyy-MM-dd") & " 00:01"))
        Assert.False(u.esDiaActual(Date.Now.AddDays(-1).ToString("yyyy-MM-dd")))
        Assert.True(u.checkMail("ana@prueba.com"))
        Assert.False(u.checkMail("ana.prueba.com"))
        Assert.False(u.checkMail("a@b.c"))
        Assert.True(u.ValidarCBU("0110599520000001234569"))
        Assert.False(u.ValidarCBU("0110599420000001234569"))
        Assert.False(u.ValidarCBU("0110599520000001234568"))
        Assert.False(u.ValidarCBU("011059952000000123456"))
        Assert.False(u.ValidarCBU("011059952000000123456A"))
        Assert.True(u.esCUITCorrecto("20123456789"))
        Assert.False(u.esCUITCorrecto("2012345678"))
        Assert.Equal("20-12345678-9", u.getCUITFormateado("20123456789"))
        Assert.Equal("00042", u.completarConCerosIzquierda("42", 5))
        Assert.Equal("Marzo", u.getNombreMes(3))
        Assert.Equal(12, u.getNumeroMes("Diciembre"))
        Assert.Equal("Si", u.getSiNo("True"))
        Assert.Equal("False", u.getTrueFalse("no"))
        Assert.Equal(" ", u.obtenerValorNoNulo(""))
        Assert.Equal(0, u.obtenerNumeroNoNulo(""))
    End Sub

    <Fact>
    Public Sub UsuariosConectadosListaLasConexionesALaBase()
        Dim u As New clsUtilidades
        Dim conexiones As DataTable = u.getUsuariosConectados().Tables("TablaMultiple")
        ' At least the connection that ran the query.
        Assert.True(conexiones.Rows.Count >= 1)
        Assert.True(conexiones.Columns.Contains("Usuario"))
        Assert.True(conexiones.Columns.Contains("Hora"))
    End Sub

    <Fact>
    Public Sub EnviarMailEntregaElMensajeAlServidorSmtpDeLaConfiguracion()
        ' The receiver: smtp_prueba.py next to this file, on 127.0.0.1 and a free port.
        Dim carpeta As String = IO.Path.GetDirectoryName(GetType(AreaG_ContabilidadTests).Assembly.Location)
        Do Until IO.File.Exists(IO.Path.Combine(carpeta, "smtp_prueba.py"))
            carpeta = IO.Path.GetDirectoryName(carpeta)
        Loop
        Dim recibido As String = IO.Path.Combine(IO.Path.GetTempPath(), "smtp_prueba_G.txt")
        If IO.File.Exists(recibido) Then IO.File.Delete(recibido)
        Dim adjunto As String = IO.Path.Combine(IO.Path.GetTempPath(), "adjunto_G.txt")
        IO.File.WriteAllText(adjunto, "contenido del adjunto")
        Dim info As New ProcessStartInfo("python3", """" & IO.Path.Combine(carpeta, "smtp_prueba.py") & """ """ & recibido & """")
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        Dim servidor As Process = Process.Start(info)
        Dim util As New clsUtilidades
        Try
            Dim puerto As String = servidor.StandardOutput.ReadLine()
            ' The settings are written inside a transaction and rolled back afterwards.
            util.getStringConection()
            util.openConection("")
            util.Begin()
            Ejecutar("INSERT INTO configuracion_sistema (id_configuracion_sistema) SELECT 1 WHERE NOT EXISTS (SELECT 1 FROM configuracion_sistema)")
            Ejecutar("UPDATE configuracion_sistema SET servidor_smtp = '127.0.0.1', puerto_smtp = @p0, autentificacion_requerida_smtp = True, " &
                     "nombre_cuenta_smtp = 'cuenta', contrasena_smtp = 'secreta', ssl_habilitado = False, tiempo_espera = 5000, " &
                     "cuenta_correo = 'ventas@empresa.com', razon_social = 'EMPRESA SA', nombre_fantasia_empresa = 'La Empresa', " &
                     "titulo_al_enviar_correos_electronicos_raz_soc = True", CInt(puerto))
            Assert.True(util.EnviarMail("cliente@prueba.com", "copia@prueba.com", "", "Factura 0001", "Adjuntamos la factura.", adjunto))
        Finally
            util.Rollback()
            If Not servidor.WaitForExit(20000) Then servidor.Kill()
        End Try
        Dim sesion As String = IO.File.ReadAllText(recibido)
        Assert.Contains("RCPT TO:<cliente@prueba.com>", sesion)
        Assert.Contains("RCPT TO:<copia@prueba.com>", sesion)
        Assert.Contains("MAIL FROM:<ventas@empresa.com>", sesion)
        ' AUTH LOGIN with the account and password of the settings, base64 encoded.
        Assert.Contains("Y3VlbnRh" & vbLf & "c2VjcmV0YQ==", sesion)
        Assert.Contains("EMPRESA SA", sesion)
        Assert.Contains("Subject: Factura 0001", sesion)
        Assert.Contains("Adjuntamos la factura.", sesion)
        Assert.Contains("adjunto_G.txt", sesion)
        Assert.Contains("Disposition-Notification-To: ventas@empresa.com", sesion)
        ' A missing attachment makes the send fail without throwing.
        Assert.False(util.EnviarMail("cliente@prueba.com", "", "", "x", "y", "/no/existe.txt"))
    End Sub

End Class
