' Reads the areas table: MaximoValor returns the highest id_area, and getAreas_DataSet returns
' every area ordered by des_area. siguiente, estaVacio, primero and CantidadRegistros only forward
' to conPostgreSQL, which the other classes also reassign, so they must follow a query from this
' class.
Imports System.Data
Imports ClasesConexionGestionIntegral
Public Class clsAreas
    Private query As String

    Public Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' The alias is unquoted, so PostgreSQL names the column idarea. On an empty table, MAX
        ' gives one row holding NULL.
        query = "SELECT MAX(id_area) AS idArea FROM areas"

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        Return conPostgreSQL.getCampo("idArea")
    End Function

    Public Function getAreas_DataSet() As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT a.id_area AS ID, "
        query = query & "a.des_area AS Area "
        query = query & "FROM areas AS a "
        query = query & "ORDER BY a.des_area"

        getAreas_DataSet = conPostgreSQL.consultas_DataSet(query)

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
