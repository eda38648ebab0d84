''' <summary>
''' Reads the links between fondo movements and other payment methods from PostgreSQL. It returns
''' the latest link id, the links of one fondo movement, two filtered totals of payment amounts and
''' a display list. Query methods build SQL in the query field with optional conditions, replace
''' conPostgreSQL with a new connection, run the SQL and close it. The getters and cursor methods at
''' the end read the current row of whatever result conPostgreSQL holds, so they depend on the query
''' run last on it. Their field names match the columns of the per-fondo-movement query.
''' </summary>
Public Class clsOtros_Medio_De_Pago_en_Movimientos_Fondos

    Private query As String
    Private util As New clsUtilidades

    ''' <summary>
    ''' Returns the highest link id in the text form getCampo gives, read after the connection is
    ''' closed; on an empty table MAX yields NULL.
    ''' </summary>
    Public Function MaximoValor() As String

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT MAX(id_otro_medio_de_pago_en_movimiento_fondo) AS idOtro_medio_de_pago_en_movimiento_fondo FROM Otro_Medio_de_Pago_en_movimientos_fondos"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        Return conPostgreSQL.getCampo("idOtro_medio_de_pago_en_movimiento_fondo")

    End Function

    ''' <summary>
    ''' Returns the raw link rows of one fondo movement; the three getters below read these same
    ''' column names.
    ''' </summary>
    Public Function getOtro_Medio_de_Pago_en_MovimientosFondos_x_idMovimientoFondo_Dataset(ByVal idMovimientoFondo As Long) As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT ompmf.id_otro_medio_de_pago_en_movimiento_fondo, "
        query &= "ompmf.fk_id_movimiento_fondo, "
        query &= "ompmf.fk_id_caja, "
        query &= "ompmf.fk_id_otro_medio_de_pago "
        query &= "FROM Otro_Medio_de_Pago_en_movimientos_fondos AS ompmf "
        query &= "WHERE ompmf.fk_id_movimiento_fondo = " & idMovimientoFondo & " "
        getOtro_Medio_de_Pago_en_MovimientosFondos_x_idMovimientoFondo_Dataset = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Sums other payment method amounts over fondo movements, adding one condition per filter; an
    ''' empty string, a 0 caja or an unmatched Ingreso/Egreso value leaves that filter out.
    ''' </summary>
    Public Function traerImporte_Otro_Medio_de_Pago_en_MovimientosFondos(ByVal esCtaCte As String, Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal FiltroIDCaja As Long = 0, Optional ByVal strIngresoEgreso As String = "") As Double

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT SUM(omp.imp_otro_medio_de_pago) AS ""Importe"" "
        query &= "FROM Otro_Medio_de_Pago_en_movimientos_fondos AS ompmf, "
        query &= "Otro_Medio_de_Pago AS omp, "
        query &= "Movimientos_Fondos AS mf "
        query &= "WHERE ompmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo "
        query &= "AND ompmf.fk_id_otro_medio_de_pago = omp.id_otro_medio_de_pago "
        ' CBool writes True or False into the SQL; text that is not a boolean throws before the
        ' query runs.
        If esCtaCte <> "" Then
            query = query & "AND mf.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        Select Case strIngresoEgreso
            Case "Ingreso"
                query &= "AND (mf.es_ingreso = True) "
            Case "Egreso"
                query &= "AND (mf.es_egreso = True) "
            Case Else
        End Select
        If FiltroIDCaja <> 0 Then
            query = query & "AND ompmf.fk_id_caja = " & FiltroIDCaja & " "
        End If

        ' Both dates are needed; each is widened to a whole day, so equal bounds cover that day
        ' from 00:00:00 to 23:59:59.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query = query & "AND (mf.fec_movimiento_fondo BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        conPostgreSQL.consultas(query)
        ' SUM gives one row even with no matches, its NULL Importe passing through
        ' util.obtenerNumeroNoNulo; 0 is returned only when no row comes back.
        If Not conPostgreSQL.estaVacio Then
            traerImporte_Otro_Medio_de_Pago_en_MovimientosFondos = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporte_Otro_Medio_de_Pago_en_MovimientosFondos = 0
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Sums one caja's other payment amounts strictly before fechaHasta's day begins, so the
    ''' movements of fechaHasta itself are left out and only earlier days count.
    ''' </summary>
    Public Function traerImporte_Otros_en_MovimientosFondos_FechaHasta(Optional ByVal fechaHasta As String = "", Optional ByVal IDCaja As Long = 0, Optional ByVal strIngresoEgreso As String = "") As Double

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT SUM(omp.imp_otro_medio_de_pago) AS ""Importe"" "
        query &= "FROM Otro_Medio_de_Pago_en_movimientos_fondos AS ompmf, "
        query &= "Otro_Medio_de_Pago AS omp, "
        query &= "Movimientos_Fondos AS mf "
        query &= "WHERE ompmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo "
        query &= "AND ompmf.fk_id_otro_medio_de_pago = omp.id_otro_medio_de_pago "

        ' Only the exact strings Ingreso and Egreso narrow the sum; any other value keeps both
        ' kinds.
        Select Case strIngresoEgreso
            Case "Ingreso"
                query &= "AND (mf.es_ingreso = True) "
            Case "Egreso"
                query &= "AND (mf.es_egreso = True) "
            Case Else
        End Select

        ' The caja condition is always added here, so IDCaja 0 matches only rows whose caja id is
        ' 0, unlike the other methods where 0 keeps every caja.
        query = query & "AND ompmf.fk_id_caja = " & IDCaja & " "
        ' fechaHasta must parse as a date even though it is Optional; CDate on the empty default
        ' throws.
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"
        query = query & "AND (mf.fec_movimiento_fondo < '" & fechaHasta & "') "

        conPostgreSQL.consultas(query)
        If Not conPostgreSQL.estaVacio Then
            traerImporte_Otros_en_MovimientosFondos_FechaHasta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporte_Otros_en_MovimientosFondos_FechaHasta = 0
        End If
        conPostgreSQL.closeConection()

    End Function


    ''' <summary>
    ''' Builds the display list of other payment methods for optional movement kind, caja and date
    ''' range, ordered by fondo movement date, with a constant False Transferir column on every row.
    ''' </summary>
    Public Function getOtros_Medio_de_Pago_en_MovimientosFondos_Dataset(Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal FiltroIDCaja As Long = 0, Optional ByVal strIngresoEgreso As String = "") As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT ompmf.id_otro_medio_de_pago_en_movimiento_fondo AS ""ID"", "
        query &= "mf.fec_movimiento_fondo AS ""Fecha"", "
        query &= "omp.des_otro_medio_de_pago AS ""Detalle"", "
        query &= "omp.imp_otro_medio_de_pago AS ""Importe"", "
        query &= "False AS ""Transferir"" "
        query &= "FROM Otro_Medio_de_Pago_en_movimientos_fondos AS ompmf, "
        query &= "Otro_Medio_de_Pago AS omp, "
        query &= "Movimientos_Fondos AS mf "
        query &= "WHERE ompmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo "
        query &= "AND ompmf.fk_id_otro_medio_de_pago = omp.id_otro_medio_de_pago "

        Select Case strIngresoEgreso
            Case "Ingreso"
                query &= "AND (mf.es_ingreso = True) "
            Case "Egreso"
                query &= "AND (mf.es_egreso = True) "
            Case Else
        End Select

        If FiltroIDCaja <> 0 Then
            query = query & "AND ompmf.fk_id_caja = " & FiltroIDCaja & " "
        End If
        ' The range needs both dates; with only one given, no date filter is added.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query = query & "AND (mf.fec_movimiento_fondo BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If
        query &= "ORDER BY mf.fec_movimiento_fondo "

        getOtros_Medio_de_Pago_en_MovimientosFondos_Dataset = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' These getters read the current row of the result in conPostgreSQL, so the last query run
    ''' there must include these columns.
    ''' </summary>
    Public Function getfk_id_movimiento_fondo() As Long
        getfk_id_movimiento_fondo = conPostgreSQL.getCampo("fk_id_movimiento_fondo")
    End Function
    Public Function getfk_id_otro_medio_de_pago() As Long
        getfk_id_otro_medio_de_pago = conPostgreSQL.getCampo("fk_id_otro_medio_de_pago")
    End Function
    Public Function getid_otro_medio_de_pago_en_movimiento_fondo() As Long
        getid_otro_medio_de_pago_en_movimiento_fondo = conPostgreSQL.getCampo("id_otro_medio_de_pago_en_movimiento_fondo")
    End Function

    ''' <summary>
    ''' siguiente, estaVacio, primero and CantidadRegistros act on the result currently in
    ''' conPostgreSQL, following whichever query ran last on it.
    ''' </summary>
    Public Function siguiente() As Boolean
        siguiente = conPostgreSQL.Siguiente
    End Function

    Public Function estaVacio() As Boolean
        estaVacio = conPostgreSQL.estaVacio
    End Function

    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub

    Public Function CantidadRegistros() As Long
        CantidadRegistros = conPostgreSQL.TotalFilas
    End Function

End Class
