' Returns, as a DataSet, the areas_x_operarios rows for one idOperario, joined to areas to add
' des_area as Area. The navigation methods forward to conPostgreSQL, which the other classes also
' reassign, so they reflect the last query run through it.
Imports System.Data
Imports ClasesConexionGestionIntegral
Public Class clsAreas_x_Operario
    Private query As String

    Public Function getAreas_x_Operario_DataSet(ByVal idOperario As Long) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT ao.id_area_x_operario AS ID, "
        query = query & "ao.fk_id_area AS idArea, "
        query = query & "a.des_area AS Area, "
        query = query & "ao.fk_id_operario As idOperario "
        query = query & "FROM areas_x_operarios AS ao, "
        query = query & "areas AS a  "
        ' Rows whose fk_id_area has no row in areas are dropped by this join.
        query = query & "WHERE ao.fk_id_area = a.id_area "
        query = query & "AND ao.fk_id_operario = " & idOperario & " "

        getAreas_x_Operario_DataSet = conPostgreSQL.consultas_DataSet(query)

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
