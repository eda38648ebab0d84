''' <summary>
''' Totals cheques deposited to bank accounts by joining Cheques_a_Cuentas_Bancarias and Cheques
''' with either receipts or fund movements, then summing imp_cheque. Each query method replaces
''' conPostgreSQL, builds SQL by concatenation, runs it and closes the connection. The amount
''' methods turn the single SUM row into a Double through util.obtenerNumeroNoNulo, or return 0 on
''' an empty result. Date strings are parsed with CDate and rewritten as yyyy-MM-dd timestamps. A
''' caja id of 0 or a missing date pair adds no filter. The cursor helpers read whatever the latest
''' consultas call left.
''' </summary>
Public Class clsCheques_a_Cuentas_Bancarias
    Dim query As String
    ''' <summary>
    ''' Every amount method below uses this helper's obtenerNumeroNoNulo to turn the Importe field
    ''' into a number.
    ''' </summary>
    Dim util As New clsUtilidades

    ''' <summary>
    ''' Same pattern as the other maximum lookups: the id is read as text after the connection is
    ''' closed, from the result consultas loaded.
    ''' </summary>
    Public Function MaximoValor() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT MAX(id_cheque_a_cuenta_bancaria) AS idCheque_a_cuenta_bancaria FROM Cheques_a_Cuentas_Bancarias"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        Return conPostgreSQL.getCampo("idCheque_a_cuenta_bancaria")
    End Function

    ''' <summary>
    ''' Loads every link row into conPostgreSQL without returning it. Callers then walk the rows
    ''' with primero, siguiente and getid_cheque_a_cuenta_bancaria.
    ''' </summary>
    Public Sub getCheques_a_Cuentas_Bancarias()
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT ccb.id_cheque_a_cuenta_bancaria, "
        query = query & "ccb.fk_id_cuenta_bancaria, "
        query = query & "ccb.fk_id_cheque "
        query = query & "FROM Cheques_a_Cuentas_Bancarias AS ccb "
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
    End Sub
    ''' <summary>
    ''' Runs the same three-column query as getCheques_a_Cuentas_Bancarias, but returns the rows as
    ''' a DataSet instead of leaving them on the cursor.
    ''' </summary>
    Public Function getCheques_x_Clientes_DataSet() As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT ccb.id_cheque_a_cuenta_bancaria, "
        query = query & "ccb.fk_id_cuenta_bancaria, "
        query = query & "ccb.fk_id_cheque "
        query = query & "FROM Cheques_a_Cuentas_Bancarias AS ccb "
        getCheques_x_Clientes_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Sums deposited cheques that came in through receipts for one given caja. The caja is always
    ''' applied, and only deposits before the given day count.
    ''' </summary>
    Public Function traerImporte_Cheques_Depositados_IngresadosPorRecibos_FechaHasta(ByVal fechaHasta As String, ByVal IDCaja As Long) As Double
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT SUM(c.imp_cheque) AS ""Importe"" "
        query = query & "FROM Cheques_en_Recibos AS cr, "
        query = query & "Cheques_a_Cuentas_Bancarias AS ccb, "
        query = query & "Cheques AS c, "
        query = query & "Recibos AS r "
        query = query & "WHERE cr.fk_id_recibo = r.id_recibo "
        query = query & "and ccb.fk_id_cheque = c.id_cheque "
        query = query & "AND cr.fk_id_cheque = c.id_cheque "
        query = query & "AND cr.fk_id_caja = " & IDCaja & " "

        ' The time is fixed at 00:00:00 and the comparison is <, so a deposit dated on fechaHasta
        ' itself is excluded: passing day D covers everything up to the end of day D-1. CDate
        ' follows the current culture and throws on text it cannot parse.
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"
        query = query & "AND (c.fec_dep_cheque < '" & fechaHasta & "') "

        conPostgreSQL.consultas(query)

        ' SUM without GROUP BY returns one row even when nothing matches, and that row holds NULL.
        ' So the usual no-match case goes through obtenerNumeroNoNulo, and the Else only covers a
        ' result with no rows at all.
        If Not conPostgreSQL.estaVacio Then
            traerImporte_Cheques_Depositados_IngresadosPorRecibos_FechaHasta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporte_Cheques_Depositados_IngresadosPorRecibos_FechaHasta = 0
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Sums cheques received through receipts dated before the period but deposited within it. With
    ''' FiltroIDCaja 0, every caja is included.
    ''' </summary>
    Public Function traerImporte_Cheques_Depositados_IngresadosPorRecibos_EntreFecha(Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal FiltroIDCaja As Long = 0) As Double
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT SUM(c.imp_cheque) AS ""Importe"" "
        query = query & "FROM Cheques_en_Recibos AS cr, "
        query = query & "Cheques_a_Cuentas_Bancarias AS ccb, "
        query = query & "Cheques AS c, "
        query = query & "Recibos AS r "
        query = query & "WHERE cr.fk_id_recibo = r.id_recibo "
        query = query & "and ccb.fk_id_cheque = c.id_cheque "
        query = query & "AND cr.fk_id_cheque = c.id_cheque "
        If FiltroIDCaja <> 0 Then
            query = query & "AND cr.fk_id_caja = " & FiltroIDCaja & " "
        End If
        ' Both dates are needed; if either is empty, no date condition is added and the sum spans
        ' all dates. Desde starts at 00:00:00 and hasta ends at 23:59:59, so BETWEEN covers both
        ' whole days.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query = query & "AND (c.fec_dep_cheque BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
            ' The receipt date is compared with the start of the period. A cheque received before
            ' the range and deposited inside it counts; one received inside the range does not.
            query = query & "AND (r.fec_recibo < '" & fechaDesde & "' ) "
        End If

        conPostgreSQL.consultas(query)

        If Not conPostgreSQL.estaVacio Then
            traerImporte_Cheques_Depositados_IngresadosPorRecibos_EntreFecha = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporte_Cheques_Depositados_IngresadosPorRecibos_EntreFecha = 0
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Like the EntreFecha version, but it joins Tipos_Recibos so it can optionally restrict by
    ''' receipt type, and it does not limit the receipt date.
    ''' </summary>
    Public Function traerImporte_Cheques_Depositados_IngresadosPorRecibos_Caja(ByVal esCtaCte As String, Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal FiltroIDCaja As Long = 0) As Double
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT SUM(c.imp_cheque) AS ""Importe"" "
        query = query & "FROM Cheques_en_Recibos AS cr, "
        query = query & "Cheques_a_Cuentas_Bancarias AS ccb, "
        query = query & "Cheques AS c, "
        query = query & "Tipos_Recibos AS tr, "
        query = query & "Recibos AS r "
        query = query & "WHERE cr.fk_id_recibo = r.id_recibo "
        query = query & "AND r.fk_id_tipo_recibo = tr.id_tipo_recibo "
        If esCtaCte <> "" Then
            ' esCtaCte is parsed with CBool, so True, False or a numeric string is accepted and
            ' anything else throws. The Boolean concatenates as True or False, which PostgreSQL
            ' reads as a boolean literal. An empty string adds no type condition.
            query = query & "AND tr.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        query = query & "and ccb.fk_id_cheque = c.id_cheque "
        query = query & "AND cr.fk_id_cheque = c.id_cheque "
        If FiltroIDCaja <> 0 Then
            query = query & "AND cr.fk_id_caja = " & FiltroIDCaja & " "
        End If

        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query = query & "AND (c.fec_dep_cheque BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If
        conPostgreSQL.consultas(query)

        If Not conPostgreSQL.estaVacio Then
            traerImporte_Cheques_Depositados_IngresadosPorRecibos_Caja = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporte_Cheques_Depositados_IngresadosPorRecibos_Caja = 0
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Sums cheques that arrived through incoming fund movements (es_ingreso = True) dated before
    ''' the period and deposited within it.
    ''' </summary>
    Public Function traerImporte_Cheques_Depositados_IngresadosPorMF_EntreHasta(Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal FiltroIDCaja As Long = 0) As Double
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' The inner SELECT DISTINCT keeps one row per deposit link and amount, so a cheque
        ' appearing in several fund movements is added once. Two deposit links with equal amounts
        ' stay separate because their ids differ. The outer SUM then totals the remaining amounts.
        query = "SELECT SUM(t.imp_cheque) AS ""Importe"" FROM (SELECT DISTINCT ccb.id_cheque_a_cuenta_bancaria, c.imp_cheque "
        query = query & "FROM Cheques_en_movimientos_fondos AS cmf, "
        query = query & "Cheques_a_Cuentas_Bancarias AS ccb, "
        query = query & "Cheques AS c, "
        query = query & "Movimientos_Fondos AS mf "
        query = query & "WHERE cmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo "
        query = query & "AND mf.es_ingreso = True "
        query = query & "AND ccb.fk_id_cheque = c.id_cheque "
        query = query & "AND cmf.fk_id_cheque = c.id_cheque "
        If FiltroIDCaja <> 0 Then
            query = query & "AND cmf.fk_id_caja = " & FiltroIDCaja & " "
        End If
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query = query & "AND (c.fec_dep_cheque BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
            ' Only movements dated before fechaDesde qualify, mirroring the receipt-date rule in
            ' the EntreFecha receipt method.
            query = query & "AND (mf.fec_movimiento_fondo < '" & fechaDesde & "') "
        End If
        ' Names the derived table t, so the outer SUM can refer to t.imp_cheque.
        query = query & ") AS t "
        conPostgreSQL.consultas(query)

        If Not conPostgreSQL.estaVacio Then
            traerImporte_Cheques_Depositados_IngresadosPorMF_EntreHasta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporte_Cheques_Depositados_IngresadosPorMF_EntreHasta = 0
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Same DISTINCT sum over incoming fund movements, but with no condition on the movement date;
    ''' only the deposit date and caja filter it.
    ''' </summary>
    Public Function traerImporte_Cheques_Depositados_IngresadosPorMF_Caja(Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal FiltroIDCaja As Long = 0) As Double
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT SUM(t.imp_cheque) AS ""Importe"" FROM (SELECT DISTINCT ccb.id_cheque_a_cuenta_bancaria, c.imp_cheque "
        query = query & "FROM Cheques_en_movimientos_fondos AS cmf, "
        query = query & "Cheques_a_Cuentas_Bancarias AS ccb, "
        query = query & "Cheques AS c, "
        query = query & "Movimientos_Fondos AS mf "
        query = query & "WHERE cmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo "
        query = query & "AND mf.es_ingreso = True "
        query = query & "AND ccb.fk_id_cheque = c.id_cheque "
        query = query & "AND cmf.fk_id_cheque = c.id_cheque "
        If FiltroIDCaja <> 0 Then
            query = query & "AND cmf.fk_id_caja = " & FiltroIDCaja & " "
        End If
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query = query & "AND (c.fec_dep_cheque BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If
        query = query & ") AS t "
        conPostgreSQL.consultas(query)

        If Not conPostgreSQL.estaVacio Then
            traerImporte_Cheques_Depositados_IngresadosPorMF_Caja = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporte_Cheques_Depositados_IngresadosPorMF_Caja = 0
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' The caja is required here, and only deposits before the start of fechaHasta count, the same
    ''' cutoff as the receipt FechaHasta method. Adding the two results gives one caja's deposited
    ''' total up to the day before fechaHasta.
    ''' </summary>
    Public Function traerImporte_Cheques_Depositados_IngresadosPorMF_FechaHasta(ByVal fechaHasta As String, ByVal IDCaja As Long) As Double
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT SUM(t.imp_cheque) AS ""Importe"" FROM (SELECT DISTINCT ccb.id_cheque_a_cuenta_bancaria, c.imp_cheque "
        query = query & "FROM Cheques_en_movimientos_fondos AS cmf, "
        query = query & "Cheques_a_Cuentas_Bancarias AS ccb, "
        query = query & "Cheques AS c, "
        query = query & "Movimientos_Fondos AS mf "
        query = query & "WHERE cmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo "
        query = query & "AND mf.es_ingreso = True "
        query = query & "AND ccb.fk_id_cheque = c.id_cheque "
        query = query & "AND cmf.fk_id_cheque = c.id_cheque "
        query = query & "AND cmf.fk_id_caja = " & IDCaja & " "

        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"
        query = query & "AND (c.fec_dep_cheque < '" & fechaHasta & "') "

        query = query & ") AS t "
        conPostgreSQL.consultas(query)

        If Not conPostgreSQL.estaVacio Then
            traerImporte_Cheques_Depositados_IngresadosPorMF_FechaHasta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporte_Cheques_Depositados_IngresadosPorMF_FechaHasta = 0
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Reads the id from the current cursor row. getCheques_a_Cuentas_Bancarias selects this column
    ''' under exactly this name.
    ''' </summary>
    Public Function getid_cheque_a_cuenta_bancaria() As Long
        getid_cheque_a_cuenta_bancaria = conPostgreSQL.getCampo("id_cheque_a_cuenta_bancaria")
    End Function

    ''' <summary>
    ''' Advances the shared cursor. After one of the amount methods, it would instead walk the
    ''' single Importe row.
    ''' </summary>
    Public Function siguiente() As Boolean
        siguiente = conPostgreSQL.Siguiente()
    End Function

    Public Function estaVacio() As Boolean
        estaVacio = conPostgreSQL.estaVacio
    End Function

    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub

    ''' <summary>
    ''' Row count of whatever result conPostgreSQL currently holds.
    ''' </summary>
    Public Function CantidadRegistros() As Long
        CantidadRegistros = conPostgreSQL.TotalFilas
    End Function

End Class
