' Manages one row of the cajas table. Setters fill the v_ fields, then guardarCaja or
' actualizarCaja writes them, and getCaja loads a row by id for the getters. Each database method
' replaces the shared conPostgreSQL object with a new connection, opens it, runs one statement and
' closes it. esCajaRepetida and esCajaRepetidaActualizar detect a duplicate name and set a
' message. getMensajedeError returns that message until limpiarMensajedeError clears it.
Imports ClasesConexionGestionIntegral

Public Class clsCaja
    Dim util As New clsUtilidades
    Private MensajedeError As String
    Private query As String

    ''' <summary>
    ''' All values are kept as strings, including the id and both flags. They are written inside
    ''' quotes, so the database converts them to the column types.
    ''' </summary>
    Dim v_id_caja As String
    Dim v_des_caja As String
    Dim v_es_publica As String
    Dim v_habilitada As String

    ''' <summary>
    ''' Clears every field, including the id, so values from an earlier getCaja do not carry into a
    ''' new caja.
    ''' </summary>
    Public Sub nuevaCaja()
        v_id_caja = ""
        v_des_caja = ""
        v_es_publica = ""
        v_habilitada = ""
    End Sub

    Public Sub guardarCaja()
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' id_caja is not listed, so the database assigns it; the new id is not read back here.
        query = "INSERT INTO cajas "
        query = query & "(des_caja, "
        query = query & "es_publica, "
        query = query & "habilitada) "
        ' Doubling single quotes keeps the text inside the literal. For example, Caja 'A' is
        ' written as 'Caja ''A'''.
        query = query & "VALUES ('" & Replace(v_des_caja, "'", "''") & "', "
        query = query & "'" & Replace(v_es_publica, "'", "''") & "', "
        query = query & "'" & Replace(v_habilitada, "'", "''") & "') "

        conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
    End Sub

    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setdes_caja(ByVal des_caja As String)
        v_des_caja = des_caja
    End Sub

    Public Sub setes_publica(ByVal es_publica As String)
        v_es_publica = es_publica
    End Sub

    Public Sub sethabilitada(ByVal habilitada As String)
        v_habilitada = habilitada
    End Sub

    Public Sub actualizarCaja(ByVal idCaja As Int64)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE cajas  "
        query = query & "SET des_caja = '" & Replace(v_des_caja, "'", "''") & "', "
        query = query & "es_publica = '" & Replace(v_es_publica, "'", "''") & "', "
        query = query & "habilitada = '" & Replace(v_habilitada, "'", "''") & "' "
        ' idCaja is Int64, so it is concatenated as a bare number without quotes.
        query = query & "WHERE (id_caja = " & idCaja & ")"

        conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Sub

    Public Function getid_caja() As String
        Return v_id_caja
    End Function

    Public Function getdes_caja() As String
        Return v_des_caja
    End Function

    Public Function getes_publica() As String
        Return v_es_publica
    End Function

    Public Function gethabilitada() As String
        Return v_habilitada
    End Function

    Public Sub getCaja(ByVal idCaja As Int64)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT c.id_caja, "
        query = query & "c.des_caja, "
        query = query & "c.habilitada, "
        query = query & "c.es_publica "
        query = query & "FROM cajas AS c "
        query = query & "WHERE c.id_caja = " & idCaja & " "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        ' Fields are read after the connection is closed and come from the row that the SELECT by
        ' id returned.
        v_id_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_caja"))
        v_des_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_caja"))
        v_es_publica = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_publica"))
        v_habilitada = util.obtenerValorNoNulo(conPostgreSQL.getCampo("habilitada"))
    End Sub

    Public Function esCajaRepetida(ByVal des_caja As String) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM cajas "
        query = query & "WHERE (des_caja = '" & Replace(des_caja, "'", "''") & "')"

        conPostgreSQL.consultas(query)

        ' Any row with the same description counts as a duplicate, including the caja itself, so
        ' this check fits new cajas only.
        If conPostgreSQL.estaVacio Then
            esCajaRepetida = False
        Else
            MensajedeError = "Ya hay una Caja cargada con ese nombre !!"
            esCajaRepetida = True
        End If

        conPostgreSQL.closeConection()
    End Function

    Public Function esCajaRepetidaActualizar(ByVal des_caja As String, ByVal id_caja As Int64) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM cajas "
        query = query & "WHERE (des_caja = '" & Replace(des_caja, "'", "''") & "')"
        ' Excluding the edited caja's own id lets an update keep its current name. A name already
        ' used by another caja is still rejected.
        query = query & "AND (id_caja <> " & id_caja & ") "
        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            esCajaRepetidaActualizar = False
        Else
            MensajedeError = "Ya hay una Caja cargada con ese nombre !!"
            esCajaRepetidaActualizar = True
        End If

        conPostgreSQL.closeConection()
    End Function


    ''' <summary>
    ''' Deletes by id only; nothing here checks for rows in other tables that may refer to the caja.
    ''' </summary>
    Public Sub eliminarCaja(ByVal idCaja As Int64)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM cajas "
        query = query & "WHERE (id_caja = " & idCaja & ")"

        conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Sub

End Class
