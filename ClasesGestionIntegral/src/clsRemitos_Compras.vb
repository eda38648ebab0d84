' Builds and runs PostgreSQL queries over purchase delivery notes (Remitos_Compras) through the
' shared conPostgreSQL object, which each query method replaces with a fresh connection.
' MaximoValor and getPuntosDeCompra leave their result inside conPostgreSQL, and the accessors
' below read or move through that result, so one of those methods must run first.
' getRemitos_Compras_DataSet instead returns a DataSet filtered by its optional arguments.
Imports ClasesConexionGestionIntegral

Public Class clsRemitos_Compras

    ''' <summary>
    ''' Holds the SQL text being assembled; each query method overwrites it from scratch.
    ''' </summary>
    Dim query As String
    Dim util As New clsUtilidades

    Public Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' On an empty table MAX still yields one row, with a NULL value.
        query = "SELECT MAX(id_remito_compra) AS id_remito_compra FROM Remitos_Compras"
        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        ' The field is read after closeConection, from the result that consultas left in
        ' conPostgreSQL.
        Return conPostgreSQL.getCampo("id_remito_compra")
    End Function

    ''' <summary>
    ''' Leaves one row per distinct branch number in conPostgreSQL; walk them with primero,
    ''' siguiente and getnro_suc_remito_compra.
    ''' </summary>
    Public Sub getPuntosDeCompra()
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "rc.nro_suc_remito_compra "
        query &= "FROM Remitos_Compras AS rc "
        query &= "GROUP BY "
        query &= "rc.nro_suc_remito_compra"

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()
    End Sub

    Public Function getRemitos_Compras_DataSet(Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal FiltroNroRemitoCompra As String = "", Optional ByVal FiltroProveedor As String = "", Optional ByVal idDeposito As Long = 0) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' The Finally closes the connection even when a filter step or the query throws, for
        ' example when CDate cannot parse a date.
        Try

        query = "SELECT "
        query &= "rc.id_remito_compra AS ""ID"", "
        query &= "rc.fec_remito_compra AS ""Fecha"", "
        ' Branch and number are joined without padding, so branch 3 and number 125 show as 3-125.
        query &= "(CAST(rc.nro_suc_remito_compra AS VARCHAR(4)) || '-' || CAST(rc.nro_remito_compra AS VARCHAR(8))) AS ""Remito"", "
        query &= "p.raz_soc_proveedor AS ""Proveedor"", "
        query &= "rc.obs_remito_compra AS ""Observaciones"", "
        query &= "pd.des_producto_deposito AS ""Depósito"", "
        query &= "rc.estado_remito_compra AS ""Estado"" "
        query &= "FROM Remitos_Compras AS rc, "
        query &= "Productos_Depositos AS pd, "
        query &= "Proveedores AS p "
        query &= "WHERE rc.fk_id_proveedor = p.id_proveedor "
        query &= "AND rc.fk_id_producto_deposito = pd.id_producto_deposito "

        ' Zero means every deposit.
        If idDeposito <> 0 Then query &= "AND rc.fk_id_producto_deposito = " & idDeposito & " "

        If FiltroProveedor <> "" Then
            ' Doubling quotes keeps the text inside the SQL literal, and the percent signs make
            ' ILIKE a case-insensitive substring match on either supplier name.
            FiltroProveedor = "%" & Replace(FiltroProveedor, "'", "''") & "%"
            query &= "AND ((p.raz_soc_proveedor ILIKE '" & FiltroProveedor & "') "
            query &= "OR (p.nom_fan_proveedor ILIKE '" & FiltroProveedor & "')) "
        End If

        If FiltroNroRemitoCompra <> "" Then
            ' A non-numeric number filter is silently ignored rather than failing the query.
            If util.esNumero(FiltroNroRemitoCompra) Then
                query &= "AND (rc.nro_remito_compra = " & FiltroNroRemitoCompra & ") "
            End If
        End If

        ' The range applies only when both ends are given; each is widened to its whole day,
        ' 00:00:00 on the first to 23:59:59 on the last.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (rc.fec_remito_compra BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        query &= "ORDER BY rc.fec_remito_compra"

        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(query)

        Return ds
        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function

    Public Function getid_remito_compra() As Long
        Return conPostgreSQL.getCampo("id_remito_compra")
    End Function

    Public Function getnro_suc_remito_compra() As Integer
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

    Public Function CantidadRegistros() As Long
        Return conPostgreSQL.TotalFilas
    End Function

End Class
