' Maintains the tarjetas_credito list of card descriptions. clsTarjeta_Credito keeps one
' description and id as strings: the setter and getTarjetaCredito fill them, guardar and
' actualizar write the description back, and the checks report duplicates or missing ids through
' MensajedeError. Each method opens its own connection through conPostgreSQL, runs a single
' statement and closes it.
Imports ClasesConexionGestionIntegral

Public Class clsTarjeta_Credito


    Private util As New clsUtilidades
    Private MensajedeError As String
    Dim query As String
    Private v_des_tarjeta_credito As String
    Private v_id_tarjeta_credito As String

    ''' <summary>
    ''' Clears only the description; v_id_tarjeta_credito keeps the last loaded id.
    ''' </summary>
    Sub nuevaTarjetaCredito()

        v_des_tarjeta_credito = ""

    End Sub

    ''' <summary>
    ''' Single quotes in the description are doubled before it goes into the literal, so a name such
    ''' as Card's becomes 'Card''s' and stays one string value.
    ''' </summary>
    Function guardarTarjetaCredito() As Boolean

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "INSERT INTO tarjetas_credito "
        query &= "(des_tarjeta_credito) "
        query &= "VALUES ('" & Replace(v_des_tarjeta_credito, "'", "''") & "') "

        guardarTarjetaCredito = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()

    End Function

    Function getMensajedeError() As String
        Return MensajedeError
    End Function

    Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Sub setdes_tarjeta_credito(ByVal des_tarjeta_credito As String)
        Me.v_des_tarjeta_credito = des_tarjeta_credito
    End Sub

    ''' <summary>
    ''' Only the description is changed; the row is chosen by the argument, not by
    ''' v_id_tarjeta_credito.
    ''' </summary>
    Function actualizarTarjetaCredito(ByVal idTarjetaCredito As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "UPDATE tarjetas_credito "
        query &= "SET des_tarjeta_credito = '" & Replace(v_des_tarjeta_credito, "'", "''") & "' "
        query &= "WHERE (id_tarjeta_credito = " & idTarjetaCredito & ")"

        actualizarTarjetaCredito = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()

    End Function

    Function getid_tarjeta_credito() As String
        Return v_id_tarjeta_credito
    End Function

    Function getdes_tarjeta_credito() As String
        Return v_des_tarjeta_credito
    End Function

    ''' <summary>
    ''' Fills both fields from one row. getCampo is read after closeConection, as in the other
    ''' loaders, so the consultas call must stay first.
    ''' </summary>
    Sub getTarjetaCredito(ByVal idTarjetaCredito As Long)

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT id_tarjeta_credito, "
        query &= "des_tarjeta_credito "
        query &= "FROM tarjetas_credito "
        query &= "WHERE id_tarjeta_credito = " & idTarjetaCredito & " "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        v_id_tarjeta_credito = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_tarjeta_credito"))
        v_des_tarjeta_credito = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_tarjeta_credito"))

    End Sub

    ''' <summary>
    ''' True when any card already has exactly this description; a match sets MensajedeError, and no
    ''' match leaves it as it was.
    ''' </summary>
    Function esTarjetaCredito_Repetido(ByVal des_tarjeta_credito As String) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM tarjetas_credito "
        query &= "WHERE (des_tarjeta_credito = '" & Replace(des_tarjeta_credito, "'", "''") & "') "

        conPostgreSQL.consultas(query)
        '!Busca Dato repetido
        If (conPostgreSQL.estaVacio()) Then
            esTarjetaCredito_Repetido = False
        Else
            MensajedeError = "La Marca ya está cargada !!"
            esTarjetaCredito_Repetido = True
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Duplicate check for editing: the card's own id is excluded, so saving a card under its
    ''' unchanged name does not count as a duplicate.
    ''' </summary>
    Function esTarjetaCredito_RepetidoActualizar(ByVal des_tarjeta_credito As String, ByVal id_tarjeta_credito As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM tarjetas_credito "
        query &= "WHERE (des_tarjeta_credito = '" & Replace(des_tarjeta_credito, "'", "''") & "')"
        query &= "AND (id_tarjeta_credito <> " & id_tarjeta_credito & ") "

        conPostgreSQL.consultas(query)

        '!Busca Dato repetido
        If (conPostgreSQL.estaVacio()) Then
            esTarjetaCredito_RepetidoActualizar = False
        Else
            MensajedeError = "La Marca ya está cargada !!"
            esTarjetaCredito_RepetidoActualizar = True
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Opposite of the duplicate checks: MensajedeError is set when the id is not found, and True
    ''' means a row with that id exists.
    ''' </summary>
    Function existeTarjetaCredito(ByVal idTarjetaCredito As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM tarjetas_credito "
        query &= "WHERE (id_tarjeta_credito = " & idTarjetaCredito & ") "

        conPostgreSQL.consultas(query)

        '!Busca Dato repetido
        If (conPostgreSQL.estaVacio()) Then
            existeTarjetaCredito = False
            MensajedeError = "La Marca no está cargada !!"
        Else
            existeTarjetaCredito = True
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Deletes the card by id and returns what eliminacion reports.
    ''' </summary>
    Function eliminarTarjetaCredito(ByVal idTarjetaCredito As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "DELETE "
        query &= "FROM tarjetas_credito "
        query &= "WHERE (id_tarjeta_credito = " & idTarjetaCredito & ") "

        eliminarTarjetaCredito = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

    End Function

End Class
