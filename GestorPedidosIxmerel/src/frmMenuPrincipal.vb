' Runs the main window of a price and order browser: on load it applies regional formats, checks
' the database connection (offering a retry loop), copies system settings into globals, fills the
' brand and category combos and, when remote orders are on, asks the user to log in. llenarGrilla
' is the hub: the search box, the combos, the refresh button and the margin dialog all call it to
' bind the product list and compute the cost, public price and pre-tax cost of each row. Grid
' clicks and double clicks open the add-to-cart dialog for the current row, and every dialog that
' can change the cart is followed by actualizarCarrito to refresh the cart button. A timer repeats
' the connection check periodically, and exportarExcel copies the visible list into a spreadsheet.
Imports ModuloDefinicionesDeClases
Imports ClasesGestionIntegral

Public Class frmMenuPrincipal

    'variables
    Dim myDataset As DataSet
    ''' <summary>
    ''' Form-level loop counters: llenarRubros, llenarMarcas and llenarGrilla loop with i and
    ''' exportarExcel loops with j, so none of these loops may call another of them.
    ''' </summary>
    Dim i As Integer
    Dim j As Integer
    ''' <summary>
    ''' Filter ids that llenarGrilla resets to 0 on every refresh and only overwrites when the combo
    ''' text matches a known brand or category.
    ''' </summary>
    Dim idRubro As Int64 = 0
    Dim idMarca As Int64 = 0
    ''' <summary>
    ''' Connection object used only by verificarConexionServerDatos, which opens it and closes it
    ''' again straight away.
    ''' </summary>
    Dim conn As New ClasesConexionGestionIntegral.clsConectarPostgreSQL
    ''' <summary>
    ''' Guards for the combos' SelectedIndexChanged handlers: they are False while llenarMarcas or
    ''' llenarRubros adds items and sets the text, so a selection change raised during filling does
    ''' not trigger llenarGrilla.
    ''' </summary>
    Dim MarcasLlenas As Boolean = False
    Dim RubrosLlenos As Boolean = False
    ''' <summary>
    ''' Text of the active filters, rebuilt by llenarGrilla and shown in lblFiltros together with
    ''' the row count.
    ''' </summary>
    Dim strFiltros As String
    ''' <summary>
    ''' Image name of the selected row, set by Grilla_SelectionChanged and handed to frmImagen by
    ''' the enlarge handlers; it is reset to empty on every selection change.
    ''' </summary>
    Dim strNombreImagen As String = ""
    ''' <summary>
    ''' True once the "Agregar" image column has been added to the grid, so repeated refreshes add
    ''' it only once; btnInicio_Click removes the column and clears the flag.
    ''' </summary>
    Dim ColumnaAgregada As Boolean = False
    ''' <summary>
    ''' Tick counter for Reloj_Tick, reset to 0 after each connection check.
    ''' </summary>
    Dim contadorSegundos As Int32 = 0
    ''' <summary>
    ''' Number of Reloj ticks between two connection checks; the check fires when contadorSegundos
    ''' reaches exactly this value.
    ''' </summary>
    Dim tiempoCheckeoSegundos As Int32 = 120
    ''' <summary>
    ''' Bold copy of the grid font, created on the first llenarGrilla call and reused for both price
    ''' columns on later refreshes.
    ''' </summary>
    Dim fontPrecios As Drawing.Font


    'Funciones
    Private Sub frmMenuPrincipal_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        End
    End Sub


    ''' <summary>
    ''' Enter in the search box runs the search; other keys only edit the text.
    ''' </summary>
    Private Sub TxtBuscar_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TxtBuscar.KeyDown
        Try
            If e.KeyValue = Keys.Enter Then
                llenarGrilla()
            End If

        Catch ex As Exception
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "TxtBuscar_KeyDown")
        End Try
    End Sub

    ''' <summary>
    ''' Load runs in a fixed order: culture first, then the connection check, then reading settings
    ''' into globals. The globals are read only after a successful check because the combos, the
    ''' image panel and the login all depend on them.
    ''' </summary>
    Private Sub frmMenuPrincipal_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try

            lblProgreso.Text = ""
            BarraDeProgreso.Visible = False

            btnLoguin.Visible = False


            Me.Text = "GESTOR DE PRECIOS Y PEDIDOS - "
            ' Sets the thread culture before anything is formatted, so every later number and date
            ' on this thread uses the separators chosen in cambiarConfiguracionRegional.
            cambiarConfiguracionRegional()

CheckConexion:
            'Check Conexion
10:
            ' The check runs again from the label each time the user picks Retry, with no limit;
            ' Cancel closes the form.
            If verificarConexionServerDatos() = True Then
                ' The title gets the company name and version only after a successful connection,
                ' because the name is read through the same configuration source.
                Me.Text = Me.Text + clsConfiguracionSistema.getnombre_fantasia_empresa.ToUpper
                Me.Text = Me.Text & " - Versión: " & Application.ProductVersion
            Else
                If MessageBox.Show("Existe algun problema con la conexión. " & "Server: " & GetServerConexionDatos() & ".", "Error", MessageBoxButtons.RetryCancel, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.Retry Then
                    GoTo CheckConexion
                Else
                    ' Close does not leave Load by itself, so Load is left here.
                    Me.Close()
                    Exit Sub
                End If

            End If

            ' Copies the configuration flags into globals once per load; llenarGrilla, the grid
            ' handlers and the image panel read these globals rather than the configuration.
            Global_PedidosRemotos = clsConfiguracionSistema.getpedidos_remotos
            Global_IdentificarsePedidosRemotos = clsConfiguracionSistema.getidentificarse_en_pedidos_remotos
            Global_UtilizarMarcasRubros = clsConfiguracionSistema.getutilizar_marcas_rubros_en_pedidos_remotos
            Global_MostrarImagenesProductosRemotos = clsConfiguracionSistema.getmostrar_imagenes_productos_remotos
            Global_MostrarStockDetalle = clsConfiguracionSistema.getmostrar_stock_detalle_productos_remotos
            Global_MostrarStockNumero = clsConfiguracionSistema.getmostrar_stock_productos_remotos
            Global_MostrarColumnaProductoSinIVA = clsConfiguracionSistema.getmostrar_columna_producto_sin_iva
            Global_PorcDescuentoPagoTermino = clsConfiguracionSistema.getporcentaje_descuento_clientes_pago_termino


            'llenar Combos
            llenarMarcas()
            llenarRubros()


            ' With images turned off, the image panel is collapsed and its toggle button hidden,
            ' so the user cannot reopen it.
            If Global_MostrarImagenesProductosRemotos = True Then
                Contenedor.Panel2Collapsed = False
            Else
                Contenedor.Panel2Collapsed = True
                btnMostrarImagen.Visible = False
            End If

            ' frmLogin is modal; after it closes, a nonzero Global_idCliente is taken as a
            ' successful login and reveals the order, password and margin menus, adds the customer
            ' name and tax id to the title and shows the cart count.
            If Global_PedidosRemotos = True Then
                Dim frmLogin As New frmLogin
                frmLogin.StartPosition = FormStartPosition.CenterScreen
                frmLogin.ShowDialog()
                frmLogin.Dispose()

                If Global_idCliente <> 0 Then
                    btnPedidos.Visible = True
                    btnPedidos.Visible = True
                    MenuListadoPedidos.Visible = True
                    sepListadoPedidos.Visible = True
                    btnInicio.Visible = True
                    MenuCambiarGanancia.Visible = True
                    MenuCambiarContraseña.Visible = True
                    sepCambiarContrasena.Visible = True
                    btnLoguin.Visible = False

                    Me.Text = Me.Text & " - Cliente: " & Global_strRazonSocial
                    Me.Text = Me.Text & " - CUIT: " & Global_strCUIT

                    actualizarCarrito()
                Else
                    ' A failed or cancelled login leaves the login button visible so
                    ' btnLoguin_Click can retry later.
                    btnLoguin.Visible = True

                End If

            End If




            ' The timer starts only after the whole load has succeeded, so periodic connection
            ' checks never overlap the startup check.
            Reloj.Enabled = True

            Me.Cursor = Cursors.Default
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "frmMenuPrincipal_Load")
        End Try
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Returns True only when the connection opens; the status label is rewritten in stages and the
    ''' status bar is refreshed between them so each stage is painted while the handler is still
    ''' running.
    ''' </summary>
    Private Function verificarConexionServerDatos() As Boolean


        Try

            verificarConexionServerDatos = False

            lblConexion.Text = "Estado: Verificando..."
            BarraDeEstado.Refresh()

            lblConexion.Text = "Internet: No Verificado. "
            BarraDeEstado.Refresh()


            lblConexion.Text = lblConexion.Text + "Server: " & GetServerConexionDatos() & "."

            ' Passes an empty string to openConection and, on success, closes the connection at
            ' once, because only reachability is being tested.
            If conn.openConection("") = False Then

                lblConexion.Text = lblConexion.Text + vbLf

                lblConexion.Text = lblConexion.Text + "Base: Error"

            Else
                conn.closeConection()

                lblConexion.Text = lblConexion.Text + vbLf

                lblConexion.Text = lblConexion.Text + "Base: Conectado"

                verificarConexionServerDatos = True
            End If

        Catch ex As Exception
            ' Any exception counts as no connection: the function returns False and the label
            ' shows the error state and the server name.
            verificarConexionServerDatos = False

            lblConexion.Text = "Estado: Error"

            lblConexion.Text = lblConexion.Text + vbLf

            lblConexion.Text = lblConexion.Text + "Server: " & GetServerConexionDatos()

            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "verificarConexionServerDatos")
        End Try

        ' Runs after the Try so the final label text is painted whether the check succeeded,
        ' failed or threw.
        BarraDeEstado.Refresh()
    End Function

    ''' <summary>
    ''' Sets the cart button caption and icon from the number of orders of the logged-in customer.
    ''' With no customer (Global_idCliente = 0) it shows zero without querying; a count of 3 yields
    ''' the caption "Carrito  (3)" with the full-cart icon.
    ''' </summary>
    Public Sub actualizarCarrito()

        Try

            If Global_idCliente = 0 Then
                btnPedidos.Text = "          Carrito  (0)"
                btnPedidos.Image = My.Resources.shoppingcart48

                btnPedidos.Text = "          Carrito  (0)"
                btnPedidos.Image = My.Resources.shoppingcart48

            Else
                Dim intCantidadPedidos As Int32 = clsPedidos_Carrito.getCantidadPedidos(Global_idCliente)

                If intCantidadPedidos = 0 Then
                    btnPedidos.Image = My.Resources.shoppingcart48
                    btnPedidos.Text = "          Carrito  (0)"

                    btnPedidos.Image = My.Resources.shoppingcart48
                    btnPedidos.Text = "          Carrito  (0)"
                Else
                    btnPedidos.Text = "          Carrito  (" & intCantidadPedidos & ")"
                    btnPedidos.Image = My.Resources.shoppingcart_full48

                    btnPedidos.Text = "          Carrito  (" & intCantidadPedidos & ")"
                    btnPedidos.Image = My.Resources.shoppingcart_full48
                End If



            End If



        Catch ex As Exception
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "actualizarCarrito")
        End Try

    End Sub

    ''' <summary>
    ''' Fills the brand and then the category combo in the same order as Load, logging any error
    ''' instead of raising it.
    ''' </summary>
    Private Sub cargarCombosInicio()


        Try

            'llenar Combos
            llenarMarcas()
            llenarRubros()


        Catch ex As Exception
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "cambiarConfiguracionRegional")
        End Try

    End Sub

    Private Sub llenarRubros()

        Try
            Me.Cursor = Cursors.WaitCursor
            ' Cleared before filling and set again only on success, so if loading throws the flag
            ' stays False and category changes never refresh the grid.
            RubrosLlenos = False

            Dim dsRubros_Productos As DataSet = clsProductos_Rubros.getRubros_Productos_EnCarroCompras_DataSet

            Me.cboRubros.ComboBox.Items.Add("<TODOS>")

            For i = 0 To dsRubros_Productos.Tables("TablaMultiple").Rows.Count - 1
                Me.cboRubros.ComboBox.Items.Add(dsRubros_Productos.Tables("TablaMultiple").Rows(i)("Descripción"))
            Next i

            cboRubros.ComboBox.Text = "<TODOS>"

            RubrosLlenos = True
            Me.Cursor = Cursors.Default

        Catch ex As Exception
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "llenarRubros")
        End Try
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub llenarMarcas()

        Try
            Me.Cursor = Cursors.WaitCursor
            MarcasLlenas = False

            Dim dsMarcas_Productos As DataSet = clsProductos_Marcas.getMarcas_Productos_EnCarroCompras_DataSet

            Me.cboMarcas.ComboBox.Items.Add("<TODOS>")
            For i = 0 To dsMarcas_Productos.Tables("TablaMultiple").Rows.Count - 1
                Me.cboMarcas.ComboBox.Items.Add(dsMarcas_Productos.Tables("TablaMultiple").Rows(i)("Descripción"))
            Next i

            Me.cboMarcas.ComboBox.Text = "<TODOS>"

            MarcasLlenas = True

            Me.Cursor = Cursors.Default

        Catch ex As Exception
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "llenarMarcas")
        End Try
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Starts from the es-AR culture but replaces the decimal and group separators for both numbers
    ''' and currency. With the "N2" format, 1234.5 is shown as "1,234.50", and dates use
    ''' day/month/year with a 24-hour time.
    ''' </summary>
    Private Sub cambiarConfiguracionRegional()

        Try
            System.Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-AR")

            System.Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortDatePattern = "dd/MM/yyyy"
            System.Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortTimePattern = "HH:mm"


            System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.CurrencyDecimalSeparator = "."
            System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.CurrencyGroupSeparator = ","

            System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator = "."
            System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberGroupSeparator = ","

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "cambiarConfiguracionRegional")
        End Try

    End Sub

    Private Sub MenuItemSalir_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemSalir.Click
        Me.Close()
    End Sub

    Private Sub btnActualizar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnActualizar.Click

        llenarGrilla()
    End Sub

    ''' <summary>
    ''' Builds the filters from the search box and combos, binds the product table, sets the column
    ''' layout and then rewrites the computed price columns of every row. When
    ''' Global_IdentificarsePedidosRemotos is set and no customer is logged in, it leaves the grid
    ''' unchanged and only shows a warning.
    ''' </summary>
    Private Sub llenarGrilla()

        Try

            If Global_IdentificarsePedidosRemotos = True Then
                If Global_idCliente = 0 Then
                    MessageBox.Show("Debe Identificarse para visualizar la Lista de Precios. !!", "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
            End If

            Dim Busqueda As String = ""

            Me.Cursor = Cursors.WaitCursor

            lblFiltros.Text = ""

            ' The placeholder "BÚSQUEDA RÁPIDA" counts the same as an empty box, so Busqueda stays
            ' "" and no text filter is sent.
            If Me.TxtBuscar.Text = "" Or Me.TxtBuscar.Text = "BÚSQUEDA RÁPIDA" Then
                strFiltros = "Filtro: <Ninguno>."
            Else
                strFiltros = "Filtro: " & Me.TxtBuscar.Text & "."
                Busqueda = Me.TxtBuscar.Text
            End If



            idMarca = 0
            idRubro = 0
            Dim continuar As Boolean = True


            If Me.cboMarcas.Text <> "" Then
                If clsProducto_Marca.esMarcaProductoRepetido(Me.cboMarcas.Text) = True Then
                    idMarca = clsProducto_Marca.getid_producto_marca
                    strFiltros = strFiltros & " Marca: " & Me.cboMarcas.Text
                End If
            End If


            If Me.cboRubros.Text <> "" Then
                ' Same lookup-then-getter pairing for the category; a False result keeps idRubro
                ' at 0.
                If clsProducto_Rubro.esRubroProductoRepetido(Me.cboRubros.Text) = True Then
                    idRubro = clsProducto_Rubro.getid_producto_rubro
                    strFiltros = strFiltros & " Rubro: " & Me.cboRubros.Text
                End If

            End If

            ' The price list and rounding settings are read on each refresh and passed to the
            ' query, so changes made elsewhere apply on the next search.
            Dim idListaPrecio As Int64 = clsLista_Precio.getIDListaPrecioPredeterminada
            Dim utiliza_porc_producto As Boolean = clsLista_Precio.getutiliza_porc_producto
            Dim utiliza_porc_iva As Boolean = clsLista_Precio.getutiliza_porc_iva
            Dim redondear_precios_productos As Boolean = clsConfiguracionSistema.getredondear_precios_productos
            Dim tipo_redondeo As String = clsConfiguracionSistema.getTipoRedondeo

            Grilla.DataSource = clsProductos.getProductosRemotoIxmerel_DataSet(Busqueda, idRubro, idMarca, utiliza_porc_producto, redondear_precios_productos, tipo_redondeo, utiliza_porc_iva)
            Grilla.DataMember = "TablaMultiple"

            ' The image column is added after binding, so it stays in the grid across rebinds; the
            ' flag prevents a second "Agregar" column on later refreshes.
            If ColumnaAgregada = False Then
                Dim boton As New DataGridViewImageColumn

                boton.HeaderText = "Agregar"
                boton.Name = "Agregar"
                boton.Width = 60
                boton.ImageLayout = DataGridViewImageCellLayout.Zoom
                boton.Image = My.Resources.add16
                Me.Grilla.Columns.Add(boton)

                ColumnaAgregada = True
            End If

            Me.Grilla.RowHeadersWidth = 25
            Me.Grilla.ColumnHeadersHeight = 40

            Me.Grilla.Columns("ID").Visible = False

            Me.Grilla.Columns("IVA").Visible = False

            Me.Grilla.Columns("Código").Width = 100


            Me.Grilla.Columns("Costo Final").Width = 90
            Me.Grilla.Columns("Costo Final").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            Me.Grilla.Columns("Costo Final").DefaultCellStyle.Format = Global_FormatoDecimalesConSeparadorDeMilesConDecimales
            ' The cost column's visibility follows the caption of btnOcultarCostos: "Mostrar
            ' Costos" means costs are hidden, so a new search keeps whatever the user chose last.
            If btnOcultarCostos.Text = "Mostrar Costos" Then
                Me.Grilla.Columns("Costo Final").Visible = False
            End If


            If Global_MostrarImagenesProductosRemotos = True Then
                Me.Grilla.Columns("Detalle").Width = 290
                Me.Grilla.Columns("Marca").Width = 140
                Me.Grilla.Columns("Rubro").Width = 140
            Else
                Me.Grilla.Columns("Detalle").Width = 360
                Me.Grilla.Columns("Marca").Width = 180
                Me.Grilla.Columns("Rubro").Width = 180
            End If
            

            Me.Grilla.Columns("Precio Con IVA").Width = 90
            Me.Grilla.Columns("Precio Con IVA").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            Me.Grilla.Columns("Precio Con IVA").DefaultCellStyle.Format = Global_FormatoDecimalesConSeparadorDeMilesConDecimales
            Me.Grilla.Columns("Precio Con IVA").Visible = False


            Me.Grilla.Columns("Precio Sin IVA").Visible = False


            If fontPrecios Is Nothing Then fontPrecios = New Drawing.Font(Grilla.Font, Drawing.FontStyle.Bold)
            Me.Grilla.Columns("Precio Con IVA").DefaultCellStyle.Font = fontPrecios


            Me.Grilla.Columns("Precio Público").Width = 90
            Me.Grilla.Columns("Precio Público").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            Me.Grilla.Columns("Precio Público").DefaultCellStyle.Format = Global_FormatoDecimalesConSeparadorDeMilesConDecimales
            Me.Grilla.Columns("Precio Público").DefaultCellStyle.Font = fontPrecios

            Me.Grilla.Columns("Costo Final Sin IVA").Visible = False


            Me.Grilla.Columns("Imagen").Visible = False

            If Global_MostrarStockDetalle = True Then
                Me.Grilla.Columns("Detalle Stock").Width = 85
                Me.Grilla.Columns("Detalle Stock").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            Else
                Me.Grilla.Columns("Detalle Stock").Visible = False
            End If

            If Global_MostrarStockNumero = True Then
                Me.Grilla.Columns("Stock").Width = 65
                Me.Grilla.Columns("Stock").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                Me.Grilla.Columns("Stock").DefaultCellStyle.Format = Global_FormatoDecimalesConSeparadorDeMilesConDecimales
            Else
                Me.Grilla.Columns("Stock").Visible = False
            End If

            ' Hiding brand and category overrides the widths set above and gives the detail column
            ' 700 whatever the image setting.
            If Global_UtilizarMarcasRubros = False Then
                Me.Grilla.Columns("Marca").Visible = False
                Me.Grilla.Columns("Rubro").Visible = False

                Me.Grilla.Columns("Detalle").Width = 700
            End If

            ' Turns the margin percentage into a multiplier: a Global_PorcGanancia of 30 gives
            ' 1.3.
            Dim porcGanancia As Double = (Global_PorcGanancia / 100) + 1
            Dim costoFinal As Double

            ' For each row both discounts are applied in sequence to the pre-tax price, then the
            ' margin and VAT are derived from the result. Example: Precio Sin IVA 1000 with a 10%
            ' customer discount gives 900, a further 5% early-payment discount gives 855 (Costo
            ' Final), a 1.3 margin gives a Precio Público of 1111.5, and IVA 21 gives a Costo
            ' Final Sin IVA of 855 / 1.21 ≈ 706.61.
            For i = 0 To Me.Grilla.RowCount - 1


                costoFinal = Me.Grilla.Rows(i).Cells("Precio Sin IVA").Value

                costoFinal -= costoFinal * Global_DescuentoClienteItems / 100

                costoFinal -= costoFinal * Global_PorcDescuentoPagoTermino / 100

                Me.Grilla.Rows(i).Cells("Costo Final").Value = costoFinal


                ' The public price is computed from the Costo Final just written to the cell, so
                ' it already includes both discounts.
                Me.Grilla.Rows(i).Cells("Precio Público").Value = (Me.Grilla.Rows(i).Cells("Costo Final").Value) * porcGanancia

                Dim porcIVA As Double = (Me.Grilla.Rows(i).Cells("IVA").Value / 100) + 1

                Dim costoSinIVA As Double


                costoSinIVA = costoFinal / porcIVA


                Me.Grilla.Rows(i).Cells("Costo Final Sin IVA").Value = costoSinIVA

            Next i

            ' The count shown comes from the grid after binding, followed by the filters that were
            ' actually applied.
            lblFiltros.Text = "Encontrados: " & Me.Grilla.RowCount & ". " & strFiltros
            BarraDeEstado.Refresh()
            Grilla.Focus()

        Catch ex As Exception
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "llenarGrilla")
        End Try
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub btnMarcas_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMarcas.Click

        Try


        Catch ex As Exception
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "btnMarcas_Click")
        End Try

    End Sub

    ''' <summary>
    ''' Refreshes the list on each brand change once llenarMarcas has finished filling the combo.
    ''' </summary>
    Private Sub cboMarcas_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboMarcas.SelectedIndexChanged

        Try

            If MarcasLlenas Then
                llenarGrilla()
            End If

        Catch ex As Exception
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "cboMarcas_SelectedIndexChanged")
        End Try

    End Sub

    ''' <summary>
    ''' Refreshes the list on each category change once llenarRubros has finished filling the combo.
    ''' </summary>
    Private Sub cboRubros_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboRubros.SelectedIndexChanged

        Try

            If RubrosLlenos Then
                llenarGrilla()

            End If
        Catch ex As Exception
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "cboRubros_SelectedIndexChanged")
        End Try

    End Sub

    Private Sub MenuItemACercaDe_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemACercaDe.Click

        Try

            Dim frmSplash As New frmSplashScreen
            frmSplash.StartPosition = FormStartPosition.CenterScreen
            frmSplash.ShowDialog()
            frmSplash.Dispose()

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "MenuItemACercaDe_Click")
        End Try

    End Sub

    ''' <summary>
    ''' A double click on any cell opens the add dialog for the current row, but only when remote
    ''' orders are on and a customer is logged in; the cart caption is refreshed afterwards.
    ''' </summary>
    Private Sub Grilla_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Grilla.DoubleClick

        Try


            If Global_PedidosRemotos = True Then

                If Global_idCliente = 0 Then
                    MessageBox.Show("Debe estar logueado para acceder al Módulo de Pedidos", "Necesita Identificarse", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    abrirAgregarProductoDesdeListado(Me.Grilla)

                    actualizarCarrito()
                End If

            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "Grilla_DoubleClick")
        End Try

    End Sub

    ''' <summary>
    ''' Opens the add-to-cart dialog for the grid's current row, filling it with that row's ID,
    ''' code, brand, category and detail. It checks login again itself, so it can be called from
    ''' both the click and double-click handlers without relying on their checks.
    ''' </summary>
    Private Sub abrirAgregarProductoDesdeListado(ByVal grilla As DataGridView)

        Try
            If Not IsNothing(grilla.CurrentCell) Then

                If Global_PedidosRemotos = True Then

                    If Global_idCliente = 0 Then
                        MessageBox.Show("Debe estar logueado para acceder al Módulo de Pedidos", "Necesita Identificarse", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        Dim frmAltaEditarPedidoCarrito As New frmAltaEditarPedidoCarrito

                        frmAltaEditarPedidoCarrito.esAlta = True
                        frmAltaEditarPedidoCarrito.idProducto = grilla.Rows(grilla.CurrentCell.RowIndex).Cells("ID").Value
                        frmAltaEditarPedidoCarrito.strCodProducto = grilla.Rows(grilla.CurrentCell.RowIndex).Cells("Código").Value
                        frmAltaEditarPedidoCarrito.strDesMarcaProducto = grilla.Rows(grilla.CurrentCell.RowIndex).Cells("Marca").Value
                        frmAltaEditarPedidoCarrito.strDesRubroProducto = grilla.Rows(grilla.CurrentCell.RowIndex).Cells("Rubro").Value
                        frmAltaEditarPedidoCarrito.strDesProducto = grilla.Rows(grilla.CurrentCell.RowIndex).Cells("Detalle").Value

                        ' The dialog is modal, so the fields are read and the form disposed only
                        ' after the user closes it, and focus then returns to the search box.
                        frmAltaEditarPedidoCarrito.ShowDialog()
                        frmAltaEditarPedidoCarrito.Dispose()

                        Me.TxtBuscar.Focus()

                    End If
                End If
            End If

        Catch ex As Exception
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "Grilla_DoubleClick")
        End Try

    End Sub

    ''' <summary>
    ''' Repeats the login step of Load on demand: a nonzero Global_idCliente after the modal login
    ''' shows the order menus, appends the customer to the title and refreshes the cart; otherwise
    ''' the login button stays visible.
    ''' </summary>
    Private Sub btnLoguin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoguin.Click

        Try


            If Global_PedidosRemotos = True Then

                Dim frmLogin As New frmLogin
                frmLogin.StartPosition = FormStartPosition.CenterScreen
                frmLogin.ShowDialog()
                frmLogin.Dispose()

                'Actualizar

                If Global_idCliente <> 0 Then
                    btnPedidos.Visible = True
                    MenuListadoPedidos.Visible = True
                    sepListadoPedidos.Visible = True
                    btnPedidos.Visible = True
                    MenuCambiarContraseña.Visible = True
                    MenuCambiarGanancia.Visible = True
                    sepCambiarContrasena.Visible = True
                    btnInicio.Visible = True
                    btnLoguin.Visible = False

                    Me.Text = Me.Text & " - Cliente: " & Global_strRazonSocial
                    Me.Text = Me.Text & " - CUIT: " & Global_strCUIT

                    actualizarCarrito()
                Else
                    btnLoguin.Visible = True
                End If

            End If

        Catch ex As Exception
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "btnLoguin_Click")
        End Try

    End Sub

    ''' <summary>
    ''' The button's Checked state decides whether the image panel is shown, and its caption is
    ''' switched to offer the opposite action.
    ''' </summary>
    Private Sub btnMostrarImagen_Click(sender As Object, e As EventArgs) Handles btnMostrarImagen.Click

        Try

            If btnMostrarImagen.Checked = True Then
                Contenedor.Panel2Collapsed = False
                btnMostrarImagen.Text = "Ocultar"
            Else
                Contenedor.Panel2Collapsed = True
                btnMostrarImagen.Text = "Mostrar"
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "btnMarca_Click")
        End Try

    End Sub

    ''' <summary>
    ''' Opens the order form modally and disposes it once it is closed.
    ''' </summary>
    Private Sub btnCarrito_Click(sender As Object, e As EventArgs)

        Try

            Dim frmAltaPedido As New frmAltaPedido
            frmAltaPedido.StartPosition = FormStartPosition.CenterScreen
            frmAltaPedido.ShowDialog()
            frmAltaPedido.Dispose()

        Catch ex As Exception
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "MenuConfirmarPedido_Click")
        End Try

    End Sub

    ''' <summary>
    ''' Opens the password change form modally and disposes it afterwards.
    ''' </summary>
    Private Sub MenuCambiarContraseña_Click(sender As Object, e As EventArgs) Handles MenuCambiarContraseña.Click

        Try

            Dim frmCambiarContraseña As New frmCambiarContrasena
            frmCambiarContraseña.StartPosition = FormStartPosition.CenterScreen
            frmCambiarContraseña.ShowDialog()
            frmCambiarContraseña.Dispose()

        Catch ex As Exception
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "MenuCambiarContraseña_Click")
        End Try

    End Sub

    ''' <summary>
    ''' Opens a non-modal image window for the name saved by Grilla_SelectionChanged; nothing opens
    ''' when the grid has no current cell, and the name may be empty when the row has no image.
    ''' </summary>
    Private Sub btnAmpliar_Click(sender As Object, e As EventArgs) Handles btnAmpliar.Click

        Try

            Me.Cursor = Cursors.WaitCursor

            If Not IsNothing(Grilla.CurrentCell) Then

                Dim frmImagen As New frmImagen
                frmImagen.strNombreImagen = strNombreImagen
                frmImagen.Text = "Imagen"
                frmImagen.Show()

            End If
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "btnAmpliar_Click")
        End Try
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Clicking the preview behaves exactly like the enlarge button.
    ''' </summary>
    Private Sub imagenProducto_Click(sender As Object, e As EventArgs) Handles imagenProducto.Click

        Try

            Me.Cursor = Cursors.WaitCursor

            If Not IsNothing(Grilla.CurrentCell) Then

                Dim frmImagen As New frmImagen
                frmImagen.strNombreImagen = strNombreImagen
                frmImagen.Text = "Imagen"
                frmImagen.Show()

            End If
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "btnAmpliar_Click")
        End Try
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub btnInicio_Click(sender As Object, e As EventArgs) Handles btnInicio.Click
        
        Try
            cboMarcas.ComboBox.Text = "<TODOS>"
            cboRubros.ComboBox.Text = "<TODOS>"
            TxtBuscar.Text = "BÚSQUEDA RÁPIDA"

            ' Clearing the data source drops the bound columns, which leaves the added "Agregar"
            ' column at index 0 to be removed; resetting the flag lets the next llenarGrilla add
            ' it again.
            Me.Grilla.DataSource = Nothing

            Me.Grilla.Columns.RemoveAt(0)
            ColumnaAgregada = False

            lblFiltros.Text = "INICIO"
            TxtBuscar.Focus()

        Catch ex As Exception

            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "btnInicio_Click")
        End Try

    End Sub

    ''' <summary>
    ''' Opens the order form and refreshes the cart caption afterwards, since the cart may have
    ''' changed while the form was open.
    ''' </summary>
    Private Sub btnPedidos_Click(sender As Object, e As EventArgs) Handles btnPedidos.Click

        Try
            Dim frmAltaPedido As New frmAltaPedido
            frmAltaPedido.StartPosition = FormStartPosition.CenterScreen
            frmAltaPedido.ShowDialog()
            frmAltaPedido.Dispose()

            actualizarCarrito()

        Catch ex As Exception
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "MenuConfirmarPedido_Click")
        End Try


    End Sub

    Private Sub Grilla_SelectionChanged(sender As Object, e As EventArgs) Handles Grilla.SelectionChanged
        Try

            If Global_MostrarImagenesProductosRemotos = True Then

                imagenProducto.SizeMode = PictureBoxSizeMode.CenterImage
                imagenProducto.Image = My.Resources.photo_scenery48
                strNombreImagen = ""

                If Not IsNothing(Grilla.CurrentCell) Then

                    If Grilla.Rows(Grilla.CurrentCell.RowIndex).Cells("Imagen").Value.ToString.Trim <> "" Then
                        strNombreImagen = Grilla.Rows(Grilla.CurrentCell.RowIndex).Cells("Imagen").Value.ToString.Trim

                        If strNombreImagen.Contains("www.") = True Then
                            imagenProducto.SizeMode = PictureBoxSizeMode.Zoom
                            imagenProducto.ImageLocation = strNombreImagen
                        End If

                    End If
                End If

            End If
        Catch ex As Exception
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "GrillaControles_SelectionChanged")
        End Try
    End Sub

    ''' <summary>
    ''' Any click is checked against login first, even outside the add column; only a click on the
    ''' "Agregar" column opens the add dialog, and the cart is refreshed afterwards.
    ''' </summary>
    Private Sub Grilla_CellClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles Grilla.CellClick

        Try

            If Global_PedidosRemotos = True Then

                If Global_idCliente = 0 Then
                    MessageBox.Show("Debe estar logueado para acceder al Módulo de Pedidos", "Necesita Identificarse", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else

                    'Si es la columna del botón
                    If Not IsNothing(Grilla.CurrentCell) Then
                        If Grilla.Columns(Grilla.CurrentCell.ColumnIndex).Name = Grilla.Columns("Agregar").Name Then
                            abrirAgregarProductoDesdeListado(Me.Grilla)

                            actualizarCarrito()
                        End If

                    End If

                End If

            End If
        Catch ex As Exception
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "Grilla_CellClick")
        End Try

    End Sub

    ''' <summary>
    ''' Clears the placeholder when the box is entered so the user types into an empty field.
    ''' </summary>
    Private Sub TxtBuscar_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtBuscar.Enter

        Try

            If TxtBuscar.Text = "BÚSQUEDA RÁPIDA" Then
                TxtBuscar.Text = ""
            End If

        Catch ex As Exception
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "TxtBuscar_Enter")
        End Try

    End Sub

    ''' <summary>
    ''' Clears the placeholder on focus, or selects all real text so the next keystroke replaces the
    ''' previous search.
    ''' </summary>
    Private Sub TxtBuscar_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtBuscar.GotFocus

        Try

            If TxtBuscar.Text = "BÚSQUEDA RÁPIDA" Then
                TxtBuscar.Text = ""
            Else
                TxtBuscar.Select(0, TxtBuscar.Text.Length)
            End If

        Catch ex As Exception
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "TxtBuscar_GotFocus")
        End Try

    End Sub

    Private Sub btnTodosRubros_Click(sender As Object, e As EventArgs) Handles btnTodosRubros.Click


    End Sub

    ''' <summary>
    ''' Copies the grid into a new spreadsheet through late-bound automation, saves it to the
    ''' desktop with a timestamped name, quits the spreadsheet application and opens the saved file.
    ''' An empty grid or a No answer exits before anything is created.
    ''' </summary>
    Private Sub exportarExcel()

        Dim objApp As Object = Nothing

        Try


            If Grilla.RowCount = 0 Then
                Exit Sub
            End If

            If MessageBox.Show("¿ Abrir Excel con Listado de Precios ?", "Confirmar", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                Me.Cursor = Cursors.Default
                Exit Sub
            End If

            ' The bar's maximum equals the row count and each row sets it to j + 1, so it reaches
            ' the maximum exactly on the last row.
            BarraDeProgreso.Minimum = 0
            BarraDeProgreso.Maximum = Grilla.RowCount
            BarraDeProgreso.Value = 0
            BarraDeProgreso.Visible = True

            Dim objBook As Object
            Dim objHoja As Object
            Dim strSaveAs As String

            'Crear el libro y las hojas
            objApp = CreateObject("Excel.Application")
            objBook = objApp.Workbooks.Add
            objHoja = objBook.Worksheets.add

            'Escribir los títulos en el libro
            objHoja.Cells(1, 1).value = "CODIGO"
            objHoja.Cells(1, 2).value = "DETALLE"
            objHoja.Cells(1, 3).value = "RUBRO"
            objHoja.Cells(1, 4).value = "MARCA"
            objHoja.Cells(1, 5).value = "NETO"
            objHoja.Cells(1, 6).value = "FINAL"

            'Escribir los datos de la grilla
            For j = 0 To Grilla.RowCount - 1

                objHoja.Cells(j + 2, 1).value = Grilla.Rows(j).Cells("Código").Value
                objHoja.Cells(j + 2, 2).value = Grilla.Rows(j).Cells("Detalle").Value
                objHoja.Cells(j + 2, 3).value = Grilla.Rows(j).Cells("Rubro").Value
                objHoja.Cells(j + 2, 4).value = Grilla.Rows(j).Cells("Marca").Value
                objHoja.Cells(j + 2, 5).value = Grilla.Rows(j).Cells("Costo Final Sin IVA").Value
                objHoja.Cells(j + 2, 6).value = Grilla.Rows(j).Cells("Costo Final").Value
                BarraDeProgreso.Value = j + 1
                lblProgreso.Text = "Exportando " & (j + 1) & " de " & Grilla.RowCount

            Next j

            'mostrar Excel y sus rutinas
            objApp.UserControl = True

            ' The file goes to the user's desktop and is named ListadoPrecios_ followed by the
            ' time in yyyy-MM-dd_HH-mm-ss form, so each export creates a new file.
            strSaveAs = Environ("UserProfile") & "\desktop\"

            strSaveAs = strSaveAs & "ListadoPrecios"
            strSaveAs = strSaveAs & "_"
            strSaveAs = strSaveAs & Format(Date.Now, "yyyy-MM-dd_HH-mm-ss")

            strSaveAs = strSaveAs & ".xls"

            ' The workbook is saved before the application quits, and only then is the saved path
            ' opened with Process.Start, which uses the program associated with the file type.
            objBook.SaveAs(strSaveAs)

            objBook.Application.Quit()
            objApp.Quit()
            objApp = Nothing
            objBook = Nothing
            BarraDeProgreso.Value = 0
            lblProgreso.Text = "Terminado"
            BarraDeProgreso.Visible = False

            Process.Start(strSaveAs)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "btnExcel_Click")
            ' On error the application is asked to quit with alerts off so no save prompt appears;
            ' the inner empty Catch keeps a failure of Quit from hiding the original error.
            If objApp IsNot Nothing Then
                Try
                    objApp.DisplayAlerts = False
                    objApp.Quit()
                Catch
                End Try
                objApp = Nothing
            End If
            BarraDeProgreso.Visible = False

        End Try

    End Sub

    ''' <summary>
    ''' Does nothing until a list is bound, because the "Costo Final" column exists only after
    ''' llenarGrilla; otherwise the Checked state sets the column's visibility and the caption that
    ''' llenarGrilla later reads.
    ''' </summary>
    Private Sub btnOcultarCostos_Click(sender As Object, e As EventArgs) Handles btnOcultarCostos.Click

        Try
            If Me.Grilla.DataSource Is Nothing Then
                Exit Sub
            End If

            If Me.btnOcultarCostos.Checked = True Then
                Me.Grilla.Columns("Costo Final").Visible = True
                btnOcultarCostos.Text = "Ocultar Costos"
            Else
                Me.Grilla.Columns("Costo Final").Visible = False
                btnOcultarCostos.Text = "Mostrar Costos"
            End If

        Catch ex As Exception
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "btnMarca_Click")
        End Try

    End Sub

    Private Sub btnSalir_Click(sender As Object, e As EventArgs) Handles btnSalir.Click
        Me.Close()
    End Sub

    Private Sub cboMarcas_Click(sender As Object, e As EventArgs) Handles cboMarcas.Click

    End Sub

    Private Sub MenuPrincipal_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles MenuPrincipal.ItemClicked

    End Sub

    ''' <summary>
    ''' Counts ticks and, every tiempoCheckeoSegundos ticks, repeats the connection check. The timer
    ''' is stopped during the check and restarted in both branches, and the cart is refreshed only
    ''' when the connection is up.
    ''' </summary>
    Private Sub Reloj_Tick(sender As Object, e As EventArgs) Handles Reloj.Tick

        Try

            'Check Conexion
            contadorSegundos += 1

            If contadorSegundos = tiempoCheckeoSegundos Then

                Reloj.Enabled = False

CheckConexion:
10:
                If verificarConexionServerDatos() = True Then
                    actualizarCarrito()
                    Reloj.Enabled = True
                Else
                    ' On failure the timer restarts and the check runs again after the next
                    ' interval.
                    Reloj.Enabled = True
                End If

                ' Reset after each check so the next one comes another full interval later.
                contadorSegundos = 0

            End If


        Catch ex As Exception
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "Reloj_Tick")
        End Try

    End Sub

    ''' <summary>
    ''' Opens the order list modally and refreshes the cart caption when it closes, since orders may
    ''' have changed.
    ''' </summary>
    Private Sub MenuListadoPedidos_Click(sender As Object, e As EventArgs) Handles MenuListadoPedidos.Click


        Try

            Dim frmListadoPedidos As New frmListadoPedidos

            frmListadoPedidos.StartPosition = FormStartPosition.CenterScreen
            frmListadoPedidos.ShowDialog()
            frmListadoPedidos.Dispose()

            actualizarCarrito()

        Catch ex As Exception
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "MenuListadoPedidos_Click")
        End Try

    End Sub

    ''' <summary>
    ''' Opens the margin dialog and then reloads the list, so Precio Público is recomputed from the
    ''' current Global_PorcGanancia.
    ''' </summary>
    Private Sub MenuCambiarGanancia_Click(sender As Object, e As EventArgs) Handles MenuCambiarGanancia.Click

        Try

            Dim frmCambiarPorcGanancia As New frmCambiarPorcGanancia
            frmCambiarPorcGanancia.StartPosition = FormStartPosition.CenterScreen
            frmCambiarPorcGanancia.ShowDialog()
            frmCambiarPorcGanancia.Dispose()

            llenarGrilla()

        Catch ex As Exception
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "MenuCambiarContraseña_Click")
        End Try


    End Sub

    Private Sub TxtBuscar_Click(sender As Object, e As EventArgs) Handles TxtBuscar.Click

    End Sub

    Private Sub Label1_Click(sender As Object, e As EventArgs)

    End Sub

    ''' <summary>
    ''' The menu item and the toolbar button both run the same export.
    ''' </summary>
    Private Sub MenuExcel_Click(sender As Object, e As EventArgs) Handles MenuExcel.Click

        exportarExcel()

    End Sub

    Private Sub btnExcel_Click(sender As Object, e As EventArgs) Handles btnExcel.Click
        exportarExcel()
    End Sub

    ''' <summary>
    ''' Restores the placeholder when the box is left empty; llenarGrilla treats the placeholder as
    ''' no search text.
    ''' </summary>
    Private Sub TxtBuscar_Leave(sender As Object, e As EventArgs) Handles TxtBuscar.Leave

        Try

            If TxtBuscar.Text = "" Then
                TxtBuscar.Text = "BÚSQUEDA RÁPIDA"
            End If

        Catch ex As Exception
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "TxtBuscar_Leave")
        End Try

    End Sub
End Class
