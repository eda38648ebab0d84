<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMenuPrincipal
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMenuPrincipal))
        Me.MenuPrincipal = New System.Windows.Forms.MenuStrip()
        Me.MenuItemSistema = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuContextual = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MenuListadoPedidos = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuExcel = New System.Windows.Forms.ToolStripMenuItem()
        Me.sepListadoPedidos = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuItemSalir = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuConfiguracion = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuCambiarContraseña = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuCambiarGanancia = New System.Windows.Forms.ToolStripMenuItem()
        Me.sepCambiarContrasena = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuItemACercaDe = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuContextualPedidos = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.Grilla = New System.Windows.Forms.DataGridView()
        Me.BarraDeEstado = New System.Windows.Forms.StatusStrip()
        Me.lblFiltros = New System.Windows.Forms.ToolStripStatusLabel()
        Me.lblConexion = New System.Windows.Forms.ToolStripStatusLabel()
        Me.BarraHerramientas = New System.Windows.Forms.ToolStrip()
        Me.btnLoguin = New System.Windows.Forms.ToolStripButton()
        Me.SepPedidos = New System.Windows.Forms.ToolStripSeparator()
        Me.btnInicio = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnActualizar = New System.Windows.Forms.ToolStripButton()
        Me.TxtBuscar = New System.Windows.Forms.ToolStripTextBox()
        Me.sepMarcas = New System.Windows.Forms.ToolStripSeparator()
        Me.btnMarcas = New System.Windows.Forms.ToolStripLabel()
        Me.cboMarcas = New System.Windows.Forms.ToolStripComboBox()
        Me.btnTodosRubros = New System.Windows.Forms.ToolStripLabel()
        Me.cboRubros = New System.Windows.Forms.ToolStripComboBox()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnOcultarCostos = New System.Windows.Forms.ToolStripButton()
        Me.Contenedor = New System.Windows.Forms.SplitContainer()
        Me.btnAmpliar = New System.Windows.Forms.Button()
        Me.imagenProducto = New System.Windows.Forms.PictureBox()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.btnPedidos = New System.Windows.Forms.ToolStripButton()
        Me.btnMostrarImagen = New System.Windows.Forms.ToolStripButton()
        Me.btnExcel = New System.Windows.Forms.ToolStripButton()
        Me.btnSalir = New System.Windows.Forms.ToolStripButton()
        Me.Reloj = New System.Windows.Forms.Timer(Me.components)
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.lblProgreso = New System.Windows.Forms.Label()
        Me.BarraDeProgreso = New System.Windows.Forms.ProgressBar()
        Me.MenuPrincipal.SuspendLayout()
        Me.MenuContextual.SuspendLayout()
        CType(Me.Grilla, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.BarraDeEstado.SuspendLayout()
        Me.BarraHerramientas.SuspendLayout()
        Me.Contenedor.Panel1.SuspendLayout()
        Me.Contenedor.Panel2.SuspendLayout()
        Me.Contenedor.SuspendLayout()
        CType(Me.imagenProducto, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MenuPrincipal
        '
        Me.MenuPrincipal.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuItemSistema, Me.MenuConfiguracion})
        Me.MenuPrincipal.Location = New System.Drawing.Point(0, 0)
        Me.MenuPrincipal.Name = "MenuPrincipal"
        Me.MenuPrincipal.Size = New System.Drawing.Size(1303, 24)
        Me.MenuPrincipal.TabIndex = 20
        Me.MenuPrincipal.Text = "MenuStrip1"
        '
        'MenuItemSistema
        '
        Me.MenuItemSistema.DropDown = Me.MenuContextual
        Me.MenuItemSistema.Name = "MenuItemSistema"
        Me.MenuItemSistema.Size = New System.Drawing.Size(60, 20)
        Me.MenuItemSistema.Text = "Sistema"
        '
        'MenuContextual
        '
        Me.MenuContextual.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuListadoPedidos, Me.MenuExcel, Me.sepListadoPedidos, Me.MenuItemSalir})
        Me.MenuContextual.Name = "MenuContextual"
        Me.MenuContextual.OwnerItem = Me.MenuItemSistema
        Me.MenuContextual.Size = New System.Drawing.Size(185, 76)
        '
        'MenuListadoPedidos
        '
        Me.MenuListadoPedidos.Name = "MenuListadoPedidos"
        Me.MenuListadoPedidos.Size = New System.Drawing.Size(184, 22)
        Me.MenuListadoPedidos.Text = "Listado de Pedidos"
        Me.MenuListadoPedidos.Visible = False
        '
        'MenuExcel
        '
        Me.MenuExcel.Name = "MenuExcel"
        Me.MenuExcel.Size = New System.Drawing.Size(184, 22)
        Me.MenuExcel.Text = "Exportar Lista a Excel"
        '
        'sepListadoPedidos
        '
        Me.sepListadoPedidos.Name = "sepListadoPedidos"
        Me.sepListadoPedidos.Size = New System.Drawing.Size(181, 6)
        Me.sepListadoPedidos.Visible = False
        '
        'MenuItemSalir
        '
        Me.MenuItemSalir.Name = "MenuItemSalir"
        Me.MenuItemSalir.Size = New System.Drawing.Size(184, 22)
        Me.MenuItemSalir.Text = "Salir del Sistema"
        '
        'MenuConfiguracion
        '
        Me.MenuConfiguracion.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuCambiarContraseña, Me.MenuCambiarGanancia, Me.sepCambiarContrasena, Me.MenuItemACercaDe})
        Me.MenuConfiguracion.Name = "MenuConfiguracion"
        Me.MenuConfiguracion.Size = New System.Drawing.Size(95, 20)
        Me.MenuConfiguracion.Text = "Configuración"
        '
        'MenuCambiarContraseña
        '
        Me.MenuCambiarContraseña.Name = "MenuCambiarContraseña"
        Me.MenuCambiarContraseña.Size = New System.Drawing.Size(184, 22)
        Me.MenuCambiarContraseña.Text = "Cambiar Contraseña"
        Me.MenuCambiarContraseña.Visible = False
        '
        'MenuCambiarGanancia
        '
        Me.MenuCambiarGanancia.Name = "MenuCambiarGanancia"
        Me.MenuCambiarGanancia.Size = New System.Drawing.Size(184, 22)
        Me.MenuCambiarGanancia.Text = "Cambiar % Ganancia"
        Me.MenuCambiarGanancia.Visible = False
        '
        'sepCambiarContrasena
        '
        Me.sepCambiarContrasena.Name = "sepCambiarContrasena"
        Me.sepCambiarContrasena.Size = New System.Drawing.Size(181, 6)
        Me.sepCambiarContrasena.Visible = False
        '
        'MenuItemACercaDe
        '
        Me.MenuItemACercaDe.Name = "MenuItemACercaDe"
        Me.MenuItemACercaDe.Size = New System.Drawing.Size(184, 22)
        Me.MenuItemACercaDe.Text = "A cerca de Sistema"
        '
        'MenuContextualPedidos
        '
        Me.MenuContextualPedidos.Name = "MenuContextual"
        Me.MenuContextualPedidos.Size = New System.Drawing.Size(61, 4)
        '
        'Grilla
        '
        Me.Grilla.AllowUserToAddRows = False
        Me.Grilla.AllowUserToDeleteRows = False
        Me.Grilla.AllowUserToOrderColumns = True
        Me.Grilla.AllowUserToResizeRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.Grilla.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.Grilla.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Grilla.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Grilla.Location = New System.Drawing.Point(3, 45)
        Me.Grilla.Name = "Grilla"
        Me.Grilla.ReadOnly = True
        Me.Grilla.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.Grilla.Size = New System.Drawing.Size(1002, 346)
        Me.Grilla.StandardTab = True
        Me.Grilla.TabIndex = 24
        '
        'BarraDeEstado
        '
        Me.BarraDeEstado.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblFiltros, Me.lblConexion})
        Me.BarraDeEstado.Location = New System.Drawing.Point(0, 535)
        Me.BarraDeEstado.Name = "BarraDeEstado"
        Me.BarraDeEstado.Padding = New System.Windows.Forms.Padding(0, 0, 12, 0)
        Me.BarraDeEstado.Size = New System.Drawing.Size(1303, 22)
        Me.BarraDeEstado.TabIndex = 131
        '
        'lblFiltros
        '
        Me.lblFiltros.Name = "lblFiltros"
        Me.lblFiltros.Size = New System.Drawing.Size(32, 17)
        Me.lblFiltros.Text = "Listo"
        Me.lblFiltros.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblConexion
        '
        Me.lblConexion.AutoSize = False
        Me.lblConexion.Name = "lblConexion"
        Me.lblConexion.Size = New System.Drawing.Size(480, 17)
        Me.lblConexion.Text = "Estado Conexión"
        Me.lblConexion.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'BarraHerramientas
        '
        Me.BarraHerramientas.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.BarraHerramientas.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnLoguin, Me.SepPedidos, Me.btnInicio, Me.ToolStripSeparator5, Me.btnActualizar, Me.TxtBuscar, Me.sepMarcas, Me.btnMarcas, Me.cboMarcas, Me.btnTodosRubros, Me.cboRubros, Me.ToolStripSeparator6, Me.btnOcultarCostos})
        Me.BarraHerramientas.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.BarraHerramientas.Location = New System.Drawing.Point(0, 0)
        Me.BarraHerramientas.Name = "BarraHerramientas"
        Me.BarraHerramientas.Size = New System.Drawing.Size(1005, 39)
        Me.BarraHerramientas.TabIndex = 133
        '
        'btnLoguin
        '
        Me.btnLoguin.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnLoguin.Image = My.Resources.Resources.Padlock_User_Control_48
        Me.btnLoguin.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnLoguin.Name = "btnLoguin"
        Me.btnLoguin.Size = New System.Drawing.Size(36, 36)
        Me.btnLoguin.Text = "Loguearse"
        '
        'SepPedidos
        '
        Me.SepPedidos.Name = "SepPedidos"
        Me.SepPedidos.Size = New System.Drawing.Size(6, 39)
        '
        'btnInicio
        '
        Me.btnInicio.Image = My.Resources.Resources.home48
        Me.btnInicio.Name = "btnInicio"
        Me.btnInicio.Size = New System.Drawing.Size(72, 36)
        Me.btnInicio.Text = "Inicio"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 39)
        '
        'btnActualizar
        '
        Me.btnActualizar.Image = My.Resources.Resources.view
        Me.btnActualizar.Name = "btnActualizar"
        Me.btnActualizar.Size = New System.Drawing.Size(36, 36)
        '
        'TxtBuscar
        '
        Me.TxtBuscar.AcceptsReturn = True
        Me.TxtBuscar.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.TxtBuscar.BackColor = System.Drawing.Color.Gainsboro
        Me.TxtBuscar.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.TxtBuscar.Font = New System.Drawing.Font("Arial Rounded MT Bold", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtBuscar.ForeColor = System.Drawing.Color.Navy
        Me.TxtBuscar.MaxLength = 1000
        Me.TxtBuscar.Name = "TxtBuscar"
        Me.TxtBuscar.Size = New System.Drawing.Size(130, 39)
        Me.TxtBuscar.Text = "BÚSQUEDA RÁPIDA"
        '
        'sepMarcas
        '
        Me.sepMarcas.Name = "sepMarcas"
        Me.sepMarcas.Size = New System.Drawing.Size(6, 39)
        '
        'btnMarcas
        '
        Me.btnMarcas.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnMarcas.Image = CType(resources.GetObject("btnMarcas.Image"), System.Drawing.Image)
        Me.btnMarcas.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnMarcas.Name = "btnMarcas"
        Me.btnMarcas.Size = New System.Drawing.Size(45, 36)
        Me.btnMarcas.Text = "Marcas"
        '
        'cboMarcas
        '
        Me.cboMarcas.AutoCompleteCustomSource.AddRange(New String() {"Todos", "En Chequera", "En Orden de Pago", "Depositado", "Rechazado"})
        Me.cboMarcas.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cboMarcas.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cboMarcas.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMarcas.DropDownWidth = 200
        Me.cboMarcas.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cboMarcas.Name = "cboMarcas"
        Me.cboMarcas.Size = New System.Drawing.Size(160, 39)
        '
        'btnTodosRubros
        '
        Me.btnTodosRubros.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnTodosRubros.Image = CType(resources.GetObject("btnTodosRubros.Image"), System.Drawing.Image)
        Me.btnTodosRubros.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnTodosRubros.Name = "btnTodosRubros"
        Me.btnTodosRubros.Size = New System.Drawing.Size(44, 36)
        Me.btnTodosRubros.Text = "Rubros"
        '
        'cboRubros
        '
        Me.cboRubros.AutoCompleteCustomSource.AddRange(New String() {"Todos", "En Chequera", "En Orden de Pago", "Depositado", "Rechazado"})
        Me.cboRubros.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cboRubros.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cboRubros.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRubros.DropDownWidth = 250
        Me.cboRubros.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cboRubros.Name = "cboRubros"
        Me.cboRubros.Size = New System.Drawing.Size(180, 39)
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(6, 39)
        '
        'btnOcultarCostos
        '
        Me.btnOcultarCostos.Checked = True
        Me.btnOcultarCostos.CheckOnClick = True
        Me.btnOcultarCostos.CheckState = System.Windows.Forms.CheckState.Checked
        Me.btnOcultarCostos.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnOcultarCostos.Name = "btnOcultarCostos"
        Me.btnOcultarCostos.Size = New System.Drawing.Size(89, 36)
        Me.btnOcultarCostos.Text = "Ocultar Costos"
        '
        'Contenedor
        '
        Me.Contenedor.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Contenedor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Contenedor.Location = New System.Drawing.Point(0, 137)
        Me.Contenedor.Name = "Contenedor"
        '
        'Contenedor.Panel1
        '
        Me.Contenedor.Panel1.Controls.Add(Me.Grilla)
        Me.Contenedor.Panel1.Controls.Add(Me.BarraHerramientas)
        '
        'Contenedor.Panel2
        '
        Me.Contenedor.Panel2.Controls.Add(Me.btnAmpliar)
        Me.Contenedor.Panel2.Controls.Add(Me.imagenProducto)
        Me.Contenedor.Size = New System.Drawing.Size(1303, 396)
        Me.Contenedor.SplitterDistance = 1007
        Me.Contenedor.TabIndex = 135
        '
        'btnAmpliar
        '
        Me.btnAmpliar.FlatAppearance.BorderSize = 0
        Me.btnAmpliar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAmpliar.Image = My.Resources.Resources.zoom24
        Me.btnAmpliar.Location = New System.Drawing.Point(3, 3)
        Me.btnAmpliar.Name = "btnAmpliar"
        Me.btnAmpliar.Size = New System.Drawing.Size(29, 29)
        Me.btnAmpliar.TabIndex = 193
        Me.btnAmpliar.UseVisualStyleBackColor = True
        '
        'imagenProducto
        '
        Me.imagenProducto.Dock = System.Windows.Forms.DockStyle.Fill
        Me.imagenProducto.Location = New System.Drawing.Point(0, 0)
        Me.imagenProducto.Name = "imagenProducto"
        Me.imagenProducto.Size = New System.Drawing.Size(290, 394)
        Me.imagenProducto.TabIndex = 192
        Me.imagenProducto.TabStop = False
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnPedidos, Me.btnMostrarImagen, Me.btnExcel, Me.btnSalir})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(955, 45)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(294, 39)
        Me.ToolStrip1.TabIndex = 139
        '
        'btnPedidos
        '
        Me.btnPedidos.Image = My.Resources.Resources.shoppingcart_full48
        Me.btnPedidos.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnPedidos.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnPedidos.Name = "btnPedidos"
        Me.btnPedidos.Size = New System.Drawing.Size(97, 36)
        Me.btnPedidos.Text = "          Carrito  (0)"
        Me.btnPedidos.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnPedidos.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
        Me.btnPedidos.Visible = False
        '
        'btnMostrarImagen
        '
        Me.btnMostrarImagen.Checked = True
        Me.btnMostrarImagen.CheckOnClick = True
        Me.btnMostrarImagen.CheckState = System.Windows.Forms.CheckState.Checked
        Me.btnMostrarImagen.Image = My.Resources.Resources.photo_scenery48
        Me.btnMostrarImagen.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnMostrarImagen.Name = "btnMostrarImagen"
        Me.btnMostrarImagen.Size = New System.Drawing.Size(82, 36)
        Me.btnMostrarImagen.Text = "Ocultar"
        '
        'btnExcel
        '
        Me.btnExcel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnExcel.Image = My.Resources.Resources.excel48
        Me.btnExcel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnExcel.Name = "btnExcel"
        Me.btnExcel.Size = New System.Drawing.Size(36, 36)
        Me.btnExcel.Text = "Excel"
        '
        'btnSalir
        '
        Me.btnSalir.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnSalir.Image = My.Resources.Resources._exit
        Me.btnSalir.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSalir.Name = "btnSalir"
        Me.btnSalir.Size = New System.Drawing.Size(36, 36)
        Me.btnSalir.Text = "Salir"
        '
        'Reloj
        '
        Me.Reloj.Interval = 1000
        '
        'PictureBox1
        '
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.PictureBox1.Image = My.Resources.Resources.nuevoFinal1
        Me.PictureBox1.Location = New System.Drawing.Point(0, 24)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(1303, 115)
        Me.PictureBox1.TabIndex = 137
        Me.PictureBox1.TabStop = False
        '
        'lblProgreso
        '
        Me.lblProgreso.AutoSize = True
        Me.lblProgreso.Location = New System.Drawing.Point(956, 92)
        Me.lblProgreso.Name = "lblProgreso"
        Me.lblProgreso.Size = New System.Drawing.Size(39, 13)
        Me.lblProgreso.TabIndex = 144
        Me.lblProgreso.Text = "1 de .."
        '
        'BarraDeProgreso
        '
        Me.BarraDeProgreso.Location = New System.Drawing.Point(956, 108)
        Me.BarraDeProgreso.Name = "BarraDeProgreso"
        Me.BarraDeProgreso.Size = New System.Drawing.Size(218, 23)
        Me.BarraDeProgreso.TabIndex = 143
        '
        'frmMenuPrincipal
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ClientSize = New System.Drawing.Size(1303, 557)
        Me.ContextMenuStrip = Me.MenuContextual
        Me.Controls.Add(Me.lblProgreso)
        Me.Controls.Add(Me.BarraDeProgreso)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.Contenedor)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.BarraDeEstado)
        Me.Controls.Add(Me.MenuPrincipal)
        Me.DoubleBuffered = True
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.IsMdiContainer = True
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(1100, 400)
        Me.Name = "frmMenuPrincipal"
        Me.Text = "Lista de Precios"
        Me.MenuPrincipal.ResumeLayout(False)
        Me.MenuPrincipal.PerformLayout()
        Me.MenuContextual.ResumeLayout(False)
        CType(Me.Grilla, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BarraDeEstado.ResumeLayout(False)
        Me.BarraDeEstado.PerformLayout()
        Me.BarraHerramientas.ResumeLayout(False)
        Me.BarraHerramientas.PerformLayout()
        Me.Contenedor.Panel1.ResumeLayout(False)
        Me.Contenedor.Panel1.PerformLayout()
        Me.Contenedor.Panel2.ResumeLayout(False)
        Me.Contenedor.ResumeLayout(False)
        CType(Me.imagenProducto, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuPrincipal As System.Windows.Forms.MenuStrip
    Friend WithEvents MenuItemSistema As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuConfiguracion As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents sepCambiarContrasena As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuItemACercaDe As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuContextual As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents MenuItemSalir As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Grilla As System.Windows.Forms.DataGridView
    Friend WithEvents BarraDeEstado As System.Windows.Forms.StatusStrip
    Friend WithEvents lblConexion As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents BarraHerramientas As System.Windows.Forms.ToolStrip
    Friend WithEvents btnActualizar As System.Windows.Forms.ToolStripButton
    Friend WithEvents TxtBuscar As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents sepMarcas As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cboMarcas As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents cboRubros As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents lblFiltros As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents SepPedidos As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuContextualPedidos As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents btnLoguin As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepListadoPedidos As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Contenedor As System.Windows.Forms.SplitContainer
    Friend WithEvents imagenProducto As System.Windows.Forms.PictureBox
    Friend WithEvents MenuCambiarContraseña As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnAmpliar As System.Windows.Forms.Button
    Friend WithEvents btnInicio As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnOcultarCostos As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents btnMostrarImagen As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnExcel As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnSalir As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnPedidos As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnMarcas As System.Windows.Forms.ToolStripLabel
    Friend WithEvents btnTodosRubros As System.Windows.Forms.ToolStripLabel
    Friend WithEvents Reloj As System.Windows.Forms.Timer
    Friend WithEvents MenuListadoPedidos As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuCambiarGanancia As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblProgreso As System.Windows.Forms.Label
    Friend WithEvents BarraDeProgreso As System.Windows.Forms.ProgressBar
    Friend WithEvents MenuExcel As System.Windows.Forms.ToolStripMenuItem
End Class
