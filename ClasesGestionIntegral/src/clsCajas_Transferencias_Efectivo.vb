''' <summary>
''' Reads cash-transfer records from cajas_transferencias_efectivo for reports: the highest id,
''' total amounts, row listings and totals per currency. Each query method builds SQL text from its
''' filters, where an empty string or 0 means the filter is skipped. It then assigns a new
''' conPostgreSQL, runs the query and closes it. Date ranges cover whole days, while the HastaFecha
''' variants take everything strictly before the given day. The cursor helpers at the end act on
''' whatever result conPostgreSQL holds from the most recent query.
''' </summary>
Public Class clsCajas_Transferencias_Efectivo
    Private query As String
    Private util As clsUtilidades

#Region "Constructor"

    Sub New()
        util = New clsUtilidades
    End Sub

#End Region

#Region "Funciones Públicas"

    ''' <summary>
    ''' Returns the highest transfer id as getCampo gives it. On an empty table, MAX returns NULL.
    ''' </summary>
    Public Function MaximoValor() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        'Arma la consulta
        query = "SELECT MAX(id_caja_transferencia_efectivo) AS idCajaTransferenciaEfectivo FROM cajas_transferencias_efectivo"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        Return conPostgreSQL.getCampo("idCajaTransferenciaEfectivo")
    End Function

    ''' <summary>
    ''' Sums the transferred amounts, optionally filtered by date range and by the account flag.
    ''' </summary>
    Public Function traerImporteCajas_Transferencias_Efectivo(ByVal esCtaCte As String, Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "") As Double
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        'Armo la consulta
        query = "SELECT SUM(cte.imp_caja_transferencia_efectivo) AS ""Importe"" "
        query += "FROM cajas_transferencias_efectivo AS cte "
        ' The condition 1=1 lets every optional filter below start with AND.
        query += "WHERE 1=1 "

        'Agrego el Filtro de Fecha
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"

            query += "AND (cte.fec_caja_transferencia_efectivo BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        'Agrego el Esado de Cta Cte
        If esCtaCte <> "" Then
            ' CBool accepts text such as True, False or a number, and concatenation turns the
            ' result into True or False, which PostgreSQL reads as a boolean literal.
            query += "AND cte.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        conPostgreSQL.consultas(query)

        ' SUM over no matching rows still returns one row holding NULL, so that case goes through
        ' obtenerNumeroNoNulo rather than the else branch.
        If Not conPostgreSQL.estaVacio Then
            traerImporteCajas_Transferencias_Efectivo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporteCajas_Transferencias_Efectivo = 0
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Totals everything before the given day, which is useful as an opening balance.
    ''' </summary>
    Public Function traerImporteCajas_Transferencias_Efectivo_HastaFecha(ByVal esCtaCte As String, ByVal fechaHasta As String) As Double
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        'Armo la consulta
        query = "SELECT SUM(cte.imp_caja_transferencia_efectivo) AS ""Importe"" "
        query += "FROM cajas_transferencias_efectivo AS cte "

        'Agrego el Filtro de Fecha
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"
        query += "WHERE (cte.fec_caja_transferencia_efectivo < '" & fechaHasta & "') "

        'Agrego el Esado de Cta Cte
        If esCtaCte <> "" Then
            query += "AND cte.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        conPostgreSQL.consultas(query)

        If Not conPostgreSQL.estaVacio Then
            traerImporteCajas_Transferencias_Efectivo_HastaFecha = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporteCajas_Transferencias_Efectivo_HastaFecha = 0
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns the matching transfers as a DataSet, ordered by date, with display-ready column
    ''' aliases.
    ''' </summary>
    Public Function getCajas_Transferencias_Efectivo_DataSet(ByVal esCtaCte As String, Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal FiltroIDCajaDestino As Long = 0, Optional ByVal FiltroIDCajaOrigen As Long = 0, Optional ByVal FiltroDetalle As String = "") As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        'Armo la consulta
        query = "SELECT "
        query += "cte.id_caja_transferencia_efectivo AS ""ID"", "
        query += "cte.fec_caja_transferencia_efectivo AS ""Fecha"", "
        query += "cte.imp_caja_transferencia_efectivo AS ""Importe"", "
        query += "m.des_moneda AS ""Moneda"", "
        ' Pesos is the amount multiplied by the row's stored rate, imp_equivalente_peso. For
        ' example, 100 at a rate of 2.5 gives 250.
        query += "(cte.imp_caja_transferencia_efectivo * cte.imp_equivalente_peso) AS ""Pesos"", "
        query += "o.des_operario AS ""Usuario"", "
        query += "cte.obs_caja_transferencia_efectivo AS ""Observaciones"", "
        query += "(SELECT c.des_caja FROM cajas AS c WHERE cte.fk_id_caja_origen = c.id_caja) AS ""Caja Origen"", "
        query += "(SELECT c.des_caja FROM cajas AS c WHERE cte.fk_id_caja_destino = c.id_caja) AS ""Caja Destino"" "
        query += "FROM cajas_transferencias_efectivo AS cte, "
        query += "Operarios AS o, "
        query += "monedas As m "
        ' The joins to operarios and monedas are inner joins, so rows with no matching operator or
        ' currency are left out.
        query += "WHERE cte.fk_id_operario = o.id_operario "
        query += "AND cte.fk_id_moneda = m.id_moneda "

        'Agrego el Filtro de Cta Cte
        If esCtaCte <> "" Then
            query += "AND cte.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        'Agrego el Filtro de Caja Destino
        If FiltroIDCajaDestino <> 0 Then
            query += "AND cte.fk_id_caja_destino = " & FiltroIDCajaDestino & " "
        End If

        'Agrego el Filtro de Caja Origen
        If FiltroIDCajaOrigen <> 0 Then
            query += "AND cte.fk_id_caja_origen = " & FiltroIDCajaOrigen & " "
        End If

        'Agrego el Filtro de detalle
        If FiltroDetalle <> "" Then
            ' Quotes are doubled and the text is wrapped in %, so ILIKE matches it anywhere in the
            ' observation, ignoring case.
            FiltroDetalle = "%" & Replace(FiltroDetalle, "'", "''") & "%"
            query += "AND (cte.obs_caja_transferencia_efectivo ILIKE '" & FiltroDetalle & "') "
        End If

        'Agrego el Filtro de Fecha
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"

            query += "AND (cte.fec_caja_transferencia_efectivo BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        'Agrego ORDER BY
        query += "ORDER BY cte.fec_caja_transferencia_efectivo"

        getCajas_Transferencias_Efectivo_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Groups the filtered transfers by currency and returns, for each one, the summed original
    ''' amounts and the summed peso equivalents.
    ''' </summary>
    Public Function getCajas_Transferencias_Efectivo_x_Moneda_Dataset(ByVal esCtaCte As String, Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal FiltroIDCajaDestino As Long = 0, Optional ByVal FiltroIDCajaOrigen As Long = 0) As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        'Armo la consulta
        query = "SELECT m.id_moneda AS ""ID"", "
        query += "m.des_moneda AS ""Moneda"", "
        query += "SUM(cte.imp_caja_transferencia_efectivo) AS ""Importe"", "
        query += "SUM(cte.imp_caja_transferencia_efectivo * cte.imp_equivalente_peso) AS ""Pesos"" "
        ' Unlike the listing, this query does not join operarios, so the operator does not affect
        ' which rows are counted.
        query += "FROM cajas_transferencias_efectivo AS cte, "
        query += "monedas As m "
        query += "WHERE cte.fk_id_moneda = m.id_moneda "

        'Agrego el Filtro de Caja Destino
        If FiltroIDCajaDestino <> 0 Then
            query += "AND cte.fk_id_caja_destino = " & FiltroIDCajaDestino & " "
        End If

        'Agrego el Filtro de Caja Origen
        If FiltroIDCajaOrigen <> 0 Then
            query += "AND cte.fk_id_caja_origen = " & FiltroIDCajaOrigen & " "
        End If

        'Agrego el Filtro de Cta Cte
        If esCtaCte <> "" Then
            query += "AND cte.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        'Agrego el Filtro de Fecha
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"

            query += "AND (cte.fec_caja_transferencia_efectivo BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        'Agrego GROUP BY
        query += "GROUP BY "
        query += "m.id_moneda, "
        query += "m.des_moneda "

        getCajas_Transferencias_Efectivo_x_Moneda_Dataset = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Gives per-currency totals of everything strictly before the given day, using the same cutoff
    ''' rule as traerImporteCajas_Transferencias_Efectivo_HastaFecha.
    ''' </summary>
    Public Function getCajas_Transferencias_Efectivo_HastaFecha_Dataset(ByVal esCtaCte As String, ByVal fechaHasta As String, Optional ByVal FiltroIDCajaDestino As Long = 0, Optional ByVal FiltroIDCajaOrigen As Long = 0) As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        'Armo la consulta
        query = "SELECT m.id_moneda AS ""ID"", "
        query += "m.des_moneda AS ""Moneda"", "
        query += "SUM(cte.imp_caja_transferencia_efectivo) AS ""Importe"", "
        query += "SUM(cte.imp_caja_transferencia_efectivo * cte.imp_equivalente_peso) AS ""Pesos"" "
        query += "FROM cajas_transferencias_efectivo AS cte, "
        query += "monedas As m "
        query += "WHERE cte.fk_id_moneda = m.id_moneda "

        'Agrego el Filtro de Caja Destino
        If FiltroIDCajaDestino <> 0 Then
            query += "AND cte.fk_id_caja_destino = " & FiltroIDCajaDestino & " "
        End If

        'Agrego el Filtro de Caja Origen
        If FiltroIDCajaOrigen <> 0 Then
            query += "AND cte.fk_id_caja_origen = " & FiltroIDCajaOrigen & " "
        End If

        'Agrego el Filtro de Cta Cte
        If esCtaCte <> "" Then
            query += "AND cte.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        'Agrego el Filtro de Fecha
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"
        query += "AND (cte.fec_caja_transferencia_efectivo < '" & fechaHasta & "') "

        'Agrego GROUP BY
        query += "GROUP BY "
        query += "m.id_moneda, "
        query += "m.des_moneda "

        getCajas_Transferencias_Efectivo_HastaFecha_Dataset = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Moves the cursor of the current conPostgreSQL, which was set by whichever query method, in
    ''' this class or in clsCaja_Transferencia_Cheque, assigned it last.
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

    ''' <summary>
    ''' Returns the row count of that same last result.
    ''' </summary>
    Public Function CantidadRegistros() As Long
        CantidadRegistros = conPostgreSQL.TotalFilas
    End Function

#End Region

End Class
