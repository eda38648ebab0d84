' Reads production-order item data from PostgreSQL. Each method opens a new connection, builds SQL
' in the shared query field, runs it through either a single-row read (consultas, then getCampo)
' or a DataSet read (consultas_DataSet), and closes the connection. Sums, quantities and totals
' scale the item quantity by the parent order's quantity. Optional filters are appended as extra
' AND clauses only when their argument is non-empty or non-zero. Free text has single quotes
' doubled before it is placed inside SQL literals.
Imports ClasesConexionGestionIntegral

Public Class clsOrdenes_Produccion_Item
    ''' <summary>
    ''' Holds the SQL text for the current call. Every method overwrites it from scratch before
    ''' running a query.
    ''' </summary>
    Private query As String
    Private util As New clsUtilidades

    ''' <summary>
    ''' Returns the highest item id as text. A table with no rows yields a NULL MAX, whatever
    ''' getCampo makes of that.
    ''' </summary>
    Public Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT MAX(id_orden_produccion_item) AS ""idOPI"" FROM Ordenes_Produccion_Items"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        ' The value is read from the result held by conPostgreSQL after the connection has been
        ' closed.
        Return conPostgreSQL.getCampo("idOPI")
    End Function

    ''' <summary>
    ''' Counts the items belonging to one production order. An order with no items gives 0, both
    ''' through COUNT and through the empty-result branch.
    ''' </summary>
    Public Function getCantidadItemsOP(ByVal idOP As Long) As Integer
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT COUNT(opi.id_orden_produccion_item) AS ""Cantidad"" FROM Ordenes_Produccion_Items AS opi "
        query += "WHERE opi.fk_id_orden_produccion = " & idOP & " "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio() Then
            getCantidadItemsOP = 0
        Else
            getCantidadItemsOP = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Cantidad"))
        End If
        ' Unlike the filtered methods below, there is no Try/Finally here, so an exception from
        ' the query skips this close.
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Lists the items of a single order for display. This overload is picked when a Long id is
    ''' passed, as opposed to the String first argument of the filtered overload further down.
    ''' </summary>
    Public Function getOrdenes_Produccion_Items_DataSet(ByVal idOrdenProduccion As Long) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT opi.id_orden_produccion_item AS ""ID"", "
        query += "opi.item_orden_produccion_item AS ""Item"", "
        ' Cantidad is the raw per-item quantity, not multiplied by the order quantity, while "$
        ' Total" below is multiplied.
        query += "opi.can_orden_produccion_item AS ""Cantidad"", "
        query += "opi.porc_iva_orden_produccion_item AS ""% IVA"", "
        query += "opi.imp_neto_orden_produccion_item AS ""$ Unit."", "
        ' Example: item quantity 2 on an order of quantity 5 at a unit net of 10 gives (2 * 5) *
        ' 10 = 100.
        query += "(opi.can_orden_produccion_item * op.can_orden_produccion) * opi.imp_neto_orden_produccion_item AS ""$ Total"", "

        query += "opi.obs_orden_produccion_item AS ""Obs."", "
        query += "opi.fk_id_orden_produccion AS ""IDOrdenProduccion"", "
        query += "pum.des_producto_unidad_de_medida AS ""Unidad Medida"", "
        query += "opi.fk_id_producto AS ""IDProducto"", "
        query += "opi.fk_id_producto_deposito AS ""IDProductoDeposito"", "
        query += "p.cod_producto  AS ""Código"", "
        query += "p.des_producto  AS ""Detalle"" "
        query += "FROM Ordenes_Produccion_Items AS opi, "
        query += "Productos AS p, "
        query += "productos_unidades_de_medidas pum, "
        query += "Ordenes_Produccion AS op "
        ' These are implicit inner joins. An item is left out if its product, its product's unit
        ' of measure or its order has no matching row.
        query += "WHERE opi.fk_id_orden_produccion = op.id_orden_produccion "
        query += "AND opi.fk_id_producto = p.id_producto "
        query += "AND p.fk_id_producto_unidad_de_medida = pum.id_producto_unidad_de_medida "
        query += "AND opi.fk_id_orden_produccion = " & idOrdenProduccion & " "
        query += "ORDER BY opi.item_orden_produccion_item ASC "
        getOrdenes_Produccion_Items_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Sums the consumption of one product across orders dated up to fechaHasta. esCtaCte filters
    ''' by the order flag only when non-empty. idDeposito = 0 means any deposit. An empty fechaHasta
    ''' means no date limit.
    ''' </summary>
    Public Function traerMateriaPrima_en_OP_HastaFecha(ByVal esCtaCte As String, ByVal idProducto As Long, ByVal idDeposito As Long, Optional ByVal fechaHasta As String = "") As Double
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        ' SUM over zero rows is NULL. obtenerNumeroNoNulo is applied to the result before it is
        ' returned.
        query += "SUM(opi.can_orden_produccion_item * op.can_orden_produccion) "
        query += "AS Cantidad "
        query += "FROM Ordenes_Produccion_Items AS opi, "
        query += "Ordenes_Produccion AS op "
        query += "WHERE opi.fk_id_orden_produccion = op.id_orden_produccion "
        query += "AND opi.fk_id_producto = " & idProducto & " "

        If esCtaCte <> "" Then
            ' CBool turns text like "True" or "False" into a Boolean, which concatenates as
            ' True/False, a literal PostgreSQL accepts. Text it cannot convert throws, and Finally
            ' still closes the connection.
            query += "AND op.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        'solo toma las que estan TERMINADA o EN PROCESO
        query += "AND (op.estado_orden_produccion = 'TERMINADA' OR op.estado_orden_produccion = 'EN PROCESO')   "

        If idDeposito <> 0 Then
            query += "AND opi.fk_id_producto_deposito = " & idDeposito & " "
        End If

        If fechaHasta <> "" Then
            ' The date is cut to midnight, so "<=" only takes orders stamped at or before the very
            ' start of that day. The DesdeFecha method uses ">" on the same midnight value, so the
            ' two split the timeline without overlap.
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"
            query += "AND (op.fec_orden_produccion <= '" & fechaHasta & "') "
        End If

        conPostgreSQL.consultas(query)
        If Not conPostgreSQL.estaVacio Then
            traerMateriaPrima_en_OP_HastaFecha = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Cantidad"))
        Else
            traerMateriaPrima_en_OP_HastaFecha = 0
        End If

        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function

    ''' <summary>
    ''' Lists, per order and ordered by production date, the same consumption that
    ''' traerMateriaPrima_en_OP_HastaFecha sums, but for orders after fechaDesde. Filters follow the
    ''' same rules as that method.
    ''' </summary>
    Public Function getMateriaPrima_en_OP_idProducto_DesdeFecha_DataSet(ByVal esCtaCte As String, ByVal idProducto As Long, ByVal idDeposito As Long, ByVal fechaDesde As String) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        query += "op.id_orden_produccion AS ""ID"", "
        query += "op.fec_carga_orden_produccion AS ""Carga"", "
        query += "op.fec_orden_produccion AS ""Producción"", "
        ' Left-pads the order number with zeros to six characters. For example, 42 becomes 000042.
        query += "repeat('0', 6 - length(text(op.nro_orden_produccion))) || op.nro_orden_produccion AS ""Número"", "
        query += "(opi.can_orden_produccion_item * op.can_orden_produccion) AS ""Cantidad"", "
        query += "opi.obs_orden_produccion_item AS ""Obs."", "
        query += "opi.fk_id_orden_produccion AS ""IDOrdenProduccion"", "
        query += "pum.des_producto_unidad_de_medida AS ""Unidad Medida"" "
        query += "FROM Ordenes_Produccion_Items AS opi, "
        query += "Productos AS p, "
        query += "productos_unidades_de_medidas pum, "
        query += "Ordenes_Produccion AS op "
        query += "WHERE opi.fk_id_orden_produccion = op.id_orden_produccion "
        query += "AND opi.fk_id_producto = p.id_producto "
        query += "AND p.fk_id_producto_unidad_de_medida = pum.id_producto_unidad_de_medida "
        query += "AND opi.fk_id_producto = " & idProducto & " "

        'solo toma las que estan TERMINADA o EN PROCESO
        query += "AND (op.estado_orden_produccion = 'TERMINADA' OR op.estado_orden_produccion = 'EN PROCESO')   "

        If esCtaCte <> "" Then
            query += "AND op.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        If idDeposito <> 0 Then
            query += "AND opi.fk_id_producto_deposito = " & idDeposito & " "
        End If

        If fechaDesde <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            query += "AND (op.fec_orden_produccion > '" & fechaDesde & "') "
        End If

        'ordenamos
        query += "ORDER BY op.fec_orden_produccion "

        getMateriaPrima_en_OP_idProducto_DesdeFecha_DataSet = conPostgreSQL.consultas_DataSet(query)
        Finally
            conPostgreSQL.closeConection()
        End Try

    End Function

    ''' <summary>
    ''' Filtered listing of items across all orders, joined with the operator who owns each order.
    ''' Every optional filter is skipped when its argument is empty.
    ''' </summary>
    Public Function getOrdenes_Produccion_Items_DataSet(ByVal esCtaCte As String, Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal strTiposFechas As String = "", Optional ByVal FiltroNroOrden As String = "", Optional ByVal FiltroProducto As String = "", Optional ByVal strFiltro As String = "", Optional ByVal strEstado As String = "") As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        query += "op.id_orden_produccion AS ""ID"", "
        query += "op.fec_carga_orden_produccion AS ""Carga"", "
        query += "op.fec_orden_produccion AS ""Producción"", "
        query += "opi.item_orden_produccion_item AS ""Item"", "
        query += "p.cod_producto  AS ""Código"", "
        query += "p.des_producto  AS ""Detalle"", "
        query += "(opi.can_orden_produccion_item  * op.can_orden_produccion) AS ""Cantidad"", "
        query += "opi.can_orden_produccion_item AS ""Cantidad Item"", "
        query += "opi.porc_iva_orden_produccion_item AS ""% IVA"", "
        query += "opi.imp_neto_orden_produccion_item AS ""$ Unit."", "
        query += "(opi.can_orden_produccion_item * op.can_orden_produccion) * opi.imp_neto_orden_produccion_item AS ""$ Total"", "

        query += "opi.obs_orden_produccion_item AS ""Obs."", "
        query += "pum.des_producto_unidad_de_medida AS ""Unidad Medida"", "
        query += "opi.fk_id_producto AS ""IDProducto"", "
        query += "opi.fk_id_producto_deposito AS ""IDProductoDeposito"", "
        query += "repeat('0', 6 - length(text(op.nro_orden_produccion))) || op.nro_orden_produccion AS ""Número"", "
        query += "op.can_producto_formula AS ""Cantidad Formula"", "
        query += "op.estado_orden_produccion AS ""Estado"", "
        query += "op.fec_cambio_estado_orden_produccion AS ""Cambio Estado"", "
        query += "op.obs_orden_produccion AS ""Observaciones"", "
        query += "o.des_operario  AS ""Usuario"" "
        query += "FROM Ordenes_Produccion AS op, "
        query += "Ordenes_Produccion_Items AS opi, "
        query += "productos_unidades_de_medidas pum, "
        query += "Operarios AS o, "
        query += "Productos AS p "
        query += "WHERE opi.fk_id_orden_produccion = op.id_orden_produccion "
        query += "AND opi.fk_id_producto = p.id_producto "
        query += "AND p.fk_id_producto_unidad_de_medida = pum.id_producto_unidad_de_medida "
        ' Orders without a matching operator row drop out of this listing entirely.
        query += "AND op.fk_id_operario = o.id_operario "

        If esCtaCte <> "" Then
            query += "AND op.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        'estado
        If strEstado <> "" Then
            query += "AND (op.estado_orden_produccion = '" & Replace(strEstado, "'", "''") & "') "
        End If

        'nro orden
        If FiltroNroOrden <> "" Then
            ' A non-numeric order-number filter is silently ignored rather than rejected, so the
            ' query runs unfiltered on that field.
            If util.esNumero(FiltroNroOrden) Then
                query += "AND (op.nro_orden_produccion = " & FiltroNroOrden & ") "
            End If
        End If

        'producto buscado
        If FiltroProducto <> "" Then
            ' Wrapping in % makes ILIKE a case-insensitive substring match on both code and
            ' description.
            FiltroProducto = "%" & Replace(FiltroProducto, "'", "''") & "%"
            query += "AND ((p.cod_producto ILIKE '" & FiltroProducto & "') "
            query += "OR (p.des_producto ILIKE '" & FiltroProducto & "')) "
        End If
        'filtro otro
        If strFiltro <> "" Then
            ' This free-text filter also searches the order observations and the operator name. It
            ' is ANDed with FiltroProducto when both are given.
            strFiltro = "%" & Replace(strFiltro, "'", "''") & "%"
            query += "AND ((p.cod_producto ILIKE '" & strFiltro & "') "
            query += "OR (p.des_producto ILIKE '" & strFiltro & "') "
            query += "OR (op.obs_orden_produccion ILIKE '" & strFiltro & "') "
            query += "OR (o.des_operario ILIKE '" & strFiltro & "')) "
        End If

        ' Dates filter only when both ends are given. Desde is widened to 00:00:00 and Hasta to
        ' 23:59:59, so BETWEEN covers the whole last day.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"

            ' Any value other than these three labels adds no date condition, even with both dates
            ' set.
            Select Case strTiposFechas
                Case "CARGA"
                    query += "AND (op.fec_carga_orden_produccion BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
                Case "PRODUCCION"
                    query += "AND (op.fec_orden_produccion BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
                Case "CAMBIO ESTADO"
                    query += "AND (op.fec_cambio_estado_orden_produccion BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
            End Select

        End If

        'ordenamos
        query += "ORDER BY op.fec_orden_produccion "

        getOrdenes_Produccion_Items_DataSet = conPostgreSQL.consultas_DataSet(query)
        Finally
            conPostgreSQL.closeConection()
        End Try

    End Function

End Class
