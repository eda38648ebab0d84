' Reads records that link bank account movements to receipts (Recibos) from PostgreSQL, and
' returns a DataSet, a summed amount or a single field. Each query method builds SQL text, assigns
' a newly opened clsConectarPostgreSQL to conPostgreSQL and runs the query on it. The cursor
' methods at the end read the result of whichever query ran last, so a query must run before them.
' An empty string or 0 in an optional parameter removes that filter.
Imports ClasesConexionGestionIntegral

Public Class clsMovimientos_Cuenta_Bancaria_en_Recibos
    Private query As String
    Private util As clsUtilidades

    Public Sub New()
        util = New clsUtilidades
    End Sub

    ''' <summary>
    ''' Returns the highest link id as the raw field; on an empty table MAX still yields one row,
    ''' holding null.
    ''' </summary>
    Public Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT MAX(id_movimiento_cuenta_bancaria_en_recibo) AS idMovimiento_cuenta_bancaria_en_recibo FROM Movimientos_Cuenta_Bancaria_en_Recibos"
        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()
        Return conPostgreSQL.getCampo("idMovimiento_cuenta_bancaria_en_recibo")
    End Function

    ''' <summary>
    ''' Returns the link rows of one receipt (link id, caja, receipt and movement keys), with no
    ''' ordering.
    ''' </summary>
    Public Function getMovimientos_Cuenta_Bancaria_en_Recibos_idRecibo_Dataset(ByVal idRecibo As Long) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT mcbr.id_movimiento_cuenta_bancaria_en_recibo, "
        query &= "mcbr.fk_id_caja, "
        query &= "mcbr.fk_id_recibo, "
        query &= "mcbr.fk_id_movimiento_cuenta_bancaria "
        query &= "FROM Movimientos_Cuenta_Bancaria_en_Recibos AS mcbr "
        query &= "WHERE mcbr.fk_id_recibo = " & idRecibo & " "

        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
        Return ds
    End Function

    ''' <summary>
    ''' Sums the bank movement amounts linked to receipts, reaching the receipt type through the
    ''' receipt. With esCtaCte empty, FiltroIDCaja 0 and no dates it totals every linked movement,
    ''' and it returns 0 when the query gives no rows.
    ''' </summary>
    Public Function traerImporte_Movimientos_Cuenta_Bancaria_en_Recibos(ByVal esCtaCte As String, Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal FiltroIDCaja As Long = 0) As Double
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT SUM(mcb.imp_movimiento_cuenta_bancaria) AS ""Importe"" "
        query &= "FROM Movimientos_Cuenta_Bancaria_en_Recibos AS mcbr, "
        query &= "Movimientos_Cuentas_Bancarias AS mcb, "
        query &= "Recibos AS r, "
        query &= "Tipos_Recibos AS tr "
        query &= "WHERE r.fk_id_tipo_recibo = tr.id_tipo_recibo "
        ' CBool turns esCtaCte into a Boolean that & writes into the SQL as True or False; for
        ' example "False" keeps only receipt types whose es_ctacte is false.
        If esCtaCte <> "" Then
            query &= "AND tr.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        query &= "AND mcbr.fk_id_recibo = r.id_recibo "
        query &= "AND mcbr.fk_id_movimiento_cuenta_bancaria = mcb.id_movimiento_cuenta_bancaria "
        If FiltroIDCaja <> 0 Then
            query &= "AND mcbr.fk_id_caja = " & FiltroIDCaja & " "
        End If
        ' The filter is added only when both dates are non-empty. Each is parsed by CDate and
        ' stretched over whole days on the receipt date, from 00:00:00 to 23:59:59.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (r.fec_recibo BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        conPostgreSQL.consultas(query)
        ' SUM returns one row with a null Importe when nothing matched, so the field passes
        ' through util.obtenerNumeroNoNulo before CDbl.
        If Not conPostgreSQL.estaVacio Then
            traerImporte_Movimientos_Cuenta_Bancaria_en_Recibos = CDbl(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe")))
        Else
            traerImporte_Movimientos_Cuenta_Bancaria_en_Recibos = 0
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Builds the receipt-side grid with receipt date, client business name, a combined Detalle and
    ''' the amount, sorted by receipt date.
    ''' </summary>
    Public Function getMovimientos_Cuenta_Bancaria_en_Recibos_Dataset(Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal FiltroIDCaja As Long = 0) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT mcbr.id_movimiento_cuenta_bancaria_en_recibo AS ""ID"", "
        query &= "r.fec_recibo AS ""Fecha"", "
        query &= "c.raz_soc_cliente AS ""Cliente"", "
        query &= "cb.tipo_cuenta_bancaria "
        query &= "|| ' Bco.: ' || "
        query &= "b.des_banco "
        query &= "|| ' ' || "
        query &= "cb.nro_cuenta_bancaria "
        query &= "|| ' ' || "
        query &= "mcb.nro_movimiento_cuenta_bancaria AS ""Detalle"", "
        query &= "mcb.imp_movimiento_cuenta_bancaria AS ""Importe"", "
        ' Constant False on every row. A null in any part of Detalle above makes the whole Detalle
        ' null in PostgreSQL.
        query &= "False AS ""Transferir"" "
        query &= "FROM Movimientos_Cuenta_Bancaria_en_Recibos AS mcbr, "
        query &= "Movimientos_Cuentas_Bancarias AS mcb, "
        query &= "Recibos AS r, "
        query &= "Bancos AS b, "
        query &= "Cuentas_Bancarias AS cb, "
        query &= "Clientes AS c "
        ' Every join sits in the WHERE clause as an inner join, so any link whose receipt, client,
        ' account or bank row is missing does not appear.
        query &= "WHERE mcbr.fk_id_recibo = r.id_recibo "
        query &= "AND mcbr.fk_id_movimiento_cuenta_bancaria = mcb.id_movimiento_cuenta_bancaria "
        query &= "AND mcb.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        query &= "AND r.fk_id_cliente = c.id_cliente "
        query &= "AND cb.fk_id_banco = b.id_banco "
        If FiltroIDCaja <> 0 Then
            query &= "AND mcbr.fk_id_caja = " & FiltroIDCaja & " "
        End If
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (r.fec_recibo BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If
        query &= "ORDER BY r.fec_recibo "

        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
        Return ds
    End Function

    ''' <summary>
    ''' Reads id_movimiento_cuenta_bancaria_en_recibo from the current row of the last query; only
    ''' the idRecibo query in this class selects that exact column name.
    ''' </summary>
    Public Function getid_movimiento_cuenta_bancaria_en_recibo() As Long
        Return CLng(conPostgreSQL.getCampo("id_movimiento_cuenta_bancaria_en_recibo"))
    End Function

    ''' <summary>
    ''' These pass straight through to conPostgreSQL, so they describe whichever query ran last.
    ''' </summary>
    Public Function siguiente() As Boolean
        Return conPostgreSQL.Siguiente()
    End Function

    Public Function estaVacio() As Boolean
        Return conPostgreSQL.estaVacio()
    End Function

    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub

    Public Function CantidadRegistros() As Long
        Return conPostgreSQL.TotalFilas
    End Function


End Class
