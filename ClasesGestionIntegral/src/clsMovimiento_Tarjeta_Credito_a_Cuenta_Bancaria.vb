' Stores one link between a credit-card movement and a bank account in string fields, and reads or
' writes it in movimientos_tarjeta_credito_a_cuentas_bancarias. A caller fills the two foreign
' keys with the setters and then calls guardar, which turns them into an INSERT. The lookups copy
' the current result row back into the same fields, either by the link's own id or by card
' movement. The remaining methods delete by card movement or check whether an account has any
' link. Every database method assigns a new clsConectarPostgreSQL to conPostgreSQL, opens it, runs
' its SQL and closes it.
Imports ClasesConexionGestionIntegral

Public Class clsMovimiento_Tarjeta_Credito_a_Cuenta_Bancaria

    Private util As New clsUtilidades
    Private MensajedeError As String
    ''' <summary>
    ''' Holds the SQL text built by string concatenation. Each database method overwrites it.
    ''' </summary>
    Private query As String


    ''' <summary>
    ''' All three ids are kept as text. They only become numbers when guardar applies CLng, so an
    ''' empty or non-numeric value throws InvalidCastException there.
    ''' </summary>
    Private v_id_movimiento_tarjeta_credito_a_cuenta_bancaria As String
    Private v_fk_id_cuenta_bancaria As String
    Private v_fk_id_movimiento_tarjeta_credito As String

    ''' <summary>
    ''' Resets every field to an empty string so values from an earlier lookup do not carry into the
    ''' next save. Both setters must be called again before guardar, or its CLng calls fail on "".
    ''' </summary>
    Public Sub nuevoMovimiento_Tarjeta_Credito_a_Cuenta_Bancaria()
        v_id_movimiento_tarjeta_credito_a_cuenta_bancaria = ""
        v_fk_id_movimiento_tarjeta_credito = ""
        v_fk_id_cuenta_bancaria = ""
    End Sub

    ''' <summary>
    ''' Inserts only the two foreign keys and leaves the link's own id column out of the statement.
    ''' For example, account "12" and movement "345" become VALUES (12, 345). The method returns
    ''' whatever insercion reports.
    ''' </summary>
    Public Function guardarMovimiento_Tarjeta_Credito_a_Cuenta_Bancaria() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "INSERT INTO movimientos_tarjeta_credito_a_cuentas_bancarias "
        query = query & "(fk_id_cuenta_bancaria, "
        query = query & "fk_id_movimiento_tarjeta_credito) "
        query = query & "VALUES (" & CLng(v_fk_id_cuenta_bancaria) & ", "
        query = query & CLng(v_fk_id_movimiento_tarjeta_credito) & ") "
        guardarMovimiento_Tarjeta_Credito_a_Cuenta_Bancaria = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
    End Function

    Public Function getMensajedeError() As String
        getMensajedeError = MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setfk_id_cuenta_bancaria(ByVal fk_id_cuenta_bancaria As String)
        v_fk_id_cuenta_bancaria = fk_id_cuenta_bancaria
    End Sub

    Public Sub setfk_id_movimiento_tarjeta_credito(ByVal fk_id_movimiento_tarjeta_credito As String)
        v_fk_id_movimiento_tarjeta_credito = fk_id_movimiento_tarjeta_credito
    End Sub

    ''' <summary>
    ''' Loads the row with the given link id. Unlike the _x_idMovTarjCred lookup, it makes no
    ''' estaVacio check, so the caller gets no signal when the id matches nothing.
    ''' </summary>
    Public Sub getMovimiento_Tarjeta_Credito_a_Cuenta_Bancaria(ByVal id_movimiento_tarjeta_credito_a_cuenta_bancaria As Long)

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT id_movimiento_tarjeta_credito_a_cuenta_bancaria, "
        query = query & "fk_id_cuenta_bancaria, "
        query = query & "fk_id_movimiento_tarjeta_credito "
        query = query & "FROM movimientos_tarjeta_credito_a_cuentas_bancarias "
        query = query & "WHERE id_movimiento_tarjeta_credito_a_cuenta_bancaria = " & id_movimiento_tarjeta_credito_a_cuenta_bancaria & " "
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        ' The fields are read after closeConection, from the result that consultas left on the
        ' connection object. The id goes through obtenerNumeroNoNulo, and the foreign keys go
        ' through obtenerValorNoNulo.
        v_id_movimiento_tarjeta_credito_a_cuenta_bancaria = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_movimiento_tarjeta_credito_a_cuenta_bancaria"))
        v_fk_id_cuenta_bancaria = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cuenta_bancaria"))
        v_fk_id_movimiento_tarjeta_credito = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_movimiento_tarjeta_credito"))
    End Sub

    ''' <summary>
    ''' Looks a link up by card movement. It returns False and leaves every field untouched when
    ''' none exists. On a match it copies both foreign keys from the current row but not the link
    ''' id, so getid_movimiento_tarjeta_credito_a_cuenta_bancaria keeps its earlier value.
    ''' </summary>
    Public Function getMovimiento_Tarjeta_Credito_a_Cuenta_Bancaria_x_idMovTarjCred(ByVal idMovTarjCred As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT id_movimiento_tarjeta_credito_a_cuenta_bancaria, "
        query = query & "fk_id_cuenta_bancaria, "
        query = query & "fk_id_movimiento_tarjeta_credito "
        query = query & "FROM movimientos_tarjeta_credito_a_cuentas_bancarias "
        query = query & "WHERE fk_id_movimiento_tarjeta_credito = " & idMovTarjCred & " "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getMovimiento_Tarjeta_Credito_a_Cuenta_Bancaria_x_idMovTarjCred = False
        Else
            getMovimiento_Tarjeta_Credito_a_Cuenta_Bancaria_x_idMovTarjCred = True

            v_fk_id_movimiento_tarjeta_credito = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_movimiento_tarjeta_credito"))
            v_fk_id_cuenta_bancaria = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cuenta_bancaria"))
        End If
        conPostgreSQL.closeConection()
    End Function

    Public Function getid_movimiento_tarjeta_credito_a_cuenta_bancaria() As String
        getid_movimiento_tarjeta_credito_a_cuenta_bancaria = v_id_movimiento_tarjeta_credito_a_cuenta_bancaria
    End Function

    Public Function getfk_id_cuenta_bancaria() As String
        getfk_id_cuenta_bancaria = v_fk_id_cuenta_bancaria
    End Function

    Public Function getfk_id_movimiento_tarjeta_credito() As String
        getfk_id_movimiento_tarjeta_credito = v_fk_id_movimiento_tarjeta_credito
    End Function

    ''' <summary>
    ''' Deletes every link of the given card movement, whichever account it points to, and returns
    ''' the result of eliminacion.
    ''' </summary>
    Public Function eliminarMovTarjCred_a_Cuenta_Bancaria(ByVal idMovTarjCred As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        query = query & "FROM movimientos_tarjeta_credito_a_cuentas_bancarias "
        query = query & "WHERE (fk_id_movimiento_tarjeta_credito = " & idMovTarjCred & ") "
        eliminarMovTarjCred_a_Cuenta_Bancaria = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Only emptiness matters here, so the query selects just the id column. No field of the object
    ''' is changed.
    ''' </summary>
    Public Function existeMovTarjCred_en_Cuenta_Bancaria(ByVal idCuentaBancaria As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT id_movimiento_tarjeta_credito_a_cuenta_bancaria "
        query = query & "FROM movimientos_tarjeta_credito_a_cuentas_bancarias "
        query = query & "WHERE (fk_id_cuenta_bancaria = " & idCuentaBancaria & ") "
        conPostgreSQL.consultas(query)
        If (conPostgreSQL.estaVacio()) Then
            existeMovTarjCred_en_Cuenta_Bancaria = False
        Else
            existeMovTarjCred_en_Cuenta_Bancaria = True

        End If
        conPostgreSQL.closeConection()
    End Function

End Class
