''' <summary>
''' Reads budget lists from PostgreSQL through conPostgreSQL: the highest id, a filtered summary
''' with computed money totals, and the free-text client names of budgets not linked to a client
''' record. Each query method creates and opens a new connection object, then builds its SQL by
''' concatenation. siguiente, estaVacio, primero and CantidadRegistros only delegate to
''' conPostgreSQL without creating it. They therefore act on whatever result the last query left
''' there, and a query method must have run first.
''' </summary>
Public Class clsPresupuestos

    Dim query As String
    Dim util As New clsUtilidades

    ''' <summary>
    ''' Doubles single quotes as in clsPresupuesto. The ILIKE wildcards % and _ in the input are not
    ''' escaped, so they still act as patterns in the filters below.
    ''' </summary>
    Private Function textoSQL(valor As String) As String
        If valor Is Nothing Then
            Return ""
        End If
        Return valor.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Returns the largest id_presupuesto as text, read with getCampo after the connection is
    ''' closed.
    ''' </summary>
    Public Function MaximoValor() As String

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT MAX(id_presupuesto) AS idPresupuesto FROM Presupuestos"

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        MaximoValor = conPostgreSQL.getCampo("idPresupuesto")

    End Function

    ''' <summary>
    ''' Returns one row per budget with its totals. Each optional filter applies only when it is
    ''' non-empty (for idUsuario, non-zero), so the defaults leave every filter off.
    ''' </summary>
    Public Function getPresupuestos_DataSet(Optional fechaDesde As String = "",
                                            Optional fechaHasta As String = "",
                                            Optional strTiposFechas As String = "",
                                            Optional FiltroEstado As String = "",
                                            Optional FiltroNroPresupuesto As String = "",
                                            Optional FiltroCliente As String = "",
                                            Optional FiltroProducto As String = "",
                                            Optional FiltroConcepto As String = "",
                                            Optional idUsuario As Long = 0) As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' The Finally block closes the connection even when building or running the query throws,
        ' for example when CDate rejects a date bound.
        Try

        query = "SELECT "
        ' The same id is returned twice, under ID and under Número.
        query = query & "p.id_presupuesto AS ""ID"", "
        query = query & "p.id_presupuesto AS ""Número"", "
        query = query & "p.fec_presupuesto AS ""Fecha"", "
        query = query & "p.fec_vig_presupuesto AS ""Vigencia"", "
        query = query & "p.fec_recordatorio_presupuesto AS ""Recordatorio"", "
        query = query & "p.des_recordatorio_presupuesto AS ""Detalle Recordatorio"", "
        query = query & "p.cliente_presupuesto AS ""Cliente"", "
        query = query & "p.estado_presupuesto AS ""Estado"", "
        ' These scalar subqueries fetch client type, phones and email through
        ' presupuestos_x_clientes. A budget with no link gets NULL, and PostgreSQL raises an error
        ' if a budget is linked to more than one client.
        query = query & "(SELECT ct.des_cliente_tipo FROM clientes c, clientes_tipos ct, presupuestos_x_clientes pxc WHERE c.fk_id_cliente_tipo = ct.id_cliente_tipo "
        query = query & "AND c.id_cliente = pxc.fk_id_cliente AND pxc.fk_id_presupuesto = p.id_presupuesto)  AS ""Tipo Cliente"", "
        query = query & "(SELECT TRIM(c.cel_cliente || ' ' || c.tel_cliente) FROM clientes c, presupuestos_x_clientes pxc WHERE c.id_cliente = pxc.fk_id_cliente AND pxc.fk_id_presupuesto = p.id_presupuesto)  AS ""Teléfonos"", "
        query = query & "(SELECT c.mail1_cliente FROM clientes c, presupuestos_x_clientes pxc WHERE c.id_cliente = pxc.fk_id_cliente AND pxc.fk_id_presupuesto = p.id_presupuesto)  AS ""Email"", "
        query = query & "m.des_moneda AS ""Moneda"", "
        ' Per item, base is quantity times net price plus the item percentage of that; then the
        ' budget percentage of the base is added. Example: 2 x 100 = 200, item -10 gives 180,
        ' budget 5 gives 189 as Neto; IVA 21 gives 39.69; internal tax 3 per unit gives 6; Total =
        ' 189 + 39.69 + 6 = 234.69.
        query = query & "SUM(((ip.can_item_presupuesto * ip.imp_neto_item_presupuesto) + ((ip.porc_desc_item_presupuesto * (ip.can_item_presupuesto * ip.imp_neto_item_presupuesto)) / 100)) "
        query = query & "+ "
        query = query & "(p.porc_desc_presupuesto * "
        query = query & "((ip.can_item_presupuesto * ip.imp_neto_item_presupuesto) + ((ip.porc_desc_item_presupuesto * (ip.can_item_presupuesto * ip.imp_neto_item_presupuesto)) / 100)) "
        query = query & "/ 100) ) "
        query = query & "As ""Neto"","
        query = query & "SUM(ip.porc_iva_item_presupuesto * "
        query = query & "(((ip.can_item_presupuesto * ip.imp_neto_item_presupuesto) + ((ip.porc_desc_item_presupuesto * (ip.can_item_presupuesto * ip.imp_neto_item_presupuesto)) / 100)) "
        query = query & "+ "
        query = query & "(p.porc_desc_presupuesto * "
        query = query & "((ip.can_item_presupuesto * ip.imp_neto_item_presupuesto) + ((ip.porc_desc_item_presupuesto * (ip.can_item_presupuesto * ip.imp_neto_item_presupuesto)) / 100)) "
        query = query & "/ 100) ) "
        query = query & "/ 100)  as ""I.V.A."", "
        query = query & "(SUM(ip.can_item_presupuesto * ip.imp_int_item_presupuesto)) as ""Imp. Int."", "
        ' Total repeats the Neto, I.V.A. and Imp. Int. expressions and adds them, so a change to
        ' any of those formulas must be repeated here.
        query = query & "SUM(((ip.can_item_presupuesto * ip.imp_neto_item_presupuesto) + ((ip.porc_desc_item_presupuesto * (ip.can_item_presupuesto * ip.imp_neto_item_presupuesto)) / 100)) "
        query = query & "+ "
        query = query & "(p.porc_desc_presupuesto * "
        query = query & "((ip.can_item_presupuesto * ip.imp_neto_item_presupuesto) + ((ip.porc_desc_item_presupuesto * (ip.can_item_presupuesto * ip.imp_neto_item_presupuesto)) / 100)) "
        query = query & "/ 100) ) "
        query = query & "+ "
        query = query & "SUM(ip.porc_iva_item_presupuesto * "
        query = query & "(((ip.can_item_presupuesto * ip.imp_neto_item_presupuesto) + ((ip.porc_desc_item_presupuesto * (ip.can_item_presupuesto * ip.imp_neto_item_presupuesto)) / 100)) "
        query = query & "+ "
        query = query & "(p.porc_desc_presupuesto * "
        query = query & "((ip.can_item_presupuesto * ip.imp_neto_item_presupuesto) + ((ip.porc_desc_item_presupuesto * (ip.can_item_presupuesto * ip.imp_neto_item_presupuesto)) / 100)) "
        query = query & "/ 100) ) "
        query = query & "/ 100) "
        query = query & "+ "
        query = query & "(SUM(ip.can_item_presupuesto * ip.imp_int_item_presupuesto)) "
        query = query & " AS ""Total"", "
        query = query & "p.obs_presupuesto AS ""Observaciones"", "
        query = query & "p.nota_presupuesto AS ""Nota"", "
        query = query & "p.sumarizar_presupuesto AS ""Totalizar"", "
        query = query & "p.stock AS ""Stock"", "
        query = query & "p.porc_desc_presupuesto AS ""% Desc./Rec."", "
        query = query & "p.fk_id_operario AS ""IDOperario"", "
        query = query & "o.des_operario AS ""Usuario"" "
        query = query & "FROM Presupuestos p, "
        ' Items_Presupuesto is joined in the WHERE clause, so budgets with no items do not appear
        ' at all.
        query = query & "Items_Presupuesto AS ip, "
        query = query & "Operarios AS o, "
        query = query & "monedas As m "
        query = query & "WHERE p.fk_id_operario = o.id_operario "
        query = query & "AND ip.fk_id_presupuesto = p.id_presupuesto "
        query = query & "AND p.fk_id_moneda = m.id_moneda "

        If idUsuario <> 0 Then
            query = query & "AND o.id_operario =" & idUsuario & " "
        End If

        If FiltroEstado <> "" Then
            query = query & "AND p.estado_presupuesto = '" & textoSQL(FiltroEstado) & "' "
        End If

        ' Matches product code or description as a case-insensitive substring. Inside the subquery
        ' the alias p means productos, hiding the outer Presupuestos p. The filter removes item
        ' rows before grouping, so the totals then cover only the matching items, not the whole
        ' budget.
        If FiltroProducto <> "" Then
            FiltroProducto = "%" & FiltroProducto & "%"
            query = query & "AND ip.id_item_presupuesto IN (SELECT pip.fk_id_item_presupuesto "
            query = query & "FROM productos_x_items_presupuestos AS pip, "
            query = query & "productos AS p "
            query = query & "WHERE pip.fk_id_producto = p.id_producto "
            query = query & "AND ((p.cod_producto ILIKE '" & textoSQL(FiltroProducto) & "')  "
            query = query & "OR (p.des_producto ILIKE '" & textoSQL(FiltroProducto) & "')))  "
        End If

        ' Like the product filter, this keeps only items whose concept matches, so the totals
        ' cover just those items.
        If FiltroConcepto <> "" Then
            FiltroConcepto = "%" & FiltroConcepto & "%"
            query = query & "AND ip.id_item_presupuesto IN (SELECT cip.fk_id_item_presupuesto "
            query = query & "FROM conceptos_x_items_presupuesto AS cip, "
            query = query & "conceptos_presupuestos AS cpresup "
            query = query & "WHERE cip.fk_id_concepto_presupuesto = cpresup.id_concepto_presupuesto "
            query = query & "AND (cpresup.des_concepto_presupuesto ILIKE '" & textoSQL(FiltroConcepto) & "'))  "
        End If

        ' The date filter applies only when both bounds are given. Each bound is widened to the
        ' whole day, 00:00:00 to 23:59:59. Any strTiposFechas other than the three cases adds no
        ' date condition.
        If fechaDesde <> "" And fechaHasta <> "" Then

            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"

            Select Case strTiposFechas

                Case "PRESUPUESTO"
                    query = query & "AND (p.fec_presupuesto BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "

                Case "VIGENCIA"
                    query = query & "AND (p.fec_vig_presupuesto BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "

                Case "RECORDATORIO"
                    query = query & "AND (p.fec_recordatorio_presupuesto BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "

            End Select

        End If

        If FiltroNroPresupuesto <> "" Then
            ' Text that esNumero rejects is ignored without error; a numeric value is inserted
            ' unquoted.
            If util.esNumero(FiltroNroPresupuesto) = True Then
                query = query & "AND (p.id_presupuesto = " & FiltroNroPresupuesto & ") "
            End If
        End If

        If FiltroCliente <> "" Then
            FiltroCliente = "%" & FiltroCliente & "%"
            query = query & "AND (p.cliente_presupuesto ILIKE '" & textoSQL(FiltroCliente) & "') "
        End If

        ' Every non-aggregated column in the select list must appear here, so adding a selected
        ' column means adding it to this list too.
        query = query & "GROUP BY "
        query = query & "p.id_presupuesto, "
        query = query & "p.fec_presupuesto, "
        query = query & "p.fec_vig_presupuesto, "
        query = query & "p.cliente_presupuesto, "
        query = query & "p.obs_presupuesto, "
        query = query & "p.nota_presupuesto, "
        query = query & "m.des_moneda, "
        query = query & "p.sumarizar_presupuesto, "
        query = query & "p.stock, "
        query = query & "p.porc_desc_presupuesto, "
        query = query & "p.estado_presupuesto, "
        query = query & "p.fec_recordatorio_presupuesto, "
        query = query & "p.des_recordatorio_presupuesto, "
        query = query & "p.fk_id_operario, "
        query = query & "o.des_operario "
        query = query & "ORDER BY p.fec_presupuesto"

        getPresupuestos_DataSet = conPostgreSQL.consultas_DataSet(query)
        Finally
            conPostgreSQL.closeConection()
        End Try

    End Function


    ''' <summary>
    ''' Returns the distinct free-text client names of budgets that have no row in
    ''' presupuestos_x_clientes, sorted by name.
    ''' </summary>
    Public Function getClientes_Presupuestos_DataSet() As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT DISTINCT p.cliente_presupuesto AS ""Cliente"" "
        query = query & "FROM Presupuestos p "
        query = query & "WHERE p.id_presupuesto NOT IN "
        query = query & "(SELECT fk_id_presupuesto FROM presupuestos_x_clientes) "
        query = query & "ORDER BY p.cliente_presupuesto "

        getClientes_Presupuestos_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

    End Function


    ''' <summary>
    ''' Moves to the next row of the result last loaded into conPostgreSQL and returns what
    ''' Siguiente reports.
    ''' </summary>
    Public Function siguiente() As Boolean

        siguiente = conPostgreSQL.Siguiente()

    End Function


    Public Function estaVacio() As Boolean

        estaVacio = conPostgreSQL.estaVacio()

    End Function


    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub


    ''' <summary>
    ''' Row count of the result last loaded into conPostgreSQL.
    ''' </summary>
    Public Function CantidadRegistros() As Long

        CantidadRegistros = conPostgreSQL.TotalFilas

    End Function


End Class
