' Queries the movimientos_tarjeta_credito_en_recibos link table, which ties credit card movements
' to receipts and cash boxes. One method returns a listing DataSet, two return summed amounts, and
' two load the links of one receipt, either as a DataSet or into conPostgreSQL for row-by-row
' reading. That variable is not a member of this class, so siguiente, primero, estaVacio,
' CantidadRegistros and getid act on whatever result the latest consultas call left there. Date
' filters cover whole days by formatting to yyyy-MM-dd and appending a time of day.
Option Strict On
Imports ClasesConexionGestionIntegral

Public Class clsMovimientos_Tarjeta_Credito_en_Recibos

    Private query As String
    Private util As clsUtilidades

    Sub New()
        util = New clsUtilidades
    End Sub

    ''' <summary>
    ''' Returns the largest link id as the raw getCampo text, read after the connection is closed.
    ''' </summary>
    Public Function MaximoValor() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT MAX(id_movimiento_tarjeta_credito_en_recibo) AS idMovimiento_tarjeta_credito_en_recibo FROM Movimientos_Tarjeta_Credito_en_Recibos"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        Return conPostgreSQL.getCampo("idMovimiento_tarjeta_credito_en_recibo")
    End Function

    ''' <summary>
    ''' Lists movements with receipt date, client, card description joined to the movement number as
    ''' Detalle, and amount, ordered by receipt date. A FiltroIDCaja of 0 means every cash box, and
    ''' the date range applies only when both dates are given.
    ''' </summary>
    Public Function getMovimientos_Tarjeta_Credito_en_Recibos_Dataset(Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal FiltroIDCaja As Long = 0) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT mtcr.id_movimiento_tarjeta_credito_en_recibo AS ""ID"", "
        query &= "r.fec_recibo AS ""Fecha"", "
        query &= "c.raz_soc_cliente AS ""Cliente"", "
        query &= "tc.des_tarjeta_credito "
        query &= "|| ' ' || "
        query &= "mtc.nro_movimiento_tarjeta_credito AS ""Detalle"", "
        query &= "mtc.imp_movimiento_tarjeta_credito AS ""Importe"", "
        ' A constant column, so the DataSet carries a boolean Transferir field that is False on
        ' every row.
        query &= "False AS ""Transferir"" "
        query &= "FROM Movimientos_Tarjeta_Credito_en_Recibos AS mtcr, "
        query &= "Movimientos_Tarjeta_Credito AS mtc, "
        query &= "Tarjetas_Credito AS tc, "
        query &= "Recibos AS r, "
        query &= "Clientes AS c "
        query &= "WHERE mtcr.fk_id_recibo = r.id_recibo "
        query &= "AND mtc.fk_id_tarjeta_credito = tc.id_tarjeta_credito "
        query &= "AND r.fk_id_cliente = c.id_cliente "
        query &= "AND mtcr.fk_id_movimiento_tarjeta_credito = mtc.id_movimiento_tarjeta_credito "
        If (FiltroIDCaja <> 0) Then
            query &= "AND mtcr.fk_id_caja = " & FiltroIDCaja & " "
        End If
        ' Both bounds widen to whole days: a single day d gives d 00:00:00 to d 23:59:59, and
        ' BETWEEN includes both ends. With only one date given, no date filter is applied.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (r.fec_recibo BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If
        query &= "ORDER BY r.fec_recibo "
        Dim myDataSet As DataSet
        myDataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return myDataSet

    End Function

    ''' <summary>
    ''' Sums movement amounts over receipts, optionally limited by receipt type, date range and cash
    ''' box. An empty esCtaCte skips the receipt-type condition, but the join to tipos_recibos still
    ''' applies.
    ''' </summary>
    Public Function traerImporte_Movimientos_Tarjeta_Credito_en_Recibos(ByVal esCtaCte As String, Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal FiltroIDCaja As Long = 0) As Double

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT SUM(mtc.imp_movimiento_tarjeta_credito) AS ""Importe"" "
        query &= "FROM Movimientos_Tarjeta_Credito_en_Recibos AS mtcr, "
        query &= "Movimientos_Tarjeta_Credito AS mtc, "
        query &= "Recibos AS r, "
        query &= "Tipos_Recibos AS tr "
        query &= "WHERE r.fk_id_tipo_recibo = tr.id_tipo_recibo "
        If esCtaCte <> "" Then
            ' CBool("true") is appended as True, which PostgreSQL reads as a boolean literal; text
            ' CBool cannot parse throws before the query runs.
            query &= "AND tr.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        query &= "AND mtcr.fk_id_recibo = r.id_recibo "
        query &= "AND mtcr.fk_id_movimiento_tarjeta_credito = mtc.id_movimiento_tarjeta_credito "

        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (r.fec_recibo BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If
        If FiltroIDCaja <> 0 Then
            query &= "AND mtcr.fk_id_caja = " & FiltroIDCaja & " "
        End If
        conPostgreSQL.consultas(query)

        Dim ImporteTotal As Double
        ' SUM without GROUP BY returns one row even when nothing matches, holding NULL, so the
        ' no-match case reaches obtenerNumeroNoNulo rather than the Else branch.
        If Not conPostgreSQL.estaVacio() Then
            ImporteTotal = CDbl(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe")))
        Else
            ImporteTotal = 0
        End If

        conPostgreSQL.closeConection()

        Return ImporteTotal

    End Function

    ''' <summary>
    ''' Unlike the ranged total, this counts only movements in state 'Listo'. An empty fechaHasta
    ''' applies no upper date bound.
    ''' </summary>
    Public Function traerImporte_Movimientos_Tarjeta_Credito_en_Recibos_HastaFecha(Optional ByVal fechaHasta As String = "", Optional ByVal FiltroIDCaja As Long = 0) As Double

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT SUM(mtc.imp_movimiento_tarjeta_credito) AS ""Importe"" "
        query &= "FROM Movimientos_Tarjeta_Credito_en_Recibos AS mtcr, "
        query &= "Movimientos_Tarjeta_Credito AS mtc, "
        query &= "Recibos AS r "
        query &= "WHERE mtcr.fk_id_recibo = r.id_recibo "
        query &= "AND mtcr.fk_id_movimiento_tarjeta_credito = mtc.id_movimiento_tarjeta_credito "
        query &= "AND mtc.estado_movimiento_tarjeta_credito = 'Listo' "
        If (FiltroIDCaja <> 0) Then
            query &= "AND mtcr.fk_id_caja = " & FiltroIDCaja & " "
        End If
        ' The upper bound is midnight of fechaHasta with a strict less-than, so receipts on that
        ' day are left out: day d counts only receipts before d 00:00:00.
        If fechaHasta <> "" Then
            ' On an unparseable date the connection is closed before the error is rethrown to the
            ' caller.
            Try
                fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"
            Catch
                conPostgreSQL.closeConection()
                Throw
            End Try
            query &= "AND (r.fec_recibo < '" & fechaHasta & "') "
        End If
        ' A fixed lower bound on the receipt date applies whether or not fechaHasta is given.
        query &= "AND (r.fec_recibo >= '2009-07-29 23:24:43') "
        conPostgreSQL.consultas(query)

        Dim ImporteTotal As Double
        If Not conPostgreSQL.estaVacio() Then
            ImporteTotal = CDbl(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe")))
        Else
            ImporteTotal = 0
        End If

        conPostgreSQL.closeConection()

        Return ImporteTotal

    End Function

    ''' <summary>
    ''' Loads the links of one receipt into conPostgreSQL without returning them; read them
    ''' afterwards with getid_movimiento_tarjeta_credito_en_recibo, siguiente and primero, which
    ''' work on the result kept after closeConection.
    ''' </summary>
    Public Sub getMovimientos_Tarjeta_Credito_en_Recibos(ByVal fk_id_recibo As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT mtcr.id_movimiento_tarjeta_credito_en_recibo, "
        query &= "mtcr.fk_id_recibo, "
        query &= "mtcr.fk_id_caja, "
        query &= "mtcr.fk_id_movimiento_tarjeta_credito "
        query &= "FROM Movimientos_Tarjeta_Credito_en_Recibos AS mtcr "
        query &= "WHERE mtcr.fk_id_recibo = " & fk_id_recibo & " "
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
    End Sub

    ''' <summary>
    ''' Same query as getMovimientos_Tarjeta_Credito_en_Recibos, but returned as a DataSet, so
    ''' callers need no later cursor calls.
    ''' </summary>
    Public Function getMovimientos_Tarjeta_Credito_en_Recibos_idRecibo_Dataset(ByVal idRecibo As Long) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT mtcr.id_movimiento_tarjeta_credito_en_recibo, "
        query &= "mtcr.fk_id_recibo, "
        query &= "mtcr.fk_id_caja, "
        query &= "mtcr.fk_id_movimiento_tarjeta_credito "
        query &= "FROM Movimientos_Tarjeta_Credito_en_Recibos AS mtcr "
        query &= "WHERE mtcr.fk_id_recibo = " & idRecibo & " "
        Dim myDataSet As DataSet
        myDataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return myDataSet

    End Function

    ''' <summary>
    ''' Reads the current row of the last consultas result; CLng throws if the value is empty or not
    ''' numeric.
    ''' </summary>
    Public Function getid_movimiento_tarjeta_credito_en_recibo() As Long
        Return CLng(conPostgreSQL.getCampo("id_movimiento_tarjeta_credito_en_recibo"))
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
