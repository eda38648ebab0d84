' Reads the own-credit-card payment rows of fund movements for listings and totals. Each query
' method replaces the shared conPostgreSQL object with a new clsConectarPostgreSQL, runs one
' statement and closes it. MaximoValor returns the highest id, the two dataset methods return
' DataSets, and the two traerImporte functions sum amounts over rows joined with their fund
' movement and card. The cursor methods and the get functions at the end work on whatever result
' conPostgreSQL currently holds, which any of the query methods here replaces.
Imports ClasesConexionGestionIntegral

Public Class clsTarjetas_Creditos_Propias_en_Movimiento_Fondos
    Private query As String
    Private util As clsUtilidades = New clsUtilidades


    ''' <summary>
    ''' Returns the highest id as getCampo gives it; on an empty table the aggregate still yields
    ''' one row, whose value is NULL.
    ''' </summary>
    Public Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT MAX(id_tarjeta_credito_propia_en_movimiento_fondo) AS ""IDTarjetaCreditoPropiaPago"" FROM Tarjetas_Creditos_Propias_en_Movimientos_Fondos"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        MaximoValor = conPostgreSQL.getCampo("IDTarjetaCreditoPropiaPago")
    End Function

    ''' <summary>
    ''' Returns every card payment row of one fund movement; there is no join, so rows are listed
    ''' even when their card id has no matching card.
    ''' </summary>
    Public Function getTarjetas_Creditos_Propias_en_Movimiento_Fondos_x_idMF_Dataset(ByVal idMF As Long) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT tcpmf.id_tarjeta_credito_propia_en_movimiento_fondo, "
        query &= "tcpmf.fk_id_movimiento_fondo, "
        query &= "tcpmf.imp_tarjeta_credito_propia_en_movimiento_fondo, "
        query &= "tcpmf.cbte_tarjeta_credito_propia_en_movimiento_fondo, "
        query &= "tcpmf.obs_tarjeta_credito_propia_en_movimiento_fondo, "
        query &= "tcpmf.fk_id_caja, "
        query &= "tcpmf.fk_id_tarjeta_credito_propia "
        query &= "FROM Tarjetas_Creditos_Propias_en_Movimientos_Fondos AS tcpmf "
        query &= "WHERE tcpmf.fk_id_movimiento_fondo = " & idMF & " "
        getTarjetas_Creditos_Propias_en_Movimiento_Fondos_x_idMF_Dataset = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Totals the card payments matching the filters: empty esCtaCte skips the current-account
    ''' filter, FiltroIDCaja 0 skips the cash box filter, and the dates apply only when both are
    ''' given.
    ''' </summary>
    Public Function traerImporte_Tarjetas_Creditos_Propias_en_Movimiento_Fondos(esCtaCte As String, Optional fechaDesde As String = "", Optional fechaHasta As String = "", Optional ByVal FiltroIDCaja As Long = 0) As Double
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT SUM(tcpmf.imp_tarjeta_credito_propia_en_movimiento_fondo) AS ""Importe"" "
        ' The inner join to Tarjetas_Creditos_Propias leaves out payments whose card id has no
        ' matching card.
        query &= "FROM Tarjetas_Creditos_Propias_en_Movimientos_Fondos AS tcpmf, "
        query &= "Tarjetas_Creditos_Propias AS tcp, "
        query &= "Movimientos_Fondos AS mf "
        query &= "WHERE tcpmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo "
        query &= "AND tcpmf.fk_id_tarjeta_credito_propia = tcp.id_tarjeta_credito_propia "
        If esCtaCte <> "" Then
            ' CBool turns the text into a Boolean, whose string form True or False is written into
            ' the SQL; text that CBool cannot parse raises an error before the query runs.
            query &= "AND mf.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        If FiltroIDCaja <> 0 Then
            query &= "AND tcpmf.fk_id_caja = " & FiltroIDCaja & " "
        End If
        ' With only one date given, no date filter is added at all.
        If fechaDesde <> "" And fechaHasta <> "" Then
            ' Whole days are covered: when both bounds are the same day, the range runs from
            ' 00:00:00 to 23:59:59 of that day.
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (mf.fec_movimiento_fondo BETWEEN '" + fechaDesde + "' " & _
                    "AND '" + fechaHasta + "') "
        End If
        conPostgreSQL.consultas(query)
        ' SUM without GROUP BY returns one row even when nothing matches, holding NULL, so that
        ' case is handled by obtenerNumeroNoNulo; the 0 branch covers a result with no rows.
        If Not conPostgreSQL.estaVacio Then
            traerImporte_Tarjetas_Creditos_Propias_en_Movimiento_Fondos = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporte_Tarjetas_Creditos_Propias_en_Movimiento_Fondos = 0
        End If
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Totals one cash box's card payments strictly before the start of fechaHasta. The cash box
    ''' filter is always applied, even for 0, and fechaHasta must hold a date because CDate is
    ''' called on it unchecked.
    ''' </summary>
    Public Function traerImporte_Tarjetas_Creditos_Propias_en_Movimiento_Fondos_FechaHasta(Optional fechaHasta As String = "", Optional ByVal IDCaja As Long = 0) As Double
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT SUM(tcpmf.imp_tarjeta_credito_propia_en_movimiento_fondo) AS ""Importe"" "
        query &= "FROM Tarjetas_Creditos_Propias_en_Movimientos_Fondos AS tcpmf, "
        query &= "Tarjetas_Creditos_Propias AS tcp, "
        query &= "Movimientos_Fondos AS mf "
        query &= "WHERE tcpmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo "
        query &= "AND tcpmf.fk_id_tarjeta_credito_propia = tcp.id_tarjeta_credito_propia "
        query &= "AND tcpmf.fk_id_caja = " & IDCaja & " "
        ' The bound is midnight at the start of fechaHasta and the comparison is <, so a movement
        ' at 08:00 on that day is not summed.
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"
        query &= "AND (mf.fec_movimiento_fondo < '" + fechaHasta + "') "
        conPostgreSQL.consultas(query)
        If Not conPostgreSQL.estaVacio Then
            traerImporte_Tarjetas_Creditos_Propias_en_Movimiento_Fondos_FechaHasta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporte_Tarjetas_Creditos_Propias_en_Movimiento_Fondos_FechaHasta = 0
        End If
        conPostgreSQL.closeConection()
    End Function
    Public Function getTarjetas_Creditos_Propias_en_Movimiento_Fondos_Dataset(Optional fechaDesde As String = "", Optional fechaHasta As String = "", Optional ByVal FiltroIDCaja As Long = 0) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' The payments of own cards in fund movements, with the same filters as the card coupons
        ' listing: the cash box when not 0, and the whole days from fechaDesde to fechaHasta when both
        ' are given.
        Dim valores As New List(Of Object)
        query = "SELECT tcpmf.id_tarjeta_credito_propia_en_movimiento_fondo AS ""ID"", "
        query &= "mf.fec_movimiento_fondo AS ""Fecha"", "
        ' Detalle joins the card description and the voucher with one space between them.
        query &= "tcp.des_tarjeta_credito_propia || ' ' || tcpmf.cbte_tarjeta_credito_propia_en_movimiento_fondo AS ""Detalle"", "
        query &= "tcpmf.imp_tarjeta_credito_propia_en_movimiento_fondo AS ""Importe"" "
        query &= "FROM Tarjetas_Creditos_Propias_en_Movimientos_Fondos AS tcpmf, "
        query &= "Tarjetas_Creditos_Propias AS tcp, "
        query &= "Movimientos_Fondos AS mf "
        query &= "WHERE tcpmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo "
        query &= "AND tcpmf.fk_id_tarjeta_credito_propia = tcp.id_tarjeta_credito_propia "
        If FiltroIDCaja <> 0 Then
            ' Parameter names are taken from valores.Count before each Add, so names and values
            ' stay in step: with a cash box the dates become @p1 and @p2, without one they become
            ' @p0 and @p1.
            query &= "AND tcpmf.fk_id_caja = @p" & valores.Count & " "
            valores.Add(FiltroIDCaja)
        End If
        If fechaDesde <> "" And fechaHasta <> "" Then
            query &= "AND (mf.fec_movimiento_fondo BETWEEN @p" & valores.Count & " AND @p" & (valores.Count + 1) & ") "
            valores.Add(CDate(fechaDesde).Date)
            ' The upper bound is the last second of fechaHasta, the date plus one day minus one
            ' second, which is 23:59:59 of that day.
            valores.Add(CDate(fechaHasta).Date.AddDays(1).AddSeconds(-1))
        End If
        query &= "ORDER BY mf.fec_movimiento_fondo "
        getTarjetas_Creditos_Propias_en_Movimiento_Fondos_Dataset = conPostgreSQL.consultas_DataSet(query, valores.ToArray())
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' These accessors read the current row of whatever result conPostgreSQL holds and convert the
    ''' getCampo value to Long implicitly, so they depend on the last query having selected that
    ''' column.
    ''' </summary>
    Public Function gettcpmf() As Long
        Return conPostgreSQL.getCampo("tcpmf")
    End Function

    Public Function getfk_id_tarjeta_credito_propia() As Long
        Return conPostgreSQL.getCampo("fk_id_tarjeta_credito_propia")
    End Function

    Public Function getid_tarjeta_credito_propia_en_movimiento_fondo() As Long
        Return conPostgreSQL.getCampo("id_tarjeta_credito_propia_en_movimiento_fondo")
    End Function

    ''' <summary>
    ''' Moves to the next row of the current result, returning the Boolean that
    ''' conPostgreSQL.Siguiente reports.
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
