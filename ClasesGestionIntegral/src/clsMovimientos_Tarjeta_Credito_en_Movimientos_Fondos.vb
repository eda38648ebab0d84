''' <summary>
''' Runs list and total queries over links between credit-card movements and fund movements: the
''' highest link id, a list DataSet for a date range and caja, card-amount sums with optional
''' filters, and the links of one fund movement. Each query method assigns a new object to the
''' shared conPostgreSQL and closes it before returning normally. siguiente, estaVacio, primero,
''' CantidadRegistros and getid_movimiento_tarjeta_credito_en_movimiento_fondo run no query and act
''' on whatever result that shared object last holds, from this or any other class. The optional
''' caja filters default to False, which as a Long is 0 and means no caja restriction.
''' </summary>
Public Class clsMovimientos_Tarjeta_Credito_en_Movimientos_Fondos

    ' ------------------------------------------------------------------------------------------------------------
    ' Definición de las variables.
    ' ------------------------------------------------------------------------------------------------------------
    Private query As String
    Private util As New clsUtilidades

    ' ------------------------------------------------------------------------------------------------------------    
    ' Funcion    : MaximoValor.
    ' Detalles   : Obtiene el MAXIMO VALOR EXISTENTE dentro de la tabla.
    ' Parametros : NO recibe nada.
    ' Retorno    : Un String que contiene el MAXIMO VALOR ID de la tabla.
    ' ------------------------------------------------------------------------------------------------------------
    Public Function MaximoValor() As String

        ' Conecto con la BD
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")


        ' MAX over the whole link table; it is aliased so getCampo can read it by name.
        query = "SELECT MAX(id_movimiento_tarjeta_credito_en_movimiento_fondo) AS idMovimiento_tarjeta_credito_en_movimiento_fondo FROM Movimientos_Tarjeta_Credito_en_movimientos_fondos"

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        ' The field is read after the connection is closed and returned as String through implicit
        ' conversion, not parsed as a number.
        MaximoValor = conPostgreSQL.getCampo("idMovimiento_tarjeta_credito_en_movimiento_fondo")

    End Function
    ' ------------------------------------------------------------------------------------------------------------

    Public Function getMovimientos_Tarjeta_Credito_en_MovimientosFondos_Dataset(Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal FiltroIDCaja As Long = False) As DataSet

        ' Conecto con la BD
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' ------------------------------------------------------------------------------------------------------------
        query = "SELECT mtcmf.id_movimiento_tarjeta_credito_en_movimiento_fondo AS ""ID"", "
        query = query & "mf.fec_movimiento_fondo AS ""Fecha"", "
        query = query & "tc.des_tarjeta_credito "
        query = query & "|| ' ' || "
        query = query & "mtc.nro_movimiento_tarjeta_credito AS ""Detalle"", "
        query = query & "mtc.imp_movimiento_tarjeta_credito AS ""Importe"", "
        ' Every row carries a Transferir column fixed at False.
        query = query & "False AS ""Transferir"" "
        query = query & "FROM Movimientos_Tarjeta_Credito_en_movimientos_fondos AS mtcmf, "
        query = query & "Movimientos_Tarjeta_Credito AS mtc, "
        query = query & "Tarjetas_Credito AS tc, "
        query = query & "Movimientos_Fondos AS mf "
        query = query & "WHERE mtcmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo "
        query = query & "AND mtc.fk_id_tarjeta_credito = tc.id_tarjeta_credito "
        query = query & "AND mtcmf.fk_id_movimiento_tarjeta_credito = mtc.id_movimiento_tarjeta_credito "
        ' Comparing the Long with False compares it with 0, so the default skips the caja filter
        ' and any other value restricts to that caja.
        If FiltroIDCaja <> False Then
            query = query & "AND mtcmf.fk_id_caja = " & FiltroIDCaja & " "
        End If
        ' Both dates are required; if either is empty, no date filter applies. The range covers
        ' whole days: Desde becomes that day at 00:00:00 and Hasta that day at 23:59:59, inclusive
        ' through BETWEEN. CDate throws on text it cannot parse.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query = query & "AND (mf.fec_movimiento_fondo BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If
        ' Rows come sorted by fund-movement date, oldest first.
        query = query & "ORDER BY mf.fec_movimiento_fondo "
        getMovimientos_Tarjeta_Credito_en_MovimientosFondos_Dataset = conPostgreSQL.consultas_DataSet(query)
        ' ------------------------------------------------------------------------------------------------------------

        conPostgreSQL.closeConection()

    End Function
    ' ------------------------------------------------------------------------------------------------------------

    ' Determina la suma de los importes de TODOS los Mov Tarj Credito en Mov Fondos.
    Public Function traerImporte_Movimientos_Tarjeta_Credito_en_MovimientosFondos(ByVal esCtaCte As String, Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal FiltroIDCaja As Long = False, Optional ByVal strIngresoEgreso As String = "") As Double

        ' Conecto con la BD
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' SUM without GROUP BY yields one row even when nothing matches (its value is then NULL),
        ' so the result normally goes through obtenerNumeroNoNulo rather than the Else branch.
        query = "SELECT SUM(mtc.imp_movimiento_tarjeta_credito) AS ""Importe"" "
        query = query & "FROM Movimientos_Tarjeta_Credito_en_movimientos_fondos AS mtcmf, "
        query = query & "Movimientos_Tarjeta_Credito AS mtc, "
        query = query & "Movimientos_Fondos AS mf "
        query = query & "WHERE mtcmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo "
        query = query & "AND mtcmf.fk_id_movimiento_tarjeta_credito = mtc.id_movimiento_tarjeta_credito "
        ' Empty skips the current-account filter; otherwise CBool's True or False is concatenated
        ' as an SQL boolean literal, and text CBool cannot convert throws.
        If esCtaCte <> "" Then
            query = query & "AND mf.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        ' Only Ingreso or Egreso adds a flag filter; any other value, including the default empty
        ' string, sums both kinds.
        Select Case strIngresoEgreso
            Case "Ingreso"
                query = query & "AND (mf.es_ingreso = True) "
            Case "Egreso"
                query = query & "AND (mf.es_egreso = True) "
            Case Else
        End Select

        ' Same whole-day inclusive range as the list query, and it is applied only when both dates
        ' are given.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query = query & "AND (mf.fec_movimiento_fondo BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If
        If FiltroIDCaja <> False Then
            query = query & "AND mtcmf.fk_id_caja = " & FiltroIDCaja & " "
        End If


        conPostgreSQL.consultas(query)
        If Not conPostgreSQL.estaVacio Then
            traerImporte_Movimientos_Tarjeta_Credito_en_MovimientosFondos = CDbl(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe")))
        Else
            traerImporte_Movimientos_Tarjeta_Credito_en_MovimientosFondos = 0
        End If
        conPostgreSQL.closeConection()

    End Function


    ' Determina la suma de los importes de los Mov Tarj Credito en estado Listo anteriores a la fecha.
    Public Function traerImporte_Movimientos_Tarjeta_Credito_en_MovimientosFondos_HastaFecha(Optional ByVal fechaHasta As String = "", Optional ByVal FiltroIDCaja As Long = False) As Double

        ' Conecto con la BD
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT SUM(mtc.imp_movimiento_tarjeta_credito) AS ""Importe"" "
        query = query & "FROM Movimientos_Tarjeta_Credito_en_movimientos_fondos AS mtcmf, "
        query = query & "Movimientos_Tarjeta_Credito AS mtc, "
        query = query & "Movimientos_Fondos AS mf "
        query = query & "WHERE mtcmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo "

        query = query & "AND mtcmf.fk_id_movimiento_tarjeta_credito = mtc.id_movimiento_tarjeta_credito "
        ' Only card movements whose estado is 'Listo' are summed.
        query = query & "AND mtc.estado_movimiento_tarjeta_credito = 'Listo' "

        If FiltroIDCaja <> False Then
            query = query & "AND mtcmf.fk_id_caja = " & FiltroIDCaja & " "
        End If

        ' fechaHasta is optional in the signature. When it is empty, no upper date bound is applied.
        ' The bound is midnight at the start of that day with strict <, so movements on that day
        ' itself are excluded.
        If fechaHasta <> "" Then
            ' The connection is already open at this point, so it is closed before the parse error
            ' is rethrown to the caller.
            Try
                fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"
            Catch
                conPostgreSQL.closeConection()
                Throw
            End Try
            query = query & "AND (mf.fec_movimiento_fondo < '" & fechaHasta & "') "
        End If
        ' A fixed lower bound on the fund-movement date applies on every call, even when
        ' fechaHasta is empty.
        query = query & "AND (mf.fec_movimiento_fondo >= '2009-07-29 23:24:43') "

        conPostgreSQL.consultas(query)
        If Not conPostgreSQL.estaVacio Then
            ' As in the other sum, the single aggregate row means a NULL total reaches
            ' obtenerNumeroNoNulo.
            traerImporte_Movimientos_Tarjeta_Credito_en_MovimientosFondos_HastaFecha = CDbl(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe")))
        Else
            traerImporte_Movimientos_Tarjeta_Credito_en_MovimientosFondos_HastaFecha = 0
        End If
        conPostgreSQL.closeConection()

    End Function


    Public Function getMovimientos_Tarjeta_Credito_en_MovimientosFondos_idMovimientoFondo_Dataset(ByVal idMovimientoFondo As Long) As DataSet

        ' Conecto con la BD
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' ------------------------------------------------------------------------------------------------------------
        query = "SELECT mtcmf.id_movimiento_tarjeta_credito_en_movimiento_fondo, "
        query = query & "mtcmf.fk_id_movimiento_fondo, "
        query = query & "mtcmf.fk_id_movimiento_tarjeta_credito "
        query = query & "FROM Movimientos_Tarjeta_Credito_en_movimientos_fondos AS mtcmf "
        query = query & "WHERE mtcmf.fk_id_movimiento_fondo = " & idMovimientoFondo & " "
        ' Returns the raw link rows of one fund movement, without the joins or aliases of the list
        ' DataSet.
        getMovimientos_Tarjeta_Credito_en_MovimientosFondos_idMovimientoFondo_Dataset = conPostgreSQL.consultas_DataSet(query)
        ' ------------------------------------------------------------------------------------------------------------

        conPostgreSQL.closeConection()

    End Function


    ' ------------------------------------------------------------------------------------------------------------
    ' Me devuelve el ID de la tabla Movimientos_Tarjeta_Credito_en_movimientos_fondos.
    Public Function getid_movimiento_tarjeta_credito_en_movimiento_fondo() As Long

        ' Reads the current row of the last result held by the shared conPostgreSQL, so it is
        ' meaningful only after a query that selected this column.
        Return CLng(conPostgreSQL.getCampo("id_movimiento_tarjeta_credito_en_movimiento_fondo"))

    End Function
    ' ------------------------------------------------------------------------------------------------------------

    Public Function siguiente() As Boolean
        ' Forwards to the shared conPostgreSQL; advances through whichever result was fetched
        ' last, by any class.
        Return conPostgreSQL.Siguiente()
    End Function
    Public Function estaVacio() As Boolean
        Return conPostgreSQL.estaVacio()
    End Function
    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub
    Public Function CantidadRegistros() As Long
        ' Row count of the last result on the shared connection object, not a count of the table.
        Return conPostgreSQL.TotalFilas
    End Function


End Class
