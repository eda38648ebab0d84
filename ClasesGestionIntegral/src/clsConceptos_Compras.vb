' Runs read-only queries on Conceptos_Compras, each with its own new connection in conPostgreSQL
' that is opened and closed around the query. siguiente, estaVacio, primero and CantidadRegistros
' open nothing themselves. They act on whatever result the last query left in conPostgreSQL, even
' one run by another class.
Imports ClasesConexionGestionIntegral
Public Class clsConceptos_Compras
    Dim query As String

    Public Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")
        ' MAX over an empty table yields NULL in SQL. The field is read after closeConection, from
        ' the result that consultas left in conPostgreSQL.
        query = "SELECT MAX(id_concepto_compra) AS idConceptoCompra FROM Conceptos_Compras"
        Call conPostgreSQL.consultas(query)
        Call conPostgreSQL.closeConection()
        Return conPostgreSQL.getCampo("idConceptoCompra")
    End Function

    Public Function getDescripciones_de_Conceptos_Compras_DataSet() As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")
        ' DISTINCT merges repeated descriptions into one row. The quoted alias keeps Concepto
        ' capitalised, because PostgreSQL lowercases unquoted names.
        query = "SELECT DISTINCT cc.des_concepto_compra AS ""Concepto"" "
        query += "FROM Conceptos_Compras cc "
        query += "ORDER BY cc.des_concepto_compra "

        getDescripciones_de_Conceptos_Compras_DataSet = conPostgreSQL.consultas_DataSet(query)
        Call conPostgreSQL.closeConection()
    End Function


    Public Function siguiente() As Boolean
        siguiente = conPostgreSQL.Siguiente()
    End Function

    Public Function estaVacio() As Boolean
        estaVacio = conPostgreSQL.estaVacio()
    End Function

    Public Sub primero()
        Call conPostgreSQL.Primero()
    End Sub

    Public Function CantidadRegistros() As Long
        CantidadRegistros = conPostgreSQL.TotalFilas
    End Function

End Class
