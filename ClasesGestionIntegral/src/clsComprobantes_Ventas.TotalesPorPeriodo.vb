' Builds and runs PostgreSQL queries for sales reporting on the comprobantes de venta. It covers
' one client's open current-account documents with their amounts, per-client document counts over
' a date range, and single totals (net, cost, I.V.A., units) for a month/year or a date range.
' Every method follows the same path: it puts a new clsConectarPostgreSQL in the shared field
' conPostgreSQL and builds the SQL text in the shared field query. It then opens the connection,
' runs the query, closes it and returns a DataSet or a number. Because both fields are overwritten
' on each call, calls on one instance must not overlap.
Option Strict Off
Option Explicit On

Imports ClasesConexionGestionIntegral

Partial Public Class clsComprobantes_Ventas

    ''' <summary>
    ''' Returns one row per active document of the client that generates current account, of the
    ''' credit-note kind chosen by esNC, with its total in "Importe" and the receipts applied to it,
    ''' negated, in "Recibo". esCtaCte, when not empty, must be text CBool accepts. strFechaTipo
    ''' picks which date fechaDesde is compared against.
    ''' </summary>
    Function getComprobantes_Ventas_x_idCliente_DesdeFechaPorTipoFecha_DataSet(ByVal idCliente As Long, ByVal esNC As Boolean, ByVal fechaDesde As String, Optional ByVal esCtaCte As String = "", Optional ByVal strFechaTipo As String = "") As DataSet

        ' A fresh connection object per call replaces whatever the shared field held before.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()

        query = "SELECT "
        query = query & "cv.id_comprobante_venta AS ""ID"", "
        query = query & "cv.fec_comprobante_venta AS ""Fecha"", "
        query = query & "cv.fec_venc_comprobante_venta AS ""Vencimiento"", "
        ' The label joins the type description with the branch padded to 4 digits and the number
        ' padded to 8. Branch 3 and number 1234 give "<type> 0003-00001234". PostgreSQL's repeat
        ' returns an empty string for a negative count, so longer numbers are shown unpadded.
        query = query & "tcv.des_tipo_comprobante_venta "
        query = query & "|| ' ' || "
        query = query & "(((repeat('0', 4 - length(text(cv.nro_suc_comprobante_venta))) || cv.nro_suc_comprobante_venta) "
        query = query & "|| '-') || "
        query = query & "repeat('0', 8 - length(text(cv.nro_comprobante_venta)))) || cv.nro_comprobante_venta AS ""Comprobante"", "
        ' Importe is the sum of four parts, each passed through ABS on its own: net, I.V.A.,
        ' internal taxes and perceptions. A document stored with negative amounts therefore still
        ' shows a positive Importe.
        query = query & " ABS( "
        ' Net per item is qty*price plus item-percentage of that, then plus document-percentage of
        ' the result. Percentages are added, so a reduction needs a negative value. Qty 2, price
        ' 100, item -10, document -5: 200 - 20 = 180, then 180 - 9 = 171.
        query = query & " SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) "
        query = query & "+ "
        query = query & "((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query = query & "+ "
        query = query & "(cv.porc_desc_comprobante_venta * ((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query = query & "/ 100) )"
        query = query & ") "
        query = query & "+ "
        query = query & " ABS( "
        ' I.V.A. per item is its VAT percentage applied to the same discounted net. With 21 on the
        ' 171 above, 21*171/100 = 35.91.
        query = query & "SUM(icv.porc_iva_item_comprobante_venta * "
        query = query & "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query = query & "+ "
        query = query & "(cv.porc_desc_comprobante_venta * "
        query = query & "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query = query & "/ 100) ) "
        query = query & "/ 100) "
        query = query & ") "
        query = query & "+ "
        query = query & " ABS( "
        ' Internal taxes are quantity times the per-unit internal amount, with no discount
        ' applied.
        query = query & "(SUM(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta)) "
        query = query & ") "
        query = query & "+ "
        query = query & " ABS( "
        ' Perceptions come from a correlated subquery per document rather than from the item join,
        ' so they are not multiplied by the number of items. Coalesce turns "no perceptions" into
        ' 0.
        query = query & "Coalesce( "
        query = query & "(SELECT SUM(pcv.imp_percepcion) "
        query = query & "FROM percepciones_x_comprobantes_ventas AS pcv "
        query = query & "WHERE pcv.fk_id_comprobante_venta = cv.id_comprobante_venta) "
        query = query & ", 0 ) "
        query = query & ") "
        query = query & " AS ""Importe"", "
        ' Receipts applied to the document are summed per document, with 0 when there are none,
        ' and negated. A document with 500 received shows Recibo -500.
        query = query & "(Coalesce( "
        query = query & "(SELECT SUM(rcv.imp_recibo_en_comprobante_venta) "
        query = query & "FROM Recibos_en_Comprobantes_Ventas AS rcv "
        query = query & "WHERE rcv.fk_id_comprobante_venta = cv.id_comprobante_venta) "
        query = query & ",0) * -1) "
        query = query & "AS ""Recibo"", "
        query = query & "c.raz_soc_cliente AS ""Cliente"", "
        query = query & "cv.nro_remito_comprobante_venta AS ""Remito"", "
        query = query & "cv.obs_comprobante_venta AS ""Observaciones"" "
        ' Comma joins with WHERE conditions act as inner joins. Joining items yields one row per
        ' item, which the GROUP BY below folds back into one row per document, and a document with
        ' no items does not appear.
        query = query & "FROM Comprobantes_Ventas AS cv, "
        query = query & "Tipos_Comprobantes_Ventas AS tcv, "
        query = query & "Clientes AS c,"
        query = query & "Items_Comprobantes_Ventas AS icv "
        query = query & "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query = query & "AND cv.fk_id_cliente = c.id_cliente "
        query = query & "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query = query & "AND cv.estado_comprobante_venta = 'activo' "
        query = query & "AND cv.fk_id_cliente = " & CStr(idCliente) & " "
        ' CStr of a Boolean gives "True" or "False", lowercased to the literal 'true' or 'false'
        ' that PostgreSQL reads for the boolean column.
        query = query & "AND tcv.es_nc = '" & LCase(CStr(esNC)) & "' "
        query = query & "AND cv.genera_cta_cte = True "
        ' Que no haya sido agregada a algun recibo
        query = query & "AND cv.id_comprobante_venta NOT IN "
        query = query & "(SELECT ncvr.fk_id_comprobante_venta "
        query = query & "FROM Notas_Creditos_Ventas_en_recibos AS ncvr) "

        ' CBool(esCtaCte) is concatenated as True or False. Text that is neither boolean nor
        ' numeric makes CBool throw before the query runs.
        If esCtaCte <> "" Then
            ' Filtra por comprobantes de ctacte
            query = query & "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        If fechaDesde <> "" Then
            ' CDate parses with the current culture and throws on unparseable text. The date is
            ' then rewritten as yyyy-MM-dd with midnight so PostgreSQL receives an unambiguous
            ' timestamp.
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            ' The match is case-sensitive. Any value other than the two exact words, including an
            ' empty string, compares the issue date.
            Select Case strFechaTipo
                Case "CONTABILIZACION"
                    ' The comparison is strict. With fechaDesde 2 of a month, a document
                    ' timestamped exactly at midnight of that day is left out, while any later
                    ' time that day is kept.
                    query = query & "AND (cv.fec_contab_comprobante_venta > '" & fechaDesde & "') "
                Case "VENCIMIENTO"
                    query = query & "AND (cv.fec_venc_comprobante_venta > '" & fechaDesde & "') "
                Case Else
                    query = query & "AND (cv.fec_comprobante_venta > '" & fechaDesde & "') "
            End Select

        End If

        ' Every non-aggregated column of the SELECT is listed here, including the full label
        ' expression written out again. Editing the label above without mirroring it here makes
        ' PostgreSQL reject the query.
        query = query & "GROUP BY "
        query = query & "cv.id_comprobante_venta, "
        query = query & "cv.fec_venc_comprobante_venta, "
        query = query & "cv.fec_comprobante_venta, "
        query = query & "tcv.des_tipo_comprobante_venta "
        query = query & "|| ' ' || "
        query = query & "(((repeat('0', 4 - length(text(cv.nro_suc_comprobante_venta))) || cv.nro_suc_comprobante_venta) "
        query = query & "|| '-') || "
        query = query & "repeat('0', 8 - length(text(cv.nro_comprobante_venta)))) || cv.nro_comprobante_venta, "
        query = query & "c.raz_soc_cliente, "
        query = query & "cv.nro_remito_comprobante_venta, "
        query = query & "cv.obs_comprobante_venta "

        ' Rows come out by due date. Documents sharing a due date have no guaranteed relative
        ' order.
        query = query & "ORDER BY cv.fec_venc_comprobante_venta"


        ' The same open, run, close sequence ends every method here, with an empty string passed
        ' to openConection.
        conPostgreSQL.openConection("")
        Dim dataSetTemporal As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
        Return dataSetTemporal

    End Function

    ''' <summary>
    ''' Returns one row per client with at least one active document issued in the range, counting
    ''' those documents and listing the client's contact, zone, type, province and vendor. Both
    ''' dates are required; the optional filters apply only when not 0 or not empty.
    ''' </summary>
    Function getVentas_Agrupadas_Por_Clientes_DataSet(ByVal fechaDesde As String, _
                                                  ByVal fechaHasta As String, _
                                                  Optional ByVal Filtro As String = "", _
                                                  Optional ByVal idZona As Long = 0, _
                                                  Optional ByVal idUsuario As Long = 0, _
                                                  Optional ByVal idTipo As Long = 0, _
                                                  Optional ByVal strEsClienteActivo As String = "", _
                                                  Optional ByVal idListaPrecio As Long = 0, _
                                                  Optional ByVal incluirEnReparto As String = "") As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()

        query = "SELECT "
        query = query & "c.id_cliente AS ""ID"", "
        query = query & "c.raz_soc_cliente AS ""Cliente"", "
        ' The order value is left-padded with zeros to 5 characters, so "7" becomes "00007".
        ' Sorting it as text then matches numeric order for values up to 5 digits.
        query = query & "repeat('0', 5 - length(c.orden_cliente)) || c.orden_cliente AS ""Orden"", "
        ' No item table is joined here, so each document contributes one row and COUNT equals the
        ' number of documents.
        query = query & "COUNT(cv.id_comprobante_venta) AS ""Cant. Comprobantes"", "

        query = query & "c.calle_cliente || ' ' || c.nro_casa_cliente AS ""Domicilio"", "
        query = query & "c.doc_cliente AS ""Documento"", "
        query = query & "c.barrio_cliente AS ""Barrio"", "
        query = query & "c.tel_cliente AS ""Telefono"", "
        query = query & "c.cel_cliente AS ""Celular"", "
        query = query & "c.mail1_cliente AS ""Mail1"", "
        query = query & "c.mail2_cliente AS ""Mail2"", "
        query = query & "c.cp_cliente AS ""C.P."", "
        query = query & "c.loc_cliente AS ""Localidad"", "
        query = query & "prov.des_provincia AS ""Provincia"", "
        query = query & "c.nom_fan_cliente AS ""Nombre Fantasía"", "
        query = query & "c.cont_cliente AS ""Contacto"", "
        query = query & "cz.des_cliente_zona AS ""Zona"", "
        query = query & "ct.des_cliente_tipo AS ""Tipo"", "
        ' The vendor name comes from a correlated subquery and is NULL when no operario matches.
        ' The same subquery is repeated in the GROUP BY so the grouped query accepts it.
        query = query & "(Select o.des_operario FROM Operarios As o WHERE o.id_operario = c.fk_id_operario ) AS ""Vendedor"" "

        ' All joins are inner. A client whose zone, type, province or price list has no matching
        ' row is excluded. listas_precios contributes no column and only requires that match.
        query = query & "FROM Comprobantes_Ventas AS cv, "
        query = query & "clientes AS c, "
        query = query & "clientes_zonas AS cz, "
        query = query & "clientes_tipos AS ct, "
        query = query & "provincias AS prov, "
        query = query & "listas_precios AS lp "
        query = query & "WHERE c.fk_id_lista_precio = lp.id_lista_precio "
        query = query & "AND c.fk_id_cliente_zona = cz.id_cliente_zona "
        query = query & "AND c.fk_id_cliente_tipo = ct.id_cliente_tipo "
        query = query & "AND cv.fk_id_cliente = c.id_cliente "
        query = query & "AND c.fk_id_provincia = prov.id_provincia "
        query = query & "AND cv.estado_comprobante_venta = 'activo' "

        'FILTRO PARA LIMITAR LOS COMPROBANTES A INCLUIR EN EL REPARTO
        If incluirEnReparto <> "" Then
            Select Case incluirEnReparto
                Case "NO"
                    query = query & "AND cv.incluir_en_reparto = False "
                Case "SI"
                    query = query & "AND cv.incluir_en_reparto = True "
                Case "TODOS"

                Case ""

            End Select
        End If

        ' As with the other flags, text CBool cannot convert throws before any query is sent.
        If strEsClienteActivo <> "" Then
            query = query & "AND c.es_activo = " & CBool(strEsClienteActivo) & " "
        End If

        ' Each numeric filter below uses 0 to mean "no restriction", so an id of 0 can never be
        ' filtered on.
        If idZona <> 0 Then
            'Filtra por zona
            query = query & "AND c.fk_id_cliente_zona = " & CStr(idZona) & " "
        End If

        If idListaPrecio <> 0 Then
            'Filtra por lista de precios
            query = query & "AND c.fk_id_lista_precio = " & CStr(idListaPrecio) & " "
        End If

        If idTipo <> 0 Then
            'Filtra por tipo de cliente
            query = query & "AND c.fk_id_cliente_tipo = " & CStr(idTipo) & " "
        End If

        If idUsuario <> 0 Then
            'Filtra por vendedor
            query = query & "AND c.fk_id_operario = " & CStr(idUsuario) & " "
        End If

        If Filtro <> "" Then
            ' The name match is a case-insensitive "contains". Single quotes are doubled so one
            ' inside the text does not end the SQL literal, e.g. ab'c becomes %ab''c%. Any % or _
            ' typed by the user acts as a wildcard.
            Filtro = "%" & Replace(Filtro, "'", "''") & "%"
            query = query & "AND (c.raz_soc_cliente ILIKE '" & Filtro & "') "
        End If

        ' Both ends are expanded to whole days, 00:00:00 to 23:59:59, and BETWEEN includes both
        ' ends. Empty or unparseable dates make CDate throw.
        fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " " & "00:00:00"
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " " & "23:59:59"
        query = query & "AND (cv.fec_comprobante_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "

        ' The GROUP BY repeats each computed SELECT expression verbatim, so any change to a column
        ' above must be copied here too.
        query = query & "GROUP BY "
        query = query & "c.id_cliente, "
        query = query & "c.raz_soc_cliente, "
        query = query & "c.calle_cliente || ' ' || c.nro_casa_cliente, "
        query = query & "c.doc_cliente, "
        query = query & "c.barrio_cliente, "
        query = query & "c.tel_cliente, "
        query = query & "c.cel_cliente, "
        query = query & "c.mail1_cliente, "
        query = query & "c.mail2_cliente, "
        query = query & "c.cp_cliente, "
        query = query & "c.loc_cliente, "
        query = query & "prov.des_provincia, "
        query = query & "c.nom_fan_cliente, "
        query = query & "c.cont_cliente, "
        query = query & "(Select o.des_operario FROM Operarios As o WHERE o.id_operario = c.fk_id_operario ), "
        query = query & "cz.des_cliente_zona, "
        query = query & "ct.des_cliente_tipo, "
        query = query & "repeat('0', 5 - length(c.orden_cliente)) || c.orden_cliente "
        ' Sorting by the zero-padded text keeps clients in their numeric order.
        query = query & "ORDER BY "
        query = query & "repeat('0', 5 - length(c.orden_cliente)) || c.orden_cliente "

        conPostgreSQL.openConection("")
        Dim dataSetReporte As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
        Return dataSetReporte

    End Function


    ''' <summary>
    ''' Returns the summed net of every item whose document has its accounting date in the given
    ''' month and year. It can be limited by vendor, zone or the current-account flag of the
    ''' document type. No estado condition is added, unlike the I.V.A. totals.
    ''' </summary>
    Function traerNetoVendidoPorPorPeriodo(ByVal intMes As Integer, _
                                           ByVal intAnio As Integer, _
                                           Optional ByVal idVendedor As Long = 0, _
                                           Optional ByVal IDZona As Long = 0, _
                                           Optional ByVal esCtaCte As String = "") As Double

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()

        query = "SELECT "
        ' Same net formula as in the Importe column but without ABS. Signed amounts therefore add
        ' and cancel rather than all counting as positive.
        query = query & "SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query = query & "+ "
        query = query & "(cv.porc_desc_comprobante_venta * "
        query = query & "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query = query & "/ 100) ) "
        query = query & " As ""Neto"" "
        query = query & "FROM Comprobantes_Ventas AS cv, "
        query = query & "Tipos_Comprobantes_Ventas AS tcv, "
        query = query & "Clientes AS c, "
        query = query & "Items_Comprobantes_Ventas AS icv "
        query = query & "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query = query & "AND cv.fk_id_cliente = c.id_cliente "
        query = query & "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        ' date_part compares month and year of the accounting date, so intMes is expected as 1 to
        ' 12 and intAnio as the full year.
        query = query & "AND date_part('month', cv.fec_contab_comprobante_venta) = " & CStr(intMes) & " "
        query = query & "AND date_part('year', cv.fec_contab_comprobante_venta) = " & CStr(intAnio) & " "

        If idVendedor <> 0 Then
            query = query & "AND c.fk_id_operario = " & CStr(idVendedor) & " "
        End If

        If IDZona <> 0 Then
            query = query & "AND c.fk_id_cliente_zona = " & CStr(IDZona) & " "
        End If

        If esCtaCte <> "" Then
            ' Filtra por comprobantes de ctacte
            query = query & "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        conPostgreSQL.openConection("")
        ' consultas keeps the result on the connection object, where estaVacio and getCampo read
        ' it before the connection is closed.
        conPostgreSQL.consultas(query)
        Dim totalNetoEnviado As Double
        ' SUM without GROUP BY returns one row even when nothing matches, with a NULL value. That
        ' value goes through util.obtenerNumeroNoNulo before being returned.
        If Not conPostgreSQL.estaVacio Then
            totalNetoEnviado = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Neto"))
        Else
            totalNetoEnviado = 0
        End If

        conPostgreSQL.closeConection()

        Return totalNetoEnviado

    End Function

    ''' <summary>
    ''' Same net total as the month/year version, but filtered by issue date over a whole-day
    ''' inclusive range instead of accounting date. No estado condition is added here either.
    ''' </summary>
    Function traerNetoVendidoEntreFecha(ByVal fechaDesde As String, _
                                       ByVal fechaHasta As String, _
                                       Optional ByVal idVendedor As Long = 0, _
                                       Optional ByVal IDZona As Long = 0, _
                                       Optional ByVal esCtaCte As String = "") As Double

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()

        query = "SELECT "
        query = query & "SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query = query & "+ "
        query = query & "(cv.porc_desc_comprobante_venta * "
        query = query & "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query = query & "/ 100) ) "
        query = query & " As ""Neto"" "
        query = query & "FROM Comprobantes_Ventas AS cv, "
        query = query & "Tipos_Comprobantes_Ventas AS tcv, "
        query = query & "Clientes AS c, "
        query = query & "Items_Comprobantes_Ventas AS icv "
        query = query & "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query = query & "AND cv.fk_id_cliente = c.id_cliente "
        query = query & "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "

        If idVendedor <> 0 Then
            query = query & "AND c.fk_id_operario = " & CStr(idVendedor) & " "
        End If

        If IDZona <> 0 Then
            query = query & "AND c.fk_id_cliente_zona = " & CStr(IDZona) & " "
        End If

        If esCtaCte <> "" Then
            ' Filtra por comprobantes de ctacte
            query = query & "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        ' Dates are required here; CDate throws on empty or invalid text.
        fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " " & "00:00:00"
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " " & "23:59:59"
        query = query & "AND (cv.fec_comprobante_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "

        conPostgreSQL.openConection("")
        conPostgreSQL.consultas(query)
        Dim totalNetoEnviado As Double
        If Not conPostgreSQL.estaVacio Then
            totalNetoEnviado = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Neto"))
        Else
            totalNetoEnviado = 0
        End If

        conPostgreSQL.closeConection()

        Return totalNetoEnviado

    End Function

    ''' <summary>
    ''' Returns the summed cost, quantity times the stored item cost, for documents issued in the
    ''' range. Neither item nor document percentages are applied, so it is not directly comparable
    ''' line by line with the net.
    ''' </summary>
    Function traerCostoVendidoEntreFecha(ByVal fechaDesde As String, _
                                       ByVal fechaHasta As String, _
                                       Optional ByVal idVendedor As Long = 0, _
                                       Optional ByVal IDZona As Long = 0, _
                                       Optional ByVal esCtaCte As String = "") As Double

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()

        query = "SELECT "
        query = query & "SUM(icv.can_item_comprobante_venta * icv.costo_item_comprobante_venta) "
        ' The alias must match the name passed to getCampo below.
        query = query & " As ""Costo"" "
        query = query & "FROM Comprobantes_Ventas AS cv, "
        query = query & "Tipos_Comprobantes_Ventas AS tcv, "
        query = query & "Clientes AS c, "
        query = query & "Items_Comprobantes_Ventas AS icv "
        query = query & "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query = query & "AND cv.fk_id_cliente = c.id_cliente "
        query = query & "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "

        If idVendedor <> 0 Then
            query = query & "AND c.fk_id_operario = " & CStr(idVendedor) & " "
        End If

        If IDZona <> 0 Then
            query = query & "AND c.fk_id_cliente_zona = " & CStr(IDZona) & " "
        End If

        If esCtaCte <> "" Then
            ' Filtra por comprobantes de ctacte
            query = query & "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " " & "00:00:00"
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " " & "23:59:59"
        query = query & "AND (cv.fec_comprobante_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "

        conPostgreSQL.openConection("")
        conPostgreSQL.consultas(query)
        Dim totalCosto As Double
        If Not conPostgreSQL.estaVacio Then
            totalCosto = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Costo"))
        Else
            totalCosto = 0
        End If

        conPostgreSQL.closeConection()

        Return totalCosto

    End Function

    ''' <summary>
    ''' Returns the I.V.A. of active documents issued in the range, using the same per-item formula
    ''' as the Importe column. It optionally filters on the current-account flag but not on the
    ''' I.V.A. book flag.
    ''' </summary>
    Function traerTotalIVAEntreFecha(ByVal fechaDesde As String, _
                                       ByVal fechaHasta As String, _
                                       Optional ByVal esCtaCte As String = "") As Double

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()

        query = "SELECT "
        query = query & "SUM(icv.porc_iva_item_comprobante_venta * "
        query = query & "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query = query & "+ "
        query = query & "(cv.porc_desc_comprobante_venta * "
        query = query & "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query = query & "/ 100) ) "
        ' The alias contains dots, so it is double-quoted in SQL and must be read back with
        ' exactly "I.V.A.".
        query = query & "/ 100)  as ""I.V.A."" "
        query = query & "FROM Comprobantes_Ventas AS cv, "
        query = query & "Tipos_Comprobantes_Ventas AS tcv, "
        query = query & "Clientes AS c, "
        query = query & "Items_Comprobantes_Ventas AS icv "
        query = query & "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query = query & "AND cv.fk_id_cliente = c.id_cliente "
        query = query & "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query = query & "AND cv.estado_comprobante_venta = 'activo' "

        If esCtaCte <> "" Then
            ' Filtra por comprobantes de ctacte
            query = query & "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " " & "00:00:00"
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " " & "23:59:59"
        query = query & "AND (cv.fec_comprobante_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "

        conPostgreSQL.openConection("")
        conPostgreSQL.consultas(query)
        Dim totalIVA As Double
        If Not conPostgreSQL.estaVacio Then
            totalIVA = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("I.V.A."))
        Else
            totalIVA = 0
        End If

        conPostgreSQL.closeConection()

        Return totalIVA

    End Function

    ''' <summary>
    ''' Returns the I.V.A. of active documents whose accounting date falls in the month and year,
    ''' limited to document types flagged for the I.V.A. book.
    ''' </summary>
    Function traerTotalIVAPorPeriodo(ByVal intMes As Integer, _
                           ByVal intAnio As Integer) As Double

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        ' The connection is opened before the query text is built. Building the text does not use
        ' the connection, so either order works.
        conPostgreSQL.openConection("")

        query = "SELECT "
        query = query & "SUM(icv.porc_iva_item_comprobante_venta * "
        query = query & "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query = query & "+ "
        query = query & "(cv.porc_desc_comprobante_venta * "
        query = query & "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query = query & "/ 100) ) "
        query = query & "/ 100)  as ""I.V.A."" "
        query = query & "FROM Comprobantes_Ventas AS cv, "
        query = query & "Tipos_Comprobantes_Ventas AS tcv, "
        query = query & "Clientes AS c, "
        query = query & "Items_Comprobantes_Ventas AS icv "
        query = query & "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query = query & "AND cv.fk_id_cliente = c.id_cliente "
        query = query & "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query = query & "AND cv.estado_comprobante_venta = 'activo' "
        query = query & "AND tcv.se_incluye_en_libro_iva = True "
        query = query & "AND date_part('month', cv.fec_contab_comprobante_venta) = " & CStr(intMes) & " "
        query = query & "AND date_part('year', cv.fec_contab_comprobante_venta) = " & CStr(intAnio) & " "

        conPostgreSQL.consultas(query)
        Dim totalIVA As Double
        If Not conPostgreSQL.estaVacio Then
            totalIVA = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("I.V.A."))
        Else
            totalIVA = 0
        End If

        conPostgreSQL.closeConection()

        Return totalIVA

    End Function

    ''' <summary>
    ''' Returns the units sold to clients of one vendor in the month and year of the accounting
    ''' date, optionally within one zone.
    ''' </summary>
    Function traerCantidadUnidadesVendidoPorVendedorPorPeriodo(ByVal idVendedor As Long, _
                                                            ByVal intMes As Integer, _
                                                          ByVal intAnio As Integer, _
                                                          Optional ByVal IDZona As Long = 0) As Integer

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT "
        query = query & "SUM(icv.can_item_comprobante_venta) As ""Cantidad"" "
        query = query & "FROM Comprobantes_Ventas AS cv, "
        query = query & "Tipos_Comprobantes_Ventas AS tcv, "
        query = query & "Clientes AS c, "
        query = query & "Items_Comprobantes_Ventas AS icv "
        query = query & "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query = query & "AND cv.fk_id_cliente = c.id_cliente "
        query = query & "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        ' idVendedor is always applied here, unlike the other totals, so passing 0 matches only
        ' clients whose operario id is 0.
        query = query & "AND c.fk_id_operario = " & CStr(idVendedor) & " "
        query = query & "AND date_part('month', cv.fec_contab_comprobante_venta) = " & CStr(intMes) & " "
        query = query & "AND date_part('year', cv.fec_contab_comprobante_venta) = " & CStr(intAnio) & " "

        If IDZona <> 0 Then
            query = query & "AND c.fk_id_cliente_zona = " & CStr(IDZona) & " "
        End If

        conPostgreSQL.consultas(query)
        Dim totalCantidad As Integer
        If Not conPostgreSQL.estaVacio Then
            ' The result is converted implicitly to Integer. Fractional sums are rounded to even,
            ' so 2.5 becomes 2, and a sum beyond the Integer range throws.
            totalCantidad = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Cantidad"))
        Else
            totalCantidad = 0
        End If

        conPostgreSQL.closeConection()

        Return totalCantidad

    End Function

End Class
