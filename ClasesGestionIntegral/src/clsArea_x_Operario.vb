''' <summary>
''' Keeps one row of areas_x_operarios, which assigns an operator to an area, and moves it to and
''' from PostgreSQL through the shared conPostgreSQL variable. Setters fill the two foreign keys for
''' guardarArea_x_Operario to insert. getArea_x_Operario loads a row by id, and
''' existeArea_x_Operario searches by operator and area and also loads the row it finds.
''' eliminarAreas_x_Operario deletes all of an operator's areas. Each database method opens a new
''' connection, runs one statement and closes it.
''' </summary>
Public Class clsArea_x_Operario

    Private util As clsUtilidades
    Private MensajedeError As String
    Private query As String

    Private v_id_area_x_operario As String
    Private v_fk_id_area As String
    Private v_fk_id_operario As String


    Public Sub New()
        util = New clsUtilidades()
    End Sub
    ''' <summary>
    ''' Clears the fields. The id stays empty until a load, because the insert never reads the new
    ''' key back.
    ''' </summary>
    Public Sub nuevoArea_x_Operario()
        v_id_area_x_operario = ""
        v_fk_id_area = ""
        v_fk_id_operario = ""
    End Sub

    Public Function guardarArea_x_Operario() As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "INSERT INTO areas_x_operarios "
        query &= "(fk_id_area, "
        query &= "fk_id_operario) "
        ' Both keys pass through CLng, so "7" is written as 7. An empty string, as left by
        ' nuevoArea_x_Operario, throws before the insert runs.
        query &= "VALUES (" & CLng(v_fk_id_area) & ", "
        query &= "" & CLng(v_fk_id_operario) & ") "

        guardarArea_x_Operario = conPostgreSQL.insercion(query)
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
    Public Sub setfk_id_operario(ByVal fk_id_operario As String)
        v_fk_id_operario = fk_id_operario
    End Sub
    Public Function getid_area_x_operario() As String
        Return v_id_area_x_operario
    End Function
    Public Function getfk_id_area() As String
        Return v_fk_id_area
    End Function
    Public Function getfk_id_operario() As String
        Return v_fk_id_operario
    End Function
    Public Sub getArea_x_Operario(ByVal idArea_x_Operario As Long)
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT id_area_x_operario, "
        query &= "fk_id_area, "
        query &= "fk_id_operario "
        query &= "FROM areas_x_operarios "
        query &= "WHERE id_area_x_operario = " & idArea_x_Operario & " "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        ' These reads happen after the connection is closed and use the result kept by
        ' conPostgreSQL. With no matching id, the values are whatever getCampo and
        ' obtenerValorNoNulo give for an empty result.
        v_id_area_x_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_area_x_operario"))
        v_fk_id_area = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_area"))
        v_fk_id_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_operario"))

    End Sub

    Public Function existeArea_x_Operario(ByVal idOperario As Long, ByVal idArea As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT id_area_x_operario, "
        query &= "fk_id_area, "
        query &= "fk_id_operario "
        query &= "FROM areas_x_operarios "
        query &= "WHERE fk_id_operario = " & idOperario & " "
        query &= "AND fk_id_area = " & idArea & " "

        conPostgreSQL.consultas(query)

        ' On a match, the found row is copied into the fields. Afterwards getid_area_x_operario
        ' returns the key of the existing pair, for example the link of operator 3 to area 5. On
        ' no match, the fields keep their earlier values.
        If conPostgreSQL.estaVacio() Then
            existeArea_x_Operario = False
        Else
            v_id_area_x_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_area_x_operario"))
            v_fk_id_area = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_area"))
            v_fk_id_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_operario"))
            existeArea_x_Operario = True
        End If

        conPostgreSQL.closeConection()

    End Function

    Public Function eliminarAreas_x_Operario(ByVal idOperario As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "DELETE "
        query &= "FROM areas_x_operarios  "
        ' Deletes every area of the operator at once and returns the result of eliminacion.
        query &= "WHERE (fk_id_operario = " & idOperario & ")"

        eliminarAreas_x_Operario = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

    End Function

End Class
