''' <summary>
''' Reads and writes rows of the productos_costos_por_proveedor table in PostgreSQL. Each row links
''' a product to a supplier and carries a unit cost, a supplier code, a description, a validity date
''' and an active flag. Callers stage values as strings through the setters. The insert and the full
''' update convert those strings with CBool, CDbl and CLng while building the SQL text, and the
''' loaders copy query columns back into the same fields for the getters. Every database method
''' creates its own connection object, opens it, runs one statement and closes it. Several lookups
''' also overwrite cached fields, so the fields reflect whichever call last touched them.
''' </summary>
Public Class clsProducto_Costo_Por_Proveedor
    Dim util As New clsUtilidades

    ''' <summary>
    ''' query is shared by every method and rebuilt from scratch on each call, while MensajedeError
    ''' is set only by the lookup by supplier code and cleared only by limpiarMensajedeError.
    ''' </summary>
    Private MensajedeError, query As String

    ' Declaracion de variables
    Private v_fec_vig_producto_costo_por_proveedor As String
    ''' <summary>
    ''' Every value is kept as text, and conversion to a boolean, number or id happens only when
    ''' guardar or actualizarCostoPorProveedor concatenates the SQL. A malformed string therefore
    ''' fails there rather than in its setter.
    ''' </summary>
    Private v_costo_unit_producto_costo_por_proveedor As String
    Private v_id_producto_costo_por_proveedor As String
    Private v_fk_id_producto As String
    ''' <summary>
    ''' v_des_producto, v_des_operario, v_raz_soc_proveedor and
    ''' v_porc_bon_total_escalonado_proveedor come only from the joined tables in the two
    ''' getProductoCostoPorProveedor loads. No insert or update writes them back.
    ''' </summary>
    Private v_des_producto As String
    Private v_fk_id_operario As String
    Private v_des_operario As String
    Private v_fk_id_proveedor As String
    Private v_raz_soc_proveedor As String
    Private v_cod_producto_costo_por_proveedor As String
    Private v_des_producto_costo_por_proveedor As String
    Private v_obs_producto_costo_por_proveedor As String
    Private v_es_activo As String
    Private v_porc_bon_total_escalonado_proveedor As String

    ''' <summary>
    ''' Clears the fields that the insert and update read, but leaves the join-only display fields
    ''' untouched. After this call CBool("") and CLng("") throw InvalidCastException, so every
    ''' setter used by guardar must run before saving.
    ''' </summary>
    Public Sub nuevaProductoCostoPorProveedor()
        v_id_producto_costo_por_proveedor = ""
        v_costo_unit_producto_costo_por_proveedor = ""
        v_fec_vig_producto_costo_por_proveedor = ""
        v_fk_id_producto = ""
        v_fk_id_proveedor = ""
        v_fk_id_operario = ""
        v_cod_producto_costo_por_proveedor = ""
        v_des_producto_costo_por_proveedor = ""
        v_obs_producto_costo_por_proveedor = ""
        v_es_activo = ""
    End Sub

    ''' <summary>
    ''' Builds one INSERT from the staged fields. Text columns are quoted and escaped through
    ''' sqlTexto, while the flag, cost and ids are written unquoted after conversion. The id column
    ''' is not listed, so the database supplies it, and v_id_producto_costo_por_proveedor stays
    ''' empty after a save. The return value is whatever insercion reports.
    ''' </summary>
    Public Function guardarProductoCostoPorProveedor() As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        query = "INSERT INTO productos_costos_por_proveedor "
        query += "(fec_vig_producto_costo_por_proveedor, "
        query += "cod_producto_costo_por_proveedor, "
        query += "des_producto_costo_por_proveedor, "
        query += "obs_producto_costo_por_proveedor, "
        query += "es_activo, "
        query += "costo_unit_producto_costo_por_proveedor, "
        query += "fk_id_proveedor, "
        query += "fk_id_operario, "
        query += "fk_id_producto) "
        query += "VALUES ('" & sqlTexto(v_fec_vig_producto_costo_por_proveedor) & "', "
        query += "'" & sqlTexto(v_cod_producto_costo_por_proveedor) & "', "
        query += "'" & sqlTexto(v_des_producto_costo_por_proveedor) & "', "
        query += "'" & sqlTexto(v_obs_producto_costo_por_proveedor) & "', "
        ' CBool turns strings such as "True" or "1" into a Boolean, and its concatenation produces
        ' True or False, which PostgreSQL accepts as a boolean literal.
        query += "" & CBool(v_es_activo) & ", "
        ' InvariantCulture forces a dot as the decimal separator whatever the machine's locale is.
        ' For example, a staged "12,5" under a comma-decimal culture becomes 12.5 in the SQL
        ' instead of a second value separator.
        query += "" & CDbl(v_costo_unit_producto_costo_por_proveedor).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query += "" & CLng(v_fk_id_proveedor) & ", "
        query += "" & CLng(v_fk_id_operario) & ", "
        query += "" & CLng(v_fk_id_producto) & ") "

        conPostgreSQL.openConection("")
        Dim resultado = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return resultado

    End Function

    ''' <summary>
    ''' Rewrites every editable column of one row, using the staged fields for the values and the id
    ''' passed in, not v_id_producto_costo_por_proveedor, to pick the row. The same conversion
    ''' preconditions as in guardar apply.
    ''' </summary>
    Public Function actualizarCostoPorProveedor(ByVal idProductoCostoPorProveedor As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        query = "UPDATE productos_costos_por_proveedor "
        query += "SET fec_vig_producto_costo_por_proveedor = '" & sqlTexto(v_fec_vig_producto_costo_por_proveedor) & "', "
        query += "costo_unit_producto_costo_por_proveedor = " & CDbl(v_costo_unit_producto_costo_por_proveedor).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query += "cod_producto_costo_por_proveedor = '" & sqlTexto(v_cod_producto_costo_por_proveedor) & "', "
        query += "des_producto_costo_por_proveedor = '" & sqlTexto(v_des_producto_costo_por_proveedor) & "', "
        query += "obs_producto_costo_por_proveedor = '" & sqlTexto(v_obs_producto_costo_por_proveedor) & "', "
        query += "es_activo = " & CBool(v_es_activo) & ", "
        query += "fk_id_producto = " & CLng(v_fk_id_producto) & ", "
        query += "fk_id_proveedor = " & CLng(v_fk_id_proveedor) & ", "
        query += "fk_id_operario = " & CLng(v_fk_id_operario) & " "
        query += "WHERE (id_producto_costo_por_proveedor  = " & idProductoCostoPorProveedor & ")"

        conPostgreSQL.openConection("")
        Dim resultado = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
        Return resultado
    End Function

    ''' <summary>
    ''' Sets the active flag on every row of the product in one statement, regardless of supplier.
    ''' strTrueFalse is sent as a quoted literal, so PostgreSQL must be able to read it as a
    ''' boolean, for example 'true' or 'false'.
    ''' </summary>
    Public Function actualizarActivoEnTodos(ByVal IDProducto As Long, ByVal strTrueFalse As String) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE productos_costos_por_proveedor  "
        query += "SET es_activo = '" & sqlTexto(strTrueFalse) & "' "
        query += "WHERE fk_id_producto = " & IDProducto & " "

        Dim resultado = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
        Return resultado
    End Function

    ''' <summary>
    ''' Raises or lowers the cost only on the product's active rows by the given percentage. For
    ''' example, 10 on a cost of 200 gives 200 + 10*200/100 = 220, and -5 on 200 gives 190. Calling
    ''' it twice compounds, so 10 applied twice turns 200 into 242.
    ''' </summary>
    Public Function aplicarPorcentajeCostoProductoEnCostoActivo(ByVal dblPorcentaje As Double, ByVal idProducto As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE productos_costos_por_proveedor "
        query += "Set costo_unit_producto_costo_por_proveedor = costo_unit_producto_costo_por_proveedor + (" & dblPorcentaje & " * costo_unit_producto_costo_por_proveedor /100) "
        query += "WHERE fk_id_producto = " & idProducto & " "
        query += "AND es_activo = True "

        Dim resultado = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
        Return resultado
    End Function

    ''' <summary>
    ''' Updates cost and validity date on the rows matched by supplier code and supplier id, not by
    ''' primary key. If several rows share that code for the supplier, all of them change.
    ''' </summary>
    Public Function actualizarCostoProductoPorProveedor(ByVal strCodProductoCostoPorProveedor As String, _
                                                        ByVal IDProveedor As Long, _
                                                        ByVal costo As Double, _
                                                        ByVal dtVigencia As Date) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' The date is formatted as yyyy-MM-dd so that the SQL literal does not depend on the
        ' current culture's date order.
        Dim fechaVigencia As String = Format(dtVigencia, "yyyy-MM-dd")

        query = "UPDATE productos_costos_por_proveedor "
        query += "SET costo_unit_producto_costo_por_proveedor = " & costo.ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query += "fec_vig_producto_costo_por_proveedor = '" & fechaVigencia & "' "
        query += "WHERE (cod_producto_costo_por_proveedor = '" & sqlTexto(strCodProductoCostoPorProveedor) & "') "
        query += "AND (fk_id_proveedor = " & IDProveedor & ") "

        Dim resultado = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
        Return resultado
    End Function

    ''' <summary>
    ''' Changes only the stored description for the rows matched by supplier code and supplier id.
    ''' </summary>
    Public Function actualizarDescripcionProductoCostoPorProveedor(ByVal strCodProductoCostoPorProveedor As String, _
                                                                   ByVal IDProveedor As Long, _
                                                                   ByVal strDescripcion As String) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE productos_costos_por_proveedor "
        ' Apostrophes in the description are removed rather than doubled, so "it's" is stored as
        ' "its". A Nothing description throws here, before any SQL runs.
        query += "SET des_producto_costo_por_proveedor = '" & strDescripcion.Replace("'", "") & "' "
        query += "WHERE (cod_producto_costo_por_proveedor = '" & sqlTexto(strCodProductoCostoPorProveedor) & "') "
        query += "AND (fk_id_proveedor = " & IDProveedor & ") "

        Dim resultado = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
        Return resultado
    End Function

    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a quoted SQL literal. For example, a
    ''' code written as A'B becomes 'A''B' in the statement.
    ''' </summary>
    Private Function sqlTexto(ByVal valor As String) As String
        Return Replace(valor, "'", "''")
    End Function

    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    ' SETTERS
    Public Sub setcosto_unit_producto_costo_por_proveedor(ByVal costo_unit_producto_costo_por_proveedor As String)
        v_costo_unit_producto_costo_por_proveedor = costo_unit_producto_costo_por_proveedor
    End Sub

    Public Sub setfk_id_producto(ByVal fk_id_producto As String)
        v_fk_id_producto = fk_id_producto
    End Sub

    ''' <summary>
    ''' CDate parses the text with the current culture, so a string it cannot read throws here
    ''' rather than at save time. Whatever the input order, the stored form is yyyy-MM-dd.
    ''' </summary>
    Public Sub setfec_vig_producto_costo_por_proveedor(ByVal fec_vig_producto_costo_por_proveedor As String)
        v_fec_vig_producto_costo_por_proveedor = Format(CDate(fec_vig_producto_costo_por_proveedor), "yyyy-MM-dd")
    End Sub

    Public Sub setfk_id_proveedor(ByVal fk_id_proveedor As String)
        v_fk_id_proveedor = fk_id_proveedor
    End Sub

    Public Sub setfk_id_operario(ByVal fk_id_operario As String)
        v_fk_id_operario = fk_id_operario
    End Sub

    Public Sub setobs_producto_costo_por_proveedor(ByVal obs_producto_costo_por_proveedor As String)
        v_obs_producto_costo_por_proveedor = obs_producto_costo_por_proveedor
    End Sub

    Public Sub setes_activo(ByVal es_activo As String)
        v_es_activo = es_activo
    End Sub

    Public Sub setdes_producto_costo_por_proveedor(ByVal des_producto_costo_por_proveedor As String)
        v_des_producto_costo_por_proveedor = des_producto_costo_por_proveedor
    End Sub

    Public Sub setcod_producto_costo_por_proveedor(ByVal cod_producto_costo_por_proveedor As String)
        v_cod_producto_costo_por_proveedor = cod_producto_costo_por_proveedor
    End Sub

    ' GETTERS
    Public Function getid_producto_costo_por_proveedor() As String
        Return v_id_producto_costo_por_proveedor
    End Function

    Public Function getdes_producto() As String
        Return v_des_producto
    End Function

    Public Function getcosto_unit_producto_costo_por_proveedor() As String
        Return v_costo_unit_producto_costo_por_proveedor
    End Function

    Public Function getfec_vig_producto_costo_por_proveedor() As String
        Return v_fec_vig_producto_costo_por_proveedor
    End Function

    Public Function getfk_id_producto() As String
        Return v_fk_id_producto
    End Function

    Public Function getfk_id_proveedor() As String
        Return v_fk_id_proveedor
    End Function

    Public Function getraz_soc_proveedor() As String
        Return v_raz_soc_proveedor
    End Function

    Public Function getcod_producto_costo_por_proveedor() As String
        Return v_cod_producto_costo_por_proveedor
    End Function

    Public Function getdes_producto_costo_por_proveedor() As String
        Return v_des_producto_costo_por_proveedor
    End Function

    Public Function getes_activo() As String
        Return v_es_activo
    End Function

    Public Function getobs_producto_costo_por_proveedor() As String
        Return v_obs_producto_costo_por_proveedor
    End Function

    Public Function getporc_bon_total_escalonado_proveedor() As String
        Return v_porc_bon_total_escalonado_proveedor
    End Function

    Public Function getfk_id_operario() As String
        Return v_fk_id_operario
    End Function

    Public Function getdes_operario() As String
        Return v_des_operario
    End Function

    ''' <summary>
    ''' Loads one row by its primary key and fills every field, including supplier name, bonus
    ''' percentage and operator description from the joined tables. The joins are written as WHERE
    ''' equalities, so a row whose product, operator or supplier has no match in its table is not
    ''' returned.
    ''' </summary>
    Public Sub getProductoCostoPorProveedor(ByVal idPCPP As Long)
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT pcpp.id_producto_costo_por_proveedor, "
        query += "p.des_producto, "
        query += "pcpp.fk_id_producto, "
        query += "pcpp.costo_unit_producto_costo_por_proveedor, "
        query += "pcpp.fec_vig_producto_costo_por_proveedor, "
        query += "pcpp.cod_producto_costo_por_proveedor, "
        query += "pcpp.des_producto_costo_por_proveedor, "
        query += "pcpp.obs_producto_costo_por_proveedor, "
        query += "pcpp.es_activo, "
        query += "pcpp.fk_id_proveedor, "
        query += "prov.raz_soc_proveedor, "
        query += "prov.porc_bon_total_escalonado_proveedor, "
        query += "pcpp.fk_id_operario, "
        query += "o.des_operario "
        query += "FROM productos_costos_por_proveedor pcpp, "
        query += "operarios o, "
        query += "proveedores prov, "
        query += "productos p "
        query += "WHERE pcpp.fk_id_producto = p.id_producto "
        query += "AND pcpp.fk_id_operario = o.id_operario "
        query += "AND pcpp.fk_id_proveedor = prov.id_proveedor "
        query += "AND pcpp.id_producto_costo_por_proveedor = " & idPCPP & " "

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()


        ' The result is read after the connection has been closed. Each column goes through a util
        ' helper before being stored as a string.
        v_id_producto_costo_por_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_producto_costo_por_proveedor"))
        v_costo_unit_producto_costo_por_proveedor = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("costo_unit_producto_costo_por_proveedor"))
        v_fec_vig_producto_costo_por_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_vig_producto_costo_por_proveedor"))
        v_fk_id_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto"))
        v_fk_id_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_proveedor"))
        v_des_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto"))
        v_es_activo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_activo"))

        v_des_producto_costo_por_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto_costo_por_proveedor"))
        v_cod_producto_costo_por_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cod_producto_costo_por_proveedor"))
        v_obs_producto_costo_por_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("obs_producto_costo_por_proveedor"))

        v_porc_bon_total_escalonado_proveedor = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("porc_bon_total_escalonado_proveedor"))
        v_fk_id_operario = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_operario"))
        v_raz_soc_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("raz_soc_proveedor"))
        v_des_operario = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("des_operario"))

    End Sub

    ''' <summary>
    ''' Same load as the overload above, but it selects by product and supplier instead of by
    ''' primary key. The WHERE clause does not enforce uniqueness, so the pair is expected to
    ''' identify a single row.
    ''' </summary>
    Public Sub getProductoCostoPorProveedor(ByVal idProducto As Long, ByVal idProveedor As Long)
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT pcpp.id_producto_costo_por_proveedor, "
        query += "p.des_producto, "
        query += "pcpp.fk_id_producto, "
        query += "pcpp.costo_unit_producto_costo_por_proveedor, "
        query += "pcpp.fec_vig_producto_costo_por_proveedor, "
        query += "pcpp.cod_producto_costo_por_proveedor, "
        query += "pcpp.des_producto_costo_por_proveedor, "
        query += "pcpp.obs_producto_costo_por_proveedor, "
        query += "pcpp.es_activo, "
        query += "pcpp.fk_id_proveedor, "
        query += "prov.raz_soc_proveedor, "
        query += "prov.porc_bon_total_escalonado_proveedor, "
        query += "pcpp.fk_id_operario, "
        query += "o.des_operario "
        query += "FROM productos_costos_por_proveedor pcpp, "
        query += "operarios o, "
        query += "proveedores prov, "
        query += "productos p "
        query += "WHERE pcpp.fk_id_producto = p.id_producto "
        query += "AND pcpp.fk_id_operario = o.id_operario "
        query += "AND pcpp.fk_id_proveedor = prov.id_proveedor "
        query += "AND pcpp.fk_id_producto = " & idProducto & " "
        query += "AND pcpp.fk_id_proveedor = " & idProveedor & " "

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        v_id_producto_costo_por_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_producto_costo_por_proveedor"))
        v_costo_unit_producto_costo_por_proveedor = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("costo_unit_producto_costo_por_proveedor"))
        v_fec_vig_producto_costo_por_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_vig_producto_costo_por_proveedor"))
        v_fk_id_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto"))
        v_fk_id_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_proveedor"))
        v_des_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto"))
        v_es_activo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_activo"))

        v_des_producto_costo_por_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto_costo_por_proveedor"))
        v_cod_producto_costo_por_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cod_producto_costo_por_proveedor"))
        v_obs_producto_costo_por_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("obs_producto_costo_por_proveedor"))

        v_porc_bon_total_escalonado_proveedor = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("porc_bon_total_escalonado_proveedor"))
        v_fk_id_operario = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_operario"))
        v_raz_soc_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("raz_soc_proveedor"))
        v_des_operario = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("des_operario"))

    End Sub

    ''' <summary>
    ''' Deletes a single row by primary key and returns what eliminacion reports.
    ''' </summary>
    Public Function eliminarProductoCostoPorProveedor(ByVal idPCPP As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query += "FROM productos_costos_por_proveedor "
        query += "WHERE (id_producto_costo_por_proveedor = " & idPCPP & ") "
        Dim resultado = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
        Return resultado
    End Function

    ''' <summary>
    ''' Deletes every supplier cost row of the product in one statement, whatever the supplier or
    ''' active flag.
    ''' </summary>
    Public Function eliminarProductoCostoPorProveedor_xIDProducto(ByVal idProd As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query += "FROM productos_costos_por_proveedor "
        query += "WHERE (fk_id_producto = " & idProd & ") "
        Dim resultado = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
        Return resultado
    End Function

    ''' <summary>
    ''' Reports whether a row already exists for the product/supplier pair. With idPCPP left at 0 it
    ''' checks all rows. With a real id it excludes that row, so an edited record is not counted as
    ''' its own duplicate. For example, idProd 7, idProv 3 and idPCPP 40 return True only if some
    ''' row other than 40 links product 7 to supplier 3.
    ''' </summary>
    Public Function existeProducto_enProductoCostoPorProveedor(ByVal idProd As Long, ByVal idProv As Long, Optional ByVal idPCPP As Long = 0) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query += "costo_unit_producto_costo_por_proveedor "
        query += "FROM productos_costos_por_proveedor "
        query += "WHERE ((fk_id_producto = " & idProd & ") "
        query += "AND (fk_id_proveedor = " & idProv & ")) "
        If idPCPP <> 0 Then
            query += "AND (id_producto_costo_por_proveedor <> " & idPCPP & ") "
        End If
        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            conPostgreSQL.closeConection()
            Return False
        End If

        ' As a side effect, a match also caches that row's cost into
        ' v_costo_unit_producto_costo_por_proveedor, replacing any staged cost.
        v_costo_unit_producto_costo_por_proveedor = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("costo_unit_producto_costo_por_proveedor"))

        conPostgreSQL.closeConection()
        Return True
    End Function

    ''' <summary>
    ''' Returns the supplier code of the product's active row, trimmed, or an empty string when no
    ''' active row exists. The query does not restrict the result to one active row.
    ''' </summary>
    Public Function getCodProductoPorProveedorActivo(ByVal idProd As Long) As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT pcpp.cod_producto_costo_por_proveedor "
        query += "FROM productos_costos_por_proveedor AS pcpp "
        query += "WHERE pcpp.fk_id_producto = " & idProd & " "
        query += "AND pcpp.es_activo = True "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            conPostgreSQL.closeConection()
            Return ""
        End If

        Dim strCodProducto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cod_producto_costo_por_proveedor")).ToString.Trim

        conPostgreSQL.closeConection()
        Return strCodProducto

    End Function

    ''' <summary>
    ''' Looks up a row by supplier code and supplier id. On success it loads id, product, cost,
    ''' flag, description and code into the fields and leaves the rest as they were. On a miss it
    ''' sets MensajedeError, which stays set until limpiarMensajedeError is called.
    ''' </summary>
    Public Function existeProducto_enProductoCostoPorProveedor_x_Codigo(ByVal codProducto As String, _
                                                                        ByVal IDProveedor As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT pcpp.id_producto_costo_por_proveedor, "
        query += "pcpp.fk_id_producto, "
        query += "pcpp.costo_unit_producto_costo_por_proveedor, "
        query += "pcpp.cod_producto_costo_por_proveedor, "
        query += "pcpp.des_producto_costo_por_proveedor, "
        query += "pcpp.es_activo "
        query += "FROM productos_costos_por_proveedor AS pcpp "
        query += "WHERE (pcpp.cod_producto_costo_por_proveedor = '" & sqlTexto(codProducto) & "') "
        query += "AND (pcpp.fk_id_proveedor = " & IDProveedor & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            conPostgreSQL.closeConection()
            Me.MensajedeError = "El producto no está cargado !!"
            Return False
        End If
        v_id_producto_costo_por_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_producto_costo_por_proveedor"))
        v_costo_unit_producto_costo_por_proveedor = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("costo_unit_producto_costo_por_proveedor"))
        v_fk_id_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto"))
        v_es_activo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_activo"))

        v_des_producto_costo_por_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto_costo_por_proveedor"))
        v_cod_producto_costo_por_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cod_producto_costo_por_proveedor"))

        conPostgreSQL.closeConection()
        Return True
    End Function

    ''' <summary>
    ''' Reports whether the supplier appears in any cost row at all, active or not. On a match it
    ''' also overwrites the cached cost with the value from the returned row.
    ''' </summary>
    Public Function existeProveedor_enProductoCostoPorProveedor(ByVal idProv As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query += "costo_unit_producto_costo_por_proveedor "
        query += "FROM productos_costos_por_proveedor "
        query += "WHERE fk_id_proveedor = " & idProv & " "
        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            conPostgreSQL.closeConection()
            Return False
        End If

        v_costo_unit_producto_costo_por_proveedor = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("costo_unit_producto_costo_por_proveedor"))

        conPostgreSQL.closeConection()
        Return True
    End Function

End Class
