Imports ClasesConexionGestionIntegral

''' <summary>
''' Answers, in order, the windows the program opens while a test runs. A WinForms timer ticks
''' inside every modal loop; at each tick the first pending answer takes the newest open form it
''' fits (a form type, or a message box by its caption) and acts on it. After 20 seconds every
''' open window is closed, so no test hangs on a dialog.
''' </summary>
Friend Class Respuestas
    ''' <summary>
    ''' Ticks only while Mostrar runs, because it starts the timer just before ShowDialog and stops
    ''' it after.
    ''' </summary>
    Private WithEvents reloj As New Timer With {.Interval = 50}
    ''' <summary>
    ''' Answers in the order they were added; only the first is ever tried, so a test must list them
    ''' in the order the windows appear.
    ''' </summary>
    Private ReadOnly pendientes As New List(Of Tuple(Of Func(Of Form, Boolean), Action(Of Form)))
    ''' <summary>
    ''' Set when the object is built, so the 20 seconds count from construction and not from
    ''' Mostrar.
    ''' </summary>
    Private ReadOnly inicio As Date = Date.Now
    ''' <summary>
    ''' Every visible form any tick has seen, kept so Mostrar can dispose all of them at the end.
    ''' </summary>
    Private ReadOnly vistos As New HashSet(Of Form)

    Public Function Cuando(Of T As Form)(ByVal accion As Action(Of T)) As Respuestas
        ' TypeOf also accepts subclasses of T, and the action gets the form cast to T; returning
        ' Me lets answers be chained.
        pendientes.Add(Tuple.Create(Of Func(Of Form, Boolean), Action(Of Form))(Function(f) TypeOf f Is T, Sub(f) accion(CType(f, T))))
        Return Me
    End Function

    ''' <summary>Answers the message box titled titulo with respuesta.</summary>
    Public Function Mensaje(ByVal titulo As String, Optional ByVal respuesta As DialogResult = DialogResult.OK) As Respuestas
        ' Needs both the exact caption and a window type whose name contains MessageBox, so a form
        ' that merely has the same title is not answered; setting DialogResult closes the modal
        ' box.
        pendientes.Add(Tuple.Create(Of Func(Of Form, Boolean), Action(Of Form))(
            Function(f) f.Text = titulo AndAlso f.GetType.Name.Contains("MessageBox"),
            Sub(f) f.DialogResult = respuesta))
        Return Me
    End Function

    Public Sub Mostrar(ByVal frm As Form)
        reloj.Start()
        ' Blocks until frm closes, while the timer answers the queue inside this modal loop,
        ' including dialogs opened by the answers.
        frm.ShowDialog()
        reloj.Stop()
        ' Disposed here, on this thread: Mono's finalizer of a closed dialog whose owner is gone
        ' throws and ends the process.
        frm.Dispose()
        For Each f In vistos
            f.Dispose()
        Next
        ' An answer left over means an expected window never appeared; the check runs after
        ' disposing, so a failure leaves no open forms behind.
        Assert.Empty(pendientes)
    End Sub

    Private Sub reloj_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles reloj.Tick
        ' Reversed so the last form in OpenForms is first; hidden forms are left out.
        Dim abiertos = Application.OpenForms.Cast(Of Form).Where(Function(f) f.Visible).Reverse.ToList
        ' Recorded before the timeout check, so forms closed by the timeout are still disposed in
        ' Mostrar.
        vistos.UnionWith(abiertos)
        If (Date.Now - inicio).TotalSeconds > 20 Then
            ' Pending answers stay in the queue, so the Assert.Empty in Mostrar then fails the
            ' test.
            abiertos.ForEach(Sub(f) f.Close())
            Exit Sub
        End If
        If pendientes.Count = 0 Then Exit Sub
        Dim r = pendientes(0)
        ' Only the newest window takes input; those under a modal one wait.
        Dim frm = abiertos.FirstOrDefault()
        ' When the head answer does not fit the top window, nothing is skipped; the same answer is
        ' tried again on the next tick.
        If frm Is Nothing OrElse Not r.Item1(frm) Then Exit Sub
        ' Removed before the action is queued, so a tick arriving first cannot run the same answer
        ' twice.
        pendientes.RemoveAt(0)
        ' Run from the message loop, not inside Tick: Mono fires no tick while one runs, and the
        ' action may open further dialogs.
        frm.BeginInvoke(r.Item2, frm)
    End Sub
End Class

''' <summary>
''' The cart and order jobs through the program's own forms,
''' against the test database. Each test makes its own client and products.
''' </summary>
Public Class PedidosTests
    Implements IDisposable

    Private ReadOnly restaurar As Action = GuardarGlobales()

    Private Shared Function Sql(ByVal query As String, ByVal ParamArray valores() As Object) As String
        Dim con As New clsConectarPostgreSQL
        con.openConection()
        con.consultas(query, valores)
        con.closeConection()
        Return If(con.estaVacio, "", con.getCampo("valor"))
    End Function

    Private Shared Sub Invocar(ByVal control As Control, ByVal metodo As String, ByVal args As EventArgs)
        ' Reaches the protected On... methods of a grid, raising the event as a user's click
        ' would.
        control.GetType.GetMethod(metodo, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(control, {args})
    End Sub

    ''' <summary>A logged-in client (globals as frmLogin sets them) with a CUIT of its own.</summary>
    Private Shared Function NuevoCliente(Optional ByVal activo As Boolean = True) As String
        ' "20" plus the last nine digits of the clock ticks, eleven digits in all; ticks ending in
        ' 123456789 give 20123456789.
        Dim cuit As String = "20" & (Date.Now.Ticks Mod 1000000000).ToString("000000000")
        ' Discounts 5 and 10 and profit 30 are what the login test expects to find in the globals.
        Global_idCliente = CLng(Sql("INSERT INTO clientes (doc_cliente, raz_soc_cliente, clave_cliente, es_activo, fk_id_condicion_venta, porcentaje_descuento, porcentaje_descuento_items, porc_ganancia_cliente) VALUES (@p0, 'CLIENTE ' || @p0, 'clave', @p1, 1, 5, 10, 30) RETURNING id_cliente AS valor", cuit, activo))
        Global_IDCondicionVenta = 1
        Return cuit
    End Function

    Private Shared Function NuevoProducto() As Long
        ' The code takes a new sequence value on each call, so every product gets a code of its
        ' own; brand and rubro 1 come from the constructor.
        Return CLng(Sql("INSERT INTO productos (cod_producto, des_producto, fk_id_producto_marca, fk_id_producto_rubro) VALUES ('C' || nextval('productos_id_producto_seq'), 'PRODUCTO', 1, 1) RETURNING id_producto AS valor"))
    End Function

    Private Shared Sub AlCarrito(ByVal idProducto As Long, Optional ByVal cantidad As Double = 1)
        ' A line for the current Global_idCliente, so NuevoCliente must run first; quantity
        ' defaults to 1.
        Sql("INSERT INTO pedidos_carrito (fec_pedido, imp_int_pedido, porc_desc_pedido, porc_iva_pedido, imp_neto_pedido, fk_id_producto, fk_id_cliente, can_pedido) VALUES (now(), 0, 0, 21, 0, @p0, @p1, @p2)", idProducto, Global_idCliente, cantidad)
    End Sub

    Public Sub New()
        Global_PedidosRemotos = True
        For Each fila In {"productos_marcas (id_producto_marca, des_producto_marca) VALUES (1, 'MARCA')", "productos_rubros (id_producto_rubro, des_producto_rubro) VALUES (1, 'RUBRO')",
                          "condiciones_venta (id_condicion_venta, des_condicion_venta) VALUES (1, 'CONTADO')", "tipos_pedidos (id_tipo_pedido, des_tipo_pedido) VALUES (1, 'PEDIDO')",
                          "operarios (id_operario, des_operario) VALUES (1, 'OPERARIO')", "productos_depositos (id_producto_deposito, des_producto_deposito) VALUES (1, 'DEPOSITO')"}
            ' ON CONFLICT DO NOTHING lets every test's constructor run even though rows with id 1
            ' are kept between tests.
            Ejecutar("INSERT INTO " & fila & " ON CONFLICT DO NOTHING")
        Next
        ' With a limit of 10 lines per order, the confirmation tests split the cart into several
        ' orders.
        Ejecutar("UPDATE configuracion_sistema SET cant_items_factura = 10")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Only the globals go back; rows stay, and each test filters its checks by its own
        ' client's id.
        restaurar()
    End Sub

    <Fact>
    Public Sub Login_rechaza_vacio_y_clave_erronea_y_guarda_el_cliente_y_el_CUIT()
        Dim cuit As String = NuevoCliente()
        Dim idCliente As Long = Global_idCliente
        ' Cleared so only a successful login can set it again.
        Global_idCliente = 0
        Dim frm As New frmLogin
        Dim r As New Respuestas
        ' An empty password brings up the Contraseña box and the login stays open for the next
        ' answer.
        r.Cuando(Of frmLogin)(Sub(f)
                                  f.txtCUIT.Text = cuit
                                  f.txtClave.Text = ""
                                  f.btnAceptar.PerformClick()
                              End Sub).Mensaje("Contraseña")
        ' A wrong password brings up Identificarse; the next answer checks that the client id is
        ' still 0.
        r.Cuando(Of frmLogin)(Sub(f)
                                  f.txtClave.Text = "otra"
                                  f.btnAceptar.PerformClick()
                              End Sub).Mensaje("Identificarse")
        r.Cuando(Of frmLogin)(Sub(f)
                                  Assert.Equal(0L, Global_idCliente)
                                  f.txtClave.Text = "clave"
                                  f.btnAceptar.PerformClick()
                              End Sub)
        r.Mostrar(frm)

        Assert.Equal(idCliente, Global_idCliente)
        Assert.Equal("CLIENTE " & cuit, Global_strRazonSocial)
        Assert.Equal(cuit, Global_strCUIT)
        Assert.Equal({1.0, 5, 10, 30}, {Global_IDCondicionVenta, Global_DescuentoCliente, Global_DescuentoClienteItems, Global_PorcGanancia})
        ' The next login offers the CUIT again.
        Dim otro As New frmLogin
        ' A new login window is shown only to read the CUIT it offers, then closed.
        Call New Respuestas().Cuando(Of frmLogin)(Sub(f) f.Close()).Mostrar(otro)
        Assert.Equal(cuit, otro.txtCUIT.Text)
    End Sub

    <Fact>
    Public Sub validarLogueo_rechaza_un_cliente_inactivo()
        Dim cuit As String = NuevoCliente(activo:=False)
        ' Checked directly on the class, without any form.
        Assert.False(clsCliente.validarLogueo(cuit, "clave"))
        Assert.Equal("Incorrecto!!. Verifique el Número de CUIT y Contraseña.", clsCliente.getMensajedeError())
    End Sub

    <Fact>
    Public Sub Agregar_al_carrito_rechaza_cero_y_suma_a_un_producto_ya_cargado()
        NuevoCliente()
        Dim idProducto As Long = NuevoProducto()
        ' The same product twice: the second pass, with 3, finds it already in the cart, asks
        ' Confirmar, and adds to that line, 2 + 3 = 5.
        For Each cantidad As Decimal In {2D, 3D}
            Dim r As New Respuestas
            r.Cuando(Of frmAltaEditarPedidoCarrito)(Sub(f)
                                                        ' Zero is refused with the Cantidad box, and the
                                                        ' form stays open for the next answer.
                                                        f.nudcantidad.Value = 0
                                                        f.btnAceptar.PerformClick()
                                                    End Sub).Mensaje("Cantidad")
            r.Cuando(Of frmAltaEditarPedidoCarrito)(Sub(f)
                                                        f.nudcantidad.Value = cantidad
                                                        f.btnAceptar.PerformClick()
                                                    End Sub)
            If cantidad = 3D Then r.Mensaje("Confirmar", DialogResult.Yes)
            r.Mensaje("Alta Pedido").Mostrar(New frmAltaEditarPedidoCarrito With {.esAlta = True, .idProducto = idProducto, .strCodProducto = "C", .strDesProducto = "PRODUCTO"})
        Next
        Assert.Equal("5", Sql("SELECT SUM(can_pedido) AS valor FROM pedidos_carrito WHERE fk_id_cliente = @p0", Global_idCliente))
        ' One cart line for the product, although its quantity is 5.
        Assert.Equal(1, clsPedidos_Carrito.getCantidadPedidos(Global_idCliente))
    End Sub

    <Fact>
    Public Sub Carrito_edita_y_borra_lineas_y_confirma_en_pedidos_de_cant_items_factura()
        NuevoCliente()
        ' 26 lines; one is edited and one deleted below, leaving 25 to confirm.
        For i As Integer = 1 To 26
            AlCarrito(NuevoProducto())
        Next
        Dim r As New Respuestas
        r.Cuando(Of frmAltaPedido)(Sub(f)
                                       f.GrillaPedidosPendientes.CurrentCell = f.GrillaPedidosPendientes.Rows(0).Cells("Cantidad")
                                       ' The current cell picks the line, and the double-click
                                       ' opens the edit form for it.
                                       Invocar(f.GrillaPedidosPendientes, "OnDoubleClick", EventArgs.Empty)
                                   End Sub)
        r.Cuando(Of frmAltaEditarPedidoCarrito)(Sub(f)
                                                    ' With 24 lines of 1 and this one of 7, the
                                                    ' confirmed orders add up to 31 units.
                                                    f.nudcantidad.Value = 7
                                                    f.btnAceptar.PerformClick()
                                                End Sub).Mensaje("Editar Pedido")
        r.Cuando(Of frmAltaPedido)(Sub(f)
                                       f.GrillaPedidosPendientes.CurrentCell = f.GrillaPedidosPendientes.Rows(1).Cells("Cantidad")
                                       ' Deletes the second line once Confirmar is answered Yes.
                                       f.btnEliminarItem.PerformClick()
                                   End Sub).Mensaje("Confirmar", DialogResult.Yes)
        r.Cuando(Of frmAltaPedido)(Sub(f)
                                       f.txtObs.Text = "OBS CONFIRMADO"
                                       f.btnAceptar.PerformClick()
                                   End Sub).Mensaje("Confirmar", DialogResult.Yes).Mensaje("Confirmación")
        r.Mostrar(New frmAltaPedido)

        ' 25 lines with a limit of 10: three orders of 10, 10 and 5 lines, each with its product.
        Assert.Equal("10,10,5 31 OBS CONFIRMADO", Sql("SELECT string_agg(n::text, ',' ORDER BY id_pedido) || ' ' || SUM(c) || ' ' || MIN(obs_pedido) AS valor FROM (SELECT p.id_pedido, p.obs_pedido, COUNT(*) AS n, SUM(i.can_item_pedido) AS c FROM pedidos AS p JOIN items_pedidos AS i ON i.fk_id_pedido = p.id_pedido JOIN productos_x_items_pedidos AS x ON x.fk_id_item_pedido = i.id_item_pedido WHERE p.fk_id_cliente = @p0 AND p.es_remoto GROUP BY p.id_pedido, p.obs_pedido) AS t", Global_idCliente))
        ' One ALTA PEDIDO log row per order written, three in all.
        Assert.Equal("3", Sql("SELECT COUNT(*) AS valor FROM log_pedidos_remotos WHERE fk_id_cliente = @p0 AND tipo_log = 'ALTA PEDIDO'", Global_idCliente))
        Assert.Equal(0, clsPedidos_Carrito.getCantidadPedidos(Global_idCliente))
    End Sub

    <Fact>
    Public Sub Confirmar_deshace_todo_si_un_guardado_falla_a_mitad()
        NuevoCliente()
        For i As Integer = 1 To 12
            ' 12 lines with a limit of 10: the first order takes 10, the second takes two, one of
            ' them with 5000 units.
            AlCarrito(NuevoProducto(), If(i = 12, 5000, 1))
        Next
        ' The 12th line, in the second order, breaks this rule after the first order is written.
        Sql("ALTER TABLE items_pedidos ADD CONSTRAINT prueba_segundo_pedido CHECK (can_item_pedido < 1000)")
        ' The constraint is dropped in Finally, so items_pedidos is left as before even when the
        ' test fails.
        Try
            Dim r As New Respuestas
            ' Confirming ends in the Error box; the form stays open and the next answer closes it.
            r.Cuando(Of frmAltaPedido)(Sub(f) f.btnAceptar.PerformClick()).Mensaje("Confirmar", DialogResult.Yes).Mensaje("Error")
            r.Cuando(Of frmAltaPedido)(Sub(f) f.Close()).Mostrar(New frmAltaPedido)
        Finally
            Sql("ALTER TABLE items_pedidos DROP CONSTRAINT prueba_segundo_pedido")
        End Try
        ' No order and no log row for the client: the first order, written before the failure, is
        ' undone too.
        Assert.Equal("0 0", Sql("SELECT (SELECT COUNT(*) FROM pedidos WHERE fk_id_cliente = @p0) || ' ' || (SELECT COUNT(*) FROM log_pedidos_remotos WHERE fk_id_cliente = @p0) AS valor", Global_idCliente))
        ' All 12 cart lines are still there.
        Assert.Equal(12, clsPedidos_Carrito.getCantidadPedidos(Global_idCliente))
    End Sub

    <Fact>
    Public Sub Pedidos_anteriores_abre_un_pedido_y_vuelve_a_cargar_un_item_al_carrito()
        NuevoCliente()
        Dim idProducto As Long = NuevoProducto()
        Dim idPedido As String = Sql("INSERT INTO pedidos (fec_pedido, nro_pedido, nro_suc_pedido, obs_pedido, es_remoto, fk_id_tipo_pedido, fk_id_operario, fk_id_producto_deposito, fk_id_cliente, fk_id_condicion_venta) VALUES (now(), 1, 1, 'OBS ANTERIOR', TRUE, 1, 1, 1, @p0, 1) RETURNING id_pedido AS valor", Global_idCliente)
        ' Inserts the item and its product link in one statement, the link taking the new item's
        ' id: one earlier line of 4 units.
        Sql("WITH i AS (INSERT INTO items_pedidos (can_item_pedido, porc_iva_item_pedido, fk_id_pedido) VALUES (4, 21, @p1) RETURNING id_item_pedido) INSERT INTO productos_x_items_pedidos (fk_id_producto, fk_id_item_pedido) SELECT @p0, id_item_pedido FROM i", idProducto, CLng(idPedido))
        Dim listado As String = "", items As Integer
        Dim r As New Respuestas
        r.Cuando(Of frmListadoPedidos)(Sub(f)
                                           listado = f.Grilla.Rows(0).Cells("Observaciones").Value & " " & f.Grilla.RowCount
                                           f.Grilla.CurrentCell = f.Grilla.Rows(0).Cells("Fecha")
                                           Invocar(f.Grilla, "OnDoubleClick", EventArgs.Empty)
                                       End Sub)
        r.Cuando(Of frmInfoPedido)(Sub(f)
                                       items = f.Grilla.RowCount
                                       f.Grilla.CurrentCell = f.Grilla.Rows(0).Cells("Agregar")
                                       ' A click on the Agregar cell of row 0 opens the cart form
                                       ' for that item.
                                       Invocar(f.Grilla, "OnCellClick", New DataGridViewCellEventArgs(f.Grilla.CurrentCell.ColumnIndex, 0))
                                   End Sub)
        ' Accepted without changing the quantity, so the 4 units of the earlier order go into the
        ' cart.
        r.Cuando(Of frmAltaEditarPedidoCarrito)(Sub(f) f.btnAceptar.PerformClick()).Mensaje("Alta Pedido")
        ' The detail is closed before the list, because only the newest window is answered.
        r.Cuando(Of frmInfoPedido)(Sub(f) f.Close()).Cuando(Of frmListadoPedidos)(Sub(f) f.Close())
        r.Mostrar(New frmListadoPedidos)

        Assert.Equal("OBS ANTERIOR 1", listado)
        Assert.Equal(1, items)
        Assert.Equal(idProducto & " 4", Sql("SELECT fk_id_producto || ' ' || can_pedido AS valor FROM pedidos_carrito WHERE fk_id_cliente = @p0", Global_idCliente))
    End Sub

    <Fact>
    Public Sub Cambiar_contrasena_pide_la_nueva_dos_veces_iguales()
        Dim cuit As String = NuevoCliente()
        Dim r As New Respuestas
        r.Cuando(Of frmCambiarContrasena)(Sub(f)
                                              f.txtClave.Text = "nueva"
                                              ' Different entries bring up the Contraseña box and
                                              ' the form stays open for a second try.
                                              f.txtRepetirClave.Text = "otra"
                                              f.btnAceptar.PerformClick()
                                          End Sub).Mensaje("Contraseña")
        r.Cuando(Of frmCambiarContrasena)(Sub(f)
                                              f.txtRepetirClave.Text = "nueva"
                                              f.btnAceptar.PerformClick()
                                          End Sub).Mensaje("Cambiar Contraseña")
        r.Mostrar(New frmCambiarContrasena)
        ' After the change the old password no longer works.
        Assert.False(clsCliente.validarLogueo(cuit, "clave"))
        Assert.True(clsCliente.validarLogueo(cuit, "nueva"))
    End Sub

    <Fact>
    Public Sub Cambiar_ganancia_parte_de_la_actual_y_la_guarda_para_el_cliente()
        NuevoCliente()
        ' Set before opening, because the form starts from the current profit, as the assertion on
        ' inicial checks.
        Global_PorcGanancia = 30
        Dim inicial As Decimal
        Dim r As New Respuestas
        r.Cuando(Of frmCambiarPorcGanancia)(Sub(f)
                                                inicial = f.nudporc_ganancia.Value
                                                f.nudporc_ganancia.Value = 45.5D
                                                ' The new value ends up both in the global and in
                                                ' the client's row.
                                                f.btnAceptar.PerformClick()
                                            End Sub).Mensaje("Cambiar Ganancia")
        r.Mostrar(New frmCambiarPorcGanancia)
        Assert.Equal(30D, inicial)
        Assert.Equal(45.5, Global_PorcGanancia)
        Assert.Equal(45.5, CDbl(Sql("SELECT porc_ganancia_cliente AS valor FROM clientes WHERE id_cliente = @p0", Global_idCliente)))
    End Sub

End Class
