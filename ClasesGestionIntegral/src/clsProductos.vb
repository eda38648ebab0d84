' Returns the highest product id from Productos as a string, running one query on a new PostgreSQL
' connection that it opens and closes.
Option Strict Off
Option Explicit On

Partial Public Class clsProductos

    Dim query As String
    Dim util As clsUtilidades

    Public Sub New()
        util = New clsUtilidades
    End Sub

    Public Function MaximoValor() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' MAX returns NULL when Productos has no rows.
        query = "SELECT MAX(id_producto) AS idProducto FROM Productos"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        Return conPostgreSQL.getCampo("idProducto")
    End Function

End Class
