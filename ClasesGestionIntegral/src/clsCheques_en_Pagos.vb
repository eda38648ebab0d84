' Reads the Cheques_en_Pagos table, which links cheques to payments and cash boxes, through the
' conPostgreSQL connection object. Each query method replaces conPostgreSQL with a new connection,
' builds its SQL by string concatenation, runs it and closes the connection in a Finally block.
' The methods return the highest link id, the rows of one payment as a DataSet, a yes/no check for
' rejected cheques, or a summed cheque amount with optional account-type, cash-box and date
' filters. The navigation methods at the end read whatever rows the latest consultas call left in
' conPostgreSQL, so they only make sense after such a query.
Imports ClasesConexionGestionIntegral

Public Class clsCheques_en_Pagos
    ''' <summary>
    ''' Holds the SQL of the latest call; every query method overwrites it, so nothing carries over
    ''' between calls.
    ''' </summary>
    Private query As String
    ''' <summary>
    ''' Used only to turn the summed Importe field into a number.
    ''' </summary>
    Private util As New clsUtilidades

    Public Function MaximoValor() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        ' MAX over an empty table returns one row holding NULL, not an empty result.
        query = "SELECT MAX(id_cheque_en_pago) AS idCheque_en_Pago FROM Cheques_en_Pagos"

        conPostgreSQL.consultas(query)
        Finally
            ' Runs even when the query throws; the field below is then read from the same object
            ' after it has been closed.
            conPostgreSQL.closeConection()
        End Try

        Return conPostgreSQL.getCampo("idCheque_en_Pago")
    End Function

    Public Function getCheques_en_Pagos_idPago_Dataset(ByVal idPago As Long) As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "SELECT cp.id_cheque_en_pago, "
        query &= "cp.fk_id_pago, "
        query &= "cp.fk_id_caja, "
        query &= "cp.fk_id_cheque "
        query &= "FROM Cheques_en_Pagos AS cp "
        ' idPago is a Long, so the concatenated text is only digits.
        query &= "WHERE cp.fk_id_pago = " & idPago & " "

        Dim Ds As DataSet = conPostgreSQL.consultas_DataSet(query)

        Return Ds
        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function


    Public Function existenChequesRechazadosEnPago(ByVal idPago As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        query &= "cp.id_cheque_en_pago, "
        query &= "cp.fk_id_pago, "
        query &= "cp.fk_id_caja, "
        query &= "cp.fk_id_cheque "
        query &= "FROM Cheques_en_Pagos AS cp, "
        query &= "Cheques AS c "
        query &= "WHERE cp.fk_id_cheque = c.id_cheque "
        query &= "AND cp.fk_id_pago = " & idPago & " "
        ' The inner join on fk_id_cheque plus the state filter means one rejected cheque in the
        ' payment is enough to make the result non-empty and the method return True.
        query &= "AND c.estado_cheque = 'Rechazado' "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            existenChequesRechazadosEnPago = False
        Else
            existenChequesRechazadosEnPago = True
        End If

        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function

    Public Function traerImporte_Cheques_en_Pagos(ByVal esCtaCte As String, Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal FiltroIDCaja As Long = 0) As Double
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "SELECT SUM(c.imp_cheque) AS ""Importe"" "
        query &= "FROM Cheques_en_Pagos AS cp, "
        query &= "Cheques AS c, "
        query &= "Tipos_Pagos AS tp, "
        query &= "Pagos AS p "
        query &= "WHERE cp.fk_id_pago = p.id_pago "
        query &= "AND cp.fk_id_cheque = c.id_cheque "
        query &= "AND p.fk_id_tipo_pago = tp.id_tipo_pago "
        ' An empty esCtaCte skips the account-type filter. Otherwise CBool parses it, and the
        ' Boolean concatenates as True or False, which PostgreSQL reads as a boolean literal. A
        ' string CBool cannot parse throws before the query runs, and the Finally still closes the
        ' connection.
        If esCtaCte <> "" Then
            query &= "AND tp.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        ' 0 means every cash box; any other value restricts the sum to that fk_id_caja.
        If FiltroIDCaja <> 0 Then
            query &= "AND cp.fk_id_caja = " & FiltroIDCaja & " "
        End If
        ' The date filter applies only when both bounds are given; one bound alone is ignored.
        ' CDate parses each bound and the code widens it to whole days, so passing the same day D
        ' twice gives 'D 00:00:00' to 'D 23:59:59', inclusive.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"

            query &= "AND (p.fec_pago BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        conPostgreSQL.consultas(query)

        ' SUM with no matching rows still returns one row whose value is NULL, so that case goes
        ' through obtenerNumeroNoNulo. The Else branch only covers a result with no rows at all.
        If Not conPostgreSQL.estaVacio Then
            traerImporte_Cheques_en_Pagos = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporte_Cheques_en_Pagos = 0
        End If
        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function

    ''' <summary>
    ''' Sums cheques paid out that had come in on a receipt. Here es_ctacte is taken from the
    ''' receipt type, not the payment type.
    ''' </summary>
    Public Function traerImporte_Cheques_en_Pagos_IngresadosPorRecibos_EntreFecha(ByVal esCtaCte As String, Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal IDCaja As Long = 0) As Double
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "SELECT SUM(c.imp_cheque) AS ""Importe"" "
        query &= "FROM Cheques_en_Pagos AS cp, "
        query &= "Cheques_en_Recibos AS cr, "
        query &= "Recibos AS r, "
        query &= "tipos_Recibos AS tr, "
        query &= "Cheques AS c, "
        query &= "Pagos AS p "
        query &= "WHERE cp.fk_id_pago = p.id_pago "
        query &= "AND cp.fk_id_cheque = c.id_cheque "
        query &= "AND cr.fk_id_cheque = c.id_cheque "
        query &= "AND cr.fk_id_recibo = r.id_recibo "
        query &= "AND r.fk_id_tipo_recibo = tr.id_tipo_recibo "
        If esCtaCte <> "" Then
            query &= "AND tr.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        If IDCaja <> 0 Then
            query &= "AND cp.fk_id_caja = " & IDCaja & " "
        End If
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"

            query &= "AND (p.fec_pago BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
            ' By this point fechaDesde has been reformatted to its 00:00:00 time, so only receipts
            ' dated strictly before the range's first day count. Without both dates neither
            ' condition is added, and every paid cheque found on any receipt is summed.
            query &= "AND (r.fec_recibo < '" & fechaDesde & "' ) "
        End If

        conPostgreSQL.consultas(query)

        If Not conPostgreSQL.estaVacio Then
            traerImporte_Cheques_en_Pagos_IngresadosPorRecibos_EntreFecha = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporte_Cheques_en_Pagos_IngresadosPorRecibos_EntreFecha = 0
        End If
        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function

    ''' <summary>
    ''' Has the same shape as the receipts variant, but the cheque's origin is a funds movement.
    ''' es_ctacte is read from movimientos_fondos itself, so no type table is joined.
    ''' </summary>
    Public Function traerImporte_Cheques_en_Pagos_IngresadosPorMF_EntreFecha(ByVal esCtaCte As String, Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal IDCaja As Long = 0) As Double
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "SELECT SUM(c.imp_cheque) AS ""Importe"" "
        query &= "FROM Cheques_en_Pagos AS cp, "
        query &= "cheques_en_movimientos_fondos AS cmf, "
        query &= "movimientos_fondos AS mf, "
        query &= "Cheques AS c, "
        query &= "Pagos AS p "
        query &= "WHERE cp.fk_id_pago = p.id_pago "
        query &= "AND cp.fk_id_cheque = c.id_cheque "
        query &= "AND cmf.fk_id_cheque = c.id_cheque "
        query &= "AND cmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo "
        If esCtaCte <> "" Then
            query &= "AND mf.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        If IDCaja <> 0 Then
            query &= "AND cp.fk_id_caja = " & IDCaja & " "
        End If
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"

            query &= "AND (p.fec_pago BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
            ' Keeps only cheques whose funds movement is dated before the first day of the payment
            ' range.
            query &= "AND (mf.fec_movimiento_fondo < '" & fechaDesde & "' ) "
        End If

        conPostgreSQL.consultas(query)

        If Not conPostgreSQL.estaVacio Then
            traerImporte_Cheques_en_Pagos_IngresadosPorMF_EntreFecha = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporte_Cheques_en_Pagos_IngresadosPorMF_EntreFecha = 0
        End If
        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function

    Public Function getid_cheque_en_pago() As Long
        ' Reads the current row of the last query run on conPostgreSQL. Among this class's
        ' consultas queries, only existenChequesRechazadosEnPago selects id_cheque_en_pago.
        Return conPostgreSQL.getCampo("id_cheque_en_pago")
    End Function
    '================================================================================
    ' Mueve al siguiente registro del conjunto
    '================================================================================
    Public Function siguiente() As Boolean
        Return conPostgreSQL.Siguiente
    End Function
    '================================================================================
    ' Devuelve true si el conjunto está vacío (no hay registros)
    '================================================================================
    Public Function estaVacio() As Boolean
        ' Reflects whichever query last assigned conPostgreSQL, since every query method replaces
        ' it.
        Return conPostgreSQL.estaVacio
    End Function
    '================================================================================
    ' Mueve al primer registro del conjunto
    '================================================================================
    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub
    '================================================================================
    ' Devuelve el numero de filas de la Consulta
    '================================================================================
    Public Function CantidadRegistros() As Long
        Return conPostgreSQL.TotalFilas
    End Function
End Class
