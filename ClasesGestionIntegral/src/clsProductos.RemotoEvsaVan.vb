' Builds and runs a PostgreSQL query that lists the products offered in the shopping cart, each
' with a sale price computed inside SQL, and returns the rows as a DataSet. The price starts from
' the product cost converted by the currency rate. It can first be marked up by the product's own
' gain percentage, then rises in turn by the category percentage, the default price list
' percentage, VAT (or zero) and the brand percentage. Optional rounding wraps the whole price
' expression in CEIL and CAST, and the closing text is appended only after the expression is
' complete, so the prefix and suffix steps must stay paired. Brand, category and free-text word
' filters narrow the rows.
Partial Public Class clsProductos

    ''' <summary>
    ''' Returns the columns ID, Código, Detalle, Imagen and Precio, ordered by description. A zero
    ''' id leaves out that filter, and an empty Filtro adds no text condition. Rounding applies only
    ''' when boolRedondea is true and util.esTipoRedondeo accepts strTipoRedondeo.
    ''' </summary>
    Public Function getProductosRemotoEvsaVan_DataSet(Optional Filtro As String = "", Optional idProductoRubro As Long = 0, Optional idProductoMarca As Long = 0, Optional boolUtilizaPorcentajeProducto As Boolean = False, Optional boolRedondea As Boolean = False, Optional strTipoRedondeo As String = "", Optional boolIncluyeIVA As Boolean = False) As Data.DataSet
        ' A new connection is opened on every call and is closed again right after the query runs
        ' at the end of the method.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT p.id_producto AS ""ID"", "
        query &= "p.cod_producto AS ""Código"", "
        query &= "p.des_producto AS ""Detalle"", "
        query &= "p.imagen_producto AS ""Imagen"", "

        ' A rounding type that esTipoRedondeo does not know turns rounding off.
        If Not util.esTipoRedondeo(strTipoRedondeo) Then boolRedondea = False
        ' The opening CEIL( and CAST( here are closed by the suffix that strTipoRedondeo selects
        ' after the price expression, giving CEIL(CAST(price AS NUMERIC)/step)*step.
        If boolRedondea Then
            query &= "CEIL("
        End If

        If boolRedondea Then
            query &= "CAST("
        End If

        ' Without the product percentage, the base is p.costo_producto times m.imp_moneda_precio.
        ' Each later step turns the previous value v into v + pct*v/100. Because SQL has no
        ' variables here, every step repeats the full text of the earlier ones, so a change to one
        ' stage must be copied into every occurrence in all four branches.
        If Not boolUtilizaPorcentajeProducto Then
            ' Worked example: cost 100 at rate 1 with category 10% gives 110. List 20% gives 132,
            ' VAT 21% adds 27.72 for 159.72, and brand 5% adds 7.986 for 167.706.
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
                ' This is the same expression with the VAT percentage replaced by 0. The VAT term
                ' drops out while the text keeps the same parenthesis structure as the VAT branch.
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
            ' Here the base is first raised by p.porc_gan_producto. For example, cost 100 at rate
            ' 2 with a 25% gain gives 200 + 50 = 250, and the category, list, VAT and brand
            ' percentages then apply to that.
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

        ' Each suffix divides by a step, rounds up and multiplies back, so a price only ever rises
        ' to the next multiple. For 167.706 that gives 167.8 for "Centecimal", 168 for "Decimal",
        ' 170 for steps of 5 or 10, and 200 for steps of 50 or 100.
        If boolRedondea Then
            Select Case strTipoRedondeo
                Case "Centecimal"
                    query &= " AS NUMERIC)/0.10) * 0.10 "
                Case "Decimal"
                    query &= " AS NUMERIC)) "
                Case "Enteros de 5 en 5"
                    query &= " AS NUMERIC)/5.0)*5 "
                Case "Enteros de 10 en 10"
                    query &= " AS NUMERIC)/10.0)*10 "
                Case "Enteros de 50 en 50"
                    query &= " AS NUMERIC)/50.0)*50 "
                Case "Enteros de 100 en 100"
                    query &= " AS NUMERIC)/100.0)*100 "
                Case Else

            End Select
        End If

        ' The alias is applied to the rounded and the unrounded expression alike.
        query &= " AS ""Precio"" "

        ' The tables are listed with commas and linked by the WHERE conditions. listas_precios has
        ' no link to the product, so every row with lista_predeterminada true is paired with each
        ' product. A single default list therefore yields one row per product.
        query &= "FROM Productos p, "
        query &= "Monedas AS m, "
        query &= "listas_precios AS lp, "
        query &= "productos_marcas AS pm, "
        query &= "productos_rubros AS pr "

        query &= "WHERE p.fk_id_producto_rubro = pr.id_producto_rubro "
        query &= "AND p.fk_id_producto_marca = pm.id_producto_marca "
        query &= "AND p.fk_id_moneda = m.id_moneda "
        query &= "AND lp.lista_predeterminada = True "

        ' The ids are Long values concatenated as numbers. A value of 0 means no restriction on
        ' brand or category.
        If idProductoMarca <> 0 Then query &= "AND p.fk_id_producto_marca = " & idProductoMarca & " "
        If idProductoRubro <> 0 Then query &= "AND p.fk_id_producto_rubro = " & idProductoRubro & " "

        ' Whatever the other filters are, only products that are not discontinued and are marked
        ' for the shopping cart appear.
        query &= "AND p.discontinuado = False "
        query &= "AND p.incluir_en_carro_compras = True "

        If Filtro <> "" Then
            ' After trimming, Filtro is split on single spaces, and each word adds its own AND
            ' group. A row must therefore match every word, each in any one of five columns:
            ' description, code, notes, brand or category. Consecutive spaces produce an empty
            ' word whose pattern "%%" matches any non-null value.
            Dim arrPalabrasFiltros() As String = Split(Filtro.Trim, " ")
            For i = 0 To arrPalabrasFiltros.Length - 1
                ' The word is wrapped in % so it matches anywhere in the text. Backslashes are
                ' doubled because the literal is written as an E'' escape string, and single
                ' quotes are doubled so they stay inside the literal. Filtro is reused to hold the
                ' current pattern.
                Filtro = "%" & Replace(Replace(arrPalabrasFiltros(i), "\", "\\"), "'", "''") & "%"
                ' ILIKE makes each word match regardless of letter case.
                query &= "AND ((p.des_producto ILIKE E'" & Filtro & "') "
                query &= "or (p.cod_producto ILIKE E'" & Filtro & "') "
                query &= "or (p.obs_producto ILIKE E'" & Filtro & "') "
                query &= "or (pm.des_producto_marca ILIKE E'" & Filtro & "') "
                query &= "or (pr.des_producto_rubro ILIKE E'" & Filtro & "')) "
            Next
        End If
        query &= "ORDER BY p.des_producto "

        ' The query result becomes the return value before the connection opened at the start of
        ' the method is closed.
        getProductosRemotoEvsaVan_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

End Class
