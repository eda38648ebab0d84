Imports System.Reflection
Imports NPOI.HSSF.UserModel

''' <summary>
''' The main window's own jobs through
''' frmMenuPrincipal as the program opens it, against the test database. Two brands and two rubros
''' with three cart products, one brand without any, and a default price list of 20%.
''' </summary>
Public Class MenuPrincipalTests
    Implements IDisposable

    ''' <summary>
    ''' Snapshot is taken when the field initialises, before the constructor below changes any
    ''' global, and Dispose replays it; xUnit builds a new instance for each test, so each test gets
    ''' its own snapshot and window.
    ''' </summary>
    Private ReadOnly restaurar As Action = GuardarGlobales()
    Private frm As frmMenuPrincipal

    Public Sub New()
        ' Clears first, so rows left by a run that stopped before Dispose cannot clash with the
        ' fixed 7001-series ids inserted below.
        Limpiar()
        ' The copy is made only when it does not exist yet, so a copy left by an interrupted run
        ' keeps the settings from before it and is not overwritten with the test settings.
        Ejecutar("CREATE TABLE IF NOT EXISTS configuracion_prueba AS SELECT * FROM configuracion_sistema")
        ' The values the tests check: the company name appears in the window title, the image
        ' panel starts shown, and the 5% prompt-payment discount enters Costo Final.
        Ejecutar("UPDATE configuracion_sistema SET nombre_fantasia_empresa = 'Ferretería Sur', pedidos_remotos = false, " &
                 "identificarse_en_pedidos_remotos = false, utilizar_marcas_rubros_en_pedidos_remotos = true, " &
                 "mostrar_imagenes_productos_remotos = true, mostrar_stock_productos_remotos = false, " &
                 "mostrar_stock_detalle_productos_remotos = false, redondear_precios_productos = false, " &
                 "porcentaje_descuento_clientes_pago_termino = 5")
        Ejecutar("INSERT INTO monedas (id_moneda, des_moneda, imp_moneda_precio) VALUES (7001, 'PESO', 1)")
        ' As the default list with 20%, it gives Precio Sin IVA = cost x 1.2, e.g. 1000 -> 1200;
        ' utiliza_porc_producto and utiliza_porc_iva false keep product and VAT percentages out of
        ' that step.
        Ejecutar("INSERT INTO listas_precios (id_lista_precio, des_lista_precio, porc_lista_precio, lista_predeterminada, utiliza_porc_producto, utiliza_porc_iva) VALUES (7001, 'GENERAL', 20, true, false, false)")
        ' Brand 7003 is used only by product 7004, which is not in the cart list, so it must not
        ' reach cboMarcas.
        Ejecutar("INSERT INTO productos_marcas (id_producto_marca, des_producto_marca, porc_precio_producto_marca) VALUES (7001, 'ACME', 0), (7002, 'BETA', 0), (7003, 'SIN USO', 0)")
        Ejecutar("INSERT INTO productos_rubros (id_producto_rubro, des_producto_rubro, porc_precio_producto_rubro) VALUES (7001, 'TORNILLOS', 0), (7002, 'TUERCAS', 0)")
        ' 7004 has TORNILLO in its description but incluir_en_carro_compras false, so a TORNILLO
        ' search finds three rows; TUERCA PARA TORNILLO matches through its description.
        Ejecutar("INSERT INTO productos (id_producto, cod_producto, des_producto, costo_producto, porc_iva_producto, fk_id_producto_rubro, fk_id_producto_marca, fk_id_moneda, discontinuado, incluir_en_carro_compras) VALUES " &
                 "(7001, 'T1', 'TORNILLO CHICO', 1000, 21, 7001, 7001, 7001, false, true), (7002, 'T2', 'TORNILLO GRANDE', 2000, 10.5, 7001, 7002, 7001, false, true), " &
                 "(7003, 'U1', 'TUERCA PARA TORNILLO', 500, 21, 7002, 7001, 7001, false, true), (7004, 'X1', 'TORNILLO VIEJO', 100, 21, 7001, 7003, 7001, false, false)")
        ' Opened only after the inserts, because its Load reads the settings and fills the combos
        ' from these rows.
        frm = AbrirMenuPrincipal()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Disposed explicitly because the window no longer ends the process on Disposed and must
        ' not be left to the finalizer.
        frm.Dispose()
        restaurar()
        Limpiar()
        ' The settings are put back from the copy by replacing every row, and the copy is dropped
        ' so the next constructor saves a fresh one.
        Ejecutar("DELETE FROM configuracion_sistema")
        Ejecutar("INSERT INTO configuracion_sistema SELECT * FROM configuracion_prueba")
        Ejecutar("DROP TABLE configuracion_prueba")
    End Sub

    Private Shared Sub Limpiar()
        ' In this order, cart rows and products are deleted before the currency, list, brand and
        ' rubro rows their fk_ columns point to; each DELETE has no WHERE and empties the whole
        ' table.
        For Each tabla In {"pedidos_carrito", "productos", "productos_marcas", "productos_rubros", "listas_precios", "monedas"}
            Ejecutar("DELETE FROM " & tabla)
        Next
    End Sub

    Private Sub Buscar(ByVal texto As String)
        ' Goes through the Actualizar button as a user would, and the tests read the grid straight
        ' after the click.
        frm.TxtBuscar.Text = texto
        frm.btnActualizar.PerformClick()
    End Sub

    Private Function Columna(ByVal nombre As String) As List(Of Object)
        ' Cell values in grid row order, looked up by column name; an unknown name throws.
        Return frm.Grilla.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells(nombre).Value).ToList
    End Function

    <Fact>
    Public Sub InicioConectaLeeConfiguracionYLlenaCombos()
        Assert.EndsWith("Base: Conectado", frm.lblConexion.Text)
        Assert.Contains("Server: 127.0.0.1.", frm.lblConexion.Text)
        Assert.StartsWith("GESTOR DE PRECIOS Y PEDIDOS - FERRETERÍA SUR - Versión: ", frm.Text)
        Assert.True(Global_MostrarImagenesProductosRemotos)
        Assert.False(frm.Contenedor.Panel2Collapsed)
        ' Only brands and rubros of products in the cart list are offered.
        Assert.Equal({"<TODOS>", "ACME", "BETA"}, frm.cboMarcas.Items.Cast(Of Object))
        Assert.Equal({"<TODOS>", "TORNILLOS", "TUERCAS"}, frm.cboRubros.Items.Cast(Of Object))
    End Sub

    <Fact>
    Public Sub BusquedaCalculaCostoFinalPrecioPublicoYSinIVA()
        ' Globals as a logged-in client's: 10% off each item enters Costo Final, and 30% profit
        ' enters Precio Público.
        Global_DescuentoClienteItems = 10
        Global_PorcGanancia = 30
        Buscar("TORNILLO")
        Assert.Equal({"TORNILLO CHICO", "TORNILLO GRANDE", "TUERCA PARA TORNILLO"}, Columna("Detalle"))
        ' Precio Sin IVA with the default list's 20%: 1200, 2400, 600.
        Assert.Equal({1200.0, 2400.0, 600.0}, Columna("Precio Sin IVA").Select(Function(v) CDbl(v)))
        ' Less the client's 10% per item, then the settings' 5% for prompt payment: 1200 x 0.9 x 0.95 = 1026.
        Assert.Equal({1026.0, 2052.0, 513.0}, Columna("Costo Final").Select(Function(v) Math.Round(CDbl(v), 4)))
        ' Precio Público is Costo Final plus the 30% profit: 1026 x 1.3 = 1333.8, 2052 x 1.3 =
        ' 2667.6.
        Assert.Equal({1333.8, 2667.6, 666.9}, Columna("Precio Público").Select(Function(v) Math.Round(CDbl(v), 4)))
        ' Costo Final with each product's own VAT removed: 1026 / 1.21 = 847.9339, 2052 / 1.105 =
        ' 1857.0136.
        Assert.Equal({847.9339, 1857.0136, 423.9669}, Columna("Costo Final Sin IVA").Select(Function(v) Math.Round(CDbl(v), 4)))
        Assert.Equal("Encontrados: 3. Filtro: TORNILLO.", frm.lblFiltros.Text)
    End Sub

    <Fact>
    Public Sub MarcaYRubroElegidosFiltranEInicioLimpia()
        Buscar("TORNILLO")
        ' Changing the selection refilters at once, with no click on Actualizar; ACME holds T1 and
        ' U1.
        frm.cboMarcas.SelectedItem = "ACME"
        Assert.Equal({"T1", "U1"}, Columna("Código"))
        frm.cboRubros.SelectedItem = "TUERCAS"
        Assert.Equal({"U1"}, Columna("Código"))
        Assert.Equal("Encontrados: 1. Filtro: TORNILLO. Marca: ACME Rubro: TUERCAS", frm.lblFiltros.Text)
        ' <TODOS> is no brand: the filter goes.
        frm.cboMarcas.SelectedItem = "<TODOS>"
        frm.cboRubros.SelectedItem = "<TODOS>"
        ' The search text is kept, so clearing both combos brings back all three rows.
        Assert.Equal(3, frm.Grilla.RowCount)

        frm.btnInicio.PerformClick()
        Assert.Equal(0, frm.Grilla.RowCount)
        Assert.Equal("INICIO", frm.lblFiltros.Text)
        ' The placeholder is set, and cleared again as the box takes the focus.
        Assert.Equal("", frm.TxtBuscar.Text)
        ' The Agregar column is added again, once, by the next search.
        Buscar("")
        ' Counting by name also catches a second column named Agregar, which Columns("Agregar")
        ' would not show.
        Assert.Equal(1, frm.Grilla.Columns.Cast(Of DataGridViewColumn).Count(Function(c) c.Name = "Agregar"))
    End Sub

    <Fact>
    Public Sub BotonesOcultanCostosYPanelDeImagen()
        Buscar("TORNILLO")
        ' The button toggles: the first click hides the cost column and relabels itself, the
        ' second click shows it again.
        frm.btnOcultarCostos.PerformClick()
        Assert.False(frm.Grilla.Columns("Costo Final").Visible)
        Assert.Equal("Mostrar Costos", frm.btnOcultarCostos.Text)
        frm.btnOcultarCostos.PerformClick()
        Assert.True(frm.Grilla.Columns("Costo Final").Visible)
        ' The panel starts shown, as the first test checks, so the first click collapses it.
        frm.btnMostrarImagen.PerformClick()
        Assert.True(frm.Contenedor.Panel2Collapsed)
        Assert.Equal("Mostrar", frm.btnMostrarImagen.Text)
        frm.btnMostrarImagen.PerformClick()
        Assert.False(frm.Contenedor.Panel2Collapsed)
    End Sub

    <Fact>
    Public Sub ExportaLaGrillaAUnaPlanillaXls()
        ' A profile folder unique to this run, so the Single below cannot pick up a file from an
        ' earlier export.
        Dim perfil = IO.Path.Combine(IO.Path.GetTempPath(), "perfil_" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(IO.Path.Combine(perfil, "desktop"))
        Dim anterior = Environment.GetEnvironmentVariable("UserProfile")
        ' The export writes into the desktop folder under UserProfile; pointing the variable here
        ' keeps the file inside the temporary folder.
        Environment.SetEnvironmentVariable("UserProfile", perfil)
        Try
            ' With an empty grid nothing is asked and nothing written.
            Assert.Empty(Responder(DialogResult.Yes, Sub() frm.btnExcel.PerformClick()))
            Buscar("TORNILLO")
            Dim titulos = Responder(DialogResult.Yes, Sub() frm.btnExcel.PerformClick())
            Assert.Equal("Confirmar", titulos(0))
            ' Single also checks that exactly one spreadsheet was written.
            Dim archivo = IO.Directory.GetFiles(IO.Path.Combine(perfil, "desktop"), "ListadoPrecios_*.xls").Single
            Dim hoja = New HSSFWorkbook(IO.File.OpenRead(archivo)).GetSheetAt(0)
            Assert.Equal({"CODIGO", "DETALLE", "RUBRO", "MARCA", "NETO", "FINAL"}, hoja.GetRow(0).Cells.Select(Function(c) c.StringCellValue))
            Assert.Equal("TORNILLO GRANDE", hoja.GetRow(2).GetCell(1).StringCellValue)
            Assert.Equal("BETA", hoja.GetRow(2).GetCell(3).StringCellValue)
            ' Costo Final less the settings' 5% for prompt payment, and without its 10.5% VAT.
            Assert.Equal(2400 * 0.95 / 1.105, hoja.GetRow(2).GetCell(4).NumericCellValue, 6)
            Assert.Equal(2400 * 0.95, hoja.GetRow(2).GetCell(5).NumericCellValue, 6)
            Assert.Equal("U1", hoja.GetRow(3).GetCell(0).StringCellValue)
            ' A header row plus three products, in grid order: row 2 is TORNILLO GRANDE and row 3
            ' is U1.
            Assert.Equal(4, hoja.PhysicalNumberOfRows)
            Assert.Equal("Terminado", frm.lblProgreso.Text)
        Finally
            ' Put back in Finally, so a failed assertion does not leave the process's profile
            ' redirected.
            Environment.SetEnvironmentVariable("UserProfile", anterior)
            IO.Directory.Delete(perfil, True)
        End Try
    End Sub

    <Fact>
    Public Sub AcercaDeAbreLaPresentacion()
        ' Every modal window opened by the menu item is closed with OK; a count of one means
        ' exactly one opened.
        Dim titulos = Responder(DialogResult.OK, Sub() frm.MenuItemACercaDe.PerformClick())
        Assert.Equal(1, titulos.Count)
    End Sub

    <Fact>
    Public Sub RelojVuelveAVerificarLaConexionYElCarrito()
        ' Two cart lines with quantities 1 and 3: the button must show 2, the number of lines and
        ' not the units.
        Ejecutar("INSERT INTO pedidos_carrito (fk_id_cliente, fk_id_producto, can_pedido) VALUES (7001, 7001, 1), (7001, 7002, 3)")
        Global_idCliente = 7001
        frm.lblConexion.Text = ""
        ' The clock is stopped by AbrirMenuPrincipal, so its private counter and handler are
        ' reached by reflection and ticks are run by hand.
        Dim contador = GetType(frmMenuPrincipal).GetField("contadorSegundos", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim tic = GetType(frmMenuPrincipal).GetMethod("Reloj_Tick", BindingFlags.NonPublic Or BindingFlags.Instance)
        ' From 118, the first tick leaves the blanked label alone; the second refreshes connection
        ' and cart and sets the counter back to 0.
        contador.SetValue(frm, 118)
        tic.Invoke(frm, {frm.Reloj, EventArgs.Empty})
        Assert.Equal("", frm.lblConexion.Text)
        tic.Invoke(frm, {frm.Reloj, EventArgs.Empty})
        Assert.EndsWith("Base: Conectado", frm.lblConexion.Text)
        Assert.Equal("          Carrito  (2)", frm.btnPedidos.Text)
        Assert.Equal(0, contador.GetValue(frm))
    End Sub

    <Fact>
    Public Sub ErrorCapturadoQuedaEnElArchivoDeErrores()
        ' Length of the file before the click, or 0 when it does not exist yet, so only what this
        ' test appends is checked.
        Dim antes = If(IO.File.Exists("ErroresSistema.txt"), IO.File.ReadAllText("ErroresSistema.txt").Length, 0)
        ' Inicio before any search has no Agregar column to remove.
        frm.btnInicio.PerformClick()
        Dim nuevo = IO.File.ReadAllText("ErroresSistema.txt").Substring(antes)
        ' The failure is caught instead of thrown: one entry with a timestamp and the message, any
        ' lines after it, then the form and the handler name, ending in CRLF.
        Assert.Matches("^\d{4}-\d\d-\d\d \d\d:\d\d:\d\d Index was out of range(?s).* frmMenuPrincipal btnInicio_Click\r\n$", nuevo)
    End Sub

End Class
