' Table-level queries over clientes_tipos: the highest id, and an ID/Tipo list sorted by
' description. siguiente, estaVacio, primero and CantidadRegistros run no query. They act on
' whatever result the module-level conPostgreSQL holds, which is the last query any class ran
' through it.
Imports ClasesConexionGestionIntegral

Public Class clsClientes_Tipos

    Private query As String

    Public Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' The quoted alias keeps the mixed-case name, so getCampo can find the value under the key
        ' idClienteTipo.
        query = "SELECT MAX(id_cliente_tipo) AS ""idClienteTipo"" FROM clientes_tipos"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        Return conPostgreSQL.getCampo("idClienteTipo")
    End Function


    Public Function getTipos_DataSet() As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT ct.id_cliente_tipo AS ""ID"", "
        query &= "ct.des_cliente_tipo AS ""Tipo"" "
        query &= "FROM clientes_tipos AS ct "
        query &= "ORDER BY ct.des_cliente_tipo"

        getTipos_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    Public Function siguiente() As Boolean
        Return conPostgreSQL.Siguiente
    End Function

    Public Function estaVacio() As Boolean
        Return conPostgreSQL.estaVacio
    End Function

    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub

    Public Function CantidadRegistros() As Long
        Return conPostgreSQL.TotalFilas
    End Function

End Class
