''' <summary>
''' Reads transfer rows in bulk: the highest id, a quantity total up to a date, and two DataSet
''' listings shaped for grids. Each query method assigns a new conPostgreSQL, opens it, runs one
''' SELECT and closes it. siguiente, estaVacio, primero and CantidadRegistros then act on whatever
''' conPostgreSQL last ran, and the other classes shown also reassign it, so they must be called
''' right after the query they refer to. Optional arguments use "" or 0 to mean "no filter", and
''' each filter that is given appends one AND clause to a fixed WHERE.
''' </summary>
Public Class clsProductos_Transferencias_Stock

    Private query As String
    Private util As clsUtilidades

    Public Sub New()
        util = New clsUtilidades()
    End Sub

    ''' <summary>
    ''' MAX over an empty table yields NULL, and this value is returned straight from getCampo
    ''' without the util null handling the other readers use.
    ''' </summary>
    Public Function MaximoValor() As String

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT MAX(id_producto_transferencia_stock) AS idProductoTransferenciaStock FROM productos_transferencias_stock"

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        MaximoValor = conPostgreSQL.getCampo("idProductoTransferenciaStock")

    End Function
    ''' <summary>
    ''' Sums transferred quantity strictly before fechaHasta. Added to the rows from
    ''' getProductosTransferenciasStock_IDProducto_DesdeFecha_DataSet for the same date, it covers
    ''' every transfer of the product exactly once.
    ''' </summary>
    Public Function traerCantidadProductosTransferenciasStock_HastaFecha(ByVal esCtaCte As String, ByVal fechaHasta As String, ByVal idProducto As Long, Optional ByVal idDepositoOrigen As Long = 0, Optional ByVal idDepositoDestino As Long = 0) As Double

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT SUM(pts.can_producto_transferencia_stock) AS ""Cantidad"" "
        query += "FROM productos_transferencias_stock AS pts "

        ' Midnight plus the strict < below excludes the given day itself: a fechaHasta on any day
        ' counts transfers only up to the last second of the previous day.
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") + " 00:00:00"

        query += "WHERE (pts.fk_id_producto = " + CStr(idProducto) + ") "
        ' An empty esCtaCte leaves es_ctacte unfiltered, so both true and false rows are summed.
        If esCtaCte <> "" Then
            query += "AND pts.es_ctacte = " + CStr(CBool(esCtaCte)) + " "
        End If
        query += "AND (pts.fec_producto_transferencia_stock < '" + fechaHasta + "') "

        ' When both depot ids are nonzero, both clauses apply and a row must match the origin and
        ' the destination together.
        If idDepositoDestino <> 0 Then
            query += "AND pts.fk_id_producto_deposito_destino = " + CStr(idDepositoDestino) + " "
        End If

        If idDepositoOrigen <> 0 Then
            query += "AND pts.fk_id_producto_deposito_origen = " + CStr(idDepositoOrigen) + " "
        End If

        conPostgreSQL.consultas(query)

        ' SQL SUM over zero matching rows still returns one row whose value is NULL, which goes
        ' through util.obtenerNumeroNoNulo before CDbl.
        If Not conPostgreSQL.estaVacio Then
            traerCantidadProductosTransferenciasStock_HastaFecha = CDbl(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Cantidad")))
        Else
            traerCantidadProductosTransferenciasStock_HastaFecha = 0
        End If

        conPostgreSQL.closeConection()

    End Function
    ''' <summary>
    ''' Builds the main listing with display-ready column aliases; each optional argument left at ""
    ''' or 0 adds no clause.
    ''' </summary>
    Public Function getProductosTransferenciasStock_DataSet(ByVal esCtaCte As String, Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal FiltroIDDepositoDestino As Long = 0, Optional ByVal FiltroIDDepositoOrigen As Long = 0, Optional ByVal Filtro As String = "", Optional ByVal idProductoRubro As Long = 0, Optional ByVal idProductoMarca As Long = 0, Optional ByVal idProductoTipo As Long = 0) As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query += "pts.id_producto_transferencia_stock AS ""ID"", "
        query += "p.id_producto AS ""IDProducto"", "
        query += "pts.fec_producto_transferencia_stock AS ""Fecha"", "
        query += "pts.can_producto_transferencia_stock AS ""Cantidad"", "
        query += "p.cod_producto AS ""Código"", "
        query += "p.des_producto AS ""Detalle"", "
        query += "pts.costo_producto_transferencia_stock AS ""Costo Unitario Neto"", "
        ' Cost Total Neto is quantity times unit cost: 2 units at 100 give 200.
        query += "pts.can_producto_transferencia_stock * pts.costo_producto_transferencia_stock AS ""Costo Total Neto"", "
        query += "p.porc_iva_producto AS ""IVA"", "
        ' Total applies IVA as a percentage of unit cost: 2 units at 100 with IVA 21 give 2 * (100
        ' + 21) = 242.
        query += "pts.can_producto_transferencia_stock * (pts.costo_producto_transferencia_stock + (p.porc_iva_producto * pts.costo_producto_transferencia_stock / 100)) AS ""Total"", "
        query += "pr.des_producto_rubro AS ""Rubro"", "
        query += "pm.des_producto_marca AS ""Marca"", "
        query += "pt.des_producto_tipo AS ""Tipo"", "
        query += "(SELECT pd.des_producto_deposito FROM productos_depositos AS pd WHERE pts.fk_id_producto_deposito_destino = pd.id_producto_deposito) AS ""Dep. Destino"", "
        query += "(SELECT pd.des_producto_deposito FROM productos_depositos AS pd WHERE pts.fk_id_producto_deposito_origen = pd.id_producto_deposito) AS ""Dep. Origen"", "
        query += "o.des_operario AS ""Usuario"" "
        query += "FROM productos_transferencias_stock AS pts, "
        query += "operarios AS o, "
        query += "productos As p, "
        query += "productos_marcas AS pm, "
        query += "productos_rubros AS pr, "
        query += "productos_tipos AS pt "
        ' These are plain joins, so a transfer whose product lacks a matching rubro, marca or
        ' tipo, or whose operator is missing, is left out of the listing.
        query += "WHERE p.fk_id_producto_rubro = pr.id_producto_rubro "
        query += "AND p.fk_id_producto_marca = pm.id_producto_marca "
        query += "AND p.fk_id_producto_tipo = pt.id_producto_tipo "
        query += "AND pts.fk_id_operario = o.id_operario "
        query += "AND pts.fk_id_producto = p.id_producto "

        If esCtaCte <> "" Then
            query += "AND pts.es_ctacte = " + CStr(CBool(esCtaCte)) + " "
        End If

        If idProductoTipo <> 0 Then
            query += "AND p.fk_id_producto_tipo = " + CStr(idProductoTipo) + " "
        End If

        If idProductoMarca <> 0 Then
            query += "AND p.fk_id_producto_marca = " + CStr(idProductoMarca) + " "
        End If

        If idProductoRubro <> 0 Then
            query += "AND p.fk_id_producto_rubro = " + CStr(idProductoRubro) + " "
        End If

        If Filtro <> "" Then
            ' Single quotes are doubled so the text stays inside its literal, while % and _ typed
            ' by the user still act as ILIKE wildcards. ILIKE ignores case, and
            ' text(p.costo_producto) lets digits match the cost, so "150" matches a cost of
            ' 1500.00.
            Filtro = "%" + Replace(Filtro, "'", "''") + "%"
            query += "AND ((p.des_producto ILIKE '" + Filtro + "') "
            query += "or (text(p.costo_producto) ILIKE '" + Filtro + "') "
            query += "or (p.cod_producto ILIKE '" + Filtro + "') "
            query += "or (p.obs_producto ILIKE '" + Filtro + "') "
            query += "or (p.pre_producto ILIKE '" + Filtro + "')) "
        End If

        If FiltroIDDepositoDestino <> 0 Then
            query += "AND pts.fk_id_producto_deposito_destino = " + CStr(FiltroIDDepositoDestino) + " "
        End If

        If FiltroIDDepositoOrigen <> 0 Then
            query += "AND pts.fk_id_producto_deposito_origen = " + CStr(FiltroIDDepositoOrigen) + " "
        End If

        ' The range applies only when both dates are given; one date alone is ignored. The
        ' 00:00:00 and 23:59:59 bounds with inclusive BETWEEN take in both end days completely.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") + " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") + " 23:59:59"
            query += "AND (pts.fec_producto_transferencia_stock BETWEEN '" + fechaDesde + "' AND '" + fechaHasta + "') "
        End If

        ' Oldest transfer first, so a running total can be computed in row order.
        query += "ORDER BY pts.fec_producto_transferencia_stock"

        getProductosTransferenciasStock_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function
    ''' <summary>
    ''' Lists one product's transfers from a date onward, with the same optional cuenta-corriente
    ''' and depot filters as the quantity total, so both sides of a date split use matching
    ''' criteria.
    ''' </summary>
    Public Function getProductosTransferenciasStock_IDProducto_DesdeFecha_DataSet(ByVal esCtaCte As String, ByVal fechaDesde As String, ByVal idProducto As Long, Optional ByVal FiltroIDDepositoDestino As Long = 0, Optional ByVal FiltroIDDepositoOrigen As Long = 0) As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query += "pts.id_producto_transferencia_stock AS ""ID"", "
        query += "pts.fec_producto_transferencia_stock AS ""Fecha"", "
        query += "pts.can_producto_transferencia_stock AS ""Cantidad"", "
        query += "p.cod_producto AS ""Código"", "
        query += "p.des_producto AS ""Detalle"", "
        query += "(SELECT pd.des_producto_deposito FROM productos_depositos AS pd WHERE pts.fk_id_producto_deposito_destino = pd.id_producto_deposito) AS ""Dep. Destino"", "
        query += "(SELECT pd.des_producto_deposito FROM productos_depositos AS pd WHERE pts.fk_id_producto_deposito_origen = pd.id_producto_deposito) AS ""Dep. Origen"", "
        query += "o.des_operario AS ""Usuario"" "
        query += "FROM productos_transferencias_stock AS pts, "
        query += "operarios AS o, "
        query += "productos As p "
        query += "WHERE pts.fk_id_operario = o.id_operario "
        query += "AND pts.fk_id_producto = p.id_producto "
        ' The product filter is always applied, unlike the optional ones below.
        query += "AND pts.fk_id_producto = " + CStr(idProducto) + " "

        If esCtaCte <> "" Then
            query += "AND pts.es_ctacte = " + CStr(CBool(esCtaCte)) + " "
        End If

        If FiltroIDDepositoDestino <> 0 Then
            query += "AND pts.fk_id_producto_deposito_destino = " + CStr(FiltroIDDepositoDestino) + " "
        End If

        If FiltroIDDepositoOrigen <> 0 Then
            query += "AND pts.fk_id_producto_deposito_origen = " + CStr(FiltroIDDepositoOrigen) + " "
        End If

        ' >= against midnight lists every transfer from 00:00:00 on fechaDesde onward, including
        ' one stamped exactly at midnight. With
        ' traerCantidadProductosTransferenciasStock_HastaFecha on the same date, each row appears
        ' in exactly one result.
        If fechaDesde <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") + " 00:00:00"
            query += "AND (pts.fec_producto_transferencia_stock >= '" + fechaDesde + "') "
        End If

        query += "ORDER BY pts.fec_producto_transferencia_stock"

        getProductosTransferenciasStock_IDProducto_DesdeFecha_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function
    ''' <summary>
    ''' Reads the cursor of the shared conPostgreSQL, which belongs to the latest query run through
    ''' it, whichever class ran it.
    ''' </summary>
    Public Function siguiente() As Boolean
        siguiente = conPostgreSQL.Siguiente
    End Function
    Public Function estaVacio() As Boolean
        estaVacio = conPostgreSQL.estaVacio
    End Function
    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub
    Public Function CantidadRegistros() As Long
        CantidadRegistros = conPostgreSQL.TotalFilas
    End Function

End Class
