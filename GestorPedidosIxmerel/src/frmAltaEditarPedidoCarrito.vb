' A dialog for adding a product to the current client's cart, changing the quantity of an existing
' cart line, or deleting that line. The caller sets the public fields before showing the form.
' Load copies those fields into the controls and, in edit mode, reloads the stored quantity
' through the shared clsPedido_Carrito state. Accept runs the insert or the update path depending
' on esAlta, and the form closes only when that path succeeds. Each handler shows its error to the
' user and writes it to the error log instead of rethrowing.
Imports ModuloDefinicionesDeClases

Public Class frmAltaEditarPedidoCarrito

    ''' <summary>
    ''' True means add mode. To edit a line, the caller must set this to False and also set
    ''' idPedidoCarrito.
    ''' </summary>
    Public esAlta As Boolean = True
    Public idProducto As Long
    Public idPedidoCarrito As Long
    ''' <summary>
    ''' This is the starting quantity shown in add mode. In edit mode, Load replaces it with the
    ''' stored quantity.
    ''' </summary>
    Public dblCantidad As Double = 1
    Public strDesProducto As String
    Public strCodProducto As String
    Public strDesRubroProducto As String
    Public strDesMarcaProducto As String
    ''' <summary>
    ''' This only takes effect in edit mode, because Load always hides the delete button in add
    ''' mode.
    ''' </summary>
    Public mostrarBotonEliminar As Boolean = True

    Private strMensaje As String

    Private Sub frmAltaEditarPedidoCarrito_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        Try
            ' Every key pressed goes through ValidarAlfaNumerico, which can reject the character
            ' through e.
            ValidarAlfaNumerico(e)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "frmAltaEditarPedidoCarrito_KeyPress")
        End Try
    End Sub

    Private Sub frmAltaEditarPedidoCarrito_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            btnEliminar.Visible = mostrarBotonEliminar
            ' With zero decimal places the quantity is entered in whole units. Value is set to 1
            ' before the caller's quantity is applied. A value outside the control's range raises
            ' an exception, which the Catch below reports.
            nudcantidad.DecimalPlaces = 0
            nudcantidad.Value = 1
            txtcod_producto.Text = strCodProducto
            txtdes_producto.Text = strDesProducto
            nudcantidad.Value = dblCantidad
            If esAlta = False Then
                ' The record must be loaded into the shared clsPedido_Carrito state first, because
                ' getcan_pedido reads from that state.
                clsPedido_Carrito.getPedidoCarrito(idPedidoCarrito)
                nudcantidad.Value = CDec(CDbl(clsPedido_Carrito.getcan_pedido()))
            Else
                btnEliminar.Visible = False
            End If
            nudcantidad.Focus()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "frmAltaEditarPedidoCarrito_Load")
        End Try

    End Sub

    Private Sub nudcantidad_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles nudcantidad.GotFocus
        ' Selecting the whole text means typing replaces the current quantity instead of adding to
        ' it.
        nudcantidad.Select(0, nudcantidad.Text.Length)
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try

            Cursor = Cursors.WaitCursor

            If esAlta Then
                guardarPedidoCarrito()
            Else
                actualizarPedidoCarrito()
            End If

            Cursor = Cursors.Default
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "btnAceptar_Click")
        End Try
        ' The cursor is reset after the Catch as well, so an exception does not leave the wait
        ' cursor showing.
        Cursor = Cursors.Default
    End Sub

    Private Sub guardarPedidoCarrito()
        Try

            ' A zero quantity is rejected, and the form stays open so the user can correct it.
            If nudcantidad.Value = 0 Then
                MessageBox.Show("La Cantidad debe ser mayor a Cero!", "Cantidad", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                nudcantidad.Focus()
                Cursor = Cursors.Default
                Exit Sub
            End If

            ' This checks whether the cart already has a line with this product for the current
            ' global client.
            If clsPedido_Carrito.esProducto_en_PedidoCarrito(idProducto, Global_idCliente) = True Then

                If MessageBox.Show("El Producto que intenta agregar ya fué cargado." & vbLf & vbLf & " ¿ Desea sumarlo al pedido actual ? ", "Confirmar", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                    Cursor = Cursors.Default
                    Exit Sub
                Else

                    ' The id of the existing line is captured before nuevoPedido is called. The
                    ' entered quantity is then passed to sumarCantidad for that line instead of
                    ' creating a second line.
                    Dim idPedido As Long = clsPedido_Carrito.getid_pedido_carrito()
                    clsPedido_Carrito.nuevoPedido()
                    clsPedido_Carrito.sumarCantidad(idPedido, nudcantidad.Value)


                End If

            Else

                ' A fresh record is filled in with the quantity, the current time, the client, the
                ' product, a 0 discount, a 21 VAT rate and zero amounts, and then persisted.
                clsPedido_Carrito.nuevoPedido()

                clsPedido_Carrito.setcan_pedido(nudcantidad.Value)
                clsPedido_Carrito.setfec_pedido(Date.Now)
                clsPedido_Carrito.setfk_id_cliente(Global_idCliente)
                clsPedido_Carrito.setporc_desc_pedido(0)
                clsPedido_Carrito.setporc_iva_pedido(21)
                clsPedido_Carrito.setimp_neto_pedido(0)
                clsPedido_Carrito.setimp_int_pedido(0)
                clsPedido_Carrito.setfk_id_producto(idProducto)

                clsPedido_Carrito.guardarPedidoCarriro()

            End If

            ' Both branches reach this confirmation, after which the form closes.
            MessageBox.Show("El Producto ha sido agregado con éxito al carrito !!.", "Alta Pedido", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Cursor = Cursors.Default
            Me.Close()

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "guardarPedidoCarrito")
        End Try
    End Sub

    Private Sub actualizarPedidoCarrito()
        Try

            If nudcantidad.Value = 0 Then
                MessageBox.Show("La Cantidad debe ser mayor a Cero!", "Cantidad", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                nudcantidad.Focus()
                Cursor = Cursors.Default
                Exit Sub
            End If

            ' The NumericUpDown Decimal value is converted to Double for actualizarCantidad.
            clsPedido_Carrito.actualizarCantidad(idPedidoCarrito, CDbl(nudcantidad.Value))

            MessageBox.Show("La Cantidad del Producto ha sido actualizada con éxito !!.", "Editar Pedido", MessageBoxButtons.OK, MessageBoxIcon.Information)

            Cursor = Cursors.Default

            Me.Close()

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "actualizarPedidoCarrito")
        End Try
        Cursor = Cursors.Default
    End Sub

    Private Sub btnEliminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEliminar.Click
        Try
            ' The line is deleted and the form closed only if the user answers Yes. Answering No
            ' leaves the form open.
            If MessageBox.Show("Está Seguro de Eliminar este Producto del Pedido.", "Confirmar", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                clsPedido_Carrito.eliminarPedidoCarrito(idPedidoCarrito)
                Me.Close()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "btnEliminar_Click")
        End Try
    End Sub
End Class
