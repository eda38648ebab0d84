' Runs read-only queries on Conceptos_Ventas, each with its own new connection in conPostgreSQL
' that is opened and closed around the query. The three DataSet methods return distinct
' descriptions sorted alphabetically under a column named Concepto. The remitos and pedidos
' variants keep only concepts that some remito item or pedido item refers to. The cursor methods
' below open nothing and act on whatever result the last query left in conPostgreSQL.
Imports ClasesConexionGestionIntegral
Public Class clsConceptos_Ventas
    Dim query As String

    Public Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")
        ' On an empty table MAX returns NULL. The field is read after closeConection, from the
        ' result that consultas stored.
        query = "SELECT MAX(id_concepto_venta) AS id_concepto_venta FROM Conceptos_Ventas"
        Call conPostgreSQL.consultas(query)
        Call conPostgreSQL.closeConection()
        Return conPostgreSQL.getCampo("id_concepto_venta")
    End Function

    Public Function getDescripciones_de_Conceptos_Ventas_DataSet() As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")
        ' The quoted alias keeps the capital C in the column name, because PostgreSQL lowercases
        ' unquoted names.
        query = "SELECT DISTINCT cv.des_concepto_venta AS ""Concepto"" "
        query += "FROM Conceptos_Ventas cv "
        query += "ORDER BY cv.des_concepto_venta "

        getDescripciones_de_Conceptos_Ventas_DataSet = conPostgreSQL.consultas_DataSet(query)
        Call conPostgreSQL.closeConection()
    End Function

    Public Function getDescripciones_de_Conceptos_Remitos_DataSet() As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")
        query = "SELECT DISTINCT cv.des_concepto_venta AS ""Concepto"" "
        query += "FROM Conceptos_Ventas cv "
        query += "WHERE cv.id_concepto_venta IN "
        ' IN keeps a concept if at least one remito item row uses it. A concept used by ten items
        ' still appears once, because of DISTINCT.
        query += "(SELECT cirv.fk_id_concepto_venta FROM conceptos_x_items_remitos_ventas cirv) "
        query += "ORDER BY cv.des_concepto_venta "

        getDescripciones_de_Conceptos_Remitos_DataSet = conPostgreSQL.consultas_DataSet(query)
        Call conPostgreSQL.closeConection()
    End Function

    Public Function getDescripciones_de_Conceptos_Pedidos_DataSet() As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")
        query = "SELECT DISTINCT cv.des_concepto_venta AS ""Concepto"" "
        query += "FROM Conceptos_Ventas cv "
        query += "WHERE cv.id_concepto_venta IN "
        ' Same filter as the remitos list, but checked against pedido item rows instead.
        query += "(SELECT cip.fk_id_concepto_venta FROM conceptos_x_items_pedidos cip) "
        query += "ORDER BY cv.des_concepto_venta "

        getDescripciones_de_Conceptos_Pedidos_DataSet = conPostgreSQL.consultas_DataSet(query)
        Call conPostgreSQL.closeConection()
    End Function


    ''' <summary>
    ''' This and the next three methods only move over or measure the last result held by
    ''' conPostgreSQL, so run a query first.
    ''' </summary>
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
