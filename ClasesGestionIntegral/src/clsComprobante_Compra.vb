' Keeps one purchase voucher (comprobante de compra) in memory and moves it to and from the
' Comprobantes_Compras table in PostgreSQL. Callers fill the private fields through the set
' methods, then call guardarComprobante_Compra to insert or actualizarComprobante_Compra to
' update; getComprobante_Compra goes the other way and loads a stored row plus its joined
' descriptions. The existe, esNC and esPosible methods run SELECT checks before those writes, and
' some of them store the matched id or a user message in the instance. Every method opens its own
' connection through conPostgreSQL, builds SQL in the shared query field, runs it and closes the
' connection.
Imports ClasesGestionIntegral.mdlClasesSistema
Imports ClasesConexionGestionIntegral.clsConectarPostgreSQL
Imports ClasesConexionGestionIntegral
Imports System.Data.OleDb
Imports System.Data.SqlClient
Public Class clsComprobante_Compra

    ''' <summary>
    ''' Helper used only when reading columns back, to turn database nulls into usable values
    ''' through obtenerValorNoNulo and obtenerNumeroNoNulo.
    ''' </summary>
    Dim util As New clsUtilidades
    ''' <summary>
    ''' Message for the user. Only the failure or duplicate branches of the check methods set it,
    ''' and only limpiarMensajedeError clears it, so an old message stays until the caller clears
    ''' it.
    ''' </summary>
    Dim MensajedeError As String
    ''' <summary>
    ''' SQL text shared by all methods. Each method overwrites it from scratch before running it, so
    ''' it holds only the last statement built.
    ''' </summary>
    Dim query As String
    ''' <summary>
    ''' Every value is held as a String, including ids, numbers, flags and percentages. They are
    ''' converted with CLng, CDbl or CBool only when SQL is built or a getter runs, so a value that
    ''' can't be converted fails at that point and not in the setter.
    ''' </summary>
    Dim v_id_comprobante_compra As String
    Dim v_fec_comprobante_compra As String
    Dim v_fec_contab_comprobante_compra As String
    Dim v_fec_venc_comprobante_compra As String
    Dim v_nro_suc_comprobante_compra As String
    Dim v_nro_comprobante_compra As String
    Dim v_estado_comprobante_compra As String
    Dim v_nro_remito_comprobante_compra As String
    Dim v_obs_comprobante_compra As String
    Dim v_fk_id_tipo_comprobante_compra As String
    Dim v_fk_id_proveedor As String
    Dim v_fk_id_condicion_compra As String
    Dim v_porc_desc_comprobante_compra As String
    Dim v_fk_id_producto_deposito As String
    ''' <summary>
    ''' The descriptive values from here on (names, letter, NC and current-account flags) are filled
    ''' only by getComprobante_Compra. They are never written back to the database.
    ''' </summary>
    Dim v_des_producto_deposito As String
    Dim v_raz_soc_proveedor As String
    Dim v_des_condicion_compra As String
    Dim v_porcentaje_descuento_pago_termino As String
    Dim v_stock As String
    Dim v_des_tipo_comprobante_compra As String
    Dim v_en_cuenta_corriente_suma As String
    Dim v_letra As String
    Dim v_es_NC As String
    Dim v_fk_id_operario As String
    Dim v_des_operario As String
    Dim v_es_ctacte As String
    Dim v_genera_cta_cte As String
    Dim v_fk_id_moneda As String
    Dim v_imp_moneda As String

    ''' <summary>
    ''' Blanks the fields that guardar and actualizar write. The read-only descriptive fields and
    ''' MensajedeError keep their earlier values. Since CLng("") and CDbl("") throw
    ''' InvalidCastException, every numeric and flag field must be set again before guardar,
    ''' actualizar or the Long getters are called.
    ''' </summary>
    Sub nuevoComprobante_Compra()
        v_fk_id_moneda = ""
        v_imp_moneda = ""
        v_genera_cta_cte = ""
        v_porcentaje_descuento_pago_termino = ""
        v_porc_desc_comprobante_compra = ""
        v_id_comprobante_compra = ""
        v_fec_comprobante_compra = ""
        v_fec_venc_comprobante_compra = ""
        v_nro_suc_comprobante_compra = ""
        v_estado_comprobante_compra = ""
        v_des_tipo_comprobante_compra = ""
        v_nro_comprobante_compra = ""
        v_fk_id_operario = ""
        v_fk_id_proveedor = ""
        v_fk_id_condicion_compra = ""
        v_fk_id_tipo_comprobante_compra = ""
        v_nro_remito_comprobante_compra = ""
        v_obs_comprobante_compra = ""
        v_fec_contab_comprobante_compra = ""
        v_fk_id_producto_deposito = ""
        v_stock = ""
    End Sub

    ''' <summary>
    ''' Builds one INSERT from the current fields and returns what conPostgreSQL.insercion reports.
    ''' The database assigns id_comprobante_compra, so v_id_comprobante_compra is not updated here.
    ''' Setting the state needs setestado_comprobante_compra_a_activo or _a_anulado first, or an
    ''' empty state string is stored.
    ''' </summary>
    Function guardarComprobante_Compra() As Boolean

        query = "INSERT INTO Comprobantes_Compras "
        query &= "(fec_comprobante_compra, "
        query &= "fec_contab_comprobante_compra, "
        query &= "fec_venc_comprobante_compra, "
        query &= "nro_comprobante_compra, "
        query &= "nro_suc_comprobante_compra, "
        query &= "estado_comprobante_compra, "
        query &= "nro_remito_comprobante_compra, "
        query &= "obs_comprobante_compra, "
        query &= "porc_desc_comprobante_compra, "
        query &= "porcentaje_descuento_pago_termino,"
        query &= "stock, "
        query &= "genera_cta_cte, "
        query &= "fk_id_moneda, "
        query &= "imp_moneda, "
        query &= "fk_id_operario, "
        query &= "fk_id_producto_deposito, "
        query &= "fk_id_tipo_comprobante_compra, "
        query &= "fk_id_proveedor, "
        query &= "fk_id_condicion_compra) "
        ' Dates go in quoted, exactly as the date setters formatted them as yyyy-MM-dd HH:mm:ss,
        ' so a value stored without those setters is sent unchanged.
        query &= "VALUES ('" & Me.v_fec_comprobante_compra & "', "
        query &= "'" & Me.v_fec_contab_comprobante_compra & "', "
        query &= "'" & Me.v_fec_venc_comprobante_compra & "', "
        ' CLng parses the stored string under the current culture and throws if it is empty or not
        ' numeric. The whole INSERT is then never sent.
        query &= "" & CLng(Me.v_nro_comprobante_compra) & ", "
        query &= "" & CLng(Me.v_nro_suc_comprobante_compra) & ", "
        ' Single quotes are doubled so that text such as it's becomes it''s and stays inside the
        ' SQL literal.
        query &= "'" & Replace(Me.v_estado_comprobante_compra, "'", "''") & "', "
        query &= "'" & Replace(Me.v_nro_remito_comprobante_compra, "'", "''") & "', "
        query &= "'" & Replace(Me.v_obs_comprobante_compra, "'", "''") & "', "
        ' CDbl reads with the current culture and the result is written with InvariantCulture.
        ' Under a culture with a comma decimal separator, "5,25" becomes 5.25 and is sent as 5.25,
        ' so the SQL always has a dot.
        query &= "" & CDbl(Me.v_porc_desc_comprobante_compra).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= "" & CDbl(Me.v_porcentaje_descuento_pago_termino).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        ' CBool accepts "True"/"False" in any case, and numeric strings such as "1" or "0". The
        ' Boolean is concatenated as True or False, which PostgreSQL reads as a boolean literal.
        query &= "" & CBool(Me.v_stock) & ", "
        query &= "" & CBool(Me.v_genera_cta_cte) & ", "
        query &= "" & CLng(Me.v_fk_id_moneda) & ", "
        query &= "" & CDbl(Me.v_imp_moneda).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= "" & CLng(Me.v_fk_id_operario) & ", "
        query &= "" & CLng(Me.v_fk_id_producto_deposito) & ", "
        query &= "" & CLng(Me.v_fk_id_tipo_comprobante_compra) & ", "
        query &= "" & CLng(Me.v_fk_id_proveedor) & ", "
        query &= "" & CLng(Me.v_fk_id_condicion_compra) & ") "

        ' conPostgreSQL is not a field of this instance. It is replaced by a new connection object
        ' here, so its query results last only until the next method assigns it again.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Dim inserciono As Boolean = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return inserciono

    End Function

    Sub setstock(stock As String)
        Me.v_stock = stock
    End Sub

    ''' <summary>
    ''' Rewrites every editable column of the row with id idCC from the current fields, with the
    ''' same conversions as the INSERT. Neither the state nor the operator column is in the SET
    ''' list, so they keep their stored values. The result is whatever actualizacion reports.
    ''' </summary>
    Function actualizarComprobante_Compra(idCC As Long) As Boolean
        query = "UPDATE Comprobantes_Compras "
        query &= "SET nro_comprobante_compra = " & CLng(Me.v_nro_comprobante_compra) & ", "
        query &= "nro_suc_comprobante_compra = " & CLng(Me.v_nro_suc_comprobante_compra) & ", "
        query &= "fec_comprobante_compra = '" & Me.v_fec_comprobante_compra & "', "
        query &= "fec_contab_comprobante_compra = '" & Me.v_fec_contab_comprobante_compra & "', "
        query &= "fec_venc_comprobante_compra = '" & Me.v_fec_venc_comprobante_compra & "', "
        query &= "nro_remito_comprobante_compra = '" & Replace(Me.v_nro_remito_comprobante_compra, "'", "''") & "', "
        query &= "porcentaje_descuento_pago_termino = " & CDbl(Me.v_porcentaje_descuento_pago_termino).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= "imp_moneda = " & CDbl(Me.v_imp_moneda).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= "obs_comprobante_compra = '" & Replace(Me.v_obs_comprobante_compra, "'", "''") & "', "
        query &= "porc_desc_comprobante_compra = " & CDbl(Me.v_porc_desc_comprobante_compra).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= "stock = " & CBool(Me.v_stock) & ", "
        query &= "genera_cta_cte = " & CBool(Me.v_genera_cta_cte) & ", "
        query &= "fk_id_tipo_comprobante_compra = " & CLng(Me.v_fk_id_tipo_comprobante_compra) & ", "
        query &= "fk_id_moneda = " & CLng(Me.v_fk_id_moneda) & ", "
        query &= "fk_id_proveedor = " & CLng(Me.v_fk_id_proveedor) & ", "
        query &= "fk_id_producto_deposito = " & CLng(Me.v_fk_id_producto_deposito) & ", "
        query &= "fk_id_condicion_compra  = " & CLng(Me.v_fk_id_condicion_compra) & " "
        ' idCC is a Long, so it is concatenated as digits and needs no quoting.
        query &= "WHERE (id_comprobante_compra = " & idCC & ")"

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Dim actualizo As Boolean = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
        Return actualizo
    End Function

    ''' <summary>
    ''' Returns the message left by the last check method that failed or found a duplicate, or an
    ''' empty string if none has run since limpiarMensajedeError.
    ''' </summary>
    Function getMensajedeError() As String
        getMensajedeError = Me.MensajedeError
    End Function

    ''' <summary>
    ''' Call this before a check whose message will be shown, because the check methods never clear
    ''' an old message themselves.
    ''' </summary>
    Sub limpiarMensajedeError()
        Me.MensajedeError = ""
    End Sub

    Sub setporcentaje_descuento_pago_termino(porcentaje_descuento_pago_termino As String)
        Me.v_porcentaje_descuento_pago_termino = porcentaje_descuento_pago_termino
    End Sub

    Sub setfk_id_operario(fk_id_operario As String)
        Me.v_fk_id_operario = fk_id_operario
    End Sub

    Sub setporc_desc_comprobante_compra(porc_desc_comprobante_compra As String)
        Me.v_porc_desc_comprobante_compra = porc_desc_comprobante_compra
    End Sub

    Sub setnro_suc_comprobante_compra(nro_suc_comprobante_compra As String)
        Me.v_nro_suc_comprobante_compra = nro_suc_comprobante_compra
    End Sub

    Sub setnro_comprobante_compra(nro_comprobante_compra As String)
        Me.v_nro_comprobante_compra = nro_comprobante_compra
    End Sub

    ''' <summary>
    ''' The state is only ever "activo" or "anulado". esPosible_Anular and
    ''' existeComprobante_Compra_x_Proveedor filter on the literal 'activo', so the spelling must
    ''' match.
    ''' </summary>
    Sub setestado_comprobante_compra_a_activo()
        Me.v_estado_comprobante_compra = "activo"
    End Sub

    Sub setestado_comprobante_compra_a_anulado()
        Me.v_estado_comprobante_compra = "anulado"
    End Sub

    Sub setnro_remito_comprobante_compra(nro_remito_comprobante_compra As String)
        Me.v_nro_remito_comprobante_compra = nro_remito_comprobante_compra
    End Sub

    Sub setobs_comprobante_compra(obs_comprobante_compra As String)
        Me.v_obs_comprobante_compra = obs_comprobante_compra
    End Sub

    ''' <summary>
    ''' CDate parses the input under the current culture and throws on text that is not a date.
    ''' Formatting to yyyy-MM-dd HH:mm:ss gives a fixed layout for the SQL literal whatever the
    ''' user's date order is, and a value with no time gets 00:00:00.
    ''' </summary>
    Sub setfec_venc_comprobante_compra(fec_venc_comprobante_compra As String)
        Me.v_fec_venc_comprobante_compra = Format(CDate(fec_venc_comprobante_compra), "yyyy-MM-dd HH:mm:ss")
    End Sub
    Sub setfec_comprobante_compra(fec_comprobante_compra As String)
        Me.v_fec_comprobante_compra = Format(CDate(fec_comprobante_compra), "yyyy-MM-dd HH:mm:ss")
    End Sub
    Sub setfec_contab_comprobante_compra(fec_contab_comprobante_compra As String)
        Me.v_fec_contab_comprobante_compra = Format(CDate(fec_contab_comprobante_compra), "yyyy-MM-dd HH:mm:ss")
    End Sub
    Sub setfk_id_tipo_comprobante_compra(fk_id_tipo_comprobante_compra As String)
        Me.v_fk_id_tipo_comprobante_compra = fk_id_tipo_comprobante_compra
    End Sub

    Sub setfk_id_producto_deposito(fk_id_producto_deposito As String)
        Me.v_fk_id_producto_deposito = fk_id_producto_deposito
    End Sub

    Sub setfk_id_condicion_compra(fk_id_condicion_compra As String)
        Me.v_fk_id_condicion_compra = fk_id_condicion_compra
    End Sub

    ''' <summary>
    ''' Stored as text and turned into a boolean only by CBool when SQL is built, so anything CBool
    ''' cannot read makes guardar or actualizar throw.
    ''' </summary>
    Sub setgenera_cta_cte(genera_cta_cte As String)
        Me.v_genera_cta_cte = genera_cta_cte
    End Sub

    Sub setfk_id_proveedor(fk_id_proveedor As String)
        Me.v_fk_id_proveedor = fk_id_proveedor
    End Sub

    Sub setimp_moneda(imp_moneda As String)
        Me.v_imp_moneda = imp_moneda
    End Sub

    Sub setfk_id_moneda(fk_id_moneda As String)
        Me.v_fk_id_moneda = fk_id_moneda
    End Sub


    ''' <summary>
    ''' Marks the row as anulado directly and ignores the result of actualizacion. It does not check
    ''' the current state, so esPosible_Anular_Comprobante_Compra is the call that tells whether the
    ''' voucher is still active.
    ''' </summary>
    Sub anularComprobante_Compra(idComprobanteCompra As Long)

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "UPDATE Comprobantes_Compras "
        query &= "SET estado_comprobante_compra = 'anulado' "
        query &= "WHERE (id_comprobante_compra = " & idComprobanteCompra & ")"

        conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()

    End Sub


    ''' <summary>
    ''' Loads one voucher by id into the fields. The row is joined with its operator, warehouse,
    ''' voucher type, supplier and purchase condition to get their descriptions.
    ''' </summary>
    Sub getComprobante_Compra(ByVal id_comprobante_compra As Long)

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT "
        query &= "cc.id_comprobante_compra, "
        query &= "cc.fec_comprobante_compra, "
        query &= "cc.fec_contab_comprobante_compra, "
        query &= "cc.fec_venc_comprobante_compra, "
        query &= "cc.nro_comprobante_compra, "
        query &= "cc.nro_suc_comprobante_compra, "
        query &= "cc.estado_comprobante_compra, "
        query &= "cc.nro_remito_comprobante_compra, "
        query &= "cc.obs_comprobante_compra, "
        query &= "cc.porc_desc_comprobante_compra, "
        query &= "cc.genera_cta_cte, "
        query &= "cc.stock, "
        query &= "cc.fk_id_moneda, "
        query &= "cc.imp_moneda, "
        query &= "cc.fk_id_proveedor, "
        query &= "p.raz_soc_proveedor, "
        query &= "cc.fk_id_tipo_comprobante_compra, "
        query &= "tcc.des_tipo_comprobante_compra, "
        query &= "cc.porcentaje_descuento_pago_termino, "
        query &= "tcc.en_cuenta_corriente_suma, "
        query &= "tcc.letra, "
        query &= "cc.fk_id_operario, "
        query &= "cc.fk_id_producto_deposito, "
        query &= "pd.des_producto_deposito, "
        query &= "o.des_operario, "
        query &= "tcc.es_nc, "
        query &= "tcc.es_ctacte, "
        query &= "cc.fk_id_condicion_compra, "
        query &= "coc.des_condicion_compra "
        ' Comma joins with conditions in WHERE act as inner joins. A row comes back only when all
        ' five referenced rows exist, otherwise the query returns nothing for this id.
        query &= "FROM Comprobantes_Compras AS cc, "
        query &= "Operarios AS o, "
        query &= "Productos_Depositos AS pd, "
        query &= "Tipos_Comprobantes_Compras AS tcc, "
        query &= "Proveedores AS p,"
        query &= "Condiciones_Compra AS coc "
        query &= "WHERE cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
        query &= "AND cc.fk_id_operario = o.id_operario "
        query &= "AND cc.fk_id_proveedor = p.id_proveedor "
        query &= "AND cc.fk_id_producto_deposito = pd.id_producto_deposito "
        query &= "AND cc.fk_id_condicion_compra = coc.id_condicion_compra "
        query &= "AND cc.id_comprobante_compra = " & id_comprobante_compra & " "

        conPostgreSQL.consultas(query)

        ' The connection is closed before the fields are read. getCampo therefore has to serve the
        ' values from what consultas kept on the conPostgreSQL object.
        conPostgreSQL.closeConection()


        ' Numeric columns that may be null (id, percentages, currency) go through
        ' obtenerNumeroNoNulo. The other columns, the dates and boolean flags included, go through
        ' obtenerValorNoNulo and are stored as the text it returns.
        v_id_comprobante_compra = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_comprobante_compra"))
        v_fec_comprobante_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_comprobante_compra"))
        v_fec_contab_comprobante_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_contab_comprobante_compra"))
        v_fec_venc_comprobante_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_venc_comprobante_compra"))
        v_nro_suc_comprobante_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_suc_comprobante_compra"))
        v_nro_comprobante_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_comprobante_compra"))
        v_estado_comprobante_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("estado_comprobante_compra"))
        v_nro_remito_comprobante_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_remito_comprobante_compra"))
        v_obs_comprobante_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("obs_comprobante_compra"))
        v_fk_id_tipo_comprobante_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_tipo_comprobante_compra"))
        v_porc_desc_comprobante_compra = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("porc_desc_comprobante_compra"))
        v_des_tipo_comprobante_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_tipo_comprobante_compra"))
        v_fk_id_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_proveedor"))
        v_raz_soc_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("raz_soc_proveedor"))
        v_fk_id_condicion_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_condicion_compra"))
        v_des_condicion_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_condicion_compra"))
        v_en_cuenta_corriente_suma = util.obtenerValorNoNulo(conPostgreSQL.getCampo("en_cuenta_corriente_suma"))
        v_letra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("letra"))
        v_es_NC = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_nc"))
        v_fk_id_producto_deposito = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto_deposito"))
        v_des_producto_deposito = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto_deposito"))
        v_fk_id_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_operario"))
        v_des_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_operario"))
        v_es_ctacte = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_ctacte"))
        v_porcentaje_descuento_pago_termino = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("porcentaje_descuento_pago_termino"))
        v_stock = util.obtenerValorNoNulo(conPostgreSQL.getCampo("stock"))
        v_genera_cta_cte = util.obtenerValorNoNulo(conPostgreSQL.getCampo("genera_cta_cte"))
        v_fk_id_moneda = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_moneda"))
        v_imp_moneda = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_moneda"))

    End Sub

    Function getporcentaje_descuento_pago_termino() As String
        Return Me.v_porcentaje_descuento_pago_termino
    End Function

    ''' <summary>
    ''' Returns True when the voucher with this id exists and its type has es_nc true. It reads the
    ''' flag from the database, not from the v_es_NC field.
    ''' </summary>
    Function esNC(ByVal id_comprobante_compra As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT cc.id_comprobante_compra "
        query &= "FROM Comprobantes_Compras AS cc, "
        query &= "Tipos_Comprobantes_Compras AS tcc "
        query &= "WHERE cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
        query &= "AND cc.id_comprobante_compra = " & id_comprobante_compra & " "
        ' The boolean column is compared with the quoted string 'true', which PostgreSQL casts to
        ' boolean.
        query &= "AND tcc.es_nc = 'true' "

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        ' Only whether rows came back matters; no column is read.
        If conPostgreSQL.estaVacio = True Then
            Return False
        Else
            Return True
        End If

    End Function

    Function getes_ctacte() As String
        Return Me.v_es_ctacte
    End Function

    Function getgenera_cta_cte() As String
        Return Me.v_genera_cta_cte
    End Function

    Function getstock() As String
        Return Me.v_stock
    End Function

    Function getporc_desc_comprobante_compra() As String
        Return Me.v_porc_desc_comprobante_compra
    End Function

    ''' <summary>
    ''' These Long getters apply CLng to the stored string, so they throw InvalidCastException when
    ''' the field is empty, for example after nuevoComprobante_Compra or before any load.
    ''' </summary>
    Function getid_comprobante_compra() As Long
        getid_comprobante_compra = CLng(Me.v_id_comprobante_compra)
    End Function

    Function getnro_comprobante_compra() As Long
        getnro_comprobante_compra = CLng(Me.v_nro_comprobante_compra)
    End Function

    Function getnro_suc_comprobante_compra() As Long
        getnro_suc_comprobante_compra = CLng(Me.v_nro_suc_comprobante_compra)
    End Function


    Function getfec_comprobante_compra() As String
        getfec_comprobante_compra = Me.v_fec_comprobante_compra
    End Function

    Function getdes_producto_deposito() As String
        getdes_producto_deposito = Me.v_des_producto_deposito
    End Function

    Function getfec_contab_comprobante_compra() As String
        getfec_contab_comprobante_compra = Me.v_fec_contab_comprobante_compra
    End Function

    Function getfec_venc_comprobante_compra() As String
        getfec_venc_comprobante_compra = Me.v_fec_venc_comprobante_compra
    End Function

    Function getestado_comprobante_compra() As String
        getestado_comprobante_compra = Me.v_estado_comprobante_compra
    End Function

    Function getnro_remito_comprobante_compra() As String
        getnro_remito_comprobante_compra = Me.v_nro_remito_comprobante_compra
    End Function

    Function getobs_comprobante_compra() As String
        getobs_comprobante_compra = Me.v_obs_comprobante_compra
    End Function

    Function getfk_id_tipo_comprobante_compra() As Long
        getfk_id_tipo_comprobante_compra = CLng(Me.v_fk_id_tipo_comprobante_compra)
    End Function

    Function getdes_tipo_comprobante_compra() As String
        getdes_tipo_comprobante_compra = Me.v_des_tipo_comprobante_compra
    End Function

    Function getfk_id_proveedor() As Long
        getfk_id_proveedor = CLng(Me.v_fk_id_proveedor)
    End Function

    Function getraz_soc_proveedor() As String
        getraz_soc_proveedor = Me.v_raz_soc_proveedor
    End Function

    Function getfk_id_condicion_compra() As Long
        getfk_id_condicion_compra = CLng(Me.v_fk_id_condicion_compra)
    End Function

    Function getfk_id_producto_deposito() As Long
        getfk_id_producto_deposito = CLng(Me.v_fk_id_producto_deposito)
    End Function

    Function getdes_condicion_compra() As String
        getdes_condicion_compra = Me.v_des_condicion_compra
    End Function

    Function getes_NC() As String
        getes_NC = Me.v_es_NC
    End Function

    Function getletra() As String
        getletra = Me.v_letra
    End Function

    Function getdes_operario() As String
        getdes_operario = Me.v_des_operario
    End Function

    ''' <summary>
    ''' Unlike the other id getters, the currency id and amount are returned as the raw stored
    ''' string with no conversion.
    ''' </summary>
    Function getfk_id_moneda() As String
        Return Me.v_fk_id_moneda
    End Function

    Function getimp_moneda() As String
        Return Me.v_imp_moneda
    End Function

    ''' <summary>
    ''' Duplicate check before insert: a voucher counts as a duplicate when the number, branch,
    ''' supplier, type id and type letter all match. The state is not filtered, so an annulled
    ''' voucher also counts. When one matches, it sets the duplicate message and stores the first
    ''' matching id in v_id_comprobante_compra.
    ''' </summary>
    Function existeComprobante_Compra(ByVal nro_suc As Long, ByVal nro As Long, ByVal letra As String, ByVal idTipo As Long, ByVal idProveedor As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT cc.id_comprobante_compra "
        query &= "FROM Comprobantes_Compras AS cc, "
        query &= "Tipos_Comprobantes_Compras AS tcc "
        query &= "WHERE cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
        query &= "AND (cc.nro_comprobante_compra = " & nro & ") "
        query &= "AND (cc.nro_suc_comprobante_compra = " & nro_suc & ") "
        query &= "AND (cc.fk_id_proveedor = " & idProveedor & ") "
        query &= "AND (tcc.id_tipo_comprobante_compra = " & idTipo & ") "
        query &= "AND (tcc.letra = '" & Replace(letra, "'", "''") & "') "

        conPostgreSQL.consultas(query)


        ' The id is read before closeConection here, unlike getComprobante_Compra, which reads
        ' after closing.
        If conPostgreSQL.estaVacio = True Then
            existeComprobante_Compra = False
        Else
            Me.MensajedeError = "El comprobante con este número ya ha sido cargado !"
            Me.v_id_comprobante_compra = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_comprobante_compra"))
            existeComprobante_Compra = True
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Same duplicate test as existeComprobante_Compra, for editing. It leaves out the row being
    ''' edited, so saving a voucher with its own unchanged number does not count as a duplicate.
    ''' </summary>
    Function existeComprobante_Compra_Actualizar(ByVal nro_suc As Long, ByVal nro As Long, ByVal letra As String, ByVal idTipo As Long, ByVal idProveedor As Long, ByVal idComprobanteCompra As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT cc.id_comprobante_compra "
        query &= "FROM Comprobantes_Compras AS cc, "
        query &= "Tipos_Comprobantes_Compras AS tcc "
        query &= "WHERE (cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra) "
        query &= "AND (cc.nro_comprobante_compra = " & nro & ") "
        query &= "AND (cc.nro_suc_comprobante_compra = " & nro_suc & ") "
        query &= "AND (cc.fk_id_proveedor = " & idProveedor & ") "
        query &= "AND (tcc.id_tipo_comprobante_compra = " & idTipo & ") "
        query &= "AND (tcc.letra = '" & Replace(letra, "'", "''") & "') "
        ' Without this exclusion the edited row would always match itself. With it, a voucher with
        ' number 100 being edited finds only other vouchers numbered 100.
        query &= "AND (cc.id_comprobante_compra <> " & idComprobanteCompra & ") "


        conPostgreSQL.consultas(query)


        If conPostgreSQL.estaVacio = True Then
            existeComprobante_Compra_Actualizar = False
        Else
            Me.MensajedeError = "El comprobante con este número ya ha sido cargado !"
            Me.v_id_comprobante_compra = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_comprobante_compra"))
            existeComprobante_Compra_Actualizar = True
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' True only when the row exists and its state is exactly 'activo'. Any other case, a missing
    ''' id included, returns False and sets the already-annulled message.
    ''' </summary>
    Function esPosible_Anular_Comprobante_Compra(ByVal idComprobanteCompra As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query &= "FROM Comprobantes_Compras "
        query &= "WHERE (id_comprobante_compra = " & idComprobanteCompra & ") "
        query &= "AND (estado_comprobante_compra = 'activo') "

        conPostgreSQL.consultas(query)


        ' An empty result cannot tell an annulled voucher from a missing one, so both get the same
        ' message.
        If conPostgreSQL.estaVacio = True Then
            esPosible_Anular_Comprobante_Compra = False
            Me.MensajedeError = "El comprobante con este número ya ha sido anulado.!"
        Else
            esPosible_Anular_Comprobante_Compra = True
        End If

        conPostgreSQL.closeConection()

    End Function


    ''' <summary>
    ''' Finds an active voucher by number, branch, type id and supplier, without the letter. On
    ''' success it stores the first matching id in v_id_comprobante_compra for later loading;
    ''' otherwise it builds a multi-line message.
    ''' </summary>
    Function existeComprobante_Compra_x_Proveedor(ByVal nro_suc As Long, ByVal nro As Long, ByVal id_tipo_comprobante_compra As Long, ByVal id_proveedor As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT id_comprobante_compra "
        query &= "FROM Comprobantes_Compras "
        query &= "WHERE (nro_comprobante_compra = " & nro & ") "
        query &= "AND (nro_suc_comprobante_compra = " & nro_suc & ") "
        query &= "AND (fk_id_tipo_comprobante_compra = " & id_tipo_comprobante_compra & ") "
        query &= "AND (fk_id_proveedor = " & id_proveedor & ") "
        query &= "AND (estado_comprobante_compra = 'activo') "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio = True Then
            MensajedeError = "No se encuentra el Comprobante.!"
            ' Lines are separated with vbLf only, and the doubled vbLf leaves a blank line between
            ' the sections of the message.
            MensajedeError &= "" & vbLf
            MensajedeError &= "" & vbLf
            MensajedeError &= "Puede que no esté cargado, esté anulado"
            MensajedeError &= "" & vbLf
            MensajedeError &= "o que no corresponda al proveedor seleccionado"
            MensajedeError &= "" & vbLf
            MensajedeError &= "" & vbLf
            MensajedeError &= "Verifique !!!"
            existeComprobante_Compra_x_Proveedor = False
        Else
            v_id_comprobante_compra = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_comprobante_compra"))
            existeComprobante_Compra_x_Proveedor = True
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' True when at least one voucher refers to this supplier, whatever its state. It fetches every
    ''' matching row with SELECT * only to test whether the result is empty.
    ''' </summary>
    Function existeProveedor_en_Comprobantes_Compras(ByVal idProveedor As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query &= "FROM Comprobantes_Compras "
        query &= "WHERE (fk_id_proveedor = " & idProveedor & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio = True Then
            existeProveedor_en_Comprobantes_Compras = False
        Else
            existeProveedor_en_Comprobantes_Compras = True
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Physically deletes the row and returns what eliminacion reports. anularComprobante_Compra,
    ''' by contrast, keeps the row and only changes its state.
    ''' </summary>
    Function eliminarComprobante_Compra(ByVal id_comprobante_compra As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        query &= "FROM Comprobantes_Compras "
        query &= "WHERE (id_comprobante_compra = " & id_comprobante_compra & ") "

        eliminarComprobante_Compra = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' True when any voucher, of any supplier and in any state, has this branch number and a type
    ''' with this letter.
    ''' </summary>
    Function existeComprobante_del_Tipo(ByVal nro_suc As Long, ByVal letra As String) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query &= "FROM Comprobantes_Compras AS cc, "
        query &= "Tipos_Comprobantes_Compras AS tcc "
        query &= "WHERE cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
        query &= "AND (tcc.letra = '" & Replace(letra, "'", "''") & "') "
        query &= "AND (cc.nro_suc_comprobante_compra = " & nro_suc & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio = True Then
            existeComprobante_del_Tipo = False
        Else
            existeComprobante_del_Tipo = True
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Highest voucher number used for this branch and letter across all suppliers and types. For
    ''' example, if branch 2 with letter A holds numbers 7 and 12, the result is 12.
    ''' </summary>
    Function getMayor_Nro_Comprobante(ByVal nro_suc As Long, ByVal letra As String) As Long
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT MAX(cc.nro_comprobante_compra) AS nroComprobanteCompra "
        query &= "FROM Comprobantes_Compras AS cc, "
        query &= "Tipos_Comprobantes_Compras AS tcc "
        query &= "WHERE cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
        query &= "AND (cc.nro_suc_comprobante_compra = " & nro_suc & ") "
        query &= "AND (tcc.letra = '" & Replace(letra, "'", "''") & "') "

        conPostgreSQL.consultas(query)

        ' MAX returns a single row holding NULL when nothing matches. obtenerNumeroNoNulo is what
        ' turns that row into the returned Long.
        getMayor_Nro_Comprobante = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("nroComprobanteCompra"))

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' True when at least one voucher, active or annulled, was recorded by this operator.
    ''' </summary>
    Function existeOperario_en_Comprobantes_Compras(ByVal idOperario As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query &= "FROM Comprobantes_Compras "
        query &= "WHERE fk_id_operario = " & idOperario & " "

        conPostgreSQL.consultas(query)


        If conPostgreSQL.estaVacio = True Then
            existeOperario_en_Comprobantes_Compras = False
        Else
            existeOperario_en_Comprobantes_Compras = True
        End If

        conPostgreSQL.closeConection()


    End Function

    ''' <summary>
    ''' True when at least one voucher, active or annulled, uses this warehouse.
    ''' </summary>
    Function existeDeposito_en_Comprobantes_Compras(ByVal idDeposito As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query &= "FROM Comprobantes_Compras "
        query &= "WHERE (fk_id_producto_deposito = " & idDeposito & ") "

        conPostgreSQL.consultas(query)


        If conPostgreSQL.estaVacio = True Then
            existeDeposito_en_Comprobantes_Compras = False
        Else
            existeDeposito_en_Comprobantes_Compras = True
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Duplicate check by supplier tax id (CUIT) instead of supplier id. It matches number and
    ''' branch under any type, letter or state, and on a match it sets the duplicate message and
    ''' stores the first matching id.
    ''' </summary>
    Function existeComprobante_Compra_Por_CUIT(ByVal nro_suc As Long, ByVal nro As Long, ByVal strCUIT As String) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT cc.id_comprobante_compra "
        query &= "FROM Comprobantes_Compras AS cc, "
        query &= "Proveedores AS p, "
        query &= "Tipos_Comprobantes_Compras AS tcc "
        query &= "WHERE cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
        query &= "AND cc.fk_id_proveedor = p.id_proveedor  "
        query &= "AND (cc.nro_comprobante_compra = " & nro & ") "
        query &= "AND (cc.nro_suc_comprobante_compra = " & nro_suc & ") "
        ' The tax id is trimmed before comparing, so surrounding spaces in the input don't prevent
        ' a match. Quotes are doubled as in the other text filters.
        query &= "AND (p.cuit_proveedor = '" & Replace(strCUIT.Trim, "'", "''") & "') "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio = True Then
            existeComprobante_Compra_Por_CUIT = False
        Else
            Me.MensajedeError = "El comprobante con este número ya ha sido cargado !"
            Me.v_id_comprobante_compra = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_comprobante_compra"))
            existeComprobante_Compra_Por_CUIT = True
        End If

        conPostgreSQL.closeConection()
    End Function


End Class
