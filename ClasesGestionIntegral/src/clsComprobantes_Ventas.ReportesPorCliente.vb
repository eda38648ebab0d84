' Builds PostgreSQL query text for customer account listings and sales statistics, runs each query
' over a new connection and returns the rows as a DataSet. Each method concatenates its SQL into
' the shared query field, opens conPostgreSQL, calls consultas_DataSet and closes the connection
' in a Finally block. Amounts are computed in SQL from the item lines: quantity times net price,
' adjusted by the item percentage and the document percentage, with VAT and per-unit internal tax
' where a method adds them. The first two methods list one client's current-account documents, and
' the other three total active statistic-flagged sales by month, by year or by zone.
Partial Public Class clsComprobantes_Ventas

#Region "Reportes"

    ''' <summary>
    ''' Lists one client's active current-account documents of the NC kind picked by esNC, with
    ''' amount, applied receipts and descriptive columns, one row per document ordered by date.
    ''' Documents listed in Notas_Creditos_Ventas_en_recibos are excluded. An empty esCtaCte or
    ''' fechaDesde skips that filter. Otherwise esCtaCte must be text CBool accepts, such as "True"
    ''' or "False", and fechaDesde must be a date CDate can parse, or the conversion throws before
    ''' any SQL runs.
    ''' </summary>
    Public Function getComprobantes_Ventas_x_idCliente_DesdeFecha_DataSet(ByVal idCliente As Long, _
                                                                          ByVal esNC As Boolean, _
                                                                          ByVal fechaDesde As String, _
                                                                          ByVal esCtaCte As String) As DataSet
        ' Replaces the connection object that the other methods here also reuse. The connection is
        ' opened before the Try, so a failure while opening never reaches the Finally that closes
        ' it.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        query &= "cv.id_comprobante_venta AS ""ID"", "
        query &= "cv.nro_suc_comprobante_venta AS ""Sucursal"", "
        query &= "cv.nro_comprobante_venta AS ""Número"", "
        query &= "tcv.des_tipo_comprobante_venta AS ""Tipo"", "
        query &= "cv.fec_comprobante_venta AS ""Fecha"", "
        query &= "cv.fec_venc_comprobante_venta AS ""Vencimiento"", "
        ' The label joins the type description, a space, the branch left-padded with zeros to 4
        ' digits, a dash and the number padded to 8 digits. Branch 3, number 125 gives "<tipo>
        ' 0003-00000125". A value already longer than its width gets no padding, because repeat
        ' with a negative count returns an empty string.
        query &= "tcv.des_tipo_comprobante_venta "
        query &= "|| ' ' || "
        query &= "(((repeat('0', 4 - length(text(cv.nro_suc_comprobante_venta))) || cv.nro_suc_comprobante_venta) "
        query &= "|| '-') || "
        query &= "repeat('0', 8 - length(text(cv.nro_comprobante_venta)))) || cv.nro_comprobante_venta AS ""Comprobante"", "
        ' Same padded branch-number text without the type description. It reuses the alias
        ' "Número" already given to the raw number column above.
        query &= "(((repeat('0', 4 - length(text(cv.nro_suc_comprobante_venta))) || cv.nro_suc_comprobante_venta) "
        query &= "|| '-') || "
        query &= "repeat('0', 8 - length(text(cv.nro_comprobante_venta)))) || cv.nro_comprobante_venta AS ""Número"", "
        ' The per-item base is qty*net plus porc_desc percent of it, with the percentage added
        ' under the sign it is stored with. The document percentage is then applied to that base.
        ' Example: qty 2, net 100, item -10 gives 200 + (-20) = 180, and a document value of -5
        ' gives 180 + (-9) = 171.
        query &= "SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "+ "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100) ) "
        query &= "+ "
        ' VAT is charged on the base after the document percentage. In the example, 21 percent of
        ' 171 is 35.91.
        query &= "SUM(icv.porc_iva_item_comprobante_venta * "
        query &= "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "+ "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100) ) "
        query &= "/ 100) "
        query &= "+ "
        ' Internal tax is a per-unit amount times quantity, outside every percentage. With 3 per
        ' unit and qty 2 it adds 6, so the example reaches 171 + 35.91 + 6 = 212.91 before
        ' perceptions.
        query &= "(SUM(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta)) "
        query &= "+ "
        ' Perceptions are summed per document in a correlated subquery so the item join cannot
        ' multiply them. Coalesce turns "no perceptions" into 0 instead of making the whole
        ' Importe NULL.
        query &= "Coalesce( "
        query &= "(SELECT SUM(pcv.imp_percepcion) "
        query &= "FROM percepciones_x_comprobantes_ventas AS pcv "
        query &= "WHERE pcv.fk_id_comprobante_venta = cv.id_comprobante_venta) "
        query &= ", 0 ) "
        query &= " AS ""Importe"", "
        ' Receipt amounts applied to the document are summed and negated, so that Importe plus
        ' Recibo gives the open balance. A document with no receipts shows 0.
        query &= "(Coalesce( "
        query &= "(SELECT SUM(rcv.imp_recibo_en_comprobante_venta) "
        query &= "FROM Recibos_en_Comprobantes_Ventas AS rcv "
        query &= "WHERE rcv.fk_id_comprobante_venta = cv.id_comprobante_venta) "
        query &= ",0) * -1) "
        query &= "AS ""Recibo"", "
        query &= "c.raz_soc_cliente AS ""Cliente"", "
        query &= "cv.nro_remito_comprobante_venta AS ""Remito"", "
        query &= "cv.orden_compra_comprobante_venta AS ""Orden Compra"", "
        query &= "cv.obs_comprobante_venta AS ""Observaciones"", "
        query &= "cv.porcentaje_comision AS ""Comision"",  "
        query &= "c.porcentaje_comision_ventas AS ""ComisionVentasCliente"",  "
        query &= "tcv.es_ctacte AS ""EsCtaCte"", "
        query &= "tcv.letra AS ""Letra"", "
        query &= "cond.des_condicion_venta AS ""Cond. Venta"" "

        ' Joining item lines yields one row per item before grouping. The aggregates above
        ' therefore add across the items of each document.
        query &= "FROM Comprobantes_Ventas AS cv, "
        query &= "condiciones_venta AS cond, "
        query &= "Tipos_Comprobantes_Ventas AS tcv, "
        query &= "Clientes AS c,"
        query &= "Items_Comprobantes_Ventas AS icv "
        query &= "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query &= "AND cv.fk_id_condicion_venta = cond.id_condicion_venta "
        query &= "AND cv.fk_id_cliente = c.id_cliente "
        query &= "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query &= "AND cv.estado_comprobante_venta = 'activo' "
        ' idCliente is written into the SQL as a number, so no quoting is needed.
        query &= "AND cv.fk_id_cliente = " & idCliente & " "
        ' CStr(True) is "True", lowered to "true" to match the literal compared against es_nc.
        query &= "AND tcv.es_nc = '" & LCase(CStr(esNC)) & "' "
        query &= "AND cv.genera_cta_cte = True "
        query &= "AND cv.id_comprobante_venta NOT IN "
        query &= "(SELECT ncvr.fk_id_comprobante_venta "
        query &= "FROM Notas_Creditos_Ventas_en_recibos AS ncvr) "

        ' Concatenating the Boolean from CBool inserts True or False, which PostgreSQL reads as a
        ' boolean literal.
        If esCtaCte <> "" Then query &= "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "

        ' The date is rebuilt as yyyy-MM-dd at midnight, so the SQL does not depend on the local
        ' date format. The comparison is strict: "15/03/2023" keeps documents after 2023-03-15
        ' 00:00:00, which drops one stamped at exactly midnight but keeps later times that same
        ' day.
        If fechaDesde <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            query &= "AND (cv.fec_comprobante_venta > '" & fechaDesde & "') "
        End If

        ' Each non-aggregated select expression is repeated here, because PostgreSQL requires
        ' every such expression in the select list to be grouped. The padded label expressions
        ' must therefore stay identical to the select list.
        query &= "GROUP BY "
        query &= "cv.id_comprobante_venta, "
        query &= "cv.nro_suc_comprobante_venta, "
        query &= "cv.nro_comprobante_venta, "
        query &= "cv.fec_comprobante_venta, "
        query &= "cv.fec_venc_comprobante_venta, "
        query &= "tcv.des_tipo_comprobante_venta "
        query &= "|| ' ' || "
        query &= "(((repeat('0', 4 - length(text(cv.nro_suc_comprobante_venta))) || cv.nro_suc_comprobante_venta) "
        query &= "|| '-') || "
        query &= "repeat('0', 8 - length(text(cv.nro_comprobante_venta)))) || cv.nro_comprobante_venta, "
        query &= "(((repeat('0', 4 - length(text(cv.nro_suc_comprobante_venta))) || cv.nro_suc_comprobante_venta) "
        query &= "|| '-') || "
        query &= "repeat('0', 8 - length(text(cv.nro_comprobante_venta)))) || cv.nro_comprobante_venta, "
        query &= "c.raz_soc_cliente, "
        query &= "cv.nro_remito_comprobante_venta, "
        query &= "cv.orden_compra_comprobante_venta, "
        query &= "cv.obs_comprobante_venta, "
        query &= "cv.porcentaje_comision, "
        query &= "c.porcentaje_comision_ventas, "
        query &= "tcv.es_ctacte, "
        query &= "tcv.letra, "
        query &= "tcv.des_tipo_comprobante_venta, "
        query &= "cond.des_condicion_venta "

        query &= "ORDER BY cv.fec_comprobante_venta"

        ' consultas_DataSet runs the built text. The Return inside the Try still lets the Finally
        ' close the connection.
        Dim dtsComprobantes_Ventas As DataSet = conPostgreSQL.consultas_DataSet(query)

        Return dtsComprobantes_Ventas
        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function

    ''' <summary>
    ''' Lists one client's active current-account credit notes (es_nc 'true') with amount, applied
    ''' receipts and descriptive columns, ordered by date. Unlike the method above, it does not
    ''' exclude notes already used in receipts. esCtaCte and fechaDesde follow the same
    ''' empty-means-no-filter rule and the same CBool and CDate requirements.
    ''' </summary>
    Public Function getNotas_Creditos_x_idCliente_DesdeFecha_DataSet(ByVal idCliente As Long, _
                                                                     ByVal fechaDesde As String, _
                                                                     ByVal esCtaCte As String) As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        query &= "cv.id_comprobante_venta AS ""ID"", "
        query &= "cv.fec_comprobante_venta AS ""Fecha"", "
        query &= "cv.fec_venc_comprobante_venta AS ""Vencimiento"", "
        query &= "tcv.des_tipo_comprobante_venta "
        query &= "|| ' ' || "
        query &= "(((repeat('0', 4 - length(text(cv.nro_suc_comprobante_venta))) || cv.nro_suc_comprobante_venta) "
        query &= "|| '-') || "
        query &= "repeat('0', 8 - length(text(cv.nro_comprobante_venta)))) || cv.nro_comprobante_venta AS ""Comprobante"", "
        query &= "(((repeat('0', 4 - length(text(cv.nro_suc_comprobante_venta))) || cv.nro_suc_comprobante_venta) "
        query &= "|| '-') || "
        query &= "repeat('0', 8 - length(text(cv.nro_comprobante_venta)))) || cv.nro_comprobante_venta AS ""Número"", "
        ' Here VAT and internal tax are added per item first, and the document percentage is then
        ' applied to that whole total. Example: base 180, VAT 21 percent gives 37.8, internal tax
        ' 6, item total 223.8. A document value of -5 takes off 11.19, giving 212.61, which
        ' differs from the order used in the method above.
        query &= "SUM( "
        query &= "(icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) "
        query &= "+ "
        query &= "((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100) "
        query &= "+ "
        query &= "((icv.porc_iva_item_comprobante_venta * ((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)+((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100))) / 100) "
        query &= "+ "
        query &= "(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta) "
        query &= ") "
        query &= " + "
        query &= "SUM( "
        query &= "( "
        query &= "(icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) "
        query &= "+ "
        query &= "((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100) "
        query &= "+ "
        query &= "((icv.porc_iva_item_comprobante_venta * ((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)+((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100))) / 100) "
        query &= "+ "
        query &= "(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta) "
        query &= ") "
        query &= "* cv.porc_desc_comprobante_venta /100 "
        query &= ") "
        query &= "+ "
        ' Perceptions and receipts are computed exactly as in the method above: a Coalesce to 0,
        ' and receipts negated.
        query &= "Coalesce( "
        query &= "(SELECT SUM(pcv.imp_percepcion) "
        query &= "FROM percepciones_x_comprobantes_ventas AS pcv "
        query &= "WHERE pcv.fk_id_comprobante_venta = cv.id_comprobante_venta) "
        query &= ", 0 ) "
        query &= " AS ""Importe"", "
        query &= "(Coalesce( "
        query &= "(SELECT SUM(rcv.imp_recibo_en_comprobante_venta) "
        query &= "FROM Recibos_en_Comprobantes_Ventas AS rcv "
        query &= "WHERE rcv.fk_id_comprobante_venta = cv.id_comprobante_venta) "
        query &= ",0) * -1) "
        query &= "AS ""Recibo"", "
        query &= "c.raz_soc_cliente AS ""Cliente"", "
        query &= "cv.nro_remito_comprobante_venta AS ""Remito"", "
        query &= "cv.obs_comprobante_venta AS ""Observaciones"", "
        query &= "cond.des_condicion_venta AS ""Cond. Venta"" "
        query &= "FROM Comprobantes_Ventas AS cv, "
        query &= "condiciones_venta AS cond, "
        query &= "Tipos_Comprobantes_Ventas AS tcv, "
        query &= "Clientes AS c,"
        query &= "Items_Comprobantes_Ventas AS icv "
        query &= "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query &= "AND cv.fk_id_condicion_venta = cond.id_condicion_venta "
        query &= "AND cv.fk_id_cliente = c.id_cliente "
        query &= "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query &= "AND cv.estado_comprobante_venta = 'activo' "
        query &= "AND cv.fk_id_cliente = " & idCliente & " "
        ' The credit-note filter is fixed, so this method never returns invoices.
        query &= "AND tcv.es_nc = 'true' "
        query &= "AND cv.genera_cta_cte = True "

        If esCtaCte <> "" Then query &= "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "

        ' Same strict after-midnight date filter as in the first method.
        If fechaDesde <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            query &= "AND (cv.fec_comprobante_venta > '" & fechaDesde & "') "
        End If

        ' Grouping repeats the exact select expressions, as PostgreSQL requires.
        query &= "GROUP BY "
        query &= "cv.id_comprobante_venta, "
        query &= "cv.fec_comprobante_venta, "
        query &= "cv.fec_venc_comprobante_venta, "
        query &= "tcv.des_tipo_comprobante_venta "
        query &= "|| ' ' || "
        query &= "(((repeat('0', 4 - length(text(cv.nro_suc_comprobante_venta))) || cv.nro_suc_comprobante_venta) "
        query &= "|| '-') || "
        query &= "repeat('0', 8 - length(text(cv.nro_comprobante_venta)))) || cv.nro_comprobante_venta, "
        query &= "(((repeat('0', 4 - length(text(cv.nro_suc_comprobante_venta))) || cv.nro_suc_comprobante_venta) "
        query &= "|| '-') || "
        query &= "repeat('0', 8 - length(text(cv.nro_comprobante_venta)))) || cv.nro_comprobante_venta, "
        query &= "c.raz_soc_cliente, "
        query &= "cv.nro_remito_comprobante_venta, "
        query &= "cv.obs_comprobante_venta, "
        query &= "cond.des_condicion_venta "
        query &= "ORDER BY cv.fec_comprobante_venta"

        Dim dtsNotas_Creditos As DataSet = conPostgreSQL.consultas_DataSet(query)

        Return dtsNotas_Creditos
        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function

    ''' <summary>
    ''' Totals active sales flagged for statistics in year ano, one row per month that has sales,
    ''' ordered by month number. incluyeIVA adds per-item VAT inside both sums. idOperario 0 means
    ''' all clients, otherwise only clients whose fk_id_operario matches. An empty esCtaCte means
    ''' both current-account and other document types.
    ''' </summary>
    Public Function getEstadisticaVentasAnualesAgrupadasPorMes(ByVal esCtaCte As String, _
                                                               ByVal ano As Integer, _
                                                               Optional ByVal idOperario As Long = 0, _
                                                               Optional ByVal incluyeIVA As Boolean = False) As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        ' The numeric month is returned for sorting, because the text month name would sort
        ' alphabetically.
        query &= "date_part('month', cv.fec_comprobante_venta) as numeromes, "
        ' to_char with 'MONTH' yields the upper-case English name padded with spaces, and the
        ' nested replaces swap each name for the Spanish one. The padding is kept, so "MAY" plus
        ' padding becomes "MAYO" plus the same padding.
        query &= "replace("
        query &= "replace("
        query &= "replace("
        query &= "replace("
        query &= "replace("
        query &= "replace("
        query &= "replace("
        query &= "replace("
        query &= "replace("
        query &= "replace("
        query &= "replace("
        query &= "replace("
        query &= "to_char(cv.fec_comprobante_venta, 'MONTH') "
        query &= ",'JANUARY','ENERO')"
        query &= ",'FEBRUARY','FEBRERO')"
        query &= ",'MARCH','MARZO')"
        query &= ",'APRIL','ABRIL')"
        query &= ",'MAY','MAYO')"
        query &= ",'JUNE','JUNIO')"
        query &= ",'JULY','JULIO')"
        query &= ",'AUGUST','AGOSTO')"
        query &= ",'SEPTEMBER','SEPTIEMBRE')"
        query &= ",'OCTOBER','OCTUBRE')"
        query &= ",'NOVEMBER','NOVIEMBRE')"
        query &= ",'DECEMBER','DICIEMBRE')"
        query &= " as ""Mes"", "
        ' The first SUM is the item total: qty*net, plus the item percentage, plus VAT when
        ' requested, plus internal tax. The second SUM applies the document percentage to that
        ' same item total. When incluyeIVA is off, VAT drops out of both sums.
        query &= "SUM( "
        query &= "(icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) "
        query &= "+ "
        query &= "((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100) "
        query &= "+ "
        ' The VAT term and its trailing plus are appended together, so the expression stays well
        ' formed either way.
        If incluyeIVA Then
            query &= "((icv.porc_iva_item_comprobante_venta * ((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)+((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100))) / 100) "
            query &= "+ "
        End If
        query &= "(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta) "
        query &= ") "
        query &= " + "
        query &= "SUM( "
        query &= "( "
        query &= "(icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) "
        query &= "+ "
        query &= "((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100) "
        query &= "+ "
        If incluyeIVA Then
            query &= "((icv.porc_iva_item_comprobante_venta * ((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)+((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100))) / 100) "
            query &= "+ "
        End If
        query &= "(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta) "
        query &= ") "
        query &= "* cv.porc_desc_comprobante_venta /100 "
        query &= ") "
        query &= "AS ""Importe"" "

        query &= "FROM Comprobantes_Ventas AS cv, "
        query &= "Tipos_Comprobantes_Ventas AS tcv, "
        query &= "Clientes AS c,"
        query &= "Condiciones_Venta AS cov, "
        query &= "Items_Comprobantes_Ventas AS icv "
        query &= "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query &= "AND cv.fk_id_cliente = c.id_cliente "
        query &= "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query &= "AND cv.fk_id_condicion_venta = cov.id_condicion_venta "
        query &= "AND cv.estado_comprobante_venta = 'activo' "
        query &= "AND cv.estadistica = True "
        ' The year is matched with date_part, so the whole calendar year ano is included.
        query &= "AND date_part('year', cv.fec_comprobante_venta) = " & ano & " "
        If esCtaCte <> "" Then query &= "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "
        ' This method filters by the client's operario, whereas the historical method below
        ' filters by the document's vendedor.
        If idOperario <> 0 Then query &= "AND c.fk_id_operario = " & idOperario & " "

        ' The month-name expression must match the select list exactly to be grouped. The month
        ' number is also grouped so it can be selected and used for ordering.
        query &= "GROUP BY "
        query &= "replace("
        query &= "replace("
        query &= "replace("
        query &= "replace("
        query &= "replace("
        query &= "replace("
        query &= "replace("
        query &= "replace("
        query &= "replace("
        query &= "replace("
        query &= "replace("
        query &= "replace("
        query &= "to_char(cv.fec_comprobante_venta, 'MONTH') "
        query &= ",'JANUARY','ENERO')"
        query &= ",'FEBRUARY','FEBRERO')"
        query &= ",'MARCH','MARZO')"
        query &= ",'APRIL','ABRIL')"
        query &= ",'MAY','MAYO')"
        query &= ",'JUNE','JUNIO')"
        query &= ",'JULY','JULIO')"
        query &= ",'AUGUST','AGOSTO')"
        query &= ",'SEPTEMBER','SEPTIEMBRE')"
        query &= ",'OCTOBER','OCTUBRE')"
        query &= ",'NOVEMBER','NOVIEMBRE')"
        query &= ",'DECEMBER','DICIEMBRE'), "
        query &= "date_part('month', cv.fec_comprobante_venta) "
        query &= "ORDER BY "
        query &= "date_part('month', cv.fec_comprobante_venta) "

        ' Months with no matching documents produce no row, so callers get at most 12 rows.
        Dim dtsComprobantes_Ventas As DataSet = conPostgreSQL.consultas_DataSet(query)

        Return dtsComprobantes_Ventas
        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function

    ''' <summary>
    ''' Totals active statistic-flagged sales per calendar year from anoDesde to anoHasta inclusive,
    ''' ordered by year. It uses the same item and document formula as the monthly method.
    ''' idOperario, when not 0, filters on the document's fk_id_vendedor.
    ''' </summary>
    Public Function getEstadisticaHistoricoVentas(ByVal esCtaCte As String, _
                                                  ByVal anoDesde As Integer, _
                                                  ByVal anoHasta As Integer, _
                                                  Optional ByVal idOperario As Long = 0, _
                                                  Optional ByVal incluyeIVA As Boolean = False) As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        ' The raw numeric year comes first, unnamed, for ordering. The spaced copy after it is the
        ' display label: 2021 becomes " 2021 ".
        query &= "date_part('year', cv.fec_comprobante_venta),  "
        query &= "' ' || date_part('year', cv.fec_comprobante_venta) || ' ' as ""Año"", "
        query &= "SUM( "
        query &= "(icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) "
        query &= "+ "
        query &= "((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100) "
        query &= "+ "
        ' When incluyeIVA is on, the unconditional plus below follows the VAT term's own plus.
        ' PostgreSQL reads the second one as a unary plus on the internal-tax term.
        If incluyeIVA Then
            query &= "((icv.porc_iva_item_comprobante_venta * ((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)+((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100))) / 100) "
            query &= "+ "
        End If
        query &= "(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta) "
        query &= ") "
        query &= " + "
        query &= "SUM( "
        query &= "( "
        query &= "(icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) "
        query &= "+ "
        query &= "((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100) "
        query &= "+ "
        If incluyeIVA Then
            query &= "((icv.porc_iva_item_comprobante_venta * ((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)+((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100))) / 100) "
            query &= "+ "
        End If
        query &= "+ "
        query &= "(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta) "
        query &= ") "
        query &= "* cv.porc_desc_comprobante_venta /100 "
        query &= ") "
        query &= "AS Importe "

        query &= "FROM Comprobantes_Ventas AS cv, "
        query &= "Tipos_Comprobantes_Ventas AS tcv, "
        query &= "Clientes AS c,"
        query &= "Condiciones_Venta AS cov, "
        query &= "Items_Comprobantes_Ventas AS icv "
        query &= "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query &= "AND cv.fk_id_cliente = c.id_cliente "
        query &= "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query &= "AND cv.fk_id_condicion_venta = cov.id_condicion_venta "
        query &= "AND cv.estado_comprobante_venta = 'activo' "
        query &= "AND cv.estadistica = True "
        ' Both bounds are inclusive and compared on the year part only.
        query &= "AND (date_part('year', cv.fec_comprobante_venta) >= " & anoDesde & " "
        query &= "AND date_part('year', cv.fec_comprobante_venta) <= " & anoHasta & ") "
        If esCtaCte <> "" Then query &= "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "
        If idOperario <> 0 Then query &= "AND cv.fk_id_vendedor = " & idOperario & " "

        query &= "GROUP BY "
        query &= "date_part('year', cv.fec_comprobante_venta), "
        query &= "' ' || date_part('year', cv.fec_comprobante_venta) || ' ' "
        query &= "ORDER BY "
        query &= "date_part('year', cv.fec_comprobante_venta) "

        ' Years with no matching sales are absent from the result, not returned as zero rows.
        Dim dtsComprobantes_Ventas As DataSet = conPostgreSQL.consultas_DataSet(query)

        Return dtsComprobantes_Ventas
        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function

    ''' <summary>
    ''' Totals active statistic-flagged sales per client zone over a month range, largest zone
    ''' first. There is no VAT term and no client or operario filter. Only the year and month of
    ''' desdeFecha and hastaFecha matter, so both end months are included in full.
    ''' </summary>
    Public Function getEstadisticaVentasAgrupadoPorZona(ByVal esCtaCte As String, _
                                                        ByVal desdeFecha As Date, _
                                                        ByVal hastaFecha As Date) As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        query &= "cz.id_cliente_zona AS ""ID"", "
        query &= "cz.des_cliente_zona AS ""Zona"", "
        query &= "SUM( "
        query &= "(icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) "
        query &= "+ "
        query &= "((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100) "
        query &= "+ "
        query &= "(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta) "
        query &= ") "
        query &= " + "
        query &= "SUM( "
        query &= "( "
        query &= "(icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) "
        query &= "+ "
        query &= "((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100) "
        ' The two consecutive plus signs parse as an addition followed by a unary plus, so the
        ' inner sum is qty*net plus item percentage plus internal tax.
        query &= "+ "
        query &= "+ "
        query &= "(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta) "
        query &= ") "
        query &= "* cv.porc_desc_comprobante_venta /100 "
        query &= ") "
        query &= "AS ""Importe"" "

        query &= "FROM Comprobantes_Ventas AS cv, "
        query &= "Tipos_Comprobantes_Ventas AS tcv, "
        query &= "Clientes AS c, "
        query &= "Clientes_Zonas AS cz, "
        query &= "Items_Comprobantes_Ventas AS icv "
        query &= "WHERE icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query &= "AND cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query &= "AND cv.fk_id_cliente = c.id_cliente "
        query &= "AND c.fk_id_cliente_zona = cz.id_cliente_zona "
        query &= "AND cv.estado_comprobante_venta = 'activo' "
        query &= "AND cv.estadistica = True "
        If esCtaCte <> "" Then query &= "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "
        ' A document passes the lower bound if its year is later than desdeFecha's, or its year is
        ' at least that year and its month at least that month. With desdeFecha in March 2022,
        ' January 2023 passes and February 2022 does not.
        query &= "AND ((date_part('year', cv.fec_comprobante_venta) > " & desdeFecha.Year & ") "
        query &= "OR (date_part('month', cv.fec_comprobante_venta) >= " & desdeFecha.Month & " "
        query &= "AND date_part('year', cv.fec_comprobante_venta) >= " & desdeFecha.Year & ")) "
        ' The upper bound mirrors the lower one. With hastaFecha in June 2023, any date in June
        ' 2023 passes, while July 2023 fails.
        query &= "AND ((date_part('year', cv.fec_comprobante_venta) < " & hastaFecha.Year & ") "
        query &= "OR (date_part('month', cv.fec_comprobante_venta) <= " & hastaFecha.Month & " "
        query &= "AND date_part('year', cv.fec_comprobante_venta) <= " & hastaFecha.Year & ")) "
        query &= "GROUP BY "
        query &= "cz.id_cliente_zona, "
        query &= "cz.des_cliente_zona "

        ' Ordering uses only the first SUM, the item total before the document percentage. Rows
        ' are therefore ranked by that subtotal, which may not match the Importe column order when
        ' document percentages differ.
        query &= "ORDER BY "
        query &= "SUM( "
        query &= "(icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) "
        query &= "+ "
        query &= "((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100) "
        query &= "+ "
        query &= "(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta) "
        query &= ") DESC "

        Dim dtsComprobantes_Ventas As DataSet = conPostgreSQL.consultas_DataSet(query)

        Return dtsComprobantes_Ventas
        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function

#End Region

End Class
