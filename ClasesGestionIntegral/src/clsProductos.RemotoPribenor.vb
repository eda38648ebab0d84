' Builds and runs a PostgreSQL query that lists non-discontinued products marked for price lists,
' each with a sale price computed inside the SQL. The price comes from cost, currency rate, and
' the rubro, default price list and marca percentages, optionally with the product's own margin,
' IVA and upward rounding. The single method builds the statement piece by piece in the class
' field query: fixed columns first, then a price expression chosen by two flags and wrapped in
' rounding text, then joins and filters. It opens a connection in the field conPostgreSQL before
' building, runs the text through consultas_DataSet, and closes the connection afterwards.
Imports ClasesConexionGestionIntegral

Partial Public Class clsProductos

    ''' <summary>
    ''' Returns one row per matching product, sorted by description; Filtro holds space-separated
    ''' search words, a zero id means no filter on that column, and strTipoRedondeo only matters
    ''' when boolRedondea is true.
    ''' </summary>
    Public Function getProductosRemotoPribenor_DataSet(Optional ByVal Filtro As String = "",
                                                     Optional ByVal idProductoRubro As Long = 0,
                                                     Optional ByVal idProductoMarca As Long = 0,
                                                     Optional ByVal boolUtilizaPorcentajeProducto As Boolean = False,
                                                     Optional ByVal boolRedondea As Boolean = False,
                                                     Optional ByVal strTipoRedondeo As String = "",
                                                     Optional ByVal boolIncluyeIVA As Boolean = False) As DataSet
        '-----------------------------------------------------------------------------
        '20150620.1923
        '-----------------------------------------------------------------------------
        conPostgreSQL = New clsConectarPostgreSQL
        ' The connection stays open while the text is built, and closeConection runs only after
        ' consultas_DataSet has returned at the end.
        conPostgreSQL.openConection("")

        ' query is a class-level field, so this first assignment uses = rather than += to discard
        ' any text left by an earlier call.
        query = "SELECT p.id_producto AS ""ID"", "
        query += "p.cod_producto AS ""Código"", "
        query += "p.des_producto AS ""Detalle"", "
        query += "p.imagen_producto AS ""Imagen"", "
        ' Precio Público and Precio Con IVA, like Costo Sin IVA further down, are the literal 0.0
        ' in every row; only Precio Sin IVA is computed.
        query += "0.0 AS ""Precio Público"", "
        query += "0.0 AS ""Precio Con IVA"", "
        ' A rounding type that esTipoRedondeo does not know turns rounding off.
        If Not util.esTipoRedondeo(strTipoRedondeo) Then boolRedondea = False
        ' The two openers go in this order so the text reads CEIL(CAST(price; the Select Case
        ' after the price expression adds the matching AS NUMERIC) and the closing parenthesis of
        ' CEIL.
        If boolRedondea Then
            query += "CEIL("
        End If
        If boolRedondea Then
            query += "CAST("
        End If
        ' Without the product percentage, the base C is costo_producto times imp_moneda_precio. R
        ' adds the rubro percentage to C, L adds the default list percentage to R, B adds
        ' porc_iva_producto (or 0) to L, and the price adds the marca percentage to B, each step
        ' as x + pct*x/100. Example: cost 100, rate 1, rubro 10, list 20, IVA 21, marca 5 gives R
        ' 110, L 132, B 159.72 and price 167.706.
        If boolUtilizaPorcentajeProducto = False Then
            If boolIncluyeIVA Then
                ' The text is B + marca*B/100 written out in full: B appears twice, and each copy
                ' repeats R and L literally, so a change to the formula has to be made in every
                ' copy across all four branches.
                query += "((p.porc_iva_producto * ("
                query += "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "
                query += " + "
                query += "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100) "
                query += ") / 100) "
                query += " + "
                query += "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "
                query += " + "
                query += "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100)) "
                query += " + "
                query += "(pm.porc_precio_producto_marca * "
                query += "((p.porc_iva_producto * ("
                query += "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "
                query += " + "
                query += "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100) "
                query += ") / 100) "
                query += " + "
                query += "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "
                query += " + "
                query += "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100)) "
                query += "/ 100 "
                query += ") "
            Else
                ' Same shape as the IVA branch with the IVA percentage replaced by 0, so B equals
                ' L; with the example numbers the price is 132 * 1.05 = 138.6.
                query += "((0 * ("
                query += "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "
                query += " + "
                query += "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100) "
                query += ") / 100) "
                query += " + "
                query += "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "
                query += " + "
                query += "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100)) "
                query += " + "
                query += "(pm.porc_precio_producto_marca * "
                query += "((0 * ("
                query += "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "
                query += " + "
                query += "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100) "
                query += ") / 100) "
                query += " + "
                query += "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "
                query += " + "
                query += "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100)) "
                query += "/ 100 "
                query += ") "
            End If
        Else
            ' Here C itself first gains the product margin: C = cost*rate +
            ' cost*rate*porc_gan_producto/100. With margin 30 and the numbers above, C is 130, R
            ' 143, L 171.6, B with IVA 207.636 and the price 218.0178.
            If boolIncluyeIVA Then
                query += "((p.porc_iva_producto * ("
                query += "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) "
                query += " + "
                query += "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100) "
                query += ") / 100) "
                query += " + "
                query += "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) "
                query += " + "
                query += "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100)) "
                query += " + "
                query += "(pm.porc_precio_producto_marca * "
                query += "((p.porc_iva_producto * ("
                query += "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) "
                query += " + "
                query += "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100) "
                query += ") / 100) "
                query += " + "
                query += "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) "
                query += " + "
                query += "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100)) "
                query += "/ 100 "
                query += ") "
            Else
                ' Margin but no IVA, so B equals L; with the same example the price is 171.6 *
                ' 1.05 = 180.18.
                query += "((0 * ("
                query += "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) "
                query += " + "
                query += "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100) "
                query += ") / 100) "
                query += " + "
                query += "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) "
                query += " + "
                query += "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100)) "
                query += " + "
                query += "(pm.porc_precio_producto_marca * "
                query += "((0 * ("
                query += "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) "
                query += " + "
                query += "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100) "
                query += ") / 100) "
                query += " + "
                query += "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) "
                query += " + "
                query += "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100)) "
                query += "/ 100 "
                query += ") "
            End If
        End If
        If boolRedondea Then
            ' Each case closes the CAST with AS NUMERIC, divides by a step, closes CEIL and
            ' multiplies back, so the price rises to the next multiple of the step and a value
            ' already on a multiple is unchanged. Example 167.706: Centecimal gives 1677.06, then
            ' 1678, then 167.8; Enteros de 5 en 5 gives 33.54, then 34, then 170.
            Select Case strTipoRedondeo
                Case "Centecimal"
                    query += " AS NUMERIC)/0.10) * 0.10 "
                ' Decimal has no step, so CEIL alone rounds up to the next whole number: 167.706
                ' becomes 168.
                Case "Decimal"
                    query += " AS NUMERIC)) "
                Case "Enteros de 5 en 5"
                    query += " AS NUMERIC)/5.0)*5 "
                Case "Enteros de 10 en 10"
                    query += " AS NUMERIC)/10.0)*10 "
                Case "Enteros de 50 en 50"
                    query += " AS NUMERIC)/50.0)*50 "
                Case "Enteros de 100 en 100"
                    query += " AS NUMERIC)/100.0)*100 "
                ' Every rounding type that reaches this Select must close both openers added
                ' earlier; Case Else adds no text.
                Case Else

            End Select
        End If
        ' The alias names the whole price expression, rounded or not, and its value includes IVA
        ' whenever boolIncluyeIVA is true.
        query += " AS ""Precio Sin IVA"", "
        query += "0.0 AS ""Costo Sin IVA"", "
        query += "pm.des_producto_marca AS ""Marca"", "
        query += "pr.des_producto_rubro AS ""Rubro"", "
        query += "p.porc_iva_producto AS ""IVA"", "
        query += "p.stock_temporal AS ""Stock"", "
        query += "p.stock_temporal_detalle  AS ""Detalle Stock"" "
        ' The tables are listed with commas and joined only in the WHERE clause; listas_precios
        ' has no join condition, so each product row appears once per list with
        ' lista_predeterminada true, and no rows appear if no list has it.
        query += "FROM Productos p, "
        query += "Monedas AS m, "
        query += "listas_precios AS lp, "
        query += "productos_marcas AS pm, "
        query += "productos_rubros AS pr "
        query += "WHERE p.fk_id_producto_rubro = pr.id_producto_rubro "
        query += "AND p.fk_id_producto_marca = pm.id_producto_marca "
        query += "AND p.fk_id_moneda = m.id_moneda "
        query += "AND lp.lista_predeterminada = True "
        ' The ids are Long values, so they are concatenated as plain digits.
        If idProductoMarca <> 0 Then
            query += "AND p.fk_id_producto_marca = " & idProductoMarca & " "
        End If
        If idProductoRubro <> 0 Then
            query += "AND p.fk_id_producto_rubro = " & idProductoRubro & " "
        End If
        ' Discontinued products and products not included in price lists never appear, whatever
        ' the other filters are.
        query += "AND p.discontinuado = False "
        query += "AND p.incluir_en_listas_precios = True "
        If Filtro <> "" Then
            ' Filtro is trimmed and split on single spaces. Each word adds its own AND group, so a
            ' row must match every word, each one in at least one of the five columns, without
            ' regard to case because of ILIKE. Two spaces in a row give an empty word, whose %%
            ' pattern matches any non-null value.
            Dim reg() As String = Split(Filtro.Trim, " ", -1)
            Dim Cont As Integer

            For Cont = 0 To reg.Length - 1
                ' Filtro is reused to hold the pattern for the current word; single quotes are
                ' doubled so a word containing an apostrophe stays inside the SQL literal.
                Filtro = "%" & reg(Cont).Replace("'", "''") & "%"
                query += "AND ((p.des_producto ILIKE '" & Filtro & "') "
                query += "or (p.cod_producto ILIKE '" & Filtro & "') "
                query += "or (p.obs_producto ILIKE '" & Filtro & "') "
                query += "or (pm.des_producto_marca ILIKE '" & Filtro & "') "
                query += "or (pr.des_producto_rubro ILIKE '" & Filtro & "')) "
            Next

        End If
        ' Rows come back sorted by product description, whatever the filters.
        query += "ORDER BY p.des_producto "

        ' Assigning to the function name sets the return value, which is the DataSet that
        ' consultas_DataSet produces for the finished text.
        getProductosRemotoPribenor_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

    End Function

End Class
