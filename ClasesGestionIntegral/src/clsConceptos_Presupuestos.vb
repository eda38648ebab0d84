' Runs set-level queries over Conceptos_Presupuestos: the highest id, and an ordered DataSet of
' distinct descriptions. siguiente, estaVacio, primero and CantidadRegistros run no query of their
' own; they read the cursor of whatever result conPostgreSQL last received, which any class that
' assigns conPostgreSQL may have replaced.
Imports ClasesConexionGestionIntegral
Public Class clsConceptos_Presupuestos
    Private query As String

    Public Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' Over an empty table, MAX yields one row holding NULL.
        query = "SELECT MAX(id_concepto_presupuesto) AS idConceptoPresupuesto FROM Conceptos_Presupuestos"

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        Return conPostgreSQL.getCampo("idConceptoPresupuesto")
    End Function

    Public Function getDescripciones_de_Conceptos_Presupuestos_DataSet() As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' Quoting the alias keeps the capital C, because PostgreSQL lowercases unquoted names;
        ' DISTINCT folds repeated descriptions into one row.
        query = "SELECT DISTINCT cp.des_concepto_presupuesto AS ""Concepto"" "
        query += "FROM Conceptos_Presupuestos cp "
        query += "ORDER BY cp.des_concepto_presupuesto "

        getDescripciones_de_Conceptos_Presupuestos_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    Public Function siguiente() As Boolean
        siguiente = conPostgreSQL.Siguiente()
    End Function

    Public Function estaVacio() As Boolean
        estaVacio = conPostgreSQL.estaVacio
    End Function

    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub

    Public Function CantidadRegistros() As Long
        Return conPostgreSQL.TotalFilas
    End Function
End Class
