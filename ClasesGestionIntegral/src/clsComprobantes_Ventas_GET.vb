' Builds PostgreSQL report queries over sales invoices as SQL text, runs them and returns each
' result as a DataSet. Each method replaces the shared connection in
' mdlClasesSistema.conPostgreSQL, builds its SQL in the class-level query field, runs it through
' consultas_DataSet and then closes the connection. Two calls running at once would overwrite each
' other's query text and connection. Three of the methods repeat the same item arithmetic for net,
' IVA, internal taxes, perceptions and total, so a change to that formula has to be made in every
' copy. One method summarizes active invoices by IVA situation over an optional date range, and
' the others list one row per invoice for a month and year of the accounting date.
Partial Public Class clsComprobantes_Ventas


#Region "GET Reportes y Consultas"


    ''' <summary>
    ''' Returns one row per tipos_iva entry, holding an invoice count and money totals for that
    ''' entry's customers' active invoices. If esCtaCte is empty, no current-account filter is
    ''' applied. Any other value goes through CBool, so text that is neither a boolean nor a number
    ''' throws before the query runs. The date filter applies only when both bounds are given; with
    ''' just one of them the report covers all dates.
    ''' </summary>
    Public Function getComprobantes_Ventas_Agrupadas_Por_SituacionIVA_DataSet(ByVal esCtaCte As String, Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "") As DataSet

        ' A new connection object replaces the module-level one on every call, so any earlier
        ' reference to it is no longer the one used here.
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        ' Normalizing to whole days makes BETWEEN include the full last day. For example, a range
        ' parsed as 5 March 2024 to 5 March 2024 becomes '2024-03-05 00:00:00' to '2024-03-05
        ' 23:59:59'.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") + " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") + " 23:59:59"
        End If

        ' Perceptions are summed once per invoice, over the same invoices the outer query keeps,
        ' so the item rows of the outer join do not repeat them.
        Dim subPercepciones As String = "(SELECT SUM(pcv.imp_percepcion) "
        subPercepciones &= "FROM percepciones_x_comprobantes_ventas AS pcv, Comprobantes_Ventas AS cvp, Tipos_Comprobantes_Ventas AS tcvp, Clientes AS cp, Condiciones_Venta AS covp "
        subPercepciones &= "WHERE pcv.fk_id_comprobante_venta = cvp.id_comprobante_venta "
        subPercepciones &= "AND cvp.fk_id_tipo_comprobante_venta = tcvp.id_tipo_comprobante_venta "
        subPercepciones &= "AND cvp.fk_id_cliente = cp.id_cliente "
        ' Correlates on ti from the outer query. This is accepted because ti.id_tipo_iva is in the
        ' outer GROUP BY, so each IVA situation gets its own perception sum.
        subPercepciones &= "AND cp.fk_id_tipo_iva = ti.id_tipo_iva "
        subPercepciones &= "AND cvp.fk_id_condicion_venta = covp.id_condicion_venta "
        subPercepciones &= "AND cvp.estado_comprobante_venta = 'activo' "
        subPercepciones &= "AND EXISTS (SELECT 1 FROM Items_Comprobantes_Ventas AS icvp WHERE icvp.fk_id_comprobante_venta = cvp.id_comprobante_venta) "
        ' CBool's result is written as True or False, which PostgreSQL reads as a boolean literal.
        ' This filter, and the date filter below, must match the outer query's filters, or the
        ' perceptions would cover different invoices than the amounts.
        If esCtaCte <> "" Then subPercepciones &= "AND tcvp.es_ctacte = " & CBool(esCtaCte) & " "
        If fechaDesde <> "" And fechaHasta <> "" Then subPercepciones &= "AND cvp.fec_contab_comprobante_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "' "
        subPercepciones &= ") "

        query = "SELECT "
        query &= "ti.des_tipo_iva AS ""Situación IVA"", "
        ' This count filters on fec_contab_comprobante_venta, the same date the outer totals
        ' filter on, so the count and the amounts cover the same period.
        ' It is a correlated subquery on its own tables, so it counts invoices, not the item rows
        ' of the outer join.
        query &= "(SELECT COUNT(cvv.id_comprobante_venta) "
        ' Inside this subquery cv is the alias for Clientes, not for the outer invoices. There is
        ' no join to items or sale conditions, so an active invoice with no items is counted here
        ' but adds nothing to the amounts.
        query &= "FROM Comprobantes_Ventas AS cvv, "
        query &= "Tipos_Comprobantes_Ventas AS tcvv, "
        query &= "Clientes AS cv "
        query &= "WHERE cvv.fk_id_tipo_comprobante_venta = tcvv.id_tipo_comprobante_venta "
        query &= "AND cvv.fk_id_cliente = cv.id_cliente "
        query &= "AND cv.fk_id_tipo_iva = ti.id_tipo_iva "
        query &= "AND cvv.estado_comprobante_venta = 'activo' "

        If esCtaCte <> "" Then
            query &= "AND tcvv.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        If fechaDesde <> "" And fechaHasta <> "" Then
            query &= "AND cvv.fec_contab_comprobante_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "' "
        End If
        query &= ") AS ""Cantidad"", "
        ' Per item, base = qty × net + item discount % × (qty × net) / 100, and then the invoice
        ' percentage of that base is added on. Percentages are added, so -10 lowers the value by
        ' 10%. Example: qty 2, net 100, item -10 gives 200 - 20 = 180; invoice -5 gives 180 - 9 =
        ' 171.
        query &= "SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "+ "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100) ) "
        query &= "As ""Neto"","
        ' IVA is each item's discounted base times its own percentage over 100, summed, so mixed
        ' rates work on one invoice. For example, 21 on the 171 base gives 35.91.
        query &= "SUM(icv.porc_iva_item_comprobante_venta * "
        query &= "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "+ "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100) ) "
        query &= "/ 100)  as ""I.V.A."", "
        ' Internal taxes are a per-unit amount times quantity, with no discounts applied. For
        ' example, qty 2 and 5 per unit give 10.
        query &= "(SUM(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta)) as ""Imp. Int."", "
        ' SUM over no perception rows yields NULL, and Coalesce turns that into 0 so the Total sum
        ' below doesn't become NULL.
        query &= "Coalesce( "
        query &= subPercepciones
        query &= ", 0 ) "
        query &= "AS ""Percepciones"", "
        ' Total repeats the Neto, IVA, internal-tax and perception expressions rather than
        ' referring to the columns, so each must be edited in both places. With the numbers above:
        ' 171 + 35.91 + 10 + 0 = 216.91.
        query &= "SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "+ "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100) ) "
        query &= "+ "
        query &= "SUM(icv.porc_iva_item_comprobante_venta * "
        query &= "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "+ "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100) ) "
        query &= "/ 100) "
        query &= "+ "
        query &= "(SUM(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta)) "
        query &= "+ "
        query &= "Coalesce( "
        query &= subPercepciones
        query &= ", 0 ) "
        query &= " AS ""Total"" "
        ' These are comma joins filtered in WHERE, so there is one row per invoice item. Invoices
        ' without items, without a matching sale condition, or whose customer lacks a tipos_iva
        ' row do not appear.
        query &= "FROM Comprobantes_Ventas AS cv, "
        query &= "Tipos_Comprobantes_Ventas AS tcv, "
        query &= "Clientes AS c,"
        query &= "tipos_iva AS ti,"
        query &= "Condiciones_Venta AS cov, "
        query &= "Items_Comprobantes_Ventas AS icv "
        query &= "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query &= "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query &= "AND cv.fk_id_cliente = c.id_cliente "
        query &= "AND c.fk_id_tipo_iva = ti.id_tipo_iva "
        query &= "AND cv.fk_id_condicion_venta = cov.id_condicion_venta "
        ' Only invoices in the 'activo' state count, which is the same rule as in both subqueries.
        query &= "AND cv.estado_comprobante_venta = 'activo' "

        If esCtaCte <> "" Then
            query &= "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        ' fechaDesde and fechaHasta were already normalized above. Parsing and formatting them
        ' again gives the same text, e.g. '2024-03-05 00:00:00' stays unchanged.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") + " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") + " 23:59:59"
            query &= "AND (cv.fec_contab_comprobante_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If
        ' Grouping on the id as well as the description keeps two IVA situations with the same
        ' name apart. It also lets the subqueries correlate on ti.id_tipo_iva.
        query &= "GROUP BY "
        query &= "ti.des_tipo_iva, "
        query &= "ti.id_tipo_iva "
        ' Sorted by description in descending text order.
        query &= "ORDER BY "
        query &= "ti.des_tipo_iva "
        query &= "DESC "

        ' The connection is opened only after the SQL text is complete, and closed once the
        ' DataSet is filled. The returned DataSet is an in-memory copy.
        mdlClasesSistema.conPostgreSQL.openConection("")
        Dim miDataSet As DataSet = mdlClasesSistema.conPostgreSQL.consultas_DataSet(query)

        mdlClasesSistema.conPostgreSQL.closeConection()

        Return miDataSet

    End Function

    ''' <summary>
    ''' Lists one row per invoice whose accounting date falls in the given month and year and whose
    ''' type is flagged se_incluye_en_libro_iva. There is no state filter, so every state appears
    ''' with its value in Estado. Mes is compared against date_part month (1 to 12) and Anio against
    ''' the full year.
    ''' </summary>
    Public Function getComprobantes_Ventas_LibroIVA_DataSet(ByVal Mes As Integer, ByVal Anio As Integer) As DataSet

        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        ' In this method the connection is opened before the query is built, unlike the summary
        ' method above.
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "tcv.id_tipo_comprobante_venta AS ""IDTipo"", "
        query &= "cv.id_comprobante_venta AS ""ID"", "
        ' Dates are returned as ISO text, so sorting on this text also sorts them in date order.
        query &= "to_char(cv.fec_comprobante_venta,'yyyy-MM-dd') AS ""Fecha"", "
        query &= "to_char(cv.fec_contab_comprobante_venta,'yyyy-MM-dd') AS ""Contabilización"", "
        ' The replacements run from the inside out. For example, 'Factura A' becomes 'FC A', and
        ' 'Nota Débito B' becomes 'ND B'. Both spellings of Débito are mapped, and other type
        ' names pass through unchanged.
        query &= "replace(replace(replace(replace(tcv.des_tipo_comprobante_venta, 'Factura', 'FC'), 'Nota Credito', 'NC'), 'Nota Debito', 'ND'), 'Nota Débito', 'ND') "
        query &= " AS ""Tipo"", "
        ' The branch is padded to 4 digits and the number to 8. For example, branch 3 and number
        ' 125 give '0003-00000125'. PostgreSQL's repeat returns an empty string for a negative
        ' count, so longer values are shown unpadded.
        query &= "repeat('0', 4 - length(text(cv.nro_suc_comprobante_venta))) || cv.nro_suc_comprobante_venta || '-' || repeat('0', 8 - length(text(cv.nro_comprobante_venta))) || cv.nro_comprobante_venta AS ""Número"", "
        query &= "c.raz_soc_cliente AS ""Cliente"", "
        query &= "prov.des_provincia AS ""Provincia"", "
        query &= "c.doc_cliente AS ""CUIT"", "
        query &= "c.ib_cliente AS ""IB"", "
        query &= "cv.estado_comprobante_venta AS ""Estado"", "
        query &= "SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "+ "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100) ) "
        query &= "As ""Neto"","
        query &= "SUM(icv.porc_iva_item_comprobante_venta * "
        query &= "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "+ "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100) ) "
        query &= "/ 100)  as ""I.V.A."", "
        query &= "(SUM(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta)) as ""Imp. Int."", "
        query &= "Coalesce( "
        ' This subquery is correlated on the invoice id, which is in GROUP BY, so each invoice's
        ' perceptions are added once and not once per item row.
        query &= "(SELECT SUM(pcv.imp_percepcion) "
        query &= "FROM percepciones_x_comprobantes_ventas AS pcv "
        query &= "WHERE pcv.fk_id_comprobante_venta = cv.id_comprobante_venta) "
        query &= ", 0 ) "
        query &= "AS ""Percepciones"", "
        query &= "SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "+ "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100) ) "
        query &= "+ "
        query &= "SUM(icv.porc_iva_item_comprobante_venta * "
        query &= "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "+ "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100) ) "
        query &= "/ 100) "
        query &= "+ "
        query &= "(SUM(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta)) "
        query &= "+ "
        query &= "Coalesce( "
        query &= "(SELECT SUM(pcv.imp_percepcion) "
        query &= "FROM percepciones_x_comprobantes_ventas AS pcv "
        query &= "WHERE pcv.fk_id_comprobante_venta = cv.id_comprobante_venta) "
        query &= ", 0 ) "
        query &= " AS ""Total"" "
        query &= "FROM Comprobantes_Ventas AS cv, "
        query &= "Tipos_Comprobantes_Ventas AS tcv, "
        ' The province comes from the invoice's own fk_id_provincia. An invoice with no matching
        ' province row drops out of the book.
        query &= "Provincias AS prov, "
        query &= "Clientes AS c," ' Estas tablas las uso, porque muchas veces no se ha cargado el Domicilio
        query &= "Items_Comprobantes_Ventas AS icv "
        query &= "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query &= "AND cv.fk_id_cliente = c.id_cliente "
        query &= "AND cv.fk_id_provincia = prov.id_provincia "
        ' The inner join to items leaves out any invoice with no items, including one that has
        ' only perceptions.
        query &= "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        ' Mes and Anio are Integers, so concatenating them produces plain numeric literals.
        query &= "AND date_part('month', cv.fec_contab_comprobante_venta) = " & Mes & " "
        query &= "AND date_part('year', cv.fec_contab_comprobante_venta) = " & Anio & " "
        query &= "AND tcv.se_incluye_en_libro_iva = True "
        ' The GROUP BY repeats the selected expressions word for word. Editing one expression in
        ' the SELECT means making the same edit here and in ORDER BY.
        query &= "GROUP BY "
        query &= "tcv.id_tipo_comprobante_venta, "
        query &= "cv.id_comprobante_venta, "
        query &= "to_char(cv.fec_comprobante_venta,'yyyy-MM-dd'), "
        query &= "to_char(cv.fec_contab_comprobante_venta,'yyyy-MM-dd'), "
        query &= "replace(replace(replace(replace(tcv.des_tipo_comprobante_venta, 'Factura', 'FC'), 'Nota Credito', 'NC'), 'Nota Debito', 'ND'), 'Nota Débito', 'ND'), "
        query &= "repeat('0', 4 - length(text(cv.nro_suc_comprobante_venta))) || cv.nro_suc_comprobante_venta || '-' || repeat('0', 8 - length(text(cv.nro_comprobante_venta))) || cv.nro_comprobante_venta, "
        query &= "c.raz_soc_cliente, "
        query &= "prov.des_provincia, "
        query &= "c.doc_cliente, "
        query &= "c.ib_cliente, "
        query &= "cv.estado_comprobante_venta "
        ' Rows are ordered by issue date, then type abbreviation, then the padded number text. The
        ' zero padding makes text order match numeric order up to 4 and 8 digits.
        query &= "ORDER BY "
        query &= "to_char(cv.fec_comprobante_venta,'yyyy-MM-dd'), "
        query &= "replace(replace(replace(replace(tcv.des_tipo_comprobante_venta, 'Factura', 'FC'), 'Nota Credito', 'NC'), 'Nota Debito', 'ND'), 'Nota Débito', 'ND'), "
        query &= "repeat('0', 4 - length(text(cv.nro_suc_comprobante_venta))) || cv.nro_suc_comprobante_venta || '-' || repeat('0', 8 - length(text(cv.nro_comprobante_venta))) || cv.nro_comprobante_venta "

        Dim miDataSet As DataSet = mdlClasesSistema.conPostgreSQL.consultas_DataSet(query)

        mdlClasesSistema.conPostgreSQL.closeConection()

        Return miDataSet

    End Function

    ''' <summary>
    ''' Returns per-invoice rows for the CITI Ventas export, with raw dates, separate branch and
    ''' number, the type's CITI code and the customer's document code. A NroPuntoVta of 0 means
    ''' every branch, and any other value keeps only that branch.
    ''' </summary>
    Public Function getComprobantes_Ventas_CITIVentas_DataSet(ByVal Mes As Integer, ByVal Anio As Integer, Optional ByVal NroPuntoVta As Integer = 0) As DataSet

        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "tcv.id_tipo_comprobante_venta AS ""IDTipo"", "
        query &= "tcv.nro_comprobante_citiventas AS ""NroComprobanteCITIVentas"", "
        query &= "cv.id_comprobante_venta AS ""ID"", "
        query &= "cv.fec_comprobante_venta AS ""Fecha"", "
        query &= "cv.fec_contab_comprobante_venta AS ""Contabilización"", "
        query &= "cv.nro_suc_comprobante_venta as ""NroSuc"", "
        query &= "cv.nro_comprobante_venta as ""Nro"", "
        query &= "td.cod_tipo_documento AS ""CodidoTipoDocumento"", "
        query &= "c.raz_soc_cliente AS ""Cliente"", "
        query &= "c.doc_cliente AS ""Documento"", "
        query &= "cv.estado_comprobante_venta AS ""Estado"", "
        ' This is a separate subquery, so the duplicated item rows of the main join don't affect
        ' it. For example, items at 21, 21 and 10.5 give 2.
        query &= "(SELECT COUNT(DISTINCT porc_iva_item_comprobante_venta) FROM Items_Comprobantes_Ventas WHERE fk_id_comprobante_venta = cv.id_comprobante_venta) AS ""CantAlicuotas"", "
        query &= "SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "+ "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100) ) "
        query &= "As ""Neto"","
        query &= "SUM(icv.porc_iva_item_comprobante_venta * "
        query &= "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "+ "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100) ) "
        query &= "/ 100)  as ""I.V.A."", "
        ' Internal-tax amounts are split by fk_id_tributo: 0 goes to No Grav. and values above 0
        ' go to Tributos. Items with a NULL tributo fall in neither column, yet the Total below
        ' still adds every item's internal taxes.
        query &= "Coalesce( "
        query &= "(SELECT SUM(icvv.can_item_comprobante_venta * icvv.imp_int_item_comprobante_venta) "
        query &= "From Items_Comprobantes_Ventas As icvv "
        query &= "Where icvv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query &= "And icvv.fk_id_tributo = 0) "
        query &= ", 0 ) "
        query &= "AS ""No Grav."", "
        query &= "Coalesce( "
        query &= "(SELECT SUM(icvv.can_item_comprobante_venta * icvv.imp_int_item_comprobante_venta) "
        query &= "From Items_Comprobantes_Ventas As icvv "
        query &= "Where icvv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query &= "And icvv.fk_id_tributo > 0 ) "
        query &= ", 0 ) "
        query &= "AS ""Tributos"", "
        query &= "Coalesce( "
        query &= "(SELECT SUM(pcv.imp_percepcion) "
        query &= "FROM percepciones_x_comprobantes_ventas AS pcv "
        query &= "WHERE pcv.fk_id_comprobante_venta = cv.id_comprobante_venta) "
        query &= ", 0 ) "
        query &= "AS ""Percepciones"", "
        query &= "SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "+ "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100) ) "
        query &= "+ "
        query &= "SUM(icv.porc_iva_item_comprobante_venta * "
        query &= "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "+ "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100) ) "
        query &= "/ 100) "
        query &= "+ "
        query &= "(SUM(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta)) "
        query &= "+ "
        query &= "Coalesce( "
        query &= "(SELECT SUM(pcv.imp_percepcion) "
        query &= "FROM percepciones_x_comprobantes_ventas AS pcv "
        query &= "WHERE pcv.fk_id_comprobante_venta = cv.id_comprobante_venta) "
        query &= ", 0 ) "
        query &= " AS ""Total"" "
        query &= "FROM Comprobantes_Ventas AS cv, "
        query &= "Tipos_Comprobantes_Ventas AS tcv, "
        query &= "Clientes AS c,"
        query &= "Tipos_Documentos AS td, "
        query &= "Items_Comprobantes_Ventas AS icv "
        query &= "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query &= "AND cv.fk_id_cliente = c.id_cliente "
        query &= "AND c.fk_id_tipo_documento = td.id_tipo_documento "
        query &= "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query &= "AND date_part('month', cv.fec_contab_comprobante_venta) = " & Mes & " "
        query &= "AND date_part('year', cv.fec_contab_comprobante_venta) = " & Anio & " "
        query &= "AND tcv.se_incluye_en_libro_iva = True "
        ' When a branch is given, it is compared as a number against nro_suc_comprobante_venta.
        If NroPuntoVta <> 0 Then query &= "AND cv.nro_suc_comprobante_venta = " & NroPuntoVta & " "
        query &= "GROUP BY "
        query &= "tcv.id_tipo_comprobante_venta, "
        query &= "tcv.nro_comprobante_citiventas, "
        query &= "cv.id_comprobante_venta, "
        query &= "cv.fec_comprobante_venta, "
        query &= "cv.fec_contab_comprobante_venta, "
        query &= "cv.nro_suc_comprobante_venta, "
        query &= "cv.nro_comprobante_venta, "
        query &= "td.cod_tipo_documento, "
        query &= "c.raz_soc_cliente, "
        query &= "c.doc_cliente, "
        query &= "cv.estado_comprobante_venta "
        ' Ordered only by issue date, so the order of invoices issued on the same date is not
        ' fixed.
        query &= "ORDER BY cv.fec_comprobante_venta"

        Dim miDataSet As DataSet = mdlClasesSistema.conPostgreSQL.consultas_DataSet(query)
        mdlClasesSistema.conPostgreSQL.closeConection()
        Return miDataSet

    End Function

    ''' <summary>
    ''' Returns header rows only, with no amounts: one row per invoice with at least one item, in
    ''' the given month, year and state, for types flagged for the IVA book. strEstado is lowercased
    ''' and its single quotes are doubled, so 'Activo' matches the stored 'activo'. NroPuntoVta
    ''' works as in the CITI method.
    ''' </summary>
    Public Function getComprobantes_Ventas_LIBRO_IVA_DIGITAL_VENTAS_CBTE_DataSet(ByVal Mes As Integer, ByVal Anio As Integer, ByVal strEstado As String, Optional ByVal NroPuntoVta As Integer = 0) As DataSet

        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "tcv.id_tipo_comprobante_venta AS ""IDTipo"", "
        query &= "tcv.nro_comprobante_citiventas AS ""NroComprobanteCITIVentas"", "
        query &= "cv.id_comprobante_venta AS ""ID"", "
        query &= "cv.fec_comprobante_venta AS ""Fecha"", "
        query &= "cv.fec_contab_comprobante_venta AS ""Contabilización"", "
        query &= "cv.nro_suc_comprobante_venta as ""NroSuc"", "
        query &= "cv.nro_comprobante_venta as ""Nro"", "
        query &= "td.cod_tipo_documento AS ""CodidoTipoDocumento"", "
        query &= "c.raz_soc_cliente AS ""Cliente"", "
        query &= "c.doc_cliente AS ""Documento"", "
        query &= "cv.estado_comprobante_venta AS ""Estado"", "
        ' Counts the distinct alicuota codes used by the invoice's items, leaving out codes '1'
        ' and '2'. Items whose fk_id_alicuota_iva has no alicuotas_iva row are not counted.
        query &= "(SELECT COUNT(DISTINCT ai.cod_alicuota_iva) FROM Items_Comprobantes_Ventas iiccvv, alicuotas_iva ai WHERE iiccvv.fk_id_comprobante_venta = cv.id_comprobante_venta And iiccvv.fk_id_alicuota_iva = ai.id_alicuota_iva "
        query &= "AND (ai.cod_alicuota_iva <> '1' and ai.cod_alicuota_iva <> '2')) AS ""CantAlicuotas"" "
        query &= "FROM Comprobantes_Ventas AS cv, "
        query &= "Tipos_Comprobantes_Ventas AS tcv, "
        query &= "Clientes AS c,"
        query &= "Tipos_Documentos AS td, "
        ' Items are joined only to require at least one per invoice. The GROUP BY then collapses
        ' the item rows back to one row per invoice.
        query &= "Items_Comprobantes_Ventas AS icv "
        query &= "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query &= "AND cv.fk_id_cliente = c.id_cliente "
        query &= "AND c.fk_id_tipo_documento = td.id_tipo_documento "
        query &= "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query &= "AND date_part('month', cv.fec_contab_comprobante_venta) = " & Mes & " "
        query &= "AND date_part('year', cv.fec_contab_comprobante_venta) = " & Anio & " "
        query &= "AND tcv.se_incluye_en_libro_iva = True "
        ' Doubling single quotes keeps the state text inside the SQL string literal. For example,
        ' o'x becomes 'o''x'.
        query &= "AND cv.estado_comprobante_venta = '" & strEstado.ToLower.Replace("'", "''") & "' "
        If NroPuntoVta <> 0 Then query &= " And cv.nro_suc_comprobante_venta = " & NroPuntoVta & " "
        query &= "GROUP BY "
        query &= "tcv.id_tipo_comprobante_venta, "
        query &= "tcv.nro_comprobante_citiventas, "
        query &= "cv.id_comprobante_venta, "
        query &= "cv.fec_comprobante_venta, "
        query &= "cv.fec_contab_comprobante_venta, "
        query &= "cv.nro_suc_comprobante_venta, "
        query &= "cv.nro_comprobante_venta, "
        query &= "td.cod_tipo_documento, "
        query &= "c.raz_soc_cliente, "
        query &= "c.doc_cliente, "
        query &= "cv.estado_comprobante_venta "
        query &= "ORDER BY cv.fec_comprobante_venta"

        Dim miDataSet As DataSet = mdlClasesSistema.conPostgreSQL.consultas_DataSet(query)
        mdlClasesSistema.conPostgreSQL.closeConection()
        Return miDataSet

    End Function

#End Region

End Class
