' Reads cheque transfers between cajas. cajas_transferencias_cheques is joined to cheques by
' fk_id_cheque, so each transfer's amount is the cheque's imp_cheque. Two methods sum those
' amounts. One sums over an optional date range, and the other sums before a given date with
' optional origin and destination filters. getCajas_Transferencias_Cheques_DataSet lists the
' transfers with bank, user and caja names. Each query replaces the shared conPostgreSQL object,
' and the cursor helpers at the end act on the last query run through it.
Imports ClasesConexionGestionIntegral

Public Class clsCajas_Transferencias_Cheques
    Private query As String
    Dim util As New clsUtilidades
    Public Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' The alias is quoted so PostgreSQL keeps its mixed case, matching the name passed to
        ' getCampo.
        query = "SELECT MAX(id_caja_transferencia_cheque) AS ""idCajaTransferenciaCheque"" FROM cajas_transferencias_cheques"

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        Return conPostgreSQL.getCampo("idCajaTransferenciaCheque")
    End Function

    Public Function traerImporteCajas_Transferencias_Cheques(Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "") As Double
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT SUM(c.imp_cheque) AS ""Importe"" "
        query = query & "FROM cajas_transferencias_cheques AS ctc, "
        query = query & "cheques AS c "
        query = query & "WHERE ctc.fk_id_cheque = c.id_cheque "

        ' The range applies only when both bounds are given. With one bound alone, the range is
        ' ignored and all transfers are summed.
        If fechaDesde <> "" And fechaHasta <> "" Then
            ' CDate parses the text with the current culture, and Format rewrites it as
            ' yyyy-MM-dd. The range is widened to run from midnight on the first day to 23:59:59
            ' on the last day.
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"

            query = query & "AND (ctc.fec_caja_transferencia_cheque BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        conPostgreSQL.consultas(query)

        ' A SUM with no matching rows still returns one row holding NULL, so the value goes
        ' through util.obtenerNumeroNoNulo. The 0 branch covers an empty result.
        If Not conPostgreSQL.estaVacio() Then
            traerImporteCajas_Transferencias_Cheques = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporteCajas_Transferencias_Cheques = 0
        End If
        conPostgreSQL.closeConection()
    End Function


    Public Function traerImporteCajas_Transferencias_Cheques_HastaFecha(ByVal fechaHasta As String, Optional ByVal FiltroIDCajaDestino As Int64 = 0, Optional ByVal FiltroIDCajaOrigen As Int64 = 0) As Double
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT SUM(c.imp_cheque) AS ""Importe"" "
        query = query & "FROM cajas_transferencias_cheques AS ctc, "
        query = query & "cheques AS c "
        query = query & "WHERE ctc.fk_id_cheque = c.id_cheque "
        ' A filter of 0 means no filter. Both filters may be set to sum the transfers between one
        ' pair of cajas.
        If FiltroIDCajaDestino <> 0 Then
            query = query & "AND ctc.fk_id_caja_destino = " & FiltroIDCajaDestino & " "
        End If
        If FiltroIDCajaOrigen <> 0 Then
            query = query & "AND ctc.fk_id_caja_origen = " & FiltroIDCajaOrigen & " "
        End If

        ' Unlike the ranged sum, this bound is strict. Transfers dated on fechaHasta itself are
        ' excluded, so the total runs up to the start of that day.
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"
        query = query & "AND (ctc.fec_caja_transferencia_cheque < '" & fechaHasta & "') "

        conPostgreSQL.consultas(query)

        If Not conPostgreSQL.estaVacio() Then
            traerImporteCajas_Transferencias_Cheques_HastaFecha = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporteCajas_Transferencias_Cheques_HastaFecha = 0
        End If
        conPostgreSQL.closeConection()
    End Function

    Public Function getCajas_Transferencias_Cheques_DataSet(Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal FiltroIDCajaDestino As Int64 = 0, Optional ByVal FiltroIDCajaOrigen As Int64 = 0, Optional ByVal FiltroDetalle As String = "") As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query = query & "ctc.id_caja_transferencia_cheque AS ""ID"", "
        query = query & "ctc.fec_caja_transferencia_cheque AS ""Fecha"", "
        query = query & "c.id_cheque AS ""IDCheque"", "
        query = query & "c.imp_cheque AS ""Importe"", "
        query = query & "c.nro_cheque AS ""Número"", "
        query = query & "b.des_banco AS ""Banco"", "
        query = query & "o.des_operario AS ""Usuario"", "
        query = query & "ctc.obs_caja_transferencia_cheque AS ""Observaciones"", "
        ' Inside these subqueries, c means cajas and shadows the outer cheques alias, while ctc
        ' still refers to the outer transfer row.
        query = query & "(SELECT c.des_caja FROM cajas AS c WHERE ctc.fk_id_caja_origen = c.id_caja) AS ""Caja Origen"", "
        query = query & "(SELECT c.des_caja FROM cajas AS c WHERE ctc.fk_id_caja_destino = c.id_caja) AS ""Caja Destino"" "
        ' These inner joins are written in WHERE, so a transfer drops out of the list when its
        ' operario, cheque or bank row is missing.
        query = query & "FROM cajas_transferencias_cheques AS ctc, "
        query = query & "Operarios AS o, "
        query = query & "cheques AS c, "
        query = query & "bancos AS b "
        query = query & "WHERE ctc.fk_id_cheque = c.id_cheque "
        query = query & "AND ctc.fk_id_operario = o.id_operario "
        query = query & "AND c.fk_id_banco = b.id_banco "

        If FiltroIDCajaDestino <> 0 Then
            query = query & "AND ctc.fk_id_caja_destino = " & FiltroIDCajaDestino & " "
        End If
        If FiltroIDCajaOrigen <> 0 Then
            query = query & "AND ctc.fk_id_caja_origen = " & FiltroIDCajaOrigen & " "
        End If

        If FiltroDetalle <> "" Then
            ' Wrapping the text in % and using ILIKE matches it anywhere in the observations,
            ' ignoring case. For example, pago becomes '%pago%'. A % or _ typed by the user also
            ' acts as a wildcard.
            FiltroDetalle = "%" & FiltroDetalle & "%"
            query = query & "AND (ctc.obs_caja_transferencia_cheque ILIKE '" & Replace(FiltroDetalle, "'", "''") & "') "
        End If

        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"

            query = query & "AND (ctc.fec_caja_transferencia_cheque BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If
        query = query & "ORDER BY ctc.fec_caja_transferencia_cheque"


        getCajas_Transferencias_Cheques_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    Public Function siguiente() As Boolean
        siguiente = conPostgreSQL.Siguiente()
    End Function

    Public Function estaVacio() As Boolean
        estaVacio = conPostgreSQL.estaVacio
    End Function

    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub

    Public Function CantidadRegistros() As Int64
        CantidadRegistros = conPostgreSQL.TotalFilas
    End Function
End Class
