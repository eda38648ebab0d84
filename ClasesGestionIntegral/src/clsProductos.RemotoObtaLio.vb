' Builds and runs one PostgreSQL query that lists products that are not discontinued and are
' marked for the shopping cart. Each product is joined with its brand, category, currency and the
' default price list, and the result comes back as a DataSet. The one computed price column adds a
' chain of markups to the cost after converting it by the currency rate: an optional per-product
' gain, the category percentage, the price-list percentage, optional IVA and then the brand
' percentage. That value can also be wrapped in ceiling-based rounding. The SQL text is built
' piece by piece into query, so the rounding prefix written before the price expression and the
' suffix chosen after it must stay matched.
Imports ClasesConexionGestionIntegral

Partial Public Class clsProductos

#Region "Productos"

#Region "Productos Remoto"

  ''' <summary>
  ''' Returns rows for matching products, paired with each default price list. Filtro words narrow
  ''' the rows by text, and a zero id means no brand or category filter.
  ''' boolUtilizaPorcentajeProducto adds p.porc_gan_producto to the base, boolIncluyeIVA adds
  ''' p.porc_iva_producto, and boolRedondea with strTipoRedondeo rounds the computed price up.
  ''' </summary>
  Public Function getProductosRemotoObtaLio_DataSet(Optional ByVal Filtro As String = "", Optional idProductoRubro As Long = 0, Optional ByVal idProductoMarca As Long = 0, _
                                                     Optional ByVal boolUtilizaPorcentajeProducto As Boolean = False, Optional ByVal boolRedondea As Boolean = False, Optional ByVal strTipoRedondeo As String = "", Optional ByVal boolIncluyeIVA As Boolean = False) As DataSet
    ' conPostgreSQL and query are not local variables, so each call replaces what they held. The
    ' connection is opened before the text is built and is used for a single query.
    conPostgreSQL = New clsConectarPostgreSQL
    conPostgreSQL.openConection("")

    ' Aliases in double quotes become the DataSet column names, keeping case, accents and spaces,
    ' so renaming an alias changes the column name that callers read.
    query = "SELECT p.id_producto AS ""ID"", "
    query = query & "p.cod_producto AS ""Código"", "
    query = query & "p.des_producto AS ""Detalle"", "
    query = query & "p.imagen_producto AS ""Imagen"", "
    ' Precio Público, % Margen and Precio Con IVA, and Costo Neto further down, are 0.0 in every
    ' row. Only Precio Sin IVA is computed from the tables.
    query = query & "0.0 AS ""Precio Público"", "
    query = query & "0.0 AS ""% Margen"", "
    query = query & "0.0 AS ""Precio Con IVA"", "
    ' CEIL( and CAST( stay open until the Select after the price expression closes them, so a
    ' strTipoRedondeo that matches none of the case strings there turns rounding off.
    If Not util.esTipoRedondeo(strTipoRedondeo) Then boolRedondea = False
    If boolRedondea Then
      ' Opening CEIL and then CAST here gives the final form CEIL(CAST(price AS
      ' NUMERIC)/step)*step, which moves the price up to the next multiple of step and never down.
      query = query & "CEIL("
    End If
    If boolRedondea Then
      query = query & "CAST("
    End If

    ' Without the product percentage, the base B is cost times m.imp_moneda_precio. The category
    ' step gives R = B + pr*B/100, the list step gives L = R + lp*R/100, IVA gives V = L +
    ' iva*L/100, and the brand step gives V + pm*V/100. Example: cost 100, rate 1, category 10,
    ' list 20, IVA 21 and brand 5 give R 110, L 132, V 159.72 and a result of 167.706.
    If Not boolUtilizaPorcentajeProducto Then
      If boolIncluyeIVA Then
        query = query & "((p.porc_iva_producto * ("
        query = query + "(p.costo_producto * m.imp_moneda_precio) + "
        query = query + "((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "
        query = query + " + "
        query = query + "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100) "
        query = query + ") / 100) "
        query = query + " + "
        query = query + "(p.costo_producto * m.imp_moneda_precio) + "
        query = query + "((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "
        query = query + " + "
        query = query + "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100)) "

        query = query + " + "

        ' The brand percentage multiplies the full value V, so V is written out a second time
        ' inside this term. Any change to the formula must be made in both copies, and in every
        ' branch below.
        query = query + "(pm.porc_precio_producto_marca * "

        query = query & "((p.porc_iva_producto * ("
        query = query + "(p.costo_producto * m.imp_moneda_precio) + "
        query = query + "((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "
        query = query + " + "
        query = query + "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100) "
        query = query + ") / 100) "
        query = query + " + "
        query = query + "(p.costo_producto * m.imp_moneda_precio) + "
        query = query + "((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "
        query = query + " + "
        query = query + "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100)) "
        query = query & "/ 100 "
        query = query & ") "

      Else
        ' Without IVA the same shape is kept with 0 in place of porc_iva_producto, so V equals L.
        ' The earlier example gives 132, and 138.6 after the 5 percent brand markup.
        query = query & "((0 * ("

        query = query + "(p.costo_producto * m.imp_moneda_precio) + "
        query = query + "((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "
        query = query + " + "
        query = query + "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100) "

        query = query + ") / 100) "
        query = query + " + "
        query = query + "(p.costo_producto * m.imp_moneda_precio) + "
        query = query + "((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "
        query = query + " + "
        query = query + "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100)) "

        query = query + " + "

        query = query + "(pm.porc_precio_producto_marca * "

        query = query & "((0 * ("

        query = query + "(p.costo_producto * m.imp_moneda_precio) + "
        query = query + "((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "
        query = query + " + "
        query = query + "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100) "

        query = query + ") / 100) "
        query = query + " + "
        query = query + "(p.costo_producto * m.imp_moneda_precio) + "
        query = query + "((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "
        query = query + " + "
        query = query + "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100)) "
        query = query & "/ 100 "
        query = query & ") "

      End If

    Else

      ' With the product percentage, B becomes cost*rate + cost*rate*porc_gan_producto/100
      ' everywhere B appears. A gain of 30 on cost 100 at rate 1 gives B = 130, and the category,
      ' list, IVA and brand steps then run unchanged on it.
      If boolIncluyeIVA Then
        query = query + "((p.porc_iva_producto * ("
        query = query + "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) "
        query = query + " + "
        query = query + "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100) "
        query = query + ") / 100) "
        query = query + " + "
        query = query + "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) "
        query = query + " + "
        query = query + "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100)) "

        query = query + " + "

        query = query + "(pm.porc_precio_producto_marca * "

        query = query + "((p.porc_iva_producto * ("
        query = query + "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) "
        query = query + " + "
        query = query + "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100) "
        query = query + ") / 100) "
        query = query + " + "
        query = query + "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) "
        query = query + " + "
        query = query + "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100)) "
        query = query & "/ 100 "
        query = query & ") "

      Else
        ' Same IVA-free shape as the branch above, with 0 as the IVA percentage, applied to the
        ' gain-adjusted base.
        query = query & "((0 * ("
        query = query + "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) "
        query = query + " + "
        query = query + "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100) "
        query = query + ") / 100) "
        query = query + " + "
        query = query + "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) "
        query = query + " + "
        query = query + "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100)) "

        query = query + " + "

        query = query + "(pm.porc_precio_producto_marca * "

        query = query & "((0 * ("
        query = query + "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) "
        query = query + " + "
        query = query + "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100) "
        query = query + ") / 100) "
        query = query + " + "
        query = query + "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) "
        query = query + " + "
        query = query + "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100)) "
        query = query & "/ 100 "
        query = query & ") "
      End If
    End If

    If boolRedondea Then
      ' Each case closes the CAST and CEIL opened before the price, dividing by the step before
      ' the ceiling and multiplying back after it. For 167.706: Centecimal gives 167.8, Decimal
      ' gives 168, steps of 5 or 10 give 170, and steps of 50 or 100 give 200.
      Select Case strTipoRedondeo
        Case "Centecimal"
          query = query & " AS NUMERIC)/0.10) * 0.10 "
        Case "Decimal"
          query = query & " AS NUMERIC)) "
        Case "Enteros de 5 en 5"
          query = query & " AS NUMERIC)/5.0)*5 "
        Case "Enteros de 10 en 10"
          query = query & " AS NUMERIC)/10.0)*10 "
        Case "Enteros de 50 en 50"
          query = query & " AS NUMERIC)/50.0)*50 "
        Case "Enteros de 100 en 100"
          query = query & " AS NUMERIC)/100.0)*100 "
      End Select
    End If
    ' The computed value gets this label for every combination of flags, including when
    ' boolIncluyeIVA has added the IVA percentage.
    query = query & " AS ""Precio Sin IVA"", "
    query = query & "0.0 AS ""Costo Neto"", "
    query = query & "pm.des_producto_marca AS ""Marca"", "
    query = query & "pr.des_producto_rubro AS ""Rubro"", "
    query = query & "p.porc_iva_producto AS ""IVA"", "
    query = query & "p.stock_temporal AS ""Stock"", "
    query = query & "p.stock_temporal_detalle  AS ""Detalle Stock"" "

    ' The tables are joined through equality tests in WHERE. listas_precios has no join condition,
    ' so every product is paired with each list that passes the lista_predeterminada test.
    query = query & "FROM Productos p, "
    query = query & "Monedas AS m, "
    query = query & "listas_precios AS lp, "
    query = query & "productos_marcas AS pm, "
    query = query & "productos_rubros AS pr "
    query = query & "WHERE p.fk_id_producto_rubro = pr.id_producto_rubro "
    query = query & "AND p.fk_id_producto_marca = pm.id_producto_marca "
    query = query & "AND p.fk_id_moneda = m.id_moneda "
    ' With one default list each product appears once. With none the result is empty, and with
    ' several each product repeats once per list, priced with that list's percentage.
    query = query & "AND lp.lista_predeterminada = True "
    ' Zero means no filter for both ids. A non-zero id is concatenated into the text as a number.
    If idProductoMarca <> 0 Then
      query = query & "AND p.fk_id_producto_marca = " & idProductoMarca & " "
    End If
    If idProductoRubro <> 0 Then
      query = query & "AND p.fk_id_producto_rubro = " & idProductoRubro & " "
    End If
    query = query & "AND p.discontinuado = False "
    query = query & "AND p.incluir_en_carro_compras = True "

    If Filtro <> "" Then
      ' Splitting on a single space turns each word into its own AND group, so a row must contain
      ' every word, each in any of the five columns; "tornillo 8mm" needs both words present.
      ' Repeated spaces produce empty words whose pattern '%%' matches any non-null column, so
      ' they do not narrow the result.
      Dim words() As String = Split(Filtro.Trim, " ", , CompareMethod.Binary)
      Dim cont As Integer
      For cont = 0 To words.Length - 1
        ' Doubling single quotes keeps a quote typed in a word inside the SQL literal. The % on
        ' both sides lets the word match anywhere in the column, and ILIKE ignores case.
        Filtro = "%" + words(cont).Replace("'", "''") + "%"
        query = query & "AND ((p.des_producto ILIKE '" + Filtro + "') "
        query = query & "or (p.cod_producto ILIKE '" + Filtro + "') "
        query = query & "or (p.obs_producto ILIKE '" + Filtro + "') "
        query = query & "or (pm.des_producto_marca ILIKE '" + Filtro + "') "
        query = query & "or (pr.des_producto_rubro ILIKE '" + Filtro + "')) "
      Next
    End If

    ' Rows are sorted by product description only, so products with the same description come back
    ' in no defined order.
    query = query & "ORDER BY p.des_producto "

    Dim dtsConsulta As DataSet
    ' The query runs once, and the connection is closed before the DataSet is returned to the
    ' caller.
    dtsConsulta = conPostgreSQL.consultas_DataSet(query)
    conPostgreSQL.closeConection()
    Return dtsConsulta
  End Function
#End Region

#End Region

End Class
