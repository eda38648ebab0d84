' Reads supplier cost prices for products from Productos_Costos_Por_Proveedor, joined to
' proveedores, operarios and productos, and returns them as DataSets whose column aliases are
' display captions. Each detail query also derives a net cost by applying the supplier's stepped
' discount percentage to the unit cost. Every method assigns a new connection to the shared
' mdlClasesSistema.conPostgreSQL, opens it, runs one query and closes it, and MaximoValor reads
' its single value from that shared object after closing. Optional filters are appended to the
' WHERE clause only when given, with empty text and zero meaning no filter.
Imports ClasesConexionGestionIntegral
Public Class clsProductos_Costos_Por_Proveedor

#Region "Declaraciones"
    Dim query As String
#End Region

#Region "Constructor"
    Public Sub New()
    End Sub
#End Region

#Region "Operaciones"
    ''' <summary>
    ''' Returns the highest id in the table as text. The alias is double-quoted so PostgreSQL keeps
    ''' its mixed case and getCampo can find it under idPCPP.
    ''' </summary>
    Public Function MaximoValor() As String
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT MAX(id_producto_costo_por_proveedor) AS ""idPCPP"" FROM Productos_Costos_Por_Proveedor"
        mdlClasesSistema.conPostgreSQL.consultas(query)
        mdlClasesSistema.conPostgreSQL.closeConection()

        MaximoValor = mdlClasesSistema.conPostgreSQL.getCampo("idPCPP")
    End Function

    ''' <summary>
    ''' Lists every cost row of one product, cheapest unit cost first. A call with a single Long
    ''' argument picks this overload over the all-optional one, whose first parameter is a String.
    ''' </summary>
    Public Function getProductos_Costos_Por_Proveedor_DataSet(ByVal idProducto As Long) As DataSet
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT pcpp.id_producto_costo_por_proveedor AS ""ID"", "
        query += "prov.raz_soc_proveedor AS ""Proveedor"", "
        query += "pcpp.cod_producto_costo_por_proveedor AS ""Código Proveedor"", "
        query += "pcpp.costo_unit_producto_costo_por_proveedor AS ""$ Costo Unit."", "
        query += "prov.porc_bon_total_escalonado_proveedor AS ""% Bonif. Escalonada"", "
        ' Net cost is the unit cost minus that percentage of itself: a unit cost of 200 with 15
        ' percent gives 200 - 15*200/100 = 170. If either value is NULL, the result is NULL.
        query += "pcpp.costo_unit_producto_costo_por_proveedor - (prov.porc_bon_total_escalonado_proveedor * pcpp.costo_unit_producto_costo_por_proveedor / 100) AS ""$ Costo Total"", "
        query += "pcpp.fec_vig_producto_costo_por_proveedor AS ""Vigencia"", "
        query += "pcpp.obs_producto_costo_por_proveedor AS ""Observaciones"", "
        query += "pcpp.es_activo AS ""Activo"", "
        query += "pcpp.des_producto_costo_por_proveedor AS ""Detalle Proveedor"", "
        query += "o.des_operario AS ""Usuario"" "
        query += "FROM Productos_Costos_Por_Proveedor pcpp, "
        query += "proveedores prov, "
        query += "operarios o, "
        query += "productos p "
        ' The join through productos p only requires the product to exist, since no column of p is
        ' selected.
        query += "WHERE pcpp.fk_id_producto = p.id_producto "
        query += "AND pcpp.fk_id_proveedor = prov.id_proveedor "
        query += "AND pcpp.fk_id_operario = o.id_operario "
        query += "AND pcpp.fk_id_producto = " & idProducto & " "
        query += "ORDER BY pcpp.costo_unit_producto_costo_por_proveedor ASC"
        Dim dtsDataSet As DataSet = mdlClasesSistema.conPostgreSQL.consultas_DataSet(query)

        mdlClasesSistema.conPostgreSQL.closeConection()

        Return dtsDataSet
    End Function

    ''' <summary>
    ''' Searches cost rows across all products with optional filters, newest validity date first.
    ''' Stock and Pedido are constant columns, so every row carries 0.0 there.
    ''' </summary>
    Public Function getProductos_Costos_Por_Proveedor_DataSet(Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal FiltroProveedor As String = "", Optional ByVal idRubro As Long = 0, Optional ByVal idMarca As Long = 0, Optional ByVal FiltroProducto As String = "", Optional ByVal strEsActivo As String = "") As DataSet
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT pcpp.id_producto_costo_por_proveedor AS ""IDPCP"", "
        query += "p.id_producto AS ""ID"", "
        query += "prov.id_proveedor AS ""IDProveedor"", "
        query += "p.cod_producto AS ""Código"", "
        query += "p.des_producto AS ""Detalle"", "
        query += "pm.des_producto_marca AS ""Marca"", "
        query += "pr.des_producto_rubro AS ""Rubro"", "
        query += "prov.raz_soc_proveedor AS ""Proveedor"", "
        query += "pcpp.cod_producto_costo_por_proveedor AS ""Código Proveedor"", "
        query += "pcpp.des_producto_costo_por_proveedor AS ""Detalle Proveedor"", "
        query += "pcpp.costo_unit_producto_costo_por_proveedor AS ""$ Costo Unit."", "
        query += "0.0 AS ""Stock"", "
        query += "0.0 AS ""Pedido"", "
        query += "prov.porc_bon_total_escalonado_proveedor AS ""% Bonif. Escalonada"", "
        query += "pcpp.costo_unit_producto_costo_por_proveedor - (prov.porc_bon_total_escalonado_proveedor * pcpp.costo_unit_producto_costo_por_proveedor / 100) AS ""$ Costo Total"", "
        query += "pcpp.fec_vig_producto_costo_por_proveedor AS ""Vigencia"", "
        query += "pcpp.obs_producto_costo_por_proveedor AS ""Observaciones"", "
        query += "pcpp.es_activo AS ""Activo"", "
        query += "o.des_operario AS ""Usuario"" "
        query += "FROM Productos_Costos_Por_Proveedor pcpp, "
        query += "proveedores prov, "
        query += "operarios o, "
        query += "productos p, "
        query += "productos_marcas AS pm, "
        query += "productos_rubros AS pr "
        query += "WHERE p.fk_id_producto_rubro = pr.id_producto_rubro "
        query += "AND p.fk_id_producto_marca = pm.id_producto_marca "
        query += "AND pcpp.fk_id_producto = p.id_producto "
        query += "AND pcpp.fk_id_proveedor = prov.id_proveedor "
        query += "AND pcpp.fk_id_operario = o.id_operario "
        ' CBool turns text such as "True" or "False" into a Boolean, which concatenates back as
        ' True or False, a literal PostgreSQL accepts. Text that CBool cannot read throws
        ' InvalidCastException before the query runs.
        If strEsActivo <> "" Then
            query += "AND pcpp.es_activo = " & CBool(strEsActivo) & " "
        End If
        ' Zero is the "all" value for rubro and marca, so id 0 itself can never be filtered on.
        If idRubro <> 0 Then
            query += "AND p.fk_id_producto_rubro = " & idRubro & " "
        End If
        If idMarca <> 0 Then
            query += "AND p.fk_id_producto_marca = " & idMarca & " "
        End If
        If FiltroProducto <> "" Then
            ' Doubling single quotes keeps the user text inside the SQL literal, and the
            ' surrounding percent signs let ILIKE match it anywhere, ignoring case: o'ring becomes
            ' %o''ring%. Percent and underscore typed by the user keep their wildcard meaning.
            FiltroProducto = "%" & Replace(FiltroProducto, "'", "''") & "%"
            query += "AND ((p.des_producto ILIKE '" & FiltroProducto & "') "
            query += "OR (p.cod_producto ILIKE '" & FiltroProducto & "') "
            query += "OR (pcpp.cod_producto_costo_por_proveedor ILIKE '" & FiltroProducto & "') "
            query += "OR (pcpp.des_producto_costo_por_proveedor ILIKE '" & FiltroProducto & "')) "
        End If
        If FiltroProveedor <> "" Then
            ' The supplier text is matched against either raz_soc_proveedor or nom_fan_proveedor.
            FiltroProveedor = "%" & Replace(FiltroProveedor, "'", "''") & "%"
            query += "AND ((prov.raz_soc_proveedor ILIKE '" & FiltroProveedor & "') "
            query += "OR (prov.nom_fan_proveedor ILIKE '" & FiltroProveedor & "')) "
        End If
        ' The range applies only when both dates are given, and one alone is ignored. fechaDesde
        ' is widened to the start of its day and fechaHasta to 23:59:59, so BETWEEN includes the
        ' whole last day.
        If fechaDesde <> "" And fechaHasta <> "" Then
            Try
                fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
                fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            Catch
                mdlClasesSistema.conPostgreSQL.closeConection()
                Throw
            End Try

            query += "AND (pcpp.fec_vig_producto_costo_por_proveedor BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If
        query += "ORDER BY pcpp.fec_vig_producto_costo_por_proveedor DESC"

        Dim dtsDataSet As DataSet = mdlClasesSistema.conPostgreSQL.consultas_DataSet(query)
        mdlClasesSistema.conPostgreSQL.closeConection()

        Return dtsDataSet
    End Function

    ''' <summary>
    ''' Returns the active cost rows of one supplier. With a supplier code, it keeps only rows whose
    ''' code equals that code exactly after single quotes are doubled; with an empty code, it
    ''' returns all of the supplier's active rows. No ORDER BY is given, so row order is left to
    ''' PostgreSQL.
    ''' </summary>
    Public Function getProductos_Costos_Por_Proveedor_x_CodProveedor_Activos_DataSet(ByVal strCodProductoProveedor As String, ByVal IDProveedor As Long) As DataSet
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT pcpp.id_producto_costo_por_proveedor AS ""ID"", "
        query += "p.id_producto AS ""IDProducto"", "
        query += "p.cod_producto AS ""Código"", "
        query += "p.des_producto AS ""Detalle"", "
        query += "pm.des_producto_marca AS ""Marca"", "
        query += "pr.des_producto_rubro AS ""Rubro"", "
        query += "prov.raz_soc_proveedor AS ""Proveedor"", "
        query += "pcpp.cod_producto_costo_por_proveedor AS ""Código Proveedor"", "
        query += "pcpp.des_producto_costo_por_proveedor AS ""Detalle Proveedor"", "
        query += "pcpp.costo_unit_producto_costo_por_proveedor AS ""$ Costo Unit."", "
        query += "prov.porc_bon_total_escalonado_proveedor AS ""% Bonif. Escalonada"", "
        query += "pcpp.costo_unit_producto_costo_por_proveedor - (prov.porc_bon_total_escalonado_proveedor * pcpp.costo_unit_producto_costo_por_proveedor / 100) AS ""$ Costo Total"", "
        query += "pcpp.fec_vig_producto_costo_por_proveedor AS ""Vigencia"", "
        query += "pcpp.obs_producto_costo_por_proveedor AS ""Observaciones"", "
        query += "pcpp.es_activo AS ""Activo"", "
        query += "o.des_operario AS ""Usuario"" "
        query += "FROM Productos_Costos_Por_Proveedor pcpp, "
        query += "proveedores prov, "
        query += "operarios o, "
        query += "productos p, "
        query += "productos_marcas AS pm, "
        query += "productos_rubros AS pr "
        query += "WHERE p.fk_id_producto_rubro = pr.id_producto_rubro "
        query += "AND p.fk_id_producto_marca = pm.id_producto_marca "
        query += "AND pcpp.fk_id_producto = p.id_producto "
        query += "AND pcpp.fk_id_proveedor = prov.id_proveedor "
        query += "AND pcpp.fk_id_operario = o.id_operario "
        query += "AND pcpp.es_activo = True "
        query += "AND pcpp.fk_id_proveedor = " & IDProveedor & " "
        If strCodProductoProveedor <> "" Then
            query += "AND pcpp.cod_producto_costo_por_proveedor = '" & Replace(strCodProductoProveedor, "'", "''") & "' "
        End If

        Dim dtsDataSet As DataSet = mdlClasesSistema.conPostgreSQL.consultas_DataSet(query)
        mdlClasesSistema.conPostgreSQL.closeConection()

        Return dtsDataSet
    End Function

    ''' <summary>
    ''' Lists a supplier's products sorted by the supplier's own code. operarios, marcas and rubros
    ''' are still joined, so a cost row is left out when its operario, or its product's marca or
    ''' rubro, has no matching row, even though none of their columns are selected.
    ''' </summary>
    Public Function getProductos_Costos_Por_Proveedor_x_IDProveedor_Combo_DataSet(ByVal IDProveedor As Long) As DataSet
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT "
        query += "p.id_producto AS ""ID"", "
        query += "p.cod_producto AS ""Código"", "
        query += "p.des_producto AS ""Detalle"", "
        query += "pcpp.cod_producto_costo_por_proveedor AS ""Código Proveedor"", "
        query += "pcpp.des_producto_costo_por_proveedor AS ""Detalle Proveedor"" "
        query += "FROM Productos_Costos_Por_Proveedor pcpp, "
        query += "proveedores prov, "
        query += "operarios o, "
        query += "productos p, "
        query += "productos_marcas AS pm, "
        query += "productos_rubros AS pr "
        query += "WHERE p.fk_id_producto_rubro = pr.id_producto_rubro "
        query += "AND p.fk_id_producto_marca = pm.id_producto_marca "
        query += "AND pcpp.fk_id_producto = p.id_producto "
        query += "AND pcpp.fk_id_proveedor = prov.id_proveedor "
        query += "AND pcpp.fk_id_operario = o.id_operario "
        query += "AND pcpp.fk_id_proveedor = " & IDProveedor & " "
        query += "ORDER BY pcpp.cod_producto_costo_por_proveedor "

        Dim dtsDataSet As DataSet = mdlClasesSistema.conPostgreSQL.consultas_DataSet(query)
        mdlClasesSistema.conPostgreSQL.closeConection()

        Return dtsDataSet
    End Function


#End Region

End Class
