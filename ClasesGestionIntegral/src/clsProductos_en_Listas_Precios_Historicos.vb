' Reads productos_en_listas_precios_historicos, which has the same kind of percentage, amount,
' product and operator columns as the live price list table but no detail text. Queries use a new
' clsConectarPostgreSQL placed in conPostgreSQL, and the cursor helpers act on whatever object
' that variable holds.
Imports ClasesConexionGestionIntegral

Public Class clsProductos_en_Listas_Precios_Historicos

    Private query As String
    Private util As New clsUtilidades

    ''' <summary>
    ''' MAX yields NULL on an empty table.
    ''' </summary>
    Public Function MaximoValor() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT MAX(id_producto_en_lista_precio_historico) AS ""idProductoEnListaPrecioHistorico""  FROM productos_en_listas_precios_historicos"

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        Return conPostgreSQL.getCampo("idProductoEnListaPrecioHistorico")

    End Function


    ''' <summary>
    ''' As in the live table query, the unquoted ID alias comes back as lowercase id. Only entries
    ''' whose product and operator exist are returned, in ascending date order, so the oldest price
    ''' change comes first.
    ''' </summary>
    Public Function getProductosEnListasPreciosHistoricos_DataSet(ByVal idProducto As Long) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT plp.id_producto_en_lista_precio_historico AS ID, "
        query = query & "plp.fec_producto_en_lista_precio_historico AS ""Fecha"", "
        query = query & "plp.porc_producto_en_lista_precio_historico AS ""Porcentaje"", "
        query = query & "plp.imp_producto_en_lista_precio_historico AS ""Importe"", "
        query = query & "r.cod_producto AS ""Código"", "
        query = query & "r.des_producto AS ""Descripción"", "
        query = query & "o.des_operario AS ""Usuario"" "
        query = query & "FROM productos_en_listas_precios_historicos plp, "
        query = query & "productos r, "
        query = query & "operarios o "
        query = query & "WHERE plp.fk_id_producto = r.id_producto "
        query = query & "AND plp.fk_id_operario = o.id_operario "
        query = query & "AND plp.fk_id_producto = " & idProducto & " "
        query = query & "ORDER BY plp.fec_producto_en_lista_precio_historico "

        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

        Return ds

    End Function

    ''' <summary>
    ''' Cursor helpers over conPostgreSQL; the DataSet method does not feed them.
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
