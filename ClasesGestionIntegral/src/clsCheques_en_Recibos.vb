' Reads Cheques_en_Recibos, which links cheques to receipts and cash boxes, through the
' conPostgreSQL connection object that each query method replaces with a new one. Each method
' builds SQL by concatenation, runs it and then closes the connection, with no Try/Finally around
' the work. Results are the highest link id, a receipt's rows as a DataSet, summed amounts of
' received cheques under account-type, cash-box, state and date filters, and yes/no checks on
' whether a receipt's cheques were rejected, cashed or referenced by other movements. The
' navigation methods at the end walk the rows of whatever consultas query last ran on
' conPostgreSQL.
Imports ClasesConexionGestionIntegral

Public Class clsCheques_en_Recibos
    ''' <summary>
    ''' Overwritten by every query method; holds only the SQL of the latest call.
    ''' </summary>
    Private query As String
    Private util As New clsUtilidades

    Public Function MaximoValor() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' On an empty table MAX yields one row with NULL rather than no rows.
        query = "SELECT MAX(id_cheque_en_recibo) AS idCheque_en_Recibo FROM Cheques_en_Recibos"

        conPostgreSQL.consultas(query)
        ' The connection closes before the field is read, so the value comes from what the object
        ' kept after the query.
        conPostgreSQL.closeConection()

        Return conPostgreSQL.getCampo("idCheque_en_Recibo")
    End Function


    Public Function getCheques_en_Recibos_idRecibo_Dataset(ByVal idRecibo As Long) As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT cr.id_cheque_en_recibo, "
        query &= "cr.fk_id_recibo, "
        query &= "cr.fk_id_caja, "
        query &= "cr.fk_id_cheque "
        query &= "FROM Cheques_en_Recibos AS cr "
        ' idRecibo is a Long, so only digits are concatenated into the SQL.
        query &= "WHERE cr.fk_id_recibo = " & idRecibo & " "

        Dim Ds As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return Ds
    End Function


    ''' <summary>
    ''' An empty fechaHasta applies no date bound. Only cheques still 'Activo' are summed.
    ''' </summary>
    Public Function traerImporte_Cheques_en_Recibos_HastaFecha(ByVal esCtaCte As String, Optional ByVal fechaHasta As String = "", Optional ByVal FiltroIDCaja As Long = 0) As Double
        ' The bound is set to midnight and compared with <. A fechaHasta of day D therefore covers
        ' receipts dated before D and excludes D itself, unlike traerImporte_Cheques_en_Recibos,
        ' whose upper bound includes the whole last day.
        If fechaHasta <> "" Then
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"
        End If
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT SUM(c.imp_cheque) AS ""Importe"" "
        query &= "FROM Cheques_en_Recibos AS cr, "
        query &= "Cheques AS c, "
        query &= "Recibos AS r, "
        query &= "Tipos_Recibos AS tr "
        query &= "WHERE cr.fk_id_recibo = r.id_recibo "
        query &= "AND cr.fk_id_cheque = c.id_cheque "
        ' Cheques in any other state, such as 'Rechazado' or 'Cobrado' (the states checked
        ' elsewhere in this class), drop out of the sum.
        query &= "AND c.estado_cheque = 'Activo' "
        query &= "AND r.fk_id_tipo_recibo = tr.id_tipo_recibo "
        If esCtaCte <> "" Then
            ' An empty esCtaCte means no filter. Otherwise CBool must parse it, and the Boolean is
            ' written as True or False, which PostgreSQL accepts as a literal.
            query &= "AND tr.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        If FiltroIDCaja <> 0 Then
            query &= "AND cr.fk_id_caja = " & FiltroIDCaja & " "
        End If
        If fechaHasta <> "" Then
            query &= "AND (r.fec_recibo < '" & fechaHasta & "') "
        End If

        conPostgreSQL.consultas(query)

        If Not conPostgreSQL.estaVacio Then
            traerImporte_Cheques_en_Recibos_HastaFecha = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporte_Cheques_en_Recibos_HastaFecha = 0
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Same as traerImporte_Cheques_en_Recibos_HastaFecha with no account-type filter, so
    ''' Tipos_Recibos is not joined. An empty fechaHasta applies no date bound there too.
    ''' </summary>
    Public Function traerImporte_Cheques_en_Recibos_Activos_HastaFecha(Optional ByVal fechaHasta As String = "", Optional ByVal FiltroIDCaja As Long = 0) As Double
        ' Applies the same rule as above: midnight of the given day, with receipts strictly before
        ' it.
        If fechaHasta <> "" Then
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"
        End If
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT SUM(c.imp_cheque) AS ""Importe"" "
        query &= "FROM Cheques_en_Recibos AS cr, "
        query &= "Cheques AS c, "
        query &= "Recibos AS r "
        query &= "WHERE cr.fk_id_recibo = r.id_recibo "
        query &= "AND cr.fk_id_cheque = c.id_cheque "
        query &= "AND c.estado_cheque = 'Activo' "
        ' 0 leaves every cash box in the sum.
        If FiltroIDCaja <> 0 Then
            query &= "AND cr.fk_id_caja = " & FiltroIDCaja & " "
        End If
        If fechaHasta <> "" Then
            query &= "AND (r.fec_recibo < '" & fechaHasta & "') "
        End If

        conPostgreSQL.consultas(query)

        If Not conPostgreSQL.estaVacio Then
            traerImporte_Cheques_en_Recibos_Activos_HastaFecha = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporte_Cheques_en_Recibos_Activos_HastaFecha = 0
        End If
        conPostgreSQL.closeConection()
    End Function

    Public Function traerImporte_Cheques_en_Recibos(ByVal esCtaCte As String, Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal FiltroIDCaja As Long = 0) As Double
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        ' The whole SQL is built before the connection is opened further down, so a CDate failure
        ' on a date argument throws while no connection is open.
        query = "SELECT SUM(c.imp_cheque) AS ""Importe"" "
        query &= "FROM Cheques_en_Recibos AS cr, "
        query &= "Cheques AS c, "
        query &= "Recibos AS r, "
        query &= "Tipos_Recibos AS tr "
        query &= "WHERE r.fk_id_tipo_recibo = tr.id_tipo_recibo "
        ' All conditions are joined with AND, so placing the account filter ahead of the join
        ' conditions does not change the result.
        If esCtaCte <> "" Then
            query &= "AND tr.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        query &= "AND cr.fk_id_recibo = r.id_recibo "
        query &= "AND cr.fk_id_cheque = c.id_cheque "
        If FiltroIDCaja <> 0 Then
            query &= "AND cr.fk_id_caja = " & FiltroIDCaja & " "
        End If
        ' Both dates are needed, and each is widened to the whole day on r.fec_recibo. No
        ' estado_cheque filter is applied, so cheques in every state are summed.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"

            query &= "AND (r.fec_recibo BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        conPostgreSQL.openConection("")
        conPostgreSQL.consultas(query)

        ' A SUM over no matching rows arrives here as one NULL row, which goes through
        ' obtenerNumeroNoNulo; 0 is used only when no row comes back.
        If Not conPostgreSQL.estaVacio Then
            traerImporte_Cheques_en_Recibos = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporte_Cheques_en_Recibos = 0
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns False if any cheque on the receipt appears in cheques_en_pagos,
    ''' cheques_a_cuentas_bancarias, cheques_en_movimientos_fondos or cheques_en_movimientos_caja.
    ''' It returns True otherwise, including for a receipt with no cheques.
    ''' </summary>
    Public Function puedeEliminarseChequeDeRecibo(ByVal idRecibo As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "cr.id_cheque_en_recibo, "
        query &= "cr.fk_id_recibo, "
        query &= "cr.fk_id_caja, "
        query &= "cr.fk_id_cheque "
        query &= "FROM Cheques_en_Recibos AS cr "
        query &= "WHERE cr.fk_id_recibo = " & idRecibo & " "
        ' The opening parenthesis groups the four IN tests, and the final "))" closes both the
        ' last subquery and the group. Without the grouping AND binds tighter, and cheques from
        ' other receipts would match the later OR branches.
        query &= "AND (cr.fk_id_cheque IN "
        query &= "(SELECT cp.fk_id_cheque FROM cheques_en_pagos AS cp) "
        query &= "OR cr.fk_id_cheque IN "
        query &= "(SELECT ccb.fk_id_cheque FROM cheques_a_cuentas_bancarias AS ccb) "
        query &= "OR cr.fk_id_cheque IN "
        query &= "(SELECT cmf.fk_id_cheque FROM cheques_en_movimientos_fondos AS cmf) "
        query &= "OR cr.fk_id_cheque IN "
        query &= "(SELECT cmc.fk_id_cheque FROM cheques_en_movimientos_caja AS cmc))"

        conPostgreSQL.consultas(query)

        If Not conPostgreSQL.estaVacio() Then
            puedeEliminarseChequeDeRecibo = False
        Else
            puedeEliminarseChequeDeRecibo = True
        End If

        conPostgreSQL.closeConection()
    End Function


    Public Function existenChequesRechazadosEnRecibo(ByVal idRecibo As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "cr.id_cheque_en_recibo, "
        query &= "cr.fk_id_recibo, "
        query &= "cr.fk_id_caja, "
        query &= "cr.fk_id_cheque "
        query &= "FROM Cheques_en_Recibos AS cr, "
        query &= "Cheques AS c "
        query &= "WHERE cr.fk_id_cheque = c.id_cheque "
        query &= "AND cr.fk_id_recibo = " & idRecibo & " "
        ' One rejected cheque linked to the receipt is enough for a non-empty result and a True
        ' return.
        query &= "AND c.estado_cheque = 'Rechazado' "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            existenChequesRechazadosEnRecibo = False
        Else
            existenChequesRechazadosEnRecibo = True
        End If

        conPostgreSQL.closeConection()
    End Function


    Public Function existenChequesCobradosEnRecibo(ByVal idRecibo As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "cr.id_cheque_en_recibo, "
        query &= "cr.fk_id_recibo, "
        query &= "cr.fk_id_caja, "
        query &= "cr.fk_id_cheque "
        query &= "FROM Cheques_en_Recibos AS cr, "
        query &= "Cheques AS c "
        query &= "WHERE cr.fk_id_cheque = c.id_cheque "
        query &= "AND cr.fk_id_recibo = " & idRecibo & " "
        ' Works the same way as the rejected check but for state 'Cobrado'; any single match
        ' returns True.
        query &= "AND c.estado_cheque = 'Cobrado' "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            existenChequesCobradosEnRecibo = False
        Else
            existenChequesCobradosEnRecibo = True
        End If

        conPostgreSQL.closeConection()
    End Function


    '================================================================================
    ' Funciones para recorrer los recordset
    '================================================================================
    Public Function getid_cheque_en_recibo() As Long
        ' Reads the current row of the last consultas query. puedeEliminarseChequeDeRecibo,
        ' existenChequesRechazadosEnRecibo and existenChequesCobradosEnRecibo all select
        ' id_cheque_en_recibo, so after one of them the matching rows can be walked with primero
        ' and siguiente.
        Return conPostgreSQL.getCampo("id_cheque_en_recibo")
    End Function
    '================================================================================
    ' Mueve al siguiente registro del conjunto
    '================================================================================
    Public Function siguiente() As Boolean
        Return conPostgreSQL.Siguiente
    End Function
    '================================================================================
    ' Devuelve true si el conjunto está vacío (no hay registros)
    '================================================================================
    Public Function estaVacio() As Boolean
        ' Reflects whichever query last assigned conPostgreSQL, because every query method
        ' replaces it.
        Return conPostgreSQL.estaVacio
    End Function
    '================================================================================
    ' Mueve al primer registro del conjunto
    '================================================================================
    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub
    '================================================================================
    ' Devuelve el numero de filas de la Consulta
    '================================================================================
    Public Function CantidadRegistros() As Long
        Return conPostgreSQL.TotalFilas
    End Function
End Class
