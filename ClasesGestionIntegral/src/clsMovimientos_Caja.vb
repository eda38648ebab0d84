' Reads cash movements from the Movimientos_Caja table: a distinct list of details, filtered
' listings and per-currency totals as DataSets, and single sums as Double. Each query method puts
' a fresh connection in conPostgreSQL, appends each optional filter only when its argument is
' non-empty or nonzero, runs the SQL and closes the connection. The field getters, siguiente,
' primero, estaVacio and CantidadRegistros work on whatever result conPostgreSQL holds, so they
' must be called after a query has set it.
Option Explicit On

Public Class clsMovimientos_Caja
    Private query As String
    Private util As New clsUtilidades

    ''' <summary>
    ''' Returns the highest id as the raw field value without conversion. On an empty table, MAX
    ''' yields null, which is passed through as getCampo gives it.
    ''' </summary>
    Public Function MaximoValor() As String

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT MAX(id_movimiento_caja) AS idMovimiento_Caja FROM Movimientos_Caja"

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        Return conPostgreSQL.getCampo("idMovimiento_Caja")

    End Function

    Public Function getDetalles_de_Movimientos_Caja_DataSet() As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' DISTINCT with ORDER BY gives each detail text once, in alphabetical order.
        query = "SELECT DISTINCT mc.des_movimiento_caja AS ""Detalle"" "
        query &= "FROM movimientos_caja mc "
        query &= "ORDER BY mc.des_movimiento_caja "

        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(Me.query)
        conPostgreSQL.closeConection()
        Return ds
    End Function

    ''' <summary>
    ''' Each optional argument left at its default adds no filter, so a call with only esCtaCte
    ''' lists every movement of every box and date.
    ''' </summary>
    Public Function getMovimientos_Caja_DataSet(ByVal esCtaCte As String, _
                                                Optional ByVal fechaDesde As String = "", _
                                                Optional ByVal fechaHasta As String = "", _
                                                Optional ByVal FiltroDetalle As String = "", _
                                                Optional ByVal FiltroIDCaja As Long = 0) As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "mc.id_movimiento_caja AS ""ID"", "
        query &= "mc.fec_movimiento_caja AS ""Fecha"", "
        query &= "mc.des_movimiento_caja AS ""Detalle"", "
        query &= "mc.imp_movimiento_caja AS ""Importe"", "
        query &= "m.des_moneda AS ""Moneda"", "
        ' Converts each amount to pesos: 10 units with an equivalent of 350 gives 3500.
        query &= "(mc.imp_movimiento_caja * mc.imp_equivalente_peso) AS ""Pesos"", "
        query &= "o.des_operario AS ""Usuario"", "
        query &= "mc.obs_movimiento_caja AS ""Observaciones"" "

        query &= "FROM Movimientos_Caja AS mc, "
        query &= "Operarios AS o, "
        query &= "Monedas As m "

        ' Implicit inner joins drop any movement whose operator or currency row is missing.
        query &= "WHERE mc.fk_id_operario = o.id_operario "
        query &= "AND mc.fk_id_moneda = m.id_moneda "

        ' An empty esCtaCte includes both kinds of movement. Any other text must pass CBool or the
        ' call throws.
        If esCtaCte <> "" Then
            query &= "AND mc.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        ' A box id of 0 means all boxes.
        If Not FiltroIDCaja = 0 Then
            query &= "AND mc.fk_id_caja = " & FiltroIDCaja & " "
        End If

        If FiltroDetalle <> "" Then
            ' Wrapping the filter in % makes ILIKE match it anywhere in the detail, ignoring case,
            ' so "caja" matches "Cierre de Caja". Quotes are doubled to stay inside the literal.
            FiltroDetalle = "%" & Replace(FiltroDetalle, "'", "''") & "%"
            query &= "AND (mc.des_movimiento_caja ILIKE '" & FiltroDetalle & "') "
        End If

        ' The range applies only when both dates are given, and one date alone is ignored. The
        ' bounds are widened to whole days, from 00:00:00 on the first day to 23:59:59 on the
        ' last.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (mc.fec_movimiento_caja BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        query &= "ORDER BY mc.fec_movimiento_caja"

        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(Me.query)
        conPostgreSQL.closeConection()
        Return ds
    End Function

    ''' <summary>
    ''' Takes the same filters as the listing, minus the detail, and groups the result into one row
    ''' per currency, with the raw sum and its pesos total.
    ''' </summary>
    Public Function getMovimientosCaja_x_Moneda_Dataset(ByVal esCtaCte As String, _
                                                        Optional ByVal fechaDesde As String = "", _
                                                        Optional ByVal fechaHasta As String = "", _
                                                        Optional ByVal FiltroIDCaja As String = "") As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT m.id_moneda AS ""ID"", "
        query &= "m.des_moneda AS ""Moneda"", "
        query &= "SUM(mc.imp_movimiento_caja) AS ""Importe"", "
        query &= "SUM(mc.imp_movimiento_caja * mc.imp_equivalente_peso) AS ""Pesos"" "

        query &= "FROM Movimientos_Caja AS mc, "
        query &= "Monedas As m "

        query &= "WHERE mc.fk_id_moneda = m.id_moneda "

        If esCtaCte <> "" Then
            query &= "AND mc.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        ' The box id arrives as text. An empty string skips the filter, "0" also skips it through
        ' the numeric comparison, and non-numeric text throws in that comparison.
        If FiltroIDCaja <> "" AndAlso Not FiltroIDCaja = 0 Then
            query &= "AND mc.fk_id_caja = " & FiltroIDCaja & " "
        End If

        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (mc.fec_movimiento_caja BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        query &= "GROUP BY "
        query &= "m.id_moneda, "
        query &= "m.des_moneda "

        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(Me.query)
        conPostgreSQL.closeConection()
        Return ds
    End Function

    ''' <summary>
    ''' Totals per currency everything recorded before the given day, for one box or for all boxes
    ''' when idCaja is 0. fechaHasta is required, since CDate throws on empty text.
    ''' </summary>
    Public Function getMovimientosCaja_HastaFecha_Dataset(ByVal esCtaCte As String, _
                                                          ByVal fechaHasta As String, _
                                                          ByVal idCaja As Long) As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT m.id_moneda AS ""ID"", "
        query &= "m.des_moneda AS ""Moneda"", "
        query &= "SUM(mc.imp_movimiento_caja) AS ""Importe"", "
        query &= "SUM(mc.imp_movimiento_caja * mc.imp_equivalente_peso) AS ""Pesos"" "

        query &= "FROM Movimientos_Caja AS mc, "
        query &= "Monedas As m "

        query &= "WHERE mc.fk_id_moneda = m.id_moneda "

        If esCtaCte <> "" Then
            query &= "AND mc.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        If idCaja <> 0 Then
            query &= "AND (mc.fk_id_caja = " & idCaja & ") "
        End If

        ' The time is set to 00:00:00 and compared with <, so movements on fechaHasta itself are
        ' excluded.
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"
        query &= "AND (mc.fec_movimiento_caja < '" & fechaHasta & "') "

        query &= "GROUP BY "
        query &= "m.id_moneda, "
        query &= "m.des_moneda "

        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(Me.query)
        conPostgreSQL.closeConection()
        Return ds
    End Function

    ''' <summary>
    ''' Sums raw amounts over all dates and boxes. When IDMoneda is 0, amounts in different
    ''' currencies are added together without the peso equivalent.
    ''' </summary>
    Public Function traerImporte_Efectivo_enMovimientoCaja(ByVal esCtaCte As String, Optional ByVal IDMoneda As Long = 0) As Double
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT SUM(mc.imp_movimiento_caja) AS ""Importe"" "
        query &= "FROM Movimientos_Caja AS mc "
        ' 1=1 lets every optional filter start with AND, whether or not an earlier one was added.
        query &= "WHERE 1=1 "

        If IDMoneda <> 0 Then
            query &= "AND mc.fk_id_moneda = " & IDMoneda & " "
        End If

        If esCtaCte <> "" Then
            query &= "AND mc.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        conPostgreSQL.consultas(query)

        ' SUM returns one row even when nothing matches, with a null value that
        ' obtenerNumeroNoNulo handles before CDbl. The empty branch returns 0. The result is
        ' assigned to the function name so the connection can close before returning.
        If Not conPostgreSQL.estaVacio Then
            traerImporte_Efectivo_enMovimientoCaja = CDbl(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe")))
        Else
            traerImporte_Efectivo_enMovimientoCaja = 0
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' These getters read the current row of the last query. CLng and CDbl throw if the column is
    ''' null or absent from that result.
    ''' </summary>
    Public Function getid_movimiento_caja() As Long
        Return CLng(conPostgreSQL.getCampo("id_movimiento_caja"))
    End Function

    Public Function getimp_movimiento_caja() As Double
        Return CDbl(conPostgreSQL.getCampo("imp_movimiento_caja"))
    End Function

    Public Function getdes_movimiento_caja() As String
        Return conPostgreSQL.getCampo("des_movimiento_caja")
    End Function

    ''' <summary>
    ''' Moves to the next row of the result held by conPostgreSQL. Its return value is passed
    ''' straight through to the caller.
    ''' </summary>
    Public Function siguiente() As Boolean
        Return conPostgreSQL.Siguiente
    End Function

    Public Function estaVacio() As Boolean
        Return conPostgreSQL.estaVacio
    End Function

    ''' <summary>
    ''' Moves back to the first row, so a caller can read the same result again without rerunning
    ''' the query.
    ''' </summary>
    Public Sub primero()
        Call conPostgreSQL.Primero()
    End Sub

    Public Function CantidadRegistros() As Long
        Return conPostgreSQL.TotalFilas
    End Function

    ''' <summary>
    ''' Unlike getMovimientos_Caja_DataSet, both dates are required here, because CDate throws on
    ''' empty text. The result is a single pesos total over the inclusive day range.
    ''' </summary>
    Public Function traerImporteMovimientos_Caja(ByVal esCtaCte As String, ByVal fechaDesde As String, ByVal fechaHasta As String, ByVal FiltroIDCaja As Long) As Double

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "SUM(mc.imp_movimiento_caja * mc.imp_equivalente_peso) AS ""Pesos"" "

        query &= "FROM Movimientos_Caja AS mc "
        query &= "WHERE 1=1 "

        If esCtaCte <> "" Then
            query &= "AND mc.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        If Not FiltroIDCaja = 0 Then
            query &= "AND mc.fk_id_caja = " & FiltroIDCaja & " "
        End If

        ' Widens the dates to whole days, matching the range used by the listing methods.
        fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
        query &= "AND (mc.fec_movimiento_caja BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "

        conPostgreSQL.consultas(query)

        ' Returns 0 when there is no row. A row whose sum is null, because nothing matched, goes
        ' through obtenerNumeroNoNulo before CDbl.
        If Not conPostgreSQL.estaVacio Then
            traerImporteMovimientos_Caja = CDbl(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Pesos")))
        Else
            traerImporteMovimientos_Caja = 0
        End If

        conPostgreSQL.closeConection()
    End Function

End Class
