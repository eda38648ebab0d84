' Holds one carrier record (description, phone, address, locality, province, notes) as text fields
' and maps it to rows of the transportes table. Callers fill fields with the set methods, then
' insert with guardarTransporte or guardarTransporteConID or overwrite a row with
' actualizarTransporte. getTransporte loads a row back into the fields. The duplicate checks
' esTransporteRepetido and esTransporteRepetidoActualizar are separate calls that the save methods
' do not run. They are the only methods that set MensajedeError, which stays set until
' limpiarMensajedeError. Each database method opens a fresh conPostgreSQL connection and closes
' it.
Imports ClasesConexionGestionIntegral

Public Class clsTransporte
    Dim util As New clsUtilidades
    Private MensajedeError As String
    Private query As String

    Private v_id_transporte As String
    Private v_des_transporte As String
    Private v_tel_transporte As String
    Private v_dir_transporte As String
    Private v_loc_transporte As String
    Private v_prov_transporte As String
    Private v_obs_transporte As String

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Blanks every field except v_id_transporte, so an id set earlier survives and
    ''' guardarTransporteConID still uses it.
    ''' </summary>
    Public Sub nuevoTrasnporte()
        v_des_transporte = ""
        v_tel_transporte = ""
        v_dir_transporte = ""
        v_loc_transporte = ""
        v_prov_transporte = ""
        v_obs_transporte = ""
    End Sub

    ''' <summary>
    ''' Inserts without an id column and does not return the result of insercion.
    ''' guardarTransporteConID is the variant that reports success as a Boolean.
    ''' </summary>
    Public Sub guardarTransporte()
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "INSERT INTO transportes "
        query = query + "(des_transporte, "
        query = query + "tel_transporte, "
        query = query + "dir_transporte, "
        query = query + "loc_transporte, "
        query = query + "obs_transporte, "
        query = query + "prov_transporte) "
        ' VALUES follows the column list order above, with obs_transporte before prov_transporte.
        ' Both lists must change together, and each quote inside a value is doubled so the value
        ' stays inside its literal.
        query = query + "VALUES ('" & Replace(v_des_transporte, "'", "''") & "', "
        query = query + "'" & Replace(v_tel_transporte, "'", "''") & "', "
        query = query + "'" & Replace(v_dir_transporte, "'", "''") & "', "
        query = query + "'" & Replace(v_loc_transporte, "'", "''") & "', "
        query = query + "'" & Replace(v_obs_transporte, "'", "''") & "', "
        query = query + "'" & Replace(v_prov_transporte, "'", "''") & "')"
        conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
    End Sub

    Public Function guardarTransporteConID() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "INSERT INTO transportes "
        query = query + "(id_transporte, "
        query = query + "des_transporte, "
        query = query + "tel_transporte, "
        query = query + "dir_transporte, "
        query = query + "loc_transporte, "
        query = query + "obs_transporte, "
        query = query + "prov_transporte) "
        ' The id is concatenated as raw text, without quotes or conversion. v_id_transporte must
        ' therefore hold a numeric literal such as 42; an empty id yields "VALUES (, ..." and the
        ' SQL is invalid.
        query = query + "VALUES (" & v_id_transporte & ", "
        query = query + "'" & Replace(v_des_transporte, "'", "''") & "', "
        query = query + "'" & Replace(v_tel_transporte, "'", "''") & "', "
        query = query + "'" & Replace(v_dir_transporte, "'", "''") & "', "
        query = query + "'" & Replace(v_loc_transporte, "'", "''") & "', "
        query = query + "'" & Replace(v_obs_transporte, "'", "''") & "', "
        query = query + "'" & Replace(v_prov_transporte, "'", "''") & "')"
        Dim resultado As Boolean = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()

        Return resultado
    End Function

    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function
    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub


    Public Sub setid_transporte(ByVal id_transporte As String)
        v_id_transporte = id_transporte
    End Sub
    Public Sub setdes_transporte(ByVal des_transporte As String)
        v_des_transporte = des_transporte
    End Sub
    Public Sub setdir_transporte(strValor As String)
        v_dir_transporte = strValor
    End Sub
    Public Sub setloc_transporte(strValor As String)
        v_loc_transporte = strValor
    End Sub
    Public Sub settel_transporte(strValor As String)
        v_tel_transporte = strValor
    End Sub
    Public Sub setprov_transporte(strValor As String)
        v_prov_transporte = strValor
    End Sub
    Public Sub setobs_transporte(strValor As String)
        v_obs_transporte = strValor
    End Sub


    ''' <summary>
    ''' Overwrites all six text columns of row idT with the current fields, and does not return the
    ''' result of actualizacion. Fields left blank by nuevoTrasnporte are written as empty strings
    ''' instead of keeping the stored values.
    ''' </summary>
    Public Sub actualizarTransporte(ByVal idT As Long)
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "UPDATE transportes "
        query = query + "SET des_transporte = '" & Replace(v_des_transporte, "'", "''") & "', "
        query = query + "dir_transporte = '" & Replace(v_dir_transporte, "'", "''") & "', "
        query = query + "loc_transporte = '" & Replace(v_loc_transporte, "'", "''") & "', "
        query = query + "prov_transporte = '" & Replace(v_prov_transporte, "'", "''") & "', "
        query = query + "obs_transporte = '" & Replace(v_obs_transporte, "'", "''") & "', "
        query = query + "tel_transporte = '" & Replace(v_tel_transporte, "'", "''") & "' "
        query = query + "WHERE (id_transporte = " & idT & ")"
        conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Sub


    Public Function getid_transporte() As String
        Return v_id_transporte
    End Function
    Public Function getdes_transporte() As String
        Return v_des_transporte
    End Function
    Public Function getdir_transporte() As String
        getdir_transporte = v_dir_transporte
    End Function
    Public Function getloc_transporte() As String
        Return v_loc_transporte
    End Function
    Public Function gettel_transporte() As String
        Return v_tel_transporte
    End Function
    Public Function getprov_transporte() As String
        Return v_prov_transporte
    End Function
    Public Function getobs_transporte() As String
        Return v_obs_transporte
    End Function

    ''' <summary>
    ''' Loads row idTransporte into all fields, including the id, reading them through getCampo
    ''' after closeConection. It returns nothing, so the caller gets no sign of whether the id
    ''' existed.
    ''' </summary>
    Public Sub getTransporte(ByVal idTransporte As Long)
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT id_transporte, "
        query = query + "des_transporte, "
        query = query + "tel_transporte, "
        query = query + "dir_transporte, "
        query = query + "obs_transporte, "
        query = query + "loc_transporte, "
        query = query + "prov_transporte "
        query = query + "FROM transportes "
        query = query + "WHERE id_transporte = " & idTransporte & " "
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        v_id_transporte = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_transporte"))
        v_dir_transporte = util.obtenerValorNoNulo(conPostgreSQL.getCampo("dir_transporte"))
        v_des_transporte = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_transporte"))
        v_prov_transporte = util.obtenerValorNoNulo(conPostgreSQL.getCampo("prov_transporte"))
        v_loc_transporte = util.obtenerValorNoNulo(conPostgreSQL.getCampo("loc_transporte"))
        v_tel_transporte = util.obtenerValorNoNulo(conPostgreSQL.getCampo("tel_transporte"))
        v_obs_transporte = util.obtenerValorNoNulo(conPostgreSQL.getCampo("obs_transporte"))
    End Sub

    ''' <summary>
    ''' Tests for an exact match on des_transporte, unlike the ILIKE search in clsTransportes. On a
    ''' match it also stores the message the caller can read with getMensajedeError.
    ''' </summary>
    Public Function esTransporteRepetido(ByVal des_transporte As String) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query = query + "FROM transportes "
        query = query + "WHERE (des_transporte = '" & Replace(des_transporte, "'", "''") & "') "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio() Then
            esTransporteRepetido = False
        Else
            Me.MensajedeError = "Ya hay un Transporte con esa descripción !!"
            esTransporteRepetido = True
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' This is the check for editing: the row being edited is excluded by id. For example, saving
    ''' row 5 with its own unchanged description returns False, while reusing row 7's description
    ''' returns True.
    ''' </summary>
    Public Function esTransporteRepetidoActualizar(ByVal des_transporte As String, ByVal id_transporte As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query = query + "FROM transportes "
        query = query + "WHERE (des_transporte = '" & Replace(des_transporte, "'", "''") & "') "
        query = query + "AND (id_transporte <> " & id_transporte & ") "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio() Then
            esTransporteRepetidoActualizar = False
        Else
            Me.MensajedeError = "Ya hay un Transporte con esa descripción !!"
            esTransporteRepetidoActualizar = True
        End If
        conPostgreSQL.closeConection()
    End Function


    ''' <summary>
    ''' The table is written Transportes here, but PostgreSQL folds unquoted identifiers to lower
    ''' case, so this targets the same transportes table. The Boolean from eliminacion is returned
    ''' after the connection is closed.
    ''' </summary>
    Public Function eliminarTransporte(idTransporte As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "DELETE "
        query = query + "FROM Transportes "
        query = query + "WHERE (id_transporte = " & idTransporte & ")"
        Dim resultado As Boolean = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
        Return resultado
    End Function

End Class
