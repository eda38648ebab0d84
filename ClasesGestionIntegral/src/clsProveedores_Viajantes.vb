' clsProveedor_Viajante holds one proveedores_viajantes row as two text fields plus an id, and
' inserts, updates, loads, checks and deletes it. clsProveedores_Viajantes lists the table,
' optionally filtered, and reports its highest id. The two duplicate checks leave a message for
' getMensajedeError when they find a match. Each database method assigns a new connection to
' conPostgreSQL, which every class here reassigns, runs one statement and closes it.
Imports System.Data
Imports ClasesConexionGestionIntegral
Public Class clsProveedor_Viajante
    Private util As New clsUtilidades
    Private MensajedeError As String
    Private query As String

    Private v_info_proveedor_viajante As String
    Private v_des_proveedor_viajante As String
    Private v_id_proveedor_viajante As String

    ''' <summary>
    ''' Clears only the two text fields, so v_id_proveedor_viajante keeps its old value. Call this,
    ''' a setter or getProveedorViajante before the text getters, because they Trim fields that
    ''' start as Nothing.
    ''' </summary>
    Public Sub nuevoProveedorViajante()
        v_info_proveedor_viajante = ""
        v_des_proveedor_viajante = ""
    End Sub
    ''' <summary>
    ''' Inserts the two text fields with quotes doubled and returns what insercion reports; no id is
    ''' sent.
    ''' </summary>
    Public Function guardarProveedorViajante() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "INSERT INTO proveedores_viajantes "
        query = query & "(info_proveedor_viajante, "
        query = query & "des_proveedor_viajante) "
        query = query & "VALUES ('" & Replace(v_info_proveedor_viajante, "'", "''") & "', "
        query = query & "'" & Replace(v_des_proveedor_viajante, "'", "''") & "') "

        guardarProveedorViajante = conPostgreSQL.insercion(query)

        conPostgreSQL.closeConection()
    End Function
    Public Function getMensajedeError() As String
        getMensajedeError = MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setid_proveedor_viajante(ByVal id_proveedor_viajante As String)
        v_id_proveedor_viajante = id_proveedor_viajante
    End Sub
    Public Sub setinfo_proveedor_viajante(ByVal info_proveedor_viajante As String)
        v_info_proveedor_viajante = info_proveedor_viajante
    End Sub
    Public Sub setdes_proveedor_viajante(ByVal des_proveedor_viajante As String)
        v_des_proveedor_viajante = des_proveedor_viajante
    End Sub

    ''' <summary>
    ''' Overwrites both text fields of the row with this id. As a Sub, it does not pass on the
    ''' result of actualizacion.
    ''' </summary>
    Public Sub actualizarProveedorViajante(ByVal idProveedorViajante As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE proveedores_viajantes "
        query = query & "SET des_proveedor_viajante = '" & Replace(v_des_proveedor_viajante, "'", "''") & "', "
        query = query & "info_proveedor_viajante = '" & Replace(v_info_proveedor_viajante, "'", "''") & "' "
        query = query & "WHERE (id_proveedor_viajante = " & idProveedorViajante & ")"

        conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()
    End Sub

    Public Function getid_proveedor_viajante() As String
        getid_proveedor_viajante = v_id_proveedor_viajante
    End Function


    Public Function getinfo_proveedor_viajante() As String
        ' Trims leading and trailing spaces and throws NullReferenceException if the field was
        ' never assigned.
        getinfo_proveedor_viajante = v_info_proveedor_viajante.Trim()
    End Function

    Public Function getdes_proveedor_viajante() As String
        getdes_proveedor_viajante = v_des_proveedor_viajante.Trim()
    End Function

    ''' <summary>
    ''' Loads the row into the three fields, reading them through getCampo after closeConection from
    ''' the result kept in conPostgreSQL.
    ''' </summary>
    Public Sub getProveedorViajante(ByVal idProveedorViajante As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT pv.id_proveedor_viajante, "
        query = query & "pv.info_proveedor_viajante, "
        query = query & "pv.des_proveedor_viajante "
        query = query & "FROM proveedores_viajantes pv "
        query = query & "WHERE pv.id_proveedor_viajante = " & idProveedorViajante & " "

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        v_id_proveedor_viajante = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_proveedor_viajante")))
        v_info_proveedor_viajante = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("info_proveedor_viajante")))
        v_des_proveedor_viajante = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_proveedor_viajante")))
    End Sub

    ''' <summary>
    ''' Returns True and sets MensajedeError when any row already has exactly this
    ''' des_proveedor_viajante.
    ''' </summary>
    Public Function esProveedorViajanteRepetido(ByVal des_proveedor_viajante As String) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM proveedores_viajantes "
        query = query & "WHERE (des_proveedor_viajante = '" & Replace(des_proveedor_viajante, "'", "''") & "')"

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            esProveedorViajanteRepetido = False
        Else
            MensajedeError = "El Viajante ya está cargado !!"
            esProveedorViajanteRepetido = True
        End If

        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' The check used when editing: the row's own id is excluded. Saving row 7 with its unchanged
    ''' text returns False, while another row holding that text returns True.
    ''' </summary>
    Public Function esProveedorViajanteRepetidoActualizar(ByVal des_proveedor_viajante As String, ByVal id_proveedor_viajante As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM proveedores_viajantes "
        query = query & "WHERE (des_proveedor_viajante = '" & Replace(des_proveedor_viajante, "'", "''") & "') "
        query = query & "AND (id_proveedor_viajante <> " & id_proveedor_viajante & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            esProveedorViajanteRepetidoActualizar = False
        Else
            MensajedeError = "El Viajante ya está cargado !!"
            esProveedorViajanteRepetidoActualizar = True
        End If

        conPostgreSQL.closeConection()
    End Function
    Public Function eliminarProveedorViajante(ByVal idProveedorViajante As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM proveedores_viajantes "
        query = query & "WHERE (id_proveedor_viajante = " & idProveedorViajante & ") "

        eliminarProveedorViajante = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function
End Class
Public Class clsProveedores_Viajantes
    Private query As String

    Public Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' The doubled quotes make a quoted alias, so PostgreSQL keeps the mixed-case name
        ' idProveedorViajante; an empty table gives NULL.
        query = "SELECT MAX(id_proveedor_viajante) AS ""idProveedorViajante"" FROM proveedores_viajantes"

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        Return conPostgreSQL.getCampo("idProveedorViajante")
    End Function

    ''' <summary>
    ''' Quoted aliases keep ID, Viajante and Info Viajante, with its space, as the DataSet column
    ''' names. WHERE 1=1 lets the optional filter begin with AND.
    ''' </summary>
    Public Function getProveedoresViajantes_DataSet(Optional ByVal Filtro As String = "") As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT pv.id_proveedor_viajante AS ""ID"", "
        query = query & "pv.des_proveedor_viajante AS ""Viajante"", "
        query = query & "pv.info_proveedor_viajante AS ""Info Viajante"" "
        query = query & "FROM proveedores_viajantes AS pv "
        query = query & "WHERE 1=1 "
        If Filtro <> "" Then
            ' Filtro ab becomes %ab%, and ILIKE matches it case-insensitively anywhere in either
            ' column. A % or _ in the input still acts as a wildcard.
            Filtro = "%" & Replace(Filtro, "'", "''") & "%"
            query = query & "AND ((pv.des_proveedor_viajante ILIKE '" & Filtro & "') "
            query = query & "OR (pv.info_proveedor_viajante ILIKE '" & Filtro & "')) "
        End If

        query = query & "ORDER BY pv.des_proveedor_viajante "

        getProveedoresViajantes_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()
    End Function
    Public Function siguiente() As Boolean
        siguiente = conPostgreSQL.Siguiente
    End Function
    Public Function estaVacio() As Boolean
        estaVacio = conPostgreSQL.estaVacio
    End Function
    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub
    ''' <summary>
    ''' TotalFilas is read from conPostgreSQL, so it counts whichever query last ran through that
    ''' variable.
    ''' </summary>
    Public Function CantidadRegistros() As Long
        CantidadRegistros = conPostgreSQL.TotalFilas
    End Function
End Class
