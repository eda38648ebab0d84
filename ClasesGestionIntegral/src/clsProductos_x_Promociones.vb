' Reads productos_x_promociones, which links products to promotions with a net amount, a quantity
' and a note. Each query creates and closes its own clsConectarPostgreSQL in conPostgreSQL.
Imports ClasesConexionGestionIntegral

Public Class clsProductos_x_Promociones

    Private query As String
    Private util As New clsUtilidades

    ''' <summary>Devuelve el valor máximo de la columna id_producto_x_promocion</summary>
    ''' <returns>valor máximo de la columna id_producto_x_promocion</returns>
    Public Function MaximoValor() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' On an empty table MAX is NULL, and getCampo is read after the connection is closed.
        query = "SELECT MAX(id_producto_x_promocion) AS ""idPP"" FROM productos_x_promociones"

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        Return conPostgreSQL.getCampo("idPP")

    End Function

    ''' <summary>
    ''' The promotion id comes first in the parameter list, so a single positional argument filters
    ''' by promotion. Either id left at Nothing is 0 and adds no filter. Example: idPromocion 2
    ''' alone returns every product in promotion 2, and adding idProducto 9 leaves only that
    ''' product's line.
    ''' </summary>
    Public Function getProductos_x_Promociones_DataSet(Optional ByVal idPromocion As Long = Nothing, Optional ByVal idProducto As Long = Nothing) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT pp.id_producto_x_promocion AS ""ID"", "
        query = query & "p.cod_producto AS ""Código"", "
        query = query & "p.des_producto AS ""Detalle"", "
        query = query & "pp.fk_id_producto AS ""IDProducto"", "
        query = query & "pp.imp_neto_producto_x_promocion AS ""$ Neto"", "
        query = query & "pp.can_producto_x_promocion AS ""Cantidad"", "
        query = query & "pp.obs_producto_x_promocion AS ""Obs."", "
        query = query & "pp.fk_id_promocion AS ""IDPromocion"", "
        query = query & "pro.des_promocion AS ""Promoción"" "
        query = query & "FROM productos_x_promociones pp, "
        query = query & "promociones pro, "
        query = query & "productos p "
        query = query & "WHERE pp.fk_id_producto = p.id_producto "
        ' SQL keywords are case-insensitive, so this And works like the other AND clauses.
        query = query & "And pp.fk_id_promocion = pro.id_promocion "

        If idProducto <> Nothing Then
            query = query & "AND pp.fk_id_producto = " & idProducto & " "
        End If

        If idPromocion <> Nothing Then
            query = query & "AND pp.fk_id_promocion = " & idPromocion & " "
        End If

        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

        Return ds

    End Function

    Public Sub New()

    End Sub

End Class
