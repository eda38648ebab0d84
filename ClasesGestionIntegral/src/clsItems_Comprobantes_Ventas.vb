' Builds PostgreSQL SELECT text over sales invoice items and their invoices, clients, products and
' concepts. It runs that text through clsConectarPostgreSQL and returns either a DataSet for grids
' and reports or a single number. Each query method puts a new clsConectarPostgreSQL in
' conPostgreSQL, opens it, builds the statement in the query field, runs consultas or
' consultas_DataSet, takes the result and closes. Most optional filters become extra AND clauses
' only when an argument differs from its neutral value of 0, -1 or an empty string. The short
' accessors near the end read whatever result the last query left in conPostgreSQL.
Imports ClasesConexionGestionIntegral

Public Class clsItems_Comprobantes_Ventas

    ''' <summary>
    ''' Holds the SQL being built. Each query method starts with query = ..., which drops any text
    ''' left by an earlier call, and then appends clauses with &amp;= or +=. Both operators
    ''' concatenate here, so the order of the lines in the code is the order of the clauses in the
    ''' statement. A misplaced line therefore produces SQL with clauses out of order, such as an AND
    ''' after ORDER BY.
    ''' </summary>
    Private query As String
    ''' <summary>
    ''' Helper shared by the query methods. esNumero guards the invoice-number filters, and
    ''' obtenerNumeroNoNulo wraps the scalar results read from consultas before they are returned.
    ''' </summary>
    Private util As New clsUtilidades


    ''' <summary>
    ''' Returns the highest id_item_comprobante_venta in the whole table, as text and with no filter
    ''' by invoice. On an empty table MAX still returns one row, and its value is NULL, so the
    ''' returned text is whatever getCampo gives for a null field.
    ''' </summary>
    Function MaximoValor() As String

        ' conPostgreSQL is reassigned on every call. A later query therefore replaces both the
        ' object and the result that an earlier call left for the accessor methods at the end of
        ' the class.
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        '//1) Cargo el maximo valor:
        query = "SELECT " +
                "MAX(id_item_comprobante_venta) " +
                "AS id_item_comprobante_venta " +
                "FROM Items_Comprobantes_Ventas"

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        ' The field is read after closeConection. This works only if consultas keeps the fetched
        ' row on the conPostgreSQL object once the connection is closed, and the accessor methods
        ' below depend on the same behaviour.
        Return conPostgreSQL.getCampo("id_item_comprobante_venta")

    End Function

    ''' <summary>
    ''' Lists the items of one invoice, with the ids used for tax, account and activity lookups and
    ''' the matching readable descriptions. The tables in the FROM list are joined in the WHERE
    ''' clause, which acts as an inner join. An item appears only if its imputation account, DGR
    ''' activity, IVA activity, alícuota and plan-de-cuenta rows all exist. alicuotas_iva adds that
    ''' requirement only, since none of its columns are selected.
    ''' </summary>
    Function getItems_Comprobantes_Ventas_DataSet(ByVal idComprobanteVenta As Long,
                                                  Optional boolTraerSoloPrimero As Boolean = False) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT icv.id_item_comprobante_venta AS ""ID"", "
        query &= "icv.can_item_comprobante_venta AS ""Cantidad"", "
        query &= "icv.porc_iva_item_comprobante_venta AS ""IVA"", "
        query &= "icv.imp_neto_item_comprobante_venta AS ""Neto"", "
        query &= "icv.imp_int_item_comprobante_venta AS ""ImpInt"", "
        query &= "icv.fk_id_tributo AS ""IDTributo"", "
        query &= "icv.porc_desc_item_comprobante_venta AS ""DescRec"", "
        query &= "icv.fk_id_actividad_liquidacion_dgr AS ""IDActividadDGR"", "
        query &= "icv.fk_id_actividad_liquidacion_iva AS ""IDActividadIVA"", "
        query &= "icv.fk_id_cuenta_imputacion_item_venta AS ""IDCuenta"", "
        query &= "icv.fk_id_alicuota_iva AS ""IDAlicuota"", "
        query &= "icv.fk_id_plan_de_cuenta AS ""IDPlanCuenta"", "
        query &= "pc.des_plan_de_cuenta AS ""Cuenta Contable"", "
        query &= "aldgr.cod_actividad_liquidacion_dgr AS ""Código Actividad DGR"", "
        query &= "aldgr.des_actividad_liquidacion_dgr AS ""Actividad DGR"", "
        query &= "aliva.cod_actividad_liquidacion_iva AS ""Código Actividad IVA"", "
        query &= "aliva.des_actividad_liquidacion_iva AS ""Actividad IVA"", "
        query &= "ciiv.des_cuenta_imputacion_item_venta AS ""Cuenta"", "
        query &= "icv.resaltar_item AS ""Resaltar"" "
        query &= "FROM Items_Comprobantes_Ventas AS icv, "
        query &= "Cuentas_Imputacion_Items_Ventas AS ciiv, "
        query &= "alicuotas_iva AS ai, "
        query &= "planes_de_cuentas AS pc, "
        query &= "Actividades_Liquidacion_DGR AS aldgr, "
        query &= "Actividades_liquidacion_IVA AS aliva "
        query &= "WHERE icv.fk_id_cuenta_imputacion_item_venta = ciiv.id_cuenta_imputacion_item_venta "
        query &= "AND icv.fk_id_actividad_liquidacion_dgr = aldgr.id_actividad_liquidacion_dgr "
        query &= "AND icv.fk_id_actividad_liquidacion_iva = aliva.id_actividad_liquidacion_iva "
        query &= "AND icv.fk_id_alicuota_iva = ai.id_alicuota_iva "
        query &= "AND icv.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
        ' idComprobanteVenta is a Long, so concatenating it writes digits only. An invoice with no
        ' items, or whose items fail one of the joins above, gives an empty table, not an error.
        ' When boolTraerSoloPrimero is False no ORDER BY is added, so the row order is whatever
        ' PostgreSQL returns.
        query &= "AND icv.fk_id_comprobante_venta = " & idComprobanteVenta & " "

        If boolTraerSoloPrimero = True Then '//Solo si lo pide, trae el primer items insertado
            ' Sorting by id in ascending order before LIMIT 1 keeps the item with the lowest id.
            ' Without the ORDER BY, LIMIT 1 would return whichever matching row PostgreSQL
            ' produced first.
            query &= "ORDER BY icv.id_item_comprobante_venta ASC "
            query &= "LIMIT 1 "
        End If

        ' Assigning to the function name sets the return value without leaving the function.
        ' closeConection therefore still runs after the DataSet has been taken.
        getItems_Comprobantes_Ventas_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Returns one row per item of an invoice, with the quantity as an absolute value and the
    ''' concept or product description found through the link tables. Each description is a scalar
    ''' subquery that gives NULL when the item has no link of that kind. PostgreSQL raises an error
    ''' if an item links to more than one concept or to more than one product. abs turns a quantity
    ''' of -2 into 2, so the sign of the stored quantity is not visible in this result.
    ''' </summary>
    Function getDetalle_Items_Comprobantes_Ventas_DataSet(ByVal idComprobanteVenta As Long) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT icv.id_item_comprobante_venta AS ""ID"", "
        query &= "abs(icv.can_item_comprobante_venta) AS ""Cantidad"", "
        query &= "(SELECT con.des_concepto_venta "
        query &= "FROM conceptos_x_items_comprobantes_ventas cicv, "
        query &= "conceptos_ventas con "
        query &= "WHERE icv.id_item_comprobante_venta = cicv.fk_id_item_comprobante_venta AND cicv.fk_id_concepto_venta = con.id_concepto_venta) AS ""Concepto"", "
        query &= "(SELECT p.des_producto "
        query &= "FROM productos_x_items_comprobantes_ventas picv, "
        query &= "productos p "
        query &= "WHERE icv.id_item_comprobante_venta = picv.fk_id_item_comprobante_venta AND picv.fk_id_producto = p.id_producto) AS ""Producto"" "
        query &= "FROM Items_Comprobantes_Ventas AS icv "
        query &= "WHERE icv.fk_id_comprobante_venta = " & idComprobanteVenta & " "

        getDetalle_Items_Comprobantes_Ventas_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Lists concept items across invoices, with the formatted invoice number, client, per-unit
    ''' net, IVA and line total, filtered by the optional arguments and sorted by invoice date. An
    ''' item appears only when it has a row in conceptos_x_items_comprobantes_ventas, because that
    ''' link table is joined as an inner join. Items linked only to products therefore never show up
    ''' here. The product version of this report is
    ''' getItems_En_Comprobantes_Ventas_Productos_DataSet.
    ''' </summary>
    Function getItems_En_Comprobantes_Ventas_Conceptos_DataSet(esCtaCte As String,
                                                   Optional fechaDesde As String = "",
                                                   Optional fechaHasta As String = "",
                                                   Optional strTiposFechas As String = "",
                                                   Optional FiltroNroComprobanteVenta As String = "",
                                                   Optional FiltroCliente As String = "",
                                                   Optional idTipoComprobante As Long = 0,
                                                   Optional strComprobanteSINO As String = "",
                                                   Optional FiltroConcepto As String = "",
                                                   Optional dblAlicuotaIVA As Double = -1,
                                                   Optional nroSuc As Long = 0,
                                                   Optional IDVendedor As Long = 0) As DataSet


        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        '//1) Cargo el SELECT:
        query = "SELECT "
        query &= "cv.id_comprobante_venta AS ""ID"", "
        query &= "icv.id_item_comprobante_venta AS ""IDItem"", "
        query &= "cv.fec_comprobante_venta AS ""Fecha"", "
        query &= "tcv.des_tipo_comprobante_venta "
        query &= "|| ' ' || "
        ' Pads the branch number to four digits and the invoice number to eight, then puts the
        ' type description and a space in front. Branch 3 with number 125 becomes "0003-00000125".
        ' repeat with a count of zero or less returns an empty string, so a number already longer
        ' than its width is printed without padding.
        query &= "(((repeat('0', 4 - length(text(cv.nro_suc_comprobante_venta))) || cv.nro_suc_comprobante_venta) "
        query &= "|| '-') || "
        query &= "repeat('0', 8 - length(text(cv.nro_comprobante_venta)))) || cv.nro_comprobante_venta AS ""Comprobante"", "
        query &= "c.raz_soc_cliente AS ""Cliente"", "
        query &= "icv.can_item_comprobante_venta AS ""Cantidad"", "
        query &= "con.des_concepto_venta AS ""Concepto"", "
        ' Neto is a per-unit value built in two steps. First base = net + item% × net / 100, then
        ' Neto = base + invoice% × base / 100. The percentages are added, so negative values lower
        ' the amount. Example: net 100, item -10 and invoice -5 give base = 100 - 10 = 90 and Neto
        ' = 90 + (-5 × 90 / 100) = 85.5.
        query &= " ((icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.imp_neto_item_comprobante_venta)) / 100) "
        query &= "+ "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100)) "
        query &= "As ""Neto"","
        query &= "icv.porc_iva_item_comprobante_venta AS ""% IVA"", "
        ' I.V.A. applies the item's IVA percentage to the same per-unit Neto. With 21 and the 85.5
        ' above, 21 × 85.5 / 100 = 17.955. This value is per unit and is not multiplied by
        ' Cantidad.
        query &= "(icv.porc_iva_item_comprobante_venta * "
        query &= " (((icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.imp_neto_item_comprobante_venta)) / 100) "
        query &= "+ "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100))) "
        query &= "/ 100)  as ""I.V.A."", "
        ' Total Neto multiplies Cantidad by the per-unit Neto only, without IVA. For example, 3
        ' units at 85.5 give 256.5.
        query &= "icv.can_item_comprobante_venta * "
        query &= "( ((icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.imp_neto_item_comprobante_venta)) / 100) "
        query &= "+ "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100))) "
        query &= " AS ""Total Neto"", "
        query &= "o.des_operario AS ""Usuario"" "
        ' Operarios supplies the Usuario column through cv.fk_id_operario. Condiciones_Venta has
        ' no selected column, so its join only drops invoices whose condition row is missing.
        query &= "FROM Comprobantes_Ventas AS cv, "
        query &= "Operarios AS o, "
        query &= "conceptos_x_items_comprobantes_ventas AS cxicv, "
        query &= "conceptos_ventas AS con, "
        query &= "Tipos_Comprobantes_Ventas AS tcv, "
        query &= "Clientes AS c,"
        query &= "Condiciones_Venta AS cov, "
        query &= "Items_Comprobantes_Ventas AS icv "

        '//2) Uno las demas tablas a mi tabla principal (Comprobantes_Ventas):
        query &= "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query &= "AND cv.fk_id_operario = o.id_operario "
        query &= "AND cv.fk_id_cliente = c.id_cliente "
        query &= "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query &= "AND cv.fk_id_condicion_venta = cov.id_condicion_venta "
        query &= "AND cxicv.fk_id_item_comprobante_venta = icv.id_item_comprobante_venta "
        query &= "AND cxicv.fk_id_concepto_venta = con.id_concepto_venta "

        ' Filters on the vendedor stored on the invoice, not on the operator assigned to the
        ' client.
        If Not IDVendedor = 0 Then
            query &= "AND cv.fk_id_vendedor = " & IDVendedor & " "
        End If

        If Not dblAlicuotaIVA = -1 Then
            ' -1 is the "no filter" value so that 0 can still select items with a zero IVA
            ' percentage. InvariantCulture writes the number with a dot: 10.5 becomes "10.5", even
            ' on a machine whose culture would write "10,5", which SQL would read as two values.
            query &= "AND icv.porc_iva_item_comprobante_venta = " & dblAlicuotaIVA.ToString(System.Globalization.CultureInfo.InvariantCulture) & " "
        End If

        '//3.1) Filtro CheckBox: esCtaCte
        If esCtaCte <> "" Then
            ' CBool turns the text into a Boolean, and concatenation then writes True or False,
            ' which PostgreSQL accepts as a boolean literal. Text that CBool cannot convert, such
            ' as "yes", throws InvalidCastException before any SQL is sent.
            query &= "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        '//3.2) Filtro ComboBox: Tipo Comprobante
        If Not idTipoComprobante = 0 Then
            ' strComprobanteSINO decides between keeping and excluding the chosen type. "SI" keeps
            ' only idTipoComprobante and "NO" keeps every other type. Any other value, including
            ' the default "", adds no type filter even when idTipoComprobante is set.
            Select Case strComprobanteSINO
                Case "SI"
                    query &= "AND cv.fk_id_tipo_comprobante_venta = " & idTipoComprobante & " "
                Case "NO"
                    query &= "AND cv.fk_id_tipo_comprobante_venta <> " & idTipoComprobante & " "
            End Select
        End If

        '//3.3) Filtro TextBox: Concepto
        If Not FiltroConcepto = "" Then
            ' Single quotes are doubled so the text stays inside one SQL literal, and the % at
            ' both ends makes ILIKE a case-insensitive "contains" match. For example, a'b becomes
            ' '%a''b%'. A % or _ typed by the user still works as a wildcard.
            FiltroConcepto = "%" & Replace(FiltroConcepto, "'", "''") & "%"
            query += "AND (con.des_concepto_venta ILIKE '" & FiltroConcepto & "') "
        End If

        '//3.3) Filtro TextBox: Cliente
        If Not FiltroCliente = "" Then
            FiltroCliente = "%" & Replace(FiltroCliente, "'", "''") & "%"
            ' The two ILIKE tests are wrapped in one set of parentheses. The OR then applies only
            ' between business name and trade name, and the rest of the AND chain still holds.
            query += "AND ((c.raz_soc_cliente ILIKE '" & FiltroCliente & "') "
            query += "OR (c.nom_fan_cliente ILIKE '" & FiltroCliente & "')) "
        End If
        '//3.4) Filtro TextBox: Comprobante
        If Not FiltroNroComprobanteVenta = "" Then
            ' The invoice-number condition is added only when esNumero accepts the text. Otherwise
            ' the filter is dropped, and the query returns every invoice the other filters allow
            ' instead of none.
            If util.esNumero(FiltroNroComprobanteVenta) Then
                query += "AND (cv.nro_comprobante_venta = " & FiltroNroComprobanteVenta & ") "
            End If
        End If

        If Not nroSuc = 0 Then
            query &= "AND cv.nro_suc_comprobante_venta = " & nroSuc & " "
        End If

        '//3.4) Filtro DateTimePicker: Desde - Hasta:
        If Not fechaDesde = "" And Not fechaHasta = "" Then
            ' Both dates must be given; with only one, no date filter is added. CDate parses with
            ' the current culture and Format rewrites the date as yyyy-MM-dd. The 00:00:00 and
            ' 23:59:59 bounds make BETWEEN cover whole days, so a range ending on day D includes a
            ' sale at 18:40 on D.
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") + " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") + " 23:59:59"
            query += "AND (cv.fec_comprobante_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "

        End If


        query += "ORDER BY cv.fec_comprobante_venta"

        getItems_En_Comprobantes_Ventas_Conceptos_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Product version of the concepts report. It has the same per-unit Neto, I.V.A. and Total Neto
    ''' columns, plus product code and description, rubro, marca and the invoice's depósito. It also
    ''' takes rubro, marca and product-text filters. An item appears only if it has a row in
    ''' Productos_x_Items_Comprobantes_Ventas, its product has existing marca and rubro rows, and
    ''' its invoice has an existing depósito row.
    ''' </summary>
    Function getItems_En_Comprobantes_Ventas_Productos_DataSet(esCtaCte As String,
                                                   Optional fechaDesde As String = "",
                                                   Optional fechaHasta As String = "",
                                                   Optional strTiposFechas As String = "",
                                                   Optional FiltroNroComprobanteVenta As String = "",
                                                   Optional FiltroCliente As String = "",
                                                   Optional idTipoComprobante As Long = 0,
                                                   Optional strComprobanteSINO As String = "",
                                                   Optional idRubro As Long = 0,
                                                   Optional idMarca As Long = 0,
                                                   Optional FiltroProducto As String = "",
                                                   Optional dblAlicuotaIVA As Double = -1,
                                                   Optional nroSuc As Long = 0,
                                                   Optional IDVendedor As Long = 0) As DataSet


        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        '//1) Cargo el SELECT:
        query = "SELECT "
        query &= "cv.id_comprobante_venta AS ""ID"", "
        query &= "icv.id_item_comprobante_venta AS ""IDItem"", "
        query &= "cv.fec_comprobante_venta AS ""Fecha"", "
        query &= "tcv.des_tipo_comprobante_venta "
        query &= "|| ' ' || "
        query &= "(((repeat('0', 4 - length(text(cv.nro_suc_comprobante_venta))) || cv.nro_suc_comprobante_venta) "
        query &= "|| '-') || "
        query &= "repeat('0', 8 - length(text(cv.nro_comprobante_venta)))) || cv.nro_comprobante_venta AS ""Comprobante"", "
        query &= "c.raz_soc_cliente AS ""Cliente"", "
        query &= "icv.can_item_comprobante_venta AS ""Cantidad"", "
        ' Producto joins the code and the description with a space between them. With ||, a NULL
        ' code or a NULL description makes the whole value NULL.
        query &= "p.cod_producto "
        query &= "|| ' ' || "
        query &= "p.des_producto AS ""Producto"", "
        query &= " ((icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.imp_neto_item_comprobante_venta)) / 100) "
        query &= "+ "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100)) "
        query &= "As ""Neto"","
        query &= "icv.porc_iva_item_comprobante_venta AS ""% IVA"", "
        query &= "(icv.porc_iva_item_comprobante_venta * "
        query &= " (((icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.imp_neto_item_comprobante_venta)) / 100) "
        query &= "+ "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100))) "
        query &= "/ 100)  as ""I.V.A."", "
        query &= "icv.can_item_comprobante_venta * "
        query &= "( ((icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.imp_neto_item_comprobante_venta)) / 100) "
        query &= "+ "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100))) "
        query &= " AS ""Total Neto"", "
        query &= "pr.des_producto_rubro AS ""Rubro"", "
        query &= "pm.des_producto_marca AS ""Marca"", "
        query &= "pd.des_producto_deposito AS ""Depósito"", "
        query &= "o.des_operario AS ""Usuario"" "
        query &= "FROM Comprobantes_Ventas AS cv, "
        query &= "Operarios AS o, "
        query &= "Productos_x_Items_Comprobantes_Ventas AS pxicv, "
        query &= "Productos AS p, "
        query &= "Productos_Depositos AS pd, "
        query &= "Productos_Rubros AS pr, "
        query &= "Productos_Marcas AS pm, "
        query &= "Tipos_Comprobantes_Ventas AS tcv, "
        query &= "Clientes AS c,"
        query &= "Condiciones_Venta AS cov, "
        query &= "Items_Comprobantes_Ventas AS icv "

        '//2) Uno las demas tablas a mi tabla principal (Comprobantes_Ventas):
        query &= "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query &= "AND cv.fk_id_operario = o.id_operario "
        query &= "AND cv.fk_id_cliente = c.id_cliente "
        ' The depósito comes from the invoice (cv.fk_id_producto_deposito), not from the product.
        ' That same invoice column is what the idDeposito filters in other methods compare.
        query &= "AND cv.fk_id_producto_deposito = pd.id_producto_deposito "
        query &= "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query &= "AND cv.fk_id_condicion_venta = cov.id_condicion_venta "
        query &= "AND pxicv.fk_id_item_comprobante_venta = icv.id_item_comprobante_venta "
        query &= "AND pxicv.fk_id_producto = p.id_producto "
        query &= "AND p.fk_id_producto_marca = pm.id_producto_marca "
        query &= "AND p.fk_id_producto_rubro = pr.id_producto_rubro "

        If Not dblAlicuotaIVA = -1 Then
            query &= "AND icv.porc_iva_item_comprobante_venta = " & dblAlicuotaIVA.ToString(System.Globalization.CultureInfo.InvariantCulture) & " "
        End If

        '//3.1) Filtro TextBox: Nro. Sucursal
        If Not nroSuc = 0 Then
            query &= "AND cv.nro_suc_comprobante_venta = " & nroSuc & " "
        End If

        '//3.1) Filtro CheckBox: esCtaCte
        If esCtaCte <> "" Then
            query &= "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        '//3.2) Filtro ComboBox: Rubro
        If Not idRubro = 0 Then
            query &= "AND p.fk_id_producto_rubro = " & idRubro & " "
        End If

        '//3.3) Filtro Combombox: Marca 
        If Not idMarca = 0 Then
            query &= "AND p.fk_id_producto_marca = " & idMarca & " "
        End If

        If Not IDVendedor = 0 Then
            query &= "AND cv.fk_id_vendedor = " & IDVendedor & " "
        End If

        '//3.4) Filtro ComboBox: Tipo Comprobante
        If Not idTipoComprobante = 0 Then
            Select Case strComprobanteSINO
                Case "SI"
                    query &= "AND cv.fk_id_tipo_comprobante_venta = " & idTipoComprobante & " "
                Case "NO"
                    query &= "AND cv.fk_id_tipo_comprobante_venta <> " & idTipoComprobante & " "
            End Select
        End If

        '//3.5) Filtro TextBox: Producto
        If Not FiltroProducto = "" Then
            ' The same contains pattern is applied to both description and code. Typing 12 matches
            ' code 0120 as well as any description containing 12.
            FiltroProducto = "%" & Replace(FiltroProducto, "'", "''") & "%"
            query += "AND ((p.des_producto ILIKE '" & FiltroProducto & "') "
            query += "OR (p.cod_producto ILIKE '" & FiltroProducto & "')) "
        End If

        '//3.6) Filtro TextBox: Cliente
        If Not FiltroCliente = "" Then
            FiltroCliente = "%" & Replace(FiltroCliente, "'", "''") & "%"
            query += "AND ((c.raz_soc_cliente ILIKE '" & FiltroCliente & "') "
            query += "OR (c.nom_fan_cliente ILIKE '" & FiltroCliente & "')) "
        End If
        '//3.7) Filtro TextBox: Comprobante
        If Not FiltroNroComprobanteVenta = "" Then
            If util.esNumero(FiltroNroComprobanteVenta) Then
                query += "AND (cv.nro_comprobante_venta = " & FiltroNroComprobanteVenta & ") "
            End If
        End If

        '//3.8) Filtro DateTimePicker: Desde - Hasta:
        If Not fechaDesde = "" And Not fechaHasta = "" Then
            ' fechaDesde and fechaHasta are ByVal by default, so rewriting them here changes only
            ' local copies, never the caller's variables.
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") + " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") + " 23:59:59"
            query += "AND (cv.fec_comprobante_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "

        End If


        ' Sorting only by date leaves the items of one invoice, which share that date, in no
        ' guaranteed order among themselves.
        query += "ORDER BY cv.fec_comprobante_venta"

        getItems_En_Comprobantes_Ventas_Productos_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function



    ''' <summary>
    ''' Counts the items of one invoice. COUNT without GROUP BY returns exactly one row, holding 0
    ''' when the invoice has no items. The Else branch covers the case where consultas reports an
    ''' empty result.
    ''' </summary>
    Function traerTotalItemsPorComprobante(idCV As Long) As Integer

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT COUNT(icv.id_item_comprobante_venta) AS ""Cantidad"" "
        query &= "FROM Items_Comprobantes_Ventas AS icv "
        query &= "WHERE icv.fk_id_comprobante_venta = " & idCV & " "

        conPostgreSQL.consultas(query)

        If Not conPostgreSQL.estaVacio Then
            traerTotalItemsPorComprobante = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Cantidad"))
        Else
            traerTotalItemsPorComprobante = 0
        End If

        conPostgreSQL.closeConection()

    End Function


    ''' <summary>
    ''' Gross-margin rows for product items of active invoices. Each row has the per-unit Neto and
    ''' I.V.A. of the product report, the recorded standard cost, and rubro, marca, depósito,
    ''' vendedor and zona. Unitario, Ultima Compra, % Utilidad, Utilidad and Utilidad Total are the
    ''' constant 0.0 in every row, so the DataSet has these numeric columns although the query
    ''' computes no value for them.
    ''' </summary>
    Function getItems_Comprobantes_Ventas_Utilidad_Bruta_DataSet(ByVal esCtaCte As String,
                                                             Optional ByVal fechaDesde As String = "",
                                                             Optional ByVal fechaHasta As String = "",
                                                             Optional ByVal FiltroNroComprobanteVenta As String = "",
                                                             Optional ByVal FiltroCliente As String = "",
                                                             Optional ByVal idTipoComprobante As Long = 0,
                                                             Optional ByVal strComprobanteSINO As String = "",
                                                             Optional ByVal nroSuc As Long = 0,
                                                             Optional ByVal idZona As Long = 0,
                                                             Optional ByVal idDeposito As Long = 0,
                                                             Optional ByVal idRubro As Long = 0,
                                                             Optional ByVal idMarca As Long = 0,
                                                             Optional ByVal FiltroProducto As String = "",
                                                             Optional ByVal idTipoCliente As Long = 0,
                                                             Optional ByVal idVendedor As Long = 0,
                                                             Optional ByVal idUsuario As Long = 0) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        '//1) Cargo el SELECT:
        query = "SELECT "
        query &= "cv.id_comprobante_venta AS ""ID"", "
        query &= "icv.id_item_comprobante_venta AS ""IDItem"", "
        query &= "p.id_producto AS ""IDProducto"", "
        query &= "p.porc_iva_producto AS ""IVA Producto"", "
        query &= "tcv.es_ctacte AS ""EsCTACTE"", "
        query &= "cv.fec_comprobante_venta  AS ""Fecha"", " 'Hora
        ' Fecha keeps the time of day. FechaSinHora is text from to_char in day/month/year order,
        ' so day 5 of month 3 becomes "05/03/" followed by the four-digit year.
        query &= "to_char(cv.fec_comprobante_venta,'dd/MM/yyyy')  AS ""FechaSinHora"", "
        query &= "tcv.des_tipo_comprobante_venta "
        query &= "|| ' ' || "
        query &= "(((repeat('0', 4 - length(text(cv.nro_suc_comprobante_venta))) || cv.nro_suc_comprobante_venta) "
        query &= "|| '-') || "
        query &= "repeat('0', 8 - length(text(cv.nro_comprobante_venta)))) || cv.nro_comprobante_venta AS ""Comprobante"", "
        query &= "c.raz_soc_cliente AS ""Cliente"", "
        query &= "p.cod_producto || ' ' || p.des_producto AS ""Producto"", "
        query &= "icv.can_item_comprobante_venta AS ""Cantidad"", "
        query &= "0.0 AS ""Unitario"" , "
        query &= " ((icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.imp_neto_item_comprobante_venta)) / 100) "
        query &= "+ "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100)) "
        query &= "As ""Neto"","
        query &= "(icv.porc_iva_item_comprobante_venta * "
        query &= " (((icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.imp_neto_item_comprobante_venta)) / 100) "
        query &= "+ "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100))) "
        query &= "/ 100)  as ""I.V.A."", "
        ' Costo Estándar is per unit: the item cost times its currency factor, not multiplied by
        ' Cantidad. A cost of 40 with a factor of 1.5 shows 60 here. traerImporteCostoEstandar
        ' multiplies by the quantity as well and returns 180 for 3 units.
        query &= "icv.costo_item_comprobante_venta * icv.imp_moneda_costo_item_comprobante_venta AS ""Costo Estándar"" , "
        query &= "0.0 AS ""Ultima Compra"" , "
        query &= "0.0 AS ""% Utilidad"" , "
        query &= "0.0 AS ""Utilidad"" , "
        query &= "0.0 AS ""Utilidad Total"" , "
        query &= "pr.des_producto_rubro AS ""Rubro"", "
        query &= "pm.des_producto_marca AS ""Marca"", "
        query &= "pd.des_producto_deposito AS ""Depósito"", "
        ' The Vendedor column is the operator assigned to the client (c.fk_id_operario). The
        ' idVendedor filter further down compares the invoice's cv.fk_id_vendedor, so a row can
        ' show an operator other than the one it was filtered by.
        query &= "(SELECT o.des_operario FROM Operarios AS o WHERE c.fk_id_operario = o.id_operario) AS ""Vendedor"", "
        query &= "cz.des_cliente_zona AS ""Zona"" "
        query &= "FROM Comprobantes_Ventas AS cv, "
        query &= "Productos_x_Items_Comprobantes_Ventas AS pxicv, "
        query &= "Productos AS p, "
        query &= "Productos_Depositos AS pd, "
        query &= "Productos_Rubros AS pr, "
        query &= "Productos_Marcas AS pm, "
        query &= "Tipos_Comprobantes_Ventas AS tcv, "
        query &= "Clientes AS c,"
        query &= "Clientes_Zonas AS cz,"
        query &= "Condiciones_Venta AS cov, "
        query &= "Items_Comprobantes_Ventas AS icv "

        '//2) Uno las demas tablas a mi tabla principal (Comprobantes_Ventas):
        query &= "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query &= "AND cv.fk_id_cliente = c.id_cliente "
        query &= "AND cv.fk_id_producto_deposito = pd.id_producto_deposito "
        query &= "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query &= "AND cv.fk_id_condicion_venta = cov.id_condicion_venta "
        query &= "AND pxicv.fk_id_item_comprobante_venta = icv.id_item_comprobante_venta "
        query &= "AND pxicv.fk_id_producto = p.id_producto "
        query &= "AND p.fk_id_producto_marca = pm.id_producto_marca "
        query &= "AND p.fk_id_producto_rubro = pr.id_producto_rubro "
        ' Clients must have an existing zone row to appear, and only invoices in state 'activo'
        ' are included.
        query &= "AND c.fk_id_cliente_zona = cz.id_cliente_zona "
        query &= "AND cv.estado_comprobante_venta = 'activo' "

        ' idUsuario matches the operator stored on the invoice (cv.fk_id_operario). idVendedor,
        ' just below, matches the invoice's vendedor column, which is a separate column.
        If Not idUsuario = 0 Then '//Usuario
            query &= "AND cv.fk_id_operario = " & idUsuario & " "
        End If

        If Not idVendedor = 0 Then  '//Vendedor
            query &= "AND cv.fk_id_vendedor = " & idVendedor & " "
        End If

        '//3.1) Filtro CheckBox: esCtaCte
        If esCtaCte <> "" Then
            query &= "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        '//3.2) Filtro ComboBox: Zona
        If Not idZona = 0 Then
            query &= "AND c.fk_id_cliente_zona = " & idZona & " "
        End If

        '//3.2) Filtro ComboBox: Tipo Cliente
        If Not idTipoCliente = 0 Then
            query &= "AND c.fk_id_cliente_tipo = " & idTipoCliente & " "
        End If

        '//3.2) Filtro ComboBox: Deposito
        If Not idDeposito = 0 Then
            query &= "AND cv.fk_id_producto_deposito = " & idDeposito & " "
        End If

        '//3.2) Filtro ComboBox: Rubro
        If Not idRubro = 0 Then
            query &= "AND p.fk_id_producto_rubro = " & idRubro & " "
        End If

        '//3.3) Filtro Combombox: Marca 
        If Not idMarca = 0 Then
            query &= "AND p.fk_id_producto_marca = " & idMarca & " "
        End If

        '//3.4) Filtro ComboBox: Tipo Comprobante
        If Not idTipoComprobante = 0 Then
            Select Case strComprobanteSINO
                Case "SI"
                    query &= "AND cv.fk_id_tipo_comprobante_venta = " & idTipoComprobante & " "
                Case "NO"
                    query &= "AND cv.fk_id_tipo_comprobante_venta <> " & idTipoComprobante & " "
            End Select
        End If

        '//3.3) Filtro TextBox: Nro. Sucursal
        If Not nroSuc = 0 Then
            query &= "AND cv.nro_suc_comprobante_venta = " & nroSuc & " "
        End If

        '//3.5) Filtro TextBox: Producto
        If Not FiltroProducto = "" Then
            FiltroProducto = "%" & Replace(FiltroProducto, "'", "''") & "%"
            query += "AND ((p.des_producto ILIKE '" & FiltroProducto & "') "
            query += "OR (p.cod_producto ILIKE '" & FiltroProducto & "')) "
        End If

        '//3.6) Filtro TextBox: Cliente
        If Not FiltroCliente = "" Then
            FiltroCliente = "%" & Replace(FiltroCliente, "'", "''") & "%"
            query += "AND ((c.raz_soc_cliente ILIKE '" & FiltroCliente & "') "
            query += "OR (c.nom_fan_cliente ILIKE '" & FiltroCliente & "')) "
        End If
        '//3.7) Filtro TextBox: Comprobante
        If Not FiltroNroComprobanteVenta = "" Then
            If util.esNumero(FiltroNroComprobanteVenta) Then
                query += "AND (cv.nro_comprobante_venta = " & FiltroNroComprobanteVenta & ") "
            End If
        End If

        '//3.8) Filtro DateTimePicker: Desde - Hasta:
        If Not fechaDesde = "" And Not fechaHasta = "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") + " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") + " 23:59:59"
            query += "AND (cv.fec_comprobante_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "

        End If

        query += "ORDER BY cv.fec_comprobante_venta"

        getItems_Comprobantes_Ventas_Utilidad_Bruta_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Sums the quantities of one product sold on active invoices, counting only invoices whose
    ''' stock flag is True and whose type's stock flag is True. The sum can be limited to one
    ''' depósito and to a date. SUM without GROUP BY returns one row even when nothing matches, and
    ''' its value is then NULL. That NULL is what reaches obtenerNumeroNoNulo.
    ''' </summary>
    Function traerCantidad_Vendida_HastaFecha(ByVal esCtaCte As String,
                                                     ByVal idProducto As Long,
                                                     ByVal idDeposito As Long,
                                                     Optional ByVal fechaHasta As String = "") As Double

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        '//1) Cargo el SELECT:
        query = "SELECT "
        query &= "SUM(icv.can_item_comprobante_venta) "
        query &= "AS Cantidad "
        query += "FROM Items_Comprobantes_Ventas AS icv, "
        query += "productos_x_items_comprobantes_ventas AS picv, "
        query += "comprobantes_ventas AS cv, "
        query += "tipos_comprobantes_ventas AS tcv "

        '//2) Uno las demas tablas a mi tabla principal (Comprobantes_Ventas):
        query += "WHERE icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query += "AND icv.id_item_comprobante_venta = picv.fk_id_item_comprobante_venta "
        query += "AND cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query += "AND picv.fk_id_producto = " & idProducto & " "

        '//3.1) Filtro CheckBox: esCtaCte
        If esCtaCte <> "" Then
            query &= "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        ' Both stock flags must be True. An invoice marked for stock counts only if its type is
        ' marked as well, and the reverse.
        query &= "AND cv.stock = True "
        query &= "AND tcv.stock = True "
        query &= "AND cv.estado_comprobante_venta = 'activo' "

        '//3.3) Filtro ComboBox: Deposito
        If Not idDeposito = 0 Then
            query &= "AND cv.fk_id_producto_deposito = " & idDeposito & " "
        End If

        '//3.4) Filtro DateTimePicker: Desde - Hasta:
        If Not fechaHasta = "" Then
            ' The bound is midnight at the start of fechaHasta, and the comparison is <=. For day
            ' D, a sale at D 00:00:00 counts and a sale at D 09:15 does not.
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") + " 00:00:00"
            query += "AND (cv.fec_comprobante_venta <= '" & fechaHasta & "') "
        End If


        conPostgreSQL.consultas(query)

        If Not conPostgreSQL.estaVacio Then
            traerCantidad_Vendida_HastaFecha = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Cantidad"))
        Else
            traerCantidad_Vendida_HastaFecha = 0
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Lists the invoices with one product after a date, with client and quantity, optionally for
    ''' one depósito, sorted by date. It uses the same stock, state and type conditions as
    ''' traerCantidad_Vendida_HastaFecha. An empty fechaDesde removes the date bound, so every such
    ''' invoice is listed.
    ''' </summary>
    Function getComprobantesVentas_idProducto_DesdeFecha_DataSet(ByVal esCtaCte As String,
                                                             ByVal idProducto As Long,
                                                             ByVal idDeposito As Long,
                                                             ByVal fechaDesde As String) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        '//1) Cargo el SELECT:
        query = "SELECT "
        query += "cv.id_comprobante_venta AS ""ID"", "
        query += "cv.fec_comprobante_venta AS ""Fecha"", "
        query += "tcv.des_tipo_comprobante_venta || ' ' || "
        query += "(((repeat('0', 4 - length(text(cv.nro_suc_comprobante_venta))) || cv.nro_suc_comprobante_venta) "
        query += "|| '-' ||"
        query += "repeat('0', 8 - length(text(cv.nro_comprobante_venta)))) || cv.nro_comprobante_venta) "
        query += " AS ""Comprobante"", "
        query += "c.raz_soc_cliente AS ""Cliente"", "
        query += "icv.can_item_comprobante_venta AS ""Cantidad"" "
        query += "FROM Items_Comprobantes_Ventas AS icv, "
        query += "productos_x_items_comprobantes_ventas AS picv, "
        query += "comprobantes_ventas AS cv, "
        query += "clientes AS c, "
        query += "tipos_comprobantes_ventas AS tcv "

        '//2) Uno las demas tablas a mi tabla principal (Comprobantes_Ventas):
        query += "WHERE icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query += "AND icv.id_item_comprobante_venta = picv.fk_id_item_comprobante_venta "
        query += "AND cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query += "AND cv.fk_id_cliente = c.id_cliente "
        query += "AND picv.fk_id_producto = " & idProducto & " "

        '//3.1) Filtro CheckBox: esCtaCte
        If esCtaCte <> "" Then
            query &= "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        query &= "AND cv.estado_comprobante_venta = 'activo' "
        query &= "AND tcv.stock = True "
        query &= "AND cv.stock = True "


        '//3.3) Filtro ComboBox: Deposito
        If Not idDeposito = 0 Then
            query &= "AND cv.fk_id_producto_deposito = " & idDeposito & " "
        End If

        '//3.4) Filtro DateTimePicker: Desde - Hasta:
        If Not fechaDesde = "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") + " 00:00:00"
            ' Strictly greater than midnight of fechaDesde. Called with the same day as
            ' traerCantidad_Vendida_HastaFecha, a sale at exactly 00:00:00 is counted there and
            ' not here, and every later sale is listed here and not summed there.
            query += "AND (cv.fec_comprobante_venta > '" & fechaDesde & "') "
        End If

        query += "ORDER BY cv.fec_comprobante_venta "


        getComprobantesVentas_idProducto_DesdeFecha_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Ranks products sold on active invoices in a month range, either by amount or by quantity,
    ''' and returns at most limite rows. porImporte switches both the selected column (Importe or
    ''' Cantidad) and the ORDER BY expression. The ranking therefore follows the column shown. No
    ''' esCtaCte or estadistica condition is applied.
    ''' </summary>
    Function getTopProductosVendidos_Dataset(desdeFecha As Date, hastaFecha As Date, idMarca As Long, idRubro As Long, idTipo As Long, limite As Integer, porImporte As Boolean) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        '//1) Cargo el SELECT:
        query = "SELECT "

        query += "p.id_producto as ""ID"", "
        query += "p.cod_producto "
        query += "|| ' - ' || "
        query += "p.des_producto as ""Producto"", "

        '//Si boolImporte es TRUE, agrupo asi, 
        'caso contrario lo agrupo por cantidad de items
        If porImporte = True Then

            ' Importe adds the item lines (quantity × net, the item percentage on that, and
            ' quantity × internal tax), then adds the invoice percentage applied to those same
            ' lines. Example: 2 units at 50, item 0% and internal tax 5 give 100 + 0 + 10 = 110.
            ' With an invoice at -10% the second SUM adds -11, giving 99. IVA is not part of it.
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
            query += "(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta) "
            query += ") "
            query += "* cv.porc_desc_comprobante_venta /100 "
            query += ") "
            query += "AS ""Importe"" "

        Else

            query += "SUM(icv.can_item_comprobante_venta) "
            query += "AS ""Cantidad"" "

        End If

        query += "FROM Comprobantes_Ventas AS cv, "
        query += "Tipos_Comprobantes_Ventas AS tcv, "
        query += "productos_x_items_comprobantes_ventas as picv, "
        query += "productos as p, "
        query += "Items_Comprobantes_Ventas AS icv "

        '//2) Uno las demas tablas a mi tabla principal (Comprobantes_Ventas):
        query += "WHERE icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query += "AND cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query += "AND picv.fk_id_item_comprobante_venta = icv.id_item_comprobante_venta "
        query += "AND picv.fk_id_producto = p.id_producto "

        query += "AND cv.estado_comprobante_venta = 'activo' "

        If Not idMarca = 0 Then '//Marca
            query += "AND p.fk_id_producto_marca = " & idMarca & " "
        End If

        If Not idRubro = 0 Then '//Rubro
            query += "AND p.fk_id_producto_rubro = " & idRubro & " "
        End If

        If Not idTipo = 0 Then '//Tipo
            query += "AND p.fk_id_producto_tipo = " & idTipo & " "
        End If

        ' The range compares only year and month; days are ignored. A row passes the lower bound
        ' if its year is after desde's year, or if its month is at least desde's month and its
        ' year is at least desde's year. With desde in month 3 of year Y: month 4 of Y passes,
        ' month 2 of Y fails, and month 1 of Y+1 passes. A desde on day 20 still includes day 1 of
        ' that month.
        query += "AND ((date_part('year', cv.fec_comprobante_venta) > " & desdeFecha.Year & ") "
        query += "OR (date_part('month', cv.fec_comprobante_venta) >= " & desdeFecha.Month & " "
        query += "AND date_part('year', cv.fec_comprobante_venta) >= " & desdeFecha.Year & ")) "

        ' Upper bound, built the same way. With hasta in month 6 of Y: month 12 of Y-1 passes on
        ' the year test, month 7 of Y fails, and month 1 of Y+1 fails both tests because its year
        ' is after Y. Every day of the hasta month is included.
        query += "AND ((date_part('year', cv.fec_comprobante_venta) < " & hastaFecha.Year & ") "
        query += "OR (date_part('month', cv.fec_comprobante_venta) <= " & hastaFecha.Month & " "
        query += "AND date_part('year', cv.fec_comprobante_venta) <= " & hastaFecha.Year & ")) "

        ' The product id alone defines the group. The code - description expression is added to
        ' GROUP BY so the same expression can be selected without an aggregate.
        query += "GROUP BY "
        query += "p.id_producto, "

        query += "p.cod_producto "
        query += "|| ' - ' || "
        query += "p.des_producto "

        query += "ORDER BY "
        If porImporte = True Then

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

        Else

            query += "SUM(icv.can_item_comprobante_venta) "

        End If

        ' DESC puts the largest value first. limite is written as digits after LIMIT, so 0 returns
        ' no rows and a negative value makes PostgreSQL reject the query.
        query += "DESC "
        query += "LIMIT " & limite & " "

        getTopProductosVendidos_Dataset = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Ranks clients by invoiced amount in a month range, best or worst first, using active
    ''' invoices marked estadistica. The label joins business name, document and the province of the
    ''' invoice's client address. An invoice therefore counts only when its address row and that
    ''' address's province row exist.
    ''' </summary>
    Function getTopVentasClientes_Dataset(esCtaCte As String, desdeFecha As Date, hastaFecha As Date, limite As Integer, Optional IDMarca As Long = 0, Optional idRubro As Long = 0, Optional idOperario As Long = 0, Optional idZona As Long = 0, Optional ByVal boolMejores As Boolean = True) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        '//1) Cargo el SELECT:
        query = "SELECT "

        query += "c.id_cliente as ""ID"", "
        query += "c.raz_soc_cliente "
        query += "|| ' - ' || "
        query += "c.doc_cliente  "
        query += "|| ' - ' || "
        query += "pro.des_provincia as ""Cliente"", "

        ' Importe adds net after both percentages, the IVA on that net, and internal taxes, and
        ' Coalesce turns a NULL total into 0. Example item: quantity 2, net 50, item 0%, invoice
        ' -10%, IVA 21, internal tax 5. Net part = 100 - 10 = 90, IVA = 21 × 90 / 100 = 18.9,
        ' taxes = 10, so Importe = 118.9.
        query += "Coalesce( "

        'NE
        query += "SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "+ "
        query += "(cv.porc_desc_comprobante_venta * "
        query += "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "/ 100) ) "

        query += "+ "

        'IVA
        query += "SUM(icv.porc_iva_item_comprobante_venta * "
        query += "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "+ "
        query += "(cv.porc_desc_comprobante_venta * "
        query += "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "/ 100) ) "
        query += "/ 100) "

        query += "+ "

        'Total Tributos
        query += "(SUM(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta)) "

        query += ",0) " 'ELSE

        query += "AS ""Importe"" "
        query += "FROM Comprobantes_Ventas AS cv, "
        query += "Clientes AS c, "
        query += "Clientes_Domicilios AS cd, "
        query += "Provincias AS pro, "
        query += "Tipos_Comprobantes_Ventas AS tcv, "
        ' The product tables are added only when marca or rubro is filtered. With them, items that
        ' have no product link, such as concept items, drop out of the sums, so Importe counts
        ' only the matching products' items.
        If IDMarca <> 0 Or idRubro <> 0 Then
            query += "productos_x_items_comprobantes_ventas AS picv, "
            query += "productos AS p, "
        End If
        query += "Items_Comprobantes_Ventas AS icv "

        '//3) Uno las demas tablas a mi tabla principal (Comprobantes_Ventas):
        query += "WHERE icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query += "AND cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query += "AND cv.fk_id_cliente = c.id_cliente "
        query += "AND cv.fk_id_cliente_domicilio = cd.id_cliente_domicilio "
        query += "AND cd.fk_id_provincia = pro.id_provincia "
        query += "AND cv.estado_comprobante_venta = 'activo' "
        query += "AND cv.estadistica = True "

        If Not esCtaCte = "" Then
            query += "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        If IDMarca <> 0 Or idRubro <> 0 Then
            query += "AND picv.fk_id_item_comprobante_venta = icv.id_item_comprobante_venta "
            query += "AND picv.fk_id_producto = p.id_producto  "
        End If
        '//4) Filtros:
        If IDMarca <> 0 Then
            query += "AND p.fk_id_producto_marca = " & IDMarca & " "
        End If

        If idRubro <> 0 Then
            query += "AND p.fk_id_producto_rubro = " & idRubro & " "
        End If

        If idOperario <> 0 Then
            query += "AND cv.fk_id_vendedor = " & idOperario & " "
        End If

        If Not idZona = 0 Then
            query &= "AND c.fk_id_cliente_zona = " & idZona & " "
        End If

        query += "AND ((date_part('year', cv.fec_comprobante_venta) > " & desdeFecha.Year & ") "
        query += "OR (date_part('month', cv.fec_comprobante_venta) >= " & desdeFecha.Month & " "
        query += "AND date_part('year', cv.fec_comprobante_venta) >= " & desdeFecha.Year & ")) "

        query += "AND ((date_part('year', cv.fec_comprobante_venta) < " & hastaFecha.Year & ") "
        query += "OR (date_part('month', cv.fec_comprobante_venta) <= " & hastaFecha.Month & " "
        query += "AND date_part('year', cv.fec_comprobante_venta) <= " & hastaFecha.Year & ")) "

        '//AGRUPADO
        query += "GROUP BY "
        query += "c.id_cliente, "

        query += "c.raz_soc_cliente "
        query += "|| ' - ' || "
        query += "c.doc_cliente  "
        query += "|| ' - ' || "
        query += "pro.des_provincia "

        '//ORDENADO
        query += "ORDER BY "

        ' The order uses the lines with the item percentage and internal taxes, but without IVA
        ' and without the invoice percentage. Clients are ranked by that figure, not by Importe.
        ' The example item above is ranked by 110 while its Importe shows 118.9.
        query += "SUM( "
        query += "(icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) "
        query += "+ "
        query += "((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100) "
        query += "+ "
        query += "(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta) "
        query += ") "

        ' boolMejores True puts the highest amounts first; False puts the lowest first. LIMIT then
        ' keeps the first limite rows of that order.
        If boolMejores = True Then
            query += " DESC "
        Else
            query += " ASC "
        End If

        query += "LIMIT " & limite & " "

        getTopVentasClientes_Dataset = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Counts invoices per hour of the day (0 to 23) over a month range, for active invoices marked
    ''' estadistica. date_part('Hour', ...) is used as ID, label, group and sort key. Hours with no
    ''' invoices produce no row. When a marca or rubro filter adds the item and product tables,
    ''' COUNT counts joined item rows. An invoice with three matching items then adds 3 to its hour.
    ''' </summary>
    Function getVentasPorHora_Dataset(esCtaCte As String,
                                      desdeFecha As Date,
                                      hastaFecha As Date,
                                      Optional IDMarca As Long = 0,
                                      Optional idRubro As Long = 0,
                                      Optional idOperario As Long = 0,
                                      Optional idZona As Long = 0) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        '//1) Cargo el SELECT:
        query = "SELECT "

        query += "date_part('Hour', cv.fec_comprobante_venta) AS ""ID"", "
        query += "date_part('Hour', cv.fec_comprobante_venta) AS ""Hora"", "
        query += "COUNT(cv.id_comprobante_venta) AS ""Cantidad"" "
        query += "FROM Comprobantes_Ventas AS cv, "
        query += "Clientes AS c, "
        If IDMarca <> 0 Or idRubro <> 0 Then
            query += "Items_Comprobantes_Ventas AS icv, "
            query += "productos_x_items_comprobantes_ventas AS picv, "
            query += "productos AS p, "
        End If
        query += "Tipos_Comprobantes_Ventas AS tcv "

        '//3) Uno las demas tablas a mi tabla principal (Comprobantes_Ventas):
        query += "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query += "AND cv.fk_id_cliente = c.id_cliente "
        query += "AND cv.estado_comprobante_venta = 'activo' "
        query += "AND cv.estadistica = True "

        If Not esCtaCte = "" Then
            query += "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        If IDMarca <> 0 Or idRubro <> 0 Then
            query += "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
            query += "AND picv.fk_id_item_comprobante_venta = icv.id_item_comprobante_venta "
            query += "AND picv.fk_id_producto = p.id_producto  "
        End If
        '//4) Filtros:
        If IDMarca <> 0 Then
            query += "AND p.fk_id_producto_marca = " & IDMarca & " "
        End If

        If idRubro <> 0 Then
            query += "AND p.fk_id_producto_rubro = " & idRubro & " "
        End If

        If idOperario <> 0 Then
            query += "AND cv.fk_id_vendedor = " & idOperario & " " '//que es igual al cliente asignado
        End If

        If Not idZona = 0 Then
            query += "AND c.fk_id_cliente_zona = " & idZona & " "
        End If

        query += "AND ((date_part('year', cv.fec_comprobante_venta) > " & desdeFecha.Year & ") "
        query += "OR (date_part('month', cv.fec_comprobante_venta) >= " & desdeFecha.Month & " "
        query += "AND date_part('year', cv.fec_comprobante_venta) >= " & desdeFecha.Year & ")) "

        query += "AND ((date_part('year', cv.fec_comprobante_venta) < " & hastaFecha.Year & ") "
        query += "OR (date_part('month', cv.fec_comprobante_venta) <= " & hastaFecha.Month & " "
        query += "AND date_part('year', cv.fec_comprobante_venta) <= " & hastaFecha.Year & ")) "

        '//AGRUPADO
        query += "GROUP BY "
        query += "date_part('Hour', cv.fec_comprobante_venta) "

        '//ORDENADO
        query += "ORDER BY "
        query += "date_part('Hour', cv.fec_comprobante_venta) ASC "

        getVentasPorHora_Dataset = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Returns, as one number, the invoice count for a month range with the same joins and filters
    ''' as getVentasPorHora, but without grouping by hour. It differs in two conditions: it does not
    ''' require cv.estadistica, and idOperario is compared with the client's assigned operator
    ''' (c.fk_id_operario) instead of the invoice's vendedor.
    ''' </summary>
    Function traerCantidad_VentasPorHora(esCtaCte As String, desdeFecha As Date, hastaFecha As Date, Optional IDMarca As Long = 0, Optional idRubro As Long = 0, Optional idOperario As Long = 0, Optional idZona As Long = 0) As Double

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        '//1) Cargo el SELECT:
        query = "SELECT "

        query += "COUNT(cv.id_comprobante_venta) AS ""Cantidad"" "
        query += "FROM Comprobantes_Ventas AS cv, "
        query += "Clientes AS c, "
        If IDMarca <> 0 Or idRubro <> 0 Then
            query += "Items_Comprobantes_Ventas AS icv, "
            query += "productos_x_items_comprobantes_ventas AS picv, "
            query += "productos AS p, "
        End If
        query += "Tipos_Comprobantes_Ventas AS tcv "

        '//3) Uno las demas tablas a mi tabla principal (Comprobantes_Ventas):
        query += "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query += "AND cv.fk_id_cliente = c.id_cliente "
        query += "AND cv.estado_comprobante_venta = 'activo' "

        If Not esCtaCte = "" Then
            query += "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        If IDMarca <> 0 Or idRubro <> 0 Then
            query += "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
            query += "AND picv.fk_id_item_comprobante_venta = icv.id_item_comprobante_venta "
            query += "AND picv.fk_id_producto = p.id_producto  "
        End If
        '//4) Filtros:
        If IDMarca <> 0 Then
            query += "AND p.fk_id_producto_marca = " & IDMarca & " "
        End If

        If idRubro <> 0 Then
            query += "AND p.fk_id_producto_rubro = " & idRubro & " "
        End If

        If idOperario <> 0 Then
            query += "AND c.fk_id_operario = " & idOperario & " "
        End If

        If Not idZona = 0 Then
            query += "AND c.fk_id_cliente_zona = " & idZona & " "
        End If

        query += "AND ((date_part('year', cv.fec_comprobante_venta) > " & desdeFecha.Year & ") "
        query += "OR (date_part('month', cv.fec_comprobante_venta) >= " & desdeFecha.Month & " "
        query += "AND date_part('year', cv.fec_comprobante_venta) >= " & desdeFecha.Year & ")) "

        query += "AND ((date_part('year', cv.fec_comprobante_venta) < " & hastaFecha.Year & ") "
        query += "OR (date_part('month', cv.fec_comprobante_venta) <= " & hastaFecha.Month & " "
        query += "AND date_part('year', cv.fec_comprobante_venta) <= " & hastaFecha.Year & ")) "

        conPostgreSQL.consultas(query)

        If Not conPostgreSQL.estaVacio Then
            traerCantidad_VentasPorHora = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Cantidad"))
        Else
            traerCantidad_VentasPorHora = 0
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Same amount ranking as getTopVentasClientes_Dataset, but over exact days passed as text. The
    ''' label is only the business name, and there is no address join. It does not require
    ''' estadistica, and idOperario is compared with the client's assigned operator. If either date
    ''' is empty no date condition is added, so every active invoice counts.
    ''' </summary>
    Function getTopVentasClientesPorDia_Dataset(esCtaCte As String, fechaDesde As String, fechaHasta As String, limite As Integer, Optional IDMarca As Long = 0, Optional idRubro As Long = 0, Optional idOperario As Long = 0, Optional idZona As Long = 0, Optional ByVal boolMejores As Boolean = True) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        '//1) Cargo el SELECT:
        query = "SELECT "

        query += "c.id_cliente as ""ID"", "
        query += "c.raz_soc_cliente as ""Cliente"", "

        query += "Coalesce( "

        'NE
        query += "SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "+ "
        query += "(cv.porc_desc_comprobante_venta * "
        query += "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "/ 100) ) "

        query += "+ "

        'IVA
        query += "SUM(icv.porc_iva_item_comprobante_venta * "
        query += "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "+ "
        query += "(cv.porc_desc_comprobante_venta * "
        query += "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "/ 100) ) "
        query += "/ 100) "

        query += "+ "

        'Total Tributos
        query += "(SUM(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta)) "

        query += ",0) " 'ELSE

        query += "AS ""Importe"" "
        query += "FROM Comprobantes_Ventas AS cv, "
        query += "Clientes AS c, "
        query += "Tipos_Comprobantes_Ventas AS tcv, "
        If IDMarca <> 0 Or idRubro <> 0 Then
            query += "productos_x_items_comprobantes_ventas AS picv, "
            query += "productos AS p, "
        End If
        query += "Items_Comprobantes_Ventas AS icv "

        '//3) Uno las demas tablas a mi tabla principal (Comprobantes_Ventas):
        query += "WHERE icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query += "AND cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query += "AND cv.fk_id_cliente = c.id_cliente "
        query += "AND cv.estado_comprobante_venta = 'activo' "

        If Not esCtaCte = "" Then
            query += "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        If IDMarca <> 0 Or idRubro <> 0 Then
            query += "AND picv.fk_id_item_comprobante_venta = icv.id_item_comprobante_venta "
            query += "AND picv.fk_id_producto = p.id_producto  "
        End If
        '//4) Filtros:
        If IDMarca <> 0 Then
            query += "AND p.fk_id_producto_marca = " & IDMarca & " "
        End If

        If idRubro <> 0 Then
            query += "AND p.fk_id_producto_rubro = " & idRubro & " "
        End If

        If idOperario <> 0 Then
            query += "AND c.fk_id_operario = " & idOperario & " "
        End If

        If Not idZona = 0 Then
            query += "AND c.fk_id_cliente_zona = " & idZona & " "
        End If

        '//4) Filtros:
        '//3.4) Filtro DateTimePicker: Desde - Hasta:
        If Not fechaDesde = "" And Not fechaHasta = "" Then
            ' The bounds run from 00:00:00 on fechaDesde to 23:59:59 on fechaHasta. Unlike the
            ' month-based methods, this filter respects the exact days chosen.
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") + " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") + " 23:59:59"
            query += "AND (cv.fec_comprobante_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "

        End If

        '//AGRUPADO
        query += "GROUP BY "
        query += "c.id_cliente, "

        query += "c.raz_soc_cliente "

        '//ORDENADO
        query += "ORDER BY "

        query += "SUM( "
        query += "(icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) "
        query += "+ "
        query += "((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100) "
        query += "+ "
        query += "(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta) "
        query += ") "

        If boolMejores = True Then
            query += " DESC "
        Else
            query += " ASC "
        End If


        query += "LIMIT " & limite & " "

        getTopVentasClientesPorDia_Dataset = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Monthly quantities sold of one product, or of all products when idProducto is 0, on active
    ''' invoices in a month range. Only calendar months with at least one sale produce a row.
    ''' </summary>
    Function getEvolucionVentas_x_Producto_Dataset(desdeFecha As Date, hastaFecha As Date, idProducto As Long) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        '//1) Cargo el SELECT:
        query = "SELECT "
        ' numeromesano is the two-digit year, a slash and the unpadded month, so month 8 of a year
        ' ending in 23 gives "23/8". As text it would sort "23/10" before "23/8", which is why
        ' ORDER BY uses the numeric year and month instead.
        query += "to_char(cv.fec_comprobante_venta, 'yy') "
        query += "|| '/' || "
        query += "date_part('month', cv.fec_comprobante_venta) "
        query += "as numeromesano, "

        ' to_char with 'MON' gives upper-case English abbreviations. The four replace calls turn
        ' JAN, APR, AUG and DEC into ENE, ABR, AGO and DIC, and the other eight already match the
        ' Spanish ones. Month 8 of a year ending in 23 becomes "AGO/23".
        query += "replace("
        query += "replace("
        query += "replace("
        query += "replace("
        query += "to_char(cv.fec_comprobante_venta, 'MON') "
        query += ",'JAN','ENE')"
        query += ",'APR','ABR')"
        query += ",'AUG','AGO')"
        query += ",'DEC','DIC')"
        query += "|| '/' || "
        query += "to_char(cv.fec_comprobante_venta, 'yy') "
        query += " as ""Meses"", "

        query += "SUM"
        query += "(icv.can_item_comprobante_venta) "
        query += "AS ""Cantidad"" "

        query += "FROM Comprobantes_Ventas AS cv, "
        query += "Tipos_Comprobantes_Ventas AS tcv, "
        query += "productos_x_items_comprobantes_ventas as picv, "
        query += "productos as p, "
        query += "Items_Comprobantes_Ventas AS icv "


        query += "WHERE icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query += "AND cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query += "AND picv.fk_id_item_comprobante_venta = icv.id_item_comprobante_venta "
        query += "AND picv.fk_id_producto = p.id_producto "

        query += "AND cv.estado_comprobante_venta = 'activo' "

        '//4) Filtros de rango de fecha
        query += "AND ((date_part('year', cv.fec_comprobante_venta) > " & desdeFecha.Year & ") "
        query += "OR (date_part('month', cv.fec_comprobante_venta) >= " & desdeFecha.Month & " "
        query += "AND date_part('year', cv.fec_comprobante_venta) >= " & desdeFecha.Year & ")) "

        query += "AND ((date_part('year', cv.fec_comprobante_venta) < " & hastaFecha.Year & ") "
        query += "OR (date_part('month', cv.fec_comprobante_venta) <= " & hastaFecha.Month & " "
        query += "AND date_part('year', cv.fec_comprobante_venta) <= " & hastaFecha.Year & ")) "


        If Not idProducto = 0 Then
            query += "AND p.id_producto = " & idProducto & " "
        End If

        '//AGRUPADO
        query += "GROUP BY "
        ' Every selected expression appears in GROUP BY, together with the numeric year and month
        ' used for sorting. The groups are still one per calendar month.
        query += "replace("
        query += "replace("
        query += "replace("
        query += "replace("
        query += "to_char(cv.fec_comprobante_venta, 'MON') "
        query += ",'JAN','ENE')"
        query += ",'APR','ABR')"
        query += ",'AUG','AGO')"
        query += ",'DEC','DIC')"
        query += "|| '/' || "
        query += "to_char(cv.fec_comprobante_venta, 'yy'), "

        query += "to_char(cv.fec_comprobante_venta, 'yy') "
        query += "|| '/' || "
        query += "date_part('month', cv.fec_comprobante_venta), "
        query += "date_part('year', cv.fec_comprobante_venta), "
        query += "date_part('month', cv.fec_comprobante_venta) "

        '//6) Ordeno:
        query += "ORDER BY "
        query += "date_part('year', cv.fec_comprobante_venta), "
        query += "date_part('month', cv.fec_comprobante_venta) "

        getEvolucionVentas_x_Producto_Dataset = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Ranks product rubros by amount in a month range, best or worst first, returning at most
    ''' limite rows. Importe uses the same formula as the top-products report, without IVA. The
    ''' marcas join only requires that each product's marca row exists.
    ''' </summary>
    Function getVentas_x_Agrupada_x_Rubro_Dataset(Global_esCtaCte As String, desdeFecha As Date, hastaFecha As Date, limite As Integer, Optional ByVal boolMejores As Boolean = True) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        '//1) Cargo el SELECT:
        query = "SELECT "

        query += "pr.id_producto_rubro AS ""ID"", "
        query += "pr.des_producto_rubro AS ""Rubro"", "

        query += "SUM( "
        query += "(icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) "
        query += "+ "
        query += "((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100) "
        query += "+ "
        query += "(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta) "
        query += ") "

        query += " + "
        ' The invoice percentage is applied to each line before the lines are summed, because
        ' invoices carry different percentages. A line of 100 on an invoice at -10% plus a line of
        ' 200 at 0% adjusts by -10 + 0 = -10, not by -10% of 300.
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
        query += "productos_x_items_comprobantes_ventas AS picv, "
        query += "productos AS p, "
        query += "productos_rubros AS pr, "
        query += "productos_marcas AS pm, "
        query += "Items_Comprobantes_Ventas AS icv "

        query += "WHERE icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query += "AND cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query += "AND picv.fk_id_item_comprobante_venta = icv.id_item_comprobante_venta "
        query += "AND picv.fk_id_producto = p.id_producto  "
        query += "AND p.fk_id_producto_rubro = pr.id_producto_rubro "
        query += "AND p.fk_id_producto_marca = pm.id_producto_marca "

        If Not Global_esCtaCte = "" Then
            query += "AND tcv.es_ctacte = " & CBool(Global_esCtaCte) & " "
        End If

        query += "AND cv.estado_comprobante_venta = 'activo' "

        '//4) Filtros de rango de fecha
        query += "AND ((date_part('year', cv.fec_comprobante_venta) > " & desdeFecha.Year & ") "
        query += "OR (date_part('month', cv.fec_comprobante_venta) >= " & desdeFecha.Month & " "
        query += "AND date_part('year', cv.fec_comprobante_venta) >= " & desdeFecha.Year & ")) "

        query += "AND ((date_part('year', cv.fec_comprobante_venta) < " & hastaFecha.Year & ") "
        query += "OR (date_part('month', cv.fec_comprobante_venta) <= " & hastaFecha.Month & " "
        query += "AND date_part('year', cv.fec_comprobante_venta) <= " & hastaFecha.Year & ")) "

        query += "GROUP BY "
        query += "pr.des_producto_rubro, "
        query += "pr.id_producto_rubro "

        query += "ORDER BY "
        ' Only the first SUM is used for sorting, so the invoice percentage affects the Importe
        ' column but not the order of the rubros.
        query += "SUM( "
        query += "(icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) "
        query += "+ "
        query += "((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100) "
        query += "+ "
        query += "(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta) "
        query += ")  "

        If boolMejores = True Then
            query += " DESC "
        Else
            query += " ASC "
        End If

        query += "LIMIT " & limite & " "

        getVentas_x_Agrupada_x_Rubro_Dataset = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Same ranking as getVentas_x_Agrupada_x_Rubro_Dataset, grouped by product type instead of
    ''' rubro. Products need existing type, rubro and marca rows to count.
    ''' </summary>
    Function getVentas_x_Agrupada_x_Tipo_Dataset(Global_esCtaCte As String, desdeFecha As Date, hastaFecha As Date, limite As Integer, Optional ByVal boolMejores As Boolean = True) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        '//1) Cargo el SELECT:
        query = "SELECT "

        query += "pt.id_producto_tipo AS ""ID"", "
        query += "pt.des_producto_tipo AS ""Tipo"", "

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
        query += "productos_x_items_comprobantes_ventas AS picv, "
        query += "productos AS p, "
        query += "productos_tipos AS pt, "
        query += "productos_rubros AS pr, "
        query += "productos_marcas AS pm, "
        query += "Items_Comprobantes_Ventas AS icv "

        query += "WHERE icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query += "AND cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query += "AND picv.fk_id_item_comprobante_venta = icv.id_item_comprobante_venta "
        query += "AND picv.fk_id_producto = p.id_producto  "
        query += "AND p.fk_id_producto_rubro = pr.id_producto_rubro "
        query += "AND p.fk_id_producto_marca = pm.id_producto_marca "
        query += "AND p.fk_id_producto_tipo = pt.id_producto_tipo "

        If Not Global_esCtaCte = "" Then
            query += "AND tcv.es_ctacte = " & CBool(Global_esCtaCte) & " "
        End If

        query += "AND cv.estado_comprobante_venta = 'activo' "

        '//4) Filtros de rango de fecha
        query += "AND ((date_part('year', cv.fec_comprobante_venta) > " & desdeFecha.Year & ") "
        query += "OR (date_part('month', cv.fec_comprobante_venta) >= " & desdeFecha.Month & " "
        query += "AND date_part('year', cv.fec_comprobante_venta) >= " & desdeFecha.Year & ")) "

        query += "AND ((date_part('year', cv.fec_comprobante_venta) < " & hastaFecha.Year & ") "
        query += "OR (date_part('month', cv.fec_comprobante_venta) <= " & hastaFecha.Month & " "
        query += "AND date_part('year', cv.fec_comprobante_venta) <= " & hastaFecha.Year & ")) "

        query += "GROUP BY "
        query += "pt.id_producto_tipo, "
        query += "pt.des_producto_tipo "

        query += "ORDER BY "
        query += "SUM( "
        query += "(icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) "
        query += "+ "
        query += "((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100) "
        query += "+ "
        query += "(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta) "
        query += ")  "

        If boolMejores = True Then
            query += " DESC "
        Else
            query += " ASC "
        End If

        query += "LIMIT " & limite & " "

        getVentas_x_Agrupada_x_Tipo_Dataset = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Same ranking as the rubro version, grouped by marca. Each product's rubro row must exist
    ''' too, although no rubro column is selected.
    ''' </summary>
    Function getVentas_x_Agrupada_x_Marca_Dataset(Global_esCtaCte As String, desdeFecha As Date, hastaFecha As Date, limite As Integer, Optional ByVal boolMejores As Boolean = True) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        '//1) Cargo el SELECT:
        query = "SELECT "

        query += "pm.id_producto_marca AS ""ID"", "
        query += "pm.des_producto_marca AS ""Marca"", "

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
        query += "productos_x_items_comprobantes_ventas AS picv, "
        query += "productos AS p, "
        query += "productos_rubros AS pr, "
        query += "productos_marcas AS pm, "
        query += "Items_Comprobantes_Ventas AS icv "

        query += "WHERE icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query += "AND cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query += "AND picv.fk_id_item_comprobante_venta = icv.id_item_comprobante_venta "
        query += "AND picv.fk_id_producto = p.id_producto  "
        query += "AND p.fk_id_producto_rubro = pr.id_producto_rubro "
        query += "AND p.fk_id_producto_marca = pm.id_producto_marca "

        If Not Global_esCtaCte = "" Then
            query += "AND tcv.es_ctacte = " & CBool(Global_esCtaCte) & " "
        End If

        query += "AND cv.estado_comprobante_venta = 'activo' "

        '//4) Filtros de rango de fecha
        query += "AND ((date_part('year', cv.fec_comprobante_venta) > " & desdeFecha.Year & ") "
        query += "OR (date_part('month', cv.fec_comprobante_venta) >= " & desdeFecha.Month & " "
        query += "AND date_part('year', cv.fec_comprobante_venta) >= " & desdeFecha.Year & ")) "

        query += "AND ((date_part('year', cv.fec_comprobante_venta) < " & hastaFecha.Year & ") "
        query += "OR (date_part('month', cv.fec_comprobante_venta) <= " & hastaFecha.Month & " "
        query += "AND date_part('year', cv.fec_comprobante_venta) <= " & hastaFecha.Year & ")) "

        query += "GROUP BY "
        query += "pm.des_producto_marca, "
        query += "pm.id_producto_marca "

        query += "ORDER BY "
        query += "SUM( "
        query += "(icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) "
        query += "+ "
        query += "((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100) "
        query += "+ "
        query += "(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta) "
        query += ") "

        If boolMejores = True Then
            query += " DESC "
        Else
            query += " ASC "
        End If

        query += "LIMIT " & limite & " "

        getVentas_x_Agrupada_x_Marca_Dataset = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function


    ''' <summary>
    ''' Monthly evolution for one client, or for all clients when idCliente is 0, by amount or by
    ''' quantity. It covers active invoices marked estadistica, optionally filtered by product
    ''' marca, rubro or type. Only months with sales produce rows.
    ''' </summary>
    Function getEvolucionVentas_x_Cliente_Dataset(esCtaCte As String, desdeFecha As Date, hastaFecha As Date, idCliente As Long, idMarca As Long, idRubro As Long, porImporte As Boolean, idTipo As Long) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        '//1) Cargo el SELECT:
        query = "SELECT "

        query += "replace("
        query += "replace("
        query += "replace("
        query += "replace("
        query += "to_char(cv.fec_comprobante_venta, 'MON') "
        query += ",'JAN','ENE')"
        query += ",'APR','ABR')"
        query += ",'AUG','AGO')"
        query += ",'DEC','DIC')"
        query += "|| '/' || "
        query += "to_char(cv.fec_comprobante_venta, 'yy') "
        query += " as ""Meses"", "

        ' Here the month is formatted with 'MM', so month 8 becomes "08". Because the month is
        ' zero-padded, ordering by this text puts "23/08" before "23/10", matching calendar order
        ' within the same two-digit year.
        query += "to_char(cv.fec_comprobante_venta, 'yy') "
        query += "|| '/' || "
        query += "to_char(cv.fec_comprobante_venta,'MM') "
        query += "as numeromesano, "

        If porImporte = True Then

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
            query += "(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta) "
            query += ") "
            query += "* cv.porc_desc_comprobante_venta /100 "
            query += ") "
            query += "AS ""Importe"" "

        Else

            query += "SUM(icv.can_item_comprobante_venta) "
            query += "AS ""Cantidad"" "

        End If

        query += "FROM Comprobantes_Ventas AS cv, "
        query += "Tipos_Comprobantes_Ventas AS tcv, "
        ' The product tables are joined only when a product filter is set. With one set, concept
        ' items without a product link drop out of the monthly totals.
        If idMarca <> 0 Or idRubro <> 0 Or idTipo <> 0 Then
            query += "productos_x_items_comprobantes_ventas AS picv, "
            query += "productos AS p, "

        End If
        query += "Clientes AS c, "
        query += "Items_Comprobantes_Ventas AS icv "

        query += "WHERE icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query += "AND cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query += "AND cv.fk_id_cliente = c.id_cliente "
        query += "AND cv.estado_comprobante_venta = 'activo' "
        query += "AND cv.estadistica = True "

        If idMarca <> 0 Or idRubro <> 0 Or idTipo <> 0 Then
            query += "AND picv.fk_id_item_comprobante_venta = icv.id_item_comprobante_venta "
            query += "AND picv.fk_id_producto = p.id_producto  "

        End If
        '//4) Filtros:
        If idMarca <> 0 Then
            query += "AND p.fk_id_producto_marca = " & idMarca & " "
        End If

        If idRubro <> 0 Then
            query += "AND p.fk_id_producto_rubro = " & idRubro & " "
        End If

        If idTipo <> 0 Then
            query += "AND p.fk_id_producto_tipo = " & idTipo & " "
        End If

        If Not esCtaCte = "" Then
            query += "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        query += "AND ((date_part('year', cv.fec_comprobante_venta) > " & desdeFecha.Year & ") "
        query += "OR (date_part('month', cv.fec_comprobante_venta) >= " & desdeFecha.Month & " "
        query += "AND date_part('year', cv.fec_comprobante_venta) >= " & desdeFecha.Year & ")) "

        query += "AND ((date_part('year', cv.fec_comprobante_venta) < " & hastaFecha.Year & ") "
        query += "OR (date_part('month', cv.fec_comprobante_venta) <= " & hastaFecha.Month & " "
        query += "AND date_part('year', cv.fec_comprobante_venta) <= " & hastaFecha.Year & ")) "

        If Not idCliente = 0 Then
            query += "AND c.id_cliente = " & idCliente & " "
        End If

        '//AGRUPADO
        query += "GROUP BY "
        query += "replace("
        query += "replace("
        query += "replace("
        query += "replace("
        query += "to_char(cv.fec_comprobante_venta, 'MON') "
        query += ",'JAN','ENE')"
        query += ",'APR','ABR')"
        query += ",'AUG','AGO')"
        query += ",'DEC','DIC')"
        query += "|| '/' || "
        query += "to_char(cv.fec_comprobante_venta, 'yy') "
        query += ", "
        query += "to_char(cv.fec_comprobante_venta, 'yy') "
        query += "|| '/' || "
        query += "to_char(cv.fec_comprobante_venta,'MM') "


        '//ORDENADO
        query += "ORDER BY "
        query += "to_char(cv.fec_comprobante_venta, 'yy') "
        query += "|| '/' || "
        query += "to_char(cv.fec_comprobante_venta,'MM') "

        getEvolucionVentas_x_Cliente_Dataset = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Monthly amounts for one client zone over a month range, on active invoices marked
    ''' estadistica. The zone condition is always added, so there is no all-zones mode: 0 matches
    ''' only clients whose zone id is 0.
    ''' </summary>
    Function getEvolucionVentas_x_Zona_Dataset(esCtaCte As String, desdeFecha As Date, hastaFecha As Date, idZona As Long) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        '//1) Cargo el SELECT:
        query = "SELECT "

        query += "to_char(cv.fec_comprobante_venta, 'yy') "
        query += "|| '/' || "
        query += "to_char(cv.fec_comprobante_venta,'MM') "
        query += "as numeromesano, "

        query += "replace("
        query += "replace("
        query += "replace("
        query += "replace("
        query += "to_char(cv.fec_comprobante_venta, 'MON') "
        query += ",'JAN','ENE')"
        query += ",'APR','ABR')"
        query += ",'AUG','AGO')"
        query += ",'DEC','DIC')"
        query += "|| '/' || "
        query += "to_char(cv.fec_comprobante_venta, 'yy') "
        query += " as ""Meses"", "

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
        query += "Clientes_Zonas AS cz, "
        query += "Items_Comprobantes_Ventas AS icv "

        query += "WHERE icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query += "AND cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query += "AND cv.fk_id_cliente = c.id_cliente "
        query += "AND c.fk_id_cliente_zona = cz.id_cliente_zona "
        query += "AND cv.estado_comprobante_venta = 'activo' "
        query += "AND cv.estadistica = True "

        '//4) Filtros: Zona
        query += "AND cz.id_cliente_zona = " & idZona & " "

        If Not esCtaCte = "" Then
            query += "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "
        End If


        query += "AND ((date_part('year', cv.fec_comprobante_venta) > " & desdeFecha.Year & ") "
        query += "OR (date_part('month', cv.fec_comprobante_venta) >= " & desdeFecha.Month & " "
        query += "AND date_part('year', cv.fec_comprobante_venta) >= " & desdeFecha.Year & ")) "

        query += "AND ((date_part('year', cv.fec_comprobante_venta) < " & hastaFecha.Year & ") "
        query += "OR (date_part('month', cv.fec_comprobante_venta) <= " & hastaFecha.Month & " "
        query += "AND date_part('year', cv.fec_comprobante_venta) <= " & hastaFecha.Year & ")) "

        '//AGRUPADO
        query += "GROUP BY "
        query += "replace("
        query += "replace("
        query += "replace("
        query += "replace("
        query += "to_char(cv.fec_comprobante_venta, 'MON') "
        query += ",'JAN','ENE')"
        query += ",'APR','ABR')"
        query += ",'AUG','AGO')"
        query += ",'DEC','DIC')"
        query += "|| '/' || "
        query += "to_char(cv.fec_comprobante_venta, 'yy'), "
        query += "to_char(cv.fec_comprobante_venta, 'yy') "
        query += "|| '/' || "
        query += "to_char(cv.fec_comprobante_venta,'MM') "

        '//ORDENADO
        query += "ORDER BY "

        query += "to_char(cv.fec_comprobante_venta, 'yy') "
        query += "|| '/' || "
        query += "to_char(cv.fec_comprobante_venta,'MM') "

        getEvolucionVentas_x_Zona_Dataset = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Totals the IVA of all active invoices whose type is included in the IVA book, between two
    ''' days of the accounting date (fec_contab) rather than the invoice date. Both dates are
    ''' required, because an empty string reaches CDate and throws InvalidCastException. The IVA
    ''' percentage is applied to quantity × net after both percentages.
    ''' </summary>
    Function getImporteTotaLIVA(fechaDesde As String, fechaHasta As String) As Double

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "

        query += "SUM(icv.porc_iva_item_comprobante_venta * "
        query += "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "+ "
        query += "(cv.porc_desc_comprobante_venta * "
        query += "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "/ 100) ) "
        query += "/ 100) "
        query += " AS ""Total"" "

        query += "FROM Items_Comprobantes_Ventas AS icv, "
        query += "Comprobantes_Ventas AS cv, "
        query += "Tipos_Comprobantes_Ventas AS tcv "

        query += "WHERE icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query += "AND cv.estado_comprobante_venta = 'activo' "
        query += "AND cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query += "AND tcv.se_incluye_en_libro_iva = True "

        '//Filtro DateTimePicker: Desde - Hasta:
        fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") + " 00:00:00"
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") + " 23:59:59"
        query += "AND (cv.fec_contab_comprobante_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "


        conPostgreSQL.consultas(query)

        ' This overload has no estaVacio check. SUM without GROUP BY always returns one row, whose
        ' value is NULL when no invoice matches.
        getImporteTotaLIVA = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Total"))

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Total of one invoice: net after both percentages, plus IVA, plus internal taxes, plus the
    ''' invoice's percepciones. The invoice state is not checked.
    ''' </summary>
    Function getImporteTotalComprobante(idComprobante As Long) As Double

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) "
        query += "+ "
        query += "((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "+ "
        query += "(cv.porc_desc_comprobante_venta * ((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "/ 100) )"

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

        '//CAMBIO PARA INCLUIR PERCEPCION POR COMPROBANTE
        query += "+ "
        ' The percepción subquery sits outside the SUMs and refers to the grouped
        ' cv.id_comprobante_venta, so it is added once per invoice, not once per item. Items
        ' totalling 242 with percepciones of 30 give 272. Coalesce adds 0 when the invoice has
        ' none. An invoice with no items forms no group and returns no row.
        query += "Coalesce( "
        query += "(SELECT SUM(pcv.imp_percepcion) "
        query += "FROM percepciones_x_comprobantes_ventas AS pcv "
        query += "WHERE pcv.fk_id_comprobante_venta = cv.id_comprobante_venta) "
        query += ", 0 ) "

        query += " AS ""Importe"" "
        query += "FROM Items_Comprobantes_Ventas AS icv, "
        query += "Comprobantes_Ventas AS cv "
        query += "WHERE icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query += "AND icv.fk_id_comprobante_venta = " & idComprobante & " "
        query += "GROUP BY cv.id_comprobante_venta "
        conPostgreSQL.consultas(query)

        getImporteTotalComprobante = conPostgreSQL.getCampo("Importe")


        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Sums, for items whose alícuota code is '1', the line net after both percentages plus
    ''' internal taxes. IDItem 0 means all items of the invoice. getImporteOperacionesExentas does
    ''' the same for code '2'. getImporteNetoGravadoComprobante covers every other code, without
    ''' internal taxes. Together the three split an invoice's items by alícuota code.
    ''' </summary>
    Function getImporteTotalNoGravado(idComprobante As Long, Optional IDItem As Long = 0) As Double

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")


        query = "SELECT SUM( "
        query += "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "+ "
        query += "(cv.porc_desc_comprobante_venta * "
        query += "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "/ 100) ) "
        query += "+ "
        query += "(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta) "
        query += ") "

        query += " AS Importe "
        query += "FROM Items_Comprobantes_Ventas AS icv, "
        query += "Alicuotas_IVA AS ai, "
        query += "Comprobantes_Ventas AS cv "
        query += "WHERE icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query += "AND icv.fk_id_alicuota_iva = ai.id_alicuota_iva "
        ' cod_alicuota_iva is compared as quoted text, so the stored code must match '1' exactly.
        query += "AND ai.cod_alicuota_iva = '1' "
        query += "AND icv.fk_id_comprobante_venta = " & idComprobante & " "

        If Not IDItem = 0 Then
            query += "AND icv.id_item_comprobante_venta = " & IDItem & " "
        End If


        conPostgreSQL.consultas(query)

        getImporteTotalNoGravado = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))

        conPostgreSQL.closeConection()

    End Function

    Function getImporteOperacionesExentas(idComprobante As Long) As Double

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT SUM( "
        query += "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "+ "
        query += "(cv.porc_desc_comprobante_venta * "
        query += "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "/ 100) ) "
        query += "+ "
        query += "(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta) "
        query += ") "

        query += " AS Importe "
        query += "FROM Items_Comprobantes_Ventas AS icv, "
        query += "Alicuotas_IVA AS ai, "
        query += "Comprobantes_Ventas AS cv "
        query += "WHERE icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query += "AND icv.fk_id_alicuota_iva = ai.id_alicuota_iva "
        query += "AND ai.cod_alicuota_iva = '2' "

        query += "AND icv.fk_id_comprobante_venta = " & idComprobante & " "

        conPostgreSQL.consultas(query)

        getImporteOperacionesExentas = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))

        conPostgreSQL.closeConection()

    End Function

    Function getImporteTotalTributos(idComprobante As Long, Optional IDItem As Long = 0) As Double

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT SUM( "
        query += "(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta) "
        query += ") "

        query += " AS Importe "
        query += "FROM Items_Comprobantes_Ventas AS icv, "
        query += "Comprobantes_Ventas AS cv "
        query += "WHERE icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query += "AND icv.fk_id_comprobante_venta = " & idComprobante & " "
        ' Only items that reference a tributo are summed. Items whose fk_id_tributo is 0 or NULL
        ' are left out, because NULL > 0 is not true.
        query += "AND icv.fk_id_tributo > 0 "
        If Not IDItem = 0 Then
            query += "AND icv.id_item_comprobante_venta = " & IDItem & " "
        End If

        conPostgreSQL.consultas(query)

        getImporteTotalTributos = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))

        conPostgreSQL.closeConection()

    End Function


    ''' <summary>
    ''' Net of the items whose alícuota code is neither '1' nor '2', after both percentages and
    ''' without internal taxes. Example: 2 × 50 with item -10% and invoice 0% gives 100 - 10 = 90.
    ''' IDItem 0 means all items.
    ''' </summary>
    Function getImporteNetoGravadoComprobante(idComprobante As Long, Optional IDItem As Long = 0) As Double

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "

        query += "SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "+ "
        query += "(cv.porc_desc_comprobante_venta * "
        query += "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "/ 100) ) "
        query += " AS ""Importe"" "

        query += "FROM Items_Comprobantes_Ventas AS icv, "
        query += "Alicuotas_IVA AS ai, "
        query += "Comprobantes_Ventas AS cv "
        query += "WHERE icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query += "AND icv.fk_id_alicuota_iva = ai.id_alicuota_iva "
        query += "AND (ai.cod_alicuota_iva <> '2' AND ai.cod_alicuota_iva <> '1') "

        query += "AND icv.fk_id_comprobante_venta = " & idComprobante & " "

        If Not IDItem = 0 Then
            query += "AND icv.id_item_comprobante_venta = " & IDItem & " "
        End If

        conPostgreSQL.consultas(query)

        getImporteNetoGravadoComprobante = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Overload picked by argument type: a Long id selects this per-invoice version, and two
    ''' Strings select the date version above. It applies no state or IVA-book condition.
    ''' </summary>
    Function getImporteTotaLIVA(idComprobante As Long, Optional IDItem As Long = 0) As Double

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "

        query += "SUM(icv.porc_iva_item_comprobante_venta * "
        query += "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "+ "
        query += "(cv.porc_desc_comprobante_venta * "
        query += "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "/ 100) ) "
        query += "/ 100)           "

        query += " AS ""Importe"" "

        query += "FROM Items_Comprobantes_Ventas AS icv, "
        query += "Comprobantes_Ventas AS cv "
        query += "WHERE icv.fk_id_comprobante_venta = cv.id_comprobante_venta "

        query += "AND icv.fk_id_comprobante_venta = " & idComprobante & " "

        If Not IDItem = 0 Then
            query += "AND icv.id_item_comprobante_venta = " & IDItem & " "
        End If

        conPostgreSQL.consultas(query)

        getImporteTotaLIVA = conPostgreSQL.getCampo("Importe")

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Net of one invoice after both percentages, counted only while the invoice is 'activo'. For
    ''' any other state SUM finds no rows, and the single row it returns holds NULL.
    ''' </summary>
    Function getImporteNetoComprobante(idComprobante As Long) As Double

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "

        query += "SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "+ "
        query += "(cv.porc_desc_comprobante_venta * "
        query += "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "/ 100) ) "
        query += " AS Importe "

        query += "FROM Items_Comprobantes_Ventas AS icv, "
        query += "Comprobantes_Ventas AS cv "
        query += "WHERE icv.fk_id_comprobante_venta = cv.id_comprobante_venta "

        query += "AND icv.fk_id_comprobante_venta = " & idComprobante & " "
        query += "AND cv.estado_comprobante_venta = 'activo' "

        conPostgreSQL.consultas(query)

        getImporteNetoComprobante = (conPostgreSQL.getCampo("Importe"))

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Adds up net, IVA, internal taxes and percepciones of active invoices that generate current
    ''' account. esNC selects credit-note types or the other types. idCliente 0 means all clients.
    ''' Each of the four parts is wrapped in ABS separately, so negative parts add as magnitudes: a
    ''' net of -100 with IVA of -21 gives 121.
    ''' </summary>
    Function traerImporteComprobantes_Ventas_x_Cliente_HastaFecha(idCliente As Long, esNC As Boolean, esCtaCte As String, Optional fechaHasta As String = "", Optional strNoIncluirNCEnImporteFinal As String = "", Optional strFechaTipo As String = "COMPROBANTE") As Double

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "

        query += " ABS( "
        query += " SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) "
        query += "+ "
        query += "((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "+ "
        query += "(cv.porc_desc_comprobante_venta * ((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "/ 100) )"
        query += ") "

        query += "+ "

        query += " ABS( "
        query += "SUM(icv.porc_iva_item_comprobante_venta * "
        query += "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "+ "
        query += "(cv.porc_desc_comprobante_venta * "
        query += "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "/ 100) ) "
        query += "/ 100) "
        query += ") "

        query += "+ "

        query += " ABS( "
        query += "(SUM(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta)) "
        query += ") "
        query += "+ "
        'Ticket 1417: se pasa a contemplar percepciones cargadas en el comprobante.
        query += " ABS( "
        query += "Coalesce( "
        ' This scalar subquery runs once per item row and must return at most one percepción row
        ' per invoice; PostgreSQL raises an error if it finds more. It yields the percepción only on
        ' the invoice's lowest item id, so each invoice adds it once. Coalesce turns an invoice with
        ' no percepción into 0.
        query += "SUM((SELECT SUM(pcv.imp_percepcion) "
        query += "FROM percepciones_x_comprobantes_ventas AS pcv "
        query += "WHERE pcv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query += "AND icv.id_item_comprobante_venta = (SELECT MIN(icv2.id_item_comprobante_venta) FROM Items_Comprobantes_Ventas AS icv2 WHERE icv2.fk_id_comprobante_venta = cv.id_comprobante_venta))) "
        query += ", 0 ) "
        query += ") "

        query += " AS ""Importe"" "
        query += "FROM Items_Comprobantes_Ventas AS icv, "
        query += "Comprobantes_Ventas AS cv, "
        query += "Tipos_Comprobantes_Ventas AS tcv "
        query += "WHERE icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query += "AND cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query += "AND cv.estado_comprobante_venta = 'activo' "

        query += "AND cv.genera_cta_cte = True "

        ' The client filter is skipped for 0. The next line writes esNC through LCase, so True
        ' becomes the quoted text 'true', which PostgreSQL compares with the boolean es_nc column.
        If Not idCliente = 0 Then
            query += "AND cv.fk_id_cliente = " & idCliente & " "
        End If

        '//CAMBIO
        query += "AND tcv.es_nc = '" & LCase(esNC) & "' "

        '//Le pasó el strNoIncluirNCEnImporteFinal = "" para NO incluir las NC en las liquidaciones a terceros
        If Not strNoIncluirNCEnImporteFinal = "True" Then
            ' Only the exact text "True" keeps invoices listed in
            ' Notas_Creditos_Ventas_en_recibos. Any other value, including the default "", removes
            ' them from the total.
            query += "AND cv.id_comprobante_venta NOT IN "
            query += "(SELECT ncvr.fk_id_comprobante_venta "
            query += "FROM Notas_Creditos_Ventas_en_recibos AS ncvr) "
        End If

        '//CAMBIO 
        If Not esCtaCte = "" Then
            query += "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        '//3.4) Filtro DateTimePicker: Desde - Hasta:
        If Not fechaHasta = "" Then
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") + " 00:00:00"

            ' strFechaTipo picks the date column that bounds the sum: accounting, due or invoice
            ' date. Each bound is <= midnight at the start of fechaHasta, so invoices later on
            ' that day are excluded. An unrecognized value adds no date condition at all.
            Select Case strFechaTipo
                Case "CONTABILIZACION"
                    query += "AND (cv.fec_contab_comprobante_venta <= '" & fechaHasta & "') "
                Case "VENCIMIENTO"
                    query += "AND (cv.fec_venc_comprobante_venta <= '" & fechaHasta & "') "
                Case "COMPROBANTE"
                    query += "AND (cv.fec_comprobante_venta <= '" & fechaHasta & "') "
            End Select

        End If

        conPostgreSQL.consultas(query)

        If Not conPostgreSQL.estaVacio Then
            traerImporteComprobantes_Ventas_x_Cliente_HastaFecha = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporteComprobantes_Ventas_x_Cliente_HastaFecha = 0
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Same amount as the method above, for one client's invoices in one calendar month and year of
    ''' the invoice date. Here the client filter is always added, and invoices listed in
    ''' Notas_Creditos_Ventas_en_recibos are always excluded. Percepciones are counted once per
    ''' invoice through its lowest item id, as in
    ''' traerImporteComprobantes_Ventas_x_Cliente_HastaFecha.
    ''' </summary>
    Function traerImporteComprobantes_Ventas_x_Cliente_PorMes(idCliente As Long, esNC As Boolean, esCtaCte As String, Mes As Integer, Anio As Integer) As Double

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "

        query += " ABS( "
        query += " SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) "
        query += "+ "
        query += "((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "+ "
        query += "(cv.porc_desc_comprobante_venta * ((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "/ 100) )"
        query += ") "

        query += "+ "

        query += " ABS( "
        query += "SUM(icv.porc_iva_item_comprobante_venta * "
        query += "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "+ "
        query += "(cv.porc_desc_comprobante_venta * "
        query += "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "/ 100) ) "
        query += "/ 100) "
        query += ") "

        query += "+ "

        query += " ABS( "
        query += "(SUM(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta)) "
        query += ") "
        query += "+ "
        'Ticket 1417: se pasa a contemplar percepciones cargadas en el comprobante.
        query += " ABS( "
        query += "Coalesce( "
        query += "SUM((SELECT SUM(pcv.imp_percepcion) "
        query += "FROM percepciones_x_comprobantes_ventas AS pcv "
        query += "WHERE pcv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query += "AND icv.id_item_comprobante_venta = (SELECT MIN(icv2.id_item_comprobante_venta) FROM Items_Comprobantes_Ventas AS icv2 WHERE icv2.fk_id_comprobante_venta = cv.id_comprobante_venta))) "
        query += ", 0 ) "
        query += ") "

        query += " AS ""Importe"" "
        query += "FROM Items_Comprobantes_Ventas AS icv, "
        query += "Comprobantes_Ventas AS cv, "
        query += "Tipos_Comprobantes_Ventas AS tcv "
        query += "WHERE icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query += "AND cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query += "AND cv.estado_comprobante_venta = 'activo' "
        query += "AND cv.fk_id_cliente = " & idCliente & " "

        '//CAMBIO
        query += "AND tcv.es_nc = '" & LCase(esNC) & "' "

        'Ticket 1417: se pasa a contemplar comprobantes que afectan a cuenta corriente.
        query += "AND cv.genera_cta_cte = True "

        query += "AND cv.id_comprobante_venta NOT IN "
        query += "(SELECT ncvr.fk_id_comprobante_venta "
        query += "FROM Notas_Creditos_Ventas_en_recibos AS ncvr) "

        '//CAMBIO 
        If Not esCtaCte = "" Then
            query += "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        ' Year and month are compared as exact values, so the whole month counts whatever the day
        ' or time of the invoice.
        query += "AND date_part('year', cv.fec_comprobante_venta) = " & Anio & " "
        query += "AND date_part('month', cv.fec_comprobante_venta) = " & Mes & " "

        conPostgreSQL.consultas(query)

        If Not conPostgreSQL.estaVacio Then
            traerImporteComprobantes_Ventas_x_Cliente_PorMes = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporteComprobantes_Ventas_x_Cliente_PorMes = 0
        End If
        conPostgreSQL.closeConection()

    End Function


    ''' <summary>
    ''' Reads id_item_comprobante_venta from the current row held by conPostgreSQL. Among this
    ''' class's queries only MaximoValor yields a column with this name. The other getters below
    ''' need a result whose columns have the raw table names, and the queries here alias their
    ''' columns instead.
    ''' </summary>
    Function getid_item_comprobante_venta() As Long
        getid_item_comprobante_venta = (conPostgreSQL.getCampo("id_item_comprobante_venta"))
    End Function

    Function getcan_item_comprobante_venta() As Double
        getcan_item_comprobante_venta = (conPostgreSQL.getCampo("can_item_comprobante_venta"))
    End Function

    Function getimp_neto_item_comprobante_venta() As Double
        getimp_neto_item_comprobante_venta = (conPostgreSQL.getCampo("imp_neto_item_comprobante_venta"))
    End Function

    Function getporc_iva_item_comprobante_venta() As Double
        getporc_iva_item_comprobante_venta = (conPostgreSQL.getCampo("porc_iva_item_comprobante_venta"))
    End Function

    Function getimp_int_item_comprobante_venta() As Double
        getimp_int_item_comprobante_venta = (conPostgreSQL.getCampo("imp_int_item_comprobante_venta"))
    End Function

    Function getporc_desc_item_comprobante_venta() As Double
        getporc_desc_item_comprobante_venta = (conPostgreSQL.getCampo("porc_desc_item_comprobante_venta"))
    End Function

    ''' <summary>
    ''' siguiente, estaVacio, primero and CantidadRegistros pass through to the cursor on
    ''' conPostgreSQL. They act on the result of the last consultas call, whichever method made it.
    ''' </summary>
    Function siguiente() As Boolean
        siguiente = conPostgreSQL.Siguiente
    End Function

    Function estaVacio() As Boolean
        estaVacio = conPostgreSQL.estaVacio
    End Function

    Sub primero()
        conPostgreSQL.Primero()
    End Sub

    Function CantidadRegistros() As Long
        CantidadRegistros = conPostgreSQL.TotalFilas
    End Function

    ''' <summary>
    ''' Standard cost of one item: quantity × cost × currency factor, so 3 × 40 × 1.5 = 180. The
    ''' item counts only if its invoice is active and its client and type rows exist. Otherwise the
    ''' SUM is NULL.
    ''' </summary>
    Function traerImporteCostoEstandar(idItem As Long) As Double

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        '//1) Cargo el SELECT:
        query = "SELECT "

        'COSTO ESTANDAR
        query += "SUM(icv.can_item_comprobante_venta * icv.costo_item_comprobante_venta * icv.imp_moneda_costo_item_comprobante_venta) "

        query += "AS ""Importe"" "

        '//1) Cargo el SELECT:
        query += "FROM Comprobantes_Ventas AS cv, "
        query += "Clientes AS c, "
        query += "Tipos_Comprobantes_Ventas AS tcv, "
        query += "Items_Comprobantes_Ventas AS icv "

        '//2) Uno las demas tablas a mi tabla principal (Comprobantes_Ventas):
        query += "WHERE icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query += "AND cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query += "AND cv.fk_id_cliente = c.id_cliente "
        query += "AND cv.estado_comprobante_venta = 'activo' "

        '//5) Filtros:
        query += "AND icv.id_item_comprobante_venta = " & idItem & " "

        conPostgreSQL.consultas(query)

        If Not conPostgreSQL.estaVacio Then
            traerImporteCostoEstandar = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporteCostoEstandar = 0
        End If

        conPostgreSQL.closeConection()

    End Function

    Function traerImporteBrutoPorItemConIVA(idItem As Long, sinIVA As Boolean) As Double

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        '//1) Cargo el SELECT:
        query = "SELECT "

        'IMPORTE BRUTO
        query += "SUM( "
        query += "(icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) "
        query += "+ "
        query += "((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100) "
        query += "+ "
        ' sinIVA False puts the item IVA into each line before the invoice percentage is applied.
        ' Example: 2 × 50, item 0%, IVA 21, tax 5 gives a line of 100 + 21 + 10 = 131, and an
        ' invoice at -10% adds -13.1, for 117.9. With sinIVA True the result is 110 - 11 = 99.
        If sinIVA = False Then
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
        If sinIVA = False Then
            query += "((icv.porc_iva_item_comprobante_venta * ((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)+((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100))) / 100) "
            query += "+ "
        End If
        query += "(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta) "
        query += ") "
        query += "* cv.porc_desc_comprobante_venta /100 "
        query += ") "
        query += "AS ""Importe"" "


        '//1) Cargo el SELECT:
        query += "FROM Comprobantes_Ventas AS cv, "
        query += "Clientes AS c, "
        query += "Tipos_Comprobantes_Ventas AS tcv, "
        query += "Items_Comprobantes_Ventas AS icv "

        '//2) Uno las demas tablas a mi tabla principal (Comprobantes_Ventas):
        query += "WHERE icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query += "AND cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query += "AND cv.fk_id_cliente = c.id_cliente "
        query += "AND cv.estado_comprobante_venta = 'activo' "

        '//5) Filtros:
        query += "AND icv.id_item_comprobante_venta = " & idItem & " "

        conPostgreSQL.consultas(query)

        If Not conPostgreSQL.estaVacio Then
            traerImporteBrutoPorItemConIVA = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporteBrutoPorItemConIVA = 0
        End If

        conPostgreSQL.closeConection()


    End Function

    ''' <summary>
    ''' Returns one total for the same filters as getEvolucionVentas_x_Cliente_Dataset: the same
    ''' month range, active invoices marked estadistica, and product tables only when marca, rubro
    ''' or type is set. It can therefore be shown next to the monthly rows. idCliente 0 totals all
    ''' clients.
    ''' </summary>
    Function getTotalEvolucionVentas_x_Cliente(esCtaCte As String,
                                               desdeFecha As Date,
                                               hastaFecha As Date,
                                               Optional idCliente As Long = 0,
                                               Optional idMarca As Long = 0,
                                               Optional idRubro As Long = 0,
                                               Optional porImporte As String = "",
                                               Optional idTipo As Long = 0) As Double

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        '//1) Cargo el SELECT:
        query = "SELECT "

        ' porImporte is text here; an empty value selects quantity, otherwise it is converted to
        ' Boolean to choose between amount and quantity.
        If porImporte <> "" AndAlso CBool(porImporte) = True Then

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
            query += "(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta) "
            query += ") "
            query += "* cv.porc_desc_comprobante_venta /100 "
            query += ") "

        Else

            query += "SUM(icv.can_item_comprobante_venta) "

        End If
        query += "AS ""Total"" "

        query += "FROM Comprobantes_Ventas AS cv, "
        query += "Tipos_Comprobantes_Ventas AS tcv, "
        If idMarca <> 0 Or idRubro <> 0 Or idTipo <> 0 Then
            query += "productos_x_items_comprobantes_ventas AS picv, "
            query += "productos AS p, "

        End If
        query += "Clientes AS c, "
        query += "Items_Comprobantes_Ventas AS icv "

        '//2) Uno las demas tablas a mi tabla principal (Comprobantes_Ventas):
        query += "WHERE icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query += "AND cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query += "AND cv.fk_id_cliente = c.id_cliente "
        query += "AND cv.estado_comprobante_venta = 'activo' "
        query += "AND cv.estadistica = True "

        If idMarca <> 0 Or idRubro <> 0 Or idTipo <> 0 Then
            query += "AND picv.fk_id_item_comprobante_venta = icv.id_item_comprobante_venta "
            query += "AND picv.fk_id_producto = p.id_producto  "

        End If
        '//4) Filtros:
        If idMarca <> 0 Then
            query += "AND p.fk_id_producto_marca = " & idMarca & " "
        End If

        If idRubro <> 0 Then
            query += "AND p.fk_id_producto_rubro = " & idRubro & " "
        End If

        If idTipo <> 0 Then
            query += "AND p.fk_id_producto_tipo = " & idTipo & " "
        End If

        '//3.1) Filtro CheckBox: esCtaCte
        If esCtaCte <> "" Then
            query += "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        query += "AND ((date_part('year', cv.fec_comprobante_venta) > " & desdeFecha.Year & ") "
        query += "OR (date_part('month', cv.fec_comprobante_venta) >= " & desdeFecha.Month & " "
        query += "AND date_part('year', cv.fec_comprobante_venta) >= " & desdeFecha.Year & ")) "

        query += "AND ((date_part('year', cv.fec_comprobante_venta) < " & hastaFecha.Year & ") "
        query += "OR (date_part('month', cv.fec_comprobante_venta) <= " & hastaFecha.Month & " "
        query += "AND date_part('year', cv.fec_comprobante_venta) <= " & hastaFecha.Year & ")) "

        If Not idCliente = 0 Then
            query += "AND c.id_cliente = " & idCliente & " "
        End If

        conPostgreSQL.consultas(query)

        If Not conPostgreSQL.estaVacio Then
            getTotalEvolucionVentas_x_Cliente = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Total"))
        Else
            getTotalEvolucionVentas_x_Cliente = 0
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' No return type is declared, so the function returns Object. The zone condition is always
    ''' added, like in getEvolucionVentas_x_Zona_Dataset, but cv.estadistica is not required here.
    ''' </summary>
    Function getTotalEvolucionVentas_x_Zona(esCtaCte As String,
                                               desdeFecha As Date,
                                               hastaFecha As Date,
                                               Optional idZona As Long = 0)

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        '//1) Cargo el SELECT:
        query = "SELECT "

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
        query += "(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta) "
        query += ") "
        query += "* cv.porc_desc_comprobante_venta /100 "
        query += ") "

        query += "AS ""Total"" "
        query += "FROM Comprobantes_Ventas AS cv, "
        query += "Tipos_Comprobantes_Ventas AS tcv, "

        query += "Clientes AS c, "
        query += "Items_Comprobantes_Ventas AS icv "

        '//2) Uno las demas tablas a mi tabla principal (Comprobantes_Ventas):
        query += "WHERE icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query += "AND cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query += "AND cv.fk_id_cliente = c.id_cliente "
        query += "AND cv.estado_comprobante_venta = 'activo' "

        ' Matches clients in idZona, including the default 0, since there is no If around this
        ' condition.
        query += "AND c.fk_id_cliente_zona = " & idZona & " "
        '//3.1) Filtro CheckBox: esCtaCte
        If esCtaCte <> "" Then
            query += "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        query += "AND ((date_part('year', cv.fec_comprobante_venta) > " & desdeFecha.Year & ") "
        query += "OR (date_part('month', cv.fec_comprobante_venta) >= " & desdeFecha.Month & " "
        query += "AND date_part('year', cv.fec_comprobante_venta) >= " & desdeFecha.Year & ")) "

        query += "AND ((date_part('year', cv.fec_comprobante_venta) < " & hastaFecha.Year & ") "
        query += "OR (date_part('month', cv.fec_comprobante_venta) <= " & hastaFecha.Month & " "
        query += "AND date_part('year', cv.fec_comprobante_venta) <= " & hastaFecha.Year & ")) "

        conPostgreSQL.consultas(query)

        If Not conPostgreSQL.estaVacio Then
            getTotalEvolucionVentas_x_Zona = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Total"))
        Else
            getTotalEvolucionVentas_x_Zona = 0
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Variant bounded by due date (fec_venc) at &lt;= midnight of fechaHasta. The client is always
    ''' filtered, and invoices listed in Notas_Creditos_Ventas_en_recibos are always excluded. The
    ''' four parts are still added as separate ABS values.
    ''' </summary>
    Function traerImporteComprobantes_Ventas_x_Cliente_HastaFechaVencimiento(idCliente As Long, esNC As Boolean, Optional fechaHasta As String = "", Optional esCtaCte As String = "") As Double

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "

        query += " ABS( "
        query += " SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) "
        query += "+ "
        query += "((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "+ "
        query += "(cv.porc_desc_comprobante_venta * ((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "/ 100) )"
        query += ") "

        query += "+ "

        query += " ABS( "
        query += "SUM(icv.porc_iva_item_comprobante_venta * "
        query += "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "+ "
        query += "(cv.porc_desc_comprobante_venta * "
        query += "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "/ 100) ) "
        query += "/ 100) "
        query += ") "

        query += "+ "

        query += " ABS( "
        query += "(SUM(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta)) "
        query += ") "
        query += "+ "
        'Ticket 1417: se pasa a contemplar percepciones cargadas en el comprobante.
        query += " ABS( "
        query += "Coalesce( "
        query += "SUM((SELECT SUM(pcv.imp_percepcion) "
        query += "FROM percepciones_x_comprobantes_ventas AS pcv "
        query += "WHERE pcv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query += "AND icv.id_item_comprobante_venta = (SELECT MIN(icv2.id_item_comprobante_venta) FROM Items_Comprobantes_Ventas AS icv2 WHERE icv2.fk_id_comprobante_venta = cv.id_comprobante_venta))) "
        query += ", 0 ) "
        query += ") "

        query += " AS ""Importe"" "
        query += "FROM Items_Comprobantes_Ventas AS icv, "
        query += "Comprobantes_Ventas AS cv, "
        query += "Tipos_Comprobantes_Ventas AS tcv "
        query += "WHERE icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query += "AND cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query += "AND cv.estado_comprobante_venta = 'activo' "

        ' With no If around it, idCliente 0 matches only invoices whose client id is 0. The
        ' following line writes esNC through LCase, giving 'true' or 'false' for es_nc.
        query += "AND cv.fk_id_cliente = " & idCliente & " "

        '//CAMBIO
        query += "AND tcv.es_nc = '" & LCase(esNC) & "' "

        'Ticket 1417: se imputa esto para que se contemplen comprobantes que afectan a cuenta corriente.
        query += "AND cv.genera_cta_cte = True "


        query += "AND cv.id_comprobante_venta NOT IN "
        query += "(SELECT ncvr.fk_id_comprobante_venta "
        query += "FROM Notas_Creditos_Ventas_en_recibos AS ncvr) "

        '//CAMBIO 
        If Not esCtaCte = "" Then
            query += "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        If Not fechaHasta = "" Then
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") + " 00:00:00"
            query += "AND (cv.fec_venc_comprobante_venta <= '" & fechaHasta & "') "
        End If


        conPostgreSQL.consultas(query)

        If Not conPostgreSQL.estaVacio Then
            traerImporteComprobantes_Ventas_x_Cliente_HastaFechaVencimiento = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporteComprobantes_Ventas_x_Cliente_HastaFechaVencimiento = 0
        End If
        conPostgreSQL.closeConection()

    End Function


    ''' <summary>
    ''' Monthly totals by DGR activity, client IVA situation and invoice province. It uses the month
    ''' and year of the accounting date and only invoice types in the IVA book. Total is net after
    ''' both percentages, without IVA or internal taxes, so 2 × 50 at item -10% and invoice 0% gives
    ''' 90. Only combinations with sales produce rows.
    ''' </summary>
    Function getLiquidacionesActividadesDGR_DataSet(Mes As Integer, Anio As Integer) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        '//1) Cargo el SELECT:
        query = "SELECT "

        query += "aldgr.cod_actividad_liquidacion_dgr AS ""Código"", "
        query += "aldgr.des_actividad_liquidacion_dgr AS ""Detalle"", "

        query += "ti.des_tipo_iva AS ""Sit. IVA"", "
        query += "prov.des_provincia AS ""Provincia"", "

        query += "SUM( "
        query += "(icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) "
        query += "+ "
        query += "((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100) "
        query += ") "

        query += " + "
        query += "SUM( "
        query += "( "
        query += "(icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) "
        query += "+ "
        query += "((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100) "
        query += ") "
        query += "* cv.porc_desc_comprobante_venta /100 "
        query += ") "

        query += "AS ""Total"" "

        query += "FROM Items_Comprobantes_Ventas AS icv, "
        query += "Comprobantes_Ventas AS cv, "
        query += "provincias as prov, "
        query += "Clientes AS c, "
        query += "tipos_iva AS ti, "
        query += "Tipos_Comprobantes_Ventas AS tcv, "
        query += "Actividades_Liquidacion_DGR AS aldgr "

        query += "WHERE icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query += "AND cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query += "AND cv.fk_id_provincia = prov.id_provincia "
        query += "AND cv.fk_id_cliente = c.id_cliente "
        query += "AND c.fk_id_tipo_iva = ti.id_tipo_iva "
        query += "AND cv.estado_comprobante_venta = 'activo' "
        query += "AND icv.fk_id_actividad_liquidacion_dgr = aldgr.id_actividad_liquidacion_dgr "
        ' The accounting date, not the invoice date, places an invoice in a month. An invoice
        ' dated at the end of one month but posted in the next counts in the next.
        query += "AND date_part('month', cv.fec_contab_comprobante_venta) = " & Mes & " "
        query += "AND date_part('year', cv.fec_contab_comprobante_venta) = " & Anio & " "
        query += "AND tcv.se_incluye_en_libro_iva = True "

        query += "GROUP BY "
        query += "aldgr.cod_actividad_liquidacion_dgr, "
        query += "aldgr.des_actividad_liquidacion_dgr, "
        query += "ti.des_tipo_iva, "
        query += "prov.des_provincia "

        getLiquidacionesActividadesDGR_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Same totals as the DGR version, grouped by IVA activity and client IVA situation, without
    ''' province.
    ''' </summary>
    Function getLiquidacionesActividadesIVA_DataSet(Mes As Integer, Anio As Integer) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        '//1) Cargo el SELECT:
        query = "SELECT "

        query += "aliva.cod_actividad_liquidacion_iva AS ""Código"", "
        query += "aliva.des_actividad_liquidacion_iva AS ""Detalle"", "

        query += "ti.des_tipo_iva AS ""Sit. IVA"", "

        query += "SUM( "
        query += "(icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) "
        query += "+ "
        query += "((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100) "
        query += ") "

        query += " + "
        query += "SUM( "
        query += "( "
        query += "(icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) "
        query += "+ "
        query += "((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100) "
        query += ") "
        query += "* cv.porc_desc_comprobante_venta /100 "
        query += ") "

        query += "AS ""Total"" "

        query += "FROM Items_Comprobantes_Ventas AS icv, "
        query += "Comprobantes_Ventas AS cv, "
        query += "Clientes AS c, "
        query += "tipos_iva AS ti, "
        query += "Tipos_Comprobantes_Ventas AS tcv, "
        query += "Actividades_Liquidacion_IVA AS aliva "

        query += "WHERE icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query += "AND cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query += "AND cv.estado_comprobante_venta = 'activo' "
        query += "AND icv.fk_id_actividad_liquidacion_iva = aliva.id_actividad_liquidacion_iva "
        query += "AND cv.fk_id_cliente = c.id_cliente "
        query += "AND c.fk_id_tipo_iva = ti.id_tipo_iva "
        'Se filtra por la fecha de contabilización
        query += "AND date_part('month', cv.fec_contab_comprobante_venta) = " & Mes & " "
        query += "AND date_part('year', cv.fec_contab_comprobante_venta) = " & Anio & " "
        query += "AND tcv.se_incluye_en_libro_iva = True "

        query += "GROUP BY "
        query += "aliva.cod_actividad_liquidacion_iva, "
        query += "aliva.des_actividad_liquidacion_iva, "
        query += "ti.des_tipo_iva "

        getLiquidacionesActividadesIVA_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function


    ''' <summary>
    ''' Accounting detail per item, with imputation account, plan-de-cuenta, client IVA situation
    ''' and province, per-unit net, IVA and their sum. Every join is inner, so each item needs its
    ''' imputation and plan-de-cuenta rows. Filters include plan, account, IVA rate, branch, type,
    ''' client and number.
    ''' </summary>
    Function getItems_Comprobantes_Ventas_Contable_DataSet(ByVal esCtaCte As String,
                                                  Optional ByVal fechaDesde As String = "",
                                                  Optional ByVal fechaHasta As String = "",
                                                  Optional ByVal strTiposFechas As String = "",
                                                  Optional ByVal FiltroNroComprobanteCompra As String = "",
                                                  Optional ByVal FiltroCliente As String = "",
                                                  Optional ByVal idTipoComprobante As Long = 0,
                                                  Optional ByVal strComprobanteSINO As String = "",
                                                  Optional dblAlicuotaIVA As Double = -1,
                                                  Optional ByVal nroSuc As Long = 0,
                                                  Optional ByVal idPlanCuenta As Long = 0,
                                                  Optional ByVal idCuenta As Long = 0) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        '//1) Cargo el SELECT:
        query = "SELECT "
        query &= "cv.id_comprobante_venta AS ""ID"", "
        query &= "icv.id_item_comprobante_venta AS ""IDItem"", "
        query &= "cv.fec_comprobante_venta AS ""Fecha"", "
        query &= "tcv.des_tipo_comprobante_venta "
        query &= "|| ' ' || "
        query &= "(((repeat('0', 4 - length(text(cv.nro_suc_comprobante_venta))) || cv.nro_suc_comprobante_venta) "
        query &= "|| '-') || "
        query &= "repeat('0', 8 - length(text(cv.nro_comprobante_venta)))) || cv.nro_comprobante_venta AS ""Comprobante"", "
        query &= "c.raz_soc_cliente AS ""Cliente"", "
        query &= "ciiv.des_cuenta_imputacion_item_venta AS ""Imputación"", "
        query &= "pc.des_plan_de_cuenta || ' ' || pc.cod_plan_de_cuenta AS ""Cuenta Contable"", "
        query &= "icv.can_item_comprobante_venta AS ""Cantidad"", "
        ' The UNION of the two lookups removes duplicates, and the result is used as one value. An
        ' item with only a concept or only a product shows that description. An item linked to
        ' both, with different texts, gives two rows, and PostgreSQL raises an error.
        query &= "((SELECT con.des_concepto_venta "
        query &= "FROM conceptos_x_items_comprobantes_ventas cicv, conceptos_ventas con "
        query &= "WHERE icv.id_item_comprobante_venta = cicv.fk_id_item_comprobante_venta "
        query &= "AND cicv.fk_id_concepto_venta = con.id_concepto_venta) "
        query &= "UNION "
        query &= "(SELECT p.des_producto "
        query &= "FROM productos_x_items_comprobantes_ventas picv, productos p "
        query &= "WHERE icv.id_item_comprobante_venta = picv.fk_id_item_comprobante_venta "
        query &= "AND picv.fk_id_producto = p.id_producto)) "
        query &= "AS ""Detalle"", "
        query &= "ti.des_tipo_iva AS ""Sit. IVA"", "
        query &= "pro.des_provincia AS ""Provincia"", "
        query &= " ((icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.imp_neto_item_comprobante_venta)) / 100) "
        query &= "+ "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100)) "
        query &= "As ""Neto"","
        query &= "(icv.porc_iva_item_comprobante_venta * "
        query &= " (((icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.imp_neto_item_comprobante_venta)) / 100) "
        query &= "+ "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100))) "
        query &= "/ 100)  as ""I.V.A."", "
        ' Total is per-unit Neto plus per-unit I.V.A., not multiplied by Cantidad. With the
        ' earlier figures, 85.5 + 17.955 = 103.455.
        query &= " ((icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.imp_neto_item_comprobante_venta)) / 100) "
        query &= "+ "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100)) "
        query &= "+ "
        query &= "(icv.porc_iva_item_comprobante_venta * "
        query &= " (((icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.imp_neto_item_comprobante_venta)) / 100) "
        query &= "+ "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100))) "
        query &= "/ 100)  as ""Total"", "
        query &= "o.des_operario AS ""Usuario"" "
        query &= "FROM Comprobantes_ventas AS cv, "
        query &= "Operarios AS o, "
        query &= "Tipos_Comprobantes_ventas AS tcv, "
        query &= "Provincias AS pro,"
        query &= "Clientes AS c,"
        query &= "tipos_iva AS ti, "
        query &= "Items_Comprobantes_ventas AS icv, "
        query &= "cuentas_imputacion_items_ventas AS ciiv, "
        query &= "planes_de_cuentas AS pc "
        '//2) Uno las demas tablas a mi tabla principal (Comprobantes_Ventas):
        query &= "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query &= "AND cv.fk_id_operario = o.id_operario "
        query &= "AND cv.fk_id_cliente = c.id_cliente "
        query &= "AND c.fk_id_tipo_iva = ti.id_tipo_iva "
        ' The province comes from the client (c.fk_id_provincia), while the DGR report takes it
        ' from the invoice.
        query &= "AND c.fk_id_provincia = pro.id_provincia "
        query &= "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query &= "AND icv.fk_id_cuenta_imputacion_item_venta = ciiv.id_cuenta_imputacion_item_venta "
        query &= "AND icv.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "


        '3.1.1) Filtro ComboBox: Plan de Cuentas
        If Not idPlanCuenta = 0 Then
            query &= "AND pc.id_plan_de_cuenta = " & idPlanCuenta & " "
        End If

        '3.1.2) Filtro ComboBox: Cuenta 
        If Not idCuenta = 0 Then
            query &= "AND ciiv.id_cuenta_imputacion_item_venta = " & idCuenta & " "
        End If


        '3.2.1) Filtro checkbox: % Iva
        If Not dblAlicuotaIVA = -1 Then
            query &= "AND icv.porc_iva_item_comprobante_venta = " & dblAlicuotaIVA.ToString(System.Globalization.CultureInfo.InvariantCulture) & " "
        End If

        '//3.1) Filtro TextBox: Nro. Sucursal
        If Not nroSuc = 0 Then
            query &= "AND cv.nro_suc_comprobante_venta = " & nroSuc & " "
        End If

        '//3.1) Filtro CheckBox: esCtaCte
        If esCtaCte <> "" Then
            query &= "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "
        End If


        '//3.2) Filtro ComboBox: Tipo Comprobante
        If Not idTipoComprobante = 0 Then
            Select Case strComprobanteSINO
                Case "SI"
                    query &= "AND cv.fk_id_tipo_comprobante_venta = " & idTipoComprobante & " "
                Case "NO"
                    query &= "AND cv.fk_id_tipo_comprobante_venta <> " & idTipoComprobante & " "
            End Select
        End If

        '//3.4) Filtro TextBox: Cliente
        If Not FiltroCliente = "" Then
            FiltroCliente = "%" & Replace(FiltroCliente, "'", "''") & "%"
            query += "AND ((c.raz_soc_cliente ILIKE '" & FiltroCliente & "') "
            query += "OR (c.nom_fan_cliente ILIKE '" & FiltroCliente & "')) "
        End If
        '//3.4) Filtro TextBox: Comprobante
        If Not FiltroNroComprobanteCompra = "" Then
            If util.esNumero(FiltroNroComprobanteCompra) Then
                query += "AND (cv.nro_comprobante_venta = " & FiltroNroComprobanteCompra & ") "
            End If
        End If

        '//3.5) Filtro DateTimePicker: Desde - Hasta:
        If Not fechaDesde = "" And Not fechaHasta = "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") + " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") + " 23:59:59"

            ' Only "COMPROBANTE" adds the date range. With both dates set and any other
            ' strTiposFechas value, no date condition is applied.
            Select Case strTiposFechas
                Case "COMPROBANTE"

                    query += "AND (cv.fec_comprobante_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "

            End Select
        End If

        query += "ORDER BY cv.fec_comprobante_venta"

        getItems_Comprobantes_Ventas_Contable_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function


    ''' <summary>
    ''' Wide spreadsheet of product items on active invoices, with client, address, transport, price
    ''' list and product data, placed next to the linked order (pedido) figures. The pedido columns
    ''' are scalar subqueries through pxicv.fk_id_pedido, and they are NULL when the item has no
    ''' order. Every join is inner, so clients missing a zone, type, price list or transport drop
    ''' out.
    ''' </summary>
    Function getPlanilla_Productos_Vendidos_DataSet(esCtaCte As String,
                                                    Optional fechaDesde As String = "",
                                                    Optional fechaHasta As String = "",
                                                    Optional FiltroNroComprobanteVenta As String = "",
                                                    Optional FiltroCliente As String = "",
                                                    Optional idTipoComprobante As Long = 0,
                                                    Optional strComprobanteSINO As String = "",
                                                    Optional nroSuc As Long = 0,
                                                    Optional idZona As Long = 0,
                                                    Optional idDeposito As Long = 0,
                                                    Optional idRubro As Long = 0,
                                                    Optional idMarca As Long = 0,
                                                    Optional FiltroProducto As String = "",
                                                    Optional idTipoCliente As Long = 0,
                                                    Optional idVendedor As Long = 0,
                                                    Optional idUsuario As Long = 0) As DataSet


        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        '//1) Cargo el SELECT:
        query = "SELECT "
        query &= "cv.id_comprobante_venta AS ""ID"", "
        query &= "icv.id_item_comprobante_venta AS ""IDItem"", "
        query &= "p.id_producto AS ""IDProducto"", "
        query &= "lp.id_lista_precio AS ""IDListaPrecio"","
        query &= "ct.des_cliente_tipo AS ""Tipo Cliente"","
        query &= "lp.des_lista_precio AS ""Lista Precio"","
        query &= "c.raz_soc_cliente AS ""Cliente"","
        query &= "c.doc_cliente AS ""CUIT"","
        ' With ||, one NULL part makes the whole Domicilio NULL. TRIM only removes the outer
        ' spaces, for example when des_cliente_domicilio is empty.
        query &= "TRIM( "
        query &= "cd.des_cliente_domicilio "
        query &= "|| ' ' ||  "
        query &= "cd.calle_cliente  "
        query &= "|| ' ' ||  "
        query &= "cd.nro_casa_cliente "
        query &= ") "
        query &= "AS ""Domicilio"", "
        query &= "cd.loc_cliente AS ""Localidad"", "
        query &= "pro.des_provincia As ""Provincia"", "
        query &= "t.des_transporte As ""Transporte"", "
        query &= "pt.des_producto_tipo AS ""Tipo Producto"", "
        query &= "p.cod_producto AS ""Código"", "
        query &= "p.ean_producto AS ""EAN"", "
        query &= "p.des_producto AS ""Descripción"", "
        query &= "p.cant_unidades_x_envase AS ""UxB"", "
        query &= "0.0 AS ""Precio Unitario"" , "

        query &= "(SELECT pe.fec_pedido FROM Pedidos AS pe "
        query &= "WHERE pe.id_pedido = pxicv.fk_id_pedido) "
        query &= " AS  ""Fecha Pedido"" , "

        query &= "(SELECT "
        query &= "tpe.des_tipo_pedido "
        query &= "|| ' ' || "
        query &= "(((repeat('0', 4 - length(text(pe.nro_suc_pedido))) || pe.nro_suc_pedido) "
        query &= "|| '-') || "
        query &= "repeat('0', 8 - length(text(pe.nro_pedido)))) || pe.nro_pedido "
        query &= "FROM Pedidos As pe, "
        query &= "Tipos_Pedidos As tpe "
        query &= "WHERE pe.fk_id_tipo_pedido = tpe.id_tipo_pedido "
        query &= "AND pe.id_pedido = pxicv.fk_id_pedido) "
        query &= " AS  ""Número Pedido"" , "

        query &= "cv.orden_compra_comprobante_venta AS  ""Orden Compra"" , "

        ' Each pedido subquery must find at most one order item for the product. If the same
        ' product appears on two items of one order, PostgreSQL raises an error.
        query &= "(SELECT "
        query &= "ip.can_item_pedido "
        query &= "FROM Productos_x_Items_Pedidos AS pip, "
        query &= "Items_Pedidos AS ip, "
        query &= "Pedidos AS pe "
        query &= "WHERE pe.id_pedido = ip.fk_id_pedido "
        query &= "AND ip.id_item_pedido = pip.fk_id_item_pedido "
        query &= "AND pip.fk_id_producto = p.id_producto "
        query &= "AND pe.id_pedido = pxicv.fk_id_pedido) "
        query &= " AS ""Cant. Pedidas"" , "

        query &= "(SELECT "
        ' Uses the same per-unit formula as the invoice's "$ Unitario Neto" on the order's net,
        ' item percentage and order percentage, so the two columns can be compared directly.
        query &= "ip.imp_neto_item_pedido + (ip.porc_desc_item_pedido * ip.imp_neto_item_pedido / 100) "
        query &= "+ "
        query &= "(pe.porc_desc_pedido * "
        query &= "(ip.imp_neto_item_pedido + (ip.porc_desc_item_pedido * ip.imp_neto_item_pedido / 100) "
        query &= ") / 100)  "
        query &= "FROM Productos_x_Items_Pedidos AS pip, "
        query &= "Items_Pedidos AS ip, "
        query &= "Pedidos AS pe "
        query &= "WHERE pe.id_pedido = ip.fk_id_pedido "
        query &= "AND ip.id_item_pedido = pip.fk_id_item_pedido "
        query &= "AND pip.fk_id_producto = p.id_producto "
        query &= "AND pe.id_pedido = pxicv.fk_id_pedido) "
        query &= " AS ""$ Unitario Neto Pedido"" , "

        query &= "(SELECT "

        ' Gives the combined percentage as a positive discount, the same way as "% Desc.
        ' Comprobante" below but with the order's percentages.
        query &= "100 - ((100 + (100 * (pe.porc_desc_pedido / 100))) + ((100 + (100 * (pe.porc_desc_pedido / 100))) * (ip.porc_desc_item_pedido / 100))) "

        query &= "FROM Productos_x_Items_Pedidos AS pip, "
        query &= "Items_Pedidos AS ip, "
        query &= "Pedidos AS pe "
        query &= "WHERE pe.id_pedido = ip.fk_id_pedido "
        query &= "AND ip.id_item_pedido = pip.fk_id_item_pedido "
        query &= "AND pip.fk_id_producto = p.id_producto "
        query &= "AND pe.id_pedido = pxicv.fk_id_pedido) "
        query &= " AS ""% Desc. Pedido"" , "

        ' Sums quantity × net after both percentages over the order's items for this product, the
        ' order counterpart of "$ Total Neto".
        query &= "(SELECT "
        query &= "SUM(((ip.can_item_pedido * ip.imp_neto_item_pedido) + ((ip.porc_desc_item_pedido * (ip.can_item_pedido * ip.imp_neto_item_pedido)) / 100)) "
        query &= "+ "
        query &= "(pe.porc_desc_pedido * "
        query &= "((ip.can_item_pedido * ip.imp_neto_item_pedido) + ((ip.porc_desc_item_pedido * (ip.can_item_pedido * ip.imp_neto_item_pedido)) / 100)) "
        query &= "/ 100) ) "
        query &= "FROM Productos_x_Items_Pedidos AS pip, "
        query &= "Items_Pedidos AS ip, "
        query &= "Pedidos AS pe "
        query &= "WHERE pe.id_pedido = ip.fk_id_pedido "
        query &= "AND ip.id_item_pedido = pip.fk_id_item_pedido "
        query &= "AND pip.fk_id_producto = p.id_producto "
        query &= "AND pe.id_pedido = pxicv.fk_id_pedido) "
        query &= " AS ""$ Total Neto Pedido"" , "

        query &= "cv.fec_comprobante_venta  AS ""Fecha Comprobante"", "
        query &= "tcv.des_tipo_comprobante_venta AS ""Tipo Comprobante"", "
        query &= "(((repeat('0', 4 - length(text(cv.nro_suc_comprobante_venta))) || cv.nro_suc_comprobante_venta) "
        query &= "|| '-') || "
        query &= "repeat('0', 8 - length(text(cv.nro_comprobante_venta)))) || cv.nro_comprobante_venta AS ""Nro. Comprobante"", "

        query &= "icv.can_item_comprobante_venta AS ""Cantidad"", "
        query &= " ((icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.imp_neto_item_comprobante_venta)) / 100) "
        query &= "+ "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100)) "
        query &= "As ""$ Unitario Neto"", "

        ' Combines both percentages into one discount figure. Invoice -10 gives 100 + 100 × (-10 /
        ' 100) = 90, and item -5 gives 90 + 90 × (-5 / 100) = 85.5, so 100 - 85.5 = 14.5. A net
        ' surcharge shows as a negative value.
        query &= "100 - ((100 + (100 * (cv.porc_desc_comprobante_venta / 100))) + ((100 + (100 * (cv.porc_desc_comprobante_venta / 100))) * (icv.porc_desc_item_comprobante_venta / 100))) "
        query &= " AS ""% Desc. Comprobante"", "

        query &= "icv.can_item_comprobante_venta * "
        query &= "( "
        query &= " ((icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.imp_neto_item_comprobante_venta)) / 100) "
        query &= "+ "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100)) "
        query &= ") "
        query &= "As ""$ Total Neto"", "
        query &= "pr.des_producto_rubro AS ""Rubro"", "
        query &= "pm.des_producto_marca AS ""Marca"", "
        query &= "pd.des_producto_deposito AS ""Depósito"", "
        ' Vendedor is the client's assigned operator. The idVendedor filter below compares the
        ' same c.fk_id_operario, so in this report the filter and the column agree.
        query &= "(SELECT o.des_operario FROM Operarios AS o WHERE c.fk_id_operario = o.id_operario) AS ""Vendedor"", "
        query &= "cz.des_cliente_zona AS ""Zona"" "
        query &= "FROM Comprobantes_Ventas AS cv, "
        query &= "Productos_x_Items_Comprobantes_Ventas AS pxicv, "
        query &= "Productos AS p, "
        query &= "Productos_Depositos AS pd, "
        query &= "Productos_Rubros AS pr, "
        query &= "Productos_Marcas AS pm, "
        query &= "Productos_Tipos AS pt, "
        query &= "Tipos_Comprobantes_Ventas AS tcv, "
        query &= "Clientes AS c, "
        query &= "Clientes_Zonas AS cz, "
        query &= "Clientes_Tipos AS ct, "
        query &= "clientes_domicilios AS cd, "
        query &= "Transportes As t, "
        query &= "provincias AS pro, "
        query &= "Condiciones_Venta AS cov, "
        query &= "listas_precios AS lp, "
        query &= "Items_Comprobantes_Ventas AS icv "

        '//2) Uno las demas tablas a mi tabla principal (Comprobantes_Ventas):
        query &= "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query &= "AND cv.fk_id_cliente = c.id_cliente "
        query &= "AND cv.fk_id_cliente_domicilio = cd.id_cliente_domicilio "
        query &= "AND cv.fk_id_provincia = pro.id_provincia "
        query &= "AND cv.fk_id_producto_deposito = pd.id_producto_deposito "
        query &= "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query &= "AND cv.fk_id_condicion_venta = cov.id_condicion_venta "
        query &= "AND pxicv.fk_id_item_comprobante_venta = icv.id_item_comprobante_venta "
        query &= "AND pxicv.fk_id_producto = p.id_producto "
        query &= "AND p.fk_id_producto_marca = pm.id_producto_marca "
        query &= "AND p.fk_id_producto_rubro = pr.id_producto_rubro "
        query &= "AND p.fk_id_producto_tipo = pt.id_producto_tipo "
        query &= "AND c.fk_id_cliente_zona = cz.id_cliente_zona "
        query &= "AND c.fk_id_cliente_tipo = ct.id_cliente_tipo "
        query &= "AND c.fk_id_lista_precio = lp.id_lista_precio "
        query &= "AND c.fk_id_transporte = t.id_transporte "
        query &= "AND cv.estado_comprobante_venta = 'activo' "

        '//3) Filtros:
        If Not idUsuario = 0 Then '//Usuario
            query &= "AND cv.fk_id_operario = " & idUsuario & " "
        End If

        If Not idVendedor = 0 Then  '//Vendedor
            query &= "AND c.fk_id_operario = " & idVendedor & " "
        End If

        If Not esCtaCte = "" Then  '//EsCtaCte
            query &= "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        If Not idZona = 0 Then  '//Zona
            query &= "AND c.fk_id_cliente_zona = " & idZona & " "
        End If

        If Not idTipoCliente = 0 Then  '//Tipo Cliente
            query &= "AND c.fk_id_cliente_tipo = " & idTipoCliente & " "
        End If

        If Not idDeposito = 0 Then  '//Deposito
            query &= "AND cv.fk_id_producto_deposito = " & idDeposito & " "
        End If

        If Not idRubro = 0 Then '//Rubro
            query &= "AND p.fk_id_producto_rubro = " & idRubro & " "
        End If

        If Not idMarca = 0 Then '//Marca
            query &= "AND p.fk_id_producto_marca = " & idMarca & " "
        End If

        '//3.4) Filtro ComboBox: Tipo Comprobante
        If Not idTipoComprobante = 0 Then
            Select Case strComprobanteSINO
                Case "SI"
                    query &= "AND cv.fk_id_tipo_comprobante_venta = " & idTipoComprobante & " "
                Case "NO"
                    query &= "AND cv.fk_id_tipo_comprobante_venta <> " & idTipoComprobante & " "
            End Select
        End If

        '//3.3) Filtro TextBox: Nro. Sucursal
        If Not nroSuc = 0 Then
            query &= "AND cv.nro_suc_comprobante_venta = " & nroSuc & " "
        End If

        '//3.5) Filtro TextBox: Producto
        If Not FiltroProducto = "" Then
            FiltroProducto = "%" & Replace(FiltroProducto, "'", "''") & "%"
            query += "AND ((p.des_producto ILIKE '" & FiltroProducto & "') "
            query += "OR (p.cod_producto ILIKE '" & FiltroProducto & "')) "
        End If

        '//3.6) Filtro TextBox: Cliente
        If Not FiltroCliente = "" Then
            FiltroCliente = "%" & Replace(FiltroCliente, "'", "''") & "%"
            query += "AND ((c.raz_soc_cliente ILIKE '" & FiltroCliente & "') "
            query += "OR (c.nom_fan_cliente ILIKE '" & FiltroCliente & "')) "
        End If
        '//3.7) Filtro TextBox: Comprobante
        If Not FiltroNroComprobanteVenta = "" Then
            If util.esNumero(FiltroNroComprobanteVenta) Then
                query += "AND (cv.nro_comprobante_venta = " & FiltroNroComprobanteVenta & ") "
            End If
        End If

        '//3.8) Filtro DateTimePicker: Desde - Hasta:
        If Not fechaDesde = "" And Not fechaHasta = "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") + " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") + " 23:59:59"
            query += "AND (cv.fec_comprobante_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "

        End If

        query += "ORDER BY cv.fec_comprobante_venta"

        getPlanilla_Productos_Vendidos_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function

End Class
