' Reads sales delivery-note items from PostgreSQL using the same pattern as the purchase side.
' Each query method replaces conPostgreSQL with a new connection, opens it, concatenates the SQL,
' runs it and closes it. It then returns a DataSet or one value. The total sold up to a date and
' the listing after a date share joins and filters, so together they account for each
' stock-reducing movement of a product once. The getters and navigation methods operate on
' whatever result conPostgreSQL holds from the last query.
Imports ClasesConexionGestionIntegral


Public Class clsItems_Remitos_Ventas

    Private query As String
    Dim util As clsUtilidades = New clsUtilidades

#Region "Métodos para Generar Comprobante"

    ''' <summary>
    ''' Returns the highest id_item_remito_venta as a String. The alias matches the column name that
    ''' getid_item_remito_venta reads, and the value is taken through getCampo after closeConection.
    ''' </summary>
    Public Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT MAX(id_item_remito_venta) AS id_item_remito_venta " & _
                "FROM Items_Remitos_Ventas"

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        Return conPostgreSQL.getCampo("id_item_remito_venta")
    End Function

    ''' <summary>
    ''' Lists one sales note's items with quantity, packages (Bultos) and amount (Importe). There is
    ''' no ORDER BY, so the row order is not fixed.
    ''' </summary>
    Public Function getItems_Remitos_Ventas_DataSet(ByVal idRemitoVenta As Long) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT irv.id_item_remito_venta AS ""ID"", "
        query = query & "irv.can_item_remito_venta AS ""Cantidad"", "
        query = query & "irv.bul_item_remito_venta AS ""Bultos"", "
        query = query & "irv.imp_item_remito_venta AS ""Importe"" "
        query = query & "FROM Items_Remitos_Ventas AS irv "
        query = query & "WHERE irv.fk_id_remito_venta = " & idRemitoVenta & " "

        Dim registros As DataSet
        registros = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
        Return registros
    End Function
#End Region

#Region "Métodos para Autocalcular Cantidad"

    ''' <summary>
    ''' Sums the quantity of one product on sales notes flagged descuenta_stock and not 'ANULADO',
    ''' optionally per depot and up to fechaHasta. It returns 0 when the result has no rows.
    ''' </summary>
    Public Function traerCantidad_Vendida_HastaFecha(ByVal esCtaCte As String, ByVal idProducto As Long, ByVal idDeposito As Long, Optional ByVal fechaHasta As String = "") As Double
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT "
        query = query & "SUM(irv.can_item_remito_venta) "
        query = query & "AS Cantidad "
        query = query & "FROM Items_Remitos_Ventas AS irv, "
        query = query & "productos_x_items_remitos_ventas AS pirv, "
        query = query & "remitos_ventas AS rv "
        query = query & "WHERE irv.fk_id_remito_venta = rv.id_remito_venta "
        query = query & "AND irv.id_item_remito_venta = pirv.fk_id_item_remito_venta "
        query = query & "AND pirv.fk_id_producto = " & idProducto & " "

        ' A depot id of 0 leaves the depot condition out, so sales from every depot are summed.
        If idDeposito <> 0 Then
            query = query & "AND rv.fk_id_producto_deposito = " & idDeposito & " "
        End If

        ' Only the exact string "False" forces the WHERE clause to be false; the SUM then comes
        ' back as a single NULL row, handled by obtenerNumeroNoNulo below.
        If (esCtaCte = "False") Then
            query = query & "AND 1=2 "
        End If

        ' <> 'ANULADO' is case-sensitive, and a NULL estado_remito_venta also fails it, so such
        ' notes are excluded as well.
        query = query & "AND rv.descuenta_stock = True "
        query = query & "AND rv.estado_remito_venta <> 'ANULADO' "

        If (fechaHasta <> "") Then
            ' Midnight at the start of the given day is the upper bound, so sales stamped later
            ' that day are not counted here. CDate throws on text it cannot parse.
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"
            query = query & "AND (rv.fec_remito_venta <= '" & fechaHasta & "') "
        End If

        conPostgreSQL.consultas(query)

        Dim cantidadVendida As Double

        ' SUM without GROUP BY yields a row even with no matches, so the Else branch only applies
        ' to a result with no rows.
        If Not conPostgreSQL.estaVacio Then
            cantidadVendida = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Cantidad"))
        Else
            cantidadVendida = 0
        End If

        conPostgreSQL.closeConection()
        Return cantidadVendida
    End Function

    ''' <summary>
    ''' Lists, oldest first, each item of the product on stock-reducing, non-cancelled sales notes
    ''' dated strictly after fechaDesde, with client and formatted number. With the same date, it
    ''' pairs with traerCantidad_Vendida_HastaFecha: a midnight-stamped note is in the total, and a
    ''' later one appears here.
    ''' </summary>
    Public Function getRemitosVentas_idProducto_DesdeFecha_DataSet(ByVal esCtaCte As String, _
                                                                   ByVal idProducto As Long, _
                                                                   ByVal idDeposito As Long, _
                                                                   ByVal fechaDesde As String) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT "
        query = query & "rv.id_remito_venta AS ""ID"", "
        query = query & "rv.fec_remito_venta AS ""Fecha"", "
        ' Pads the branch number to 4 digits and the note number to 8 with zeros, so branch 3 and
        ' note 77 give 0003-00000077. Wider numbers get no padding because repeat with a negative
        ' count is empty.
        query = query & "(((repeat('0', 4 - length(text(rv.nro_suc_remito_venta))) || rv.nro_suc_remito_venta) "
        query = query & "|| '-' ||"
        query = query & "repeat('0', 8 - length(text(rv.nro_remito_venta)))) || rv.nro_remito_venta) "
        query = query & " AS ""Comprobante"", "
        query = query & "c.raz_soc_cliente AS ""Cliente"", "
        query = query & "irv.can_item_remito_venta AS ""Cantidad"" "
        query = query & "FROM Items_Remitos_Ventas AS irv, "
        query = query & "productos_x_items_remitos_ventas AS pirv, "
        query = query & "clientes AS c, "
        query = query & "remitos_ventas AS rv "
        query = query & "WHERE irv.fk_id_remito_venta = rv.id_remito_venta "
        query = query & "AND irv.id_item_remito_venta = pirv.fk_id_item_remito_venta "
        query = query & "AND pirv.fk_id_producto = " & idProducto & " "
        ' An inner join on clientes, so an item on a note without a matching client row is not
        ' listed.
        query = query & "AND rv.fk_id_cliente = c.id_cliente "
        query = query & "AND rv.descuenta_stock = True "
        query = query & "AND rv.estado_remito_venta <> 'ANULADO' "

        If (esCtaCte = "False") Then
            query = query & "AND 1=2 "
        End If

        If idDeposito <> 0 Then
            query = query & "AND rv.fk_id_producto_deposito = " & idDeposito & " "
        End If

        ' When fechaDesde is empty, the whole history of the product is listed.
        If (fechaDesde <> "") Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            query = query & "AND (rv.fec_remito_venta > '" & fechaDesde & "') "
        End If

        query = query & "ORDER BY rv.fec_remito_venta "

        Dim registros As DataSet
        registros = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
        Return registros
    End Function

    ''' <summary>
    ''' Builds the sales item report across all products; defaults (empty strings, 0 ids) add no
    ''' condition. It excludes 'ANULADO' notes but does not filter on descuenta_stock, returning it
    ''' as the "Desc. Stock" column instead.
    ''' </summary>
    Public Function getItems_En_Remitos_Ventas_DataSet(Optional ByVal fechaDesde As String = "", _
                                                             Optional ByVal fechaHasta As String = "", _
                                                             Optional ByVal FiltroNroRemitoVenta As String = "", _
                                                             Optional ByVal FiltroCliente As String = "", _
                                                             Optional ByVal idRubro As Long = 0, _
                                                             Optional ByVal idMarca As Long = 0, _
                                                             Optional ByVal FiltroProducto As String = "") As DataSet
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT "
        query = query & "rc.id_remito_venta AS ""ID"", "
        query = query & "irc.id_item_remito_venta AS ""IDItem"", "
        query = query & "p.id_producto AS ""IDProducto"", "
        query = query & "rc.fec_remito_venta AS ""Fecha"", "
        query = query & "(((repeat('0', 4 - length(text(rc.nro_suc_remito_venta))) || rc.nro_suc_remito_venta) "
        query = query & "|| '-' ||"
        query = query & "repeat('0', 8 - length(text(rc.nro_remito_venta)))) || rc.nro_remito_venta) "
        query = query & " AS ""Comprobante"", "
        query = query & "c.raz_soc_cliente AS ""Cliente"", "
        query = query & "p.cod_producto AS ""Código"", "
        query = query & "p.des_producto AS ""Producto"", "
        query = query & "irc.can_item_remito_venta AS ""Cantidad"", "
        query = query & "pr.des_producto_rubro AS ""Rubro"", "
        query = query & "pm.des_producto_marca AS ""Marca"", "
        query = query & "rc.descuenta_stock AS ""Desc. Stock"" "
        query = query & "FROM Items_Remitos_ventas AS irc, "
        query = query & "productos_x_items_remitos_ventas AS pirc, "
        query = query & "remitos_ventas AS rc, "
        query = query & "Productos AS p, "
        query = query & "Productos_Rubros AS pr, "
        query = query & "Productos_Marcas AS pm, "
        query = query & "Clientes AS c "
        query = query & "WHERE irc.fk_id_remito_venta = rc.id_remito_venta "
        query = query & "AND irc.id_item_remito_venta = pirc.fk_id_item_remito_venta "
        query = query & "AND rc.estado_remito_venta <> 'ANULADO' "
        query = query & "AND rc.fk_id_cliente = c.id_cliente "
        ' Inner joins to products, brands and categories drop any product lacking a matching brand
        ' or category row.
        query = query & "AND pirc.fk_id_producto = p.id_producto "
        query = query & "AND p.fk_id_producto_marca = pm.id_producto_marca "
        query = query & "AND p.fk_id_producto_rubro = pr.id_producto_rubro "

        If (idRubro <> 0) Then
            query = query & "AND p.fk_id_producto_rubro = " & idRubro & " "
        End If

        If (idMarca <> 0) Then
            query = query & "AND p.fk_id_producto_marca = " & idMarca & " "
        End If

        If FiltroProducto <> "" Then
            ' Quotes are doubled and % wildcards are added around the text, so a'b becomes %a''b%,
            ' which ILIKE matches case-insensitively inside the description or the code.
            FiltroProducto = "%" & Replace(FiltroProducto, "'", "''") & "%"
            query = query & "AND ((p.des_producto ILIKE '" & FiltroProducto & "') "
            query = query & "OR (p.cod_producto ILIKE '" & FiltroProducto & "')) "
        End If

        If FiltroCliente <> "" Then
            ' Same escaping, checked against both the client's business name and its trade name.
            FiltroCliente = "%" & Replace(FiltroCliente, "'", "''") & "%"
            query = query & "AND ((c.raz_soc_cliente ILIKE '" & FiltroCliente & "') "
            query = query & "OR (c.nom_fan_cliente ILIKE '" & FiltroCliente & "')) "
        End If

        ' Matches the note number nro_remito_venta only. Non-numeric input is silently
        ' dropped.
        If (FiltroNroRemitoVenta <> "") Then
            If (util.esNumero(FiltroNroRemitoVenta)) Then
                query = query & "AND (rc.nro_remito_venta = " & FiltroNroRemitoVenta & ") "
            End If
        End If

        ' Both dates are needed, or no date condition is added. The end is set to 23:59:59 so that
        ' BETWEEN covers the whole final day.
        If (fechaDesde <> "") And (fechaHasta <> "") Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query = query & "AND (rc.fec_remito_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        query = query & "ORDER BY rc.fec_remito_venta"

        Dim registros As DataSet
        registros = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
        Return registros
    End Function
#End Region

#Region "Atributos"
    ''' <summary>
    ''' Reads from the current row of conPostgreSQL's latest result; among this class's queries only
    ''' MaximoValor produces a column with this name.
    ''' </summary>
    Public Function getid_item_remito_venta() As Long
        Return conPostgreSQL.getCampo("id_item_remito_venta")
    End Function
    ''' <summary>
    ''' Depends on the result conPostgreSQL currently holds and on the row chosen by the navigation
    ''' methods.
    ''' </summary>
    Public Function getcan_item_remito_venta() As Double
        Return conPostgreSQL.getCampo("can_item_remito_venta")
    End Function
#End Region

#Region "Navegacion"
    ''' <summary>
    ''' These delegate to conPostgreSQL, which each query method here replaces, so they move through
    ''' the result of the latest query call.
    ''' </summary>
    Public Function siguiente() As Boolean
        Return conPostgreSQL.Siguiente()
    End Function
    Public Function estaVacio() As Boolean
        Return conPostgreSQL.estaVacio()
    End Function
    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub
    Public Function CantidadRegistros() As Long
        Return conPostgreSQL.TotalFilas
    End Function
#End Region

End Class
