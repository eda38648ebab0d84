''' <summary>
''' Reads supplier purchase orders from PostgreSQL for lists and filters. One method returns the
''' highest order id, two return distinct delivery places and destinations, and the main one returns
''' a DataSet with one row per order and its totals. Each method gives conPostgreSQL a new
''' connection, opens it, runs one SQL string built in the query field, and closes it. Filter
''' arguments are added to the WHERE clause as text. String arguments have their single quotes
''' doubled, except the order-number filter, which is added only when util.esNumero accepts it.
''' </summary>
Public Class clsOrdenes_de_Compras_Proveedores
    Dim util As New clsUtilidades
    Dim query As String
    ''' <summary>
    ''' Returns the highest order id as a string, read after the connection is closed. On an empty
    ''' table MAX yields NULL, and what comes back then depends on getCampo.
    ''' </summary>
    Function MaximoValor() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT MAX(id_orden_de_compra_proveedor) AS ""idOrdenCompra"" FROM Ordenes_de_Compras_Proveedores"

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        MaximoValor = conPostgreSQL.getCampo("idOrdenCompra")
    End Function

    Function getLugaresEntregas_DataSet() As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' DISTINCT collapses repeated delivery places into one row each, and a NULL, if present,
        ' also appears as a single row; the result is sorted by the place text.
        query = "SELECT DISTINCT oc.lugar_entrega_orden_de_compra_proveedor AS ""Lugares"" "
        query = query & "FROM Ordenes_de_Compras_Proveedores oc "
        query = query & "ORDER BY oc.lugar_entrega_orden_de_compra_proveedor "

        getLugaresEntregas_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function
    Function getDestinos_DataSet() As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT DISTINCT oc.destino_orden_de_compra_proveedor AS ""Destinos"" "
        query = query & "FROM Ordenes_de_Compras_Proveedores oc "
        query = query & "ORDER BY oc.destino_orden_de_compra_proveedor "

        getDestinos_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' All filters are optional, and an empty string disables each one. The date range applies only
    ''' when both dates are given and strTiposFechas is one of the two recognized values.
    ''' </summary>
    Function getOrdenes_de_Compras_Proveedores_DataSet(Optional fechaDesde As String = "", Optional fechaHasta As String = "", Optional strTiposFechas As String = "", Optional FiltroIDOrdenCompra As String = "", Optional FiltroProveedor As String = "", Optional strFiltro As String = "", Optional strEstado As String = "") As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query = query & "oc.id_orden_de_compra_proveedor AS ""ID"", "
        query = query & "oc.nro_orden_de_compra_proveedor AS ""Número"", "
        query = query & "oc.fec_orden_de_compra_proveedor AS ""Fecha"", "
        query = query & "oc.fec_ent_orden_de_compra_proveedor AS ""Entrega"", "
        query = query & "p.raz_soc_proveedor AS ""Proveedor"", "
        ' Neto sums quantity times unit net amount per item, with no discount applied.
        query = query & "SUM(ioc.can_item_orden_de_compra_proveedor * ioc.imp_neto_item_orden_de_compra_proveedor) "
        query = query & "As ""Neto"","
        ' The I.V.A. column applies each item's VAT percentage to that item's undiscounted net, so
        ' an item with net 100 and 21 contributes 21.
        query = query & "SUM(ioc.porc_iva_item_orden_de_compra_proveedor * "
        query = query & "(ioc.can_item_orden_de_compra_proveedor * ioc.imp_neto_item_orden_de_compra_proveedor) "
        query = query & "/ 100)  as ""I.V.A."", "
        ' For each item, B = quantity*net, L = B + B*item%/100, A = L + L*order%/100, and the item
        ' adds A + A*VAT%/100. For example, quantity 2, net 50, item 10%, order 5% and VAT 21%
        ' give B=100, L=110, A=115.5, and 115.5+24.255=139.755.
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
        query = query & " AS ""Total"", "
        query = query & "m.des_moneda AS ""Moneda"", "
        query = query & "oc.imp_moneda AS ""Cotización"", "
        query = query & "oc.porc_desc_orden_de_compra_proveedor AS ""% D/R"", "
        query = query & "oc.estado_orden_de_compra_proveedor AS ""Estado"", "
        query = query & "oc.obs_orden_de_compra_proveedor AS ""Observaciones"", "
        query = query & "t.des_transporte AS ""Transporte"", "
        query = query & "oc.lugar_entrega_orden_de_compra_proveedor AS ""Lugar Entrega"", "
        query = query & "oc.referencia_orden_de_compra_proveedor AS ""Referencia"", "
        query = query & "oc.destino_orden_de_compra_proveedor AS ""Destino"", "
        query = query & "oc.nota_orden_de_compra_proveedor AS ""Nota"", "
        query = query & "coc.des_condicion_compra AS ""Condición"", "
        query = query & "o.des_operario AS ""Usuario"" "


        ' These are comma joins filtered in WHERE, so they act as inner joins: an order with no
        ' items, or a missing transport, currency, operator, supplier or purchase condition, is
        ' left out of the result.
        query = query & "FROM Ordenes_de_Compras_Proveedores AS oc, "
        query = query & "Transportes AS t, "
        query = query & "Monedas AS m, "
        query = query & "Operarios AS o, "
        query = query & "Proveedores AS p, "
        query = query & "Condiciones_Compra AS coc, "
        query = query & "Items_Ordenes_de_Compras_Proveedores AS ioc "
        query = query & "WHERE oc.fk_id_transporte = t.id_transporte "
        query = query & "AND oc.fk_id_proveedor = p.id_proveedor "
        query = query & "AND oc.fk_id_moneda = m.id_moneda "
        query = query & "AND ioc.fk_id_orden_de_compra_proveedor = oc.id_orden_de_compra_proveedor "
        query = query & "AND oc.fk_id_condicion_compra = coc.id_condicion_compra "
        query = query & "AND oc.fk_id_operario = o.id_operario "

        If strEstado <> "" Then
            query = query & "AND (oc.estado_orden_de_compra_proveedor = '" & Replace(strEstado, "'", "''") & "') "
        End If

        ' The filter matches the order number, not the internal ID. A non-numeric value is
        ' silently ignored, and a numeric one is added unquoted.
        If FiltroIDOrdenCompra <> "" Then
            If util.esNumero(FiltroIDOrdenCompra) Then
                query = query & "AND (oc.nro_orden_de_compra_proveedor = " & FiltroIDOrdenCompra & ") "
            End If
        End If

        If FiltroProveedor <> "" Then
            ' Wrapping the value in % makes ILIKE a case-insensitive substring match, so "sur"
            ' matches any supplier legal or trade name containing it. A % or _ typed by the user
            ' also acts as a wildcard.
            FiltroProveedor = "%" & Replace(FiltroProveedor, "'", "''") & "%"
            query = query & "AND ((p.raz_soc_proveedor ILIKE '" & FiltroProveedor & "') "
            query = query & "OR (p.nom_fan_proveedor ILIKE '" & FiltroProveedor & "')) "
        End If

        If strFiltro <> "" Then
            ' The free-text search matches the same substring against supplier names, transport,
            ' purchase condition, observations, delivery place, reference, destination, note and
            ' operator; any single match keeps the row.
            strFiltro = "%" & Replace(strFiltro, "'", "''") & "%"
            query = query & "AND ((p.raz_soc_proveedor ILIKE '" & strFiltro & "') "
            query = query & "OR (p.nom_fan_proveedor ILIKE '" & strFiltro & "') "
            query = query & "OR (t.des_transporte ILIKE '" & strFiltro & "') "
            query = query & "OR (coc.des_condicion_compra ILIKE '" & strFiltro & "') "
            query = query & "OR (oc.obs_orden_de_compra_proveedor ILIKE '" & strFiltro & "') "
            query = query & "OR (oc.lugar_entrega_orden_de_compra_proveedor ILIKE '" & strFiltro & "') "
            query = query & "OR (oc.referencia_orden_de_compra_proveedor ILIKE '" & strFiltro & "') "
            query = query & "OR (oc.destino_orden_de_compra_proveedor ILIKE '" & strFiltro & "') "
            query = query & "OR (oc.nota_orden_de_compra_proveedor ILIKE '" & strFiltro & "') "
            query = query & "OR (o.des_operario ILIKE '" & strFiltro & "')) "
        End If

        If fechaDesde <> "" And fechaHasta <> "" Then
            Try
                ' CDate parses with the current culture, and the bounds are stretched to the start
                ' and end of the day so the whole last day is included in the BETWEEN range.
                fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
                fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            Catch
                ' If either date fails to parse, the open connection is closed before the
                ' exception propagates to the caller.
                conPostgreSQL.closeConection()
                Throw
            End Try

            ' COMPROBANTE filters on the order date and ENTREGA ESTIMADA on the estimated delivery
            ' date; any other value adds no date condition even when both dates are given.
            Select Case strTiposFechas
                Case "COMPROBANTE"
                    query = query & "AND (oc.fec_orden_de_compra_proveedor BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
                Case "ENTREGA ESTIMADA"
                    query = query & "AND (oc.fec_ent_orden_de_compra_proveedor BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
            End Select

        End If

        ' Every selected non-aggregated column is listed here so the SUMs run per order, and
        ' grouping by the order id keeps one row per order.
        query = query & "GROUP BY "
        query = query & "oc.id_orden_de_compra_proveedor, "
        query = query & "oc.fec_orden_de_compra_proveedor, "
        query = query & "oc.fec_ent_orden_de_compra_proveedor, "
        query = query & "oc.porc_desc_orden_de_compra_proveedor, "
        query = query & "oc.nro_orden_de_compra_proveedor, "
        query = query & "t.des_transporte, "
        query = query & "p.raz_soc_proveedor, "
        query = query & "m.des_moneda, "
        query = query & "oc.lugar_entrega_orden_de_compra_proveedor, "
        query = query & "oc.referencia_orden_de_compra_proveedor, "
        query = query & "oc.destino_orden_de_compra_proveedor, "
        query = query & "oc.nota_orden_de_compra_proveedor, "
        query = query & "oc.imp_moneda, "
        query = query & "coc.des_condicion_compra, "
        query = query & "oc.obs_orden_de_compra_proveedor, "
        query = query & "oc.estado_orden_de_compra_proveedor, "
        query = query & "o.des_operario "
        query = query & "ORDER BY oc.fec_orden_de_compra_proveedor"

        getOrdenes_de_Compras_Proveedores_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

End Class
