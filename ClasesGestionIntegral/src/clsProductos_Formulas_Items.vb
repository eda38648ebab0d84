' Runs read queries over productos_formulas_items as a set: the highest item id, the item count
' and total amount of one formula, and two DataSets, one listing a formula's items and one listing
' the formulas in which a given product appears as an item. Each query method replaces
' conPostgreSQL with a new connection object, runs one statement and closes it. siguiente,
' estaVacio, primero and CantidadRegistros only forward to conPostgreSQL, so they act on the
' result of whichever query ran on it last and must be called after one.
Imports ClasesConexionGestionIntegral

''' -----------------------------------------------------------------------------------------------------------
''' Project	 : ClasesGestionIntegral
''' Class	 : clsProductos_Formulas_Items
''' -----------------------------------------------------------------------------------------------------------
''' <summary>
''' Clase de Productos_Formulas_Items
''' </summary>
''' <remarks>
''' </remarks>
''' -----------------------------------------------------------------------------------------------------------
Public Class clsProductos_Formulas_Items

    '------------------------------
    '--- Variables Privadas
    '------------------------------
    Private query As String
    Private util As New ClasesGestionIntegral.clsUtilidades

    ''' <summary>
    ''' Returns the highest id_producto_formula_item as the raw value from getCampo, with no null
    ''' handling; on an empty table MAX yields NULL. The value is read after closeConection, from
    ''' results the connection object kept.
    ''' </summary>
    Public Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT MAX(id_producto_formula_item) AS ""idPFI"" FROM productos_formulas_items"

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        MaximoValor = conPostgreSQL.getCampo("idPFI")
    End Function

    ''' *************************************************************************************************************
    ''' Procedimiento:		getCantidadItemsFormula
    ''' Descripción:		Trae la cantidad de items de una formula
    ''' *************************************************************************************************************
    Public Function getCantidadItemsFormula(ByVal idPF As Long) As Integer
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' COUNT without GROUP BY returns one row even when nothing matches, so a formula with no
        ' items yields 0 from the count itself and a formula with three items yields 3.
        query = "SELECT COUNT(pfi.id_producto_formula_item) AS ""Cantidad"" FROM productos_formulas_items AS pfi "
        query &= "WHERE pfi.fk_id_producto_formula = " & idPF & " "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getCantidadItemsFormula = 0
        Else
            getCantidadItemsFormula = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Cantidad"))
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' *************************************************************************************************************
    ''' Procedimiento:		traerImporteProductosFormulasItems
    ''' Descripción:		Trae el Importe de Items de una Formula
    ''' *************************************************************************************************************
    Public Function traerImporteProductosFormulasItems(ByVal idPF As Long) As Double
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT  "
        ' Formula total as the sum of quantity times net unit amount over its items; items of 2 at
        ' 10.5 and 3 at 4 give 21 + 12 = 33. With no items SUM still returns one row holding NULL,
        ' which obtenerNumeroNoNulo then maps.
        query &= "SUM(pfi.can_producto_formula_item * pfi.imp_neto_producto_formula_item) AS ""Importe"" "
        query &= "FROM productos_formulas_items pfi, "
        query &= "productos_formulas pf "
        query &= "WHERE pfi.fk_id_producto_formula = pf.id_producto_formula "
        query &= "AND pfi.fk_id_producto_formula = " & idPF & " "

        conPostgreSQL.consultas(query)
        If Not conPostgreSQL.estaVacio Then
            traerImporteProductosFormulasItems = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporteProductosFormulasItems = ""
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' *************************************************************************************************************
    ''' Procedimiento:		getProductosFormulasItems_DataSet
    ''' Descripción:		Trae Productos Formulas Items
    ''' *************************************************************************************************************
    Public Function getProductosFormulasItems_DataSet(ByVal idPF As Long) As System.Data.DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' The aliases become the column names of the returned DataSet, with accents, symbols and
        ' spaces, so code that reads columns by name must use these exact strings.
        query = "SELECT pfi.id_producto_formula_item AS ""IDPFI"", "
        query &= "pfi.fk_id_producto_formula AS ""IDPF"", "
        query &= "pfi.fk_id_producto AS ""IDProducto"", "
        query &= "pfi.item_producto_formula_item AS ""Item"", "
        query &= "p.cod_producto AS ""Código"", "
        query &= "p.des_producto AS ""Detalle"", "
        query &= "pfi.can_producto_formula_item AS ""Cantidad"", "
        query &= "pum.des_producto_unidad_de_medida AS ""Unidad Medida"", "
        query &= "pfi.imp_neto_producto_formula_item AS ""$ Unit."", "
        query &= "pfi.porc_iva_producto_formula_item AS ""% IVA"", "
        ' $ Total is computed per row as Cantidad times $ Unit., the same product that
        ' traerImporteProductosFormulasItems sums.
        query &= "pfi.can_producto_formula_item * pfi.imp_neto_producto_formula_item AS ""$ Total"", "
        query &= "pfi.fec_ult_act_producto_formula_item AS ""Ult. Act."", "
        query &= "pfi.obs_producto_formula_item AS ""Obs."" "
        ' These are inner joins: an item whose product or unit of measure row is missing is left
        ' out, so the row count can be lower than getCantidadItemsFormula for the same formula.
        query &= "FROM productos_formulas_items pfi, "
        query &= "productos p, "
        query &= "productos_unidades_de_medidas pum, "
        query &= "productos_formulas pf "
        query &= "WHERE pfi.fk_id_producto_formula = pf.id_producto_formula "
        query &= "AND pfi.fk_id_producto = p.id_producto "
        query &= "AND p.fk_id_producto_unidad_de_medida = pum.id_producto_unidad_de_medida "
        query &= "AND pfi.fk_id_producto_formula = " & idPF & " "
        query &= "ORDER BY pfi.item_producto_formula_item "

        Dim ds As System.Data.DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
        Return ds
    End Function

    ''' *************************************************************************************************************
    ''' Procedimiento:		getProductosEnFormulas_DataSet
    ''' Descripción:		Trae Productos Formulas donde esta un producto
    ''' *************************************************************************************************************
    Public Function getProductosEnFormulas_DataSet(ByVal idProducto As Long) As System.Data.DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT pfi.id_producto_formula_item AS ""IDPFI"", "
        query &= "pfi.fk_id_producto_formula AS ""IDPF"", "
        query &= "pfi.fk_id_producto AS ""IDProducto"", "
        ' IDProductoProducido and CantFormula come from the formula row itself, not from the item.
        query &= "pf.fk_id_producto AS ""IDProductoProducido"", "
        query &= "pf.can_producto_formula AS ""CantFormula"", "
        query &= "pfi.item_producto_formula_item AS ""Item"", "
        query &= "p.costo_producto AS ""Costo"", "
        query &= "p.cod_producto AS ""Código"", "
        query &= "p.des_producto AS ""Detalle"", "
        query &= "pfi.can_producto_formula_item AS ""Cantidad"", "
        query &= "pum.des_producto_unidad_de_medida AS ""Unidad Medida"", "
        query &= "pfi.imp_neto_producto_formula_item AS ""$ Unit."", "
        query &= "pfi.porc_iva_producto_formula_item AS ""% IVA"", "
        query &= "pfi.can_producto_formula_item * pfi.imp_neto_producto_formula_item AS ""$ Total"", "
        query &= "pfi.fec_ult_act_producto_formula_item AS ""Ult. Act."", "
        query &= "pfi.obs_producto_formula_item AS ""Obs."" "
        query &= "FROM productos_formulas_items pfi, "
        query &= "productos p, "
        query &= "productos_unidades_de_medidas pum, "
        query &= "productos_formulas pf "
        query &= "WHERE pfi.fk_id_producto_formula = pf.id_producto_formula "
        ' p is joined on the formula's product, so Costo, Código, Detalle and Unidad Medida
        ' describe the product the formula makes, while the filter below selects items whose own
        ' product is idProducto.
        query &= "AND pf.fk_id_producto = p.id_producto "
        query &= "AND p.fk_id_producto_unidad_de_medida = pum.id_producto_unidad_de_medida "
        query &= "AND pfi.fk_id_producto = " & idProducto & " "
        query &= "ORDER BY pfi.item_producto_formula_item "

        Dim ds As System.Data.DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
        Return ds
    End Function

    ''' *************************************************************************************************************
    ''' Procedimiento:		siguiente
    ''' Descripción:		Avanza al siguiente registro de la consulta
    ''' *************************************************************************************************************
    Public Function siguiente() As Boolean
        ' Moves the cursor of the result last loaded into conPostgreSQL; the Boolean comes
        ' straight from its Siguiente.
        siguiente = conPostgreSQL.Siguiente()
    End Function

    ''' *************************************************************************************************************
    ''' Procedimiento:		estaVacio
    ''' Descripción:		Determina si la consulta esta vacía
    ''' *************************************************************************************************************
    Public Function estaVacio() As Boolean
        ' After getCantidadItemsFormula or traerImporteProductosFormulasItems this is always
        ' False, because their aggregate queries return exactly one row.
        estaVacio = conPostgreSQL.estaVacio()
    End Function

    Public Sub primero()
        ' Returns the cursor to the first row of the current result, so a caller can walk the rows
        ' again with siguiente.
        conPostgreSQL.Primero()
    End Sub

    ''' *************************************************************************************************************
    ''' Procedimiento:		CantidadRegistros
    ''' Descripción:		Devuelve el número de registros que hay
    ''' *************************************************************************************************************
    Public Function CantidadRegistros() As Long
        ' Forwards TotalFilas of conPostgreSQL, which reflects whichever query ran on it last.
        CantidadRegistros = conPostgreSQL.TotalFilas
    End Function

End Class
