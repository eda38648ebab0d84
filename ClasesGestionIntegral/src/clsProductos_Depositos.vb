' Reads productos_depositos as a whole: it gives the highest id and a DataSet of all rows for
' display, plus cursor helpers over conPostgreSQL. The cursor helpers create no connection, so
' they act on the result left by the last method that assigned conPostgreSQL.
Imports ClasesConexionGestionIntegral

Public Class clsProductos_Depositos

    Dim query As String

    Public Function MaximoValor() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT MAX(id_producto_deposito) AS idDepositoProducto FROM productos_depositos"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        ' The value is read after the connection is closed; MAX yields NULL when the table is
        ' empty.
        MaximoValor = conPostgreSQL.getCampo("idDepositoProducto")

    End Function

    Public Function getDepositos_Productos_DataSet() As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' The quoted aliases keep the display headers' case, accents and spaces, and the rows come
        ' sorted by description.
        query = "SELECT pd.id_producto_deposito AS ""ID"", "
        query = query & "pd.des_producto_deposito AS ""Descripción"", "
        query = query & "pd.es_predeterminado_produccion AS ""Producc."", "
        query = query & "pd.es_predeterminado_materia_prima AS ""M. Prima"" "
        query = query & "FROM productos_depositos pd "
        query = query & "ORDER BY pd.des_producto_deposito "

        getDepositos_Productos_DataSet = conPostgreSQL.consultas_DataSet(query)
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
