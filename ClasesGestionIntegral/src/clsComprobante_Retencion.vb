' Keeps one retention voucher (a row of Comprobantes_Retenciones) in memory and moves it to and
' from PostgreSQL. Callers either call nuevoComprobante_Retencion and then the setters before
' guardarComprobante_Retencion or actualizarComprobante_Retencion, or call
' getComprobante_Retencion to load a row and then read it through the getters. Every database
' method assigns a new clsConectarPostgreSQL to conPostgreSQL, opens it, runs one SQL statement
' built by string concatenation in the shared query field, and closes it. The duplicate and client
' checks let callers test a voucher number before saving.
Imports ClasesConexionGestionIntegral

Public Class clsComprobante_Retencion
    Private util As New clsUtilidades
    Private MensajedeError As String
    Private query As String

    ''' <summary>
    ''' Every column value is held as text; numbers are only parsed when the SQL is built or when a
    ''' typed getter is called.
    ''' </summary>
    Private v_id_comprobante_retencion As String
    Private v_fec_comprobante_retencion As String
    Private v_fec_contab_comprobante_retencion As String
    Private v_nro_comprobante_retencion As String
    Private v_imp_comprobante_retencion As String
    Private v_fk_id_tipo_comprobante_retencion As String
    Private v_des_tipo_comprobante_retencion As String
    Private v_fk_id_cliente As String

    ''' <summary>
    ''' Clears all fields to empty strings so that a new voucher does not carry values from an
    ''' earlier load; CLng or CDbl on these empty values throws until a setter fills them.
    ''' </summary>
    Public Sub nuevoComprobante_Retencion()
        v_id_comprobante_retencion = ""
        v_fec_comprobante_retencion = ""
        v_imp_comprobante_retencion = ""
        v_des_tipo_comprobante_retencion = ""
        v_nro_comprobante_retencion = ""
        v_fk_id_tipo_comprobante_retencion = ""
        v_fec_contab_comprobante_retencion = ""
        v_fk_id_cliente = ""

    End Sub

    ''' <summary>
    ''' Inserts the voucher held in the fields, leaves the id column to the database, and returns
    ''' whatever conPostgreSQL.insercion reports.
    ''' </summary>
    Public Function guardarComprobante_Retencion() As Boolean
        Dim Res As Boolean

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "INSERT INTO Comprobantes_Retenciones "
        query = query & "(fec_comprobante_retencion, "
        query = query & "fec_contab_comprobante_retencion, "
        query = query & "nro_comprobante_retencion, "
        query = query & "imp_comprobante_retencion, "
        query = query & "fk_id_tipo_comprobante_retencion, "
        query = query & "fk_id_cliente) "
        query = query & "VALUES ('" & v_fec_comprobante_retencion & "', "
        query = query & "'" & v_fec_contab_comprobante_retencion & "', "
        ' Doubling each single quote keeps the number inside its SQL string literal, so O'12 is
        ' sent as 'O''12'.
        query = query & "'" & Replace(v_nro_comprobante_retencion, "'", "''") & "', "
        ' CDbl parses the stored text with the current culture, and InvariantCulture then writes
        ' it with a dot decimal, so -1234.5 always reaches SQL as -1234.5 and never as -1234,5.
        query = query & CDbl(v_imp_comprobante_retencion).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        ' CLng throws if the foreign key text is empty or not numeric, so both ids must be set
        ' before saving.
        query = query & CLng(v_fk_id_tipo_comprobante_retencion) & ", "
        query = query & CLng(v_fk_id_cliente) & ") "
        Res = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()

        Return Res
    End Function
    ''' <summary>
    ''' Overwrites every editable column of the row whose id is passed in; the id itself is not one
    ''' of the fields written, and the result of actualizacion is not returned.
    ''' </summary>
    Public Sub actualizarComprobante_Retencion(idComprobante_Retencion As Long)
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "UPDATE Comprobantes_Retenciones "
        query = query & "SET fec_comprobante_retencion = '" & v_fec_comprobante_retencion & "', "
        query = query & "fec_contab_comprobante_retencion = '" & v_fec_contab_comprobante_retencion & "', "
        query = query & "nro_comprobante_retencion = '" & Replace(v_nro_comprobante_retencion, "'", "''") & "', "
        query = query & "imp_comprobante_retencion = " & CDbl(v_imp_comprobante_retencion).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & "fk_id_cliente = " & CLng(v_fk_id_cliente) & ", "
        query = query & "fk_id_tipo_comprobante_retencion = " & CLng(v_fk_id_tipo_comprobante_retencion) & " "
        query = query & "WHERE (id_comprobante_retencion = " & CStr(idComprobante_Retencion) & ")"
        conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Sub
    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function
    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub
    ''' <summary>
    ''' Stores the amount negated as text: an input of 150.5 is kept as -150.5, and that value is
    ''' what guardar and actualizar send and what getimp returns until the next load.
    ''' </summary>
    Public Sub setimp_comprobante_retencion(imp_comprobante_retencion As String)
        v_imp_comprobante_retencion = "-" & imp_comprobante_retencion
    End Sub
    Public Sub setnro_comprobante_retencion(nro_comprobante_retencion As String)
        v_nro_comprobante_retencion = nro_comprobante_retencion
    End Sub
    Public Sub setfec_comprobante_retencion(fec_comprobante_retencion As String)
        ' CDate reads the input using the current culture, and the value is then stored in a fixed
        ' year-month-day hour:minute:second form that the SQL literal uses, so a value read as
        ' 14:30 on some day is kept with 14:30:00 as its time part.
        v_fec_comprobante_retencion = Format(CDate(fec_comprobante_retencion), "yyyy-MM-dd HH:mm:ss")
    End Sub
    Public Sub setfec_contab_comprobante_retencion(fec_contab_comprobante_retencion As String)
        v_fec_contab_comprobante_retencion = Format(CDate(fec_contab_comprobante_retencion), "yyyy-MM-dd HH:mm:ss")
    End Sub
    Public Sub setfk_id_tipo_comprobante_retencion(fk_id_tipo_comprobante_retencion As String)
        v_fk_id_tipo_comprobante_retencion = fk_id_tipo_comprobante_retencion
    End Sub
    Public Sub setfk_id_cliente(fk_id_cliente As String)
        v_fk_id_cliente = fk_id_cliente
    End Sub
    ''' <summary>
    ''' Loads one voucher by id, joined to its type table so that the type description is filled in
    ''' as well.
    ''' </summary>
    Public Sub getComprobante_Retencion(id_comprobante_retencion As Long)
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT "
        query = query & "cr.id_comprobante_retencion, "
        query = query & "cr.fec_comprobante_retencion, "
        query = query & "cr.fec_contab_comprobante_retencion, "
        query = query & "cr.nro_comprobante_retencion, "
        query = query & "cr.imp_comprobante_retencion, "
        query = query & "cr.fk_id_tipo_comprobante_retencion, "
        query = query & "cr.fk_id_cliente, "
        query = query & "tcr.des_tipo_comprobante_retencion "
        query = query & "FROM Comprobantes_Retenciones AS cr, "
        query = query & "Tipos_Comprobantes_Retenciones AS tcr "
        query = query & "WHERE cr.fk_id_tipo_comprobante_retencion = tcr.id_tipo_comprobante_retencion "
        query = query & "AND cr.id_comprobante_retencion = " & CStr(id_comprobante_retencion) & " "
        conPostgreSQL.consultas(query)
        ' The connection is closed before the fields are read; every value below comes from
        ' conPostgreSQL's result after that close.
        conPostgreSQL.closeConection()
        v_id_comprobante_retencion = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_comprobante_retencion"))
        v_fec_comprobante_retencion = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_comprobante_retencion"))
        v_fec_contab_comprobante_retencion = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_contab_comprobante_retencion"))
        ' The amount is copied as the database returns it, without the negation the setter adds.
        v_imp_comprobante_retencion = util.obtenerValorNoNulo(conPostgreSQL.getCampo("imp_comprobante_retencion"))
        v_nro_comprobante_retencion = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_comprobante_retencion"))
        v_fk_id_tipo_comprobante_retencion = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_tipo_comprobante_retencion"))
        v_des_tipo_comprobante_retencion = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_tipo_comprobante_retencion"))
        v_fk_id_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cliente"))
    End Sub
    ''' <summary>
    ''' The typed getters convert with CLng or CDbl, so they throw on the empty values left by
    ''' nuevoComprobante_Retencion.
    ''' </summary>
    Public Function getid_comprobante_retencion() As Long
        Return CLng(v_id_comprobante_retencion)
    End Function
    Public Function getnro_comprobante_retencion() As String
        Return v_nro_comprobante_retencion
    End Function
    Public Function getimp_comprobante_retencion() As Double
        Return CDbl(v_imp_comprobante_retencion)
    End Function
    Public Function getfec_comprobante_retencion() As String
        Return v_fec_comprobante_retencion
    End Function
    Public Function getfec_contab_comprobante_retencion() As String
        Return v_fec_contab_comprobante_retencion
    End Function
    Public Function getfk_id_tipo_comprobante_retencion() As Long
        Return CLng(v_fk_id_tipo_comprobante_retencion)
    End Function
    Public Function getfk_id_cliente() As Long
        Return CLng(v_fk_id_cliente)
    End Function
    Public Function getdes_tipo_comprobante_retencion() As String
        Return v_des_tipo_comprobante_retencion
    End Function

    ''' <summary>
    ''' Deletes the row with this id and returns the result of eliminacion.
    ''' </summary>
    Public Function eliminarComprobante_Retencion(id_comprobante_retencion As Long) As Boolean
        Dim Res As Boolean
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "DELETE "
        query = query & "FROM Comprobantes_Retenciones "
        query = query & "WHERE (id_comprobante_retencion = " & CStr(id_comprobante_retencion) & ") "
        Res = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
        Return Res
    End Function


    ''' <summary>
    ''' Returns True when any row already has this number for the same voucher type and client, so
    ''' the same number is allowed again under a different type or client.
    ''' </summary>
    Public Function esNumeroRetencion_Repetido(Numero As String, IDTipo As Long, IDCliente As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query = query & "FROM Comprobantes_Retenciones "
        query = query & "WHERE (nro_comprobante_retencion = '" & Replace(Numero, "'", "''") & "') "
        query = query & "AND (fk_id_cliente = " & IDCliente & ") "
        query = query & "AND (fk_id_tipo_comprobante_retencion = " & IDTipo & ") "
        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            esNumeroRetencion_Repetido = False
        Else
            esNumeroRetencion_Repetido = True
        End If

        conPostgreSQL.closeConection()

    End Function
    ''' <summary>
    ''' Runs the same check as esNumeroRetencion_Repetido but leaves out the row being edited, so a
    ''' voucher that keeps its own number is not counted as a duplicate.
    ''' </summary>
    Public Function esNumeroRetencion_RepetidoActualizar(Numero As String, IDTipo As Long, IDCliente As Long, idR As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query = query & "FROM Comprobantes_Retenciones "
        query = query & "WHERE (nro_comprobante_retencion = '" & Replace(Numero, "'", "''") & "') "
        query = query & "AND (fk_id_tipo_comprobante_retencion = " & IDTipo & ") "
        query = query & "AND (fk_id_cliente = " & IDCliente & ") "
        query = query & "AND (id_comprobante_retencion <> " & CStr(idR) & ")"

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            esNumeroRetencion_RepetidoActualizar = False
        Else
            esNumeroRetencion_RepetidoActualizar = True
        End If

        conPostgreSQL.closeConection()


    End Function
    ''' <summary>
    ''' Returns True if at least one voucher refers to this client.
    ''' </summary>
    Public Function existeCliente_en_Comprobantes_Retenciones(idCliente As Long) As Boolean
        Dim Res As Boolean

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query = query & "FROM Comprobantes_Retenciones "
        query = query & "WHERE (fk_id_cliente = " & idCliente & ") "
        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            Res = False
        Else
            Res = True
        End If

        conPostgreSQL.closeConection()
        Return Res
    End Function


End Class
