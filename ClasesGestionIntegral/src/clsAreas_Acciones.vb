' Reads areas_acciones: MaximoValor returns the highest id_area_accion, and
' getAreasAcciones_DataSet returns every row ordered by des_area_accion, under the aliases ID and
' Accion. The navigation methods only forward to conPostgreSQL, which the other classes also
' reassign, so they act on the last query run through it.
Imports System.Data
Imports ClasesConexionGestionIntegral
Public Class clsAreas_Acciones
    Private query As String

    Public Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' Unquoted, the alias comes back folded to idareaaccion; an empty table gives a single
        ' NULL.
        query = "SELECT MAX(id_area_accion) AS idAreaAccion FROM areas_acciones"

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        Return conPostgreSQL.getCampo("idAreaAccion")
    End Function

    Public Function getAreasAcciones_DataSet() As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT aa.id_area_accion AS ID, "
        query = query & "aa.des_area_accion AS Accion "
        query = query & "FROM areas_acciones AS aa "
        query = query & "ORDER BY aa.des_area_accion"

        getAreasAcciones_DataSet = conPostgreSQL.consultas_DataSet(query)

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
