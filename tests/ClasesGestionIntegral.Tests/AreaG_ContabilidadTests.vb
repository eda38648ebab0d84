''' <summary>
''' Area G: chart of accounts, journal entries and monthly closings; operators, areas, actions and
''' the system log; warranties; clsUtilidades (checks, connected users, EnviarMail to a loopback
''' SMTP receiver). Each test starts and ends with the area's tables empty.
''' </summary>
Public Class AreaG_ContabilidadTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for every Fact, so this clearing runs before each test. Each
    ''' test therefore starts with empty area tables, even if an earlier run stopped halfway.
    ''' </summary>
    Public Sub New()
        Limpiar()
    End Sub

    ''' <summary>
    ''' Runs after every test. Besides emptying the area tables, it removes the two client rows the
    ''' tests insert with fixed ids. It also puts planes_de_cuentas_config back to a single row with
    ''' id 1, which undoes the default accounts written by the chart-of-accounts test.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Limpiar()
        ' These fixed ids are the clients inserted by the operators test (990001) and the
        ' warranties test (990002).
        Ejecutar("DELETE FROM clientes WHERE id_cliente IN (990001, 990002)")
        ' Deleting and reinserting leaves exactly one config row, id 1, with no other column set.
        ' actualizarPlanDeCuentaConfig and getPlanDeCuentaConfig work on that row.
        Ejecutar("DELETE FROM planes_de_cuentas_config")
        Ejecutar("INSERT INTO planes_de_cuentas_config (id_plan_de_cuenta_config) VALUES (1)")
    End Sub

    ''' <summary>
    ''' Saves an operator through clsOperario and returns its id. guardarOperario only reports
    ''' success, so the id is taken as the largest id_operario. This relies on the new row holding
    ''' the highest id.
    ''' </summary>
    Private Function NuevoOperario(ByVal nombre As String, ByVal usuario As String, ByVal habilitado As String) As Long
        Dim op As New clsOperario
        op.nuevoOperario()
        op.setdes_operario(nombre)
        op.setnombre_usuario(usuario)
        op.setcontrasena_usuario("clave")
        op.setcontacto_usuario("contacto de " & nombre)
        ' The thirteen permission flags are set by name through late binding. "set" plus each
        ' string must match a method on clsOperario, or CallByName throws MissingMemberException
        ' at run time.
        For Each bandera As String In {"permitir_ver_costos_stock", "permitir_editar_costos_productos_abm", "permitir_eliminar_costos_productos",
                "permitir_realizar_transferencias_entre_cajas", "permitir_adm_cv_cta_cte", "permitir_adm_cv_stock", "permitir_eliminar_factura_electronica",
                "permitir_cambiar_lista_precios_en_facturador", "mostrar_imagenes_productos_predeterminado", "mostrar_total_facturacion",
                "mostrar_disponibilidad_total", "limitar_caja_desposito_punto_venta_local", "utilizar_mail_usuario_para_envio"}
            ' Flags travel as the strings "True"/"False". The operators test reads
            ' permitir_ver_costos_stock back as False.
            CallByName(op, "set" & bandera, CallType.Method, "False")
        Next
        ' Taking habilitado from the caller lets the operators test create a disabled user. That
        ' user exercises validarOperarioEsHabilitado.
        op.sethabilitado(habilitado)
        op.setpermitir_modificar_precios("True")
        op.setagregar_lista_usuarios_en_facturador("True")
        ' Caja 1, depósito 2 and sucursal 3 come back in the operators test as "3|2"
        ' (nro_sucursal, then fk_id_deposito).
        op.setfk_id_caja("1")
        op.setfk_id_deposito("2")
        op.setnro_sucursal("3")
        op.setmail_usuario(usuario & "@prueba.com")
        op.setcontrasena_mail_usuario("x")
        Assert.True(op.guardarOperario())
        Return CLng(Valor("SELECT MAX(id_operario) AS valor FROM operarios"))
    End Function

    ''' <summary>
    ''' Saves a postable, active account and returns the largest id. The optional flag picks a
    ''' results account or a balance-sheet one, and es_patrimonial is always its opposite. "False"
    ''' gives resultado False and patrimonial True; "True" gives the reverse.
    ''' </summary>
    Private Function NuevaCuenta(ByVal des As String, ByVal cod As String, Optional ByVal resultado As String = "False") As Long
        Dim pc As New clsPlan_de_Cuenta
        pc.nuevoPlanDeCuenta()
        pc.setdes_plan_de_cuenta(des)
        pc.setcod_plan_de_cuenta(cod)
        pc.setimputable("True")
        pc.setes_resultado(resultado)
        ' CBool("False") is False, Not makes it True, and CStr gives "True". A value that is not a
        ' Boolean string would throw InvalidCastException here.
        pc.setes_patrimonial(CStr(Not CBool(resultado)))
        pc.setes_activo("True")
        Assert.True(pc.guardarPlanDeCuenta())
        Return CLng(Valor("SELECT MAX(id_plan_de_cuenta) AS valor FROM planes_de_cuentas"))
    End Function

    ''' <summary>
    ''' Adds one line to an entry and returns its id. debe True makes a debit line with es_haber
    ''' False, and debe False the reverse, so a line never sits on both sides. The observation
    ''' "línea &lt;importe&gt;" is later read back as "LINEA 1499.5".
    ''' </summary>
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

    ''' <summary>Fills the fields every insert of clsAsiento_Contable needs.</summary>
    Private Function NuevoAsiento(ByVal idOperario As Long, ByVal fecha As String, ByVal detalle As String) As clsAsiento_Contable
        ' The returned entry is not saved yet. The caller sets the origin link and picks which
        ' guardar method stores it. The group number is fixed at 7 unless changed later.
        Dim ac As New clsAsiento_Contable
        ac.nuevoAsientoContable()
        ac.setfec_asiento_contable(fecha)
        ac.setdes_asiento_contable(detalle)
        ac.setnro_grupo_asiento_contable("7")
        ac.setfk_id_operario(CStr(idOperario))
        Return ac
    End Function

    ''' <summary>
    ''' getid_asiento_contable is read right after the save. The save must therefore leave the new
    ''' id in the object, and the existence check by receipt confirms the link was stored.
    ''' </summary>
    Private Function AsientoDeRecibo(ByVal idOperario As Long, ByVal fecha As String, ByVal detalle As String, ByVal idRecibo As Long) As Long
        Dim ac As clsAsiento_Contable = NuevoAsiento(idOperario, fecha, detalle)
        ac.setfk_id_recibo(CStr(idRecibo))
        Assert.True(ac.guardarAsientoContable_de_Recibo())
        Assert.True(ac.existeAsientoContable_x_idRecibo(idRecibo))
        Return CLng(ac.getid_asiento_contable())
    End Function

    ''' <summary>The named columns of a row as numbers, joined with "|".</summary>
    Private Function Importes(ByVal fila As DataRow, ByVal ParamArray columnas() As String) As String
        ' Each column goes through CDbl and invariant formatting, so expected strings use a
        ' decimal point and no group separators on any machine. For example, 1000, 1500 and 0 give
        ' "1000|1500|0", and -1000 gives "-1000". A DBNull in a column would make CDbl throw.
        Return String.Join("|", columnas.Select(Function(c) CDbl(fila(c)).ToString(Globalization.CultureInfo.InvariantCulture)))
    End Function

    ''' <summary>
    ''' The listing classes name their result table "TablaMultiple". If a DataSet lacks that table,
    ''' Tables returns Nothing and .Rows throws NullReferenceException.
    ''' </summary>
    Private Function Filas(ByVal ds As DataSet) As Integer
        Return ds.Tables("TablaMultiple").Rows.Count
    End Function

    ''' <summary>
    ''' Order matters. Each table is emptied before the tables its rows point to: movements before
    ''' entries, operator links before areas and actions, warranty items before warranties, and
    ''' operators last.
    ''' </summary>
    Private Sub Limpiar()
        For Each tabla As String In {"asientos_contables_movimientos", "asientos_contables", "planes_de_cuentas", "cierres_mensuales_contables",
                                     "areas_acciones_x_operarios", "areas_x_operarios", "areas_acciones_x_areas", "areas_acciones", "areas",
                                     "logs_sistema", "garantias_items", "garantias", "operarios"}
            Ejecutar("DELETE FROM " & tabla)
        Next
    End Sub

    ' 1. Contabilidad

    <Fact>
    Public Sub PlanDeCuentasGuardaBuscaListaYControlaRepetidos()
        ' Caja is a balance-sheet account, while Ventas and Alquileres are results accounts. The
        ' three rows are what the listing count below expects.
        Dim idCaja As Long = NuevaCuenta("Caja", "110101")
        Dim idVentas As Long = NuevaCuenta("Ventas", "410101", "True")
        NuevaCuenta("Alquileres", "510101", "True")
        Dim pc As New clsPlan_de_Cuenta
        pc.getPlanDeCuenta(idCaja)
        ' The flags come back as text. Caja reads imputable True, patrimonial True and resultado
        ' False.
        Assert.Equal("Caja|110101|True|True|False", String.Join("|", pc.getdes_plan_de_cuenta(), pc.getcod_plan_de_cuenta(), pc.getimputable(),
                                                                  pc.getes_patrimonial(), pc.getes_resultado()))
        ' Repeated code, detail, or both; the edited row is not its own duplicate.
        Assert.True(pc.esCodigoRepetido(410101))
        ' A repeated-code hit also loads the matching row's id. After the check, the object points
        ' at Ventas, not Caja.
        Assert.Equal(idVentas, CLng(pc.getid_plan_de_cuenta()))
        Assert.Equal("Ya hay un Plan de Cuenta con ese Código !!", pc.getMensajedeError())
        Assert.True(pc.esDetalleRepetido("Caja"))
        Assert.True(pc.esPlanDeCuentaRepetido("Caja", 110101))
        ' The pair check needs both values in one row. No row has "Caja" with 410101, so that pair
        ' is not repeated.
        Assert.False(pc.esPlanDeCuentaRepetido("Caja", 410101))
        ' The _Actualizar variants ignore the row being edited. 110101 is Caja's own code, so it
        ' is free when editing Caja but taken when editing Ventas.
        Assert.False(pc.esCodigoRepetidoActualizar(110101, idCaja))
        Assert.True(pc.esCodigoRepetidoActualizar(110101, idVentas))
        Assert.False(pc.esPlanDeCuentaRepetidoActualizar("Caja", 110101, idCaja))

        ' Caja is reloaded because the checks above moved the loaded id to Ventas.
        pc.getPlanDeCuenta(idCaja)
        pc.setdes_plan_de_cuenta("Caja en pesos")
        ' An empty imputable value is stored as False, as the read-back shows.
        pc.setimputable("")
        Assert.True(pc.actualizarPlanDeCuenta(idCaja))
        pc.getPlanDeCuenta(idCaja)
        Assert.Equal("Caja en pesos|False", pc.getdes_plan_de_cuenta() & "|" & pc.getimputable())
        ' An empty code is refused before any SQL is sent.
        pc.setcod_plan_de_cuenta("")
        ' Converting an empty string to a number in VB raises InvalidCastException, so the update
        ' fails at that conversion.
        Assert.Throws(Of InvalidCastException)(Function() pc.actualizarPlanDeCuenta(idCaja))

        Dim lista As New clsPlanes_de_Cuentas
        ' The listing shows codes grouped with dashes and padded, hence the Trim. 110101 appears
        ' as "1-1-01-01" in the first row.
        Dim tabla As DataTable = lista.getPlanesDeCuentas_DataSet().Tables("TablaMultiple")
        Assert.Equal(3, tabla.Rows.Count)
        Assert.Equal("1-1-01-01", CStr(tabla.Rows(0)("Código")).Trim())
        ' The filter matches the description regardless of case ("venta" finds Ventas) and also
        ' the code digits ("4101" finds 410101).
        Assert.Equal(1, Filas(lista.getPlanesDeCuentas_DataSet("venta")))
        Assert.Equal(1, Filas(lista.getPlanesDeCuentas_DataSet("4101")))
        ' Caja is no longer postable; the others by code, then by description.
        Dim imputables As DataTable = lista.getPlanesDeCuentasImputables_DataSet().Tables(0)
        Assert.Equal(2, imputables.Rows.Count)
        Assert.Equal("Ventas - 410101", imputables.Rows(0)("Plan"))
        Assert.Equal("Alquileres", lista.getPlanesDeCuentasImputables_DataSet(False).Tables(0).Rows(0)("Descripción"))

        ' Default accounts: row 1 of planes_de_cuentas_config, each field to its own column.
        Dim cuentas As String() = {"cliente", "debitofiscal", "efectivo", "cheques_terceros", "nota_credito", "otro", "proveedor", "creditofiscal",
            "ret_ganancias", "sicore_ganancias", "ajustesctacte_proveedor", "ajustesctacte_cliente", "tarjeta_credito", "ajustes_caja",
            "resultado", "facturacion_lotes", "intereses_ganados"}
        ' Each of the 17 default-account setters is called by name with 100 + i: cliente gets 100,
        ' debitofiscal 101, and so on up to intereses_ganados with 116. Reading back through the
        ' matching getters shows whether any value landed in another column.
        Dim cfg As New clsPlan_de_Cuenta_Config
        cfg.nuevoPlanDeCuentaConfig()
        For i As Integer = 0 To cuentas.Length - 1
            CallByName(cfg, "setfk_id_plan_de_cuenta_" & cuentas(i), CallType.Method, CStr(100 + i))
        Next
        ' This is an update, so it needs row 1 to exist already. Dispose recreates that row after
        ' every test.
        cfg.actualizarPlanDeCuentaConfig()
        ' A separate object does the reading, so the values come from the database and not from
        ' the writer's fields.
        Dim leida As New clsPlan_de_Cuenta_Config
        leida.getPlanDeCuentaConfig()
        For i As Integer = 0 To cuentas.Length - 1
            Assert.Equal(CStr(100 + i), CStr(CallByName(leida, "getfk_id_plan_de_cuenta_" & cuentas(i), CallType.Method)))
        Next

        ' Deleting Caja leaves Ventas and Alquileres.
        pc.eliminarPlanDeCuenta(idCaja)
        Assert.Equal(2, Filas(lista.getPlanesDeCuentas_DataSet()))
    End Sub

    <Fact>
    Public Sub AsientoConMovimientosBalanceaYMayorCalculaSaldos()
        Dim idOp As Long = NuevoOperario("Contador", "conta", "True")
        Dim idCaja As Long = NuevaCuenta("Caja", "110101")
        Dim idVentas As Long = NuevaCuenta("Ventas", "410101", "True")
        ' February gives the opening balance; March is the period.
        Dim idFeb As Long = AsientoDeRecibo(idOp, "2024-02-10", "apertura", 501)
        Movimiento(idFeb, idCaja, "1000", True)
        Movimiento(idFeb, idVentas, "1000", False)
        ' A time part is accepted in the date string.
        Dim idMar As Long = AsientoDeRecibo(idOp, "2024-03-05 14:30", "Venta en depósito", 502)
        ' The debit is entered as -1500, yet the header and the ledger report 1500. The 0.5 gap
        ' below comes from 1500 against 1499.5.
        Movimiento(idMar, idCaja, "-1500", True)
        Dim idMovHaber As Long = Movimiento(idMar, idVentas, "1499.5", False)

        Dim ac As New clsAsiento_Contable
        ' The check keeps the gap on the object without loading the entry: 1500 − 1499.5 = 0.5,
        ' readable through getdiferencia.
        Assert.False(ac.esAsientoBalanceado(idMar))
        Assert.Equal(0.5, CDbl(ac.getdiferencia()))
        ac.getAsientoContable(idMar)
        ' The detail comes back upper-cased with the accent removed. The operator's name is joined
        ' in, and the debit and credit totals are summed from the lines.
        Assert.Equal("VENTA EN DEPOSITO|Contador|1500|1499.5|502|False", String.Join("|", ac.getdes_asiento_contable(), ac.getdes_operario(),
            CDbl(ac.getimporte_debe()), CDbl(ac.getimporte_haber()), ac.getfk_id_recibo(), ac.getvisado()))

        ' Fix the credit line and the entry balances.
        Dim mov As New clsAsiento_Contable_Movimiento
        mov.getAsientoContableMovimiento(idMovHaber)
        ' Loading a line brings its account's description and code. The observation is upper-cased
        ' the same way.
        Assert.Equal("Ventas|410101|True|LINEA 1499.5", String.Join("|", mov.getdes_plan_de_cuenta(), mov.getcod_plan_de_cuenta(), mov.getes_haber(),
                                                                       mov.getobs_asiento_contable_movimiento()))
        ' Only the amount changes. The account and side stay as loaded, so the update rewrites the
        ' same credit line.
        mov.setimp_asiento_contable_movimiento("1500")
        Assert.True(mov.actualizarAsientoContableMovimiento(idMovHaber))
        Assert.True(ac.esAsientoBalanceado(idMar))
        ' The range is applied to the entry date. The March entry is found for March but not for
        ' April.
        Assert.True(mov.existeAsientoContableMovimiento_x_PlanDeCuenta_entreFechas(idVentas, "2024-03-01", "2024-03-31"))
        Assert.False(mov.existeAsientoContableMovimiento_x_PlanDeCuenta_entreFechas(idVentas, "2024-04-01", "2024-04-30"))

        ' Debit and credit sums over the entries the filters keep.
        Assert.True(ac.visarAsiento(idMar))
        ac.getSumasDebeHaber("2024-03-01", "2024-03-31", "venta", "Si")
        Assert.Equal(1500.0, CDbl(ac.getimporte_debe()))
        ' With no filters both entries count: debit 1000 + 1500 = 2500, and credit is the same.
        ac.getSumasDebeHaber()
        Assert.Equal("2500|2500", CDbl(ac.getimporte_debe()) & "|" & CDbl(ac.getimporte_haber()))
        ac.getSumasDebeHaber("", "", "", "No")
        Assert.Equal(1000.0, CDbl(ac.getimporte_haber()))
        ' The new detail is stored upper-cased, and the checked mark survives the edit.
        Assert.True(ac.actualizarDetalleAsientoContable(idMar, "venta contado"))
        ' The new date stays in March, so the March listings below still find the entry.
        Assert.True(ac.actualizarFechaAsientoContable(idMar, "2024-03-06"))
        ac.getAsientoContable(idMar)
        Assert.Equal("VENTA CONTADO|True", ac.getdes_asiento_contable() & "|" & ac.getvisado())

        ' Journal listings.
        Dim movs As New clsAsientos_Contables_Movimientos
        Assert.Equal(2, Filas(movs.getAsientosContablesMovimientos_x_AsientoContable_DataSet(idMar)))
        Assert.Equal(2, Filas(movs.getAsientosContablesMovimientos_DataSet("2024-03-01", "2024-03-31")))
        ' Free text "contado" matches the new detail, the amount is 1500, and the account is Caja.
        ' Only the March debit line passes all three filters.
        Assert.Equal(1, Filas(movs.getAsientosContablesMovimientos_DataSet("", "", "contado", "1500", idCaja)))
        ' Caja's ledger without dates lists the February line first and the March one second. The
        ' March row fills Debe with 1500 and leaves Haber null.
        Dim mayorCaja As DataTable = movs.getAsientosContablesMovimientos_x_PlanDeCuenta_DataSet("", "", idCaja).Tables(0)
        Assert.Equal("2|1500|True", mayorCaja.Rows.Count & "|" & CDbl(mayorCaja.Rows(1)("Debe")) & "|" & IsDBNull(mayorCaja.Rows(1)("Haber")))
        ' Caja is given an expense-sheet item and group so the sheet totals below can find its
        ' lines. @p0 carries the account id.
        Ejecutar("UPDATE planes_de_cuentas SET des_planilla_gasto = 'CAJA', des_planilla_gasto_grupo = 'DISPONIBLE' WHERE id_plan_de_cuenta = @p0", idCaja)
        ' February to March under "CAJA" adds both Caja debits: 1000 + 1500 = 2500.
        Assert.Equal(2500.0, movs.getImporteAsientosPlanillaGastos_EntreMesAno(2, 2024, 3, 2024, "CAJA", True, False, False))
        ' This call names the group value and sets the last flag. Over March alone only the 1500
        ' line counts.
        Assert.Equal(1500.0, movs.getImporteAsientosPlanillaGastos_EntreMesAno(3, 2024, 3, 2024, "DISPONIBLE", True, False, True))

        ' General ledger for March: Caja opens at 1000 debit and adds 1500; Ventas the opposite.
        Dim planes As New clsPlanes_de_Cuentas
        ' Balances are debit minus credit. Caja opens at 1000, adds 1500 debit, and ends at 1000 +
        ' 1500 = 2500. Ventas opens at −1000, adds 1500 credit for −1500, and ends at −2500.
        Dim mayor As DataTable = planes.getPlanesDeCuentas_MayorGeneral_DataSet("2024-03-01", "2024-03-31").Tables(0)
        Assert.Equal(2, mayor.Rows.Count)
        Assert.Equal("1000|1500|0|1500|2500", Importes(mayor.Rows(0), "Saldo Inicial", "Debe", "Haber", "Saldo Período", "Saldo Acumulado"))
        Assert.Equal("-1000|0|1500|-1500|-2500", Importes(mayor.Rows(1), "Saldo Inicial", "Debe", "Haber", "Saldo Período", "Saldo Acumulado"))
        ' The month/year variant limited to Ventas returns that single account with the same
        ' figures.
        Dim mayorMes As DataTable = planes.getPlanesDeCuentas_MayorGeneral_AnioMes_DataSet(3, 2024, 3, 2024, idVentas).Tables(0)
        Assert.Equal(1, mayorMes.Rows.Count)
        Assert.Equal("-1000|-1500|-2500", Importes(mayorMes.Rows(0), "Saldo Inicial", "Saldo Período", "Saldo Acumulado"))
        ' The opening balance as of March 1 for Ventas is the −1000 credited in February.
        Assert.Equal("-1000", Importes(planes.getPlanesDeCuentas_MayorGeneral_SaldoInicial_DataSet("2024-03-01", idVentas).Tables(0).Rows(0), "Saldo Inicial"))
        ' The month start is parsed day first, as under the callers' culture (es-AR, decimal point).
        Dim cultura As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-AR") With {.NumberFormat = Globalization.NumberFormatInfo.InvariantInfo}
        Try
            ' With the month/year form and no account, the first row is Caja, which opens March at
            ' 1000.
            Assert.Equal("1000", Importes(planes.getPlanesDeCuentas_MayorGeneral_SaldoInicial_MesAno_DataSet(3, 2024).Tables(0).Rows(0), "Saldo Inicial"))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = cultura
        End Try
        ' Ventas is the only results account with lines in this test, accumulating −1000 − 1500 =
        ' −2500. Caja, the balance-sheet account, holds 2500.
        Dim resultado As DataTable = planes.getSaldos_CuentasResultado_DataSet("2024-01-01", "2024-12-31").Tables(0)
        Assert.Equal("1|-2500", resultado.Rows.Count & "|" & Importes(resultado.Rows(0), "Saldo Acumulado"))
        Assert.Equal("2500", Importes(planes.getSaldos_CuentasPatrimoniales_DataSet("2024-01-01", "2024-12-31").Tables(0).Rows(0), "Saldo Acumulado"))

        ' Deleting by receipt removes the lines, then the header.
        Assert.True(mov.eliminarAsientoContableMovimiento_x_idRecibo(502))
        Assert.True(ac.eliminarAsientoContable_x_idRecibo(502))
        Assert.False(ac.existeAsientoContable_x_idRecibo(502))
        Assert.Equal("2", Valor("SELECT COUNT(*) AS valor FROM asientos_contables_movimientos"))
    End Sub

    <Fact>
    Public Sub AsientosPorOrigenSeGuardanBuscanYBorranPorSuVinculo()
        Dim idOp As Long = NuevoOperario("Origenes", "origenes", "True")
        Dim idCaja As Long = NuevaCuenta("Caja", "110101")
        ' guardarAsientoContable_de_ suffix : link field [: suffix of the _x_ lookups, when it differs]
        Dim origenes As String() = {"TransferenciaEntreCuentasBancarias:transferencia_entre_cuenta_bancaria:idTransferenciaEntreCuentaBancaria",
            "MovimientoCaja:movimiento_caja", "DepositoEfectivo:deposito_efectivo_a_cuenta_bancaria", "ExtraccionEfectivo:extraccion_efectivo_de_cuenta_bancaria",
            "MovimientoCuentaBancaria:movimiento_cuenta_bancaria", "AjusteCtaCteCliente:ajuste_cuenta_corriente_cliente", "MovimientoFondo:movimiento_fondo",
            "AjusteCtaCteProveedor:ajuste_cuenta_corriente_proveedor", "Pago:pago", "PlazoFijo:plazo_fijo", "ComprobanteVenta:comprobante_venta",
            "ComprobanteCompra:comprobante_compra", "ChequeTercero:cheque:idCheque", "OtroAsientoContable:asiento_contable:fkidAsientoContable"}
        Dim mov As New clsAsiento_Contable_Movimiento
        For i As Integer = 0 To origenes.Length - 1
            Dim o As String() = origenes(i).Split(":"c)
            ' Without a third part, "MovimientoCaja" gives "_x_idMovimientoCaja". With one,
            ' "ChequeTercero" gives "_x_idCheque".
            Dim buscar As String = "_x_" & If(o.Length > 2, o(2), "id" & o(0))
            ' Origin ids run from 700 to 713, one per case, so a lookup cannot match an earlier
            ' case's row.
            Dim idOrigen As Long = 700 + i
            ' The day is 1 + i Mod 9, always one digit after "2024-06-0". For example, i = 9 gives
            ' day 1 and i = 13 gives day 5.
            Dim ac As clsAsiento_Contable = NuevoAsiento(idOp, "2024-06-0" & (1 + i Mod 9), "origen " & o(0))
            ' The link field is set by name. A setter missing from clsAsiento_Contable would throw
            ' MissingMemberException here.
            CallByName(ac, "setfk_id_" & o(1), CallType.Method, CStr(idOrigen))
            ' The origin name is passed as the assertion message, so a failure names the case.
            Assert.True(CallByName(ac, "guardarAsientoContable_de_" & o(0), CallType.Method), o(0))
            Assert.True(CallByName(ac, "existeAsientoContable" & buscar, CallType.Method, idOrigen), o(0))
            Dim idAsiento As Long = CLng(ac.getid_asiento_contable())
            ' One line is added so that the delete-by-origin of movements has something to remove.
            ' The zero count below proves it did.
            Movimiento(idAsiento, idCaja, "10", True)
            ac.getAsientoContable(idAsiento)
            Assert.Equal(CStr(idOrigen), CStr(CallByName(ac, "getfk_id_" & o(1), CallType.Method)))
            ' The detail is stored upper-cased: "origen MovimientoCaja" comes back as "ORIGEN
            ' MOVIMIENTOCAJA".
            Assert.Equal("ORIGEN " & o(0).ToUpper(), ac.getdes_asiento_contable())
            ' Lines go before the header for each origin, matching the receipt case above.
            Assert.True(CallByName(mov, "eliminarAsientoContableMovimiento" & buscar, CallType.Method, idOrigen), o(0))
            Assert.Equal("0", Valor("SELECT COUNT(*) AS valor FROM asientos_contables_movimientos WHERE fk_id_asiento_contable = @p0", idAsiento))
            Assert.True(CallByName(ac, "eliminarAsientoContable" & buscar, CallType.Method, idOrigen), o(0))
            Assert.False(CallByName(ac, "existeAsientoContable" & buscar, CallType.Method, idOrigen), o(0))
        Next
        Assert.Equal("0", Valor("SELECT COUNT(*) AS valor FROM asientos_contables"))

        ' A payment entry moved to a cancelled own cheque.
        Dim cheque As clsAsiento_Contable = NuevoAsiento(idOp, "2024-07-01", "pago con cheque")
        cheque.setfk_id_pago("800")
        Assert.True(cheque.guardarAsientoContable_de_Pago())
        Assert.True(cheque.existeAsientoContable_x_idPago(800))
        Assert.True(cheque.actualizarAsientoContable_porChequeAnulado(CLng(cheque.getid_asiento_contable()), 801))
        Assert.False(cheque.existeAsientoContable_x_idPago(800))
        Assert.True(cheque.existeAsientoContable_x_idChequePropio(801))
        cheque.setfk_id_cheque_propio("802")
        ' Saving the same object again inserts another row, linked to cheque 802. The final count
        ' of 2 shows each save adds a row.
        Assert.True(cheque.guardarAsientoContable_de_ChequePropio())
        ' A manual entry with an own cheque, then edited field by field.
        cheque.setnro_orden_manual_asiento_contable("5")
        cheque.setfk_id_cheque_propio("803")
        cheque.setmanual_aTrue()
        Assert.True(cheque.guardarAsientoContable_Manual_conCheque())
        Assert.True(cheque.existeAsientoContable_x_idChequePropio(803))
        Dim idManual As Long = CLng(cheque.getid_asiento_contable())
        ' ac2 is never saved itself. Its fields feed the update methods, which take the target id.
        Dim ac2 As clsAsiento_Contable = NuevoAsiento(idOp, "2024-07-02", "manual corregido")
        ac2.setes_ctacte("False")
        ac2.setmodulo("AJUSTES")
        ' The manual update takes es_ctacte, modulo and the date from ac2. The read-back shows
        ' False, AJUSTES and 2024-07-02.
        Assert.True(ac2.actualizarAsientoManual(idManual))
        Assert.True(ac2.actualizarNroGrupoAsientoContable(idManual, "9"))
        Assert.True(ac2.actualizarNroOrdenManualAsientoContable(idManual, "6"))
        ac2.setdes_asiento_contable("manual final")
        ' The detail is stored upper-cased as "MANUAL FINAL".
        Assert.True(ac2.actualizarAsientoContable(idManual))
        Assert.True(ac2.visarAsiento(idManual))
        ' Marking and then unmarking leaves visado False.
        Assert.True(ac2.desvisarAsiento(idManual))
        ac2.getAsientoContable(idManual)
        Assert.Equal("MANUAL FINAL|False|AJUSTES|9|6|False|True|803|2024-07-02", String.Join("|", ac2.getdes_asiento_contable(), ac2.getes_ctacte(),
            ac2.getmodulo(), ac2.getnro_grupo_asiento_contable(), ac2.getnro_orden_manual_asiento_contable(), ac2.getvisado(), ac2.getmanual(),
            ac2.getfk_id_cheque_propio(), CDate(ac2.getfec_asiento_contable()).ToString("yyyy-MM-dd")))
        ' Two lines are added so that one can be deleted by its own id and the other by the entry
        ' id.
        Dim idMov As Long = Movimiento(idManual, idCaja, "5", True)
        Movimiento(idManual, idCaja, "5", False)
        Assert.True(mov.eliminarAsientoContableMovimiento(idMov))
        Assert.True(mov.eliminarAsientoContableMovimiento_x_idAsientoContable(idManual))
        Assert.Equal("0", Valor("SELECT COUNT(*) AS valor FROM asientos_contables_movimientos"))
        ' The two cheque entries (801 and 802) remain.
        Assert.True(ac2.eliminarAsientoContable(idManual))
        Assert.Equal("2", Valor("SELECT COUNT(*) AS valor FROM asientos_contables"))
    End Sub

    <Fact>
    Public Sub AsientoManualModulosYCierreMensual()
        Dim idOp As Long = NuevoOperario("Cierre", "cierre", "True")
        ' A manual entry tagged CONTABLE. The module pass below does not change that tag.
        Dim ac As clsAsiento_Contable = NuevoAsiento(idOp, "2024-05-20", "ajuste manual")
        ac.setnro_orden_manual_asiento_contable("12")
        ac.setmodulo("CONTABLE")
        ac.setmanual_aTrue()
        Assert.True(ac.guardarAsientoContable_Manual())
        ' A results closing with no source, then a sale and a purchase, in the same month.
        ac = NuevoAsiento(idOp, "2024-05-31", "cierre de resultados")
        ac.setEsCierreResultado_aTrue()
        Assert.True(ac.guardarAsientoContable())
        Assert.True(ac.existeAsientoContable_DeCierreResultado("2024-05-01", "2024-05-31"))
        Assert.False(ac.existeAsientoContable_DeCierrePatrimonial("2024-05-01", "2024-05-31"))
        Assert.False(ac.existeAsientoContable_DeCierreResultado("2024-06-01", "2024-06-30"))
        ' One object saved twice adds two rows: sale 41, then purchase 42.
        ac = NuevoAsiento(idOp, "2024-05-15", "factura")
        ac.setfk_id_comprobante_venta("41")
        Assert.True(ac.guardarAsientoContable_de_ComprobanteVenta())
        ac.setfk_id_comprobante_compra("42")
        Assert.True(ac.guardarAsientoContable_de_ComprobanteCompra())
        ' The module updates work by month and year. In id order, the result reads CONTABLE for
        ' the manual entry, FONDOS for the closing, VENTAS for the sale and COMPRAS for the
        ' purchase.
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
        ' One object saves April and May 2024, and each save adds a row.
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
        ' The listing puts May first, shown as "5/2024", with the operator's name under Usuario.
        Assert.Equal(2, tabla.Rows.Count)
        Assert.Equal("5/2024|Cierre", tabla.Rows(0)("Período") & "|" & tabla.Rows(0)("Usuario"))
        ' MaximoValor gives the highest id, which is the May closing.
        Dim idCierre As Long = CLng(cierres.MaximoValor())
        cierre.getCierreMensualContable(idCierre)
        Assert.Equal("5|2024|Cierre", String.Join("|", cierre.getmes_cierre_mensual_contable(), cierre.getano_cierre_mensual_contable(), cierre.getdes_operario()))
        ' Deleting it makes May disappear, while April stays.
        cierre.eliminarCierreMensualContable(idCierre)
        Assert.False(cierre.existeCierreMensualContable(5, 2024))
    End Sub

    ' 2. Operarios y permisos

    <Fact>
    Public Sub OperariosGuardaValidaActualizaYControlaRepetidos()
        ' Ana is enabled and Beto disabled, so both paths of the enabled check can be tested.
        Dim idAna As Long = NuevoOperario("Ana", "ana", "True")
        Dim idBeto As Long = NuevoOperario("Beto", "beto", "False")
        Dim op As New clsOperario
        ' A repeated name also sets the error message read next.
        Assert.True(op.esOperarioRepetido("Ana"))
        Assert.Equal("Ya hay un operario con ese nombre !!", op.getMensajedeError())
        Assert.False(op.esOperarioRepetido("Carla"))
        Assert.True(op.esNombreUsuarioRepetido("beto"))
        ' Ana's own id is skipped when editing her. The user name "ana" still counts as taken when
        ' editing Beto.
        Assert.False(op.esOperarioRepetidoActualizar("Ana", idAna))
        Assert.True(op.esNombreUsuarioRepetidoActualizar("ana", idBeto))
        Assert.True(op.existeOperario(idAna))
        ' Adding 1000 to Beto's id gives an id no row has.
        Assert.False(op.existeOperario(idBeto + 1000))

        ' A successful validation loads the matching operator's id into the object.
        Assert.True(op.validarOperario("ana", "clave"))
        Assert.Equal(CStr(idAna), op.getid_operario())
        Assert.False(op.validarOperario("ana", "otra"))
        Assert.Equal("Incorrecto!!. Verifique nombre de usuario y contraseña.", op.getMensajedeError())
        ' Beto's password is right, but the enabled check refuses him with its own message.
        Assert.False(op.validarOperarioEsHabilitado("beto", "clave"))
        Assert.Equal("Usuario Inhabilitado!!.", op.getMensajedeError())

        op.getOperario(idBeto)
        Assert.Equal("Beto|False|True|False|3|2|beto@prueba.com", String.Join("|", op.getdes_operario(), op.gethabilitado(), op.getpermitir_modificar_precios(),
            op.getpermitir_ver_costos_stock(), op.getnro_sucursal(), op.getfk_id_deposito(), op.getmail_usuario()))
        op.sethabilitado("True")
        ' The apostrophe in the name has to survive the update.
        op.setdes_operario("Beto O'Hara")
        Assert.True(op.actualizarOperario(idBeto))
        Assert.True(op.validarOperarioEsHabilitado("beto", "clave"))
        Assert.Equal("Beto O'Hara", op.getdes_operario())
        ' The password goes through its own method. actualizarOperario is not used for it.
        op.setcontrasena_usuario("nueva")
        op.actualizarContrasenaOperario(idBeto)
        Assert.True(op.validarOperario("beto", "nueva"))
        ' A flag left empty is refused before any SQL is sent.
        op.sethabilitado("")
        Assert.Throws(Of InvalidCastException)(Function() op.actualizarOperario(idBeto))

        Dim lista As New clsOperarios
        ' An empty filter lists both operators.
        Assert.Equal(2, Filas(lista.getOperarios_DataSet("")))
        ' Ana is disabled directly in the table.
        Ejecutar("UPDATE operarios SET habilitado = False WHERE id_operario = @p0", idAna)
        ' With the filters ("True", "True") only Beto is left. The Usuario column holds the user
        ' name.
        Dim habilitados As DataTable = lista.getOperarios_DataSet("True", "True").Tables(0)
        Assert.Equal("1|beto", habilitados.Rows.Count & "|" & habilitados.Rows(0)("Usuario"))
        ' Beto was created last, so his id is the highest.
        Assert.Equal(CStr(idBeto), lista.MaximoValor())
        ' Ana gets a client so that the client-relation listing includes her, even while she is
        ' disabled.
        Ejecutar("INSERT INTO clientes (id_cliente, raz_soc_cliente, fk_id_operario) VALUES (990001, 'CLIENTE G', @p0)", idAna)
        Dim conClientes As DataTable = lista.getOperariosConRelacionClientes_DataSet().Tables(0)
        Assert.Equal("1|Ana", conClientes.Rows.Count & "|" & conClientes.Rows(0)("Descripción"))
        ' No budget or sale points at these operators.
        Assert.Equal(0, lista.getOperariosConRelacionPresupuestos_DataSet().Tables(0).Select("ID = " & idBeto).Length)
        Assert.Equal(0, lista.getOperariosConRelacionComisiones_DataSet().Tables(0).Select("ID = " & idBeto).Length)

        ' Ana is deleted while a client row still points at her, and the name check then comes
        ' back false.
        Assert.True(op.eliminarOperario(idAna))
        Assert.False(op.esOperarioRepetido("Ana"))
    End Sub

    <Fact>
    Public Sub PermisosPorAreaYAccionYLogDelSistema()
        Dim idOp As Long = NuevoOperario("Permisos", "permisos", "True")
        ' Both areas and both actions are inserted directly. VENTAS and ALTA go first, so their
        ' ids are read as the highest minus one.
        Ejecutar("INSERT INTO areas (des_area) VALUES ('VENTAS'), ('COMPRAS')")
        Ejecutar("INSERT INTO areas_acciones (des_area_accion) VALUES ('ALTA'), ('BAJA')")
        Dim areas As New clsAreas
        Dim idVentas As Long = CLng(areas.MaximoValor()) - 1
        Dim acciones As New clsAreas_Acciones
        Dim idBaja As Long = CLng(acciones.MaximoValor())
        Dim idAlta As Long = idBaja - 1
        ' Both actions, @p0 and @p1, are linked to VENTAS, @p2.
        Ejecutar("INSERT INTO areas_acciones_x_areas (fk_id_area_accion, fk_id_area) VALUES (@p0, @p2), (@p1, @p2)", idAlta, idBaja, idVentas)
        ' Areas and actions are listed by name: COMPRAS before VENTAS, and ALTA before BAJA.
        Assert.Equal("COMPRAS", areas.getAreas_DataSet().Tables(0).Rows(0)("area"))
        Assert.Equal("ALTA", acciones.getAreasAcciones_DataSet().Tables(0).Rows(0)("accion"))
        Assert.Equal(2, Filas(New clsAreas_Acciones_x_Areas().getAreasAcciones_x_Areas_DataSet(idVentas)))
        Dim accion As New clsArea_Accion
        accion.getArea_Accion(idBaja)
        Assert.Equal("BAJA", accion.getdes_area_accion())

        ' The operator gets the VENTAS area and its ALTA action.
        Dim axo As New clsArea_x_Operario
        Assert.False(axo.existeArea_x_Operario(idOp, idVentas))
        axo.nuevoArea_x_Operario()
        ' Empty link fields are refused at conversion, as with the other classes.
        Assert.Throws(Of InvalidCastException)(Function() axo.guardarArea_x_Operario())
        axo.setfk_id_area(CStr(idVentas))
        axo.setfk_id_operario(CStr(idOp))
        Assert.True(axo.guardarArea_x_Operario())
        Assert.True(axo.existeArea_x_Operario(idOp, idVentas))
        Dim otra As New clsArea_x_Operario
        ' A new object reloads the link by the id the save left on axo.
        otra.getArea_x_Operario(CLng(axo.getid_area_x_operario()))
        Assert.Equal(idVentas & "|" & idOp, otra.getfk_id_area() & "|" & otra.getfk_id_operario())
        Dim areasOp As DataTable = New clsAreas_x_Operario().getAreas_x_Operario_DataSet(idOp).Tables(0)
        Assert.Equal("1|VENTAS", areasOp.Rows.Count & "|" & areasOp.Rows(0)("area"))

        Dim aao As New clsArea_Accion_x_Operario
        aao.nuevoAreaAccion_x_Operario()
        aao.setfk_id_area(CStr(idVentas))
        aao.setfk_id_area_accion(CStr(idAlta))
        aao.setfk_id_operario(CStr(idOp))
        Assert.True(aao.guardarAreaAccion_x_Operario())
        Assert.True(aao.existeAreaAccion_x_Operario(idOp, idVentas, idAlta))
        Assert.False(aao.existeAreaAccion_x_Operario(idOp, idVentas, idBaja))
        ' The action listing for one operator and area returns ALTA alone. Its "id" column is used
        ' to reload the link.
        Dim accionesOp As DataTable = New clsAreas_Acciones_x_Operarios().getAreasAcciones_x_Operario_x_idOperario_DataSet(idOp, idVentas).Tables(0)
        Assert.Equal("1|ALTA", accionesOp.Rows.Count & "|" & accionesOp.Rows(0)("desareaaccion"))
        aao.getAreaAccion_x_Operario(CLng(accionesOp.Rows(0)("id")))
        Assert.Equal(idAlta & "|" & idVentas, aao.getfk_id_area_accion() & "|" & aao.getfk_id_area())

        ' Both deletes work by operator, removing every area and action link that operator has.
        Assert.True(aao.eliminarAreasAcciones_x_Operario(idOp))
        Assert.True(axo.eliminarAreas_x_Operario(idOp))
        Assert.False(aao.existeAreaAccion_x_Operario(idOp, idVentas, idAlta))
        Assert.False(axo.existeArea_x_Operario(idOp, idVentas))

        Dim log As New clsLog_Sistema
        ' The argument order is type, document type, detail, operator, fk_id_tipo and origin. The
        ' query below shows where each lands, including the quotes in the detail.
        Assert.True(log.guardarLog_Sistema("BAJA", "FACTURA", "borró la factura 'A'", idOp, 33, "frmPrueba"))
        Assert.Equal("BAJA|FACTURA|borró la factura 'A'|frmPrueba|33|" & idOp, Valor("SELECT concat_ws('|', tipo_log_sistema, tipo_cbte_log_sistema, " &
            "detalle_log_sistema, origen_log_sistema, fk_id_tipo, fk_id_operario) AS valor FROM logs_sistema"))
        Assert.True(log.eliminarLog_Sistema(CLng(Valor("SELECT id_log_sistema AS valor FROM logs_sistema"))))
        Assert.Equal("0", Valor("SELECT COUNT(*) AS valor FROM logs_sistema"))
    End Sub

    ' 3. Garantías

    <Fact>
    Public Sub GarantiaConItemsSeGuardaListaFiltraYBorra()
        Dim idOp As Long = NuevoOperario("Taller", "taller", "True")
        ' The client gets a phone number so the listing's Telefono column can be checked.
        Ejecutar("INSERT INTO clientes (id_cliente, raz_soc_cliente, tel_cliente) VALUES (990002, 'PEREZ HNOS', '4444')")
        Dim g As New clsGarantia
        ' Each case is make, vehicle, plate, sale date and receipt number. The expiry is the sale
        ' date plus one year: 2024-02-10 becomes 2025-02-10.
        For Each datos As String In {"Ford|Focus|AAA111|2024-01-10|345", "Fiat|Palio|BBB222|2024-02-10|346"}
            Dim d As String() = datos.Split("|"c)
            ' nuevaGarantia resets the object before each case, and each save adds a row.
            g.nuevaGarantia()
            g.setmarca(d(0))
            g.setvehiculo(d(1))
            g.setpatente(d(2))
            g.setfec_vta_garantia(d(3))
            g.setfec_vto_garantia(CDate(d(3)).AddYears(1).ToString("yyyy-MM-dd"))
            g.setnro_suc_comprobante("12")
            g.setnro_comprobante(d(4))
            g.setobs_garantia("cubiertas")
            g.setfk_id_operario(CStr(idOp))
            g.setfk_id_cliente("990002")
            Assert.True(g.guardarGarantia())
        Next
        ' A warranty with no receipt number is refused before any SQL is sent.
        g.nuevaGarantia()
        Assert.Throws(Of InvalidCastException)(Function() g.guardarGarantia())

        Dim lista As New clsGarantias
        ' The second warranty was saved last, so it has the highest id.
        Dim idFiat As Long = CLng(lista.MaximoValor())
        Dim todas As DataTable = lista.getGarantias_DataSet().Tables(0)
        Assert.Equal(2, todas.Rows.Count)
        ' Comprobante pads the branch to 4 digits and the number to 8: 12 and 345 give
        ' "0012-00000345".
        Assert.Equal("0012-00000345|PEREZ HNOS|4444", String.Join("|", todas.Rows(0)("Comprobante"), todas.Rows(0)("Cliente"), todas.Rows(0)("Telefono")))
        ' The fourth argument is free text, and "palio" finds only the second warranty regardless
        ' of case.
        Assert.Equal(1, Filas(lista.getGarantias_DataSet("", "", "", "palio")))
        ' VENCIMIENTO filters on expiry, and only the second warranty expires in February 2025. By
        ' sale date nothing falls in that range.
        Assert.Equal("Fiat", lista.getGarantias_DataSet("2025-02-01", "2025-02-28", "VENCIMIENTO").Tables(0).Rows(0)("Marca"))
        Assert.Equal(0, Filas(lista.getGarantias_DataSet("2025-02-01", "2025-02-28", "VENTA")))
        ' Both lists are sorted alphabetically: "Fiat" before "Ford", and "Focus" before "Palio".
        Assert.Equal("Fiat|Focus", lista.getMarcas_DataSet().Tables(0).Rows(0)("Marca") & "|" & lista.getVehiculos_DataSet().Tables(0).Rows(0)("Vehiculo"))
        Assert.True(g.existeCliente_en_Garantias(990002))

        g.getGarantia(idFiat)
        Assert.Equal("Palio|BBB222|346|12|Taller|990002", String.Join("|", g.getvehiculo(), g.getpatente(), g.getnro_comprobante(),
            g.getnro_suc_comprobante(), g.getdes_operario(), g.getfk_id_cliente()))
        g.setpatente("CCC333")
        ' The expiry is not derived on update, so it is set along with the new sale date.
        g.setfec_vta_garantia("2024-02-11")
        g.setfec_vto_garantia("2025-02-11")
        g.actualizarGarantia(idFiat)
        g.getGarantia(idFiat)
        Assert.Equal("CCC333|2025-02-11", g.getpatente() & "|" & CDate(g.getfec_vto_garantia()).ToString("yyyy-MM-dd"))

        ' Follow-up entries, oldest first.
        Dim item As New clsGarantia_Item
        ' Items are inserted newest first. The listing returns the 2024-03-01 item in row 0, so it
        ' sorts by date, and row 1 is the April item.
        For Each fecha As String In {"2024-04-01", "2024-03-01"}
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
        Assert.Equal("revisión 2024-03-01|Taller", items.Rows(0)("Obs.") & "|" & items.Rows(0)("Usuario"))
        Dim idItem As Long = CLng(items.Rows(1)("ID"))
        ' getGarantia on the item class loads one item by its own id.
        item.getGarantia(idItem)
        Assert.Equal(idFiat, item.getfk_id_garantia())
        ' Only the observation changes, and generador stays "cliente".
        item.setobs_garantia("cambio de válvula")
        item.actualizarGarantia(idItem)
        item.getGarantia(idItem)
        Assert.Equal("cambio de válvula|cliente", item.getobs_garantia() & "|" & item.getgenerador_garantia())
        ' One item is deleted, then the rest by warranty, then the warranty, which leaves the
        ' first warranty alone.
        Assert.True(item.eliminarGarantiaItem(idItem))
        Assert.Equal(1, Filas(New clsGarantias_Items().getGarantias_DataSet(idFiat)))
        Assert.True(item.eliminarGarantiaItems(idFiat))
        Assert.Equal(0, Filas(New clsGarantias_Items().getGarantias_DataSet(idFiat)))
        Assert.True(g.eliminarGarantia(idFiat))
        Assert.Equal(1, Filas(lista.getGarantias_DataSet()))
    End Sub

    ' 4. Utilidades

    <Fact>
    Public Sub UtilidadesControlanNumerosTextosFechasMailsCbuYListanConectados()
        Dim u As New clsUtilidades
        ' esDiaActual uses today's date plus a time (00:01) for the True case and yesterday for
        ' the False case.
        Dim hoy As String = Date.Now.ToString("yyyy-MM-dd")
        ' check|value|expected; CBU: the 8-digit block is checked by its 8th digit, the 14-digit one by the 22nd.
        For Each caso As String In {"esNumero|12.5|True", "esNumero|doce|False", "esNumero||False", "esNumeroPositivo|3|True", "esNumeroPositivo|0|False",
                "esNumeroCero_o_Positivo|0|True", "esNumeroCero_o_Positivo|-1|False", "esNumeroCero_o_Negativo|-1|True", "esNumeroCero_o_Negativo|1|False",
                "esPorcentaje|100|True", "esPorcentaje|100.5|False", "esPorcentajePositivo_o_Negativo|-100|True", "esPorcentajePositivo_o_Negativo|1001|False",
                "esCadenaVacia||True", "esCadenaVacia|x|False", "esFecha|2024-02-29|True", "esFecha|2023-02-29|False", "esDiaActual|" & hoy & " 00:01|True",
                "esDiaActual|" & Date.Now.AddDays(-1).ToString("yyyy-MM-dd") & "|False", "checkMail|ana@prueba.com|True", "checkMail|ana.prueba.com|False",
                "checkMail|a@b.c|False", "ValidarCBU|0110599520000001234569|True", "ValidarCBU|0110599420000001234569|False",
                "ValidarCBU|0110599520000001234568|False", "ValidarCBU|011059952000000123456|False", "ValidarCBU|011059952000000123456A|False",
                "esCUITCorrecto|20123456789|True", "esCUITCorrecto|2012345678|False"}
            ' Each case splits on '|' into method, value and expected result. An empty middle, as
            ' in "esNumero||False", passes "".
            Dim c As String() = caso.Split("|"c)
            ' Comparing the two Booleans lets the expected value come from the case string. The
            ' full case is the failure message.
            Assert.True(CBool(c(2)) = CBool(CallByName(u, c(0), CallType.Method, c(1))), caso)
        Next
        ' The message of the last check that ran.
        u.esNumero("doce")
        Assert.Equal("La número ingresado no es válido.!", u.getMensajeError())
        u.esCadenaVacia("")
        Assert.Equal("El texto ingresado no es válido.!", u.getMensajeError())
        u.esFecha("2023-02-29")
        Assert.Equal("La fecha ingresada no es válida.!", u.getMensajeError())
        ' Connected users: at least the connection that ran the query.
        Dim conexiones As DataTable = u.getUsuariosConectados().Tables("TablaMultiple")
        Assert.True(conexiones.Rows.Count >= 1 AndAlso conexiones.Columns.Contains("Usuario") AndAlso conexiones.Columns.Contains("Hora"))
    End Sub

    <Fact>
    Public Sub EnviarMailEntregaElMensajeAlServidorSmtpDeLaConfiguracion()
        ' The receiver is smtp_prueba.py, beside this file, on 127.0.0.1 and a free port it prints.
        Dim carpeta As String = IO.Path.GetDirectoryName(GetType(AreaG_ContabilidadTests).Assembly.Location)
        Do Until IO.File.Exists(IO.Path.Combine(carpeta, "smtp_prueba.py"))
            carpeta = IO.Path.GetDirectoryName(carpeta)
        Loop
        ' Any earlier session file is deleted so it cannot satisfy the checks below.
        Dim recibido As String = IO.Path.Combine(IO.Path.GetTempPath(), "smtp_prueba_G.txt")
        If IO.File.Exists(recibido) Then IO.File.Delete(recibido)
        Dim adjunto As String = IO.Path.Combine(IO.Path.GetTempPath(), "adjunto_G.txt")
        IO.File.WriteAllText(adjunto, "contenido del adjunto")
        ' The script gets the output path as its argument, and quoting keeps paths with spaces
        ' whole. Standard output is redirected so the port can be read.
        Dim info As New ProcessStartInfo("python3", """" & IO.Path.Combine(carpeta, "smtp_prueba.py") & """ """ & recibido & """")
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        Dim servidor As Process = Process.Start(info)
        Dim util As New clsUtilidades
        Try
            ' ReadLine blocks until the script prints its port, so sending starts only after that.
            Dim puerto As String = servidor.StandardOutput.ReadLine()
            ' The SMTP settings are written inside a transaction that is rolled back afterwards.
            util.getStringConection()
            util.openConection("")
            util.Begin()
            ' This guarantees a settings row exists without adding a second one.
            Ejecutar("INSERT INTO configuracion_sistema (id_configuracion_sistema) SELECT 1 WHERE NOT EXISTS (SELECT 1 FROM configuracion_sistema)")
            ' The settings turn on authentication, turn off SSL and set the sender account. With
            ' the business-name flag True, From carries the business name as display name.
            Ejecutar("UPDATE configuracion_sistema SET servidor_smtp = '127.0.0.1', puerto_smtp = @p0, autentificacion_requerida_smtp = True, " &
                     "nombre_cuenta_smtp = 'cuenta', contrasena_smtp = 'secreta', ssl_habilitado = False, tiempo_espera = 5000, " &
                     "cuenta_correo = 'ventas@empresa.com', razon_social = 'EMPRESA SA', nombre_fantasia_empresa = 'La Empresa', " &
                     "titulo_al_enviar_correos_electronicos_raz_soc = True", CInt(puerto))
            ' The arguments are recipient, copy, an empty third address, subject, body and
            ' attachment path.
            Assert.True(util.EnviarMail("cliente@prueba.com", "copia@prueba.com", "", "Factura 0001", "Adjuntamos la factura.", adjunto))
            ' With the same settings, a missing attachment makes the send fail without throwing.
            Assert.False(util.EnviarMail("cliente@prueba.com", "", "", "x", "y", "/no/existe.txt"))
        Finally
            util.Rollback()
            ' The script gets up to 20 seconds to finish on its own and is then killed, so the
            ' session file is written before it is read.
            If Not servidor.WaitForExit(20000) Then servidor.Kill()
        End Try
        Dim sesion As String = IO.File.ReadAllText(recibido)
        ' AUTH LOGIN with the account and password of the settings, in base64.
        Assert.Contains("Y3VlbnRh" & vbLf & "c2VjcmV0YQ==", sesion)
        ' The session must show the configured account as envelope sender, both recipients, the
        ' named From, subject, body, attachment file name, and a read-receipt header back to the
        ' sender.
        For Each parte As String In {"MAIL FROM:<ventas@empresa.com>", "RCPT TO:<cliente@prueba.com>", "RCPT TO:<copia@prueba.com>",
                                     """EMPRESA SA"" <ventas@empresa.com>", "Subject: Factura 0001", "Adjuntamos la factura.",
                                     "filename=adjunto_G.txt", "Disposition-Notification-To: ventas@empresa.com"}
            Assert.Contains(parte, sesion)
        Next
    End Sub

End Class
