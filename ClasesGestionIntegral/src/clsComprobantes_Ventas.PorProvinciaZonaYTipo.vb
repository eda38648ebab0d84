' Builds three sales summaries from PostgreSQL and returns each as a DataSet: totals of active
' sales documents grouped by province (optionally also by the client's IVA condition and document
' type), by client zone, or by document type. Each method opens a new connection in the shared
' conPostgreSQL field, assembles a SQL string in the shared query field, runs it through
' consultas_DataSet and closes the connection in a Finally block. All three compute Neto, I.V.A.,
' Imp. Int., Percepciones and Total with the same per-item expressions. Because both fields are
' overwritten on every call, calls on one instance must not overlap.
Partial Public Class clsComprobantes_Ventas

#Region "Consultas Metodos públicos"

    ''' <summary>
    ''' Optional filters combine with AND: a date range applies only when both dates are given, and
    ''' the month filter only when Mes and Anio are both non-zero. With discriminarSitIVA off, it
    ''' returns one row per province, ordered by amount; with it on, it returns one row per
    ''' province, client IVA condition and document type, ordered by those names.
    ''' </summary>
    Public Overloads Function getComprobantes_Ventas_Agrupadas_por_Provincias_DataSet(Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal discriminarSitIVA As Boolean = False, Optional ByVal Mes As Integer = 0, Optional ByVal Anio As Integer = 0) As DataSet

        ' The connection is opened before the Try, so a failure while opening skips the Finally
        ' and never calls closeConection.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        query &= "p.des_provincia AS ""Provincia"", "
        ' These two columns must stay in step with the extra GROUP BY keys added further down; a
        ' selected column that is not grouped makes PostgreSQL reject the query.
        If discriminarSitIVA Then
            query &= "ti.des_tipo_iva AS ""Sit.IVA"", "
            query &= "tcv.des_tipo_comprobante_venta AS ""Tipo"", "
        End If
        ' Item base is quantity × net price plus the item percentage of that amount, then the
        ' document percentage of the base is added. Example: 2 units at 50 with an item percentage
        ' of 10 gives 100 + 10 = 110; a document percentage of 5 adds 5.5, giving 115.5. Negative
        ' percentages lower the amount the same way.
        query &= "SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "+ "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100) ) "
        query &= "As ""Neto"","
        ' I.V.A. applies each item's own rate to the same discounted base. Continuing the example,
        ' a rate of 21 on 115.5 gives 24.255.
        query &= "SUM(icv.porc_iva_item_comprobante_venta * "
        query &= "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "+ "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100) ) "
        query &= "/ 100)  as ""I.V.A."", "
        ' Internal taxes are quantity × unit internal tax, so the item and document percentages
        ' have no effect on them.
        query &= "(SUM(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta)) as ""Imp. Int."", "
        ' This scalar subquery adds the perceptions of each distinct document in the group once.
        ' With no rows it yields NULL, and Coalesce turns that into 0.
        query &= "Coalesce( "
        query &= "(SELECT SUM(pcv.imp_percepcion) "
        query &= "FROM percepciones_x_comprobantes_ventas AS pcv "
        query &= "WHERE pcv.fk_id_comprobante_venta = ANY(array_agg(DISTINCT cv.id_comprobante_venta))) "
        query &= ", 0 ) "
        query &= "AS ""Percepciones"", "
        ' Total repeats the Neto, I.V.A., Imp. Int. and Percepciones expressions instead of
        ' referring to the column aliases. A change to any column has to be copied here and into
        ' the ORDER BY below. In the running example, with no internal tax or perceptions, Total
        ' is 115.5 + 24.255 = 139.755.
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
        query &= "WHERE pcv.fk_id_comprobante_venta = ANY(array_agg(DISTINCT cv.id_comprobante_venta))) "
        query &= ", 0 ) "
        query &= " AS ""Total"" "
        ' These comma-separated tables are joined through the WHERE conditions below, which makes
        ' them inner joins. A document missing a matching type, client, province or sale condition
        ' is left out. Each row is one item, so every SUM adds up items.
        query &= "FROM Comprobantes_Ventas AS cv, "
        query &= "Tipos_Comprobantes_Ventas AS tcv, "
        query &= "Clientes AS c,"
        query &= "Provincias AS p,"
        ' No column from Condiciones_Venta is selected. Its only effect is to drop documents whose
        ' fk_id_condicion_venta has no matching row.
        query &= "Condiciones_Venta AS cov, "
        ' This table entry and the matching condition on client IVA type further down are added
        ' under the same flag. Adding one without the other would cross-join every IVA type and
        ' multiply every sum.
        If discriminarSitIVA Then query &= "tipos_iva AS ti, "
        query &= "Items_Comprobantes_Ventas AS icv "
        query &= "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query &= "AND cv.fk_id_cliente = c.id_cliente "
        query &= "AND cv.fk_id_provincia = p.id_provincia "
        query &= "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query &= "AND cv.fk_id_condicion_venta = cov.id_condicion_venta "
        ' Only documents in state 'activo' whose type is marked for the IVA book are counted. The
        ' zone and type reports check the state but not this flag.
        query &= "AND cv.estado_comprobante_venta = 'activo' "
        query &= "AND tcv.se_incluye_en_libro_iva = True "
        If discriminarSitIVA Then query &= "AND c.fk_id_tipo_iva = ti.id_tipo_iva "

        ' Both dates must be non-empty; if only one is given, no date filter is applied.
        If fechaDesde <> "" And fechaHasta <> "" Then
            ' CDate parses the text with the current culture settings, so the caller's date format
            ' must match it, or CDate throws before any query runs. Stretching the bounds to
            ' 00:00:00 and 23:59:59 makes BETWEEN include both whole days.
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            ' This report filters on the accounting date, fec_contab_comprobante_venta. The zone
            ' and type reports filter on fec_comprobante_venta instead.
            query &= "AND (cv.fec_contab_comprobante_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        ' This month filter can be used together with the date range, and then a document must
        ' satisfy both. Example: Mes 3 and Anio 2 restrict results to March of year 2.
        If Mes <> 0 And Anio <> 0 Then
            query &= "AND date_part('month'::text, cv.fec_contab_comprobante_venta) = " & Mes & " "
            query &= "AND date_part('year'::text, cv.fec_contab_comprobante_venta) = " & Anio & " "
        End If

        ' The grouping keys are descriptions, not ids. Two provinces, IVA types or document types
        ' with the same description are merged into one row.
        query &= "GROUP BY "
        query &= "p.des_provincia "
        If discriminarSitIVA Then
            query &= ", ti.des_tipo_iva  "
            query &= ", tcv.des_tipo_comprobante_venta "
        End If

        query &= "ORDER BY "
        ' With the breakdown, rows come out alphabetically. Without it, provinces are ordered by
        ' amount, largest first.
        If discriminarSitIVA Then
            query &= "p.des_provincia "
            query &= ", ti.des_tipo_iva  "
            query &= ", tcv.des_tipo_comprobante_venta "
        Else
            ' The sort key is Neto + I.V.A. + Imp. Int. and leaves out Percepciones. When
            ' perceptions differ between groups, this order can differ from sorting by the Total
            ' column.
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
            query &= "DESC "
        End If

        ' The returned DataSet holds the rows that consultas_DataSet loaded before the connection
        ' is closed below.
        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(query)

        Return ds
        Finally
            ' Runs whether the query succeeds or throws, including an InvalidCastException from
            ' CDate during query building.
            Call conPostgreSQL.closeConection()
        End Try

    End Function

    ''' <summary>
    ''' Returns one row per client zone, with the same amount columns as the province report,
    ''' ordered by amount largest first. An empty esCtaCte means no filter on the document type's
    ''' es_ctacte flag.
    ''' </summary>
    Public Overloads Function getComprobantes_Ventas_Agrupadas_Por_Zonas_DataSet(ByVal esCtaCte As String, Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "") As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        ' The zone comes from the client record, not from the document, so a document is counted
        ' under the zone its client has when the query runs.
        query &= "cz.des_cliente_zona AS ""Zona"", "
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
        query &= "(SELECT SUM(pcv.imp_percepcion) "
        query &= "FROM percepciones_x_comprobantes_ventas AS pcv "
        query &= "WHERE pcv.fk_id_comprobante_venta = ANY(array_agg(DISTINCT cv.id_comprobante_venta))) "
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
        query &= "WHERE pcv.fk_id_comprobante_venta = ANY(array_agg(DISTINCT cv.id_comprobante_venta))) "
        query &= ", 0 ) "
        query &= " AS ""Total"" "
        ' The same inner-join rules apply here as in the province report. A client with no
        ' matching zone row drops all of that client's documents.
        query &= "FROM Comprobantes_Ventas AS cv, "
        query &= "Tipos_Comprobantes_Ventas AS tcv, "
        query &= "Clientes AS c,"
        query &= "Clientes_Zonas AS cz,"
        query &= "Condiciones_Venta AS cov, "
        query &= "Items_Comprobantes_Ventas AS icv "
        query &= "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query &= "AND cv.fk_id_cliente = c.id_cliente "
        query &= "AND c.fk_id_cliente_zona = cz.id_cliente_zona  "
        query &= "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query &= "AND cv.fk_id_condicion_venta = cov.id_condicion_venta "
        query &= "AND cv.estado_comprobante_venta = 'activo' "
        ' CBool turns the text into a Boolean, and concatenation writes it as True or False, which
        ' PostgreSQL accepts as boolean literals. Text that CBool cannot convert throws before the
        ' query runs, and the Finally still closes the connection.
        If esCtaCte <> "" Then query &= "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "

        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            ' Same date handling as the province report, but on the document date. There is no
            ' month and year filter here.
            query &= "AND (cv.fec_comprobante_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        ' Zones are grouped by description, so zones that share a description appear as a single
        ' row.
        query &= "GROUP BY "
        query &= "cz.des_cliente_zona "

        query &= "ORDER BY "
        ' Same sort key as the province report without breakdown: Neto + I.V.A. + Imp. Int.,
        ' without Percepciones, descending.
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
        query &= "DESC "

        ' Any error from the query reaches the caller after the Finally has closed the connection.
        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(query)

        Return ds
        Finally
            Call conPostgreSQL.closeConection()
        End Try

    End Function

    ''' <summary>
    ''' Returns one row per document type description, with the same amount columns and the same
    ''' esCtaCte and date filters as the zone report. There is no ORDER BY, so PostgreSQL returns
    ''' the rows in no guaranteed order.
    ''' </summary>
    Public Overloads Function getComprobantes_Ventas_Por_Tipo_Comprobante_DataSet(ByVal esCtaCte As String, Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "") As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        ' Grouping by the type's description merges types that share a description into one row.
        query &= "tcv.des_tipo_comprobante_venta AS ""Tipo Comprobante"", "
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
        query &= "(SELECT SUM(pcv.imp_percepcion) "
        query &= "FROM percepciones_x_comprobantes_ventas AS pcv "
        query &= "WHERE pcv.fk_id_comprobante_venta = ANY(array_agg(DISTINCT cv.id_comprobante_venta))) "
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
        query &= "WHERE pcv.fk_id_comprobante_venta = ANY(array_agg(DISTINCT cv.id_comprobante_venta))) "
        query &= ", 0 ) "
        query &= " AS ""Total"" "
        query &= "FROM Comprobantes_Ventas AS cv, "
        query &= "Tipos_Comprobantes_Ventas AS tcv, "
        query &= "Clientes AS c,"
        ' Clientes_Zonas contributes no column here, but the join still excludes documents whose
        ' client has no matching zone. Totals therefore agree with the zone report for the same
        ' filters.
        query &= "Clientes_Zonas AS cz,"
        query &= "Condiciones_Venta AS cov, "
        query &= "Items_Comprobantes_Ventas AS icv "
        query &= "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query &= "AND cv.fk_id_cliente = c.id_cliente "
        query &= "AND c.fk_id_cliente_zona = cz.id_cliente_zona  "
        query &= "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query &= "AND cv.fk_id_condicion_venta = cov.id_condicion_venta "
        query &= "AND cv.estado_comprobante_venta = 'activo' "
        ' An empty string skips the filter; any other value must be text that CBool can convert,
        ' such as True or False.
        If esCtaCte <> "" Then query &= "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "

        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            ' Filters on the document date, fec_comprobante_venta, as the zone report does. Both
            ' bounds must be given for the filter to apply.
            query &= "AND (cv.fec_comprobante_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        query &= "GROUP BY "
        query &= "tcv.des_tipo_comprobante_venta "

        ' Callers that need a particular row order must sort the returned table themselves.
        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(query)

        Return ds
        Finally
            Call conPostgreSQL.closeConection()
        End Try

    End Function

#End Region

End Class
