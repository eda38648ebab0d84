' Builds and runs PostgreSQL reports over sales vouchers whose accounting date falls in a given
' month and year, for the VAT book and related exports. Each function creates its own
' clsConectarPostgreSQL and opens it. It then concatenates a SELECT into the query member, passes
' it to consultas_DataSet, closes the connection and returns the DataSet unchanged. All four share
' one item amount formula: quantity times unit net, plus the item percentage of that, plus the
' header percentage of the result. VAT, internal taxes and perceptions are layered on top. They
' differ only in grouping: per day and branch, per voucher and VAT percentage, per voucher and
' rate code, or per customer VAT situation and rate.
Option Strict Off
Option Explicit On

Imports ClasesConexionGestionIntegral
Imports ClasesGestionIntegral.mdlClasesSistema
Imports System.Data.SqlClient
Imports System.Data.OleDb

Partial Public Class clsComprobantes_Ventas

    ''' <summary>
    ''' Daily totals per branch for current-account voucher types. Rows are selected by accounting
    ''' date but grouped and labelled by voucher date. A voucher dated 31 March and booked in April
    ''' therefore appears in the call for April, under day 31 and month 3. Only active vouchers from
    ''' branches flagged es_cai or es_fiscal count. The columns returned are Dia, Mes, Año, NroSuc,
    ''' Neto, I.V.A., Imp. Int. and Total.
    ''' </summary>
    Public Function getComprobantes_Ventas_ProgramaATP_DataSet(ByVal Mes As Integer, ByVal Anio As Integer) As DataSet

        'Esta función devuelve los comprobantes de ventas coincidentes por
        'la fecha de contabilizacion con el Mes y el año
        '-----------------------------------------------------------------------------

        'Apertura de la coneccion por si no esta abierta


        conPostgreSQL = New clsConectarPostgreSQL()

        conPostgreSQL.openConection("")

        'Construyo la sentencia SQL
        query = "SELECT "
        query = query & "date_part('day'::text, cv.fec_comprobante_venta) AS ""Dia"", "
        query = query & "date_part('month'::text, cv.fec_comprobante_venta) AS ""Mes"", "
        query = query & "date_part('year', cv.fec_comprobante_venta) AS ""Año"", "
        query = query & "cv.nro_suc_comprobante_venta AS ""NroSuc"", "

        'NETO
        query = query & "SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        ' The line amount is q*p plus item% of q*p over 100, and that value then gets cv.porc_desc
        ' percent of itself added. Example: 2 units at 100 with an item percentage of -10 give 200
        ' - 20 = 180, and a header percentage of -5 adds -9, so Neto counts 171. A positive
        ' percentage raises the amount instead of lowering it.
        query = query & "+ "
        query = query & "(cv.porc_desc_comprobante_venta * "
        query = query & "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query = query & "/ 100) ) "
        query = query & "As ""Neto"","

        'IVA
        query = query & "SUM(icv.porc_iva_item_comprobante_venta * "
        ' VAT applies porc_iva of each item to that same adjusted line amount, divided by 100, and
        ' is summed over the group. Continuing the example, a rate of 21 gives 171 * 21 / 100 =
        ' 35.91.
        query = query & "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query = query & "+ "
        query = query & "(cv.porc_desc_comprobante_venta * "
        query = query & "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query = query & "/ 100) ) "
        query = query & "/ 100)  As ""I.V.A."", "

        'IMPUESTOS INTERNOS
        query = query & "(SUM(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta)) As ""Imp. Int."", "

        'TOTAL FINAL

        query = query & "SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        ' Total recomputes the Neto, VAT and internal tax sums in full, because a SELECT alias
        ' cannot be referenced in the same select list. With 5 of internal tax per unit, the
        ' example gives 171 + 35.91 + 10 = 216.91.
        query = query & "+ "
        query = query & "(cv.porc_desc_comprobante_venta * "
        query = query & "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query = query & "/ 100) ) "
        query = query & "+ "
        query = query & "SUM(icv.porc_iva_item_comprobante_venta * "
        query = query & "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query = query & "+ "
        query = query & "(cv.porc_desc_comprobante_venta * "
        query = query & "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query = query & "/ 100) ) "
        query = query & "/ 100) "
        query = query & "+ "
        query = query & "(SUM(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta)) "
        query = query & " As ""Total"" "

        'Verifico de que tabla provienen los datos
        query = query & "FROM Comprobantes_Ventas As cv, "
        ' These are comma joins, so every join condition lives in WHERE; removing one of them
        ' turns that table into a cross product and multiplies the sums.
        query = query & "Tipos_Comprobantes_Ventas As tcv, "
        query = query & "Items_Comprobantes_Ventas As icv, "
        query = query & "Sucursales As s "

        'Construyo la condicion para la busqueda de registros
        query = query & "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query = query & "And icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        ' Mes and Anio are Integers inserted as literals. A month outside 1 to 12 matches no row
        ' and yields an empty result.
        query = query & "And date_part('month', cv.fec_contab_comprobante_venta) = " & Mes & " "
        query = query & "AND date_part('year', cv.fec_contab_comprobante_venta) = " & Anio & " "
        query = query & "AND tcv.es_ctacte = True "
        query = query & "AND cv.estado_comprobante_venta = 'activo' "
        query = query & "AND cv.nro_suc_comprobante_venta = s.nro_sucursal "
        ' Vouchers are tied to Sucursales by branch number, so a voucher whose branch number has
        ' no Sucursales row is dropped, as is one whose branch has neither flag set.
        query = query & "AND (s.es_cai = True OR s.es_fiscal = True) "

        ' The three date parts are written exactly as in the SELECT list so PostgreSQL accepts
        ' those columns as grouped. Every voucher of the same day and branch collapses into one
        ' row.
        query = query & "GROUP BY "
        query = query & "date_part('year', cv.fec_comprobante_venta), "
        query = query & "date_part('month'::text, cv.fec_comprobante_venta), "
        query = query & "date_part('day'::text, cv.fec_comprobante_venta), "
        query = query & "cv.nro_suc_comprobante_venta "

        ' Rows come out chronologically by voucher date and then by branch number.
        query = query & "ORDER BY "
        query = query & "date_part('year', cv.fec_comprobante_venta), "
        query = query & "date_part('month'::text, cv.fec_comprobante_venta), "
        query = query & "date_part('day'::text, cv.fec_comprobante_venta), "
        query = query & "cv.nro_suc_comprobante_venta "

        ' The connection is closed only after consultas_DataSet returns, and its DataSet is handed
        ' back to the caller untouched.
        getComprobantes_Ventas_ProgramaATP_DataSet = conPostgreSQL.consultas_DataSet(query)

        'Cierre de la coneccion
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Returns one row per voucher and item VAT percentage for the CITI Ventas export, for voucher
    ''' types flagged se_incluye_en_libro_iva. Vouchers in any state are included, and Estado is
    ''' returned rather than filtered. A voucher with items at two rates yields two rows that share
    ''' ID, each with its own Neto, I.V.A. and Imp. Int.
    ''' </summary>
    Public Function getComprobantes_Ventas_AlicuotasIVA_CITIVentas_DataSet(ByVal Mes As Integer, ByVal Anio As Integer) As DataSet

        'Esta función devuelve los comprobantes de ventas coincidentes por
        'la fecha de contabilizacion con el Mes y el año
        '-----------------------------------------------------------------------------

        'Apertura de la coneccion por si no esta abierta


        conPostgreSQL = New clsConectarPostgreSQL()

        conPostgreSQL.openConection("")

        'Construyo la sentencia SQL
        query = "SELECT "
        ' Header, customer and document type columns repeat on every rate row of a voucher, and
        ' all of them appear in GROUP BY.
        query = query & "tcv.id_tipo_comprobante_venta AS ""IDTipo"", "
        query = query & "tcv.nro_comprobante_citiventas AS ""NroComprobanteCITIVentas"", "
        query = query & "cv.id_comprobante_venta AS ""ID"", "
        query = query & "cv.fec_comprobante_venta AS ""Fecha"", "
        query = query & "cv.fec_contab_comprobante_venta AS ""Contabilización"", "
        query = query & "cv.nro_suc_comprobante_venta as ""NroSuc"", "
        query = query & "cv.nro_comprobante_venta as ""Nro"", "
        query = query & "td.cod_tipo_documento AS ""CodidoTipoDocumento"", "
        query = query & "c.raz_soc_cliente AS ""Cliente"", "
        query = query & "c.doc_cliente AS ""Documento"", "

        query = query & "cv.estado_comprobante_venta AS ""Estado"", "
        ' Rows are split by item percentage. The correlated count that follows scans every item of
        ' the voucher regardless of the current row, so both rows of a two-rate voucher show
        ' CantAlicuotas 2.
        query = query & "icv.porc_iva_item_comprobante_venta AS ""IVA"",   "

        'Cantidad de Alicuotas IVA
        query = query & "(SELECT COUNT(DISTINCT porc_iva_item_comprobante_venta) FROM Items_Comprobantes_Ventas WHERE fk_id_comprobante_venta = cv.id_comprobante_venta) AS ""CantAlicuotas"", "

        'NETO
        query = query & "SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        ' Because rows are grouped by percentage, each row's Neto sums only the voucher's items at
        ' that percentage.
        query = query & "+ "
        query = query & "(cv.porc_desc_comprobante_venta * "
        query = query & "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query = query & "/ 100) ) "
        query = query & "As ""Neto"","

        'IVA
        query = query & "SUM(icv.porc_iva_item_comprobante_venta * "
        query = query & "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query = query & "+ "
        query = query & "(cv.porc_desc_comprobante_venta * "
        query = query & "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query = query & "/ 100) ) "
        query = query & "/ 100)  as ""I.V.A."", "

        'IMPUESTOS INTERNOS
        query = query & "(SUM(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta)) as ""Imp. Int."", "

        'PERCEPCIONES
        query = query & "Coalesce( "
        ' Perceptions come from a correlated subquery per voucher, not from the item join, so they
        ' are not multiplied by the item count. Coalesce turns a voucher with no perception rows
        ' into 0. Each rate row of a voucher carries that voucher's full perception amount.
        query = query & "(SELECT SUM(pcv.imp_percepcion) "
        query = query & "FROM percepciones_x_comprobantes_ventas AS pcv "
        query = query & "WHERE pcv.fk_id_comprobante_venta = cv.id_comprobante_venta) "
        query = query & ", 0 ) "
        query = query & "AS ""Percepciones"", "

        'TOTAL FINAL
        query = query & "SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        ' Total is the row's Neto, VAT and internal taxes plus the voucher's whole perception. For
        ' a two-rate voucher, the perception is included in the Total of both rows.
        query = query & "+ "
        query = query & "(cv.porc_desc_comprobante_venta * "
        query = query & "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query = query & "/ 100) ) "
        query = query & "+ "
        query = query & "SUM(icv.porc_iva_item_comprobante_venta * "
        query = query & "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query = query & "+ "
        query = query & "(cv.porc_desc_comprobante_venta * "
        query = query & "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query = query & "/ 100) ) "
        query = query & "/ 100) "
        query = query & "+ "
        query = query & "(SUM(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta)) "
        query = query & "+ "
        query = query & "Coalesce( "
        query = query & "(SELECT SUM(pcv.imp_percepcion) "
        query = query & "FROM percepciones_x_comprobantes_ventas AS pcv "
        query = query & "WHERE pcv.fk_id_comprobante_venta = cv.id_comprobante_venta) "
        query = query & ", 0 ) "
        query = query & " AS ""Total"" "

        'Verifico de que tabla provienen los datos
        query = query & "FROM Comprobantes_Ventas AS cv, "
        query = query & "Tipos_Comprobantes_Ventas AS tcv, "
        query = query & "Clientes AS c,"
        query = query & "Tipos_Documentos AS td, "
        query = query & "Items_Comprobantes_Ventas AS icv "

        'Construyo la condicion para la busqueda de registros
        query = query & "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        ' These are inner joins through customer and document type, so a voucher whose customer or
        ' document type row is missing is left out entirely.
        query = query & "AND cv.fk_id_cliente = c.id_cliente "
        query = query & "AND c.fk_id_tipo_documento = td.id_tipo_documento "
        query = query & "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query = query & "AND date_part('month', cv.fec_contab_comprobante_venta) = " & Mes & " "
        query = query & "AND date_part('year', cv.fec_contab_comprobante_venta) = " & Anio & " "
        ' Only the voucher type flag limits rows here. There is no state filter, unlike the
        ' ALICUOTAS and totals queries.
        query = query & "AND tcv.se_incluye_en_libro_iva = True "

        ' Every non-aggregated SELECT column must be listed here. Adding a column to the SELECT
        ' without adding it to this list makes PostgreSQL reject the query.
        query = query & "GROUP BY "
        query = query & "tcv.id_tipo_comprobante_venta, "
        query = query & "tcv.nro_comprobante_citiventas, "
        query = query & "cv.id_comprobante_venta, "
        query = query & "cv.fec_comprobante_venta, "
        query = query & "cv.fec_contab_comprobante_venta, "
        query = query & "cv.nro_suc_comprobante_venta, "
        query = query & "cv.nro_comprobante_venta, "
        query = query & "td.cod_tipo_documento, "
        query = query & "c.raz_soc_cliente, "
        query = query & "c.doc_cliente, "
        query = query & "cv.estado_comprobante_venta, "
        query = query & "icv.porc_iva_item_comprobante_venta "
        ' Ordering is by voucher date only. Rows that share a date, including the rate rows of one
        ' voucher, come back in an order SQL does not fix.
        query = query & "ORDER BY cv.fec_comprobante_venta"

        ' The result comes straight from consultas_DataSet, and the connection member is closed
        ' afterwards.
        getComprobantes_Ventas_AlicuotasIVA_CITIVentas_DataSet = conPostgreSQL.consultas_DataSet(query)

        'Cierre de la coneccion
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Does the same as the CITI query but also joins alicuotas_iva and returns its
    ''' cod_alicuota_iva. It drops items whose code is '1' or '2' and keeps only vouchers whose
    ''' state equals strEstado lowercased. Grouping adds the rate code, so a voucher yields one row
    ''' per code and percentage pair.
    ''' </summary>
    Public Function getComprobantes_Ventas_LIBRO_IVA_DIGITAL_VENTAS_ALICUOTAS_DataSet(ByVal Mes As Integer, ByVal Anio As Integer, ByVal strEstado As String) As DataSet

        'Esta función devuelve los comprobantes de ventas coincidentes por
        'la fecha de contabilizacion con el Mes y el año
        '-----------------------------------------------------------------------------

        'Apertura de la coneccion por si no esta abierta


        conPostgreSQL = New clsConectarPostgreSQL()

        conPostgreSQL.openConection("")

        'Construyo la sentencia SQL
        query = "SELECT "
        query = query & "tcv.id_tipo_comprobante_venta AS ""IDTipo"", "
        query = query & "tcv.nro_comprobante_citiventas AS ""NroComprobanteCITIVentas"", "
        query = query & "cv.id_comprobante_venta AS ""ID"", "
        query = query & "cv.fec_comprobante_venta AS ""Fecha"", "
        query = query & "cv.fec_contab_comprobante_venta AS ""Contabilización"", "
        query = query & "cv.nro_suc_comprobante_venta as ""NroSuc"", "
        query = query & "cv.nro_comprobante_venta as ""Nro"", "
        query = query & "td.cod_tipo_documento AS ""CodidoTipoDocumento"", "
        query = query & "c.raz_soc_cliente AS ""Cliente"", "
        query = query & "c.doc_cliente AS ""Documento"", "

        query = query & "cv.estado_comprobante_venta AS ""Estado"", "
        query = query & "icv.porc_iva_item_comprobante_venta AS ""IVA"",   "
        ' CodAlicuota is the rate code from alicuotas_iva, reached through each item's
        ' fk_id_alicuota_iva.
        query = query & "ai.cod_alicuota_iva AS ""CodAlicuota"", "

        'Cantidad de Alicuotas IVA
        query = query & "(SELECT COUNT(DISTINCT ai.cod_alicuota_iva) FROM Items_Comprobantes_Ventas iiccvv, alicuotas_iva ai WHERE iiccvv.fk_id_comprobante_venta = cv.id_comprobante_venta And iiccvv.fk_id_alicuota_iva = ai.id_alicuota_iva "
        query = query & "AND (ai.cod_alicuota_iva <> '1' and ai.cod_alicuota_iva <> '2')) AS ""CantAlicuotas"", "

        'NETO
        query = query & "SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query = query & "+ "
        query = query & "(cv.porc_desc_comprobante_venta * "
        query = query & "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query = query & "/ 100) ) "
        query = query & "As ""Neto"","

        'IVA
        query = query & "SUM(icv.porc_iva_item_comprobante_venta * "
        query = query & "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query = query & "+ "
        query = query & "(cv.porc_desc_comprobante_venta * "
        query = query & "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query = query & "/ 100) ) "
        query = query & "/ 100)  as ""I.V.A."", "

        'NO GRAVADO

        query = query & "Coalesce( "
        query = query & "(SELECT SUM(icvv.can_item_comprobante_venta * icvv.imp_int_item_comprobante_venta) "
        query = query & "From Items_Comprobantes_Ventas As icvv "
        query = query & "Where icvv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query = query & "And icvv.fk_id_tributo = 0) "
        query = query & ", 0 ) "
        query = query & "AS ""No Grav.""" & ", "

        'TRIBUTOS
        query = query & "Coalesce( "
        query = query & "(SELECT SUM(icvv.can_item_comprobante_venta * icvv.imp_int_item_comprobante_venta) "
        query = query & "From Items_Comprobantes_Ventas As icvv "
        query = query & "Where icvv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query = query & "And icvv.fk_id_tributo > 0 ) "
        query = query & ", 0 ) "
        query = query & "AS ""Tributos"", "

        'PERCEPCIONES
        query = query & "Coalesce( "
        ' The perception is looked up per voucher, so it repeats on each code row of the same
        ' voucher, as in the CITI query.
        query = query & "(SELECT SUM(pcv.imp_percepcion) "
        query = query & "FROM percepciones_x_comprobantes_ventas AS pcv "
        query = query & "WHERE pcv.fk_id_comprobante_venta = cv.id_comprobante_venta) "
        query = query & ", 0 ) "
        query = query & "AS ""Percepciones"", "

        'TOTAL FINAL
        query = query & "SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query = query & "+ "
        query = query & "(cv.porc_desc_comprobante_venta * "
        query = query & "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query = query & "/ 100) ) "
        query = query & "+ "
        query = query & "SUM(icv.porc_iva_item_comprobante_venta * "
        query = query & "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query = query & "+ "
        query = query & "(cv.porc_desc_comprobante_venta * "
        query = query & "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query = query & "/ 100) ) "
        query = query & "/ 100) "
        query = query & "+ "
        query = query & "(SUM(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta)) "
        query = query & "+ "
        query = query & "Coalesce( "
        query = query & "(SELECT SUM(pcv.imp_percepcion) "
        query = query & "FROM percepciones_x_comprobantes_ventas AS pcv "
        query = query & "WHERE pcv.fk_id_comprobante_venta = cv.id_comprobante_venta) "
        query = query & ", 0 ) "
        query = query & " AS ""Total"" "

        'Verifico de que tabla provienen los datos
        query = query & "FROM Comprobantes_Ventas AS cv, "
        query = query & "Tipos_Comprobantes_Ventas AS tcv, "
        query = query & "Clientes AS c,"
        query = query & "Tipos_Documentos AS td, "
        query = query & "alicuotas_iva AS ai, "
        query = query & "Items_Comprobantes_Ventas AS icv "

        'Construyo la condicion para la busqueda de registros
        query = query & "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query = query & "AND cv.fk_id_cliente = c.id_cliente "
        query = query & "AND c.fk_id_tipo_documento = td.id_tipo_documento "
        query = query & "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query = query & "AND date_part('month', cv.fec_contab_comprobante_venta) = " & Mes & " "
        query = query & "AND date_part('year', cv.fec_contab_comprobante_venta) = " & Anio & " "
        query = query & "AND tcv.se_incluye_en_libro_iva = True "
        ' strEstado is lowercased and its single quotes are doubled before being embedded, so
        ' 'Activo' matches rows stored as 'activo'. A Nothing strEstado raises an exception at
        ' ToLower, after the connection has been opened.
        query = query & "AND cv.estado_comprobante_venta = '" & strEstado.ToLower.Replace("'", "''") & "' "
        query = query & "AND icv.fk_id_alicuota_iva = ai.id_alicuota_iva "
        ' This exclusion sits in the outer WHERE, so items with these codes contribute to neither
        ' Neto, I.V.A. nor Total. They can still feed No Grav. and Tributos through the
        ' subqueries.
        query = query & "AND (ai.cod_alicuota_iva <> '1' and ai.cod_alicuota_iva <> '2') "

        query = query & "GROUP BY "
        query = query & "tcv.id_tipo_comprobante_venta, "
        query = query & "tcv.nro_comprobante_citiventas, "
        query = query & "cv.id_comprobante_venta, "
        query = query & "cv.fec_comprobante_venta, "
        query = query & "cv.fec_contab_comprobante_venta, "
        query = query & "cv.nro_suc_comprobante_venta, "
        query = query & "cv.nro_comprobante_venta, "
        query = query & "td.cod_tipo_documento, "
        ' Grouping by both code and percentage gives separate rows if one code appears with two
        ' different percentages on the same voucher.
        query = query & "ai.cod_alicuota_iva, "
        query = query & "c.raz_soc_cliente, "
        query = query & "c.doc_cliente, "
        query = query & "cv.estado_comprobante_venta, "
        query = query & "icv.porc_iva_item_comprobante_venta "
        query = query & "ORDER BY cv.fec_comprobante_venta"

        ' The DataSet is returned as built by consultas_DataSet, after which the connection is
        ' closed.
        getComprobantes_Ventas_LIBRO_IVA_DIGITAL_VENTAS_ALICUOTAS_DataSet = conPostgreSQL.consultas_DataSet(query)

        'Cierre de la coneccion
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Totals per customer VAT situation and VAT rate for the VAT book, counting active vouchers
    ''' whose type is in the book. Only voucher types whose es_nc equals esNC are included, so
    ''' credit notes and other vouchers are summed by separate calls. It returns SitIVA,
    ''' AlicuotaIVA, TasaIVA, Neto, IVA, TotalNoGravado, Percepciones and Total.
    ''' </summary>
    Public Function getTotales_Comprobantes_Ventas_LibroIVA_DataSet(ByVal Mes As Integer, ByVal Anio As Integer, ByVal esNC As Boolean) As DataSet

        'Apertura de la coneccion por si no esta abierta


        conPostgreSQL = New clsConectarPostgreSQL()

        conPostgreSQL.openConection("")

        'Construyo la sentencia SQL
        query = "SELECT "
        query = query & "ti.des_tipo_iva as ""SitIVA"", "
        query = query & "ai.des_alicuota_iva as ""AlicuotaIVA"", "
        query = query & "ai.imp_alicuota_iva AS ""TasaIVA"", "
        ' This is the same Neto formula written without inner parentheses. Operator precedence
        ' makes it equal the nested form used in the other functions: (q*p + item% * q*p / 100)
        ' plus header% of that over 100.
        query = query & "SUM(icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta + icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) / 100 + (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta + icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) / 100) * cv.porc_desc_comprobante_venta / 100) AS ""Neto"", "
        ' IVA multiplies each item's full adjusted amount by its own porc_iva over 100 before
        ' summing. Items of one rate group may still carry different porc_iva values, since
        ' grouping uses the alicuotas_iva description and rate.
        query = query & "SUM((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta + icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) / 100 + (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta + icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) / 100) * cv.porc_desc_comprobante_venta / 100) * icv.porc_iva_item_comprobante_venta / 100) AS ""IVA"", "
        ' TotalNoGravado uses the absolute quantity, while the internal tax term inside Total uses
        ' the signed quantity. With negative quantities the two therefore differ in sign for that
        ' part.
        query = query & "SUM(ABS(icv.can_item_comprobante_venta) * icv.imp_int_item_comprobante_venta) AS ""TotalNoGravado"", "

        query = query & "SUM(Coalesce( "
        ' This subquery sums every row of the invoice in percepciones_x_comprobantes_ventas and
        ' counts it only on the invoice's first item row. The subquery sits inside the outer SUM, so
        ' across all item rows of the invoice its perception is added once in total.
        query = query & "(SELECT SUM(pcv.imp_percepcion) "
        query = query & "FROM percepciones_x_comprobantes_ventas AS pcv "
        query = query & "WHERE pcv.fk_id_comprobante_venta = cv.id_comprobante_venta) "
        query = query & "* (CASE WHEN icv.id_item_comprobante_venta = (SELECT MIN(icvc.id_item_comprobante_venta) FROM items_comprobantes_ventas AS icvc WHERE icvc.fk_id_comprobante_venta = cv.id_comprobante_venta) THEN 1 ELSE 0 END) "
        query = query & ", 0 )) "
        query = query & "AS ""Percepciones"", "

        ' Total computes Neto, IVA and internal taxes per item in one expression and then sums
        ' them. One divisor is cast to double precision, which makes that part of the arithmetic
        ' floating point.
        query = query & "SUM(icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta + icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) / 100 + (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta + icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) / 100::double precision) * cv.porc_desc_comprobante_venta / 100 + (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta + icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) / 100 + (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta + icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) / 100) * cv.porc_desc_comprobante_venta / 100) * icv.porc_iva_item_comprobante_venta / 100 + icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta) "

        ' The perception term is repeated with the same first-item condition because the
        ' Percepciones alias cannot be reused here. The condition keeps each voucher's perception
        ' from being added once per item.
        query = query & "+ "
        query = query & "SUM(Coalesce( "
        query = query & "(SELECT SUM(pcv.imp_percepcion) "
        query = query & "FROM percepciones_x_comprobantes_ventas AS pcv "
        query = query & "WHERE pcv.fk_id_comprobante_venta = cv.id_comprobante_venta) "
        query = query & "* (CASE WHEN icv.id_item_comprobante_venta = (SELECT MIN(icvc.id_item_comprobante_venta) FROM items_comprobantes_ventas AS icvc WHERE icvc.fk_id_comprobante_venta = cv.id_comprobante_venta) THEN 1 ELSE 0 END) "
        query = query & ", 0 )) "
        query = query & "AS ""Total"" "

        query = query & "FROM comprobantes_ventas cv, "
        query = query & "tipos_comprobantes_ventas tcv, "
        query = query & "items_comprobantes_ventas icv, "
        query = query & "alicuotas_iva ai, "
        query = query & "clientes c, "
        ' condiciones_venta supplies no column. The join only excludes vouchers whose
        ' fk_id_condicion_venta has no matching row.
        query = query & "condiciones_venta cov, "
        query = query & "tipos_iva ti "
        query = query & "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query = query & "AND cv.fk_id_cliente = c.id_cliente "
        query = query & "AND cv.fk_id_condicion_venta = cov.id_condicion_venta "
        query = query & "AND c.fk_id_tipo_iva = ti.id_tipo_iva "
        query = query & "AND cv.id_comprobante_venta = icv.fk_id_comprobante_venta "
        query = query & "AND icv.fk_id_alicuota_iva = ai.id_alicuota_iva "
        query = query & "AND date_part('month', cv.fec_contab_comprobante_venta) = " & Mes & " "
        query = query & "AND date_part('year', cv.fec_contab_comprobante_venta) = " & Anio & " "
        query = query & "AND tcv.se_incluye_en_libro_iva = True "
        ' esNC.ToString gives "True" or "False", lowercased into the literal 'true' or 'false'
        ' that is compared with tcv.es_nc.
        query = query & "AND tcv.es_nc = '" & esNC.ToString.ToLower & "' "
        query = query & "AND cv.estado_comprobante_venta = 'activo' "
        ' A rate used by customers of two VAT situations produces two rows. Ordering is by rate
        ' only, so within one rate the order of situations is not fixed.
        query = query & "GROUP BY "
        query = query & "ti.des_tipo_iva, "
        query = query & "ai.des_alicuota_iva, "
        query = query & "ai.imp_alicuota_iva "
        query = query & "ORDER BY "
        query = query & "ai.des_alicuota_iva, "
        query = query & "ai.imp_alicuota_iva "



        ' The returned DataSet holds one row per situation and rate that had matching items. A
        ' month with no vouchers gives an empty result.
        getTotales_Comprobantes_Ventas_LibroIVA_DataSet = conPostgreSQL.consultas_DataSet(query)

        'Cierre de la coneccion
        conPostgreSQL.closeConection()


    End Function


End Class
