''' <summary>
''' Reads the links between bank account movements and fondo movements, each tied to a caja, from
''' PostgreSQL. It returns the latest link id, the links of one fondo movement, a filtered total of
''' linked amounts and two display lists with bank and account details. Each query method builds its
''' SQL in the query field by appending optional conditions, puts a fresh connection in
''' conPostgreSQL, runs the SQL and closes the connection. Dataset methods hand back the whole
''' result, while MaximoValor and the total read a field from conPostgreSQL itself. The cursor
''' methods near the end only read whatever result conPostgreSQL holds, so some query must run
''' before them.
''' </summary>
Public Class clsMovimientos_Cuenta_Bancaria_en_Movimientos_Fondos

    ''' <summary>
    ''' Holds the SQL of whichever method ran last; each query method rebuilds it from its first
    ''' string.
    ''' </summary>
    Private query As String
    Private util As New clsUtilidades

    ''' <summary>
    ''' Returns the highest link id in the text form getCampo gives; on an empty table MAX yields
    ''' NULL.
    ''' </summary>
    Public Function MaximoValor() As String

        ' conPostgreSQL is not declared in this class, so replacing it here also changes what the
        ' cursor methods below read.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT MAX(id_movimiento_cuenta_bancaria_en_movimiento_fondo) AS idMovimiento_cuenta_bancaria_en_movimiento_fondo FROM Movimientos_Cuenta_Bancaria_en_movimientos_fondos"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        ' The field is read after closeConection, so this relies on the query result staying in
        ' conPostgreSQL once the connection is closed.
        Return conPostgreSQL.getCampo("idMovimiento_cuenta_bancaria_en_movimiento_fondo")

    End Function

    ''' <summary>
    ''' Returns the raw link rows of one fondo movement;
    ''' id_movimiento_cuenta_bancaria_en_movimiento_fondo is the same column name that
    ''' getid_movimiento_cuenta_bancaria_en_movimiento_fondo reads.
    ''' </summary>
    Public Function getMovimientos_Cuenta_Bancaria_en_MovimientosFondos_idMovimientoFondo_Dataset(ByVal idMovimientoFondo As Long) As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT mcbmf.id_movimiento_cuenta_bancaria_en_movimiento_fondo, "
        query &= "mcbmf.fk_id_movimiento_fondo, "
        query &= "mcbmf.fk_id_caja, "
        query &= "mcbmf.fk_id_movimiento_cuenta_bancaria "
        query &= "FROM Movimientos_Cuenta_Bancaria_en_movimientos_fondos AS mcbmf "
        query &= "WHERE mcbmf.fk_id_movimiento_fondo = " & idMovimientoFondo & " "
        getMovimientos_Cuenta_Bancaria_en_MovimientosFondos_idMovimientoFondo_Dataset = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Sums the bank movement amounts linked to fondo movements, adding one condition per filter;
    ''' an empty string, a 0 caja or an unmatched Ingreso/Egreso value leaves that filter out.
    ''' </summary>
    Public Function traerImporte_Movimientos_Cuenta_Bancaria_en_MovimientosFondos(ByVal esCtaCte As String, Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal FiltroIDCaja As Long = 0, Optional ByVal strIngresoEgreso As String = "") As Double

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT SUM(mcb.imp_movimiento_cuenta_bancaria) AS ""Importe"" "
        query &= "FROM Movimientos_Cuenta_Bancaria_en_movimientos_fondos AS mcbmf, "
        query &= "Movimientos_Cuentas_Bancarias AS mcb, "
        query &= "Movimientos_Fondos AS mf "
        query &= "WHERE mcbmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo "
        query &= "AND mcbmf.fk_id_movimiento_cuenta_bancaria = mcb.id_movimiento_cuenta_bancaria "
        ' CBool turns the text into True or False, written into the SQL as that word; text that is
        ' not a boolean makes CBool throw before any query runs.
        If esCtaCte <> "" Then
            query = query & "AND mf.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        ' Only the exact strings Ingreso and Egreso add a condition; any other value sums both
        ' kinds of movement.
        Select Case strIngresoEgreso
            Case "Ingreso"
                query &= "AND (mf.es_ingreso = True) "
            Case "Egreso"
                query &= "AND (mf.es_egreso = True) "
            Case Else
        End Select
        If FiltroIDCaja <> 0 Then
            query = query & "AND mcbmf.fk_id_caja = " & FiltroIDCaja & " "
        End If
        ' The range needs both dates; with only one given, no date filter is added. Each bound is
        ' widened to a whole day, so equal from and to dates cover that day from 00:00:00 to
        ' 23:59:59.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query = query & "AND (mf.fec_movimiento_fondo BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        conPostgreSQL.consultas(query)
        ' SUM gives one row even when nothing matches, with a NULL Importe that passes through
        ' util.obtenerNumeroNoNulo; the 0 branch covers a result with no row at all.
        If Not conPostgreSQL.estaVacio Then
            traerImporte_Movimientos_Cuenta_Bancaria_en_MovimientosFondos = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporte_Movimientos_Cuenta_Bancaria_en_MovimientosFondos = 0
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Builds the display list of linked bank movements for an optional caja and date range,
    ''' ordered by the fondo movement date.
    ''' </summary>
    Public Function getMovimientos_Cuenta_Bancaria_en_MovimientosFondos_Dataset(Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal FiltroIDCaja As Long = 0) As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT mcbmf.id_movimiento_cuenta_bancaria_en_movimiento_fondo AS ""ID"", "
        query &= "mf.fec_movimiento_fondo AS ""Fecha"", "
        ' Detalle joins account type, bank name, account number and movement number with
        ' separators; in PostgreSQL a NULL in any part makes the whole Detalle NULL.
        query &= "cb.tipo_cuenta_bancaria "
        query &= "|| ' Bco.: ' || "
        query &= "b.des_banco "
        query &= "|| ' ' || "
        query &= "cb.nro_cuenta_bancaria "
        query &= "|| ' ' || "
        query &= "mcb.nro_movimiento_cuenta_bancaria AS ""Detalle"", "
        query &= "mcb.imp_movimiento_cuenta_bancaria AS ""Importe"", "
        ' Every row gets a constant False Transferir column.
        query &= "False AS ""Transferir"" "
        query &= "FROM Movimientos_Cuenta_Bancaria_en_movimientos_fondos AS mcbmf, "
        query &= "Movimientos_Cuentas_Bancarias AS mcb, "
        query &= "Movimientos_Fondos AS mf, "
        query &= "Bancos AS b, "
        query &= "Cuentas_Bancarias AS cb "
        query &= "WHERE mcbmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo "
        query &= "AND mcbmf.fk_id_movimiento_cuenta_bancaria = mcb.id_movimiento_cuenta_bancaria "
        query &= "AND mcb.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        query &= "AND cb.fk_id_banco = b.id_banco "
        ' A caja id of 0 keeps every caja.
        If FiltroIDCaja <> 0 Then
            query = query & "AND mcbmf.fk_id_caja = " & FiltroIDCaja & " "
        End If
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query = query & "AND (mf.fec_movimiento_fondo BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If
        query &= "ORDER BY mf.fec_movimiento_fondo "

        getMovimientos_Cuenta_Bancaria_en_MovimientosFondos_Dataset = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Reads the current row of the result held in conPostgreSQL, so the last query run there must
    ''' include this column.
    ''' </summary>
    Public Function getid_movimiento_cuenta_bancaria_en_movimiento_fondo() As Long
        getid_movimiento_cuenta_bancaria_en_movimiento_fondo = conPostgreSQL.getCampo("id_movimiento_cuenta_bancaria_en_movimiento_fondo")
    End Function

    ''' <summary>
    ''' siguiente, estaVacio, primero and CantidadRegistros all act on the result currently in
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


    ''' <summary>
    ''' Lists linked bank movements with bank and account details, filtered by account and by the
    ''' bank movement's own date rather than the fondo movement date.
    ''' </summary>
    Public Function getMovimientos_Cuenta_Bancaria_en_MovimientosFondos_EntreFecha_Dataset(ByVal fechaDesde As String, ByVal fechaHasta As String, Optional ByVal strVisado As String = "", Optional ByVal IDCuentaBancaria As Long = 0) As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT mcbmf.id_movimiento_cuenta_bancaria_en_movimiento_fondo AS ""ID"", "
        query &= "cb.tipo_cuenta_bancaria AS ""Tipo"", "
        query &= "b.des_banco AS ""Banco"", "
        query &= "cb.nro_cuenta_bancaria AS ""Cuenta"", "
        query &= "mcb.nro_movimiento_cuenta_bancaria AS ""Número"", "
        query &= "mcb.imp_movimiento_cuenta_bancaria AS ""Importe"", "
        ' Dia and Semana come from the bank movement date; Semana uses the same to_char text as
        ' the ordering, so week 5 shows as ' 05' with a leading sign space.
        query &= "date_part('day'::text, mcb.fec_movimiento_cuenta_bancaria) AS ""Dia"", "
        query &= "to_char(date_part('WEEK'::text, mcb.fec_movimiento_cuenta_bancaria),'00') AS ""Semana"", "
        query &= "mcb.fec_movimiento_cuenta_bancaria AS ""Vencimiento"", "
        query &= "mf.des_movimiento_fondo AS ""Detalle"" "
        query &= "FROM Movimientos_Cuenta_Bancaria_en_movimientos_fondos AS mcbmf, "
        query &= "Movimientos_Cuentas_Bancarias AS mcb, "
        query &= "Movimientos_Fondos AS mf, "
        query &= "Bancos AS b, "
        query &= "Cuentas_Bancarias AS cb "
        query &= "WHERE mcbmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo "
        query &= "AND mcbmf.fk_id_movimiento_cuenta_bancaria = mcb.id_movimiento_cuenta_bancaria "
        query &= "AND mcb.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        query &= "AND cb.fk_id_banco = b.id_banco "
        ' An account id of 0 keeps every account.
        If IDCuentaBancaria <> 0 Then
            query = query & "AND cb.id_cuenta_bancaria = " & IDCuentaBancaria & " "
        End If
        ' Both dates are required arguments, yet passing empty strings still drops the date
        ' filter.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query = query & "AND (mcb.fec_movimiento_cuenta_bancaria BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If
        ' Ordering is by ISO year and week number; rows inside a week come in no set order.
        query &= "ORDER BY "
        ' to_char pads each week to two digits, so week 5 (' 05') sorts before week 12 (' 12')
        ' within one ISO year when the joined text is compared.
        query &= "date_part('isoyear'::text, mcb.fec_movimiento_cuenta_bancaria) || to_char(date_part('WEEK'::text, mcb.fec_movimiento_cuenta_bancaria),'00') "

        getMovimientos_Cuenta_Bancaria_en_MovimientosFondos_EntreFecha_Dataset = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

    End Function

End Class
