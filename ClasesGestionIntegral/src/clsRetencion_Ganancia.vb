' Stores, loads, updates and deletes rows of the Retenciones_Ganancias table for one withholding
' at a time. Callers fill the text fields through the set methods and then call one of the two
' save methods, or call getRetencion_Ganancia and read the fields back through the get methods.
' Amounts travel as strings and are converted with CDbl or CLng only when a query is built or a
' value is returned. Each database method assigns a new clsConectarPostgreSQL to the shared
' conPostgreSQL name and opens it before querying. The existence checks answer yes or no by
' whether their SELECT returns any row.
Imports ClasesConexionGestionIntegral

''' <summary>
''' Holds one income-tax withholding as text fields. The setters fill the fields and
''' guardarRetencionGanancia inserts them, guardarRetencion_Ganancia_SinPago without the payment.
''' getRetencion_Ganancia loads the fields plus the supplier name, address and formatted payment
''' number. Every database method opens its own connection and closes it before returning.
''' </summary>
Public Class clsRetencion_Ganancia
    ''' <summary>
    ''' Turns possibly null column values from conPostgreSQL.getCampo into usable values when a row
    ''' is loaded.
    ''' </summary>
    Private util As New clsUtilidades
    Private MensajedeError As String
    ''' <summary>
    ''' Rebuilt from scratch by each database method, so no SQL text carries over between calls.
    ''' </summary>
    Private query As String
    ''' <summary>
    ''' All amounts, ids and numbers are kept as text, so they must hold numeric text whenever a
    ''' save method or a Long getter converts them.
    ''' </summary>
    Private v_id_retencion_ganancia As String
    Private v_fec_retencion_ganancia As String
    Private v_nro_retencion_ganancia As String
    Private v_imp_retencion As String
    Private v_imp_presente_pago As String
    Private v_imp_neto_presente_pago As String
    Private v_imp_pagos_anteriores As String
    Private v_imp_minimo_imponible As String
    Private v_imp_base_calculo As String
    Private v_porc_retencion_ganancia As String
    Private v_imp_retenciones_anteriores As String
    Private v_imp_a_retener As String
    Private v_fk_id_pago As String
    Private v_fk_id_proveedor As String
    Private v_raz_soc_proveedor As String
    Private v_domicilio_proveedor As String
    ''' <summary>
    ''' Filled only by getRetencion_Ganancia, from the formatted payment number the query computes.
    ''' </summary>
    Private v_nro_pago As String

    '***************************************************
    '********* INICIO FUNCIONES PREDETERMINADAS ********
    '***************************************************

    Public Sub nuevoRetencionGanancia()
        ' Blanks the fields that the save methods read, but not the supplier name, address or
        ' payment number. Saving right after this throws, because CDbl and CLng reject an empty
        ' string.
        v_id_retencion_ganancia = ""
        v_fec_retencion_ganancia = ""
        v_nro_retencion_ganancia = ""
        v_fk_id_proveedor = ""
        v_fk_id_pago = ""
        v_imp_presente_pago = ""
        v_imp_retencion = ""
        v_imp_pagos_anteriores = ""
        v_imp_minimo_imponible = ""
        v_imp_base_calculo = ""
        v_porc_retencion_ganancia = ""
        v_imp_retenciones_anteriores = ""
        v_imp_a_retener = ""
        v_imp_neto_presente_pago = ""
    End Sub
    ''' <summary>
    ''' Builds the INSERT as literal SQL text from the fields. The date goes in quoted, in the
    ''' yyyy-MM-dd HH:mm:ss form that setfec_retencion_ganancia stored. Returns whatever
    ''' conPostgreSQL.insercion reports.
    ''' </summary>
    Public Function guardarRetencionGanancia() As Boolean
        query = "INSERT INTO Retenciones_Ganancias "
        query = query & "(fec_retencion_ganancia, "
        query = query & "imp_retencion, "
        query = query & "imp_presente_pago, "
        query = query & "imp_neto_presente_pago, "
        query = query & "imp_pagos_anteriores, "
        query = query & "imp_minimo_imponible, "
        query = query & "imp_base_calculo, "
        query = query & "porc_retencion_ganancia, "
        query = query & "imp_retenciones_anteriores, "
        query = query & "imp_a_retener, "
        query = query & "nro_retencion_ganancia, "
        query = query & "fk_id_pago, "
        query = query & "fk_id_proveedor) "
        query = query & "VALUES ('" & v_fec_retencion_ganancia & "', "
        ' Each Double is formatted with the invariant culture, so the value list always uses a
        ' point as decimal separator.
        query = query & CDbl(v_imp_retencion).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & CDbl(v_imp_presente_pago).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & CDbl(v_imp_neto_presente_pago).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & CDbl(v_imp_pagos_anteriores).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & CDbl(v_imp_minimo_imponible).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & CDbl(v_imp_base_calculo).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & CDbl(v_porc_retencion_ganancia).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & CDbl(v_imp_retenciones_anteriores).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & CDbl(v_imp_a_retener).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        ' The number and both foreign keys are converted with CLng, so text such as "12.5" is
        ' rounded to a whole number and empty text throws before the connection is opened.
        query = query & CLng(v_nro_retencion_ganancia) & ", "
        query = query & CLng(v_fk_id_pago) & ", "
        query = query & CLng(v_fk_id_proveedor) & ") "

        ' Every conversion above runs before this point, so a bad field throws without leaving a
        ' connection open.
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Dim resultado As Boolean
        resultado = conPostgreSQL.insercion(query)

        conPostgreSQL.closeConection()
        Return resultado
    End Function
    ''' <summary>
    ''' Inserts the same columns as guardarRetencionGanancia except fk_id_pago, which stays NULL, so
    ''' v_fk_id_pago is not read. The other fields follow the same conversion rules.
    ''' </summary>
    Public Function guardarRetencion_Ganancia_SinPago() As Boolean
        ' Here the connection is opened before any conversion runs, which is why the insert below
        ' sits inside Try/Finally.
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "INSERT INTO Retenciones_Ganancias "
        query = query & "(fec_retencion_ganancia, "
        query = query & "imp_retencion, "
        query = query & "imp_presente_pago, "
        query = query & "imp_neto_presente_pago, "
        query = query & "imp_pagos_anteriores, "
        query = query & "imp_minimo_imponible, "
        query = query & "imp_base_calculo, "
        query = query & "porc_retencion_ganancia, "
        query = query & "imp_retenciones_anteriores, "
        query = query & "imp_a_retener, "
        query = query & "nro_retencion_ganancia, "
        query = query & "fk_id_proveedor) "
        ' There are twelve placeholders, one for each listed column. fk_id_pago is not in the
        ' list, so the new row gets that column's default.
        query = query & "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11)"

        Dim resultado As Boolean
        Try
            ' The arguments follow the column order: date, the nine amounts, the number and the
            ' supplier. The date goes in as a Date value, not as quoted text.
            resultado = conPostgreSQL.insercion(query, CDate(v_fec_retencion_ganancia), CDbl(v_imp_retencion), _
                CDbl(v_imp_presente_pago), CDbl(v_imp_neto_presente_pago), CDbl(v_imp_pagos_anteriores), _
                CDbl(v_imp_minimo_imponible), CDbl(v_imp_base_calculo), CDbl(v_porc_retencion_ganancia), _
                CDbl(v_imp_retenciones_anteriores), CDbl(v_imp_a_retener), CLng(v_nro_retencion_ganancia), _
                CLng(v_fk_id_proveedor))
        Finally
            ' Runs even when a CDate, CDbl or CLng conversion throws, so the connection is always
            ' closed.
            conPostgreSQL.closeConection()
        End Try
        Return resultado
    End Function
    ''' <summary>
    ''' Changes only the payment amount, withholding amount, number and date of the row idRG. All
    ''' other columns keep their stored values.
    ''' </summary>
    Public Function actualizarRetencion_Ganancia(ByVal idRG As Long, ByVal impPago As Double, ByVal impRetencion As Double, ByVal Numero As Long, ByVal strFecha As String) As Boolean
        ' Round-trips the date through text, so any fraction of a second is lost. For example, a
        ' time of 14:30:15.7 reaches the database as 14:30:15.
        strFecha = Format(CDate(strFecha), "yyyy-MM-dd HH:mm:ss")
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE Retenciones_Ganancias SET imp_presente_pago = @p0, imp_retencion = @p1, "
        query = query & "nro_retencion_ganancia = @p2, fec_retencion_ganancia = @p3 WHERE id_retencion_ganancia = @p4"

        Dim resultado As Boolean
        ' The argument order matches @p0 to @p4 in the UPDATE.
        resultado = conPostgreSQL.actualizacion(query, impPago, impRetencion, Numero, CDate(strFecha), idRG)

        conPostgreSQL.closeConection()
        Return resultado
    End Function

    ''' <summary>
    ''' Reports whether any row already uses this withholding number. Use it before inserting; the
    ''' update variant below excludes the row being edited.
    ''' </summary>
    Public Function esNumeroRetencionGanancia_Repetido(ByVal Numero As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM Retenciones_Ganancias "
        ' The number is written as a quoted literal, so PostgreSQL compares it against the column
        ' as text that it converts itself.
        query = query & "WHERE (nro_retencion_ganancia = '" & Numero & "')"

        Dim resultado As Boolean
        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            resultado = False
        Else
            resultado = True
        End If
        conPostgreSQL.closeConection()

        Return resultado
    End Function
    ''' <summary>
    ''' Same test as esNumeroRetencionGanancia_Repetido, but skips row idRG. For example, keeping
    ''' number 150 on row 7 while editing row 7 reports no duplicate, yet 150 on row 9 does.
    ''' </summary>
    Public Function esNumeroRetencionGanancia_RepetidoActualizar(ByVal Numero As Long, ByVal idRG As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM Retenciones_Ganancias "
        query = query & "WHERE (nro_retencion_ganancia = '" & Numero & "') "
        query = query & "AND (id_retencion_ganancia <> " & idRG & ")"

        Dim resultado As Boolean
        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            resultado = False
        Else
            resultado = True
        End If
        conPostgreSQL.closeConection()

        Return resultado
    End Function
    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function
    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub
    Public Sub setimp_presente_pago(ByVal imp_presente_pago As String)
        v_imp_presente_pago = imp_presente_pago
    End Sub
    Public Sub setimp_neto_presente_pago(ByVal imp_neto_presente_pago As String)
        v_imp_neto_presente_pago = imp_neto_presente_pago
    End Sub
    Public Sub setimp_retencion(ByVal imp_retencion As String)
        v_imp_retencion = imp_retencion
    End Sub
    Public Sub setimp_pagos_anteriores(ByVal imp_pagos_anteriores As String)
        v_imp_pagos_anteriores = imp_pagos_anteriores
    End Sub
    Public Sub setporc_retencion_ganancia(ByVal porc_retencion_ganancia As String)
        v_porc_retencion_ganancia = porc_retencion_ganancia
    End Sub
    Public Sub setimp_a_retener(ByVal imp_a_retener As String)
        v_imp_a_retener = imp_a_retener
    End Sub
    Public Sub setimp_base_calculo(ByVal imp_base_calculo As String)
        v_imp_base_calculo = imp_base_calculo
    End Sub
    Public Sub setimp_minimo_imponible(ByVal imp_minimo_imponible As String)
        v_imp_minimo_imponible = imp_minimo_imponible
    End Sub
    Public Sub setimp_retenciones_anteriores(ByVal imp_retenciones_anteriores As String)
        v_imp_retenciones_anteriores = imp_retenciones_anteriores
    End Sub
    Public Sub setnro_retencion_ganancia(ByVal nro_retencion_ganancia As String)
        v_nro_retencion_ganancia = nro_retencion_ganancia
    End Sub
    Public Sub setfec_retencion_ganancia(ByVal fec_retencion_ganancia As String)
        ' Normalises the input at once. CDate parses it under the current culture and throws on
        ' unparsable text, so an invalid date fails here rather than at save time.
        v_fec_retencion_ganancia = Format(CDate(fec_retencion_ganancia), "yyyy-MM-dd HH:mm:ss")
    End Sub
    Public Sub setfk_id_pago(ByVal fk_id_pago As String)
        v_fk_id_pago = fk_id_pago
    End Sub
    Public Sub setfk_id_proveedor(ByVal fk_id_proveedor As String)
        v_fk_id_proveedor = fk_id_proveedor
    End Sub
    ''' <summary>
    ''' Loads one withholding joined with its supplier into the fields. A missing id or a supplier
    ''' without a matching Proveedores row gives no row, and the fields then get whatever the null
    ''' helpers yield for absent values.
    ''' </summary>
    Public Sub getRetencion_Ganancia(ByVal id_retencion_ganancia As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query = query & "rg.id_retencion_ganancia, "
        query = query & "rg.fec_retencion_ganancia, "
        query = query & "rg.nro_retencion_ganancia, "
        query = query & "rg.imp_retencion, "
        query = query & "rg.imp_presente_pago, "
        query = query & "rg.imp_neto_presente_pago, "
        query = query & "rg.imp_pagos_anteriores, "
        query = query & "rg.imp_minimo_imponible, "
        query = query & "rg.imp_base_calculo, "
        query = query & "rg.porc_retencion_ganancia, "
        query = query & "rg.imp_retenciones_anteriores, "
        query = query & "rg.imp_a_retener, "
        query = query & "rg.fk_id_proveedor, "
        query = query & "p.raz_soc_proveedor, "
        query = query & "p.calle_proveedor, "
        query = query & "p.nro_casa_proveedor, "
        query = query & "p.piso_proveedor, "
        query = query & "p.dpto_proveedor, "
        query = query & "p.barrio_proveedor, "
        query = query & "p.cp_proveedor, "
        query = query & "p.loc_proveedor, "
        query = query & "p.prov_proveedor, "
        ' A correlated subquery builds the payment number, so a withholding without a payment
        ' still returns a row, with nro_pago NULL.
        query = query & "(SELECT "
        ' Pads the branch to 4 digits and the payment to 8, joined by a dash. For example, branch
        ' 3 and payment 125 give 0003-00000125.
        query = query & "(((repeat('0', 4 - length(text(pa.nro_suc_pago))) || pa.nro_suc_pago) "
        query = query & "|| '-' ||"
        query = query & "repeat('0', 8 - length(text(pa.nro_pago)))) || pa.nro_pago) "
        query = query & "FROM Pagos AS pa "
        query = query & "WHERE rg.fk_id_pago = pa.id_pago) "
        query = query & "AS ""nro_pago"" "
        query = query & "FROM Retenciones_Ganancias AS rg, "
        query = query & "Proveedores AS p "
        query = query & "WHERE rg.fk_id_proveedor = p.id_proveedor "
        query = query & "AND rg.id_retencion_ganancia = " & id_retencion_ganancia & " "
        conPostgreSQL.consultas(query)

        ' The connection is closed here, before any getCampo call, and the fields below are read
        ' afterwards.
        conPostgreSQL.closeConection()

        v_id_retencion_ganancia = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_retencion_ganancia"))
        v_fec_retencion_ganancia = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_retencion_ganancia"))
        v_imp_presente_pago = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_presente_pago"))
        v_imp_neto_presente_pago = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_neto_presente_pago"))
        v_imp_retencion = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_retencion"))
        v_imp_retenciones_anteriores = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_retenciones_anteriores"))
        v_imp_pagos_anteriores = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_pagos_anteriores"))
        v_imp_minimo_imponible = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_minimo_imponible"))
        v_imp_base_calculo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_base_calculo"))
        v_imp_a_retener = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_a_retener"))
        v_porc_retencion_ganancia = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("porc_retencion_ganancia"))

        ' The number and the supplier key are kept as text. getnro_retencion_ganancia and
        ' getfk_id_proveedor convert them with CLng when read.
        v_nro_retencion_ganancia = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_retencion_ganancia"))
        v_nro_pago = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_pago"))

        v_fk_id_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_proveedor"))
        v_raz_soc_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("raz_soc_proveedor"))
        ' The address joins street, number, floor, apartment, neighbourhood, postal code, town and
        ' province with one space between each part, whatever the parts contain.
        v_domicilio_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("calle_proveedor"))
        v_domicilio_proveedor = v_domicilio_proveedor & " "
        v_domicilio_proveedor = v_domicilio_proveedor & util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_casa_proveedor"))
        v_domicilio_proveedor = v_domicilio_proveedor & " "
        v_domicilio_proveedor = v_domicilio_proveedor & util.obtenerValorNoNulo(conPostgreSQL.getCampo("piso_proveedor"))
        v_domicilio_proveedor = v_domicilio_proveedor & " "
        v_domicilio_proveedor = v_domicilio_proveedor & util.obtenerValorNoNulo(conPostgreSQL.getCampo("dpto_proveedor"))
        v_domicilio_proveedor = v_domicilio_proveedor & " "
        v_domicilio_proveedor = v_domicilio_proveedor & util.obtenerValorNoNulo(conPostgreSQL.getCampo("barrio_proveedor"))
        v_domicilio_proveedor = v_domicilio_proveedor & " "
        v_domicilio_proveedor = v_domicilio_proveedor & util.obtenerValorNoNulo(conPostgreSQL.getCampo("cp_proveedor"))
        v_domicilio_proveedor = v_domicilio_proveedor & " "
        v_domicilio_proveedor = v_domicilio_proveedor & util.obtenerValorNoNulo(conPostgreSQL.getCampo("loc_proveedor"))
        v_domicilio_proveedor = v_domicilio_proveedor & " "
        v_domicilio_proveedor = v_domicilio_proveedor & util.obtenerValorNoNulo(conPostgreSQL.getCampo("prov_proveedor"))
    End Sub
    Public Function getimp_presente_pago() As String
        Return v_imp_presente_pago
    End Function
    Public Function getimp_neto_presente_pago() As String
        Return v_imp_neto_presente_pago
    End Function
    Public Function getimp_retencion() As String
        Return v_imp_retencion
    End Function
    Public Function getimp_pagos_anteriores() As String
        Return v_imp_pagos_anteriores
    End Function
    Public Function getimp_minimo_imponible() As String
        Return v_imp_minimo_imponible
    End Function
    Public Function getimp_base_calculo() As String
        Return v_imp_base_calculo
    End Function
    Public Function getporc_retencion_ganancia() As String
        Return v_porc_retencion_ganancia
    End Function
    Public Function getimp_retenciones_anteriores() As String
        Return v_imp_retenciones_anteriores
    End Function
    Public Function getimp_a_retener() As String
        Return v_imp_a_retener
    End Function
    ''' <summary>
    ''' Requires v_id_retencion_ganancia to have been filled by getRetencion_Ganancia or
    ''' existeRetenciones_Ganancias_en_Pago, because CLng rejects empty text.
    ''' </summary>
    Public Function getid_retencion_ganancia() As Long
        Return CLng(v_id_retencion_ganancia)
    End Function
    Public Function getnro_retencion_ganancia() As Long
        Return CLng(v_nro_retencion_ganancia)
    End Function
    Public Function getfec_retencion_ganancia() As String
        Return v_fec_retencion_ganancia
    End Function
    ''' <summary>
    ''' Only meaningful after getRetencion_Ganancia has set v_nro_pago. Trim removes surrounding
    ''' spaces from the padded text.
    ''' </summary>
    Public Function getnro_pago() As String
        Return v_nro_pago.Trim()
    End Function
    Public Function getfk_id_proveedor() As Long
        Return CLng(v_fk_id_proveedor)
    End Function
    Public Function getraz_soc_proveedor() As String
        Return v_raz_soc_proveedor
    End Function
    Public Function getdomicilio_proveedor() As String
        Return v_domicilio_proveedor
    End Function
    ''' <summary>
    ''' True when at least one withholding references the supplier, so callers can tell whether the
    ''' supplier is still in use.
    ''' </summary>
    Public Function existeProveedor_en_Retenciones_Ganancias(ByVal idProveedor As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM Retenciones_Ganancias "
        query = query & "WHERE (fk_id_proveedor = " & idProveedor & ") "

        Dim resultado As Boolean
        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            resultado = False
        Else
            resultado = True
        End If
        conPostgreSQL.closeConection()

        Return resultado
    End Function
    ''' <summary>
    ''' Besides answering yes or no, this stores the id read from the result in
    ''' v_id_retencion_ganancia. getid_retencion_ganancia then returns it.
    ''' </summary>
    Public Function existeRetenciones_Ganancias_en_Pago(ByVal idPago As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT id_retencion_ganancia "
        query = query & "FROM Retenciones_Ganancias "
        query = query & "WHERE (fk_id_pago = " & idPago & ") "

        Dim resultado As Boolean
        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            resultado = False
        Else
            ' Only this branch touches the field. When the payment has no withholding,
            ' v_id_retencion_ganancia keeps its previous value.
            v_id_retencion_ganancia = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_retencion_ganancia"))
            resultado = True
        End If
        conPostgreSQL.closeConection()

        Return resultado
    End Function
    ''' <summary>
    ''' Month and year are both matched. For example, mes 3 finds only March rows of the given anio,
    ''' not March of other years.
    ''' </summary>
    Public Function existeRetenciones_Ganancias_x_MesAno(ByVal anio As Integer, ByVal mes As Integer) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM Retenciones_Ganancias "
        ' date_part works on fec_retencion_ganancia as stored, so the month follows the stored
        ' timestamp.
        query = query & "WHERE date_part('month', fec_retencion_ganancia) = " & mes & " "
        query = query & "AND date_part('year', fec_retencion_ganancia) = " & anio & " "

        Dim resultado As Boolean
        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            resultado = False
        Else
            resultado = True
        End If
        conPostgreSQL.closeConection()

        Return resultado
    End Function
    ''' <summary>
    ''' Deletes at most the one row with this key. The result comes straight from
    ''' conPostgreSQL.eliminacion.
    ''' </summary>
    Public Function eliminarRetencion_Ganancia(ByVal id_retencion_ganancia As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM Retenciones_Ganancias "
        query = query & "WHERE (id_retencion_ganancia = " & id_retencion_ganancia & ") "

        Dim resultado As Boolean
        resultado = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()
        Return resultado
    End Function
    ''' <summary>
    ''' Deletes every withholding linked to the payment, not just the first one.
    ''' </summary>
    Public Function eliminarRetencion_Ganancia_x_idPago(ByVal idPago As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM Retenciones_Ganancias "
        query = query & "WHERE (fk_id_pago = " & idPago & ")"

        Dim resultado As Boolean
        resultado = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()
        Return resultado
    End Function
    ''' <summary>
    ''' Returns the highest withholding number in the table. Callers can add one to it to propose
    ''' the next number.
    ''' </summary>
    Public Function getMayor_Nro_Comprobante() As Long
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' MAX over an empty table yields a single NULL row, not zero rows, so getCampo always has
        ' a row to read.
        query = "SELECT MAX(rg.nro_retencion_ganancia) AS ""nroRG"" "
        query = query & "FROM Retenciones_Ganancias AS rg "

        conPostgreSQL.consultas(query)
        ' The NULL from an empty table goes through obtenerNumeroNoNulo before it is stored in the
        ' Long.
        Dim numero As Long = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("nroRG"))
        conPostgreSQL.closeConection()
        Return numero
    End Function
End Class
