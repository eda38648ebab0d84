<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAltaPedido
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAltaPedido))
        Me.txtObs = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.GrillaPedidosPendientes = New System.Windows.Forms.DataGridView()
        Me.GrupoPedido = New System.Windows.Forms.GroupBox()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.btnEliminar = New System.Windows.Forms.Button()
        Me.btnPedidosAnteriores = New System.Windows.Forms.Button()
        Me.btnEliminarItem = New System.Windows.Forms.Button()
        CType(Me.GrillaPedidosPendientes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GrupoPedido.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtObs
        '
        Me.txtObs.Location = New System.Drawing.Point(13, 312)
        Me.txtObs.MaxLength = 5000
        Me.txtObs.Multiline = True
        Me.txtObs.Name = "txtObs"
        Me.txtObs.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtObs.Size = New System.Drawing.Size(367, 65)
        Me.txtObs.TabIndex = 0
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(10, 296)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(85, 13)
        Me.Label7.TabIndex = 174
        Me.Label7.Text = "Observaciones: "
        '
        'GrillaPedidosPendientes
        '
        Me.GrillaPedidosPendientes.AllowUserToAddRows = False
        Me.GrillaPedidosPendientes.AllowUserToDeleteRows = False
        Me.GrillaPedidosPendientes.AllowUserToOrderColumns = True
        Me.GrillaPedidosPendientes.AllowUserToResizeRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.GrillaPedidosPendientes.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.GrillaPedidosPendientes.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GrillaPedidosPendientes.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.GrillaPedidosPendientes.Location = New System.Drawing.Point(6, 20)
        Me.GrillaPedidosPendientes.Name = "GrillaPedidosPendientes"
        Me.GrillaPedidosPendientes.ReadOnly = True
        Me.GrillaPedidosPendientes.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.GrillaPedidosPendientes.Size = New System.Drawing.Size(748, 259)
        Me.GrillaPedidosPendientes.StandardTab = True
        Me.GrillaPedidosPendientes.TabIndex = 175
        '
        'GrupoPedido
        '
        Me.GrupoPedido.Controls.Add(Me.GrillaPedidosPendientes)
        Me.GrupoPedido.Location = New System.Drawing.Point(12, 8)
        Me.GrupoPedido.Name = "GrupoPedido"
        Me.GrupoPedido.Size = New System.Drawing.Size(760, 285)
        Me.GrupoPedido.TabIndex = 1
        Me.GrupoPedido.TabStop = False
        Me.GrupoPedido.Text = "Items Solicitados"
        '
        'btnAceptar
        '
        Me.btnAceptar.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnAceptar.Image = Global.GestorPedidosIxmerel.My.Resources.Resources.shoppingcart_full48
        Me.btnAceptar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAceptar.Location = New System.Drawing.Point(617, 312)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(155, 65)
        Me.btnAceptar.TabIndex = 1
        Me.btnAceptar.Text = "&Confirmar Pedido"
        Me.btnAceptar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnAceptar.UseVisualStyleBackColor = True
        '
        'btnEliminar
        '
        Me.btnEliminar.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnEliminar.Image = Global.GestorPedidosIxmerel.My.Resources.Resources.delete24
        Me.btnEliminar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnEliminar.Location = New System.Drawing.Point(386, 345)
        Me.btnEliminar.Name = "btnEliminar"
        Me.btnEliminar.Size = New System.Drawing.Size(225, 31)
        Me.btnEliminar.TabIndex = 175
        Me.btnEliminar.Text = "&Eliminar Pedido Completo"
        Me.btnEliminar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnEliminar.UseVisualStyleBackColor = True
        '
        'btnPedidosAnteriores
        '
        Me.btnPedidosAnteriores.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnPedidosAnteriores.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnPedidosAnteriores.Location = New System.Drawing.Point(499, 313)
        Me.btnPedidosAnteriores.Name = "btnPedidosAnteriores"
        Me.btnPedidosAnteriores.Size = New System.Drawing.Size(112, 31)
        Me.btnPedidosAnteriores.TabIndex = 176
        Me.btnPedidosAnteriores.Text = "Pedidos Anteriores"
        Me.btnPedidosAnteriores.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnPedidosAnteriores.UseVisualStyleBackColor = True
        '
        'btnEliminarItem
        '
        Me.btnEliminarItem.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnEliminarItem.Image = Global.GestorPedidosIxmerel.My.Resources.Resources.delete24
        Me.btnEliminarItem.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnEliminarItem.Location = New System.Drawing.Point(386, 313)
        Me.btnEliminarItem.Name = "btnEliminarItem"
        Me.btnEliminarItem.Size = New System.Drawing.Size(112, 31)
        Me.btnEliminarItem.TabIndex = 177
        Me.btnEliminarItem.Text = "&Eliminar Item"
        Me.btnEliminarItem.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnEliminarItem.UseVisualStyleBackColor = True
        '
        'frmAltaPedido
        '
        Me.AcceptButton = Me.btnAceptar
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 388)
        Me.Controls.Add(Me.btnEliminarItem)
        Me.Controls.Add(Me.btnPedidosAnteriores)
        Me.Controls.Add(Me.btnEliminar)
        Me.Controls.Add(Me.GrupoPedido)
        Me.Controls.Add(Me.txtObs)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.btnAceptar)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAltaPedido"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Confirmar Pedido"
        CType(Me.GrillaPedidosPendientes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GrupoPedido.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents txtObs As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents GrillaPedidosPendientes As System.Windows.Forms.DataGridView
    Friend WithEvents GrupoPedido As System.Windows.Forms.GroupBox
    Friend WithEvents btnEliminar As System.Windows.Forms.Button
    Friend WithEvents btnPedidosAnteriores As System.Windows.Forms.Button
    Friend WithEvents btnEliminarItem As System.Windows.Forms.Button
End Class
