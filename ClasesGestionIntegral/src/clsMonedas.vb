' Lists currencies for display and gives access to the record navigation of conPostgreSQL.
' MaximoValor and getMonedas_DataSet each open a new connection, query and close it. The
' navigation methods open nothing and act on whatever result conPostgreSQL holds from the last
' query run through it.
Imports System.Data
Imports System.Data.OleDb
Imports ClasesConexionGestionIntegral

Public Class clsMonedas
    Dim query As String
    Public Function MaximoValor() As String
        Dim valor As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT MAX(id_moneda) AS ""idMoneda"" FROM Monedas"

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        ' The value is read after closeConection, from the result kept by conPostgreSQL.
        valor = conPostgreSQL.getCampo("idMoneda")
        Return valor

    End Function

    Public Function getMonedas_DataSet() As DataSet

        Dim resultado As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' The aliases become the DataSet column headers.
        query = "SELECT m.id_moneda AS ""ID"", "
        query = query & "m.des_moneda AS ""Descripción"", "
        query = query & "m.imp_moneda AS ""Equivalente Peso"", "
        query = query & "m.imp_moneda_precio AS ""Equiv. Peso Precio"", "
        query = query & "m.es_predeterminada AS ""Predeterminada"" "
        query = query & "FROM monedas AS m "
        ' Sorting descending on the boolean flag puts the default currency first.
        query = query & "ORDER BY  m.es_predeterminada DESC "

        resultado = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

        Return resultado
    End Function

    ''' <summary>
    ''' These work on the last query run through conPostgreSQL, from this class or any other.
    ''' </summary>
    Public Function siguiente() As Boolean
        Return conPostgreSQL.Siguiente()
    End Function

    Public Function estaVacio() As Boolean
        Return conPostgreSQL.estaVacio()
    End Function

    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub

    Public Function CantidadRegistros() As Long
        Return conPostgreSQL.TotalFilas
    End Function


End Class
