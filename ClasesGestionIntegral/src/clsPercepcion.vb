' Manages one row of percepciones, holding its id, enabled flag and description as strings in
' private fields. Setters or getPercepcion fill the fields, and guardarPercepcion or
' actualizarPercepcion write them back. Each database method puts a new connection object in the
' shared conPostgreSQL, opens it, runs one statement and closes it. existePercepcion and
' existePercepcion_Actualizar check that a description is unique, for inserts and for edits
' respectively.
Imports System.Data.OleDb

Public Class clsPercepcion
    Private util As New clsUtilidades
    Dim MensajedeError As String
    Dim query As String
    '//////////////////////////////////////////////////////////////////////////////////////VARIABLES///////////////////////////////////////////////////////////////////////////////////////////////////////
    Private v_id_percepcion As String
    Private v_habilitado As String
    Private v_des_percepcion As String

    ''' <summary>
    ''' Resets all three fields. sethabilitado must be called again before saving, because CBool of
    ''' an empty string throws.
    ''' </summary>
    Sub nuevaPercepcion()

        v_id_percepcion = ""
        v_habilitado = ""
        v_des_percepcion = ""

    End Sub

    '//////////////////////////////////////////////////////////////////////////////////////GUARDAR//////////////////////////////////////////////////////////////////////////////////////////////////////
    Sub guardarPercepcion()

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' id_percepcion is left out of the column list, so the database assigns it.
        query = "INSERT INTO percepciones "
        query = query & "(" & _
            "habilitado, " & _
            "des_percepcion" & _
            ") "

        ' habilitado is written as True or False through CBool and CStr. It must therefore hold a
        ' convertible string such as "True" or "1". Single quotes in the description are doubled,
        ' so Tasa 'B' becomes 'Tasa ''B'''.
        query = query & "VALUES (" & _
                CStr(CBool(v_habilitado)) & ", " & _
                "'" & Replace(v_des_percepcion, "'", "''") & "'" & _
                ") "

        conPostgreSQL.insercion(query)

        conPostgreSQL.closeConection()

    End Sub

    '//////////////////////////////////////////////////////////////////////////////////////ACTUALIZAR////////////////////////////////////////////////////////////////////////////////////////////////////
    Sub actualizarPercepcion(ByVal idPercepcion As Long)

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE percepciones "
        ' Rewrites both columns of the row with this id from the current fields, with the same
        ' Boolean and quoting rules as guardarPercepcion.
        query = query & "SET habilitado = " & CStr(CBool(v_habilitado)) & ", " & _
            "des_percepcion = '" & Replace(v_des_percepcion, "'", "''") & "' " & _
            "WHERE (id_percepcion = " & idPercepcion & ")"

        conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Sub

    Function getMensajedeError() As String

        Return MensajedeError

    End Function

    Sub limpiarMensajedeError()

        MensajedeError = ""

    End Sub
    '//////////////////////////////////////////////////////////////////////////////////////SETTINGS/////////////////////////////////////////////////////////////////////////////////////////////////
    Sub setdes_percepcion(ByVal des_percepcion As String)

        v_des_percepcion = des_percepcion

    End Sub
    Sub sethabilitado(ByVal habilitado As String)

        v_habilitado = habilitado

    End Sub

    ''' <summary>
    ''' Loads one row by id into the fields, replacing earlier values. The columns are read through
    ''' getCampo after closeConection, from the result that consultas left.
    ''' </summary>
    Sub getPercepcion(ByVal idPercepcion As Long)

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query = query & _
        "p.id_percepcion, " & _
        "p.habilitado, " & _
        "p.des_percepcion " & _
        "FROM percepciones AS p "
        query = query & "WHERE p.id_percepcion = " & idPercepcion & " "

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        v_id_percepcion = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_percepcion"))
        v_habilitado = util.obtenerValorNoNulo(conPostgreSQL.getCampo("habilitado"))
        v_des_percepcion = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_percepcion"))

    End Sub


    '//////////////////////////////////////////////////////////////////////////////////////GETTINGS/////////////////////////////////////////////////////////////////////////////////////////////////
    Function getid_percepcion() As Long

        ' Implicit conversion of the string field to Long. After nuevaPercepcion the field is
        ' empty and the conversion throws, so call this only after getPercepcion.
        Return v_id_percepcion

    End Function
    Function gethabilitado() As String

        Return v_habilitado

    End Function
    Function getdes_percepcion() As String

        Return v_des_percepcion

    End Function
    '//////////////////////////////////////////////////////////////////////////////////////EXISTE?//////////////////////////////////////////////////////////////////////////////////////////////////////
    Function existePercepcion(ByVal des As String) As Boolean

        ' Returns True when any row has exactly this description, compared after the same quote
        ' doubling used on save. estaVacio is read before closing.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT p.id_percepcion "
        query = query & "FROM percepciones AS p "
        query = query & "WHERE (p.des_percepcion = '" & Replace(des, "'", "''") & "') "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then

            existePercepcion = False

        Else

            existePercepcion = True

        End If

        conPostgreSQL.closeConection()

    End Function


    '//////////////////////////////////////////////////////////////////////////////////////EXISTE? - ACTUALIZACION//////////////////////////////////////////////////////////////////////////////////////
    Function existePercepcion_Actualizar(ByVal des As String, ByVal idPerc As Long) As Boolean

        ' Does the same check while excluding the row idPerc. If row 3 holds "IIBB", calling this
        ' with "IIBB" and 3 returns False, so a row can be saved with its own description. It
        ' returns True only when another row also holds it.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT p.id_percepcion "
        query = query & "FROM percepciones AS p "
        query = query & "WHERE p.des_percepcion = '" & Replace(des, "'", "''") & "' "
        query = query & "AND p.id_percepcion <> " & CStr(idPerc) & " "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then

            existePercepcion_Actualizar = False

        Else

            existePercepcion_Actualizar = True

        End If

        conPostgreSQL.closeConection()

    End Function

    '/////////////////////////////////////////////////////////////////////////////////////B-A-J-A///////////////////////////////////////////////////////////////////////////////////////////////////////
    Function eliminarPercepcion(ByVal idPercepcion As Long) As Boolean
        ' Deletes the row with this id and returns the result of eliminacion, which is read before
        ' the connection closes.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM percepciones "
        query = query & "WHERE (id_percepcion = " & idPercepcion & ") "

        eliminarPercepcion = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()
    End Function

End Class
