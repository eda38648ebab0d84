''' <summary>
''' Keeps one record of third-party data tied to a cheque (business name, address, locality, postal
''' code, CUIT and the cheque id) in memory, and moves it to and from the Cheques_De_Terceros table.
''' Callers fill the fields through the set methods, optionally after nuevoCheque_De_Tercero clears
''' them, then call guardarCheque_De_Tercero or actualizarCheque_De_Tercero. The load methods work
''' the other way, copying a row into the same fields for the get methods to return. Each database
''' method builds its SQL as text in the query field, assigns a new connection object to
''' conPostgreSQL, opens it, and closes it before returning. setdes_cheque_de_tercero,
''' getMensajedeError and limpiarMensajedeError form a small validation channel for callers.
''' </summary>
Public Class clsCheque_De_Tercero
    ''' <summary>
    ''' Every load method passes getCampo values through obtenerValorNoNulo before storing them as
    ''' text.
    ''' </summary>
    Private util As New clsUtilidades
    ''' <summary>
    ''' Holds only the first validation message since the last limpiarMensajedeError, because
    ''' setdes_cheque_de_tercero writes it only while it is empty.
    ''' </summary>
    Private MensajedeError As String
    ''' <summary>
    ''' Reused by every database method; after a call it holds the last SQL statement built.
    ''' </summary>
    Private query As String
    Private v_id_cheque_de_tercero As String
    Private v_des_cheque_de_tercero As String
    Private v_dir_cheque_de_tercero As String
    Private v_loc_cheque_de_tercero As String
    Private v_cp_cheque_de_tercero As String
    Private v_cuit_cheque_de_tercero As String
    ''' <summary>
    ''' Cheque id kept as text; guardarCheque_De_Tercero converts it with CLng, so it must hold
    ''' numeric text by the time a save runs.
    ''' </summary>
    Private v_fk_id_cheque As String

    ''' <summary>
    ''' These three are filled only by getCheque_De_Tercero from the joined Cheques and Bancos rows;
    ''' nuevoCheque_De_Tercero and the other loads leave them as they were.
    ''' </summary>
    Private v_nro_cheque As String
    Private v_des_banco As String
    Private v_fec_ven_cheque As String

    '///////////////////////////////////////
    '//Metodos
    '//////////////////////////////////////
    Public Sub nuevoCheque_De_Tercero()
        ' Clears only the fields that are saved to the table; the cheque number, bank, due date
        ' and MensajedeError are not reset.
        v_id_cheque_de_tercero = ""
        v_des_cheque_de_tercero = ""
        v_dir_cheque_de_tercero = ""
        v_loc_cheque_de_tercero = ""
        v_cp_cheque_de_tercero = ""
        v_cuit_cheque_de_tercero = ""
        v_fk_id_cheque = ""
    End Sub

    ''' <summary>
    ''' Inserts the current fields as a new row and returns the result of insercion;
    ''' id_cheque_de_tercero is not in the column list, so the database supplies it. In each text
    ''' value a single quote is doubled, so a value containing ' is written as '' inside its SQL
    ''' literal.
    ''' </summary>
    Public Function guardarCheque_De_Tercero() As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' The Finally closes the connection even when CLng or the insert throws.
        Try
        query = "INSERT INTO Cheques_De_Terceros "
        query = query & "(des_cheque_de_tercero, "
        query = query & "dir_cheque_de_tercero, "
        query = query & "loc_cheque_de_tercero, "
        query = query & "cp_cheque_de_tercero, "
        query = query & "cuit_cheque_de_tercero, "
        query = query & "fk_id_cheque) "
        query = query & "VALUES ('" & Replace(v_des_cheque_de_tercero, "'", "''") & "', "
        query = query & "'" & Replace(v_dir_cheque_de_tercero, "'", "''") & "', "
        query = query & "'" & Replace(v_loc_cheque_de_tercero, "'", "''") & "', "
        query = query & "'" & Replace(v_cp_cheque_de_tercero, "'", "''") & "', "
        query = query & "'" & Replace(v_cuit_cheque_de_tercero, "'", "''") & "', "
        ' CLng throws on an empty or non-numeric value, for example after nuevoCheque_De_Tercero
        ' with no call to setfk_id_cheque. The value is written unquoted, as a number.
        query = query & CLng(v_fk_id_cheque) & ") "
        guardarCheque_De_Tercero = conPostgreSQL.insercion(query)
        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function

    Public Function getMensajedeError() As String
        getMensajedeError = MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    ''' <summary>
    ''' Stores the value and returns True only when it is non-empty. An empty value returns False,
    ''' keeps the previously stored name, and sets the message only if none is pending.
    ''' </summary>
    Public Function setdes_cheque_de_tercero(ByVal des_cheque_de_tercero As String) As Boolean
        If (des_cheque_de_tercero = "") Then
            If (MensajedeError = "") Then
                MensajedeError = "Debe ingresar una Razón Social !!"
            End If
        Else
            v_des_cheque_de_tercero = des_cheque_de_tercero
            setdes_cheque_de_tercero = True
        End If
    End Function

    ''' <summary>
    ''' This setter and the other address setters accept any text, including empty, without
    ''' validation.
    ''' </summary>
    Public Sub setdir_cheque_de_tercero(ByVal dir_cheque_de_tercero As String)
        v_dir_cheque_de_tercero = dir_cheque_de_tercero
    End Sub

    Public Sub setloc_cheque_de_tercero(ByVal loc_cheque_de_tercero As String)
        v_loc_cheque_de_tercero = loc_cheque_de_tercero
    End Sub

    Public Sub setcp_cheque_de_tercero(ByVal cp_cheque_de_tercero As String)
        v_cp_cheque_de_tercero = cp_cheque_de_tercero
    End Sub
    Public Sub setfk_id_cheque(ByVal fk_id_cheque As String)
        v_fk_id_cheque = fk_id_cheque
    End Sub


    Public Sub setcuit_cheque_de_tercero(ByVal cuit_cheque_de_tercero As String)
        v_cuit_cheque_de_tercero = cuit_cheque_de_tercero
    End Sub


    ''' <summary>
    ''' Overwrites the five descriptive columns of the row with the given id. fk_id_cheque is not
    ''' part of the update, and the result of actualizacion is not passed back to the caller.
    ''' </summary>
    Public Sub actualizarCheque_De_Tercero(ByVal id_cheque_de_tercero As Long)
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "UPDATE Cheques_De_Terceros "
        query = query & "SET des_cheque_de_tercero = '" & Replace(v_des_cheque_de_tercero, "'", "''") & "', "
        query = query & "dir_cheque_de_tercero = '" & Replace(v_dir_cheque_de_tercero, "'", "''") & "', "
        query = query & "loc_cheque_de_tercero = '" & Replace(v_loc_cheque_de_tercero, "'", "''") & "', "
        query = query & "cp_cheque_de_tercero = '" & Replace(v_cp_cheque_de_tercero, "'", "''") & "', "
        query = query & "cuit_cheque_de_tercero = '" & Replace(v_cuit_cheque_de_tercero, "'", "''") & "' "
        query = query & "WHERE (id_cheque_de_tercero = " & id_cheque_de_tercero & ")"
        Call conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Sub

    Public Function getid_cheque_de_tercero() As String
        getid_cheque_de_tercero = v_id_cheque_de_tercero
    End Function

    Public Function getdes_cheque_de_tercero() As String
        getdes_cheque_de_tercero = v_des_cheque_de_tercero
    End Function

    Public Function getdir_cheque_de_tercero() As String
        getdir_cheque_de_tercero = v_dir_cheque_de_tercero
    End Function

    Public Function getcp_cheque_de_tercero() As String
        getcp_cheque_de_tercero = v_cp_cheque_de_tercero
    End Function

    Public Function getloc_cheque_de_tercero() As String
        getloc_cheque_de_tercero = v_loc_cheque_de_tercero
    End Function

    Public Function getcuit_cheque_de_tercero() As String
        getcuit_cheque_de_tercero = v_cuit_cheque_de_tercero
    End Function
    Public Function getfk_id_cheque() As String
        getfk_id_cheque = v_fk_id_cheque
    End Function
    Public Function getdes_banco() As String
        getdes_banco = v_des_banco
    End Function
    Public Function getfec_ven_cheque() As String
        getfec_ven_cheque = v_fec_ven_cheque
    End Function
    Public Function getnro_cheque() As String
        getnro_cheque = v_nro_cheque
    End Function

    ''' <summary>
    ''' Looks up by cheque id rather than by this table's own id. On a match it copies the six
    ''' selected columns into the fields and returns True. fk_id_cheque and the cheque and bank
    ''' fields are not reloaded, so they keep their earlier values.
    ''' </summary>
    Public Function existeCheque_de_Tercero(ByVal idCheque As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT "
        query = query & "ct.id_cheque_de_tercero, "
        query = query & "ct.des_cheque_de_tercero, "
        query = query & "ct.dir_cheque_de_tercero, "
        query = query & "ct.loc_cheque_de_tercero, "
        query = query & "ct.cp_cheque_de_tercero, "
        query = query & "ct.cuit_cheque_de_tercero "
        query = query & "FROM Cheques_De_Terceros AS ct "
        query = query & "WHERE (ct.fk_id_cheque = " & idCheque & ") "
        conPostgreSQL.consultas(query)
        ' With no matching row the result is False and every field keeps its previous value.
        If conPostgreSQL.estaVacio Then
            existeCheque_de_Tercero = False
        Else
            v_id_cheque_de_tercero = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_cheque_de_tercero"))
            v_des_cheque_de_tercero = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_cheque_de_tercero"))
            v_dir_cheque_de_tercero = util.obtenerValorNoNulo(conPostgreSQL.getCampo("dir_cheque_de_tercero"))
            v_cp_cheque_de_tercero = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cp_cheque_de_tercero"))
            v_loc_cheque_de_tercero = util.obtenerValorNoNulo(conPostgreSQL.getCampo("loc_Cheque_De_Tercero"))
            v_cuit_cheque_de_tercero = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cuit_cheque_de_tercero"))
            existeCheque_de_Tercero = True
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Loads one row by its own id together with its cheque and that cheque's bank, filling every
    ''' field, including the cheque number, bank name and due date. The joins in the WHERE clause
    ''' are inner joins, so a row whose cheque or bank row is missing is not returned. No empty
    ''' check is made, so the caller must pass an id that exists.
    ''' </summary>
    Public Sub getCheque_De_Tercero(ByVal id_cheque_de_tercero As Long)
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT ct.id_cheque_de_tercero, "
        query = query & "ct.des_cheque_de_tercero, "
        query = query & "ct.dir_cheque_de_tercero, "
        query = query & "ct.loc_cheque_de_tercero, "
        query = query & "ct.cp_cheque_de_tercero, "
        query = query & "ct.fk_id_cheque, "
        query = query & "ct.cuit_cheque_de_tercero, "
        query = query & "c.nro_cheque, "
        query = query & "c.fec_ven_cheque, "
        query = query & "b.des_banco "
        query = query & "FROM Cheques_De_Terceros ct, "
        query = query & "Cheques AS c, "
        query = query & "Bancos as b "
        query = query & "WHERE ct.fk_id_cheque = c.id_cheque "
        query = query & "AND c.fk_id_banco = b.id_banco "
        query = query & "AND ct.id_cheque_de_tercero = " & id_cheque_de_tercero & " "
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        v_id_cheque_de_tercero = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_cheque_de_tercero"))
        v_des_cheque_de_tercero = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_cheque_de_tercero"))
        v_dir_cheque_de_tercero = util.obtenerValorNoNulo(conPostgreSQL.getCampo("dir_cheque_de_tercero"))
        v_cp_cheque_de_tercero = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cp_cheque_de_tercero"))
        v_loc_cheque_de_tercero = util.obtenerValorNoNulo(conPostgreSQL.getCampo("loc_Cheque_De_Tercero"))
        v_cuit_cheque_de_tercero = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cuit_cheque_de_tercero"))
        v_fk_id_cheque = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cheque"))
        v_nro_cheque = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_cheque"))
        v_des_banco = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_banco"))
        v_fec_ven_cheque = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_ven_cheque"))
    End Sub

    ''' <summary>
    ''' Deletes the single row with this table's own id and returns the result of eliminacion.
    ''' </summary>
    Public Function eliminarCheque_De_Tercero(ByVal id_cheque_de_tercero As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        query = query & "FROM Cheques_De_Terceros "
        query = query & "WHERE (id_cheque_de_tercero = " & id_cheque_de_tercero & ") "
        eliminarCheque_De_Tercero = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Deletes by cheque id, so every third-party row linked to that cheque is removed, whether
    ''' there is one or several.
    ''' </summary>
    Public Function eliminarCheque_De_Tercero_x_idCheque(ByVal idCheque As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        query = query & "FROM Cheques_De_Terceros "
        query = query & "WHERE (fk_id_cheque = " & idCheque & ") "
        eliminarCheque_De_Tercero_x_idCheque = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Same lookup and field copy as existeCheque_de_Tercero, but it matches the CUIT text exactly,
    ''' with single quotes doubled. A CUIT stored with different formatting, such as with or without
    ''' dashes, does not match.
    ''' </summary>
    Public Function existeCheque_de_Tercero_x_CUIT(ByVal strCUIT As String) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT "
        query = query & "ct.id_cheque_de_tercero, "
        query = query & "ct.des_cheque_de_tercero, "
        query = query & "ct.dir_cheque_de_tercero, "
        query = query & "ct.loc_cheque_de_tercero, "
        query = query & "ct.cp_cheque_de_tercero, "
        query = query & "ct.cuit_cheque_de_tercero "
        query = query & "FROM Cheques_De_Terceros AS ct "
        query = query & "WHERE (ct.cuit_cheque_de_tercero = '" & Replace(strCUIT, "'", "''") & "') "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            existeCheque_de_Tercero_x_CUIT = False
        Else
            ' The id field is overwritten here as well, so the loaded row's id is available to
            ' pass to actualizarCheque_De_Tercero or eliminarCheque_De_Tercero.
            v_id_cheque_de_tercero = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_cheque_de_tercero"))
            v_des_cheque_de_tercero = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_cheque_de_tercero"))
            v_dir_cheque_de_tercero = util.obtenerValorNoNulo(conPostgreSQL.getCampo("dir_cheque_de_tercero"))
            v_cp_cheque_de_tercero = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cp_cheque_de_tercero"))
            v_loc_cheque_de_tercero = util.obtenerValorNoNulo(conPostgreSQL.getCampo("loc_Cheque_De_Tercero"))
            v_cuit_cheque_de_tercero = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cuit_cheque_de_tercero"))
            existeCheque_de_Tercero_x_CUIT = True
        End If
        conPostgreSQL.closeConection()
    End Function
End Class
