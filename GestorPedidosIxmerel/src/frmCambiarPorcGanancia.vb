''' <summary>
''' Dialog that edits the client's profit margin: Load shows the current Global_PorcGanancia with
''' the box text selected, and Aceptar saves the new value for Global_idCliente before copying it
''' into the global.
''' </summary>
Public Class frmCambiarPorcGanancia

    Private Sub frmCambiarPorcGanancia_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' A stored margin outside the control's Minimum to Maximum range makes this assignment
            ' throw, and the catch reports it.
            nudporc_ganancia.Value = CDec(Global_PorcGanancia)
            nudporc_ganancia.Select(0, nudporc_ganancia.Text.Length)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "frmCambiarPorcGanancia_Load")
        End Try
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try
            ' The global is updated only after this call returns, so a failed save keeps the old
            ' margin.
            clsCliente.actualizarPorcGanancia(Global_idCliente, CDbl(nudporc_ganancia.Value))
            ' frmMenuPrincipal refills the grid after this dialog with the new margin.
            Global_PorcGanancia = CDbl(nudporc_ganancia.Value)

            MessageBox.Show("El Porcentaje de Ganancia ha sido actualizado con éxito !!.", "Cambiar Ganancia", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Me.Close()

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "btnAceptar_Click")
        End Try
    End Sub

End Class
