' Builds and runs PostgreSQL queries over the items of supplier purchase orders, where each item
' is tied either to a purchase concept or to a product through link tables. Each query method
' creates a new conPostgreSQL connection, opens it, builds the SQL in the shared query field, runs
' it and closes the connection. Two methods return DataSets for grids. One lists a single order's
' items with computed line totals, and the other reports ordered quantities by supplier and item
' across orders. The remaining query methods each read one field: the highest item id, or an
' order's grand total. The cursor helpers at the end only delegate to whichever conPostgreSQL
' instance the latest query left behind, so they belong after a query call.
Imports System.Data
Imports System.Data.OleDb

Public Class clsItems_Ordenes_de_Compras_Proveedores
	''' <summary>
	''' Holds the SQL text being built; every query method starts it again with "query =" before
	''' appending, so no text carries over between calls.
	''' </summary>
	Private query As String
	''' <summary>
	''' Used only to turn the order total read from the result into a number.
	''' </summary>
	Private util As New clsUtilidades

	'Contiene el maximo valor de "Id_Item_Orden_de_Compra_Proveedor"
	Function MaximoValor() As String
		' Replaces the shared connection with a new instance, so the cursor helpers below
		' afterwards refer to this query's result.
		conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
		conPostgreSQL.openConection("")

		' MAX returns exactly one row even when the table is empty, with NULL as its value in that
		' case.
		query = "SELECT MAX(id_item_orden_de_compra_proveedor) " & _
				"AS id_item_orden_de_compra_proveedor " & _
				"FROM Items_Ordenes_de_Compras_Proveedores"

		' The field is read only after closeConection below, so this result must stay readable
		' once the connection is closed.
		conPostgreSQL.consultas(query)

		'se cierra la conexion
		conPostgreSQL.closeConection()

		'se retorna el valor obtenido
		Return conPostgreSQL.getCampo("id_item_orden_de_compra_proveedor")
	End Function

	''' <summary>
	''' Lists the items of one purchase order, matching idComprobanteCompraProveedor against the
	''' order foreign key and ordering by item id, with description, kind and a computed total per
	''' line.
	''' </summary>
	Function getItems_Ordenes_de_Compras_Proveedores_DataSet(ByVal idComprobanteCompraProveedor As Long) As DataSet
		conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
		conPostgreSQL.openConection("")

		query = "SELECT ioc.id_item_orden_de_compra_proveedor AS ""ID"", "
		query = query & "ioc.can_item_orden_de_compra_proveedor AS ""Cantidad"", "

		' Detalle is a scalar subquery over a UNION. It gives the concept description for an item
		' linked to a concept, the product description for one linked to a product, and NULL when
		' neither link exists. PostgreSQL raises an error if it yields more than one row, so an
		' item must not carry two different links.
		query = query & "("
		query = query & "(SELECT con.des_concepto_orden_de_compra_proveedor "
		query = query & "FROM conceptos_x_items_ordenes_de_compras_proveedores cioc, conceptos_ordenes_de_compras_proveedores con "
		query = query & "WHERE ioc.id_item_orden_de_compra_proveedor = cioc.fk_id_item_orden_de_compra_proveedor "
		query = query & "AND cioc.fk_id_concepto_orden_de_compra_proveedor = con.id_concepto_orden_de_compra_proveedor) "
		query = query & "UNION "
		query = query & "(SELECT p.des_producto "
		query = query & "FROM productos_x_items_ordenes_de_compras_proveedores pioc, productos p "
		query = query & "WHERE ioc.id_item_orden_de_compra_proveedor = pioc.fk_id_item_orden_de_compra_proveedor "
		query = query & "AND pioc.fk_id_producto = p.id_producto)) "
		query = query & "AS ""Detalle"", "


		' Tipo follows the same pattern with constant labels; an item linked to both a concept and
		' a product would yield both labels and make the whole query fail.
		query = query & "("
		query = query & "(SELECT 'CONCEPTO' "
		query = query & "FROM conceptos_x_items_ordenes_de_compras_proveedores cioc, conceptos_ordenes_de_compras_proveedores con "
		query = query & "WHERE ioc.id_item_orden_de_compra_proveedor = cioc.fk_id_item_orden_de_compra_proveedor "
		query = query & "AND cioc.fk_id_concepto_orden_de_compra_proveedor = con.id_concepto_orden_de_compra_proveedor) "
		query = query & " UNION "
		query = query & "(SELECT 'PRODUCTO' "
		query = query & "FROM productos_x_items_ordenes_de_compras_proveedores pioc, productos p "
		query = query & "WHERE ioc.id_item_orden_de_compra_proveedor = pioc.fk_id_item_orden_de_compra_proveedor "
		query = query & "AND pioc.fk_id_producto = p.id_producto)  "
		query = query & ") "
		query = query & "AS ""Tipo"", "

		query = query & "ioc.imp_neto_item_orden_de_compra_proveedor AS ""$ Neto"", "

		query = query & "ioc.porc_iva_item_orden_de_compra_proveedor AS ""IVA (%)"", "
		query = query & "ioc.porc_desc_item_orden_de_compra_proveedor AS ""D/R (%)"", "

		' The D/R percent is added to base = Cantidad * Neto, then IVA is applied on that result.
		' Example: 2 x 100 with D/R -10 and IVA 21 gives 200, then 180, then 180 + 37.8 = 217.8. A
		' negative D/R lowers the amount and a positive one raises it.
		query = query & "((ioc.can_item_orden_de_compra_proveedor * ioc.imp_neto_item_orden_de_compra_proveedor) "
		query = query & "+ "
		query = query & "(ioc.porc_desc_item_orden_de_compra_proveedor * "
		query = query & "(ioc.can_item_orden_de_compra_proveedor * ioc.imp_neto_item_orden_de_compra_proveedor) "
		query = query & "/ 100)) "
		query = query & "+ "
		query = query & "(ioc.porc_iva_item_orden_de_compra_proveedor * "
		query = query & "((ioc.can_item_orden_de_compra_proveedor * ioc.imp_neto_item_orden_de_compra_proveedor) "
		query = query & "+ "
		query = query & "(ioc.porc_desc_item_orden_de_compra_proveedor * "
		query = query & "(ioc.can_item_orden_de_compra_proveedor * ioc.imp_neto_item_orden_de_compra_proveedor) "
		query = query & "/ 100)) "
		query = query & "/ 100)"
		query = query & " AS ""$ Total"" "

		query = query & "FROM Items_Ordenes_de_Compras_Proveedores AS ioc "
		' The Long id is concatenated straight into the SQL text.
		query = query & "WHERE ioc.fk_id_orden_de_compra_proveedor = " & idComprobanteCompraProveedor & " "

		' Every selected expression except $ Total is repeated here; $ Total uses only grouped
		' columns, so any column added to the SELECT must also be added to this list.
		query = query & "GROUP BY "
		query = query & "ioc.id_item_orden_de_compra_proveedor, "
		query = query & "ioc.can_item_orden_de_compra_proveedor, "

		query = query & "("
		query = query & "(SELECT con.des_concepto_orden_de_compra_proveedor "
		query = query & "FROM conceptos_x_items_ordenes_de_compras_proveedores cioc, conceptos_ordenes_de_compras_proveedores con "
		query = query & "WHERE ioc.id_item_orden_de_compra_proveedor = cioc.fk_id_item_orden_de_compra_proveedor "
		query = query & "AND cioc.fk_id_concepto_orden_de_compra_proveedor = con.id_concepto_orden_de_compra_proveedor) "
		query = query & "UNION "
		query = query & "(SELECT p.des_producto "
		query = query & "FROM productos_x_items_ordenes_de_compras_proveedores pioc, productos p "
		query = query & "WHERE ioc.id_item_orden_de_compra_proveedor = pioc.fk_id_item_orden_de_compra_proveedor "
		query = query & "AND pioc.fk_id_producto = p.id_producto)), "

		query = query & "("
		query = query & "(SELECT 'CONCEPTO' "
		query = query & "FROM conceptos_x_items_ordenes_de_compras_proveedores cioc, conceptos_ordenes_de_compras_proveedores con "
		query = query & "WHERE ioc.id_item_orden_de_compra_proveedor = cioc.fk_id_item_orden_de_compra_proveedor "
		query = query & "AND cioc.fk_id_concepto_orden_de_compra_proveedor = con.id_concepto_orden_de_compra_proveedor) "
		query = query & " UNION "
		query = query & "(SELECT 'PRODUCTO' "
		query = query & "FROM productos_x_items_ordenes_de_compras_proveedores pioc, productos p "
		query = query & "WHERE ioc.id_item_orden_de_compra_proveedor = pioc.fk_id_item_orden_de_compra_proveedor "
		query = query & "AND pioc.fk_id_producto = p.id_producto)  "
		query = query & "), "

		query = query & "ioc.imp_neto_item_orden_de_compra_proveedor, "
		query = query & "ioc.porc_iva_item_orden_de_compra_proveedor, "
		query = query & "ioc.porc_desc_item_orden_de_compra_proveedor "

		query = query & "ORDER BY ioc.id_item_orden_de_compra_proveedor "

		Dim DS As DataSet = conPostgreSQL.consultas_DataSet(query)

		conPostgreSQL.closeConection()

		Return DS
	End Function

	''' <summary>
	''' Returns the grand total of one order. The order-level discount percent from
	''' Ordenes_de_Compras_Proveedores is applied after each item's own D/R and before IVA.
	''' </summary>
	Function getImporteTotalOrdenDeCompraProveedor(ByVal idOrdenDeCompraProveedor As Long) As Double
		conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
		conPostgreSQL.openConection("")

		query = "SELECT "
		' For each item, after = base + D/R%, then withOrder = after + after * orderDesc / 100,
		' then withOrder plus IVA% of withOrder, summed over all items. Example: base 200, D/R
		' -10, order -5, IVA 21 gives 180, then 171, then 171 + 35.91 = 206.91.
		query = query & "SUM( "
		query = query & "("
		query = query & "((ioc.can_item_orden_de_compra_proveedor * ioc.imp_neto_item_orden_de_compra_proveedor) "
		query = query & "+ "
		query = query & "(ioc.porc_desc_item_orden_de_compra_proveedor * "
		query = query & "(ioc.can_item_orden_de_compra_proveedor * ioc.imp_neto_item_orden_de_compra_proveedor) "
		query = query & "/ 100)) "
		query = query & "+"
		query = query & "((ioc.can_item_orden_de_compra_proveedor * ioc.imp_neto_item_orden_de_compra_proveedor) "
		query = query & "+ "
		query = query & "(ioc.porc_desc_item_orden_de_compra_proveedor * "
		query = query & "(ioc.can_item_orden_de_compra_proveedor * ioc.imp_neto_item_orden_de_compra_proveedor) "
		query = query & "/ 100))   "
		query = query & "* oc.porc_desc_orden_de_compra_proveedor /100 "
		query = query & ") "
		query = query & "+ "
		query = query & "(ioc.porc_iva_item_orden_de_compra_proveedor * "
		query = query & "("
		query = query & "((ioc.can_item_orden_de_compra_proveedor * ioc.imp_neto_item_orden_de_compra_proveedor) "
		query = query & "+ "
		query = query & "(ioc.porc_desc_item_orden_de_compra_proveedor * "
		query = query & "(ioc.can_item_orden_de_compra_proveedor * ioc.imp_neto_item_orden_de_compra_proveedor) "
		query = query & "/ 100)) "
		query = query & "+"
		query = query & "((ioc.can_item_orden_de_compra_proveedor * ioc.imp_neto_item_orden_de_compra_proveedor) "
		query = query & "+ "
		query = query & "(ioc.porc_desc_item_orden_de_compra_proveedor * "
		query = query & "(ioc.can_item_orden_de_compra_proveedor * ioc.imp_neto_item_orden_de_compra_proveedor) "
		query = query & "/ 100))   "
		query = query & "* oc.porc_desc_orden_de_compra_proveedor /100 "
		query = query & ")    "
		query = query & "/ 100) "
		query = query & ") "
		query = query & " AS ""Total"" "

		' The join to the order row supplies oc.porc_desc_orden_de_compra_proveedor to every item
		' of that order.
		query = query & "FROM Items_Ordenes_de_Compras_Proveedores AS ioc, "
		query = query & "Ordenes_de_Compras_Proveedores AS oc "
		query = query & "WHERE ioc.fk_id_orden_de_compra_proveedor = oc.id_orden_de_compra_proveedor "
		query = query & "AND ioc.fk_id_orden_de_compra_proveedor = " & idOrdenDeCompraProveedor & " "

		' Grouping by the order id yields one row for the requested order, or no row at all when
		' it has no items.
		query = query & "GROUP BY oc.id_orden_de_compra_proveedor "

		conPostgreSQL.consultas(query)

		Dim importeTotal As Double
		' Read before closeConection, then passed through util.obtenerNumeroNoNulo before being
		' returned as a Double.
		importeTotal = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Total"))

		conPostgreSQL.closeConection()

		Return importeTotal
	End Function

	''' <summary>
	''' Builds a report of ordered quantities across orders, one row per supplier and item
	''' description, kind and id, with optional filters. Empty strings and an IDProveedor of 0 mean
	''' no filter for that argument.
	''' </summary>
	Function getItems_Ordenes_Compras_DataSet(Optional ByVal fechaDesde As String = "",
											  Optional ByVal fechaHasta As String = "",
											  Optional ByVal strTiposFechas As String = "",
											  Optional ByVal Filtro As String = "",
											  Optional ByVal FiltroProveedor As String = "",
											  Optional ByVal IDProveedor As Long = 0,
											  Optional ByVal strEstado As String = "") As DataSet

		conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
		conPostgreSQL.openConection("")

		' The Finally block closes the connection both on the normal return and on any exception,
		' including a CDate failure on an unparseable date string.
		Try
		query = "SELECT "

		query = query & "p.id_proveedor AS ""IDProveedor"", "
		' Supplier display text; PostgreSQL's || operator yields NULL if either name is NULL.
		query = query & "p.raz_soc_proveedor || ' - ' || p.nom_fan_proveedor AS ""Proveedor"", "

		' Inside these subqueries the alias p means productos and hides the outer Proveedores p,
		' so p.des_producto resolves to the product table.
		query = query & "("
		query = query & "(SELECT con.des_concepto_orden_de_compra_proveedor "
		query = query & "FROM conceptos_x_items_ordenes_de_compras_Proveedores cioc, conceptos_ordenes_de_compras_Proveedores con "
		query = query & "WHERE ioc.id_item_orden_de_compra_proveedor = cioc.fk_id_item_orden_de_compra_proveedor "
		query = query & "AND cioc.fk_id_concepto_orden_de_compra_proveedor = con.id_concepto_orden_de_compra_proveedor) "
		query = query & "UNION "
		query = query & "(SELECT p.des_producto "
		query = query & "FROM productos_x_items_ordenes_de_compras_proveedores pioc, productos p "
		query = query & "WHERE ioc.id_item_orden_de_compra_proveedor = pioc.fk_id_item_orden_de_compra_proveedor "
		query = query & "AND pioc.fk_id_producto = p.id_producto)) "
		query = query & "AS ""Detalle"", "

		query = query & "("
		query = query & "(SELECT 'CONCEPTO' "
		query = query & "FROM conceptos_x_items_ordenes_de_compras_proveedores cioc, conceptos_ordenes_de_compras_proveedores con "
		query = query & "WHERE ioc.id_item_orden_de_compra_proveedor = cioc.fk_id_item_orden_de_compra_proveedor "
		query = query & "AND cioc.fk_id_concepto_orden_de_compra_proveedor = con.id_concepto_orden_de_compra_proveedor) "
		query = query & "UNION "
		query = query & "(SELECT 'PRODUCTO' "
		query = query & "FROM productos_x_items_ordenes_de_compras_proveedores pioc, productos p "
		query = query & "WHERE ioc.id_item_orden_de_compra_proveedor = pioc.fk_id_item_orden_de_compra_proveedor "
		query = query & "AND pioc.fk_id_producto = p.id_producto)  "
		query = query & ") "
		query = query & "AS ""Tipo"", "

		' IDTipo gives the concept id or the product id depending on the link, so its meaning
		' depends on Tipo. Two different ids for one item would make the UNION return two rows and
		' the query fail.
		query = query & "("
		query = query & "(SELECT cioc.fk_id_concepto_orden_de_compra_proveedor "
		query = query & "FROM conceptos_x_items_ordenes_de_compras_proveedores cioc, conceptos_ordenes_de_compras_proveedores con "
		query = query & "WHERE ioc.id_item_orden_de_compra_proveedor = cioc.fk_id_item_orden_de_compra_proveedor "
		query = query & "AND cioc.fk_id_concepto_orden_de_compra_proveedor = con.id_concepto_orden_de_compra_proveedor) "
		query = query & "UNION "
		query = query & "(SELECT pioc.fk_id_producto "
		query = query & "FROM productos_x_items_ordenes_de_compras_proveedores pioc, productos p "
		query = query & "WHERE ioc.id_item_orden_de_compra_proveedor = pioc.fk_id_item_orden_de_compra_proveedor "
		query = query & "AND pioc.fk_id_producto = p.id_producto)  "
		query = query & ") "
		query = query & "AS ""IDTipo"", "

		' Quantities of the same item across a supplier's orders are summed. For example, two
		' orders with 5 units of one product give Pedido 10.
		query = query & "SUM(ioc.can_item_orden_de_compra_proveedor) AS ""Pedido"", "

		' Comprado and Faltante are always 0.0 in the result of this query.
		query = query & "0.0  AS ""Comprado"", "
		query = query & "0.0  AS ""Faltante"" "


		query = query & "FROM items_ordenes_de_compras_proveedores ioc, "
		' Unquoted identifiers fold to lowercase in PostgreSQL, so Proveedores here and
		' proveedores elsewhere name the same table.
		query = query & "Proveedores AS p, "
		query = query & "ordenes_de_compras_proveedores oc "
		query = query & "WHERE ioc.fk_id_orden_de_compra_proveedor = oc.id_orden_de_compra_proveedor "
		query = query & "AND oc.fk_id_proveedor = p.id_proveedor "

		If IDProveedor <> 0 Then
			query = query & "AND oc.fk_id_proveedor = " & IDProveedor & " "
		End If

		If FiltroProveedor <> "" Then
			' Single quotes are doubled so the value stays inside its SQL string literal; the %
			' wildcards let ILIKE match the text anywhere, ignoring case.
			FiltroProveedor = "%" & Replace(FiltroProveedor, "'", "''") & "%"
			query = query & "AND ((p.raz_soc_proveedor ILIKE '" & FiltroProveedor & "') "
			query = query & "OR (p.nom_fan_proveedor ILIKE '" & FiltroProveedor & "')) "
		End If


		If strEstado <> "" Then
			Select Case strEstado
				Case "TODOS"
				Case "CANCELADOS"
					query = query & "AND ioc.estado_item_orden_de_compra_proveedor = 'CANCELADO' "
				Case "ACTIVOS"
					query = query & "AND ioc.estado_item_orden_de_compra_proveedor = 'ACTIVO' "
				Case "ENTREGADOS"
					query = query & "AND ioc.estado_item_orden_de_compra_proveedor = 'ENTREGADO' "
			End Select
		End If


		If Filtro <> "" Then
			' Matches either the order number as text or the item's concept or product
			' description. An item with neither link has a NULL description and can match only
			' through its order number.
			Filtro = "%" & Replace(Filtro, "'", "''") & "%"
			query = query & "AND "
			query = query & "((text(ioc.fk_id_orden_de_compra_proveedor) ILIKE '" & Filtro & "') "
			query = query & "OR "

			query = query & "((SELECT con.des_concepto_orden_de_compra_proveedor "
			query = query & "FROM conceptos_x_items_ordenes_de_compras_proveedores cioc, conceptos_ordenes_de_compras_proveedores con "
			query = query & "WHERE ioc.id_item_orden_de_compra_proveedor = cioc.fk_id_item_orden_de_compra_proveedor "
			query = query & "AND cioc.fk_id_concepto_orden_de_compra_proveedor = con.id_concepto_orden_de_compra_proveedor) "
			query = query & "UNION "
			query = query & "(SELECT p.des_producto "
			query = query & "FROM productos_x_items_ordenes_de_compras_proveedores pioc, productos p "
			query = query & "WHERE ioc.id_item_orden_de_compra_proveedor = pioc.fk_id_item_orden_de_compra_proveedor "
			query = query & "AND pioc.fk_id_producto = p.id_producto)) "
			query = query & "ILIKE '" & Filtro & "') "
		End If

		' Both dates are required; when only one is given, no date condition is added.
		If fechaDesde <> "" And fechaHasta <> "" Then
			' CDate parses with the current culture. The range runs from the start of fechaDesde
			' to 23:59:59 of fechaHasta, and BETWEEN includes both ends.
			fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
			fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
			' Any strTiposFechas other than the two listed values drops the date condition even
			' when both dates are given.
			Select Case strTiposFechas
				Case "COMPROBANTE"
					query = query & "AND (oc.fec_orden_de_compra_proveedor BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
				Case "ENTREGA ESTIMADA"
					query = query & "AND (oc.fec_ent_orden_de_compra_proveedor BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
			End Select
		End If

		' The grouping keys repeat the non-aggregate SELECT expressions exactly. WHERE filters
		' apply before grouping, so Pedido sums only the items that passed every filter.
		query = query & "GROUP BY "
		query = query & "p.id_proveedor, "
		query = query & "p.raz_soc_proveedor || ' - ' || p.nom_fan_proveedor, "
		query = query & "("
		query = query & "(SELECT con.des_concepto_orden_de_compra_proveedor "
		query = query & "FROM conceptos_x_items_ordenes_de_compras_Proveedores cioc, conceptos_ordenes_de_compras_Proveedores con "
		query = query & "WHERE ioc.id_item_orden_de_compra_proveedor = cioc.fk_id_item_orden_de_compra_proveedor "
		query = query & "AND cioc.fk_id_concepto_orden_de_compra_proveedor = con.id_concepto_orden_de_compra_proveedor) "
		query = query & "UNION "
		query = query & "(SELECT p.des_producto "
		query = query & "FROM productos_x_items_ordenes_de_compras_proveedores pioc, productos p "
		query = query & "WHERE ioc.id_item_orden_de_compra_proveedor = pioc.fk_id_item_orden_de_compra_proveedor "
		query = query & "AND pioc.fk_id_producto = p.id_producto)), "
		query = query & "("
		query = query & "(SELECT 'CONCEPTO' "
		query = query & "FROM conceptos_x_items_ordenes_de_compras_proveedores cioc, conceptos_ordenes_de_compras_proveedores con "
		query = query & "WHERE ioc.id_item_orden_de_compra_proveedor = cioc.fk_id_item_orden_de_compra_proveedor "
		query = query & "AND cioc.fk_id_concepto_orden_de_compra_proveedor = con.id_concepto_orden_de_compra_proveedor) "
		query = query & "UNION "
		query = query & "(SELECT 'PRODUCTO' "
		query = query & "FROM productos_x_items_ordenes_de_compras_proveedores pioc, productos p "
		query = query & "WHERE ioc.id_item_orden_de_compra_proveedor = pioc.fk_id_item_orden_de_compra_proveedor "
		query = query & "AND pioc.fk_id_producto = p.id_producto)  "
		query = query & "), "
		query = query & "("
		query = query & "(SELECT cioc.fk_id_concepto_orden_de_compra_proveedor "
		query = query & "FROM conceptos_x_items_ordenes_de_compras_proveedores cioc, conceptos_ordenes_de_compras_proveedores con "
		query = query & "WHERE ioc.id_item_orden_de_compra_proveedor = cioc.fk_id_item_orden_de_compra_proveedor "
		query = query & "AND cioc.fk_id_concepto_orden_de_compra_proveedor = con.id_concepto_orden_de_compra_proveedor) "
		query = query & "UNION "
		query = query & "(SELECT pioc.fk_id_producto "
		query = query & "FROM productos_x_items_ordenes_de_compras_proveedores pioc, productos p "
		query = query & "WHERE ioc.id_item_orden_de_compra_proveedor = pioc.fk_id_item_orden_de_compra_proveedor "
		query = query & "AND pioc.fk_id_producto = p.id_producto)  "
		query = query & ") "

		Dim DS As DataSet = conPostgreSQL.consultas_DataSet(query)

		Return DS
		Finally
		conPostgreSQL.closeConection()
		End Try
	End Function

	''' <summary>
	''' Advances the cursor of the current conPostgreSQL instance, which is the one created by the
	''' last query method called.
	''' </summary>
	Function siguiente() As Boolean
		Return conPostgreSQL.Siguiente()
	End Function

	'Devuelve si no se encontraron registros dentro de una consulta hecha en la
	'base de datos
	Function estaVacio() As Boolean
		' Reports emptiness of the result held by the current conPostgreSQL instance, not of any
		' DataSet already returned.
		Return conPostgreSQL.estaVacio
	End Function

	Sub primero()
		' Moves the current instance's cursor back to its first row, so a result can be walked
		' again with siguiente.
		conPostgreSQL.Primero()
	End Sub

	'Devuelve el numero de filas resultante de una consulta
	Function CantidadRegistros() As Long
		' Row count of the result held by the current conPostgreSQL instance.
		Return conPostgreSQL.TotalFilas
	End Function


End Class
