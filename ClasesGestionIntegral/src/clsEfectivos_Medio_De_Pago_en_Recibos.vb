' Reads cash amounts received through receipts from Efectivo_Medio_de_Pago_en_Recibos joined with
' the cash entries. It offers the link rows of one receipt, per-currency totals (raw amount and
' peso value) for cash boxes before a date or within a date range, and a single summed amount.
' This class keeps no row fields of its own. The DataSet methods hand their result straight back,
' while siguiente, primero, estaVacio, CantidadRegistros and the three get methods read the
' current result held in conPostgreSQL. Because every method here and in the classes above assigns
' a new connection object to conPostgreSQL, the cursor methods see only the most recent query.
Imports ClasesConexionGestionIntegral
Public Class clsEfectivos_Medio_De_Pago_en_Recibos
    Private query As String
    Private util As New clsUtilidades

    ''' <summary>
    ''' Returns the highest link id straight from getCampo, read after closing. Unlike the other
    ''' reads, it is not passed through the null helpers, so an empty table yields whatever getCampo
    ''' gives for the NULL that MAX returns.
    ''' </summary>
    Public Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT MAX(id_efectivo_medio_de_pago_en_recibo) AS idEfectivo_medio_de_pago_en_recibo FROM Efectivo_Medio_de_Pago_en_Recibos"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        Return conPostgreSQL.getCampo("idEfectivo_medio_de_pago_en_recibo")
    End Function

    ''' <summary>
    ''' One row per cash link of the receipt, including the cash box each cash line went to.
    ''' </summary>
    Public Function getEfectivo_Medio_de_Pago_en_Recibos_x_idRecibo_Dataset(ByVal idRecibo As Long) As DataSet
        Dim dts As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT empr.id_efectivo_medio_de_pago_en_recibo, "
        query = query + "empr.fk_id_recibo, "
        query = query + "empr.fk_id_caja, "
        query = query + "empr.fk_id_efectivo_medio_de_pago "
        query = query + "FROM Efectivo_Medio_de_Pago_en_Recibos AS empr "
        query = query & "WHERE empr.fk_id_recibo = " & idRecibo & " "
        dts = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
        Return dts
    End Function

    ''' <summary>
    ''' Groups by currency and returns, per currency, the summed amount and the sum of amount times
    ''' imp_equivalente_peso for one cash box. For example, rows of 10 at 900 and 20 at 950 in the
    ''' same currency give Importe 30 and Pesos 28000. Only receipts dated before the start of
    ''' fechaHasta are counted.
    ''' </summary>
    Public Function getEfectivo_Medio_de_Pago_en_Recibos_HastaFecha_Dataset(ByVal esCtaCte As String, ByVal fechaHasta As String, ByVal idCaja As Long) As DataSet
        Dim dts As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT m.id_moneda AS ""ID"", "
        query = query + "m.des_moneda AS ""Moneda"", "
        query = query + "SUM(emp.imp_efectivo_medio_de_pago) AS ""Importe"", "
        query = query + "SUM(emp.imp_efectivo_medio_de_pago * emp.imp_equivalente_peso) AS ""Pesos"" "
        query = query + "FROM Efectivo_Medio_de_Pago_en_Recibos AS empr, "
        query = query + "Efectivo_Medio_de_Pago AS emp, "
        query = query + "monedas as m, "
        query = query + "Tipos_Recibos AS tr, "
        query = query + "Recibos AS r "
        query = query + "WHERE empr.fk_id_recibo = r.id_recibo "
        query = query + "AND empr.fk_id_efectivo_medio_de_pago = emp.id_efectivo_medio_de_pago "
        query = query & "AND empr.fk_id_caja = " & idCaja & " "
        query = query + "AND emp.fk_id_moneda = m.id_moneda "
        query = query + "AND r.fk_id_tipo_recibo = tr.id_tipo_recibo "
        ' An empty esCtaCte drops the account filter, so both kinds of receipt type are summed.
        ' Any other value must parse with CBool; for example, "True" adds "AND tr.es_ctacte =
        ' True".
        If Not esCtaCte = "" Then
            query = query & "AND tr.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        ' The time part of fechaHasta is discarded and midnight used, and the comparison is
        ' strict, so nothing from that day itself is included, even receipts earlier than the
        ' given time.
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") + " 00:00:00" 'Formateo la fecha 
        query = query + "AND (r.fec_recibo < '" + fechaHasta + "') "
        query = query + "GROUP BY "
        query = query + "m.id_moneda, "
        query = query + "m.des_moneda "
        dts = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
        Return dts
    End Function


    ''' <summary>
    ''' Sums the raw amounts, without the peso factor, so with IDMoneda 0 amounts in different
    ''' currencies are added together. A value of 0 means "no filter" for both the currency and the
    ''' cash box.
    ''' </summary>
    Public Function traerImporte_Efectivo_enRecibos(Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal FiltroIDCaja As Long = 0, Optional ByVal IDMoneda As Long = 0) As Double
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT SUM(emp.imp_efectivo_medio_de_pago) AS ""Importe"" "
        query = query + "FROM Efectivo_Medio_de_Pago_en_Recibos AS empr, "
        query = query + "Recibos AS r, "
        query = query + "Efectivo_Medio_de_Pago AS emp "
        query = query + "WHERE empr.fk_id_efectivo_medio_de_pago = emp.id_efectivo_medio_de_pago "
        query = query + "AND empr.fk_id_recibo = r.id_recibo "
        If IDMoneda <> 0 Then
            query = query & "AND emp.fk_id_moneda = " & IDMoneda & " "
        End If
        If FiltroIDCaja <> 0 Then
            query = query & "AND empr.fk_id_caja = " & FiltroIDCaja & " "
        End If
        ' The range is applied only when both dates are given; a single date is ignored and all
        ' dates are summed. The bounds cover whole days, from 00:00:00 of fechaDesde to 23:59:59
        ' of fechaHasta.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") + " 00:00:00" 'Formateo la fecha 
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") + " 23:59:59" 'Formateo la fecha 
            query = query + "AND (r.fec_recibo BETWEEN '" + fechaDesde + "' AND '" + fechaHasta + "') "
        End If
        conPostgreSQL.consultas(query)
        ' SUM over no matching rows still returns one row holding NULL, so that case goes through
        ' obtenerNumeroNoNulo. The 0 branch covers a result with no rows at all.
        If Not conPostgreSQL.estaVacio Then
            traerImporte_Efectivo_enRecibos = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporte_Efectivo_enRecibos = 0
        End If
        conPostgreSQL.closeConection()
        Return traerImporte_Efectivo_enRecibos
    End Function


    ''' <summary>
    ''' Works like the HastaFecha query, but the cash box and the date range are optional. Dates are
    ''' an inclusive whole-day range applied only when both are given, and FiltroIDCaja 0 covers
    ''' every cash box. Filters are appended in a different order than in the HastaFecha query,
    ''' which does not change the result.
    ''' </summary>
    Public Function getEfectivo_Medio_de_Pago_en_Recibos_Dataset(ByVal esCtaCte As String, Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal FiltroIDCaja As Long = 0) As DataSet
        Dim dts As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT m.id_moneda AS ""ID"", "
        query = query + "m.des_moneda AS ""Moneda"", "
        query = query + "SUM(emp.imp_efectivo_medio_de_pago) AS ""Importe"", "
        query = query + "SUM(emp.imp_efectivo_medio_de_pago * emp.imp_equivalente_peso) AS ""Pesos"" "
        query = query + "FROM Efectivo_Medio_de_Pago_en_Recibos AS empr, "
        query = query + "Efectivo_Medio_de_Pago AS emp, "
        query = query + "monedas as m, "
        query = query + "Recibos AS r, "
        query = query + "Tipos_Recibos AS tr "
        query = query + "WHERE empr.fk_id_recibo = r.id_recibo "
        query = query + "AND r.fk_id_tipo_recibo = tr.id_tipo_recibo "
        If Not esCtaCte = "" Then
            query = query & "AND tr.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        If FiltroIDCaja <> 0 Then
            query = query & "AND empr.fk_id_caja = " & FiltroIDCaja & " "
        End If
        query = query + "AND empr.fk_id_efectivo_medio_de_pago = emp.id_efectivo_medio_de_pago "
        query = query + "AND emp.fk_id_moneda = m.id_moneda "
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") + " 00:00:00" 'Formateo la fecha 
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") + " 23:59:59" 'Formateo la fecha 
            query = query + "AND (r.fec_recibo BETWEEN '" + fechaDesde + "' AND '" + fechaHasta + "') "
        End If
        query = query + "GROUP BY "
        query = query + "m.id_moneda, "
        query = query + "m.des_moneda "
        dts = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
        Return dts
    End Function

    ''' <summary>
    ''' These getters read the named column of the current row in conPostgreSQL, converted
    ''' implicitly to Long. They need a preceding query on conPostgreSQL whose result has that
    ''' column.
    ''' </summary>
    Public Function getid_efectivo_medio_de_pago_en_recibo() As Long
        Return conPostgreSQL.getCampo("id_efectivo_medio_de_pago_en_recibo")
    End Function

    Public Function getfk_id_efectivo_medio_de_pago() As Long
        Return conPostgreSQL.getCampo("fk_id_efectivo_medio_de_pago")
    End Function

    Public Function getfk_id_recibo() As Long
        Return conPostgreSQL.getCampo("fk_id_recibo")
    End Function

    ''' <summary>
    ''' siguiente moves to the next row of the last result and primero goes back to the first, so
    ''' callers can walk the rows in a loop.
    ''' </summary>
    Public Function siguiente() As Boolean
        Return conPostgreSQL.Siguiente
    End Function

    Public Function estaVacio() As Boolean
        Return conPostgreSQL.estaVacio
    End Function

    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub

    Public Function CantidadRegistros() As Long
        Return conPostgreSQL.TotalFilas
    End Function

End Class
