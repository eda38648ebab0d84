''' <summary>
''' Links a cheque to a bank account through the Cheques_a_Cuentas_Bancarias table. The two foreign
''' keys are held as text: the setters fill them, guardarCheque_a_Cuenta_Bancaria writes them as
''' numbers, the load methods fill them back from a row, and the getters convert them to Long.
''' Lookups, deletes and the existence check use the cheque id or the account id, while
''' getCheque_a_Cuenta_Bancaria uses the link's own id. Each database method opens a new connection
''' in conPostgreSQL and closes it before returning.
''' </summary>
Public Class clsCheque_a_Cuenta_Bancaria
    Private util As New clsUtilidades
    Private MensajedeError As String
    Private query As String
    Private v_id_cheque_a_cuenta_bancaria As String
    Private v_fk_id_cheque As String
    Private v_fk_id_cuenta_bancaria As String
    '///////////////////////////////////////
    '//Metodos
    '//////////////////////////////////////
    Public Sub nuevoCheque_a_Cuenta_Bancaria()
        v_id_cheque_a_cuenta_bancaria = ""
        v_fk_id_cuenta_bancaria = ""
        v_fk_id_cheque = ""
    End Sub
    ''' <summary>
    ''' Both ids go through CLng, so both setters must have been called with numeric text first. The
    ''' link id comes from the database, and the result of insercion is returned.
    ''' </summary>
    Public Function guardarCheque_a_Cuenta_Bancaria() As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "INSERT INTO Cheques_a_Cuentas_Bancarias "
        query = query & "(fk_id_cuenta_bancaria, "
        query = query & "fk_id_cheque) "
        query = query & "VALUES (" & CLng(v_fk_id_cuenta_bancaria) & ", "
        query = query & CLng(v_fk_id_cheque) & ") "
        guardarCheque_a_Cuenta_Bancaria = conPostgreSQL.insercion(query)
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
    Public Sub setfk_id_cheque(ByVal fk_id_cheque As String)
        v_fk_id_cheque = fk_id_cheque
    End Sub
    ''' <summary>
    ''' Loads by link id without checking for an empty result. The link id is read through
    ''' obtenerNumeroNoNulo and the foreign keys through obtenerValorNoNulo.
    ''' </summary>
    Public Sub getCheque_a_Cuenta_Bancaria(ByVal id_cheque_a_cuenta_bancaria As Long)
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT ccb.id_cheque_a_cuenta_bancaria, "
        query = query & "ccb.fk_id_cuenta_bancaria, "
        query = query & "ccb.fk_id_cheque "
        query = query & "FROM Cheques_a_Cuentas_Bancarias AS ccb "
        query = query & "WHERE ccb.id_cheque_a_cuenta_bancaria = " & id_cheque_a_cuenta_bancaria & " "
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        v_id_cheque_a_cuenta_bancaria = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_cheque_a_cuenta_bancaria"))
        v_fk_id_cuenta_bancaria = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cuenta_bancaria"))
        v_fk_id_cheque = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cheque"))
    End Sub
    ''' <summary>
    ''' Returns True and fills both foreign keys when the cheque has a link.
    ''' v_id_cheque_a_cuenta_bancaria is not set here, so getid_cheque_a_cuenta_bancaria still
    ''' reflects an earlier load or reset.
    ''' </summary>
    Public Function getCheque_a_Cuenta_Bancaria_x_idCheque(ByVal idCheque As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT ccb.id_cheque_a_cuenta_bancaria, "
        query = query & "ccb.fk_id_cuenta_bancaria, "
        query = query & "ccb.fk_id_cheque "
        query = query & "FROM Cheques_a_Cuentas_Bancarias AS ccb "
        query = query & "WHERE ccb.fk_id_cheque = " & idCheque & " "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio() Then
            getCheque_a_Cuenta_Bancaria_x_idCheque = False
        Else
            getCheque_a_Cuenta_Bancaria_x_idCheque = True
            v_fk_id_cheque = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cheque"))
            v_fk_id_cuenta_bancaria = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cuenta_bancaria"))
        End If
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' CLng turns stored text such as "42" into 42 but throws InvalidCastException on an empty
    ''' string, as left by nuevoCheque_a_Cuenta_Bancaria.
    ''' </summary>
    Public Function getid_cheque_a_cuenta_bancaria() As Long
        getid_cheque_a_cuenta_bancaria = CLng(v_id_cheque_a_cuenta_bancaria)
    End Function
    Public Function getfk_id_cuenta_bancaria() As Long
        getfk_id_cuenta_bancaria = CLng(v_fk_id_cuenta_bancaria)
    End Function
    Public Function getfk_id_cheque() As Long
        getfk_id_cheque = CLng(v_fk_id_cheque)
    End Function
    ''' <summary>
    ''' Takes a cheque id, not a link id, and removes every link row for that cheque.
    ''' </summary>
    Public Function eliminarCheque_a_Cuenta_Bancaria(ByVal idCheque As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        query = query & "FROM Cheques_a_Cuentas_Bancarias "
        query = query & "WHERE (fk_id_cheque = " & idCheque & ") "
        eliminarCheque_a_Cuenta_Bancaria = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns True when the account has at least one linked cheque. No fields are loaded.
    ''' </summary>
    Public Function existeCheque_en_Cuenta_Bancaria(ByVal idCuentaBancaria As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT ccb.id_cheque_a_cuenta_bancaria "
        query = query & "FROM Cheques_a_Cuentas_Bancarias AS ccb "
        query = query & "WHERE (ccb.fk_id_cuenta_bancaria = " & idCuentaBancaria & ") "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            existeCheque_en_Cuenta_Bancaria = False
        Else
            existeCheque_en_Cuenta_Bancaria = True
        End If
        conPostgreSQL.closeConection()
    End Function
End Class
