''' <summary>
''' Reads Cheques_Propios_en_movimientos_fondos, which ties own cheques to fund movements and
''' cashboxes. It gives the highest id, the rows of one fund movement as a DataSet, and the summed
''' amount of active own cheques under optional filters. The id and navigation methods at the end
''' read the shared conPostgreSQL directly. They therefore act on the result of the last query run
''' through that object, whether by this class or by any other.
''' </summary>
Public Class clsCheques_Propios_en_Movimientos_Fondos
    'consultas a la tabla
    Private query As String
    Private util As clsUtilidades

    Public Sub New()
        util = New clsUtilidades
    End Sub

    ''' <summary>
    ''' The value comes from getCampo after the connection is closed. On an empty table, SQL MAX
    ''' yields NULL, and no conversion is done here.
    ''' </summary>
    Public Function MaximoValor() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT MAX(id_cheque_propio_en_movimiento_fondo) AS idChequePropio_en_movimiento_fondo FROM Cheques_Propios_en_movimientos_fondos"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        Return conPostgreSQL.getCampo("idChequePropio_en_movimiento_fondo")
    End Function

    Public Function getCheques_Propios_en_movimientos_fondos_idMovimientoFondo_Dataset(ByVal idMovimientoFondo As Long) As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT cpmf.id_cheque_propio_en_movimiento_fondo, "
        query &= "cpmf.fk_id_movimiento_fondo, "
        query &= "cpmf.fk_id_caja, "
        query &= "cpmf.fk_id_cheque_propio "
        query &= "FROM Cheques_Propios_en_movimientos_fondos AS cpmf "
        query &= "WHERE cpmf.fk_id_movimiento_fondo = " & idMovimientoFondo & " "
        getCheques_Propios_en_movimientos_fondos_idMovimientoFondo_Dataset = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Each filter is added only when set. strIngresoEgreso must be exactly "Ingreso" or "Egreso";
    ''' any other text, including empty, keeps both kinds. FiltroIDCaja 0 means every cashbox, and
    ''' the dates apply only when both are given.
    ''' </summary>
    Public Function traerImporte_Cheques_Propios_en_MovimientosFondos(Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal FiltroIDCaja As Long = 0, Optional ByVal strIngresoEgreso As String = "") As Double
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT SUM(cp.imp_cheque_propio) AS ""Importe"" "
        query &= "FROM Cheques_Propios_en_movimientos_fondos AS cpmf, "
        query &= "Cheques_Propios AS cp, "
        query &= "Movimientos_Fondos AS mf "
        query &= "WHERE cpmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo "
        query &= "AND cpmf.fk_id_cheque_propio = cp.id_cheque_propio "
        query &= "AND cp.estado_cheque_propio = 'ACTIVO' "
        Select Case strIngresoEgreso
            Case "Ingreso"
                query &= "AND (mf.es_ingreso = True) "
            Case "Egreso"
                query &= "AND (mf.es_egreso = True) "
        End Select
        If FiltroIDCaja <> 0 Then
            query &= "AND cpmf.fk_id_caja = " & FiltroIDCaja & " "
        End If
        If fechaDesde <> "" And fechaHasta <> "" Then
            ' The start is set to 00:00:00 and the end to 23:59:59, so BETWEEN takes in both whole
            ' days. CDate parses the text with the current culture and throws on text it cannot
            ' read.
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (mf.fec_movimiento_fondo BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If
        conPostgreSQL.consultas(query)
        ' SUM over no matching rows still returns one row holding NULL, and that row goes through
        ' obtenerNumeroNoNulo. The 0.0 branch only covers a result with no rows at all.
        If Not conPostgreSQL.estaVacio Then
            traerImporte_Cheques_Propios_en_MovimientosFondos = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporte_Cheques_Propios_en_MovimientosFondos = 0.0
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Reads the column from the current row of conPostgreSQL and converts it implicitly to Long.
    ''' It therefore needs an earlier query on that object that returns this column.
    ''' </summary>
    Public Function getid_cheque_propio_en_movimiento_fondo() As Long
        Return conPostgreSQL.getCampo("id_cheque_propio_en_movimiento_fondo")
    End Function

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
