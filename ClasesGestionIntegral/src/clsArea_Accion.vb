' Loads one areas_acciones row by id into two string fields exposed through getters.
' getArea_Accion puts a new connection in the shared conPostgreSQL, queries and closes it, then
' reads both columns through getCampo from the result that object kept, passing each through
' obtenerValorNoNulo.
Imports ClasesConexionGestionIntegral
Public Class clsArea_Accion
    Private util As New clsUtilidades
    Private MensajedeError As String
    Private query As String

    Private v_id_area_accion As String
    Private v_des_area_accion As String

    Public Function getid_area_accion() As String
        getid_area_accion = v_id_area_accion
    End Function

    Public Function getdes_area_accion() As String
        getdes_area_accion = v_des_area_accion
    End Function

    Public Sub getArea_Accion(ByVal idAreaAccion As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT id_area_accion, "
        query = query & "des_area_accion "
        query = query & "FROM areas_acciones "
        query = query & "WHERE id_area_accion = " & idAreaAccion & " "

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()
        v_id_area_accion = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_area_accion")))
        v_des_area_accion = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_area_accion")))
    End Sub

End Class
