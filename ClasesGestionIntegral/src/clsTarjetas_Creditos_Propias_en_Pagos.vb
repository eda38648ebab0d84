' Reads own-credit-card lines of payments: the highest id, the lines of one payment, summed
' amounts for a period or up to a day, and a dated detail list. Each query method replaces
' conPostgreSQL, runs its SQL and closes it. The sums read their value from the result kept after
' closing. The field getters and cursor helpers at the end read the current row of whatever
' conPostgreSQL the latest query left, so they depend on a query having loaded rows with those
' columns.
Imports ClasesConexionGestionIntegral

Public Class clsTarjetas_Creditos_Propias_en_Pagos
    Private query As String
    Private util As New clsUtilidades

    ''' <summary>
    ''' Returns the largest line id as text, read from the result after the connection is closed.
    ''' </summary>
    Public Function MaximoValor() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT MAX(id_tarjeta_credito_propia_en_pago) AS ""IDTarjetaCreditoPropiaPago"" " & _
                "FROM Tarjetas_Creditos_Propias_en_Pagos"
        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        Return conPostgreSQL.getCampo("IDTarjetaCreditoPropiaPago")

    End Function

#Region "Etapas del Proceso de Pago"

    ''' <summary>
    ''' Reads the card lines of one payment from the link table alone. With no join, lines are
    ''' returned even if their card row is gone.
    ''' </summary>
    Public Function getTarjetas_Creditos_Propias_en_Pagos_x_idPago_Dataset(ByVal idPago As Long) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT tcpp.id_tarjeta_credito_propia_en_pago, " & _
                "tcpp.fk_id_pago, " & _
                "tcpp.imp_tarjeta_credito_propia_en_pago, " & _
                "tcpp.cbte_tarjeta_credito_propia_en_pago, " & _
                "tcpp.obs_tarjeta_credito_propia_en_pago, " & _
                "tcpp.fk_id_caja, " & _
                "tcpp.fk_id_tarjeta_credito_propia " & _
                "FROM Tarjetas_Creditos_Propias_en_Pagos AS tcpp " & _
                "WHERE tcpp.fk_id_pago = " & idPago & " "
        getTarjetas_Creditos_Propias_en_Pagos_x_idPago_Dataset = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' The inner join with Tarjetas_Creditos_Propias counts only lines whose card row exists. Empty
    ''' esCtaCte means both account types; zero caja and empty dates mean no filter, and dates apply
    ''' only when both are given.
    ''' </summary>
    Public Function traerImporte_Tarjetas_Creditos_Propias_en_Pagos(ByVal esCtaCte As String, _
                                                                    Optional ByVal fechaDesde As String = "", _
                                                                    Optional ByVal fechaHasta As String = "", _
                                                                    Optional ByVal FiltroIDCaja As Long = 0) As Double

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT SUM(tcpp.imp_tarjeta_credito_propia_en_pago) AS ""Importe"" " & _
                "FROM Tarjetas_Creditos_Propias_en_Pagos AS tcpp, " & _
                "Tarjetas_Creditos_Propias AS tcp, " & _
                "Tipos_Pagos AS tp, " & _
                "Pagos AS p " & _
                "WHERE tcpp.fk_id_pago = p.id_pago " & _
                "AND p.fk_id_tipo_pago = tp.id_tipo_pago " & _
                "AND tcpp.fk_id_tarjeta_credito_propia = tcp.id_tarjeta_credito_propia "
        ' CBool turns esCtaCte into True or False, which is written as a boolean literal. Text
        ' CBool cannot read throws before the query runs.
        If Not esCtaCte = "" Then query &= "AND tp.es_ctacte = " & CBool(esCtaCte) & " "
        If FiltroIDCaja <> 0 Then query &= "AND tcpp.fk_id_caja = " & FiltroIDCaja & " "
        ' The range covers whole days, from 00:00:00 of fechaDesde to 23:59:59 of fechaHasta,
        ' inclusive.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (p.fec_pago BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        conPostgreSQL.consultas(query)
        ' SUM without GROUP BY returns one row, NULL when nothing matches, so the total passes
        ' through obtenerNumeroNoNulo. The else branch handles only an empty result.
        If Not conPostgreSQL.estaVacio Then
            traerImporte_Tarjetas_Creditos_Propias_en_Pagos = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporte_Tarjetas_Creditos_Propias_en_Pagos = 0
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Card total of one cash box before a given day, with no payment-type filter. The cash box
    ''' condition is always added, so IDCaja 0 matches lines stored with caja 0. fechaHasta must be
    ''' text CDate can read.
    ''' </summary>
    Public Function traerImporte_Tarjetas_Creditos_Propias_en_Pagos_FechaHasta(Optional ByVal fechaHasta As String = "", _
                                                                               Optional ByVal IDCaja As Long = 0) As Double

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT SUM(tcpp.imp_tarjeta_credito_propia_en_pago) AS ""Importe"" " & _
                "FROM Tarjetas_Creditos_Propias_en_Pagos AS tcpp, " & _
                "Tarjetas_Creditos_Propias AS tcp, " & _
                "Pagos AS p " & _
                "WHERE tcpp.fk_id_pago = p.id_pago " & _
                "AND tcpp.fk_id_tarjeta_credito_propia = tcp.id_tarjeta_credito_propia " & _
                "AND tcpp.fk_id_caja = " & IDCaja & " "
        ' Only the day is kept, set to midnight, and "<" leaves that day out: a payment at 10:00
        ' on it is not counted, while one at 23:00 the day before is.
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"
        query &= "AND (p.fec_pago < '" & fechaHasta & "') "
        conPostgreSQL.consultas(query)
        If Not conPostgreSQL.estaVacio Then
            traerImporte_Tarjetas_Creditos_Propias_en_Pagos_FechaHasta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporte_Tarjetas_Creditos_Propias_en_Pagos_FechaHasta = 0
        End If
        conPostgreSQL.closeConection()

    End Function

    Public Function getTarjetas_Creditos_Propias_en_Pagos_Dataset(Optional ByVal fechaDesde As String = "", _
                                                                  Optional ByVal fechaHasta As String = "", _
                                                                  Optional ByVal FiltroIDCaja As Long = 0) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' The payments made with own cards, with the same filters as the card payments in fund
        ' movements: the cash box when not 0, and the whole days from fechaDesde to fechaHasta when
        ' both are given.
        Dim valores As New List(Of Object)
        ' In PostgreSQL, || yields NULL if either side is NULL, so a line with no receipt text
        ' gets a NULL Detalle.
        query = "SELECT tcpp.id_tarjeta_credito_propia_en_pago AS ""ID"", " & _
                "p.fec_pago AS ""Fecha"", " & _
                "tcp.des_tarjeta_credito_propia || ' ' || tcpp.cbte_tarjeta_credito_propia_en_pago AS ""Detalle"", " & _
                "tcpp.imp_tarjeta_credito_propia_en_pago AS ""Importe"" " & _
                "FROM Tarjetas_Creditos_Propias_en_Pagos AS tcpp, " & _
                "Tarjetas_Creditos_Propias AS tcp, " & _
                "Pagos AS p " & _
                "WHERE tcpp.fk_id_pago = p.id_pago " & _
                "AND tcpp.fk_id_tarjeta_credito_propia = tcp.id_tarjeta_credito_propia "
        If FiltroIDCaja <> 0 Then
            ' Each placeholder takes its number from valores.Count before the value is added,
            ' keeping name and list position in step. With a cash box and both dates, the box is
            ' @p0 and the dates are @p1 and @p2. Without the box, the dates are @p0 and @p1.
            query &= "AND tcpp.fk_id_caja = @p" & valores.Count & " "
            valores.Add(FiltroIDCaja)
        End If
        If fechaDesde <> "" And fechaHasta <> "" Then
            query &= "AND (p.fec_pago BETWEEN @p" & valores.Count & " AND @p" & (valores.Count + 1) & ") "
            valores.Add(CDate(fechaDesde).Date)
            ' Midnight of the day after fechaHasta, minus one second, gives 23:59:59 of
            ' fechaHasta, matching the string bounds used by the totals.
            valores.Add(CDate(fechaHasta).Date.AddDays(1).AddSeconds(-1))
        End If
        query &= "ORDER BY p.fec_pago "
        getTarjetas_Creditos_Propias_en_Pagos_Dataset = conPostgreSQL.consultas_DataSet(query, valores.ToArray())
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Reads fk_id_pago from the current row of conPostgreSQL, as left by the latest query, and
    ''' converts it implicitly to Long.
    ''' </summary>
    Public Function getfk_id_pago() As Long
        Return conPostgreSQL.getCampo("fk_id_pago")
    End Function

    Public Function getfk_id_tarjeta_credito_propia() As Long
        Return conPostgreSQL.getCampo("fk_id_tarjeta_credito_propia")
    End Function

    Public Function getid_tarjeta_credito_propia_en_pago() As Long
        Return conPostgreSQL.getCampo("id_tarjeta_credito_propia_en_pago")
    End Function

    Public Function siguiente() As Boolean
        Return conPostgreSQL.Siguiente
    End Function

    Public Function estaVacio() As Boolean
        Return conPostgreSQL.estaVacio
    End Function

    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub

    ''' <summary>
    ''' Row count of the last result loaded into conPostgreSQL.
    ''' </summary>
    Public Function CantidadRegistros() As Long
        Return conPostgreSQL.TotalFilas
    End Function

#End Region

End Class
