' Lists the concept-to-item links joined with their concept descriptions, and reports the highest
' link id. The DataSet query has no further filter, so it returns all links whose concept row
' exists. The cursor methods and getid_concepto_x_item_presupuesto read from the result
' conPostgreSQL currently holds, so they reflect the last query run through that variable, here or
' in another class.
Imports ClasesConexionGestionIntegral
Public Class clsConceptos_x_Items_Presupuestos
    Private query As String

    Public Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT MAX(id_concepto_x_item_presupuesto) AS idConceptoItemPresupuesto FROM Conceptos_x_Items_Presupuesto"

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        Return conPostgreSQL.getCampo("idConceptoItemPresupuesto")
    End Function

    Public Function getConceptos_x_Items_Presupuestos_DataSet() As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT cip.id_concepto_x_item_presupuesto, "
        query += "cip.fk_id_concepto_presupuesto, "
        query += "cip.fk_id_item_presupuesto, "
        query += "cp.des_concepto_presupuesto "
        query += "FROM Conceptos_x_Items_Presupuesto AS cip, "
        query += "Conceptos_Presupuestos AS cp "
        query += "WHERE cip.fk_id_concepto_presupuesto = cp.id_concepto_presupuesto "

        getConceptos_x_Items_Presupuestos_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    Public Function getid_concepto_x_item_presupuesto() As Long
        ' Reads the id from the current row; siguiente advances to the next row and primero
        ' rewinds to the first, so when walking a result, move the cursor with these between
        ' reads.
        Return conPostgreSQL.getCampo("id_concepto_x_item_presupuesto")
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
