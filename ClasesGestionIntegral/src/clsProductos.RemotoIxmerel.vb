' Builds and runs a PostgreSQL query that lists the products to publish on the web, with one
' computed sale price per product, and returns the rows as a DataSet. The price is written into
' the SQL text as a chain of percentage markups on cost times the currency rate. It can add a
' product gain, IVA and ceiling-based rounding. Optional marca, rubro and text filters are
' appended after the fixed joins. The method reassigns conPostgreSQL and query, which are not
' declared locally, on every call, then opens, queries and closes in that order.
Imports ClasesConexionGestionIntegral
'''''''''''''''''''''''''''''''''''''''''''''Productos'''''''''''''''''''''''''''''''
Partial Public Class clsProductos

#Region "Ixmerel Remoto"


    ''' <summary>
    ''' OBTIENE INFORMACION A ENVIAR HACIA IXMEREL REMOTO
    ''' Obtiene los datos de los Productos a publicar en la WEB en formato DataSet.
    ''' </summary>
    Function getProductosRemotoIxmerel_DataSet(Optional ByVal Filtro As String = "",
                                               Optional ByVal idProductoRubro As Long = 0,
                                               Optional ByVal idProductoMarca As Long = 0,
                                               Optional ByVal boolUtilizaPorcentajeProducto As Boolean = False,
                                               Optional ByVal boolRedondea As Boolean = False,
                                               Optional ByVal strTipoRedondeo As String = "",
                                               Optional ByVal boolIncluyeIVA As Boolean = False) As DataSet

        ' A new connection object is created on each call, so nothing from a previous call's
        ' connection is reused.
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' Precio Público, Precio Con IVA, Costo Final and Costo Final Sin IVA are literal 0.0
        ' columns, so the DataSet has them but only Precio Sin IVA is computed by this query.
        query =
        "SELECT p.id_producto AS ""ID"", " &
        "p.cod_producto AS ""Código"", " &
        "p.des_producto AS ""Detalle"", " &
        "p.imagen_producto AS ""Imagen"", " &
        "0.0 AS ""Precio Público"", " &
        "0.0 AS ""Precio Con IVA"", "

        ' The CEIL( and CAST( opened here are closed only by a matching Case below, so a
        ' strTipoRedondeo other than the six listed texts turns rounding off.
        If Not util.esTipoRedondeo(strTipoRedondeo) Then boolRedondea = False
        ' CEIL( is emitted before CAST( so that the Select Case tail can close them in reverse
        ' order. For example, "Enteros de 10 en 10" yields CEIL(CAST(expr AS NUMERIC)/10.0)*10.
        ' The two If blocks must stay in this order and share the same condition as the tail.
        If boolRedondea = True Then
            query = query & "CEIL("
        End If
        If boolRedondea = True Then
            query = query & "CAST("
        End If

        ' Chooses the base amount. Without the product percentage, the base c is costo_producto *
        ' imp_moneda_precio. With it, each occurrence of c becomes c + c * porc_gan_producto /
        ' 100. Apart from that, the four branches share one expression shape.
        If boolUtilizaPorcentajeProducto = False Then
            If boolIncluyeIVA = True Then
                ' The expression expands to c * (1 + rubro/100) * (1 + lista/100) * (1 + iva/100)
                ' * (1 + marca/100). With cost 100, rate 1, rubro 10, lista 20, IVA 21 and marca
                ' 5, the steps are 110, then 132, then 159.72, then 167.706. The marca term
                ' multiplies the whole IVA-inclusive subtotal, not just the cost.
                query = query &
                "((p.porc_iva_producto * (" &
                "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) " & ' Porcentaje de Ganancia de Precio POR RUBRO
                " + " &
                "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100) " & ' Porcentaje de Ganancia de Precio POR LISTA DE PRECIO
                ") / 100) " &
                " + " &
                "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) " & ' Porcentaje de Ganancia de Precio POR RUBRO
                " + " &
                "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100)) " & ' Porcentaje de Ganancia de Precio POR LISTA DE PRECIO
                " + " &
                "(pm.porc_precio_producto_marca * " &
                "((p.porc_iva_producto * (" &
                "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) " & ' Porcentaje de Ganancia de Precio POR RUBRO
                " + " &
                "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100) " & ' Porcentaje de Ganancia de Precio POR LISTA DE PRECIO
                ") / 100) " &
                " + " &
                "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) " & ' Porcentaje de Ganancia de Precio POR RUBRO
                " + " &
                "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100)) " &
                "/ 100 " &
                ") "
            Else
                ' The literal 0 takes the place of porc_iva_producto, so the IVA factor becomes 1.
                ' The parentheses stay identical to the IVA branch. In the example above, the
                ' price becomes 132 * 1.05 = 138.6.
                query = query &
                "((0 * (" &
                "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) " & ' Porcentaje de Ganancia de Precio POR RUBRO
                " + " &
                "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100) " & ' Porcentaje de Ganancia de Precio POR LISTA DE PRECIO
                ") / 100) " &
                " + " &
                "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) " & ' Porcentaje de Ganancia de Precio POR RUBRO
                " + " &
                "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100)) " & ' Porcentaje de Ganancia de Precio POR LISTA DE PRECIO
                " + " &
                "(pm.porc_precio_producto_marca * " &
                "((0 * (" &
                "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) " & ' Porcentaje de Ganancia de Precio POR RUBRO
                " + " &
                "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100) " & ' Porcentaje de Ganancia de Precio POR LISTA DE PRECIO
                ") / 100) " &
                " + " &
                "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) " & ' Porcentaje de Ganancia de Precio POR RUBRO
                " + " &
                "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100)) " &
                "/ 100 " &
                ") "
            End If
        Else
            ' This is the same formula with the base raised by the product's own gain first. With
            ' cost 100 and porc_gan_producto 30, the base is 130, and the rubro, lista, IVA and
            ' marca markups then apply to 130 instead of 100.
            If boolIncluyeIVA = True Then
                query = query &
                "((p.porc_iva_producto * (" &
                "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) " & ' Porcentaje de Ganancia de Precio POR RUBRO
                " + " &
                "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100) " & ' Porcentaje de Ganancia de Precio POR LISTA DE PRECIO
                ") / 100) " &
                " + " &
                "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) " & ' Porcentaje de Ganancia de Precio POR RUBRO
                " + " &
                "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100)) " & ' Porcentaje de Ganancia de Precio POR LISTA DE PRECIO
                " + " &
                "(pm.porc_precio_producto_marca * " &
                "((p.porc_iva_producto * (" &
                "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) " & ' Porcentaje de Ganancia de Precio POR RUBRO
                " + " &
                "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100) " & ' Porcentaje de Ganancia de Precio POR LISTA DE PRECIO
                ") / 100) " &
                " + " &
                "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) " & ' Porcentaje de Ganancia de Precio POR RUBRO
                " + " &
                "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100)) " & ' Porcentaje de Ganancia de Precio POR LISTA DE PRECIO
                "/ 100 " &
                ") "
            Else
                ' This combines the product-gain base with IVA replaced by 0. It differs from the
                ' previous branch only in that factor.
                query = query &
                "((0 * (" &
                "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) " & ' Porcentaje de Ganancia de Precio POR RUBRO
                " + " &
                "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100) " & ' Porcentaje de Ganancia de Precio POR LISTA DE PRECIO
                ") / 100) " &
                " + " &
                "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) " & ' Porcentaje de Ganancia de Precio POR RUBRO
                " + " &
                "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100)) " & ' Porcentaje de Ganancia de Precio POR LISTA DE PRECIO
                " + " &
                "(pm.porc_precio_producto_marca * " &
                "((0 * (" &
                "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) " & ' Porcentaje de Ganancia de Precio POR RUBRO
                " + " &
                "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100) " & ' Porcentaje de Ganancia de Precio POR LISTA DE PRECIO
                ") / 100) " &
                " + " &
                "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) " & ' Porcentaje de Ganancia de Precio POR RUBRO
                " + " &
                "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100)) " &
                "/ 100 " &
                ") "
            End If
        End If

        ' Each Case supplies the closing text for the CAST and CEIL opened earlier, rounding up to
        ' a multiple of the step. For 167.706, Centecimal gives CEIL(1677.06) * 0.10 = 167.8.
        ' Decimal gives CEIL(167.706) = 168. "Enteros de 5 en 5" gives CEIL(33.5412) * 5 = 170.
        ' The case texts must match what util.esTipoRedondeo accepts, or the parentheses stay
        ' unbalanced.
        If boolRedondea = True Then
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

        ' The alias covers the whole computed price, including IVA when boolIncluyeIVA is True and
        ' rounding when it applies.
        query = query & " AS ""Precio Sin IVA"", "

        ' This uses comma joins. Rubro, marca and moneda are tied to the product through its
        ' foreign keys. listas_precios is limited only by lista_predeterminada, so each product
        ' row is paired with every price list marked as default. A product whose rubro, marca or
        ' moneda row is absent is dropped.
        query = query &
        "0.0 AS ""Costo Final"", " &
        "0.0 AS ""Costo Final Sin IVA"", " &
        "pm.des_producto_marca AS ""Marca"", " &
        "pr.des_producto_rubro AS ""Rubro"", " &
        "p.porc_iva_producto AS ""IVA"", " &
        "p.stock_temporal AS ""Stock"", " &
        "p.stock_temporal_detalle  AS ""Detalle Stock"" " &
        "FROM Productos p, " &
        "Monedas AS m, " &
        "listas_precios AS lp, " &
        "productos_marcas AS pm, " &
        "productos_rubros AS pr " &
        "WHERE p.fk_id_producto_rubro = pr.id_producto_rubro " &
        "AND p.fk_id_producto_marca = pm.id_producto_marca " &
        "AND p.fk_id_moneda = m.id_moneda " &
        "AND lp.lista_predeterminada = True "

        'PRODUCTO MARCA
        If idProductoMarca <> 0 Then
            ' A value of 0 means no marca filter. The Long is concatenated as digits, so it needs
            ' no quoting.
            query = query & "AND p.fk_id_producto_marca = " & idProductoMarca & " "
        End If
        'PRODUCTO RUBRO
        If idProductoRubro <> 0 Then
            ' A rubro filter works the same way: it is skipped when the id is 0 and otherwise
            ' compared by number.
            query = query & "AND p.fk_id_producto_rubro = " & idProductoRubro & " "
        End If

        ' These conditions are always applied, so discontinued products and those not flagged for
        ' the shopping cart never reach the result.
        query = query &
        "AND p.discontinuado = False " &
        "AND p.incluir_en_carro_compras = True "

        'FILTROS
        If Filtro <> "" Then
            ' Each space-separated word adds its own AND group, so a row must match every word.
            ' Each word may match in any of five columns: description, code, observations, marca
            ' or rubro.
            Dim Nombre() As String
            Dim i As Integer
            ' Split on a single space turns consecutive spaces into empty words. An empty word
            ' becomes the pattern %% and matches any non-null value.
            Nombre = Split(Filtro.Trim, " ")
            For i = 0 To Nombre.Length - 1
                ' Backslashes are doubled because the pattern is written as an E'' string, where a
                ' backslash is an escape. Single quotes are doubled so the literal stays closed.
                ' Any % or _ typed inside a word still acts as an ILIKE wildcard. For example, the
                ' word O'Neil becomes %O''Neil%.
                Filtro = "%" & Nombre(i).Replace("\", "\\").Replace("'", "''") & "%"
                ' ILIKE makes the match case-insensitive. The parenthesised OR group keeps the
                ' five alternatives from mixing with the surrounding AND conditions.
                query = query & "AND ((p.des_producto ILIKE E'" & Filtro & "') "
                query = query & "or (p.cod_producto ILIKE E'" & Filtro & "') "
                query = query & "or (p.obs_producto ILIKE E'" & Filtro & "') "
                query = query & "or (pm.des_producto_marca ILIKE E'" & Filtro & "') "
                query = query & "or (pr.des_producto_rubro ILIKE E'" & Filtro & "')) "
            Next
        End If
        'ORDENADOS
        query = query & "ORDER BY p.des_producto "

        ' The result is returned by assigning to the function name. That lets closeConection run
        ' afterward, once the DataSet is already held.
        getProductosRemotoIxmerel_DataSet = conPostgreSQL.consultas_DataSet(query)

        ' Closing here releases the connection opened at the start of this call. Every call
        ' therefore pairs one open with one close.
        conPostgreSQL.closeConection()

    End Function

#End Region

End Class
