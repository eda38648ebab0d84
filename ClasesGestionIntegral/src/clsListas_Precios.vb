' Builds PostgreSQL queries over price lists and returns their results, mostly as DataSets. Each
' query method replaces the shared conPostgreSQL object, opens it, runs one SQL string built in
' the query field, and closes it. siguiente, estaVacio, primero and CantidadRegistros then read
' whatever result that last connection object holds, so they must follow a query method. The main
' method computes every product's price for one list inside the SQL itself, with optional
' rounding, filters, search and ordering.
Imports ClasesConexionGestionIntegral

Public Class clsListas_Precios

    ''' <summary>
    ''' Scratch buffer for the SQL text; each query method resets it with "=" before appending, so
    ''' no text carries over between calls.
    ''' </summary>
    Private query As String
    ''' <summary>
    ''' Used only for esTipoRedondeo, which decides whether the requested rounding name is accepted.
    ''' </summary>
    Private util As New clsUtilidades

    ''' <summary>
    ''' Returns the highest list id as text, read through getCampo after the connection is closed,
    ''' so the value comes from the result consulted just before.
    ''' </summary>
    Public Function MaximoValor() As String
        ' A new connection object replaces the previous one, so any result held for siguiente or
        ' primero is lost from here on.
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT MAX(id_lista_precio) AS idListaPrecio "
        query += "FROM listas_precios"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        Return conPostgreSQL.getCampo("idListaPrecio")
    End Function

    ''' <summary>
    ''' Passing "" lists every price list; any other value is converted with CBool, so "True",
    ''' "False" or a numeric string is expected, and other text throws before the query runs.
    ''' </summary>
    Public Function getListasPrecios_DataSet(Optional ByVal strUtilizaImportesManuales As String = "") As DataSet

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT lp.id_lista_precio AS ""ID"", "
        query += "lp.des_lista_precio AS ""Descripción"", "
        query += "lp.porc_lista_precio AS ""Porcentaje"", "
        query += "lp.utiliza_porc_producto AS ""Utiliza % Producto"", "
        query += "lp.utiliza_importes_manuales AS ""Utiliza Importe Manual"", "
        query += "lp.utiliza_porc_iva AS ""Utiliza % IVA"", "
        query += "lp.lista_predeterminada AS ""Predeterminada"" "
        query += "FROM listas_precios AS lp "
        ' "1=1" lets the optional condition always be appended with a leading AND.
        query += "WHERE 1=1 "
        If strUtilizaImportesManuales <> "" Then
            ' The Boolean is concatenated as "True" or "False", both read by PostgreSQL as boolean
            ' literals.
            query += "AND lp.utiliza_importes_manuales = " & CBool(strUtilizaImportesManuales) & " "
        End If
        ' Descending order on the flag puts the default list (true) ahead of the others.
        query += "ORDER BY lp.lista_predeterminada Desc "

        Dim dsDataSet As DataSet
        dsDataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
        Return dsDataSet
    End Function

    ''' <summary>
    ''' Returns one row per product for the list idListaPrecio, with its computed price, current
    ''' promotion and descriptive columns. Only boolUtilizaImporteManual,
    ''' boolUtilizaPorcentajeProducto and boolUtilizaPorcentajeIVA choose the price formula; the
    ''' other arguments add rounding, a tribute, filters, search terms and ordering. The price is
    ''' computed entirely in SQL, so the DataSet already carries the final figure.
    ''' </summary>
    Public Function getPrecios_x_Lista_DataSet(ByVal idListaPrecio As Long, ByVal idProductoRubro As Long, ByVal idProductoMarca As Long, ByVal idProductoTipo As Long, ByVal boolUtilizaPorcentajeProducto As Boolean, ByVal strOrden As String, ByVal boolRedondea As Boolean, ByVal strTipoRedondeo As String, ByVal boolUtilizaPorcentajeIVA As Boolean, ByVal boolMonedaOriginal As Boolean, ByVal Filtro As String, ByVal boolHabilitarBusquedaIncremental As Boolean, ByVal boolIncluyeTributoPrecio As Boolean, ByVal boolUtilizaImporteManual As Boolean, ByVal ParamArray arrayMARCAS() As String) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        'ARMO Y PREPARO LA QUERY
        query = "SELECT "
        query += "p.id_producto AS ""ID"", "
        query += "p.cod_producto AS ""Código"", "
        query += "p.des_producto AS ""Detalle"", "
        query += "pm.des_producto_marca AS ""Marca"", "
        query += "pr.des_producto_rubro AS ""Rubro"", "
        query += "pt.des_producto_tipo AS ""Tipo"", "

        Dim dsDataSet As DataSet
        Dim strMoneda As String

        ' strMoneda multiplies every cost: "1" keeps the cost in its own currency, otherwise the
        ' cost is multiplied by the currency's m.imp_moneda_precio column, and the Moneda column
        ' then shows 'PESOS'.
        If boolMonedaOriginal Then
            strMoneda = "1"
        Else
            strMoneda = "m.imp_moneda_precio"
        End If

        ' Rounding wraps the whole price, with any tribute included, in CEIL(CAST(. Those two
        ' brackets are closed only by one of the strTipoRedondeo cases further down, so any other
        ' name turns rounding off.
        If Not util.esTipoRedondeo(strTipoRedondeo) Then boolRedondea = False
        If boolRedondea Then query += "CEIL("
        If boolRedondea Then query += "CAST("
        ' Manual prices ignore cost, currency, rubro, marca and list percentages; the price is the
        ' amount stored for this product in this list, or 0 through Coalesce when no row exists.
        If boolUtilizaImporteManual Then
            If boolUtilizaPorcentajeIVA Then
                ' With IVA the manual amount M becomes M * iva / 100 + M; for example M = 200 and
                ' iva 21 gives 42 + 200 = 242.
                query += "(p.porc_iva_producto * "
                query += "Coalesce( "
                query += "(SELECT plp.imp_producto_en_lista_precio FROM productos_en_listas_precios AS plp "
                query += "WHERE plp.fk_id_producto = p.id_producto "
                query += "AND plp.fk_id_lista_precio = lp.id_lista_precio) "
                query += ",0) "
                query += "/ 100) "
                query += "+ "
                query += "Coalesce( "
                query += "(SELECT plp.imp_producto_en_lista_precio FROM productos_en_listas_precios AS plp "
                query += "WHERE plp.fk_id_producto = p.id_producto "
                query += "AND plp.fk_id_lista_precio = lp.id_lista_precio) "
                query += ",0) "
            Else
                query += "Coalesce( "
                query += "(SELECT plp.imp_producto_en_lista_precio FROM productos_en_listas_precios AS plp "
                query += "WHERE plp.fk_id_producto = p.id_producto "
                query += "AND plp.fk_id_lista_precio = lp.id_lista_precio) "
                query += ",0) "
            End If
        Else
            ' Formula without porc_gan_producto: with C = cost * strMoneda, B = C + C * rubro /
            ' 100, L = B + B * list / 100, P = L + L * iva / 100, and the price is P + P * marca /
            ' 100; each sub-expression is written out in full each time it appears.
            If boolUtilizaPorcentajeProducto = False Then
                If boolUtilizaPorcentajeIVA Then
                    'Con IVA
                    query += "((p.porc_iva_producto * ("
                    query += "(p.costo_producto * " & strMoneda & ") + ((pr.porc_precio_producto_rubro * (p.costo_producto * " & strMoneda & ")) / 100) "
                    query += " + "
                    query += "((lp.porc_lista_precio) * ((p.costo_producto * " & strMoneda & ") + ((pr.porc_precio_producto_rubro * (p.costo_producto * " & strMoneda & ")) / 100)) / 100) "
                    query += ") / 100) "
                    query += " + "
                    query += "(p.costo_producto * " & strMoneda & ") + ((pr.porc_precio_producto_rubro * (p.costo_producto * " & strMoneda & ")) / 100) "
                    query += " + "
                    query += "((lp.porc_lista_precio) * ((p.costo_producto * " & strMoneda & ") + ((pr.porc_precio_producto_rubro * (p.costo_producto * " & strMoneda & ")) / 100)) / 100)) "
                    query += " + "
                    ' The brand percentage is applied to the whole IVA-inclusive amount, which is
                    ' why that amount is repeated inside this product.
                    query += "(pm.porc_precio_producto_marca * "
                    query += "((p.porc_iva_producto * ("
                    query += "(p.costo_producto * " & strMoneda & ") + ((pr.porc_precio_producto_rubro * (p.costo_producto * " & strMoneda & ")) / 100) "
                    query += " + "
                    query += "((lp.porc_lista_precio) * ((p.costo_producto * " & strMoneda & ") + ((pr.porc_precio_producto_rubro * (p.costo_producto * " & strMoneda & ")) / 100)) / 100) "
                    query += ") / 100) "
                    query += " + "
                    query += "(p.costo_producto * " & strMoneda & ") + ((pr.porc_precio_producto_rubro * (p.costo_producto * " & strMoneda & ")) / 100) "
                    query += " + "
                    query += "((lp.porc_lista_precio) * ((p.costo_producto * " & strMoneda & ") + ((pr.porc_precio_producto_rubro * (p.costo_producto * " & strMoneda & ")) / 100)) / 100)) "
                    query += "/ 100 "
                    query += ") "
                Else
                    'Sin IVA
                    query += "((0 * ("
                    query += "(p.costo_producto * " & strMoneda & ") + ((pr.porc_precio_producto_rubro * (p.costo_producto * " & strMoneda & ")) / 100) "
                    query += " + "
                    query += "((lp.porc_lista_precio) * ((p.costo_producto * " & strMoneda & ") + ((pr.porc_precio_producto_rubro * (p.costo_producto * " & strMoneda & ")) / 100)) / 100) "
                    query += ") / 100) "
                    query += " + "
                    query += "(p.costo_producto * " & strMoneda & ") + ((pr.porc_precio_producto_rubro * (p.costo_producto * " & strMoneda & ")) / 100) "
                    query += " + "
                    query += "((lp.porc_lista_precio) * ((p.costo_producto * " & strMoneda & ") + ((pr.porc_precio_producto_rubro * (p.costo_producto * " & strMoneda & ")) / 100)) / 100)) "
                    query += " + "
                    query += "(pm.porc_precio_producto_marca * "
                    query += "((0 * ("
                    query += "(p.costo_producto * " & strMoneda & ") + ((pr.porc_precio_producto_rubro * (p.costo_producto * " & strMoneda & ")) / 100) "
                    query += " + "
                    query += "((lp.porc_lista_precio) * ((p.costo_producto * " & strMoneda & ") + ((pr.porc_precio_producto_rubro * (p.costo_producto * " & strMoneda & ")) / 100)) / 100) "
                    query += ") / 100) "
                    query += " + "
                    query += "(p.costo_producto * " & strMoneda & ") + ((pr.porc_precio_producto_rubro * (p.costo_producto * " & strMoneda & ")) / 100) "
                    query += " + "
                    query += "((lp.porc_lista_precio) * ((p.costo_producto * " & strMoneda & ") + ((pr.porc_precio_producto_rubro * (p.costo_producto * " & strMoneda & ")) / 100)) / 100)) "
                    query += "/ 100 "
                    query += ") "
                End If
            Else
                ' Same chain as the branch above, but C is first raised by the product's own
                ' margin: C' = C + C * porc_gan_producto / 100, so cost 100 with margin 30 starts
                ' from 130 before rubro, list, IVA and marca.
                If boolUtilizaPorcentajeIVA Then
                    query += "((p.porc_iva_producto * ("
                    query += "(((p.costo_producto * " & strMoneda & ") + ((p.costo_producto * " & strMoneda & ") * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * " & strMoneda & ") + ((p.costo_producto * " & strMoneda & ") * p.porc_gan_producto / 100)))) / 100) "
                    query += " + "
                    query += "((lp.porc_lista_precio) * ((((p.costo_producto * " & strMoneda & ") + ((p.costo_producto * " & strMoneda & ") * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * " & strMoneda & ") + ((p.costo_producto * " & strMoneda & ") * p.porc_gan_producto / 100)))) / 100)) / 100) "
                    query += ") / 100) "
                    query += " + "
                    query += "(((p.costo_producto * " & strMoneda & ") + ((p.costo_producto * " & strMoneda & ") * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * " & strMoneda & ") + ((p.costo_producto * " & strMoneda & ") * p.porc_gan_producto / 100)))) / 100) "
                    query += " + "
                    query += "((lp.porc_lista_precio) * ((((p.costo_producto * " & strMoneda & ") + ((p.costo_producto * " & strMoneda & ") * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * " & strMoneda & ") + ((p.costo_producto * " & strMoneda & ") * p.porc_gan_producto / 100)))) / 100)) / 100)) "
                    query += " + "
                    query += "(pm.porc_precio_producto_marca * "
                    query += "((p.porc_iva_producto * ("
                    query += "(((p.costo_producto * " & strMoneda & ") + ((p.costo_producto * " & strMoneda & ") * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * " & strMoneda & ") + ((p.costo_producto * " & strMoneda & ") * p.porc_gan_producto / 100)))) / 100) "
                    query += " + "
                    query += "((lp.porc_lista_precio) * ((((p.costo_producto * " & strMoneda & ") + ((p.costo_producto * " & strMoneda & ") * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * " & strMoneda & ") + ((p.costo_producto * " & strMoneda & ") * p.porc_gan_producto / 100)))) / 100)) / 100) "
                    query += ") / 100) "
                    query += " + "
                    query += "(((p.costo_producto * " & strMoneda & ") + ((p.costo_producto * " & strMoneda & ") * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * " & strMoneda & ") + ((p.costo_producto * " & strMoneda & ") * p.porc_gan_producto / 100)))) / 100) "
                    query += " + "
                    query += "((lp.porc_lista_precio) * ((((p.costo_producto * " & strMoneda & ") + ((p.costo_producto * " & strMoneda & ") * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * " & strMoneda & ") + ((p.costo_producto * " & strMoneda & ") * p.porc_gan_producto / 100)))) / 100)) / 100)) "
                    query += "/ 100 "
                    query += ") "
                Else
                    ' No-IVA version of the margin formula: the 0 factor removes the IVA term,
                    ' leaving C', rubro, list and marca.
                    query += "((0 * ("
                    query += "(((p.costo_producto * " & strMoneda & ") + ((p.costo_producto * " & strMoneda & ") * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * " & strMoneda & ") + ((p.costo_producto * " & strMoneda & ") * p.porc_gan_producto / 100)))) / 100) "
                    query += " + "
                    query += "((lp.porc_lista_precio) * ((((p.costo_producto * " & strMoneda & ") + ((p.costo_producto * " & strMoneda & ") * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * " & strMoneda & ") + ((p.costo_producto * " & strMoneda & ") * p.porc_gan_producto / 100)))) / 100)) / 100) "
                    query += ") / 100) "
                    query += " + "
                    query += "(((p.costo_producto * " & strMoneda & ") + ((p.costo_producto * " & strMoneda & ") * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * " & strMoneda & ") + ((p.costo_producto * " & strMoneda & ") * p.porc_gan_producto / 100)))) / 100) "
                    query += " + "
                    query += "((lp.porc_lista_precio) * ((((p.costo_producto * " & strMoneda & ") + ((p.costo_producto * " & strMoneda & ") * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * " & strMoneda & ") + ((p.costo_producto * " & strMoneda & ") * p.porc_gan_producto / 100)))) / 100)) / 100)) "
                    query += " + "
                    query += "(pm.porc_precio_producto_marca * "
                    query += "((0 * ("
                    query += "(((p.costo_producto * " & strMoneda & ") + ((p.costo_producto * " & strMoneda & ") * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * " & strMoneda & ") + ((p.costo_producto * " & strMoneda & ") * p.porc_gan_producto / 100)))) / 100) "
                    query += " + "
                    query += "((lp.porc_lista_precio) * ((((p.costo_producto * " & strMoneda & ") + ((p.costo_producto * " & strMoneda & ") * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * " & strMoneda & ") + ((p.costo_producto * " & strMoneda & ") * p.porc_gan_producto / 100)))) / 100)) / 100) "
                    query += ") / 100) "
                    query += " + "
                    query += "(((p.costo_producto * " & strMoneda & ") + ((p.costo_producto * " & strMoneda & ") * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * " & strMoneda & ") + ((p.costo_producto * " & strMoneda & ") * p.porc_gan_producto / 100)))) / 100) "
                    query += " + "
                    query += "((lp.porc_lista_precio) * ((((p.costo_producto * " & strMoneda & ") + ((p.costo_producto * " & strMoneda & ") * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * " & strMoneda & ") + ((p.costo_producto * " & strMoneda & ") * p.porc_gan_producto / 100)))) / 100)) / 100)) "
                    query += "/ 100 "
                    query += ") "
                End If
            End If
        End If

        ' The tribute is added after all percentages and before the rounding brackets close, so it
        ' is never multiplied by IVA or marca but is included in the rounding.
        If boolIncluyeTributoPrecio Then
            query += " + p.imp_tributo "
        End If

        If boolRedondea Then
            ' Each case closes the CAST and CEIL opened earlier and sets the step the price is
            ' rounded up to; CEIL always rounds upward, never to the nearest.
            Select Case strTipoRedondeo
                ' Rounds up to the next 0.10: 167.706 / 0.10 = 1677.06, CEIL gives 1678, times
                ' 0.10 gives 167.80.
                Case "Centecimal"
                    query += " AS NUMERIC)/0.10) * 0.10 "
                ' No division, so the price is rounded up to the next whole unit: 167.706 becomes
                ' 168.
                Case "Decimal"
                    query += " AS NUMERIC)) "
                ' Divide by the step, round up, multiply back: with step 5, 167.706 gives
                ' CEIL(33.54) = 34, so 170; the 10, 50 and 100 cases work the same way (170, 200,
                ' 200).
                Case "Enteros de 5 en 5"
                    query += " AS NUMERIC)/5.0)*5 "
                Case "Enteros de 10 en 10"
                    query += " AS NUMERIC)/10.0)*10 "
                Case "Enteros de 50 en 50"
                    query += " AS NUMERIC)/50.0)*50 "
                Case "Enteros de 100 en 100"
                    query += " AS NUMERIC)/100.0)*100 "
                Case Else
            End Select
        End If

        query += "AS ""Precio"", "

        ' Picks the lowest promotion id among the product's promotions whose period overlaps
        ' today; the column is NULL when there is none.
        query += "(SELECT pp.fk_id_promocion "
        query += "FROM productos_x_promociones AS pp, promociones AS pro "
        query += "WHERE pp.fk_id_promocion = pro.id_promocion "
        query += "And pp.fk_id_producto = p.id_producto "
        ' Today's bounds come from the local clock: a promotion qualifies when it starts no later
        ' than 23:59:59 today and ends no earlier than 00:00:00 today.
        Dim strFechaDesde As String = Format(Date.Now, "yyyy-MM-dd") + " " + "00:00:00"
        Dim strFechaHasta As String = Format(Date.Now, "yyyy-MM-dd") + " " + "23:59:59"
        query += "And ((pro.ini_promocion <= "
        query += "'" & strFechaHasta & "'"
        query += ") AND (pro.fin_promocion >= "
        query += "'" & strFechaDesde & "'"
        query += ")) "
        query += "ORDER BY pp.fk_id_promocion "
        query += "LIMIT 1) "
        query += "AS ""IDPromocion"", "

        query += "p.porc_iva_producto As ""% IVA"", "
        ' Stock is returned as the constant 0.0 for every row.
        query += "0.0 AS ""Stock"", "
        If boolMonedaOriginal Then
            query += "m.des_moneda AS ""Moneda"", "
        Else
            query += "'PESOS' AS ""Moneda"", "
        End If
        query += "p.imagen_producto AS ""Imagen"", "
        query += "p.obs_producto AS ""Obs."" "

        ' Comma joins filtered in WHERE; because lp is restricted to one id, each product appears
        ' once, and an unknown list id yields no rows at all.
        query += "FROM "
        query += "productos AS p, "
        query += "monedas AS m, "
        query += "productos_tipos as pt, "
        query += "productos_rubros as pr, "
        query += "productos_marcas as pm, "
        query += "listas_precios AS lp "

        query += "WHERE p.fk_id_producto_rubro = pr.id_producto_rubro "
        query += "AND p.fk_id_producto_marca = pm.id_producto_marca "
        query += "AND p.fk_id_producto_tipo = pt.id_producto_tipo "
        query += "AND p.fk_id_moneda = m.id_moneda "
        ' Discontinued products and those not flagged for price lists are always excluded.
        query += "AND p.discontinuado = False "
        query += "AND p.incluir_en_listas_precios = True "
        query += "AND lp.id_lista_precio = " & idListaPrecio & " "

        ' Each of the three id filters is skipped when its value is 0, so 0 means "any".
        If idProductoTipo <> 0 Then
            query += "AND pt.id_producto_tipo = " & idProductoTipo & " "
        End If

        If idProductoRubro <> 0 Then
            query += "AND pr.id_producto_rubro = " & idProductoRubro & " "
        End If

        If idProductoMarca <> 0 Then
            query += "AND pm.id_producto_marca = " & idProductoMarca & " "
        End If

        '=====================================================================
        'Uno o varios proveedores - SI ES LISTA GENERAL ABIERTO
        '=====================================================================
        Dim intCantidadFiltros As Integer = 0
        ' Builds "AND (id = a OR id = b ...)" from the brand ids; for {"3", "7", Nothing} the
        ' result is "AND (pm.id_producto_marca = 3 OR pm.id_producto_marca = 7 ) ".
        If arrayMARCAS.Length > 0 Then
            For Each strIDMarca As String In arrayMARCAS
                intCantidadFiltros = intCantidadFiltros + 1
                ' In Visual Basic a string equals Nothing when it is Nothing or "", so either one
                ' ends the loop.
                If strIDMarca <> Nothing Then
                    If intCantidadFiltros = 1 Then
                        ' Val turns non-numeric text into 0, so such an entry adds a condition on
                        ' brand id 0.
                        query += "AND (pm.id_producto_marca = " & CLng(Val(strIDMarca)) & " "
                    Else
                        query += "OR pm.id_producto_marca = " & CLng(Val(strIDMarca)) & " "
                    End If
                Else
                    ' The bracket opened by the first id is closed only when a Nothing or "" entry
                    ' follows it, so the list is expected to end with one; a Nothing in first
                    ' place adds no condition.
                    If intCantidadFiltros <> 1 Then
                        query += ") "
                    End If
                    Exit For
                End If
            Next
        End If

        '========================================================================
        'Tipo de Busqueda
        '========================================================================
        If boolHabilitarBusquedaIncremental = False Then
            ' Plain search: the whole text is one substring, matched case-insensitively with ILIKE
            ' against code, description, type, brand or rubro; doubling single quotes keeps the
            ' text inside its SQL literal.
            If Filtro <> "" Then
                Filtro = "%" & Replace(Filtro, "'", "''") & "%"
                query += "AND ((p.des_producto ILIKE '" & Filtro & "') "
                query += "or (p.cod_producto ILIKE '" & Filtro & "') "
                query += "or (pt.des_producto_tipo ILIKE '" & Filtro & "') "
                query += "or (pm.des_producto_marca ILIKE '" & Filtro & "') "
                query += "or (pr.des_producto_rubro ILIKE '" & Filtro & "')) "
            End If
        Else
            If Filtro <> "" Then
                ' Incremental search splits on single spaces, and each word must match at least
                ' one of six columns, now including obs_producto; words are combined with AND, so
                ' every word has to appear somewhere.
                Dim words As String() = Split(Filtro.Trim, " ")
                Dim i As Integer
                For i = 0 To words.Length - 1
                    ' Two consecutive spaces produce an empty word, whose pattern '%%' matches any
                    ' non-null text and so barely narrows the result.
                    Filtro = "%" & Replace(words(i), "'", "''") & "%"
                    query += "AND ((p.des_producto ILIKE '" & Filtro & "') "
                    query += "or (p.cod_producto ILIKE '" & Filtro & "') "
                    query += "or (p.obs_producto ILIKE '" & Filtro & "') "
                    query += "or (pt.des_producto_tipo ILIKE '" & Filtro & "') "
                    query += "or (pm.des_producto_marca ILIKE '" & Filtro & "') "
                    query += "or (pr.des_producto_rubro ILIKE '" & Filtro & "')) "
                Next i
            End If
        End If


        '========================================================================
        'Ordenamiento
        '========================================================================
        Select Case strOrden
            ' Only these five names add an ORDER BY; any other value leaves row order to the
            ' database.
            Case "Código"
                query += "ORDER BY p.cod_producto "
            Case "Detalle"
                query += "ORDER BY p.des_producto "
            Case "Original"
                query += "ORDER BY p.id_producto "
            Case "Marca"
                query += "ORDER BY pm.des_producto_marca "
            Case "Predefinido"
                query += "ORDER BY p.orden_lista_precio "
        End Select

        ' The connection object stays assigned after closing, so the navigation methods below read
        ' this result.
        dsDataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
        Return dsDataSet
    End Function

    ''' <summary>
    ''' Moves through the result of the last query method run on the shared connection; call one of
    ''' them first.
    ''' </summary>
    Public Function siguiente() As Boolean
        Return conPostgreSQL.Siguiente()
    End Function

    ''' <summary>
    ''' Reports on the result of the most recent query method, not on a particular list.
    ''' </summary>
    Public Function estaVacio() As Boolean
        Return conPostgreSQL.estaVacio()
    End Function

    ''' <summary>
    ''' Returns to the first row of the last query's result, so it can be read again.
    ''' </summary>
    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub

    ''' <summary>
    ''' Row count of the last query run through the shared connection object.
    ''' </summary>
    Public Function CantidadRegistros() As Long
        Return conPostgreSQL.TotalFilas
    End Function

End Class
