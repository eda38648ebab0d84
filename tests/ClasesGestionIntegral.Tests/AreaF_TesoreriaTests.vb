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

End Class
