' Reads the productos_costos_comparativos history through the shared conPostgreSQL object. Each
' query method assigns a new connection, runs one SELECT and closes it. The cursor helpers then
' work on whichever object was assigned last. One method gives the cost history of a single
' product. Another lists products whose costs were recorded within a date range, filtered by rubro
' and marca, and MaximoValor returns the highest id.
Imports ClasesConexionGestionIntegral

Public Class clsProductos_Costos_Comparativos

    Dim query As String

    Public Sub New()

    End Sub

    ''' <summary>
    ''' The value is read after closing the connection. On an empty table MAX yields NULL, and the
    ''' string is whatever getCampo returns for it.
    ''' </summary>
    Public Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT MAX(id_producto_costo_comparativo) AS ""idIP"" FROM productos_costos_comparativos"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        MaximoValor = conPostgreSQL.getCampo("idIP")
    End Function

    ''' <summary>
    ''' One product's recorded costs, newest first, with the name of the operario who recorded each
    ''' one. A cost whose operario or product row is missing is left out by the implicit joins.
    ''' </summary>
    Public Function getProductosCostosComparativos_DataSet(ByVal idP As Long) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT pcc.id_producto_costo_comparativo AS ""ID"", "
        query &= "pcc.fec_producto_costo_comparativo AS ""Fecha"", "
        query &= "p.des_producto AS ""Detalle"", "
        query &= "pcc.imp_producto_costo_comparativo AS ""Costo"", "
        query &= "o.des_operario AS ""Usuario"" "
        query &= "FROM productos_costos_comparativos pcc, "
        query &= "operarios o, "
        query &= "productos p "
        query &= "WHERE pcc.fk_id_producto = p.id_producto "
        query &= "AND pcc.fk_id_operario = o.id_operario "
        query &= "AND pcc.fk_id_producto = " & idP & " "
        query &= "ORDER BY pcc.fec_producto_costo_comparativo DESC"

        getProductosCostosComparativos_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns the current product data, not the comparative costs, for products with at least one
    ''' cost record in the range. A rubro or marca of 0 means no filter on it.
    ''' </summary>
    Public Function getProductosCostosComparativosVariacion_DataSet(ByVal fechaDesde As String, ByVal fechaHasta As String, Optional ByVal idRubro As Long = 0, Optional ByVal idMarca As Long = 0) As DataSet
        ' CDate parses with the current culture. Widening to 00:00:00 and 23:59:59 makes BETWEEN
        ' cover both whole days, so a range from day D to D includes every time on D.
        fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT p.id_producto AS ""ID"", "
        query &= "p.cod_producto AS ""Código"", "
        query &= "p.des_producto AS ""Detalle"", "
        query &= "p.costo_producto AS ""Costo"", "
        query &= "m.des_moneda AS ""Moneda Costo"", "
        query &= "p.porc_iva_producto AS ""IVA"", "
        query &= "pr.des_producto_rubro AS ""Rubro"", "
        query &= "pr.porc_precio_producto_rubro AS ""% Rubro"", "
        query &= "pm.des_producto_marca AS ""Marca"", "
        query &= "pm.porc_precio_producto_marca AS ""% Marca"", "
        query &= "p.pre_producto AS ""Presentación"" "
        ' Unquoted names such as Productos and Monedas fold to lowercase in PostgreSQL, so they
        ' match the lowercase tables.
        query &= "FROM Productos p, "
        query &= "Monedas AS m, "
        query &= "productos_marcas AS pm, "
        query &= "productos_rubros AS pr "
        query &= "WHERE p.fk_id_producto_rubro = pr.id_producto_rubro "
        query &= "AND p.fk_id_producto_marca = pm.id_producto_marca "
        query &= "AND p.fk_id_moneda = m.id_moneda "
        If idRubro <> 0 Then
            query &= "AND p.fk_id_producto_rubro = " & idRubro & " "
        End If
        If idMarca <> 0 Then
            query &= "AND p.fk_id_producto_marca = " & idMarca & " "
        End If
        ' DISTINCT in the subquery keeps each product to one match however many cost rows it has
        ' in the range.
        query &= "AND p.id_producto IN "
        query &= "(SELECT DISTINCT pcc.fk_id_producto FROM Productos_Costos_Comparativos pcc "
        query &= "WHERE pcc.fec_producto_costo_comparativo BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "

        getProductosCostosComparativosVariacion_DataSet = conPostgreSQL.consultas_DataSet(query)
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
