''' <summary>
''' Keeps one row of areas_acciones_x_operarios, which links an operator to an action within an
''' area, in string fields and moves it to and from PostgreSQL. Setters fill the three foreign keys,
''' and guardarAreaAccion_x_Operario inserts them. getAreaAccion_x_Operario loads a row by its id
''' into the fields, while existeAreaAccion_x_Operario tests a triple without touching the fields.
''' eliminarAreasAcciones_x_Operario drops the links of one operator. Each database method assigns a
''' new connection to the shared conPostgreSQL variable, opens it, runs one statement and closes it.
''' </summary>
Public Class clsArea_Accion_x_Operario

    Private util As clsUtilidades
    Private MensajedeError As String
    Private query As String

    ''' <summary>
    ''' Ids are held as strings. The key is filled only by getAreaAccion_x_Operario, because the
    ''' insert doesn't read back the generated id.
    ''' </summary>
    Private v_id_area_accion_x_operario As String
    Private v_fk_id_area As String
    Private v_fk_id_operario As String
    Private v_fk_id_area_accion As String


    Public Sub New()
        util = New clsUtilidades()
    End Sub
    ''' <summary>
    ''' Resets every field to an empty string. After this, all three foreign keys must be set again
    ''' before saving, because CLng throws on an empty string.
    ''' </summary>
    Public Sub nuevoAreaAccion_x_Operario()
        v_id_area_accion_x_operario = ""
        v_fk_id_area = ""
        v_fk_id_operario = ""
        v_fk_id_area_accion = ""
    End Sub

    Public Function guardarAreaAccion_x_Operario() As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "INSERT INTO areas_acciones_x_operarios "
        query &= "(fk_id_area, "
        query &= "fk_id_area_accion, "
        query &= "fk_id_operario) "
        ' CLng turns each stored string into a number before it goes into the SQL. For example,
        ' "12" is written as 12, while an empty or non-numeric value throws an
        ' InvalidCastException before the insert runs.
        query &= "VALUES (" & CLng(v_fk_id_area) & ", "
        query &= "" & CLng(v_fk_id_area_accion) & ", "
        query &= "" & CLng(v_fk_id_operario) & ") "

        ' Returns whatever insercion reports for the statement. The id of the new row is not
        ' captured into v_id_area_accion_x_operario.
        guardarAreaAccion_x_Operario = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()

    End Function
    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function
    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub
    Public Sub setfk_id_area(ByVal fk_id_area As String)
        v_fk_id_area = fk_id_area
    End Sub
    Public Sub setfk_id_area_accion(ByVal fk_id_area_accion As String)
        v_fk_id_area_accion = fk_id_area_accion
    End Sub
    Public Sub setfk_id_operario(ByVal fk_id_operario As String)
        v_fk_id_operario = fk_id_operario
    End Sub
    Public Function getid_area_accion_x_operario() As String
        Return v_id_area_accion_x_operario
    End Function
    Public Function getfk_id_area() As String
        Return v_fk_id_area
    End Function
    Public Function getfk_id_area_accion() As String
        Return v_fk_id_area_accion
    End Function
    Public Function getfk_id_operario() As String
        Return v_fk_id_operario
    End Function
    Public Sub getAreaAccion_x_Operario(ByVal idAreaAccion_x_Operario As Long)
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT id_area_accion_x_operario, "
        query &= "fk_id_area, "
        query &= "fk_id_area_accion, "
        query &= "fk_id_operario "
        query &= "FROM areas_acciones_x_operarios "
        query &= "WHERE id_area_accion_x_operario = " & idAreaAccion_x_Operario & " "

        ' The field reads come after closeConection, so they use the result already held by this
        ' same conPostgreSQL object. If no row has that id, the fields get whatever getCampo and
        ' obtenerValorNoNulo yield for an empty result.
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        v_id_area_accion_x_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_area_accion_x_operario"))
        v_fk_id_area = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_area"))
        v_fk_id_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_operario"))
        v_fk_id_area_accion = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_area_accion"))

    End Sub

    Public Function existeAreaAccion_x_Operario(ByVal idOperario As Long, ByVal idArea As Long, ByVal idAreaAccion As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT id_area_accion_x_operario, "
        query &= "fk_id_area, "
        query &= "fk_id_area_accion, "
        query &= "fk_id_operario "
        query &= "FROM areas_acciones_x_operarios "
        query &= "WHERE fk_id_operario = " & idOperario & " "
        query &= "AND fk_id_area = " & idArea & " "
        query &= "AND fk_id_area_accion = " & idAreaAccion & " "

        ' Only the emptiness of the result matters here. Unlike the check in clsArea_x_Operario,
        ' this one leaves the object's fields unchanged on a match.
        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            existeAreaAccion_x_Operario = False
        Else
            existeAreaAccion_x_Operario = True
        End If

        conPostgreSQL.closeConection()

    End Function

    Public Function eliminarAreasAcciones_x_Operario(ByVal idOperario As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "DELETE "
        query &= "FROM areas_acciones_x_operarios  "
        ' Removes the operator's links across every area and action in one statement, rather than
        ' deleting a single row.
        query &= "WHERE (fk_id_operario = " & idOperario & ") "

        eliminarAreasAcciones_x_Operario = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

    End Function

End Class
