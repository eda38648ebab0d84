' Reads conceptos_ventas_variables as a list. MaximoValor returns the highest id, and
' getConceptosVentasVariables_DataSet returns the rows under display names. As in the other list
' classes, each query replaces the shared conPostgreSQL object. The cursor helpers act on the last
' query run through it.
Imports ClasesConexionGestionIntegral

Public Class clsConceptos_Ventas_Variables
    Private query As String

    Public Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT MAX(id_concepto_venta_variable) AS ""idCVV"" FROM conceptos_ventas_variables"

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        ' The alias is quoted so its mixed case matches the name passed to getCampo.
        Return conPostgreSQL.getCampo("idCVV")
    End Function

    Public Function getConceptosVentasVariables_DataSet(ByVal boolSoloActivos As Boolean) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT id_concepto_venta_variable AS ""ID"", "
        query = query & "des_concepto_venta_variable AS ""Concepto"", "
        query = query & "imp_neto_concepto_venta_variable AS ""Importe"", "
        query = query & "es_activo AS ""Activo"" "
        query = query & "FROM conceptos_ventas_variables "
        ' When boolSoloActivos is False there is no WHERE clause, so active and inactive concepts
        ' are both listed, ordered by description.
        If boolSoloActivos Then
            query = query & "WHERE es_activo = True "
        End If
        query = query & "ORDER BY des_concepto_venta_variable"

        getConceptosVentasVariables_DataSet = conPostgreSQL.consultas_DataSet(query)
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

    Public Function CantidadRegistros() As Int64
        CantidadRegistros = conPostgreSQL.TotalFilas
    End Function
End Class
