''' <summary>
''' Dialog that sets a new password for the logged-in client: Aceptar rejects a blank entry or one
''' that differs from the repeated entry, then passes it with Global_idCliente to
''' clsCliente.actualizarClave and closes.
''' </summary>
Public Class frmCambiarContrasena

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try
            If txtClave.Text.Trim = "" Then
                MessageBox.Show("Ingrese la nueva Contraseña.", "Contraseña", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                txtClave.Focus()
                Exit Sub
            End If

            ' The new password is typed twice and both must match.
            If txtClave.Text.Trim <> txtRepetirClave.Text.Trim Then
                MessageBox.Show("Las Contraseñas no coinciden.", "Contraseña", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                txtRepetirClave.Focus()
                Exit Sub
            End If

            ' Both boxes are compared and saved trimmed, so leading or trailing spaces never
            ' become part of the password.
            clsCliente.actualizarClave(Global_idCliente, txtClave.Text.Trim)

            MessageBox.Show("La Contraseña ha sido actualizada con éxito !!.", "Cambiar Contraseña", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Me.Close()

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "btnAceptar_Click")
        End Try
    End Sub

End Class
