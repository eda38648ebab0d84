' Reads the links between sales remito items and sales concepts, joined to each concept's
' description. getConceptos_x_Items_Remitos_Ventas leaves the rows in conPostgreSQL after closing
' the connection. The caller walks them with primero, siguiente and estaVacio, and reads the
' current id with getid_concepto_x_item_remito_venta. The DataSet variant runs the same query and
' returns all rows at once.
Imports ClasesConexionGestionIntegral
Public Class clsConceptos_x_Items_Remitos_Ventas
    Dim query As String


    Public Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")
        ' The alias differs from the column name, so getid_concepto_x_item_remito_venta cannot
        ' read this maximum. An empty table gives NULL.
        query = "SELECT MAX(id_concepto_x_item_remito_venta) AS idConcepto_x_item_remito_venta FROM Conceptos_x_Items_Remitos_Ventas"
        Call conPostgreSQL.consultas(query)
        Call conPostgreSQL.closeConection()
        Return conPostgreSQL.getCampo("idConcepto_x_item_remito_venta")
    End Function


    Public Sub getConceptos_x_Items_Remitos_Ventas()

        conPostgreSQL = New clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")
        query = "SELECT cirv.id_concepto_x_item_remito_venta, "
        query += "cirv.fk_id_concepto_venta, "
        query += "cirv.fk_id_item_remito_venta, "
        query += "cv.des_concepto_venta "
        query += "FROM Conceptos_x_Items_Remitos_Ventas AS cirv, "
        query += "Conceptos_Ventas AS cv "
        ' This condition turns the comma join into an inner join, so links to a missing concept
        ' are dropped.
        query += "WHERE cirv.fk_id_concepto_venta = cv.id_concepto_venta "

        Call conPostgreSQL.consultas(query)
        Call conPostgreSQL.closeConection()

    End Sub


    Public Function getConceptos_x_Items_Remitos_Ventas_DataSet() As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")
        query = "SELECT cirv.id_concepto_x_item_remito_venta, "
        query += "cirv.fk_id_concepto_venta, "
        query += "cirv.fk_id_item_remito_venta, "
        query += "cv.des_concepto_venta "
        query += "FROM Conceptos_x_Items_Remitos_Ventas AS cirv, "
        query += "Conceptos_Ventas AS cv "
        query += "WHERE cirv.fk_id_concepto_venta = cv.id_concepto_venta "

        getConceptos_x_Items_Remitos_Ventas_DataSet = conPostgreSQL.consultas_DataSet(query)
        Call conPostgreSQL.closeConection()
    End Function


    Public Function getid_concepto_x_item_remito_venta() As Long
        ' Reads id_concepto_x_item_remito_venta, which only the listing query above produces.
        getid_concepto_x_item_remito_venta = conPostgreSQL.getCampo("id_concepto_x_item_remito_venta")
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
        ' Counts the rows of whatever result conPostgreSQL last held.
        CantidadRegistros = conPostgreSQL.TotalFilas
    End Function

End Class
