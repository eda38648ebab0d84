Imports ClasesConexionGestionIntegral

''' <summary>
''' Queries over Pedidos. Each method replaces conPostgreSQL with a new connection object.
''' </summary>
Public Class clsPedidos

    Private query As String

    ''' <summary>
    ''' Returns the highest id of the orders whose es_remoto equals esRemoto. Inside an open
    ''' transaction it sees the order just saved there.
    ''' </summary>
    Public Function MaximoValor(Optional ByVal esRemoto As Boolean = False) As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT MAX(id_pedido) AS ""idPedido"" FROM Pedidos WHERE es_remoto = @p0"
        conPostgreSQL.consultas(query, esRemoto)
        conPostgreSQL.closeConection()

        Return conPostgreSQL.getCampo("idPedido")
    End Function

End Class
