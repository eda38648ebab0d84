' Runs queries over the whole Productos_x_Items_Presupuestos table through conPostgreSQL, a
' connection object declared outside the class that each query method replaces. MaximoValor
' returns the highest link id, and the DataSet method returns all links joined with their
' products. The navigation methods step through whatever result conPostgreSQL last holds.
Option Strict Off

Public Class clsProductos_x_Items_Presupuestos

    Private query As String
    ''' <summary>
    ''' Devuelve el mayor identificador de producto_x_item_presupuesto
    ''' </summary>
    Public Function MaximoValor() As String


        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' MAX returns a single row; on an empty table its value is NULL, and whatever getCampo
        ' yields is converted implicitly to the String return type.
        query = "SELECT MAX(id_producto_x_item_presupuesto) AS idProductoItemPresupuesto FROM Productos_x_Items_Presupuestos"
        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        Return conPostgreSQL.getCampo("idProductoItemPresupuesto")

    End Function
    ''' <summary>
    ''' Permite obtener los productos con un dataset
    ''' </summary>
    Public Function getProductos_x_Items_Presupuestos_DataSet() As DataSet


        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT pip.id_producto_x_item_presupuesto, "
        query = query & "pip.fk_id_producto, "
        query = query & "pip.fk_id_item_presupuesto, "
        query = query & "p.des_producto, "
        query = query & "p.cod_producto "
        query = query & "FROM Productos_x_Items_Presupuestos AS pip, "
        query = query & "Productos AS p "
        ' Inner join: links whose product row is missing are left out of the DataSet.
        query = query & "WHERE pip.fk_id_producto = p.id_producto "

        getProductos_x_Items_Presupuestos_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Obtiene el identificador del recordset
    ''' </summary>
    Public Function getid_producto_x_item_presupuesto() As Long
        ' Reads the column from the current row of the last result run through conPostgreSQL,
        ' converted implicitly to Long.
        getid_producto_x_item_presupuesto = conPostgreSQL.getCampo("id_producto_x_item_presupuesto")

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
