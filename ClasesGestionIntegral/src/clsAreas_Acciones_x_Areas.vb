' Returns, as a DataSet, the fk_id_area_accion values linked to one idArea in
' areas_acciones_x_areas, without joining any descriptions. The navigation methods forward to
' conPostgreSQL, which the other classes also reassign, so they act on whichever query ran last
' through it.
Imports System.Data
Imports ClasesConexionGestionIntegral
Public Class clsAreas_Acciones_x_Areas
    Private query As String

    Public Function getAreasAcciones_x_Areas_DataSet(ByVal idArea As Long) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT aaa.fk_id_area_accion AS idAreaAccion, "
        query = query & "aaa.fk_id_area AS idArea "
        query = query & "FROM areas_acciones_x_areas AS aaa "
        query = query & "WHERE aaa.fk_id_area = " & idArea & " "

        getAreasAcciones_x_Areas_DataSet = conPostgreSQL.consultas_DataSet(query)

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
    Public Function CantidadRegistros() As Long
        CantidadRegistros = conPostgreSQL.TotalFilas
    End Function
End Class
