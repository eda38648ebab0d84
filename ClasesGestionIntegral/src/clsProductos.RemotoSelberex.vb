' Builds and runs one PostgreSQL query that lists products that are not discontinued and are
' flagged for the shopping cart, with a sale price computed inside the SQL. The method opens a
' connection and appends the SELECT piece by piece to query. It picks one of four price formulas
' from boolUtilizaPorcentajeProducto and boolIncluyeIVA, may wrap that formula in an upward
' rounding, then adds brand, category and word filters. It returns the rows as a DataSet and
' closes the connection. The rounding prefix is written before the formula and its suffix after
' it, so both depend on the same boolRedondea value.
Imports ClasesGestionIntegral.mdlClasesSistema

Partial Public Class clsProductos

    ''' <summary>
    ''' Returns one row per matching product, joined with its category, brand, currency and the
    ''' default price list. A value of 0 for idProductoRubro or idProductoMarca adds no restriction,
    ''' and an empty Filtro skips the text search.
    ''' </summary>
    Public Function getProductosRemotoSelberex_DataSet(Optional ByVal Filtro As String = "",
                                                    Optional ByVal idProductoRubro As Long = 0, Optional ByVal idProductoMarca As Long = 0,
                                                    Optional ByVal boolUtilizaPorcentajeProducto As Boolean = False,
                                                    Optional ByVal boolRedondea As Boolean = False,
                                                    Optional ByVal strTipoRedondeo As String = "",
                                                    Optional ByVal boolIncluyeIVA As Boolean = False) As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' Plain assignment, not &=, resets whatever an earlier call left in query.
        query = "SELECT p.id_producto AS ""ID"", "
        query &= "p.cod_producto AS ""Código"", "
        ' Scalar subquery that yields NULL when the product has no active supplier row. PostgreSQL
        ' raises an error if a product has more than one active row, so the data must keep at most
        ' one.
        query &= "(SELECT pcpp.cod_producto_costo_por_proveedor "
        query &= "FROM productos_costos_por_proveedor AS pcpp  "
        query &= "WHERE pcpp.fk_id_producto = p.id_producto  "
        query &= "AND pcpp.es_activo = True) "
        query &= "AS ""Código Proveedor"", "
        query &= "p.des_producto AS ""Detalle"", "
        query &= "p.imagen_producto AS ""Imagen"", "
        ' These three columns, and Costo Sin IVA below, are the constant 0.0 in every row; only
        ' Precio Sin IVA is computed.
        query &= "0.0 AS ""Precio Público"", "
        query &= "0.0 AS ""% Margen"", "
        query &= "0.0 AS ""Precio Con IVA"", "

        ' Rounding is applied only when strTipoRedondeo passes util.esTipoRedondeo. Otherwise the
        ' flag is cleared, so neither this CEIL(CAST( prefix nor the matching suffix after the
        ' formula is written.
        If Not util.esTipoRedondeo(strTipoRedondeo) Then boolRedondea = False
        If boolRedondea Then query &= "CEIL("
        If boolRedondea Then query &= "CAST("

        ' Price chain without the product's own margin. C = costo_producto * imp_moneda_precio, B
        ' = C plus porc_precio_producto_rubro percent, L = B plus porc_lista_precio percent, T = L
        ' plus porc_iva_producto percent, and the result is T plus porc_precio_producto_marca
        ' percent. Each step is written out inline, which is why the same subexpressions repeat.
        ' Example: cost 100, rate 1, category 10, list 20, IVA 21 and brand 5 give B 110, L 132, T
        ' 159.72 and a result of 167.706.
        If Not boolUtilizaPorcentajeProducto Then
            If boolIncluyeIVA Then
                query &= "((p.porc_iva_producto * ("
                query &= "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "
                query &= " + "
                query &= "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100) "
                query &= ") / 100) "
                query &= " + "
                query &= "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "
                query &= " + "
                query &= "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100)) "
                query &= " + "
                query &= "(pm.porc_precio_producto_marca * "
                query &= "((p.porc_iva_producto * ("
                query &= "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "
                query &= " + "
                query &= "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100) "
                query &= ") / 100) "
                query &= " + "
                query &= "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "
                query &= " + "
                query &= "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100)) "
                query &= "/ 100 "
                query &= ") "
            Else
                ' Same chain with the IVA factor replaced by 0, so T equals L. With the numbers
                ' above the result is 132 * 1.05 = 138.6.
                query &= "((0 * ("
                query &= "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "
                query &= " + "
                query &= "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100) "
                query &= ") / 100) "
                query &= " + "
                query &= "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "
                query &= " + "
                query &= "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100)) "
                query &= " + "
                query &= "(pm.porc_precio_producto_marca * "
                query &= "((0 * ("
                query &= "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "
                query &= " + "
                query &= "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100) "
                query &= ") / 100) "
                query &= " + "
                query &= "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "
                query &= " + "
                query &= "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100)) "
                query &= "/ 100 "
                query &= ") "
            End If
        Else
            ' Here C first gets porc_gan_producto percent added, C' = C + C * porc_gan_producto /
            ' 100, and the rest of the chain is unchanged. Example: cost 100, rate 1 and product
            ' margin 30 give C' 130. With category 10, list 20, IVA 21 and brand 5 this gives B
            ' 143, L 171.6, T 207.636 and about 218.02.
            If boolIncluyeIVA Then
                query &= "((p.porc_iva_producto * ("
                query &= "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) "
                query &= " + "
                query &= "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100) "
                query &= ") / 100) "
                query &= " + "
                query &= "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) "
                query &= " + "
                query &= "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100)) "
                query &= " + "
                query &= "(pm.porc_precio_producto_marca * "
                query &= "((p.porc_iva_producto * ("
                query &= "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) "
                query &= " + "
                query &= "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100) "
                query &= ") / 100) "
                query &= " + "
                query &= "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) "
                query &= " + "
                query &= "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100)) "
                query &= "/ 100 "
                query &= ") "
            Else
                ' Product-margin chain without IVA. With the previous numbers the result is 171.6
                ' * 1.05 = 180.18.
                query &= "((0 * ("
                query &= "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) "
                query &= " + "
                query &= "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100) "
                query &= ") / 100) "
                query &= " + "
                query &= "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) "
                query &= " + "
                query &= "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100)) "
                query &= " + "
                query &= "(pm.porc_precio_producto_marca * "
                query &= "((0 * ("
                query &= "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) "
                query &= " + "
                query &= "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100) "
                query &= ") / 100) "
                query &= " + "
                query &= "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) "
                query &= " + "
                query &= "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100)) "
                query &= "/ 100 "
                query &= ") "
            End If
        End If

        ' CEIL(CAST( is already open from above, and only these six labels close it. Any other
        ' strTipoRedondeo turns boolRedondea off above, so nothing is opened or closed. Every
        ' case rounds up, never to nearest. For example, 1677.06 becomes 1677.1
        ' with "Centecimal", and 1386 becomes 1390 with steps of 5 or 10 and 1400 with steps of 50
        ' or 100.
        If boolRedondea Then
            ' Dividing by the step, taking CEIL and multiplying back rounds up to a multiple of
            ' the step. With 167.706 this gives 167.8 for Centecimal, 168 for Decimal, 170 for
            ' steps of 5 or 10, and 200 for steps of 50 or 100.
            Select Case strTipoRedondeo
                Case "Centecimal"
                    query &= " AS NUMERIC)/0.10) * 0.10 "
                Case "Decimal"
                    ' This label has no divisor, so CEIL alone rounds up to a whole number.
                    query &= " AS NUMERIC)) "
                Case "Enteros de 5 en 5"
                    query &= " AS NUMERIC)/5.0)*5 "
                Case "Enteros de 10 en 10"
                    query &= " AS NUMERIC)/10.0)*10 "
                Case "Enteros de 50 en 50"
                    query &= " AS NUMERIC)/50.0)*50 "
                Case "Enteros de 100 en 100"
                    query &= " AS NUMERIC)/100.0)*100 "
            End Select
        End If

        ' The alias closes the computed column and is the same in all four formula branches, with
        ' or without IVA.
        query &= " AS ""Precio Sin IVA"", "

        query &= "0.0 AS ""Costo Sin IVA"", "
        query &= "pm.des_producto_marca AS ""Marca"", "
        query &= "pr.des_producto_rubro AS ""Rubro"", "
        query &= "p.porc_iva_producto AS ""IVA"", "
        query &= "p.stock_temporal AS ""Stock"", "
        query &= "p.stock_temporal_detalle  AS ""Detalle Stock"" "
        ' These are implicit comma joins. The WHERE conditions tie each product to its category,
        ' brand and currency, so a product whose foreign key matches no row is left out.
        query &= "FROM Productos p, "
        query &= "Monedas AS m, "
        query &= "listas_precios AS lp, "
        query &= "productos_marcas AS pm, "
        query &= "productos_rubros AS pr "
        query &= "WHERE p.fk_id_producto_rubro = pr.id_producto_rubro "
        query &= "AND p.fk_id_producto_marca = pm.id_producto_marca "
        query &= "AND p.fk_id_moneda = m.id_moneda "
        ' listas_precios is not joined to the product, and only this condition limits it. Each
        ' product is therefore paired with every default list: with none the query returns no
        ' rows, and with two each product appears twice.
        query &= "AND lp.lista_predeterminada = True "


        ' The ids are Long and are concatenated as numbers; the default of 0 adds no condition.
        If idProductoMarca <> 0 Then query &= "AND p.fk_id_producto_marca = " & idProductoMarca & " "
        If idProductoRubro <> 0 Then query &= "AND p.fk_id_producto_rubro = " & idProductoRubro & " "

        ' Only products that are still active and flagged for the shopping cart are listed,
        ' whatever the other filters are.
        query &= "AND p.discontinuado = False "
        query &= "AND p.incluir_en_carro_compras = True "

        If Filtro <> "" Then
            Dim arrFiltro() As String
            Dim i As Integer

            ' Splits on single spaces after trimming the ends. Consecutive inner spaces leave
            ' empty words, whose pattern %% matches any non-null text.
            arrFiltro = Split(Filtro.Trim, " ")

            ' Each word adds its own AND group, so a row must match every word, each in any one of
            ' the six fields. Example: 'tornillo acero' keeps a product whose description holds
            ' tornillo and whose brand holds acero.
            For i = 0 To arrFiltro.Length - 1
                ' Filtro is reused for the pattern; it is ByVal, so the caller's string is
                ' untouched. Doubling single quotes keeps the word inside the SQL literal, and the
                ' percent signs make ILIKE a case-insensitive substring match.
                Filtro = "%" & arrFiltro(i).Replace("'", "''") & "%"
                query &= "AND ((p.des_producto ILIKE '" & Filtro & "') "
                query &= "or (p.cod_producto ILIKE '" & Filtro & "') "
                query &= "or (p.obs_producto ILIKE '" & Filtro & "') "
                query &= "or (pm.des_producto_marca ILIKE '" & Filtro & "') "
                query &= "or (pr.des_producto_rubro ILIKE '" & Filtro & "') "

                query &= "or "
                ' Same scalar subquery as the Código Proveedor column. When it is NULL this branch
                ' is not true, and the other five fields decide.
                query &= "((SELECT pcpp.cod_producto_costo_por_proveedor "
                query &= "FROM productos_costos_por_proveedor AS pcpp  "
                query &= "WHERE pcpp.fk_id_producto = p.id_producto  "
                query &= "AND pcpp.es_activo = True) "

                query &= " ILIKE '" & Filtro & "')) "
            Next
        End If

        ' Rows are sorted by description only, so products with equal descriptions have no defined
        ' order among them.
        query &= "ORDER BY p.des_producto "

        ' The query runs once on the connection opened at the start, and that connection is closed
        ' before the result is returned.
        Dim myReturn As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
        Return myReturn
    End Function

End Class
