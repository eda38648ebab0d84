' Reads productos_stock_depositos, where each row pairs a product with a deposit and holds a
' minimum and an ideal stock level. MaximoValor and getProductosStockDepositos_DataSet each put a
' new clsConectarPostgreSQL in conPostgreSQL, run one query and close it. siguiente, estaVacio,
' primero and CantidadRegistros delegate to whatever object conPostgreSQL holds at that moment, so
' they rely on a query having set it first.
Imports ClasesConexionGestionIntegral

Public Class clsProductos_Stocks_Depositos

    Private query As String
    Private util As New clsUtilidades

    ''' <summary>
    ''' MAX returns a single row; on an empty table its value is NULL. getCampo reads it after the
    ''' connection is closed.
    ''' </summary>
    Public Function MaximoValor() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT MAX(id_producto_stock_deposito) AS ""idPSD"" FROM productos_stock_depositos"

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        Return conPostgreSQL.getCampo("idPSD")

    End Function

    ''' <summary>
    ''' The comma joins keep only stock rows whose product and deposit both exist. Either id left at
    ''' Nothing is 0 and adds no filter. Example: idProducto 12 with no deposit returns product 12's
    ''' rows in every deposit, and adding idDeposito 4 narrows this to one pairing.
    ''' </summary>
    Public Function getProductosStockDepositos_DataSet(Optional ByVal idProducto As Long = Nothing, Optional ByVal idDeposito As Long = Nothing) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' The double-quoted aliases keep their capitals and accented letters in the column names
        ' of the returned DataSet.
        query = "SELECT psd.id_producto_stock_deposito AS ""ID"", "
        query = query & "psd.stock_minimo_deposito AS ""Mínimo"", "
        query = query & "psd.stock_ideal_deposito AS ""Ideal"", "
        query = query & "psd.fk_id_producto AS ""IDProducto"", "
        query = query & "p.cod_producto AS ""Código"", "
        query = query & "p.des_producto AS ""Detalle"", "
        query = query & "psd.fk_id_producto_deposito AS ""IDDeposito"", "
        query = query & "pd.des_producto_deposito AS ""Depósito"" "
        query = query & "FROM productos_stock_depositos psd, "
        query = query & "productos p, "
        query = query & "productos_depositos pd "
        query = query & "WHERE psd.fk_id_producto = p.id_producto "
        query = query & "AND psd.fk_id_producto_deposito = pd.id_producto_deposito "

        If idDeposito <> Nothing Then
            query = query & "AND psd.fk_id_producto_deposito = " & idDeposito & " "
        End If

        If idProducto <> Nothing Then
            query = query & "AND psd.fk_id_producto = " & idProducto & " "
        End If

        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

        Return ds

    End Function

    ''' <summary>
    ''' Cursor helpers over the shared conPostgreSQL object. The DataSet method does not feed them,
    ''' because it returns its rows as a separate object.
    ''' </summary>
    Public Function siguiente() As Boolean
        Return conPostgreSQL.Siguiente
    End Function

    Public Function estaVacio() As Boolean
        Return conPostgreSQL.estaVacio
    End Function

    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub

    Public Function CantidadRegistros() As Long
        Return conPostgreSQL.TotalFilas()
    End Function

    Public Sub New()

    End Sub
End Class
