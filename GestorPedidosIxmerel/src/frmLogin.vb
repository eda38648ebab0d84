''' <summary>
''' Login dialog for remote orders: Load prefills the remembered CUIT, and Aceptar checks that both
''' fields are filled, asks clsCliente.validarLogueo about the pair, and on success copies the
''' client's data into the Global_ variables and remembers the CUIT before closing. On failure the
''' form stays open and shows the message clsCliente returns.
''' </summary>
Public Class frmLogin

    Private Sub frmLogin_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The last CUIT that logged in is offered again, so only the password is typed.
            txtCUIT.Text = GetCUITUltimoLogueo()
            If txtCUIT.Text.Trim <> "" Then
                ' ActiveControl is set instead of calling Focus, because the form is not visible
                ' yet during Load.
                ActiveControl = txtClave
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "frmLogin_Load")
        End Try
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try
            ' The wait cursor is reset on every exit path, and once more after the Try, so an
            ' exception cannot leave it set.
            Cursor = Cursors.WaitCursor

            If txtCUIT.Text.Trim = "" Then
                MessageBox.Show("Ingrese el Número de CUIT.", "CUIT", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                txtCUIT.Focus()
                Cursor = Cursors.Default
                Exit Sub
            End If

            If txtClave.Text.Trim = "" Then
                MessageBox.Show("Ingrese la Contraseña.", "Contraseña", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                txtClave.Focus()
                Cursor = Cursors.Default
                Exit Sub
            End If

            If clsCliente.validarLogueo(txtCUIT.Text.Trim, txtClave.Text.Trim) = True Then
                ' frmMenuPrincipal reads these after the dialog closes; a non-zero id marks the login.
                Global_idCliente = clsCliente.getid_cliente()
                Global_strRazonSocial = clsCliente.getraz_soc_cliente()
                Global_strCUIT = clsCliente.getdoc_cliente()
                Global_IDCondicionVenta = clsCliente.getfk_id_condicion_venta()
                Global_DescuentoCliente = clsCliente.getporcentaje_descuento()
                Global_DescuentoClienteItems = clsCliente.getporcentaje_descuento_items()
                Global_PorcGanancia = clsCliente.getporc_ganancia_cliente()

                ' The CUIT is remembered only after a successful login, so a mistyped CUIT never
                ' replaces the stored one.
                SetCUITUltimoLogueo(txtCUIT.Text.Trim)

                Cursor = Cursors.Default
                Me.Close()
            Else
                ' No global is assigned on this path, so Global_idCliente keeps whatever value it
                ' had before.
                MessageBox.Show(clsCliente.getMensajedeError(), "Identificarse", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                txtClave.Focus()
            End If

            Cursor = Cursors.Default
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "btnAceptar_Click")
        End Try
        Cursor = Cursors.Default
    End Sub

End Class
