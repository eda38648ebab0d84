' Reads the links between purchase comprobante items and purchase concepts, joined to each
' concept's description. getConceptos_x_Items_Comprobantes_Compras loads the rows into
' conPostgreSQL and closes the connection. The caller then walks them with primero, siguiente and
' estaVacio, and reads the current id with getid_concepto_x_item_comprobante_compra. The DataSet
' variant runs the same query but hands back all rows at once instead of leaving a cursor.
Imports ClasesConexionGestionIntegral
Public Class clsConceptos_x_Items_Comprobantes_Compras
    Dim query As String


    Public Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")
        ' The alias equals the column name, so getid_concepto_x_item_comprobante_compra can also
        ' read this maximum. MAX yields NULL on an empty table.
        query = "SELECT MAX(id_concepto_x_item_comprobante_compra) AS id_concepto_x_item_comprobante_compra FROM Conceptos_x_Items_Comprobantes_Compras"
        Call conPostgreSQL.consultas(query)
        Call conPostgreSQL.closeConection()
        Return conPostgreSQL.getCampo("id_concepto_x_item_comprobante_compra")
    End Function


    Public Sub getConceptos_x_Items_Comprobantes_Compras()

        conPostgreSQL = New clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")
        query = "SELECT cicc.id_concepto_x_item_comprobante_compra, "
        query += "cicc.fk_id_concepto_compra, "
        query += "cicc.fk_id_item_comprobante_compra, "
        query += "cc.des_concepto_compra "
        query += "FROM Conceptos_x_Items_Comprobantes_Compras AS cicc, "
        query += "Conceptos_Compras AS cc "
        ' The comma join with this condition is an inner join. A link whose fk_id_concepto_compra
        ' matches no concept is left out of the result.
        query += "WHERE cicc.fk_id_concepto_compra = cc.id_concepto_compra "

        ' Rows stay in conPostgreSQL after closeConection so that the cursor methods below can
        ' walk them.
        Call conPostgreSQL.consultas(query)
        Call conPostgreSQL.closeConection()

    End Sub


    Public Function getConceptos_x_Items_Comprobantes_Compras_DataSet() As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")
        query = "SELECT cicc.id_concepto_x_item_comprobante_compra, "
        query += "cicc.fk_id_concepto_compra, "
        query += "cicc.fk_id_item_comprobante_compra, "
        query += "cc.des_concepto_compra "
        query += "FROM Conceptos_x_Items_Comprobantes_Compras AS cicc, "
        query += "Conceptos_Compras AS cc "
        query += "WHERE cicc.fk_id_concepto_compra = cc.id_concepto_compra "

        getConceptos_x_Items_Comprobantes_Compras_DataSet = conPostgreSQL.consultas_DataSet(query)
        Call conPostgreSQL.closeConection()
    End Function


    Public Function getid_concepto_x_item_comprobante_compra() As Long
        ' Reads the current row of the last query and converts the field to Long.
        getid_concepto_x_item_comprobante_compra = conPostgreSQL.getCampo("id_concepto_x_item_comprobante_compra")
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
        ' Reports the row count of whatever result conPostgreSQL last held, not just this class's
        ' query.
        CantidadRegistros = conPostgreSQL.TotalFilas
    End Function

End Class
