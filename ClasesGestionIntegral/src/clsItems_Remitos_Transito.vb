' Reads item lines of transit remitos: the highest item id, the lines of one remito, and
' quantities of one product, summed or listed, for stock calculations. It also builds a filtered
' listing joined to products, brands and categories. Items reach products through
' productos_x_items_remitos_transito, and only remitos with stock = True count toward product
' quantities. DataSet methods build their result before closing the connection. MaximoValor,
' traerCantidad_Vendida_HastaFecha and the accessors at the end all work through conPostgreSQL, so
' the accessors read whatever result the last consultas call in any of these classes left there.
Imports ClasesConexionGestionIntegral

Public Class clsItems_Remitos_Transito
    Private query As String
    Private util As New clsUtilidades

    '############################################################
    '########## Retorna el maximo valor del sistema #############
    '############################################################
    Public Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' MAX returns the highest item id currently in the table as the raw getCampo value. Taken
        ' right after a save, it is the largest id at that moment, which is the new row only if no
        ' other save ran in between.
        query = "SELECT MAX(id_item_remito_transito) AS id_item_remito_transito FROM Items_Remitos_Transito"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        Return conPostgreSQL.getCampo("id_item_remito_transito")
    End Function

    Public Function getItems_Remitos_Transito_DataSet(ByVal idRemitoTransito As Long) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' PostgreSQL folds unquoted aliases to lowercase, so the double quotes keep "ID",
        ' "Cantidad", "Bultos" and "Importe" as the DataSet column names exactly as written.
        query = "SELECT irt.id_item_remito_transito AS ""ID"", "
        query &= "irt.can_item_remito_transito AS ""Cantidad"", "
        query &= "irt.bul_item_remito_transito AS ""Bultos"", "
        query &= "irt.imp_item_remito_transito AS ""Importe"" "
        query &= "FROM Items_Remitos_Transito AS irt "
        query &= "WHERE irt.fk_id_remito_transito = " & idRemitoTransito & " "
        Dim devolver As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
        Return devolver
    End Function

    ''' <summary>
    ''' This sums the quantity of one product over every item line of remitos that affect stock,
    ''' optionally limited to a depot and to dates up to a cutoff.
    ''' </summary>
    Public Function traerCantidad_Vendida_HastaFecha(ByVal esCtaCte As String, ByVal idProducto As Long, ByVal idDeposito As Long, Optional ByVal fechaHasta As String = "") As Double
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT "
        query &= "SUM(irt.can_item_remito_transito) "
        query &= "AS Cantidad "
        query &= "FROM Items_Remitos_Transito AS irt, "
        query &= "productos_x_items_remitos_transito AS pirt, "
        query &= "remitos_transito AS rt "
        query &= "WHERE irt.fk_id_remito_transito = rt.id_remito_transito "
        query &= "AND irt.id_item_remito_transito = pirt.fk_id_item_remito_transito "
        query &= "AND pirt.fk_id_producto = " & idProducto & " "
        ' An idDeposito of 0 drops the depot condition, so quantities from every depot are added.
        If idDeposito <> 0 Then
            query &= "AND rt.fk_id_producto_deposito = " & idDeposito & " "
        End If
        ' esCtaCte is compared to the exact text "False", which is what Boolean.ToString produces.
        ' The always-false 1=2 then makes the sum cover no rows. Any other text, including
        ' "false", leaves the filter off.
        If esCtaCte = "False" Then
            query &= "AND 1=2 "
        End If
        query &= "AND rt.stock = True "
        If fechaHasta <> "" Then
            ' CDate parses with the current culture, and the cutoff becomes midnight at the start
            ' of that day, compared with <=. A remito stamped at 10:00 on the cutoff day is
            ' therefore not counted. getRemitosTransito_idProducto_DesdeFecha uses > on the same
            ' midnight, so the two methods split rows at that instant without overlap.
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"
            query &= "AND (rt.fec_remito_transito <= '" & fechaHasta & "') "
        End If
        conPostgreSQL.consultas(query)
        Dim devolver As Double
        ' SUM without GROUP BY returns one row even when nothing matches, and that row holds NULL.
        ' In that case the value read here goes through obtenerNumeroNoNulo. The else branch
        ' returns 0 only when the result has no rows at all.
        If Not conPostgreSQL.estaVacio Then
            devolver = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Cantidad"))
        Else
            devolver = 0
        End If
        conPostgreSQL.closeConection()
        Return devolver
    End Function

    ''' <summary>
    ''' This lists each matching item line of the product after a date, oldest first. It uses the
    ''' same rules as traerCantidad_Vendida_HastaFecha: stock = True, an esCtaCte of "False" yields
    ''' an empty set, and idDeposito 0 means any depot.
    ''' </summary>
    Public Function getRemitosTransito_idProducto_DesdeFecha_DataSet(ByVal esCtaCte As String, ByVal idProducto As Long, ByVal idDeposito As Long, ByVal fechaDesde As String) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT "
        query &= "rt.id_remito_transito AS ""ID"", "
        query &= "rt.fec_remito_transito AS ""Fecha"", "
        ' The voucher text left-pads the branch to 4 digits and the number to 8 with repeat. For
        ' example, branch 3 and number 125 give 0003-00000125.
        query &= "(((repeat('0', 4 - length(text(rt.nro_suc_remito_transito))) || rt.nro_suc_remito_transito) "
        query &= "|| '-' ||"
        query &= "repeat('0', 8 - length(text(rt.nro_remito_transito)))) || rt.nro_remito_transito) "
        query &= " AS ""Comprobante"", "
        query &= "rt.des_destinatario_remito_transito AS ""Destinatario"", "
        query &= "irt.can_item_remito_transito AS ""Cantidad"" "
        query &= "FROM Items_Remitos_Transito AS irt, "
        query &= "productos_x_items_remitos_transito AS pirt, "
        query &= "remitos_transito AS rt "
        query &= "WHERE irt.fk_id_remito_transito = rt.id_remito_transito "
        query &= "AND irt.id_item_remito_transito = pirt.fk_id_item_remito_transito "
        query &= "AND pirt.fk_id_producto = " & idProducto & " "
        query &= "AND rt.stock = True "
        If esCtaCte = "False" Then
            query &= "AND 1=2 "
        End If
        If idDeposito <> 0 Then
            query &= "AND rt.fk_id_producto_deposito = " & idDeposito & " "
        End If
        ' An empty fechaDesde applies no lower bound, so every matching line is listed.
        If fechaDesde <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            query &= "AND (rt.fec_remito_transito > '" & fechaDesde & "') "
        End If
        query &= "ORDER BY rt.fec_remito_transito "
        Dim devolver As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
        Return devolver
    End Function

    Public Function getItems_En_Remitos_Transito_DataSet(Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal FiltroNroRemitoTransito As String = "", Optional ByVal FiltroDestinatario As String = "", Optional ByVal idRubro As Long = 0, Optional ByVal idMarca As Long = 0, Optional ByVal FiltroProducto As String = "") As DataSet
        '####################################################
        '#################### Señal ID  #################### => "IDRemitoTransito", "IDItem", "IDProducto"
        '####################################################
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT "
        query &= "rt.id_remito_transito AS ""IDRemitoTransito"", "
        query &= "irt.id_item_remito_transito AS ""IDItem"", "
        query &= "p.id_producto AS ""IDProducto"", "
        query &= "rt.fec_remito_transito AS ""Fecha"", "
        query &= "(((repeat('0', 4 - length(text(rt.nro_suc_remito_transito))) || rt.nro_suc_remito_transito) "
        query &= "|| '-' ||"
        query &= "repeat('0', 8 - length(text(rt.nro_remito_transito)))) || rt.nro_remito_transito) "
        query &= " AS ""Comprobante"", "
        query &= "irt.can_item_remito_transito AS ""Cantidad"", "
        query &= "irt.bul_item_remito_transito AS ""Bultos"", "
        query &= "irt.imp_item_remito_transito AS ""Importe"", "
        query &= "p.cod_producto AS ""Código"", "
        query &= "p.des_producto AS ""Producto"", "
        query &= "rt.des_destinatario_remito_transito AS ""Destinatario"", "
        query &= "pr.des_producto_rubro AS ""Rubro"", "
        query &= "pm.des_producto_marca AS ""Marca"" "
        query &= "FROM Items_Remitos_Transito AS irt, "
        query &= "productos_x_items_remitos_transito AS pirt, "
        query &= "remitos_transito AS rt, "
        query &= "Productos AS p, "
        query &= "Productos_Rubros AS pr, "
        query &= "Productos_Marcas AS pm "
        query &= "WHERE irt.fk_id_remito_transito = rt.id_remito_transito "
        query &= "AND irt.id_item_remito_transito = pirt.fk_id_item_remito_transito "
        ' These WHERE equalities act as inner joins. An item whose product has no matching brand
        ' or category row is left out of the listing.
        query &= "AND pirt.fk_id_producto = p.id_producto "
        query &= "AND p.fk_id_producto_marca = pm.id_producto_marca "
        query &= "AND p.fk_id_producto_rubro = pr.id_producto_rubro "
        If idRubro <> 0 Then
            query &= "AND p.fk_id_producto_rubro = " & idRubro & " "
        End If
        If idMarca <> 0 Then
            query &= "AND p.fk_id_producto_marca = " & idMarca & " "
        End If
        If FiltroProducto <> "" Then
            ' Doubling single quotes keeps the user text inside the SQL literal. The % on both
            ' sides makes ILIKE a case-insensitive contains match, so "ana" matches "Mariana" in
            ' either description or code.
            FiltroProducto = "%" & FiltroProducto.Replace("'", "''") & "%"
            query &= "AND ((p.des_producto ILIKE '" & FiltroProducto & "') "
            query &= "OR (p.cod_producto ILIKE '" & FiltroProducto & "')) "
        End If
        If FiltroDestinatario <> "" Then
            FiltroDestinatario = "%" & FiltroDestinatario.Replace("'", "''") & "%"
            query &= "AND (rt.des_destinatario_remito_transito ILIKE '" & FiltroDestinatario & "') "
        End If
        If FiltroNroRemitoTransito <> "" Then
            ' A remito-number filter that esNumero rejects is ignored rather than returning no
            ' rows. The match is on nro_remito_transito only, not on the branch number.
            If util.esNumero(FiltroNroRemitoTransito) Then
                query &= "AND (rt.nro_remito_transito = " & FiltroNroRemitoTransito & ") "
            End If
        End If
        ' Dates apply only when both are given; one alone is ignored. The range runs from 00:00:00
        ' of the first day to 23:59:59 of the last, so both end days are fully included.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (rt.fec_remito_transito BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        query &= "ORDER BY rt.fec_remito_transito"
        Dim devolver As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
        Return devolver
    End Function

    ''' <summary>
    ''' These accessors read the current row of the result left in conPostgreSQL by the latest
    ''' consultas call, converting the field to Long or Double. primero and siguiente move through
    ''' that result.
    ''' </summary>
    Public Function getid_item_remito_transito() As Long
        Return conPostgreSQL.getCampo("id_item_remito_transito")
    End Function

    Public Function getcan_item_remito_transito() As Double
        Return conPostgreSQL.getCampo("can_item_remito_transito")
    End Function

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
        Return conPostgreSQL.TotalFilas()
    End Function

End Class
