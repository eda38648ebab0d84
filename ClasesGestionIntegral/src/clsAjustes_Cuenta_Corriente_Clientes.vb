' Reads customer current-account adjustments from PostgreSQL: per-client lists, unpaid balances
' net of the receipts applied to them, and summed amounts by month, up to a date, or split by
' whether any receipt touches them. Every query method builds SQL into the query field, opens a
' new conPostgreSQL connection, runs it and closes it. DataSet methods return the result, and
' scalar methods read its Importe column. siguiente, estaVacio, primero, CantidadRegistros and
' getid_ajuste_cuenta_corriente_cliente only forward to conPostgreSQL, so they act on the object
' left by the last query method and need one to have run first.
Imports ClasesConexionGestionIntegral
Public Class clsAjustes_Cuenta_Corriente_Clientes
    ''' <summary>
    ''' Each query method rebuilds this from scratch with its first plain assignment, so it holds
    ''' only the SQL of the latest call.
    ''' </summary>
    Private query As String
    ''' <summary>
    ''' Supplies obtenerNumeroNoNulo to the summing methods; the constructor creates it, so it is
    ''' ready before any of them runs.
    ''' </summary>
    Private util As clsUtilidades

    Sub New()
        util = New clsUtilidades
    End Sub

    ''' <summary>
    ''' <para>Trae el último id de Ajuste en Cta. Cte. de Clientes</para>
    ''' </summary>
    Public Function MaximoValor() As String
        Dim idAjuste_Cuenta_Corriente_Cliente As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' The alias is unquoted, so PostgreSQL folds it to lowercase; the value is read by name
        ' only after closeConection.
        query = "SELECT MAX(id_ajuste_cuenta_corriente_cliente) AS idAjuste_Cuenta_Corriente_Cliente " & _
                "FROM Ajustes_Cuenta_Corriente_Clientes"
        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        idAjuste_Cuenta_Corriente_Cliente = conPostgreSQL.getCampo("idAjuste_Cuenta_Corriente_Cliente")

        Return idAjuste_Cuenta_Corriente_Cliente

    End Function
    ''' <summary>
    ''' Trae los ajustes de un cliente
    ''' </summary>
    Public Function getAjustes_Cuenta_Corriente_Clientes_DataSet(ByVal idCliente As Long) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        ' These aliases are unquoted, so PostgreSQL returns the columns as id, detalle, fecha and
        ' importe in lowercase, unlike the double-quoted aliases used further down.
        query &= "accc.id_ajuste_cuenta_corriente_cliente AS ID, "
        query &= "accc.des_ajuste_cuenta_corriente_cliente AS Detalle, "
        query &= "accc.fec_ajuste_cuenta_corriente_cliente AS Fecha, "
        query &= "accc.fk_id_cliente, "
        query &= "accc.imp_ajuste_cuenta_corriente_cliente AS Importe "
        query &= "FROM Ajustes_Cuenta_Corriente_Clientes AS accc "
        ' idCliente is a Long and goes into the SQL as a bare number; rows come oldest first by
        ' adjustment date.
        query &= "WHERE accc.fk_id_cliente = " & idCliente & " "
        query &= "ORDER BY accc.fec_ajuste_cuenta_corriente_cliente "

        getAjustes_Cuenta_Corriente_Clientes_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Trae el importe de ajustes en un año y mes para el <paramref name="idCliente"/> e  <paramref name="esCtaCte"/>
    ''' </summary>
    Public Function traerImporteAjustes_Cuenta_Corriente_Clientes_x_Cliente_PorMes(ByVal esCtaCte As String, ByVal idCliente As Long, ByVal Mes As Integer, ByVal Anio As Integer) As Double
        Dim totalAjustes_Cliente As Double

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        ' SUM over no rows gives NULL, so Coalesce turns a month without adjustments into 0; the
        ' aggregate always yields exactly one row.
        query &= "Coalesce( "
        query &= "SUM("
        query &= "accc.imp_ajuste_cuenta_corriente_cliente "
        query &= ")"
        query &= ",0)"
        query &= " As Importe "
        query &= "FROM Ajustes_Cuenta_Corriente_Clientes AS accc "
        query &= "WHERE accc.fk_id_cliente = " & idCliente & " "
        ' An empty esCtaCte skips this filter. Otherwise CBool turns it into True or False, which
        ' PostgreSQL reads as a boolean literal; text CBool cannot convert throws before the query
        ' runs.
        If esCtaCte <> "" Then
            query &= "AND accc.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        ' Year and month are matched separately with date_part, so the day and time are ignored
        ' and a Mes outside 1 to 12 matches nothing.
        query &= "AND date_part('year', accc.fec_ajuste_cuenta_corriente_cliente) = " & Anio & " "
        query &= "AND date_part('month', accc.fec_ajuste_cuenta_corriente_cliente) = " & Mes & " "

        conPostgreSQL.consultas(query)

        ' The fallback to 0 and obtenerNumeroNoNulo guard the read even though Coalesce already
        ' returns a number.
        If Not conPostgreSQL.estaVacio() Then
            totalAjustes_Cliente = CDbl(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe")))
        Else
            totalAjustes_Cliente = 0
        End If

        conPostgreSQL.closeConection()

        Return totalAjustes_Cliente
    End Function

    Public Function getAjustes_Impagos_Vencidos_por_Cliente_DataSet(ByVal esCtaCte As String, ByVal idCliente As Long, ByVal fechaVenc As String) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "accc.id_ajuste_cuenta_corriente_cliente AS ID, "
        query &= "accc.des_ajuste_cuenta_corriente_cliente AS Detalle, "
        query &= "accc.fec_ajuste_cuenta_corriente_cliente AS Fecha, "
        query &= "accc.fk_id_cliente, "
        ' Saldo is the adjustment amount minus the receipts applied to it. Coalesce keeps an
        ' adjustment with no receipts at its full amount instead of NULL. Example: importe 500
        ' with receipts of 200 and 100 gives Saldo 200.
        query &= "accc.imp_ajuste_cuenta_corriente_cliente "
        query &= " - "
        query &= "Coalesce( "
        query &= "(SELECT SUM(raccc.imp_recibo_en_ajuste_cuenta_corriente_cliente) "
        query &= "FROM recibos_en_ajustes_cuenta_corriente_clientes AS raccc "
        query &= "WHERE raccc.fk_id_ajuste_cuenta_corriente_cliente = accc.id_ajuste_cuenta_corriente_cliente)"
        query &= ",0) "
        query &= "AS ""Saldo"" "
        query &= "FROM Ajustes_Cuenta_Corriente_Clientes AS accc "
        query &= "WHERE accc.fk_id_cliente = " & idCliente & " "
        If esCtaCte <> "" Then
            query &= "AND accc.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        ' CDate parses fechaVenc with the current culture, and the time is forced to midnight.
        ' With the strict < below, an adjustment dated on the due day itself, for example at
        ' 10:00, is left out.
        fechaVenc = Format(CDate(fechaVenc), "yyyy-MM-dd") & " 00:00:00"
        query &= "AND (accc.fec_ajuste_cuenta_corriente_cliente < '" & fechaVenc & "') "

        query &= "ORDER BY accc.fec_ajuste_cuenta_corriente_cliente"

        getAjustes_Impagos_Vencidos_por_Cliente_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' WHERE 1=1 lets each optional filter start with AND. idCliente 0 sums over all clients, and
    ''' an empty fechaHasta removes the date limit.
    ''' </summary>
    Public Function traerImporteAjustes_Cuenta_Corriente_Clientes_x_Cliente_HastaFecha(ByVal esCtaCte As String, ByVal idCliente As Long, Optional ByVal fechaHasta As String = "") As Double

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "Coalesce( "
        query &= "SUM("
        query &= "accc.imp_ajuste_cuenta_corriente_cliente "
        query &= ")"
        query &= ",0)"
        query &= " As Importe "
        query &= "FROM Ajustes_Cuenta_Corriente_Clientes AS accc "
        query &= "WHERE 1=1 "

        If esCtaCte <> "" Then
            query &= "AND accc.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        If idCliente <> 0 Then
            query &= "AND accc.fk_id_cliente = " & idCliente & " "
        End If
        If fechaHasta <> "" Then
            ' The cutoff is midnight at the start of fechaHasta, so <= admits only that instant of
            ' the day; an adjustment at 10:00 on fechaHasta is not counted.
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"
            query &= "AND (accc.fec_ajuste_cuenta_corriente_cliente <= '" & fechaHasta & "') "
        End If

        conPostgreSQL.consultas(query)

        ' As in the monthly total, Coalesce already guarantees a number and these guards only
        ' protect the read.
        If Not conPostgreSQL.estaVacio() Then
            traerImporteAjustes_Cuenta_Corriente_Clientes_x_Cliente_HastaFecha = CDbl(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe")))
        Else
            traerImporteAjustes_Cuenta_Corriente_Clientes_x_Cliente_HastaFecha = 0
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Trae Ajustes Cta.Cte. x ID Cliente y Desde Fecha
    ''' </summary>
    Public Function getAjustes_Cuenta_Corriente_Clientes_x_idCliente_DesdeFecha_DataSet(ByVal esCtaCte As String, ByVal idCliente As Long, ByVal fechaDesde As String) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "accc.id_ajuste_cuenta_corriente_cliente AS ""ID"", "
        ' || prefixes 'Ajuste ' to the description; in PostgreSQL a NULL description makes the
        ' whole Detalle NULL.
        query &= "'Ajuste ' || accc.des_ajuste_cuenta_corriente_cliente AS ""Detalle"", "
        query &= "accc.fec_ajuste_cuenta_corriente_cliente AS ""Fecha"", "
        query &= "accc.fk_id_cliente, "
        query &= "accc.imp_ajuste_cuenta_corriente_cliente AS ""Importe"", "
        ' Recibo is the total of receipts applied to the adjustment, negated. A row with importe
        ' 300 and 120 received shows Importe 300 and Recibo -120.
        query &= "("
        query &= "Coalesce( "
        query &= "(SELECT SUM(raccc.imp_recibo_en_ajuste_cuenta_corriente_cliente) "
        query &= "FROM Recibos_en_Ajustes_Cuenta_Corriente_Clientes AS raccc "
        query &= "WHERE raccc.fk_id_ajuste_cuenta_corriente_cliente = accc.id_ajuste_cuenta_corriente_cliente)"
        query &= ",0)"
        query &= "* -1) "
        query &= "AS ""Recibo"" "
        query &= "FROM Ajustes_Cuenta_Corriente_Clientes AS accc "
        query &= "WHERE accc.fk_id_cliente = " & idCliente & " "
        If esCtaCte <> "" Then
            query &= "AND accc.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        ' An empty fechaDesde returns every date. Otherwise, > midnight of fechaDesde keeps
        ' adjustments from that day onward and leaves out only one stamped exactly at midnight.
        If fechaDesde <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            query &= "AND (accc.fec_ajuste_cuenta_corriente_cliente > '" & fechaDesde & "') "
        End If

        query &= "ORDER BY accc.fec_ajuste_cuenta_corriente_cliente "

        getAjustes_Cuenta_Corriente_Clientes_x_idCliente_DesdeFecha_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Reads from the rows held by conPostgreSQL, so it needs a preceding query whose columns
    ''' include exactly this name.
    ''' </summary>
    Public Function getid_ajuste_cuenta_corriente_cliente() As Long
        getid_ajuste_cuenta_corriente_cliente = conPostgreSQL.getCampo("id_ajuste_cuenta_corriente_cliente")
    End Function

    ''' <summary>
    ''' Moves the current row of the shared conPostgreSQL object, whichever query method last
    ''' assigned it.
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


    ''' <summary>
    ''' Lists one client's adjustments whose balance after receipts is still beyond the rounding
    ''' tolerance, with the same Saldo expression as the overdue method.
    ''' </summary>
    Public Function getAjustes_Cuenta_Corrientes_Clientes_Impagos_DataSet(ByVal esCtaCte As String, _
                                                                          ByVal idCliente As Long, _
                                                                          Optional ByVal fechaDesde As String = "", _
                                                                          Optional ByVal fechaHasta As String = "") As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "accc.id_ajuste_cuenta_corriente_cliente AS ""ID"", "
        query &= "'Ajuste ' || accc.des_ajuste_cuenta_corriente_cliente AS ""Detalle"", "
        query &= "accc.fec_ajuste_cuenta_corriente_cliente AS ""Fecha"", "
        query &= "accc.fk_id_cliente, "
        query &= "accc.imp_ajuste_cuenta_corriente_cliente "
        query &= " - "
        query &= "Coalesce( "
        query &= "(SELECT SUM(raccc.imp_recibo_en_ajuste_cuenta_corriente_cliente) "
        query &= "FROM Recibos_en_Ajustes_Cuenta_Corriente_Clientes AS raccc "
        query &= "WHERE raccc.fk_id_ajuste_cuenta_corriente_cliente = accc.id_ajuste_cuenta_corriente_cliente)"
        query &= ",0) "
        query &= "AS ""Saldo"" "
        query &= "FROM Ajustes_Cuenta_Corriente_Clientes AS accc "
        query &= "WHERE accc.fk_id_cliente = " & idCliente & " "

        If esCtaCte <> "" Then
            query &= "AND accc.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        ' A range applies only when both dates are given; if either is empty, no date filter is
        ' added. The range runs from 00:00:00 of fechaDesde to 23:59:59 of fechaHasta, so both
        ' whole days are included.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (accc.fec_ajuste_cuenta_corriente_cliente BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        ' The Saldo expression is repeated because a select-list alias cannot be used in WHERE.
        ' ABS keeps balances of either sign: with a tolerance of 0.01, a balance of 0.005 is
        ' dropped and one of -5 is kept.
        query &= "AND ("
        query &= "ABS ("
        query &= "accc.imp_ajuste_cuenta_corriente_cliente "
        query &= " - "
        query &= "Coalesce( "
        query &= "(SELECT SUM(raccc.imp_recibo_en_ajuste_cuenta_corriente_cliente) "
        query &= "FROM Recibos_en_Ajustes_Cuenta_Corriente_Clientes AS raccc "
        query &= "WHERE raccc.fk_id_ajuste_cuenta_corriente_cliente = accc.id_ajuste_cuenta_corriente_cliente)"
        query &= ",0) "
        query &= ") "
        ' InvariantCulture writes the tolerance with a dot, so a regional setting that uses a
        ' decimal comma cannot produce SQL such as 0,01.
        query &= " > " & Global_dblRedondeo.ToString(System.Globalization.CultureInfo.InvariantCulture) & ")  "
        query &= "ORDER BY accc.fec_ajuste_cuenta_corriente_cliente "

        getAjustes_Cuenta_Corrientes_Clientes_Impagos_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Trae el importe de Ajustes de Cta. Cte. de Clientes No Imputados
    ''' </summary>
    Public Function traerImporteAjustes_Cuenta_Corriente_Clientes_x_Cliente_No_Imputados_HastaFecha(ByVal esCtaCte As String, ByVal idCliente As Long, Optional ByVal fechaHasta As String = "") As Double

        ' Sums only adjustments with no receipt rows at all, up to the same midnight cutoff used
        ' by the other HastaFecha methods.
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "Coalesce( "
        query &= "SUM("
        query &= "accc.imp_ajuste_cuenta_corriente_cliente "
        query &= ")"
        query &= ",0)"
        query &= " As Importe "
        query &= "FROM Ajustes_Cuenta_Corriente_Clientes AS accc "
        query &= "WHERE accc.fk_id_cliente = " & idCliente & " "
        If esCtaCte <> "" Then
            query &= "AND accc.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        ' NOT IN drops every adjustment that has at least one receipt row, whatever the amount
        ' received, so a partly paid adjustment is left out entirely.
        query &= "AND accc.id_ajuste_cuenta_corriente_cliente NOT IN "
        query &= "(SELECT raccc.fk_id_ajuste_cuenta_corriente_cliente FROM recibos_en_ajustes_cuenta_corriente_clientes AS raccc) "


        If fechaHasta <> "" Then
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"
            query &= "AND (accc.fec_ajuste_cuenta_corriente_cliente <= '" & fechaHasta & "') "
        End If

        conPostgreSQL.consultas(query)

        If Not conPostgreSQL.estaVacio() Then
            traerImporteAjustes_Cuenta_Corriente_Clientes_x_Cliente_No_Imputados_HastaFecha = CDbl(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe")))
        Else
            traerImporteAjustes_Cuenta_Corriente_Clientes_x_Cliente_No_Imputados_HastaFecha = 0
        End If

        conPostgreSQL.closeConection()

    End Function

    Public Function traerImporteAjustes_Cuenta_Corriente_Clientes_x_Cliente_Imputados_HastaFecha(ByVal esCtaCte As String, ByVal idCliente As Long, Optional ByVal fechaHasta As String = "") As Double

        ' Sums only adjustments that appear in at least one receipt row, up to the same midnight
        ' cutoff.
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "Coalesce( "
        query &= "SUM("
        query &= "accc.imp_ajuste_cuenta_corriente_cliente "
        query &= ")"
        query &= ",0)"
        query &= " As Importe "
        query &= "FROM Ajustes_Cuenta_Corriente_Clientes AS accc "
        query &= "WHERE accc.fk_id_cliente = " & idCliente & " "
        If esCtaCte <> "" Then
            query &= "AND accc.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        ' IN adds the full importe, not the amount received. An adjustment of 100 with 30 received
        ' adds 100 here and nothing to the not-imputed total.
        query &= "AND accc.id_ajuste_cuenta_corriente_cliente IN "
        query &= "(SELECT raccc.fk_id_ajuste_cuenta_corriente_cliente FROM recibos_en_ajustes_cuenta_corriente_clientes AS raccc) "


        If fechaHasta <> "" Then
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"
            query &= "AND (accc.fec_ajuste_cuenta_corriente_cliente <= '" & fechaHasta & "') "
        End If

        conPostgreSQL.consultas(query)

        If Not conPostgreSQL.estaVacio() Then
            traerImporteAjustes_Cuenta_Corriente_Clientes_x_Cliente_Imputados_HastaFecha = CDbl(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe")))
        Else
            traerImporteAjustes_Cuenta_Corriente_Clientes_x_Cliente_Imputados_HastaFecha = 0
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' <para>Trae el importe de Ajustes de Cta. Cte. de Clientes</para>
    ''' </summary>
    Public Function traerImporteAjustes_Cuenta_Corriente_Clientes_x_Cliente_HastaFecha(ByVal idCliente As Long, Optional ByVal fechaHasta As String = "") As Double

        ' Has no esCtaCte parameter, so it sums adjustments whatever their es_ctacte value;
        ' idCliente 0 covers all clients.
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "Coalesce( "
        query &= "SUM("
        query &= "accc.imp_ajuste_cuenta_corriente_cliente "
        query &= ")"
        query &= ",0)"
        query &= " As Importe "
        query &= "FROM Ajustes_Cuenta_Corriente_Clientes AS accc "
        ' 1=1 lets the optional filters below start with AND.
        query &= "WHERE 1=1 "

        If idCliente <> 0 Then
            query &= "AND accc.fk_id_cliente = " & idCliente & " "
        End If
        If fechaHasta <> "" Then
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"
            query &= "AND (accc.fec_ajuste_cuenta_corriente_cliente <= '" & fechaHasta & "') "
        End If

        conPostgreSQL.consultas(query)

        If Not conPostgreSQL.estaVacio() Then
            traerImporteAjustes_Cuenta_Corriente_Clientes_x_Cliente_HastaFecha = CDbl(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe")))
        Else
            traerImporteAjustes_Cuenta_Corriente_Clientes_x_Cliente_HastaFecha = 0
        End If

        conPostgreSQL.closeConection()

    End Function

End Class
