' Reads the gastos_rubros table, either its highest id or an id and description list ordered by
' description, and exposes cursor controls over the result the shared conPostgreSQL object holds.
Imports ClasesConexionGestionIntegral

Public Class clsGastos_Rubros

    Dim query As String

    ''' <summary>
    ''' Returns the largest id_gasto_rubro as raw text, read after the connection is closed.
    ''' </summary>
    Public Function MaximoValor() As String

        '-- Conectar a la base y obtener la ultima ID --
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT MAX(id_gasto_rubro) AS idGastoRubro FROM gastos_rubros"

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        MaximoValor = conPostgreSQL.getCampo("idGastoRubro")

    End Function

    Public Function getGastos_Rubros_DataSet() As DataSet

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        '-- Consulto todos los Gastos_Rubros
        query = "SELECT gr.id_gasto_rubro AS ""ID"", "
        query += "gr.des_gasto_rubro AS ""Descripción"" "
        query += "FROM gastos_rubros AS gr "
        query += "ORDER BY gr.des_gasto_rubro "

        getGastos_Rubros_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' These act on the last result assigned to conPostgreSQL, whichever class assigned it.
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
