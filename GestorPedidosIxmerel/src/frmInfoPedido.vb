' Shows one stored order for viewing only and lets the user add any of its items to a new order.
' The caller sets IDPedido before the form loads. Load reads the order through clsPedido, shows
' its notes and date locked, and fills the grid with the order's items. An extra "Agregar" image
' column is added after the data is bound. A click on that column, or a double-click anywhere in
' the grid, opens frmAltaEditarPedidoCarrito prefilled from the current row. This only happens
' when remote orders are enabled and a client is logged in.
Imports ModuloDefinicionesDeClases

Public Class frmInfoPedido
    Dim i As Integer
    ''' <summary>
    ''' Read by the Load handler for both the order header and its item list, so it must be assigned
    ''' before the form is shown.
    ''' </summary>
    Public IDPedido As Long 'Lo inicializo en 0 para saber que está "sin datos".


    ''' <summary>
    ''' Binds the grid to the "TablaMultiple" table returned for IDPedido and then styles columns by
    ''' name. Any of these names missing from that table throws, and the error is shown and logged
    ''' here.
    ''' </summary>
    Private Sub llenarGrillaPedidos()
        Try
            Grilla.DataSource = clsItems_Pedidos.getItems_Pedidos_Remotos_DataSet(IDPedido, False)
            Grilla.DataMember = "TablaMultiple"
            Grilla.RowHeadersWidth = 25
            Grilla.ColumnHeadersHeight = 40
            Grilla.Columns("ID").Visible = False
            Grilla.Columns("IDProducto").Visible = False
            Grilla.Columns("Código").Width = 80
            Grilla.Columns("Detalle").Width = 240
            Grilla.Columns("Rubro").Width = 120
            Grilla.Columns("Marca").Width = 120
            Grilla.Columns("Cantidad").Width = 60
            Grilla.Columns("Cantidad").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

            ' With brands and categories turned off, both columns are hidden and Detalle takes
            ' over their room: 240 + 120 + 120 = 480, rounded up to 500.
            If Global_UtilizarMarcasRubros = False Then
                Grilla.Columns("Marca").Visible = False
                Grilla.Columns("Rubro").Visible = False
                Grilla.Columns("Detalle").Width = 500
            End If


            'Muestro las columnas que faltan
            Dim col As DataGridViewImageColumn
            ' Added after binding, so the column belongs to the grid rather than the data source
            ' and carries only the add icon; Grilla_CellClick finds it by its Name.
            col = New DataGridViewImageColumn
            col.HeaderText = "Agregar"
            col.Name = "Agregar"
            col.Width = 60
            col.ImageLayout = DataGridViewImageCellLayout.Zoom
            col.Image = My.Resources.add16
            Grilla.Columns.Add(col)

            ' The title shows the grid's row count, e.g. "Items Solicitados (3)" for three rows.
            GroupBox1.Text = "Items Solicitados (" & Grilla.RowCount & ")"
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "llenarGrillaPedidos")
        End Try
    End Sub

    ''' <summary>
    ''' Adds a product only when the clicked cell is in the Agregar column. Unlike the double-click
    ''' handler, errors here are logged without a message box.
    ''' </summary>
    Private Sub Grilla_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Grilla.CellClick
        Try
            If Global_PedidosRemotos = True Then
                If Global_idCliente = 0 Then
                    MessageBox.Show("Debe estar logueado para acceder al Módulo de Pedidos", "Necesita Identificarse", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
            Else
                Exit Sub
            End If

            If IsNothing(Grilla.CurrentCell) = False Then
                'si selecciona la columna "Agregar" (ImageColumn Name: Agregar):
                If Grilla.Columns(Grilla.CurrentCell.ColumnIndex).Name = Grilla.Columns("Agregar").Name Then
                    abrirAgregarProductoDesdeListado(Grilla)
                End If
            End If
        Catch ex As Exception
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "Grilla_CellClick")
        End Try
    End Sub

    ''' <summary>
    ''' Any double-click on the grid opens the dialog for the current row, whatever column is
    ''' selected.
    ''' </summary>
    Private Sub Grilla_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Grilla.DoubleClick
        Try
            If Global_PedidosRemotos = True Then
                If Global_idCliente = 0 Then
                    MessageBox.Show("Debe estar logueado para acceder al Módulo de Pedidos", "Necesita Identificarse", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
            Else
                Exit Sub
            End If
            abrirAgregarProductoDesdeListado(Grilla)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "Grilla_DoubleClick")
        End Try

    End Sub
    ''' <summary>
    ''' Repeats the remote-orders and login check, so the rule holds whichever handler calls it.
    ''' Values are read by column name from the current row, including Marca and Rubro even when
    ''' those columns are hidden. A cell value that CLng or CDbl cannot convert throws and is only
    ''' logged.
    ''' </summary>
    Private Sub abrirAgregarProductoDesdeListado(ByVal dgv As DataGridView)
        Try
            If IsNothing(dgv.CurrentCell) = False Then

                If Global_PedidosRemotos = True Then
                    If Global_idCliente = 0 Then
                        MessageBox.Show("Debe estar logueado para acceder al Módulo de Pedidos", "Necesita Identificarse", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If
                Else
                    Exit Sub
                End If

                ' A new dialog is created for each request and filled as an addition with the
                ' selected item's product, quantity and descriptions.
                Dim oFrmAltaEditarPedidoCarrito As New frmAltaEditarPedidoCarrito
                oFrmAltaEditarPedidoCarrito.esAlta = True

                oFrmAltaEditarPedidoCarrito.idProducto = CLng(dgv.Rows(dgv.CurrentCell.RowIndex).Cells("IDProducto").Value)
                oFrmAltaEditarPedidoCarrito.dblCantidad = CDbl(dgv.Rows(dgv.CurrentCell.RowIndex).Cells("Cantidad").Value)
                oFrmAltaEditarPedidoCarrito.strCodProducto = CStr(dgv.Rows(dgv.CurrentCell.RowIndex).Cells("Código").Value)
                oFrmAltaEditarPedidoCarrito.strDesMarcaProducto = CStr(dgv.Rows(dgv.CurrentCell.RowIndex).Cells("Marca").Value)
                oFrmAltaEditarPedidoCarrito.strDesRubroProducto = CStr(dgv.Rows(dgv.CurrentCell.RowIndex).Cells("Rubro").Value)
                oFrmAltaEditarPedidoCarrito.strDesProducto = CStr(dgv.Rows(dgv.CurrentCell.RowIndex).Cells("Detalle").Value)

                oFrmAltaEditarPedidoCarrito.ShowDialog()
                ' Disposed here: under Mono the finalizer of an undisposed dialog ends the process.
                oFrmAltaEditarPedidoCarrito.Dispose()
            End If
        Catch ex As Exception
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "Grilla_DoubleClick")
        End Try

    End Sub

    ''' <summary>
    ''' getPedido runs first so the getobs_pedido and getfec_pedido calls that follow return values
    ''' for this IDPedido. The notes and date are then disabled, which leaves the order read-only. A
    ''' date that CDate cannot convert ends the load before the grid is filled.
    ''' </summary>
    Private Sub frmInfoPedido_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            clsPedido.getPedido(IDPedido)
            txtObs.Text = clsPedido.getobs_pedido()
            dtpfec_pedido.Value = CDate(clsPedido.getfec_pedido())
            dtpfec_pedido.Enabled = False
            txtObs.Enabled = False
            llenarGrillaPedidos()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "frmAltaPedido_Load")
        End Try

    End Sub

    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click

    End Sub
End Class
