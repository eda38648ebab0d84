' Keeps one customer address in private string fields and moves it to and from the
' clientes_domicilios table in PostgreSQL. Callers reset the fields with nuevoClienteDomicilio or
' fill them through the setters, then call guardarClienteDomicilio or actualizarClienteDomicilio.
' Those methods build SQL text by concatenation, quoting text through escaparTexto and converting
' ids and flags with CLng and CBool. The loaders run a SELECT and copy the row back into the same
' fields, so a lookup made after the setters replaces what was set. Each database method creates a
' new conPostgreSQL object, opens it, runs one statement and closes it.
Imports ClasesConexionGestionIntegral
Public Class clsCliente_Domicilio
    ''' <summary>
    ''' Used only to pass each fetched column through obtenerValorNoNulo before it is stored in a
    ''' field.
    ''' </summary>
    Dim util As clsUtilidades = New clsUtilidades
    ''' <summary>
    ''' Exposed through getMensajedeError and reset to an empty string by limpiarMensajedeError.
    ''' </summary>
    Private MensajedeError As String
    ''' <summary>
    ''' Holds the SQL text being built. Every database method starts it again with "=", so nothing
    ''' from an earlier call leaks into the next statement.
    ''' </summary>
    Private query As String

    ''' <summary>
    ''' Every value is kept as a string, including ids and flags. Numeric and Boolean columns are
    ''' converted only when a statement is built, so bad text in an id field fails at that moment,
    ''' not in the setter.
    ''' </summary>
    Private v_des_cliente_domicilio As String
    Private v_calle_cliente As String
    Private v_nro_casa_cliente As String
    Private v_piso_cliente As String
    Private v_dpto_cliente As String
    Private v_barrio_cliente As String
    Private v_cp_cliente As String
    Private v_loc_cliente As String
    Private v_cel_cliente As String
    Private v_tel_cliente As String
    Private v_mail1_cliente As String
    ''' <summary>
    ''' Only getClienteDomicilio assigns this. nuevoClienteDomicilio does not clear it, and the
    ''' default-address lookups return the id rather than storing it here.
    ''' </summary>
    Private v_id_cliente_domicilio As String
    Private v_fk_id_cliente As String

    ''' <summary>
    ''' Hold the predeterminado and predeterminado_remitos flags as text such as "True" or "False".
    ''' An empty string means unset, and actualizarClienteDomicilio then leaves that column
    ''' unchanged.
    ''' </summary>
    Private v_predeterminado As String
    Private v_predeterminado_remitos As String
    Private v_fk_id_provincia As String

    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a SQL string literal, for example
    ''' O'Brien becomes O''Brien. A Nothing value is returned as is, and concatenating Nothing in
    ''' Visual Basic adds no characters, so the column receives ''.
    ''' </summary>
    Private Function escaparTexto(valor As String) As String
        If valor Is Nothing Then
            Return valor
        End If
        Return valor.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Sets every input field to an empty string so that the getters and Trim calls do not meet
    ''' Nothing. v_id_cliente_domicilio is not reset. After this call, guardarClienteDomicilio still
    ''' needs the two ids and both flags to be set, because CLng and CBool reject "".
    ''' </summary>
    Public Sub nuevoClienteDomicilio()
        v_des_cliente_domicilio = ""
        v_fk_id_provincia = ""
        v_predeterminado_remitos = ""
        v_predeterminado = ""
        v_calle_cliente = ""
        v_nro_casa_cliente = ""
        v_piso_cliente = ""
        v_dpto_cliente = ""
        v_barrio_cliente = ""
        v_mail1_cliente = ""
        v_cp_cliente = ""
        v_loc_cliente = ""
        v_cel_cliente = ""
        v_tel_cliente = ""
        v_fk_id_cliente = ""
    End Sub

    ''' <summary>
    ''' Inserts the field values as a new row and returns whatever conPostgreSQL.insercion reports.
    ''' It has two preconditions: v_fk_id_cliente and v_fk_id_provincia must convert with CLng, and
    ''' both flags must convert with CBool, or an InvalidCastException is raised before any database
    ''' work.
    ''' </summary>
    Public Function guardarClienteDomicilio() As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        query = "INSERT INTO clientes_domicilios "
        query &= "(fk_id_cliente, "
        query &= "des_cliente_domicilio, "
        query &= "calle_cliente, "
        query &= "nro_casa_cliente, "
        query &= "piso_cliente, "
        query &= "dpto_cliente, "
        query &= "barrio_cliente, "
        query &= "mail1_cliente, "
        query &= "cp_cliente, "
        query &= "loc_cliente, "
        query &= "cel_cliente, "
        query &= "fk_id_provincia, "
        query &= "predeterminado, "
        query &= "predeterminado_remitos, "
        query &= "tel_cliente) "
        ' CLng turns the stored text into a number that is written unquoted. For example, "42"
        ' gives VALUES (42, ...
        query &= "VALUES (" & CLng(v_fk_id_cliente) & ", "
        query &= "'" & escaparTexto(v_des_cliente_domicilio) & "', "
        query &= "'" & escaparTexto(v_calle_cliente) & "', "
        query &= "'" & escaparTexto(v_nro_casa_cliente) & "', "
        query &= "'" & escaparTexto(v_piso_cliente) & "', "
        query &= "'" & escaparTexto(v_dpto_cliente) & "', "
        query &= "'" & escaparTexto(v_barrio_cliente) & "', "
        query &= "'" & escaparTexto(v_mail1_cliente) & "', "
        query &= "'" & escaparTexto(v_cp_cliente) & "', "
        query &= "'" & escaparTexto(v_loc_cliente) & "', "
        query &= "'" & escaparTexto(v_cel_cliente) & "', "
        query &= CLng(v_fk_id_provincia) & ", "
        ' CBool accepts "True" or "False" in any case, and also numeric text such as "1" (True) or
        ' "0" (False). Concatenating the resulting Boolean writes True or False, which PostgreSQL
        ' reads as a boolean literal.
        query &= CBool(v_predeterminado) & ", "
        query &= CBool(v_predeterminado_remitos) & ", "
        query &= "'" & escaparTexto(v_tel_cliente) & "') "

        ' The connection is opened only after the whole statement is built, so a conversion error
        ' above never leaves an open connection behind.
        conPostgreSQL.openConection("")
        guardarClienteDomicilio = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
    End Function
    '
    ' Métodos para obtener el mensaje de error
    '
    Public Function getMensajedeError() As String
        getMensajedeError = MensajedeError
    End Function
    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    ''' <summary>
    ''' Stored without trimming or checking. It must convert with CLng when guardarClienteDomicilio
    ''' or actualizarClienteDomicilio builds its SQL.
    ''' </summary>
    Public Sub setfk_id_provincia(fk_id_provincia As String)
        v_fk_id_provincia = fk_id_provincia
    End Sub
    ''' <summary>
    ''' Text setters trim their argument, so surrounding spaces never reach the database. Calling
    ''' Trim on a Nothing argument throws a NullReferenceException, so callers must pass a string,
    ''' even an empty one.
    ''' </summary>
    Public Sub setdes_cliente_domicilio(des_cliente_domicilio As String)
        v_des_cliente_domicilio = des_cliente_domicilio.Trim
    End Sub
    Public Sub setcalle_cliente(calle_cliente As String)
        v_calle_cliente = calle_cliente.Trim
    End Sub
    Public Sub setnro_casa_cliente(nro_casa_cliente As String)
        v_nro_casa_cliente = nro_casa_cliente.Trim
    End Sub
    Public Sub setpiso_cliente(piso_cliente As String)
        v_piso_cliente = piso_cliente.Trim
    End Sub
    ''' <summary>
    ''' Stored as given. guardarClienteDomicilio needs a value that CBool accepts, while
    ''' actualizarClienteDomicilio skips the column when this is empty.
    ''' </summary>
    Public Sub setpredeterminado(predeterminado As String)
        v_predeterminado = predeterminado
    End Sub
    Public Sub setdpto_cliente(dpto_cliente As String)
        v_dpto_cliente = dpto_cliente.Trim
    End Sub
    Public Sub setmail1_cliente(mail1_cliente As String)
        v_mail1_cliente = mail1_cliente.Trim.ToLower
    End Sub
    Public Sub setbarrio_cliente(barrio_cliente As String)
        v_barrio_cliente = barrio_cliente.Trim()
    End Sub
    Public Sub setcp_cliente(cp_cliente As String)
        v_cp_cliente = cp_cliente.Trim()
    End Sub
    Public Sub setloc_cliente(loc_cliente As String)
        v_loc_cliente = loc_cliente.Trim()
    End Sub
    Public Sub setcel_cliente(cel_cliente As String)
        v_cel_cliente = cel_cliente.Trim()
    End Sub
    Public Sub settel_cliente(tel_cliente As String)
        v_tel_cliente = tel_cliente.Trim()
    End Sub
    ''' <summary>
    ''' Stored untrimmed. guardarClienteDomicilio converts it with CLng, so it must be numeric text.
    ''' </summary>
    Public Sub setfk_id_cliente(fk_id_cliente As String)
        v_fk_id_cliente = fk_id_cliente
    End Sub
    Public Sub setpredeterminado_remitos(predeterminado_remitos As String)
        v_predeterminado_remitos = predeterminado_remitos
    End Sub


    ''' <summary>
    ''' Rewrites the row given by idClienteDomicilio from the current fields and returns the result
    ''' of conPostgreSQL.actualizacion. The fk_id_cliente column is never changed by this statement.
    ''' des_cliente_domicilio and the two flags are written only under the conditions below; every
    ''' other column is always overwritten.
    ''' </summary>
    Public Function actualizarClienteDomicilio(idClienteDomicilio As Long, boolActualizarDetalle As Boolean) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        query = "UPDATE clientes_domicilios "
        ' calle_cliente comes first because it follows SET with no leading comma. Every later
        ' fragment, including the optional ones, ends in ", ", and tel_cliente closes the list
        ' without a comma so that WHERE follows cleanly.
        query &= "SET calle_cliente = '" & escaparTexto(v_calle_cliente) & "', "
        ' When boolActualizarDetalle is False, the stored description is kept even if
        ' v_des_cliente_domicilio holds a different value.
        If boolActualizarDetalle Then
            query &= "des_cliente_domicilio = '" & escaparTexto(v_des_cliente_domicilio) & "', "
        End If
        query &= "nro_casa_cliente = '" & escaparTexto(v_nro_casa_cliente) & "', "
        query &= "piso_cliente = '" & escaparTexto(v_piso_cliente) & "', "
        query &= "dpto_cliente = '" & escaparTexto(v_dpto_cliente) & "', "
        query &= "barrio_cliente = '" & escaparTexto(v_barrio_cliente) & "', "
        query &= "mail1_cliente = '" & escaparTexto(v_mail1_cliente) & "', "
        ' nuevoClienteDomicilio leaves these flags empty, so an update made after it keeps the
        ' stored flags. A value from a setter or a loader is written after CBool conversion.
        If Not v_predeterminado = "" Then
            query &= "predeterminado = " & CBool(v_predeterminado) & ", "
        End If
        If Not v_predeterminado_remitos = "" Then
            query &= "predeterminado_remitos = " & CBool(v_predeterminado_remitos) & ", "
        End If
        ' Always written, so v_fk_id_provincia must convert with CLng even when only other columns
        ' were meant to change.
        query &= "fk_id_provincia = " & CLng(v_fk_id_provincia) & ", "
        query &= "cp_cliente = '" & escaparTexto(v_cp_cliente) & "', "
        query &= "loc_cliente = '" & escaparTexto(v_loc_cliente) & "', "
        query &= "cel_cliente = '" & escaparTexto(v_cel_cliente) & "', "
        query &= "tel_cliente = '" & escaparTexto(v_tel_cliente) & "' "
        ' If no row has this id, the statement affects nothing. The value returned then depends on
        ' how actualizacion reports zero rows.
        query &= "WHERE (id_cliente_domicilio = " & idClienteDomicilio & ")"

        conPostgreSQL.openConection("")
        actualizarClienteDomicilio = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Trims and escapes the new value, then writes clave_cliente on the row whose
    ''' id_cliente_domicilio equals idCliente. The result of actualizacion is discarded, so the
    ''' caller gets no success flag.
    ''' </summary>
    Public Sub actualizarClave(idCliente As Long, strClave As String)
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE clientes_domicilios "
        query &= "SET clave_cliente = '" & escaparTexto(strClave.Trim) & "' "
        query &= "WHERE (id_cliente_domicilio = " & idCliente & ")"

        conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Sub
    ''' <summary>
    ''' Changes barrio_cliente only on this customer's addresses with predeterminado = True. A
    ''' customer with no such address gets no change, and if several addresses carry the flag, all
    ''' of them change.
    ''' </summary>
    Public Function actualizarBarrio(idCliente As Long, strBarrio As String) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE clientes_domicilios "
        query &= "SET barrio_cliente = '" & escaparTexto(strBarrio) & "' "
        query &= "WHERE fk_id_cliente = " & idCliente & " "
        query &= "AND predeterminado = True "

        actualizarBarrio = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Follows the same pattern as actualizarBarrio, but for loc_cliente, limited to the customer's
    ''' predeterminado addresses.
    ''' </summary>
    Public Function actualizarLocalidad(idCliente As Long, strLocalidad As String) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE clientes_domicilios "
        query &= "SET loc_cliente = '" & escaparTexto(strLocalidad) & "' "
        query &= "WHERE fk_id_cliente = " & idCliente & " "
        query &= "AND predeterminado = True "

        actualizarLocalidad = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Follows the same pattern as actualizarBarrio, but for cp_cliente, limited to the customer's
    ''' predeterminado addresses.
    ''' </summary>
    Public Function actualizarCP(idCliente As Long, strCP As String) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE clientes_domicilios "
        query &= "SET cp_cliente = '" & escaparTexto(strCP) & "' "
        query &= "WHERE fk_id_cliente = " & idCliente & " "
        query &= "AND predeterminado = True "

        actualizarCP = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' IDProvincia is already a Long, so it is concatenated unquoted with no CLng step. Only the
    ''' customer's predeterminado addresses are changed.
    ''' </summary>
    Public Function actualizarProvincia(idCliente As Long, IDProvincia As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE clientes_domicilios "
        query &= "SET fk_id_provincia = " & IDProvincia & " "
        query &= "WHERE fk_id_cliente = " & idCliente & " "
        query &= "AND predeterminado = True "

        actualizarProvincia = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Function

    Public Function getpredeterminado() As String
        getpredeterminado = v_predeterminado
    End Function
    Public Function getpredeterminado_remitos() As String
        getpredeterminado_remitos = v_predeterminado_remitos
    End Function
    ''' <summary>
    ''' Filled only by getClienteDomicilio. After nuevoClienteDomicilio it still holds the id from
    ''' any earlier load.
    ''' </summary>
    Public Function getid_cliente_domicilio() As String
        getid_cliente_domicilio = v_id_cliente_domicilio
    End Function
    ''' <summary>
    ''' The text getters trim again on read. A field that was never assigned is still Nothing, and
    ''' Trim on it throws, so call nuevoClienteDomicilio, a setter or a loader first.
    ''' </summary>
    Public Function getcalle_cliente() As String
        getcalle_cliente = v_calle_cliente.Trim
    End Function
    Public Function getdes_cliente_domicilio() As String
        getdes_cliente_domicilio = v_des_cliente_domicilio.Trim()
    End Function
    Public Function getnro_casa_cliente() As String
        getnro_casa_cliente = v_nro_casa_cliente.Trim
    End Function
    Public Function getpiso_cliente() As String
        getpiso_cliente = v_piso_cliente.Trim
    End Function
    Public Function getdpto_cliente() As String
        getdpto_cliente = v_dpto_cliente.Trim
    End Function
    Public Function getbarrio_cliente() As String
        getbarrio_cliente = v_barrio_cliente.Trim()
    End Function
    Public Function getmail1_cliente() As String
        getmail1_cliente = v_mail1_cliente.Trim()
    End Function
    Public Function getcp_cliente() As String
        getcp_cliente = v_cp_cliente.Trim()
    End Function
    Public Function getloc_cliente() As String
        getloc_cliente = v_loc_cliente.Trim()
    End Function
    Public Function getcel_cliente() As String
        getcel_cliente = v_cel_cliente.Trim()
    End Function
    Public Function gettel_cliente() As String
        gettel_cliente = v_tel_cliente.Trim()
    End Function
    ''' <summary>
    ''' Returned as stored, without trimming, like the other id and flag getters.
    ''' </summary>
    Public Function getfk_id_cliente() As String
        getfk_id_cliente = v_fk_id_cliente
    End Function
    Public Function getfk_id_provincia() As String
        getfk_id_provincia = v_fk_id_provincia
    End Function
    ''' <summary>
    ''' Loads the address with the given id into the fields, including v_id_cliente_domicilio. There
    ''' is no empty-result check, so the fields receive whatever getCampo returns when no row
    ''' matches.
    ''' </summary>
    Public Sub getClienteDomicilio(idClienteDomicilio As Long)
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT cd.id_cliente_domicilio, "
        query &= "cd.predeterminado, "
        query &= "cd.predeterminado_remitos, "
        query &= "cd.calle_cliente, "
        query &= "cd.des_cliente_domicilio, "
        query &= "cd.nro_casa_cliente, "
        query &= "cd.piso_cliente, "
        query &= "cd.dpto_cliente, "
        query &= "cd.barrio_cliente, "
        query &= "cd.mail1_cliente, "
        query &= "cd.cp_cliente, "
        query &= "cd.loc_cliente, "
        query &= "cd.cel_cliente, "
        query &= "cd.tel_cliente, "
        query &= "cd.fk_id_provincia, "
        query &= "cd.fk_id_cliente "
        ' The join with clientes means an address is found only if its fk_id_cliente points to an
        ' existing client row.
        query &= "FROM clientes_domicilios cd, "
        query &= "clientes AS c "
        query &= "WHERE cd.fk_id_cliente = c.id_cliente "
        query &= "AND cd.id_cliente_domicilio = " & idClienteDomicilio & " "

        conPostgreSQL.consultas(query)
        ' getCampo is called after closeConection, so the values come from what the conPostgreSQL
        ' object kept from consultas, not from an open reader.
        conPostgreSQL.closeConection()

        v_id_cliente_domicilio = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_cliente_domicilio"))
        v_calle_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("calle_cliente"))
        v_des_cliente_domicilio = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_cliente_domicilio"))
        v_nro_casa_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_casa_cliente"))
        v_piso_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("piso_cliente"))
        v_dpto_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("dpto_cliente"))
        v_barrio_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("barrio_cliente"))
        v_mail1_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("mail1_cliente"))
        v_cp_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cp_cliente"))
        v_predeterminado = util.obtenerValorNoNulo(conPostgreSQL.getCampo("predeterminado"))
        v_predeterminado_remitos = util.obtenerValorNoNulo(conPostgreSQL.getCampo("predeterminado_remitos"))
        v_loc_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("loc_Cliente"))
        v_cel_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cel_cliente"))
        v_tel_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("tel_cliente"))
        v_fk_id_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cliente"))
        v_fk_id_provincia = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_provincia"))
    End Sub
    ''' <summary>
    ''' Returns the id of the customer's address with predeterminado = True, or 0 when there is
    ''' none. When an address is found, its values are also copied into the fields.
    ''' </summary>
    Public Function getIDClienteDomicilioPredeterminado(IDCliente As Long) As Long
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT cd.id_cliente_domicilio, "
        query &= "cd.predeterminado, "
        query &= "cd.predeterminado_remitos, "
        query &= "cd.des_cliente_domicilio, "
        query &= "cd.calle_cliente, "
        query &= "cd.nro_casa_cliente, "
        query &= "cd.piso_cliente, "
        query &= "cd.dpto_cliente, "
        query &= "cd.barrio_cliente, "
        query &= "cd.mail1_cliente, "
        query &= "cd.cp_cliente, "
        query &= "cd.loc_cliente, "
        query &= "cd.cel_cliente, "
        query &= "cd.tel_cliente, "
        query &= "cd.fk_id_provincia, "
        query &= "cd.fk_id_cliente "
        query &= "FROM clientes_domicilios cd, "
        query &= "clientes AS c "
        query &= "WHERE cd.fk_id_cliente = c.id_cliente "
        query &= "AND cd.fk_id_cliente =  " & IDCliente & " "
        query &= "AND cd.predeterminado = True "

        conPostgreSQL.consultas(query)

        ' On an empty result, the fields keep their previous values and only the return value
        ' tells the caller that nothing was found.
        If conPostgreSQL.estaVacio() Then
            getIDClienteDomicilioPredeterminado = 0
        Else
            v_des_cliente_domicilio = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_cliente_domicilio"))
            v_calle_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("calle_cliente"))
            v_nro_casa_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_casa_cliente"))
            v_piso_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("piso_cliente"))
            v_dpto_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("dpto_cliente"))
            v_barrio_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("barrio_cliente"))
            v_mail1_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("mail1_cliente"))
            v_cp_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cp_cliente"))
            v_predeterminado = util.obtenerValorNoNulo(conPostgreSQL.getCampo("predeterminado"))
            v_predeterminado_remitos = util.obtenerValorNoNulo(conPostgreSQL.getCampo("predeterminado_remitos"))
            v_loc_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("loc_Cliente"))
            v_cel_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cel_cliente"))
            v_tel_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("tel_cliente"))
            v_fk_id_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cliente"))
            v_fk_id_provincia = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_provincia"))
            ' The fetched id is converted to the Long return type. v_id_cliente_domicilio itself
            ' is left unchanged.
            getIDClienteDomicilioPredeterminado = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_cliente_domicilio"))
        End If
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Works like getIDClienteDomicilioPredeterminado, but searches on predeterminado_remitos =
    ''' True and returns 0 when no address carries that flag.
    ''' </summary>
    Public Function getIDClienteDomicilioPredeterminadoRemitos(IDCliente As Long) As Long
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT cd.id_cliente_domicilio, "
        query &= "cd.predeterminado_remitos, "
        query &= "cd.predeterminado, "
        query &= "cd.des_cliente_domicilio, "
        query &= "cd.calle_cliente, "
        query &= "cd.nro_casa_cliente, "
        query &= "cd.piso_cliente, "
        query &= "cd.dpto_cliente, "
        query &= "cd.barrio_cliente, "
        query &= "cd.mail1_cliente, "
        query &= "cd.cp_cliente, "
        query &= "cd.loc_cliente, "
        query &= "cd.cel_cliente, "
        query &= "cd.tel_cliente, "
        query &= "cd.fk_id_provincia, "
        query &= "cd.fk_id_cliente "
        query &= "FROM clientes_domicilios cd, "
        query &= "clientes AS c "
        query &= "WHERE cd.fk_id_cliente = c.id_cliente "
        query &= "AND cd.fk_id_cliente =  " & IDCliente & " "
        query &= "AND cd.predeterminado_remitos = True "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            getIDClienteDomicilioPredeterminadoRemitos = 0
        Else
            v_des_cliente_domicilio = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_cliente_domicilio"))
            v_calle_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("calle_cliente"))
            v_nro_casa_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_casa_cliente"))
            v_piso_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("piso_cliente"))
            v_dpto_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("dpto_cliente"))
            v_barrio_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("barrio_cliente"))
            v_mail1_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("mail1_cliente"))
            v_cp_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cp_cliente"))
            v_predeterminado = util.obtenerValorNoNulo(conPostgreSQL.getCampo("predeterminado"))
            v_predeterminado_remitos = util.obtenerValorNoNulo(conPostgreSQL.getCampo("predeterminado_remitos"))
            v_loc_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("loc_Cliente"))
            v_cel_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cel_cliente"))
            v_tel_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("tel_cliente"))
            v_fk_id_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cliente"))
            v_fk_id_provincia = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_provincia"))
            getIDClienteDomicilioPredeterminadoRemitos = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_cliente_domicilio"))
        End If
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Reports whether the customer has an address with predeterminado = True other than
    ''' idClienteDomicilio. If one exists, its values overwrite the fields, so calling this after
    ''' the setters and before saving would save that other address's data.
    ''' </summary>
    Public Function existeClienteDomicilio_Predeterminado_Diferente(idClienteDomicilio As Long, IDCliente As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT cd.id_cliente_domicilio, "
        query &= "cd.predeterminado, "
        query &= "cd.des_cliente_domicilio, "
        query &= "cd.calle_cliente, "
        query &= "cd.nro_casa_cliente, "
        query &= "cd.piso_cliente, "
        query &= "cd.dpto_cliente, "
        query &= "cd.barrio_cliente, "
        query &= "cd.mail1_cliente, "
        query &= "cd.cp_cliente, "
        query &= "cd.loc_cliente, "
        query &= "cd.cel_cliente, "
        query &= "cd.tel_cliente, "
        query &= "cd.fk_id_provincia, "
        query &= "cd.fk_id_cliente "
        query &= "FROM clientes_domicilios cd, "
        query &= "clientes AS c "
        query &= "WHERE cd.fk_id_cliente = c.id_cliente "
        query &= "AND cd.fk_id_cliente =  " & IDCliente & " "
        query &= "AND cd.predeterminado = True  "
        ' Excluding the given id means the address being edited never counts as its own rival. For
        ' example, editing address 7, which is already the default, returns False when no other
        ' default exists.
        query &= "AND cd.id_cliente_domicilio <> " & idClienteDomicilio & " "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            existeClienteDomicilio_Predeterminado_Diferente = False
        Else
            v_des_cliente_domicilio = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_cliente_domicilio"))
            v_calle_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("calle_cliente"))
            v_nro_casa_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_casa_cliente"))
            v_piso_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("piso_cliente"))
            v_dpto_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("dpto_cliente"))
            v_barrio_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("barrio_cliente"))
            v_mail1_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("mail1_cliente"))
            v_cp_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cp_cliente"))
            ' v_id_cliente_domicilio and v_predeterminado_remitos are not assigned here and keep
            ' their earlier values.
            v_predeterminado = util.obtenerValorNoNulo(conPostgreSQL.getCampo("predeterminado"))
            v_loc_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("loc_Cliente"))
            v_cel_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cel_cliente"))
            v_tel_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("tel_cliente"))
            v_fk_id_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cliente"))
            v_fk_id_provincia = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_provincia"))
            existeClienteDomicilio_Predeterminado_Diferente = True
        End If
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Works like existeClienteDomicilio_Predeterminado_Diferente, but filters on
    ''' predeterminado_remitos. It still copies predeterminado into the fields and leaves
    ''' v_predeterminado_remitos as it was, because that column is not in the select list.
    ''' </summary>
    Public Function existeClienteDomicilio_PredeterminadoRemitos_Diferente(idClienteDomicilio As Long, IDCliente As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT cd.id_cliente_domicilio, "
        query &= "cd.predeterminado, "
        query &= "cd.des_cliente_domicilio, "
        query &= "cd.calle_cliente, "
        query &= "cd.nro_casa_cliente, "
        query &= "cd.piso_cliente, "
        query &= "cd.dpto_cliente, "
        query &= "cd.barrio_cliente, "
        query &= "cd.mail1_cliente, "
        query &= "cd.cp_cliente, "
        query &= "cd.loc_cliente, "
        query &= "cd.cel_cliente, "
        query &= "cd.tel_cliente, "
        query &= "cd.fk_id_provincia, "
        query &= "cd.fk_id_cliente "
        query &= "FROM clientes_domicilios cd, "
        query &= "clientes AS c "
        query &= "WHERE cd.fk_id_cliente = c.id_cliente "
        query &= "AND cd.fk_id_cliente =  " & IDCliente & " "
        query &= "AND cd.predeterminado_remitos = True  "
        query &= "AND cd.id_cliente_domicilio <> " & idClienteDomicilio & " "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            existeClienteDomicilio_PredeterminadoRemitos_Diferente = False
        Else
            v_des_cliente_domicilio = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_cliente_domicilio"))
            v_calle_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("calle_cliente"))
            v_nro_casa_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_casa_cliente"))
            v_piso_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("piso_cliente"))
            v_dpto_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("dpto_cliente"))
            v_barrio_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("barrio_cliente"))
            v_mail1_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("mail1_cliente"))
            v_cp_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cp_cliente"))
            v_predeterminado = util.obtenerValorNoNulo(conPostgreSQL.getCampo("predeterminado"))
            v_loc_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("loc_Cliente"))
            v_cel_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cel_cliente"))
            v_tel_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("tel_cliente"))
            v_fk_id_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cliente"))
            v_fk_id_provincia = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_provincia"))
            existeClienteDomicilio_PredeterminadoRemitos_Diferente = True
        End If
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Only tests whether the query returns rows. SELECT * is never read, and no field changes.
    ''' </summary>
    Public Function existeClienteDomicilio_Predeterminada(IDCliente As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM clientes_domicilios cd, "
        query &= "clientes AS c "
        query &= "WHERE cd.fk_id_cliente = c.id_cliente "
        query &= "AND cd.fk_id_cliente =  " & IDCliente & " "
        query &= "AND cd.predeterminado = True  "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            existeClienteDomicilio_Predeterminada = False
        Else
            existeClienteDomicilio_Predeterminada = True
        End If
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Same test as existeClienteDomicilio_Predeterminada, applied to predeterminado_remitos.
    ''' </summary>
    Public Function existeClienteDomicilio_PredeterminadaRemitos(IDCliente As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM clientes_domicilios cd, "
        query &= "clientes AS c "
        query &= "WHERE cd.fk_id_cliente = c.id_cliente "
        query &= "AND cd.fk_id_cliente =  " & IDCliente & " "
        query &= "AND cd.predeterminado_remitos = True  "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            existeClienteDomicilio_PredeterminadaRemitos = False
        Else
            existeClienteDomicilio_PredeterminadaRemitos = True
        End If
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Sets predeterminado to the given value on every address of the customer. For example,
    ''' calling it with "False" and then saving one address with predeterminado "True" leaves that
    ''' address as the only default. An empty strTrueFalse makes CBool throw before the connection
    ''' is used.
    ''' </summary>
    Public Function actualizarClienteDomicilioPredeterminadoFacturaEnTodos(IDCliente As Long, strTrueFalse As String) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE clientes_domicilios  "
        query &= "SET predeterminado = " & CBool(strTrueFalse) & " "
        query &= "WHERE fk_id_cliente =  " & IDCliente & " "

        actualizarClienteDomicilioPredeterminadoFacturaEnTodos = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Same as the previous method, but for predeterminado_remitos, which lets one address hold
    ''' that flag on its own.
    ''' </summary>
    Public Function actualizarClienteDomicilioPredeterminadoRemitoEnTodos(IDCliente As Long, strTrueFalse As String) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE clientes_domicilios  "
        query &= "SET predeterminado_remitos = " & CBool(strTrueFalse) & " "
        query &= "WHERE fk_id_cliente =  " & IDCliente & " "

        actualizarClienteDomicilioPredeterminadoRemitoEnTodos = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Returns True when at least one clientes_domicilios row has fk_id_cliente equal to the
    ''' argument. No join with clientes is made, and no field changes.
    ''' </summary>
    Public Function existeZona_en_Cliente(idClienteZona As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM clientes_domicilios "
        query &= "WHERE (fk_id_cliente = " & idClienteZona & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            existeZona_en_Cliente = False
        Else
            existeZona_en_Cliente = True
        End If
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Deletes the single address with this id and returns the result of conPostgreSQL.eliminacion.
    ''' </summary>
    Public Function eliminarClienteDomicilio(idClienteDomicilio As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query &= "FROM clientes_domicilios "
        query &= "WHERE (id_cliente_domicilio = " & idClienteDomicilio & ") "

        eliminarClienteDomicilio = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Deletes every address whose fk_id_cliente matches, returning the result of eliminacion. If
    ''' the customer has no addresses, no rows are removed.
    ''' </summary>
    Public Function eliminarClienteDomicilio_x_IDCliente(idCliente As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query &= "FROM clientes_domicilios "
        query &= "WHERE (fk_id_cliente = " & idCliente & ") "

        eliminarClienteDomicilio_x_IDCliente = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function

End Class
