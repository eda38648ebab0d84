''' <summary>
''' Reads productos_pendientes_clientes in bulk: the highest id, and two filtered listings returned
''' as DataSets, one with a row per pending record and one with quantities summed per product and
''' state. Both listings take the same optional filters, where 0 or an empty string means no filter.
''' Each appends an AND condition for every filter that is set to a fixed join, then adds grouping
''' and ordering. Each method assigns a new connection object to the shared conPostgreSQL, opens it,
''' runs one query and closes it.
''' </summary>
Public Class clsProductos_Pendientes_Clientes
    Private query As String

    ''' <summary>
    ''' Returns MAX of the id column as the text getCampo gives, with no numeric conversion or
    ''' no-null helper applied.
    ''' </summary>
    Public Function MaximoValor() As String

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        conPostgreSQL.openConection("")

        query = "SELECT MAX(id_producto_pendiente_cliente) AS ""idPCPP"" FROM productos_pendientes_clientes"

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        MaximoValor = conPostgreSQL.getCampo("idPCPP")

    End Function

    'Esta funcion me permite devolver un registro de productos pendientes de entregarle a un cliente
    Public Function getProductos_Pendientes_Clientes_DataSet(Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal IDCliente As Long = 0, Optional ByVal IDProducto As Long = 0, Optional ByVal idRubro As Long = 0, Optional ByVal idMarca As Long = 0, Optional ByVal strFiltro As String = "", Optional ByVal FiltroEstado As String = "") As DataSet
        ' The tables are joined through WHERE conditions, so a record whose client, operator,
        ' product, brand or category has no match is left out of the listing.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        conPostgreSQL.openConection("")

        query = "SELECT ppc.id_producto_pendiente_cliente AS ""ID"", "
        query = query & "p.id_producto AS ""IDProducto"", "
        query = query & "ppc.fec_producto_pendiente_cliente AS ""Fecha"", "
        query = query & "ppc.can_producto_pendiente_cliente AS ""Cantidad"", "
        ' Stock is the literal 0.0 in every row; the column exists in the DataSet, but nothing
        ' here computes it.
        query = query & "0.0 AS ""Stock"", "
        query = query & "p.cod_producto AS ""Código"", "
        query = query & "p.des_producto AS ""Detalle"", "
        query = query & "pm.des_producto_marca AS ""Marca"", "
        query = query & "pr.des_producto_rubro AS ""Rubro"", "
        query = query & "c.raz_soc_cliente AS ""Cliente"", "

        query = query & "ppc.estado_producto_pendiente_cliente AS ""Estado"", "
        query = query & "ppc.obs_producto_pendiente_cliente AS ""Observaciones"", "
        query = query & "o.des_operario AS ""Usuario"" "
        query = query & "FROM Productos_Pendientes_Clientes ppc, "
        query = query & "clientes c, "
        query = query & "operarios o, "
        query = query & "productos p, "
        query = query & "productos_marcas AS pm, "
        query = query & "productos_rubros AS pr "
        query = query & "WHERE p.fk_id_producto_rubro = pr.id_producto_rubro "
        query = query & "AND p.fk_id_producto_marca = pm.id_producto_marca "
        query = query & "AND ppc.fk_id_producto = p.id_producto "
        query = query & "AND ppc.fk_id_cliente = c.id_cliente "
        query = query & "AND ppc.fk_id_operario = o.id_operario "

        ' Id filters are Long values appended as numbers, each narrowing the join with one more
        ' AND.
        If IDProducto <> 0 Then
            query = query & "AND ppc.fk_id_producto = " & IDProducto & " "
        End If

        If IDCliente <> 0 Then
            query = query & "AND ppc.fk_id_cliente = " & IDCliente & " "
        End If

        If (idRubro <> 0) Then
            query = query & "AND p.fk_id_producto_rubro = " & idRubro & " "
        End If

        If (idMarca <> 0) Then
            query = query & "AND p.fk_id_producto_marca = " & idMarca & " "
        End If

        ' The text is wrapped in % and its quotes are doubled, then matched with PostgreSQL's
        ' case-insensitive ILIKE against description, code, observation or client name; "tor"
        ' becomes '%tor%' and matches "Motor". The outer parentheses keep the OR group inside the
        ' preceding ANDs.
        If (strFiltro <> "") Then
            strFiltro = "%" & Replace(strFiltro, "'", "''") & "%"
            query = query & "AND ((p.des_producto ILIKE '" & strFiltro & "') "
            query = query & "OR (p.cod_producto ILIKE '" & strFiltro & "') "
            query = query & "OR (ppc.obs_producto_pendiente_cliente ILIKE '" & strFiltro & "') "
            query = query & "OR (c.raz_soc_cliente ILIKE '" & strFiltro & "')) "
        End If

        If FiltroEstado <> "" Then
            query = query & "AND (ppc.estado_producto_pendiente_cliente = '" & Replace(FiltroEstado, "'", "''") & "') "
        End If

        ' The range applies only when both dates are given; one alone is ignored. Both are
        ' stretched to whole days, from 00:00:00 on fechaDesde to 23:59:59 on fechaHasta, and
        ' BETWEEN includes both ends.
        If ((fechaDesde <> "") And (fechaHasta <> "")) Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query = query & "AND (ppc.fec_producto_pendiente_cliente BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        ' Newest records come first.
        query = query & "ORDER BY ppc.fec_producto_pendiente_cliente DESC"

        getProductos_Pendientes_Clientes_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()
    End Function



    'Esta funcion agrupa los productos pendientes por producto
    Public Function getProductos_Pendientes_Agrupados_DataSet(Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal IDCliente As Long = 0, Optional ByVal IDProducto As Long = 0, Optional ByVal idRubro As Long = 0, Optional ByVal idMarca As Long = 0, Optional ByVal strFiltro As String = "", Optional ByVal FiltroEstado As String = "") As DataSet

        ' Only products, brands and categories are joined, so IDCliente filters on
        ' ppc.fk_id_cliente directly and the text filter checks only description and code. Because
        ' state is part of the grouping, a product with ACTIVO rows 3 and 2 and an ENTREGADO row 5
        ' yields two rows, both with Cantidad 5, unless FiltroEstado picks one state.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        conPostgreSQL.openConection("")

        query = "SELECT p.id_producto AS ""IDProducto"", "
        query = query & "p.cod_producto AS ""Código"", "
        query = query & "p.des_producto AS ""Detalle"", "
        query = query & "SUM(ppc.can_producto_pendiente_cliente) AS ""Cantidad"", "
        query = query & "0.0 AS ""Stock"", "
        query = query & "pm.des_producto_marca AS ""Marca"", "
        query = query & "pr.des_producto_rubro AS ""Rubro"", "
        query = query & "ppc.estado_producto_pendiente_cliente AS ""Estado"" "
        query = query & "FROM Productos_Pendientes_Clientes ppc, "
        query = query & "productos p, "
        query = query & "productos_marcas AS pm, "
        query = query & "productos_rubros AS pr "
        query = query & "WHERE p.fk_id_producto_rubro = pr.id_producto_rubro "
        query = query & "AND p.fk_id_producto_marca = pm.id_producto_marca "
        query = query & "AND ppc.fk_id_producto = p.id_producto "
        If IDProducto <> 0 Then
            query = query & "AND ppc.fk_id_producto = " & IDProducto & " "
        End If

        If IDCliente <> 0 Then
            query = query & "AND ppc.fk_id_cliente = " & IDCliente & " "
        End If

        If (idRubro <> 0) Then
            query = query & "AND p.fk_id_producto_rubro = " & idRubro & " "
        End If

        If (idMarca <> 0) Then
            query = query & "AND p.fk_id_producto_marca = " & idMarca & " "
        End If

        If (strFiltro <> "") Then
            strFiltro = "%" & Replace(strFiltro, "'", "''") & "%"
            query = query & "AND ((p.des_producto ILIKE '" & strFiltro & "') "
            query = query & "OR (p.cod_producto ILIKE '" & strFiltro & "')) "
        End If

        If FiltroEstado <> "" Then
            query = query & "AND (ppc.estado_producto_pendiente_cliente = '" & Replace(FiltroEstado, "'", "''") & "') "
        End If

        If ((fechaDesde <> "") And (fechaHasta <> "")) Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query = query & "AND (ppc.fec_producto_pendiente_cliente BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If
        ' Every selected column except the SUM and the 0.0 literal must be listed here for
        ' PostgreSQL to accept the query.
        query = query & "GROUP BY "
        query = query & "p.id_producto, "
        query = query & "p.cod_producto, "
        query = query & "p.des_producto, "
        query = query & "pm.des_producto_marca, "
        query = query & "pr.des_producto_rubro, "
        query = query & "ppc.estado_producto_pendiente_cliente "
        ' Products are sorted by description from Z to A.
        query = query & "ORDER BY p.des_producto DESC"

        getProductos_Pendientes_Agrupados_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function
End Class
