' Reads purchase delivery-note items from PostgreSQL. Each query method puts a new
' clsConectarPostgreSQL in conPostgreSQL, opens it, builds the SQL by string concatenation, runs
' it and closes it before returning a DataSet or a single value. traerCantidad_Comprada_HastaFecha
' and getRemitosCompras_idProducto_DesdeFecha_DataSet use the same joins and filters. For one
' product, depot and date, they split active stock-adding notes into a total up to that date and a
' listing after it. The attribute and navigation methods keep no state of their own: they read and
' move through whatever result conPostgreSQL holds, so a query method must run first.
Imports ClasesConexionGestionIntegral


Public Class clsItems_Remitos_Compras

    ''' <summary>
    ''' Rebuilt from scratch by every query method; no method reads SQL text left here by another.
    ''' </summary>
    Private query As String
    Dim util As clsUtilidades = New clsUtilidades

#Region "Métodos para Generar Comprobante"

    ''' <summary>
    ''' Returns the highest id_item_remito_compra as a String. The alias keeps the column name equal
    ''' to the one getid_item_remito_compra reads, and the field is read through getCampo after
    ''' closeConection.
    ''' </summary>
    Public Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT MAX(id_item_remito_compra) AS id_item_remito_compra " & _
                "FROM Items_Remitos_Compras"

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        Return conPostgreSQL.getCampo("id_item_remito_compra")
    End Function

    ''' <summary>
    ''' Lists the items of one purchase note. There is no ORDER BY, so the row order is not fixed.
    ''' </summary>
    Public Function getItems_Remitos_Compras_DataSet(ByVal idRemitoCompra As Long) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT irc.id_item_remito_compra AS ""ID"", "
        query = query & "irc.can_item_remito_compra AS ""Cantidad"" "
        query = query & "FROM Items_Remitos_Compras AS irc "
        query = query & "WHERE irc.fk_id_remito_compra = " & idRemitoCompra & " "

        Dim registros As DataSet
        registros = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
        Return registros
    End Function
#End Region

#Region "Métodos para Autocalcular Cantidad"

    ''' <summary>
    ''' Totals the quantity of one product on purchase notes that are 'activo' and flagged
    ''' suma_stock, optionally limited to a depot and to notes dated up to fechaHasta. The result is
    ''' a Double, and it is 0 when no row comes back.
    ''' </summary>
    Public Function traerCantidad_Comprada_HastaFecha(ByVal esCtaCte As String, ByVal idProducto As Long, ByVal idDeposito As Long, Optional ByVal fechaHasta As String = "") As Double
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT "
        query = query & "SUM(irc.can_item_remito_compra) "
        query = query & "AS Cantidad "
        query = query & "FROM Items_Remitos_Compras AS irc, "
        query = query & "productos_x_items_remitos_compras AS pirc, "
        query = query & "remitos_compras AS rc "
        query = query & "WHERE irc.fk_id_remito_compra = rc.id_remito_compra "
        query = query & "AND irc.id_item_remito_compra = pirc.fk_id_item_remito_compra "
        query = query & "AND pirc.fk_id_producto = " & idProducto & " "
        query = query & "AND rc.suma_stock = True "
        query = query & "AND rc.estado_remito_compra = 'activo' "

        ' An idDeposito of 0 means all depots, so the depot condition is left out entirely.
        If idDeposito <> 0 Then
            query = query & "AND rc.fk_id_producto_deposito = " & idDeposito & " "
        End If

        ' Only the exact text "False" adds this always-false condition; "false", "True" or an
        ' empty string leave the query unrestricted. With 1=2 the SUM matches no rows and yields
        ' one NULL, which is passed through obtenerNumeroNoNulo below.
        If (esCtaCte = "False") Then
            query = query & "AND 1=2 "
        End If

        If (fechaHasta <> "") Then
            ' CDate parses with the current culture and throws on text it cannot read. The bound
            ' is midnight at the start of the day, so under <= a note stamped later that same day
            ' is left out of the total.
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"
            query = query & "AND (rc.fec_remito_compra <= '" & fechaHasta & "') "
        End If

        conPostgreSQL.consultas(query)

        Dim cantidadComprada As Double

        ' An aggregate without GROUP BY returns one row even when nothing matches, so the Else
        ' branch only covers a result that came back with no rows at all.
        If Not conPostgreSQL.estaVacio Then
            cantidadComprada = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Cantidad"))
        Else
            cantidadComprada = 0
        End If

        conPostgreSQL.closeConection()
        Return cantidadComprada
    End Function

    ''' <summary>
    ''' Lists, oldest first, each item of the product on active suma_stock notes dated after
    ''' fechaDesde, with its supplier and formatted note number. With the same date, this listing
    ''' and the total from traerCantidad_Comprada_HastaFecha cover every movement once, with no
    ''' overlap.
    ''' </summary>
    Public Function getRemitosCompras_idProducto_DesdeFecha_DataSet(ByVal esCtaCte As String, _
                                                                    ByVal idProducto As Long, _
                                                                    ByVal idDeposito As Long, _
                                                                    ByVal fechaDesde As String) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT "
        query = query & "rc.id_remito_compra AS ""ID"", "
        query = query & "rc.fec_remito_compra AS ""Fecha"", "
        ' Left-pads the branch number to 4 digits and the note number to 8: branch 12 and note 345
        ' give 0012-00000345. PostgreSQL's repeat returns an empty string for a negative count, so
        ' longer numbers appear unpadded.
        query = query & "(((repeat('0', 4 - length(text(rc.nro_suc_remito_compra))) || rc.nro_suc_remito_compra) "
        query = query & "|| '-' ||"
        query = query & "repeat('0', 8 - length(text(rc.nro_remito_compra)))) || rc.nro_remito_compra) "
        query = query & " AS ""Comprobante"", "
        query = query & "p.raz_soc_proveedor AS ""Proveedor"", "
        query = query & "irc.can_item_remito_compra AS ""Cantidad"" "
        query = query & "FROM Items_Remitos_Compras AS irc, "
        query = query & "productos_x_items_remitos_compras AS pirc, "
        query = query & "proveedores AS p, "
        query = query & "remitos_compras AS rc "
        query = query & "WHERE irc.fk_id_remito_compra = rc.id_remito_compra "
        query = query & "AND irc.id_item_remito_compra = pirc.fk_id_item_remito_compra "
        query = query & "AND pirc.fk_id_producto = " & idProducto & " "
        query = query & "AND rc.suma_stock = True "
        query = query & "AND rc.estado_remito_compra = 'activo' "
        ' An inner join on proveedores, so an item whose note has no matching supplier row is
        ' dropped from the list.
        query = query & "AND rc.fk_id_proveedor = p.id_proveedor "

        If (esCtaCte = "False") Then
            query = query & "AND 1=2 "
        End If

        If idDeposito <> 0 Then
            query = query & "AND rc.fk_id_producto_deposito = " & idDeposito & " "
        End If

        ' An empty fechaDesde lists every matching item. The strict > against midnight complements
        ' the <= used for the total: a note stamped exactly at midnight counts in the total, and
        ' one later that day appears here.
        If (fechaDesde <> "") Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            query = query & "AND (rc.fec_remito_compra > '" & fechaDesde & "') "
        End If

        query = query & "ORDER BY rc.fec_remito_compra "

        Dim registros As DataSet
        registros = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
        Return registros
    End Function

    ''' <summary>
    ''' Builds the filterable item report across all products; each optional argument left at its
    ''' default (empty or 0) adds no condition. It does not filter on suma_stock but returns it as
    ''' the "Suma Stock" column, and it keeps only notes whose estado_remito_compra is exactly
    ''' 'activo'.
    ''' </summary>
    Public Function getItems_En_Remitos_Compras_DataSet(Optional ByVal fechaDesde As String = "", _
                                                        Optional ByVal fechaHasta As String = "", _
                                                         Optional ByVal FiltroNroRemitoVenta As String = "", _
                                                         Optional ByVal FiltroProveedor As String = "", _
                                                         Optional ByVal idRubro As Long = 0, _
                                                         Optional ByVal idMarca As Long = 0, _
                                                         Optional ByVal FiltroProducto As String = "") As DataSet
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT "
        query = query & "rc.id_remito_compra AS ""ID"", "
        query = query & "irc.id_item_remito_compra AS ""IDItem"", "
        query = query & "p.id_producto AS ""IDProducto"", "
        query = query & "rc.fec_remito_compra AS ""Fecha"", "
        query = query & "(((repeat('0', 4 - length(text(rc.nro_suc_remito_compra))) || rc.nro_suc_remito_compra) "
        query = query & "|| '-' ||"
        query = query & "repeat('0', 8 - length(text(rc.nro_remito_compra)))) || rc.nro_remito_compra) "
        query = query & " AS ""Comprobante"", "
        query = query & "pro.raz_soc_proveedor AS ""Proveedor"", "
        query = query & "p.cod_producto AS ""Código"", "
        query = query & "p.des_producto AS ""Producto"", "
        query = query & "irc.can_item_remito_compra AS ""Cantidad"", "
        query = query & "pr.des_producto_rubro AS ""Rubro"", "
        query = query & "pm.des_producto_marca AS ""Marca"", "
        query = query & "rc.suma_stock AS ""Suma Stock"" "
        query = query & "FROM Items_Remitos_Compras AS irc, "
        query = query & "productos_x_items_remitos_compras AS pirc, "
        query = query & "remitos_compras AS rc, "
        query = query & "Productos AS p, "
        query = query & "Productos_Rubros AS pr, "
        query = query & "Productos_Marcas AS pm, "
        query = query & "Proveedores AS pro "
        query = query & "WHERE irc.fk_id_remito_compra = rc.id_remito_compra "
        query = query & "AND irc.id_item_remito_compra = pirc.fk_id_item_remito_compra "
        query = query & "AND rc.estado_remito_compra = 'activo' "
        query = query & "AND rc.fk_id_proveedor = pro.id_proveedor "
        ' These inner joins to products, brands and categories mean a product without a matching
        ' brand or category row never appears in the report.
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
            ' Single quotes are doubled and the text is wrapped in % wildcards: a'b becomes
            ' %a''b%, which matches anywhere in the description or the code, ignoring case through
            ' ILIKE.
            FiltroProducto = "%" & Replace(FiltroProducto, "'", "''") & "%"
            query = query & "AND ((p.des_producto ILIKE '" & FiltroProducto & "') "
            query = query & "OR (p.cod_producto ILIKE '" & FiltroProducto & "')) "
        End If

        If FiltroProveedor <> "" Then
            ' Same escaping as the product filter, matched against both the business name and the
            ' trade name.
            FiltroProveedor = "%" & Replace(FiltroProveedor, "'", "''") & "%"
            query = query & "AND ((pro.raz_soc_proveedor ILIKE '" & FiltroProveedor & "') "
            query = query & "OR (pro.nom_fan_proveedor ILIKE '" & FiltroProveedor & "')) "
        End If

        ' This compares against the note number nro_remito_compra, not the branch number. Text
        ' that util.esNumero rejects is ignored without error.
        If (FiltroNroRemitoVenta <> "") Then
            If (util.esNumero(FiltroNroRemitoVenta)) Then
                query = query & "AND (rc.nro_remito_compra = " & FiltroNroRemitoVenta & ") "
            End If
        End If

        ' The range applies only when both bounds are given; a single bound is ignored. The end is
        ' set to 23:59:59 so that BETWEEN includes every note of the last day.
        If (fechaDesde <> "") And (fechaHasta <> "") Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query = query & "AND (rc.fec_remito_compra BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        query = query & "ORDER BY rc.fec_remito_compra"

        Dim registros As DataSet
        registros = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
        Return registros
    End Function
#End Region

#Region "Atributos"
    ''' <summary>
    ''' Reads the named column from the current row of conPostgreSQL's latest result; in this class
    ''' only MaximoValor aliases a column to this name.
    ''' </summary>
    Public Function getid_item_remito_compra() As Long
        Return conPostgreSQL.getCampo("id_item_remito_compra")
    End Function
    ''' <summary>
    ''' Depends, like the getter above, on the result conPostgreSQL currently holds and on the row
    ''' the navigation methods point to.
    ''' </summary>
    Public Function getcan_item_remito_compra() As Double
        Return conPostgreSQL.getCampo("can_item_remito_compra")
    End Function
#End Region

#Region "Navegacion"
    ''' <summary>
    ''' These delegate to conPostgreSQL, which every query method here replaces, so they act on the
    ''' result of the most recent query call.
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
