''' <summary>
''' Reads purchase delivery notes from PostgreSQL. Each query method assigns a new conPostgreSQL,
''' opens it, runs its SQL and closes it. MaximoValor and getRemitos_Compras_DataSet return their
''' result directly, while getPuntosDeCompra leaves its rows on conPostgreSQL for the cursor methods
''' at the end of the class. Those cursor methods read whatever conPostgreSQL last loaded, so they
''' must follow the query whose columns they read.
''' </summary>
Public Class clsRemitos_Compras
    Private query As String
    Private util As New clsUtilidades


    ''' <summary>
    ''' Returns the highest id_remito_compra, read with getCampo after closeConection.
    ''' </summary>
    Public Function MaximoValor() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT MAX(id_remito_compra) AS id_remito_compra " +
                "FROM Remitos_Compras"

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        Return conPostgreSQL.getCampo("id_remito_compra")
    End Function

    ''' <summary>
    ''' Loads one row per distinct branch number, to be read afterwards with estaVacio, primero,
    ''' siguiente and getnro_suc_remito_compra.
    ''' </summary>
    Public Sub getPuntosDeCompra()
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT " +
                "rc.nro_suc_remito_compra " +
                "FROM Remitos_Compras AS rc " +
                "GROUP BY " +
                "rc.nro_suc_remito_compra"

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
    End Sub

    ''' <summary>
    ''' An empty string or zero leaves that filter out, and each active filter adds one more AND
    ''' condition.
    ''' </summary>
    Public Function getRemitos_Compras_DataSet(
                                                Optional fechaDesde As String = "",
                                                Optional fechaHasta As String = "",
                                                Optional FiltroNroRemitoCompra As String = "",
                                                Optional FiltroProveedor As String = "",
                                                Optional idDeposito As Int64 = 0
                                               ) As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' The comma-separated FROM with equality conditions acts as inner joins, so a note whose
        ' supplier or depot row is missing is not listed. Remito is not zero-padded: branch 3 and
        ' number 125 give "3-125".
        query = "SELECT " +
                "rc.id_remito_compra AS ""ID"", " +
                "rc.fec_remito_compra AS ""Fecha"", " +
                "(CAST(rc.nro_suc_remito_compra AS VARCHAR(4)) || '-' || CAST(rc.nro_remito_compra AS VARCHAR(8))) AS ""Remito"", " +
                "p.raz_soc_proveedor AS ""Proveedor"", " +
                "rc.obs_remito_compra AS ""Observaciones"", " +
                "pd.des_producto_deposito AS ""Depósito"", " +
                "rc.estado_remito_compra AS ""Estado"" " +
                "FROM Remitos_Compras AS rc, " +
                "Productos_Depositos AS pd, " +
                "Proveedores AS p " +
                "WHERE rc.fk_id_proveedor = p.id_proveedor " +
                "AND rc.fk_id_producto_deposito = pd.id_producto_deposito "

        If idDeposito <> 0 Then
            query = query + "AND rc.fk_id_producto_deposito = " & idDeposito & " "
        End If

        ' Single quotes are doubled so the text stays inside the SQL literal, and the % on both
        ' sides lets ILIKE match it anywhere in either name, ignoring case.
        If FiltroProveedor <> "" Then
            FiltroProveedor = "%" + Replace(FiltroProveedor, "'", "''") + "%"
            query = query + "AND ((p.raz_soc_proveedor ILIKE '" & FiltroProveedor & "') "
            query = query + "OR (p.nom_fan_proveedor ILIKE '" & FiltroProveedor & "')) "
        End If

        If FiltroNroRemitoCompra <> "" Then
            ' A non-numeric note number is dropped without error.
            If util.esNumero(FiltroNroRemitoCompra) = True Then
                query = query + "AND (rc.nro_remito_compra = " & FiltroNroRemitoCompra & ") "
            End If
        End If

        ' Both dates are needed; with only one, no date filter is applied. The range runs from
        ' 00:00:00 on the first day to 23:59:59 on the last, so the whole last day is included.
        If fechaDesde <> "" And fechaHasta <> "" Then
            Try
                fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
                fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            Catch
                ' Closes the connection before rethrowing when CDate cannot parse a date.
                conPostgreSQL.closeConection()
                Throw
            End Try
            query = query + "AND (rc.fec_remito_compra BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        query = query +
                "ORDER BY rc.fec_remito_compra"

        Dim Ds_Datos As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
        Return Ds_Datos
    End Function

    Public Function getid_remito_compra() As Int64
        Return conPostgreSQL.getCampo("id_remito_compra")
    End Function

    Public Function getnro_suc_remito_compra() As Int32
        Return conPostgreSQL.getCampo("nro_suc_remito_compra")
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

    ''' <summary>
    ''' Row count of the last result loaded into conPostgreSQL.
    ''' </summary>
    Public Function CantidadRegistros() As Int64
        Return conPostgreSQL.TotalFilas
    End Function
End Class
