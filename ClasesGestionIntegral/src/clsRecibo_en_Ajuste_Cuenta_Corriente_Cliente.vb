' Keeps one row of recibos_en_ajustes_cuenta_corriente_clientes, which ties a receipt to a client
' current-account adjustment with an amount, and runs the SQL for that table. Callers set the
' fields through the setters and then call guardarRecibo_en_Ajuste_Cuenta_Corriente_Cliente to
' insert them, or call getRecibo_en_Ajuste_Cuenta_Corriente_Cliente to load a row into the fields
' and read it back through the getters. The other methods delete rows by receipt, by client or by
' adjustment, or check whether rows exist. Every database method first replaces conPostgreSQL with
' a new clsConectarPostgreSQL, then opens it, runs the query and closes it.
Imports ClasesConexionGestionIntegral


Public Class clsRecibo_en_Ajuste_Cuenta_Corriente_Cliente

    Private util As New clsUtilidades
    ''' <summary>
    ''' Returned by getMensajedeError and reset to an empty string by limpiarMensajedeError.
    ''' </summary>
    Private MensajedeError As String

    ''' <summary>
    ''' Shared by every method and rebuilt from scratch on each call, so its value only holds for
    ''' the call in progress.
    ''' </summary>
    Private query As String

    'Creamos las variables de propiedades privadas
    Private v_id_recibo_en_ajuste_cuenta_corriente_cliente As String
    ''' <summary>
    ''' The foreign keys and the amount are kept as text. They are converted with CLng and CDbl only
    ''' when the insert is built, so they must hold numeric text before
    ''' guardarRecibo_en_Ajuste_Cuenta_Corriente_Cliente runs.
    ''' </summary>
    Private v_fk_id_recibo As String
    Private v_fk_id_ajuste_cuenta_corriente_cliente As String
    Private v_imp_recibo_en_ajuste_cuenta_corriente_cliente As String

    ''' <summary>
    ''' Clears all four fields to empty strings. Until the setters run again, the insert's CLng and
    ''' CDbl conversions and the Long getters throw InvalidCastException on the empty text.
    ''' </summary>
    Public Sub nuevoRecibo_en_Ajuste_Cuenta_Corriente_Cliente()
        v_id_recibo_en_ajuste_cuenta_corriente_cliente = ""
        v_fk_id_ajuste_cuenta_corriente_cliente = ""
        v_fk_id_recibo = ""
        v_imp_recibo_en_ajuste_cuenta_corriente_cliente = ""
    End Sub

    ''' <summary>
    ''' The id column is left out of the insert, and only the two foreign keys and the amount are
    ''' written. The Boolean result is whatever conPostgreSQL.insercion returns.
    ''' </summary>
    Public Function guardarRecibo_en_Ajuste_Cuenta_Corriente_Cliente() As Boolean

        conPostgreSQL = New clsConectarPostgreSQL

        query = "INSERT INTO recibos_en_ajustes_cuenta_corriente_clientes "
        query = query & "(fk_id_recibo, "
        query = query & "imp_recibo_en_ajuste_cuenta_corriente_cliente, "
        query = query & "fk_id_ajuste_cuenta_corriente_cliente) "
        query = query & "VALUES (" & CLng(v_fk_id_recibo) & ", "
        ' CDbl parses the text with the current culture, and the invariant ToString always writes
        ' a dot as the decimal separator, so the SQL literal stays valid. For example, "12,5"
        ' under a comma-decimal culture becomes 12.5 and is written as 12.5.
        query = query & CDbl(v_imp_recibo_en_ajuste_cuenta_corriente_cliente).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & CLng(v_fk_id_ajuste_cuenta_corriente_cliente) & ") "

        conPostgreSQL.openConection("")
        guardarRecibo_en_Ajuste_Cuenta_Corriente_Cliente = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()

    End Function

    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setfk_id_ajuste_cuenta_corriente_cliente(ByVal fk_id_ajuste_cuenta_corriente_cliente As String)
        v_fk_id_ajuste_cuenta_corriente_cliente = fk_id_ajuste_cuenta_corriente_cliente
    End Sub

    Public Sub setfk_id_recibo(ByVal fk_id_recibo As String)
        v_fk_id_recibo = fk_id_recibo
    End Sub

    Public Sub setimp_recibo_en_ajuste_cuenta_corriente_cliente(ByVal imp_recibo_en_ajuste_cuenta_corriente_cliente As String)
        v_imp_recibo_en_ajuste_cuenta_corriente_cliente = imp_recibo_en_ajuste_cuenta_corriente_cliente
    End Sub

    Public Function getimp_recibo_en_ajuste_cuenta_corriente_cliente() As String
        Return v_imp_recibo_en_ajuste_cuenta_corriente_cliente
    End Function

    ''' <summary>
    ''' Loads the row with the given id into the four fields. The id and the amount pass through
    ''' obtenerNumeroNoNulo, while the two foreign keys pass through obtenerValorNoNulo.
    ''' </summary>
    Public Sub getRecibo_en_Ajuste_Cuenta_Corriente_Cliente(ByVal id_recibo_en_ajuste_cuenta_corriente_cliente As Long)

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT raccc.id_recibo_en_ajuste_cuenta_corriente_cliente, "
        query = query & "raccc.fk_id_recibo, "
        query = query & "raccc.imp_recibo_en_ajuste_cuenta_corriente_cliente, "
        query = query & "raccc.fk_id_ajuste_cuenta_corriente_cliente "
        query = query & "FROM recibos_en_ajustes_cuenta_corriente_clientes AS raccc "
        query = query & "WHERE raccc.id_recibo_en_ajuste_cuenta_corriente_cliente = " & id_recibo_en_ajuste_cuenta_corriente_cliente & " "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        ' These fields are read from conPostgreSQL after closeConection has been called.
        v_id_recibo_en_ajuste_cuenta_corriente_cliente = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_recibo_en_ajuste_cuenta_corriente_cliente"))
        v_fk_id_ajuste_cuenta_corriente_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_ajuste_cuenta_corriente_cliente"))
        v_fk_id_recibo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_recibo"))
        v_imp_recibo_en_ajuste_cuenta_corriente_cliente = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_recibo_en_ajuste_cuenta_corriente_cliente"))

    End Sub

    ''' <summary>
    ''' The stored text is converted implicitly to Long on return, so an empty field raises a cast
    ''' error instead of returning zero.
    ''' </summary>
    Public Function getfk_id_ajuste_cuenta_corriente_cliente() As Long
        Return v_fk_id_ajuste_cuenta_corriente_cliente
    End Function

    Public Function getid_recibo_en_ajuste_cuenta_corriente_cliente() As Long
        Return v_id_recibo_en_ajuste_cuenta_corriente_cliente
    End Function

    Public Function getfk_id_recibo() As Long
        Return v_fk_id_recibo
    End Function

    ''' <summary>
    ''' Removes every link row for the receipt and returns the result of eliminacion.
    ''' </summary>
    Public Function eliminarRecibo_en_Ajuste_Cuenta_Corriente_Cliente_x_idRecibo(ByVal idRecibo As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM recibos_en_ajustes_cuenta_corriente_clientes "
        query = query & "WHERE (fk_id_recibo = " & idRecibo & ") "

        eliminarRecibo_en_Ajuste_Cuenta_Corriente_Cliente_x_idRecibo = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Finds the client's receipts through a subquery on Recibos.fk_id_cliente and deletes every
    ''' link row that points at any of them.
    ''' </summary>
    Public Function eliminarRecibo_en_Ajuste_Cuenta_Corriente_Cliente_x_idCliente(ByVal idCliente As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM recibos_en_ajustes_cuenta_corriente_clientes "
        query = query & "WHERE fk_id_recibo IN "
        query = query & "(SELECT r.id_recibo FROM Recibos AS r "
        query = query & "WHERE r.fk_id_cliente = " & idCliente & ") "

        eliminarRecibo_en_Ajuste_Cuenta_Corriente_Cliente_x_idCliente = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Removes every link row that points at the given adjustment.
    ''' </summary>
    Public Function eliminarRecibo_en_Ajuste_Cuenta_Corriente_Cliente_x_idACCC(ByVal idACCC As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM recibos_en_ajustes_cuenta_corriente_clientes "
        query = query & "WHERE (fk_id_ajuste_cuenta_corriente_cliente = " & idACCC & ") "

        eliminarRecibo_en_Ajuste_Cuenta_Corriente_Cliente_x_idACCC = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Only checks whether the result is empty, so a single matching row is enough to return True.
    ''' </summary>
    Public Function existeImputaciones_en_Recibo(ByVal idRecibo As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM recibos_en_ajustes_cuenta_corriente_clientes "
        query = query & "WHERE (fk_id_recibo = " & idRecibo & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existeImputaciones_en_Recibo = False
        Else
            existeImputaciones_en_Recibo = True
        End If
        conPostgreSQL.closeConection()

    End Function

    Public Function existeImputaciones_en_Ajuste(ByVal idAjuste As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM recibos_en_ajustes_cuenta_corriente_clientes "
        query = query & "WHERE (fk_id_ajuste_cuenta_corriente_cliente = " & idAjuste & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existeImputaciones_en_Ajuste = False
        Else
            ' Besides returning True, this overwrites v_fk_id_recibo with the fk_id_recibo read
            ' from the result, so getfk_id_recibo afterwards returns that receipt.
            v_fk_id_recibo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_recibo"))
            existeImputaciones_en_Ajuste = True
        End If
        conPostgreSQL.closeConection()

    End Function

End Class
