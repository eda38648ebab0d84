''' <summary>
''' Area A: catalogue, prices, stock and settings, through the library as a caller uses it.
''' Rows are made with names starting "ZA " so they never collide with other areas' rows.
''' </summary>
Public Class AreaA_CatalogoTests

    Private Function NuevaMarca(ByVal nombre As String, ByVal porc As String) As Long
        Dim marca As New clsProducto_Marca
        marca.setdes_producto_marca(nombre)
        marca.setporc_precio_producto_marca(porc)
        Assert.True(marca.guardarMarca_Producto())
        Return CLng(New clsProductos_Marcas().MaximoValor())
    End Function

    Private Function NuevoRubro(ByVal nombre As String, ByVal porc As String) As Long
        Dim rubro As New clsProducto_Rubro
        rubro.setdes_producto_rubro(nombre)
        rubro.setporc_precio_producto_rubro(porc)
        Assert.True(rubro.guardarRubro_Producto())
        Return CLng(New clsProductos_Rubros().MaximoValor())
    End Function

    ''' <summary>Saves a product through clsProducto and returns its id.</summary>
    Private Function NuevoProducto(ByVal detalle As String, ByVal codigo As String, ByVal idMarca As Long, ByVal idRubro As Long,
                                   ByVal costo As String, Optional ByVal idMoneda As Long = 1, Optional ByVal idTipo As Long = 1) As Long
        Dim p As New clsProducto
        p.nuevoProducto()
        p.setdes_producto(detalle)
        p.setcod_producto(codigo)
        p.setcosto_producto(costo)
        p.setporc_gan_producto("50")
        p.setporc_iva_producto("21")
        p.setfk_id_alicuota_iva("5")
        p.setincluir_en_listas_precios("True")
        p.setfk_id_actividad_liquidacion_dgr("0")
        p.setfk_id_actividad_liquidacion_iva("0")
        p.setfk_id_plan_de_cuenta("0")
        p.setfk_id_cuenta_imputacion_item_venta("0")
        p.setfk_id_moneda(idMoneda.ToString())
        p.setfk_id_producto_unidad_de_medida("1")
        p.setcant_unidades_x_envase("1")
        p.setincluir_en_comparativa("False")
        p.setfk_id_producto_marca(idMarca.ToString())
        p.setfk_id_producto_tipo(idTipo.ToString())
        p.setfk_id_producto_rubro(idRubro.ToString())
        p.setfec_ult_producto_costo("2024-03-01 10:00:00")
        p.setfec_ult_producto_costo_comparativa("2024-03-01 10:00:00")
        Assert.True(p.guardarProducto())
        Return CLng(Valor("SELECT MAX(id_producto) AS valor FROM productos"))
    End Function

    <Fact>
    Public Sub ListaDePreciosRemotaConMarcasRubrosYRedondeo()
        Dim idMarca As Long = NuevaMarca("ZA MARCA REMOTA", "5")
        Dim idRubro As Long = NuevoRubro("ZA RUBRO REMOTO", "10")
        Dim idUno As Long = NuevoProducto("ZA TORNILLO", "ZA-1", idMarca, idRubro, "100")
        Dim idDos As Long = NuevoProducto("ZA TUERCA", "ZA-2", idMarca, idRubro, "200")
        Dim productos As New clsProductos
        Try
            ' cost 100 x rate 1, rubro 10 % -> 110, default list 0 %, brand 5 % -> 115.5.
            Dim ds As DataSet = productos.getProductosRemotoIxmerel_DataSet("ZA TORNILLO", 0, idMarca)
            Assert.Equal(1, ds.Tables(0).Rows.Count)
            Assert.Equal(115.5D, CDec(ds.Tables(0).Rows(0)("Precio Sin IVA")))
            Assert.Equal("ZA RUBRO REMOTO", ds.Tables(0).Rows(0)("Rubro"))
            ' With VAT 21 %: 110 x 1.21 x 1.05 = 139.755, rounded up to the ten cents: 139.80.
            ds = productos.getProductosRemotoIxmerel_DataSet("tornillo", idRubro, 0, False, True, "Centecimal", True)
            Assert.Equal(139.8D, CDec(ds.Tables(0).Rows(0)("Precio Sin IVA")))
            ' The product's own margin (50 %) first: 150 -> 165 -> 173.25.
            ds = productos.getProductosRemotoIxmerel_DataSet("ZA-1", 0, 0, True)
            Assert.Equal(173.25D, CDec(ds.Tables(0).Rows(0)("Precio Sin IVA")))
            ' Both words must match; a discontinued product is left out.
            Assert.Equal(2, productos.getProductosRemotoIxmerel_DataSet("ZA RUBRO", idRubro).Tables(0).Rows.Count)
            Assert.True(New clsProducto().actualizarProductoDiscontinuadoTRUE(idDos))
            Assert.Equal(1, productos.getProductosRemotoIxmerel_DataSet("", idRubro).Tables(0).Rows.Count)

            ' The program's brand and rubro filters list only those with cart products.
            Dim marcas As DataTable = New clsProductos_Marcas().getMarcas_Productos_EnCarroCompras_DataSet().Tables(0)
            Assert.Contains(marcas.Rows.Cast(Of DataRow)(), Function(r) r("Descripción").ToString() = "ZA MARCA REMOTA")
            Dim rubros As DataTable = New clsProductos_Rubros().getRubros_Productos_EnCarroCompras_DataSet().Tables(0)
            Assert.Contains(rubros.Rows.Cast(Of DataRow)(), Function(r) r("Descripción").ToString() = "ZA RUBRO REMOTO")

            Assert.True(New clsProducto_Marca().esMarcaProductoRepetido("ZA MARCA REMOTA"))
            Assert.False(New clsProducto_Marca().esMarcaProductoRepetido("ZA OTRA MARCA"))
            Assert.True(New clsProducto_Rubro().esRubroProductoRepetido("ZA RUBRO REMOTO"))
            Assert.False(New clsProducto_Rubro().esRubroProductoRepetido("ZA OTRO RUBRO"))
            Assert.Equal(1L, New clsLista_Precio().getIDListaPrecioPredeterminada())
        Finally
            Ejecutar("DELETE FROM productos WHERE id_producto IN (@p0, @p1)", idUno, idDos)
            Ejecutar("DELETE FROM productos_marcas WHERE id_producto_marca = @p0", idMarca)
            Ejecutar("DELETE FROM productos_rubros WHERE id_producto_rubro = @p0", idRubro)
        End Try
    End Sub

    <Fact>
    Public Sub ConfiguracionDelSistemaSeLeeYSeGuardaEnSuFila()
        Dim config As New clsConfiguracionSistema
        Assert.True(CBool(config.getpedidos_remotos()))
        Assert.True(CBool(config.getidentificarse_en_pedidos_remotos()))
        Assert.True(CBool(config.getutilizar_marcas_rubros_en_pedidos_remotos()))
        Assert.True(CBool(config.getmostrar_imagenes_productos_remotos()))
        Assert.False(CBool(config.getmostrar_stock_productos_remotos()))
        Assert.False(CBool(config.getmostrar_stock_detalle_productos_remotos()))
        Assert.True(CBool(config.getmostrar_columna_producto_sin_iva()))
        Assert.False(CBool(config.getredondear_precios_productos()))
        Assert.Equal("Centecimal", config.getTipoRedondeo())
        Assert.Equal("Empresa de prueba", config.getnombre_fantasia_empresa())
        Assert.Equal(10, CInt(config.getcant_items_factura()))
    End Sub

End Class
