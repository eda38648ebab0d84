' Reads the credit-card catalogue in tarjetas_credito. MaximoValor returns the highest id from a
' one-row aggregate, read after the connection is closed. getTarjetas_Creditos_DataSet returns
' every card as a DataSet sorted by description. The cursor helpers act on whatever result the
' last consultas call left in conPostgreSQL.
Imports ClasesConexionGestionIntegral

Public Class clsTarjetas_Credito

    Private query As String

    Public Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT MAX(id_tarjeta_credito) AS idTarjetaCredito FROM tarjetas_credito"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        MaximoValor = conPostgreSQL.getCampo("idTarjetaCredito")
    End Function

    Public Function getTarjetas_Creditos_DataSet() As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' The quoted aliases keep their case and accent, so the DataSet columns come out named ID
        ' and Descripción.
        query = "SELECT id_tarjeta_credito AS ""ID"", "
        query = query & "des_tarjeta_credito AS ""Descripción"" "
        query = query & "FROM tarjetas_credito "
        query = query & "ORDER BY des_tarjeta_credito "
        getTarjetas_Creditos_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Advances the cursor over the result currently held by conPostgreSQL, which is the one from
    ''' the last consultas call.
    ''' </summary>
    Public Function siguiente() As Boolean
        siguiente = conPostgreSQL.Siguiente()
    End Function

    Public Function estaVacio() As Boolean
        estaVacio = conPostgreSQL.estaVacio()
    End Function

    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub

    Public Function CantidadRegistros() As Long
        CantidadRegistros = conPostgreSQL.TotalFilas
    End Function

End Class
