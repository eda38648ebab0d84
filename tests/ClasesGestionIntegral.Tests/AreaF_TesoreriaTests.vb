''' <summary>
''' Area F, treasury: banks and bank accounts, cheques, credit cards, cash boxes, fund movements,
''' expenses and the daily position, through the library as its callers use it. Each test adds
''' the operator, ledger account, currency and client it needs under ids of its own (7001), and
''' Dispose removes them and every row the test added.
''' </summary>
Public Class AreaF_TesoreriaTests
    Implements IDisposable

    ''' <summary>
    ''' Highest serial id of each table, taken before the test adds anything. Dispose deletes every
    ''' row above it, so rows the library inserts under new ids are removed without the test
    ''' tracking each one.
    ''' </summary>
    Private ReadOnly maximos As New Dictionary(Of String, Long)
    ''' <summary>
    ''' These ids are passed as text to the library's fk setters. Each one matches a row the
    ''' constructor inserts with id 7001, so every foreign key set from them points at a row that
    ''' exists for the whole test.
    ''' </summary>
    Private Const OPERARIO As String = "7001"
    Private Const PLAN As String = "7001"
    Private Const MONEDA As String = "7001"

    ''' <summary>
    ''' xUnit builds a new instance for each test and calls Dispose after it, so the maxima are
    ''' taken and the fixed rows added once per test.
    ''' </summary>
    Public Sub New()
        ' Every table with a serial id, and its highest id before the test.
        For Each t In Valor("SELECT string_agg(table_name, ',') AS valor FROM information_schema.columns WHERE table_schema = 'public' AND column_default LIKE 'nextval%'").Split(","c)
            ' Runs before the fixed 7001 rows go in. Every table whose column default calls
            ' nextval is listed, and its current highest id is recorded. string_agg returns one
            ' comma-joined text, and Split turns it back into names. A table with two such columns
            ' would appear twice, but the indexer assignment overwrites the entry instead of
            ' throwing.
            maximos(t) = Ultimo(t)
        Next
        ' Inserted with explicit ids after the maxima are recorded. Helpers and tests refer to
        ' them through OPERARIO, PLAN and MONEDA, and to the client directly as 7001.
        Ejecutar("INSERT INTO operarios (id_operario, des_operario) VALUES (7001, 'Operario F')")
        Ejecutar("INSERT INTO planes_de_cuentas (id_plan_de_cuenta, cod_plan_de_cuenta, des_plan_de_cuenta) VALUES (7001, 11102, 'Banco F')")
        Ejecutar("INSERT INTO monedas (id_moneda, des_moneda) VALUES (7001, 'Peso F')")
        Ejecutar("INSERT INTO clientes (id_cliente, raz_soc_cliente) VALUES (7001, 'Cliente F')")
    End Sub

    ''' <summary>
    ''' Removes the serially numbered rows first and the four fixed rows last. Boxes, movements and
    ''' accounts carry fk_id_operario, fk_id_moneda and fk_id_plan_de_cuenta values that point at
    ''' the fixed rows.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each t In maximos.Keys
            ' Table and column names are joined into the text, because identifiers cannot be bound
            ' as parameters; only the recorded maximum goes in as @p0. Example: if
            ' maximos("bancos") is 12, banks 13 and up are deleted.
            Ejecutar("DELETE FROM " & t & " WHERE " & Pk(t) & " > @p0", maximos(t))
        Next
        ' The fixed rows are removed by their explicit id. If one of these tables is serial and
        ' 7001 was above its recorded maximum, the loop above has already deleted the row and this
        ' statement affects nothing.
        Ejecutar("DELETE FROM operarios WHERE id_operario = 7001")
        Ejecutar("DELETE FROM planes_de_cuentas WHERE id_plan_de_cuenta = 7001")
        Ejecutar("DELETE FROM monedas WHERE id_moneda = 7001")
        Ejecutar("DELETE FROM clientes WHERE id_cliente = 7001")
    End Sub

    Private Function Pk(tabla As String) As String
        ' Finds the column whose default calls nextval, which is the serial id. Every id the
        ' helpers return is read through it.
        Return Valor("SELECT column_name AS valor FROM information_schema.columns WHERE table_name = @p0 AND column_default LIKE 'nextval%'", tabla)
    End Function

    ''' <summary>The highest id of the table, 0 when it is empty.</summary>
    Private Function Ultimo(tabla As String) As Long
        ' The leading "0" turns a result with no digits into "0". A real maximum keeps its value:
        ' "0" & "42" gives "042", which CLng reads as 42.
        Return CLng("0" & Valor("SELECT MAX(" & Pk(tabla) & ") AS valor FROM " & tabla))
    End Function

    Private Function Filas(ds As DataSet) As DataRowCollection
        ' The library's listing methods hand back a DataSet whose rows sit in the table
        ' "TablaMultiple". Every listing assertion here reads them through this method.
        Return ds.Tables("TablaMultiple").Rows
    End Function

    ''' <summary>
    ''' Saves through the library and takes the table's highest id as the new row's id. This, like
    ''' every Nuevo helper below, holds only while nothing else inserts into that table between the
    ''' save and the read.
    ''' </summary>
    Private Function NuevoBanco(nombre As String) As Long
        Dim b As New clsBanco
        b.setdes_banco(nombre)
        b.guardarBanco()
        Return Ultimo("bancos")
    End Function

    Private Function NuevaCuenta(nro As String, idBanco As Long) As Long
        ' The With New instance lives only for this block. Both ledger account fields use the
        ' fixed account. The opening date 2026-01-02 is the one the bank account listing test
        ' filters on.
        With New clsCuenta_Bancaria
            .setnro_cuenta_bancaria(nro) : .setfk_id_banco(idBanco) : .setes_activa("True") : .settipo_cuenta_bancaria("CC")
            .setfk_id_plan_de_cuenta(PLAN) : .setfk_id_plan_de_cuenta_plazo_fijo(PLAN) : .setfec_cuenta_bancaria("2026-01-02")
            .guardarCuenta_Bancaria()
        End With
        Return Ultimo("cuentas_bancarias")
    End Function

    ''' <summary>
    ''' publica defaults to "True". The cash box test passes "False" to keep a box out of the public
    ''' listing.
    ''' </summary>
    Private Function NuevaCaja(nombre As String, Optional publica As String = "True") As Long
        With New clsCaja
            .setdes_caja(nombre) : .setes_publica(publica) : .sethabilitada("True")
            .guardarCaja()
        End With
        Return Ultimo("cajas")
    End Function

    ''' <summary>
    ''' Writes two rows. The category is saved first because the type takes its category as the
    ''' newest id in movimientos_fondos_categorias. The category's description is "Categoría " plus
    ''' descripcion, which the fund movement test checks for duplicates. A plan of "0" stores the
    ''' type without a ledger account.
    ''' </summary>
    Private Function NuevoTipoMovimiento(descripcion As String, ingreso As Boolean, Optional grupo As String = "Grupo F", Optional plan As String = PLAN) As Long
        With New clsMovimiento_Fondo_Categoria
            .setdes_movimiento_fondo_categoria("Categoría " & descripcion) : .setdes_grupo_estado_resultado(grupo)
            .setorden_grupo_estado_resultado("1")
            Assert.True(.guardarMovimientoFondoCategoria())
        End With
        With New clsMovimiento_Fondo_Tipo
            .setdes_movimiento_fondo_tipo(descripcion) : .setobs_movimiento_fondo_tipo("") : .setfk_id_plan_de_cuenta(plan)
            .setfk_id_movimiento_fondo_categoria(Ultimo("movimientos_fondos_categorias")) : .setgenera_asiento("False")
            ' Boolean.ToString gives "True" or "False", so the income and expense flags are always
            ' opposite.
            .setes_ingreso(ingreso.ToString()) : .setes_egreso((Not ingreso).ToString())
            Assert.True(.guardarMovimientoFondoTipo())
        End With
        Return Ultimo("movimientos_fondos_tipos")
    End Function

    ''' <summary>
    ''' Stores the movement with es_ctacte "False", so totals called with "False" as their first
    ''' argument include it.
    ''' </summary>
    Private Function NuevoMovimientoFondo(idCaja As Long, idTipo As Long, ingreso As Boolean, fecha As String, Optional descripcion As String = "Movimiento F") As Long
        With New clsMovimiento_Fondo
            .setfec_movimiento_fondo(fecha) : .setdes_movimiento_fondo(descripcion) : .setobs_movimiento_fondo("")
            .setes_ingreso(ingreso.ToString()) : .setes_egreso((Not ingreso).ToString()) : .setes_ctacte("False")
            .setfk_id_caja(idCaja) : .setfk_id_operario(OPERARIO) : .setfk_id_movimiento_fondo_tipo(idTipo)
            Assert.True(.guardarMovimientoFondo())
        End With
        Return Ultimo("movimientos_fondos")
    End Function

    ''' <summary>
    ''' A cheque saved here reads back with state "Activo", as the third-party cheque test shows.
    ''' </summary>
    Private Function NuevoCheque(nro As String, idBanco As Long, importe As String, vence As String) As Long
        With New clsCheque
            .setnro_cheque(nro) : .setfk_id_banco(idBanco) : .settipo_cheque("Común") : .setloc_cheque("Rosario")
            .setfec_ven_cheque(vence) : .setimp_cheque(importe)
            Assert.True(.guardarCheque())
        End With
        Return Ultimo("cheques")
    End Function

    ''' <summary>
    ''' importe is in the fixed currency and cambio is its peso equivalent. Peso totals multiply the
    ''' two, so "20" at "1000" adds 20000.
    ''' </summary>
    Private Function NuevoMovimientoCaja(idCaja As Long, importe As String, cambio As String, fecha As String, ctacte As String) As Long
        With New clsMovimiento_Caja
            .setdes_movimiento_caja("Movimiento caja F") : .setobs_movimiento_caja("") : .setfec_movimiento_caja(fecha)
            .setimp_movimiento_caja(importe) : .setimp_equivalente_peso(cambio) : .setfk_id_moneda(MONEDA)
            .setes_ctacte(ctacte) : .setfk_id_operario(OPERARIO) : .setfk_id_caja(idCaja)
            Assert.True(.guardarMovimiento_Caja())
        End With
        Return Ultimo("movimientos_caja")
    End Function

    ''' <summary>
    ''' Writes the means itself and then its link to a fund movement and a cash box. The id returned
    ''' is the means' id, not the link's. The link goes to another table, so
    ''' Ultimo("otro_medio_de_pago") gives the same value before and after it.
    ''' </summary>
    Private Function NuevoOtroMedio(idMf As Long, idCaja As Long, importe As String) As Long
        With New clsOtro_Medio_De_Pago
            .setdes_otro_medio_de_pago("Vale F " & importe) : .setimp_otro_medio_de_pago(importe)
            Assert.True(.guardarOtro_Medio_de_Pago())
        End With
        With New clsOtro_Medio_De_Pago_en_Movimiento_Fondo
            .setfk_id_movimiento_fondo(idMf) : .setfk_id_caja(idCaja) : .setfk_id_otro_medio_de_pago(Ultimo("otro_medio_de_pago"))
            Assert.True(.guardarOtro_Medio_de_Pago_en_MovimientoFondo())
        End With
        Return Ultimo("otro_medio_de_pago")
    End Function

    ' ---------------------------------------------------------------- 1. Banks and bank accounts

    <Fact>
    Public Sub BancoYCuentaBancaria_AltaModificacionConsultaListadoYBaja()
        Dim banco As New clsBanco
        ' An empty description is refused: the setter returns False and leaves the message on the
        ' instance.
        Assert.False(banco.setdes_banco(""))
        Assert.Equal("Debe ingresar una Descripción !!", banco.getMensajedeError())
        Dim idSur As Long = NuevoBanco("Banco Sur F")
        Dim idNorte As Long = NuevoBanco("Banco Norte F")
        Assert.True(New clsBanco().esBancoRepetido("Banco Sur F"))
        ' The update check leaves out the bank's own id, so a bank keeping its own name is not a
        ' duplicate.
        Assert.False(New clsBanco().esBancoRepetidoActualizar("Banco Sur F", idSur))
        ' The same name under another bank's id is reported as a duplicate.
        Assert.True(New clsBanco().esBancoRepetidoActualizar("Banco Sur F", idNorte))
        ' The instance that refused the empty name is reused: only the description is set before
        ' updating the Norte bank.
        banco.setdes_banco("Banco Norte Nuevo F")
        banco.actualizarBanco(idNorte)
        ' The lowercase filter finds "Banco Norte Nuevo F", so the test expects a case-insensitive
        ' partial match on the renamed bank.
        Assert.Equal(1, Filas(New clsBancos().getBancos_DataSet("norte nuevo")).Count)

        Dim idCuenta As Long = NuevaCuenta("123-4", idSur)
        Dim cuenta As New clsCuenta_Bancaria
        ' Loading the account also brings the description of its joined bank.
        cuenta.getCuenta_Bancaria(idCuenta)
        Assert.Equal("Banco Sur F", cuenta.getdes_banco())
        ' The same number is a duplicate only under the same bank.
        Assert.True(cuenta.esCuenta_BancariaRepetida("123-4", idSur))
        Assert.False(cuenta.esCuenta_BancariaRepetida("123-4", idNorte))
        Assert.False(cuenta.esCuenta_BancariaRepetidaActualizar("123-4", idSur, idCuenta))
        ' A bank with accounts reports the link.
        Dim conCuenta As New clsBanco
        ' The message stays on the instance that ran the check, so a fresh instance is used for
        ' the bank without accounts.
        Assert.True(conCuenta.existeCuenta_Bancaria_en_Banco(idSur))
        Assert.Equal("Existen cuentas bancarias asociadas a este banco !!", conCuenta.getMensajedeError())
        Assert.False(New clsBanco().existeCuenta_Bancaria_en_Banco(idNorte))

        ' The update keeps the fields loaded above and changes only the number and the bank.
        ' Reloading then shows the Norte bank under its new name.
        cuenta.setnro_cuenta_bancaria("999-9")
        cuenta.setfk_id_banco(idNorte)
        cuenta.actualizarCuenta_Bancaria(idCuenta)
        cuenta.getCuenta_Bancaria(idCuenta)
        Assert.Equal("Banco Norte Nuevo F", cuenta.getdes_banco())
        ' The listing filter also matches the opening date, a timestamp read as text.
        Dim porFecha = Filas(New clsCuentas_Bancarias().getCuentas_Bancarias_DataSet("2026-01-02"))
        Assert.Equal(1, porFecha.Count)
        ' Columns are read by their display headers, here "Número".
        Assert.Equal("999-9", porFecha(0)("Número"))

        ' The account goes first. A bank that still has accounts reports the link, as shown above.
        cuenta.eliminarCuenta_Bancaria(idCuenta)
        banco.eliminarBanco(idSur)
        ' After both deletes, no account with the new number remains.
        Assert.False(New clsCuenta_Bancaria().existeCuenta_Bancaria("999-9"))
    End Sub

    <Fact>
    Public Sub ChequesEnMovimientosDeFondos_EgresadosIngresadosAntesCuentanUnaVez()
        ' A cheque that came in through two movements before the range and left inside it counts once.
        Dim idCaja As Long = NuevaCaja("Caja Egresos F")
        ' The cheque is for 100 and falls due on 2026-06-30, outside every range queried below.
        Dim idCheque As Long = NuevoCheque("4401", NuevoBanco("Banco Egresos F"), "100", "2026-06-30")
        Dim idIngreso As Long = NuevoTipoMovimiento("Ingreso egresos F", True)
        ' Each element is an Object array of date, type id and income flag, so d(1) and d(2) are
        ' converted from Object at the call, which needs Option Strict Off. The loop makes two
        ' income movements on 05-02 and 05-03 and one expense on 05-10, all linking the same
        ' cheque to the same box.
        For Each d In {({"2026-05-02", idIngreso, True}), ({"2026-05-03", idIngreso, True}), ({"2026-05-10", NuevoTipoMovimiento("Egreso egresos F", False), False})}
            Dim idMf As Long = NuevoMovimientoFondo(idCaja, d(1), d(2), d(0))
            With New clsCheque_en_Movimento_Fondo
                .setfk_id_movimiento_fondo(idMf) : .setfk_id_caja(idCaja) : .setfk_id_cheque(idCheque)
                Assert.True(.guardarCheque_en_MovimientoFondo())
            End With
        Next
        ' The range is the single day 05-10 for this box and "Egreso". Three links of one 100
        ' cheque are expected to give 100, not 300.
        Assert.Equal(100.0, New clsCheques_en_Movimientos_Fondos().traerImporte_Cheques_en_Egresados_en_MovimientosFondos_IngresadosPorMF_EntreHasta("", "2026-05-10", "2026-05-10", idCaja, "Egreso"))

        ' The same cheque, cashed and deposited inside the range, also counts once in those totals.
        With New clsCheque_en_Movimiento_Caja
            ' A cash movement of 100 at rate 1 on 05-10, with current account "False".
            .setfk_id_movimiento_caja(NuevoMovimientoCaja(idCaja, "100", "1", "2026-05-10", "False")) : .setfk_id_cheque(idCheque)
            Assert.True(.guardarCheque_en_MovimientoCaja())
        End With
        Assert.Equal(100.0, New clsCheques_en_Movimientos_Caja().traerImporte_Cheques_Cobrados_IngresadosPorMF_EntreHasta("2026-05-10", "2026-05-10", idCaja))
        With New clsCheque_a_Cuenta_Bancaria
            .setfk_id_cuenta_bancaria(NuevaCuenta("E-44", NuevoBanco("Banco Depósitos F"))) : .setfk_id_cheque(idCheque)
            Assert.True(.guardarCheque_a_Cuenta_Bancaria())
        End With
        ' The state change carries the deposit date and an operation number. The deposited total
        ' then counts this cheque once for the box and day.
        Assert.True(New clsCheque().actualizarEstado_de_Cheque_a_Depositado(idCheque, "2026-05-10", "OP-44"))
        Assert.Equal(100.0, New clsCheques_a_Cuentas_Bancarias().traerImporte_Cheques_Depositados_IngresadosPorMF_EntreHasta("2026-05-10", "2026-05-10", idCaja))
    End Sub

    <Fact>
    Public Sub ChequesPropios_EntreFechaOrdenadosPorSemanaAlCambiarDeAnio()
        ' 2027-01-01 is in ISO week 53 of 2026, so it comes before 2027-01-05 (week 1 of 2027).
        Dim idCuenta As Long = NuevaCuenta("P-ISO", NuevoBanco("Banco Semanas F"))
        ' The later date is inserted first, so id order would give the reverse. The expected order
        ' has to come from the week sort.
        For Each d In {({"910005", "2027-01-05"}), ({"910001", "2027-01-01"})}
            With New clsCheque_Propio
                .setnro_cheque_propio(d(0)) : .setimp_cheque_propio("10") : .setfec_ven_cheque_propio(d(1)) : .setestado_cheque_propio("ACTIVO")
                .setfk_id_cuenta_bancaria(idCuenta) : .settipo_cheque_propio("Diferido") : .setfec_ent_cheque_propio("2026-12-20")
                Assert.True(.guardarCheque_Propio())
            End With
        Next
        ' The range 2026-12-28 to 2027-01-10 covers both due dates.
        Dim lista = Filas(New clsCheques_Propios().getCheques_Propios_EntreFecha_DataSet("2026-12-28", "2027-01-10", "", idCuenta))
        ' Joins the numbers in the order the listing returns them.
        Assert.Equal("910001 910005", String.Join(" ", lista.Cast(Of DataRow)().Select(Function(r) CStr(r("Número")))))
    End Sub

    <Fact>
    Public Sub MovimientosDeCuentaBancaria_SaldoHastaFechaVisadoYConciliacion()
        Dim idCuenta As Long = NuevaCuenta("555", NuevoBanco("Banco Saldo F"))
        Dim idOtra As Long = NuevaCuenta("556", NuevoBanco("Banco Otro F"))
        Dim ids As New List(Of Long)
        ' Each element is number, amount, date and account. The 900 on the other account checks
        ' that totals stay per account.
        For Each d In {({"1001", "250", "2026-03-01", idCuenta}), ({"1002", "-40", "2026-03-05", idCuenta}), ({"1003", "900", "2026-03-01", idOtra})}
            With New clsMovimiento_Cuenta_Bancaria
                .setnro_movimiento_cuenta_bancaria(d(0)) : .setimp_movimiento_cuenta_bancaria(d(1)) : .setfec_movimiento_cuenta_bancaria(d(2))
                .setfk_id_cuenta_bancaria(d(3)) : .setfk_id_plan_de_cuenta(PLAN) : .settipo_movimiento_cuenta_bancaria("Crédito")
                .setobs_movimiento_cuenta_bancaria("")
                Assert.True(.guardarMovimiento_Cuenta_Bancaria())
            End With
            ' ids(0) is the 250 on 03-01 and ids(1) the -40 on 03-05.
            ids.Add(Ultimo("movimientos_cuentas_bancarias"))
        Next
        Dim mov As New clsMovimiento_Cuenta_Bancaria
        ' Loads the -40 movement along with its joined bank name.
        mov.getMovimiento_Cuenta_Bancaria(ids(1))
        Assert.Equal(-40.0, mov.getimp_movimiento_cuenta_bancaria())
        Assert.Equal("Banco Saldo F", mov.getdes_banco())

        Dim movs As New clsMovimientos_Cuentas_Bancarias
        ' Strict cutoff at 00:00 of fechaHasta; account 0 means every account.
        Assert.Equal(250.0, movs.traerImporteMovimientos_Cuentas_Bancarias_HastaFecha(idCuenta, "2026-03-05"))
        ' With no date both movements of the account count: 250 - 40 = 210. The cutoff 03-05 on
        ' the line above leaves out the -40 dated that day.
        Assert.Equal(210.0, movs.traerImporteMovimientos_Cuentas_Bancarias_HastaFecha(idCuenta))
        ' The reconciliation total includes the whole last day.
        Assert.Equal(210.0, movs.traerImporteMovimientos_Cuentas_Bancarias_ConciliacionBancaria_HastaFecha(idCuenta, "2026-03-05"))

        ' The visa date is set on the instance loaded with ids(1), but the update names ids(0)
        ' explicitly. So VISADOS gives 250 and NO VISADOS gives -40.
        mov.setfec_visado_movimiento_cuenta_bancaria("2026-03-10")
        Assert.True(mov.actualizarFechaVisado(ids(0)))
        Assert.Equal(250.0, movs.traerImporteMovimientos_Cuentas_Bancarias_HastaFecha(idCuenta, "", "VISADOS"))
        Assert.Equal(-40.0, movs.traerImporteMovimientos_Cuentas_Bancarias_HastaFecha(idCuenta, "", "NO VISADOS"))
        ' Clears the visa date again so the later totals do not depend on it.
        Assert.True(mov.actualizarFechaVisadoANull(ids(0)))

        ' The instance still holds the fields loaded for ids(1), so the update changes only its
        ' amount: 250 - 60 = 190.
        mov.setimp_movimiento_cuenta_bancaria("-60")
        Assert.True(mov.actualizarMovimiento_Cuenta_Bancaria(ids(1)))
        Assert.Equal(190.0, movs.traerImporteMovimientos_Cuentas_Bancarias_HastaFecha(idCuenta))
        ' With the second movement deleted, only the 250 remains.
        Assert.True(mov.eliminarMovimiento_Cuenta_Bancaria(ids(1)))
        Assert.Equal(250.0, movs.traerImporteMovimientos_Cuentas_Bancarias_HastaFecha(idCuenta))
    End Sub

    <Fact>
    Public Sub DepositosExtraccionesTransferenciasYPlazosFijos_TotalesPorCuenta()
        Dim idCaja As Long = NuevaCaja("Caja Banco F")
        Dim idA As Long = NuevaCuenta("A-1", NuevoBanco("Banco A F"))
        Dim idB As Long = NuevaCuenta("B-1", NuevoBanco("Banco B F"))
        ' Deposit D1 of 100 on 04-01 and D2 of 50 on 04-03, both into account A from the same box.
        For Each d In {({"D1", "100", "2026-04-01"}), ({"D2", "50", "2026-04-03"})}
            With New clsDeposito_Efectivo_a_Cuenta_Bancaria
                .setnro_deposito_efectivo_a_cuenta_bancaria(d(0)) : .setimp_deposito_efectivo_a_cuenta_bancaria(d(1))
                .setfec_deposito_efectivo_a_cuenta_bancaria(d(2)) : .setobs_deposito_efectivo_a_cuenta_bancaria("")
                .setfk_id_cuenta_bancaria(idA) : .setfk_id_caja(idCaja) : .setfk_id_operario(OPERARIO)
                Assert.True(.guardarDeposito_Efectivo_a_Cuenta_Bancaria())
            End With
        Next
        Dim deposito As New clsDeposito_Efectivo_a_Cuenta_Bancaria
        ' The duplicate check is per account: D1 exists under A, with a message, but not under B.
        Assert.True(deposito.existeDeposito_Efectivo_a_Cuenta_Bancaria("D1", idA))
        Assert.Equal("El Deposito con este número ya ha sido cargado !", deposito.getMensajedeError())
        Assert.False(New clsDeposito_Efectivo_a_Cuenta_Bancaria().existeDeposito_Efectivo_a_Cuenta_Bancaria("D1", idB))
        Dim depositos As New clsDepositos_Efectivo_a_Cuentas_Bancarias
        ' The cutoff 04-03 leaves out D2 of that day, giving 100; with no date both count, 100 +
        ' 50 = 150.
        Assert.Equal(100.0, depositos.traerImporteDepositos_Efectivo_HastaFecha(idA, "2026-04-03"))
        Assert.Equal(150.0, depositos.traerImporteDepositos_Efectivo_HastaFecha(idA))
        ' The listings show the number of the joined account.
        Dim listaDep = Filas(depositos.getDepositos_Efectivo_a_Cuentas_Bancarias_DataSet("A-1"))
        ' The filter "A-1" matches both deposits through the joined account number.
        Assert.Equal(2, listaDep.Count)
        Assert.Equal("A-1", listaDep(0)("Cuenta"))
        ' The complete listing filters by cash box when one is given.
        Assert.Equal(2, Filas(depositos.getDepositos_Efectivo_a_Cuentas_Bancarias_Completo_DataSet(idA, IDCaja:=idCaja)).Count)
        ' A new box with no deposits gives no rows.
        Assert.Equal(0, Filas(depositos.getDepositos_Efectivo_a_Cuentas_Bancarias_Completo_DataSet(idA, IDCaja:=NuevaCaja("Caja Sin Depósitos F"))).Count)

        With New clsExtraccion_Efectivo_de_Cuenta_Bancaria
            ' Extraction E1 of 30 from account A on 04-02.
            .setnro_extraccion_efectivo_de_cuenta_bancaria("E1") : .setimp_extraccion_efectivo_de_cuenta_bancaria("30")
            .setfec_extraccion_efectivo_de_cuenta_bancaria("2026-04-02") : .setobs_extraccion_efectivo_de_cuenta_bancaria("")
            .setfk_id_cuenta_bancaria(idA) : .setfk_id_caja(idCaja) : .setfk_id_operario(OPERARIO)
            Assert.True(.guardarExtraccion_Efectivo_de_Cuenta_Bancaria())
        End With
        Dim extracciones As New clsExtracciones_Efectivo_de_Cuentas_Bancarias
        Assert.Equal(30.0, extracciones.traerImporteExtracciones_Efectivo_HastaFecha(idA))
        ' The filter "E1" finds the extraction by its number.
        Assert.Equal("A-1", Filas(extracciones.getExtracciones_Efectivo_de_Cuentas_Bancarias_DataSet("E1"))(0)("Cuenta"))

        With New clsTransferencia_Entre_Cuenta_Bancaria
            ' A transfer of 70 from A to B on 04-02.
            .setnro_transferencia_entre_cuenta_bancaria("T1") : .setimp_transferencia_entre_cuenta_bancaria("70")
            .setfec_transferencia_entre_cuenta_bancaria("2026-04-02") : .setobs_transferencia_entre_cuenta_bancaria("de A a B")
            .setfk_id_cuenta_bancaria_origen(idA) : .setfk_id_cuenta_bancaria_destino(idB) : .setfk_id_operario(OPERARIO)
            Assert.True(.guardarTransferencia_Entre_Cuenta_Bancaria())
        End With
        Dim trs As New clsTransferencias_Entre_Cuentas_Bancarias
        ' A's total counts the 70 as origin. B's count it as destination only while the cutoff is
        ' after its day: 04-03 includes it, 04-02 leaves it out.
        Assert.Equal(70.0, trs.traerImporteTransferenciasOrigen_HastaFecha(idA))
        Assert.Equal(70.0, trs.traerImporteTransferenciasDestino_HastaFecha(idB, "2026-04-03"))
        Assert.Equal(0.0, trs.traerImporteTransferenciasDestino_HastaFecha(idB, "2026-04-02"))

        Dim pf As New clsPlazo_Fijo
        ' A fixed term of 1000 opened 04-05 and maturing 05-05.
        pf.setfec_plazo_fijo("2026-04-05") : pf.setfec_venc_plazo_fijo("2026-05-05") : pf.setobs_plazo_fijo("30 días")
        pf.setfk_id_cuenta_bancaria(idA) : pf.setfk_id_operario(OPERARIO) : pf.setimp_plazo_fijo("1000")
        Assert.True(pf.guardarPlazo_Fijo())
        Dim idPf As Long = Ultimo("plazos_fijos")
        Dim pfs As New clsPlazos_Fijos
        ' Before crediting, the plain fixed term total is the principal, 1000.
        Assert.Equal(1000.0, pfs.traerImportePlazos_Fijos_HastaFecha(idA))
        ' Credited: principal plus interest, counted before the day after maturity.
        pf.setfec_visado_acreditado_plazo_fijo("2026-05-05") : pf.setimp_intereses("25") : pf.setimp_ret_ganancias("0")
        ' Credited on 05-05 with interest 25 and retention 0. The cutoff 05-06 counts 1000 + 25 =
        ' 1025; the cutoff 05-05 leaves it out.
        Assert.True(pf.actualizarPlazoFijo_a_Acreditado(idPf))
        Assert.Equal(1025.0, pfs.traerImportePlazos_Fijos_Acreditados_HastaFecha(idA, "2026-05-06"))
        Assert.Equal(0.0, pfs.traerImportePlazos_Fijos_Acreditados_HastaFecha(idA, "2026-05-05"))
        ' The listing filter matches the maturity date as text, or the account number.
        Dim listaPf = Filas(pfs.getPlazos_Fijos_DataSet("2026-05"))
        ' "2026-05" appears in the maturity date 2026-05-05 and not in the opening date
        ' 2026-04-05, so exactly one row matches.
        Assert.Equal(1, listaPf.Count)
        Assert.Equal("A-1", listaPf(0)("Cuenta"))
        ' Once deleted, the fixed term no longer counts: 0.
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
        ' The same number under a second bank is accepted, giving two cheques of 300 and 200.
        Dim idCh2 As Long = NuevoCheque("00012345", idOtroBanco, "200", "2026-06-20")
        Dim cheque As New clsCheque
        ' The number repeats only within one bank.
        Assert.True(cheque.existeCheque("00012345", idBanco))
        ' A newly saved cheque loads with state "Activo".
        cheque.getCheque(idCh1)
        Assert.Equal("Activo", cheque.getestado_cheque())

        With New clsCheque_De_Tercero
            .setdes_cheque_de_tercero("Librador SA") : .setdir_cheque_de_tercero("Calle 1") : .setloc_cheque_de_tercero("Rosario")
            ' Drawer data is attached only to the first cheque, so the second reports none.
            .setcp_cheque_de_tercero("2000") : .setcuit_cheque_de_tercero("30-11111111-5") : .setfk_id_cheque(idCh1)
            Assert.True(.guardarCheque_De_Tercero())
        End With
        Assert.False(New clsCheque_De_Tercero().existeCheque_de_Tercero(idCh2))
        ' The listing filter also matches the id and the due date, read as text.
        Assert.Equal(1, Filas(New clsCheques_De_Terceros().getCheques_De_Terceros_DataSet("2026-06-10")).Count)
        ' Links the first cheque to the fixed client 7001. The save result is not asserted here.
        With New clsCheque_x_Cliente
            .setfk_id_cheque(idCh1) : .setfk_id_cliente("7001")
            .guardarCheque_x_Cliente()
        End With
        ' The lookup takes the client id as a number.
        Assert.True(New clsCheque_x_Cliente().existeCliente_en_Cheques(7001))

        ' Both cheques come in through an income fund movement into the cash box.
        Dim idMf As Long = NuevoMovimientoFondo(idCaja, NuevoTipoMovimiento("Ingreso cheques F", True), True, "2026-05-02")
        ' Both cheques are linked to the one income movement of the box.
        For Each idCh In {idCh1, idCh2}
            With New clsCheque_en_Movimento_Fondo
                .setfk_id_movimiento_fondo(idMf) : .setfk_id_caja(idCaja) : .setfk_id_cheque(idCh)
                Assert.True(.guardarCheque_en_MovimientoFondo())
            End With
        Next
        Dim cheques As New clsCheques
        ' With "False" and no dates both cheques count: 300 + 200 = 500.
        Assert.Equal(500.0, cheques.traerImporte_Cheques_Activos("False"))
        ' The due date range 06-01 to 06-15 keeps the cheque due 06-10 and leaves out the one due
        ' 06-20: 300.
        Assert.Equal(300.0, cheques.traerImporte_Cheques_Activos("", "2026-06-01", "2026-06-15"))

        ' The first is deposited in the account, the second delivered.
        With New clsCheque_a_Cuenta_Bancaria
            ' The account link is saved before the state change to Depositado.
            .setfk_id_cuenta_bancaria(idCuenta) : .setfk_id_cheque(idCh1)
            Assert.True(.guardarCheque_a_Cuenta_Bancaria())
        End With
        Assert.True(cheque.actualizarEstado_de_Cheque_a_Depositado(idCh1, "2026-05-10", "OP-1"))
        Assert.True(cheque.actualizarEstado_de_Cheque_a_Entregado(idCh2, "2026-05-11"))
        ' One cheque is deposited and the other delivered, so none is active: 0.
        Assert.Equal(0.0, cheques.traerImporte_Cheques_Activos("False"))
        ' With no cutoff the deposited cheque counts, 300. The cutoff 05-10 is its deposit day and
        ' leaves it out.
        Assert.Equal(300.0, cheques.traerImporteChequesDepositados_x_idCuentaBancaria_HastaFecha("False", idCuenta))
        Assert.Equal(0.0, cheques.traerImporteChequesDepositados_x_idCuentaBancaria_HastaFecha("False", idCuenta, "2026-05-10"))
        ' strEstado is passed by name, leaving the first argument empty.
        Dim depositados = Filas(cheques.getCheques_x_Estado_DataSet("", strEstado:="Depositado"))
        Assert.Equal(1, depositados.Count)
        ' The row's "ID" column holds the deposited cheque's id.
        Assert.Equal(idCh1, CLng(depositados(0)("ID")))

        ' A cheque left without any link goes back to Activo and is deleted as unlinked; the
        ' deposited one stays.
        Ejecutar("DELETE FROM cheques_en_movimientos_fondos WHERE fk_id_cheque = @p0", idCh2)
        ' The delivered cheque has just lost its only link and goes back to Activo. The deposited
        ' one keeps its account and movement links and stays Depositado.
        Assert.True(cheque.actualizarEstado_de_Cheque_a_Activo_SinEnlazar())
        Assert.Equal("Activo", New clsCheque().getestado_cheque(idCh2))
        Assert.Equal("Depositado", New clsCheque().getestado_cheque(idCh1))
        ' Only the unlinked cheque is deleted. The per-bank lookups show which one remains.
        Assert.True(cheques.eliminarCheques_sin_enlazar())
        Assert.False(New clsCheque().existeCheque("00012345", idOtroBanco))
        Assert.True(New clsCheque().existeCheque("00012345", idBanco))
    End Sub

    <Fact>
    Public Sub ChequesPropios_RepetidosTotalActivoYMovimientoDeFondos()
        Dim idCuenta As Long = NuevaCuenta("P-1", NuevoBanco("Banco Propios F"))
        Dim idCaja As Long = NuevaCaja("Caja Propios F")
        ' The third cheque is ANULADO, with 75 and the same due date as the first.
        For Each d In {({"900001", "400", "2026-07-01", "ACTIVO"}), ({"900002", "150", "2026-07-20", "ACTIVO"}), ({"900003", "75", "2026-07-01", "ANULADO"})}
            With New clsCheque_Propio
                .setnro_cheque_propio(d(0)) : .setimp_cheque_propio(d(1)) : .setfec_ven_cheque_propio(d(2)) : .setestado_cheque_propio(d(3))
                .setfk_id_cuenta_bancaria(idCuenta) : .settipo_cheque_propio("Diferido") : .setfec_ent_cheque_propio("2026-06-01")
                Assert.True(.guardarCheque_Propio())
            End With
        Next
        ' The first cheque's id is looked up by number, because Ultimo would return the third.
        Dim idPrimero As Long = CLng(Valor("SELECT id_cheque_propio AS valor FROM cheques_propios WHERE nro_cheque_propio = '900001'"))
        Dim propio As New clsCheque_Propio
        ' The duplicate check is per account and leaves its message on the instance.
        Assert.True(propio.existeCheque_Propio("900001", idCuenta))
        Assert.Equal("El cheque con este número ya ha sido cargado !", propio.getMensajedeError())

        ' Only ACTIVO cheques count, by due date up to the end of the given day.
        Dim propios As New clsCheques_Propios
        ' Only ACTIVO cheques add up: 400 + 150 = 550, and the 75 is left out.
        Assert.Equal(550.0, propios.traerImporteChequesPropios_HastaFecha(idCuenta))
        ' The cutoff 07-01 still counts the 400 due that day.
        Assert.Equal(400.0, propios.traerImporteChequesPropios_HastaFecha(idCuenta, "2026-07-01"))
        ' The instance holds only the visa date, applied to the first cheque, so NO VISADOS leaves
        ' the 150.
        propio.setfec_visado_cheque_propio("2026-07-02")
        Assert.True(propio.actualizarFechaVisado(idPrimero))
        Assert.Equal(150.0, propios.traerImporteChequesPropios_HastaFecha(idCuenta, "", "NO VISADOS"))

        ' The first one pays an expense fund movement of the cash box.
        Dim idMf As Long = NuevoMovimientoFondo(idCaja, NuevoTipoMovimiento("Pago con cheque F", False), False, "2026-06-01")
        ' The first cheque is linked to the box's expense movement of 06-01.
        With New clsCheque_Propio_en_Movimiento_Fondo
            .setfk_id_cheque_propio(idPrimero) : .setfk_id_movimiento_fondo(idMf) : .setfk_id_caja(idCaja)
            Assert.True(.guardarCheque_Propio_en_MovimientoFondo())
        End With
        Dim enMf As New clsCheques_Propios_en_Movimientos_Fondos
        Assert.Equal(1, Filas(enMf.getCheques_Propios_en_movimientos_fondos_idMovimientoFondo_Dataset(idMf)).Count)
        ' A range of one day, 06-01 to 06-01, counts the movement of that day: 400.
        Assert.Equal(400.0, enMf.traerImporte_Cheques_Propios_en_MovimientosFondos("2026-06-01", "2026-06-01", idCaja))
    End Sub

    ' ---------------------------------------------------------------- 3. Credit cards

    Private Function NuevoCupon(idTarjeta As Long, nro As String, importe As String, fecha As String) As Long
        ' Each coupon is saved with its state already set to LISTO.
        With New clsMovimiento_Tarjeta_Credito
            .setnro_movimiento_tarjeta_credito(nro) : .setimp_movimiento_tarjeta_credito(importe) : .setfec_movimiento_tarjeta_credito(fecha)
            .setfk_id_tarjeta_credito(idTarjeta) : .setobs_movimiento_tarjeta_credito("") : .setestado_movimiento_tarjeta_credito_a_LISTO()
            Assert.True(.guardarMovimiento_Tarjeta_Credito())
        End With
        Return Ultimo("movimientos_tarjeta_credito")
    End Function

    <Fact>
    Public Sub TarjetasDeCredito_CuponesSinCobrarYLiquidacionEnCuentaBancaria()
        ' The same instance is saved twice with new descriptions. The test expects each save to
        ' insert a row, so the two cards get different ids.
        Dim tarjeta As New clsTarjeta_Credito
        tarjeta.setdes_tarjeta_credito("Visa F")
        Assert.True(tarjeta.guardarTarjetaCredito())
        Dim idVisa As Long = Ultimo("tarjetas_credito")
        tarjeta.setdes_tarjeta_credito("Master F")
        Assert.True(tarjeta.guardarTarjetaCredito())
        Dim idMaster As Long = Ultimo("tarjetas_credito")
        Assert.True(New clsTarjeta_Credito().esTarjetaCredito_Repetido("Visa F"))

        ' Visa coupons of 120 on 08-01 and 80 on 08-03, and a Master coupon of 999.
        Dim id1 As Long = NuevoCupon(idVisa, "501", "120", "2026-08-01")
        Dim id2 As Long = NuevoCupon(idVisa, "502", "80", "2026-08-03")
        Dim idCuponMaster As Long = NuevoCupon(idMaster, "601", "999", "2026-08-01")
        Dim cupon As New clsMovimiento_Tarjeta_Credito
        ' Loading the second coupon gives its amount, 80.
        cupon.getMovimiento_Tarjeta_Credito(id2)
        Assert.Equal(80.0, cupon.getimp_movimiento_tarjeta_credito())

        ' Coupons of the card in no receipt and no payment, up to 00:00 of the given day.
        Dim cupones As New clsMovimientos_Tarjeta_Credito
        ' With no date both Visa coupons count, 120 + 80 = 200. The cutoff 08-02 keeps only the
        ' 120.
        Assert.Equal(200.0, cupones.traerImporteMovimientosTarjetaCredito_HastaFecha(idVisa))
        Assert.Equal(120.0, cupones.traerImporteMovimientosTarjetaCredito_HastaFecha(idVisa, "2026-08-02"))
        ' A raw row puts the first coupon in payment 7001, so the total drops to the 80 left.
        Ejecutar("INSERT INTO movimientos_tarjeta_credito_en_pagos (fk_id_movimiento_tarjeta_credito, fk_id_pago) VALUES (@p0, 7001)", id1)
        Assert.Equal(80.0, cupones.traerImporteMovimientosTarjetaCredito_HastaFecha(idVisa))
        ' The coupons paid to a supplier show its name.
        Ejecutar("INSERT INTO proveedores (id_proveedor, raz_soc_proveedor) VALUES (7001, 'Proveedor F')")
        ' The payment row points at the supplier inserted just above.
        Ejecutar("INSERT INTO pagos (id_pago, fk_id_proveedor) VALUES (7001, 7001)")
        ' Listing the card's coupons in payments from 07-01 returns the supplier's name.
        Assert.Equal("Proveedor F", Filas(cupones.getMovimientosTarjetaCredito_en_Pagos_x_idTarjetaCredito_DesdeFecha_DataSet(idVisa, "2026-07-01"))(0)("raz_soc_proveedor"))
        ' Dispose's fixed deletes do not name these rows, so the test removes them itself: the
        ' link first, then the payment, then the supplier.
        Ejecutar("DELETE FROM movimientos_tarjeta_credito_en_pagos WHERE fk_id_pago = 7001")
        Ejecutar("DELETE FROM pagos WHERE id_pago = 7001")
        Ejecutar("DELETE FROM proveedores WHERE id_proveedor = 7001")

        ' Settlement: the coupons credited to a bank account, by deposit date.
        Dim idCuenta As Long = NuevaCuenta("TC-1", NuevoBanco("Banco Tarjetas F"))
        ' Both Visa coupons are linked to the account before their states change.
        For Each idCupon In {id1, id2}
            With New clsMovimiento_Tarjeta_Credito_a_Cuenta_Bancaria
                .setfk_id_cuenta_bancaria(idCuenta) : .setfk_id_movimiento_tarjeta_credito(idCupon)
                Assert.True(.guardarMovimiento_Tarjeta_Credito_a_Cuenta_Bancaria())
            End With
        Next
        ' Deposit dates 08-10 and 08-12.
        Assert.True(cupon.actualizarEstado_MovimientoTarjetaCredito_a_DEPOSITADO(id1, "2026-08-10"))
        Assert.True(cupon.actualizarEstado_MovimientoTarjetaCredito_a_DEPOSITADO(id2, "2026-08-12"))
        Assert.Equal("Depositado", Valor("SELECT estado_movimiento_tarjeta_credito AS valor FROM movimientos_tarjeta_credito WHERE id_movimiento_tarjeta_credito = @p0", id1))
        ' The cutoff 08-11 counts only the coupon deposited 08-10: 120.
        Assert.Equal(120.0, cupones.traerImporteCuponesDepositados_x_idCuentaBancaria_HastaFecha(idCuenta, "2026-08-11"))
        ' Removes the second coupon's account link by coupon id, so even the cutoff 08-20 still
        ' gives 120.
        Assert.True(New clsMovimiento_Tarjeta_Credito_a_Cuenta_Bancaria().eliminarMovTarjCred_a_Cuenta_Bancaria(id2))
        Assert.Equal(120.0, cupones.traerImporteCuponesDepositados_x_idCuentaBancaria_HastaFecha(idCuenta, "2026-08-20"))
        ' The second coupon goes back to Listo, as the state query below shows.
        Assert.True(cupon.actualizarEstado_MovimientoTarjetaCredito_a_LISTO(id2))
        Assert.Equal("Listo", Valor("SELECT estado_movimiento_tarjeta_credito AS valor FROM movimientos_tarjeta_credito WHERE id_movimiento_tarjeta_credito = @p0", id2))

        ' With no day given, the box's total of coupons taken in through fund movements takes them all.
        Dim idCaja As Long = NuevaCaja("Caja Cupones F")
        ' An income movement of 08-05 takes the Master coupon into the box.
        Dim idMf As Long = NuevoMovimientoFondo(idCaja, NuevoTipoMovimiento("Cobro con tarjeta F", True), True, "2026-08-05")
        With New clsMovimiento_Tarjeta_Credito_en_Movimiento_Fondo
            ' The instance is reset before its fields are set, and the ids are passed as text.
            .nuevoMovimiento_Tarjeta_Credito_en_MovimientoFondo()
            .setfk_id_movimiento_fondo(CStr(idMf)) : .setfk_id_caja(CStr(idCaja)) : .setfk_id_movimiento_tarjeta_credito(CStr(idCuponMaster))
            Assert.True(.guardarMovimiento_Tarjeta_Credito_en_MovimientoFondo())
        End With
        Dim enFondos As New clsMovimientos_Tarjeta_Credito_en_Movimientos_Fondos
        ' Only the box filter is given, so the coupon counts whatever its date: 999.
        Assert.Equal(999.0, enFondos.traerImporte_Movimientos_Tarjeta_Credito_en_MovimientosFondos_HastaFecha(FiltroIDCaja:=idCaja))

        ' The same coupon leaves through an outgoing fund movement of another box; the listing
        ' still shows it once, with the box it came in to.
        Dim idCajaSalida As Long = NuevaCaja("Caja Salida Cupones F")
        ' An expense movement on 08-06 in a second box takes the same coupon out.
        Dim idMfSalida As Long = NuevoMovimientoFondo(idCajaSalida, NuevoTipoMovimiento("Pago con cupón F", False), False, "2026-08-06")
        With New clsMovimiento_Tarjeta_Credito_en_Movimiento_Fondo
            .nuevoMovimiento_Tarjeta_Credito_en_MovimientoFondo()
            .setfk_id_movimiento_fondo(CStr(idMfSalida)) : .setfk_id_caja(CStr(idCajaSalida)) : .setfk_id_movimiento_tarjeta_credito(CStr(idCuponMaster))
            Assert.True(.guardarMovimiento_Tarjeta_Credito_en_MovimientoFondo())
        End With
        ' With the coupon now linked to two movements, the listing is still expected to show a
        ' single row, naming the entry box.
        Dim listado = Filas(cupones.getMovimientosTarjetaCredito_DataSet(idTarjeta:=idMaster))
        Assert.Equal(1, listado.Count)
        Assert.Equal("Caja Cupones F", listado(0)("Caja"))
    End Sub

    <Fact>
    Public Sub TarjetasPropias_PagosEnMovimientosDeFondos()
        With New clsTarjeta_Credito_Propia
            .setdes_tarjeta_credito_propia("Corporativa F") : .setfk_id_plan_de_cuenta(PLAN) : .setes_activa("True")
            .setobs_tarjeta_credito_propia("") : .setfec_venc_tarjeta_credito_propia("2028-12-31")
            Assert.True(.guardarTarjeta_Credito_Propia())
        End With
        ' The id of the card just saved.
        Dim idPropia As Long = Ultimo("tarjetas_creditos_propias")
        Assert.True(New clsTarjeta_Credito_Propia().esTarjeta_Credito_PropiaRepetida("Corporativa F"))
        ' The update check leaves out the card's own id.
        Assert.False(New clsTarjeta_Credito_Propia().esTarjeta_Credito_PropiaRepetidaActualizar("Corporativa F", idPropia))

        Dim idCaja As Long = NuevaCaja("Caja Tarjeta Propia F")
        Dim idTipo As Long = NuevoTipoMovimiento("Gasto con tarjeta F", False)
        ' Two expense movements of the same type: 55 on 09-01 and 45 on 09-15.
        For Each d In {({"2026-09-01", "55"}), ({"2026-09-15", "45"})}
            Dim idMf As Long = NuevoMovimientoFondo(idCaja, idTipo, False, d(0))
            With New clsTarjeta_Credito_Propia_en_Movimiento_Fondo
                .setfk_id_tarjeta_credito_propia(idPropia) : .setfk_id_movimiento_fondo(idMf) : .setfk_id_caja(idCaja)
                ' The voucher is "CB-" plus the amount, giving "CB-55" and "CB-45".
                .setcbte_tarjeta_credito_propia_en_movimiento_fondo("CB-" & d(1)) : .setobs_tarjeta_credito_propia_en_movimiento_fondo("")
                .setimp_tarjeta_credito_propia_en_movimiento_fondo(d(1))
                Assert.True(.guardarTarjeta_Credito_Propia_en_Movimiento_Fondo())
            End With
        Next
        ' The totals join the own cards table; the listing filters by box and whole days.
        Dim pagos As New clsTarjetas_Creditos_Propias_en_Movimiento_Fondos
        ' With "False", no dates and the box, both payments count: 55 + 45 = 100.
        Assert.Equal(100.0, pagos.traerImporte_Tarjetas_Creditos_Propias_en_Movimiento_Fondos("False", "", "", idCaja))
        ' The range 09-01 to 09-10 keeps only the 55.
        Assert.Equal(55.0, pagos.traerImporte_Tarjetas_Creditos_Propias_en_Movimiento_Fondos("", "2026-09-01", "2026-09-10", idCaja))
        ' The cutoff 09-15 leaves out the payment of that day: 55.
        Assert.Equal(55.0, pagos.traerImporte_Tarjetas_Creditos_Propias_en_Movimiento_Fondos_FechaHasta("2026-09-15", idCaja))
        ' The range 09-10 to 09-15 keeps only the 45. Its "Detalle" is the card name, a space and
        ' the voucher.
        Dim listado = Filas(pagos.getTarjetas_Creditos_Propias_en_Movimiento_Fondos_Dataset("2026-09-10", "2026-09-15", idCaja))
        Assert.Equal(1, listado.Count)
        Assert.Equal("Corporativa F CB-45", listado(0)("Detalle"))
    End Sub

    ' ---------------------------------------------------------------- 4. Cash boxes

    <Fact>
    Public Sub Cajas_MovimientosYTransferenciasDeEfectivoYCheques()
        Dim idPrincipal As Long = NuevaCaja("Caja Principal F")
        ' The small box is saved as not public.
        Dim idChica As Long = NuevaCaja("Caja Chica F", "False")
        Dim caja As New clsCaja
        Assert.True(caja.esCajaRepetida("Caja Principal F"))
        ' The "S" filter is expected to list public boxes only. Cast turns the rows into DataRow
        ' items so the predicate asserts can read them.
        Dim publicas = Filas(New clsCajas().getCajas_DataSet("S")).Cast(Of DataRow)()
        Assert.Contains(publicas, Function(r) CLng(r("ID")) = idPrincipal)
        Assert.DoesNotContain(publicas, Function(r) CLng(r("ID")) = idChica)

        ' Cash movements: amount times the peso equivalent, by box, current account and dates.
        NuevoMovimientoCaja(idPrincipal, "500", "1", "2026-10-01", "False")
        ' 20 units at 1000 each, so 20000 in pesos.
        NuevoMovimientoCaja(idPrincipal, "20", "1000", "2026-10-02", "False")
        ' This one has current account "True" and is left out by the "False" totals.
        Dim idMc As Long = NuevoMovimientoCaja(idPrincipal, "70", "1", "2026-10-02", "True")
        Dim movimientos As New clsMovimientos_Caja
        ' Full timestamps bound the two days. "False" keeps the non-current-account movements: 500
        ' x 1 + 20 x 1000 = 20500.
        Assert.Equal(20500.0, movimientos.traerImporteMovimientos_Caja("False", "2026-10-01 00:00:00", "2026-10-02 23:59:59", idPrincipal))
        ' An empty first argument also takes the current account movement: 20500 + 70 = 20570.
        Assert.Equal(20570.0, movimientos.traerImporteMovimientos_Caja("", "2026-10-01 00:00:00", "2026-10-02 23:59:59", idPrincipal))
        ' The box id goes in as text. All movements share one currency, so the first row holds the
        ' whole box.
        Dim porMoneda = Filas(movimientos.getMovimientosCaja_x_Moneda_Dataset("False", "2026-10-01", "2026-10-02", CStr(idPrincipal)))
        ' Importe adds the raw amounts, 500 + 20 = 520, while Pesos adds the peso values, 20500.
        Assert.Equal(520.0, CDbl(porMoneda(0)("Importe")))
        Assert.Equal(20500.0, CDbl(porMoneda(0)("Pesos")))
        Dim mov As New clsMovimiento_Caja
        mov.getMovimiento_Caja(idMc)
        ' Deleting the current account movement brings the total back to 20500.
        Assert.True(mov.eliminarMovimiento_Caja(idMc))
        Assert.Equal(20500.0, movimientos.traerImporteMovimientos_Caja("", "2026-10-01 00:00:00", "2026-10-02 23:59:59", idPrincipal))
        ' The list's row getters read the row getMovimiento_Caja leaves on the shared connection.
        mov.getMovimiento_Caja(NuevoMovimientoCaja(idChica, "12.34", "1", "2026-10-01", "False"))
        ' The list instance reads 12.34 from the row the load above left behind.
        Assert.Equal(12.34, movimientos.getimp_movimiento_caja())
        Assert.Equal("Movimiento caja F", movimientos.getdes_movimiento_caja())

        ' Cash moved from the main box to the small one.
        Dim te As New clsCaja_Transferencia_Efectivo
        ' 150 moved on 10-03 at rate 1 from the main box to the small one.
        te.setfec_caja_transferencia_efectivo("2026-10-03") : te.setimp_caja_transferencia_efectivo("150") : te.setobs_caja_transferencia_efectivo("")
        te.setes_ctacte("False") : te.setfk_id_operario(OPERARIO) : te.setfk_id_caja_origen(idPrincipal)
        te.setfk_id_caja_destino(idChica) : te.setimp_equivalente_peso("1") : te.setfk_id_moneda(MONEDA)
        Assert.True(te.guardarCajaTransferenciaEfectivo())
        Dim transferencias As New clsCajas_Transferencias_Efectivo
        ' The whole day 10-03 holds the transfer. No box filter is given.
        Assert.Equal(150.0, transferencias.traerImporteCajas_Transferencias_Efectivo("False", "2026-10-03 00:00:00", "2026-10-03 23:59:59"))
        ' Up to a day: the transfers made before 00:00 of that day.
        Assert.Equal(150.0, transferencias.traerImporteCajas_Transferencias_Efectivo_HastaFecha("False", "2026-10-04"))
        ' The cutoff 10-03 is the transfer's own day and leaves it out.
        Assert.Equal(0.0, transferencias.traerImporteCajas_Transferencias_Efectivo_HastaFecha("False", "2026-10-03"))

        ' A cheque moved between the boxes, then cashed through a cash movement.
        Dim idCheque As Long = NuevoCheque("777", NuevoBanco("Banco Cajas F"), "90", "2026-11-01")
        ' The cheque moves on 10-05 from the main box to the small one.
        With New clsCaja_Transferencia_Cheque
            .setfec_caja_transferencia_cheque("2026-10-05") : .setobs_caja_transferencia_cheque("") : .setfk_id_operario(OPERARIO)
            .setfk_id_caja_origen(idPrincipal) : .setfk_id_caja_destino(idChica) : .setfk_id_cheque(idCheque)
            Assert.True(.guardarCajaTransferenciaCheque())
        End With
        Dim chequesTransferidos As New clsCajas_Transferencias_Cheques
        ' The cheque transfer counts for the destination box only: 90 for the small box, 0 for the
        ' main one.
        Assert.Equal(90.0, chequesTransferidos.traerImporteCajas_Transferencias_Cheques_HastaFecha("2026-10-06", idChica))
        Assert.Equal(0.0, chequesTransferidos.traerImporteCajas_Transferencias_Cheques_HastaFecha("2026-10-06", idPrincipal))
        ' A cash movement of 90 in the small box on 10-06, linked next to the cheque.
        Dim idMovCaja As Long = NuevoMovimientoCaja(idChica, "90", "1", "2026-10-06", "False")
        With New clsCheque_en_Movimiento_Caja
            .setfk_id_movimiento_caja(idMovCaja) : .setfk_id_cheque(idCheque)
            Assert.True(.guardarCheque_en_MovimientoCaja())
        End With
        Dim enCaja As New clsCheque_en_Movimiento_Caja
        ' The lookup by cheque fills the instance with the newest link's id.
        Assert.True(enCaja.getCheque_en_MovimientoCaja_x_idCheque(idCheque))
        Assert.Equal(Ultimo("cheques_en_movimientos_caja"), enCaja.getid_cheque_en_movimiento_caja())
        ' After cashing, the cheque's state reads "Cobrado".
        Assert.True(New clsCheque().actualizarEstado_de_Cheque_a_Cobrado(idCheque))
        Assert.Equal("Cobrado", New clsCheque().getestado_cheque(idCheque))
    End Sub

    ' ---------------------------------------------------------------- 5. Fund movements

    <Fact>
    Public Sub MovimientosDeFondos_CategoriasTiposMediosYTotalesPorGrupo()
        ' A type with ledger account 0 is stored without account; the update sets one.
        Dim idTipo As Long = NuevoTipoMovimiento("Cobro varios F", True, "Ingresos F", "0")
        ' The helper saved the category just before the type, so it is the newest.
        Dim idCat As Long = Ultimo("movimientos_fondos_categorias")
        Assert.True(New clsMovimiento_Fondo_Categoria().esMovimientoFondoCategoriaRepetida("Categoría Cobro varios F"))
        ' The update check leaves out the category's own id.
        Assert.False(New clsMovimiento_Fondo_Categoria().esMovimientoFondoCategoriaRepetidaActualizar("Categoría Cobro varios F", idCat))
        Assert.Equal("", Valor("SELECT fk_id_plan_de_cuenta AS valor FROM movimientos_fondos_tipos WHERE id_movimiento_fondo_tipo = @p0", idTipo))
        Dim tipo As New clsMovimiento_Fondo_Tipo
        ' Loads the type, sets the ledger account and updates. The other fields keep their loaded
        ' values.
        tipo.getMovimientoFondoTipo(idTipo)
        tipo.setfk_id_plan_de_cuenta(PLAN)
        Assert.True(tipo.actualizarMovimientoFondoTipo(idTipo))
        tipo.getMovimientoFondoTipo(idTipo)
        ' The account reads back as the text "7001".
        Assert.Equal(PLAN, tipo.getfk_id_plan_de_cuenta())

        ' An income movement paid with 10 dollars in cash and 500 by another means, and an
        ' expense one of 300.
        Dim idCaja As Long = NuevaCaja("Caja Fondos F")
        ' An income movement of 11-03 under the type with no account at first.
        Dim idMf As Long = NuevoMovimientoFondo(idCaja, idTipo, True, "2026-11-03", "Cobro alquiler F")
        Dim mf As New clsMovimiento_Fondo
        mf.getMovimientoFondo(idMf)
        ' Loading the movement also brings the type and box descriptions.
        Assert.Equal("Cobro varios F", mf.getdes_movimiento_fondo_tipo())
        Assert.Equal("Caja Fondos F", mf.getdes_caja())
        With New clsEfectivo_Medio_De_Pago
            ' 10 units of the fixed currency at 1000 each.
            .setimp_efectivo_medio_de_pago("10") : .setimp_equivalente_peso("1000") : .setfk_id_moneda(MONEDA)
            .setfk_id_caja(idCaja) : .setes_ctacte("False") : .setfecha("2026-11-03")
            Assert.True(.guardarEfectivo_Medio_de_Pago())
        End With
        With New clsEfectivo_Medio_De_Pago_en_Movimiento_Fondo
            .setfk_id_movimiento_fondo(idMf) : .setfk_id_caja(idCaja) : .setfk_id_efectivo_medio_de_pago(Ultimo("efectivo_medio_de_pago"))
            Assert.True(.guardarEfectivo_Medio_de_Pago_en_Movimiento_Fondo())
        End With
        NuevoOtroMedio(idMf, idCaja, "500")
        ' The expense type sits in the result group "Gastos F".
        Dim idEgreso As Long = NuevoMovimientoFondo(idCaja, NuevoTipoMovimiento("Pago luz F", False, "Gastos F"), False, "2026-11-04")
        Dim idOtroEgreso As Long = NuevoOtroMedio(idEgreso, idCaja, "300")

        Dim efectivo As New clsEfectivos_Medio_De_Pago_en_Movimientos_Fondos
        ' The cash total for November's income movements gives the raw amount, 10, not its peso
        ' value.
        Assert.Equal(10.0, efectivo.traerImporte_Efectivo_enMovimientosFondos("Ingreso", "2026-11-01 00:00:00", "2026-11-30 23:59:59", idCaja))
        Dim otros As New clsOtros_Medio_De_Pago_en_Movimientos_Fondos
        ' With "False" and no dates, both other means count: 500 + 300 = 800. With "Egreso" only
        ' the 300.
        Assert.Equal(800.0, otros.traerImporte_Otro_Medio_de_Pago_en_MovimientosFondos("False", "", "", idCaja))
        Assert.Equal(300.0, otros.traerImporte_Otro_Medio_de_Pago_en_MovimientosFondos("False", "", "", idCaja, "Egreso"))
        ' The month adds every means at its peso value: 10 x 1000 + 500.
        Dim fondos As New clsMovimientos_Fondos
        ' With "Ingreso", the month leaves out the 300 expense.
        Assert.Equal(10500.0, fondos.getImporte_MovimientosFondosPorMes("False", 11, 2026, "Ingreso"))
        ' Totals by result group, leaving one group out or taking only one.
        Dim grupos = Filas(fondos.getMovimientosFondos_EntreFecha_Dataset("2026-11-01", "2026-11-30", "", "", "Gastos F", ""))
        ' "Gastos F" as the fifth argument leaves that group out, so the only row is "Ingresos F"
        ' with 10500.
        Assert.Equal(1, grupos.Count)
        Assert.Equal("Ingresos F", grupos(0)("Grupo"))
        Assert.Equal(10500.0, CDbl(grupos(0)("Total")))
        ' "Egreso" with "Gastos F" as the fourth argument takes only that group: 300.
        Assert.Equal(300.0, CDbl(Filas(fondos.getMovimientosFondos_EntreFecha_Dataset("2026-11-01", "2026-11-30", "Egreso", "Gastos F", "", ""))(0)("Total")))

        mf.setdes_movimiento_fondo("Cobro alquiler nov F")
        ' The update keeps the fields loaded earlier and changes only the description.
        Assert.True(mf.actualizarMovimientoFondo(idMf))
        mf.getMovimientoFondo(idMf)
        Assert.Equal("Cobro alquiler nov F", mf.getdes_movimiento_fondo())
        Dim enUso As New clsMovimiento_Fondo
        ' A type used by a movement reports the link and leaves its message on the instance.
        Assert.True(enUso.existeTipo_en_MovimientoFondo(idTipo))
        Assert.Equal("El Tipo de Movimiento está relacionado a algun Movimiento !!", enUso.getMensajedeError())
        ' Once unlinked, the other means is removed with the unlinked ones.
        Assert.True(New clsOtro_Medio_De_Pago_en_Movimiento_Fondo().eliminarOtro_Medio_de_Pago_en_MovimientoFondo_x_idMovimientoFondo(idEgreso))
        ' Deletes the means left with no link, including the 300 one.
        Assert.True(New clsOtros_Medio_De_Pago().eliminarOtros_Medio_de_Pago_sin_enlazar())
        ' COUNT comes back as the text "0".
        Assert.Equal("0", Valor("SELECT COUNT(*) AS valor FROM otro_medio_de_pago WHERE id_otro_medio_de_pago = @p0", idOtroEgreso))
        ' The expense movement is deleted after its means.
        Assert.True(mf.eliminarMovimiento_Fondo(idEgreso))
    End Sub

    ' ---------------------------------------------------------------- 6. Expenses and daily position

    <Fact>
    Public Sub Gastos_RubrosTotalesPorPeriodoYSituacionDiaria()
        Dim rubro As New clsGasto_Rubro
        rubro.setdes_gasto_rubro("Limpieza F")
        ' The same instance is saved twice with new descriptions. The test expects each save to
        ' insert a new rubro.
        rubro.guardarGastoRubro()
        Dim idLimpieza As Long = Ultimo("gastos_rubros")
        rubro.setdes_gasto_rubro("Papelería F")
        rubro.guardarGastoRubro()
        Dim idPapeleria As Long = Ultimo("gastos_rubros")
        Assert.True(New clsGasto_Rubro().esGastoRubro_Repetido("Limpieza F"))
        Assert.False(New clsGasto_Rubro().esGastoRubro_RepetidoActualizar("Limpieza F", idLimpieza))
        ' The same name under the other rubro's id counts as a duplicate.
        Assert.True(New clsGasto_Rubro().esGastoRubro_RepetidoActualizar("Limpieza F", idPapeleria))

        Dim idCaja As Long = NuevaCaja("Caja Gastos F")
        ' Each element is date, amount, rate and rubro. In pesos the three are 30, 5 x 100 = 500
        ' and 20.5.
        For Each d In {({"2026-12-01", "30", "1", idLimpieza}), ({"2026-12-15", "5", "100", idPapeleria}), ({"2027-01-10", "20.5", "1", idLimpieza})}
            With New clsGasto
                .setfec_gasto(d(0)) : .setimp_gasto(d(1)) : .setimp_equivalente_peso(d(2)) : .setfk_id_gasto_rubro(d(3))
                .setdes_gasto("Gasto F") : .setobs_gasto("") : .setfk_id_moneda(MONEDA) : .setfk_id_caja(idCaja) : .setfk_id_operario(OPERARIO)
                Assert.True(.guardarGasto())
            End With
        Next
        ' The last expense saved is the one of 2027-01-10.
        Dim idUltimo As Long = Ultimo("gastos")
        Dim gasto As New clsGasto
        gasto.getGasto(idUltimo)
        ' Loading the expense also brings its rubro's description.
        Assert.Equal("Limpieza F", gasto.getdes_gasto_rubro())
        ' The list's row getters read the row getGasto leaves on the shared connection.
        Assert.Equal(20.5, New clsGastos().getimp_gasto())
        ' A fresh list instance also reads the description from that same loaded row.
        Assert.Equal("Gasto F", New clsGastos().getdes_gasto())

        ' Whole months, across the year change.
        Dim gastos As New clsGastos
        ' December 2026 alone holds two expenses. The counts come back as text.
        Assert.Equal("2", gastos.getCantidadGastosPorPeriodo(12, 2026, 12, 2026))
        ' November 2026 to January 2027 spans the year change and holds all three.
        Assert.Equal("3", gastos.getCantidadGastosPorPeriodo(11, 2026, 1, 2027))
        ' December in pesos: 30 + 500 = 530.
        Assert.Equal("530", gastos.getImporteGastosPorPeriodo(12, 2026, 12, 2026))
        ' With a limit of 1, the top rubro is Papelería with 500, ahead of Limpieza with 30 + 20.5
        ' = 50.5.
        Dim top = Filas(gastos.getTopGastosPorRubro_Dataset(New Date(2026, 12, 1), New Date(2027, 1, 31), 1))
        Assert.Equal(1, top.Count)
        Assert.Equal("Papelería F", top(0)("Rubro"))
        gasto.setimp_gasto("25")
        ' The January expense changes to 25, so December to January gives 530 + 25 = 555.
        Assert.True(gasto.actualizarGasto(idUltimo))
        Assert.Equal("555", gastos.getImporteGastosPorPeriodo(12, 2026, 1, 2027))
        Assert.True(gasto.eliminarGasto(idUltimo))
        ' After the delete, a range over 2026 and 2027 counts two.
        Assert.Equal("2", gastos.getCantidadGastosPorPeriodo(1, 2026, 12, 2027))

        ' The daily position: one snapshot, found by its day.
        Dim vsd As New clsValor_Situacion_Diaria
        ' Every figure is set by hand. The later read gives back the situacion set here, 25200.
        vsd.setfec_valor_situacion_diaria("2026-12-31") : vsd.setdolar("1000") : vsd.setdisponibilidad_pesos("5000")
        vsd.setdisponibilidad_cheques("800") : vsd.setdisponibilidad_banco("1200") : vsd.setdisponibilidad_dolares("10")
        vsd.setdisponibilidad("17000") : vsd.setcreditos("300") : vsd.setcreditos_clientes("250") : vsd.setstock("9000")
        vsd.setcheques_emitidos("400") : vsd.setdeudas_proveedores("700") : vsd.setsituacion("25200")
        Assert.True(vsd.guardarVSD())
        ' The snapshot is found by its day, passed as a Date.
        Assert.True(New clsValor_Situacion_Diaria().existeVSD(New Date(2026, 12, 31)))
        Dim idVsd As Long = Ultimo("valores_situacion_diaria")
        vsd.getVSD(idVsd)
        Assert.Equal(25200.0, CDbl(vsd.getsituacion()))
        ' Once deleted, no snapshot is found for that day.
        Assert.True(vsd.eliminarVSD(idVsd))
        Assert.False(New clsValor_Situacion_Diaria().existeVSD(New Date(2026, 12, 31)))
    End Sub

    ' ---------------------------------------------------------------- 7. Bank movements

    <Fact>
    Public Sub MovimientosDeCuentaBancaria_EntreFechaOrdenaPorSemanaIsoEnElCambioDeAno()
        Dim idCuenta As Long = NuevaCuenta("557", NuevoBanco("Banco Semana F"))
        ' 2027-01-01 falls in ISO week 53 of 2026, 2027-01-05 in week 1 of 2027.
        For Each d In {({"2001", "2027-01-05"}), ({"2002", "2027-01-01"})}
            ' The movement dated 01-05 is inserted first, so id order would put it ahead.
            With New clsMovimiento_Cuenta_Bancaria
                .setnro_movimiento_cuenta_bancaria(d(0)) : .setimp_movimiento_cuenta_bancaria("10") : .setfec_movimiento_cuenta_bancaria(d(1))
                .setfk_id_cuenta_bancaria(idCuenta) : .setfk_id_plan_de_cuenta(PLAN) : .settipo_movimiento_cuenta_bancaria("Crédito")
                .setobs_movimiento_cuenta_bancaria("")
                Assert.True(.guardarMovimiento_Cuenta_Bancaria())
            End With
        Next
        ' The range 2026-12-28 to 2027-01-10 holds both movements.
        Dim filasSemana = Filas(New clsMovimientos_Cuentas_Bancarias().getMovimientos_Cuentas_Bancarias_EntreFecha_DataSet("2026-12-28", "2027-01-10", "", idCuenta))
        Assert.Equal(2, filasSemana.Count)
        ' The 01-01 movement comes first because it falls in the earlier ISO week.
        Assert.Equal("2002", filasSemana(0)("Número"))
        Assert.Equal("2001", filasSemana(1)("Número"))
    End Sub

End Class
