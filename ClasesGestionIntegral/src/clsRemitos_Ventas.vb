' Builds and runs PostgreSQL queries over sales delivery notes (Remitos_Ventas) through the shared
' conPostgreSQL object, which each query method replaces with a fresh connection. MaximoValor and
' getPuntosDeVenta leave their rows inside conPostgreSQL, and the accessors further down read or
' move through those rows, so one of those two methods must run before them. The two DataSet
' methods return results directly: one is a filtered list with item counts and delivery details,
' the other totals item cost for each note of a given project number.
Imports ClasesConexionGestionIntegral

Public Class clsRemitos_Ventas

    ''' <summary>
    ''' Holds the SQL text being assembled; each query method overwrites it from scratch.
    ''' </summary>
    Dim query As String
    Dim Util As New clsUtilidades

    Public Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' On an empty table MAX still yields one row, with a NULL value.
        query = "SELECT MAX(id_remito_venta) AS id_remito_venta FROM Remitos_Ventas"
        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        ' The field is read after closeConection, from the result that consultas left in
        ' conPostgreSQL.
        Return conPostgreSQL.getCampo("id_remito_venta")
    End Function

    ''' <summary>
    ''' Leaves one row per distinct branch number in conPostgreSQL; walk them with primero,
    ''' siguiente and getnro_suc_remito_venta.
    ''' </summary>
    Public Sub getPuntosDeVenta()
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "rv.nro_suc_remito_venta "
        query &= "FROM Remitos_Ventas AS rv "
        query &= "GROUP BY "
        query &= "rv.nro_suc_remito_venta"

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()
    End Sub

    Public Function getRemitos_Ventas_DataSet(Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal FiltroNroRemitoVenta As String = "", Optional ByVal FiltroCliente As String = "", Optional ByVal MostrarSoloAnulados As Boolean = False, Optional ByVal idDeposito As Long = 0, Optional ByVal incluirEnStock As String = "", Optional ByVal FiltroTexto As String = "", Optional ByVal strEstado As String = "") As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' The Finally closes the connection even when a filter step or the query throws, for
        ' example when CDate cannot parse a date.
        Try

        query = "SELECT "
        query &= "rv.id_remito_venta AS ""ID"", "
        query &= "rv.fec_remito_venta AS ""Fecha"", "
        ' Left-pads the branch to four digits and the number to eight, so branch 3 and number 125
        ' show as 0003-00000125.
        query &= "(((repeat('0', 4 - length(text(rv.nro_suc_remito_venta))) || rv.nro_suc_remito_venta) "
        query &= "|| '-') || "
        query &= "repeat('0', 8 - length(text(rv.nro_remito_venta)))) || rv.nro_remito_venta AS ""Remito"", "
        ' Items_Remitos_Ventas is an inner join, so a note with no items never appears, and COUNT
        ' gives each note's item total once the rows are grouped.
        query &= "COUNT(irv.id_item_remito_venta) AS ""Items"", "
        query &= "c.raz_soc_cliente AS ""Cliente"", "
        ' In PostgreSQL a NULL in any part of this || chain makes the whole address NULL, not just
        ' shorter.
        query &= "TRIM( "
        query &= "cd.des_cliente_domicilio "
        query &= "|| ' ' ||  "
        query &= "cd.calle_cliente  "
        query &= "|| ' ' ||  "
        query &= "cd.nro_casa_cliente "
        query &= "|| ' ' ||  "
        query &= "cd.loc_cliente "
        query &= "|| ' ' ||  "
        query &= "p.des_provincia "
        query &= ") "
        query &= "AS ""Domicilio"", "
        query &= "rv.estado_remito_venta AS ""Estado"", "
        query &= "pd.des_producto_deposito AS ""Depósito"", "
        query &= "rv.descuenta_stock as ""Stock"", "
        query &= "rv.es_ingreso AS ""Ingreso"", "
        query &= "rv.valor_declarado AS ""Valor Declarado"", "
        query &= "rv.cantidad_bultos AS ""Cant. Bultos"", "
        query &= "rv.tipo_bulto_remito_venta AS ""Tipo Bultos"", "
        ' Two scalar subqueries give the carrier's name and phone; with no matching carrier both
        ' are NULL and so is the whole column.
        query &= "(SELECT t.des_transporte "
        query &= "FROM Transportes AS t "
        query &= "WHERE t.id_transporte = rv.fk_id_transporte) "
        query &= "|| ' - ' || "
        query &= "(SELECT t.tel_transporte "
        query &= "FROM Transportes AS t "
        query &= "WHERE t.id_transporte = rv.fk_id_transporte) "
        query &= "AS ""Transporte"", "
        query &= "rv.orden_compra_remito_venta AS ""Orden Compra"", "
        query &= "rv.obs_remito_venta AS ""Observaciones"", "
        query &= "o.des_operario AS ""Usuario"" "
        query &= "FROM Remitos_Ventas AS rv, "
        query &= "Items_Remitos_Ventas AS irv, "
        query &= "Productos_Depositos AS pd, "
        query &= "Operarios AS o, "
        query &= "Clientes AS c, "
        query &= "Clientes_Domicilios AS cd, "
        query &= "provincias AS p "
        query &= "WHERE rv.fk_id_cliente = c.id_cliente "
        query &= "AND irv.fk_id_remito_venta = rv.id_remito_venta "
        query &= "AND rv.fk_id_cliente_domicilio = cd.id_cliente_domicilio "
        query &= "AND rv.fk_id_operario = o.id_operario "
        query &= "AND rv.fk_id_producto_deposito = pd.id_producto_deposito "
        query &= "AND cd.fk_id_provincia = p.id_provincia "

        ' Exact match on the state; quotes are doubled so the value stays inside the literal.
        If strEstado <> "" Then
            query &= "AND (rv.estado_remito_venta = '" & Replace(strEstado, "'", "''") & "') "
        End If

        If FiltroTexto <> "" Then
            ' The same pattern is tested against seven columns; the numeric branch and number are
            ' cast with text() so ILIKE can match partial digits, e.g. "12" finds number 3125.
            FiltroTexto = "%" & Replace(FiltroTexto, "'", "''") & "%"
            query &= "AND ((text(rv.nro_suc_remito_venta) ILIKE '" & FiltroTexto & "') "
            query &= "OR (text(rv.nro_remito_venta) ILIKE '" & FiltroTexto & "') "
            query &= "OR (rv.obs_remito_venta ILIKE '" & FiltroTexto & "') "
            query &= "OR (rv.orden_compra_remito_venta ILIKE '" & FiltroTexto & "') "
            query &= "OR (pd.des_producto_deposito ILIKE '" & FiltroTexto & "') "
            query &= "OR (c.raz_soc_cliente ILIKE '" & FiltroTexto & "') "
            query &= "OR (c.nom_fan_cliente ILIKE '" & FiltroTexto & "')) "
        End If

        If incluirEnStock <> "" Then
            Select Case incluirEnStock
                Case "NO"
                    query &= "AND rv.descuenta_stock = False "
                Case "SI"
                    query &= "AND rv.descuenta_stock = True "
                Case "TODOS"
                Case ""
            End Select

        End If


        ' Zero means every deposit.
        If idDeposito <> 0 Then query &= "AND rv.fk_id_producto_deposito = " & idDeposito & " "

        ' Combined with AND, so together with a strEstado other than ANULADO the result is empty.
        If MostrarSoloAnulados = True Then
            query &= "AND rv.estado_remito_venta = 'ANULADO' "
        End If

        If FiltroCliente <> "" Then
            ' Doubling quotes keeps the text inside the SQL literal, and the percent signs make
            ' ILIKE a case-insensitive substring match on either client name.
            FiltroCliente = "%" & Replace(FiltroCliente, "'", "''") & "%"
            query &= "AND ((c.raz_soc_cliente ILIKE '" & FiltroCliente & "') "
            query &= "OR (c.nom_fan_cliente ILIKE '" & FiltroCliente & "')) "
        End If

        If FiltroNroRemitoVenta <> "" Then
            ' A non-numeric number filter is silently ignored rather than failing the query.
            If Util.esNumero(FiltroNroRemitoVenta) Then
                query &= "AND (rv.nro_remito_venta = " & FiltroNroRemitoVenta & ") "
            End If
        End If

        ' The range applies only when both ends are given; each is widened to its whole day,
        ' 00:00:00 on the first to 23:59:59 on the last.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (rv.fec_remito_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        ' Repeats the selected expressions so the item rows collapse into one row per note for
        ' COUNT; a change to a select expression above must be made here too.
        query &= "GROUP BY "
        query &= "rv.id_remito_venta, "
        query &= "rv.fec_remito_venta, "
        query &= "(((repeat('0', 4 - length(text(rv.nro_suc_remito_venta))) || rv.nro_suc_remito_venta) "
        query &= "|| '-') || "
        query &= "repeat('0', 8 - length(text(rv.nro_remito_venta)))) || rv.nro_remito_venta, "
        query &= "c.raz_soc_cliente, "
        query &= "TRIM( "
        query &= "cd.des_cliente_domicilio "
        query &= "|| ' ' ||  "
        query &= "cd.calle_cliente  "
        query &= "|| ' ' ||  "
        query &= "cd.nro_casa_cliente "
        query &= "|| ' ' ||  "
        query &= "cd.loc_cliente "
        query &= "|| ' ' ||  "
        query &= "p.des_provincia "
        query &= "), "
        query &= "rv.estado_remito_venta, "
        query &= "pd.des_producto_deposito, "
        query &= "rv.descuenta_stock, "
        query &= "rv.valor_declarado, "
        query &= "rv.cantidad_bultos, "
        query &= "rv.tipo_bulto_remito_venta, "
        query &= "(SELECT t.des_transporte "
        query &= "FROM Transportes AS t "
        query &= "WHERE t.id_transporte = rv.fk_id_transporte) "
        query &= "|| ' - ' || "
        query &= "(SELECT t.tel_transporte "
        query &= "FROM Transportes AS t "
        query &= "WHERE t.id_transporte = rv.fk_id_transporte), "
        query &= "rv.orden_compra_remito_venta, "
        query &= "rv.obs_remito_venta, "
        query &= "o.des_operario  "
        query &= "ORDER BY rv.fec_remito_venta"

        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(query)

        Return ds
        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function

    ''' <summary>
    ''' Reads from whatever result the last query left in conPostgreSQL; the column exists only
    ''' after MaximoValor.
    ''' </summary>
    Public Function getid_remito_venta() As Long
        Return conPostgreSQL.getCampo("id_remito_venta")
    End Function

    ''' <summary>
    ''' The column exists only after getPuntosDeVenta.
    ''' </summary>
    Public Function getnro_suc_remito_venta() As Integer
        Return conPostgreSQL.getCampo("nro_suc_remito_venta")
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
        Return conPostgreSQL.TotalFilas
    End Function

    ''' <summary>
    ''' Unlike the list above, this query takes no text filters; the project number is an Integer,
    ''' so only digits reach the SQL.
    ''' </summary>
    Public Function getRemitos_Ventas_Por_Proyecto_DataSet(ByVal NroProyecto As Integer) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "rv.id_remito_venta AS ""ID"", "
        query &= "rv.fec_remito_venta AS ""Fecha"", "
        query &= "(((repeat('0', 4 - length(text(rv.nro_suc_remito_venta))) || rv.nro_suc_remito_venta) "
        query &= "|| '-') || "
        query &= "repeat('0', 8 - length(text(rv.nro_remito_venta)))) || rv.nro_remito_venta AS ""Remito"", "
        ' Sums cost times quantity over each note's items, e.g. items of 2 × 10.5 and 1 × 4 give
        ' 25.
        query &= "SUM(irv.costo_item_remito_venta * irv.can_item_remito_venta) AS ""Costo"", "
        query &= "rv.orden_compra_remito_venta AS ""Orden Compra"", "
        query &= "rv.obs_remito_venta AS ""Observaciones"", "
        query &= "o.des_operario AS ""Usuario"" "
        query &= "FROM Remitos_Ventas AS rv, "
        query &= "Items_Remitos_Ventas AS irv, "
        query &= "Productos_Depositos AS pd, "
        query &= "Operarios AS o, "
        ' Clientes is joined but not selected, so notes whose client row is absent are left out.
        query &= "Clientes AS c "
        query &= "WHERE irv.fk_id_remito_venta = rv.id_remito_venta "
        query &= "AND rv.fk_id_cliente = c.id_cliente "
        query &= "AND rv.fk_id_operario = o.id_operario "
        query &= "AND rv.fk_id_producto_deposito = pd.id_producto_deposito "
        query &= "AND rv.nro_proyecto = " & NroProyecto & " "
        query &= "GROUP BY "
        query &= "rv.id_remito_venta, "
        query &= "rv.fec_remito_venta, "
        query &= "(((repeat('0', 4 - length(text(rv.nro_suc_remito_venta))) || rv.nro_suc_remito_venta) "
        query &= "|| '-') || "
        query &= "repeat('0', 8 - length(text(rv.nro_remito_venta)))) || rv.nro_remito_venta, "
        query &= "rv.orden_compra_remito_venta, "
        query &= "rv.obs_remito_venta, "
        query &= "o.des_operario "
        query &= "ORDER BY rv.fec_remito_venta"

        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

        Return ds
    End Function

End Class
