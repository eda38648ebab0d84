''' <summary>
''' Reads and writes rows of productos_formulas, keeping one row's values as strings in private
''' fields. The setters fill those fields. guardarProductoFormula inserts them, and
''' actualizarProductoFormula writes them over the rows of a given product. getProductoFormula loads
''' a row together with its product, unit of measure and operator descriptions, and the getters then
''' return those values. Each database method puts a new connection object into the shared
''' conPostgreSQL, builds its SQL text in query, runs it and closes the connection, so no connection
''' outlives a call.
''' </summary>
Public Class clsProducto_Formula
    ''' <summary>
    ''' Used only to turn fields fetched through conPostgreSQL.getCampo into the string fields
    ''' below.
    ''' </summary>
    Private util As clsUtilidades = New clsUtilidades
    Private MensajedeError As String
    Private query As String

    ''' <summary>
    ''' The setter stores this already formatted as yyyy-MM-dd HH:mm:ss, so it can be quoted
    ''' directly into the SQL; after a load it holds the text returned for the column.
    ''' </summary>
    Private v_fec_ult_act_producto_formula As String
    Private v_obs_producto_formula As String
    ''' <summary>
    ''' Kept as text in the current culture and parsed only when SQL is built; CDbl throws
    ''' InvalidCastException on empty or non-numeric text.
    ''' </summary>
    Private v_can_producto_formula As String
    Private v_id_producto_formula As String
    Private v_fk_id_producto As String
    Private v_des_producto As String
    Private v_fk_id_operario As String
    Private v_des_operario As String
    Private v_des_producto_unidad_de_medida As String

#Region "Constructores"
    Public Sub New()
    End Sub
#End Region

#Region "Métodos"
    ''' <summary>
    ''' Empties id, quantity, observation, date and both foreign keys, but leaves the three
    ''' description fields as they were; guardarProductoFormula then fails in CDbl/CLng until
    ''' quantity, operator and product are set again.
    ''' </summary>
    Public Sub nuevaProductoFormula()
        v_obs_producto_formula = ""
        v_id_producto_formula = ""
        v_can_producto_formula = ""
        v_fec_ult_act_producto_formula = ""
        v_fk_id_producto = ""
        v_fk_id_operario = ""
    End Sub

    ''' <summary>
    ''' Needs quantity, operator id and product id set to convertible text first.
    ''' id_producto_formula is not listed, so the database assigns it. Returns the Boolean that
    ''' insercion reports.
    ''' </summary>
    Public Function guardarProductoFormula() As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "INSERT INTO productos_formulas "
        query &= "(fec_ult_act_producto_formula, "
        query &= "can_producto_formula, "
        query &= "obs_producto_formula, "
        query &= "fk_id_operario, "
        query &= "fk_id_producto) "
        query &= "VALUES ('" & v_fec_ult_act_producto_formula & "', "
        ' Parsed in the current culture and written with the invariant culture, so a comma decimal
        ' becomes a point: "2,5" under a comma culture is written as 2.5, which SQL reads as one
        ' number.
        query &= CDbl(v_can_producto_formula).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        ' Doubling single quotes keeps the observation one SQL literal, e.g. it's ok is sent as
        ' 'it''s ok'.
        query &= "'" & Replace(v_obs_producto_formula, "'", "''") & "', "
        query &= CLng(v_fk_id_operario) & ", "
        query &= CLng(v_fk_id_producto) & ") "

        Dim resultado As Boolean = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()

        Return resultado
    End Function

    ''' <summary>
    ''' Matches rows by fk_id_producto, not by id_producto_formula, so every formula row of that
    ''' product receives the same values; the product key itself is not changed.
    ''' </summary>
    Public Function actualizarProductoFormula(ByVal idProducto As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "UPDATE productos_formulas "
        query &= "SET obs_producto_formula = '" & Replace(v_obs_producto_formula, "'", "''") & "', "
        query &= "fec_ult_act_producto_formula = '" & v_fec_ult_act_producto_formula & "', "
        query &= "can_producto_formula = " & CDbl(v_can_producto_formula).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= "fk_id_operario = " & CLng(v_fk_id_operario) & " "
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

    Public Sub setcan_producto_formula(ByVal can_producto_formula As String)
        v_can_producto_formula = can_producto_formula
    End Sub

    Public Sub setfk_id_producto(ByVal fk_id_producto As String)
        v_fk_id_producto = fk_id_producto
    End Sub

    Public Sub setfec_ult_act_producto_formula(ByVal fec_ult_act_producto_formula As String)
        ' CDate parses with the current culture and throws on text that is not a date, so a bad
        ' value fails here rather than at save time; seconds are kept in the stored text.
        v_fec_ult_act_producto_formula = Format(CDate(fec_ult_act_producto_formula), "yyyy-MM-dd HH:mm:ss")
    End Sub

    Public Sub setfk_id_operario(ByVal fk_id_operario As String)
        v_fk_id_operario = fk_id_operario
    End Sub

    Public Sub setobs_producto_formula(ByVal obs_producto_formula As String)
        v_obs_producto_formula = obs_producto_formula
    End Sub

    Public Function getid_producto_formula() As String
        Return v_id_producto_formula
    End Function
    Public Function getdes_producto() As String
        Return v_des_producto
    End Function
    Public Function getcan_producto_formula() As String
        Return v_can_producto_formula
    End Function
    Public Function getfec_ult_act_producto_formula() As String
        Return v_fec_ult_act_producto_formula
    End Function
    Public Function getfk_id_producto() As String
        Return v_fk_id_producto
    End Function

    Public Function getfk_id_operario() As String
        Return v_fk_id_operario
    End Function
    Public Function getdes_operario() As String
        Return v_des_operario
    End Function
    Public Function getdes_producto_unidad_de_medida() As String
        Return v_des_producto_unidad_de_medida
    End Function
    Public Function getobs_producto_formula() As String
        Return v_obs_producto_formula
    End Function

#End Region
    ''' <summary>
    ''' The WHERE clause acts as inner joins, so a formula whose product, unit of measure or
    ''' operator has no matching row yields no result. Fields are read after closeConection from the
    ''' result held by conPostgreSQL.
    ''' </summary>
    Sub getProductoFormula(ByVal idProducto As Long)

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT pf.id_producto_formula, "
        query &= "p.des_producto, "
        query &= "pf.fk_id_producto, "
        query &= "pf.can_producto_formula, "
        query &= "pf.obs_producto_formula, "
        query &= "pf.fec_ult_act_producto_formula, "
        query &= "pf.fk_id_operario, "
        query &= "pum.des_producto_unidad_de_medida, "
        query &= "o.des_operario "
        query &= "FROM productos_formulas pf, "
        query &= "operarios o, "
        query &= "productos p, "
        query &= "productos_unidades_de_medidas AS pum "
        query &= "WHERE pf.fk_id_producto = p.id_producto "
        query &= "AND p.fk_id_producto_unidad_de_medida = pum.id_producto_unidad_de_medida "
        query &= "AND pf.fk_id_operario = o.id_operario "
        query &= "AND pf.fk_id_producto = " & idProducto & " "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        v_id_producto_formula = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_producto_formula"))
        ' The quantity goes through obtenerNumeroNoNulo, while the other columns here go through
        ' obtenerValorNoNulo.
        v_can_producto_formula = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("can_producto_formula"))
        v_fec_ult_act_producto_formula = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_ult_act_producto_formula"))
        v_obs_producto_formula = util.obtenerValorNoNulo(conPostgreSQL.getCampo("obs_producto_formula"))
        v_fk_id_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto"))
        v_des_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto"))
        v_des_producto_unidad_de_medida = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto_unidad_de_medida"))
        v_fk_id_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_operario"))
        v_des_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_operario"))

    End Sub

    ''' <summary>
    ''' Deletes a single formula row by its own id and returns eliminacion's result.
    ''' </summary>
    Public Function eliminarProductoFormula(ByVal idPF As Long) As Boolean
        Dim resultado As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query &= "FROM productos_formulas "
        query &= "WHERE (id_producto_formula = " & idPF & ") "
        resultado = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()

        Return resultado
    End Function

    ''' <summary>
    ''' Deletes every formula row of the product, whatever its id.
    ''' </summary>
    Public Function eliminarProductoFormula_xIDProducto(ByVal idP As Long) As Boolean
        Dim resultado As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query &= "FROM productos_formulas "
        query &= "WHERE (fk_id_producto = " & idP & ") "
        resultado = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()

        Return resultado
    End Function

    ''' <summary>
    ''' Besides answering, stores the found row's id in v_id_producto_formula; when nothing matches,
    ''' that field keeps its earlier value.
    ''' </summary>
    Public Function existeProducto_enProductoFormula(ByVal idP As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query &= "FROM productos_formulas "
        query &= "WHERE (fk_id_producto = " & idP & ") "


        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existeProducto_enProductoFormula = False
        Else
            v_id_producto_formula = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_producto_formula"))
            existeProducto_enProductoFormula = True
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Reads only the id and leaves the other fields untouched; the value from obtenerNumeroNoNulo
    ''' is converted implicitly to Long on return.
    ''' </summary>
    Public Function getIDProductoFormula_x_Producto(ByVal idProducto As Long) As Long
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT pf.id_producto_formula "
        query &= "FROM productos_formulas pf "
        query &= "WHERE pf.fk_id_producto = " & idProducto & " "


        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        getIDProductoFormula_x_Producto = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_producto_formula"))
    End Function
End Class
