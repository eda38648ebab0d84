' Reads the links between purchase remito items and purchase concepts, joined to each concept's
' description. getConceptos_x_Items_Remitos_Compras leaves the rows in conPostgreSQL after closing
' the connection. The caller walks them with primero, siguiente and estaVacio, and reads the
' current id with getid_concepto_x_item_remito_compra. The DataSet variant runs the same query and
' returns all rows at once.
Imports ClasesConexionGestionIntegral
Public Class clsConceptos_x_Items_Remitos_Compras
    Dim query As String


    Public Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")
        ' The alias differs from the column name, so the maximum is read only here.
        ' getid_concepto_x_item_remito_compra cannot read it. MAX gives NULL on an empty table.
        query = "SELECT MAX(id_concepto_x_item_remito_compra) AS idConcepto_x_item_remito_compra FROM Conceptos_x_Items_Remitos_Compras"
        Call conPostgreSQL.consultas(query)
        Call conPostgreSQL.closeConection()
        Return conPostgreSQL.getCampo("idConcepto_x_item_remito_compra")
    End Function


    Public Sub getConceptos_x_Items_Remitos_Compras()

        conPostgreSQL = New clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")
        query = "SELECT circ.id_concepto_x_item_remito_compra, "
        query += "circ.fk_id_concepto_compra, "
        query += "circ.fk_id_item_remito_compra, "
        query += "cc.des_concepto_compra "
        query += "FROM Conceptos_x_Items_Remitos_Compras AS circ, "
        query += "Conceptos_Compras AS cc "
        ' The comma join with this condition is an inner join, so links whose concept is missing
        ' are dropped.
        query += "WHERE circ.fk_id_concepto_compra = cc.id_concepto_compra "

        Call conPostgreSQL.consultas(query)
        Call conPostgreSQL.closeConection()

    End Sub


    Public Function getConceptos_x_Items_Remitos_Compras_DataSet() As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")
        query = "SELECT circ.id_concepto_x_item_remito_compra, "
        query += "circ.fk_id_concepto_compra, "
        query += "circ.fk_id_item_remito_compra, "
        query += "cc.des_concepto_compra "
        query += "FROM Conceptos_x_Items_Remitos_Compras AS circ, "
        query += "Conceptos_Compras AS cc "
        query += "WHERE circ.fk_id_concepto_compra = cc.id_concepto_compra "

        getConceptos_x_Items_Remitos_Compras_DataSet = conPostgreSQL.consultas_DataSet(query)
        Call conPostgreSQL.closeConection()
    End Function


    Public Function getid_concepto_x_item_remito_compra() As Long
        ' Reads id_concepto_x_item_remito_compra, a column produced by
        ' getConceptos_x_Items_Remitos_Compras but not by MaximoValor.
        getid_concepto_x_item_remito_compra = conPostgreSQL.getCampo("id_concepto_x_item_remito_compra")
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
