' Returns, as a DataSet, the rows of areas_acciones_x_operarios for one idOperario within one
' idArea, joined to areas_acciones to add des_area_accion. Both filters must match, so rows of the
' same idOperario in other areas are left out. The navigation methods forward to conPostgreSQL,
' which the other classes also reassign.
Imports System.Data
Imports ClasesConexionGestionIntegral
Public Class clsAreas_Acciones_x_Operarios
    Private query As String
    Public Function getAreasAcciones_x_Operario_x_idOperario_DataSet(ByVal idOperario As Long, ByVal idArea As Long) As DataSet


        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT aao.id_area_accion_x_operario AS ID, "
        query = query & "aao.fk_id_area AS idArea, "
        query = query & "aao.fk_id_operario As idOperario, "
        query = query & "aao.fk_id_area_accion as idAreaAccion, "
        query = query & "aa.des_area_accion as desAreaAccion "
        query = query & "FROM areas_acciones_x_operarios aao, "
        query = query & "areas_acciones aa "
        ' The join also drops rows whose fk_id_area_accion has no row in areas_acciones.
        query = query & "WHERE aao.fk_id_area_accion = aa.id_area_accion "
        query = query & "AND aao.fk_id_operario = " & idOperario & " "
        query = query & "AND aao.fk_id_area = " & idArea & " "

        getAreasAcciones_x_Operario_x_idOperario_DataSet = conPostgreSQL.consultas_DataSet(query)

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
