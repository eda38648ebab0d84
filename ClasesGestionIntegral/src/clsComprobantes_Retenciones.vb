''' <summary>
''' Runs read-only queries on withholding vouchers (Comprobantes_Retenciones) and their types: the
''' highest id, a filtered listing, the monthly VAT sales book detail, and totals per type. Each
''' query method replaces the shared conPostgreSQL with a new instance, opens it, builds SQL into
''' the query field and closes it before returning. The cursor helpers at the end (siguiente,
''' estaVacio, primero, CantidadRegistros, getid_comprobante_retencion) take no query of their own.
''' They work on whatever result conPostgreSQL holds at that moment, so they must follow a call that
''' left a result there.
''' </summary>
Public Class clsComprobantes_Retenciones
    ''' <summary>
    ''' Shared by every method; each one starts it again with "query =" before appending, so text
    ''' from an earlier call never carries over.
    ''' </summary>
    Dim query As String

    Public Function MaximoValor() As String
        'Me aseguro que la variable de la conexion esté creada
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        'Incializamos la conexión
        conPostgreSQL.openConection("")
        ' MAX returns one row even on an empty table, with a NULL value in that case.
        query = "SELECT MAX(id_comprobante_retencion) AS idComprobanteRetencion FROM Comprobantes_Retenciones"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        ' The field is read after closeConection, so it comes from the result conPostgreSQL kept
        ' from consultas, not from a live connection.
        Return conPostgreSQL.getCampo("idComprobanteRetencion")
    End Function

    Public Function getComprobantesRetenciones_AgrupadoPorRetencion_DataSet(fechaDesde As String, fechaHasta As String) As DataSet
        'Me aseguro que la variable de la conexion está creada
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        'Inicializamos la coneccion
        conPostgreSQL.openConection("")
        query = "SELECT "
        query &= "tcr.des_tipo_comprobante_retencion AS ""Tipo"", "
        query &= "SUM(cr.imp_comprobante_retencion) AS ""Total"" "
        query &= "FROM Comprobantes_Retenciones AS cr, "
        query &= "Tipos_Comprobantes_Retenciones AS tcr "
        query &= "WHERE cr.fk_id_tipo_comprobante_retencion = tcr.id_tipo_comprobante_retencion "
        ' Only types flagged for the VAT sales book are summed; the flag is compared against the
        ' text 'True'.
        query &= "AND tcr.se_incluye_en_libro_iva_ventas = 'True' "
        ' The Finally closes the connection even when CDate rejects a date string or the query
        ' fails.
        Try
        ' CDate parses using the current culture. The start gets 00:00:00 and the end gets
        ' 23:59:59, so BETWEEN covers both whole days, for example a single day D gives 'D
        ' 00:00:00' to 'D 23:59:59'.
        fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
        query &= "AND (cr.fec_contab_comprobante_retencion BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        query &= "GROUP BY "
        query &= "tcr.des_tipo_comprobante_retencion "

        ' One row per type description, with the summed amount of its vouchers in the period.
        Dim retornaDataSet As DataSet = conPostgreSQL.consultas_DataSet(query)
        Return retornaDataSet
        Finally
        conPostgreSQL.closeConection()
        End Try
    End Function

    ''' <summary>
    ''' Each filter is skipped at its default ("" or 0), so calling with no arguments lists every
    ''' voucher joined with its type and client.
    ''' </summary>
    Public Function getComprobantes_Retenciones_DataSet(Optional fechaDesde As String = "", _
                                                        Optional fechaHasta As String = "", _
                                                        Optional strTiposFechas As String = "", _
                                                        Optional FiltroNro As String = "", _
                                                        Optional FiltroCliente As String = "", _
                                                        Optional idTipoCR As Long = 0) As DataSet
        'Me aseguro que la variable de la conexion está creada
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        'Inicializamos la coneccion
        conPostgreSQL.openConection("")
        query = "SELECT "
        query &= "cr.id_comprobante_retencion AS ""ID"", "
        query &= "cr.fec_comprobante_retencion AS ""Fecha"", "
        query &= "cr.fec_contab_comprobante_retencion AS ""Contab."", "
        query &= "tcr.des_tipo_comprobante_retencion || ' ' || "
        query &= "cr.nro_comprobante_retencion AS ""Comprobante"", "
        query &= "c.raz_soc_cliente AS ""Cliente"", "
        query &= "c.doc_cliente AS ""CUIT"", "
        ' ABS shows the amount without its stored sign.
        query &= "ABS(cr.imp_comprobante_retencion) AS ""Importe"" "
        query &= "FROM Comprobantes_Retenciones AS cr, "
        query &= "Tipos_Comprobantes_Retenciones AS tcr, "
        query &= "Clientes AS c "
        query &= "WHERE cr.fk_id_tipo_comprobante_retencion = tcr.id_tipo_comprobante_retencion "
        query &= "AND cr.fk_id_cliente = c.id_cliente "

        If idTipoCR <> 0 Then
            query &= "AND cr.fk_id_tipo_comprobante_retencion = " & idTipoCR & " "
        End If

        If FiltroCliente <> "" Then
            ' Single quotes are doubled so the text stays inside the SQL literal, and the % on
            ' both ends makes ILIKE a case-insensitive substring match. For example, O'Br becomes
            ' %O''Br%, which matches the name in either the company-name or fantasy-name column.
            FiltroCliente = "%" & Replace(FiltroCliente, "'", "''") & "%"
            query &= "AND ((c.raz_soc_cliente ILIKE '" & FiltroCliente & "') "
            query &= "OR (c.nom_fan_cliente ILIKE '" & FiltroCliente & "')) "
        End If

        If FiltroNro <> "" Then
            FiltroNro = "%" & Replace(FiltroNro, "'", "''") & "%"
            query &= "AND (cr.nro_comprobante_retencion ILIKE '" & FiltroNro & "') "
        End If

        Try
        ' Both dates are needed; with only one, no date filter and no ORDER BY are added. A
        ' strTiposFechas other than the two cases still parses the dates but adds neither filter
        ' nor ordering.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            Select Case strTiposFechas
                Case "COMPROBANTE"
                    query &= "AND (cr.fec_comprobante_retencion BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
                    query &= "ORDER BY cr.fec_comprobante_retencion "
                Case "CONTABILIZACION"
                    query &= "AND (cr.fec_contab_comprobante_retencion BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
                    query &= "ORDER BY cr.fec_contab_comprobante_retencion "
            End Select
        End If

        Dim retornaDataSet As DataSet = conPostgreSQL.consultas_DataSet(query)
        Return retornaDataSet
        Finally
        conPostgreSQL.closeConection()
        End Try
    End Function

    ''' <summary>
    ''' Detail rows for the VAT sales book, chosen by the month (1–12) and year of the accounting
    ''' date, not the voucher date.
    ''' </summary>
    Public Function getComprobantesRetenciones_LibroIVA_DataSet(Mes As Integer, Anio As Integer) As DataSet
        'Me aseguro que la variable de la conexion está creada
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        'Inicializamos la coneccion
        conPostgreSQL.openConection("")
        query = "SELECT "
        query &= "cr.id_comprobante_retencion AS ""ID"", "
        query &= "cr.fec_contab_comprobante_retencion AS ""Contabilización"", "
        query &= "tcr.id_tipo_comprobante_retencion AS ""IDTipo"", "
        query &= "cr.fec_comprobante_retencion AS ""Fecha"", "
        query &= "tcr.des_tipo_comprobante_retencion As ""Tipo"", "
        query &= "cr.nro_comprobante_retencion AS ""Número"", "
        query &= "c.raz_soc_cliente AS ""Cliente"", "
        query &= "c.doc_cliente AS ""CUIT"", "
        query &= "prov.des_provincia AS ""Provincia"", "
        query &= "c.ib_cliente AS ""IB"", "
        ' Unlike the listing, the amount keeps its stored sign.
        query &= "cr.imp_comprobante_retencion AS ""Importe"" "
        query &= "FROM Comprobantes_Retenciones AS cr, "
        query &= "Tipos_Comprobantes_Retenciones AS tcr, "
        query &= "Provincias AS prov, "
        query &= "Clientes AS c "
        query &= "WHERE cr.fk_id_tipo_comprobante_retencion = tcr.id_tipo_comprobante_retencion "
        query &= "AND cr.fk_id_cliente = c.id_cliente "
        ' This join to Provincias drops any voucher whose client has no matching province.
        query &= "AND c.fk_id_provincia = prov.id_provincia "
        query &= "AND tcr.se_incluye_en_libro_iva_ventas = 'True' "
        ' Mes and Anio are Integers, so they are concatenated as plain numbers.
        query &= "AND date_part('month', cr.fec_contab_comprobante_retencion) = " & Mes & " "
        query &= "AND date_part('year', cr.fec_contab_comprobante_retencion) = " & Anio & " "
        query &= "ORDER BY cr.fec_comprobante_retencion"

        Dim retornaDataSet As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return retornaDataSet
    End Function

    ''' <summary>
    ''' Totals per type for the same month, year and VAT-book flag as the detail query. It does not
    ''' join clients or provinces, so every matching voucher counts here whatever its client's
    ''' province.
    ''' </summary>
    Public Function getTotalesComprobantesRetenciones_LibroIVA_DataSet(Mes As Integer, Anio As Integer) As DataSet
        'Me aseguro que la variable de la conexion está creada
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        'Inicializamos la coneccion
        conPostgreSQL.openConection("")
        query = "SELECT "
        query &= "tcr.des_tipo_comprobante_retencion as ""Tipo"", "
        query &= "SUM(cr.imp_comprobante_retencion) AS ""Importe"" "
        query &= "FROM comprobantes_retenciones cr, "
        query &= "tipos_comprobantes_retenciones tcr "
        query &= "WHERE "
        query &= "cr.fk_id_tipo_comprobante_retencion = tcr.id_tipo_comprobante_retencion "
        query &= "AND tcr.se_incluye_en_libro_iva_ventas = 'True' "
        ' The ::text cast only fixes the type of the literal; the result is the same as the
        ' unqualified date_part used in the detail query.
        query &= "AND date_part('month'::text, cr.fec_contab_comprobante_retencion) = " & Mes & " "
        query &= "AND date_part('year'::text, cr.fec_contab_comprobante_retencion) = " & Anio & " "
        query &= "GROUP BY tcr.des_tipo_comprobante_retencion  "

        Dim retornaDataSet As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return retornaDataSet
    End Function

    ''' <summary>
    ''' Reads the column from the current conPostgreSQL row, whichever query filled it last.
    ''' </summary>
    Function getid_comprobante_retencion() As Long
        Return conPostgreSQL.getCampo("id_comprobante_retencion")
    End Function
    Function siguiente() As Boolean
        Return conPostgreSQL.Siguiente()
    End Function
    Function estaVacio() As Boolean
        Return conPostgreSQL.estaVacio()
    End Function
    Sub primero()
        conPostgreSQL.Primero()
    End Sub
    ''' <summary>
    ''' Row count of the result conPostgreSQL holds now.
    ''' </summary>
    Function CantidadRegistros() As Long
        Return conPostgreSQL.TotalFilas
    End Function
End Class
