' Lists, for one product, its stock in each depot as a DataSet through the shared conPostgreSQL
' object. The query opens and closes its own connection, and the cursor helpers delegate to
' whichever object was assigned last.
Imports ClasesConexionGestionIntegral

Public Class clsProductos_Stocks

    Dim query As String

    Public Sub New()

    End Sub

    ''' <summary>
    ''' A stock row whose depot is missing is dropped by the join. An id with no stock rows gives an
    ''' empty table.
    ''' </summary>
    Public Function getProductosStocks_DataSet(ByVal idP As Long) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT ps.id_producto_stock AS ""ID"", "
        query &= "pd.des_producto_deposito AS ""Depósito"", "
        query &= "ps.stock_producto AS ""Stock"" "
        query &= "FROM productos_stocks ps, "
        query &= "productos_depositos pd, "
        query &= "productos p "
        query &= "WHERE ps.fk_id_producto = p.id_producto "
        query &= "AND ps.fk_id_producto_deposito = pd.id_producto_deposito "
        query &= "AND ps.fk_id_producto = " & idP & " "

        getProductosStocks_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    Public Function siguiente() As Boolean
        siguiente = conPostgreSQL.Siguiente()
    End Function

    Public Function estaVacio() As Boolean
        estaVacio = conPostgreSQL.estaVacio()
    End Function

    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub

    Public Function CantidadRegistros() As Long
        CantidadRegistros = conPostgreSQL.TotalFilas
    End Function

End Class
