' Runs PostgreSQL queries over the table that links products to sales-document items, and returns
' either one number or a DataSet for reports. Each query method creates a new
' clsConectarPostgreSQL in conPostgreSQL, opens it, builds the SQL text in the query field, runs
' it and closes the connection before returning. Every query joins the link table to items,
' documents and products, and keeps only documents whose estado_comprobante_venta is 'activo'.
' Date bounds are widened to whole days. The navigation methods at the end read whatever result
' conPostgreSQL holds from the last query, so a query method must run before them.
Imports System.Data
Imports System.Data.Sql
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports ClasesConexionGestionIntegral


''' <summary>
''' Besides the query text and a utility instance, the class stores nothing of its own. Calls are
''' independent, except that every query method replaces conPostgreSQL, which changes what
''' getid_producto_x_item_comprobante_venta, siguiente, estaVacio, primero and CantidadRegistros
''' see.
''' </summary>
Public Class clsProductos_x_Items_Comprobantes_Ventas
    ''' <summary>
    ''' Each query method rebuilds this text, starting with = and then appending with &amp;=. Two
    ''' queries running at the same time on one instance would write into the same string.
    ''' </summary>
    Dim query As String
    ''' <summary>
    ''' Only traerCantidadVendidaPorProducto and traerCostoVendidaProductosEntreFecha use this, to
    ''' pass their aggregate field through obtenerNumeroNoNulo.
    ''' </summary>
    Dim util As clsUtilidades = New clsUtilidades()
    ''' <summary>
    ''' Returns the largest id in the link table as a string. MAX over an empty table still returns
    ''' one row, but its value is NULL, so a caller that adds one to this result must handle that
    ''' case.
    ''' </summary>
    Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' The alias is the same as the column name, so getCampo here and
        ' getid_producto_x_item_comprobante_venta below read the same field name.
        query = "SELECT MAX(id_producto_x_item_comprobante_venta) AS id_producto_x_item_comprobante_venta FROM Productos_x_Items_Comprobantes_Ventas"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        Return conPostgreSQL.getCampo("id_producto_x_item_comprobante_venta")
    End Function
    ''' <summary>
    ''' Sums the quantity sold of one product on active documents between two dates. An IDCliente or
    ''' IDClienteDomicilio of 0 adds no condition; any other value restricts the sum to that client
    ''' or that client address. The tables are listed with commas and joined in WHERE, which acts as
    ''' inner joins, so an item is counted only if its product, item and document rows all exist.
    ''' </summary>
    Function traerCantidadVendidaPorProducto(ByVal fechaDesde As String, ByVal fechaHasta As String, ByVal IDProducto As Long, Optional ByVal IDCliente As Long = 0, Optional ByVal IDClienteDomicilio As Long = 0) As Double
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "SUM(icv.can_item_comprobante_venta) AS ""Cantidad"" "
        query &= "FROM Productos_x_Items_Comprobantes_Ventas AS picv, "
        query &= "Items_Comprobantes_Ventas AS icv, "
        query &= "Comprobantes_Ventas AS cv, "
        query &= "Productos AS p "
        query &= "WHERE picv.fk_id_producto = p.id_producto "
        query &= "AND picv.fk_id_item_comprobante_venta = icv.id_item_comprobante_venta "
        query &= "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query &= "AND cv.estado_comprobante_venta = 'activo' "
        ' IDProducto is a Long, so concatenation can only insert digits and possibly a minus sign
        ' into the SQL.
        query &= "AND p.id_producto = " & IDProducto & " "
        If IDCliente <> 0 Then
            query &= "AND cv.fk_id_cliente = " & IDCliente & " "
        End If
        If IDClienteDomicilio <> 0 Then
            query &= "AND cv.fk_id_cliente_domicilio = " & IDClienteDomicilio & " "
        End If

        ' CDate parses the text using the current culture and throws InvalidCastException if it
        ' cannot read it; this happens before any SQL is sent. Formatting both values as
        ' yyyy-MM-dd and adding 00:00:00 and 23:59:59 makes BETWEEN an inclusive range covering
        ' both whole days, whatever time part the inputs carried.
        fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
        query &= "AND (cv.fec_comprobante_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "

        conPostgreSQL.consultas(query)
        ' SUM without GROUP BY always returns one row, and its value is NULL when nothing matches.
        ' That value goes through util.obtenerNumeroNoNulo before it is returned.
        If Not conPostgreSQL.estaVacio Then
            Dim cantidad As Double
            cantidad = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Cantidad"))
            ' Both branches close the connection. If CDate or the query throws, the method exits
            ' before either close runs.
            conPostgreSQL.closeConection()
            Return cantidad
        Else
            conPostgreSQL.closeConection()
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Returns the total cost of everything sold on active documents in the date range. Productos
    ''' is joined, but no product is filtered. Each item adds quantity × costo_item ×
    ''' imp_moneda_costo_item, the multiplier stored beside the cost. For example, quantity 3, cost
    ''' 10 and multiplier 2 add 60.
    ''' </summary>
    Function traerCostoVendidaProductosEntreFecha(ByVal fechaDesde As String, ByVal fechaHasta As String) As Double
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "SUM(icv.can_item_comprobante_venta * (icv.costo_item_comprobante_venta * icv.imp_moneda_costo_item_comprobante_venta)) AS ""Costo"" "
        query &= "FROM Productos_x_Items_Comprobantes_Ventas AS picv, "
        query &= "Items_Comprobantes_Ventas AS icv, "
        query &= "Comprobantes_Ventas AS cv, "
        query &= "Productos AS p "
        query &= "WHERE picv.fk_id_producto = p.id_producto "
        query &= "And picv.fk_id_item_comprobante_venta = icv.id_item_comprobante_venta "
        query &= "And icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query &= "And cv.estado_comprobante_venta = 'activo' "

        fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
        query &= "AND (cv.fec_comprobante_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "

        conPostgreSQL.consultas(query)
        ' As in traerCantidadVendidaPorProducto, a range with no sales gives a NULL SUM, which
        ' goes through obtenerNumeroNoNulo.
        If Not conPostgreSQL.estaVacio Then
            Dim costo As Double
            costo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Costo"))
            conPostgreSQL.closeConection()
            Return costo
        Else
            conPostgreSQL.closeConection()
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Builds the sales-by-product report: one row per product and depósito, with quantity, net and
    ''' final totals, and package count, for active documents in the date range. Numeric ids use 0
    ''' and string options use an empty string to mean no filter. Because Clientes,
    ''' Productos_Rubros, Productos_Marcas and Productos_Depositos are inner-joined, an item is
    ''' dropped when any of those rows is missing.
    ''' </summary>
    Function getVenta_de_Productos_por_Fecha_DataSet(ByVal esCtaCte As String, ByVal fechaDesde As String, ByVal fechaHasta As String _
                                    , Optional ByVal Filtro As String = "", Optional ByVal idRubro As Long = 0, Optional ByVal idMarca As Long = 0 _
                                    , Optional ByVal idZona As Long = 0, Optional ByVal idVendedor As Long = 0 _
                                    , Optional ByVal incluirEnReparto As String = "", Optional ByVal idClienteTipo As Long = 0, Optional ByVal idDeposito As Long = 0) As DataSet


        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "p.id_producto AS ""ID"", "
        query &= "p.cod_producto AS ""Código"", "
        query &= "p.des_producto AS ""Detalle"", "
        query &= "pr.des_producto_rubro AS ""Rubro"", "
        query &= "pd.des_producto_deposito AS ""Depósito"", "
        query &= "SUM(icv.can_item_comprobante_venta) AS ""Cantidad"", "
        query &= "p.costo_producto AS ""Costo"", "
        query &= "p.costo_comparativa AS ""Costo Comparativa"", "
        ' Stock is the constant 0.0 in every row; this query reads no stock table.
        query &= "0.0 AS ""Stock"", "
        ' Total Neto is the line amount A = quantity × neto, plus the item percentage of A, plus
        ' the document percentage of that result. The percentages are added, so only a negative
        ' percentage lowers the amount. Example: quantity 2, neto 50, item -10 and document -5
        ' gives 100 - 10 = 90, then 90 - 4.5 = 85.5.
        query &= "SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "+ "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100) ) "
        query &= "As ""Total Neto"","
        ' Total Final is the first SUM (net after item percentage, plus IVA on that, plus quantity
        ' × imp_int) plus a second SUM that applies the document percentage to that whole amount.
        ' With the figures above, IVA 21 and imp_int 1: 90 + 18.9 + 2 = 110.9, then -5% gives
        ' 105.355. Here the document percentage also reaches IVA and internal taxes.
        query &= "SUM( "
        query &= "(icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) "
        query &= "+ "
        query &= "((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100) "
        query &= "+ "
        query &= "((icv.porc_iva_item_comprobante_venta * ((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)+((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100))) / 100) "
        query &= "+ "
        query &= "(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta) "
        query &= ") "
        query &= " + "
        query &= "SUM( "
        query &= "( "
        query &= "(icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) "
        query &= "+ "
        query &= "((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100) "
        query &= "+ "
        query &= "((icv.porc_iva_item_comprobante_venta * ((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)+((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100))) / 100) "
        query &= "+ "
        query &= "(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta) "
        query &= ") "
        query &= "* cv.porc_desc_comprobante_venta /100 "
        query &= ") "
        query &= " AS ""Total Final"", "
        ' Bultos divides total quantity by units per package. For example, 24 units at 12 per
        ' package gives 2. If both columns are integer types, PostgreSQL truncates the result. A
        ' product with 0 units per package makes PostgreSQL raise a division-by-zero error for the
        ' whole query.
        query &= "p.cant_unidades_x_envase AS ""Unid. x Bulto"", "
        query &= "SUM(icv.can_item_comprobante_venta) / p.cant_unidades_x_envase AS ""Bultos"" "
        query &= "FROM Productos_x_Items_Comprobantes_Ventas AS picv, "
        query &= "Items_Comprobantes_Ventas AS icv, "
        query &= "Comprobantes_Ventas AS cv, "
        query &= "Tipos_Comprobantes_Ventas AS tcv, "
        query &= "Productos_Rubros AS pr, "
        query &= "Clientes AS c, "
        query &= "Productos_Marcas AS pm, "
        query &= "Productos_Depositos AS pd, "
        query &= "Productos AS p "
        query &= "WHERE picv.fk_id_producto = p.id_producto "
        query &= "AND p.fk_id_producto_rubro = pr.id_producto_rubro "
        query &= "AND p.fk_id_producto_marca = pm.id_producto_marca "
        query &= "AND picv.fk_id_item_comprobante_venta = icv.id_item_comprobante_venta "
        query &= "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query &= "AND cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query &= "AND cv.fk_id_cliente = c.id_cliente "
        ' The depósito comes from the document, not the product, and it is in the GROUP BY, so one
        ' product sold from two depósitos gives two rows.
        query &= "AND cv.fk_id_producto_deposito = pd.id_producto_deposito "
        query &= "AND cv.estado_comprobante_venta = 'activo' "
        ' An empty esCtaCte adds no condition. Otherwise CBool converts it ("True", "False" or a
        ' numeric string), and concatenation writes True or False, which PostgreSQL accepts as a
        ' boolean literal. Text that CBool cannot convert throws before the query runs.
        If esCtaCte <> "" Then
            query &= "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        If Not idDeposito = 0 Then
            query &= "AND cv.fk_id_producto_deposito = " & idDeposito & " "
        End If
        If Not idClienteTipo = 0 Then
            query &= "AND c.fk_id_cliente_tipo = " & idClienteTipo & " "
        End If
        If Not idZona = 0 Then
            query &= "AND c.fk_id_cliente_zona = " & idZona & " "
        End If
        If Not idVendedor = 0 Then
            query &= "AND c.fk_id_operario = " & idVendedor & " "
        End If

        If incluirEnReparto <> "" Then
            Select Case incluirEnReparto
                Case "NO"
                    query &= "AND cv.incluir_en_reparto = False "
                Case "SI"
                    query &= "AND cv.incluir_en_reparto = True "
                Case "TODOS"

                Case ""

            End Select
        End If

        ' Single quotes are doubled so the text stays inside its SQL literal, and % on both sides
        ' makes it a substring match. ILIKE ignores case, so o'brien becomes '%o''brien%' and
        ' matches O'Brien. The user's % and _ still act as wildcards. The outer parentheses keep
        ' the OR list as one condition joined by AND to the rest.
        If Not Filtro = "" Then
            Filtro = "%" & Filtro.Replace("'", "''") & "%"
            query &= "AND ((p.des_producto ILIKE '" & Filtro & "') "
            query &= "or (text(p.costo_producto) ILIKE '" & Filtro & "') "
            query &= "or (p.cod_producto ILIKE '" & Filtro & "') "
            query &= "or (p.obs_producto ILIKE '" & Filtro & "') "
            query &= "or (p.pre_producto ILIKE '" & Filtro & "') "
            query &= "or (pm.des_producto_marca ILIKE '" & Filtro & "') "
            query &= "or (pr.des_producto_rubro ILIKE '" & Filtro & "')) "
        End If

        ' Rubro and marca filter on the product, while depósito, tipo de cliente, zona and
        ' vendedor filter on the document or its client.
        If Not idRubro = 0 Then
            query &= "AND p.fk_id_producto_rubro = " & idRubro & " "
        End If

        If Not idMarca = 0 Then
            query &= "AND p.fk_id_producto_marca = " & idMarca & " "

        End If

        fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
        query &= "AND (cv.fec_comprobante_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        ' PostgreSQL requires every non-aggregated SELECT column to appear here. A column added to
        ' the SELECT without being added to this list makes the query fail.
        query &= "GROUP BY "
        query &= "p.id_producto, "
        query &= "p.cod_producto, "
        query &= "p.des_producto, "
        query &= "pr.des_producto_rubro, "
        query &= "pd.des_producto_deposito, "
        query &= "p.cant_unidades_x_envase, "
        query &= "p.costo_producto, "
        query &= "p.costo_comparativa "
        query &= "ORDER BY p.cod_producto "

        ' The connection is closed after consultas_DataSet returns, and the DataSet keeps its rows
        ' in memory for the caller.
        Dim DS As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return DS
    End Function
    ''' <summary>
    ''' Lists one row per sold item, with no grouping, for a tax-book style report: date, product,
    ''' quantity, weight, client document number, formatted document number and the tax breakdown.
    ''' It has the same 0-means-no-filter parameters as the product report, plus tipo de producto
    ''' and sucursal number. Because Productos_Tipos is inner-joined, products without a valid tipo
    ''' never appear.
    ''' </summary>
    Function getVenta_de_Productos_por_Fecha_Libro_AFIP_DataSet(ByVal fechaDesde As String, ByVal fechaHasta As String _
                                        , Optional ByVal Filtro As String = "", Optional ByVal idRubro As Long = 0, Optional ByVal idMarca As Long = 0 _
                                        , Optional ByVal idTipo As Long = 0, Optional ByVal idZona As Long = 0, Optional ByVal idClienteTipo As Long = 0 _
                                        , Optional ByVal nroSuc As Long = 0) As DataSet


        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "cv.id_comprobante_venta AS ""ID"", "
        query &= "cv.fec_comprobante_venta AS ""Fecha"", "
        query &= "p.des_producto AS ""Producto"", "
        query &= "icv.can_item_comprobante_venta AS ""Cantidad"", "
        query &= "p.peso_producto AS ""Peso"", "
        ' Peso Total is quantity × unit weight for that item, so 3 units of 1.5 give 4.5.
        query &= "icv.can_item_comprobante_venta * p.peso_producto AS ""Peso Total"", "
        query &= "c.doc_cliente AS ""Cliente"", "
        query &= "tcv.des_tipo_comprobante_venta "
        query &= "|| ' ' || "
        ' Pads the sucursal to 4 digits and the number to 8 digits with repeat. For example,
        ' sucursal 3 and number 125 give "0003-00000125" after the document type text and a space.
        ' When a number already has more digits, repeat gets a negative count and adds nothing.
        query &= "(((repeat('0', 4 - length(text(cv.nro_suc_comprobante_venta))) || cv.nro_suc_comprobante_venta) "
        query &= "|| '-') || "
        query &= "repeat('0', 8 - length(text(cv.nro_comprobante_venta)))) || cv.nro_comprobante_venta AS ""Comprobante"", "
        ' Base Imponible applies the item percentage and then the document percentage to quantity
        ' × neto. The earlier example (2 × 50, -10%, -5%) gives 85.5.
        query &= "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "+ "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100) ) "
        query &= "As ""Base Imponible"","
        ' Internal taxes are quantity × imp_int and get neither percentage, unlike in the Total
        ' Final of getVenta_de_Productos_por_Fecha_DataSet.
        query &= "(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta) "
        query &= "As ""Impuestos Internos"",  "
        ' IVA is the item IVA percentage applied to Base Imponible after both percentages. With
        ' 85.5 and 21%, it is 17.955.
        query &= "(icv.porc_iva_item_comprobante_venta * "
        query &= "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100))  "
        query &= " + "
        query &= "(cv.porc_desc_comprobante_venta *  "
        query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100) ) "
        query &= "/ 100)  As ""I.V.A."",  "
        ' Total Final repeats the three expressions above: Base Imponible + IVA + internal taxes.
        ' With the running example, that is 85.5 + 17.955 + 2 = 105.455.
        query &= "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= " + "
        query &= "(cv.porc_desc_comprobante_venta *  "
        query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100) )  "
        query &= " + "
        query &= "(icv.porc_iva_item_comprobante_venta * "
        query &= "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100))  "
        query &= "+  "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100))  "
        query &= " / 100) )  "
        query &= "/ 100)  "
        query &= " + "
        query &= "((icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta))  "
        query &= "As ""Total Final"" "
        query &= "FROM Productos_x_Items_Comprobantes_Ventas AS picv, "
        query &= "Items_Comprobantes_Ventas AS icv, "
        query &= "Tipos_Comprobantes_Ventas AS tcv, "
        query &= "Comprobantes_Ventas AS cv, "
        query &= "Productos_Rubros AS pr, "
        query &= "Clientes AS c, "
        query &= "Productos_Marcas AS pm, "
        query &= "Productos_Tipos AS pt, "
        query &= "Productos AS p "
        query &= "WHERE picv.fk_id_producto = p.id_producto "
        query &= "AND p.fk_id_producto_rubro = pr.id_producto_rubro "
        query &= "AND p.fk_id_producto_marca = pm.id_producto_marca "
        query &= "AND p.fk_id_producto_tipo = pt.id_producto_tipo "
        query &= "AND picv.fk_id_item_comprobante_venta = icv.id_item_comprobante_venta "
        query &= "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query &= "AND cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query &= "AND cv.fk_id_cliente = c.id_cliente "
        query &= "AND cv.estado_comprobante_venta = 'activo' "

        ' nroSuc matches the document's sucursal number exactly; 0 leaves every sucursal.
        If Not nroSuc = 0 Then
            query &= "AND cv.nro_suc_comprobante_venta = " & nroSuc & " "
        End If
        If Not idClienteTipo = 0 Then
            query &= "AND c.fk_id_cliente_tipo = " & idClienteTipo & " "
        End If
        If Not idZona = 0 Then
            query &= "AND c.fk_id_cliente_zona = " & idZona & " "
        End If
        ' This is the same seven-column case-insensitive search used in
        ' getVenta_de_Productos_por_Fecha_DataSet.
        If Not Filtro = "" Then
            Filtro = "%" & Filtro.Replace("'", "''") & "%"
            query &= "AND ((p.des_producto ILIKE '" & Filtro & "') "
            query &= "or (text(p.costo_producto) ILIKE '" & Filtro & "') "
            query &= "or (p.cod_producto ILIKE '" & Filtro & "') "
            query &= "or (p.obs_producto ILIKE '" & Filtro & "') "
            query &= "or (p.pre_producto ILIKE '" & Filtro & "') "
            query &= "or (pm.des_producto_marca ILIKE '" & Filtro & "') "
            query &= "or (pr.des_producto_rubro ILIKE '" & Filtro & "')) "
        End If

        ' This condition works because Productos_Tipos is already joined. A non-zero idTipo
        ' narrows the result to one product type.
        If Not idTipo = 0 Then
            query &= "AND p.fk_id_producto_tipo = " & idTipo & " "
        End If
        If Not idRubro = 0 Then
            query &= "AND p.fk_id_producto_rubro = " & idRubro & " "
        End If

        If Not idMarca = 0 Then
            query &= "AND p.fk_id_producto_marca = " & idMarca & " "

        End If

        fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
        query &= "AND (cv.fec_comprobante_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "

        ' Only the document date orders the rows, so items of documents with the same timestamp
        ' come in no fixed order.
        query &= "ORDER BY cv.fec_comprobante_venta "

        Dim DS As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return DS
    End Function
    ''' <summary>
    ''' Like the per-item tax report, but it adds up items per document, product type and unit
    ''' weight, so each row is one document's total for one type. It also keeps only documents whose
    ''' type has es_ctacte set and products with imp_tributo above 0. Base Imponible, IVA, internal
    ''' taxes and Total Final are summed with the same per-item formulas.
    ''' </summary>
    Function getVenta_de_Productos_Agrupado_Por_Tipo_por_Fecha_Libro_AFIP_DataSet(ByVal fechaDesde As String, ByVal fechaHasta As String _
                                            , Optional ByVal Filtro As String = "", Optional ByVal idRubro As Long = 0 _
                                            , Optional ByVal idMarca As Long = 0, Optional ByVal idTipo As Long = 0 _
                                            , Optional ByVal idZona As Long = 0, Optional ByVal idClienteTipo As Long = 0 _
                                            , Optional ByVal nroSuc As Long = 0) As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "cv.id_comprobante_venta AS ""ID"", "
        query &= "cv.fec_comprobante_venta AS ""Fecha"", "
        ' The Producto column shows the product type description, not a product name, because rows
        ' are grouped by type.
        query &= "pt.des_producto_tipo AS ""Producto"", "
        query &= "SUM(icv.can_item_comprobante_venta) AS ""Cantidad"", "
        query &= "p.peso_producto AS ""Peso"", "
        ' Peso Total sums quantity × weight per item. Peso is the single weight shared by the
        ' grouped items, since peso_producto is part of the GROUP BY.
        query &= "SUM(icv.can_item_comprobante_venta * p.peso_producto) AS ""Peso Total"", "
        query &= "c.doc_cliente AS ""Cliente"", "
        query &= "tcv.des_tipo_comprobante_venta "
        query &= "|| ' ' || "
        query &= "(((repeat('0', 4 - length(text(cv.nro_suc_comprobante_venta))) || cv.nro_suc_comprobante_venta) "
        query &= "|| '-') || "
        query &= "repeat('0', 8 - length(text(cv.nro_comprobante_venta)))) || cv.nro_comprobante_venta AS ""Comprobante"", "
        query &= "SUM( "
        query &= "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "+ "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100) ) "
        query &= ") "
        query &= "As ""Base Imponible"","
        query &= "SUM( "
        query &= "(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta) "
        query &= ")"
        query &= "As ""Impuestos Internos"",  "
        query &= "SUM( "
        query &= "(icv.porc_iva_item_comprobante_venta * "
        query &= "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100))  "
        query &= " + "
        query &= "(cv.porc_desc_comprobante_venta *  "
        query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100) ) "
        query &= "/ 100)  "
        query &= ") "
        query &= "As ""I.V.A."",  "
        query &= "SUM( "
        query &= "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= " + "
        query &= "(cv.porc_desc_comprobante_venta *  "
        query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100) )  "
        query &= " + "
        query &= "(icv.porc_iva_item_comprobante_venta * "
        query &= "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100))  "
        query &= "+  "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100))  "
        query &= " / 100) )  "
        query &= "/ 100)  "
        query &= " + "
        query &= "((icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta))  "
        query &= ") "
        query &= "As ""Total Final"" "
        query &= "FROM Productos_x_Items_Comprobantes_Ventas AS picv, "
        query &= "Items_Comprobantes_Ventas AS icv, "
        query &= "Tipos_Comprobantes_Ventas AS tcv, "
        query &= "Comprobantes_Ventas AS cv, "
        query &= "Productos_Rubros AS pr, "
        query &= "Clientes AS c, "
        query &= "Productos_Marcas AS pm, "
        query &= "Productos_Tipos AS pt, "
        query &= "Productos AS p "
        query &= "WHERE picv.fk_id_producto = p.id_producto "
        query &= "AND p.fk_id_producto_rubro = pr.id_producto_rubro "
        query &= "AND p.fk_id_producto_marca = pm.id_producto_marca "
        query &= "AND p.fk_id_producto_tipo = pt.id_producto_tipo "
        query &= "AND picv.fk_id_item_comprobante_venta = icv.id_item_comprobante_venta "
        query &= "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query &= "AND cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query &= "AND cv.fk_id_cliente = c.id_cliente "
        query &= "AND cv.estado_comprobante_venta = 'activo' "

        ' These two conditions are always applied, and no parameter removes them.
        query &= "AND tcv.es_ctacte = True "
        query &= "AND p.imp_tributo > 0 "

        If Not nroSuc = 0 Then
            query &= "AND cv.nro_suc_comprobante_venta = " & nroSuc & " "
        End If
        If Not idClienteTipo = 0 Then
            query &= "AND c.fk_id_cliente_tipo = " & idClienteTipo & " "
        End If
        If Not idZona = 0 Then
            query &= "AND c.fk_id_cliente_zona = " & idZona & " "
        End If
        If Not Filtro = "" Then
            Filtro = "%" & Filtro.Replace("'", "''") & "%"
            query &= "AND ((p.des_producto ILIKE '" & Filtro & "') "
            query &= "or (text(p.costo_producto) ILIKE '" & Filtro & "') "
            query &= "or (p.cod_producto ILIKE '" & Filtro & "') "
            query &= "or (p.obs_producto ILIKE '" & Filtro & "') "
            query &= "or (p.pre_producto ILIKE '" & Filtro & "') "
            query &= "or (pm.des_producto_marca ILIKE '" & Filtro & "') "
            query &= "or (pr.des_producto_rubro ILIKE '" & Filtro & "')) "
        End If

        If Not idTipo = 0 Then
            query &= "AND p.fk_id_producto_tipo = " & idTipo & " "
        End If
        If Not idRubro = 0 Then
            query &= "AND p.fk_id_producto_rubro = " & idRubro & " "
        End If

        If Not idMarca = 0 Then
            query &= "AND p.fk_id_producto_marca = " & idMarca & " "

        End If

        fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
        query &= "AND (cv.fec_comprobante_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "

        ' peso_producto is in the grouping, so two products of the same type with different
        ' weights make two rows for one document. The Comprobante expression is repeated exactly
        ' as in the SELECT so PostgreSQL accepts it as a grouping column.
        query &= "GROUP BY "
        query &= "cv.id_comprobante_venta, "
        query &= "cv.fec_comprobante_venta, "
        query &= "pt.des_producto_tipo, "
        query &= "p.peso_producto, "
        query &= "c.doc_cliente, "
        query &= "tcv.des_tipo_comprobante_venta "
        query &= "|| ' ' || "
        query &= "(((repeat('0', 4 - length(text(cv.nro_suc_comprobante_venta))) || cv.nro_suc_comprobante_venta) "
        query &= "|| '-') || "
        query &= "repeat('0', 8 - length(text(cv.nro_comprobante_venta)))) || cv.nro_comprobante_venta "

        ' Ordering by year, month and day ignores the time of day. Documents from the same day are
        ' then ordered by the formatted document text, and zero-padding makes the numbers sort
        ' numerically within one document type.
        query &= "ORDER BY "
        query &= "date_part('year', cv.fec_comprobante_venta), "
        query &= "date_part('month', cv.fec_comprobante_venta), "
        query &= "date_part('day', cv.fec_comprobante_venta), "
        query &= "tcv.des_tipo_comprobante_venta "
        query &= "|| ' ' || "
        query &= "(((repeat('0', 4 - length(text(cv.nro_suc_comprobante_venta))) || cv.nro_suc_comprobante_venta) "
        query &= "|| '-') || "
        query &= "repeat('0', 8 - length(text(cv.nro_comprobante_venta)))) || cv.nro_comprobante_venta "


        Dim DS As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return DS
    End Function

    ''' <summary>
    ''' Lists products, with their rubro and marca, that appear on no active document in the date
    ''' range. The subquery collects every product sold in the range, and NOT IN keeps the rest.
    ''' Search text, rubro and marca then narrow the outer product list.
    ''' </summary>
    Function getProductos_No_Vendidos_DataSet(ByVal fechaDesde As String, ByVal fechaHasta As String, Optional ByVal Filtro As String = "", Optional ByVal idRubro As Long = 0, Optional ByVal idMarca As Long = 0) As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "p.id_producto AS ""ID"", "
        query &= "p.cod_producto AS ""Código"", "
        query &= "p.des_producto AS ""Detalle"", "
        query &= "pr.des_producto_rubro AS ""Rubro"", "
        query &= "pm.des_producto_marca AS ""Marca"", "
        query &= "p.costo_producto AS ""Costo"", "
        query &= "p.costo_comparativa AS ""Costo Comparativa"", "
        ' As in the product report, Stock is the constant 0.0 in every row.
        query &= "0.0 AS ""Stock"" "
        query &= "FROM "
        query &= "Productos AS p, "
        query &= "Productos_Rubros AS pr, "
        query &= "Productos_Marcas AS pm "
        query &= "WHERE p.fk_id_producto_rubro = pr.id_producto_rubro "
        query &= "AND p.fk_id_producto_marca = pm.id_producto_marca "
        query &= "AND p.id_producto NOT IN "
        query &= "(SELECT picv.fk_id_producto "
        query &= "FROM Productos_x_Items_Comprobantes_Ventas AS picv, "
        query &= "Items_Comprobantes_Ventas AS icv, "
        query &= "Comprobantes_Ventas AS cv "
        query &= "WHERE picv.fk_id_item_comprobante_venta = icv.id_item_comprobante_venta "
        query &= "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query &= "AND cv.estado_comprobante_venta = 'activo' "
        ' The date condition is added before the closing parenthesis, so it limits the subquery,
        ' that is, which sales count. Moving it after that parenthesis would put it on the outer
        ' query, where cv is unknown.
        fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
        query &= "AND (cv.fec_comprobante_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        query &= ") "

        ' These conditions are added after the subquery closes, so they filter which products are
        ' listed, not which sales are counted.
        If Not Filtro = "" Then
            Filtro = "%" & Filtro.Replace("'", "''") & "%"
            query &= "AND ((p.des_producto ILIKE '" & Filtro & "') "
            query &= "or (text(p.costo_producto) ILIKE '" & Filtro & "') "
            query &= "or (p.cod_producto ILIKE '" & Filtro & "') "
            query &= "or (p.obs_producto ILIKE '" & Filtro & "') "
            query &= "or (p.pre_producto ILIKE '" & Filtro & "') "
            query &= "or (pm.des_producto_marca ILIKE '" & Filtro & "') "
            query &= "or (pr.des_producto_rubro ILIKE '" & Filtro & "')) "
        End If

        If Not idRubro = 0 Then
            query &= "AND p.fk_id_producto_rubro = " & idRubro & " "
        End If

        If Not idMarca = 0 Then
            query &= "AND p.fk_id_producto_marca = " & idMarca & " "

        End If

        ' Sorted by description here, while the sales-by-product report sorts by code.
        query &= "ORDER BY p.des_producto "

        Dim DS As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return DS
    End Function
    ''' <summary>
    ''' Lists what one client bought, one row per document and product, with unit and total amounts.
    ''' IDFiltroCliente is always applied, so a value of 0 is compared with client id 0 rather than
    ''' ignored. The date range applies only when both dates are non-empty.
    ''' </summary>
    Function getProductosVendidosPorCliente_DataSet(ByVal esCtaCte As String, ByVal fechaDesde As String, ByVal fechaHasta As String, ByVal IDFiltroCliente As Long, Optional ByVal strDesProducto As String = "") As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "cv.id_comprobante_venta AS ""ID"", "
        query &= "cv.fec_comprobante_venta AS ""Fecha"", "
        query &= "p.id_producto AS ""IDProducto"", "
        query &= "p.cod_producto AS ""Código"", "
        query &= "p.des_producto AS ""Detalle"", "
        query &= "SUM(icv.can_item_comprobante_venta) AS ""Cantidad"", "
        ' Unitario Neto is the summed net, after item and document percentages, divided by the
        ' summed quantity. For example, 85.5 over 2 units gives 42.75. If the quantities of a
        ' group add up to 0, PostgreSQL raises division by zero.
        query &= "SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= " + "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100) ) "
        query &= " / "
        query &= "sum(icv.can_item_comprobante_venta) As ""Unitario Neto"",  "
        query &= "SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "+ "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100))  "
        query &= " / 100) ) "
        query &= "As ""Total Neto"", "

        query &= "SUM(icv.porc_iva_item_comprobante_venta * "
        query &= "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100))  "
        query &= " + "
        query &= "(cv.porc_desc_comprobante_venta *  "
        query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100) ) "
        query &= "/ 100)  As ""I.V.A."",  "

        ' Unitario Final is the net unit plus summed IVA divided by quantity, and leaves out
        ' internal taxes. With the running example: 42.75 + 17.955 / 2 = 51.7275.
        query &= "SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= " + "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100) ) "
        query &= " / "
        query &= "sum(icv.can_item_comprobante_venta) "
        query &= " + "
        query &= "SUM(icv.porc_iva_item_comprobante_venta * "
        query &= "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100))  "
        query &= "+ "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= " / 100) ) "
        query &= "/ 100)   "
        query &= " / "
        query &= "sum(icv.can_item_comprobante_venta) "
        query &= "As ""Unitario Final"", "

        ' Total Final is summed net + summed IVA + summed quantity × imp_int, which is 105.455 for
        ' the running example.
        query &= "SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= " + "
        query &= "(cv.porc_desc_comprobante_venta *  "
        query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100) )  "
        query &= " + "
        query &= "SUM(icv.porc_iva_item_comprobante_venta * "
        query &= "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100))  "
        query &= "+  "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100))  "
        query &= " / 100) )  "
        query &= "/ 100)  "
        query &= " + "
        query &= "(SUM(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta))  "
        query &= "As ""Total Final"" "
        query &= "FROM Comprobantes_Ventas As cv, "
        query &= "Tipos_Comprobantes_Ventas As tcv, "
        query &= "Clientes As c,"
        query &= "Items_Comprobantes_Ventas As icv, "
        query &= "Productos_x_Items_Comprobantes_Ventas As picv, "
        query &= "Productos As p "
        query &= "WHERE picv.fk_id_producto = p.id_producto "
        query &= "And cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query &= "And cv.fk_id_cliente = c.id_cliente "
        query &= "And icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query &= "And icv.id_item_comprobante_venta = picv.fk_id_item_comprobante_venta "
        query &= "AND cv.estado_comprobante_venta = 'activo' "
        If esCtaCte <> "" Then
            query &= "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        query &= "And c.id_cliente = " & IDFiltroCliente & " "

        ' Unlike the other reports, this search checks only product code and description, with the
        ' same quote doubling and % wrapping.
        If Not strDesProducto = "" Then
            strDesProducto = "%" & strDesProducto.Replace("'", "''") & "%"
            query &= "And ((p.cod_producto ILIKE '" & strDesProducto & "') "
            query &= "OR (p.des_producto ILIKE '" & strDesProducto & "')) "
        End If

        ' If either date is empty, no date condition is added and the client's whole history is
        ' returned. Both values are checked before CDate runs, so an empty string never reaches
        ' CDate.
        If Not fechaDesde = "" And Not fechaHasta = "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (cv.fec_comprobante_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        ' Several items of the same product on one document merge into one row, so their
        ' quantities and amounts add up.
        query &= "GROUP BY "
        query &= "cv.id_comprobante_venta, "
        query &= "cv.fec_comprobante_venta, "
        query &= "p.id_producto, "
        query &= "p.cod_producto, "
        query &= "p.des_producto "
        query &= "ORDER BY cv.fec_comprobante_venta DESC "

        Dim DS As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return DS
    End Function
    ''' <summary>
    ''' Groups active sales by document, showing date, document number, client name, quantity and
    ''' totals, with optional filters for product and depósito. The Total Neto and Total Final
    ''' formulas match those of getVenta_de_Productos_por_Fecha_DataSet, so the document percentage
    ''' also reaches IVA and internal taxes.
    ''' </summary>
    Function getVenta_de_Productos_por_Comprobante_DataSet(ByVal esCtaCte As String, ByVal fechaDesde As String, ByVal fechaHasta As String, Optional ByVal idProducto As Long = 0 _
                                                            , Optional ByVal idDeposito As Long = 0) As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "cv.id_comprobante_venta AS ""ID"", "
        query &= "cv.fec_comprobante_venta AS ""Fecha"", "
        ' The number is joined without padding, so sucursal 3 and number 125 show as "3-125",
        ' unlike the padded form in the tax reports. PostgreSQL converts the integers to text for
        ' ||.
        query &= "tcv.des_tipo_comprobante_venta || ' ' || "
        query &= "cv.nro_suc_comprobante_venta || '-' || cv.nro_comprobante_venta AS ""Comprobante"", "
        query &= "c.raz_soc_cliente AS ""Cliente"", "
        query &= "SUM(icv.can_item_comprobante_venta) AS ""Cantidad"", "
        query &= "SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "+ "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100) ) "
        query &= "As ""Total Neto"","
        query &= "SUM( "
        query &= "(icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) "
        query &= "+ "
        query &= "((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100) "
        query &= "+ "
        query &= "((icv.porc_iva_item_comprobante_venta * ((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)+((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100))) / 100) "
        query &= "+ "
        query &= "(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta) "
        query &= ") "
        query &= " + "
        query &= "SUM( "
        query &= "( "
        query &= "(icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) "
        query &= "+ "
        query &= "((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100) "
        query &= "+ "
        query &= "((icv.porc_iva_item_comprobante_venta * ((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)+((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100))) / 100) "
        query &= "+ "
        query &= "(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta) "
        query &= ") "
        query &= "* cv.porc_desc_comprobante_venta /100 "
        query &= ") "
        query &= " AS ""Total Final"" "
        query &= "FROM Productos_x_Items_Comprobantes_Ventas AS picv, "
        query &= "Items_Comprobantes_Ventas AS icv, "
        query &= "Comprobantes_Ventas AS cv, "
        query &= "Tipos_Comprobantes_Ventas AS tcv, "
        query &= "Clientes AS c,"
        ' Because Productos_Rubros is inner-joined without being selected or filtered, items whose
        ' product has no valid rubro drop out of the totals.
        query &= "Productos_Rubros AS pr, "
        query &= "Productos AS p "
        query &= "WHERE picv.fk_id_producto = p.id_producto "
        query &= "AND cv.fk_id_cliente = c.id_cliente "
        query &= "AND p.fk_id_producto_rubro = pr.id_producto_rubro "
        query &= "AND cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query &= "AND picv.fk_id_item_comprobante_venta = icv.id_item_comprobante_venta "
        query &= "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query &= "AND cv.estado_comprobante_venta = 'activo' "
        If esCtaCte <> "" Then
            query &= "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        ' With idProducto set, each document row adds only that product's items, so the totals are
        ' that product's share of the document.
        If Not idProducto = 0 Then
            query &= "AND p.id_producto = " & idProducto & " "
        End If
        If Not idDeposito = 0 Then
            query &= "AND cv.fk_id_producto_deposito = " & idDeposito & " "
        End If

        fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
        query &= "AND (cv.fec_comprobante_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        ' The concatenated document text is grouped by the same expression as in the SELECT,
        ' together with the client name.
        query &= "GROUP BY "
        query &= "cv.id_comprobante_venta, "
        query &= "cv.fec_comprobante_venta, "
        query &= "tcv.des_tipo_comprobante_venta || ' ' || "
        query &= "cv.nro_suc_comprobante_venta || '-' || cv.nro_comprobante_venta, "
        query &= "c.raz_soc_cliente  "
        ' Documents with the largest total quantity come first.
        query &= "ORDER BY SUM(icv.can_item_comprobante_venta) DESC"

        Dim DS As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return DS
    End Function
    ''' <summary>
    ''' Returns every row of the link table with the product's description and code, with no date,
    ''' state or order conditions.
    ''' </summary>
    Function getProductos_x_Items_Comprobantes_Ventas_DataSet() As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT picv.id_producto_x_item_comprobante_venta, "
        query &= "picv.fk_id_producto, "
        query &= "picv.fk_id_item_comprobante_venta, "
        query &= "p.des_producto, "
        query &= "p.cod_producto "
        query &= "FROM Productos_x_Items_Comprobantes_Ventas AS picv, "
        query &= "Productos AS p "
        query &= "WHERE picv.fk_id_producto = p.id_producto "

        Dim DS As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return DS
    End Function

    ''' <summary>
    ''' Reads id_producto_x_item_comprobante_venta from the current result of conPostgreSQL. It only
    ''' gives a meaningful value after a query in this class has produced that column.
    ''' </summary>
    Function getid_producto_x_item_comprobante_venta() As Long
        Return conPostgreSQL.getCampo("id_producto_x_item_comprobante_venta")
    End Function

    ''' <summary>
    ''' Passes through to conPostgreSQL.Siguiente and returns its Boolean. It works on whichever
    ''' result the last query method left in conPostgreSQL.
    ''' </summary>
    Function siguiente() As Boolean
        Return conPostgreSQL.Siguiente()
    End Function

    ''' <summary>
    ''' Reports on the result held by conPostgreSQL at the time of the call, not on any particular
    ''' method's result.
    ''' </summary>
    Function estaVacio() As Boolean
        Return conPostgreSQL.estaVacio()
    End Function

    ''' <summary>
    ''' Delegates to conPostgreSQL.Primero for the current result.
    ''' </summary>
    Sub primero()
        conPostgreSQL.Primero()
    End Sub
    ''' <summary>
    ''' Returns conPostgreSQL.TotalFilas for the result of the most recent query run through this
    ''' class.
    ''' </summary>
    Function CantidadRegistros() As Long
        Return conPostgreSQL.TotalFilas
    End Function
End Class
