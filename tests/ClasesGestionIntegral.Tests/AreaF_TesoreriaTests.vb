''' <summary>
''' Area F, treasury: banks and bank accounts, cheques, credit cards, cash boxes, fund movements,
''' expenses and the daily position, through the library as its callers use it. Each test adds
''' the operator, ledger account, currency and client it needs under ids of its own (7001...), and
''' Dispose removes them and every area F row the test added.
''' </summary>
Public Class AreaF_TesoreriaTests
    Implements IDisposable

    Private Shared ReadOnly Tablas As String(,) = {
        {"bancos", "id_banco"}, {"cajas", "id_caja"}, {"cajas_transferencias_cheques", "id_caja_transferencia_cheque"},
        {"cajas_transferencias_efectivo", "id_caja_transferencia_efectivo"}, {"cheques", "id_cheque"},
        {"cheques_de_terceros", "id_cheque_de_tercero"}, {"cheques_propios", "id_cheque_propio"},
        {"cheques_propios_en_movimientos_fondos", "id_cheque_propio_en_movimiento_fondo"},
        {"cheques_a_cuentas_bancarias", "id_cheque_a_cuenta_bancaria"}, {"cheques_en_movimientos_fondos", "id_cheque_en_movimiento_fondo"},
        {"cheques_en_movimientos_caja", "id_cheque_en_movimiento_caja"}, {"cheques_x_clientes", "id_cheque_x_cliente"},
        {"cuentas_bancarias", "id_cuenta_bancaria"}, {"depositos_efectivo_a_cuentas_bancarias", "id_deposito_efectivo_a_cuenta_bancaria"},
        {"efectivo_deposito_bancario", "id_efectivo_deposito_bancario"}, {"efectivo_medio_de_pago", "id_efectivo_medio_de_pago"},
        {"efectivo_medio_de_pago_en_movimientos_fondos", "id_efectivo_medio_de_pago_en_movimiento_fondo"},
        {"cuentas_imputacion_items_ventas", "id_cuenta_imputacion_item_venta"},
        {"extracciones_efectivo_de_cuentas_bancarias", "id_extraccion_efectivo_de_cuenta_bancaria"}, {"gastos", "id_gasto"},
        {"gastos_rubros", "id_gasto_rubro"}, {"movimientos_caja", "id_movimiento_caja"},
        {"movimientos_cuentas_bancarias", "id_movimiento_cuenta_bancaria"},
        {"movimientos_cuenta_bancaria_en_movimientos_fondos", "id_movimiento_cuenta_bancaria_en_movimiento_fondo"},
        {"movimientos_fondos", "id_movimiento_fondo"}, {"movimientos_fondos_categorias", "id_movimiento_fondo_categoria"},
        {"movimientos_fondos_tipos", "id_movimiento_fondo_tipo"}, {"movimientos_tarjeta_credito", "id_movimiento_tarjeta_credito"},
        {"movimientos_tarjeta_credito_a_cuentas_bancarias", "id_movimiento_tarjeta_credito_a_cuenta_bancaria"},
        {"movimientos_tarjeta_credito_en_movimientos_fondos", "id_movimiento_tarjeta_credito_en_movimiento_fondo"},
        {"otro_medio_de_pago", "id_otro_medio_de_pago"}, {"otro_medio_de_pago_en_movimientos_fondos", "id_otro_medio_de_pago_en_movimiento_fondo"},
        {"plazos_fijos", "id_plazo_fijo"}, {"tarjetas_credito", "id_tarjeta_credito"},
        {"tarjetas_creditos_propias", "id_tarjeta_credito_propia"},
        {"tarjetas_creditos_propias_en_movimientos_fondos", "id_tarjeta_credito_propia_en_movimiento_fondo"},
        {"transferencias_entre_cuentas_bancarias", "id_transferencia_entre_cuenta_bancaria"},
        {"valores_situacion_diaria", "id_valor_situacion_diaria"}}
    Private ReadOnly maximos As New Dictionary(Of String, Long)

    Private Const OPERARIO As String = "7001"
    Private Const PLAN As String = "7001"
    Private Const MONEDA As String = "7001"
    Private Const CLIENTE As String = "7001"

    Public Sub New()
        For i As Integer = 0 To Tablas.GetLength(0) - 1
            maximos(Tablas(i, 0)) = CLng("0" & Valor("SELECT MAX(" & Tablas(i, 1) & ") AS valor FROM " & Tablas(i, 0)))
        Next
        Ejecutar("INSERT INTO operarios (id_operario, des_operario) VALUES (7001, 'Operario F')")
        Ejecutar("INSERT INTO planes_de_cuentas (id_plan_de_cuenta, cod_plan_de_cuenta, des_plan_de_cuenta) VALUES (7001, 11102, 'Banco F')")
        Ejecutar("INSERT INTO monedas (id_moneda, des_moneda) VALUES (7001, 'Peso F')")
        Ejecutar("INSERT INTO clientes (id_cliente, raz_soc_cliente) VALUES (7001, 'Cliente F')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For i As Integer = 0 To Tablas.GetLength(0) - 1
            Ejecutar("DELETE FROM " & Tablas(i, 0) & " WHERE " & Tablas(i, 1) & " > @p0", maximos(Tablas(i, 0)))
        Next
        Ejecutar("DELETE FROM operarios WHERE id_operario = 7001")
        Ejecutar("DELETE FROM planes_de_cuentas WHERE id_plan_de_cuenta = 7001")
        Ejecutar("DELETE FROM monedas WHERE id_moneda = 7001")
        Ejecutar("DELETE FROM clientes WHERE id_cliente = 7001")
    End Sub

    Private Function Ultimo(tabla As String, id As String) As Long
        Return CLng(Valor("SELECT MAX(" & id & ") AS valor FROM " & tabla))
    End Function

    Private Function Filas(ds As DataSet) As DataRowCollection
        Return ds.Tables("TablaMultiple").Rows
    End Function

    Private Function NuevoBanco(nombre As String) As Long
        Dim b As New clsBanco
        b.nuevoBanco()
        b.setdes_banco(nombre)
        b.guardarBanco()
        Return Ultimo("bancos", "id_banco")
    End Function

    Private Function NuevaCuenta(nro As String, idBanco As Long) As Long
        Dim cb As New clsCuenta_Bancaria
        cb.nuevaCuenta_Bancaria()
        cb.setnro_cuenta_bancaria(nro)
        cb.setfk_id_banco(idBanco)
        cb.setes_activa("True")
        cb.setfk_id_plan_de_cuenta(PLAN)
        cb.setfk_id_plan_de_cuenta_plazo_fijo(PLAN)
        cb.settipo_cuenta_bancaria("CC")
        cb.setfec_cuenta_bancaria("2026-01-02")
        cb.guardarCuenta_Bancaria()
        Return Ultimo("cuentas_bancarias", "id_cuenta_bancaria")
    End Function

    Private Function NuevaCaja(nombre As String) As Long
        Dim c As New clsCaja
        c.nuevaCaja()
        c.setdes_caja(nombre)
        c.setes_publica("True")
        c.sethabilitada("True")
        c.guardarCaja()
        Return Ultimo("cajas", "id_caja")
    End Function

    Private Function NuevoTipoMovimiento(descripcion As String, ingreso As Boolean, Optional grupo As String = "Grupo F") As Long
        Dim cat As New clsMovimiento_Fondo_Categoria
        cat.nuevoMovimientoFondoCategoria()
        cat.setdes_movimiento_fondo_categoria("Categoría " & descripcion)
        cat.setdes_grupo_estado_resultado(grupo)
        cat.setorden_grupo_estado_resultado("1")
        Assert.True(cat.guardarMovimientoFondoCategoria())
        Dim tipo As New clsMovimiento_Fondo_Tipo
        tipo.nuevoMovimientoFondoTipo()
        tipo.setdes_movimiento_fondo_tipo(descripcion)
        tipo.setobs_movimiento_fondo_tipo("")
        tipo.setfk_id_movimiento_fondo_categoria(Ultimo("movimientos_fondos_categorias", "id_movimiento_fondo_categoria"))
        tipo.setfk_id_plan_de_cuenta(PLAN)
        tipo.setgenera_asiento("False")
        tipo.setes_ingreso(ingreso.ToString())
        tipo.setes_egreso((Not ingreso).ToString())
        Assert.True(tipo.guardarMovimientoFondoTipo())
        Return Ultimo("movimientos_fondos_tipos", "id_movimiento_fondo_tipo")
    End Function

    Private Function NuevoMovimientoFondo(idCaja As Long, idTipo As Long, ingreso As Boolean, fecha As String, Optional descripcion As String = "Movimiento F") As Long
        Dim mf As New clsMovimiento_Fondo
        mf.nuevoMovimientoFondo()
        mf.setfec_movimiento_fondo(fecha)
        mf.setdes_movimiento_fondo(descripcion)
        mf.setobs_movimiento_fondo("")
        mf.setes_ingreso(ingreso.ToString())
        mf.setes_egreso((Not ingreso).ToString())
        mf.setes_ctacte("False")
        mf.setfk_id_caja(idCaja)
        mf.setfk_id_operario(OPERARIO)
        mf.setfk_id_movimiento_fondo_tipo(idTipo)
        Assert.True(mf.guardarMovimientoFondo())
        Return Ultimo("movimientos_fondos", "id_movimiento_fondo")
    End Function

    Private Function NuevoCheque(nro As String, idBanco As Long, importe As String, vence As String) As Long
        Dim c As New clsCheque
        c.nuevoCheque()
        c.setnro_cheque(nro)
        c.setfk_id_banco(idBanco)
        c.settipo_cheque("Común")
        c.setloc_cheque("Rosario")
        c.setfec_ven_cheque(vence)
        c.setimp_cheque(importe)
        Assert.True(c.guardarCheque())
        Return Ultimo("cheques", "id_cheque")
    End Function

    ' ---------------------------------------------------------------- 1. Banks and bank accounts

    <Fact>
    Public Sub BancoYCuentaBancaria_AltaModificacionConsultaListadoYBaja()
        Dim banco As New clsBanco
        banco.limpiarMensajedeError()
        ' An empty name is refused and the message is kept.
        Assert.False(banco.setdes_banco(""))
        Assert.Equal("Debe ingresar una Descripción !!", banco.getMensajedeError())
        Dim idSur As Long = NuevoBanco("Banco Sur F")
        Dim idNorte As Long = NuevoBanco("Banco Norte F")
        Assert.True(New clsBanco().esBancoRepetido("Banco Sur F"))
        Assert.False(New clsBanco().esBancoRepetido("banco sur f"))
        Assert.False(New clsBanco().esBancoRepetidoActualizar("Banco Sur F", idSur))
        Assert.True(New clsBanco().esBancoRepetidoActualizar("Banco Sur F", idNorte))
        banco.setdes_banco("Banco Norte Nuevo F")
        banco.actualizarBanco(idNorte)
        banco.getBanco(idNorte)
        Assert.Equal("Banco Norte Nuevo F", banco.getdes_banco())
        Assert.Equal(1, Filas(New clsBancos().getBancos_DataSet("norte nuevo")).Count)

        Dim idCuenta As Long = NuevaCuenta("123-4", idSur)
        Dim cuenta As New clsCuenta_Bancaria
        cuenta.getCuenta_Bancaria(idCuenta)
        Assert.Equal("123-4", cuenta.getnro_cuenta_bancaria())
        Assert.Equal("Banco Sur F", cuenta.getdes_banco())
        Assert.Equal("Banco F", cuenta.getdes_plan_de_cuenta())
        Assert.True(CBool(cuenta.getes_activa()))
        ' The same number is a duplicate only under the same bank.
        Assert.True(cuenta.esCuenta_BancariaRepetida("123-4", idSur))
        Assert.False(cuenta.esCuenta_BancariaRepetida("123-4", idNorte))
        Assert.False(cuenta.esCuenta_BancariaRepetidaActualizar("123-4", idSur, idCuenta))
        ' A bank with accounts reports the link (the query names Cuentas_Bancarias).
        Dim conCuenta As New clsBanco
        Assert.True(conCuenta.existeCuenta_Bancaria_en_Banco(idSur))
        Assert.Equal("Existen cuentas bancarias asociadas a este banco !!", conCuenta.getMensajedeError())
        Assert.False(New clsBanco().existeCuenta_Bancaria_en_Banco(idNorte))

        cuenta.setnro_cuenta_bancaria("999-9")
        cuenta.setfk_id_banco(idNorte)
        cuenta.actualizarCuenta_Bancaria(idCuenta)
        cuenta.getCuenta_Bancaria(idCuenta)
        Assert.Equal("Banco Norte Nuevo F", cuenta.getdes_banco())
        ' The filter also matches the opening date, a timestamp read as text.
        Dim porFecha = Filas(New clsCuentas_Bancarias().getCuentas_Bancarias_DataSet("2026-01-02"))
        Assert.Equal(1, porFecha.Count)
        Assert.Equal("999-9", porFecha(0)("Número"))
        Assert.Equal(1, Filas(New clsCuentas_Bancarias().getCuentas_Bancarias_DataSet("999")).Count)

        cuenta.eliminarCuenta_Bancaria(idCuenta)
        banco.eliminarBanco(idSur)
        Assert.False(New clsCuenta_Bancaria().existeCuenta_Bancaria("999-9"))
        Assert.False(New clsBanco().existeBanco(idSur))
    End Sub

    Private Function NuevoMovimientoCuenta(idCuenta As Long, nro As String, importe As String, fecha As String) As Long
        Dim m As New clsMovimiento_Cuenta_Bancaria
        m.nuevoMovimiento_Cuenta_Bancaria()
        m.setnro_movimiento_cuenta_bancaria(nro)
        m.setfk_id_cuenta_bancaria(idCuenta)
        m.setfk_id_plan_de_cuenta(PLAN)
        m.settipo_movimiento_cuenta_bancaria("Crédito")
        m.setobs_movimiento_cuenta_bancaria("obs " & nro)
        m.setfec_movimiento_cuenta_bancaria(fecha)
        m.setimp_movimiento_cuenta_bancaria(importe)
        Assert.True(m.guardarMovimiento_Cuenta_Bancaria())
        Return Ultimo("movimientos_cuentas_bancarias", "id_movimiento_cuenta_bancaria")
    End Function

    <Fact>
    Public Sub MovimientosDeCuentaBancaria_SaldoHastaFechaYConciliacion()
        Dim idCuenta As Long = NuevaCuenta("555", NuevoBanco("Banco Saldo F"))
        Dim idOtra As Long = NuevaCuenta("556", NuevoBanco("Banco Otro F"))
        Dim id1 As Long = NuevoMovimientoCuenta(idCuenta, "1001", "250", "2026-03-01")
        Dim id2 As Long = NuevoMovimientoCuenta(idCuenta, "1002", "-40", "2026-03-05")
        NuevoMovimientoCuenta(idOtra, "1003", "900", "2026-03-01")
        Dim mov As New clsMovimiento_Cuenta_Bancaria
        mov.getMovimiento_Cuenta_Bancaria(id2)
        Assert.Equal(-40.0, mov.getimp_movimiento_cuenta_bancaria())
        Assert.Equal("555", mov.getnro_cuenta_bancaria())
        Assert.Equal("Banco Saldo F", mov.getdes_banco())
        Assert.True(New clsMovimiento_Cuenta_Bancaria().existeMovimiento_Cuenta_Bancaria(1002))
        Assert.True(New clsMovimiento_Cuenta_Bancaria().existeMovimiento_en_Cuenta_Bancaria(idCuenta))

        Dim movs As New clsMovimientos_Cuentas_Bancarias
        ' Before the day: strict cutoff at 00:00 of fechaHasta. Without a date, every movement.
        Assert.Equal(250.0, movs.traerImporteMovimientos_Cuentas_Bancarias_HastaFecha(idCuenta, "2026-03-05"))
        Assert.Equal(210.0, movs.traerImporteMovimientos_Cuentas_Bancarias_HastaFecha(idCuenta))
        Assert.Equal(1110.0, movs.traerImporteMovimientos_Cuentas_Bancarias_HastaFecha(0))
        ' The reconciliation total includes the whole last day.
        Assert.Equal(210.0, movs.traerImporteMovimientos_Cuentas_Bancarias_ConciliacionBancaria_HastaFecha(idCuenta, "2026-03-05"))

        ' Visado: only the cleared movement counts as VISADOS, until it is set back to null.
        mov.setfec_visado_movimiento_cuenta_bancaria("2026-03-10")
        Assert.True(mov.actualizarFechaVisado(id1))
        Assert.Equal(250.0, movs.traerImporteMovimientos_Cuentas_Bancarias_HastaFecha(idCuenta, "", "VISADOS"))
        Assert.Equal(-40.0, movs.traerImporteMovimientos_Cuentas_Bancarias_HastaFecha(idCuenta, "", "NO VISADOS"))
        Dim lista = Filas(movs.getMovimientos_Cuentas_Bancarias_DataSet("", idCuenta, "2026-03-01", "2026-03-31", "VISADO"))
        Assert.Equal(1, lista.Count)
        Assert.Equal("10/03/2026", lista(0)("Visado"))
        Assert.True(mov.actualizarFechaVisadoANull(id1))
        Assert.True(mov.existeMovimientoCuentaBancaria_NoVisado(id1))

        mov.setimp_movimiento_cuenta_bancaria("-60")
        Assert.True(mov.actualizarMovimiento_Cuenta_Bancaria(id2))
        Assert.Equal(190.0, movs.traerImporteMovimientos_Cuentas_Bancarias_HastaFecha(idCuenta))
        Assert.True(mov.eliminarMovimiento_Cuenta_Bancaria(id2))
        Assert.Equal(250.0, movs.traerImporteMovimientos_Cuentas_Bancarias_HastaFecha(idCuenta))
    End Sub

    <Fact>
    Public Sub DepositosExtraccionesTransferenciasYPlazosFijos_TotalesPorCuenta()
        Dim idCaja As Long = NuevaCaja("Caja Banco F")
        Dim idA As Long = NuevaCuenta("A-1", NuevoBanco("Banco A F"))
        Dim idB As Long = NuevaCuenta("B-1", NuevoBanco("Banco B F"))
        For Each d In {New String() {"D1", "100", "2026-04-01"}, New String() {"D2", "50", "2026-04-03"}}
            Dim dep As New clsDeposito_Efectivo_a_Cuenta_Bancaria
            dep.nuevoDeposito_Efectivo_a_Cuenta_Bancaria()
            dep.setnro_deposito_efectivo_a_cuenta_bancaria(d(0))
            dep.setobs_deposito_efectivo_a_cuenta_bancaria("depósito " & d(0))
            dep.setfec_deposito_efectivo_a_cuenta_bancaria(d(2))
            dep.setfk_id_cuenta_bancaria(idA)
            dep.setfk_id_caja(idCaja)
            dep.setfk_id_operario(OPERARIO)
            dep.setimp_deposito_efectivo_a_cuenta_bancaria(d(1))
            Assert.True(dep.guardarDeposito_Efectivo_a_Cuenta_Bancaria())
        Next
        Dim deposito As New clsDeposito_Efectivo_a_Cuenta_Bancaria
        Assert.True(deposito.existeDeposito_Efectivo_a_Cuenta_Bancaria("D1", idA))
        Assert.Equal("El Deposito con este número ya ha sido cargado !", deposito.getMensajedeError())
        Assert.False(New clsDeposito_Efectivo_a_Cuenta_Bancaria().existeDeposito_Efectivo_a_Cuenta_Bancaria("D1", idB))
        Dim depositos As New clsDepositos_Efectivo_a_Cuentas_Bancarias
        Assert.Equal(100.0, depositos.traerImporteDepositos_Efectivo_HastaFecha(idA, "2026-04-03"))
        Assert.Equal(150.0, depositos.traerImporteDepositos_Efectivo_HastaFecha(idA))
        Assert.Equal(0.0, depositos.traerImporteDepositos_Efectivo_HastaFecha(idB))
        ' The listing shows the account number of the joined account.
        Dim listaDep = Filas(depositos.getDepositos_Efectivo_a_Cuentas_Bancarias_DataSet("A-1"))
        Assert.Equal(2, listaDep.Count)
        Assert.Equal("A-1", listaDep(0)("Cuenta"))

        Dim ext As New clsExtraccion_Efectivo_de_Cuenta_Bancaria
        ext.nuevoExtraccion_Efectivo_de_Cuenta_Bancaria()
        ext.setnro_extraccion_efectivo_de_cuenta_bancaria("E1")
        ext.setobs_extraccion_efectivo_de_cuenta_bancaria("extracción")
        ext.setfec_extraccion_efectivo_de_cuenta_bancaria("2026-04-02")
        ext.setfk_id_cuenta_bancaria(idA)
        ext.setfk_id_caja(idCaja)
        ext.setfk_id_operario(OPERARIO)
        ext.setimp_extraccion_efectivo_de_cuenta_bancaria("30")
        Assert.True(ext.guardarExtraccion_Efectivo_de_Cuenta_Bancaria())
        Assert.Equal(30.0, New clsExtracciones_Efectivo_de_Cuentas_Bancarias().traerImporteExtracciones_Efectivo_HastaFecha(idA))
        Dim listaExt = Filas(New clsExtracciones_Efectivo_de_Cuentas_Bancarias().getExtracciones_Efectivo_de_Cuentas_Bancarias_DataSet("E1"))
        Assert.Equal("A-1", listaExt(0)("Cuenta"))

        Dim tr As New clsTransferencia_Entre_Cuenta_Bancaria
        tr.nuevoTransferencia_Entre_Cuenta_Bancaria()
        tr.setnro_transferencia_entre_cuenta_bancaria("T1")
        tr.setobs_transferencia_entre_cuenta_bancaria("de A a B")
        tr.setfec_transferencia_entre_cuenta_bancaria("2026-04-02")
        tr.setfk_id_cuenta_bancaria_origen(idA)
        tr.setfk_id_cuenta_bancaria_destino(idB)
        tr.setfk_id_operario(OPERARIO)
        tr.setimp_transferencia_entre_cuenta_bancaria("70")
        Assert.True(tr.guardarTransferencia_Entre_Cuenta_Bancaria())
        Dim trs As New clsTransferencias_Entre_Cuentas_Bancarias
        Assert.Equal(70.0, trs.traerImporteTransferenciasOrigen_HastaFecha(idA))
        Assert.Equal(0.0, trs.traerImporteTransferenciasOrigen_HastaFecha(idB))
        Assert.Equal(70.0, trs.traerImporteTransferenciasDestino_HastaFecha(idB, "2026-04-03"))
        Assert.Equal(0.0, trs.traerImporteTransferenciasDestino_HastaFecha(idB, "2026-04-02"))
        Assert.Equal(1, Filas(trs.getTransferencias_Entre_Cuentas_Bancarias_DataSet("t1")).Count)

        Dim pf As New clsPlazo_Fijo
        pf.nuevoPlazo_Fijo()
        pf.setfec_plazo_fijo("2026-04-05")
        pf.setfec_venc_plazo_fijo("2026-05-05")
        pf.setobs_plazo_fijo("30 días")
        pf.setfk_id_cuenta_bancaria(idA)
        pf.setfk_id_operario(OPERARIO)
        pf.setimp_plazo_fijo("1000")
        Assert.True(pf.guardarPlazo_Fijo())
        Dim idPf As Long = Ultimo("plazos_fijos", "id_plazo_fijo")
        Dim pfs As New clsPlazos_Fijos
        Assert.Equal(1000.0, pfs.traerImportePlazos_Fijos_HastaFecha(idA))
        Assert.Equal(0.0, pfs.traerImportePlazos_Fijos_Acreditados_HastaFecha(idA))
        ' Credited: principal plus interest, counted by the maturity date.
        pf.setfec_visado_acreditado_plazo_fijo("2026-05-05")
        pf.setimp_intereses("25")
        pf.setimp_ret_ganancias("0")
        Assert.True(pf.actualizarPlazoFijo_a_Acreditado(idPf))
        Assert.Equal(1025.0, pfs.traerImportePlazos_Fijos_Acreditados_HastaFecha(idA, "2026-05-06"))
        Assert.Equal(0.0, pfs.traerImportePlazos_Fijos_Acreditados_HastaFecha(idA, "2026-05-05"))
        ' The listing filter matches the maturity date as text, or the account number.
        Dim listaPf = Filas(pfs.getPlazos_Fijos_DataSet("2026-05"))
        Assert.Equal(1, listaPf.Count)
        Assert.Equal("A-1", listaPf(0)("Cuenta"))
        Assert.Equal(1, Filas(pfs.getPlazos_Fijos_DataSet("A-1")).Count)
        pf.getPlazo_Fijo(idPf)
        Assert.Equal(25.0, pf.getimp_intereses())
        Assert.True(pf.eliminarPlazo_Fijo(idPf))
        Assert.Equal(0.0, pfs.traerImportePlazos_Fijos_HastaFecha(idA))
    End Sub

    ' ---------------------------------------------------------------- 2. Cheques

    <Fact>
    Public Sub ChequesDeTerceros_IngresoPorMovimientoDeFondosDepositoYEstados()
        Dim idBanco As Long = NuevoBanco("Banco Cheques F")
        Dim idOtroBanco As Long = NuevoBanco("Banco Otro Cheques F")
        Dim idCuenta As Long = NuevaCuenta("C-77", idBanco)
        Dim idCaja As Long = NuevaCaja("Caja Cheques F")
        Dim idCh1 As Long = NuevoCheque("00012345", idBanco, "300", "2026-06-10")
        Dim idCh2 As Long = NuevoCheque("00012345", idOtroBanco, "200", "2026-06-20")
        Dim cheque As New clsCheque
        ' The number repeats only within one bank.
        Assert.True(cheque.existeCheque("00012345", idBanco))
        Assert.False(cheque.existeChequeActualizar("00012345", idBanco, idCh1))
        cheque.getCheque(idCh1)
        Assert.Equal("Activo", cheque.getestado_cheque())
        Assert.Equal("Banco Cheques F", cheque.getdes_banco())
        Assert.Equal(300.0, cheque.getimp_cheque())

        ' The drawer and the client of the first cheque.
        Dim tercero As New clsCheque_De_Tercero
        tercero.nuevoCheque_De_Tercero()
        tercero.setdes_cheque_de_tercero("Librador SA")
        tercero.setdir_cheque_de_tercero("Calle 1")
        tercero.setloc_cheque_de_tercero("Rosario")
        tercero.setcp_cheque_de_tercero("2000")
        tercero.setcuit_cheque_de_tercero("30-11111111-5")
        tercero.setfk_id_cheque(idCh1)
        Assert.True(tercero.guardarCheque_De_Tercero())
        Assert.True(New clsCheque_De_Tercero().existeCheque_de_Tercero_x_CUIT("30-11111111-5"))
        Assert.True(New clsCheque_De_Tercero().existeCheque_de_Tercero(idCh1))
        Assert.False(New clsCheque_De_Tercero().existeCheque_de_Tercero(idCh2))
        ' The listing filter also matches the id and the due date, read as text.
        Assert.Equal(1, Filas(New clsCheques_De_Terceros().getCheques_De_Terceros_DataSet("librador")).Count)
        Assert.Equal(1, Filas(New clsCheques_De_Terceros().getCheques_De_Terceros_DataSet("2026-06-10")).Count)
        Dim porCliente As New clsCheque_x_Cliente
        porCliente.nuevoCheque_x_Cliente()
        porCliente.setfk_id_cheque(idCh1)
        porCliente.setfk_id_cliente(CLIENTE)
        porCliente.guardarCheque_x_Cliente()
        Assert.True(New clsCheque_x_Cliente().existeCliente_en_Cheques(CLng(CLIENTE)))

        ' Both cheques come in through an income fund movement into the cash box.
        Dim idTipo As Long = NuevoTipoMovimiento("Ingreso cheques F", True)
        Dim idMf As Long = NuevoMovimientoFondo(idCaja, idTipo, True, "2026-05-02")
        For Each idCh In {idCh1, idCh2}
            Dim cmf As New clsCheque_en_Movimento_Fondo
            cmf.nuevoCheque_en_movimiento_fondo()
            cmf.setfk_id_movimiento_fondo(idMf)
            cmf.setfk_id_caja(idCaja)
            cmf.setfk_id_cheque(idCh)
            Assert.True(cmf.guardarCheque_en_MovimientoFondo())
        Next
        Dim cheques As New clsCheques
        Assert.Equal(500.0, cheques.traerImporte_Cheques_Activos("False"))
        Assert.Equal(0.0, cheques.traerImporte_Cheques_Activos("True"))
        Assert.Equal(300.0, cheques.traerImporte_Cheques_Activos("", "2026-06-01", "2026-06-15"))

        ' The first is deposited in the account, the second delivered.
        Dim aCuenta As New clsCheque_a_Cuenta_Bancaria
        aCuenta.nuevoCheque_a_Cuenta_Bancaria()
        aCuenta.setfk_id_cuenta_bancaria(idCuenta)
        aCuenta.setfk_id_cheque(idCh1)
        Assert.True(aCuenta.guardarCheque_a_Cuenta_Bancaria())
        Assert.True(cheque.actualizarEstado_de_Cheque_a_Depositado(idCh1, "2026-05-10", "OP-1"))
        Assert.True(cheque.actualizarEstado_de_Cheque_a_Entregado(idCh2, "2026-05-11"))
        Assert.Equal("Depositado", New clsCheque().getestado_cheque(idCh1))
        Assert.Equal("Entregado", New clsCheque().getestado_cheque(idCh2))
        Assert.Equal(0.0, cheques.traerImporte_Cheques_Activos("False"))
        Assert.Equal(300.0, cheques.traerImporteChequesDepositados_x_idCuentaBancaria_HastaFecha("False", idCuenta))
        Assert.Equal(0.0, cheques.traerImporteChequesDepositados_x_idCuentaBancaria_HastaFecha("False", idCuenta, "2026-05-10"))
        Dim depositados = Filas(cheques.getCheques_x_Estado_DataSet("", strEstado:="Depositado"))
        Assert.Equal(1, depositados.Count)
        Assert.Equal(idCh1, CLng(depositados(0)("ID")))

        ' A delivered cheque left with no link to a payment, deposit, fund or cash movement goes
        ' back to Activo; the deposited one keeps its state.
        Ejecutar("DELETE FROM cheques_en_movimientos_fondos WHERE fk_id_cheque = @p0", idCh2)
        Assert.True(cheque.actualizarEstado_de_Cheque_a_Activo_SinEnlazar())
        Assert.Equal("Activo", New clsCheque().getestado_cheque(idCh2))
        Assert.Equal("Depositado", New clsCheque().getestado_cheque(idCh1))
        Assert.True(cheques.eliminarCheques_sin_enlazar())
        Assert.False(New clsCheque().existeCheque("00012345", idOtroBanco))
        Assert.True(New clsCheque().existeCheque("00012345", idBanco))
    End Sub

    <Fact>
    Public Sub ChequesPropios_RepetidosTotalActivoYMovimientoDeFondos()
        Dim idCuenta As Long = NuevaCuenta("P-1", NuevoBanco("Banco Propios F"))
        Dim idCaja As Long = NuevaCaja("Caja Propios F")
        For Each datos In {New String() {"900001", "400", "2026-07-01", "ACTIVO"}, New String() {"900002", "150", "2026-07-20", "ACTIVO"}, New String() {"900003", "75", "2026-07-01", "ANULADO"}}
            Dim cp As New clsCheque_Propio
            cp.nuevoCheque_Propio()
            cp.setnro_cheque_propio(datos(0))
            cp.setfk_id_cuenta_bancaria(idCuenta)
            cp.settipo_cheque_propio("Diferido")
            cp.setfec_ent_cheque_propio("2026-06-01")
            cp.setfec_ven_cheque_propio(datos(2))
            cp.setimp_cheque_propio(datos(1))
            cp.setestado_cheque_propio(datos(3))
            Assert.True(cp.guardarCheque_Propio())
        Next
        Dim idPrimero As Long = CLng(Valor("SELECT id_cheque_propio AS valor FROM cheques_propios WHERE nro_cheque_propio = '900001'"))
        Dim propio As New clsCheque_Propio
        Assert.True(propio.existeCheque_Propio("900001", idCuenta))
        Assert.Equal("El cheque con este número ya ha sido cargado !", propio.getMensajedeError())
        Assert.False(New clsCheque_Propio().existeCheque_Propio("900009", idCuenta))
        propio.getCheque_Propio(idPrimero)
        Assert.Equal(400.0, propio.getimp_cheque_propio())
        Assert.Equal("P-1", propio.getnro_cuenta_bancaria())

        ' Only ACTIVO cheques count, by due date up to the end of the given day.
        Dim propios As New clsCheques_Propios
        Assert.Equal(550.0, propios.traerImporteChequesPropios_HastaFecha(idCuenta))
        Assert.Equal(400.0, propios.traerImporteChequesPropios_HastaFecha(idCuenta, "2026-07-01"))
        propio.setfec_visado_cheque_propio("2026-07-02")
        Assert.True(propio.actualizarFechaVisado(idPrimero))
        Assert.Equal(150.0, propios.traerImporteChequesPropios_HastaFecha(idCuenta, "", "NO VISADOS"))
        Assert.Equal(400.0, propios.traerImporteChequesPropios_HastaFecha(idCuenta, "", "VISADOS"))

        ' The first one is paid out through an expense fund movement of the cash box.
        Dim idMf As Long = NuevoMovimientoFondo(idCaja, NuevoTipoMovimiento("Pago con cheque F", False), False, "2026-06-01")
        Dim cpmf As New clsCheque_Propio_en_Movimiento_Fondo
        cpmf.nuevoCheque_Propio_en_movimiento_fondo()
        cpmf.setfk_id_cheque_propio(idPrimero)
        cpmf.setfk_id_movimiento_fondo(idMf)
        cpmf.setfk_id_caja(idCaja)
        Assert.True(cpmf.guardarCheque_Propio_en_MovimientoFondo())
        Assert.True(New clsCheque_Propio_en_Movimiento_Fondo().getCheque_Propio_en_MovimientoFondo_x_idChequePropio(idPrimero))
        Dim enMf = Filas(New clsCheques_Propios_en_Movimientos_Fondos().getCheques_Propios_en_movimientos_fondos_idMovimientoFondo_Dataset(idMf))
        Assert.Equal(1, enMf.Count)
        Assert.Equal(400.0, New clsCheques_Propios_en_Movimientos_Fondos().traerImporte_Cheques_Propios_en_MovimientosFondos("2026-06-01", "2026-06-01", idCaja))
    End Sub

    ' ---------------------------------------------------------------- 3. Credit cards

    Private Function NuevoCupon(idTarjeta As Long, nro As String, importe As String, fecha As String) As Long
        Dim m As New clsMovimiento_Tarjeta_Credito
        m.nuevoMovimiento_Tarjeta_Credito()
        m.setnro_movimiento_tarjeta_credito(nro)
        m.setfk_id_tarjeta_credito(idTarjeta)
        m.setobs_movimiento_tarjeta_credito("cupón " & nro)
        m.setfec_movimiento_tarjeta_credito(fecha)
        m.setimp_movimiento_tarjeta_credito(importe)
        m.setestado_movimiento_tarjeta_credito_a_LISTO()
        Assert.True(m.guardarMovimiento_Tarjeta_Credito())
        Return Ultimo("movimientos_tarjeta_credito", "id_movimiento_tarjeta_credito")
    End Function

    <Fact>
    Public Sub TarjetasDeCredito_CuponesSinCobrarYLiquidacionEnCuentaBancaria()
        Dim tarjeta As New clsTarjeta_Credito
        tarjeta.nuevaTarjetaCredito()
        tarjeta.setdes_tarjeta_credito("Visa F")
        Assert.True(tarjeta.guardarTarjetaCredito())
        Dim idVisa As Long = Ultimo("tarjetas_credito", "id_tarjeta_credito")
        tarjeta.setdes_tarjeta_credito("Master F")
        Assert.True(tarjeta.guardarTarjetaCredito())
        Dim idMaster As Long = Ultimo("tarjetas_credito", "id_tarjeta_credito")
        Assert.True(New clsTarjeta_Credito().esTarjetaCredito_Repetido("Visa F"))
        Assert.False(New clsTarjeta_Credito().esTarjetaCredito_RepetidoActualizar("Visa F", idVisa))
        tarjeta.setdes_tarjeta_credito("Mastercard F")
        Assert.True(tarjeta.actualizarTarjetaCredito(idMaster))
        tarjeta.getTarjetaCredito(idMaster)
        Assert.Equal("Mastercard F", tarjeta.getdes_tarjeta_credito())

        Dim id1 As Long = NuevoCupon(idVisa, "501", "120", "2026-08-01")
        Dim id2 As Long = NuevoCupon(idVisa, "502", "80", "2026-08-03")
        NuevoCupon(idMaster, "601", "999", "2026-08-01")
        Dim cupon As New clsMovimiento_Tarjeta_Credito
        cupon.getMovimiento_Tarjeta_Credito(id2)
        Assert.Equal(80.0, cupon.getimp_movimiento_tarjeta_credito())
        Assert.Equal("Listo", Valor("SELECT estado_movimiento_tarjeta_credito AS valor FROM movimientos_tarjeta_credito WHERE id_movimiento_tarjeta_credito = @p0", id2))
        Assert.True(New clsMovimiento_Tarjeta_Credito().existeMovimiento_en_Tarjeta_Credito(idVisa))

        ' Coupons of the card in no receipt and no payment, up to 00:00 of the given day.
        Dim cupones As New clsMovimientos_Tarjeta_Credito
        Assert.Equal(200.0, cupones.traerImporteMovimientosTarjetaCredito_HastaFecha(idVisa))
        Assert.Equal(120.0, cupones.traerImporteMovimientosTarjetaCredito_HastaFecha(idVisa, "2026-08-02"))
        Ejecutar("INSERT INTO movimientos_tarjeta_credito_en_pagos (fk_id_movimiento_tarjeta_credito, fk_id_pago) VALUES (@p0, 7001)", id1)
        Assert.Equal(80.0, cupones.traerImporteMovimientosTarjetaCredito_HastaFecha(idVisa))
        Assert.Equal(1, Filas(cupones.getMovimientosTarjetaCredito_x_idTarjetaCredito_DesdeFecha_DataSet(idVisa, "2026-07-01")).Count)
        Ejecutar("DELETE FROM movimientos_tarjeta_credito_en_pagos WHERE fk_id_pago = 7001")

        ' Settlement: the coupons credited to a bank account, by deposit date.
        Dim idCuenta As Long = NuevaCuenta("TC-1", NuevoBanco("Banco Tarjetas F"))
        For Each idCupon In {id1, id2}
            Dim acb As New clsMovimiento_Tarjeta_Credito_a_Cuenta_Bancaria
            acb.nuevoMovimiento_Tarjeta_Credito_a_Cuenta_Bancaria()
            acb.setfk_id_cuenta_bancaria(idCuenta)
            acb.setfk_id_movimiento_tarjeta_credito(idCupon)
            Assert.True(acb.guardarMovimiento_Tarjeta_Credito_a_Cuenta_Bancaria())
        Next
        Assert.True(cupon.actualizarEstado_MovimientoTarjetaCredito_a_DEPOSITADO(id1, "2026-08-10"))
        Assert.True(cupon.actualizarEstado_MovimientoTarjetaCredito_a_DEPOSITADO(id2, "2026-08-12"))
        Assert.Equal("Depositado", Valor("SELECT estado_movimiento_tarjeta_credito AS valor FROM movimientos_tarjeta_credito WHERE id_movimiento_tarjeta_credito = @p0", id1))
        Assert.Equal(120.0, cupones.traerImporteCuponesDepositados_x_idCuentaBancaria_HastaFecha(idCuenta, "2026-08-11"))
        Assert.True(New clsMovimiento_Tarjeta_Credito_a_Cuenta_Bancaria().existeMovTarjCred_en_Cuenta_Bancaria(idCuenta))
        Assert.True(New clsMovimiento_Tarjeta_Credito_a_Cuenta_Bancaria().eliminarMovTarjCred_a_Cuenta_Bancaria(id2))
        Assert.Equal(120.0, cupones.traerImporteCuponesDepositados_x_idCuentaBancaria_HastaFecha(idCuenta, "2026-08-20"))
        Assert.True(cupon.actualizarEstado_MovimientoTarjetaCredito_a_LISTO(id2))
        Assert.True(cupon.eliminarMovimiento_Tarjeta_Credito(id2))
        Assert.False(New clsMovimiento_Tarjeta_Credito().esMovimiento_en_Tarjeta_Credito_Anulado(id1))
    End Sub

    <Fact>
    Public Sub TarjetasPropias_PagosEnMovimientosDeFondos()
        Dim propia As New clsTarjeta_Credito_Propia
        propia.nuevaTarjeta_Credito_Propia()
        propia.setdes_tarjeta_credito_propia("Corporativa F")
        propia.setfk_id_plan_de_cuenta(PLAN)
        propia.setes_activa("True")
        propia.setobs_tarjeta_credito_propia("")
        propia.setfec_venc_tarjeta_credito_propia("2028-12-31")
        Assert.True(propia.guardarTarjeta_Credito_Propia())
        Dim idPropia As Long = Ultimo("tarjetas_creditos_propias", "id_tarjeta_credito_propia")
        Assert.True(New clsTarjeta_Credito_Propia().esTarjeta_Credito_PropiaRepetida("Corporativa F"))
        Assert.False(New clsTarjeta_Credito_Propia().esTarjeta_Credito_PropiaRepetidaActualizar("Corporativa F", idPropia))
        Dim lista = Filas(New clsTarjetas_Creditos_Propias().getTarjetas_Creditos_Propios_DataSet("True"))
        Assert.Equal("11102 Banco F", lista(0)("Cuenta Contable"))

        Dim idCaja As Long = NuevaCaja("Caja Tarjeta Propia F")
        Dim idTipo As Long = NuevoTipoMovimiento("Gasto con tarjeta F", False)
        For Each datos In {New String() {"2026-09-01", "55"}, New String() {"2026-09-15", "45"}}
            Dim idMf As Long = NuevoMovimientoFondo(idCaja, idTipo, False, datos(0))
            Dim pago As New clsTarjeta_Credito_Propia_en_Movimiento_Fondo
            pago.nuevoTarjeta_Credito_Propia_en_Movimiento_Fondo()
            pago.setfk_id_tarjeta_credito_propia(idPropia)
            pago.setfk_id_movimiento_fondo(idMf)
            pago.setfk_id_caja(idCaja)
            pago.setcbte_tarjeta_credito_propia_en_movimiento_fondo("CB-" & datos(1))
            pago.setobs_tarjeta_credito_propia_en_movimiento_fondo("")
            pago.setimp_tarjeta_credito_propia_en_movimiento_fondo(datos(1))
            Assert.True(pago.guardarTarjeta_Credito_Propia_en_Movimiento_Fondo())
        Next
        ' The totals join the own cards table.
        Dim pagos As New clsTarjetas_Creditos_Propias_en_Movimiento_Fondos
        Assert.Equal(100.0, pagos.traerImporte_Tarjetas_Creditos_Propias_en_Movimiento_Fondos("False", "", "", idCaja))
        Assert.Equal(55.0, pagos.traerImporte_Tarjetas_Creditos_Propias_en_Movimiento_Fondos("", "2026-09-01", "2026-09-10", idCaja))
        Assert.Equal(55.0, pagos.traerImporte_Tarjetas_Creditos_Propias_en_Movimiento_Fondos_FechaHasta("2026-09-15", idCaja))
        Dim listado = Filas(pagos.getTarjetas_Creditos_Propias_en_Movimiento_Fondos_Dataset("2026-09-10", "2026-09-30", idCaja))
        Assert.Equal(1, listado.Count)
        Assert.Equal("Corporativa F CB-45", listado(0)("Detalle"))
        Assert.Equal(2, Filas(pagos.getTarjetas_Creditos_Propias_en_Movimiento_Fondos_Dataset(FiltroIDCaja:=idCaja)).Count)
    End Sub

    ' ---------------------------------------------------------------- 4. Cash boxes

    <Fact>
    Public Sub Cajas_MovimientosYTransferenciasDeEfectivoYCheques()
        Dim idPrincipal As Long = NuevaCaja("Caja Principal F")
        Dim idChica As Long = NuevaCaja("Caja Chica F")
        Dim caja As New clsCaja
        Assert.True(caja.esCajaRepetida("Caja Principal F"))
        Assert.False(caja.esCajaRepetidaActualizar("Caja Principal F", idPrincipal))
        caja.setdes_caja("Caja Chica Privada F")
        caja.setes_publica("False")
        caja.sethabilitada("True")
        caja.actualizarCaja(idChica)
        caja.getCaja(idChica)
        Assert.Equal("Caja Chica Privada F", caja.getdes_caja())
        Assert.False(CBool(caja.getes_publica()))
        Dim publicas = Filas(New clsCajas().getCajas_DataSet("S"))
        Assert.Contains(publicas.Cast(Of DataRow)(), Function(r) CLng(r("ID")) = idPrincipal)
        Assert.DoesNotContain(publicas.Cast(Of DataRow)(), Function(r) CLng(r("ID")) = idChica)
        Assert.Equal(1, Filas(New clsCajas().getCajas_SinIncluirA_DataSet(idPrincipal)).Cast(Of DataRow)().Count(Function(r) CLng(r("ID")) = idChica))

        ' Cash movements: amount times the peso equivalent, by box and date range.
        For Each datos In {New String() {"500", "1", "2026-10-01", "False"}, New String() {"20", "1000", "2026-10-02", "False"}, New String() {"70", "1", "2026-10-02", "True"}}
            Dim mc As New clsMovimiento_Caja
            mc.nuevoMovimiento_Caja()
            mc.setdes_movimiento_caja("Movimiento caja F")
            mc.setobs_movimiento_caja("")
            mc.setfec_movimiento_caja(datos(2))
            mc.setimp_movimiento_caja(datos(0))
            mc.setimp_equivalente_peso(datos(1))
            mc.setfk_id_moneda(MONEDA)
            mc.setes_ctacte(datos(3))
            mc.setfk_id_operario(OPERARIO)
            mc.setfk_id_caja(idPrincipal)
            Assert.True(mc.guardarMovimiento_Caja())
        Next
        Dim movimientos As New clsMovimientos_Caja
        Assert.Equal(20500.0, movimientos.traerImporteMovimientos_Caja("False", "2026-10-01 00:00:00", "2026-10-02 23:59:59", idPrincipal))
        Assert.Equal(20570.0, movimientos.traerImporteMovimientos_Caja("", "2026-10-01 00:00:00", "2026-10-02 23:59:59", idPrincipal))
        Assert.Equal(500.0, movimientos.traerImporteMovimientos_Caja("False", "2026-10-01 00:00:00", "2026-10-01 23:59:59", idPrincipal))
        Assert.Equal(0.0, movimientos.traerImporteMovimientos_Caja("", "2026-10-01 00:00:00", "2026-10-02 23:59:59", idChica))
        Dim porMoneda = Filas(movimientos.getMovimientosCaja_x_Moneda_Dataset("False", "2026-10-01", "2026-10-02", CStr(idPrincipal)))
        Assert.Equal(1, porMoneda.Count)
        Assert.Equal(520.0, CDbl(porMoneda(0)("Importe")))
        Assert.Equal(20500.0, CDbl(porMoneda(0)("Pesos")))
        Dim idMc As Long = Ultimo("movimientos_caja", "id_movimiento_caja")
        Dim mov As New clsMovimiento_Caja
        mov.getMovimiento_Caja(idMc)
        Assert.Equal("Peso F", mov.getdes_moneda())
        Assert.Equal("Caja Principal F", mov.getdes_caja())
        Assert.True(mov.eliminarMovimiento_Caja(idMc))
        Assert.Equal(20500.0, movimientos.traerImporteMovimientos_Caja("", "2026-10-01 00:00:00", "2026-10-02 23:59:59", idPrincipal))

        ' Cash transferred from the main box to the small one.
        Dim te As New clsCaja_Transferencia_Efectivo
        te.nuevoCajaTransferenciaEfectivo()
        te.setfec_caja_transferencia_efectivo("2026-10-03")
        te.setimp_caja_transferencia_efectivo("150")
        te.setobs_caja_transferencia_efectivo("cambio")
        te.setes_ctacte("False")
        te.setfk_id_operario(OPERARIO)
        te.setfk_id_caja_origen(idPrincipal)
        te.setfk_id_caja_destino(idChica)
        te.setimp_equivalente_peso("1")
        te.setfk_id_moneda(MONEDA)
        Assert.True(te.guardarCajaTransferenciaEfectivo())
        Dim transferencias As New clsCajas_Transferencias_Efectivo
        Assert.Equal(150.0, transferencias.traerImporteCajas_Transferencias_Efectivo("False", "2026-10-03 00:00:00", "2026-10-03 23:59:59"))
        ' Up to a day: transfers before 00:00 of that day, from the transfers table.
        Assert.Equal(150.0, transferencias.traerImporteCajas_Transferencias_Efectivo_HastaFecha("False", "2026-10-04"))
        Assert.Equal(0.0, transferencias.traerImporteCajas_Transferencias_Efectivo_HastaFecha("False", "2026-10-03"))
        Dim haciaChica = Filas(transferencias.getCajas_Transferencias_Efectivo_x_Moneda_Dataset("False", "2026-10-01", "2026-10-31", idChica, idPrincipal))
        Assert.Equal(150.0, CDbl(haciaChica(0)("Pesos")))
        te.getCajaTransferenciaEfectivo(Ultimo("cajas_transferencias_efectivo", "id_caja_transferencia_efectivo"))
        Assert.Equal("Caja Principal F", te.getdes_caja_origen())
        Assert.Equal("Caja Chica Privada F", te.getdes_caja_destino())

        ' A cheque moved between the boxes, and one cashed through a cash movement.
        Dim idBanco As Long = NuevoBanco("Banco Cajas F")
        Dim idCheque As Long = NuevoCheque("777", idBanco, "90", "2026-11-01")
        Dim tc As New clsCaja_Transferencia_Cheque
        tc.nuevoCajaTransferenciaCheque()
        tc.setfec_caja_transferencia_cheque("2026-10-05")
        tc.setobs_caja_transferencia_cheque("")
        tc.setfk_id_operario(OPERARIO)
        tc.setfk_id_caja_origen(idPrincipal)
        tc.setfk_id_caja_destino(idChica)
        tc.setfk_id_cheque(idCheque)
        Assert.True(tc.guardarCajaTransferenciaCheque())
        Dim chequesTransferidos As New clsCajas_Transferencias_Cheques
        Assert.Equal(90.0, chequesTransferidos.traerImporteCajas_Transferencias_Cheques_HastaFecha("2026-10-06", idChica))
        Assert.Equal(0.0, chequesTransferidos.traerImporteCajas_Transferencias_Cheques_HastaFecha("2026-10-06", idPrincipal))
        Assert.Equal(1, Filas(chequesTransferidos.getCajas_Transferencias_Cheques_DataSet("2026-10-01", "2026-10-31", idChica)).Count)

        Dim mcCheque As New clsMovimiento_Caja
        mcCheque.nuevoMovimiento_Caja()
        mcCheque.setdes_movimiento_caja("Cobro de cheque")
        mcCheque.setobs_movimiento_caja("")
        mcCheque.setfec_movimiento_caja("2026-10-06")
        mcCheque.setimp_movimiento_caja("90")
        mcCheque.setimp_equivalente_peso("1")
        mcCheque.setfk_id_moneda(MONEDA)
        mcCheque.setes_ctacte("False")
        mcCheque.setfk_id_operario(OPERARIO)
        mcCheque.setfk_id_caja(idChica)
        Assert.True(mcCheque.guardarMovimiento_Caja())
        Dim idMovCaja As Long = Ultimo("movimientos_caja", "id_movimiento_caja")
        Dim cmc As New clsCheque_en_Movimiento_Caja
        cmc.nuevoCheque_en_MovimientoCaja()
        cmc.setfk_id_movimiento_caja(idMovCaja)
        cmc.setfk_id_cheque(idCheque)
        Assert.True(cmc.guardarCheque_en_MovimientoCaja())
        Assert.True(New clsCheque().actualizarEstado_de_Cheque_a_Cobrado(idCheque))
        Assert.True(New clsCheque_en_Movimiento_Caja().existeCheque_en_MovimientoCaja(idMovCaja))
        Assert.True(New clsCheque_en_Movimiento_Caja().getCheque_en_MovimientoCaja_x_idCheque(idCheque))
        Assert.Equal("Cobrado", New clsCheque().getestado_cheque(idCheque))
        Assert.Equal(1, Filas(New clsCheques_en_Movimientos_Caja().getCheques_en_MovimientosCaja_Dataset()).Count)
    End Sub

    ' ---------------------------------------------------------------- 5. Fund movements

    <Fact>
    Public Sub MovimientosDeFondos_CategoriasTiposMediosYTotalesPorGrupo()
        Dim cat As New clsMovimiento_Fondo_Categoria
        cat.nuevoMovimientoFondoCategoria()
        cat.setdes_movimiento_fondo_categoria("Ventas varias F")
        cat.setdes_grupo_estado_resultado("Ingresos F")
        cat.setorden_grupo_estado_resultado("2")
        Assert.True(cat.guardarMovimientoFondoCategoria())
        Dim idCat As Long = Ultimo("movimientos_fondos_categorias", "id_movimiento_fondo_categoria")
        Assert.True(New clsMovimiento_Fondo_Categoria().esMovimientoFondoCategoriaRepetida("Ventas varias F"))
        Assert.False(New clsMovimiento_Fondo_Categoria().esMovimientoFondoCategoriaRepetidaActualizar("Ventas varias F", idCat))

        ' A type with ledger account 0 is stored without account.
        Dim tipo As New clsMovimiento_Fondo_Tipo
        tipo.nuevoMovimientoFondoTipo()
        tipo.setdes_movimiento_fondo_tipo("Cobro varios F")
        tipo.setobs_movimiento_fondo_tipo("sin cuenta")
        tipo.setfk_id_movimiento_fondo_categoria(idCat)
        tipo.setfk_id_plan_de_cuenta("0")
        tipo.setgenera_asiento("False")
        tipo.setes_ingreso("True")
        tipo.setes_egreso("False")
        Assert.True(tipo.guardarMovimientoFondoTipo())
        Dim idTipo As Long = Ultimo("movimientos_fondos_tipos", "id_movimiento_fondo_tipo")
        Assert.Equal("", Valor("SELECT fk_id_plan_de_cuenta AS valor FROM movimientos_fondos_tipos WHERE id_movimiento_fondo_tipo = @p0", idTipo))
        tipo.setfk_id_plan_de_cuenta(PLAN)
        Assert.True(tipo.actualizarMovimientoFondoTipo(idTipo))
        tipo.getMovimientoFondoTipo(idTipo)
        Assert.Equal(PLAN, tipo.getfk_id_plan_de_cuenta())
        Assert.Equal("Ventas varias F", tipo.getdes_movimiento_fondo_categoria())
        Assert.True(New clsMovimiento_Fondo_Tipo().existeCategoria_en_MovimientoFondoTipo(idCat))
        Assert.Equal(1, Filas(New clsMovimientos_Fondos_Tipos().getMovimientosFondosTipos_DataSet("cobro varios")).Count)

        ' An income movement paid in cash (in dollars) and by another means, and an expense one.
        Dim idCaja As Long = NuevaCaja("Caja Fondos F")
        Dim idMf As Long = NuevoMovimientoFondo(idCaja, idTipo, True, "2026-11-03", "Cobro alquiler F")
        Dim mf As New clsMovimiento_Fondo
        mf.getMovimientoFondo(idMf)
        Assert.Equal("Cobro alquiler F", mf.getdes_movimiento_fondo())
        Assert.Equal("Cobro varios F", mf.getdes_movimiento_fondo_tipo())
        Assert.Equal("Caja Fondos F", mf.getdes_caja())
        Assert.Equal("Operario F", mf.getdes_operario())
        Assert.True(mf.existeMovimientoFondo_EsCtaCteFalse(idMf))
        Dim efectivo As New clsEfectivo_Medio_De_Pago
        efectivo.nuevoEfectivo_Medio_de_Pago()
        efectivo.setimp_efectivo_medio_de_pago("10")
        efectivo.setimp_equivalente_peso("1000")
        efectivo.setfk_id_moneda(MONEDA)
        efectivo.setfk_id_caja(idCaja)
        efectivo.setes_ctacte("False")
        efectivo.setfecha("2026-11-03")
        Assert.True(efectivo.guardarEfectivo_Medio_de_Pago())
        Dim empmf As New clsEfectivo_Medio_De_Pago_en_Movimiento_Fondo
        empmf.nuevoEfectivo_Medio_de_Pago_en_Movimiento_Fondo()
        empmf.setfk_id_movimiento_fondo(idMf)
        empmf.setfk_id_caja(idCaja)
        empmf.setfk_id_efectivo_medio_de_pago(Ultimo("efectivo_medio_de_pago", "id_efectivo_medio_de_pago"))
        Assert.True(empmf.guardarEfectivo_Medio_de_Pago_en_Movimiento_Fondo())
        Dim otro As New clsOtro_Medio_De_Pago
        otro.nuevoOtro_Medio_de_Pago()
        otro.setdes_otro_medio_de_pago("Vale F")
        otro.setimp_otro_medio_de_pago("500")
        Assert.True(otro.guardarOtro_Medio_de_Pago())
        Dim ompmf As New clsOtro_Medio_De_Pago_en_Movimiento_Fondo
        ompmf.nuevoOtro_Medio_de_Pago_en_MovimientoFondo()
        ompmf.setfk_id_movimiento_fondo(idMf)
        ompmf.setfk_id_caja(idCaja)
        ompmf.setfk_id_otro_medio_de_pago(Ultimo("otro_medio_de_pago", "id_otro_medio_de_pago"))
        Assert.True(ompmf.guardarOtro_Medio_de_Pago_en_MovimientoFondo())
        Dim idEgreso As Long = NuevoMovimientoFondo(idCaja, NuevoTipoMovimiento("Pago luz F", False, "Gastos F"), False, "2026-11-04", "Pago luz F")
        Dim otroEgreso As New clsOtro_Medio_De_Pago
        otroEgreso.nuevoOtro_Medio_de_Pago()
        otroEgreso.setdes_otro_medio_de_pago("Débito F")
        otroEgreso.setimp_otro_medio_de_pago("300")
        Assert.True(otroEgreso.guardarOtro_Medio_de_Pago())
        ompmf.nuevoOtro_Medio_de_Pago_en_MovimientoFondo()
        ompmf.setfk_id_movimiento_fondo(idEgreso)
        ompmf.setfk_id_caja(idCaja)
        ompmf.setfk_id_otro_medio_de_pago(Ultimo("otro_medio_de_pago", "id_otro_medio_de_pago"))
        Assert.True(ompmf.guardarOtro_Medio_de_Pago_en_MovimientoFondo())

        Assert.Equal(10.0, New clsEfectivos_Medio_De_Pago_en_Movimientos_Fondos().traerImporte_Efectivo_enMovimientosFondos("Ingreso", "2026-11-01 00:00:00", "2026-11-30 23:59:59", idCaja))
        Assert.Equal(0.0, New clsEfectivos_Medio_De_Pago_en_Movimientos_Fondos().traerImporte_Efectivo_enMovimientosFondos("Egreso", "", "", idCaja))
        Dim otros As New clsOtros_Medio_De_Pago_en_Movimientos_Fondos
        Assert.Equal(800.0, otros.traerImporte_Otro_Medio_de_Pago_en_MovimientosFondos("False", "", "", idCaja))
        Assert.Equal(300.0, otros.traerImporte_Otro_Medio_de_Pago_en_MovimientosFondos("False", "", "", idCaja, "Egreso"))
        Assert.Equal(1, Filas(otros.getOtro_Medio_de_Pago_en_MovimientosFondos_x_idMovimientoFondo_Dataset(idMf)).Count)
        ' The monthly amount adds every means: 10 dollars at 1000 plus 500.
        Dim fondos As New clsMovimientos_Fondos
        Assert.Equal(10500.0, fondos.getImporte_MovimientosFondosPorMes("False", 11, 2026, "Ingreso"))
        Assert.Equal(300.0, fondos.getImporte_MovimientosFondosPorMes("", 11, 2026, "Egreso"))
        ' Totals by result group, excluding one group.
        Dim grupos = Filas(fondos.getMovimientosFondos_EntreFecha_Dataset("2026-11-01", "2026-11-30", "", "", "Gastos F", ""))
        Assert.Equal(1, grupos.Count)
        Assert.Equal("Ingresos F", grupos(0)("Grupo"))
        Assert.Equal(10500.0, CDbl(grupos(0)("Total")))
        Assert.Equal(300.0, CDbl(Filas(fondos.getMovimientosFondos_EntreFecha_Dataset("2026-11-01", "2026-11-30", "Egreso", "Gastos F", "", ""))(0)("Total")))

        ' Update keeps the cash box and flags, and a type in use is reported.
        mf.setfec_movimiento_fondo("2026-11-05")
        mf.setdes_movimiento_fondo("Cobro alquiler nov F")
        Assert.True(mf.actualizarMovimientoFondo(idMf))
        mf.getMovimientoFondo(idMf)
        Assert.Equal("Cobro alquiler nov F", mf.getdes_movimiento_fondo())
        Dim enUso As New clsMovimiento_Fondo
        Assert.True(enUso.existeTipo_en_MovimientoFondo(idTipo))
        Assert.Equal("El Tipo de Movimiento está relacionado a algun Movimiento !!", enUso.getMensajedeError())
        Assert.True(New clsOtro_Medio_De_Pago_en_Movimiento_Fondo().eliminarOtro_Medio_de_Pago_en_MovimientoFondo_x_idMovimientoFondo(idEgreso))
        Assert.True(New clsOtros_Medio_De_Pago().eliminarOtros_Medio_de_Pago_sin_enlazar())
        Assert.Equal("0", Valor("SELECT COUNT(*) AS valor FROM otro_medio_de_pago WHERE des_otro_medio_de_pago = 'Débito F'"))
        Assert.True(mf.eliminarMovimiento_Fondo(idEgreso))
    End Sub

    ' ---------------------------------------------------------------- 6. Expenses and daily position

    <Fact>
    Public Sub Gastos_RubrosTotalesPorPeriodoYSituacionDiaria()
        Dim rubro As New clsGasto_Rubro
        rubro.nuevaGastoRubro()
        rubro.setdes_gasto_rubro("Limpieza F")
        rubro.guardarGastoRubro()
        Dim idLimpieza As Long = Ultimo("gastos_rubros", "id_gasto_rubro")
        rubro.setdes_gasto_rubro("Papelería F")
        rubro.guardarGastoRubro()
        Dim idPapeleria As Long = Ultimo("gastos_rubros", "id_gasto_rubro")
        Assert.True(New clsGasto_Rubro().esGastoRubro_Repetido("Limpieza F"))
        Assert.False(New clsGasto_Rubro().esGastoRubro_RepetidoActualizar("Limpieza F", idLimpieza))
        Assert.True(New clsGasto_Rubro().esGastoRubro_RepetidoActualizar("Limpieza F", idPapeleria))

        Dim idCaja As Long = NuevaCaja("Caja Gastos F")
        For Each datos In {New String() {"2026-12-01", "30", "1", idLimpieza.ToString()}, New String() {"2026-12-15", "5", "100", idPapeleria.ToString()}, New String() {"2027-01-10", "20", "1", idLimpieza.ToString()}}
            Dim g As New clsGasto
            g.nuevoGasto()
            g.setfec_gasto(datos(0))
            g.setdes_gasto("Gasto F " & datos(0))
            g.setobs_gasto("")
            g.setimp_gasto(datos(1))
            g.setimp_equivalente_peso(datos(2))
            g.setfk_id_moneda(MONEDA)
            g.setfk_id_caja(idCaja)
            g.setfk_id_operario(OPERARIO)
            g.setfk_id_gasto_rubro(datos(3))
            Assert.True(g.guardarGasto())
        Next
        Dim idUltimo As Long = Ultimo("gastos", "id_gasto")
        Dim gasto As New clsGasto
        gasto.getGasto(idUltimo)
        Assert.Equal("Limpieza F", gasto.getdes_gasto_rubro())
        Assert.Equal(20.0, gasto.getimp_gasto())
        Assert.True(New clsGasto().existeRubro_en_Gasto(idLimpieza))

        Dim gastos As New clsGastos
        Assert.Equal("2", gastos.getCantidadGastosPorPeriodo(12, 2026, 12, 2026))
        Assert.Equal("3", gastos.getCantidadGastosPorPeriodo(11, 2026, 1, 2027))
        Assert.Equal("530", gastos.getImporteGastosPorPeriodo(12, 2026, 12, 2026))
        Dim top = Filas(gastos.getTopGastosPorRubro_Dataset(New Date(2026, 12, 1), New Date(2027, 1, 31), 1))
        Assert.Equal(1, top.Count)
        Assert.Equal("Papelería F", top(0)("Rubro"))
        Assert.Equal(2, Filas(gastos.getGastos_DataSet("2026-12-01", "2026-12-31", idCaja)).Count)
        Dim porMoneda = Filas(gastos.getGastos_x_Moneda_Dataset("2026-12-01", "2027-01-31", idCaja))
        Assert.Equal(550.0, CDbl(porMoneda(0)("Pesos")))

        gasto.setimp_gasto("25")
        Assert.True(gasto.actualizarGasto(idUltimo))
        Assert.Equal("555", gastos.getImporteGastosPorPeriodo(12, 2026, 1, 2027))
        Assert.True(gasto.eliminarGasto(idUltimo))
        Assert.Equal("2", gastos.getCantidadGastosPorPeriodo(1, 2026, 12, 2027))

        ' The daily position: one snapshot a day, found by its date.
        Dim vsd As New clsValor_Situacion_Diaria
        vsd.nuevoVSD()
        vsd.setfec_valor_situacion_diaria("2026-12-31")
        vsd.setdolar("1000")
        vsd.setdisponibilidad_pesos("5000")
        vsd.setdisponibilidad_cheques("800")
        vsd.setdisponibilidad_banco("1200")
        vsd.setdisponibilidad_dolares("10")
        vsd.setdisponibilidad("17000")
        vsd.setcreditos("300")
        vsd.setcreditos_clientes("250")
        vsd.setstock("9000")
        vsd.setcheques_emitidos("400")
        vsd.setdeudas_proveedores("700")
        vsd.setsituacion("25200")
        Assert.True(vsd.guardarVSD())
        Assert.True(New clsValor_Situacion_Diaria().existeVSD(New Date(2026, 12, 31)))
        Assert.False(New clsValor_Situacion_Diaria().existeVSD(New Date(2026, 12, 30)))
        Dim idVsd As Long = Ultimo("valores_situacion_diaria", "id_valor_situacion_diaria")
        Dim leido As New clsValor_Situacion_Diaria
        leido.getVSD(idVsd)
        Assert.Equal(25200.0, CDbl(leido.getsituacion()))
        Assert.Equal(700.0, CDbl(leido.getdeudas_proveedores()))
        Assert.True(leido.eliminarVSD(idVsd))
        Assert.False(New clsValor_Situacion_Diaria().existeVSD(New Date(2026, 12, 31)))
    End Sub

End Class
