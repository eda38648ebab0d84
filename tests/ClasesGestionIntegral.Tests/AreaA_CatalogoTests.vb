''' <summary>
''' Area A: catalogue, prices, stock and settings, through the library as a caller uses it.
''' Rows are made with names starting "ZA " so they never collide with other areas' rows.
''' </summary>
Public Class AreaA_CatalogoTests
    Implements IDisposable

    ''' <summary>Rows of other areas the listings join: an operator and the two tax activities.</summary>
    Private Const ID_AJENO As Long = 9001

    ''' <summary>
    ''' xUnit builds a new instance for every test, so this runs before each one. It adds the
    ''' operator and the two tax activities that products, costs and movements point at. ON CONFLICT
    ''' DO NOTHING lets a row left by an earlier run stay without failing the insert.
    ''' </summary>
    Public Sub New()
        Ejecutar("INSERT INTO operarios (id_operario, des_operario) VALUES (@p0, 'ZA OPERARIO') ON CONFLICT DO NOTHING", ID_AJENO)
        Ejecutar("INSERT INTO actividades_liquidacion_iva (id_actividad_liquidacion_iva, cod_actividad_liquidacion_iva, des_actividad_liquidacion_iva) VALUES (@p0, 'ZA', 'ZA IVA') ON CONFLICT DO NOTHING", ID_AJENO)
        Ejecutar("INSERT INTO actividades_liquidacion_dgr (id_actividad_liquidacion_dgr, cod_actividad_liquidacion_dgr, des_actividad_liquidacion_dgr) VALUES (@p0, 'ZA', 'ZA DGR') ON CONFLICT DO NOTHING", ID_AJENO)
    End Sub

    ''' <summary>
    ''' Runs after each test, once that test's own Finally block has already removed the products
    ''' and movements that point at these three shared rows.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Borrar("operarios", "id_operario", ID_AJENO)
        Borrar("actividades_liquidacion_iva", "id_actividad_liquidacion_iva", ID_AJENO)
        Borrar("actividades_liquidacion_dgr", "id_actividad_liquidacion_dgr", ID_AJENO)
    End Sub

    Private Shared Sub Borrar(ByVal tabla As String, ByVal columna As String, ByVal ParamArray ids() As Long)
        ' The table and column names are joined into the SQL text. Only the id values go in as a
        ' parameter.
        Ejecutar("DELETE FROM " & tabla & " WHERE " & columna & " = ANY(@p0)", ids)
    End Sub

    ''' <summary>
    ''' Products go first because they hold the brand and rubro ids. Removing the brand or rubro
    ''' while a product still points at it would leave that product's reference dangling.
    ''' </summary>
    Private Shared Sub BorrarCatalogo(ByVal idMarca As Long, ByVal idRubro As Long, ByVal ParamArray productos() As Long)
        Borrar("productos", "id_producto", productos)
        Borrar("productos_marcas", "id_producto_marca", idMarca)
        Borrar("productos_rubros", "id_producto_rubro", idRubro)
    End Sub

    ''' <summary>
    ''' The percentage is passed as text, as the form's setter takes it. The new id is read as the
    ''' table's highest value, so this assumes no other row was added in between.
    ''' </summary>
    Private Function NuevaMarca(ByVal nombre As String, ByVal porc As String) As Long
        Dim marca As New clsProducto_Marca
        marca.setdes_producto_marca(nombre)
        marca.setporc_precio_producto_marca(porc)
        Assert.True(marca.guardarMarca_Producto())
        Return CLng(New clsProductos_Marcas().MaximoValor())
    End Function

    ''' <summary>
    ''' Same pattern as NuevaMarca: save through the class, then take the highest rubro id as the
    ''' one just made.
    ''' </summary>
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
        ' nuevoProducto comes before the setters so the object starts as a new record and not as
        ' an update.
        Dim p As New clsProducto
        p.nuevoProducto()
        p.setdes_producto(detalle)
        p.setcod_producto(codigo)
        p.setcosto_producto(costo)
        ' The fixed 50 % margin and 21 % VAT are what the price tests count on. For example,
        ' 173.25 in the remote listing applies the 50 % first.
        p.setporc_gan_producto("50")
        p.setporc_iva_producto("21")
        p.setfk_id_alicuota_iva("5")
        p.setincluir_en_listas_precios("True")
        ' Both tax activities point at the rows made in the constructor. That is why the
        ' constructor must run before any product is saved.
        p.setfk_id_actividad_liquidacion_dgr(ID_AJENO.ToString())
        p.setfk_id_actividad_liquidacion_iva(ID_AJENO.ToString())
        p.setfk_id_plan_de_cuenta("0")
        p.setfk_id_cuenta_imputacion_item_venta("0")
        ' Currency 1 is the seeded one, which the price comments treat as rate 1. A currency made
        ' by NuevaMoneda multiplies the cost instead.
        p.setfk_id_moneda(idMoneda.ToString())
        ' Unit 1 is what getProducto later reads back as "Unidades".
        p.setfk_id_producto_unidad_de_medida("1")
        p.setcant_unidades_x_envase("1")
        p.setincluir_en_comparativa("False")
        p.setfk_id_producto_marca(idMarca.ToString())
        p.setfk_id_producto_tipo(idTipo.ToString())
        p.setfk_id_producto_rubro(idRubro.ToString())
        p.setfec_ult_producto_costo("2024-03-01 10:00:00")
        p.setfec_ult_producto_costo_comparativa("2024-03-01 10:00:00")
        Assert.True(p.guardarProducto())
        ' The id is taken as the highest product id, so it relies on this test having saved the
        ' latest product.
        Return CLng(Valor("SELECT MAX(id_producto) AS valor FROM productos"))
    End Function

    ''' <summary>
    ''' Two products share one brand (5 %) and one rubro (10 %). Only the first matches most
    ''' searches, so row counts tell which filter applied.
    ''' </summary>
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
            ' The other remote price lists find the same product in the default list.
            Assert.Equal(1, productos.getProductosRemotoObtaLio_DataSet("ZA TORNILLO").Tables(0).Rows.Count)
            Assert.Equal(1, productos.getProductosRemotoEvsaVan_DataSet("ZA TORNILLO").Tables(0).Rows.Count)
            Assert.Equal(1, productos.getProductosRemotoTORRATIA_DataSet("ZA TORNILLO").Tables(0).Rows.Count)
            Assert.Equal(1, productos.getProductosRemotoPribenor_DataSet("ZA TORNILLO").Tables(0).Rows.Count)
            Assert.Equal(1, productos.getProductosRemotoSelberex_DataSet("ZA TORNILLO").Tables(0).Rows.Count)
            ' Rounding on with no rounding type chosen leaves the price unrounded.
            ds = productos.getProductosRemotoIxmerel_DataSet("ZA TORNILLO", 0, idMarca, False, True, "")
            ' This uses the same brand filter as the first call. Only the empty rounding type
            ' differs, and the price stays at 115.5.
            Assert.Equal(115.5D, CDec(ds.Tables(0).Rows(0)("Precio Sin IVA")))
            ' The other remote variants are called with rounding on and an empty type. The test
            ' only checks that they still return the row.
            Assert.Equal(1, productos.getProductosRemotoObtaLio_DataSet("ZA TORNILLO", 0, 0, False, True, "").Tables(0).Rows.Count)
            Assert.Equal(1, productos.getProductosRemotoEvsaVan_DataSet("ZA TORNILLO", 0, 0, False, True, "").Tables(0).Rows.Count)
            Assert.Equal(1, productos.getProductosRemotoTORRATIA_DataSet("ZA TORNILLO", 0, 0, False, True, "").Tables(0).Rows.Count)
            Assert.Equal(1, productos.getProductosRemotoPribenor_DataSet("ZA TORNILLO", 0, 0, False, True, "").Tables(0).Rows.Count)
            Assert.Equal(1, productos.getProductosRemotoSelberex_DataSet("ZA TORNILLO", 0, 0, False, True, "").Tables(0).Rows.Count)
            ' Both words must match; a discontinued product is left out.
            Assert.Equal(2, productos.getProductosRemotoIxmerel_DataSet("ZA RUBRO", idRubro).Tables(0).Rows.Count)
            ' Marking the second product discontinued is what drops the count from 2 to 1 in the
            ' next call.
            Assert.True(New clsProducto().actualizarProductoDiscontinuadoTRUE(idDos))
            ' An empty search text lists every product of the rubro, minus the discontinued one.
            Assert.Equal(1, productos.getProductosRemotoIxmerel_DataSet("", idRubro).Tables(0).Rows.Count)

            ' The program's brand and rubro filters list only those with cart products.
            Dim marcas As DataTable = New clsProductos_Marcas().getMarcas_Productos_EnCarroCompras_DataSet().Tables(0)
            ' The column is looked up by its accented caption, "Descripción", so a renamed column
            ' would break these lookups.
            Assert.Contains(marcas.Rows.Cast(Of DataRow)(), Function(r) r("Descripción").ToString() = "ZA MARCA REMOTA")
            Dim rubros As DataTable = New clsProductos_Rubros().getRubros_Productos_EnCarroCompras_DataSet().Tables(0)
            Assert.Contains(rubros.Rows.Cast(Of DataRow)(), Function(r) r("Descripción").ToString() = "ZA RUBRO REMOTO")

            ' The repeat checks look for an exact existing name. A made-up name returns False.
            Assert.True(New clsProducto_Marca().esMarcaProductoRepetido("ZA MARCA REMOTA"))
            Assert.False(New clsProducto_Marca().esMarcaProductoRepetido("ZA OTRA MARCA"))
            Assert.True(New clsProducto_Rubro().esRubroProductoRepetido("ZA RUBRO REMOTO"))
            Assert.False(New clsProducto_Rubro().esRubroProductoRepetido("ZA OTRO RUBRO"))
            ' The default list id comes from the seeded data. No test here changes it.
            Assert.Equal(1L, New clsLista_Precio().getIDListaPrecioPredeterminada())
        Finally
            ' Cleanup is in Finally so the rows go even when an assertion above fails.
            BorrarCatalogo(idMarca, idRubro, idUno, idDos)
        End Try
    End Sub

    ''' <summary>
    ''' Product types are saved as purchasable and sellable raw-material-free types. The id is read
    ''' back as the highest type id.
    ''' </summary>
    Private Function NuevoTipo(ByVal nombre As String) As Long
        Dim tipo As New clsProducto_Tipo
        tipo.setdes_producto_tipo(nombre)
        tipo.setes_materia_prima("False")
        tipo.setincluir_compras("True")
        tipo.setincluir_ventas("True")
        Assert.True(tipo.guardarTipo_Producto())
        Return CLng(New clsProductos_Tipos().MaximoValor())
    End Function

    ''' <summary>
    ''' Both rates get the same value. The price tests multiply cost by this rate, so "2" doubles a
    ''' cost of 100 to 200.
    ''' </summary>
    Private Function NuevaMoneda(ByVal nombre As String, ByVal cotizacion As String) As Long
        Dim moneda As New clsMoneda
        moneda.nuevaMoneda()
        moneda.setdes_moneda(nombre)
        moneda.setimp_moneda(cotizacion)
        moneda.setimp_moneda_precio(cotizacion)
        moneda.setes_predeterminada("False")
        Assert.True(moneda.guardarMoneda())
        Return CLng(New clsMonedas().MaximoValor())
    End Function

    ''' <summary>
    ''' A new depot is marked default for neither production nor raw material, so it changes none of
    ''' the defaults other code reads.
    ''' </summary>
    Private Function NuevoDeposito(ByVal nombre As String) As Long
        Dim deposito As New clsProducto_Deposito
        deposito.nuevoDepositoProducto()
        deposito.setdes_producto_deposito(nombre)
        deposito.setes_predeterminado_produccion("False")
        deposito.setes_predeterminado_materia_prima("False")
        Assert.True(deposito.guardarDepositoProducto())
        ' The id is read as the highest depot id, taken right after the save.
        Return CLng(Valor("SELECT MAX(id_producto_deposito) AS valor FROM productos_depositos"))
    End Function

    ''' <summary>
    ''' Two products share one brand, rubro and type. That lets the listings count 2 and the
    ''' duplicate checks compare one product against the other.
    ''' </summary>
    <Fact>
    Public Sub ProductoConMarcaRubroTipoYUnidadSeGuardaActualizaYElimina()
        Dim idMarca As Long = NuevaMarca("ZA MARCA ABM", "0")
        Dim idRubro As Long = NuevoRubro("ZA RUBRO ABM", "0")
        Dim idTipo As Long = NuevoTipo("ZA TIPO ABM")
        Dim idUno As Long = NuevoProducto("ZA LLAVE", "ZA-L1", idMarca, idRubro, "10", 1, idTipo)
        Dim idDos As Long = NuevoProducto("ZA PINZA", "ZA-P1", idMarca, idRubro, "20", 1, idTipo)
        Try
            Dim p As New clsProducto
            ' Loading by id also fills the descriptions of the joined brand, rubro, type and unit,
            ' which the next asserts read.
            p.getProducto(idUno)
            Assert.Equal("ZA LLAVE", p.getdes_producto())
            Assert.Equal("ZA MARCA ABM", p.getdes_producto_marca())
            Assert.Equal("ZA RUBRO ABM", p.getdes_producto_rubro())
            Assert.Equal("ZA TIPO ABM", p.getdes_producto_tipo())
            Assert.Equal("Unidades", p.getdes_producto_unidad_de_medida())
            Assert.Equal(10.0, CDbl(p.getcosto_producto()))

            ' Repeated description and code are found; the same product is not its own repeat.
            Assert.True(p.esDetalleProductoRepetido("ZA PINZA"))
            ' The repeat check leaves its message in the object for the form to show.
            Assert.Equal("Ya existe un producto cargado con este detalle!!", p.getMensajedeError())
            ' The update variant leaves out the product whose id is given. Its own current name
            ' does not count as a repeat.
            Assert.False(p.esDetalleProductoRepetidoActualizar("ZA LLAVE", idUno))
            Assert.True(p.esCodigoProductoRepetido("ZA-P1"))

            ' The loaded object is changed and saved back. Setters not called keep the values
            ' getProducto read.
            p.setdes_producto("ZA LLAVE FIJA")
            p.setcosto_producto("12.5")
            p.setdiscontinuado("False")
            ' The changes are checked through a second, fresh object so the read really comes from
            ' the table.
            Assert.True(p.actualizarProducto(idUno))
            Dim leido As New clsProducto
            leido.getProducto(idUno)
            Assert.Equal("ZA LLAVE FIJA", leido.getdes_producto())
            Assert.Equal(12.5, CDbl(leido.getcosto_producto()))

            ' Listing types with the "True" filter still includes the new type, counted by its
            ' caption column.
            Assert.Equal(1, New clsProductos_Tipos().getTipos_Productos_DataSet("True").Tables(0).Select("Descripción = 'ZA TIPO ABM'").Length)
            ' The rubros listed for the brand are only those its products use: one here.
            Assert.Equal(1, New clsProductos_Rubros().getRubros_Productos_DataSet(idMarca).Tables(0).Rows.Count)
            ' Arguments are text, rubro (0 = any), discontinued filter as text, and brand. Both
            ' products start with "ZA", so both match.
            Dim lista As DataTable = New clsProductos().getProductos_DataSet("ZA", 0, "False", idMarca).Tables(0)
            Assert.Equal(2, lista.Rows.Count)
            ' Rounding on with no rounding type, and a second search text without the first, list
            ' the brand's products as well.
            Assert.Equal(2, New clsProductos().getProductos_DataSet("ZA", 0, "False", idMarca, boolRedondea:=True).Tables(0).Rows.Count)
            ' Filtro1 alone, with the first text empty, still gives both rows of the brand.
            Assert.Equal(2, New clsProductos().getProductos_DataSet("", 0, "False", idMarca, Filtro1:="ZA PINZA").Tables(0).Rows.Count)

            ' A brand in use is reported; deleting the product removes it.
            Assert.True(New clsProducto_Marca().existeProducto_en_MarcaProducto(idMarca))
            ' Deleting the second product leaves the first, as the two existence checks confirm.
            Assert.True(p.eliminarProducto(idDos))
            Assert.False(p.existeProducto(idDos))
            Assert.True(p.existeProducto(idUno))
        Finally
            ' Cleanup also removes the type, which BorrarCatalogo does not touch.
            BorrarCatalogo(idMarca, idRubro, idUno, idDos)
            Borrar("productos_tipos", "id_producto_tipo", idTipo)
        End Try
    End Sub

    ''' <summary>
    ''' The product costs 100 in a currency at rate 2. The list adds 20 % and uses manual amounts
    ''' and VAT, but not the product's margin.
    ''' </summary>
    <Fact>
    Public Sub PrecioDeProductoEnListaConCotizacionPorcentajesImportesManualesEHistorico()
        Dim idMarca As Long = NuevaMarca("ZA MARCA PRECIO", "5")
        Dim idRubro As Long = NuevoRubro("ZA RUBRO PRECIO", "10")
        Dim idMoneda As Long = NuevaMoneda("ZA DOLAR", "2")
        Dim idProducto As Long = NuevoProducto("ZA MECHA", "ZA-M1", idMarca, idRubro, "100", idMoneda)
        Dim lista As New clsLista_Precio
        lista.nuevaLista_Precio()
        lista.setdes_lista_precio("ZA LISTA MAYORISTA")
        lista.setporc_lista_precio("20")
        lista.setutiliza_porc_producto("False")
        lista.setutiliza_porc_iva("True")
        lista.setutiliza_importes_manuales("True")
        lista.setlista_predeterminada("False")
        ' The save result is not asserted. The id is again taken as the highest list id.
        lista.guardarLista_Precio()
        Dim idLista As Long = CLng(New clsListas_Precios().MaximoValor())
        Try
            ' The update check leaves out the list's own id, as with products.
            Assert.True(lista.esLista_PrecioRepetida("ZA LISTA MAYORISTA"))
            Assert.False(lista.esLista_PrecioRepetidaActualizar("ZA LISTA MAYORISTA", idLista))
            ' 100 x 2 = 200, rubro 10 % = 220, list 20 % = 264, VAT 21 % = 319.44, brand 5 % = 335.412.
            Assert.Equal(335.412, lista.getPrecioProducto(idLista, idProducto, False, False, "", True, False, False), 6)
            ' Working out the price also loads the product's VAT percentage into the list object.
            Assert.Equal(21.0, CDbl(lista.getporc_iva_producto()))
            ' Rounding type "Decimal" takes 335.412 up to the whole unit, 336.
            Assert.Equal(336.0, lista.getPrecioProducto(idLista, idProducto, False, True, "Decimal", True, False, False), 6)
            ' Net: 264 x 1.05 = 277.2; with the product's 50 % first: 300 x 1.1 x 1.2 x 1.05 = 415.8.
            Assert.Equal(277.2, lista.getPrecioNetoProducto(idLista, idProducto, False, False, "", False), 6)
            Assert.Equal(415.8, lista.getPrecioNetoProducto(idLista, idProducto, True, False, "", False), 6)
            ' Rounding on with no rounding type leaves the price unrounded.
            Assert.Equal(335.412, lista.getPrecioProducto(idLista, idProducto, False, True, "", True, False, False), 6)
            Assert.Equal(277.2, lista.getPrecioNetoProducto(idLista, idProducto, False, True, "", False), 6)
            ' Only this product belongs to the brand, so the list shows one row.
            Assert.Equal(1, New clsListas_Precios().getPrecios_x_Lista_DataSet(idLista, 0, idMarca, 0, False, "", True, "", True, False, "", False, False, False).Tables(0).Rows.Count)
            ' The last-cost-variation listing, filtered by brand and this list, also finds the one
            ' product.
            Assert.Equal(1, New clsProductos_Costos().getProductosCostosUltimaVariacion_DataSet(0, idMarca, "", True, IDListaPrecio:=idLista).Tables(0).Rows.Count)

            ' A manual amount in the list replaces the chain; VAT goes on top. No amount gives 0.
            Assert.Equal(0.0, lista.getPrecioProducto(idLista, idProducto, False, False, "", True, False, True))
            Dim enLista As New clsProducto_en_Lista_Precio
            enLista.nuevoProductoEnListaPrecio()
            enLista.setfec_producto_en_lista_precio("2024-05-02 09:30")
            enLista.setporc_producto_en_lista_precio("0")
            enLista.setimp_producto_en_lista_precio("500")
            enLista.setdes_producto_en_lista_precio("ZA MECHA ESPECIAL")
            enLista.setfk_id_lista_precio(idLista.ToString())
            enLista.setfk_id_operario(ID_AJENO.ToString())
            enLista.setfk_id_producto(idProducto.ToString())
            ' The manual amount of 500 is tied to this list, this product and the shared operator.
            Assert.True(enLista.guardarProductoEnListaPrecio())
            Assert.True(enLista.existeProducto_en_ListaPrecios(idProducto, idLista))
            ' The amount exists only in its own list. The default list (id 1) has none.
            Assert.False(enLista.existeProducto_en_ListaPrecios(idProducto, 1))
            ' With VAT on: 500 x 1.21 = 605. With VAT off, the next line gives the amount itself.
            Assert.Equal(605.0, lista.getPrecioProducto(idLista, idProducto, False, False, "", True, False, True), 6)
            Assert.Equal(500.0, lista.getPrecioProducto(idLista, idProducto, False, False, "", False, False, True), 6)
            ' The net price of a manual amount is the amount, with or without the product's percentage.
            Assert.Equal(500.0, lista.getPrecioNetoProducto(idLista, idProducto, True, False, "", True), 6)
            Assert.Equal(1, New clsProductos_en_Listas_Precios().getProductosEnListasPrecios_DataSet(idProducto).Tables(0).Rows.Count)

            ' The history keeps each manual amount; actualizarImporteProducto changes its amount.
            Dim historico As New clsProducto_en_Lista_Precio_Historico
            historico.nuevoProductoEnListaPrecioHistorico()
            historico.setfec_producto_en_lista_precio_historico("2024-05-02 09:30")
            historico.setporc_producto_en_lista_precio_historico("0")
            historico.setimp_producto_en_lista_precio_historico("500")
            historico.setfk_id_lista_precio(idLista.ToString())
            historico.setfk_id_operario(ID_AJENO.ToString())
            historico.setfk_id_producto(idProducto.ToString())
            Assert.True(historico.guardarProductoEnListaPrecioHistorico())
            ' The history amount is updated from 500 to 550.
            Assert.True(historico.actualizarImporteProducto(idProducto, idLista, 550))
            ' The lookup by product code also loads the row into the object. That is why the
            ' getter below gives the updated 550 and not the 500 set earlier.
            Assert.True(historico.existeProducto_en_ListaPrecios_x_Codigo("ZA-M1", idLista, True, False))
            Assert.Equal(550.0, CDbl(historico.getimp_producto_en_lista_precio_historico()))
            Assert.Equal(1, New clsProductos_en_Listas_Precios_Historicos().getProductosEnListasPreciosHistoricos_DataSet(idProducto).Tables(0).Rows.Count)

            ' Lists that use manual amounts; the default list stays the seeded one.
            Assert.Equal(1, New clsListas_Precios().getListasPrecios_DataSet("True").Tables(0).Rows.Count)
            Assert.Equal(1L, lista.getIDListaPrecioPredeterminada())
        Finally
            ' The product's list rows and history go before the list, product and currency they
            ' point at.
            Borrar("productos_en_listas_precios", "fk_id_producto", idProducto)
            Borrar("productos_en_listas_precios_historicos", "fk_id_producto", idProducto)
            Borrar("listas_precios", "id_lista_precio", idLista)
            Borrar("productos", "id_producto", idProducto)
            Borrar("monedas", "id_moneda", idMoneda)
            Borrar("productos_marcas", "id_producto_marca", idMarca)
            Borrar("productos_rubros", "id_producto_rubro", idRubro)
        End Try
    End Sub

    ''' <summary>
    ''' The currency starts at rate 900. Its history then gets two records so the rate in force at a
    ''' given time can be checked.
    ''' </summary>
    <Fact>
    Public Sub MonedasYSuHistoricoDeCotizaciones()
        Dim idMoneda As Long = NuevaMoneda("ZA EURO", "900")
        Try
            Dim moneda As New clsMoneda
            Assert.True(moneda.esMonedaRepetida("ZA EURO"))
            Assert.False(moneda.esMonedaRepetidaActualizar("ZA EURO", idMoneda))
            ' The rate is looked up by the currency's name, not its id.
            Assert.Equal(900.0, moneda.getImporteMoneda("ZA EURO"))
            ' Loading before the update keeps the fields that are not set again.
            moneda.getMoneda(idMoneda)
            moneda.setimp_moneda("950")
            moneda.setimp_moneda_precio("960")
            Assert.True(moneda.actualizarMonedaTipo(idMoneda))
            Dim leida As New clsMoneda
            leida.getMoneda(idMoneda)
            ' The price rate is read back from a fresh object, so the 960 comes from the table.
            Assert.Equal(960.0, CDbl(leida.getimp_moneda_precio()))

            ' Each pair is a timestamp and a rate, the earlier record first.
            For Each par In {New String() {"2024-01-10 12:00:00", "900"}, New String() {"2024-02-10 12:00:00", "950"}}
                Dim h As New clsMoneda_Historico
                h.nuevaMonedaHistorico()
                h.setdes_moneda("ZA EURO")
                h.setfk_id_moneda(idMoneda.ToString())
                h.setfk_id_operario(ID_AJENO.ToString())
                h.setimp_moneda(par(1))
                h.setimp_moneda_precio(par(1))
                h.setes_predeterminada("False")
                h.setfec_moneda_historico(par(0))
                ' Each history row needs its currency id and the shared operator. The operator row
                ' exists only while the constructor's insert stands.
                Assert.True(h.guardarMonedaHistorico())
            Next
            ' The rate in force at a date is the last one recorded up to it.
            Dim historico As New clsMoneda_Historico
            ' A date between the two records gives the earlier rate, 900.
            Assert.Equal(900.0, historico.getImporteMonedaHistorico("ZA EURO", "2024-01-31"))
            ' With no date the latest record counts, 950.
            Assert.Equal(950.0, historico.getImporteMonedaHistorico("ZA EURO"))
            ' The listing is filtered by its ID column to find the new currency once.
            Assert.Equal(1, New clsMonedas().getMonedas_DataSet().Tables(0).Select("ID = " & idMoneda).Length)
            ' After deletion the name is free again.
            Assert.True(moneda.eliminarMoneda(idMoneda))
            Assert.False(moneda.esMonedaRepetida("ZA EURO"))
        Finally
            ' History rows point at the currency, so they are removed first.
            Borrar("monedas_historicos", "fk_id_moneda", idMoneda)
            Borrar("monedas", "id_moneda", idMoneda)
        End Try
    End Sub

    <Fact>
    Public Sub StockConAjustesTransferenciasPendientesYDemanda()
        Dim idMarca As Long = NuevaMarca("ZA MARCA STOCK", "0")
        Dim idRubro As Long = NuevoRubro("ZA RUBRO STOCK", "0")
        Dim idProducto As Long = NuevoProducto("ZA CABLE", "ZA-C1", idMarca, idRubro, "5")
        Dim idCentral As Long = NuevoDeposito("ZA CENTRAL")
        Dim idSucursal As Long = NuevoDeposito("ZA SUCURSAL")
        Try
            Assert.True(New clsProducto_Deposito().esDepositoProductoRepetido("ZA CENTRAL"))
            Assert.False(New clsProducto_Deposito().esDepositoProductoRepetido("ZA OTRO"))

            Dim ajuste As New clsProducto_Ajuste_Stock
            ajuste.nuevoProductoAjustesStock()
            ajuste.setfec_producto_ajuste_stock("2024-03-01 08:00")
            ajuste.setcan_producto_ajuste_stock("10")
            ajuste.setdes_producto_ajuste_stock("ZA INVENTARIO")
            ajuste.setes_ctacte("True")
            ajuste.setfk_id_producto_deposito(idCentral.ToString())
            ajuste.setfk_id_operario(ID_AJENO.ToString())
            ajuste.setfk_id_producto(idProducto.ToString())
            Assert.True(ajuste.guardarProductoAjustesStock())

            ' A transfer of 3 from central to branch with a full timestamp.
            Dim transferencia As New clsProducto_Transferencia_Stock
            transferencia.nuevoProductoTransferenciaStock()
            transferencia.setfec_producto_transferencia_stock("2024-03-02 08:00:00")
            transferencia.setcan_producto_transferencia_stock("3")
            transferencia.setcosto_producto_transferencia_stock("5")
            transferencia.setes_ctacte("True")
            transferencia.setfk_id_operario(ID_AJENO.ToString())
            transferencia.setfk_id_producto(idProducto.ToString())
            transferencia.setfk_id_producto_deposito_origen(idCentral.ToString())
            transferencia.setfk_id_producto_deposito_destino(idSucursal.ToString())
            Assert.True(transferencia.guardarProductoTransferenciaStock())

            Dim p As New clsProducto
            ' Central is 10 - 3 = 7 and the branch has 3.
            Assert.Equal(7.0, p.getStock("True", idProducto, idCentral))
            Assert.Equal(3.0, p.getStock("True", idProducto, idSucursal))
            ' With no first argument and depot 0, the total over every depot is 10, because a
            ' transfer takes out and puts in the same amount.
            Assert.Equal(10.0, p.getStock("", idProducto, 0))
            ' Up to a date before the transfer only the adjustment counts.
            Assert.Equal(10.0, p.getStock("True", idProducto, idCentral, "2024-03-01"))

            ' A pending order of 4 units for client 1. Client 1 is assumed to exist in the seeded
            ' data.
            Dim pendiente As New clsProducto_Pendiente_Cliente
            pendiente.nuevaProductoPendienteCliente()
            pendiente.setfec_producto_pendiente_cliente("2024-03-03")
            pendiente.setestado_producto_pendiente_cliente_a_ACTIVO()
            pendiente.setobs_producto_pendiente_cliente("ZA")
            pendiente.setcan_producto_pendiente_cliente("4")
            pendiente.setfk_id_cliente("1")
            pendiente.setfk_id_operario(ID_AJENO.ToString())
            pendiente.setfk_id_producto(idProducto.ToString())
            Assert.True(pendiente.guardarProductoPendienteCliente())
            Assert.True(pendiente.existeProducto_enProductoPendienteCliente(idProducto, 1))
            ' The pending quantity is summed for the product: 4.
            Assert.Equal(4.0, pendiente.traerCantidadProductoPendiente(idProducto))

            ' An unmet demand needs only a timestamp, client and product.
            Dim demanda As New clsProducto_Demanda_No_Satisfecha
            demanda.nuevaProductoDemandaNoSatisfecha()
            demanda.setfec_producto_demanda_no_satisfecha("2024-03-04 10:00:00")
            demanda.setfk_id_cliente("1")
            demanda.setfk_id_producto(idProducto.ToString())
            Assert.True(demanda.guardarProductoDemandaNoSatisfecha())
            Assert.True(demanda.existeProducto_enProductoDemandaNoSatisfecha(idProducto, 1))

            ' A transfer saved with its date only is stamped at midnight: it is listed from that
            ' date on and left out of the total up to that date, so it counts once.
            Dim medianoche As New clsProducto_Transferencia_Stock
            medianoche.nuevoProductoTransferenciaStock()
            medianoche.setfec_producto_transferencia_stock("2024-03-05")
            medianoche.setcan_producto_transferencia_stock("2")
            medianoche.setcosto_producto_transferencia_stock("5")
            medianoche.setes_ctacte("True")
            medianoche.setfk_id_operario(ID_AJENO.ToString())
            medianoche.setfk_id_producto(idProducto.ToString())
            medianoche.setfk_id_producto_deposito_origen(idCentral.ToString())
            medianoche.setfk_id_producto_deposito_destino(idSucursal.ToString())
            Assert.True(medianoche.guardarProductoTransferenciaStock())
            Dim transferencias As New clsProductos_Transferencias_Stock
            ' Up to the midnight date only the first transfer, of 3, counts. The 2 stamped at
            ' midnight is left out.
            Assert.Equal(3.0, transferencias.traerCantidadProductosTransferenciasStock_HastaFecha("True", "2024-03-05", idProducto))
            ' From that date on only the midnight transfer is listed: one row.
            Assert.Equal(1, transferencias.getProductosTransferenciasStock_IDProducto_DesdeFecha_DataSet("True", "2024-03-05", idProducto).Tables(0).Rows.Count)
        Finally
            ' Every movement kind is deleted by product before the depots and catalogue they point
            ' at.
            For Each tabla In {"productos_ajustes_stock", "productos_transferencias_stock", "productos_pendientes_clientes", "productos_demanda_no_satisfecha"}
                Ejecutar("DELETE FROM " & tabla & " WHERE fk_id_producto = @p0", idProducto)
            Next
            ' Both depots go in one call through the ParamArray.
            Borrar("productos_depositos", "id_producto_deposito", idCentral, idSucursal)
            BorrarCatalogo(idMarca, idRubro, idProducto)
        End Try
    End Sub

    ''' <summary>
    ''' Flour and water make bread through a formula. A cost change in flour flows to the bread, and
    ''' a production order moves stock.
    ''' </summary>
    <Fact>
    Public Sub CostosPorProveedorFormulaYOrdenDeProduccion()
        Dim idMarca As Long = NuevaMarca("ZA MARCA FORMULA", "0")
        Dim idRubro As Long = NuevoRubro("ZA RUBRO FORMULA", "0")
        Dim idHarina As Long = NuevoProducto("ZA HARINA", "ZA-H1", idMarca, idRubro, "10")
        Dim idAgua As Long = NuevoProducto("ZA AGUA", "ZA-A1", idMarca, idRubro, "2")
        Dim idPan As Long = NuevoProducto("ZA PAN", "ZA-PAN", idMarca, idRubro, "0")
        ' There is no helper for suppliers, so the row is inserted directly. RETURNING gives its
        ' id under the column name Valor reads.
        Dim idProveedor As Long = CLng(Valor("INSERT INTO proveedores (raz_soc_proveedor) VALUES ('ZA PROVEEDOR') RETURNING id_proveedor AS valor"))
        Dim idDeposito As Long = NuevoDeposito("ZA PLANTA")
        Try
            ' Formula: 2 units of bread from 3 of flour and 1 of water.
            Dim formula As New clsProducto_Formula
            formula.setfec_ult_act_producto_formula("2024-04-01 10:00:00")
            formula.setcan_producto_formula("2")
            formula.setobs_producto_formula("ZA")
            formula.setfk_id_operario(ID_AJENO.ToString())
            formula.setfk_id_producto(idPan.ToString())
            Assert.True(formula.guardarProductoFormula())
            ' The formula id is the highest one, and the items below point at it.
            Dim idFormula As Long = CLng(New clsProductos_Formulas().MaximoValor())
            Dim item As Integer = 0
            ' Each array is product id, quantity and net amount. The item number counts 1, 2 in
            ' order.
            For Each par In {New Long() {idHarina, 3, 10}, New Long() {idAgua, 1, 2}}
                item += 1
                Dim fi As New clsProducto_Formula_Item
                fi.setfec_ult_act_producto_formula_item("2024-04-01 10:00:00")
                fi.setcan_producto_formula_item(par(1).ToString())
                fi.setobs_producto_formula_item("ZA")
                fi.setporc_iva_producto_formula_item("21")
                fi.setimp_neto_producto_formula_item(par(2).ToString())
                fi.setitem_producto_formula_item(item.ToString())
                fi.setfk_id_producto(par(0).ToString())
                fi.setfk_id_producto_formula(idFormula.ToString())
                Assert.True(fi.guardarProductoFormulaItem())
            Next
            Dim items As New clsProductos_Formulas_Items
            ' The items add up to 3 x 10 + 1 x 2 = 32.
            Assert.Equal(32.0, items.traerImporteProductosFormulasItems(idFormula))
            Assert.Equal(2, items.getProductosFormulasItems_DataSet(idFormula).Tables(0).Rows.Count)
            ' The check is true when the product is an ingredient of any formula.
            Assert.True(New clsProducto_Formula_Item().existeProducto_en_Formula(idHarina))
            ' Editing the formula as loaded keeps its operator, so it is still found afterwards.
            Dim editada As New clsProducto_Formula
            editada.getProductoFormula(idPan)
            editada.setobs_producto_formula("ZA EDITADA")
            editada.setfec_ult_act_producto_formula("2024-04-01 11:00:00")
            Assert.True(editada.actualizarProductoFormula(idPan))
            Dim releida As New clsProducto_Formula
            releida.getProductoFormula(idPan)
            Assert.Equal("ZA EDITADA", releida.getobs_producto_formula())
            ' The saved operator is compared as text, as the getters return it.
            Assert.Equal(ID_AJENO.ToString(), releida.getfk_id_operario())
            Assert.Equal("ZA OPERARIO", releida.getdes_operario())

            ' A new flour cost goes to the product, its history and the formula items, and the
            ' bread's cost becomes (3 x 12 + 1 x 2) / 2 = 19.
            Dim costo As New clsProducto_Costo
            costo.nuevaProductoCosto()
            costo.setimp_producto_costo("12")
            costo.setfec_producto_costo("2024-04-02 10:00:00")
            costo.setfk_id_operario(ID_AJENO.ToString())
            costo.setfk_id_producto(idHarina.ToString())
            ' Both flags are on, and the test expects the flour, its history and the bread's
            ' formula cost all to change.
            Assert.True(costo.guardarProductoCosto(True, True))
            Dim p As New clsProducto
            p.getProducto(idHarina)
            Assert.Equal(12.0, CDbl(p.getcosto_producto()))
            p.getProducto(idPan)
            Assert.Equal(19.0, CDbl(p.getcosto_producto()))
            ' The last cost change comes back as day/month/year text, not as a Date.
            Assert.Equal("02/04/2024", costo.traerUltimoCambioCosto(idHarina))
            ' The flour cost change also wrote one cost row for the bread.
            Assert.Equal(1, New clsProductos_Costos().getProductosCostos_DataSet(idPan).Tables(0).Rows.Count)
            ' A cost row read back carries its operator.
            Dim costoLeido As New clsProducto_Costo
            ' The flour's latest cost row is the one just saved by guardarProductoCosto.
            costoLeido.getProductoCosto(CLng(Valor("SELECT MAX(id_producto_costo) AS valor FROM productos_costos WHERE fk_id_producto = @p0", idHarina)))
            Assert.Equal(ID_AJENO.ToString(), costoLeido.getfk_id_operario())
            Assert.Equal("ZA OPERARIO", costoLeido.getdes_operario())

            ' Costs by supplier: one active cost per product and supplier.
            Dim cpp As New clsProducto_Costo_Por_Proveedor
            cpp.nuevaProductoCostoPorProveedor()
            cpp.setfec_vig_producto_costo_por_proveedor("2024-04-03")
            cpp.setcod_producto_costo_por_proveedor("PRV-H")
            cpp.setdes_producto_costo_por_proveedor("HARINA 000")
            cpp.setobs_producto_costo_por_proveedor("")
            cpp.setes_activo("True")
            cpp.setcosto_unit_producto_costo_por_proveedor("11.5")
            cpp.setfk_id_proveedor(idProveedor.ToString())
            cpp.setfk_id_operario(ID_AJENO.ToString())
            cpp.setfk_id_producto(idHarina.ToString())
            ' One active cost for this product and supplier, found both by product and by the
            ' supplier's own code.
            Assert.True(cpp.guardarProductoCostoPorProveedor())
            Assert.True(cpp.existeProducto_enProductoCostoPorProveedor(idHarina, idProveedor))
            Assert.True(cpp.existeProducto_enProductoCostoPorProveedor_x_Codigo("PRV-H", idProveedor))
            ' Loaded by id or by product and supplier, the record names its supplier.
            Dim cppLeido As New clsProducto_Costo_Por_Proveedor
            cppLeido.getProductoCostoPorProveedor(idHarina, idProveedor)
            Assert.Equal("ZA PROVEEDOR", cppLeido.getraz_soc_proveedor())
            Dim cppPorId As New clsProducto_Costo_Por_Proveedor
            ' The id read from the first load feeds the load by id, so both paths are checked to
            ' carry the supplier name.
            cppPorId.getProductoCostoPorProveedor(CLng(cppLeido.getid_producto_costo_por_proveedor()))
            Assert.Equal("ZA PROVEEDOR", cppPorId.getraz_soc_proveedor())
            Assert.Equal(1, New clsProductos_Costos_Por_Proveedor().getProductos_Costos_Por_Proveedor_DataSet(idHarina).Tables(0).Rows.Count)
            ' An active product of the supplier, included in the comparison, is listed under its code.
            Ejecutar("UPDATE productos SET incluir_en_comparativa = True, cod_comparativa = 'ZA-CMP', fk_id_proveedor = @p0 WHERE id_producto = @p1", idProveedor, idHarina)
            Dim comparativa As DataTable = New clsProductos().getProductosComparativa_DataSet("ZA-CMP").Tables(0)
            Assert.Equal(1, comparativa.Rows.Count)
            Assert.Equal("ZA PROVEEDOR", comparativa.Rows(0)("Proveedor"))

            ' Production order: the next number, saved, read back and counted in stock when done.
            Dim orden As New clsOrden_Produccion
            ' The order number is one above the current highest. The check right after the save
            ' confirms it became the new highest.
            Dim numero As Long = orden.getMayor_Nro_OCP() + 1
            orden.nuevoOrden_Produccion()
            orden.setfec_orden_produccion("2024-04-05")
            orden.setfec_carga_orden_produccion("2024-04-05 09:00:00")
            orden.setfec_cambio_estado_orden_produccion("2024-04-05 09:00:00")
            orden.setnro_orden_produccion(numero.ToString())
            orden.setcan_orden_produccion("5")
            ' The state "TERMINADA" is what makes the order count in stock, per the comment above.
            orden.setestado_orden_produccion("TERMINADA")
            orden.setes_ctacte("True")
            orden.setobs_orden_produccion("ZA")
            orden.setfk_id_producto_deposito(idDeposito.ToString())
            orden.setfk_id_operario(ID_AJENO.ToString())
            orden.setfk_id_producto(idPan.ToString())
            ' This is the bread yield per formula run. With 5 runs the stock of bread becomes 5 x
            ' 2 = 10.
            orden.setcan_producto_formula("2")
            Assert.True(orden.guardarOrden_Produccion())
            Assert.Equal(numero, orden.getMayor_Nro_OCP())
            Assert.True(orden.existeOP(CInt(numero)))
            Dim idOrden As Long = CLng(New clsOrdenes_Produccion().MaximoValor())
            ' One item of 3 flour per run. Over the order's 5 runs that is -15 in the plant depot.
            Dim opi As New clsOrden_Produccion_Item
            opi.setcan_orden_produccion_item("3")
            opi.setitem_orden_produccion_item("1")
            opi.setporc_iva_orden_produccion_item("21")
            opi.setimp_neto_orden_produccion_item("12")
            opi.setobs_orden_produccion_item("ZA")
            opi.setfk_id_producto_deposito(idDeposito.ToString())
            opi.setfk_id_orden_produccion(idOrden.ToString())
            opi.setfk_id_producto(idHarina.ToString())
            Assert.True(opi.guardarOrdenProduccionItem())
            ' Reloading by id fills the product description and the state-change timestamp.
            orden.getOrdenProduccion(idOrden)
            Assert.Equal("ZA PAN", orden.getdes_producto())
            Assert.Equal(New Date(2024, 4, 5, 9, 0, 0), CDate(orden.getfec_cambio_estado_orden_produccion()))
            ' 5 orders x 2 breads made; 5 x 3 flour used.
            Assert.Equal(10.0, p.getStock("True", idPan, idDeposito))
            Assert.Equal(-15.0, p.getStock("True", idHarina, idDeposito))
        Finally
            ' Order items and orders go before formula items, formulas, costs, supplier, depot and
            ' catalogue, children before the rows they point at.
            Borrar("ordenes_produccion_items", "fk_id_producto", idHarina)
            Borrar("ordenes_produccion", "fk_id_producto", idPan)
            Borrar("productos_formulas_items", "fk_id_producto", idHarina, idAgua)
            Borrar("productos_formulas", "fk_id_producto", idPan)
            Borrar("productos_costos", "fk_id_producto", idHarina, idPan)
            Borrar("productos_costos_por_proveedor", "fk_id_producto", idHarina)
            Borrar("proveedores", "id_proveedor", idProveedor)
            Borrar("productos_depositos", "id_producto_deposito", idDeposito)
            BorrarCatalogo(idMarca, idRubro, idHarina, idAgua, idPan)
        End Try
    End Sub

    <Fact>
    Public Sub PromocionVigenteConSusProductos()
        Dim idMarca As Long = NuevaMarca("ZA MARCA PROMO", "0")
        Dim idRubro As Long = NuevoRubro("ZA RUBRO PROMO", "0")
        Dim idProducto As Long = NuevoProducto("ZA GALLETITA", "ZA-G1", idMarca, idRubro, "3")
        ' It starts at 0 so the Finally block can run even if the save fails. An id of 0 matches
        ' no row.
        Dim idPromocion As Long = 0
        Try
            Dim promo As New clsPromocion
            promo.nuevoPromocion()
            promo.setdes_promocion("ZA 2X1")
            ' Dates are built from today so the promotion is in force whenever the test runs.
            promo.setini_promocion(Date.Today.AddDays(-1).ToString("yyyy-MM-dd"))
            promo.setfin_promocion(Date.Today.AddDays(1).ToString("yyyy-MM-dd"))
            promo.setfk_id_operario(ID_AJENO.ToString())
            promo.setobs_promocion("ZA")
            Assert.True(promo.guardarPromocion())
            idPromocion = CLng(New clsPromociones().MaximoValor())
            ' Saved without products yet, it is listed with no items.
            Dim sinItems As DataTable = New clsPromociones().getPromociones_DataSet("", "", "ZA 2X1").Tables(0)
            Assert.Equal(1, sinItems.Rows.Count)
            ' A promotion with no products shows 0 in its Items column, not a missing row.
            Assert.Equal(0L, CLng(sinItems.Rows(0)("Items")))
            Dim pxp As New clsProducto_x_Promocion
            pxp.nuevaProducto_x_Promocion()
            pxp.setcan_producto_x_promocion("2")
            pxp.setobs_producto_x_promocion("ZA")
            pxp.setimp_neto_producto_x_promocion("4.5")
            pxp.setfk_id_promocion(idPromocion.ToString())
            pxp.setfk_id_producto(idProducto.ToString())
            Assert.True(pxp.guardarProducto_x_Promocion())
            Assert.True(pxp.existeProducto_enPromocionVigente(idProducto))
            ' Passing the promotion's own id leaves it out, so no other promotion in force holds
            ' the product.
            Assert.False(pxp.existeProducto_enPromocionVigente(idProducto, idPromocion))
            Dim ds As DataTable = New clsPromociones().getPromociones_DataSet("", "", "ZA 2X1").Tables(0)
            Assert.Equal(1, ds.Rows.Count)
            ' The total is quantity times amount: 2 x 4.5 = 9.
            Assert.Equal(9D, CDec(ds.Rows(0)("$ Total")))
            ' Ended yesterday: no longer in force.
            promo.getPromocion(idPromocion)
            ' The promotion is reloaded first so only its end date changes on update.
            promo.setfin_promocion(Date.Today.AddDays(-1).ToString("yyyy-MM-dd"))
            Assert.True(promo.actualizarPromocion(idPromocion))
            Assert.False(pxp.existeProducto_enPromocionVigente(idProducto))
            ' The items are removed before the promotion they belong to.
            Assert.True(pxp.eliminarProducto_x_Promocion_xIDPromocion(idPromocion))
            Assert.True(promo.eliminarPromocion(idPromocion))
        Finally
            Borrar("productos_x_promociones", "fk_id_producto", idProducto)
            Borrar("promociones", "id_promocion", idPromocion)
            BorrarCatalogo(idMarca, idRubro, idProducto)
        End Try
    End Sub

    <Fact>
    Public Sub SucursalesEInformes()
        ' Branch number 7 is set with one printer and electronic invoicing on. The id is then
        ' found by that number.
        Dim suc As New clsSucursal
        suc.nuevoSucursal()
        suc.setnro_sucursal("7")
        suc.setobs_sucursal("ZA")
        suc.setimpresora_sucursal("ZA IMPRESORA")
        suc.setreporte_a_sucursal("a.rpt")
        suc.setes_bono_fiscal("False")
        suc.setes_cai("False")
        suc.setes_factura_linea("False")
        suc.setes_factura_electronica("True")
        suc.setes_fiscal("False")
        Assert.True(suc.guardarSucursal())
        ' This assumes no other branch numbered 7 exists in the test database.
        Dim idSuc As Long = CLng(Valor("SELECT id_sucursal AS valor FROM sucursales WHERE nro_sucursal = 7"))
        Try
            Assert.True(suc.esSucursalRepetida(7))
            ' The update check leaves out the branch's own id, so its number does not count
            ' against itself.
            Assert.False(suc.esSucursalRepetidaActualizar(7, idSuc))
            Dim leida As New clsSucursal
            ' Loading by branch number fills the same fields as loading by id.
            leida.getSucursal_x_NroSucursal(7)
            Assert.Equal("ZA IMPRESORA", leida.getimpresora_sucursal())
            Assert.True(CBool(leida.getes_factura_electronica()))
            leida.setimpresora_sucursal("ZA OTRA")
            ' Only the printer changes. The reload by id below confirms it.
            Assert.True(leida.actualizarSucursal(idSuc))
            leida.getSucursal(idSuc)
            Assert.Equal("ZA OTRA", leida.getimpresora_sucursal())
            Assert.Equal(1, New clsSucursales().getSucursales_DataSet().Tables(0).Select("ID = " & idSuc).Length)
            ' After deletion number 7 is free again.
            Assert.True(suc.eliminarSucursal(idSuc))
            Assert.False(suc.esSucursalRepetida(7))
        Finally
            ' The delete runs again in Finally in case eliminarSucursal never ran.
            Borrar("sucursales", "id_sucursal", idSuc)
        End Try

        ' The report settings live in a single row. The first address is kept so it can be written
        ' back at the end.
        Dim informes As New clsConfiguracionInformes
        Dim correo As String = informes.getcorreo_informes_gi1()
        informes.settotal_vendido("True")
        informes.setcorreo_informes_gi1("za@ejemplo.com")
        informes.setcorreo_informes_gi2("")
        informes.sethora_informes_gi("09:30")
        For Each bandera In {"enviar_iva_ventas_compras", "enviar_informe_dia_anterior", "ventas_separadas_por_puntos_ventas", "top_cinco_ventas_diarias", "total_pagado", "top_diez_clientes_mensuales", "ventas_agrupadas_por_vendedor", "incluir_iva", "total_cobrado", "total_comprado"}
            ' Each flag's setter is named "set" plus the flag, called late-bound with "False".
            ' incluir_iva is then turned back on below.
            CallByName(informes, "set" & bandera, CallType.Method, "False")
        Next
        informes.setincluir_iva("True")
        informes.actualizarConfiguracionInformes()
        ' A new instance reads the saved row without any load call.
        Dim leidos As New clsConfiguracionInformes
        Assert.Equal("za@ejemplo.com", leidos.getcorreo_informes_gi1())
        Assert.Equal("09:30", leidos.gethora_informes_gi())
        Assert.True(CBool(leidos.getincluir_iva()))
        Assert.True(CBool(leidos.gettotal_vendido()))
        Assert.False(CBool(leidos.gettotal_cobrado()))
        ' The changed columns are written straight back to their earlier values, with the saved
        ' address as @p0.
        Ejecutar("UPDATE configuracion_informes SET correo_informes_gi1 = @p0, incluir_iva = False, total_vendido = 'False', hora_informes_gi = '08:00'", correo)
    End Sub

    ''' <summary>Like the settings form: every getter's value goes back through its setter.</summary>
    Private Shared Sub CargarConfiguracion(ByVal config As clsConfiguracionSistema)
        ' Getters whose setter is not "set" plus the rest of the name. Keys are lowercase because
        ' lookups use the lowercased getter name. For example, getTipoRedondeo becomes
        ' "gettiporedondeo" and maps to settipo_redondeo.
        Dim nombres As New Dictionary(Of String, String) From {
            {"getcuit", "setcuit_empresa"}, {"getib", "setib_empresa"}, {"gettiporedondeo", "settipo_redondeo"},
            {"getpreguntar_si_actualiza_costo_producto_en_compras", "setpreguntarSiActualizaCostoProductoEnCompras"}}
        For Each getter In GetType(clsConfiguracionSistema).GetMethods()
            ' Only parameterless getters are copied. The error message getter has no setting
            ' behind it.
            If Not getter.Name.StartsWith("get") OrElse getter.GetParameters().Length > 0 OrElse getter.Name = "getMensajedeError" Then Continue For
            Dim setter As String = If(nombres.ContainsKey(getter.Name.ToLower()), nombres(getter.Name.ToLower()), "set" & getter.Name.Substring(3))
            ' CStr turns Nothing into an empty string, and Trim drops padding. CallByName fails if
            ' a setter with the derived name does not exist.
            CallByName(config, setter, CallType.Method, CStr(getter.Invoke(config, Nothing)).Trim())
        Next
    End Sub

    <Fact>
    Public Sub ConfiguracionDelSistemaSeLeeYSeGuardaEnSuFila()
        Dim config As New clsConfiguracionSistema
        ' These values come from the seeded settings row, which the constructor reads.
        Assert.True(CBool(config.getpedidos_remotos()))
        Assert.True(CBool(config.getutilizar_marcas_rubros_en_pedidos_remotos()))
        Assert.True(CBool(config.getmostrar_imagenes_productos_remotos()))
        Assert.False(CBool(config.getmostrar_stock_productos_remotos()))
        Assert.True(CBool(config.getmostrar_columna_producto_sin_iva()))
        Assert.False(CBool(config.getredondear_precios_productos()))
        Assert.Equal("Centecimal", config.getTipoRedondeo())
        Assert.Equal("Empresa de prueba", config.getnombre_fantasia_empresa())
        Assert.Equal(10, CInt(config.getcant_items_factura()))

        ' Load every setting, change some, save the row and read them back.
        CargarConfiguracion(config)
        ' The apostrophe checks that a quote in text survives the save.
        config.setnombre_fantasia_empresa("ZA O'Neil")
        config.setcant_items_factura("12")
        config.settipo_redondeo("Decimal")
        config.setmostrar_stock_productos_remotos("True")
        config.setcuit_empresa("20-12345678-9")
        config.setfecha_tope("2024-06-30")
        config.setdiferencia_valida("0.5")
        config.setfk_id_moneda_alta_cv("1")
        config.actualizarConfiguracion_Sistema()
        ' A second instance reads the saved row back from the table.
        Dim leida As New clsConfiguracionSistema
        Try
            Assert.Equal("ZA O'Neil", leida.getnombre_fantasia_empresa())
            Assert.Equal(12, CInt(leida.getcant_items_factura()))
            Assert.Equal("Decimal", leida.getTipoRedondeo())
            Assert.True(CBool(leida.getmostrar_stock_productos_remotos()))
            Assert.Equal("20-12345678-9", leida.getcuit())
            Assert.Equal(New Date(2024, 6, 30), CDate(leida.getfecha_tope()))
            Assert.Equal(0.5, CDbl(leida.getdiferencia_valida()))
            ' Settings not changed kept their values.
            Assert.True(CBool(leida.getpedidos_remotos()))
            Assert.Equal(1, CInt(leida.getnro_suc_factura()))
            ' With no settings row the minimum FCE amount is still a number.
            Ejecutar("DELETE FROM configuracion_sistema")
            Assert.Equal("0", leida.getimporte_minimo_fce())
        Finally
            ' The table is emptied and one row with id 1 is inserted for later tests. Columns not
            ' listed take whatever the table gives them.
            Ejecutar("DELETE FROM configuracion_sistema")
            Ejecutar("INSERT INTO configuracion_sistema (id_configuracion_sistema) VALUES (1)")
        End Try
    End Sub

End Class
