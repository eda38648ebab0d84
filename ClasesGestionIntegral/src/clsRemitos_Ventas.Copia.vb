''' <summary>
''' Reads sales delivery notes from PostgreSQL using the same pattern as the purchase notes: each
''' query method assigns a new conPostgreSQL, opens it, runs its SQL and closes it.
''' getRemitos_Ventas_DataSet returns a DataSet built from up to nine optional filters, and
''' MaximoValor returns a single value. getPuntosDeVenta instead leaves its rows on conPostgreSQL
''' for the cursor methods at the end of the class. Those cursor methods read whatever conPostgreSQL
''' last loaded, so they only make sense after the query that produced their columns.
''' </summary>
Public Class clsRemitos_Ventas
    Private query As String
    Private util As New clsUtilidades

    ''' <summary>
    ''' Returns the highest id_remito_venta, read through getCampo after closeConection.
    ''' </summary>
    Public Function MaximoValor() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT MAX(id_remito_venta) AS id_remito_venta " +
                "FROM Remitos_Ventas"

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        Return conPostgreSQL.getCampo("id_remito_venta")
    End Function

    ''' <summary>
    ''' Loads one row per distinct branch number, to be walked with primero, siguiente and
    ''' getnro_suc_remito_venta.
    ''' </summary>
    Public Sub getPuntosDeVenta()
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT " +
                "rv.nro_suc_remito_venta " +
                "FROM Remitos_Ventas AS rv " +
                "GROUP BY " +
                "rv.nro_suc_remito_venta"

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
    End Sub

    ''' <summary>
    ''' A filter left at its default of "", 0 or False adds nothing. Active filters are ANDed
    ''' together, so strEstado and MostrarSoloAnulados, or FiltroTexto and FiltroCliente, narrow the
    ''' result jointly.
    ''' </summary>
    Public Function getRemitos_Ventas_DataSet(
                                        Optional fechaDesde As String = "",
                                        Optional fechaHasta As String = "",
                                        Optional FiltroNroRemitoVenta As String = "",
                                        Optional FiltroCliente As String = "",
                                        Optional MostrarSoloAnulados As Boolean = False,
                                        Optional idDeposito As Int64 = 0,
                                        Optional incluirEnStock As String = "",
                                        Optional FiltroTexto As String = "",
                                        Optional strEstado As String = ""
                                       ) As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' Remito is zero-padded to four and eight digits. Branch 3 gives repeat('0', 4 - 1) || 3 =
        ' "0003" and number 125 gives "00000125", so the result is "0003-00000125". With ||, a
        ' NULL address part or a missing transport row makes the whole Domicilio or Transporte
        ' value NULL, and TRIM only strips the outer spaces. The six tables are joined through
        ' WHERE equalities, so a note missing any linked row is left out.
        query = "SELECT " +
                "rv.id_remito_venta AS ""ID"", " +
                "rv.fec_remito_venta AS ""Fecha"", " +
                "(((repeat('0', 4 - length(text(rv.nro_suc_remito_venta))) || rv.nro_suc_remito_venta) " +
                "|| '-') || " +
                "repeat('0', 8 - length(text(rv.nro_remito_venta)))) || rv.nro_remito_venta AS ""Remito"", " +
                "c.raz_soc_cliente AS ""Cliente"", " +
                "TRIM( " +
                "cd.des_cliente_domicilio " +
                "|| ' ' ||  " +
                "cd.calle_cliente  " +
                "|| ' ' ||  " +
                "cd.nro_casa_cliente " +
                "|| ' ' ||  " +
                "cd.loc_cliente " +
                "|| ' ' ||  " +
                "p.des_provincia " +
                ") " +
                "AS ""Domicilio"", " +
                "rv.estado_remito_venta AS ""Estado"", " +
                "pd.des_producto_deposito AS ""Depósito"", " +
                "rv.descuenta_stock as ""Stock"", " +
                "rv.valor_declarado AS ""Valor Declarado"", " +
                "rv.cantidad_bultos AS ""Cant. Bultos"", " +
                "rv.tipo_bulto_remito_venta AS ""Tipo Bultos"", " +
                "(SELECT t.des_transporte " +
                "FROM Transportes AS t " +
                "WHERE t.id_transporte = rv.fk_id_transporte) " +
                "|| ' - ' || " +
                "(SELECT t.tel_transporte " +
                "FROM Transportes AS t " +
                "WHERE t.id_transporte = rv.fk_id_transporte) " +
                "AS ""Transporte"", " +
                "rv.orden_compra_remito_venta AS ""Orden Compra"", " +
                "rv.obs_remito_venta AS ""Observaciones"", " +
                "o.des_operario AS ""Usuario"" " +
                "FROM Remitos_Ventas AS rv, " +
                "Productos_Depositos AS pd, " +
                "Operarios AS o, " +
                "Clientes AS c, " +
                "Clientes_Domicilios AS cd, " +
                "provincias AS p " +
                "WHERE rv.fk_id_cliente = c.id_cliente " +
                "AND rv.fk_id_cliente_domicilio = cd.id_cliente_domicilio " +
                "AND rv.fk_id_operario = o.id_operario " +
                "AND rv.fk_id_producto_deposito = pd.id_producto_deposito " +
                "AND cd.fk_id_provincia = p.id_provincia "

        If strEstado <> "" Then
            ' Quotes are doubled so the state value stays inside the SQL literal.
            query = query + "AND (rv.estado_remito_venta = '" & Replace(strEstado, "'", "''") & "') "
        End If

        ' Matches the text anywhere, ignoring case, across the branch and note numbers (cast with
        ' text()), observations, purchase order, depot name and both client names. A hit in any
        ' one of them keeps the row.
        If FiltroTexto <> "" Then
            FiltroTexto = "%" + Replace(FiltroTexto, "'", "''") + "%"
            query = query + "AND ((text(rv.nro_suc_remito_venta) ILIKE '" & FiltroTexto & "') "
            query = query + "OR (text(rv.nro_remito_venta) ILIKE '" & FiltroTexto & "') "
            query = query + "OR (rv.obs_remito_venta ILIKE '" & FiltroTexto & "') "
            query = query + "OR (rv.orden_compra_remito_venta ILIKE '" & FiltroTexto & "') "
            query = query + "OR (pd.des_producto_deposito ILIKE '" & FiltroTexto & "') "
            query = query + "OR (c.raz_soc_cliente ILIKE '" & FiltroTexto & "') "
            query = query + "OR (c.nom_fan_cliente ILIKE '" & FiltroTexto & "')) "
        End If

        If incluirEnStock <> "" Then
            Select Case incluirEnStock
                Case "NO"
                    query = query + "AND rv.descuenta_stock = False "
                Case "SI"
                    query = query + "AND rv.descuenta_stock = True "
                Case "TODOS"

                Case ""

            End Select
        End If

        If idDeposito <> 0 Then
            query = query + "AND rv.fk_id_producto_deposito = " & idDeposito & " "
        End If

        If MostrarSoloAnulados = True Then
            query = query + "AND rv.estado_remito_venta = 'ANULADO' "
        End If

        If FiltroCliente <> "" Then
            FiltroCliente = "%" + Replace(FiltroCliente, "'", "''") + "%"
            query = query + "AND ((c.raz_soc_cliente ILIKE '" & FiltroCliente & "') "
            query = query + "OR (c.nom_fan_cliente ILIKE '" & FiltroCliente & "')) "
        End If

        If FiltroNroRemitoVenta <> "" Then
            ' Non-numeric note numbers are skipped without error.
            If util.esNumero(FiltroNroRemitoVenta) = True Then
                query = query + "AND (rv.nro_remito_venta = " & FiltroNroRemitoVenta & ") "
            End If
        End If

        ' Both dates are needed, and one alone is ignored. The range covers the first day from
        ' 00:00:00 through the last day up to 23:59:59.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query = query + "AND (rv.fec_remito_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        query = query +
                "ORDER BY rv.fec_remito_venta"

        Dim Ds_Datos As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
        Return Ds_Datos
    End Function

    Public Function getid_remito_venta() As Int64
        Return conPostgreSQL.getCampo("id_remito_venta")
    End Function

    Public Function getnro_suc_remito_venta() As Int32
        Return conPostgreSQL.getCampo("nro_suc_remito_venta")
    End Function

    ''' <summary>
    ''' Advances over the last result loaded into conPostgreSQL.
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

    ''' <summary>
    ''' Row count of that same last result.
    ''' </summary>
    Public Function CantidadRegistros() As Int64
        Return conPostgreSQL.TotalFilas
    End Function
End Class
