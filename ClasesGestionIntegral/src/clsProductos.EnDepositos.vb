' Builds and runs PostgreSQL queries that list products with their rubro, marca and tipo
' descriptions, for product grids. One method also works out each product's stock balance in an
' origin deposit and a destination deposit by adding and subtracting every kind of stock movement.
' The other returns catalogue data with zeroed total columns. Each method opens a new connection
' in the class-level conPostgreSQL field and builds SQL text by concatenation in the class-level
' query field. It then passes that text to consultas_DataSet and closes the connection in Finally.
' Optional ids of 0 and empty strings add no condition; text filters double their single quotes,
' while numbers and booleans are pasted in as they are.
Imports ClasesConexionGestionIntegral

Partial Public Class clsProductos

#Region "Consultas"

    ''' <summary>
    ''' Returns one row per matching product: its descriptions, the destination deposit's minimum
    ''' and ideal stock, computed "Stock Origen" and "Stock Destino" balances, and an "A Transferir"
    ''' column that starts at 0.0. An empty esCtaCte adds no es_ctacte condition. Any other value
    ''' goes through CBool, so it must be text CBool accepts, such as "True" or "False", or the call
    ''' throws before any SQL runs. A deposit id of 0 drops the deposit condition from that side's
    ''' movement subqueries, so that balance then covers all deposits.
    ''' </summary>
    Public Function getProductosEnDepositoATransferir_DataSet(esCtaCte As String, Optional ByVal Filtro As String = "", Optional ByVal idProductoRubro As Long = 0, Optional ByVal discontinuado As String = "", Optional ByVal idProductoMarca As Long = 0, Optional ByVal idProductoTipo As Long = 0, Optional ByVal idDepositoOrigen As Long = 0, Optional ByVal idDepositoDestino As Long = 0, Optional ByVal discontinuadoOtro As String = "") As DataSet

        ' The connection is opened before the Try, so the Finally close only covers failures that
        ' happen after the open succeeds.
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "SELECT p.id_producto AS ""ID"", "
        query += "p.cod_producto AS ""Código"", "
        query += "p.des_producto AS ""Detalle"", "
        query += "pr.des_producto_rubro AS ""Rubro"", "
        query += "pm.des_producto_marca AS ""Marca"", "
        query += "pt.des_producto_tipo AS ""Tipo"", "

        ' Coalesce turns "no productos_stock_depositos row for this product and destination
        ' deposit" into 0. As a scalar subquery it must return at most one row. idDepositoDestino
        ' is embedded even when it is 0, and then it only matches rows stored with deposit 0.
        query += "Coalesce( "
        query += "(SELECT psd.stock_minimo_deposito FROM productos_stock_depositos AS psd "
        query += "WHERE psd.fk_id_producto = p.id_producto AND psd.fk_id_producto_deposito = " & idDepositoDestino & " ) "
        query += ",0) "
        query += "AS ""Stock Minimo"", "

        query += "Coalesce( "
        query += "(SELECT psd.stock_ideal_deposito FROM productos_stock_depositos AS psd "
        query += "WHERE psd.fk_id_producto = p.id_producto AND psd.fk_id_producto_deposito = " & idDepositoDestino & " ) "
        query += ",0) "
        query += "AS ""Stock Ideal"", "

        '*********************************************************************************************************************************************************************
        '                                                           DEPOSITO ORIGEN

        query += "("
        ' Stock Origen is adjustments minus sales comprobantes, plus purchase comprobantes, minus
        ' sales remitos and transit remitos, plus purchase remitos, minus transfers out, plus
        ' transfers in, minus production consumption, plus production output. Example: adjustments
        ' 10, sales 3, purchases 5, transfers out 2, transfers in 1 gives 10-3+5-2+1 = 11. Every
        ' term is wrapped in Coalesce because a SUM over no rows is NULL, and one NULL term would
        ' make the whole balance NULL.
        query += "Coalesce( "
        query += "(SELECT SUM(pas.can_producto_ajuste_stock) "
        query += "FROM productos_ajustes_stock pas "
        query += "WHERE pas.fk_id_producto = p.id_producto "
        ' CBool yields a Boolean, which & renders as True or False, text that PostgreSQL reads as
        ' a boolean literal.
        If esCtaCte <> "" Then
            query += "AND pas.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        If idDepositoOrigen <> 0 Then
            query += "AND pas.fk_id_producto_deposito = " & idDepositoOrigen & " "
        End If
        query += ") "
        query += ",0) "

        'COMPROBANTES VENTAS
        query += " - "
        query += "Coalesce( "
        ' A sales line is counted only when both its comprobante and its comprobante type have
        ' stock = True and the comprobante is 'activo'. The es_ctacte condition is checked on the
        ' type (tcv), not on the comprobante.
        query += "(SELECT SUM(icv.can_item_comprobante_venta) "
        query += "FROM Items_Comprobantes_Ventas AS icv, "
        query += "productos_x_items_comprobantes_ventas AS picv, "
        query += "comprobantes_ventas AS cv, "
        query += "tipos_comprobantes_ventas AS tcv "
        query += "WHERE icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query += "AND icv.id_item_comprobante_venta = picv.fk_id_item_comprobante_venta "
        query += "AND cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        If idDepositoOrigen <> 0 Then
            query += "AND cv.fk_id_producto_deposito = " & idDepositoOrigen & " "
        End If
        If esCtaCte <> "" Then
            query += "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        query += "AND picv.fk_id_producto = p.id_producto "
        query += "AND tcv.stock = True "
        query += "AND cv.stock = True "
        query += "AND cv.estado_comprobante_venta = 'activo') "
        query += ",0) "

        'COMPROBANTES COMPRAS
        query += " + "
        query += "Coalesce( "
        query += "(SELECT SUM(icc.can_item_comprobante_compra)  "
        query += "FROM Items_Comprobantes_Compras AS icc, "
        query += "productos_x_items_comprobantes_compras AS picc, "
        query += "comprobantes_compras AS cc, "
        query += "tipos_comprobantes_compras AS tcc "
        query += "WHERE icc.fk_id_comprobante_compra = cc.id_comprobante_compra  "
        query += "AND icc.id_item_comprobante_compra = picc.fk_id_item_comprobante_compra "
        If idDepositoOrigen <> 0 Then
            query += "AND cc.fk_id_producto_deposito = " & idDepositoOrigen & " "
        End If
        If esCtaCte <> "" Then
            query += "AND tcc.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        query += "AND cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
        query += "AND picc.fk_id_producto = p.id_producto "
        query += "AND cc.estado_comprobante_compra = 'activo'  "
        query += "AND cc.stock = True "
        query += "AND tcc.stock = True) "
        query += ",0) "

        'REMITOS VENTAS
        query += " - "
        query += "Coalesce( "
        ' Sales remitos carry no es_ctacte condition. They count when descuenta_stock is True and
        ' the state is anything other than the exact text 'ANULADO', unlike comprobantes, which
        ' require equality with 'activo'.
        query += "(SELECT SUM(icv.can_item_remito_venta) "
        query += "FROM Items_remitos_Ventas AS icv, "
        query += "productos_x_items_remitos_ventas AS picv, "
        query += "remitos_ventas AS cv "
        query += "WHERE icv.fk_id_remito_venta = cv.id_remito_venta "
        query += "AND icv.id_item_remito_venta = picv.fk_id_item_remito_venta "
        If idDepositoOrigen <> 0 Then
            query += "AND cv.fk_id_producto_deposito = " & idDepositoOrigen & " "
        End If
        query += "AND picv.fk_id_producto = p.id_producto "
        query += "AND cv.descuenta_stock = True "
        query += "AND cv.estado_remito_venta <> 'ANULADO') "
        query += ",0) "


        'REMITOS TRANSITO
        query += " - "
        query += "Coalesce( "
        ' Transit remitos are subtracted whenever rt.stock is True. Their deposit condition is
        ' appended after the fixed conditions, and es_ctacte is not filtered.
        query += "(SELECT SUM(irt.can_item_remito_transito) "
        query += "FROM Items_Remitos_Transito AS irt, "
        query += "productos_x_items_remitos_transito AS pirt, "
        query += "remitos_transito AS rt "
        query += "WHERE irt.fk_id_remito_transito = rt.id_remito_transito "
        query += "AND irt.id_item_remito_transito = pirt.fk_id_item_remito_transito "
        query += "AND pirt.fk_id_producto =  p.id_producto "
        query += "And rt.stock = True "
        If idDepositoOrigen <> 0 Then
            query += "And rt.fk_id_producto_deposito = " & idDepositoOrigen & " "
        End If
        query += ") "
        query += ",0) "

        '                                                                           REMITOS COMPRAS
        query += " + "
        query += "Coalesce( "
        ' Purchase remitos add stock only when suma_stock is True and the state is 'activo', with
        ' no es_ctacte condition.
        query += "(SELECT SUM(icc.can_item_remito_compra)  "
        query += "FROM Items_remitos_Compras AS icc, "
        query += "productos_x_items_remitos_compras AS picc, "
        query += "remitos_compras AS cc "
        query += "WHERE icc.fk_id_remito_compra = cc.id_remito_compra  "
        query += "AND icc.id_item_remito_compra = picc.fk_id_item_remito_compra "
        If idDepositoOrigen <> 0 Then
            query += "AND cc.fk_id_producto_deposito = " & idDepositoOrigen & " "
        End If
        query += "AND picc.fk_id_producto = p.id_producto "
        query += "AND cc.estado_remito_compra = 'activo'  "
        query += "AND cc.suma_stock = True) "
        query += ",0) "

        'transferencias stock
        query += " - "
        query += "Coalesce( "
        ' Transfers whose origin is this deposit leave it, so they are subtracted. The next
        ' subquery adds those whose destination is this deposit.
        query += "(SELECT SUM(pts.can_producto_transferencia_stock)  "
        query += "FROM productos_transferencias_stock AS pts "
        query += "WHERE pts.fk_id_producto = p.id_producto "
        If esCtaCte <> "" Then
            query += "AND pts.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        If idDepositoOrigen <> 0 Then
            query += "AND pts.fk_id_producto_deposito_origen = " & idDepositoOrigen & " "
        End If
        query += ") "
        query += ",0) "

        'transferencias stock
        query += " + "
        query += "Coalesce( "
        ' With idDepositoOrigen = 0, neither transfer subquery has a deposit condition, so both
        ' sum the same rows and cancel. For example, 7 transferred in total gives -7 + 7 = 0.
        query += "(SELECT SUM(pts.can_producto_transferencia_stock)  "
        query += "FROM productos_transferencias_stock AS pts "
        query += "WHERE pts.fk_id_producto = p.id_producto "
        If esCtaCte <> "" Then
            query += "AND pts.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        If idDepositoOrigen <> 0 Then
            query += "AND pts.fk_id_producto_deposito_destino = " & idDepositoOrigen & " "
        End If
        query += ") "
        query += ",0) "

        'Orden Produccion Origen
        query += " - "
        query += "Coalesce( "
        ' Components consumed by production are the per-unit item quantity times the order
        ' quantity. For example, 2 per unit on an order of 5 removes 10. Both 'TERMINADA' and 'EN
        ' PROCESO' orders count, and the deposit condition uses the item's own deposit column.
        query += "(SELECT SUM(opi.can_orden_produccion_item * op.can_orden_produccion) "
        query += "FROM Ordenes_Produccion_Items AS opi, "
        query += "Ordenes_Produccion AS op "
        query += "WHERE opi.fk_id_orden_produccion = op.id_orden_produccion "
        query += "AND opi.fk_id_producto = p.id_producto "
        query += "AND (op.estado_orden_produccion = 'TERMINADA' OR op.estado_orden_produccion = 'EN PROCESO')   "
        If esCtaCte <> "" Then
            query += "AND op.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        If idDepositoOrigen <> 0 Then
            query += "AND opi.fk_id_producto_deposito = " & idDepositoOrigen & " "
        End If
        query += ") "
        query += ",0) "

        'Orden Produccion Origen
        query += " + "
        query += "Coalesce( "
        ' Finished output is the order quantity times can_producto_formula, counted only for
        ' 'TERMINADA'. An order still 'EN PROCESO' therefore already removes its components but
        ' adds nothing yet. Here the deposit condition is on the order itself.
        query += "(SELECT SUM(op.can_orden_produccion * op.can_producto_formula) "
        query += "FROM Ordenes_Produccion AS op "
        query += "WHERE op.fk_id_producto = p.id_producto "
        query += "AND (op.estado_orden_produccion = 'TERMINADA')   "
        If esCtaCte <> "" Then
            query += "AND op.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        If idDepositoOrigen <> 0 Then
            query += "AND op.fk_id_producto_deposito = " & idDepositoOrigen & " "
        End If
        query += ") "
        query += ",0) "

        ' Closes the parenthesis opened before the adjustments term, so the whole signed sum is
        ' the single "Stock Origen" column.
        query += ") as ""Stock Origen"", "


        '*********************************************************************************************************************************************************************
        '                                                           DEPOSITO DESTINO

        query += "("
        ' Stock Destino repeats the same ten-term formula with idDepositoDestino in place of
        ' idDepositoOrigen. A change to one side's movement rules must be made on both sides, or
        ' the two columns will disagree for the same deposit.
        query += "Coalesce( "
        query += "(SELECT SUM(pas.can_producto_ajuste_stock) "
        query += "FROM productos_ajustes_stock pas "
        query += "WHERE pas.fk_id_producto = p.id_producto "
        If esCtaCte <> "" Then
            query += "AND pas.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        If idDepositoDestino <> 0 Then
            query += "AND pas.fk_id_producto_deposito = " & idDepositoDestino & " "
        End If
        query += ") "
        query += ",0) "

        'COMPROBANTES VENTAS
        query += " - "
        query += "Coalesce( "
        query += "(SELECT SUM(icv.can_item_comprobante_venta) "
        query += "FROM Items_Comprobantes_Ventas AS icv, "
        query += "productos_x_items_comprobantes_ventas AS picv, "
        query += "comprobantes_ventas AS cv, "
        query += "tipos_comprobantes_ventas AS tcv "
        query += "WHERE icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query += "AND icv.id_item_comprobante_venta = picv.fk_id_item_comprobante_venta "
        query += "AND cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        If idDepositoDestino <> 0 Then
            query += "AND cv.fk_id_producto_deposito = " & idDepositoDestino & " "
        End If
        If esCtaCte <> "" Then
            query += "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        query += "AND picv.fk_id_producto = p.id_producto "
        query += "AND cv.stock = True "
        query += "AND tcv.stock = True "
        query += "AND cv.estado_comprobante_venta = 'activo') "
        ' Same rules as the origin sales term; only the order of the stock conditions differs,
        ' which does not change the result.
        query += ",0) "

        'COMPROBANTES COMPRAS
        query += " + "
        query += "Coalesce( "
        query += "(SELECT SUM(icc.can_item_comprobante_compra)  "
        query += "FROM Items_Comprobantes_Compras AS icc, "
        query += "productos_x_items_comprobantes_compras AS picc, "
        query += "comprobantes_compras AS cc, "
        query += "tipos_comprobantes_compras AS tcc "
        query += "WHERE icc.fk_id_comprobante_compra = cc.id_comprobante_compra  "
        query += "AND icc.id_item_comprobante_compra = picc.fk_id_item_comprobante_compra "
        If idDepositoDestino <> 0 Then
            query += "AND cc.fk_id_producto_deposito = " & idDepositoDestino & " "
        End If
        If esCtaCte <> "" Then
            query += "AND tcc.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        query += "AND cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
        query += "AND picc.fk_id_producto = p.id_producto "
        query += "AND cc.estado_comprobante_compra = 'activo'  "
        query += "AND cc.stock = True "
        query += "AND tcc.stock = True) "
        query += ",0) "

        'REMITOS VENTAS
        query += " - "
        query += "Coalesce( "
        query += "(SELECT SUM(icv.can_item_remito_venta) "
        query += "FROM Items_remitos_Ventas AS icv, "
        query += "productos_x_items_remitos_ventas AS picv, "
        query += "remitos_ventas AS cv "
        query += "WHERE icv.fk_id_remito_venta = cv.id_remito_venta "
        query += "AND icv.id_item_remito_venta = picv.fk_id_item_remito_venta "
        If idDepositoDestino <> 0 Then
            query += "AND cv.fk_id_producto_deposito = " & idDepositoDestino & " "
        End If
        query += "AND picv.fk_id_producto = p.id_producto "
        query += "AND cv.descuenta_stock = True "
        query += "AND cv.estado_remito_venta <> 'ANULADO') "
        query += ",0) "


        'REMITOS TRANSITO
        query += " - "
        query += "Coalesce( "
        query += "(SELECT SUM(irt.can_item_remito_transito) "
        query += "FROM Items_Remitos_Transito AS irt, "
        query += "productos_x_items_remitos_transito AS pirt, "
        query += "remitos_transito AS rt "
        query += "WHERE irt.fk_id_remito_transito = rt.id_remito_transito "
        query += "AND irt.id_item_remito_transito = pirt.fk_id_item_remito_transito "
        query += "AND pirt.fk_id_producto =  p.id_producto "
        query += "And rt.stock = True "
        If idDepositoDestino <> 0 Then
            query += "And rt.fk_id_producto_deposito = " & idDepositoDestino & " "
        End If
        query += ") "
        query += ",0) "

        '                                                                           REMITOS COMPRAS
        query += " + "
        query += "Coalesce( "
        query += "(SELECT SUM(icc.can_item_remito_compra)  "
        query += "FROM Items_remitos_Compras AS icc, "
        query += "productos_x_items_remitos_compras AS picc, "
        query += "remitos_compras AS cc "
        query += "WHERE icc.fk_id_remito_compra = cc.id_remito_compra  "
        query += "AND icc.id_item_remito_compra = picc.fk_id_item_remito_compra "
        If idDepositoDestino <> 0 Then
            query += "AND cc.fk_id_producto_deposito = " & idDepositoDestino & " "
        End If
        query += "AND picc.fk_id_producto = p.id_producto "
        query += "AND cc.estado_remito_compra = 'activo'  "
        query += "AND cc.suma_stock = True) "
        query += ",0) "


        'transferencias stock
        query += " - "
        ' Transfers that leave the destination deposit are subtracted here, and the next subquery
        ' adds transfers that arrive there. With idDepositoDestino = 0 they cancel, as on the
        ' origin side.
        query += "Coalesce( "
        query += "(SELECT SUM(pts.can_producto_transferencia_stock)  "
        query += "FROM productos_transferencias_stock AS pts "
        query += "WHERE pts.fk_id_producto = p.id_producto "
        If esCtaCte <> "" Then
            query += "AND pts.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        If idDepositoDestino <> 0 Then
            query += "AND pts.fk_id_producto_deposito_origen = " & idDepositoDestino & " "
        End If
        query += ") "
        query += ",0) "

        'transferencias stock
        query += " + "
        query += "Coalesce( "
        query += "(SELECT SUM(pts.can_producto_transferencia_stock)  "
        query += "FROM productos_transferencias_stock AS pts "
        query += "WHERE pts.fk_id_producto = p.id_producto "
        If esCtaCte <> "" Then
            query += "AND pts.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        If idDepositoDestino <> 0 Then
            query += "AND pts.fk_id_producto_deposito_destino = " & idDepositoDestino & " "
        End If
        query += ") "
        query += ",0) "

        'Orden Produccion Destino
        query += " - "
        query += "Coalesce( "
        ' Destination consumption uses the item's deposit column, while the output term below uses
        ' the order's deposit. An order can therefore consume in one deposit and produce in
        ' another.
        query += "(SELECT SUM(opi.can_orden_produccion_item * op.can_orden_produccion) "
        query += "FROM Ordenes_Produccion_Items AS opi, "
        query += "Ordenes_Produccion AS op "
        query += "WHERE opi.fk_id_orden_produccion = op.id_orden_produccion "
        query += "AND opi.fk_id_producto = p.id_producto "
        query += "AND (op.estado_orden_produccion = 'TERMINADA' OR op.estado_orden_produccion = 'EN PROCESO')   "
        If esCtaCte <> "" Then
            query += "AND op.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        If idDepositoDestino <> 0 Then
            query += "AND opi.fk_id_producto_deposito = " & idDepositoDestino & " "
        End If
        query += ") "
        query += ",0) "

        'Orden Produccion Destino
        query += " + "
        query += "Coalesce( "
        query += "(SELECT SUM(op.can_orden_produccion * op.can_producto_formula) "
        query += "FROM Ordenes_Produccion AS op "
        query += "WHERE op.fk_id_producto = p.id_producto "
        query += "AND (op.estado_orden_produccion = 'TERMINADA')   "
        If esCtaCte <> "" Then
            query += "AND op.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        If idDepositoDestino <> 0 Then
            query += "AND op.fk_id_producto_deposito = " & idDepositoDestino & " "
        End If
        query += ") "
        query += ",0) "
        query += ") as ""Stock Destino"", "

        ' A numeric column that is 0.0 on every row; nothing in this method fills it.
        query += "0.0 as ""A Transferir"" "
        ' The comma joins act as inner joins, so a product whose rubro, marca or tipo id matches
        ' no row in those tables is left out of the result.
        query += "FROM Productos p, "
        query += "productos_marcas AS pm, "
        query += "productos_rubros AS pr, "
        query += "productos_tipos AS pt "
        query += "WHERE p.fk_id_producto_rubro = pr.id_producto_rubro "
        query += "AND p.fk_id_producto_marca = pm.id_producto_marca "
        query += "AND p.fk_id_producto_tipo = pt.id_producto_tipo "
        ' Catalogue filters are appended only for non-zero ids, and all of them are combined with
        ' AND.
        If idProductoTipo <> 0 Then
            query += "AND p.fk_id_producto_tipo = " & idProductoTipo & " "
        End If
        If idProductoMarca <> 0 Then
            query += "AND p.fk_id_producto_marca = " & idProductoMarca & " "
        End If
        If idProductoRubro <> 0 Then
            query += "AND p.fk_id_producto_rubro = " & idProductoRubro & " "
        End If
        ' discontinuado is sent as a quoted literal that PostgreSQL must cast to the boolean
        ' column, so it has to be boolean text such as true or false. It stacks with
        ' discontinuadoOtro: passing both adds two AND conditions.
        If discontinuado <> "" Then
            query += "AND p.discontinuado = '" & discontinuado.Replace("'", "''") & "' "
        End If
        If discontinuadoOtro <> "" Then
            Select Case discontinuadoOtro
                Case "No Mostrar Discontinuados"
                    query += "AND p.discontinuado = False "
                Case "Mostrar Solo Discontinuados"
                    query += "AND p.discontinuado = True "
                Case "Mostrar Todos"
                Case ""
                Case Else
            End Select
        End If
        If Filtro <> "" Then
            ' Wrapping the text in % makes ILIKE a case-insensitive contains match, and doubling
            ' quotes keeps the literal closed: a'b becomes %a''b%. Any % or _ typed by the user
            ' still acts as a wildcard.
            Filtro = "%" & Filtro.Replace("'", "''") & "%"
            query += "AND ((p.des_producto ILIKE '" & Filtro & "') "
            query += "or (p.cod_producto ILIKE '" & Filtro & "') "
            query += "or (p.obs_producto ILIKE '" & Filtro & "') "
            query += "or (p.pre_producto ILIKE '" & Filtro & "') "
            query += "or (pm.des_producto_marca ILIKE '" & Filtro & "') "
            query += "or (pr.des_producto_rubro ILIKE '" & Filtro & "')) "
        End If
        ' The grouping lists the product id, the selected text columns, and the minimum and ideal
        ' subqueries written exactly as in the select list, with the same idDepositoDestino.
        query += "GROUP BY "
        query += "p.id_producto, "
        query += "p.cod_producto, "
        query += "p.des_producto, "
        query += "(SELECT psd.stock_minimo_deposito FROM productos_stock_depositos AS psd "
        query += "WHERE psd.fk_id_producto = p.id_producto AND psd.fk_id_producto_deposito = " & idDepositoDestino & " ) "
        query += ", "
        query += "(SELECT psd.stock_ideal_deposito FROM productos_stock_depositos AS psd "
        query += "WHERE psd.fk_id_producto = p.id_producto AND psd.fk_id_producto_deposito = " & idDepositoDestino & " ) "
        query += ", "
        query += "pr.des_producto_rubro, "
        query += "pm.des_producto_marca, "
        query += "pt.des_producto_tipo "
        ' Rows come back ordered by product description.
        query += "ORDER BY p.des_producto "

        ' Whatever consultas_DataSet returns is passed straight back; the Finally closes the
        ' connection even when the query throws.
        getProductosEnDepositoATransferir_DataSet = conPostgreSQL.consultas_DataSet(query)
        Finally
            conPostgreSQL.closeConection()
        End Try

    End Function

    ''' <summary>
    ''' Returns catalogue rows with location, EAN, cost and units per package, plus two total
    ''' columns that start at 0.0. No stock movement is summed in this query. Filtering follows the
    ''' same rules as the transfer query, and the free-text search also covers cost and tipo.
    ''' </summary>
    Public Function getProductosEnDepositos_DataSet(Optional ByVal Filtro As String = "", Optional ByVal idProductoRubro As Long = 0, Optional ByVal discontinuado As String = "", Optional ByVal idProductoMarca As Long = 0, Optional ByVal idProductoTipo As Long = 0, Optional ByVal discontinuadoOtro As String = "", Optional ByVal strHastaFecha As String = "", Optional ByVal permitirAgrupamientoStock As String = "") As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try
        ' A non-empty date string is parsed with CDate under the current culture and rewritten as
        ' yyyy-MM-dd followed by 23:59:59, the last second of that day. Text CDate cannot parse
        ' throws here, after the connection is already open.
        If strHastaFecha <> "" Then
            strHastaFecha = Format(CDate(strHastaFecha), "yyyy-MM-dd") & " 23:59:59"
        End If

        query = "SELECT p.id_producto AS ""ID"", "
        query += "p.cod_producto AS ""Código"", "
        query += "p.des_producto AS ""Detalle"", "
        query += "p.ubi_producto AS ""Ubicación"", "
        query += "pr.des_producto_rubro AS ""Rubro"", "
        query += "pm.des_producto_marca AS ""Marca"", "
        query += "pt.des_producto_tipo AS ""Tipo"", "
        query += "p.ean_producto AS ""EAN"", "
        query += "p.costo_producto AS ""Costo"", "
        query += "p.cant_unidades_x_envase AS ""Unid. x Bulto"", "
        ' Both totals are numeric zero columns on every row; this method never computes them.
        query += "0.0 AS ""Total x Bulto"", "
        query += "0.0 AS ""Total x Unidades"" "          'STOCK PARA MOSTRAR EN GRILLA
        query += "FROM Productos p, "
        query += "productos_marcas AS pm, "
        query += "productos_tipos AS pt, "
        query += "productos_rubros AS pr "
        query += "WHERE p.fk_id_producto_rubro = pr.id_producto_rubro "
        query += "AND p.fk_id_producto_marca = pm.id_producto_marca "
        query += "AND p.fk_id_producto_tipo = pt.id_producto_tipo "
        ' permitirAgrupamientoStock is a String compared with True, so VB converts it to Boolean.
        ' "True" hides products with agrupar_stock set, "False" adds nothing, and other non-empty
        ' text throws InvalidCastException.
        If permitirAgrupamientoStock <> "" Then

            If permitirAgrupamientoStock = True Then
                query += "AND p.agrupar_stock = False "
            End If

        End If
        ' Marca, rubro and tipo filters apply only when their ids are non-zero.
        If idProductoMarca <> 0 Then
            query += "AND p.fk_id_producto_marca = " & idProductoMarca & " "
        End If
        If idProductoRubro <> 0 Then
            query += "AND p.fk_id_producto_rubro = " & idProductoRubro & " "
        End If
        If idProductoTipo <> 0 Then
            query += "AND p.fk_id_producto_tipo = " & idProductoTipo & " "
        End If
        ' As in the transfer query, discontinuado must be boolean text, and it combines with
        ' discontinuadoOtro by AND.
        If discontinuado <> "" Then
            query += "AND p.discontinuado = '" & discontinuado.Replace("'", "''") & "' "
        End If
        If discontinuadoOtro <> "" Then
            ' Only "No Mostrar Discontinuados" and "Mostrar Solo Discontinuados" restrict rows;
            ' every other value leaves discontinued products in.
            Select Case discontinuadoOtro
                Case "No Mostrar Discontinuados"
                    query += "AND p.discontinuado = False "
                Case "Mostrar Solo Discontinuados"
                    query += "AND p.discontinuado = True "
                Case "Mostrar Todos"
                Case ""
                Case Else

            End Select
        End If
        If Filtro <> "" Then
            Filtro = "%" & Filtro.Replace("'", "''") & "%"
            query += "AND ((p.des_producto ILIKE '" & Filtro & "') "
            ' text() turns the numeric cost into its text form so it can be matched too. For
            ' example, searching 12.5 becomes %12.5%, which matches a cost of 112.50.
            query += "or (text(p.costo_producto) ILIKE '" & Filtro & "') "
            query += "or (p.cod_producto ILIKE '" & Filtro & "') "
            query += "or (p.obs_producto ILIKE '" & Filtro & "') "
            query += "or (p.pre_producto ILIKE '" & Filtro & "') "
            query += "or (pt.des_producto_tipo ILIKE '" & Filtro & "') "
            query += "or (pm.des_producto_marca ILIKE '" & Filtro & "') "
            query += "or (pr.des_producto_rubro ILIKE '" & Filtro & "')) "
        End If
        ' This query has no GROUP BY; it returns one row for each product that survives the joins
        ' and filters.
        query += "ORDER BY p.des_producto "

        ' The DataSet from consultas_DataSet is returned unchanged, and the Finally releases the
        ' connection whether or not the query succeeds.
        getProductosEnDepositos_DataSet = conPostgreSQL.consultas_DataSet(query)
        Finally
            conPostgreSQL.closeConection()
        End Try

    End Function

#End Region

End Class
