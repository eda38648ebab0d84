''' <summary>
''' Shows the current client's cart items in a grid and turns them into one or more stored orders,
''' or empties the cart. llenarGrillaPedidos loads the grid when the form opens and again after each
''' dialog or single-item deletion. The hidden ID, IVA and IDProducto columns of the grid feed the
''' save, edit and delete actions. On confirmation, btnAceptar_Click opens a connection and begins a
''' transaction, splits the rows into orders of at most intTotalItemsPorPedido items each, writes
''' every order with its items, product links and a log entry, deletes the cart and then commits.
''' Exceptions are written to the error log with the form name and a routine label.
''' </summary>
Public Class frmAltaPedido
    Dim strMensaje As String
    ''' <summary>
    ''' Class-level loop counters: i walks the grid rows and j counts the orders being written in
    ''' btnAceptar_Click.
    ''' </summary>
    Dim i As Integer
    Dim j As Integer
    ''' <summary>
    ''' Maximum items per order, read once from the system configuration when the form is created;
    ''' it sets the split of cart rows into orders and appears in the group caption.
    ''' </summary>
    Dim intTotalItemsPorPedido As Integer = clsConfiguracionSistema.getcant_items_factura

    Private Sub frmAltaPedido_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        Try
            ' Every key press the form receives is passed to ValidarAlfaNumerico, which receives
            ' the event arguments.
            ValidarAlfaNumerico(e)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "frmAltaPedido_KeyPress")
        End Try
    End Sub

    Private Sub llenarGrillaPedidos()
        Try
            ' The source is a DataSet, so DataMember must name the table to show; the columns
            ' below are looked up by the names that table provides.
            GrillaPedidosPendientes.DataSource = clsPedidos_Carrito.getPedidos_Carrito_DataSet(Global_idCliente)
            GrillaPedidosPendientes.DataMember = "TablaMultiple"
            ' These three columns are hidden but stay in the grid, because the save, delete and
            ' edit handlers read their values from the rows.
            GrillaPedidosPendientes.Columns.Item("ID").Visible = False
            GrillaPedidosPendientes.Columns.Item("IVA").Visible = False
            GrillaPedidosPendientes.Columns.Item("IDProducto").Visible = False
            GrillaPedidosPendientes.Columns.Item("Fecha").Width = 100
            GrillaPedidosPendientes.Columns.Item("Código").Width = 70
            GrillaPedidosPendientes.Columns.Item("Detalle").Width = 225
            GrillaPedidosPendientes.Columns.Item("Rubro").Width = 100
            GrillaPedidosPendientes.Columns.Item("Marca").Width = 100
            GrillaPedidosPendientes.Columns.Item("Cantidad").Width = 60
            GrillaPedidosPendientes.Columns.Item("Cantidad").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            ' With brands and categories switched off, their columns are hidden and Detalle takes
            ' over their width.
            If Global_UtilizarMarcasRubros = False Then
                GrillaPedidosPendientes.Columns.Item("Marca").Visible = False
                GrillaPedidosPendientes.Columns.Item("Rubro").Visible = False
                GrillaPedidosPendientes.Columns.Item("Detalle").Width = 400
            End If
            ' The caption shows the current row count next to the per-order limit, so the user can
            ' see how many orders the cart will produce.
            GrupoPedido.Text = "Items Solicitados" & " (" & GrillaPedidosPendientes.RowCount & ")." & " Máximo permitido por pedido " & intTotalItemsPorPedido & "."
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "llenarGrillaPedidos")
        End Try
    End Sub
    
    Private Sub frmAltaPedido_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The grid is filled before the focus goes to the observations box, which is copied
            ' into every order saved.
            llenarGrillaPedidos()
            txtObs.Focus()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "frmAltaPedido_Load")
        End Try
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try
            Cursor = Cursors.WaitCursor
            Dim intCantidadPedidosAlGuardar As Integer
            ' An empty cart ends the handler here, before any connection or transaction is opened.
            If GrillaPedidosPendientes.RowCount = 0 Then
                MessageBox.Show("No hay Items Cargados!.", "Sin Items", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                GrillaPedidosPendientes.Focus()
                Cursor = Cursors.Default
                Exit Sub
            Else
                ' The number of orders is the ceiling of rows divided by the limit. With 25 rows
                ' and a limit of 10, Fix(24 / 10) + 1 = 3, and with exactly 20 rows, Fix(19 / 10)
                ' + 1 = 2.
                intCantidadPedidosAlGuardar = Fix((GrillaPedidosPendientes.RowCount - 1) / intTotalItemsPorPedido) + 1
                If MessageBox.Show("Esta seguro que CONFIRMAR el pedido.", "Confirmar", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    ' All writes below share one transaction, so the orders, their items and the
                    ' cart deletion commit together in clsUtilidades.Commint.
                    clsUtilidades.openConection("")
                    clsUtilidades.Begin()
                    Dim int_limite_total_items_por_pedido As Integer = GrillaPedidosPendientes.RowCount - 1
                    ' Running count of rows saved so far; each new order starts its item loop at
                    ' this row, so no row is written twice.
                    Dim int_limite_total_items_guardado As Integer = 0
                    For j = 1 To intCantidadPedidosAlGuardar
                        Dim curNroComprobante As Long
                        ' The voucher number is computed again for each order, as the highest
                        ' existing number for this branch and order type plus one.
                        curNroComprobante = clsPedido.getMayor_Nro_Comprobante(GetNroSucPedido, GetIDTipoPedido) + 1
                        clsPedido.nuevoPedido()
                        clsPedido.setfec_fac_pedido(Date.Now)
                        clsPedido.setfec_pedido(Date.Now)
                        clsPedido.setfk_id_cliente(Global_idCliente)
                        clsPedido.setfk_id_condicion_venta(Global_IDCondicionVenta)
                        clsPedido.setfk_id_operario(GetIDOperario)
                        clsPedido.setfk_id_producto_deposito(GetIDDeposito)
                        clsPedido.setfk_id_tipo_pedido(GetIDTipoPedido)
                        clsPedido.setnro_pedido(curNroComprobante)
                        clsPedido.setnro_suc_pedido(GetNroSucPedido)
                        clsPedido.setrepetir(False)
                        clsPedido.setrepetir_dia(1)
                        clsPedido.setporc_desc_pedido("0")
                        clsPedido.setobs_pedido(txtObs.Text.Trim)
                        clsPedido.setorden_compra_pedido("")
                        clsPedido.setes_remoto(True)
                        ' A failed save shows the shared transaction message and leaves the
                        ' handler at once, skipping the remaining orders, the cart deletion and
                        ' the commit.
                        If clsPedido.guardarPedido() = False Then
                            MessageBox.Show(Global_MensajeErrorTransaccion, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Cursor = Cursors.Default
                            Exit Sub
                        End If
                        'traigo el maximo id de pedido recien guardado para guardar el item
                        Dim curIDPedido As Long
                        curIDPedido = clsPedidos.MaximoValor(True)
                        ' The upper bound is the last row, but the check at the end of the body
                        ' stops the loop once this order holds its share of items.
                        For i = int_limite_total_items_guardado To GrillaPedidosPendientes.RowCount - 1
                            clsItem_Pedido.nuevoItem_Pedido()
                            ' Cantidad and IVA come straight from the grid cells; the amounts and
                            ' discount are stored as zero.
                            clsItem_Pedido.setcan_item_pedido(GrillaPedidosPendientes.Rows.Item(i).Cells.Item("Cantidad").Value)
                            clsItem_Pedido.setimp_int_item_pedido("0")
                            clsItem_Pedido.setimp_neto_item_pedido("0")
                            clsItem_Pedido.setporc_desc_item_pedido("0")
                            clsItem_Pedido.setporc_iva_item_pedido(GrillaPedidosPendientes.Rows.Item(i).Cells.Item("IVA").Value)
                            clsItem_Pedido.setfk_id_pedido(curIDPedido)
                            If clsItem_Pedido.guardarItem_Pedido() = False Then
                                MessageBox.Show(Global_MensajeErrorTransaccion, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Cursor = Cursors.Default
                                Exit Sub
                            End If
                            'Traigo el maximo id del item recien insertado para guardar el item del producto
                            Dim curIDItem_Pedido As Long
                            curIDItem_Pedido = clsItems_Pedidos.MaximoValor
                            ' Each item row gets a matching product link, which ties the item to
                            ' the product in the hidden IDProducto column.
                            clsProducto_x_Item_Pedido.nuevoProducto_x_Item_Pedido()
                            clsProducto_x_Item_Pedido.setfk_id_item_pedido(curIDItem_Pedido)
                            clsProducto_x_Item_Pedido.setfk_id_producto(CLng(GrillaPedidosPendientes.Rows.Item(i).Cells.Item("IDProducto").Value))
                            If clsProducto_x_Item_Pedido.guardarProducto_x_Item_Pedido() = False Then
                                MessageBox.Show(Global_MensajeErrorTransaccion, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Cursor = Cursors.Default
                                Exit Sub
                            End If
                            int_limite_total_items_guardado += 1
                            ' The loop stops when the saved count reaches j times the limit. With
                            ' a limit of 10, order 1 stops after 10 rows and order 2 after 20. A
                            ' last, shorter order ends when the rows run out, because 25 / 3 never
                            ' equals 10.
                            If int_limite_total_items_guardado / j = intTotalItemsPorPedido Then
                                Exit For
                            End If
                        Next i
                        ' One log entry is written per order created, not one per confirmation.
                        If clsLog_Pedido_Remoto.guardarLog(Date.Now, "ALTA PEDIDO", Global_idCliente) = False Then
                            MessageBox.Show(Global_MensajeErrorTransaccion, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Cursor = Cursors.Default
                            Exit Sub
                        End If
                    Next
                    ' The cart is cleared only after every order has been written, inside the same
                    ' transaction.
                    If clsPedido_Carrito.eliminarPedidosCarrito_x_IDCliente(Global_idCliente) = False Then
                        MessageBox.Show(Global_MensajeErrorTransaccion, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Cursor = Cursors.Default
                        Exit Sub
                    End If
                    clsUtilidades.Commint()
                    clsUtilidades.closeConection()
                    MessageBox.Show("El pedido ha sido agregado con éxito!. Se eliminarán los items del Carrito", "Confirmación", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    ' The form closes only on a full success; the failure paths above leave it
                    ' open.
                    Me.Close()
                End If
            End If
            Cursor = Cursors.Default
        Catch ex As Exception
            ' Any exception rolls back the open transaction and closes the connection, so none of
            ' the orders written so far is kept.
            clsUtilidades.Rollback()
            clsUtilidades.closeConection()
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "btnAceptar_Click")
        End Try
        Cursor = Cursors.Default
    End Sub

    Private Sub btnEliminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEliminar.Click
        Try
            If MessageBox.Show("Esta seguro que ELIMINAR los items del pedido.", "Confirmar", MessageBoxButtons.YesNo, MessageBoxIcon.Stop) = Windows.Forms.DialogResult.Yes Then
                clsUtilidades.openConection("")
                clsUtilidades.Begin()
                ' Removes every cart row of the current client in a single call, wrapped in its
                ' own transaction.
                If clsPedido_Carrito.eliminarPedidosCarrito_x_IDCliente(Global_idCliente) = False Then
                    MessageBox.Show(Global_MensajeErrorTransaccion, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Cursor = Cursors.Default
                    Exit Sub
                End If
                clsUtilidades.Commint()
                clsUtilidades.closeConection()
                Me.Close()
            End If
        Catch ex As Exception
            clsUtilidades.Rollback()
            clsUtilidades.closeConection()
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "btnEliminar_Click")
        End Try
    End Sub

    Private Sub btnPedidosAnteriores_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPedidosAnteriores.Click
        Try
            Dim frm As New frmListadoPedidos
            frm.StartPosition = FormStartPosition.CenterScreen
            frm.ShowDialog()
            ' Disposed here: under Mono the finalizer of an undisposed dialog ends the process.
            frm.Dispose()
            ' An item of an old order may have been added to the cart there.
            llenarGrillaPedidos()
        Catch ex As Exception
            ' Errors here are only logged; no message is shown to the user.
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "btnPedidosAnteriores_Click")
        End Try
    End Sub

    Private Sub btnEliminarItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEliminarItem.Click
        Try
            ' Nothing happens without a selected cell. The grid is reloaded in any case, including
            ' when the user answers No.
            If IsNothing(GrillaPedidosPendientes.CurrentCell) = False Then
                If MessageBox.Show("¿ Eliminar Item ?", "Confirmar", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    ' The cart row to delete is identified by the hidden ID column of the row
                    ' holding the current cell.
                    If clsPedido_Carrito.eliminarPedidoCarrito(CLng(GrillaPedidosPendientes.Rows.Item(GrillaPedidosPendientes.CurrentCell.RowIndex).Cells.Item("ID").Value)) = False Then
                        MessageBox.Show(Global_MensajeErrorTransaccion, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Cursor = Cursors.Default
                        Exit Sub
                    End If
                End If
            End If
            llenarGrillaPedidos()
        Catch ex As Exception
            clsUtilidades.Rollback()
            clsUtilidades.closeConection()
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "GrillaPedidosPendientes_DoubleClick")
        End Try
    End Sub

    ''' <summary>
    ''' Opens the cart item editor in edit mode (esAlta = False) for the selected row's ID, then
    ''' reloads the grid so the changes appear.
    ''' </summary>
    Private Sub GrillaPedidosPendientes_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles GrillaPedidosPendientes.DoubleClick
        Try
            If IsNothing(GrillaPedidosPendientes.CurrentCell) = False Then
                Dim frmAux As New frmAltaEditarPedidoCarrito
                frmAux.StartPosition = FormStartPosition.CenterScreen
                frmAux.esAlta = False
                frmAux.idPedidoCarrito = CLng(GrillaPedidosPendientes.Rows.Item(GrillaPedidosPendientes.CurrentCell.RowIndex).Cells.Item("ID").Value)
                frmAux.ShowDialog()
                frmAux.Dispose()
                llenarGrillaPedidos()
            End If
        Catch ex As Exception
            clsUtilidades.Rollback()
            clsUtilidades.closeConection()
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "GrillaPedidosPendientes_DoubleClick")
        End Try
    End Sub
End Class
