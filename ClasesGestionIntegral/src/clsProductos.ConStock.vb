' Builds and runs one PostgreSQL query that lists products together with their rubro, brand, type,
' IVA rate and currency value, plus many constant zero columns whose values the query itself never
' computes. Each optional argument adds a filter only when it is non-empty or non-zero, so calling
' with defaults returns every product that has all its joined rows. The connection is opened first
' and closed in the Finally block, so it is released even when building or running the query
' throws. Rows come back ordered by product description.
Imports System.Data
Imports System.Data.SqlTypes
Imports System.Math

Partial Public Class clsProductos

#Region "Getters"

    Public Function getProductosConStock_DataSet(ByVal esCtaCte As String, Optional ByVal Filtro As String = "", Optional ByVal idProductoRubro As Long = 0, Optional ByVal idProductoMarca As Long = 0, Optional ByVal idDeposito As Long = 0, Optional ByVal discontinuado As String = "", Optional ByVal strHastaFecha As String = "", Optional ByVal visado As String = "", Optional ByVal strUbicacion As String = "", Optional ByVal incluirEnListasPrecios As String = "", Optional ByVal permitirAgrupamientoStock As String = "", Optional ByVal idProductoTipo As Long = 0, Optional ByVal strCodigoStock As String = "", Optional ByVal strConStock As String = "") As DataSet

        ' conPostgreSQL and query are assigned, not declared here, so they live outside this
        ' method and hold its state between these steps.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' The Try starts after openConection, so a failure while opening skips the Finally and
        ' closeConection is not called.
        Try

        ' CDate throws on text it cannot parse as a date, and the Finally still closes the
        ' connection. A valid date becomes yyyy-MM-dd followed by 23:59:59, the last second of
        ' that day.
        If strHastaFecha <> "" Then
            strHastaFecha = Format(CDate(strHastaFecha), "yyyy-MM-dd") & " 23:59:59"
        End If

        query = "SELECT p.id_producto AS ""ID"", "

        query &= "p.cod_producto AS ""Código"", "
        query &= "p.des_producto AS ""Detalle"", "
        query &= "ai.imp_alicuota_iva AS ""Alicuota IVA"", "
        query &= "p.cant_unidades_x_envase AS ""Unid. x Bulto"", "
        ' The 0.0 literals give these columns a numeric type in the returned DataSet while every
        ' row holds zero.
        query &= "0.0 AS ""Total x Bulto"", "
        query &= "0.0 AS ""Total x Unidades"", "
        query &= "0.0 as ""Stock Real"", "

        'Stock Minimo
        If idDeposito <> 0 Then
            query &= "Coalesce( "
            query &= "(SELECT psd.stock_minimo_deposito FROM productos_stock_depositos psd "
            query &= "WHERE psd.fk_id_producto = p.id_producto "
            query &= "AND psd.fk_id_producto_deposito = " & idDeposito & ") "
            query &= ",0) AS ""Stock Mínimo"", "
        Else
            query &= "0.0 AS ""Stock Mínimo"", "
        End If

        'Stock Ideal
        If idDeposito <> 0 Then
            query &= "Coalesce( "
            query &= "(SELECT psd.stock_ideal_deposito FROM productos_stock_depositos psd "
            query &= "WHERE psd.fk_id_producto = p.id_producto "
            query &= "AND psd.fk_id_producto_deposito = " & idDeposito & ") "
            query &= ",0) AS ""Stock Ideal"", "
        Else
            query &= "0.0 AS ""Stock Ideal"", "
        End If

        query &= "p.peso_producto  AS ""Peso en Kg."", "
        query &= "0.0 AS ""Peso Total"", "
        query &= "p.costo_producto AS ""Costo"", "
        query &= "p.imp_tributo AS ""Tributo"", "
        query &= "p.costo_comparativa AS ""Costo Comparativa"", "
        query &= "0.0 AS ""Costo Ultima Compra"", "
        query &= "0.0 AS ""Precio Venta"", "

        query &= "0.0 as ""Total (Costo Estandart)"", "
        query &= "0.0 as ""Total (Costo Real)"", "
        query &= "0.0 AS ""Total (Ultima Compra)"", "
        query &= "0.0 AS ""Total (Precio Venta)"", "

        query &= "pr.des_producto_rubro AS ""Rubro"", "
        query &= "pm.des_producto_marca AS ""Marca"", "
        query &= "pt.des_producto_tipo AS ""Tipo"", "
        query &= "p.ean_producto AS ""EAN"", "
        query &= "p.ubi_producto AS ""Ubicación"", "
        query &= "p.visado AS ""Visado"", "

        query &= "m.imp_moneda_precio AS ""$ Moneda"" "
     
        ' The comma list with the WHERE equalities acts as inner joins. A product lacking a
        ' matching rubro, brand, type, IVA or currency row is left out.
        query &= "FROM Productos p, "
        query &= "productos_marcas AS pm, "
        query &= "productos_rubros AS pr, "
        query &= "productos_tipos AS pt, "
        query &= "alicuotas_iva AS ai, "
        query &= "monedas AS m "
        query &= "WHERE p.fk_id_producto_rubro = pr.id_producto_rubro "
        query &= "AND p.fk_id_producto_marca = pm.id_producto_marca "
        query &= "AND p.fk_id_producto_tipo = pt.id_producto_tipo "
        query &= "AND p.fk_id_alicuota_iva = ai.id_alicuota_iva "
        query &= "AND p.fk_id_moneda = m.id_moneda "

        ' Single quotes are doubled and the text is wrapped in %, so "AB'1" becomes "%AB''1%".
        ' Grouped products match on their group code, the others on their own code.
        If strCodigoStock <> "" Then
            strCodigoStock = "%" & Replace(strCodigoStock, "'", "''") & "%"
            query &= "AND ((p.agrupar_stock = True AND p.cod_agrupamiento_stock ILIKE '" & strCodigoStock & "') "
            query &= "OR (p.agrupar_stock = False AND p.cod_producto ILIKE '" & strCodigoStock & "')) "
        End If

        ' A zero id means no filter on that column.
        If idProductoMarca <> 0 Then query &= "AND p.fk_id_producto_marca = " & idProductoMarca & " "
        If idProductoRubro <> 0 Then query &= "AND p.fk_id_producto_rubro = " & idProductoRubro & " "
        If idProductoTipo <> 0 Then query &= "AND p.fk_id_producto_tipo = " & idProductoTipo & " "

        If discontinuado <> "" Then
            Select Case discontinuado
                Case "NO"
                    query &= "AND p.discontinuado = False "
                Case "SI"
                    query &= "AND p.discontinuado = True "
                Case "TODOS"
                Case ""
            End Select
        End If

        If visado <> "" Then
            Select Case visado
                Case "NO"
                    query &= "AND p.visado = False "
                Case "SI"
                    query &= "AND p.visado = True "
                Case "TODOS"
                Case ""
            End Select
        End If

        ' Only the exact string "True" applies this filter. It keeps products that appear in at
        ' least one of the listed sales item, stock adjustment, purchase delivery-note or sales
        ' delivery-note tables.
        If strConStock = "True" Then
            query &= "And ("
            query &= "p.id_producto In (Select pxicv.fk_id_producto from productos_x_items_comprobantes_ventas As pxicv) "
            query &= "Or  "
            query &= "p.id_producto In (Select pxicc.fk_id_producto from productos_x_items_comprobantes_ventas As pxicc) "
            query &= "Or "
            query &= "p.id_producto In (Select pas.fk_id_producto from productos_ajustes_stock As pas) "
            query &= "Or "
            query &= "p.id_producto In (Select pxirc.fk_id_producto from productos_x_items_remitos_compras As pxirc) "
            query &= "Or "
            query &= "p.id_producto In (Select pxirv.fk_id_producto from productos_x_items_remitos_ventas As pxirv) "
            query &= ") "
        End If
        

        If incluirEnListasPrecios <> "" Then
            Select Case incluirEnListasPrecios
                Case "NO"
                    query &= "And p.incluir_en_listas_precios = False "
                Case "SI"
                    query &= "And p.incluir_en_listas_precios = True "
                Case "TODOS"
                Case ""
            End Select
        End If

        If permitirAgrupamientoStock <> "" Then
            ' CBool throws on text that is not a boolean. "True" excludes grouped-stock products,
            ' and "False" adds nothing.
            If CBool(permitirAgrupamientoStock) Then
                query &= "And p.agrupar_stock = False "
            End If
        End If

        ' The text is searched case-insensitively across description, cost as text, code, EAN,
        ' observations, pre_producto, brand and rubro. For example, "tor" becomes "%tor%" and
        ' matches any of those fields containing it.
        If Filtro <> "" Then
            Filtro = "%" & Replace(Filtro, "'", "''") & "%"
            query &= "And ((p.des_producto ILIKE '" & Filtro & "') "
            query &= "or (text(p.costo_producto) ILIKE '" & Filtro & "') "
            query &= "or (p.cod_producto ILIKE '" & Filtro & "') "
            query &= "or (p.ean_producto ILIKE '" & Filtro & "') "
            query &= "or (p.obs_producto ILIKE '" & Filtro & "') "
            query &= "or (p.pre_producto ILIKE '" & Filtro & "') "
            query &= "or (pm.des_producto_marca ILIKE '" & Filtro & "') "
            query &= "or (pr.des_producto_rubro ILIKE '" & Filtro & "')) "
        End If

        If strUbicacion <> "" Then
            strUbicacion = "%" & Replace(strUbicacion, "'", "''") & "%"
            query &= "AND (p.ubi_producto ILIKE '" & strUbicacion & "') "
        End If

        ' Sorting is fixed by description and does not depend on any argument.
        query &= "ORDER BY p.des_producto "

        ' Assigning to the function name sets the return value. It is returned after the Finally
        ' block has closed the connection.
        getProductosConStock_DataSet = conPostgreSQL.consultas_DataSet(query)

        Finally
            conPostgreSQL.closeConection()
        End Try

    End Function

#End Region

End Class
