' Reads productos_rubros for lists: MaximoValor returns the largest id, two methods return
' DataSets of rubros with display aliases ordered by description, and the rest pass navigation
' calls to conPostgreSQL. Each query method puts a new connection in conPostgreSQL and closes it
' before returning.
Imports ClasesConexionGestionIntegral

Public Class clsProductos_Rubros

    Dim query As String

    Public Function MaximoValor() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' Double quotes keep the alias as idRubroProducto, the exact name passed to getCampo,
        ' since PostgreSQL lowercases unquoted identifiers. MAX over an empty table yields NULL.
        query = "SELECT MAX(id_producto_rubro) AS ""idRubroProducto"" FROM productos_rubros"

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        Return conPostgreSQL.getCampo("idRubroProducto")

    End Function

    Public Function getRubros_Productos_DataSet(Optional ByVal IDMarca As Long = 0, Optional ByVal strConnectionString As String = "") As DataSet

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection(strConnectionString)

        query = "SELECT pr.id_producto_rubro AS ""ID"", "
        query += "pr.des_producto_rubro AS ""Descripción"", "
        query += "pr.porc_precio_producto_rubro AS ""Porcentaje"" "
        query += "FROM productos_rubros pr "

        ' IDMarca 0 lists every rubro; any other value keeps only rubros used by at least one
        ' product whose fk_id_producto_marca equals IDMarca.
        If IDMarca <> 0 Then
            query += "WHERE pr.id_producto_rubro IN "
            query += "(SELECT p.fk_id_producto_rubro FROM Productos AS p "
            query += "WHERE p.fk_id_producto_marca = " & IDMarca & ") "
        End If

        query += "ORDER BY pr.des_producto_rubro "

        Dim DSRubros_Productos As DataSet
        DSRubros_Productos = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

        Return DSRubros_Productos

    End Function

    Public Function getRubros_Productos_EnCarroCompras_DataSet() As DataSet

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT pr.id_producto_rubro AS ""ID"", "
        query += "pr.des_producto_rubro AS ""Descripción"", "
        query += "pr.porc_precio_producto_rubro AS ""Porcentaje"" "
        query += "FROM productos_rubros pr "
        query += "WHERE pr.id_producto_rubro IN (SELECT fk_id_producto_rubro FROM productos WHERE incluir_en_carro_compras = True) "
        query += "ORDER BY pr.des_producto_rubro "

        Dim DSRubros_Productos As DataSet

        DSRubros_Productos = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return DSRubros_Productos

    End Function

    ''' <summary>
    ''' These act on whatever connection conPostgreSQL last held, so they reflect the latest query
    ''' run through it.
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

        Return conPostgreSQL.TotalFilas

    End Function

End Class
