''' <summary>
''' Totals the amounts of cheques that reached a cashbox through cash movements, split by how each
''' cheque came in. Three IngresadosPorMF methods cover cheques that came through an incoming fund
''' movement, and three IngresadosPorRecibos methods cover cheques that came through a receipt. Each
''' works either within a date range or before a cutoff. Every total joins the cheque to
''' cheques_en_movimientos_caja and movimientos_caja, filters on the cash movement date, and returns
''' 0.0 when the query gives no row. The remaining methods give the highest id, all link rows as a
''' DataSet, and cursor helpers that read the shared conPostgreSQL, so they see whichever query last
''' ran on it.
''' </summary>
Public Class clsCheques_en_Movimientos_Caja
    'consultas a la tabla
    Private query As String
    Private util As clsUtilidades

    Public Sub New()
        util = New clsUtilidades
    End Sub


    ''' <summary>
    ''' The MAX is read after the connection is closed. On an empty table it is NULL.
    ''' </summary>
    Public Function MaximoValor() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT MAX(id_cheque_en_movimiento_caja) AS idCheque_en_movimiento_caja FROM cheques_en_movimientos_caja"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        Return conPostgreSQL.getCampo("idCheque_en_movimiento_caja")
    End Function

    ''' <summary>
    ''' Has no filter: it returns every link row in the table as a DataSet from consultas_DataSet.
    ''' </summary>
    Public Function getCheques_en_MovimientosCaja_Dataset() As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT cmc.id_cheque_en_movimiento_caja, "
        query &= "cmc.fk_id_movimiento_caja, "
        query &= "cmc.fk_id_cheque "
        query &= "FROM cheques_en_movimientos_caja AS cmc "
        getCheques_en_MovimientosCaja_Dataset = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Counts cheques whose incoming fund movement is dated before the period and whose cash
    ''' movement falls within it. The cashbox filter applies to the fund-movement link's fk_id_caja,
    ''' not to the cash movement. If only one date is given, neither date condition is added, and
    ''' the total covers all dates.
    ''' </summary>
    Public Function traerImporte_Cheques_Cobrados_IngresadosPorMF_EntreHasta(Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal FiltroIDCaja As Long = 0) As Double
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT SUM(t.imp_cheque) AS ""Importe"" FROM (SELECT DISTINCT cmc.id_cheque_en_movimiento_caja, c.imp_cheque "
        query &= "FROM Cheques_en_movimientos_fondos AS cmf, "
        query &= "cheques_en_movimientos_caja AS cmc, "
        query &= "movimientos_caja AS mc, "
        query &= "Cheques AS c, "
        query &= "Movimientos_Fondos AS mf "
        query &= "WHERE cmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo "
        query &= "AND cmc.fk_id_movimiento_caja = mc.id_movimiento_caja "
        query &= "AND mf.es_ingreso = True "
        ' Both link tables join on the cheque; the outer SUM takes each cash link row once, however
        ' many fund-movement link rows the cheque has.
        query &= "AND cmc.fk_id_cheque = c.id_cheque "
        query &= "AND cmf.fk_id_cheque = c.id_cheque "
        If FiltroIDCaja <> 0 Then
            query &= "AND cmf.fk_id_caja = " & FiltroIDCaja & " "
        End If
        If fechaDesde <> "" And fechaHasta <> "" Then
            ' fechaDesde is overwritten with its 00:00:00 form before both conditions use it. So
            ' "before the period" means strictly before the first day begins.
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (mc.fec_movimiento_caja BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
            query &= "AND (mf.fec_movimiento_fondo < '" & fechaDesde & "') "
        End If
        query &= ") AS t "
        conPostgreSQL.consultas(query)
        If Not conPostgreSQL.estaVacio Then
            traerImporte_Cheques_Cobrados_IngresadosPorMF_EntreHasta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporte_Cheques_Cobrados_IngresadosPorMF_EntreHasta = 0.0
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Uses the same join as the EntreHasta variant but drops the condition on the fund-movement
    ''' date. The fund movement may carry any date; only the cash movement must fall in the range.
    ''' </summary>
    Public Function traerImporte_Cheques_Cobrados_IngresadosPorMF_Caja(Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal FiltroIDCaja As Long = 0) As Double
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' Worked example of the DISTINCT: a cheque with one cash link and two fund-movement links
        ' joins into two identical pairs of link id and amount. These collapse to one pair, so its
        ' amount counts once, not twice.
        query = "SELECT SUM(t.imp_cheque) AS ""Importe"" FROM (SELECT DISTINCT cmc.id_cheque_en_movimiento_caja, c.imp_cheque "
        query &= "FROM Cheques_en_movimientos_fondos AS cmf, "
        query &= "cheques_en_movimientos_caja AS cmc, "
        query &= "movimientos_caja AS mc, "
        query &= "Cheques AS c, "
        query &= "Movimientos_Fondos AS mf "
        query &= "WHERE cmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo "
        query &= "AND cmc.fk_id_movimiento_caja = mc.id_movimiento_caja "
        query &= "AND mf.es_ingreso = True "
        query &= "AND cmc.fk_id_cheque = c.id_cheque "
        query &= "AND cmf.fk_id_cheque = c.id_cheque "
        If FiltroIDCaja <> 0 Then
            query &= "AND cmf.fk_id_caja = " & FiltroIDCaja & " "
        End If
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (mc.fec_movimiento_caja BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If
        query &= ") AS t "
        conPostgreSQL.consultas(query)
        If Not conPostgreSQL.estaVacio Then
            traerImporte_Cheques_Cobrados_IngresadosPorMF_Caja = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporte_Cheques_Cobrados_IngresadosPorMF_Caja = 0.0
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Both arguments are required. IDCaja is always applied, so 0 selects cashbox 0 rather than
    ''' all cashboxes. CDate runs unconditionally, so an empty fechaHasta throws.
    ''' </summary>
    Public Function traerImporte_Cheques_Cobrados_IngresadosPorMF_FechaHasta(ByVal fechaHasta As String, ByVal IDCaja As Long) As Double
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT SUM(t.imp_cheque) AS ""Importe"" FROM (SELECT DISTINCT cmc.id_cheque_en_movimiento_caja, c.imp_cheque "
        query &= "FROM Cheques_en_movimientos_fondos AS cmf, "
        query &= "cheques_en_movimientos_caja AS cmc, "
        query &= "movimientos_caja AS mc, "
        query &= "Cheques AS c, "
        query &= "Movimientos_Fondos AS mf "
        query &= "WHERE cmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo "
        query &= "AND cmc.fk_id_movimiento_caja = mc.id_movimiento_caja "
        query &= "AND mf.es_ingreso = True "
        query &= "AND cmc.fk_id_cheque = c.id_cheque "
        query &= "AND cmf.fk_id_cheque = c.id_cheque "
        query &= "AND cmf.fk_id_caja = " & IDCaja & " "
        ' The cutoff is the start of fechaHasta and the comparison is strict. Cash movements on
        ' that day itself are left out, and only earlier days count.
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"
        query &= "AND (mc.fec_movimiento_caja < '" & fechaHasta & "') "
        query &= ") AS t "
        conPostgreSQL.consultas(query)
        If Not conPostgreSQL.estaVacio Then
            traerImporte_Cheques_Cobrados_IngresadosPorMF_FechaHasta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporte_Cheques_Cobrados_IngresadosPorMF_FechaHasta = 0.0
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Counterpart of the FechaHasta total for receipts. The cheque must be linked through
    ''' Cheques_en_recibos to a receipt for the given cashbox, and to a cash movement before the
    ''' start of fechaHasta. There is no DISTINCT, so each pairing of a receipt link with a cash
    ''' link adds the amount once.
    ''' </summary>
    Public Function traerImporte_Cheques_Cobrados_IngresadosPorRecibos_FechaHasta(ByVal fechaHasta As String, ByVal IDCaja As Long) As Double
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT SUM(c.imp_cheque) AS ""Importe"" "
        query &= "FROM Cheques_en_recibos AS cr, "
        query &= "cheques_en_movimientos_caja AS cmc, "
        query &= "movimientos_caja AS mc, "
        query &= "Cheques AS c, "
        query &= "Recibos AS r "
        query &= "WHERE cr.fk_id_recibo = r.id_recibo "
        query &= "AND cmc.fk_id_movimiento_caja = mc.id_movimiento_caja "
        query &= "AND cmc.fk_id_cheque = c.id_cheque "
        query &= "AND cr.fk_id_cheque = c.id_cheque "
        query &= "AND cr.fk_id_caja = " & IDCaja & " "
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"
        query &= "AND (mc.fec_movimiento_caja < '" & fechaHasta & "') "
        conPostgreSQL.consultas(query)
        If Not conPostgreSQL.estaVacio Then
            traerImporte_Cheques_Cobrados_IngresadosPorRecibos_FechaHasta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporte_Cheques_Cobrados_IngresadosPorRecibos_FechaHasta = 0.0
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Counts cheques taken into cash movements within the period whose receipt is dated before the
    ''' period starts. The filters work as in the fund-movement variant, but the cashbox is matched
    ''' on the receipt link's fk_id_caja.
    ''' </summary>
    Public Function traerImporte_Cheques_Cobrados_IngresadosPorRecibos_EntreHasta(Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal FiltroIDCaja As Long = 0) As Double
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT SUM(c.imp_cheque) AS ""Importe"" "
        query &= "FROM Cheques_en_recibos AS cr, "
        query &= "cheques_en_movimientos_caja AS cmc, "
        query &= "movimientos_caja AS mc, "
        query &= "Cheques AS c, "
        query &= "Recibos AS r "
        query &= "WHERE cr.fk_id_recibo = r.id_recibo "
        query &= "AND cmc.fk_id_movimiento_caja = mc.id_movimiento_caja "
        query &= "AND cmc.fk_id_cheque = c.id_cheque "
        query &= "AND cr.fk_id_cheque = c.id_cheque "
        If FiltroIDCaja <> 0 Then
            query &= "AND cr.fk_id_caja = " & FiltroIDCaja & " "
        End If
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (mc.fec_movimiento_caja BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
            ' The comparison uses the rewritten fechaDesde, so a receipt dated on the first day of
            ' the period is excluded.
            query &= "AND (r.fec_recibo < '" & fechaDesde & "' ) "
        End If
        conPostgreSQL.consultas(query)
        If Not conPostgreSQL.estaVacio Then
            traerImporte_Cheques_Cobrados_IngresadosPorRecibos_EntreHasta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporte_Cheques_Cobrados_IngresadosPorRecibos_EntreHasta = 0.0
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Joins Tipos_Recibos through the receipt's type, so the total can be limited by tr.es_ctacte.
    ''' The date and cashbox filters work as in the EntreHasta variant but without a condition on
    ''' the receipt date.
    ''' </summary>
    Public Function traerImporte_Cheques_Cobrados_IngresadosPorRecibos_Caja(ByVal esCtaCte As String, Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal FiltroIDCaja As Long = 0) As Double
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT SUM(c.imp_cheque) AS ""Importe"" "
        query &= "FROM Cheques_en_recibos AS cr, "
        query &= "cheques_en_movimientos_caja AS cmc, "
        query &= "movimientos_caja AS mc, "
        query &= "Cheques AS c, "
        query &= "Tipos_Recibos AS tr, "
        query &= "Recibos AS r "
        query &= "WHERE cr.fk_id_recibo = r.id_recibo "
        query &= "AND cmc.fk_id_movimiento_caja = mc.id_movimiento_caja "
        query &= "AND cmc.fk_id_cheque = c.id_cheque "
        query &= "AND cr.fk_id_cheque = c.id_cheque "
        query &= "AND r.fk_id_tipo_recibo = tr.id_tipo_recibo "
        ' Empty text keeps every receipt type. Otherwise CBool turns the text into a Boolean,
        ' which is concatenated into the SQL as True or False. Text that CBool cannot read raises
        ' an exception before the query runs.
        If esCtaCte <> "" Then
            query &= "AND tr.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        If FiltroIDCaja <> 0 Then
            query &= "AND cr.fk_id_caja = " & FiltroIDCaja & " "
        End If
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (mc.fec_movimiento_caja BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If
        conPostgreSQL.consultas(query)
        If Not conPostgreSQL.estaVacio Then
            traerImporte_Cheques_Cobrados_IngresadosPorRecibos_Caja = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporte_Cheques_Cobrados_IngresadosPorRecibos_Caja = 0.0
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Reads the column from the current row of conPostgreSQL. None of the totals select it, so
    ''' this needs an earlier query on that object that returns id_cheque_en_movimiento_caja.
    ''' </summary>
    Public Function getid_cheque_en_movimiento_caja() As Long
        Return conPostgreSQL.getCampo("id_cheque_en_movimiento_caja")
    End Function

    ''' <summary>
    ''' These cursor helpers pass straight through to conPostgreSQL. Other classes replace that
    ''' object too, so call them right after the query they belong to.
    ''' </summary>
    Public Function siguiente() As Boolean
        siguiente = conPostgreSQL.Siguiente()
    End Function

    Public Function estaVacio() As Boolean
        estaVacio = conPostgreSQL.estaVacio()
    End Function

    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub

    Public Function CantidadRegistros() As Long
        CantidadRegistros = conPostgreSQL.TotalFilas
    End Function

End Class
