' Builds PostgreSQL queries over sales invoices and their items to produce sales statistics:
' totals grouped by client type or by seller, annual and date-range sums, IVA sums, invoice
' counts, the accounting years and months in use, and a client's pending credit notes. Each query
' method stores a new clsConectarPostgreSQL in the shared conPostgreSQL field and builds its SQL
' in the shared query field. It then opens the connection, runs the SQL and closes the connection.
' The cursor helpers near the end read from whatever conPostgreSQL the latest query left, so a
' query method must run before them.
Imports ClasesConexionGestionIntegral

Partial Public Class clsComprobantes_Ventas


    ''' <summary>
    ''' Returns one row per client type, with columns ID, Tipo and Importe, for active invoices
    ''' flagged for statistics within the month range. Types with no matching items produce no row,
    ''' because every table is inner-joined through the WHERE clause.
    ''' </summary>
    Public Function getEstadisticaVentasAgrupadoPorTipoCliente(ByVal esCtaCte As String, ByVal desdeFecha As Date, ByVal hastaFecha As Date) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL

        query = "SELECT "
        query += "ct.id_cliente_tipo AS ""ID"", "
        query += "ct.des_cliente_tipo AS ""Tipo"", "
        ' Per item: quantity × net price, plus the item discount percentage of that product, plus
        ' quantity × internal tax. The percentage is added, so a negative value lowers the amount.
        ' Example: quantity 2, net 100, discount -10, internal 5 gives 200 - 20 + 10 = 190.
        query += "SUM( "
        query += "(icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) "
        query += "+ "
        query += "((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100) "
        query += "+ "
        query += "(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta) "
        query += ") "
        query += " + "
        ' The second SUM applies the invoice-level discount percentage to the same item amount.
        ' Example: item amount 190 and invoice percentage 5 add 9.5, so Importe is 199.5. The
        ' doubled "+ +" is read as a unary plus, so the expression still has the same value.
        query += "SUM( "
        query += "( "
        query += "(icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) "
        query += "+ "
        query += "((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100) "
        query += "+ "
        query += "+ "
        query += "(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta) "
        query += ") "
        query += "* cv.porc_desc_comprobante_venta /100 "
        query += ") "
        query += "AS ""Importe"" "
        query += "FROM Comprobantes_Ventas AS cv, "
        query += "Tipos_Comprobantes_Ventas AS tcv, "
        query += "Clientes AS c, "
        query += "Clientes_Tipos AS ct, "
        query += "Items_Comprobantes_Ventas AS icv "
        query += "WHERE icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query += "AND cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query += "AND cv.fk_id_cliente = c.id_cliente "
        query += "AND c.fk_id_cliente_tipo = ct.id_cliente_tipo "
        query += "AND cv.estado_comprobante_venta = 'activo' "
        query += "AND cv.estadistica = True "
        ' An empty esCtaCte skips the current-account filter. Any other value goes through CBool
        ' and is written into the SQL as True or False. A string that CBool cannot convert throws
        ' before the query runs.
        If esCtaCte <> "" Then
            query += "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        ' The range compares only year and month, so both bounds cover whole months and the day is
        ' ignored. Example: desde 15/03/2023 and hasta 10/02/2024 admit an invoice dated
        ' 01/03/2023. For the lower bound, the month 3 >= 3 and the year 2023 >= 2023. They also
        ' admit an invoice dated 20/02/2024, because 2 <= 2 and 2024 <= 2024.
        query += "AND ((date_part('year', cv.fec_comprobante_venta) > " & desdeFecha.Year & ") "
        query += "OR (date_part('month', cv.fec_comprobante_venta) >= " & desdeFecha.Month & " "
        query += "AND date_part('year', cv.fec_comprobante_venta) >= " & desdeFecha.Year & ")) "
        query += "AND ((date_part('year', cv.fec_comprobante_venta) < " & hastaFecha.Year & ") "
        query += "OR (date_part('month', cv.fec_comprobante_venta) <= " & hastaFecha.Month & " "
        query += "AND date_part('year', cv.fec_comprobante_venta) <= " & hastaFecha.Year & ")) "
        query += "GROUP BY "
        query += "ct.id_cliente_tipo, "
        query += "ct.des_cliente_tipo "
        ' Rows are ordered by the item-level SUM alone, without the invoice-discount term that
        ' Importe adds.
        query += "ORDER BY "
        query += "SUM( "
        query += "(icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) "
        query += "+ "
        query += "((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100) "
        query += "+ "
        query += "(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta) "
        query += ") DESC "

        ' The DataSet is taken before the connection closes, and the caller receives it.
        conPostgreSQL.openConection("")
        Dim DS As DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

        Return DS

    End Function

    ''' <summary>
    ''' Same totals as the client-type version, but grouped by the seller recorded on the invoice
    ''' (cv.fk_id_vendedor). A brand or a product category can narrow it: passing 0 for idMarca or
    ''' idRubro leaves that filter off.
    ''' </summary>
    Public Function getEstadisticaVentasAgrupadoPorVendedor(ByVal esCtaCte As String, ByVal desdeFecha As Date, ByVal hastaFecha As Date, _
                                                            ByVal idMarca As Long, ByVal idRubro As Long) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL

        query = "SELECT "
        query += "o.id_operario AS ""ID"", "
        query += "o.des_operario AS ""Vendedor"", "
        query += "SUM( "
        query += "(icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) "
        query += "+ "
        query += "((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100) "
        query += "+ "
        query += "(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta) "
        query += ") "
        query += " + "
        query += "SUM( "
        query += "( "
        query += "(icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) "
        query += "+ "
        query += "((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100) "
        query += "+ "
        query += "+ "
        query += "(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta) "
        query += ") "
        query += "* cv.porc_desc_comprobante_venta /100 "
        query += ") "
        query += "AS ""Importe"" "
        query += "FROM Comprobantes_Ventas AS cv, "
        query += "Tipos_Comprobantes_Ventas AS tcv, "
        query += "Clientes AS c, "
        query += "Operarios AS o, "
        ' The product tables join only when a brand or category filter is requested. With the
        ' filter on, an item linked to several matching products is summed once per link.
        If idMarca <> 0 Or idRubro <> 0 Then
            query += "productos_x_items_comprobantes_ventas AS picv, "
            query += "productos AS p, "
        End If
        query += "Items_Comprobantes_Ventas AS icv "
        query += "WHERE icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query += "AND cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query += "AND cv.fk_id_cliente = c.id_cliente "
        query += "AND cv.fk_id_vendedor = o.id_operario "
        query += "AND cv.estado_comprobante_venta = 'activo' "
        query += "AND cv.estadistica = True "
        ' These join conditions must go in together with the FROM entries above. Without them,
        ' picv and p would form a cross product with the other tables.
        If idMarca <> 0 Or idRubro <> 0 Then
            query += "AND picv.fk_id_item_comprobante_venta = icv.id_item_comprobante_venta "
            query += "AND picv.fk_id_producto = p.id_producto  "
        End If
        If idMarca <> 0 Then
            query += "AND p.fk_id_producto_marca = " & idMarca & " "
        End If
        If idRubro <> 0 Then
            query += "AND p.fk_id_producto_rubro = " & idRubro & " "
        End If
        If esCtaCte <> "" Then
            query += "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        query += "AND ((date_part('year', cv.fec_comprobante_venta) > " & desdeFecha.Year & ") "
        query += "OR (date_part('month', cv.fec_comprobante_venta) >= " & desdeFecha.Month & " "
        query += "AND date_part('year', cv.fec_comprobante_venta) >= " & desdeFecha.Year & ")) "
        query += "AND ((date_part('year', cv.fec_comprobante_venta) < " & hastaFecha.Year & ") "
        query += "OR (date_part('month', cv.fec_comprobante_venta) <= " & hastaFecha.Month & " "
        query += "AND date_part('year', cv.fec_comprobante_venta) <= " & hastaFecha.Year & ")) "
        query += "GROUP BY "
        query += "o.id_operario, "
        query += "o.des_operario "
        query += "ORDER BY "
        query += "SUM( "
        query += "(icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) "
        query += "+ "
        query += "((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100) "
        query += "+ "
        query += "(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta) "
        query += ") DESC "

        conPostgreSQL.openConection("")
        Dim DS As DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

        Return DS

    End Function


    ''' <summary>
    ''' Returns the single Importe sum for every active statistics-flagged invoice whose date falls
    ''' in the calendar year ano. The value is passed through util.obtenerNumeroNoNulo and returned
    ''' as a String.
    ''' </summary>
    Public Function getEstadisticaSumaVentasAnuales(ByVal esCtaCte As String, ByVal ano As Integer, _
                                                    Optional ByVal idOperario As Long = 0, Optional ByVal incluyeIVA As Boolean = False) As String

        conPostgreSQL = New clsConectarPostgreSQL

        query = "SELECT "
        query += "SUM( "
        query += "(icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) "
        query += "+ "
        query += "((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100) "
        query += "+ "
        ' With incluyeIVA, IVA is the IVA percentage of (net + item discount), so internal tax is
        ' left out of its base. Example: base 180 at 21 adds 37.8. The same term appears inside
        ' both SUMs, so the invoice discount also applies to it.
        If incluyeIVA Then
            query += "((icv.porc_iva_item_comprobante_venta * ((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)+((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100))) / 100) "
            query += "+ "
        End If
        query += "(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta) "
        query += ") "
        query += " + "
        query += "SUM( "
        query += "( "
        query += "(icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) "
        query += "+ "
        query += "((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100) "
        query += "+ "
        If incluyeIVA Then
            query += "((icv.porc_iva_item_comprobante_venta * ((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)+((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100))) / 100) "
            query += "+ "
        End If
        query += "(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta) "
        query += ") "
        query += "* cv.porc_desc_comprobante_venta /100 "
        query += ") "
        query += "AS ""Importe"" "
        query += "FROM Comprobantes_Ventas AS cv, "
        query += "Tipos_Comprobantes_Ventas AS tcv, "
        query += "Clientes AS c,"
        query += "Items_Comprobantes_Ventas AS icv "
        query += "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query += "AND cv.fk_id_cliente = c.id_cliente "
        query += "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query += "AND cv.estado_comprobante_venta = 'activo' "
        query += "AND cv.estadistica = True "
        ' The year is matched exactly with date_part, so month and day do not matter here.
        query += "AND date_part('year', cv.fec_comprobante_venta) = " & ano & " "
        If esCtaCte <> "" Then
            query += "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        ' idOperario filters on the operator assigned to the client (c.fk_id_operario), not on the
        ' invoice's seller used by the grouping above. The value 0 means no filter.
        If idOperario <> 0 Then
            query += "AND c.fk_id_operario = " & idOperario & " "
        End If

        conPostgreSQL.openConection("")
        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        Return util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))

    End Function

    ''' <summary>
    ''' Sums active invoices in an optional date range. Unlike the methods above, it does not
    ''' require the statistics flag, and it never includes internal tax. Dates arrive as strings and
    ''' are parsed with CDate, so their format follows the current culture.
    ''' </summary>
    Public Function getEstadisticaSumaVentasDiarias(ByVal esCtaCte As String, ByVal incluirIVA As Boolean, _
                                                    ByVal fechaDesde As String, ByVal fechaHasta As String, _
                                                    Optional ByVal idOperario As Long = 0) As String

        conPostgreSQL = New clsConectarPostgreSQL

        query = "SELECT  "
        query += "Coalesce( "
        ' Amount per item = (net + item discount) × (1 + invoice discount / 100). Example: base
        ' 180 and invoice percentage 10 give 180 + 18 = 198.
        query += "SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "+ "
        query += "(cv.porc_desc_comprobante_venta * "
        query += "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "/ 100) ) "
        ' The IVA term is the IVA percentage of that discounted amount. Example: 21 on 198 adds
        ' 41.58.
        If incluirIVA Then
            query += "+ "
            query += "SUM(icv.porc_iva_item_comprobante_venta * "
            query += "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
            query += "+ "
            query += "(cv.porc_desc_comprobante_venta * "
            query += "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
            query += "/ 100) ) "
            query += "/ 100) "
        End If
        ' Coalesce turns the NULL that SUM returns over zero rows into 0.
        query += ",0) "
        query += " AS ""Importe"" "
        query += "FROM Comprobantes_Ventas AS cv, "
        query += "Tipos_Comprobantes_Ventas AS tcv, "
        query += "Clientes AS c,"
        query += "Items_Comprobantes_Ventas AS icv "
        query += "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query += "AND cv.fk_id_cliente = c.id_cliente "
        query += "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query += "AND cv.estado_comprobante_venta = 'activo' "
        ' The range applies only when both dates are given; if either is empty, all dates count.
        ' The bounds are stretched to 00:00:00 of the first day and 23:59:59 of the last, and
        ' BETWEEN includes both ends. Reassigning the ByVal parameters changes only the local
        ' copies.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query += "AND (cv.fec_comprobante_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If
        If esCtaCte <> "" Then
            query += "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        If idOperario <> 0 Then
            query += "AND c.fk_id_operario = " & idOperario & " "
        End If

        conPostgreSQL.openConection("")
        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        Return util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))

    End Function



    ''' <summary>
    ''' Returns only the IVA part of the amount in getEstadisticaSumaVentasDiarias, with the same
    ''' filters and the same Coalesce to 0 for an empty result.
    ''' </summary>
    Public Function getEstadisticaSumaIVAVentasDiarias(ByVal esCtaCte As String, _
                                                       ByVal fechaDesde As String, ByVal fechaHasta As String, _
                                                       Optional ByVal idOperario As Long = 0) As String

        conPostgreSQL = New clsConectarPostgreSQL

        query = "SELECT  "
        query += "Coalesce( "
        query += "SUM(icv.porc_iva_item_comprobante_venta * "
        query += "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "+ "
        query += "(cv.porc_desc_comprobante_venta * "
        query += "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "/ 100) ) "
        query += "/ 100) "
        query += ",0) "
        query += " AS ""Importe"" "
        query += "FROM Comprobantes_Ventas AS cv, "
        query += "Tipos_Comprobantes_Ventas AS tcv, "
        query += "Clientes AS c,"
        query += "Items_Comprobantes_Ventas AS icv "
        query += "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query += "AND cv.fk_id_cliente = c.id_cliente "
        query += "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query += "AND cv.estado_comprobante_venta = 'activo' "
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query += "AND (cv.fec_comprobante_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If
        If esCtaCte <> "" Then
            query += "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        If idOperario <> 0 Then
            query += "AND c.fk_id_operario = " & idOperario & " "
        End If

        conPostgreSQL.openConection("")
        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        Return util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))

    End Function

    ''' <summary>
    ''' Counts active invoices with the same date, current-account and operator filters. Items are
    ''' not joined, so each invoice is counted once whatever its number of lines.
    ''' </summary>
    Public Function getEstadisticaCantidadVentasDiarias(ByVal esCtaCte As String, _
                                                        ByVal fechaDesde As String, ByVal fechaHasta As String, _
                                                        Optional ByVal idOperario As Long = 0) As Long

        conPostgreSQL = New clsConectarPostgreSQL

        query = "SELECT "
        query += "COUNT(cv.id_comprobante_venta) AS ""Cantidad"" "
        query += "FROM Comprobantes_Ventas AS cv, "
        query += "Tipos_Comprobantes_Ventas AS tcv, "
        query += "Clientes AS c "
        query += "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query += "AND cv.fk_id_cliente = c.id_cliente "
        query += "AND cv.estado_comprobante_venta = 'activo' "
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query += "AND (cv.fec_comprobante_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If
        If esCtaCte <> "" Then
            query += "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        If idOperario <> 0 Then
            query += "AND c.fk_id_operario = " & idOperario & " "
        End If

        conPostgreSQL.openConection("")
        conPostgreSQL.consultas(query)

        ' The count is read before closeConection. The sum methods above read their field after
        ' closing.
        Dim cantidad As Long = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Cantidad"))

        conPostgreSQL.closeConection()

        Return cantidad

    End Function

    ''' <summary>
    ''' Lists each distinct accounting-date year in ascending order in the column Ano. If any
    ''' invoices lack that date, they form one group with a NULL year.
    ''' </summary>
    Public Function getAnos_Contabilizacion_Comprobantes_Ventas_DataSet() As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query += "date_part('year', cv.fec_contab_comprobante_venta) As Ano "
        query += "FROM Comprobantes_Ventas AS cv "
        query += "GROUP BY date_part('year', cv.fec_contab_comprobante_venta) "
        query += "ORDER BY date_part('year', cv.fec_contab_comprobante_venta) "

        Dim DS As DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

        Return DS

    End Function

    ''' <summary>
    ''' Lists each accounting month in use as NumeroMes with its Spanish name as NombreMes, in month
    ''' order. Years are not grouped, so March of any year yields a single row.
    ''' </summary>
    Public Function getMeses_Contabilizacion_Comprobantes_Ventas_DataSet() As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query += "date_part('month', cv.fec_contab_comprobante_venta) As NumeroMes, "
        ' to_char with 'MONTH' and no TM prefix yields the English month name in capitals, padded
        ' to nine characters. Each nested replace swaps one English name for its Spanish one and
        ' keeps the padding. No Spanish result contains a later English name, so the order of the
        ' replaces does not matter.
        query += "replace("
        query += "replace("
        query += "replace("
        query += "replace("
        query += "replace("
        query += "replace("
        query += "replace("
        query += "replace("
        query += "replace("
        query += "replace("
        query += "replace("
        query += "replace("
        query += "to_char(cv.fec_contab_comprobante_venta, 'MONTH')"
        query += ",'JANUARY','ENERO')"
        query += ",'FEBRUARY','FEBRERO')"
        query += ",'MARCH','MARZO')"
        query += ",'APRIL','ABRIL')"
        query += ",'MAY','MAYO')"
        query += ",'JUNE','JUNIO')"
        query += ",'JULY','JULIO')"
        query += ",'AUGUST','AGOSTO')"
        query += ",'SEPTEMBER','SEPTIEMBRE')"
        query += ",'OCTOBER','OCTUBRE')"
        query += ",'NOVEMBER','NOVIEMBRE')"
        query += ",'DECEMBER','DICIEMBRE')"

        query += "AS NombreMes "
        query += "FROM Comprobantes_Ventas AS cv "
        ' Grouping by the month text as well as its number still yields one row per month, because
        ' the text depends only on the month.
        query += "GROUP BY date_part('month', cv.fec_contab_comprobante_venta), "
        query += "to_char(cv.fec_contab_comprobante_venta, 'MONTH')"
        query += "ORDER BY date_part('month', cv.fec_contab_comprobante_venta) "

        Dim DS As DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

        Return DS

    End Function

    ''' <summary>
    ''' Permite obtener el Identificador del Comprobante de Venta
    ''' </summary>
    ''' <returns>Retorna el Identificador del Comprobante de Venta</returns>
    Public Function getid_comprobante_venta() As Long

        ' This helper and the ones after it act on the row cursor of the connection object stored
        ' by the latest query method. They return fields or move within that result, and they do
        ' not run a query of their own.
        Return conPostgreSQL.getCampo("id_comprobante_venta")

    End Function

    Public Function getnro_suc_comprobante_venta() As Integer

        Return conPostgreSQL.getCampo("nro_suc_comprobante_venta")

    End Function

    Public Function siguiente() As Boolean

        Return conPostgreSQL.Siguiente

    End Function

    Public Function estaVacio() As Boolean

        Return conPostgreSQL.estaVacio()

    End Function

    Public Sub primero()

        conPostgreSQL.Primero()

    End Sub

    ''' <summary>
    ''' Permite obtener la cantidad de Registros de una consulta
    ''' </summary>
    ''' <returns>Retorna la cantidad de Registros de una consulta</returns>
    Public Function CantidadRegistros() As Long

        Return conPostgreSQL.TotalFilas

    End Function


    ''' <summary>
    ''' Lists a client's active credit notes that generate current-account entries and are not yet
    ''' in a receipt, one row per note with ID, Fecha, the text "type branch-number" and Importe.
    ''' The rows are ordered by date.
    ''' </summary>
    Public Function getNotas_Creditos_Ventas_x_Cliente_DataSet(ByVal esCtaCte As String, ByVal idCliente As Long) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL

        query = "SELECT "
        query += "cv.id_comprobante_venta AS ""ID"", "
        query += "cv.fec_comprobante_venta AS ""Fecha"", "
        query += "tcv.des_tipo_comprobante_venta || ' ' || "
        query += "cv.nro_suc_comprobante_venta || '-' || "
        query += "cv.nro_comprobante_venta AS ""Comprobante"", "
        query += "("
        ' Importe adds four parts: the discounted net amount, its IVA (both using the formula from
        ' the daily sum), quantity × internal tax, and the note's perceptions.
        query += "SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "+ "
        query += "(cv.porc_desc_comprobante_venta * "
        query += "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "/ 100) ) "
        query += "+ "
        query += "SUM(icv.porc_iva_item_comprobante_venta * "
        query += "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "+ "
        query += "(cv.porc_desc_comprobante_venta * "
        query += "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "/ 100) ) "
        query += "/ 100) "
        query += "+ "
        query += "(SUM(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta)) "
        query += "+ "

        ' The perceptions subquery depends only on the grouped invoice ID, so its total is added
        ' once per note rather than once per item. Coalesce makes a note with no perceptions add
        ' 0.
        query += "Coalesce( "
        query += "(SELECT SUM(pcv.imp_percepcion) "
        query += "FROM percepciones_x_comprobantes_ventas AS pcv "
        query += "WHERE pcv.fk_id_comprobante_venta = cv.id_comprobante_venta) "
        query += ", 0 ) "

        ' Multiplying by -1 makes every credit note show as a negative amount. Example: a total of
        ' 242 becomes -242.
        query += ")* -1 "
        query += " AS ""Importe"" "
        query += "FROM Comprobantes_Ventas AS cv, "
        query += "Notas_Creditos_Ventas AS ncv, "
        query += "Tipos_Comprobantes_Ventas AS tcv, "
        query += "Clientes AS c,"
        ' Condiciones_Venta adds no column. Its join only requires each note to have an existing
        ' sale condition.
        query += "Condiciones_Venta AS cov, "
        query += "Items_Comprobantes_Ventas AS icv "
        query += "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query += "AND cv.id_comprobante_venta = ncv.fk_id_comprobante_nota_credito_venta "
        query += "AND cv.fk_id_cliente = c.id_cliente "
        query += "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query += "AND cv.fk_id_condicion_venta = cov.id_condicion_venta "
        query += "AND cv.fk_id_cliente = " & idCliente & " "
        query += "AND cv.estado_comprobante_venta = 'activo' "
        ' es_nc selects credit-note invoice types. en_recibo = false keeps the notes not yet
        ' applied in a receipt, and genera_cta_cte keeps only those that post to the current
        ' account.
        query += "AND tcv.es_nc = 'true' "
        query += "AND ncv.en_recibo = false "
        query += "AND cv.genera_cta_cte = True "
        If esCtaCte <> "" Then
            query += "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        ' The Comprobante text is grouped with the same concatenation as in the SELECT, so that
        ' PostgreSQL accepts the expression.
        query += "GROUP BY "
        query += "cv.id_comprobante_venta, "
        query += "cv.fec_comprobante_venta, "
        query += "tcv.des_tipo_comprobante_venta || ' ' || "
        query += "cv.nro_suc_comprobante_venta || '-' || "
        query += "cv.nro_comprobante_venta "
        query += "ORDER BY cv.fec_comprobante_venta"

        conPostgreSQL.openConection("")
        Dim DS As DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

        Return DS

    End Function


End Class
