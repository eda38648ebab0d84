' Reads the perception amounts attached to sales vouchers from PostgreSQL, either as DataSets for
' grids, the VAT book and exports, or as single aggregated values such as a maximum number, a
' total or an earliest date. Each query method puts a new clsConectarPostgreSQL object into
' conPostgreSQL, opens it, builds SQL in the query field, runs it and closes the connection. The
' cursor wrappers siguiente, estaVacio, primero and CantidadRegistros act on whatever object that
' variable holds at the time, so their results depend on which query method ran last.
Imports System.Data
Imports ClasesConexionGestionIntegral

Public Class clsPercepciones_x_Comprobantes_Ventas

    ''' <summary>
    ''' Every query method starts with an assignment that discards the previous text, so no SQL
    ''' carries over between calls.
    ''' </summary>
    Dim query As String

    Dim util As New clsUtilidades

    ''' <summary>
    ''' With the default 0 the voucher filter is left out and every perception row is returned;
    ''' passing 15 appends AND pcv.fk_id_comprobante_venta = 15.
    ''' </summary>
    Public Function getPercepciones_x_Comprobantes_Ventas_DataSet(Optional ByVal idComprobanteVenta As Long = 0) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query += "pcv.id_percepcion_x_comprobante_venta AS ""ID"", "
        query += "pcv.fk_id_comprobante_venta AS ""IDCV"", "
        query += "pcv.imp_base_imponible AS ""Base Imponible"", "
        query += "pcv.porc_alicuota AS ""Alicuota"", "
        query += "pcv.imp_percepcion AS ""Importe Percibido"", "
        query += "pcv.anio_aplicacion AS ""Año"", "
        query += "pcv.nro_percepcion AS ""Número"", "
        query += "pcv.fk_id_percepcion AS ""IDPercepcion"", "
        query += "p.des_percepcion AS ""Percepción"" "
        query += "FROM percepciones_x_comprobantes_ventas AS pcv, "
        query += "percepciones AS p "
        query += "WHERE pcv.fk_id_percepcion = p.id_percepcion "
        If idComprobanteVenta <> 0 Then
            query += "AND pcv.fk_id_comprobante_venta = " & idComprobanteVenta & " "
        End If
        ' The DataSet is taken before closeConection, so the caller still gets the rows after the
        ' connection closes.
        getPercepciones_x_Comprobantes_Ventas_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Returns the highest nro_percepcion recorded for one perception type, counting only rows
    ''' whose voucher exists in comprobantes_ventas; callers can use it to pick the next number.
    ''' </summary>
    Public Function traerMayorNumeroPercepcion(ByVal idPercepcion As Long) As Long
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query += "MAX(pcv.nro_percepcion) AS ""Número"" "
        query += "FROM percepciones_x_comprobantes_ventas AS pcv, "
        query += "comprobantes_ventas AS cv "
        query += "WHERE pcv.fk_id_percepcion = " & idPercepcion & " "
        query += "AND pcv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        conPostgreSQL.consultas(query)

        ' An aggregate with no matching rows still yields one row whose value is NULL, so the
        ' field goes through util.obtenerNumeroNoNulo rather than relying only on the Else branch.
        If Not conPostgreSQL.estaVacio Then
            traerMayorNumeroPercepcion = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Número"))
        Else
            traerMayorNumeroPercepcion = 0
        End If
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Adds up every perception amount charged on one voucher; SUM over no rows gives the same
    ''' single NULL row as MAX above.
    ''' </summary>
    Public Function traerImporteTotalPercepciones(ByVal idCV As Long) As Double
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT "
        query += "SUM(pcv.imp_percepcion) AS ""Total"" "
        query += "FROM percepciones_x_comprobantes_ventas AS pcv "
        query += "WHERE pcv.fk_id_comprobante_venta = " & idCV & " "
        conPostgreSQL.consultas(query)
        If Not conPostgreSQL.estaVacio Then
            traerImporteTotalPercepciones = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Total"))
        Else
            traerImporteTotalPercepciones = 0
        End If
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' These wrappers read the object left in conPostgreSQL by the most recent query method, not a
    ''' result of their own.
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
    ''' Totals one month's perceptions per description for the VAT book, selecting vouchers by
    ''' accounting date rather than issue date.
    ''' </summary>
    Public Function getTotalesPercepciones_LibroIVA_DataSet(ByVal Mes As Integer, ByVal Anio As Integer) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query += "p.des_percepcion as ""Tipo"", "
        query += "SUM(pcv.imp_percepcion) AS ""Importe"" "
        query += "FROM percepciones_x_comprobantes_ventas AS pcv, "
        query += "comprobantes_ventas AS cv, "
        query += "percepciones AS p "
        query += "WHERE pcv.fk_id_percepcion = p.id_percepcion "
        query += "AND pcv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        ' For example, Mes 3 keeps only vouchers whose fec_contab_comprobante_venta falls in March
        ' of the given Anio.
        query += "AND date_part('month'::text, cv.fec_contab_comprobante_venta) = " & Mes & " "
        query += "AND date_part('year'::text, cv.fec_contab_comprobante_venta) = " & Anio & " "
        ' Grouping by description alone means two perception records with the same des_percepcion
        ' are merged into one line.
        query += "GROUP BY p.des_percepcion  "

        getTotalesPercepciones_LibroIVA_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Returns one row per perception record, so a voucher carrying two perceptions appears twice,
    ''' each time with its voucher and client data.
    ''' </summary>
    Public Function getComprobantes_Ventas_Exportar_Percepciones_DataSet(ByVal Mes As Integer, ByVal Anio As Integer) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")


        query = "SELECT "
        query += "tcv.id_tipo_comprobante_venta AS ""IDTipo"", "
        query += "tcv.nro_comprobante_citiventas AS ""NroComprobanteCITIVentas"", "
        query += "tcv.letra AS ""Letra"", "
        query += "tcv.es_nc AS ""esNC"", "
        query += "cv.id_comprobante_venta AS ""ID"", "
        query += "cv.fec_comprobante_venta AS ""Fecha"", "
        query += "cv.fec_contab_comprobante_venta AS ""Contabilización"", "
        query += "cv.nro_suc_comprobante_venta as ""NroSuc"", "
        query += "cv.nro_comprobante_venta as ""Nro"", "
        query += "c.id_cliente AS ""IDCliente"", "
        query += "c.raz_soc_cliente AS ""Cliente"", "
        query += "c.doc_cliente AS ""CUIT"", "
        query += "c.calle_cliente AS ""Calle"", "
        query += "c.nro_casa_cliente AS ""Nro."", "
        query += "c.piso_cliente AS ""Piso"", "
        query += "c.dpto_cliente AS ""Dpto."", "
        query += "c.barrio_cliente AS ""Barrio"", "
        query += "c.loc_cliente AS ""Localidad"", "
        query += "c.cp_cliente AS ""C.P."", "
        query += "pcv.imp_base_imponible AS ""Base Imponible"", "
        query += "pcv.porc_alicuota AS ""% Alicuota"", "
        query += "pcv.imp_percepcion AS ""Importe Percepción"", "
        query += "pcv.anio_aplicacion AS ""Año Aplicacion"", "
        query += "pcv.nro_percepcion AS ""Número Percepción"", "
        query += "cv.estado_comprobante_venta AS ""Estado"" "
        query += "FROM Comprobantes_Ventas AS cv, "
        query += "Tipos_Comprobantes_Ventas AS tcv, "
        query += "Clientes AS c,"
        query += "percepciones_x_comprobantes_ventas AS pcv "
        query += "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query += "AND cv.fk_id_cliente = c.id_cliente "
        query += "AND pcv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query += "AND date_part('month', cv.fec_contab_comprobante_venta) = " & Mes & " "
        query += "AND date_part('year', cv.fec_contab_comprobante_venta) = " & Anio & " "
        ' Only voucher types flagged es_ctacte are exported; other types are dropped even if they
        ' carry perceptions.
        query += "AND tcv.es_ctacte = True "
        ' Rows are ordered by issue date, although the month filter uses the accounting date.
        query += "ORDER BY cv.fec_comprobante_venta"

        getComprobantes_Ventas_Exportar_Percepciones_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Finds the earliest issue date among this client's es_ctacte vouchers that carry at least one
    ''' perception.
    ''' </summary>
    Public Function traerFechaPrimerPercepcionPorCliente(ByVal idCliente As Long) As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query += "MIN(cv.fec_comprobante_venta) AS ""Fecha"" "
        query += "FROM Comprobantes_Ventas AS cv, "
        query += "Tipos_Comprobantes_Ventas AS tcv, "
        query += "Clientes AS c,"
        query += "percepciones_x_comprobantes_ventas AS pcv "
        query += "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query += "AND cv.fk_id_cliente = c.id_cliente "
        query += "AND pcv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query += "AND c.id_cliente = " & idCliente & " "
        query += "AND tcv.es_ctacte = True "
        conPostgreSQL.consultas(query)

        ' MIN returns a NULL field when the client has no such voucher; the empty-text check sends
        ' that case to the Else branch instead of CDate.
        If Not conPostgreSQL.estaVacio AndAlso conPostgreSQL.getCampo("Fecha") <> "" Then
            ' CDate parses the text into a Date, which is then turned back into text for the
            ' String return value, using the current culture's date format.
            traerFechaPrimerPercepcionPorCliente = CDate(util.obtenerValorNoNulo(conPostgreSQL.getCampo("Fecha")))
        Else
            traerFechaPrimerPercepcionPorCliente = ""
        End If
        conPostgreSQL.closeConection()
    End Function

End Class
