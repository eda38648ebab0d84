' Maps one row of productos_formulas_items (a formula line naming an ingredient product, its
' quantity, net unit amount, VAT percentage, position and observation) to string fields on the
' object. Callers fill the fields through the set methods, optionally after
' nuevaProductoFormulaItem clears them, then insert with guardarProductoFormulaItem or update with
' actualizarProductoFormulaItem; getProductoFormulaItem loads a row back into the same fields for
' the get methods. Each database method replaces conPostgreSQL with a new connection object, opens
' it, runs one statement built by concatenation into query, and closes it. Numeric text is
' converted only when a statement is built, so bad input surfaces there rather than in the
' setters.
Imports ClasesConexionGestionIntegral

''' -----------------------------------------------------------------------------------------------------------
''' Project	 : ClasesGestionIntegral
''' Class	 : clsProducto_Formula_Item
''' -----------------------------------------------------------------------------------------------------------
''' <summary>
''' Clase de Productos_Formulas_Items
''' </summary>
''' <remarks>
''' </remarks>
''' -----------------------------------------------------------------------------------------------------------
Public Class clsProducto_Formula_Item

    '------------------------------
    '--- Variables Privadas
    '------------------------------
    Private util As New clsUtilidades
    Private MensajedeError As String

    ''' <summary>
    ''' Holds the statement most recently built; every database method rebuilds it from scratch, so
    ''' it carries nothing from one call to the next.
    ''' </summary>
    Private query As String

    ''' <summary>
    ''' Stored already formatted as yyyy-MM-dd HH:mm:ss when set through its setter, so it can be
    ''' quoted straight into SQL; a value loaded by getProductoFormulaItem is kept as the query
    ''' returned it instead.
    ''' </summary>
    Private v_fec_ult_act_producto_formula_item As String
    Private v_obs_producto_formula_item As String

    ''' <summary>
    ''' The numeric values are kept as text; the save and update methods convert them with CDbl,
    ''' CInt or CLng, which throw if the text is empty or not a number in the current culture.
    ''' </summary>
    Private v_can_producto_formula_item As String
    ''' <summary>
    ''' Filled only by getProductoFormulaItem; the insert never sends it, and the update takes the
    ''' id as a parameter instead of reading this field.
    ''' </summary>
    Private v_id_producto_formula_item As String
    Private v_fk_id_producto_formula As String
    Private v_fk_id_producto As String
    Private v_imp_neto_producto_formula_item As String
    Private v_porc_iva_producto_formula_item As String
    Private v_item_producto_formula_item As String

    ''' *************************************************************************************************************
    ''' Procedimiento:		nuevaProductoFormulaItem
    ''' Descripción:		Nueva Producto_Formula_Item
    ''' *************************************************************************************************************
    Public Sub nuevaProductoFormulaItem()
        ' Resets every field to an empty string, including the id. A save straight after this
        ' fails in the numeric conversions, so quantity, net amount, VAT, item and both foreign
        ' keys must be set before guardarProductoFormulaItem.
        v_fk_id_producto = ""
        v_obs_producto_formula_item = ""
        v_id_producto_formula_item = ""
        v_item_producto_formula_item = ""
        v_can_producto_formula_item = ""
        v_fec_ult_act_producto_formula_item = ""
        v_fk_id_producto_formula = ""
        v_imp_neto_producto_formula_item = ""
        v_porc_iva_producto_formula_item = ""
    End Sub

    ''' *************************************************************************************************************
    ''' Procedimiento:		guardarProductoFormulaItem
    ''' Descripción:		Guarda Producto_Formula_Item
    ''' *************************************************************************************************************
    Public Function guardarProductoFormulaItem() As Boolean
        ' Each call replaces conPostgreSQL with a fresh object, so any result set an earlier call
        ' left in it is gone afterwards.
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "INSERT INTO productos_formulas_items "
        query &= "(fec_ult_act_producto_formula_item, "
        query &= "can_producto_formula_item, "
        query &= "obs_producto_formula_item, "
        query &= "porc_iva_producto_formula_item, "
        query &= "imp_neto_producto_formula_item, "
        query &= "item_producto_formula_item, "
        query &= "fk_id_producto, "
        query &= "fk_id_producto_formula) "
        ' The column list leaves out id_producto_formula_item, so the new row's id comes from the
        ' table's default. The date is quoted exactly as stored, which relies on
        ' setfec_ult_act_producto_formula_item having formatted it.
        query &= "VALUES ('" & v_fec_ult_act_producto_formula_item & "', "
        ' CDbl parses with the current culture and ToString(InvariantCulture) writes a dot as
        ' decimal separator; under a culture with a comma separator the text 12,5 becomes 12.5 in
        ' the SQL.
        query &= CDbl(v_can_producto_formula_item).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        ' Single quotes in the observation are doubled so the text stays one SQL string literal;
        ' for example it's becomes it''s.
        query &= "'" & Replace(v_obs_producto_formula_item, "'", "''") & "', "
        query &= CDbl(v_porc_iva_producto_formula_item).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= CDbl(v_imp_neto_producto_formula_item).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        ' CInt and CLng turn the stored text into plain integers for the item number and both
        ' keys, throwing if the text cannot be converted.
        query &= CInt(v_item_producto_formula_item) & ", "
        query &= CLng(v_fk_id_producto) & ", "
        query &= CLng(v_fk_id_producto_formula) & ") "

        ' The Boolean from insercion is returned after the connection is closed, so the close runs
        ' whether the insert reported success or failure.
        Dim resultado As Boolean = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return resultado
    End Function

    ''' *************************************************************************************************************
    ''' Procedimiento:		actualizarProductoFormulaItem
    ''' Descripción:		Actualiza Producto_Formula_Item
    ''' *************************************************************************************************************
    Public Function actualizarProductoFormulaItem(ByVal idPFI As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' Rewrites observation, date, quantity, net amount, VAT and ingredient product of one row;
        ' item_producto_formula_item and fk_id_producto_formula are left unchanged, the item
        ' number being changed only through actualizarItem_ProductoFormulaItem.
        query = "UPDATE productos_formulas_items "
        query &= "SET obs_producto_formula_item = '" & Replace(v_obs_producto_formula_item, "'", "''") & "', "
        query &= "fec_ult_act_producto_formula_item = '" & v_fec_ult_act_producto_formula_item & "', "
        query &= "can_producto_formula_item = " & CDbl(v_can_producto_formula_item).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= "imp_neto_producto_formula_item = " & CDbl(v_imp_neto_producto_formula_item).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= "porc_iva_producto_formula_item = " & CDbl(v_porc_iva_producto_formula_item).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= "fk_id_producto = " & CLng(v_fk_id_producto) & " "
        ' The row is chosen by the idPFI argument, not by the id field that getProductoFormulaItem
        ' loads.
        query &= "WHERE (id_producto_formula_item = " & idPFI & ")"

        Dim resultado As Boolean = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
        Return resultado
    End Function

    ''' *************************************************************************************************************
    ''' Procedimiento:		actualizarItem_ProductoFormulaItem
    ''' Descripción:		Actualiza Item en Producto_Formula_Item
    ''' *************************************************************************************************************
    Public Function actualizarItem_ProductoFormulaItem(ByVal idPFI As Long, ByVal item As Integer) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' Changes only the position of one item, so callers can renumber items without rewriting
        ' their other columns.
        query = "UPDATE productos_formulas_items "
        query &= "SET item_producto_formula_item = " & item & " "
        query &= "WHERE (id_producto_formula_item = " & idPFI & ")"

        Dim resultado As Boolean = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
        Return resultado
    End Function

    ''' *************************************************************************************************************
    ''' Procedimiento:		actualizarCosto_ProductoFormulaItem
    ''' Descripción:		Actualiza Costo en Producto_Formula_Item
    ''' *************************************************************************************************************
    Public Function actualizarCosto_ProductoFormulaItem(ByVal idProducto As Long, ByVal dblCosto As Double) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' Matches on fk_id_producto, so every item in every formula that uses the product as an
        ' ingredient gets the new net unit amount, not just one row.
        query = "UPDATE productos_formulas_items "
        query &= "SET imp_neto_producto_formula_item = " & dblCosto.ToString(System.Globalization.CultureInfo.InvariantCulture) & " "
        query &= "WHERE (fk_id_producto = " & idProducto & ")"

        Dim resultado As Boolean = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
        Return resultado
    End Function

    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setobs_producto_formula_item(ByVal obs_producto_formula_item As String)
        v_obs_producto_formula_item = obs_producto_formula_item
    End Sub

    Public Sub setcan_producto_formula_item(ByVal can_producto_formula_item As String)
        v_can_producto_formula_item = can_producto_formula_item
    End Sub

    Public Sub setfk_id_producto_formula(ByVal fk_id_producto_formula As String)
        v_fk_id_producto_formula = fk_id_producto_formula
    End Sub

    Public Sub setfk_id_producto(ByVal fk_id_producto As String)
        v_fk_id_producto = fk_id_producto
    End Sub

    Public Sub setfec_ult_act_producto_formula_item(ByVal fec_ult_act_producto_formula_item As String)
        ' CDate parses the text with the current culture and Format writes it back in a fixed
        ' year-month-day 24-hour form, so the SQL date does not depend on regional settings; text
        ' CDate cannot read throws here, not at save time.
        v_fec_ult_act_producto_formula_item = Format(CDate(fec_ult_act_producto_formula_item), "yyyy-MM-dd HH:mm:ss")
    End Sub

    Public Sub setimp_neto_producto_formula_item(ByVal imp_neto_producto_formula_item As String)
        v_imp_neto_producto_formula_item = imp_neto_producto_formula_item
    End Sub

    Public Sub setporc_iva_producto_formula_item(ByVal porc_iva_producto_formula_item As String)
        v_porc_iva_producto_formula_item = porc_iva_producto_formula_item
    End Sub

    Public Sub setitem_producto_formula_item(ByVal item_producto_formula_item As String)
        v_item_producto_formula_item = item_producto_formula_item
    End Sub

    Public Function getid_producto_formula_item() As String
        Return v_id_producto_formula_item
    End Function

    Public Function getcan_producto_formula_item() As String
        Return v_can_producto_formula_item
    End Function

    Public Function getfec_ult_act_producto_formula_item() As String
        Return v_fec_ult_act_producto_formula_item
    End Function

    Public Function getfk_id_producto_formula() As String
        Return v_fk_id_producto_formula
    End Function

    Public Function getfk_id_producto() As String
        Return v_fk_id_producto
    End Function

    Public Function getimp_neto_producto_formula_item() As String
        Return v_imp_neto_producto_formula_item
    End Function

    Public Function getporc_iva_producto_formula_item() As String
        Return v_porc_iva_producto_formula_item
    End Function

    Public Function getobs_producto_formula_item() As String
        Return v_obs_producto_formula_item
    End Function

    ''' <summary>
    ''' Loads one item by id into the fields. The join with productos_formulas means the row is
    ''' returned only when its parent formula exists.
    ''' </summary>
    Public Sub getProductoFormulaItem(ByVal idPFI As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT pfi.id_producto_formula_item, "
        query &= "pfi.fk_id_producto_formula, "
        query &= "pfi.fk_id_producto, "
        query &= "pfi.item_producto_formula_item, "
        query &= "pfi.can_producto_formula_item, "
        query &= "pfi.obs_producto_formula_item, "
        query &= "pfi.fec_ult_act_producto_formula_item, "
        query &= "pfi.imp_neto_producto_formula_item, "
        query &= "pfi.porc_iva_producto_formula_item "
        query &= "FROM productos_formulas_items pfi, "
        query &= "productos_formulas pf "
        query &= "WHERE pfi.fk_id_producto_formula = pf.id_producto_formula "
        query &= "AND pfi.id_producto_formula_item = " & idPFI & " "

        ' The connection is closed before the fields are read, so the getCampo calls below rely on
        ' values consultas has already kept in the conPostgreSQL object.
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        ' Text columns pass through obtenerValorNoNulo and numeric ones through
        ' obtenerNumeroNoNulo, so a NULL column is stored as whatever those helpers return for a
        ' null value.
        v_id_producto_formula_item = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_producto_formula_item"))
        v_can_producto_formula_item = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("can_producto_formula_item"))
        v_fec_ult_act_producto_formula_item = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_ult_act_producto_formula_item"))
        v_fk_id_producto_formula = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_producto_formula"))
        v_fk_id_producto = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_producto"))
        v_imp_neto_producto_formula_item = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_neto_producto_formula_item"))
        v_item_producto_formula_item = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("item_producto_formula_item"))
        v_porc_iva_producto_formula_item = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("porc_iva_producto_formula_item"))
        v_obs_producto_formula_item = util.obtenerValorNoNulo(conPostgreSQL.getCampo("obs_producto_formula_item"))
    End Sub

    ''' *************************************************************************************************************
    ''' Procedimiento:		eliminarProductoFormulaItem
    ''' Descripción:		Elimina Producto_Formula_Item
    ''' *************************************************************************************************************
    Public Function eliminarProductoFormulaItem(ByVal idPFI As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' Removes a single item by its id; the other items of the same formula keep their item
        ' numbers, so gaps in the numbering can remain.
        query = "DELETE "
        query &= "FROM productos_formulas_items "
        query &= "WHERE (id_producto_formula_item = " & idPFI & ") "

        Dim resultado As Boolean = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
        Return resultado
    End Function

    ''' *************************************************************************************************************
    ''' Procedimiento:		eliminarProductoFormulaItem_xIDProductoFormula
    ''' Descripción:		Elimina Producto_Formula_Item por ID Producto_Formula
    ''' *************************************************************************************************************
    Public Function eliminarProductoFormulaItem_xIDProductoFormula(ByVal idPF As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' Removes every item of one formula at once, matching on fk_id_producto_formula.
        query = "DELETE "
        query &= "FROM productos_formulas_items "
        query &= "WHERE (fk_id_producto_formula = " & idPF & ") "

        Dim resultado As Boolean = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
        Return resultado
    End Function

    ''' *************************************************************************************************************
    ''' Procedimiento:		eliminarProductoFormulaItem_xIDProducto
    ''' Descripción:		Elimina Producto_Formula_Item por ID Producto
    ''' *************************************************************************************************************
    Public Function eliminarProductoFormulaItem_xIDProducto(ByVal idProducto As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' The subquery picks the formulas whose own product is idProducto, so this deletes the
        ' items of those formulas; items in other formulas that use idProducto as an ingredient
        ' are kept.
        query = "DELETE "
        query &= "FROM productos_formulas_items "
        query &= "WHERE fk_id_producto_formula IN (SELECT id_producto_formula "
        query &= "FROM productos_formulas WHERE fk_id_producto = " & idProducto & ") "

        Dim resultado As Boolean = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
        Return resultado
    End Function

    ''' *************************************************************************************************************
    ''' Procedimiento:		existeProducto_en_Formula
    ''' Descripción:		Indica si existen Productos en Formula
    ''' *************************************************************************************************************
    Public Function existeProducto_en_Formula(ByVal idproducto As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' Looks for the product as an ingredient (fk_id_producto of the item), not as the product
        ' a formula makes; the full row set is fetched only to test whether it is empty.
        query = "SELECT * "
        query &= "FROM productos_formulas_items "
        query &= "WHERE (fk_id_producto = " & idproducto & ") "

        conPostgreSQL.consultas(query)
        ' estaVacio is read before closeConection, and the result is assigned to the function name
        ' so that the close still runs before the function returns.
        If conPostgreSQL.estaVacio = True Then
            existeProducto_en_Formula = False
        Else
            existeProducto_en_Formula = True
        End If

        conPostgreSQL.closeConection()
    End Function

End Class
