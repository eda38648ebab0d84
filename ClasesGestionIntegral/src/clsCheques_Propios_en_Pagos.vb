''' <summary>
''' Reads the Cheques_Propios_en_Pagos table, which ties own cheques to payments and cash boxes, and
''' totals the amounts of active own cheques used in payments. The cursor methods at the end of the
''' class (siguiente, estaVacio, primero, CantidadRegistros and getid_cheque_propio_en_pago) act on
''' whatever query last ran through conPostgreSQL. They must therefore follow a query call, and any
''' later query through that variable replaces their rows.
''' </summary>
Public Class clsCheques_Propios_en_Pagos
    Private query As String
    Private util As New clsUtilidades
    ''' <summary>
    ''' Returns the highest id as read by getCampo. On an empty table, SQL MAX still yields one row,
    ''' holding NULL.
    ''' </summary>
    Public Function MaximoValor() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT MAX(id_cheque_propio_en_pago) AS idChequePropio_en_Pago FROM Cheques_Propios_en_Pagos"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        MaximoValor = conPostgreSQL.getCampo("idChequePropio_en_Pago")
    End Function
    ''' <summary>
    ''' Returns every link row for the payment as a DataSet, filtered by payment id only.
    ''' </summary>
    Public Function getCheques_Propios_en_Pagos_idPago_Dataset(ByVal idPago As Long) As DataSet
        Dim ds As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT cpp.id_cheque_propio_en_pago, "
        query = query & "cpp.fk_id_pago, "
        query = query & "cpp.fk_id_caja, "
        query = query & "cpp.fk_id_cheque_propio "
        query = query & "FROM Cheques_Propios_en_Pagos AS cpp "
        query = query & "WHERE cpp.fk_id_pago = " & idPago & " "
        ds = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
        getCheques_Propios_en_Pagos_idPago_Dataset = ds
    End Function
    ''' <summary>
    ''' Sums imp_cheque_propio over ACTIVO cheques used in payments. An empty esCtaCte skips the
    ''' current-account filter, a FiltroIDCaja of 0 skips the cash-box filter, and the date range
    ''' applies only when both ends are given.
    ''' </summary>
    Public Function traerImporte_Cheques_Propios_en_Pagos(ByVal esCtaCte As String, Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal FiltroIDCaja As Long = 0) As Double
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT SUM(cp.imp_cheque_propio) AS ""Importe"" "
        query += "FROM Cheques_Propios_en_Pagos AS cpp, "
        query += "Cheques_Propios AS cp, "
        query += "Tipos_Pagos AS tp, "
        query += "Pagos AS p "
        query += "WHERE cpp.fk_id_pago = p.id_pago "
        query += "AND cpp.fk_id_cheque_propio = cp.id_cheque_propio "
        query += "AND cp.estado_cheque_propio = 'ACTIVO' "
        query += "AND p.fk_id_tipo_pago = tp.id_tipo_pago "
        ' CBool turns text such as "True" or "1" into a Boolean, which is written into the SQL as
        ' True or False. Other text throws.
        If (esCtaCte <> "") Then query = query & "AND tp.es_ctacte = " & CBool(esCtaCte) & " "

        If FiltroIDCaja <> 0 Then query = query & "AND cpp.fk_id_caja = " & FiltroIDCaja & " "

        If ((fechaDesde <> "") And (fechaHasta <> "")) Then
            ' Widens the range to whole days in yyyy-MM-dd form: the start gets 00:00:00 and the
            ' end gets 23:59:59, so payments made at any time on the last day are counted.
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query = query & "AND (p.fec_pago BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        conPostgreSQL.consultas(query)
        ' SUM over no matching rows still returns one row holding NULL, so that case goes through
        ' obtenerNumeroNoNulo rather than the Else branch.
        If conPostgreSQL.estaVacio = False Then
            traerImporte_Cheques_Propios_en_Pagos = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporte_Cheques_Propios_en_Pagos = 0
        End If
        conPostgreSQL.closeConection()
    End Function
    Public Function getid_cheque_propio_en_pago() As Long
        getid_cheque_propio_en_pago = (conPostgreSQL.getCampo("id_cheque_propio_en_pago"))
    End Function
    Public Function siguiente() As Boolean
        siguiente = conPostgreSQL.Siguiente
    End Function
    Public Function estaVacio() As Boolean
        estaVacio = conPostgreSQL.estaVacio
    End Function
    Public Sub primero()
        conPostgreSQL.primero()
    End Sub
    Public Function CantidadRegistros() As Long
        CantidadRegistros = conPostgreSQL.TotalFilas()
    End Function
End Class
