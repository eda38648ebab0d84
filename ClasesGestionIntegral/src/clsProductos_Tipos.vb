' Reads productos_tipos, the product categories with three boolean flags for compras, ventas and
' materia prima. Queries go through a new clsConectarPostgreSQL placed in conPostgreSQL, and the
' cursor helpers act on whatever object that variable holds.
Imports ClasesConexionGestionIntegral

Public Class clsProductos_Tipos

    Dim query As String

    ''' <summary>
    ''' On an empty table, MAX gives NULL.
    ''' </summary>
    Public Function MaximoValor() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT MAX(id_producto_tipo) AS ""idTipoProducto"" FROM productos_tipos"

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        Return conPostgreSQL.getCampo("idTipoProducto")

    End Function

    ''' <summary>
    ''' Each argument left empty adds no filter. Otherwise CBool converts it: "True" or "False" in
    ''' any case, or a number, where "0" gives False and any other number True. Other text throws
    ''' InvalidCastException. The Boolean is concatenated as True or False, which PostgreSQL accepts
    ''' as a boolean literal.
    ''' </summary>
    Public Function getTipos_Productos_DataSet(Optional ByVal strIncluirVentas As String = "", Optional ByVal strIncluirCompras As String = "", Optional ByVal strIncluirMateriaPrima As String = "") As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT pr.id_producto_tipo AS ""ID"", "
        query = query & "pr.des_producto_tipo AS ""Descripción"", "
        query = query & "pr.incluir_compras AS ""Compras"", "
        query = query & "pr.incluir_ventas AS ""Ventas"", "
        query = query & "pr.es_materia_prima AS ""Materia Prima"" "
        query = query & "FROM productos_tipos pr "
        ' The always-true condition lets every optional filter begin with AND, whichever ones are
        ' present.
        query = query & "WHERE 1=1 "
        If strIncluirCompras <> "" Then
            query = query & "AND pr.incluir_compras = " & CBool(strIncluirCompras) & " "
        End If
        If strIncluirVentas <> "" Then
            query = query & "AND pr.incluir_ventas = " & CBool(strIncluirVentas) & " "
        End If
        If strIncluirMateriaPrima <> "" Then
            query = query & "AND pr.es_materia_prima = " & CBool(strIncluirMateriaPrima) & " "
        End If
        ' Rows come back sorted alphabetically by description.
        query = query & "ORDER BY pr.des_producto_tipo "

        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

        Return ds

    End Function

    ''' <summary>
    ''' Cursor helpers over conPostgreSQL; the DataSet method does not fill them.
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
