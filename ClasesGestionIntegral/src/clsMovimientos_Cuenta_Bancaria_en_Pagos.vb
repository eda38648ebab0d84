' Reads records that link bank account movements to payments (Pagos) from PostgreSQL, and returns
' a DataSet, a summed amount or a single field. Each query method builds its SQL as text, assigns
' a new clsConectarPostgreSQL to conPostgreSQL, opens it and runs the query. The cursor methods
' near the end (siguiente, estaVacio, primero, CantidadRegistros,
' getid_movimiento_cuenta_bancaria_en_pago) act on whichever query ran last, so a query method
' must be called before them. The optional filters share one rule: an empty string or 0 leaves
' that condition out of the WHERE clause.
Imports ClasesConexionGestionIntegral

Public Class clsMovimientos_Cuenta_Bancaria_en_Pagos
    ''' <summary>
    ''' Holds the SQL text of the most recent call; each query method overwrites it, so nothing
    ''' carries over between calls.
    ''' </summary>
    Private query As String
    ''' <summary>
    ''' Created in New; in this class only the amount method uses it, to turn the SUM field into a
    ''' number.
    ''' </summary>
    Private util As clsUtilidades

    Public Sub New()
        util = New clsUtilidades
    End Sub

    ''' <summary>
    ''' Returns the highest link id as the raw field text; MAX yields one row even on an empty
    ''' table, holding null in that case.
    ''' </summary>
    Public Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT MAX(id_movimiento_cuenta_bancaria_en_pago) AS idMovimiento_cuenta_bancaria_en_pago FROM Movimientos_Cuenta_Bancaria_en_Pagos"
        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()
        Return conPostgreSQL.getCampo("idMovimiento_cuenta_bancaria_en_pago")
    End Function

    ''' <summary>
    ''' Returns the link rows of one payment (link id, payment, caja and movement keys), with no
    ''' ordering; idPago is a Long, so it is written into the WHERE clause as plain digits.
    ''' </summary>
    Public Function getMovimientos_Cuenta_Bancaria_en_Pagos_idPago_Dataset(ByVal idPago As Long) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT mcbp.id_movimiento_cuenta_bancaria_en_pago, "
        query &= "mcbp.fk_id_pago, "
        query &= "mcbp.fk_id_caja, "
        query &= "mcbp.fk_id_movimiento_cuenta_bancaria "
        query &= "FROM Movimientos_Cuenta_Bancaria_en_Pagos AS mcbp "
        query &= "WHERE mcbp.fk_id_pago = " & idPago & " "

        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
        Return ds
    End Function

    ''' <summary>
    ''' Sums the amounts of bank movements linked to payments, reaching the payment type through the
    ''' payment. An empty esCtaCte, either date left empty, or FiltroIDCaja 0 leaves that condition
    ''' out, so traerImporte_Movimientos_Cuenta_Bancaria_en_Pagos("") totals every linked movement.
    ''' </summary>
    Public Function traerImporte_Movimientos_Cuenta_Bancaria_en_Pagos(ByVal esCtaCte As String, Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal FiltroIDCaja As Long = 0) As Double
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT SUM(mcb.imp_movimiento_cuenta_bancaria) AS ""Importe"" "
        query &= "FROM Movimientos_Cuenta_Bancaria_en_Pagos AS mcbr, "
        query &= "Movimientos_Cuentas_Bancarias AS mcb, "
        query &= "Tipos_Pagos AS tp, "
        query &= "Pagos AS p "
        query &= "WHERE mcbr.fk_id_pago = p.id_pago "
        query &= "AND p.fk_id_tipo_pago = tp.id_tipo_pago "
        ' CBool converts esCtaCte to a Boolean, and & writes that Boolean as the text True or
        ' False, which PostgreSQL reads as a boolean literal; for example "1" gives AND
        ' tp.es_ctacte = True. Text that CBool cannot read throws before the query is sent.
        If esCtaCte <> "" Then
            query &= "AND tp.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        query &= "AND mcbr.fk_id_movimiento_cuenta_bancaria = mcb.id_movimiento_cuenta_bancaria "
        If FiltroIDCaja <> 0 Then
            query &= "AND mcbr.fk_id_caja = " & FiltroIDCaja & " "
        End If
        ' The date filter is added only when both bounds are non-empty. Each bound is parsed by
        ' CDate under the current culture and widened to a whole day, the start at 00:00:00 and
        ' the end at 23:59:59, so payments made during the last day still fall inside BETWEEN.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (p.fec_pago BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        conPostgreSQL.consultas(query)
        ' SUM returns one row even when nothing matches, with a null Importe, so the field passes
        ' through util.obtenerNumeroNoNulo before CDbl; the Else branch covers a result with no
        ' rows.
        If Not conPostgreSQL.estaVacio Then
            traerImporte_Movimientos_Cuenta_Bancaria_en_Pagos = CDbl(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe")))
        Else
            traerImporte_Movimientos_Cuenta_Bancaria_en_Pagos = 0
        End If

        conPostgreSQL.closeConection()
    End Function


    ''' <summary>
    ''' Builds the grid of payment-linked movements with payment date, client, a combined Detalle
    ''' and the amount, sorted by payment date. It applies the same caja and date filters as the
    ''' amount method, with the same empty and 0 rules.
    ''' </summary>
    Public Function getMovimientos_Cuenta_Bancaria_en_Pagos_Dataset(Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal FiltroIDCaja As Long = 0) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT mcbr.id_movimiento_cuenta_bancaria_en_pago AS ""ID"", "
        query &= "r.fec_pago AS ""Fecha"", "
        query &= "c.des_cliente AS ""Cliente"", "
        query &= "cb.tipo_cuenta_bancaria "
        ' Detalle joins account type, bank, account number and movement number with ||; in
        ' PostgreSQL a null in any of these parts makes the whole Detalle null.
        query &= "|| ' Bco.: ' || "
        query &= "b.des_banco "
        query &= "|| ' ' || "
        query &= "cb.nro_cuenta_bancaria "
        query &= "|| ' ' || "
        query &= "mcb.nro_movimiento_cuenta_bancaria AS ""Detalle"", "
        query &= "mcb.imp_movimiento_cuenta_bancaria AS ""Importe"", "
        ' Transferir is the constant False on every row, which gives the DataSet a boolean column.
        query &= "False AS ""Transferir"" "
        query &= "FROM Movimientos_Cuenta_Bancaria_en_Pagos AS mcbr, "
        query &= "Movimientos_Cuentas_Bancarias AS mcb, "
        query &= "Pagos AS r, "
        query &= "Bancos AS b, "
        query &= "Cuentas_Bancarias AS cb, "
        query &= "Clientes AS c "
        ' Every join is written in the WHERE clause as an inner join, so a link whose payment,
        ' client, account or bank row is missing does not appear.
        query &= "WHERE mcbr.fk_id_pago = r.id_pago "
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
            query &= "AND (r.fec_pago BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If
        query &= "ORDER BY r.fec_pago "

        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
        Return ds
    End Function

    ''' <summary>
    ''' Reads id_movimiento_cuenta_bancaria_en_pago from the current row of the last query run on
    ''' conPostgreSQL. Of this class's queries, only the idPago query selects a column with that
    ''' exact name.
    ''' </summary>
    Public Function getid_movimiento_cuenta_bancaria_en_pago() As Long
        Return CLng(conPostgreSQL.getCampo("id_movimiento_cuenta_bancaria_en_pago"))
    End Function

    ''' <summary>
    ''' siguiente, estaVacio, primero and CantidadRegistros pass straight through to conPostgreSQL,
    ''' so they describe the query most recently run by any method here.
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


    ''' <summary>
    ''' Lists payment-linked movements with the supplier instead of the client, and filters on the
    ''' movement's own date (fec_movimiento_cuenta_bancaria) rather than the payment date.
    ''' IDCuentaBancaria 0 keeps all accounts.
    ''' </summary>
    Public Function getMovimientos_Cuenta_Bancaria_en_Pagos_EntreFecha_Dataset(ByVal fechaDesde As String, ByVal fechaHasta As String, Optional ByVal strVisado As String = "", Optional ByVal IDCuentaBancaria As Long = 0) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT mcbr.id_movimiento_cuenta_bancaria_en_pago AS ""ID"", "
        query &= "cb.tipo_cuenta_bancaria AS ""Tipo"", "
        query &= "b.des_banco AS ""Banco"", "
        query &= "cb.nro_cuenta_bancaria AS ""Cuenta"", "
        query &= "mcb.nro_movimiento_cuenta_bancaria AS ""Número"", "
        query &= "mcb.imp_movimiento_cuenta_bancaria AS ""Importe"", "
        ' Dia is the day of the month of the movement date; Semana uses the same to_char padding
        ' as the ORDER BY key below.
        query &= "date_part('day'::text, mcb.fec_movimiento_cuenta_bancaria) AS ""Dia"", "
        query &= "to_char(date_part('WEEK'::text, mcb.fec_movimiento_cuenta_bancaria),'00') AS ""Semana"", "
        query &= "mcb.fec_movimiento_cuenta_bancaria AS ""Vencimiento"", "
        query &= "pro.raz_soc_proveedor AS ""Proveedor"" "
        query &= "FROM Movimientos_Cuenta_Bancaria_en_Pagos AS mcbr, "
        query &= "Movimientos_Cuentas_Bancarias AS mcb, "
        query &= "Pagos AS r, "
        query &= "Proveedores AS pro, "
        query &= "Bancos AS b, "
        query &= "Cuentas_Bancarias AS cb "
        query &= "WHERE mcbr.fk_id_pago = r.id_pago "
        query &= "AND r.fk_id_proveedor = pro.id_proveedor "
        query &= "AND mcbr.fk_id_movimiento_cuenta_bancaria = mcb.id_movimiento_cuenta_bancaria "
        query &= "AND mcb.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        query &= "AND cb.fk_id_banco = b.id_banco "
        If IDCuentaBancaria <> 0 Then
            query &= "AND cb.id_cuenta_bancaria = " & IDCuentaBancaria & " "
        End If
        ' Both dates must be non-empty for the filter to apply, so passing empty strings for the
        ' required parameters lists movements of every date.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (mcb.fec_movimiento_cuenta_bancaria BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If
        ' The sort key is the ISO year followed by the padded week, such as the year then " 05", so
        ' text order follows week order within a year. Rows within one week have no set order.
        query &= "ORDER BY "
        query &= "date_part('isoyear'::text, mcb.fec_movimiento_cuenta_bancaria) || to_char(date_part('WEEK'::text, mcb.fec_movimiento_cuenta_bancaria),'00') "

        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
        Return ds
    End Function

End Class
