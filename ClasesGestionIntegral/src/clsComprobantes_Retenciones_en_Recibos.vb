''' <summary>
''' Works with the links between receipts (Recibos), cash boxes and withholding vouchers. It returns
''' the highest link id, the links of one receipt, and two absolute totals of the linked voucher
''' amounts. Like the other voucher class, each query method replaces the shared conPostgreSQL,
''' opens it, builds SQL into query and closes it. The cursor helpers at the end read whatever
''' result conPostgreSQL holds from the latest call.
''' </summary>
Public Class clsComprobantes_Retenciones_en_Recibos
    Dim query As String
    ''' <summary>
    ''' Used only to turn the possibly NULL "Importe" field into a Double.
    ''' </summary>
    Dim util As clsUtilidades = New clsUtilidades

    Public Function MaximoValor() As String
        'Me aseguro que la variable de la conexion esté creada
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        'Incializamos la conexión
        conPostgreSQL.openConection("")
        ' On an empty table MAX yields one row holding NULL; the value is read after the
        ' connection is closed.
        query = "SELECT MAX(id_comprobante_retencion_en_recibo) AS idComprobanteRetencion_en_recibo FROM Comprobantes_Retenciones_en_Recibos"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        Return conPostgreSQL.getCampo("idComprobanteRetencion_en_recibo")
    End Function

    ''' <summary>
    ''' Returns the raw link columns, unaliased, for one receipt id.
    ''' </summary>
    Public Function getComprobantes_Retenciones_en_Recibos_idRecibo_Dataset(idRecibo As Long) As DataSet
        'Me aseguro que la variable de la conexion está creada
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        'Inicializamos la conexión
        conPostgreSQL.openConection("")
        query = "SELECT crr.id_comprobante_retencion_en_recibo, "
        query &= "crr.fk_id_recibo, "
        query &= "crr.fk_id_caja, "
        query &= "crr.fk_id_comprobante_retencion "
        query &= "FROM Comprobantes_Retenciones_en_Recibos AS crr "
        query &= "WHERE crr.fk_id_recibo = " & idRecibo & " "

        Dim retornaDataSet As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return retornaDataSet
    End Function

    ''' <summary>
    ''' esCtaCte is a string. With "" no current-account filter is applied; otherwise CBool converts
    ''' it, so "True", "False" or a number works, and any other text throws InvalidCastException.
    ''' </summary>
    Public Function traerImporte_Comprobantes_Retenciones_en_Recibos(esCtaCte As String, _
                                                            Optional fechaDesde As String = "", _
                                                            Optional fechaHasta As String = "", _
                                                            Optional FiltroIDCaja As Long = 0) As Double
        'Me aseguro que la variable de la conexion esté creada
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        'Incializamos la conexión
        conPostgreSQL.openConection("")
        ' ABS applies to the total, not to each row. For example, -100 and -50 give 150, while
        ' -100 and 30 give 70.
        query = "SELECT ABS(SUM(cr.imp_comprobante_retencion)) AS ""Importe"" "
        query &= "FROM Comprobantes_Retenciones_en_Recibos AS crr, "
        query &= "Comprobantes_Retenciones AS cr, "
        query &= "Recibos AS r, "
        query &= "Tipos_Recibos AS tr "
        query &= "WHERE r.fk_id_tipo_recibo = tr.id_tipo_recibo "
        If esCtaCte <> "" Then
            ' A Boolean concatenated into a string becomes True or False, which PostgreSQL reads
            ' as a boolean literal.
            query &= "AND tr.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        query &= "AND crr.fk_id_recibo = r.id_recibo "
        query &= "AND crr.fk_id_comprobante_retencion = cr.id_comprobante_retencion "
        'Si me mandaron Caja, lo filtro
        If FiltroIDCaja <> 0 Then
            query &= "AND crr.fk_id_caja = " & FiltroIDCaja & " "
        End If
        ' The date range filters on the receipt date, not on the voucher's own dates.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (r.fec_recibo BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If
        conPostgreSQL.consultas(query)
        ' A SUM with no matching rows still returns one row with NULL, which goes to
        ' obtenerNumeroNoNulo. The 0 branch only applies when no row comes back at all.
        If Not conPostgreSQL.estaVacio Then
            ' Assigning to the function name sets the return value, so closeConection below still
            ' runs before the function returns.
            traerImporte_Comprobantes_Retenciones_en_Recibos = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporte_Comprobantes_Retenciones_en_Recibos = 0
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Total of VAT-type vouchers (es_iva) linked to current-account receipts, chosen by the month
    ''' and year of the voucher's accounting date. Unlike the method above, it ignores the receipt
    ''' date.
    ''' </summary>
    Public Function traerImporteRetencionesIVA(intMes As Integer, intAnio As Integer) As Double
        'Me aseguro que la variable de la conexion esté creada
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        'Incializamos la conexión
        conPostgreSQL.openConection("")
        query = "SELECT ABS(SUM(cr.imp_comprobante_retencion)) AS ""Importe"" "
        query &= "FROM Comprobantes_Retenciones_en_Recibos AS crr, "
        query &= "Comprobantes_Retenciones AS cr, "
        query &= "Tipos_Comprobantes_Retenciones AS tcr, "
        query &= "Recibos AS r, "
        query &= "Tipos_Recibos AS tr "
        query &= "WHERE r.fk_id_tipo_recibo = tr.id_tipo_recibo "
        query &= "AND crr.fk_id_recibo = r.id_recibo "
        query &= "AND crr.fk_id_comprobante_retencion = cr.id_comprobante_retencion "
        query &= "AND tr.es_ctacte = True "
        query &= "AND date_part('month', cr.fec_contab_comprobante_retencion) = " & intMes & " "
        query &= "AND date_part('year', cr.fec_contab_comprobante_retencion) = " & intAnio & " "
        query &= "AND cr.fk_id_tipo_comprobante_retencion = tcr.id_tipo_comprobante_retencion "
        query &= "AND tcr.es_iva = True "

        conPostgreSQL.consultas(query)
        If Not conPostgreSQL.estaVacio Then
            traerImporteRetencionesIVA = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporteRetencionesIVA = 0
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Reads the column from the current conPostgreSQL row, whichever query filled it last.
    ''' </summary>
    Function getid_comprobante_retencion_en_recibo() As Long
        Return conPostgreSQL.getCampo("id_comprobante_retencion_en_recibo")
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
