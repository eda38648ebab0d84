''' <summary>
''' Read-only list of the logged-in client's orders: Load binds the grid to the orders of
''' Global_idCliente, sizes the visible columns and shows the row count in the group title. A double
''' click on a row opens that order's detail in a modal frmInfoPedido.
''' </summary>
Public Class frmListadoPedidos

    Private Sub llenarGrillaPedidos()
        Try
            Grilla.DataSource = clsPedidos.getPedidos_x_Cliente_DataSet(Global_idCliente)
            ' The returned data set holds its rows in the TablaMultiple table, and the column
            ' names below only exist once DataMember selects it.
            Grilla.DataMember = "TablaMultiple"
            Grilla.RowHeadersWidth = 25
            ' ID stays in the data source: the double click reads it to open the order.
            Grilla.Columns("ID").Visible = False
            Grilla.Columns("Fecha").Width = 120
            Grilla.Columns("Número").Width = 90
            Grilla.Columns("Número").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            Grilla.Columns("Observaciones").Width = 480

            GroupBox1.Text = "Pedidos Realizados (" & Grilla.RowCount & ")"
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "llenarGrillaPedidos")
        End Try
    End Sub

    Private Sub frmListadoPedidos_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            llenarGrillaPedidos()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "frmListadoPedidos_Load")
        End Try
    End Sub

    Private Sub Grilla_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Grilla.DoubleClick
        Try
            If IsNothing(Grilla.CurrentCell) = False Then
                Dim frmInfoPedido As New frmInfoPedido
                frmInfoPedido.StartPosition = FormStartPosition.CenterScreen
                ' The ID comes from the row of the current cell, whichever column was clicked;
                ' CLng throws on a DBNull ID and the catch reports it.
                frmInfoPedido.IDPedido = CLng(Grilla.Rows(Grilla.CurrentCell.RowIndex).Cells("ID").Value)
                frmInfoPedido.ShowDialog()
                ' A form shown with ShowDialog is not disposed when it closes, so it is disposed
                ' here once ShowDialog returns.
                frmInfoPedido.Dispose()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "Grilla_DoubleClick")
        End Try
    End Sub

End Class
