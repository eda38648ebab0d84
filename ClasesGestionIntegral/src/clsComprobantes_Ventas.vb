' Reads sales vouchers from PostgreSQL: the highest voucher id, the distinct branch numbers, and a
' filtered per-voucher summary returned as a DataSet. Every method replaces the shared
' conPostgreSQL object with a new connection, opens it, runs SQL built up in the query field, and
' closes it. Results come from that connection object: through getCampo, through the DataSet
' return, or left in its state. The summary query joins each voucher to its type, operator,
' warehouse, client, address, province, sale condition and items. It adds one WHERE condition for
' each filter argument that differs from its default, then groups by voucher so item amounts sum
' into net, VAT, internal tax, perceptions and total.
Partial Public Class clsComprobantes_Ventas
    ''' <summary>
    ''' Holds the SQL text being built. Each method starts it with a plain assignment before
    ''' appending, so no text carries over between calls.
    ''' </summary>
    Dim query As String
    ''' <summary>
    ''' Used here only for util.esNumero, which decides whether the voucher-number filter is
    ''' applied.
    ''' </summary>
    Dim util As New clsUtilidades

#Region "Consultas"

    Public Function MaximoValor() As String

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' MAX over an empty table still returns one row, holding NULL rather than zero.
        query = "SELECT MAX(id_comprobante_venta) AS idComprobanteVenta FROM Comprobantes_Ventas"
        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        ' The field is read from conPostgreSQL after closeConection, so the value comes from the
        ' consultas call above and is returned as a String.
        Return conPostgreSQL.getCampo("idComprobanteVenta")

    End Function

    Public Sub getPuntosDeVenta()

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' Grouping by the branch number gives one row per distinct value, like SELECT DISTINCT.
        ' This Sub returns nothing, so the rows remain only in conPostgreSQL's state.
        query = "SELECT "
        query += "cv.nro_suc_comprobante_venta "
        query += "FROM Comprobantes_Ventas AS cv "
        query += "GROUP BY "
        query += "cv.nro_suc_comprobante_venta"
        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

    End Sub

    Public Function getComprobantes_Ventas_DataSet(
        esCtaCte As String, _
        Optional fechaDesde As String = "", _
        Optional fechaHasta As String = "",
        Optional strTiposFechas As String = "", _
        Optional FiltroTexto As String = "", _
        Optional FiltroNroComprobanteVenta As String = "", _
        Optional FiltroCliente As String = "", _
        Optional MostrarSoloAnulados As Boolean = False, _
        Optional idTipoComprobante As Long = 0, _
        Optional strComprobanteSINO As String = "", _
        Optional nroSuc As Long = 0, _
        Optional idZona As Long = 0, _
        Optional idDeposito As Long = 0, _
        Optional idUsuario As Long = 0, _
        Optional idVendedor As Long = 0, _
        Optional FiltroProducto As String = "", _
        Optional FiltroConcepto As String = "", _
        Optional incluirEnStock As String = "", _
        Optional incluirEnReparto As String = "", _
        Optional incluirEnCtaCte As String = "", _
        Optional visado As String = "", _
        Optional idClienteTipo As Long = 0, _
        Optional dblPorcDescuentoCliente As Double = -1, _
        Optional incluirEnEstadistica As String = ""
        ) As DataSet

        ' The connection is opened before the Try, so a failure here is not covered by the Finally
        ' that closes it.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Try
        query = "SELECT "
        ' Every row starts with a boolean "Selec." column set to False.
        query += "False AS ""Selec."", "
        query += "cv.id_comprobante_venta AS ""ID"", "
        query += "cv.visado AS ""Visado"", "
        query += "cv.fec_comprobante_venta AS ""Fecha"", "
        query += "tcv.des_tipo_comprobante_venta "
        query += "|| ' ' || "

        ' These are the zero-padded widths for the branch number and the voucher number in the
        ' displayed voucher code.
        Dim lngLongitudNroSuc As Long = 4
        Dim lngLongitudNroComprobante As Long = 8

        ' Left-pads with zeros: branch 12 gives repeat('0', 4-2) || 12 = "0012", and number 345
        ' gives "00000345", so the column reads the type description, a space, then
        ' "0012-00000345". In PostgreSQL a negative repeat count yields an empty string, so longer
        ' numbers appear unpadded.
        query += "(((repeat('0', " & lngLongitudNroSuc & " - length(text(cv.nro_suc_comprobante_venta))) || cv.nro_suc_comprobante_venta) "
        query += "|| '-') || "
        query += "repeat('0', " & lngLongitudNroComprobante & " - length(text(cv.nro_comprobante_venta)))) || cv.nro_comprobante_venta AS ""Comprobante"", "

        ' The items table is joined as an inner join in the WHERE clause, so vouchers with no
        ' items are excluded, and the count reflects only items that pass the product and concept
        ' filters.
        query += "COUNT(icv.id_item_comprobante_venta) AS ""Items"", "

        'BASE NETO
        query += "SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        ' Per item, base = qty*price + item%*(qty*price)/100, then the header percentage is added
        ' on that base. For example, qty 2, price 100 and item % -10 give 180; a header % of 5
        ' adds 9, so Neto = 189. Positive percentages raise amounts and negative ones lower them.
        query += "+ "
        query += "(cv.porc_desc_comprobante_venta * "
        query += "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "/ 100) ) "
        query += "As ""Neto"","

        'IVA
        query += "SUM(icv.porc_iva_item_comprobante_venta * "
        ' The same discounted base is multiplied by each item's VAT rate. For example, 21 * 189 /
        ' 100 = 39.69, summed over all items.
        query += "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "+ "
        query += "(cv.porc_desc_comprobante_venta * "
        query += "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "/ 100) ) "
        query += "/ 100)  as ""I.V.A."", "

        'MONTO DE CARGA FISCAL
        query += "(SUM(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta)) as ""Imp. Int."", "

        'IMPORTE DE PERCEPCIONES
        query += "Coalesce( "
        ' This is a correlated subquery per voucher. It is not inside SUM, so it is not multiplied
        ' by the item count, and Coalesce turns "no perceptions" into 0.
        query += "(SELECT SUM(pcv.imp_percepcion) "
        query += "FROM percepciones_x_comprobantes_ventas AS pcv "
        query += "WHERE pcv.fk_id_comprobante_venta = cv.id_comprobante_venta) "
        query += ", 0 ) "
        query += "AS ""Percepciones"", "

        'IMPORTES TOTALES
        query += "SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        ' The total repeats the Neto, IVA, Imp. Int. and Percepciones expressions because
        ' PostgreSQL cannot reference output aliases within the same select list. Any change to
        ' one of those columns must be copied here too.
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
        query += "Coalesce( "
        query += "(SELECT SUM(pcv.imp_percepcion) "
        query += "FROM percepciones_x_comprobantes_ventas AS pcv "
        query += "WHERE pcv.fk_id_comprobante_venta = cv.id_comprobante_venta) "
        query += ", 0 ) "
        query += " AS ""Total"", "

        'VARIACION
        query += "0.0 AS ""% Variación"", "

        'DESCUENTO RECARGO
        query += "cv.porc_desc_comprobante_venta AS ""% Desc./Rec."", "

        'CLIENTE
        query += "c.id_cliente AS ""IDCliente"", "
        query += "c.raz_soc_cliente AS ""Cliente"", "
        query += "c.doc_cliente AS ""CUIT"", "

        'DOMICILIO
        query += "TRIM( "
        ' With PostgreSQL's || operator, a NULL in any address part or the province makes the
        ' whole Domicilio NULL. TRIM only strips the outer spaces.
        query += "cd.des_cliente_domicilio "
        query += "|| ' ' ||  "
        query += "cd.calle_cliente  "
        query += "|| ' ' ||  "
        query += "cd.nro_casa_cliente "
        query += "|| ' ' ||  "
        query += "cd.loc_cliente "
        query += "|| ' ' ||  "
        query += "p.des_provincia "
        query += ") "
        query += "AS ""Domicilio"", "

        query += "c.mail1_cliente AS ""Mail"", "

        'ESTADO
        query += "upper(cv.estado_comprobante_venta) AS ""Estado"", "

        'CONDICION DE VENTA
        query += "cov.des_condicion_venta AS ""Condición"", "

        query += "cv.nro_remito_comprobante_venta AS ""Remito"", "
        query += "cv.orden_compra_comprobante_venta AS ""Orden Compra"", "

        'Y SI ES UNA NOTA DE CREDITO, CUAL ES SU FACTURA
        query += "Coalesce("
        ' Applies when this voucher is the credit note in notas_creditos_ventas: it returns the
        ' linked voucher's padded code, and '' for every other voucher. More than one link row
        ' would make the scalar subquery raise an error.
        query += "(SELECT "
        query += "(((repeat('0', " & lngLongitudNroSuc & " - length(text(cncv.nro_suc_comprobante_venta))) || cncv.nro_suc_comprobante_venta) "
        query += "|| '-') || "
        query += "repeat('0', " & lngLongitudNroComprobante & " - length(text(cncv.nro_comprobante_venta)))) || cncv.nro_comprobante_venta "
        query += "FROM notas_creditos_ventas AS ncv, "
        query += "comprobantes_ventas AS cncv "
        query += "WHERE ncv.fk_id_comprobante_nota_credito_venta = cv.id_comprobante_venta "
        query += "AND ncv.fk_id_comprobante_venta = cncv.id_comprobante_venta) "
        query += ", '') "
        query += "AS ""Comprobante Original"", "

        query += "cv.obs_comprobante_venta AS ""Observaciones"", "

        'DEPOSITO
        query += "pd.des_producto_deposito AS ""Depósito"", "

        'FECHAS
        query += "cv.fec_contab_comprobante_venta AS ""Contabilización"", "
        query += "cv.fec_venc_comprobante_venta AS ""Vencimiento"", "

        'EN CUENTA CORRIENTE
        query += "tcv.es_nc AS ""EsNC"", "
        query += "cv.genera_cta_cte AS ""Cta.Cte."", "

        query += "o.des_operario AS ""Usuario"" "

        ' The comma-separated tables plus the equality conditions below act as inner joins. A
        ' voucher lacking a matching operator, warehouse, type, client, address, condition,
        ' province or item is left out.
        query += "FROM Comprobantes_Ventas AS cv, "
        query += "Operarios AS o, "
        query += "Productos_Depositos AS pd, "
        query += "Tipos_Comprobantes_Ventas AS tcv, "
        query += "Clientes AS c, "
        query += "Clientes_Domicilios AS cd, "
        query += "provincias AS p, "
        query += "Condiciones_Venta AS cov, "
        query += "Items_Comprobantes_Ventas AS icv "
        query += "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query += "AND cv.fk_id_operario = o.id_operario "
        query += "AND cv.fk_id_cliente = c.id_cliente "
        query += "AND cv.fk_id_cliente_domicilio = cd.id_cliente_domicilio "
        query += "AND cv.fk_id_producto_deposito = pd.id_producto_deposito "
        query += "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query += "AND cv.fk_id_condicion_venta = cov.id_condicion_venta "
        query += "AND cv.fk_id_provincia = p.id_provincia "

        ' -1 means off, so 0 is a valid filter value. InvariantCulture writes 7.5 as "7.5" even
        ' under a locale that uses a decimal comma.
        If dblPorcDescuentoCliente <> -1 Then
            query += "AND c.porcentaje_descuento_items = " & dblPorcDescuentoCliente.ToString(System.Globalization.CultureInfo.InvariantCulture) & " "
        End If

        If FiltroProducto <> "" Then
            ' Single quotes are doubled so the text stays inside the SQL literal, and % on both
            ' ends makes ILIKE a case-insensitive contains match: abc becomes '%abc%'.
            FiltroProducto = "%" & Replace(FiltroProducto, "'", "''") & "%" 'Busqueda de Coincidencias
            ' Because this filter acts on item rows before grouping, only matching items are
            ' counted and summed, so the amounts cover those items rather than the whole voucher.
            ' Inside the subquery, p refers to productos, not the outer provincias.
            query += "AND icv.id_item_comprobante_venta IN (SELECT picv.fk_id_item_comprobante_venta "
            query += "FROM productos_x_items_comprobantes_ventas AS picv, "
            query += "productos AS p "
            query += "WHERE picv.fk_id_producto = p.id_producto "
            query += "AND ((p.cod_producto ILIKE '" & FiltroProducto & "')  "
            query += "OR (p.des_producto ILIKE '" & FiltroProducto & "')))  "
        End If

        If FiltroConcepto <> "" Then
            FiltroConcepto = "%" & Replace(FiltroConcepto, "'", "''") & "%" 'Busqueda de Coincidencias
            ' Like the product filter, this narrows the summed items to those whose concept
            ' description matches.
            query += "AND icv.id_item_comprobante_venta IN (SELECT cicv.fk_id_item_comprobante_venta "
            query += "FROM conceptos_x_items_comprobantes_ventas AS cicv, "
            query += "conceptos_ventas AS cvtas "
            query += "WHERE cicv.fk_id_concepto_venta = cvtas.id_concepto_venta "
            query += "AND (cvtas.des_concepto_venta ILIKE '" & FiltroConcepto & "'))  "
        End If

        If incluirEnReparto <> "" Then
            Select Case incluirEnReparto
                Case "NO"
                    query += "AND cv.incluir_en_reparto = False "
                Case "SI"
                    query += "AND cv.incluir_en_reparto = True "
                Case "TODOS"
                Case ""
            End Select
        End If

        If incluirEnStock <> "" Then
            Select Case incluirEnStock
                Case "NO"
                    query += "AND cv.stock = False "
                Case "SI"
                    query += "AND cv.stock = True "
                Case "TODOS"
                Case ""
            End Select
        End If

        If incluirEnEstadistica <> "" Then
            Select Case incluirEnEstadistica
                Case "NO"
                    query += "AND cv.estadistica = False "
                Case "SI"
                    query += "AND cv.estadistica = True "
                Case "TODOS"
                Case ""
            End Select
        End If

        If incluirEnCtaCte <> "" Then
            Select Case incluirEnCtaCte
                Case "NO"
                    query += "AND cv.genera_cta_cte = False "
                Case "SI"
                    query += "AND cv.genera_cta_cte = True "
                Case "TODOS"
                Case ""
            End Select
        End If

        If visado <> "" Then
            Select Case visado
                Case "NO"
                    query += "AND cv.visado = False "
                Case "SI"
                    query += "AND cv.visado = True "
                Case "TODOS"
                Case ""
            End Select
        End If

        If esCtaCte <> "" Then
            ' CBool accepts "True"/"False" or numeric text ("0" is False), and the result is
            ' written as True or False. Other text throws inside the Try, which still closes the
            ' connection.
            query += "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        ' For this and the following id filters, 0 means no filter, so id 0 can never be selected.
        If idZona <> 0 Then
            query += "AND c.fk_id_cliente_zona = " & idZona & " "
        End If

        If idClienteTipo <> 0 Then
            query += "AND c.fk_id_cliente_tipo = " & idClienteTipo & " "
        End If

        If idDeposito <> 0 Then
            query += "AND cv.fk_id_producto_deposito = " & idDeposito & " "
        End If

        If idUsuario <> 0 Then
            query += "AND cv.fk_id_operario = " & idUsuario & " "
        End If

        If idVendedor <> 0 Then
            query += "AND cv.fk_id_vendedor = " & idVendedor & " "
        End If

        If idTipoComprobante <> 0 Then
            ' "SI" keeps only this voucher type, "NO" excludes it, and any other value ignores
            ' idTipoComprobante entirely.
            Select Case strComprobanteSINO
                Case "SI"
                    query += "AND cv.fk_id_tipo_comprobante_venta = " & idTipoComprobante & " "
                Case "NO"
                    query += "AND cv.fk_id_tipo_comprobante_venta <> " & idTipoComprobante & " "
            End Select
        End If

        If nroSuc <> 0 Then
            query += "AND cv.nro_suc_comprobante_venta = " & nroSuc & " "
        End If

        'ANULADOS
        If MostrarSoloAnulados Then
            ' The state is compared in lowercase here while the Estado column shows it uppercased.
            ' When False, anulled vouchers are included along with all others.
            query += "AND cv.estado_comprobante_venta = 'anulado' "
        End If

        If FiltroCliente <> "" Then
            ' A voucher matches if any listed client name, address part or province contains the
            ' text. nom_fan_cliente appears twice, which does not change the result.
            FiltroCliente = "%" & Replace(FiltroCliente, "'", "''") & "%" 'Busqueda de Coincidencias
            query += "AND ((c.raz_soc_cliente ILIKE '" & FiltroCliente & "') "
            query += "OR (c.nom_fan_cliente ILIKE '" & FiltroCliente & "') "
            query += "OR (cd.des_cliente_domicilio ILIKE '" & FiltroCliente & "') "
            query += "OR (cd.calle_cliente ILIKE '" & FiltroCliente & "') "
            query += "OR (cd.loc_cliente ILIKE '" & FiltroCliente & "') "
            query += "OR (p.des_provincia ILIKE '" & FiltroCliente & "') "
            query += "OR (c.nom_fan_cliente ILIKE '" & FiltroCliente & "')) "
        End If

        If FiltroTexto <> "" Then
            FiltroTexto = "%" & Replace(FiltroTexto, "'", "''") & "%" 'Busqueda de Coincidencias
            ' The voucher number is cast to text, so 45 matches 12345 or 4501. The remaining OR
            ' terms search the voucher, type, condition, warehouse, client and address fields.
            query += "AND ((text(cv.nro_comprobante_venta) ILIKE '" & FiltroTexto & "') "
            query += "OR (cv.nro_remito_comprobante_venta ILIKE '" & FiltroTexto & "') "
            query += "OR (cv.obs_comprobante_venta ILIKE '" & FiltroTexto & "') "
            query += "OR (cv.orden_compra_comprobante_venta ILIKE '" & FiltroTexto & "') "
            query += "OR (tcv.des_tipo_comprobante_venta ILIKE '" & FiltroTexto & "') "
            query += "OR (cov.des_condicion_venta ILIKE '" & FiltroTexto & "') "
            query += "OR (pd.des_producto_deposito ILIKE '" & FiltroTexto & "') "
            query += "OR (c.raz_soc_cliente ILIKE '" & FiltroTexto & "') "
            query += "OR (c.nom_fan_cliente ILIKE '" & FiltroTexto & "') "
            query += "OR (cd.des_cliente_domicilio ILIKE '" & FiltroTexto & "') "
            query += "OR (cd.calle_cliente ILIKE '" & FiltroTexto & "') "
            query += "OR (cd.loc_cliente ILIKE '" & FiltroTexto & "') "
            query += "OR (p.des_provincia ILIKE '" & FiltroTexto & "')) "
        End If

        If FiltroNroComprobanteVenta <> "" Then
            ' This exact-number filter applies only when util.esNumero accepts the text. Otherwise
            ' it is dropped without any error.
            If util.esNumero(FiltroNroComprobanteVenta) Then
                query += "AND (cv.nro_comprobante_venta = " & FiltroNroComprobanteVenta & ") "
            End If
        End If

        ' Both bounds are required; a single date adds no filter. CDate parses with the current
        ' culture, and the added times make the range cover both whole days inclusively.
        If fechaDesde <> "" And fechaHasta <> "" Then

            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            ' This selects which date column is filtered. Any value other than the three listed
            ' adds nothing even when both dates are given.
            Select Case strTiposFechas
                Case "COMPROBANTE"
                    query += "AND (cv.fec_comprobante_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
                Case "CONTABILIZACION"
                    query += "AND (cv.fec_contab_comprobante_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
                Case "VENCIMIENTO"
                    query += "AND (cv.fec_venc_comprobante_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
            End Select
        End If

        'GROUP BY DATOS DE PANTALLAS
        query += "GROUP BY "
        ' PostgreSQL requires every non-aggregated select expression to appear here, so any new
        ' plain column added to the SELECT must be added to this list as well.
        query += "cv.id_comprobante_venta, "
        query += "cv.visado, "
        query += "cv.fec_comprobante_venta, "
        query += "tcv.des_tipo_comprobante_venta "
        query += "|| ' ' || "

        ' This must match the "Comprobante" expression in the select list (SQL is
        ' case-insensitive, so Text is the same as text). If that expression changes, this copy
        ' must change with it.
        query += "(((repeat('0', " & lngLongitudNroSuc & " - length(Text(cv.nro_suc_comprobante_venta))) || cv.nro_suc_comprobante_venta) "
        query += "|| '-') || "
        query += "repeat('0', " & lngLongitudNroComprobante & " - length(text(cv.nro_comprobante_venta)))) || cv.nro_comprobante_venta, "

        query += "c.raz_soc_cliente, "
        query += "c.id_cliente, "
        query += "c.doc_cliente, "
        query += "TRIM( "
        query += "cd.des_cliente_domicilio "
        query += "|| ' ' ||  "
        query += "cd.calle_cliente  "
        query += "|| ' ' ||  "
        query += "cd.nro_casa_cliente "
        query += "|| ' ' ||  "
        query += "cd.loc_cliente "
        query += "|| ' ' ||  "
        query += "p.des_provincia "
        query += "), "
        query += "c.mail1_cliente, "
        query += "upper(cv.estado_comprobante_venta), "
        query += "cov.des_condicion_venta, "
        query += "cv.nro_remito_comprobante_venta, "
        query += "pd.des_producto_deposito, "
        query += "cv.orden_compra_comprobante_venta, "
        query += "cv.obs_comprobante_venta, "
        query += "cv.porc_desc_comprobante_venta, "
        query += "cv.fec_contab_comprobante_venta, "
        query += "cv.fec_venc_comprobante_venta, "
        query += "tcv.es_nc, "
        query += "cv.genera_cta_cte, "
        query += "o.des_operario "

        ' Sorts ascending by voucher date; vouchers with the same date have no defined order among
        ' themselves.
        query += "ORDER BY cv.fec_comprobante_venta"


        ' Assigning to the function name sets the return value. If consultas_DataSet throws, the
        ' exception propagates after the Finally runs.
        getComprobantes_Ventas_DataSet = conPostgreSQL.consultas_DataSet(query)

        Finally
        ' Runs on both success and failure, so the connection opened above is always closed once
        ' the Try is entered.
        conPostgreSQL.closeConection()
        End Try

    End Function

#End Region

End Class
