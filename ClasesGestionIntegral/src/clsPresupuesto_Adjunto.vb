' Holds one row of presupuestos_adjuntos, which links a stored file path to a presupuesto through
' fk_id_presupuesto, and moves that row to and from PostgreSQL. Callers fill the values with the
' set methods or load them with getPresupuesto_Adjunto, then insert or update. Rows can be deleted
' one at a time by attachment id, or all at once by presupuesto id. Each database method assigns a
' new clsConectarPostgreSQL to conPostgreSQL, opens it, runs one statement and closes it, so no
' connection is kept between calls.
Imports ClasesConexionGestionIntegral

Public Class clsPresupuesto_Adjunto

#Region "VARIABLES PRIVADAS"
    Private util As clsUtilidades
    Private MensajedeError, query As String
    ''' <summary>
    ''' Values are kept as strings, and the foreign key is turned into a number with CLng only when
    ''' the INSERT is built.
    ''' </summary>
    Private v_id_presupuesto_adjunto, v_path_presupuesto_adjunto, v_fk_id_presupuesto As String
#End Region

#Region "CONSTRUCTOR"
    Sub New()
        util = New clsUtilidades
    End Sub
#End Region

#Region "METODOS PUBLICOS"
    ''' <summary>
    ''' Clears the three values so the object can be reused for a new attachment before
    ''' guardarPresupuesto_Adjunto is called.
    ''' </summary>
    Public Sub nuevaPresupuesto_Adjunto()
        v_id_presupuesto_adjunto = ""
        v_path_presupuesto_adjunto = ""
        v_fk_id_presupuesto = ""
    End Sub

    Public Function guardarPresupuesto_Adjunto() As Boolean
        query = "INSERT INTO presupuestos_adjuntos "
        query += "(path_presupuesto_adjunto, "
        query += "fk_id_presupuesto) "
        ' Single quotes are doubled so the path stays one SQL literal. For example, C:\a'b.pdf
        ' becomes 'C:\a''b.pdf'.
        query += "VALUES ('" & Replace(v_path_presupuesto_adjunto, "'", "''") & "', "
        ' CLng needs v_fk_id_presupuesto to hold a number. After nuevaPresupuesto_Adjunto it is an
        ' empty string, which makes CLng raise InvalidCastException, so setfk_id_presupuesto must
        ' be called first.
        query += CLng(v_fk_id_presupuesto) & ") "
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' The Boolean from insercion becomes the result. The generated id is not read back, so
        ' v_id_presupuesto_adjunto keeps its earlier value.
        guardarPresupuesto_Adjunto = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
    End Function

    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setpath_presupuesto_adjunto(ByVal path_presupuesto_adjunto As String)
        ' Surrounding blanks are dropped before the path is stored. A Nothing argument raises
        ' NullReferenceException on Trim.
        v_path_presupuesto_adjunto = path_presupuesto_adjunto.Trim
    End Sub

    Public Sub setfk_id_presupuesto(ByVal fk_id_presupuesto As String)
        v_fk_id_presupuesto = fk_id_presupuesto
    End Sub

    ''' <summary>
    ''' Only the path is rewritten, so the attachment stays linked to the same presupuesto.
    ''' </summary>
    Public Sub actualizarPresupuesto_Adjunto(ByVal idPA As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "UPDATE presupuestos_adjuntos  "
        query += "SET path_presupuesto_adjunto = '" & Replace(v_path_presupuesto_adjunto, "'", "''") & "' "
        query += "WHERE (id_presupuesto_adjunto = " & idPA & ")"
        conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Sub

    Public Function getid_presupuesto_adjunto() As String
        Return v_id_presupuesto_adjunto
    End Function

    Public Function getpath_presupuesto_adjunto() As String
        Return v_path_presupuesto_adjunto
    End Function

    Public Function getfk_id_presupuesto() As String
        Return v_fk_id_presupuesto
    End Function

    Public Sub getPresupuesto_Adjunto(ByVal idPA As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT id_presupuesto_adjunto, "
        query += "path_presupuesto_adjunto, "
        query += "fk_id_presupuesto "
        query += "FROM presupuestos_adjuntos "
        query += "WHERE id_presupuesto_adjunto = " & idPA & " "
        conPostgreSQL.consultas(query)
        ' The fields are read after closeConection, so this relies on consultas keeping the
        ' fetched row available once the connection is closed.
        conPostgreSQL.closeConection()
        v_id_presupuesto_adjunto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_presupuesto_adjunto"))
        v_path_presupuesto_adjunto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("path_presupuesto_adjunto"))
        ' The foreign key goes through obtenerNumeroNoNulo, while the id and the path use
        ' obtenerValorNoNulo.
        v_fk_id_presupuesto = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_presupuesto"))
    End Sub

    Public Function eliminarPresupuestoAdjunto(ByVal idPresupuestoAdjunto As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        query += "FROM presupuestos_adjuntos "
        query += "WHERE (id_presupuesto_adjunto = " & idPresupuestoAdjunto & ")"
        eliminarPresupuestoAdjunto = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Removes every attachment row of one presupuesto in a single statement. In contrast,
    ''' eliminarPresupuestoAdjunto removes a single row by its own id.
    ''' </summary>
    Public Function eliminarPresupuestoAdjuntos(ByVal idPresupuesto As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        query += "FROM presupuestos_adjuntos "
        query += "WHERE (fk_id_presupuesto = " & idPresupuesto & ")"
        eliminarPresupuestoAdjuntos = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function
#End Region

End Class
