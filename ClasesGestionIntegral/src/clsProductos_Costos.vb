''' <summary>
''' Builds PostgreSQL queries over products, their cost records and price lists, and returns most
''' results as DataSets. Every query method puts a new clsConectarPostgreSQL into conPostgreSQL,
''' opens it, runs one statement, closes it and returns. siguiente, estaVacio, primero and
''' CantidadRegistros act on whichever object the latest call left in conPostgreSQL, so they reflect
''' only the most recent query. The two price methods build one sale-price expression from cost,
''' currency factor, product margin, rubro, list, IVA and marca percentages, then may add a tax
''' amount and round it up. The variation methods keep products with cost records in a date range,
''' and getProductosSinVariacionCostos_DataSet keeps products without any in recent months.
''' </summary>
Public Class clsProductos_Costos

    ''' <summary>
    ''' SQL text of the current call. Each query method starts with a plain assignment rather than
    ''' &amp;=, so text from an earlier call never carries into the next statement. Because it is an
    ''' instance field, two calls running at once on one instance would overwrite each other's text.
    ''' </summary>
    Private query As String
    ''' <summary>
    ''' Used only to ask esTipoRedondeo whether strTipoRedondeo is a known rounding type before any
    ''' CEIL/CAST text is emitted.
    ''' </summary>
    Private util As New clsUtilidades


    ''' <summary>
    ''' Nothing to prepare: the fields initialise themselves, and every query method opens its own
    ''' connection when called.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Returns the largest id_producto_costo as the text that getCampo gives back for the idIP
    ''' alias. Callers get a String, so any numeric use needs a conversion on their side.
    ''' </summary>
    Public Function MaximoValor() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' MAX always yields exactly one row. On an empty productos_costos table that row's idIP is
        ' NULL rather than zero, so the caller receives whatever getCampo makes of a NULL.
        query = "SELECT MAX(id_producto_costo) AS ""idIP"" FROM productos_costos"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        ' getCampo is read after closeConection. The returned value therefore comes from what
        ' consultas kept of the result, and moving this line above the close would not change
        ' which row is read.
        Return conPostgreSQL.getCampo("idIP")
    End Function

    ''' <summary>
    ''' Lists the full cost history of one product, one row per productos_costos record, with its
    ''' date, product description, amount and the operario who entered it.
    ''' </summary>
    Public Function getProductosCostos_DataSet(ByVal idP As Long) As System.Data.DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT pc.id_producto_costo AS ""ID"", "
        query &= "pc.fec_producto_costo AS ""Fecha"", "
        query &= "p.des_producto AS ""Detalle"", "
        query &= "pc.imp_producto_costo AS ""Costo"", "
        query &= "o.des_operario AS ""Usuario"" "
        ' Comma joins with equality conditions act as inner joins, so a cost record whose product
        ' or operario row is missing does not appear.
        query &= "FROM productos_costos pc, "
        query &= "operarios o, "
        query &= "productos p "
        query &= "WHERE pc.fk_id_producto = p.id_producto "
        query &= "AND pc.fk_id_operario = o.id_operario "
        ' idP is a Long, so concatenation always inserts plain digits. A product with no cost
        ' records yields an empty table, not an error.
        query &= "AND pc.fk_id_producto = " & idP & " "
        ' Newest record first, so row 0 of the table is the latest cost of the product.
        query &= "ORDER BY pc.fec_producto_costo DESC"

        Dim data As System.Data.DataSet
        data = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
        Return data
    End Function

    ''' <summary>
    ''' Returns one row per non-discontinued product with its computed sale price for one price
    ''' list. The flags pick one of five price formulas: manual list amount with or without IVA, or
    ''' cost-based with or without the product margin, each with or without IVA. strTipoRedondeo
    ''' picks the rounding step, and idRubro, idMarca and Filtro narrow the rows.
    ''' </summary>
    Public Function getProductosCostosUltimaVariacion_DataSet(Optional ByVal idRubro As Long = 0, Optional ByVal idMarca As Long = 0, Optional ByVal Filtro As String = "", Optional ByVal boolRedondea As Boolean = False, Optional ByVal boolUtilizaPorcentajeProducto As Boolean = False, Optional ByVal boolUtilizaPorcentajeIVA As Boolean = True, Optional ByVal boolIncluyeTributoPrecio As Boolean = False, Optional ByVal strTipoRedondeo As String = "", Optional ByVal IDListaPrecio As Long = 0, Optional ByVal boolUtilizaImporteManual As Boolean = False) As System.Data.DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT p.id_producto AS ""ID"", "
        query &= "p.cod_producto AS ""Código"", "
        query &= "p.des_producto AS ""Detalle"", "
        ' These columns are constants in the SQL: zeros and empty strings in every row. Nothing in
        ' this class fills them, so they only reserve the column names and order.
        query &= "0.0 AS ""Costo Anterior"", "
        query &= "'' AS ""Fecha Costo Anterior"", "
        query &= "0.0 AS ""% Variación"", "
        query &= "0.0 AS ""Costo Nuevo"", "
        query &= "'' AS ""Fecha Costo Nuevo"", "
        ' A rounding type that esTipoRedondeo does not know turns rounding off.
        If Not util.esTipoRedondeo(strTipoRedondeo) Then boolRedondea = False
        ' CEIL( must be appended before CAST( because the closing text in the Select below first
        ' ends the CAST with " AS NUMERIC)", then divides by the step, then closes CEIL. The two
        ' opening Ifs test the same flag and must stay in this order.
        If boolRedondea Then
            query &= "CEIL("
        End If

        ' The price expression is cast to NUMERIC before division, so the step division and CEIL
        ' work on exact decimals rather than floating point.
        If boolRedondea Then
            query &= "CAST("

        End If

        ' Manual mode ignores cost, currency, margin, rubro, marca and list percentage entirely.
        ' The price is the amount stored for this product in the chosen list, which is reached
        ' through lp.
        If boolUtilizaImporteManual Then

            ' With IVA the manual amount M becomes IVA*M/100 + M. For example, M = 200 with IVA 21
            ' gives 42 + 200 = 242.
            If boolUtilizaPorcentajeIVA Then
                ' se suman los impuestos (en este caso solo IVA)
                ' A los ya importes calculados se les suman ese porcentaje
                query &= "(p.porc_iva_producto * "

                ' Correlated subquery on both the product and the list selected in WHERE. Coalesce
                ' turns a product with no entry in that list into 0 instead of NULL, so the
                ' product still shows with a zero price.
                query &= "Coalesce( "
                query &= "(SELECT plp.imp_producto_en_lista_precio FROM productos_en_listas_precios AS plp "
                query &= "WHERE plp.fk_id_producto = p.id_producto "
                query &= "AND plp.fk_id_lista_precio = lp.id_lista_precio) "
                query &= ",0) "

                query &= "/ 100) "

                query &= "+ "

                query &= "Coalesce( "
                query &= "(SELECT plp.imp_producto_en_lista_precio FROM productos_en_listas_precios AS plp "
                query &= "WHERE plp.fk_id_producto = p.id_producto "
                query &= "AND plp.fk_id_lista_precio = lp.id_lista_precio) "
                query &= ",0) "

            Else
                ' Without IVA the price is just the stored list amount, or 0 when the product has
                ' no entry in this list.
                query &= "Coalesce( "
                query &= "(SELECT plp.imp_producto_en_lista_precio FROM productos_en_listas_precios AS plp "
                query &= "WHERE plp.fk_id_producto = p.id_producto "
                query &= "AND plp.fk_id_lista_precio = lp.id_lista_precio) "
                query &= ",0) "

            End If

        Else

            ' Margin mode first raises the converted cost by the product's own percentage: G = C +
            ' C*porc_gan_producto/100, where C = costo_producto * m.imp_moneda_precio. The rubro,
            ' list, IVA and marca steps below are then applied to G instead of C.
            If boolUtilizaPorcentajeProducto Then

                If boolUtilizaPorcentajeIVA Then

                    ' Terms in this branch: B = G + rubro%*G/100, L = B + lista%*B/100, T = L +
                    ' IVA%*L/100, price = T + marca%*T/100. The whole outer parenthesis is T, and
                    ' the marca term repeats T in full.
                    query &= "((p.porc_iva_producto * ("
                    ' Worked example: cost 100, currency factor 1, margin 30 gives G = 130. Rubro
                    ' 20 gives B = 156, list 10 gives L = 171.6, IVA 21 gives T = 207.636, and
                    ' marca 5 adds 10.3818 for a price of 218.0178.
                    query &= "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) "
                    query &= " + "
                    query &= "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100) "
                    query &= ") / 100) "

                    ' After the IVA part, B and the list part are added. The closing parenthesis
                    ' at the end of the list part closes the outer group, giving T.
                    query &= " + "

                    query &= "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) "

                    query &= " + "

                    query &= "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100)) "

                    query &= " + "

                    ' Marca term: marca% times a full second copy of T, divided by 100 below. A
                    ' change to any earlier step must be made in both copies, or the marca
                    ' surcharge will be computed on a different base than the price.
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
                    ' Divides the marca product by 100, and the next line closes the parenthesis
                    ' opened before pm.porc_precio_producto_marca.
                    query &= "/ 100 "
                    query &= ") "

                Else
                    'SIN IVA
                    query &= "((0 * ("
                    ' The literal 0 keeps the IVA term's parentheses but zeroes it, so here T = L
                    ' and price = L + marca%*L/100. With the same example figures, the price is
                    ' 171.6 + 8.58 = 180.18.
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

            Else

                ' Without the product margin, C itself is the base: B = C + rubro%*C/100, L = B +
                ' lista%*B/100, T = L + IVA%*L/100, and price = T + marca%*T/100.
                If boolUtilizaPorcentajeIVA Then

                    ' Worked example: cost 100, currency factor 1, rubro 20 gives B = 120. List 10
                    ' gives L = 132, IVA 21 adds 27.72 for T = 159.72, and marca 5 adds 7.986,
                    ' giving 167.706.
                    query &= "((p.porc_iva_producto * ("
                    ' No column in these formulas is wrapped in Coalesce, so a NULL cost, factor
                    ' or percentage makes the whole Precio Venta NULL for that product.
                    query &= "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "
                    query &= " + "
                    ' The list percentage is applied to B, after the rubro step, so the two
                    ' percentages compound rather than add. With 20 and 10 the total is 32%, not
                    ' 30%.
                    query &= "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100) "
                    query &= ") / 100) "

                    query &= " + "

                    'costo neto
                    'precio rubro
                    'precio lista

                    query &= "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "

                    query &= " + "

                    'precio lista
                    query &= "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100)) "

                    ' The marca surcharge starts here. It is computed on the full IVA-inclusive
                    ' total, so IVA is also raised by the marca percentage.
                    query &= " + "

                    'SI POSEE MARCA SE AGREGA LA GANANCIA EXTRA DE LA MARCA
                    query &= "(pm.porc_precio_producto_marca * "
                    'PRECIO PRODUCTO
                    query &= "((p.porc_iva_producto * ("
                    query &= "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "
                    query &= " + "
                    query &= "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100) "
                    query &= ") / 100) "

                    query &= " + "

                    'costo neto
                    'precio rubro
                    'precio lista


                    query &= "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "

                    query &= " + "

                    'precio lista
                    query &= "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100)) "
                    ' This /100 scales the marca product, and the next line closes the parenthesis
                    ' opened by pm.porc_precio_producto_marca.
                    query &= "/ 100 "
                    query &= ") "

                Else
                    'SIN IVA
                    query &= "((0 * ("
                    ' Same zeroed-IVA pattern as the margin branch. With the example figures this
                    ' gives 132 + 6.6 = 138.6.
                    query &= "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "
                    query &= " + "
                    query &= "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100) "
                    query &= ") / 100) "

                    query &= " + "

                    'costo neto
                    'precio rubro
                    'precio lista

                    query &= "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "

                    query &= " + "

                    'precio lista
                    query &= "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100)) "

                    query &= " + "

                    'SI POSEE MARCA SE AGREGA LA GANANCIA EXTRA DE LA MARCA
                    query &= "(pm.porc_precio_producto_marca * "
                    'PRECIO PRODUCTO
                    query &= "((0 * ("
                    query &= "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "
                    query &= " + "
                    query &= "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100) "
                    query &= ") / 100) "

                    query &= " + "

                    'costo neto
                    'precio rubro
                    'precio lista


                    query &= "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "

                    query &= " + "

                    'precio lista
                    query &= "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100)) "
                    query &= "/ 100 "
                    query &= ") "

                End If

            End If

        End If

        ' The tax amount is appended after whichever formula was built, so it is added once,
        ' outside the marca and IVA percentages. When rounding is on it sits inside CAST(, so it
        ' is rounded together with the price.
        If boolIncluyeTributoPrecio Then
            query &= " + p.imp_tributo "
        End If


        ' This Select closes the CEIL( and CAST( opened before the price; any other
        ' strTipoRedondeo turned boolRedondea off there. Each case rounds up to the
        ' next step. With "Enteros de 5 en 5", 123.40 becomes CEIL(24.68) * 5 = 125. With
        ' "Centecimal", 12.34 becomes CEIL(123.4) * 0.10 = 12.40. "Decimal" rounds up to the next
        ' whole unit, so 12.34 becomes 13.
        If boolRedondea Then
            Select Case strTipoRedondeo
                Case "Centecimal"
                    query &= " AS NUMERIC)/0.10) * 0.10 "
                Case "Decimal"
                    query &= " AS NUMERIC)) "
                Case "Enteros de 5 en 5"
                    ' Using the earlier example, 167.706 with "Enteros de 5 en 5" becomes
                    ' CEIL(33.5412) * 5 = 170.
                    query &= " AS NUMERIC)/5.0)*5 "
                Case "Enteros de 10 en 10"
                    query &= " AS NUMERIC)/10.0)*10 "
                Case "Enteros de 50 en 50"
                    query &= " AS NUMERIC)/50.0)*50 "
                Case "Enteros de 100 en 100"
                    query &= " AS NUMERIC)/100.0)*100 "
            End Select

        End If

        ' Every branch, with or without rounding, ends here, so the whole built expression becomes
        ' the single Precio Venta column.
        query &= " AS ""Precio Venta"", "

        query &= "m.des_moneda AS ""Moneda Costo"", "

        ' IVA, rubro and marca percentages are returned as raw columns next to the price, so
        ' callers can show how it was composed.
        query &= "p.porc_iva_producto AS ""IVA"", "

        query &= "pr.des_producto_rubro AS ""Rubro"", "
        query &= "pr.porc_precio_producto_rubro AS ""% Rubro"", "
        query &= "pm.des_producto_marca AS ""Marca"", "
        query &= "pm.porc_precio_producto_marca AS ""% Marca"", "

        query &= "p.pre_producto AS ""Presentación"" "

        ' listas_precios has no join condition to the products. Each product is paired with every
        ' list row that passes the lp filter below, which gives one row per product for a single
        ' list.
        query &= "FROM Productos p, "
        query &= "listas_precios AS lp, "
        query &= "Monedas AS m, "
        query &= "productos_marcas AS pm, "
        query &= "productos_rubros AS pr "
        query &= "WHERE p.fk_id_producto_rubro = pr.id_producto_rubro "
        query &= "AND p.fk_id_producto_marca = pm.id_producto_marca "
        query &= "AND p.fk_id_moneda = m.id_moneda "
        ' Discontinued products are left out here. getProductosCostosVariacion_DataSet has no such
        ' condition.
        query &= "AND p.discontinuado = false "
        ' A non-zero IDListaPrecio chooses that list. Zero falls back to the lists flagged
        ' lista_predeterminada, and a product appears once per flagged list.
        If IDListaPrecio <> 0 Then
            query &= "AND lp.id_lista_precio = " & IDListaPrecio & " "
        Else
            query &= "AND lp.lista_predeterminada = True "
        End If

        ' Zero means no filter for rubro and marca, so an id of 0 can never be used to select a
        ' real row.
        If idRubro <> 0 Then query &= "AND p.fk_id_producto_rubro = " & idRubro & " "
        If idMarca <> 0 Then query &= "AND p.fk_id_producto_marca = " & idMarca & " "

        If Filtro <> "" Then
            ' The text is wrapped in % for a contains-match, and each single quote is doubled so
            ' it stays inside the SQL string literal. An empty Filtro skips the whole block.
            Filtro = "%" & Replace(Filtro, "'", "''") & "%"
            query &= "AND ((p.des_producto ILIKE '" & Filtro & "') "
            ' text() turns the numeric cost into text, so typing digits also matches costs. For
            ' example, a filter of 12 matches a cost of 120.50.
            query &= "or (text(p.costo_producto) ILIKE '" & Filtro & "') "
            query &= "or (p.cod_producto ILIKE '" & Filtro & "') "
            query &= "or (p.obs_producto ILIKE '" & Filtro & "') "
            query &= "or (p.pre_producto ILIKE '" & Filtro & "') "
            query &= "or (pm.des_producto_marca ILIKE '" & Filtro & "') "
            query &= "or (pr.des_producto_rubro ILIKE '" & Filtro & "')) "
        End If

        ' Sorted by product description only, so products with equal descriptions come back in no
        ' fixed order.
        query &= "ORDER BY p.des_producto "
        Dim data As System.Data.DataSet
        ' The DataSet is taken before closeConection, so the returned table does not depend on the
        ' connection staying open.
        data = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
        Return data
    End Function

    ''' <summary>
    ''' Same price computation as getProductosCostosUltimaVariacion_DataSet, restricted to products
    ''' that have at least one productos_costos record between fechaDesde and fechaHasta. It also
    ''' adds a constant Selec. column and does not exclude discontinued products.
    ''' </summary>
    Public Function getProductosCostosVariacion_DataSet(ByVal fechaDesde As String, ByVal fechaHasta As String, Optional ByVal idRubro As Long = 0, Optional ByVal idMarca As Long = 0, Optional ByVal Filtro As String = "", Optional ByVal boolRedondea As Boolean = False, Optional ByVal boolUtilizaPorcentajeProducto As Boolean = False, Optional ByVal boolUtilizaPorcentajeIVA As Boolean = True, Optional ByVal boolIncluyeTributoPrecio As Boolean = False, Optional ByVal strTipoRedondeo As String = "", Optional ByVal IDListaPrecio As Long = 0, Optional ByVal boolUtilizaImporteManual As Boolean = False) As System.Data.DataSet
        ' CDate parses the incoming text with the current culture and throws when it cannot. The
        ' dates are then widened to whole days, so a range with the same date on both ends covers
        ' that full day.
        fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT p.id_producto AS ""ID"", "
        ' Constant boolean column, False in every row. The query only gives it a type and a
        ' position in the result.
        query &= "False AS ""Selec."", "

        query &= "p.cod_producto AS ""Código"", "
        query &= "p.des_producto AS ""Detalle"", "
        query &= "0.0 AS ""Costo Anterior"", "
        query &= "'' AS ""Fecha Costo Anterior"", "
        query &= "0.0 AS ""% Variación"", "
        query &= "0.0 AS ""Costo Nuevo"", "
        query &= "'' AS ""Fecha Costo Nuevo"", "
        ' A rounding type that esTipoRedondeo does not know turns rounding off.
        If Not util.esTipoRedondeo(strTipoRedondeo) Then boolRedondea = False
        ' Same CEIL-then-CAST opening as in the other price method. The closing Select further
        ' down must stay in step with it.
        If boolRedondea Then
            query &= "CEIL("
        End If

        If boolRedondea Then
            query &= "CAST("

        End If

        ' The formula branches below match getProductosCostosUltimaVariacion_DataSet text for
        ' text. A change to one pricing rule has to be repeated in both methods, or the two
        ' screens will show different prices.
        If boolUtilizaImporteManual Then

            If boolUtilizaPorcentajeIVA Then
                ' se suman los impuestos (en este caso solo IVA)
                ' A los ya importes calculados se les suman ese porcentaje
                query &= "(p.porc_iva_producto * "

                query &= "Coalesce( "
                query &= "(SELECT plp.imp_producto_en_lista_precio FROM productos_en_listas_precios AS plp "
                query &= "WHERE plp.fk_id_producto = p.id_producto "
                query &= "AND plp.fk_id_lista_precio = lp.id_lista_precio) "
                query &= ",0) "

                query &= "/ 100) "

                query &= "+ "

                query &= "Coalesce( "
                query &= "(SELECT plp.imp_producto_en_lista_precio FROM productos_en_listas_precios AS plp "
                query &= "WHERE plp.fk_id_producto = p.id_producto "
                query &= "AND plp.fk_id_lista_precio = lp.id_lista_precio) "
                query &= ",0) "

            Else
                query &= "Coalesce( "
                query &= "(SELECT plp.imp_producto_en_lista_precio FROM productos_en_listas_precios AS plp "
                query &= "WHERE plp.fk_id_producto = p.id_producto "
                query &= "AND plp.fk_id_lista_precio = lp.id_lista_precio) "
                query &= ",0) "

            End If

        Else

            ' Margin branch: the same G, B, L, T and price steps as the other method. The example
            ' cost 100 with margin 30 again yields 218.0178.
            If boolUtilizaPorcentajeProducto Then

                If boolUtilizaPorcentajeIVA Then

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
                    'SIN IVA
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

            Else

                ' No-margin branch: the same steps applied to C. The example cost 100 again yields
                ' 167.706 before tax and rounding.
                If boolUtilizaPorcentajeIVA Then

                    query &= "((p.porc_iva_producto * ("
                    query &= "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "
                    query &= " + "
                    query &= "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100) "
                    query &= ") / 100) "

                    query &= " + "

                    'costo neto
                    'precio rubro
                    'precio lista

                    query &= "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "

                    query &= " + "

                    'precio lista
                    query &= "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100)) "

                    query &= " + "

                    'SI POSEE MARCA SE AGREGA LA GANANCIA EXTRA DE LA MARCA
                    query &= "(pm.porc_precio_producto_marca * "
                    'PRECIO PRODUCTO
                    query &= "((p.porc_iva_producto * ("
                    query &= "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "
                    query &= " + "
                    query &= "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100) "
                    query &= ") / 100) "

                    query &= " + "

                    'costo neto
                    'precio rubro
                    'precio lista


                    query &= "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "

                    query &= " + "

                    'precio lista
                    query &= "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100)) "
                    query &= "/ 100 "
                    query &= ") "

                Else
                    'SIN IVA
                    query &= "((0 * ("
                    query &= "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "
                    query &= " + "
                    query &= "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100) "
                    query &= ") / 100) "

                    query &= " + "

                    'costo neto
                    'precio rubro
                    'precio lista

                    query &= "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "

                    query &= " + "

                    'precio lista
                    query &= "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100)) "

                    query &= " + "

                    'SI POSEE MARCA SE AGREGA LA GANANCIA EXTRA DE LA MARCA
                    query &= "(pm.porc_precio_producto_marca * "
                    'PRECIO PRODUCTO
                    query &= "((0 * ("
                    query &= "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "
                    query &= " + "
                    query &= "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100) "
                    query &= ") / 100) "

                    query &= " + "

                    'costo neto
                    'precio rubro
                    'precio lista


                    query &= "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "

                    query &= " + "

                    'precio lista
                    query &= "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100)) "
                    query &= "/ 100 "
                    query &= ") "

                End If

            End If

        End If



        ' Added after the formula and inside any open CAST, exactly as in the other price method.
        If boolIncluyeTributoPrecio Then
            query &= " + p.imp_tributo "
        End If

        ' Closes CAST and CEIL with the chosen step. The cases must list the same strings as in
        ' the other method.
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
            End Select

        End If

        query &= " AS ""Precio Venta"", "

        query &= "m.des_moneda AS ""Moneda Costo"", "

        query &= "p.porc_iva_producto AS ""IVA"", "

        query &= "pr.des_producto_rubro AS ""Rubro"", "
        query &= "pr.porc_precio_producto_rubro AS ""% Rubro"", "
        query &= "pm.des_producto_marca AS ""Marca"", "
        query &= "pm.porc_precio_producto_marca AS ""% Marca"", "

        query &= "p.pre_producto AS ""Presentación"" "

        ' Same cross pairing with listas_precios. Unlike the other price method, discontinued
        ' products stay in the result.
        query &= "FROM Productos p, "
        query &= "listas_precios AS lp, "
        query &= "Monedas AS m, "
        query &= "productos_marcas AS pm, "
        query &= "productos_rubros AS pr "
        query &= "WHERE p.fk_id_producto_rubro = pr.id_producto_rubro "
        query &= "AND p.fk_id_producto_marca = pm.id_producto_marca "
        query &= "AND p.fk_id_moneda = m.id_moneda "

        ' Non-zero picks one list, zero picks the lista_predeterminada lists.
        If IDListaPrecio <> 0 Then
            query &= "AND lp.id_lista_precio = " & IDListaPrecio & " "
        Else
            query &= "AND lp.lista_predeterminada = True "
        End If

        If idRubro <> 0 Then query &= "AND p.fk_id_producto_rubro = " & idRubro & " "
        If idMarca <> 0 Then query &= "AND p.fk_id_producto_marca = " & idMarca & " "

        ' Same contains-match over seven columns with quotes doubled.
        If Filtro <> "" Then
            Filtro = "%" & Replace(Filtro, "'", "''") & "%"
            query &= "AND ((p.des_producto ILIKE '" & Filtro & "') "
            query &= "or (text(p.costo_producto) ILIKE '" & Filtro & "') "
            query &= "or (p.cod_producto ILIKE '" & Filtro & "') "
            query &= "or (p.obs_producto ILIKE '" & Filtro & "') "
            query &= "or (p.pre_producto ILIKE '" & Filtro & "') "
            query &= "or (pm.des_producto_marca ILIKE '" & Filtro & "') "
            query &= "or (pr.des_producto_rubro ILIKE '" & Filtro & "')) "
        End If

        ' A product qualifies if any of its cost records falls in the range, and BETWEEN includes
        ' both ends. DISTINCT only trims the subquery list, because IN already ignores duplicates.
        query &= "AND p.id_producto IN "
        query &= "(SELECT DISTINCT pc.fk_id_producto FROM Productos_Costos pc "
        ' The dates are the normalised strings from the first two lines, so the range always runs
        ' from 00:00:00 on the first day to 23:59:59 on the last.
        query &= "WHERE pc.fec_producto_costo BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "

        query &= "ORDER BY p.des_producto "
        Dim data As System.Data.DataSet
        data = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
        Return data
    End Function

    ''' <summary>
    ''' Variation report without a price formula. For each product with a cost record in the range
    ''' it shows the last cost before the range, the product's current cost and the date of its
    ''' latest record before fechaHasta.
    ''' </summary>
    Public Function getProductosCostosVariacionOLD_DataSet(ByVal fechaDesde As String, ByVal fechaHasta As String, Optional ByVal idRubro As Long = 0, Optional ByVal idMarca As Long = 0, Optional ByVal Filtro As String = "") As System.Data.DataSet
        fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT p.id_producto AS ""ID"", "

        query &= "p.cod_producto AS ""Código"", "

        query &= "p.des_producto AS ""Detalle"", "

        ' Costo Anterior is the newest cost record dated strictly before the start of fechaDesde.
        ' Coalesce gives 0 when the product has no earlier record, which marks a product whose
        ' first cost lies inside the range.
        query &= "Coalesce( "
        query &= "(SELECT pc.imp_producto_costo FROM Productos_Costos pc "
        query &= "WHERE pc.fk_id_producto = p.id_producto "
        query &= "AND pc.fec_producto_costo < '" & fechaDesde & "' "
        query &= "ORDER BY pc.fec_producto_costo DESC "
        query &= "limit 1)  "
        query &= ", 0 ) "
        query &= " AS ""Costo Anterior"", "

        ' Constant zero in every row. Nothing in this method computes the variation.
        query &= "0.0 AS ""% Variación"", "

        ' Costo Nuevo is the product's current costo_producto, not a value from productos_costos.
        query &= "p.costo_producto AS ""Costo Nuevo"", "

        ' Latest record date before the 23:59:59 end bound, with no Coalesce, so it is NULL only
        ' when no such record exists. The filter below guarantees at least one record in the
        ' range.
        query &= "(SELECT pc.fec_producto_costo FROM Productos_Costos pc "
        query &= "WHERE pc.fk_id_producto = p.id_producto "
        query &= "AND pc.fec_producto_costo < '" & fechaHasta & "' "
        query &= "ORDER BY pc.fec_producto_costo DESC "
        query &= "limit 1)  "
        query &= " AS ""Fecha"", "

        query &= "m.des_moneda AS ""Moneda Costo"", "

        query &= "p.porc_iva_producto AS ""IVA"", "

        query &= "pr.des_producto_rubro AS ""Rubro"", "
        query &= "pr.porc_precio_producto_rubro AS ""% Rubro"", "
        query &= "pm.des_producto_marca AS ""Marca"", "
        query &= "pm.porc_precio_producto_marca AS ""% Marca"", "

        query &= "p.pre_producto AS ""Presentación"" "

        ' No listas_precios table here, so each product appears once regardless of how many lists
        ' exist.
        query &= "FROM Productos p, "
        query &= "Monedas AS m, "
        query &= "productos_marcas AS pm, "
        query &= "productos_rubros AS pr "
        query &= "WHERE p.fk_id_producto_rubro = pr.id_producto_rubro "
        query &= "AND p.fk_id_producto_marca = pm.id_producto_marca "
        query &= "AND p.fk_id_moneda = m.id_moneda "

        If idRubro <> 0 Then query &= "AND p.fk_id_producto_rubro = " & idRubro & " "
        If idMarca <> 0 Then query &= "AND p.fk_id_producto_marca = " & idMarca & " "

        If Filtro <> "" Then
            Filtro = "%" & Replace(Filtro, "'", "''") & "%"
            query &= "AND ((p.des_producto ILIKE '" & Filtro & "') "
            query &= "or (text(p.costo_producto) ILIKE '" & Filtro & "') "
            query &= "or (p.cod_producto ILIKE '" & Filtro & "') "
            query &= "or (p.obs_producto ILIKE '" & Filtro & "') "
            query &= "or (p.pre_producto ILIKE '" & Filtro & "') "
            query &= "or (pm.des_producto_marca ILIKE '" & Filtro & "') "
            query &= "or (pr.des_producto_rubro ILIKE '" & Filtro & "')) "
        End If

        ' Same inclusive range filter as the price-variation method.
        query &= "AND p.id_producto IN "
        query &= "(SELECT DISTINCT pc.fk_id_producto FROM Productos_Costos pc "
        query &= "WHERE pc.fec_producto_costo BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "

        query &= "ORDER BY p.des_producto "

        Dim data As System.Data.DataSet
        data = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
        Return data
    End Function

    ''' <summary>
    ''' Same report shape as getProductosCostosVariacionOLD_DataSet, but reads
    ''' productos_costos_comparativos and the product's costo_comparativa column instead of the
    ''' regular cost history.
    ''' </summary>
    Public Function getProductosCostosComparativaVariacion_DataSet(ByVal fechaDesde As String, ByVal fechaHasta As String, Optional ByVal idRubro As Long = 0, Optional ByVal idMarca As Long = 0, Optional ByVal Filtro As String = "") As System.Data.DataSet
        fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT p.id_producto AS ""ID"", "

        query &= "p.cod_producto AS ""Código"", "

        query &= "p.des_producto AS ""Detalle"", "

        ' Last comparative cost before the range start, or 0 when the product had none earlier.
        query &= "Coalesce( "
        query &= "(SELECT pc.imp_producto_costo_comparativo FROM productos_costos_comparativos pc "
        query &= "WHERE pc.fk_id_producto = p.id_producto "
        query &= "AND pc.fec_producto_costo_comparativo < '" & fechaDesde & "' "
        query &= "ORDER BY pc.fec_producto_costo_comparativo DESC "
        query &= "limit 1)  "
        query &= ", 0 ) "
        query &= " AS ""Costo Anterior"", "

        query &= "0.0 AS ""% Variación"", "

        ' The current comparative cost of the product, used as the new value.
        query &= "p.costo_comparativa AS ""Costo Nuevo"", "

        ' Date of the newest comparative record before the end bound.
        query &= "(SELECT pc.fec_producto_costo_comparativo FROM productos_costos_comparativos pc "
        query &= "WHERE pc.fk_id_producto = p.id_producto "
        query &= "AND pc.fec_producto_costo_comparativo < '" & fechaHasta & "' "
        query &= "ORDER BY pc.fec_producto_costo_comparativo DESC "
        query &= "limit 1)  "
        query &= " AS ""Fecha"", "

        query &= "m.des_moneda AS ""Moneda Costo"", "

        query &= "p.porc_iva_producto AS ""IVA"", "

        query &= "pr.des_producto_rubro AS ""Rubro"", "
        query &= "pr.porc_precio_producto_rubro AS ""% Rubro"", "
        query &= "pm.des_producto_marca AS ""Marca"", "
        query &= "pm.porc_precio_producto_marca AS ""% Marca"", "

        query &= "p.pre_producto AS ""Presentación"" "

        query &= "FROM Productos p, "
        query &= "Monedas AS m, "
        query &= "productos_marcas AS pm, "
        query &= "productos_rubros AS pr "
        query &= "WHERE p.fk_id_producto_rubro = pr.id_producto_rubro "
        query &= "AND p.fk_id_producto_marca = pm.id_producto_marca "
        query &= "AND p.fk_id_moneda = m.id_moneda "

        If idRubro <> 0 Then query &= "AND p.fk_id_producto_rubro = " & idRubro & " "
        If idMarca <> 0 Then query &= "AND p.fk_id_producto_marca = " & idMarca & " "

        If Filtro <> "" Then
            Filtro = "%" & Replace(Filtro, "'", "''") & "%"
            query &= "AND ((p.des_producto ILIKE '" & Filtro & "') "
            ' The filter still searches text(p.costo_producto), the regular cost, so typed digits
            ' match that column here and not costo_comparativa.
            query &= "or (text(p.costo_producto) ILIKE '" & Filtro & "') "
            query &= "or (p.cod_producto ILIKE '" & Filtro & "') "
            query &= "or (p.obs_producto ILIKE '" & Filtro & "') "
            query &= "or (p.pre_producto ILIKE '" & Filtro & "') "
            query &= "or (pm.des_producto_marca ILIKE '" & Filtro & "') "
            query &= "or (pr.des_producto_rubro ILIKE '" & Filtro & "')) "
        End If

        ' Keeps products with at least one comparative record in the range. Regular cost records
        ' do not count here.
        query &= "AND p.id_producto IN "
        query &= "(SELECT DISTINCT pc.fk_id_producto FROM productos_costos_comparativos pc "
        query &= "WHERE pc.fec_producto_costo_comparativo BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "

        query &= "ORDER BY p.des_producto "

        Dim data As System.Data.DataSet
        data = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
        Return data
    End Function

    ''' <summary>
    ''' Lists products that have no productos_costos record from intMeses months ago until the end
    ''' of today. It returns only identifying columns and the rubro and marca data.
    ''' </summary>
    Public Function getProductosSinVariacionCostos_DataSet(ByVal intMeses As Integer, Optional ByVal idRubro As Long = 0, Optional ByVal idMarca As Long = 0, Optional ByVal Filtro As String = "") As System.Data.DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT p.id_producto AS ""ID"", "

        query &= "p.cod_producto AS ""Código"", "

        query &= "p.des_producto AS ""Detalle"", "

        query &= "pr.des_producto_rubro AS ""Rubro"", "
        query &= "pr.porc_precio_producto_rubro AS ""% Rubro"", "
        query &= "pm.des_producto_marca AS ""Marca"", "
        query &= "pm.porc_precio_producto_marca AS ""% Marca"", "

        query &= "p.pre_producto AS ""Presentación"" "

        ' Monedas is still joined, so a product whose fk_id_moneda has no matching row is left out
        ' even though no currency column is returned.
        query &= "FROM Productos p, "
        query &= "Monedas AS m, "
        query &= "productos_marcas AS pm, "
        query &= "productos_rubros AS pr "
        query &= "WHERE p.fk_id_producto_rubro = pr.id_producto_rubro "
        query &= "AND p.fk_id_producto_marca = pm.id_producto_marca "
        query &= "AND p.fk_id_moneda = m.id_moneda "

        ' The sign is built by text: intMeses 3 becomes "-3", CInt gives -3 and AddMonths moves
        ' back three months from now. Both bounds are then widened to whole days.
        Dim fechaDesde As String = Format(Date.Now.AddMonths(CInt("-" & intMeses)), "yyyy-MM-dd") & " 00:00:00"
        Dim fechaHasta As String = Format(Date.Now, "yyyy-MM-dd") & " 23:59:59"
        ' A product is returned only if none of its cost records falls in the window. A product
        ' with no cost records at all is included.
        query &= "AND p.id_producto NOT IN (SELECT pc.fk_id_producto "
        query &= "FROM Productos_Costos pc "
        query &= "WHERE (pc.fec_producto_costo BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "')) "

        If idRubro <> 0 Then query &= "AND p.fk_id_producto_rubro = " & idRubro & " "
        If idMarca <> 0 Then query &= "AND p.fk_id_producto_marca = " & idMarca & " "

        If Filtro <> "" Then
            Filtro = "%" & Replace(Filtro, "'", "''") & "%"
            query &= "AND ((p.des_producto ILIKE '" & Filtro & "') "
            query &= "or (text(p.costo_producto) ILIKE '" & Filtro & "') "
            query &= "or (p.cod_producto ILIKE '" & Filtro & "') "
            query &= "or (p.obs_producto ILIKE '" & Filtro & "') "
            query &= "or (p.pre_producto ILIKE '" & Filtro & "') "
            query &= "or (pm.des_producto_marca ILIKE '" & Filtro & "') "
            query &= "or (pr.des_producto_rubro ILIKE '" & Filtro & "')) "
        End If

        ' This query has no ORDER BY, so row order is whatever the database returns.
        Dim data As System.Data.DataSet
        data = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
        Return data
    End Function

    ''' <summary>
    ''' Delegates to the object the last query method stored in conPostgreSQL. Calling it after a
    ''' different query changes which result it walks.
    ''' </summary>
    Public Function siguiente() As Boolean
        Return conPostgreSQL.Siguiente()
    End Function

    ''' <summary>
    ''' Reports on the same most recent conPostgreSQL object, not on any DataSet a caller kept.
    ''' </summary>
    Public Function estaVacio() As Boolean
        Return conPostgreSQL.estaVacio()
    End Function

    ''' <summary>
    ''' Moves the most recent conPostgreSQL object back to its first row.
    ''' </summary>
    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub

    ''' <summary>
    ''' Row count as reported by the most recent conPostgreSQL object.
    ''' </summary>
    Public Function CantidadRegistros() As Long
        Return conPostgreSQL.TotalFilas
    End Function


End Class
