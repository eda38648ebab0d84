' Works on sets of cash-payment links to fund movements instead of one row, mostly returning
' totals per currency. The DataSet methods and traerImporte_Efectivo_enMovimientosFondos add
' optional filters (income or expense, current-account flag, cash box, currency, dates) to a fixed
' join, run the SQL through conPostgreSQL and close the connection. MaximoValor, the getters and
' the cursor methods at the end read conPostgreSQL directly, and since every class here replaces
' that variable with a new object, they see the result of whichever query ran last on it.
Imports System.Data.OleDb

Public Class clsEfectivos_Medio_De_Pago_en_Movimientos_Fondos
    Private query As String
    Private util As New clsUtilidades

    ''' <summary>
    ''' Returns the largest link id from MAX over the whole table, read with getCampo after
    ''' closeConection.
    ''' </summary>
    Public Function MaximoValor() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT MAX(id_efectivo_medio_de_pago_en_movimiento_fondo) AS idEfectivo_medio_de_pago_en_movimiento_fondo FROM Efectivo_Medio_de_Pago_en_movimientos_fondos"
        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()
        Return conPostgreSQL.getCampo("idEfectivo_medio_de_pago_en_movimiento_fondo")
    End Function

    'Listado de los EMP en Movimiento Fondo en un DataSet
    Public Function getEfectivo_Medio_de_Pago_en_MovimientosFondos_x_idMovimientoFondo_Dataset(idMovimientoFondo As Long) As DataSet
        ' Returns the plain link rows of one fund movement, with no box, currency or date filter.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT empmf.id_efectivo_medio_de_pago_en_movimiento_fondo, "
        query = query & "empmf.fk_id_movimiento_fondo, "
        query = query & "empmf.fk_id_caja, "
        query = query & "empmf.fk_id_efectivo_medio_de_pago "
        query = query & "FROM Efectivo_Medio_de_Pago_en_movimientos_fondos AS empmf "
        query = query & "WHERE empmf.fk_id_movimiento_fondo = " & idMovimientoFondo & " "
        getEfectivo_Medio_de_Pago_en_MovimientosFondos_x_idMovimientoFondo_Dataset = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Balance per currency of one box before a date: Importe sums the amounts and Pesos sums each
    ''' amount times its imp_equivalente_peso, so 100 at rate 2 plus 50 at rate 3 give Importe 150
    ''' and Pesos 350.
    ''' </summary>
    Public Function getEfectivo_Medio_de_Pago_en_MovimientosFondos_HastaFecha_Dataset(esCtaCte As String, fechaHasta As String, idCaja As Long, Optional strIngresoEgreso As String = "") As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT m.id_moneda AS ""ID"", "
        query = query & "m.des_moneda AS ""Moneda"", "
        query = query & "SUM(emp.imp_efectivo_medio_de_pago) AS ""Importe"", "
        query = query & "SUM(emp.imp_efectivo_medio_de_pago * emp.imp_equivalente_peso) AS ""Pesos"" "
        query = query & "FROM Efectivo_Medio_de_Pago_en_movimientos_fondos AS empmf, "
        query = query & "Efectivo_Medio_de_Pago AS emp, "
        query = query & "monedas as m, "
        query = query & "Movimientos_Fondos AS mf "
        query = query & "WHERE empmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo "
        query = query & "AND empmf.fk_id_efectivo_medio_de_pago = emp.id_efectivo_medio_de_pago "
        ' Only the exact texts "Ingreso" and "Egreso" add a filter; any other value, the empty
        ' default included, keeps both kinds of movement.
        Select Case strIngresoEgreso
            Case "Ingreso"
                query = query & "AND (mf.es_ingreso = True) "
            Case "Egreso"
                query = query & "AND (mf.es_egreso = True) "
            Case Else
                'Muestra todos los movimientos
        End Select

        'Es_ctacte
        If esCtaCte <> "" Then
            ' An empty esCtaCte leaves the flag unfiltered; otherwise CBool must accept the text,
            ' such as "True" or "False", and the resulting Boolean is written into the SQL as True
            ' or False.
            query = query & "AND mf.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        query = query & "AND empmf.fk_id_caja = " & idCaja & " "
        query = query & "AND emp.fk_id_moneda = m.id_moneda "

        ' CDate parses with the current culture and the time is set to midnight, and the
        ' comparison below is strict, so a fechaHasta of day D counts movements up to the end of
        ' the day before D and none from D itself.
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"
        query = query & "AND (mf.fec_movimiento_fondo < '" & fechaHasta & "') "

        query = query & "GROUP BY "
        query = query & "m.id_moneda, "
        query = query & "m.des_moneda "

        getEfectivo_Medio_de_Pago_en_MovimientosFondos_HastaFecha_Dataset = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Sums only the raw amounts without the peso conversion, so with IDMoneda 0 amounts in
    ''' different currencies are added together; FiltroIDCaja 0 likewise means every box.
    ''' </summary>
    Public Function traerImporte_Efectivo_enMovimientosFondos(strIngresoEgreso As String, Optional fechaDesde As String = "", Optional fechaHasta As String = "", Optional FiltroIDCaja As Long = 0, Optional IDMoneda As Long = 0) As Double
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT SUM(emp.imp_efectivo_medio_de_pago) AS ""Importe"" "
        query = query & "FROM Efectivo_Medio_de_Pago_en_movimientos_fondos AS empmf, "
        query = query & "Efectivo_Medio_de_Pago AS emp, "
        query = query & "Movimientos_Fondos AS mf, "
        query = query & "movimientos_fondos_tipos mft, "
        query = query & "movimientos_fondos_categorias AS mfc "
        query = query & "WHERE empmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo "
        query = query & "AND empmf.fk_id_efectivo_medio_de_pago = emp.id_efectivo_medio_de_pago "
        ' These inner joins drop movements whose type row or whose type's category row is missing.
        query = query & "AND mf.fk_id_movimiento_fondo_tipo = mft.id_movimiento_fondo_tipo "
        query = query & "AND mft.fk_id_movimiento_fondo_categoria = mfc.id_movimiento_fondo_categoria "

        If IDMoneda <> 0 Then
            query = query & "AND emp.fk_id_moneda = " & IDMoneda & " "
        End If

        Select Case strIngresoEgreso
            Case "Ingreso"
                query = query & "AND (mf.es_ingreso = True) "
            Case "Egreso"
                query = query & "AND (mf.es_egreso = True) "
            Case Else
                'Muestra todos los movimientos
        End Select

        If FiltroIDCaja <> 0 Then
            query = query & "AND empmf.fk_id_caja = " & FiltroIDCaja & " "
        End If

        ' The range is added only when both dates are given; with either one empty there is no
        ' date filter. BETWEEN is inclusive, and the 00:00:00 and 23:59:59 bounds cover the first
        ' and last day whole.
        If fechaDesde <> "" And fechaHasta <> "" Then
            'Fechas Inicio y Fin
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query = query & "AND (mf.fec_movimiento_fondo BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        conPostgreSQL.consultas(query)
        ' A SUM with no GROUP BY returns one row even when nothing matches, with a NULL Importe
        ' that goes through obtenerNumeroNoNulo.
        If Not conPostgreSQL.estaVacio Then
            traerImporte_Efectivo_enMovimientosFondos = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporte_Efectivo_enMovimientosFondos = 0
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Gives the same per-currency Importe and Pesos totals as the HastaFecha version, but box,
    ''' flag and dates are all optional and the date range includes both end days instead of
    ''' stopping before one date.
    ''' </summary>
    Public Function getEfectivo_Medio_de_Pago_en_MovimientosFondos_Dataset(esCtaCte As String, Optional fechaDesde As String = "", Optional fechaHasta As String = "", Optional FiltroIDCaja As Long = 0, Optional strIngresoEgreso As String = "") As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT m.id_moneda AS ""ID"", "
        query = query & "m.des_moneda AS ""Moneda"", "
        query = query & "SUM(emp.imp_efectivo_medio_de_pago) AS ""Importe"", "
        query = query & "SUM(emp.imp_efectivo_medio_de_pago * emp.imp_equivalente_peso) AS ""Pesos"" "
        query = query & "FROM Efectivo_Medio_de_Pago_en_movimientos_fondos AS empmf, "
        query = query & "Efectivo_Medio_de_Pago AS emp, "
        query = query & "Monedas As m, "
        query = query & "Movimientos_Fondos AS mf "
        query = query & "WHERE empmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo "

        'Es_ctacte
        If esCtaCte <> "" Then
            query = query & "AND mf.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        Select Case strIngresoEgreso
            Case "Ingreso"
                query = query & "AND (mf.es_ingreso = True) "
            Case "Egreso"
                query = query & "AND (mf.es_egreso = True) "
            Case Else
                'Muestra todos los movimientos
        End Select

        'Filtro para Caja
        If FiltroIDCaja <> 0 Then
            query = query & "AND empmf.fk_id_caja = " & FiltroIDCaja & " "
        End If

        ' These join conditions follow the optional filters in the WHERE clause; being ANDed,
        ' their place does not change the result.
        query = query & "AND empmf.fk_id_efectivo_medio_de_pago = emp.id_efectivo_medio_de_pago "
        query = query & "AND emp.fk_id_moneda = m.id_moneda  "

        'Entre Fechas
        If fechaDesde <> "" And fechaHasta <> "" Then
            'Fechas Inicio y Fin
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query = query & "AND (mf.fec_movimiento_fondo BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        query = query & "GROUP BY "
        query = query & "m.id_moneda, "
        query = query & "m.des_moneda "

        getEfectivo_Medio_de_Pago_en_MovimientosFondos_Dataset = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()
    End Function

    Public Function getid_efectivo_medio_de_pago_en_movimiento_fondo() As Long
        ' This getter, the two after it and the cursor methods below read the current row of
        ' conPostgreSQL, so a query must have run through it first, and they reflect whichever
        ' class ran the latest one.
        Return conPostgreSQL.getCampo("id_efectivo_medio_de_pago_en_movimiento_fondo")
    End Function
    Public Function getfk_id_efectivo_medio_de_pago() As Long
        Return conPostgreSQL.getCampo("fk_id_efectivo_medio_de_pago")
    End Function
    Public Function getfk_id_movimiento_fondo() As Long
        Return conPostgreSQL.getCampo("fk_id_movimiento_fondo")
    End Function

    Public Function siguiente() As Boolean
        ' Moves conPostgreSQL to its next row and returns its result, which changes what the
        ' getters above read.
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
