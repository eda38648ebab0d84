Imports System.Data.OleDb

''' <summary>
''' Holds one perception applied to a sales voucher. It links fk_id_comprobante_venta to the
''' perception type fk_id_percepcion, along with the base, rate and amount used.
''' </summary>
Public Class clsPercepcion_x_Comprobante_Venta
    Private util As New clsUtilidades
    Dim MensajedeError As String
    Dim query As String
    '//////////////////////////////////////////////////////////////////////////////////////VARIABLES///////////////////////////////////////////////////////////////////////////////////////////////////////
    Private v_id_percepcion_x_comprobante_venta As String
    ''' <summary>
    ''' This is the voucher key that eliminarPercepcion_x_Comprobante_Venta filters on. Every
    ''' perception stored for one voucher shares this value and is deleted together.
    ''' </summary>
    Private v_fk_id_comprobante_venta As String
    Private v_imp_base_imponible As String
    Private v_porc_alicuota As String
    Private v_imp_percepcion As String
    Private v_fk_id_percepcion As String
    Private v_des_percepcion As String
    Private v_anio_aplicacion As String
    Private v_nro_percepcion As String

    ''' <summary>
    ''' v_des_percepcion is not cleared here. It is never saved and is only filled by
    ''' getPercepcion_x_Comprobante_Venta.
    ''' </summary>
    Sub nuevoPercepcion_x_Comprobante_Venta()

        ' Every saved field goes back to an empty string. A save called right after this, with no
        ' setter calls, throws at the first conversion in the VALUES list.
        v_id_percepcion_x_comprobante_venta = ""
        v_fk_id_comprobante_venta = ""
        v_imp_base_imponible = ""
        v_porc_alicuota = ""
        v_imp_percepcion = ""
        v_fk_id_percepcion = ""
        v_anio_aplicacion = ""
        v_nro_percepcion = ""

    End Sub

    '//////////////////////////////////////////////////////////////////////////////////////GUARDAR//////////////////////////////////////////////////////////////////////////////////////////////////////
    Function guardarPercepcion_x_Comprobante_Venta() As Boolean

        ' Each method starts by assigning a new connection object to conPostgreSQL and opening it,
        ' then closes it as its last step.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' imp_percepcion is stored as given. Nothing here derives it from imp_base_imponible and
        ' porc_alicuota.
        query = "INSERT INTO percepciones_x_comprobantes_ventas "
        ' The column list and the VALUES list must keep the same order, with imp_base_imponible
        ' last in both. CDbl parses the text with the current culture, and ToString with
        ' InvariantCulture always writes a dot, so the SQL reads 3.5 under any locale.
        query = query & "(" & _
            "fk_id_comprobante_venta, " & _
            "porc_alicuota, " & _
            "imp_percepcion, " & _
            "anio_aplicacion, " & _
            "nro_percepcion, " & _
            "fk_id_percepcion, " & _
            "imp_base_imponible" & _
            ") "

        ' Every value goes through CLng, CDbl or CInt, so each setter must have received numeric
        ' text, and an empty string throws before the INSERT runs. CInt and CLng round fractional
        ' text, so 7.5 becomes 8.
        query = query & "VALUES (" & _
                    CLng(v_fk_id_comprobante_venta) & ", " & _
                    CDbl(v_porc_alicuota).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", " & _
                    CDbl(v_imp_percepcion).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", " & _
                    CInt(v_anio_aplicacion) & ", " & _
                    CInt(v_nro_percepcion) & ", " & _
                    CLng(v_fk_id_percepcion) & ", " & _
                    CDbl(v_imp_base_imponible).ToString(System.Globalization.CultureInfo.InvariantCulture) & ") "

        ' The value from insercion is returned unchanged.
        guardarPercepcion_x_Comprobante_Venta = conPostgreSQL.insercion(query)

        ' Closing comes after insercion has returned, so its result is captured before the
        ' connection ends.
        conPostgreSQL.closeConection()
    End Function

    Function getMensajedeError() As String

        Return MensajedeError

    End Function

    Sub limpiarMensajedeError()

        MensajedeError = ""

    End Sub
    '//////////////////////////////////////////////////////////////////////////////////////SETTINGS/////////////////////////////////////////////////////////////////////////////////////////////////
    Sub setfk_id_comprobante_venta(ByVal fk_id_comprobante_venta As String)

        ' Setters store the text untouched. No check happens until
        ' guardarPercepcion_x_Comprobante_Venta converts each value.
        v_fk_id_comprobante_venta = fk_id_comprobante_venta

    End Sub
    Sub setimp_base_imponible(ByVal imp_base_imponible As String)

        v_imp_base_imponible = imp_base_imponible

    End Sub
    Sub setimp_percepcion(ByVal imp_percepcion As String)

        v_imp_percepcion = imp_percepcion

    End Sub
    Sub setnro_percepcion(ByVal nro_percepcion As String)

        v_nro_percepcion = nro_percepcion

    End Sub
    Sub setporc_alicuota(ByVal porc_alicuota As String)

        v_porc_alicuota = porc_alicuota

    End Sub
    Sub setfk_id_percepcion(ByVal fk_id_percepcion As String)

        v_fk_id_percepcion = fk_id_percepcion

    End Sub
    ''' <summary>
    ''' The year is converted with CInt on save, so text such as 2024 becomes the integer sent in
    ''' the INSERT.
    ''' </summary>
    Sub setanio_aplicacion(ByVal anio_aplicacion As String)
        v_anio_aplicacion = anio_aplicacion

    End Sub

    ''' <summary>
    ''' Inner join with percepciones, so a row whose fk_id_percepcion has no match there is not
    ''' returned.
    ''' </summary>
    Sub getPercepcion_x_Comprobante_Venta(ByVal idPercepcion_x_Comprobante_Venta As Long)

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query = query & _
        "pcv.id_percepcion_x_comprobante_venta, " & _
        "pcv.fk_id_comprobante_venta, " & _
        "pcv.porc_alicuota, " & _
        "pcv.imp_percepcion, " & _
        "pcv.anio_aplicacion, " & _
        "pcv.nro_percepcion, " & _
        "pcv.fk_id_percepcion, " & _
        "p.des_percepcion, " & _
        "pcv.imp_base_imponible "
        ' Both tables are listed in FROM and matched in the WHERE clause, which behaves as an
        ' inner join.
        query = query & "FROM percepciones_x_comprobantes_ventas AS pcv, "
        query = query & "percepciones AS p "
        query = query & "WHERE pcv.fk_id_percepcion = p.id_percepcion "
        ' The id arrives as a Long, so only a whole number is concatenated into the condition.
        query = query & "AND pcv.id_percepcion_x_comprobante_venta = " & idPercepcion_x_Comprobante_Venta & " "

        conPostgreSQL.consultas(query)

        ' Fields are read after closeConection, so getCampo has to work from the result that
        ' consultas already loaded.
        conPostgreSQL.closeConection()

        ' The id is read back as text and stored in the String field.
        ' getid_percepcion_x_comprobante_venta turns it into a Long when it is called.
        v_id_percepcion_x_comprobante_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_percepcion_x_comprobante_venta"))
        ' Like imp_base_imponible, this column goes through obtenerValorNoNulo. The other numeric
        ' columns use obtenerNumeroNoNulo.
        v_fk_id_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_comprobante_venta"))
        v_imp_base_imponible = util.obtenerValorNoNulo(conPostgreSQL.getCampo("imp_base_imponible"))
        v_imp_percepcion = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_percepcion"))
        v_nro_percepcion = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("nro_percepcion"))
        v_porc_alicuota = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("porc_alicuota"))
        v_fk_id_percepcion = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_percepcion"))
        v_anio_aplicacion = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("anio_aplicacion"))
        ' The description is taken from percepciones at read time, so renaming a perception type
        ' also changes it for vouchers already saved.
        v_des_percepcion = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_percepcion"))


    End Sub

    '//////////////////////////////////////////////////////////////////////////////////////GETTINGS/////////////////////////////////////////////////////////////////////////////////////////////////
    Function getid_percepcion_x_comprobante_venta() As Long

        ' The String field is converted to Long on return. Empty text, as left by
        ' nuevoPercepcion_x_Comprobante_Venta, cannot convert, so load a row before calling this.
        Return v_id_percepcion_x_comprobante_venta

    End Function
    Function getfk_id_comprobante_venta() As String

        Return v_fk_id_comprobante_venta

    End Function
    Function getimp_base_imponible() As String

        Return v_imp_base_imponible

    End Function
    Function getimp_percepcion() As String

        Return v_imp_percepcion

    End Function
    Function getnro_percepcion() As String

        Return v_nro_percepcion

    End Function
    Function getporc_alicuota() As String

        Return v_porc_alicuota

    End Function
    Function getfk_id_percepcion() As String

        Return v_fk_id_percepcion

    End Function
    Function getdes_percepcion() As String

        Return v_des_percepcion

    End Function
    Function getanio_aplicacion() As String

        Return v_anio_aplicacion

    End Function

    '/////////////////////////////////////////////////////////////////////////////////////B-A-J-A///////////////////////////////////////////////////////////////////////////////////////////////////////
    Function eliminarPercepcion_x_Comprobante_Venta(ByVal idCV As Long) As Boolean

        ' The parameter is a voucher id, not an id_percepcion_x_comprobante_venta. A voucher with
        ' three perceptions loses all three rows in one call.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM percepciones_x_comprobantes_ventas "
        ' The Long parameter is concatenated directly. A voucher with no perceptions makes the
        ' DELETE match no rows.
        query = query & "WHERE (fk_id_comprobante_venta = " & idCV & ") "

        ' Whatever eliminacion reports is returned as this function's Boolean. The connection is
        ' closed afterwards.
        eliminarPercepcion_x_Comprobante_Venta = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()

    End Function

End Class
