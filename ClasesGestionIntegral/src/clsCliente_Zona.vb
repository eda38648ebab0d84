' Keeps one row of the clientes_zonas table in memory and moves it to and from PostgreSQL. The
' description is set with setdes_cliente_zona or cleared with nuevaZona. It is stored with
' guardarZona, guardarZonaConID or actualizarZona, while getZona loads a row into the same two
' fields that the getters read. Each database method assigns a fresh clsConectarPostgreSQL to the
' shared conPostgreSQL variable, opens it, runs one statement and closes it, so no work here spans
' a transaction. The duplicate checks are separate calls, and no save method runs them on its own.
Imports ClasesConexionGestionIntegral

Public Class clsCliente_Zona
    Dim util As New clsUtilidades

    ''' <summary>
    ''' Only the two duplicate checks write this, and neither clears it when no duplicate is found,
    ''' so an old message stays until limpiarMensajedeError runs.
    ''' </summary>
    Dim MensajedeError As String
    Dim query As String

    ''' <summary>
    ''' Held as text because it comes through obtenerValorNoNulo; getZona fills it, and so does
    ''' esZonaRepetida when it finds a match.
    ''' </summary>
    Dim v_id_cliente_zona As String
    Dim v_des_cliente_zona As String

    ' Objeto: Agregar
    Sub nuevaZona()
        ' Only the description is cleared; an id left by an earlier getZona or esZonaRepetida
        ' stays in place.
        v_des_cliente_zona = ""
    End Sub


    ' Objeto: Guardar
    Function guardarZona() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "INSERT INTO clientes_zonas "
        query += "(des_cliente_zona) "
        ' Single quotes are doubled so the text stays inside the SQL literal, e.g. a'b is written
        ' as 'a''b'. The id column is not listed, so its value comes from the table's own
        ' definition.
        query += "VALUES ('" & Replace(v_des_cliente_zona, "'", "''") & "') "

        Dim insercionExitosa As Boolean
        ' The result is captured first so the connection is closed before it is returned.
        insercionExitosa = conPostgreSQL.insercion(query)

        conPostgreSQL.closeConection()

        Return insercionExitosa
    End Function
    Function guardarZonaConID(ByVal IDZ As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "INSERT INTO clientes_zonas "
        query += "(id_cliente_zona, "
        query += "des_cliente_zona) "
        ' IDZ is a Long, so it is written as a bare number with no quoting.
        query += "VALUES (" & IDZ & ", "
        query += "'" & Replace(v_des_cliente_zona, "'", "''") & "') "

        Dim insercionExitosa As Boolean
        insercionExitosa = conPostgreSQL.insercion(query)

        conPostgreSQL.closeConection()

        Return insercionExitosa
    End Function
    Function getMensajedeError() As String
        Return MensajedeError
    End Function
    Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Sub setdes_cliente_zona(ByVal des_cliente_zona As String)
        v_des_cliente_zona = des_cliente_zona
    End Sub


    ' Objeto: Actualizar

    Sub actualizarZona(ByVal idClienteZona As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE clientes_zonas "
        query += "SET des_cliente_zona = '" & Replace(v_des_cliente_zona, "'", "''") & "' "
        query += "WHERE (id_cliente_zona = " & idClienteZona & ")"

        ' The result of actualizacion is not kept, and the caller gets no success flag.
        conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Sub


    ' Objeto: Get

    Function getid_cliente_zona() As String
        Return v_id_cliente_zona
    End Function

    Function getdes_cliente_zona() As String
        Return v_des_cliente_zona
    End Function

    Sub getZona(ByVal idClienteZona As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT cz.id_cliente_zona, "
        query += "cz.des_cliente_zona "
        query += "FROM clientes_zonas AS cz "
        query += "WHERE cz.id_cliente_zona = " & idClienteZona & " "

        conPostgreSQL.consultas(query)
        ' The fields are read after closeConection, so the fetched values must still be held by
        ' the object once the connection is closed.
        conPostgreSQL.closeConection()
        ' A missing row or a NULL column comes back as a single space, not as an empty string.
        v_id_cliente_zona = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_cliente_zona"))
        v_des_cliente_zona = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_cliente_zona"))
    End Sub
    Function esZonaRepetida(ByVal des_cliente_zona As String) As Boolean
        Dim Repetido As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query += "FROM clientes_zonas "
        query += "WHERE (des_cliente_zona = '" & Replace(des_cliente_zona, "'", "''") & "')"
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            Repetido = False
        Else
            MensajedeError = "Ya hay una Zona con ese nombre !!"
            ' On a match, the id of the first returned row is kept, so getid_cliente_zona then
            ' names the existing zone.
            v_id_cliente_zona = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_cliente_zona"))
            Repetido = True
        End If
        conPostgreSQL.closeConection()
        Return Repetido
    End Function
    Function esZonaRepetidaActualizar(ByVal des_cliente_zona As String, ByVal id_cliente_zona As Long) As Boolean
        Dim Repetido As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query += "FROM clientes_zonas "
        query += "WHERE (des_cliente_zona = '" & Replace(des_cliente_zona, "'", "''") & "')"
        ' The zone being edited is left out, so it can keep its own name: renaming zone 5 to its
        ' current name matches only row 5, which is excluded, and the result is False.
        query += "AND (id_cliente_zona <> " & id_cliente_zona & ") "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            Repetido = False
        Else
            MensajedeError = "Ya hay una Zona con ese nombre !!"
            Repetido = True
        End If
        conPostgreSQL.closeConection()
        Return Repetido
    End Function

    ' Objeto: Eliminar
    Sub eliminarZona(ByVal idClienteZona As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query += "FROM clientes_zonas "
        query += "WHERE (id_cliente_zona = " & idClienteZona & ")"

        conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Sub


End Class
