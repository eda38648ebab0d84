' Stores and reads the electronic-invoice row that belongs to a sale voucher in
' Comprobantes_Ventas_Electronicos, and every query keys it by fk_id_comprobante_venta. To create
' a row, callers reset the fields with nuevoComprobanteVentaElectronico, fill them through the set
' methods and then call guardarComprobanteVentaElectronico. To read a row, callers run one of the
' read methods and pull the results through the get methods, so the private fields carry state
' from the load or set step to the later getters. Each database method creates a new
' conPostgreSQL, opens it, builds its SQL in the shared query field, runs it and closes the
' connection. The authorization columns cae, fec_cae and error are written later by actualizarCAE
' or actualizarError and cleared by actualizarValoresValidacionNULL.
Option Strict Off
Option Explicit On

Imports ClasesConexionGestionIntegral

Public Class clsComprobante_Venta_Electronico

    ''' <summary>
    ''' Supplies obtenerValorNoNulo and obtenerNumeroNoNulo, which are applied to every column read
    ''' back from a query.
    ''' </summary>
    Dim util As clsUtilidades

    Private MensajedeError As String
    ''' <summary>
    ''' Holds the SQL text of the statement being built; each database method rebuilds it from
    ''' scratch, so nothing in it carries over between calls.
    ''' </summary>
    Private query As String
    Private v_id_comprobante_venta_electronico As String

    Private v_fec_servicio_desde As String
    Private v_fec_servicio_hasta As String
    Private v_fk_id_comprobante_venta As String
    Private v_fk_id_moneda As String
    Private v_fk_id_concepto_incluido As String

    Private v_des_moneda As String
    Private v_cod_moneda As String

    Private v_des_concepto_incluido As String
    Private v_cod_concepto_incluido As String

    ''' <summary>
    ''' Authorization fields; only the read methods fill them, no setter exists for them, and the
    ''' INSERT does not write them.
    ''' </summary>
    Private v_cae As String
    Private v_fec_cae As String
    Private v_error As String
    ''' <summary>
    ''' Branch flags from Sucursales; only esComprobanteElectronico fills them.
    ''' </summary>
    Private v_es_factura_electronica As String
    Private v_es_bono_fiscal As String

    Private v_cbu_emisor As String
    Private v_alias_cbu_emisor As String
    Private v_fec_pago As String
    Private v_es_comprobante_rechazado As String
    Private v_tipo_fce As String

    'Datos del Comprobante de Venta
    Private v_fec_comprobante_venta As String
    Private v_nro_suc_comprobante_venta As String
    Private v_nro_comprobante_venta As String
    Private v_cod_tipo_documento As String

    Private v_nro_comprobante_citiventas As String

    Public Sub New()
        util = New clsUtilidades
    End Sub

    ''' <summary>
    ''' Resets the insertable fields before a new record is built. The three foreign ids are left
    ''' empty, so their setters must be called before guardarComprobanteVentaElectronico, because
    ''' CLng on an empty string throws. es_comprobante_rechazado defaults to N. Read-only fields
    ''' such as v_cae and v_des_moneda are not reset and keep whatever the last load left.
    ''' </summary>
    Sub nuevoComprobanteVentaElectronico()
        v_tipo_fce = ""
        v_cbu_emisor = ""
        v_alias_cbu_emisor = ""
        v_fec_pago = ""
        v_id_comprobante_venta_electronico = ""
        v_fec_servicio_desde = ""
        v_fk_id_comprobante_venta = ""
        v_fk_id_concepto_incluido = ""
        v_fk_id_moneda = ""
        v_fec_servicio_hasta = ""
        v_es_comprobante_rechazado = "N"

    End Sub

    ''' <summary>
    ''' Inserts one row from the current field values and returns what insercion reports. cae,
    ''' fec_cae and error are not written, so a new row starts with no authorization data. Text
    ''' values have single quotes doubled, and dates go in as the yyyy-MM-dd text their setters
    ''' produced.
    ''' </summary>
    Function guardarComprobanteVentaElectronico() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "INSERT INTO Comprobantes_Ventas_Electronicos "
        query = query & "(fec_servicio_desde, "
        query = query & "fec_servicio_hasta, "
        query = query & "fec_pago, "
        query = query & "cbu_emisor, "
        query = query & "alias_cbu_emisor, "
        query = query & "tipo_fce, "
        query = query & "es_comprobante_rechazado, "
        query = query & "fk_id_moneda, "
        query = query & "fk_id_comprobante_venta, "
        query = query & "fk_id_concepto_incluido) "
        query = query & "VALUES ('" & v_fec_servicio_desde & "', "
        query = query & "'" & v_fec_servicio_hasta & "', "
        query = query & "'" & v_fec_pago & "', "
        query = query & "'" & Replace(v_cbu_emisor, "'", "''") & "', "
        query = query & "'" & Replace(v_alias_cbu_emisor, "'", "''") & "', "
        query = query & "'" & Replace(v_tipo_fce, "'", "''") & "', "
        query = query & "'" & Replace(v_es_comprobante_rechazado, "'", "''") & "', "
        ' The ids go through CLng so they appear as bare numbers in the SQL; an empty or
        ' non-numeric value throws before insercion is called.
        query = query & CLng(v_fk_id_moneda) & ", "
        query = query & CLng(v_fk_id_comprobante_venta) & ", "
        query = query & CLng(v_fk_id_concepto_incluido) & ") "
        guardarComprobanteVentaElectronico = conPostgreSQL.insercion(query)

        conPostgreSQL.closeConection()
    End Function

    Function getMensajedeError() As String
        getMensajedeError = MensajedeError
    End Function

    Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    ''' <summary>
    ''' CDate parses the text with the current culture, so the input must be a date that culture can
    ''' read. The value is then kept as yyyy-MM-dd for the SQL text, and empty or unparseable input
    ''' throws.
    ''' </summary>
    Sub setfec_servicio_desde(ByVal fec_servicio_desde As String)
        v_fec_servicio_desde = Format(CDate(fec_servicio_desde), "yyyy-MM-dd")
    End Sub

    ''' <summary>
    ''' Uses the same culture-dependent parsing and yyyy-MM-dd storage as setfec_servicio_desde.
    ''' </summary>
    Sub setfec_servicio_hasta(ByVal fec_servicio_hasta As String)
        v_fec_servicio_hasta = Format(CDate(fec_servicio_hasta), "yyyy-MM-dd")
    End Sub

    Sub setfk_id_moneda(ByVal fk_id_moneda As String)
        v_fk_id_moneda = fk_id_moneda
    End Sub

    Sub settipo_fce(ByVal tipo_fce As String)
        v_tipo_fce = tipo_fce
    End Sub

    ''' <summary>
    ''' Trimmed so that padding around the flag is not stored.
    ''' </summary>
    Sub setes_comprobante_rechazado(ByVal es_comprobante_rechazado As String)
        v_es_comprobante_rechazado = es_comprobante_rechazado.Trim
    End Sub

    Sub setfk_id_concepto_incluido(ByVal fk_id_concepto_incluido As String)
        v_fk_id_concepto_incluido = fk_id_concepto_incluido
    End Sub

    Sub setfk_id_comprobante_venta(ByVal fk_id_comprobante_venta As String)
        v_fk_id_comprobante_venta = fk_id_comprobante_venta
    End Sub

    ''' <summary>
    ''' Uses the same CDate parsing and yyyy-MM-dd storage as the service dates.
    ''' </summary>
    Sub setfec_pago(ByVal fec_pago As String)
        v_fec_pago = Format(CDate(fec_pago), "yyyy-MM-dd")
    End Sub

    Sub setalias_cbu_emisor(ByVal alias_cbu_emisor As String)
        v_alias_cbu_emisor = alias_cbu_emisor
    End Sub

    Sub setcbu_emisor(ByVal cbu_emisor As String)
        v_cbu_emisor = cbu_emisor
    End Sub

    ''' <summary>
    ''' Loads the record for a sale voucher. The WHERE clause joins it to its sale, currency and
    ''' included concept, so if any of those links is missing no row comes back. Unlike the other
    ''' readers, it also fills the currency and concept codes and descriptions and the sale date.
    ''' The columns are read after closeConection has run.
    ''' </summary>
    Sub getComprobante_Venta_Electronico(ByVal idCV As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query = query & "cve.id_comprobante_venta_electronico, "
        query = query & "cv.fec_comprobante_venta, "
        query = query & "cve.fec_servicio_desde, "
        query = query & "cve.fec_servicio_hasta, "
        query = query & "cve.fk_id_comprobante_venta, "
        query = query & "cve.fk_id_moneda, "
        query = query & "cve.tipo_fce, "
        query = query & "cve.fec_pago, "
        query = query & "cve.alias_cbu_emisor, "
        query = query & "cve.es_comprobante_rechazado, "
        query = query & "cve.cbu_emisor, "
        query = query & "cve.cae, "
        query = query & "cve.fec_cae, "
        query = query & "cve.error, "
        query = query & "m.des_moneda, "
        query = query & "m.cod_moneda, "
        query = query & "cve.fk_id_concepto_incluido, "
        query = query & "ci.des_concepto_incluido, "
        query = query & "ci.cod_concepto_incluido "
        query = query & "FROM Comprobantes_Ventas_Electronicos  AS cve, "
        query = query & "Comprobantes_Ventas AS cv, "
        query = query & "Monedas AS m, "
        query = query & "Conceptos_Incluidos AS ci "
        query = query & "WHERE cve.fk_id_moneda = m.id_moneda "
        query = query & "AND cve.fk_id_concepto_incluido = ci.id_concepto_incluido "
        query = query & "AND cve.fk_id_comprobante_venta = cv.id_comprobante_venta "
        ' idCV is a Long, so the concatenation puts a plain number into the SQL.
        query = query & "And cve.fk_id_comprobante_venta = " & idCV & " "


        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        ' Only the id goes through obtenerNumeroNoNulo; every other column goes through
        ' obtenerValorNoNulo.
        v_id_comprobante_venta_electronico = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_comprobante_venta_electronico"))
        v_fec_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_comprobante_venta"))
        v_fec_servicio_desde = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_servicio_desde"))
        v_fec_servicio_hasta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_servicio_hasta"))
        v_fk_id_moneda = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_moneda"))
        v_des_moneda = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_moneda"))
        v_cod_moneda = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cod_moneda"))
        v_fk_id_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_comprobante_venta"))
        v_fk_id_concepto_incluido = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_concepto_incluido"))
        v_des_concepto_incluido = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_concepto_incluido"))
        v_cod_concepto_incluido = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cod_concepto_incluido"))
        v_cae = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cae"))
        v_fec_cae = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_cae"))
        v_tipo_fce = util.obtenerValorNoNulo(conPostgreSQL.getCampo("tipo_fce"))
        v_error = util.obtenerValorNoNulo(conPostgreSQL.getCampo("Error"))
        v_fec_pago = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_pago"))
        v_alias_cbu_emisor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("alias_cbu_emisor"))
        v_cbu_emisor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cbu_emisor"))
        v_es_comprobante_rechazado = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_comprobante_rechazado"))

    End Sub

    ''' <summary>
    ''' Returns True when the sale voucher has an electronic row and its sale's branch number
    ''' matches a row in Sucursales. In that case it loads the id, the authorization fields and the
    ''' flags es_factura_electronica and es_bono_fiscal for the get methods. On False no field is
    ''' touched, so values from earlier calls remain.
    ''' </summary>
    Function esComprobanteElectronico(ByVal idCV As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "Select cve.id_comprobante_venta_electronico, "
        query = query & "cve.cae, "
        query = query & "cve.fec_cae, "
        query = query & "cve.Error, "
        query = query & "s.es_factura_electronica, "
        query = query & "s.es_bono_fiscal "
        query = query & "FROM Comprobantes_Ventas_Electronicos As cve, "
        query = query & "Comprobantes_Ventas As cv, "
        query = query & "Sucursales As s "
        query = query & "WHERE cve.fk_id_comprobante_venta = cv.id_comprobante_venta "
        ' The branch is matched by number, comparing nro_suc_comprobante_venta with nro_sucursal,
        ' not by id.
        query = query & "And cv.nro_suc_comprobante_venta = s.nro_sucursal "
        query = query & "And cve.fk_id_comprobante_venta  = " & idCV & ""
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio() Then
            esComprobanteElectronico = False
        Else
            v_id_comprobante_venta_electronico = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_comprobante_venta_electronico"))
            v_cae = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cae"))
            v_fec_cae = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_cae"))
            v_error = util.obtenerValorNoNulo(conPostgreSQL.getCampo("Error"))
            v_es_factura_electronica = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_factura_electronica"))
            v_es_bono_fiscal = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_bono_fiscal"))
            esComprobanteElectronico = True
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Holds a value only after esComprobanteElectronico has returned True.
    ''' </summary>
    Function getes_factura_electronica() As String
        getes_factura_electronica = v_es_factura_electronica
    End Function

    Function getes_bono_fiscal() As String
        getes_bono_fiscal = v_es_bono_fiscal
    End Function

    Function getid_comprobante_venta_electronico() As String
        getid_comprobante_venta_electronico = v_id_comprobante_venta_electronico
    End Function

    Function getfec_comprobante_venta() As String
        getfec_comprobante_venta = v_fec_comprobante_venta
    End Function

    Function getcod_moneda() As String
        getcod_moneda = v_cod_moneda
    End Function

    Function getdes_moneda() As String
        getdes_moneda = v_des_moneda
    End Function

    Function getfec_servicio_desde() As String
        getfec_servicio_desde = v_fec_servicio_desde
    End Function

    Function getfec_servicio_hasta() As String
        getfec_servicio_hasta = v_fec_servicio_hasta
    End Function


    Function getcod_concepto_incluido() As String
        getcod_concepto_incluido = v_cod_concepto_incluido
    End Function

    Function getdes_concepto_incluido() As String
        getdes_concepto_incluido = v_des_concepto_incluido
    End Function

    Function getfk_id_moneda() As String
        getfk_id_moneda = v_fk_id_moneda
    End Function

    Function getfk_id_comprobante_venta() As String
        getfk_id_comprobante_venta = v_fk_id_comprobante_venta
    End Function

    Function getfk_id_concepto_incluido() As String
        getfk_id_concepto_incluido = v_fk_id_concepto_incluido
    End Function

    Function geterror() As String
        geterror = v_error
    End Function

    Function getcae() As String
        getcae = v_cae
    End Function

    Function getfec_cae() As String
        getfec_cae = v_fec_cae
    End Function

    Function getfec_pago() As String
        getfec_pago = v_fec_pago
    End Function

    Function getcbu_emisor() As String
        getcbu_emisor = v_cbu_emisor
    End Function

    Function getalias_cbu_emisor() As String
        getalias_cbu_emisor = v_alias_cbu_emisor
    End Function

    Function getes_comprobante_rechazado() As String
        getes_comprobante_rechazado = v_es_comprobante_rechazado
    End Function

    ''' <summary>
    ''' Returns True whenever an electronic row exists for the sale voucher, whether or not cae
    ''' holds a value, so callers must check getcae for an actual authorization. Unlike
    ''' esComprobanteElectronico, it reads only this table and trims cae, fec_cae and error.
    ''' </summary>
    Function existeCAE(ByVal idCV As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "Select cve.id_comprobante_venta_electronico, "
        query = query & "cve.cae, "
        query = query & "cve.fec_cae, "
        query = query & "cve.Error "
        query = query & "FROM Comprobantes_Ventas_Electronicos As cve "
        query = query & "WHERE cve.fk_id_comprobante_venta  = " & idCV & ""
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio() Then
            existeCAE = False
        Else
            v_id_comprobante_venta_electronico = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_comprobante_venta_electronico"))
            v_cae = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cae")).ToString.Trim
            v_fec_cae = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_cae")).ToString.Trim
            v_error = util.obtenerValorNoNulo(conPostgreSQL.getCampo("Error")).ToString.Trim
            existeCAE = True
        End If
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Returns the sale date of the electronic record with the highest id, which is treated as the
    ''' latest one; the ordering is by id, not by date. With no rows it falls back to ten days
    ''' before now. The value from obtenerValorNoNulo becomes a Date by implicit conversion, which
    ''' Option Strict Off allows.
    ''' </summary>
    Function getFechaUltimoComprobante() As Date
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "Select cve.id_comprobante_venta_electronico, "
        query = query & "cv.fec_comprobante_venta "
        query = query & "FROM Comprobantes_Ventas_Electronicos As cve, "
        query = query & "Comprobantes_Ventas As cv "
        query = query & "WHERE cve.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query = query & "ORDER BY cve.id_comprobante_venta_electronico DESC "
        query = query & "LIMIT 1 "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio() Then
            getFechaUltimoComprobante = Date.Now.AddDays(-10)
        Else
            getFechaUltimoComprobante = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_comprobante_venta"))
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Deletes every electronic row tied to the sale voucher and returns what eliminacion reports.
    ''' </summary>
    Function eliminarComprobante_Venta_Electronico(ByVal idCV As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM Comprobantes_Ventas_Electronicos "
        query = query & "WHERE (fk_id_comprobante_venta = " & idCV & ") "

        eliminarComprobante_Venta_Electronico = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Sets error, fec_cae and cae to SQL NULL on the sale voucher's rows, and the rows themselves
    ''' stay.
    ''' </summary>
    Function actualizarValoresValidacionNULL(ByVal idCV As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE Comprobantes_Ventas_Electronicos "
        query = query & "Set Error = null, "
        query = query & "fec_cae = null, "
        query = query & "cae = null "
        query = query & "WHERE (fk_id_comprobante_venta = " & idCV & ")"

        actualizarValoresValidacionNULL = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Stores an error text and, in the same statement, nulls cae and fec_cae, so a recorded error
    ''' never sits next to an old authorization.
    ''' </summary>
    Function actualizarError(ByVal idCV As Long, ByVal strError As String) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE Comprobantes_Ventas_Electronicos "
        ' Single quotes in the message are replaced with a double-quote character (Chr(34)) rather
        ' than doubled, so the stored text differs from the input wherever the input had
        ' apostrophes.
        query = query & "Set Error = '" & strError.Replace("'", Chr(34)) & "', "
        query = query & "fec_cae = null, "
        query = query & "cae = null "
        query = query & "WHERE (fk_id_comprobante_venta = " & idCV & ")"

        actualizarError = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Stores the authorization code, its expiry date and any message for the sale voucher.
    ''' strVencCAE must be at least eight characters of digits in year, month, day order with no
    ''' separators, and shorter text throws from Substring.
    ''' </summary>
    Function actualizarCAE(ByVal idCV As Long, ByVal strCAE As String, _
 ByVal strVencCAE As String, _
 ByVal strError As String) As Boolean

        ' The digits are cut into year (positions 0-3), month (4-5) and day (6-7) and rejoined
        ' with slashes so CDate reads them as year/month/day. The result is reformatted as
        ' yyyy-MM-dd, so input shaped YYYYMMDD becomes YYYY-MM-DD.
        Dim Anio As String = strVencCAE.Substring(0, 4)
        Dim Mes As String = strVencCAE.Substring(4, 2)
        Dim Dia As String = strVencCAE.Substring(6, 2)

        strVencCAE = Format(CDate(Anio & "/" & Mes & "/" & Dia), "yyyy-MM-dd")
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE Comprobantes_Ventas_Electronicos "
        query = query & "SET cae = '" & Replace(strCAE, "'", "''") & "', "
        query = query & "fec_cae = '" & strVencCAE & "', "
        ' Quotes in the message are doubled here, unlike in actualizarError.
        query = query & "error = '" & Replace(strError, "'", "''") & "' "
        query = query & "WHERE (fk_id_comprobante_venta = " & idCV & ")"

        actualizarCAE = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()

    End Function

End Class
