' Reads the conceptos_ventas_estandares table as a whole, returning either the highest id or an
' ID/Concepto DataSet sorted by description. The cursor methods act on whatever result
' conPostgreSQL currently holds, which is the last query run through it by any class.
Imports ClasesConexionGestionIntegral

Public Class clsConceptos_Ventas_Estandares

    Private query As String

    ''' <summary>
    ''' Returns the largest stored id. MAX gives NULL when the table is empty.
    ''' </summary>
    Public Function MaximoValor() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT MAX(id_concepto_venta_estandar) AS idConceptoVentaEstandar FROM conceptos_ventas_estandares"
        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        MaximoValor = conPostgreSQL.getCampo("idConceptoVentaEstandar")

    End Function

    Public Function getConceptosVentasEstandares_DataSet() As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' The double-quoted aliases keep the column headers as ID and Concepto, with their case
        ' preserved.
        query = "SELECT id_concepto_venta_estandar AS ""ID"", "
        query &= "des_concepto_venta_estandar AS ""Concepto"" "
        query &= "FROM conceptos_ventas_estandares "
        query &= "ORDER BY des_concepto_venta_estandar"

        getConceptosVentasEstandares_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

    End Function

    Public Function siguiente() As Boolean
        siguiente = conPostgreSQL.Siguiente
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
