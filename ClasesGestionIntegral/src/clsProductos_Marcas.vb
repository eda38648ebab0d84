' Lists product brands for display through the shared conPostgreSQL connection variable.
' MaximoValor and the two DataSet methods each create and open a fresh connection, run one query
' and close it. The remaining methods move through or count whatever result conPostgreSQL
' currently holds.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports ClasesConexionGestionIntegral
Imports ClasesGestionIntegral.mdlClasesSistema

Public Class clsProductos_Marcas
    Private query As String

    ''' <summary>
    ''' Returns the highest id as text, read from the single row that MAX produces.
    ''' </summary>
    Public Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT MAX(id_producto_marca) AS ""idMarcaProducto"" FROM productos_marcas"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        MaximoValor = conPostgreSQL.getCampo("idMarcaProducto")
    End Function
    ''' <summary>
    ''' strConnectionString is passed straight to openConection, and the default empty string is
    ''' what every other method here passes.
    ''' </summary>
    Public Function getMarcas_Productos_DataSet(Optional ByVal strConnectionString As String = "") As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection(strConnectionString)

        ' Quoted aliases keep the headers' case and accent exactly as written, since PostgreSQL
        ' folds unquoted names to lower case.
        query = "SELECT pm.id_producto_marca AS ""ID"", "
        query += "pm.des_producto_marca AS ""Descripción"", "
        query += "pm.porc_precio_producto_marca AS ""Porcentaje"" "

        query += "FROM productos_marcas pm "

        query += "ORDER BY pm.des_producto_marca "

        getMarcas_Productos_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    Public Function getMarcas_Productos_EnCarroCompras_DataSet() As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT pm.id_producto_marca AS ""ID"", "
        query += "pm.des_producto_marca AS ""Descripción"", "
        query += "pm.porc_precio_producto_marca AS ""Porcentaje"" "

        query += "FROM productos_marcas pm "

        ' Keeps only brands that have at least one product flagged incluir_en_carro_compras.
        query += "WHERE pm.id_producto_marca IN (SELECT fk_id_producto_marca FROM productos WHERE incluir_en_carro_compras = True) "

        query += "ORDER BY pm.des_producto_marca "

        getMarcas_Productos_EnCarroCompras_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' These cursor helpers act on conPostgreSQL as it was last assigned, and any class using that
    ''' variable may have replaced it. They only reflect this instance's data right after one of its
    ''' own queries.
    ''' </summary>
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
