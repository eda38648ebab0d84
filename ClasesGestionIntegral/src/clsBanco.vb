''' <summary>
''' Manages bank records in the Bancos table: a description is validated and stored, and rows are
''' inserted, renamed, looked up and deleted through the shared conPostgreSQL variable. Each call
''' opens and closes its own connection. Validation reports problems through MensajedeError rather
''' than exceptions: setdes_banco rejects an empty description, the esBancoRepetido checks flag
''' duplicate names, and the existeCheque and existeCuenta checks flag banks still referenced
''' elsewhere. Callers read getMensajedeError after a failed check and clear it with
''' limpiarMensajedeError between attempts, because setdes_banco won't overwrite a pending message.
''' </summary>
Public Class clsBanco

    Private util As clsUtilidades
    Private MensajedeError As String
    Private query As String

    ''' <summary>
    ''' Holds the id as a string. getid_banco converts it with CLng, so it must first be filled by
    ''' getBanco or existeBancoPDA, since an empty string makes CLng throw.
    ''' </summary>
    Private v_id_banco As String
    Private v_des_banco As String

    Public Sub New()
        util = New clsUtilidades()
    End Sub
    Public Sub nuevoBanco()
        v_id_banco = ""
        v_des_banco = ""
    End Sub

    ''' <summary>
    ''' Inserts only the description and leaves the id to the database, without reading it back into
    ''' v_id_banco. No duplicate check runs here, so esBancoRepetido is a separate step for the
    ''' caller.
    ''' </summary>
    Public Sub guardarBanco()
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "INSERT INTO Bancos "
        query &= "(des_banco) "
        ' Single quotes are doubled for the SQL literal, so a'b is written as 'a''b'.
        query &= "VALUES ('" & Replace(v_des_banco, "'", "''") & "') "
        conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()


    End Sub
    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function
    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub
    ''' <summary>
    ''' Returns True after storing a non-empty description. An empty one leaves v_des_banco
    ''' unchanged and falls through to the default False. The message is set only when none is
    ''' pending, so the first error of a validation round is the one reported.
    ''' </summary>
    Public Function setdes_banco(ByVal des_banco As String) As Boolean
        If des_banco = "" Then
            If MensajedeError = "" Then
                MensajedeError = "Debe ingresar una Descripción !!"
            End If
        Else
            v_des_banco = des_banco
            Return True
        End If
    End Function
    ''' <summary>
    ''' Writes the current v_des_banco over the row with the given id. The id argument picks the
    ''' row, not v_id_banco.
    ''' </summary>
    Public Sub actualizarBanco(ByVal id_banco As Long)

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "UPDATE Bancos "
        query &= "SET des_banco = '" & Replace(v_des_banco, "'", "''") & "' "
        query &= "WHERE (id_banco = " & id_banco & ")"
        conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()

    End Sub
    Public Sub getBanco(ByVal id_banco As Long)
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        conPostgreSQL.openConection("")


        query = "SELECT b.id_banco, "
        query &= "b.des_banco "
        query &= "FROM Bancos AS b "
        query &= "WHERE b.id_banco = " & id_banco & " "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        ' obtenerNumeroNoNulo is used for the id and obtenerValorNoNulo for the text. Both read
        ' the result kept by conPostgreSQL after it is closed.
        v_id_banco = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_banco"))
        v_des_banco = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_banco"))

    End Sub
    Public Function getid_banco() As Long
        Return CLng(v_id_banco)
    End Function
    Public Function getdes_banco() As String
        Return v_des_banco
    End Function

    Public Function esBancoRepetido(ByVal des_banco As String) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM Bancos "
        query &= "WHERE (des_banco = '" & Replace(des_banco, "'", "''") & "')"

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            esBancoRepetido = False
        Else
            MensajedeError = "La Banco ya está cargado !!"
            esBancoRepetido = True
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Runs the same duplicate test as esBancoRepetido but excludes the row being edited. For
    ''' example, saving bank 5 under its own unchanged name is not a repeat, while taking the name
    ''' of bank 8 is.
    ''' </summary>
    Public Function esBancoRepetidoActualizar(ByVal des_banco As String, ByVal id_banco As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM Bancos "
        query &= "WHERE (des_banco = '" & Replace(des_banco, "'", "''") & "') "
        query &= "AND (id_banco <> " & id_banco & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            esBancoRepetidoActualizar = False
        Else
            MensajedeError = "La Banco ya está cargado !!"
            esBancoRepetidoActualizar = True
        End If
        conPostgreSQL.closeConection()

    End Function

    Public Sub eliminarBanco(ByVal id_banco As Long)

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "DELETE "
        query &= "FROM Bancos "
        query &= "WHERE (id_banco = " & id_banco & ") "

        conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Sub

    ''' <summary>
    ''' Serves as a guard before eliminarBanco, which runs no such check itself. True means cheques
    ''' still point at this bank, and the reason is placed in MensajedeError;
    ''' existeCuenta_Bancaria_en_Banco does the same for Cuentas_Bancarias.
    ''' </summary>
    Public Function existeCheque_en_Banco(ByVal fk_id_banco As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM Cheques "
        query &= "WHERE (fk_id_banco = " & fk_id_banco & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            existeCheque_en_Banco = False
        Else
            MensajedeError = "Existen cheques asociados a este banco !!"
            existeCheque_en_Banco = True
        End If
        conPostgreSQL.closeConection()

    End Function

    Public Function existeCuenta_Bancaria_en_Banco(ByVal fk_id_banco As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM Cuentas_Bancarias "
        query &= "WHERE (fk_id_banco = " & fk_id_banco & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            existeCuenta_Bancaria_en_Banco = False
        Else
            MensajedeError = "Existen cuentas bancarias asociadas a este banco !!"
            existeCuenta_Bancaria_en_Banco = True
        End If
        conPostgreSQL.closeConection()

    End Function
    ''' <summary>
    ''' Confirms that an id exists and loads only its description. v_id_banco is not set here, so
    ''' getid_banco still depends on an earlier load.
    ''' </summary>
    Public Function existeBanco(ByVal id_banco As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT id_banco, "
        query &= "des_banco "
        query &= "FROM Bancos "
        query &= "WHERE (id_banco = " & id_banco & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            MensajedeError = "La banco seleccionado no existe !!"
            existeBanco = False
        Else
            existeBanco = True
            v_des_banco = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_banco"))
        End If
        conPostgreSQL.closeConection()

    End Function
    ''' <summary>
    ''' Looks up a bank by a code compared with the first three characters of des_banco. For
    ''' example, code ABC matches a description starting with ABC, while a code longer than three
    ''' characters can never match.
    ''' </summary>
    Public Function existeBancoPDA(ByVal strCodBanco As String) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT id_banco, "
        query &= "des_banco "
        query &= "FROM Bancos "
        query &= "WHERE (substring(des_banco,1,3) = '" & Replace(strCodBanco, "'", "''") & "') "

        conPostgreSQL.consultas(query)

        ' When several banks share the prefix, the query has no ORDER BY, so the SQL doesn't fix
        ' which row's id and description are loaded.
        If conPostgreSQL.estaVacio() Then
            MensajedeError = "La banco seleccionado no existe !!"
            existeBancoPDA = False
        Else
            existeBancoPDA = True
            v_id_banco = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_banco"))
            v_des_banco = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_banco"))
        End If
        conPostgreSQL.closeConection()

    End Function

End Class
