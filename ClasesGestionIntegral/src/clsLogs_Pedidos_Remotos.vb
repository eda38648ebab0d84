Imports ClasesConexionGestionIntegral

Public Class clsLogs_Pedidos_Remotos
    Private query As String

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Empty arguments skip their filter. The date range applies only when both dates are
    ''' given, so one date alone is ignored.
    ''' </summary>
    Public Function getLogs_DataSet(Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal FiltroTipo As String = "", Optional ByVal FiltroCliente As String = "") As DataSet
        'Se abre la conexion a la base
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        'Se crea la consulta para traer los logs
        query = "SELECT "
        query &= "lpr.id_log_pedido_remoto AS ""ID"", "
        query &= "lpr.fec_log AS ""Fecha"", "
        query &= "lpr.tipo_log AS ""Tipo"", "
        query &= "c.raz_soc_cliente AS ""Cliente"" "
        query &= "FROM log_pedidos_remotos AS lpr, "
        query &= "Clientes AS c "
        ' The comma join with this condition acts as an inner join, so logs whose client row
        ' does not exist are left out.
        query &= "WHERE lpr.fk_id_cliente = c.id_cliente "

        'Aplico el filtro por Tipo de Log
        If FiltroTipo <> "" Then
            ' Quotes are doubled so the value stays inside the literal, and the surrounding %
            ' makes ILIKE a case-insensitive substring match.
            FiltroTipo = "%" & Replace(FiltroTipo, "'", "''") & "%"
            query &= "AND (lpr.tipo_log ILIKE '" & FiltroTipo & "') "
        End If

        'Aplico el filtro por Cliente
        If FiltroCliente <> "" Then
            FiltroCliente = "%" & Replace(FiltroCliente, "'", "''") & "%"
            query &= "AND (c.raz_soc_cliente ILIKE '" & FiltroCliente & "') "
        End If


        'Le Doy el formato a las fechas
        If fechaDesde <> "" And fechaHasta <> "" Then
            ' Each end covers a whole day, from midnight of the first day to the last full
            ' second of the last day.
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (lpr.fec_log BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        'Agrego el Orden
        query &= "ORDER BY lpr.fec_log"

        getLogs_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()
    End Function

End Class
