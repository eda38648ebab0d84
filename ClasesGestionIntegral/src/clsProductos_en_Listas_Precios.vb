' Reads productos_en_listas_precios, where each row records a percentage, an amount and a detail
' text for a product, together with the operator who entered it. Each query method puts a new
' clsConectarPostgreSQL in conPostgreSQL, runs one statement and closes it. The cursor helpers at
' the end work on whatever that variable currently holds.
Imports ClasesConexionGestionIntegral

Public Class clsProductos_en_Listas_Precios

    Private query As String
    Private util As New clsUtilidades

    ''' <summary>
    ''' Returns NULL through getCampo when the table has no rows.
    ''' </summary>
    Public Function MaximoValor() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT MAX(id_producto_en_lista_precio) AS ""idProductoEnListaPrecio""  FROM productos_en_listas_precios"

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        Return conPostgreSQL.getCampo("idProductoEnListaPrecio")

    End Function

    ''' <summary>
    ''' The ID alias is unquoted, so PostgreSQL folds it to lowercase id, while the quoted aliases
    ''' keep their case. Code that reads columns by name must use "id". Rows without a matching
    ''' product or operator are dropped, and the rest come back oldest first by date.
    ''' </summary>
    Public Function getProductosEnListasPrecios_DataSet(ByVal idProducto As Long) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT plp.id_producto_en_lista_precio AS ID, "
        query = query & "plp.fec_producto_en_lista_precio AS ""Fecha"", "
        query = query & "plp.porc_producto_en_lista_precio AS ""Porcentaje"", "
        query = query & "plp.imp_producto_en_lista_precio AS ""Importe"", "
        query = query & "plp.des_producto_en_lista_precio AS ""Detalle"", "
        query = query & "r.cod_producto AS ""Código"", "
        query = query & "r.des_producto AS ""Descripción"", "
        query = query & "o.des_operario AS ""Usuario"" "
        query = query & "FROM productos_en_listas_precios plp, "
        query = query & "productos r, "
        query = query & "operarios o "
        query = query & "WHERE plp.fk_id_producto = r.id_producto "
        query = query & "AND plp.fk_id_operario = o.id_operario "
        query = query & "AND plp.fk_id_producto = " & idProducto & " "
        query = query & "ORDER BY plp.fec_producto_en_lista_precio "

        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

        Return ds

    End Function

    ''' <summary>
    ''' Lists each distinct detail text once, in ascending order. If some rows have a NULL detail,
    ''' PostgreSQL returns a single NULL entry, placed last.
    ''' </summary>
    Public Function getDetalles_DataSet() As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT DISTINCT plp.des_producto_en_lista_precio AS ""Detalle"" "
        query = query & "FROM productos_en_listas_precios plp "
        query = query & "ORDER BY plp.des_producto_en_lista_precio "

        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

        Return ds

    End Function


    ''' <summary>
    ''' Cursor helpers over conPostgreSQL; the DataSet methods do not fill them.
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
