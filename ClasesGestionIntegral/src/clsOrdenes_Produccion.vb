' Builds and runs SQL over production orders. It provides a filtered listing for display, a summed
' quantity of finished orders up to a date, and a list of finished orders after a date, plus the
' highest order id. Each method opens a new conPostgreSQL connection and builds the SQL text in
' the shared query field by appending conditions to a base statement. The three filtered methods
' close the connection in a Finally block. An empty string argument (or a deposit id of 0) means
' that filter is skipped. The cutoff rules of the sum and the after-date list are built so the two
' split finished orders at the same instant.
Imports ClasesConexionGestionIntegral

Public Class clsOrdenes_Produccion

    Dim query As String
    ''' <summary>
    ''' Used for the numeric check on the order number filter and for turning a NULL sum into a
    ''' number.
    ''' </summary>
    Dim util As New clsUtilidades

    Sub New()

    End Sub

#Region "Contador"

    Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT MAX(id_orden_produccion) AS ""idOP"" FROM Ordenes_Produccion"
        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()
        MaximoValor = conPostgreSQL.getCampo("idOP")
    End Function

#End Region

#Region "Select"

    ''' <summary>
    ''' All filters are optional and combine with AND. The result columns carry display headers such
    ''' as "Número" and "Cantidad".
    ''' </summary>
    Function getOrdenes_Produccion_DataSet(ByVal esCtaCte As String, Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal strTiposFechas As String = "", Optional ByVal FiltroNroOrden As String = "", Optional ByVal FiltroProducto As String = "", Optional ByVal strFiltro As String = "", Optional ByVal strEstado As String = "") As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        query = query + "op.id_orden_produccion AS ""ID"", "
        query = query + "op.fec_carga_orden_produccion AS ""Carga"", "
        query = query + "op.fec_orden_produccion AS ""Producción"", "
        ' This left-pads the order number with zeros to six characters, for example 42 gives
        ' repeat('0', 4) || 42 = "000042". For numbers longer than six digits, repeat receives a
        ' negative count, which PostgreSQL treats as an empty string, so the number is shown
        ' unchanged.
        query = query + "repeat('0', 6 - length(text(op.nro_orden_produccion))) || op.nro_orden_produccion AS ""Número"", "
        query = query + "p.cod_producto AS ""Código"", "
        query = query + "p.des_producto AS ""Detalle"", "
        query = query + "op.can_orden_produccion AS ""Cantidad"", "
        query = query + "op.can_producto_formula AS ""Cantidad Formula"", "
        ' This correlated subquery counts the items of each order, so an order with no items shows
        ' 0 rather than being dropped.
        query = query + "(SELECT COUNT(opi.id_orden_produccion_item) FROM Ordenes_Produccion_Items AS opi WHERE opi.fk_id_orden_produccion = op.id_orden_produccion) "
        query = query + "AS ""Items"", "
        query = query + "op.estado_orden_produccion AS ""Estado"", "
        query = query + "op.fec_cambio_estado_orden_produccion AS ""Cambio Estado"", "
        query = query + "op.obs_orden_produccion AS ""Observaciones"", "
        query = query + "op.fk_id_producto AS ""IDProducto"", "
        query = query + "o.des_operario  AS ""Usuario"" "
        query = query + "FROM Ordenes_Produccion AS op, "
        query = query + "Operarios AS o, "
        query = query + "Productos AS p "
        query = query + "WHERE op.fk_id_producto = p.id_producto "
        query = query + "AND op.fk_id_operario = o.id_operario "

        If esCtaCte <> "" Then
            ' CBool accepts text such as "True", "False" or a number, and the result concatenates
            ' as True/False, which PostgreSQL reads as a boolean. Other text throws
            ' InvalidCastException; the Finally block still closes the connection.
            query = query + "AND op.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        If strEstado <> "" Then
            ' Doubling single quotes keeps the state text inside its SQL string literal.
            query = query + "AND (op.estado_orden_produccion = '" & strEstado.Replace("'", "''") & "') "
        End If

        If FiltroNroOrden <> "" Then
            ' A non-numeric order number is ignored rather than rejected, so the listing comes
            ' back without that filter.
            If util.esNumero(FiltroNroOrden) = True Then
                query = query + "AND (op.nro_orden_produccion = " & FiltroNroOrden & ") "
            End If
        End If

        ' The product filter and the general filter can both apply and are joined by AND. ILIKE
        ' matches case-insensitively, and any % or _ typed by the user also acts as a wildcard.
        If FiltroProducto <> "" Then
            FiltroProducto = "%" & FiltroProducto.Replace("'", "''") & "%"
            query = query + "AND ((p.cod_producto ILIKE '" & FiltroProducto & "') "
            query = query + "OR (p.des_producto ILIKE '" & FiltroProducto & "')) "
        End If

        If strFiltro <> "" Then
            strFiltro = "%" & strFiltro.Replace("'", "''") & "%"
            query = query + "AND ((p.cod_producto ILIKE '" & strFiltro & "') "
            query = query + "OR (p.des_producto ILIKE '" & strFiltro & "') "
            query = query + "OR (op.obs_orden_produccion ILIKE '" & strFiltro & "') "
            query = query + "OR (o.des_operario ILIKE '" & strFiltro & "')) "
        End If

        ' Both dates must be given; if either is empty, no date condition is added. The bounds
        ' cover whole days, so a range from day D to day E runs from D 00:00:00 to E 23:59:59.
        ' CDate parses with the current culture.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"

            ' Any other value of strTiposFechas, including an empty one, adds no date condition
            ' even when both dates are set.
            Select Case strTiposFechas
                Case "CARGA"
                    query = query + "AND (op.fec_carga_orden_produccion BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
                Case "PRODUCCION"
                    query = query + "AND (op.fec_orden_produccion BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
                Case "CAMBIO ESTADO"
                    query = query + "AND (op.fec_cambio_estado_orden_produccion BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
            End Select

        End If

        ' Orders sharing the same production date have no fixed order among themselves.
        query = query + "ORDER BY op.fec_orden_produccion "

        getOrdenes_Produccion_DataSet = conPostgreSQL.consultas_DataSet(query)
        Finally
            conPostgreSQL.closeConection()
        End Try

    End Function

    ''' <summary>
    ''' Returns the produced quantity of one product across TERMINADA orders. Each order counts as
    ''' its quantity times its formula quantity, so an order of 10 with a formula of 2.5 adds 25.
    ''' </summary>
    Function traerProductos_en_OP_HastaFecha(ByVal esCtaCte As String, ByVal idProducto As Long, ByVal idDeposito As Long, Optional ByVal fechaHasta As String = "") As Double

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        query = query + "SUM(op.can_orden_produccion * op.can_producto_formula) "
        query = query + "AS Cantidad "
        query = query + "FROM Ordenes_Produccion AS op "
        query = query + "WHERE op.fk_id_producto = " & idProducto & " "
        query = query + "AND (op.estado_orden_produccion = 'TERMINADA') "

        If esCtaCte <> "" Then
            query = query + "AND op.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        If idDeposito <> 0 Then
            query = query + "AND op.fk_id_producto_deposito = " & idDeposito & " "
        End If

        If fechaHasta <> "" Then
            ' The cutoff is the start of the fechaHasta day with <=. The method below uses > on
            ' the same instant, so for one date the two results never overlap and together cover
            ' every finished order of the product and deposit.
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"
            query = query + "AND (op.fec_orden_produccion <= '" & fechaHasta & "') "
        End If

        conPostgreSQL.consultas(query)

        ' SUM over no matching rows still returns one row holding NULL. That NULL goes through
        ' obtenerNumeroNoNulo; the else branch covers a result with no rows at all.
        If Not conPostgreSQL.estaVacio Then
            traerProductos_en_OP_HastaFecha = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Cantidad"))
        Else
            traerProductos_en_OP_HastaFecha = 0
        End If

        Finally
            conPostgreSQL.closeConection()
        End Try

    End Function

    ''' <summary>
    ''' Lists the finished orders that the sum above leaves out, each with its quantity (order
    ''' quantity times formula quantity) and the product's unit of measure. The join to
    ''' productos_unidades_de_medidas drops products whose unit id has no match.
    ''' </summary>
    Function getProducto_en_OP_idProducto_DesdeFecha_DataSet(ByVal esCtaCte As String, ByVal idProducto As Long, ByVal idDeposito As Long, ByVal fechaDesde As String) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        query = query + "op.id_orden_produccion AS ""ID"", "
        query = query + "op.fec_carga_orden_produccion AS ""Carga"", "
        query = query + "op.fec_orden_produccion AS ""Producción"", "
        query = query + "repeat('0', 6 - length(text(op.nro_orden_produccion))) || op.nro_orden_produccion AS ""Número"", "
        query = query + "op.can_orden_produccion * op.can_producto_formula AS ""Cantidad"", "
        query = query + "op.obs_orden_produccion AS ""Obs."", "
        query = query + "pum.des_producto_unidad_de_medida AS ""Unidad Medida"" "
        query = query + "FROM Ordenes_Produccion AS op, "
        query = query + "Productos AS p, "
        query = query + "productos_unidades_de_medidas pum "
        query = query + "WHERE op.fk_id_producto = p.id_producto "
        query = query + "AND p.fk_id_producto_unidad_de_medida = pum.id_producto_unidad_de_medida "
        query = query + "AND op.fk_id_producto = " & idProducto & " "
        query = query + "AND op.estado_orden_produccion = 'TERMINADA'   "

        If esCtaCte <> "" Then
            query = query + "AND op.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        If idDeposito <> 0 Then
            query = query + "AND op.fk_id_producto_deposito = " & idDeposito & " "
        End If

        ' With an empty fechaDesde, every finished order of the product is listed.
        If fechaDesde <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            query = query + "AND (op.fec_orden_produccion > '" & fechaDesde & "') "
        End If

        query = query + "ORDER BY op.fec_orden_produccion "

        getProducto_en_OP_idProducto_DesdeFecha_DataSet = conPostgreSQL.consultas_DataSet(query)
        Finally
            conPostgreSQL.closeConection()
        End Try

    End Function

#End Region

End Class
