' Builds and runs two PostgreSQL queries for purchase analysis, one row per product, and returns
' each result as a DataSet. Each method assembles one SQL string in the class member query.
' Correlated subqueries sum what each product sold, bought, delivered and adjusted between two
' dates. Optional arguments add WHERE conditions only when they are non-zero or non-empty. Both
' methods open a new clsConectarPostgreSQL before the Try and close it in Finally, so the
' connection is released even when building or running the query throws.
Imports ClasesConexionGestionIntegral
Partial Public Class clsProductos


    ''' <summary>
    ''' OBTENER DATASET DEL STOCK DE PRODUCTO
    ''' </summary>
    ''' <param name="esCtaCte ">ESTO ME DICE QUE OPERACIONES OBTENER DE LA CUENTA CORRIENTE SI O NO</param>
    ''' <returns>DATASET CON EL STOCK DE PRODUCTOS</returns>
    Public Function getStock_de_Productos_para_Analisis_de_Compras_DataSet(esCtaCte As String, fechaDesde As String, fechaHasta As String, Optional Filtro As String = "", Optional idRubro As Long = 0, Optional idMarca As Long = 0, Optional idTipo As Long = 0, Optional discontinuadoOtro As String = "", Optional idProveedor As Long = 0, Optional boolColProveedorComparativa As Boolean = True, Optional idDeposito As Long = 0) As DataSet
        ' Declared outside the Try so it can be returned after Finally; if anything throws, the
        ' exception propagates and nothing is returned.
        Dim Dataset As DataSet
        ' conPostgreSQL and query are not declared in this method, so they are members shared with
        ' the rest of the class; each call replaces both.
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try
        query = "SELECT "
        query = query & "p.id_producto AS ""ID"", "
        query = query & "p.cod_producto AS ""Código"", "
        query = query & "p.des_producto AS ""Detalle"", "

        ' Stock is a constant 0.0 here, so the column exists in the result with a numeric type but
        ' is not computed by this query.
        query = query & "0.0 AS ""Stock"", "

        ' The dates are normalised inside the Try, so a string CDate cannot parse still reaches
        ' Finally and the connection is closed. A day D becomes "D 00:00:00" to "D 23:59:59", so
        ' BETWEEN includes every timestamp on the final day.
        fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " " & "00:00:00"
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " " & "23:59:59"

        'obtener cantidades de ventas
        query = query & "Coalesce( "
        ' Correlated subquery summing the sold quantity of the outer product p; COALESCE turns a
        ' product with no matching sales into 0 instead of NULL.
        query = query & "(SELECT SUM(icv.can_item_comprobante_venta) "
        query = query & "FROM Productos_x_Items_Comprobantes_Ventas AS picv, "
        query = query & "Items_Comprobantes_Ventas AS icv, "
        query = query & "Tipos_Comprobantes_Ventas AS tcv, "
        query = query & "Comprobantes_Ventas AS cv "
        query = query & "WHERE picv.fk_id_producto = p.id_producto "
        query = query & "AND picv.fk_id_item_comprobante_venta = icv.id_item_comprobante_venta "
        query = query & "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query = query & "AND cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        ' Only invoices in state 'activo' count; any other state is excluded from the total.
        query = query & "AND cv.estado_comprobante_venta = 'activo' "
        ' An empty esCtaCte applies no account-type filter. Any other value goes through CBool,
        ' which throws for text it cannot convert, and the resulting True/False is written as a
        ' PostgreSQL boolean literal.
        If Not esCtaCte = "" Then
            query = query & "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        ' Zero means all deposits; the same rule is repeated for every movement subquery below.
        If Not idDeposito = 0 Then
            query = query & "AND cv.fk_id_producto_deposito = " & idDeposito & " "
        End If

        query = query & "AND (cv.fec_comprobante_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        query = query & ") ,0) "
        query = query & " AS ""Cantidad Vendida"", "

        'Obtener cantidades de Costo
        query = query & "p.costo_producto AS ""Costo"", "

        'Obtener cantidades de Tributo
        query = query & "p.imp_tributo AS ""Tributo"", "

        'Obtener ultima compra
        query = query & "0.0 AS ""Ultima Compra"" , "
        ' A one-space text placeholder for the last purchase date, paired with the 0.0 last
        ' purchase amount above; neither is computed here.
        query = query & "' ' AS ""Fecha Ultima Compra"" , "

        'remito de venta
        query = query & "Coalesce( "
        ' Delivery notes for sales exclude only the state 'ANULADO', while the other subqueries
        ' keep only 'activo'. esCtaCte is not applied to delivery notes.
        query = query & "(SELECT SUM(irv.can_item_remito_venta) "
        query = query & "FROM Productos_x_Items_remitos_ventas AS pirv, "
        query = query & "Items_remitos_ventas AS irv, "
        query = query & "remitos_ventas AS rv "
        query = query & "WHERE pirv.fk_id_producto = p.id_producto "
        query = query & "AND pirv.fk_id_item_remito_venta = irv.id_item_remito_venta "
        query = query & "AND irv.fk_id_remito_venta = rv.id_remito_venta "
        query = query & "AND rv.estado_remito_venta <> 'ANULADO' "

        If Not idDeposito = 0 Then
            query = query & "AND rv.fk_id_producto_deposito = " & idDeposito & " "
        End If

        query = query & "AND (rv.fec_remito_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        query = query & ") ,0) "
        query = query & " AS ""Remito venta"", "

        'obtener cantidades de compras
        query = query & "Coalesce( "
        ' Same pattern as the sales subquery, applied to purchase invoices and their account type.
        query = query & "(SELECT SUM(icc.can_item_comprobante_compra) "
        query = query & "FROM Productos_x_Items_Comprobantes_Compras AS picc, "
        query = query & "Items_Comprobantes_Compras AS icc, "
        query = query & "Tipos_Comprobantes_Compras AS tcc, "
        query = query & "Comprobantes_Compras AS cc "
        query = query & "WHERE picc.fk_id_producto = p.id_producto "
        query = query & "AND cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
        query = query & "AND picc.fk_id_item_comprobante_compra = icc.id_item_comprobante_compra "
        query = query & "AND icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query = query & "AND cc.estado_comprobante_compra = 'activo' "

        If Not idDeposito = 0 Then
            query = query & "AND cc.fk_id_producto_deposito = " & idDeposito & " "
        End If

        If Not esCtaCte = "" Then
            query = query & "AND tcc.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        query = query & "AND (cc.fec_comprobante_compra BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        query = query & ") ,0) "
        query = query & " AS ""Cantidad Comprada"", "

        'remito de Compra
        query = query & "Coalesce( "
        ' Purchase delivery notes keep only state 'activo' and, like sales delivery notes, ignore
        ' esCtaCte.
        query = query & "(SELECT SUM(irc.can_item_remito_compra) "
        query = query & "FROM Productos_x_Items_remitos_Compras AS pirc, "
        query = query & "Items_remitos_Compras AS irc, "
        query = query & "remitos_Compras AS rc "
        query = query & "WHERE pirc.fk_id_producto = p.id_producto "
        query = query & "AND pirc.fk_id_item_remito_compra = irc.id_item_remito_compra "
        query = query & "AND irc.fk_id_remito_compra = rc.id_remito_compra "
        query = query & "AND rc.estado_remito_compra = 'activo' "

        If Not idDeposito = 0 Then
            query = query & "AND rc.fk_id_producto_deposito = " & idDeposito & " "
        End If

        query = query & "AND (rc.fec_remito_compra BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        query = query & ") ,0) "
        query = query & " AS ""Remito Compra"", "

        'Cantidad de AjusteS
        query = query & "Coalesce( "
        ' Stock adjustments carry their own es_ctacte column, so the account filter applies to the
        ' adjustment row directly, with no type table.
        query = query & "(SELECT SUM(pas.can_producto_ajuste_stock) "
        query = query & "FROM productos_ajustes_stock AS pas "
        query = query & "WHERE pas.fk_id_producto = p.id_producto "

        If Not idDeposito = 0 Then
            query = query & "AND pas.fk_id_producto_deposito = " & idDeposito & " "
        End If

        If Not esCtaCte = "" Then
            query = query & "AND pas.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        query = query & "AND (pas.fec_producto_ajuste_stock BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        query = query & ") ,0) "
        query = query & " AS ""Cantidad Ajustes Stock"", "

        'Rubro
        query = query & "pr.des_producto_rubro AS ""Rubro"", "
        'Marca
        query = query & "pm.des_producto_marca AS ""Marca"", "
        'Tipo
        query = query & "pt.des_producto_tipo AS ""Tipo"", "
        'PROVEEDOR
        If boolColProveedorComparativa Then
            ' With boolColProveedorComparativa True, the supplier shown is the one stored on the
            ' product itself.
            query = query & "(SELECT pro.raz_soc_proveedor "
            query = query & "FROM proveedores AS pro "
            query = query & "WHERE p.fk_id_proveedor = pro.id_proveedor) AS ""Proveedor"", "
        Else
            ' Otherwise the supplier comes from the active row in Productos_Costos_Por_Proveedor.
            ' As a scalar subquery it gives NULL when no active row exists, and PostgreSQL rejects
            ' the whole query if a product has more than one.
            query = query & "(SELECT pro.raz_soc_proveedor "
            query = query & "FROM proveedores AS pro, "
            query = query & "Productos_Costos_Por_Proveedor pcpp "
            query = query & "WHERE pcpp.fk_id_producto = p.id_producto "
            query = query & "AND pcpp.fk_id_proveedor = pro.id_proveedor "
            query = query & "AND pcpp.es_activo = True) AS ""Proveedor"", "
        End If
        'ALICUOTA IVA
        query = query & "ai.imp_alicuota_iva AS ""Alicuota IVA"" "


        'TABLAS
        query = query & "FROM Productos AS p, "
        ' The comma list with the join conditions below behaves as inner joins, so a product whose
        ' rubro, marca, tipo or IVA rate has no matching row is left out.
        query = query & "Productos_Tipos AS pt, "
        query = query & "Productos_Rubros AS pr, "
        query = query & "productos_marcas AS pm, "
        query = query & "alicuotas_iva AS ai "


        'CONDICIONES
        query = query & "WHERE p.fk_id_producto_rubro = pr.id_producto_rubro "
        query = query & "AND p.fk_id_producto_marca = pm.id_producto_marca "
        query = query & "AND p.fk_id_producto_tipo = pt.id_producto_tipo "
        query = query & "AND p.fk_id_alicuota_iva = ai.id_alicuota_iva "

        ' The supplier filter follows the same choice as the Proveedor column. In the second
        ' branch a NULL subquery result never equals idProveedor, so products without an active
        ' cost row are dropped.
        If Not idProveedor = 0 Then
            If boolColProveedorComparativa Then
                query = query & "AND p.fk_id_proveedor = " & idProveedor & " "
            Else
                query = query & "AND (SELECT pro.id_proveedor "
                query = query & "FROM proveedores AS pro, "
                query = query & "Productos_Costos_Por_Proveedor pcpp "
                query = query & "WHERE pcpp.fk_id_producto = p.id_producto "
                query = query & "AND pcpp.fk_id_proveedor = pro.id_proveedor "
                query = query & "AND pcpp.es_activo = True)  "
                query = query & "= " & idProveedor & " "
            End If
        End If

        If Not idRubro = 0 Then
            query = query & "AND p.fk_id_producto_rubro = " & idRubro & " "
        End If

        If Not idMarca = 0 Then
            query = query & "AND p.fk_id_producto_marca = " & idMarca & " "
        End If

        If Not idTipo = 0 Then
            query = query & "AND p.fk_id_producto_tipo = " & idTipo & " "
        End If


        If Not discontinuadoOtro = "" Then
            Select Case discontinuadoOtro
                Case "No Mostrar Discontinuados"
                    query = query & "AND p.discontinuado = False "
                Case "Mostrar Solo Discontinuados"
                    query = query & "AND p.discontinuado = True "
                Case "Mostrar Todos"

                Case ""

            End Select
        End If


        If Not Filtro = "" Then
            ' Single quotes are doubled so the text stays inside the SQL literal, and % wraps it
            ' for a substring match; for example o'ring becomes %o''ring%. ILIKE makes the match
            ' case-insensitive.
            Filtro = "%" & Replace(Filtro, "'", "''") & "%"
            query = query & "AND ((p.des_producto ILIKE '" & Filtro & "') "
            ' The cost is cast to text, so typing part of a number matches costs containing those
            ' digits.
            query = query & "or (text(p.costo_producto) ILIKE '" & Filtro & "') "
            query = query & "or (p.cod_producto ILIKE '" & Filtro & "') "
            query = query & "or (p.obs_producto ILIKE '" & Filtro & "') "
            query = query & "or (p.pre_producto ILIKE '" & Filtro & "') "
            query = query & "or (pt.des_producto_tipo ILIKE '" & Filtro & "') "
            query = query & "or (pm.des_producto_marca ILIKE '" & Filtro & "') "
            query = query & "or (pr.des_producto_rubro ILIKE '" & Filtro & "')) "
        End If
        query = query & "ORDER BY p.des_producto "
        ' The query runs only after every optional clause has been appended; ORDER BY must stay
        ' last.
        Dataset = conPostgreSQL.consultas_DataSet(query)
        Finally
            conPostgreSQL.closeConection()
        End Try
        Return Dataset
    End Function
    ''' <summary>
    ''' Same structure as the stock query, but returns the columns used to plan an order:
    ''' presentation, units per package, sold quantity and several 0.0 placeholders. It has no tipo
    ''' join, no movement totals besides sales, and always takes the supplier from the product.
    ''' </summary>
    Public Function getProductosAnalisis_de_Compras_DataSet(esCtaCte As String, fechaDesde As String, fechaHasta As String, Optional Filtro As String = "", Optional idProveedor As Long = 0, Optional idRubro As Long = 0, Optional idMarca As Long = 0, Optional discontinuadoOtro As String = "", Optional idDeposito As Long = 0) As DataSet
        Dim Dataset As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try
        query = "SELECT "
        query = query & "p.id_producto AS ""ID"", "
        query = query & "p.cod_producto AS ""Código"", "
        query = query & "p.des_producto AS ""Detalle"", "
        query = query & "p.pre_producto AS ""Presentación"", "
        query = query & "p.cant_unidades_x_envase AS ""Cant. Unid. x Envase"" , "


        ' Converted inside the Try as in the first method, so a bad date still closes the
        ' connection; the end date is stretched to 23:59:59 to include the whole last day.
        fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " " & "00:00:00"
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " " & "23:59:59"

        'obtener cantidades de ventas
        query = query & "Coalesce( "
        ' Identical to the sales subquery of the first method, including the rules for esCtaCte,
        ' idDeposito and the 'activo' state.
        query = query & "(SELECT SUM(icv.can_item_comprobante_venta) "
        query = query & "FROM Productos_x_Items_Comprobantes_Ventas AS picv, "
        query = query & "Items_Comprobantes_Ventas AS icv, "
        query = query & "Tipos_Comprobantes_Ventas AS tcv, "
        query = query & "Comprobantes_Ventas AS cv "
        query = query & "WHERE picv.fk_id_producto = p.id_producto "
        query = query & "AND picv.fk_id_item_comprobante_venta = icv.id_item_comprobante_venta "
        query = query & "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query = query & "AND cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query = query & "AND cv.estado_comprobante_venta = 'activo' "
        If Not esCtaCte = "" Then
            query = query & "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        If Not idDeposito = 0 Then
            query = query & "AND cv.fk_id_producto_deposito = " & idDeposito & " "
        End If

        query = query & "AND (cv.fec_comprobante_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        query = query & ") ,0) "
        query = query & " AS ""Cantidad Vendida"", "


        'Stock Minimo
        query = query & "0.0 AS ""Stock Mínimo"", "

        'Stock Ideal
        query = query & "0.0 AS ""Stock Ideal"", "

        'Obtener el Stock actual
        query = query & "0.0 AS ""Stock"", "

        'pedido
        query = query & "0.0 AS ""Pedido"", "

        'Obtener precio de Costo Comparativa
        query = query & "p.costo_comparativa AS ""Costo"", "

        'Obtener Total
        query = query & "0.0 AS ""Total"", "

        'PROVEEDOR
        query = query & "(SELECT pro.raz_soc_proveedor "
        query = query & "FROM proveedores AS pro "
        ' Scalar subquery on the product's own supplier; it yields NULL when the product has no
        ' supplier or it is missing from proveedores, and the row is still returned.
        query = query & "WHERE p.fk_id_proveedor = pro.id_proveedor) AS ""Proveedor"", "

        'CodProveedor
        query = query & "p.fk_id_proveedor AS ""IDProveedor"", "

        'Rubro
        query = query & "pr.des_producto_rubro AS ""Rubro"", "
        'Marca
        query = query & "pm.des_producto_marca AS ""Marca"" "

        'TABLAS
        query = query & "FROM Productos AS p, "
        ' Without Productos_Tipos in the join, products are not dropped for a missing tipo, but a
        ' missing rubro or marca still removes them.
        query = query & "Productos_Rubros AS pr, "
        query = query & "productos_marcas AS pm "

        'CONDICIONES
        query = query & "WHERE p.fk_id_producto_rubro = pr.id_producto_rubro "
        query = query & "AND p.fk_id_producto_marca = pm.id_producto_marca "

        ' Unlike the first method, the supplier filter always compares the product's own
        ' fk_id_proveedor.
        If Not idProveedor = 0 Then
            query = query & "AND p.fk_id_proveedor = " & idProveedor & " "
        End If

        If Not idRubro = 0 Then
            query = query & "AND p.fk_id_producto_rubro = " & idRubro & " "
        End If

        If Not idMarca = 0 Then
            query = query & "AND p.fk_id_producto_marca = " & idMarca & " "
        End If

        ' Same discontinued rule as the first method: only the two listed texts add a condition.
        If Not discontinuadoOtro = "" Then
            Select Case discontinuadoOtro
                Case "No Mostrar Discontinuados"
                    query = query & "AND p.discontinuado = False "
                Case "Mostrar Solo Discontinuados"
                    query = query & "AND p.discontinuado = True "
                Case "Mostrar Todos"

                Case ""

            End Select
        End If

        If Not Filtro = "" Then
            ' Quotes are doubled and % added as in the first method; the tipo description is not
            ' searched here because that table is not joined.
            Filtro = "%" & Replace(Filtro, "'", "''") & "%"
            query = query & "AND ((p.des_producto ILIKE '" & Filtro & "') "
            query = query & "or (text(p.costo_producto) ILIKE '" & Filtro & "') "
            query = query & "or (p.cod_producto ILIKE '" & Filtro & "') "
            query = query & "or (p.obs_producto ILIKE '" & Filtro & "') "
            query = query & "or (p.pre_producto ILIKE '" & Filtro & "') "
            query = query & "or (pm.des_producto_marca ILIKE '" & Filtro & "') "
            query = query & "or (pr.des_producto_rubro ILIKE '" & Filtro & "')) "
        End If
        query = query & "ORDER BY p.des_producto "
        ' consultas_DataSet runs the finished query; results are ordered by product description.
        Dataset = conPostgreSQL.consultas_DataSet(query)
        Finally
            conPostgreSQL.closeConection()
        End Try
        Return Dataset
    End Function
End Class
