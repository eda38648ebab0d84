' Builds one PostgreSQL SELECT that lists products with a computed sale price, runs it and returns
' the rows as a DataSet. The text filters are escaped first, a connection is opened, and the query
' text is then assembled in a fixed order: the price expression, the display columns, the implicit
' joins, the optional WHERE filters, and finally ORDER BY with an optional LIMIT. Each optional
' argument left at its default ("" or 0) adds no filter. The statement is run by
' consultas_DataSet, and the Finally block closes the connection whether the query succeeds or
' fails.
Imports ClasesConexionGestionIntegral

Partial Public Class clsProductos

#Region "Métodos Públicos"

    '----------------------------------------------------------------------------------------------------
    '   getProductos_DataSet (Function)
    '   Devuelve un DataSet con todos los registros
    '   El campo "Stock" NO lo completa
    '----------------------------------------------------------------------------------------------------

    Public Function getProductos_DataSet(Optional ByVal Filtro As String = "", _
                                               Optional ByVal idProductoRubro As Long = 0, _
                                               Optional ByVal discontinuado As String = "", _
                                               Optional ByVal idProductoMarca As Long = 0, _
                                               Optional ByVal discontinuadoOtro As String = "", _
                                               Optional ByVal visado As String = "", _
                                               Optional ByVal incluirEnListasPrecios As String = "", _
                                               Optional ByVal idActividadLiquidacionIVA As Long = 0, _
                                               Optional ByVal idActividadLiquidacionDGR As Long = 0, _
                                               Optional ByVal idProveedor As Long = 0, _
                                               Optional ByVal incluirEnComparativa As String = "", _
                                               Optional ByVal boolUtilizaPorcentajeProducto As Boolean = False, _
                                               Optional ByVal boolRedondea As Boolean = False, _
                                               Optional ByVal strTipoRedondeo As String = "", _
                                               Optional ByVal boolUtilizaPorcentajeIVA As Boolean = True, _
                                               Optional ByVal strUbicacion As String = "", _
                                               Optional ByVal boolHabilitarBusquedaIncremental As Boolean = False, _
                                               Optional ByVal intLimitProductos As Int32 = 0, _
                                               Optional ByVal strDatosProveedor As String = "", _
                                               Optional ByVal boolLlevarColumnaObsMasCerca As Boolean = False, _
                                               Optional ByVal boolMostrarColumnaIDPromocion As Boolean = False, _
                                               Optional ByVal IDListaPrecio As Long = 0, _
                                               Optional ByVal idProductoTipo As Long = 0, _
                                               Optional ByVal strIncluirVentas As String = "", _
                                               Optional ByVal strIncluirCompras As String = "", _
                                               Optional ByVal boolIncluyeTributoPrecio As Boolean = False, _
                                               Optional ByVal incluirEnCarroCompras As String = "", _
                                               Optional ByVal strCodigoStock As String = "", _
                                               Optional ByVal Filtro1 As String = "", _
                                               Optional ByVal strPresentacion As String = "", _
                                               Optional ByVal boolColProveedorComparativa As Boolean = True, _
                                               Optional ByVal boolUtilizaImporteManual As Boolean = False, _
                                               Optional ByVal strHastaFechaUltCosto As String = "") As DataSet

        ' Backslashes and single quotes are doubled because these values are later placed inside
        ' E'...' literals, where a backslash starts an escape and a quote ends the string; for
        ' example ab'c becomes ab''c. The Long, Boolean and CBool-converted arguments are not
        ' escaped this way, since they are written into the query as numbers or True/False.
        Filtro = Replace(Replace(Filtro, "\", "\\"), "'", "''")
        Filtro1 = Replace(Replace(Filtro1, "\", "\\"), "'", "''")
        discontinuado = Replace(Replace(discontinuado, "\", "\\"), "'", "''")
        strCodigoStock = Replace(Replace(strCodigoStock, "\", "\\"), "'", "''")
        strDatosProveedor = Replace(Replace(strDatosProveedor, "\", "\\"), "'", "''")
        strUbicacion = Replace(Replace(strUbicacion, "\", "\\"), "'", "''")
        strPresentacion = Replace(Replace(strPresentacion, "\", "\\"), "'", "''")

        ' The connection is opened before the query text is built and closed once the query has
        ' run or failed.
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try


        ' This is a plain assignment rather than +=, so any text that query held from an earlier
        ' use is thrown away before the new statement is built.
        query = "SELECT p.id_producto AS ""ID"", "

        query += "p.cod_producto AS ""Código"", "

        query += "p.des_producto AS ""Detalle"", "

        ' A rounding type that esTipoRedondeo does not know turns rounding off.
        If Not util.esTipoRedondeo(strTipoRedondeo) Then boolRedondea = False
        ' CEIL( and CAST( are opened here, ahead of the price expression, and only the matching
        ' Select Case after the expression closes them. Both If blocks have to stay in step with
        ' that closing code, or the parentheses will not balance.
        If boolRedondea = True Then
            query += "CEIL("
        End If

        If boolRedondea = True Then
            query += "CAST("
        End If

        ' With manual amounts, the price is the stored amount for this product in the selected
        ' list (lp). Coalesce turns a missing row into 0, and IVA is added on top when requested,
        ' so 200 at 21% gives 200*21/100 + 200 = 242. The rubro, lista and marca percentages are
        ' not applied in this branch.
        If boolUtilizaImporteManual = True Then
            If boolUtilizaPorcentajeIVA = True Then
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

        ElseIf boolUtilizaPorcentajeProducto = False Then
            ' Percentages are chained, each one applied to the running total: base = cost ×
            ' currency rate; then + rubro%, + list%, + IVA%, and last + marca% of that
            ' IVA-inclusive total. For example, cost 100, rate 1, rubro 20, list 10, IVA 21 and
            ' marca 5 give 100 → 120 → 132 → 159.72 → 167.706.
            If boolUtilizaPorcentajeIVA = True Then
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
                ' This is the same chain as the IVA branch, but with 0 in place of
                ' p.porc_iva_producto, so the IVA term drops out. With the example numbers: 100 →
                ' 120 → 132 → 132 → 138.6.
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
            ' The product's own margin is applied before the rubro step: base = cost × rate + cost
            ' × rate × porc_gan_producto / 100, and the rest of the chain is unchanged. For
            ' example, cost 100 with a 30% margin starts the chain at 130 instead of 100.
            If boolUtilizaPorcentajeIVA = True Then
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
                ' This is the margin-based chain again, with the IVA percentage replaced by 0.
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

        ' The fixed tax amount is added after every percentage step, but still inside the CAST, so
        ' it is included in the rounding.
        If boolIncluyeTributoPrecio = True Then
            query += " + p.imp_tributo "
        End If

        ' Each case closes the CAST and CEIL opened earlier, rounding up to a multiple of a step.
        ' With "Enteros de 10 en 10", 123.44 becomes CEIL(12.344) × 10 = 130; "Centecimal" gives
        ' CEIL(1234.4) × 0.10 = 123.5; "Decimal" gives CEIL(123.44) = 124.
        If boolRedondea = True Then
            Select Case strTipoRedondeo
                Case "Centecimal"
                    query += " AS NUMERIC)/0.10) * 0.10 "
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
                Case Else
            End Select

        End If

        ' Whatever branch was taken, the expression ends up in one column named "Precio Venta".
        query += " AS ""Precio Venta"", "

        query += "p.costo_producto AS ""Costo"", "

        query += "p.fec_ult_producto_costo AS ""Ult. Act."", "

        ' The IVA, Impuesto, Presentación, Marca, Rubro and Tipo columns appear once in every
        ' case. This flag only moves them, either here, right after the cost columns, or after
        ' "Moneda Costo" in the block further down.
        If boolIncluyeTributoPrecio = True Then
            query += "p.porc_iva_producto AS ""IVA"", "
            query += "p.imp_tributo AS ""Impuesto"", "

            query += "p.pre_producto AS ""Presentación"", "


            query += "pm.des_producto_marca AS ""Marca"", "

            query += "pr.des_producto_rubro AS ""Rubro"", "

            query += "pt.des_producto_tipo AS ""Tipo"", "
        End If

        query += "p.costo_comparativa AS ""Costo Comparativa"", "

        query += "p.fec_ult_producto_costo_comparativa AS ""Ult. Act. Comparativa"", "

        query += "m.des_moneda AS ""Moneda Costo"", "

        ' The same flag is checked further down with the opposite value, so "Observaciones"
        ' appears exactly once: here, near the front, or after "% Marca".
        If boolLlevarColumnaObsMasCerca = True Then
            query += "p.obs_producto AS ""Observaciones"", "
        End If

        If boolIncluyeTributoPrecio = False Then
            query += "p.porc_iva_producto AS ""IVA"", "
            query += "p.imp_tributo AS ""Impuesto"", "

            query += "p.pre_producto AS ""Presentación"", "

            query += "pm.des_producto_marca AS ""Marca"", "

            query += "pr.des_producto_rubro AS ""Rubro"", "

            query += "pt.des_producto_tipo AS ""Tipo"", "
        End If

        query += "pum.des_producto_unidad_de_medida AS ""Unidad Medida"", "

        ' The IDPromocion column holds the lowest promotion id linked to the product whose range
        ' covers the whole current day: it starts at or before today's 00:00:00 and ends at or
        ' after today's 23:59:59. When no promotion qualifies, the column is NULL.
        If boolMostrarColumnaIDPromocion = True Then
            query += "(SELECT pp.fk_id_promocion "
            query += "FROM productos_x_promociones AS pp, promociones AS pro "
            query += "WHERE pp.fk_id_promocion = pro.id_promocion "
            query += "And pp.fk_id_producto = p.id_producto "
            ' The day bounds come from the local clock of the machine building the query,
            ' formatted as yyyy-MM-dd text that PostgreSQL compares against the timestamps.
            Dim strFechaActual As String = Format(DateTime.Now, "yyyy-MM-dd") & " 00:00:00"
            Dim strFechaActual2 As String = Format(DateTime.Now, "yyyy-MM-dd") & " 23:59:59"
            query += "AND ((pro.ini_promocion <= '" & strFechaActual & "') AND (pro.fin_promocion >= '" & strFechaActual2 & "')) "
            query += "ORDER BY pp.fk_id_promocion "
            query += "LIMIT 1) "
            query += " AS ""IDPromocion"", "
        End If

        query += "p.porc_gan_producto AS ""% Producto"", "

        query += "pr.porc_precio_producto_rubro AS ""% Rubro"", "

        query += "pm.porc_precio_producto_marca AS ""% Marca"", "

        If boolLlevarColumnaObsMasCerca = False Then
            query += "p.obs_producto AS ""Observaciones"", "
        End If


        ' Every row gets the constant 0.0 here, so the "Stock" column exists with a numeric value,
        ' but nothing in this query computes it.
        query += "0.0 as ""Stock"", "

        query += "p.ean_producto AS ""EAN"", "

        query += "p.ubi_producto AS ""Ubicación"", "

        ' The code and description are joined with a space into one column; in PostgreSQL, ||
        ' yields NULL if either part is NULL.
        query += "ali.cod_actividad_liquidacion_iva "
        query += "|| ' ' || "
        query += "ali.des_actividad_liquidacion_iva AS ""Act. Liq. IVA"", "

        query += "ald.cod_actividad_liquidacion_dgr "
        query += "|| ' ' || "
        query += "ald.des_actividad_liquidacion_dgr AS ""Act. Liq. DGR"", "

        query += "p.cant_unidades_x_envase AS ""Cant. Unid. x Envase"" , "

        query += "p.nomenclatura_ncm AS ""Nomenclatura NCM"", "

        query += "p.discontinuado AS ""Discontinuado"", "

        query += "p.visado AS ""Visado"", "

        query += "p.incluir_en_listas_precios AS ""Incluir en Listas Precios"", "

        query += "p.incluir_en_comparativa AS ""Incluir en Código Comparativa"", "

        query += "p.cod_comparativa AS ""Código Comparativa"", "

        query += "p.imagen_producto AS ""Imagen"", "

        query += "p.orden_lista_precio AS ""Orden Lista Precios"", "

        ' The supplier name comes from the supplier stored on the product itself. The lookup is a
        ' scalar subquery, so a product with no supplier gets NULL instead of being dropped.
        If boolColProveedorComparativa = True Then
            query += "(SELECT pro.raz_soc_proveedor "
            query += "FROM proveedores AS pro "
            query += "WHERE p.fk_id_proveedor = pro.id_proveedor) AS ""Proveedor"" "
        Else
            ' Here the supplier name comes from the product's active per-supplier cost row. As a
            ' scalar subquery, it must find at most one active row per product; PostgreSQL raises
            ' an error if it finds more.
            query += "(SELECT pro.raz_soc_proveedor "
            query += "FROM proveedores AS pro, "
            query += "Productos_Costos_Por_Proveedor pcpp "
            query += "WHERE pcpp.fk_id_producto = p.id_producto "
            query += "AND pcpp.fk_id_proveedor = pro.id_proveedor "
            query += "AND pcpp.es_activo = True) AS ""Proveedor"" "
        End If

        ' These are comma joins whose conditions are in the WHERE clause. listas_precios is not
        ' joined to the product at all, so the list filter added below must leave exactly one lp
        ' row; otherwise each product repeats once per matching list.
        query += "FROM Productos p, "
        query += "Monedas AS m, "
        query += "listas_precios AS lp, "
        query += "actividades_liquidacion_iva AS ali, "
        query += "actividades_liquidacion_dgr AS ald, "
        query += "productos_unidades_de_medidas AS pum, "
        query += "productos_tipos AS pt, "
        query += "productos_marcas AS pm, "
        query += "productos_rubros AS pr "
        ' These equalities are inner joins, so a product whose rubro, marca, tipo, unit, IVA
        ' activity, DGR activity or currency has no matching row is left out of the result.
        query += "WHERE p.fk_id_producto_rubro = pr.id_producto_rubro "
        query += "AND p.fk_id_producto_marca = pm.id_producto_marca "
        query += "AND p.fk_id_producto_tipo = pt.id_producto_tipo "
        query += "AND p.fk_id_producto_unidad_de_medida = pum.id_producto_unidad_de_medida "
        query += "AND p.fk_id_actividad_liquidacion_iva = ali.id_actividad_liquidacion_iva "
        query += "AND p.fk_id_actividad_liquidacion_dgr = ald.id_actividad_liquidacion_dgr "
        query += "AND p.fk_id_moneda = m.id_moneda "
        ' CDate parses the text using the current culture and throws if the text is not a date.
        ' The comparison is strictly earlier than the end of that day.
        If strHastaFechaUltCosto <> "" Then
            Dim strFechaHasta As String = Format(CDate(strHastaFechaUltCosto), "yyyy-MM-dd") & " 23:59:59"
            query += "AND p.fec_ult_producto_costo < '" & strFechaHasta & "' "
        End If
        ' When no list id is given, the list flagged as the default is used. If no such list
        ' exists, the query returns no rows, because lp takes part in the join.
        If IDListaPrecio <> 0 Then
            query += "AND lp.id_lista_precio = " & IDListaPrecio & " "
        Else
            query += "AND lp.lista_predeterminada = True "
        End If

        If idProductoTipo <> 0 Then
            query += "AND p.fk_id_producto_tipo = " & idProductoTipo & " "
        End If

        If idProductoMarca <> 0 Then
            query += "AND p.fk_id_producto_marca = " & idProductoMarca & " "
        End If

        If idActividadLiquidacionDGR <> 0 Then
            query += "AND ald.id_actividad_liquidacion_dgr = " & idActividadLiquidacionDGR & " "
        End If

        If idActividadLiquidacionIVA <> 0 Then
            query += "AND ali.id_actividad_liquidacion_iva = " & idActividadLiquidacionIVA & " "
        End If

        If idProductoRubro <> 0 Then
            query += "AND p.fk_id_producto_rubro = " & idProductoRubro & " "
        End If

        ' The supplier filter follows the same source as the "Proveedor" column: either the
        ' product's own supplier, or the supplier of its single active cost row.
        If idProveedor <> 0 Then
            If boolColProveedorComparativa = True Then
                query += "AND p.fk_id_proveedor = " & idProveedor & " "
            Else
                query += "AND (SELECT pro.id_proveedor "
                query += "FROM proveedores AS pro, "
                query += "Productos_Costos_Por_Proveedor pcpp "
                query += "WHERE pcpp.fk_id_producto = p.id_producto "
                query += "AND pcpp.fk_id_proveedor = pro.id_proveedor "
                query += "AND pcpp.es_activo = True)  "
                query += "= " & idProveedor & " "
            End If

        End If

        If discontinuado <> "" Then
            query += "AND p.discontinuado = E'" & discontinuado & "' "
        End If

        ' CBool turns text such as "True" or "False" into a Boolean, which is written back into
        ' the query as True/False. Text it cannot convert throws before the query runs, and the
        ' Finally block still closes the connection.
        If strIncluirCompras <> "" Then
            query += "AND pt.incluir_compras = " & CBool(strIncluirCompras) & " "
        End If

        If strIncluirVentas <> "" Then
            query += "AND pt.incluir_ventas = " & CBool(strIncluirVentas) & " "
        End If

        If incluirEnComparativa <> "" Then
            query += "AND p.incluir_en_comparativa = " & CBool(incluirEnComparativa) & " "
        End If

        If discontinuadoOtro <> "" Then
            Select Case discontinuadoOtro
                Case "NO"
                    query += "AND p.discontinuado = False "
                Case "SI"
                    query += "AND p.discontinuado = True "
                Case "TODOS"
                Case ""
            End Select

        End If

        If visado <> "" Then
            Select Case visado
                Case "NO"
                    query += "AND p.visado = False "
                Case "SI"
                    query += "AND p.visado = True "
                Case "TODOS"
                Case ""
            End Select
        End If

        If incluirEnListasPrecios <> "" Then
            Select Case incluirEnListasPrecios
                Case "NO"
                    query += "AND p.incluir_en_listas_precios = False "
                Case "SI"
                    query += "AND p.incluir_en_listas_precios = True "
                Case "TODOS"
                Case ""
            End Select
        End If

        If incluirEnCarroCompras <> "" Then
            Select Case incluirEnCarroCompras
                Case "NO"
                    query += "AND p.incluir_en_carro_compras = False "
                Case "SI"
                    query += "AND p.incluir_en_carro_compras = True "
                Case "TODOS"
                Case ""
            End Select
        End If

        ' The stock code is matched as a case-insensitive substring. Products that group their
        ' stock are matched on the grouping code, and all others on their own product code.
        If strCodigoStock <> "" Then
            strCodigoStock = "%" & strCodigoStock & "%"
            query += "AND ((p.agrupar_stock = True AND p.cod_agrupamiento_stock ILIKE E'" & strCodigoStock & "') "
            query += "OR (p.agrupar_stock = False AND p.cod_producto ILIKE E'" & strCodigoStock & "')) "
        End If

        ' In non-incremental mode, the whole Filtro text is one substring pattern. For example,
        ' "tornillo 5" must appear as-is, space included, in one of seven columns, presentación
        ' among them.
        If boolHabilitarBusquedaIncremental = False Then
            If Filtro <> "" Then
                Filtro = "%" & Filtro & "%"
                query += "AND "
                ' When a second filter is present, this opening parenthesis groups the two
                ' alternatives, so the OR added below does not escape the AND chain of the other
                ' conditions. The closing parenthesis is written after the Filtro1 group.
                If Filtro1 <> "" Then
                    query += "( "
                End If
                ' TO_ASCII is applied only to the column side, converting accented LATIN1 letters
                ' to plain ASCII before the case-insensitive ILIKE.
                query += "((TO_ASCII(p.des_producto, 'LATIN1') ILIKE E'" & Filtro & "') "
                query += "or (TO_ASCII(p.cod_producto, 'LATIN1') ILIKE E'" & Filtro & "') "
                query += "or (TO_ASCII(p.obs_producto, 'LATIN1') ILIKE E'" & Filtro & "') "
                query += "or (TO_ASCII(p.pre_producto, 'LATIN1') ILIKE E'" & Filtro & "') "
                query += "or (TO_ASCII(p.ean_producto, 'LATIN1') ILIKE E'" & Filtro & "') "
                query += "or (TO_ASCII(pm.des_producto_marca, 'LATIN1') ILIKE E'" & Filtro & "') "
                query += "or (TO_ASCII(pr.des_producto_rubro, 'LATIN1') ILIKE E'" & Filtro & "')) "

            End If
            ' Filtro1 only takes effect together with Filtro. On its own it adds nothing, since
            ' the condition needs both values.
            If Filtro <> "" And Filtro1 <> "" Then
                Filtro1 = "%" & Filtro1 & "%"
                query += "OR ((TO_ASCII(p.des_producto, 'LATIN1') ILIKE E'" & Filtro1 & "') "
                query += "or (TO_ASCII(p.cod_producto, 'LATIN1') ILIKE E'" & Filtro1 & "') "
                query += "or (TO_ASCII(p.obs_producto, 'LATIN1') ILIKE E'" & Filtro1 & "') "
                query += "or (TO_ASCII(p.pre_producto, 'LATIN1') ILIKE E'" & Filtro1 & "') "
                query += "or (TO_ASCII(p.ean_producto, 'LATIN1') ILIKE E'" & Filtro1 & "') "
                query += "or (TO_ASCII(pm.des_producto_marca, 'LATIN1') ILIKE E'" & Filtro1 & "') "
                query += "or (TO_ASCII(pr.des_producto_rubro, 'LATIN1') ILIKE E'" & Filtro1 & "')) "
                query += ") "
            End If
            ' A product matches if any of its per-supplier cost rows has the text in the
            ' supplier's code or description.
            If strDatosProveedor <> "" Then
                strDatosProveedor = "%" & strDatosProveedor & "%"
                query += "AND p.id_producto IN (SELECT pcp.fk_id_producto "
                query += "FROM productos_costos_por_proveedor AS pcp "
                query += "WHERE ((pcp.cod_producto_costo_por_proveedor ILIKE E'" & strDatosProveedor & "') "
                query += "OR (pcp.des_producto_costo_por_proveedor ILIKE E'" & strDatosProveedor & "'))) "
            End If

        Else
            ' In incremental mode, the text is split on spaces and each word must match at least
            ' one of six columns (presentación is not among them). "tor 5" adds two AND groups,
            ' one for %tor% and one for %5%. Two spaces in a row produce an empty word whose
            ' pattern %% matches any non-null column, so it narrows nothing.
            If Filtro <> "" And Filtro1 = "" Then

                For Each strfil As String In Split(Filtro.Trim, " ")
                    Filtro = "%" & strfil & "%"
                    query += "AND ((TO_ASCII(p.des_producto, 'LATIN1') ILIKE E'" & Filtro & "') "
                    query += "or (TO_ASCII(p.cod_producto, 'LATIN1') ILIKE E'" & Filtro & "') "
                    query += "or (TO_ASCII(p.ean_producto, 'LATIN1') ILIKE E'" & Filtro & "') "
                    query += "or (TO_ASCII(p.obs_producto, 'LATIN1') ILIKE E'" & Filtro & "') "
                    query += "or (TO_ASCII(pm.des_producto_marca, 'LATIN1') ILIKE E'" & Filtro & "') "
                    query += "or (TO_ASCII(pr.des_producto_rubro, 'LATIN1') ILIKE E'" & Filtro & "')) "
                Next

            End If

            ' With both filters, the result is (all words of Filtro) OR (all words of Filtro1),
            ' wrapped in one outer parenthesis after the AND. The counter i adds AND only between
            ' words, never before the first one.
            If Filtro <> "" And Filtro1 <> "" Then
                query += "AND ("
                query += "("
                Dim i As Int32 = 0
                For Each strfil As String In Split(Filtro.Trim, " ")
                    Filtro = "%" & strfil & "%"
                    If i <> 0 Then
                        query += "AND "
                    End If
                    query += " ((TO_ASCII(p.des_producto, 'LATIN1') ILIKE E'" & Filtro & "') "
                    query += "or (TO_ASCII(p.cod_producto, 'LATIN1') ILIKE E'" & Filtro & "') "
                    query += "or (TO_ASCII(p.ean_producto, 'LATIN1') ILIKE E'" & Filtro & "') "
                    query += "or (TO_ASCII(p.obs_producto, 'LATIN1') ILIKE E'" & Filtro & "') "
                    query += "or (TO_ASCII(pm.des_producto_marca, 'LATIN1') ILIKE E'" & Filtro & "') "
                    query += "or (TO_ASCII(pr.des_producto_rubro, 'LATIN1') ILIKE E'" & Filtro & "')) "
                    i += 1
                Next
                query += ") "
                query += "OR "
                query += "("
                i = 0
                For Each strfil As String In Split(Filtro1.Trim, " ")
                    Filtro1 = "%" & strfil & "%"
                    If i <> 0 Then
                        query += "AND "
                    End If
                    query += " ((TO_ASCII(p.des_producto, 'LATIN1') ILIKE E'" & Filtro1 & "') "
                    query += "or (TO_ASCII(p.cod_producto, 'LATIN1') ILIKE E'" & Filtro1 & "') "
                    query += "or (TO_ASCII(p.ean_producto, 'LATIN1') ILIKE E'" & Filtro1 & "') "
                    query += "or (TO_ASCII(p.obs_producto, 'LATIN1') ILIKE E'" & Filtro1 & "') "
                    query += "or (TO_ASCII(pm.des_producto_marca, 'LATIN1') ILIKE E'" & Filtro1 & "') "
                    query += "or (TO_ASCII(pr.des_producto_rubro, 'LATIN1') ILIKE E'" & Filtro1 & "')) "
                    i += 1
                Next
                query += " )"
                query += " )"
            End If
            ' Each word adds its own IN subquery, so every word must match some cost row of the
            ' product; different words may match different supplier rows.
            If strDatosProveedor <> "" Then
                For Each strProv As String In Split(strDatosProveedor.Trim, " ")
                    strDatosProveedor = "%" & strProv & "%"
                    query += "AND p.id_producto IN (SELECT pcp.fk_id_producto "
                    query += "FROM productos_costos_por_proveedor AS pcp "
                    query += "WHERE ((pcp.cod_producto_costo_por_proveedor ILIKE E'" & strDatosProveedor & "') "
                    query += "OR (pcp.des_producto_costo_por_proveedor ILIKE E'" & strDatosProveedor & "'))) "
                Next
            End If

        End If


        ' Ubicación and presentación are plain case-insensitive substring matches, without the
        ' TO_ASCII conversion used by the text search.
        If strUbicacion <> "" Then
            strUbicacion = "%" & strUbicacion & "%"
            query += "AND (p.ubi_producto ILIKE E'" & strUbicacion & "') "
        End If

        If strPresentacion <> "" Then
            strPresentacion = "%" & strPresentacion & "%"
            query += "AND (p.pre_producto ILIKE E'" & strPresentacion & "') "
        End If


        If incluirEnComparativa <> "" Then
            query += "AND p.incluir_en_comparativa = " & CBool(incluirEnComparativa) & " "
        End If

        ' A non-zero limit returns the most recently created products first, sorted by id
        ' descending and capped at that count. Otherwise every match is returned, sorted
        ' alphabetically by description.
        If intLimitProductos <> 0 Then

            query += " ORDER BY p.id_producto DESC "

            query += "LIMIT " & intLimitProductos & "  "
        Else
            query += "ORDER BY p.des_producto "

        End If


        ' The complete statement runs in one call on the connection opened before the Try.
        ' Exceptions from it are not caught here and reach the caller, after the Finally block
        ' runs.
        Dim dtsProductos As DataSet = conPostgreSQL.consultas_DataSet(query)

        Return dtsProductos
        Finally
        ' The connection is closed on every exit path, including exceptions raised while the query
        ' is built, such as from CDate or CBool.
        conPostgreSQL.closeConection()
        End Try

    End Function

#End Region

End Class
