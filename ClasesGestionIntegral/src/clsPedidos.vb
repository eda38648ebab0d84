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

    ''' <summary>
    ''' The client's orders, newest first, in the table "TablaMultiple".
    ''' </summary>
    Public Function getPedidos_x_Cliente_DataSet(ByVal idCliente As Long) As DataSet
        Dim ds As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT p.id_pedido AS ""ID"", "
        query &= "p.fec_pedido AS ""Fecha"", "
        query &= "p.nro_pedido AS ""Número"", "
        query &= "p.obs_pedido AS ""Observaciones"" "
        query &= "FROM Pedidos AS p "
        query &= "WHERE p.fk_id_cliente = @p0 "
        query &= "ORDER BY p.id_pedido DESC"

        ds = conPostgreSQL.consultas_DataSet(query, idCliente)
        conPostgreSQL.closeConection()

        Return ds
    End Function

End Class
