' Reads the links between sales comprobante items and sales concepts, joined to each concept's
' description. getConceptos_x_Items_Comprobantes_Ventas loads the rows into conPostgreSQL and
' closes the connection. The caller then walks them with primero, siguiente and estaVacio, and
' reads the current id with getid_concepto_x_item_comprobante_venta. The DataSet variant runs the
' same query and returns every row at once.
Imports ClasesConexionGestionIntegral
Public Class clsConceptos_x_Items_Comprobantes_Ventas
    Dim query As String


    Public Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")
        ' The alias matches the column name, so getid_concepto_x_item_comprobante_venta can read
        ' this maximum too. An empty table gives NULL.
        query = "SELECT MAX(id_concepto_x_item_comprobante_venta) AS id_concepto_x_item_comprobante_venta FROM Conceptos_x_Items_Comprobantes_Ventas"
        Call conPostgreSQL.consultas(query)
        Call conPostgreSQL.closeConection()
        Return conPostgreSQL.getCampo("id_concepto_x_item_comprobante_venta")
    End Function


    Public Sub getConceptos_x_Items_Comprobantes_Ventas()

        conPostgreSQL = New clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")
        query = "SELECT cicv.id_concepto_x_item_comprobante_venta, "
        query += "cicv.fk_id_concepto_venta, "
        query += "cicv.fk_id_item_comprobante_venta, "
        query += "cv.des_concepto_venta "
        query += "FROM Conceptos_x_Items_Comprobantes_Ventas AS cicv, "
        query += "Conceptos_Ventas AS cv "
        ' This condition makes the comma join an inner join. Links pointing to a missing concept
        ' do not appear.
        query += "WHERE cicv.fk_id_concepto_venta = cv.id_concepto_venta "

        ' After closeConection the rows are walked through the cursor methods, which read
        ' conPostgreSQL.
        Call conPostgreSQL.consultas(query)
        Call conPostgreSQL.closeConection()

    End Sub


    Public Function getConceptos_x_Items_Comprobantes_Ventas_DataSet() As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")
        query = "SELECT cicv.id_concepto_x_item_comprobante_venta, "
        query += "cicv.fk_id_concepto_venta, "
        query += "cicv.fk_id_item_comprobante_venta, "
        query += "cv.des_concepto_venta "
        query += "FROM Conceptos_x_Items_Comprobantes_Ventas AS cicv, "
        query += "Conceptos_Ventas AS cv "
        query += "WHERE cicv.fk_id_concepto_venta = cv.id_concepto_venta "

        getConceptos_x_Items_Comprobantes_Ventas_DataSet = conPostgreSQL.consultas_DataSet(query)
        Call conPostgreSQL.closeConection()
    End Function


    Public Function getid_concepto_x_item_comprobante_venta() As Long
        ' Reads the current row of the last query and converts the field to Long.
        getid_concepto_x_item_comprobante_venta = conPostgreSQL.getCampo("id_concepto_x_item_comprobante_venta")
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
