' Reads cheque data tied to funds movements from Cheques_en_movimientos_fondos: the highest link
' id, the links of one movement as a DataSet, and whether a movement holds a rejected cheque. It
' also computes several sums of imp_cheque, filtered by current-account flag, movement direction,
' cash box and date range. Each query method replaces conPostgreSQL with a new connection, runs
' one statement and closes it. The cursor members at the end run no query of their own. They act
' on whatever result the last assigned conPostgreSQL holds, which
' clsCheque_Propio_en_Movimiento_Fondo also reassigns.
Imports System.Data
Imports ClasesConexionGestionIntegral

Public Class clsCheques_en_Movimientos_Fondos
    Dim query As String '//// Cadena de consulta
    Dim util As New clsUtilidades

    ''' <summary>
    ''' Returns the highest link id as the value from getCampo, read after the connection is closed.
    ''' </summary>
    Public Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "" & _
            "SELECT MAX(id_cheque_en_movimiento_fondo) AS idCheque_en_movimiento_fondo " & _
            "FROM Cheques_en_movimientos_fondos"

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        MaximoValor = conPostgreSQL.getCampo("idCheque_en_movimiento_fondo")
    End Function
    ''' <summary>
    ''' Joins each link of the given movement with its movement row, so the DataSet also carries
    ''' es_ingreso and es_egreso.
    ''' </summary>
    Public Function getCheques_en_MovimientosFondos_idMovimientoFondo_Dataset(ByVal idMovimientoFondo As Long) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT cmf.id_cheque_en_movimiento_fondo, "
        query += "cmf.fk_id_movimiento_fondo, "
        query += "cmf.fk_id_caja, "
        query += "cmf.fk_id_cheque, "
        query += "mf.es_ingreso, "
        query += "mf.es_egreso "
        query += "FROM Cheques_en_movimientos_fondos AS cmf, "
        query += "movimientos_fondos AS mf "
        query += "WHERE cmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo "
        query += "AND cmf.fk_id_movimiento_fondo = " & idMovimientoFondo & " "
        getCheques_en_MovimientosFondos_idMovimientoFondo_Dataset = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

    End Function
    ''' <summary>
    ''' True when at least one cheque linked to the movement has estado_cheque 'Rechazado'. Only
    ''' whether the result is empty matters, not the selected columns.
    ''' </summary>
    Public Function existenChequesRechazadosEnMovimientoFondo(ByVal idMovimientoFondo As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query += "cmf.id_cheque_en_movimiento_fondo, "
        query += "cmf.fk_id_movimiento_fondo, "
        query += "cmf.fk_id_caja, "
        query += "cmf.fk_id_cheque "
        query += "FROM Cheques_en_movimientos_fondos AS cmf, "
        query += "Cheques AS c "
        query += "WHERE cmf.fk_id_cheque = c.id_cheque "
        query += "AND cmf.fk_id_movimiento_fondo = " & idMovimientoFondo & " "
        query += "AND c.estado_cheque = 'Rechazado' "
        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            existenChequesRechazadosEnMovimientoFondo = False
        Else
            existenChequesRechazadosEnMovimientoFondo = True
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Sums imp_cheque of cheques linked to movements, adding one filter for each argument that is
    ''' set. An empty esCtaCte skips the account filter; otherwise CBool turns it into True or
    ''' False, so "true" appends AND mf.es_ctacte = True. strIngresoEgreso filters by direction only
    ''' when it is exactly "Ingreso" or "Egreso"; any other value sums both. A FiltroIDCaja of 0
    ''' means every cash box.
    ''' </summary>
    Public Function traerImporte_Cheques_en_MovimientosFondos(ByVal esCtaCte As String, Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal FiltroIDCaja As Long = 0, Optional ByVal strIngresoEgreso As String = "") As Double
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT SUM(c.imp_cheque) AS ""Importe"" "
        query += "FROM Cheques_en_movimientos_fondos AS cmf, "
        query += "Cheques AS c, "
        query += "Movimientos_Fondos AS mf "
        query += "WHERE cmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo "
        query += "AND cmf.fk_id_cheque = c.id_cheque "
        If esCtaCte <> "" Then query += "AND mf.es_ctacte = " & CBool(esCtaCte) & " "
        Select Case strIngresoEgreso
            Case "Ingreso"
                query += "AND (mf.es_ingreso = True) "
            Case "Egreso"
                query += "AND (mf.es_egreso = True) "
            Case Else
        End Select
        If (FiltroIDCaja <> 0) Then query += "AND cmf.fk_id_caja = " & FiltroIDCaja & " "
        ' Dates filter only when both are given. fechaDesde becomes that day at 00:00:00 and
        ' fechaHasta that day at 23:59:59, so BETWEEN covers both days whole. CDate parses them
        ' with the current culture's date format.
        If (fechaDesde <> "" And fechaHasta <> "") Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query += "AND (mf.fec_movimiento_fondo BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        conPostgreSQL.consultas(query)
        ' SUM without GROUP BY returns one row even when nothing matches, holding NULL. A no-match
        ' result therefore reaches obtenerNumeroNoNulo rather than the 0 branch.
        If Not conPostgreSQL.estaVacio Then
            traerImporte_Cheques_en_MovimientosFondos = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporte_Cheques_en_MovimientosFondos = 0
        End If

        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Sums cheques linked to movements in the period (mf via cmf) that were also linked to some
    ''' movement dated before the period starts (mfr via cmfr). Account and direction filters apply
    ''' to mf only. Without both dates, cmfr can match the same row as cmf, so the earlier-movement
    ''' condition drops out.
    ''' </summary>
    Public Function traerImporte_Cheques_en_Egresados_en_MovimientosFondos_IngresadosPorMF_EntreHasta(ByVal esCtaCte As String, Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal IDCaja As Long = 0, Optional ByVal strIngresoEgreso As String = "") As Double
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' cmfr repeats each cmf row once per link of the same cheque, so DISTINCT on link id and
        ' amount runs before SUM. A cheque in three movements gives three rows per cmf row,
        ' collapsed back to one. Two links with equal amounts stay separate because their ids
        ' differ.
        query = "SELECT SUM(t.imp_cheque) AS ""Importe"" FROM (SELECT DISTINCT cmf.id_cheque_en_movimiento_fondo, c.imp_cheque "
        query += "FROM Cheques_en_movimientos_fondos AS cmf, "
        query += "Cheques_en_Movimientos_Fondos AS cmfr, "
        query += "Movimientos_Fondos AS mfr, "
        query += "Cheques AS c, "
        query += "Movimientos_Fondos AS mf "
        query += "WHERE cmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo "
        query += "AND cmfr.fk_id_cheque = c.id_cheque "
        query += "AND cmfr.fk_id_movimiento_fondo = mfr.id_movimiento_fondo  "
        If esCtaCte <> "" Then query += "AND mf.es_ctacte = " & CBool(esCtaCte) & " "
        Select Case strIngresoEgreso
            Case "Ingreso"
                query += "AND (mf.es_ingreso = True) "
            Case "Egreso"
                query += "AND (mf.es_egreso = True) "
            Case Else
        End Select
        query += "AND cmf.fk_id_cheque = c.id_cheque "
        If (IDCaja <> 0) Then query += "AND cmf.fk_id_caja = " & IDCaja & " "
        If (fechaDesde <> "" And fechaHasta <> "") Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query += "AND (mf.fec_movimiento_fondo BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
            ' fechaDesde was already rewritten to 00:00:00 above, so the earlier movement must
            ' fall strictly before the first day of the period.
            query += "AND (mfr.fec_movimiento_fondo < '" & fechaDesde & "') "
        End If
        query += ") AS t "

        conPostgreSQL.consultas(query)
        If Not conPostgreSQL.estaVacio Then
            traerImporte_Cheques_en_Egresados_en_MovimientosFondos_IngresadosPorMF_EntreHasta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporte_Cheques_en_Egresados_en_MovimientosFondos_IngresadosPorMF_EntreHasta = 0
        End If

        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Uses the same period filter on mf, but the earlier record is a receipt dated before the
    ''' period, reached through Cheques_en_Recibos. esCtaCte is checked on the receipt type instead
    ''' of the movement. There is no DISTINCT, so a cheque adds its amount once for each pairing of
    ''' its movement links and receipt links.
    ''' </summary>
    Public Function traerImporte_Cheques_en_Egresados_en_MovimientosFondos_IngresadosPorRecibos_EntreHasta(ByVal esCtaCte As String, Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal IDCaja As Long = 0, Optional ByVal strIngresoEgreso As String = "") As Double
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT SUM(c.imp_cheque) AS ""Importe"" "
        query += "FROM Cheques_en_movimientos_fondos AS cmf, "
        query += "Cheques_en_Recibos AS cr, "
        query += "Recibos AS r, "
        query += "Tipos_Recibos AS tr, "
        query += "Cheques AS c, "
        query += "Movimientos_Fondos AS mf "
        query += "WHERE cmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo "
        query += "AND cr.fk_id_cheque = c.id_cheque "
        query += "AND cr.fk_id_recibo = r.id_recibo "
        query += "AND r.fk_id_tipo_recibo = tr.id_tipo_recibo "
        If esCtaCte <> "" Then query += "AND tr.es_ctacte = " & CBool(esCtaCte) & " "
        Select Case strIngresoEgreso
            Case "Ingreso"
                query += "AND (mf.es_ingreso = True) "
            Case "Egreso"
                query += "AND (mf.es_egreso = True) "
            Case Else
        End Select
        query += "AND cmf.fk_id_cheque = c.id_cheque "
        If (IDCaja <> 0) Then query += "AND cmf.fk_id_caja = " & IDCaja & " "
        If (fechaDesde <> "" And fechaHasta <> "") Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query += "AND (mf.fec_movimiento_fondo BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
            query += "AND (r.fec_recibo < '" & fechaDesde & "') "
        End If

        conPostgreSQL.consultas(query)
        If Not conPostgreSQL.estaVacio Then
            traerImporte_Cheques_en_Egresados_en_MovimientosFondos_IngresadosPorRecibos_EntreHasta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporte_Cheques_en_Egresados_en_MovimientosFondos_IngresadosPorRecibos_EntreHasta = 0
        End If

        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Sums only cheques in estado 'Activo', from movements strictly before fechaHasta at 00:00:00,
    ''' so that day itself is left out. fechaHasta is always parsed, so its empty default makes
    ''' CDate throw InvalidCastException.
    ''' </summary>
    Public Function traerImporte_Cheques_en_MovimientosFondos_FechaHasta(ByVal esCtaCte As String, Optional ByVal fechaHasta As String = "", Optional ByVal IDCaja As Long = 0, Optional ByVal strIngresoEgreso As String = "") As Double
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT SUM(c.imp_cheque) AS ""Importe"" "
        query += "FROM Cheques_en_movimientos_fondos AS cmf, "
        query += "Cheques AS c, "
        query += "Movimientos_Fondos AS mf "
        query += "WHERE cmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo "
        query += "AND c.estado_cheque = 'Activo' "
        If esCtaCte <> "" Then query += "AND mf.es_ctacte = " & CBool(esCtaCte) & " "
        Select Case strIngresoEgreso
            Case "Ingreso"
                query += "AND (mf.es_ingreso = True) "
            Case "Egreso"
                query += "AND (mf.es_egreso = True) "
            Case Else
        End Select
        query += "AND cmf.fk_id_cheque = c.id_cheque "
        If (IDCaja <> 0) Then query += "AND cmf.fk_id_caja = " & IDCaja & " "
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"
        query += "AND (mf.fec_movimiento_fondo < '" & fechaHasta & "') "

        conPostgreSQL.consultas(query)
        If Not conPostgreSQL.estaVacio Then
            traerImporte_Cheques_en_MovimientosFondos_FechaHasta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporte_Cheques_en_MovimientosFondos_FechaHasta = 0
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Fixed to incoming movements and active cheques. IDCaja is always applied, so leaving it at 0
    ''' filters on cash box 0, not every box. The date cut works as in the method above.
    ''' </summary>
    Public Function traerImporte_Cheques_en_MovimientosFondos_Activos_FechaHasta(Optional ByVal fechaHasta As String = "", Optional ByVal IDCaja As Long = 0) As Double
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT SUM(c.imp_cheque) AS ""Importe"" "
        query += "FROM Cheques_en_movimientos_fondos AS cmf, "
        query += "Cheques AS c, "
        query += "Movimientos_Fondos AS mf "
        query += "WHERE cmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo "
        query += "AND c.estado_cheque = 'Activo' "
        query += "AND (mf.es_ingreso = True) "
        query += "AND cmf.fk_id_cheque = c.id_cheque "
        query += "AND cmf.fk_id_caja = " & IDCaja & " "
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"
        query += "AND (mf.fec_movimiento_fondo < '" & fechaHasta & "') "

        conPostgreSQL.consultas(query)
        If Not conPostgreSQL.estaVacio Then
            traerImporte_Cheques_en_MovimientosFondos_Activos_FechaHasta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporte_Cheques_en_MovimientosFondos_Activos_FechaHasta = 0
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Reads the current row of whatever result conPostgreSQL holds, converted to Long. It needs a
    ''' prior query whose result has this column.
    ''' </summary>
    Public Function getid_cheque_en_movimiento_fondo() As Long
        getid_cheque_en_movimiento_fondo = conPostgreSQL.getCampo("id_cheque_en_movimiento_fondo")
    End Function
    ''' <summary>
    ''' Advances the current row of that same result and passes the connection object's Boolean
    ''' through.
    ''' </summary>
    Public Function siguiente() As Boolean
        siguiente = conPostgreSQL.Siguiente()
    End Function ' siguiente
    Public Function estaVacio() As Boolean
        estaVacio = conPostgreSQL.estaVacio()
    End Function
    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub
    ''' <summary>
    ''' Gives the row count of the last result held by conPostgreSQL.
    ''' </summary>
    Public Function CantidadRegistros() As Long
        CantidadRegistros = conPostgreSQL.TotalFilas
    End Function ' CantidadRegistros        
End Class
