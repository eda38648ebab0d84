''' <summary>
''' Holds one product's fields as strings. Each database method assigns a new connection, runs one
''' statement and closes the connection before returning. Values are converted to numbers and
''' booleans only when a query is built, so bad text shows up there as a cast error, not in the
''' setter.
''' </summary>
Public Class clsProducto

    ''' <summary>
    ''' Used only to turn values read through getCampo into the String fields. Most text columns and
    ''' several numeric ones, such as costo_producto, porc_gan_producto and the rubro id, go through
    ''' obtenerValorNoNulo. Weight, length, tax amount, comparative cost and a few ids go through
    ''' obtenerNumeroNoNulo instead.
    ''' </summary>
    Private util As New clsUtilidades
    ''' <summary>
    ''' Written by the duplicate checks when they find a matching row, and by existeProducto and
    ''' existeProducto_x_Codigo when they find none. Until one of those or limpiarMensajedeError
    ''' runs, it holds Nothing, the default for a String field. nuevoProducto does not touch it.
    ''' </summary>
    Private MensajedeError As String
    ''' <summary>
    ''' Shared buffer for SQL text. Every database method starts it with a plain assignment before
    ''' appending, so nothing from an earlier statement leaks into the next one. After a call it
    ''' still holds the last statement built.
    ''' </summary>
    Private query As String
    ''' <summary>
    ''' Filled only by getProducto and existeProducto_x_Codigo, and cleared by nuevoProducto.
    ''' actualizarProducto and the other writers take the id as an argument and never read this
    ''' field, so changing it redirects no update.
    ''' </summary>
    Private v_id_producto As String
    Private v_des_producto As String
    ''' <summary>
    ''' Kept as text and converted with CDbl only when a writer builds its statement.
    ''' existeProducto_x_Codigo overwrites it with the stored cost of the product it finds, so a
    ''' cost set earlier is lost after that lookup.
    ''' </summary>
    Private v_costo_producto As String
    Private v_cod_producto As String
    Private v_fk_id_producto_rubro As String
    ''' <summary>
    ''' The flags hold text that must pass CBool, such as "True", "False", "1" or "0". nuevoProducto
    ''' seeds most of them with "True" or "False" so that the writers can cast them without a setter
    ''' call.
    ''' </summary>
    Private v_discontinuado As String
    Private v_visado As String
    Private v_pre_producto As String
    Private v_obs_producto As String
    Private v_porc_gan_producto As String
    Private v_fk_id_moneda As String
    Private v_fk_id_producto_marca As String
    ''' <summary>
    ''' This description, the moneda, rubro, tipo and unidad descriptions, and the rubro and marca
    ''' price percentages are filled only by getProducto from the joined tables. None of them is
    ''' written back, and setting the matching fk id does not refresh them.
    ''' </summary>
    Private v_des_producto_marca As String
    Private v_porc_iva_producto As String
    Private v_ubi_producto As String
    Private v_ean_producto As String
    Private v_fk_id_actividad_liquidacion_dgr As String
    Private v_fk_id_actividad_liquidacion_iva As String
    Private v_fk_id_cuenta_imputacion_item_venta As String
    ''' <summary>
    ''' Read from Monedas together with the product and converted with obtenerNumeroNoNulo. No
    ''' writer sends it back, so it reflects the currency row as it was at the last getProducto.
    ''' </summary>
    Private v_imp_moneda_precio As String
    Private v_des_moneda As String
    Private v_cant_unidades_x_envase As String
    Private v_des_producto_rubro As String
    Private v_porc_precio_producto_rubro As String
    Private v_porc_precio_producto_marca As String
    Private v_fk_id_producto_unidad_de_medida As String
    Private v_des_producto_unidad_de_medida As String
    Private v_cod_producto_unidad_de_medida As String
    Private v_incluir_en_listas_precios As String
    Private v_incluir_en_carro_compras As String
    Private v_nomenclatura_ncm As String
    Private v_fk_id_producto_tipo As String
    Private v_des_producto_tipo As String
    Private v_incluir_en_comparativa As String
    Private v_cod_comparativa As String
    Private v_costo_comparativa As String
    Private v_fk_id_proveedor As String
    Private v_fk_id_plan_de_cuenta As String
    Private v_des_plan_de_cuenta As String
    Private v_agrupar_stock As String
    Private v_cod_agrupamiento_stock As String
    ''' <summary>
    ''' Loaded only by existeProducto. getProducto does not select stock_temporal, so after
    ''' getProducto this field keeps whatever nuevoProducto or an earlier existeProducto left. The
    ''' column itself is written by actualizarStockTemporalProducto, which takes the value as an
    ''' argument rather than from here.
    ''' </summary>
    Private v_stock_temporal As String
    Private v_imagen_producto As String
    ''' <summary>
    ''' Both cost dates are held already formatted by their setters and are written only by
    ''' guardarProducto. getProducto selects the two columns but does not copy them into these
    ''' fields, so a product loaded and then inserted again carries the dates held before the load.
    ''' </summary>
    Private v_fec_ult_producto_costo As String
    Private v_fec_ult_producto_costo_comparativa As String
    Private v_fk_id_tributo As String
    Private v_imp_tributo As String
    Private v_peso_producto As String
    Private v_longitud_producto As String
    Private v_orden_lista_precio As String
    Private v_fk_id_alicuota_iva As String

    ''' <summary>
    ''' Resets the fields before a new product is filled in. Flags default to "False" except
    ''' incluir_en_carro_compras, which defaults to "True". Weight, length, list order, comparative
    ''' cost and the tax fields default to "0". Fields left as "" must be set before
    ''' guardarProducto, because CDbl, CLng and CBool throw on an empty string. Descriptions loaded
    ''' by getProducto for rubro, marca, tipo, moneda and unidad are not reset here.
    ''' </summary>
    Sub nuevoProducto()
        ' Text fields that the insert quotes, such as EAN, code, observation or image, can stay
        ' empty and are stored as an empty string. Only fields that pass through CDbl, CLng, CBool
        ' or CInt need a real value before saving.
        v_ean_producto = ""
        v_fk_id_alicuota_iva = ""
        ' Starts on, while the price-list and comparison flags start empty. Those two make CBool
        ' throw in guardarProducto until their setters are called.
        v_incluir_en_carro_compras = "True"
        v_peso_producto = "0"
        v_longitud_producto = "0"
        v_orden_lista_precio = "0"
        v_fec_ult_producto_costo = ""
        v_fec_ult_producto_costo_comparativa = ""
        v_imagen_producto = ""
        v_agrupar_stock = "False"
        v_cod_agrupamiento_stock = ""
        v_nomenclatura_ncm = ""
        v_fk_id_plan_de_cuenta = ""
        v_incluir_en_listas_precios = ""
        v_fk_id_producto_marca = ""
        ' With the id cleared and guardarProducto not reading it back, getid_producto returns ""
        ' after a new product is saved, not the new product's id.
        v_id_producto = ""
        v_des_producto = ""
        v_costo_producto = ""
        v_cod_producto = ""
        v_obs_producto = ""
        v_fk_id_producto_rubro = ""
        v_fk_id_moneda = ""
        v_discontinuado = "False"
        v_visado = "False"
        v_pre_producto = ""
        v_porc_gan_producto = ""
        v_porc_iva_producto = ""
        v_fk_id_producto_unidad_de_medida = ""
        v_fk_id_actividad_liquidacion_dgr = ""
        v_fk_id_actividad_liquidacion_iva = ""
        v_cant_unidades_x_envase = ""
        ' guardarProducto casts this twice, once for its column and once to choose the comparative
        ' branch. Left empty, it fails at the first of those casts.
        v_incluir_en_comparativa = ""
        v_cod_comparativa = ""
        ' Only read when incluir_en_comparativa is true. Otherwise the insert writes 0 on its own
        ' and ignores this value.
        v_costo_comparativa = "0"
        ' Can stay empty when the product is not in the comparison, because the insert then writes
        ' null instead of casting it.
        v_fk_id_proveedor = ""
        v_ubi_producto = ""
        v_fk_id_cuenta_imputacion_item_venta = ""
        ' stock_temporal is not part of the insert, so clearing it only changes what
        ' getstock_temporal returns.
        v_stock_temporal = ""
        v_fk_id_producto_tipo = ""
        ' Tax id and amount start at "0", so a product saved without touching them gets 0 in both
        ' columns rather than a cast error.
        v_fk_id_tributo = "0"
        v_imp_tributo = "0"
    End Sub

    ''' <summary>
    ''' Inserts the product from the current fields and returns the result of insercion. The new id
    ''' is not read back, so getid_producto keeps whatever value it held before.
    ''' </summary>
    Function guardarProducto() As Boolean

        ' Each database method assigns a new connection object to conPostgreSQL and opens it. The
        ' result that estaVacio and getCampo inspect is therefore the one produced by this
        ' method's own statement.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' The Finally closes the connection even when a cast throws while the query is being
        ' built. The exception still reaches the caller, and nothing is inserted in that case.
        Try

        ' Names 39 columns, and the VALUES list below supplies them in the same order. Adding a
        ' column means inserting it at the same position in both lists. id_producto is absent, so
        ' the row gets that column's default.
        query = "INSERT INTO Productos "
        query = query & "(des_producto, "
        query = query & "nomenclatura_ncm, "
        query = query & "costo_producto, "
        query = query & "fec_ult_producto_costo, "
        query = query & "fec_ult_producto_costo_comparativa, "
        query = query & "porc_gan_producto, "
        query = query & "porc_iva_producto, "
        query = query & "cod_producto, "
        query = query & "discontinuado, "
        query = query & "incluir_en_listas_precios, "
        query = query & "incluir_en_carro_compras, "
        query = query & "visado, "
        query = query & "pre_producto, "
        query = query & "fk_id_actividad_liquidacion_dgr, "
        query = query & "fk_id_actividad_liquidacion_iva, "
        query = query & "obs_producto, "
        query = query & "ubi_producto, "
        query = query & "ean_producto, "
        query = query & "fk_id_plan_de_cuenta, "
        query = query & "fk_id_cuenta_imputacion_item_venta, "
        query = query & "fk_id_moneda, "
        query = query & "fk_id_producto_unidad_de_medida, "
        query = query & "fk_id_alicuota_iva, "
        query = query & "cant_unidades_x_envase, "
        query = query & "agrupar_stock, "
        query = query & "cod_agrupamiento_stock, "
        query = query & "imagen_producto, "
        query = query & "incluir_en_comparativa, "
        query = query & "cod_comparativa, "
        query = query & "costo_comparativa, "
        query = query & "fk_id_proveedor, "
        query = query & "fk_id_producto_marca, "
        query = query & "fk_id_producto_tipo, "
        query = query & "fk_id_producto_rubro, "
        query = query & "peso_producto, "
        query = query & "longitud_producto, "
        query = query & "orden_lista_precio, "
        query = query & "fk_id_tributo, "
        query = query & "imp_tributo) "

        ' Description, code, presentation, observation and location have their apostrophes turned
        ' into spaces. NCM, EAN, grouping code, image and comparative code keep their apostrophes
        ' by doubling them. A description typed with an apostrophe is therefore stored with a
        ' space in its place, and esDetalleProductoRepetido given the original text will not match
        ' it.
        query = query & "VALUES ('" & v_des_producto.Replace("'", " ") & "', "
        query = query & "'" & Replace(v_nomenclatura_ncm, "'", "''") & "', "
        ' InvariantCulture makes the decimal separator a point whatever the client culture is.
        ' CDbl itself parses with the current culture, so under a culture that uses a comma,
        ' "12,5" is read as 12.5 and written as 12.5.
        query = query & CDbl(v_costo_producto).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        ' Both dates go in quoted exactly as held. The setters format them as yyyy-MM-dd HH:mm:ss,
        ' which PostgreSQL reads whatever the client culture is. After nuevoProducto they are "".
        query = query & "'" & v_fec_ult_producto_costo & "', "
        query = query & "'" & v_fec_ult_producto_costo_comparativa & "', "
        query = query & CDbl(v_porc_gan_producto) & ", "
        query = query & CDbl(v_porc_iva_producto) & ", "
        query = query & "'" & v_cod_producto.Replace("'", " ") & "', "
        ' CBool accepts "True", "False" and numeric text: "1" and "-1" become True and "0" becomes
        ' False. The Boolean then concatenates as True or False.
        query = query & CBool(v_discontinuado) & ", "
        query = query & CBool(v_incluir_en_listas_precios) & ", "
        query = query & CBool(v_incluir_en_carro_compras) & ", "
        query = query & CBool(v_visado) & ", "
        query = query & "'" & v_pre_producto.Replace("'", " ") & "', "
        ' CLng rounds fractional text half to even, so when the current culture uses a point,
        ' "3.5" becomes 4 and "2.5" becomes 2. Text that is not numeric throws
        ' InvalidCastException.
        query = query & CLng(v_fk_id_actividad_liquidacion_dgr) & ", "
        query = query & CLng(v_fk_id_actividad_liquidacion_iva) & ", "
        query = query & "'" & v_obs_producto.Replace("'", " ") & "', "
        query = query & "'" & v_ubi_producto.Replace("'", " ") & "', "
        query = query & "'" & Replace(v_ean_producto, "'", "''") & "', "
        query = query & CLng(v_fk_id_plan_de_cuenta) & ", "
        query = query & CLng(v_fk_id_cuenta_imputacion_item_venta) & ", "
        query = query & CLng(v_fk_id_moneda) & ", "
        query = query & CLng(v_fk_id_producto_unidad_de_medida) & ", "
        query = query & CLng(v_fk_id_alicuota_iva) & ", "
        ' Units per package go through CDbl, so the "" left by nuevoProducto throws here unless
        ' setcant_unidades_x_envase was called.
        query = query & CDbl(v_cant_unidades_x_envase) & ", "
        query = query & CBool(v_agrupar_stock) & ", "
        query = query & "'" & Replace(v_cod_agrupamiento_stock, "'", "''") & "', "
        query = query & "'" & Replace(v_imagen_producto, "'", "''") & "', "
        ' Written as its own column and then cast again below to choose which comparative values
        ' follow.
        query = query & CBool(v_incluir_en_comparativa) & ", "
        ' Comparative code, cost and supplier are written only when the product is in the
        ' comparison. Otherwise code and supplier go in as null and cost as 0, whatever the
        ' setters received.
        If CBool(v_incluir_en_comparativa) Then
            ' The comparative code keeps its apostrophes by doubling, as
            ' esCodigoComparativaRepetido does with the text it searches for. A code checked there
            ' is therefore stored in the same form it was checked in.
            query = query & "'" & Replace(v_cod_comparativa, "'", "''") & "', "
            query = query & CDbl(v_costo_comparativa).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
            ' The supplier id is cast only in this branch, so non-numeric supplier text throws
            ' only when the product is in the comparison.
            query = query & CLng(v_fk_id_proveedor) & ", "
        Else
            ' Three values still fill the three comparative columns, so the VALUES list keeps the
            ' same length as the column list in both branches.
            query = query & "null, "
            query = query & "0, "
            query = query & "null, "
        End If

        ' Marca, tipo and rubro, together with moneda and unidad above, are the keys getProducto
        ' inner-joins on. An id that matches no row in its table leaves getProducto unable to load
        ' the product afterwards.
        query = query & CLng(v_fk_id_producto_marca) & ", "
        query = query & CLng(v_fk_id_producto_tipo) & ", "
        query = query & CLng(v_fk_id_producto_rubro) & ", "
        ' Weight and length default to "0" in nuevoProducto, so they only need a setter when the
        ' product actually has them.
        query = query & CDbl(v_peso_producto) & ", "
        query = query & CDbl(v_longitud_producto) & ", "
        ' CInt rounds half to even, so an order of "2.5" is stored as 2, and values outside the
        ' Int32 range throw.
        query = query & CInt(v_orden_lista_precio) & ", "
        query = query & CLng(v_fk_id_tributo) & ", "
        ' The tax amount closes the VALUES list, and its closing parenthesis pairs with the one
        ' opened after VALUES.
        query = query & CDbl(v_imp_tributo) & ") "

        ' The statement has no RETURNING clause, so only the Boolean from insercion comes back and
        ' the generated id is not available to the caller.
        guardarProducto = conPostgreSQL.insercion(query)

        Finally
            ' Runs whether the insert succeeded, returned False or threw while the query was being
            ' built.
            conPostgreSQL.closeConection()
        End Try

    End Function

    ''' <summary>
    ''' MensajedeError is set only by checks that find a problem and is never cleared by them. Call
    ''' limpiarMensajedeError before a series of checks.
    ''' </summary>
    Function getMensajedeError() As String
        getMensajedeError = MensajedeError
    End Function

    Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    ''' <summary>
    ''' Read with CDbl by guardarProducto, actualizarProducto and actualizarProductoImportar.
    ''' actualizarTributos and actualizarImporteTributo write the column from their own arguments
    ''' and ignore this field.
    ''' </summary>
    Sub setimp_tributo(imp_tributo As String)
        v_imp_tributo = imp_tributo
    End Sub

    ''' <summary>
    ''' Read with CLng by the same three writers. actualizarTributos sets the column directly from
    ''' its argument.
    ''' </summary>
    Sub setfk_id_tributo(fk_id_tributo As String)
        v_fk_id_tributo = fk_id_tributo
    End Sub

    Sub setdes_producto(des_producto As String)
        ' Trim throws when given Nothing. Leading and trailing blanks are dropped before any query
        ' sees the value.
        v_des_producto = des_producto.Trim
    End Sub

    ''' <summary>
    ''' Only the insert, the full update and the import update read this field. The other cost
    ''' methods take the cost as an argument, and existeProducto_x_Codigo overwrites it.
    ''' </summary>
    Sub setcosto_producto(costo_producto As String)
        v_costo_producto = costo_producto
    End Sub

    ''' <summary>
    ''' actualizarProducto skips porc_gan_producto when this is "". guardarProducto and
    ''' actualizarProductoImportar cast it unconditionally, so an empty margin works only for the
    ''' full update.
    ''' </summary>
    Sub setporc_gan_producto(porc_gan_producto As String)
        v_porc_gan_producto = porc_gan_producto
    End Sub

    ''' <summary>
    ''' The IVA percentage and fk_id_alicuota_iva come from separate setters here.
    ''' actualizarAlicuota changes both columns in one statement instead.
    ''' </summary>
    Sub setporc_iva_producto(porc_iva_producto As String)
        v_porc_iva_producto = porc_iva_producto
    End Sub

    Sub setpre_producto(pre_producto As String)

        ' In VB a string compared with = Nothing is also true for "", so both Nothing and "" end
        ' up as "". This keeps the .Replace calls in the insert and update from running on
        ' Nothing.
        If pre_producto = Nothing Then
            v_pre_producto = ""
        Else
            v_pre_producto = pre_producto
        End If

    End Sub

    Sub setcod_producto(cod_producto As String)
        ' Stored trimmed; the repeated-code checks compare the text they are given, so pass them
        ' the same trimmed value.
        v_cod_producto = cod_producto.Trim
    End Sub

    ''' <summary>
    ''' Read with CLng by guardarProducto and actualizarProducto, and left empty by nuevoProducto.
    ''' actualizarPlanDeCuenta writes the same column from its argument.
    ''' </summary>
    Sub setfk_id_plan_de_cuenta(fk_id_plan_de_cuenta As String)
        v_fk_id_plan_de_cuenta = fk_id_plan_de_cuenta
    End Sub

    ''' <summary>
    ''' The DGR and IVA activity ids are written by guardarProducto and actualizarProducto only; the
    ''' import update leaves both columns as stored.
    ''' </summary>
    Sub setfk_id_actividad_liquidacion_dgr(fk_id_actividad_liquidacion_dgr As String)
        v_fk_id_actividad_liquidacion_dgr = fk_id_actividad_liquidacion_dgr
    End Sub

    Sub setfk_id_actividad_liquidacion_iva(fk_id_actividad_liquidacion_iva As String)
        v_fk_id_actividad_liquidacion_iva = fk_id_actividad_liquidacion_iva
    End Sub

    ''' <summary>
    ''' Stored exactly as given, with no Nothing check like the one in setpre_producto. The writers
    ''' call .Replace on it, so it must hold a string, even an empty one, before any of them runs.
    ''' </summary>
    Sub setobs_producto(obs_producto As String)
        v_obs_producto = obs_producto
    End Sub

    ''' <summary>
    ''' The rubro id is an inner-join key in getProducto and one of the two optional filters of the
    ''' bulk cost, comparative cost and margin updates.
    ''' </summary>
    Sub setfk_id_producto_rubro(fk_id_producto_rubro As String)
        v_fk_id_producto_rubro = fk_id_producto_rubro
    End Sub

    ''' <summary>
    ''' Also a join key and a bulk filter. actualizarMarcaProducto changes the column directly
    ''' without going through this field.
    ''' </summary>
    Sub setfk_id_producto_marca(fk_id_producto_marca As String)
        v_fk_id_producto_marca = fk_id_producto_marca
    End Sub

    Sub setfk_id_producto_tipo(fk_id_producto_tipo As String)
        v_fk_id_producto_tipo = fk_id_producto_tipo
    End Sub

    ''' <summary>
    ''' The currency id joins against Monedas in getProducto, which is where the currency
    ''' description and imp_moneda_precio are read from.
    ''' </summary>
    Sub setfk_id_moneda(fk_id_moneda As String)
        v_fk_id_moneda = fk_id_moneda
    End Sub

    ''' <summary>
    ''' The unit id joins productos_unidades_de_medidas in getProducto, which supplies the unit's
    ''' description and code.
    ''' </summary>
    Sub setfk_id_producto_unidad_de_medida(fk_id_producto_unidad_de_medida As String)
        v_fk_id_producto_unidad_de_medida = fk_id_producto_unidad_de_medida
    End Sub

    Sub setcant_unidades_x_envase(cant_unidades_x_envase As String)
        v_cant_unidades_x_envase = cant_unidades_x_envase
    End Sub

    ''' <summary>
    ''' Written by guardarProducto and actualizarProducto. The per-id methods
    ''' actualizarProductoDiscontinuadoTRUE and FALSE change the column directly and leave this
    ''' field as it was.
    ''' </summary>
    Sub setdiscontinuado(discontinuado As String)
        v_discontinuado = discontinuado
    End Sub

    ''' <summary>
    ''' Left empty by nuevoProducto, so it must be set before guardarProducto or actualizarProducto,
    ''' both of which pass it through CBool.
    ''' </summary>
    Sub setincluir_en_listas_precios(incluir_en_listas_precios As String)
        v_incluir_en_listas_precios = incluir_en_listas_precios
    End Sub

    Sub setincluir_en_carro_compras(incluir_en_carro_compras As String)
        v_incluir_en_carro_compras = incluir_en_carro_compras
    End Sub

    ''' <summary>
    ''' The value from this setter reaches the database through guardarProducto and
    ''' actualizarProducto only. actualizarVisadoDeProductos and the per-id visado methods bypass
    ''' the field.
    ''' </summary>
    Sub setvisado(visado As String)
        v_visado = visado
    End Sub

    ''' <summary>
    ''' Read only when incluir_en_comparativa is true, and then it must be numeric text for CLng.
    ''' Together with cod_comparativa it forms the pair that esCodigoComparativaRepetido checks.
    ''' </summary>
    Sub setfk_id_proveedor(fk_id_proveedor As String)
        v_fk_id_proveedor = fk_id_proveedor
    End Sub

    ''' <summary>
    ''' Also read only when the product is in the comparison. In that case it is written with
    ''' InvariantCulture, like costo_producto.
    ''' </summary>
    Sub setcosto_comparativa(costo_comparativa As String)
        v_costo_comparativa = costo_comparativa
    End Sub

    ''' <summary>
    ''' This text decides, through CBool, whether the comparative code, cost and supplier are
    ''' written, or replaced by null, 0 and null, in both the insert and the full update.
    ''' </summary>
    Sub setincluir_en_comparativa(incluir_en_comparativa As String)
        v_incluir_en_comparativa = incluir_en_comparativa
    End Sub

    ''' <summary>
    ''' Stored without trimming, unlike the product code, so blanks typed around it are kept in the
    ''' stored comparative code.
    ''' </summary>
    Sub setcod_comparativa(cod_comparativa As String)
        v_cod_comparativa = cod_comparativa
    End Sub

    ''' <summary>
    ''' Like obs_producto, this reaches .Replace in the writers, so it must not be Nothing by then.
    ''' Apostrophes become spaces in the insert and the full update but are doubled by
    ''' actualizarUbicacion.
    ''' </summary>
    Sub setubi_producto(ubi_producto As String)
        v_ubi_producto = ubi_producto
    End Sub

    ''' <summary>
    ''' Written with doubled apostrophes. This is the column that existeProducto_x_Codigo compares
    ''' exactly when esEAN is True.
    ''' </summary>
    Sub setean_producto(ean_producto As String)
        v_ean_producto = ean_producto
    End Sub

    ''' <summary>
    ''' NCM is written by guardarProducto and actualizarProducto only; the import update leaves it
    ''' as stored.
    ''' </summary>
    Sub setnomenclatura_ncm(nomenclatura_ncm As String)
        v_nomenclatura_ncm = nomenclatura_ncm
    End Sub

    ''' <summary>
    ''' nuevoProducto seeds "False". The insert and the full update read it with CBool.
    ''' </summary>
    Sub setagrupar_stock(agrupar_stock As String)
        v_agrupar_stock = agrupar_stock
    End Sub

    Sub setcod_agrupamiento_stock(cod_agrupamiento_stock As String)
        ' Trimmed on the way in, and again in the getter and in getProducto.
        v_cod_agrupamiento_stock = cod_agrupamiento_stock.Trim
    End Sub

    ''' <summary>
    ''' Left empty by nuevoProducto and read with CLng by the insert and the full update.
    ''' actualizarCuenta writes the column directly from its argument.
    ''' </summary>
    Sub setfk_id_cuenta_imputacion_item_venta(fk_id_cuenta_imputacion_item_venta As String)
        v_fk_id_cuenta_imputacion_item_venta = fk_id_cuenta_imputacion_item_venta
    End Sub

    ''' <summary>
    ''' Every writer that touches the image doubles its apostrophes, including actualizarImagen, so
    ''' the stored path keeps them.
    ''' </summary>
    Sub setimagen_producto(imagen_producto As String)
        v_imagen_producto = imagen_producto
    End Sub

    Sub setpeso_producto(peso_producto As String)
        v_peso_producto = peso_producto
    End Sub

    Sub setlongitud_producto(longitud_producto As String)
        v_longitud_producto = longitud_producto
    End Sub

    ''' <summary>
    ''' Read only by guardarProducto and actualizarProducto, where CInt converts it.
    ''' </summary>
    Sub setorden_lista_precio(orden_lista_precio As String)
        v_orden_lista_precio = orden_lista_precio
    End Sub

    ''' <summary>
    ''' Left empty by nuevoProducto, and all three writers cast it with CLng. It must therefore be
    ''' set even before the import update.
    ''' </summary>
    Sub setfk_id_alicuota_iva(fk_id_alicuota_iva As String)
        v_fk_id_alicuota_iva = fk_id_alicuota_iva
    End Sub

    Sub setfec_ult_producto_costo(fec_ult_producto_costo As String)
        ' CDate parses with the current culture and throws on unreadable text. The fixed output
        ' format is what the insert writes.
        v_fec_ult_producto_costo = Format(CDate(fec_ult_producto_costo), "yyyy-MM-dd HH:mm:ss")
    End Sub

    ''' <summary>
    ''' CDate("") throws, so neither date can be cleared through its setter. Only nuevoProducto sets
    ''' them back to "".
    ''' </summary>
    Sub setfec_ult_producto_costo_comparativa(fec_ult_producto_costo_comparativa As String)
        v_fec_ult_producto_costo_comparativa = Format(CDate(fec_ult_producto_costo_comparativa), "yyyy-MM-dd HH:mm:ss")
    End Sub

    ''' <summary>
    ''' Rewrites every editable column of one product. The cost dates and stock_temporal are not
    ''' touched, so a cost changed here keeps its previous fec_ult_producto_costo.
    ''' </summary>
    Function actualizarProducto(idProducto As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        ' Nearly every column is overwritten with whatever the instance holds. A caller changing
        ' one field must first load the product with getProducto or set every other field, or the
        ' rest are overwritten with stale or empty values.
        query = "UPDATE productos "
        ' Apostrophes become spaces here as in the insert. A description containing one is checked
        ' by esDetalleProductoRepetidoActualizar in its typed form but stored in the altered form.
        query = query & "SET des_producto = '" & v_des_producto.Replace("'", " ") & "', "
        query = query & "nomenclatura_ncm = '" & Replace(v_nomenclatura_ncm, "'", "''") & "', "
        query = query & "costo_producto = " & CDbl(v_costo_producto).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        ' An empty margin leaves the stored porc_gan_producto as it was. Every other numeric field
        ' must hold a number, or its cast throws.
        If v_porc_gan_producto <> "" Then
            query = query & "porc_gan_producto = " & CDbl(v_porc_gan_producto) & ", "
        End If
        query = query & "porc_iva_producto = " & CDbl(v_porc_iva_producto) & ", "
        query = query & "fk_id_alicuota_iva = " & CLng(v_fk_id_alicuota_iva) & ", "
        query = query & "cant_unidades_x_envase = " & CDbl(v_cant_unidades_x_envase) & ", "
        ' The code's apostrophes become spaces, while esCodigoProductoRepetidoActualizar doubles
        ' them. For example, "A'1" is checked as "A'1" but stored as "A 1".
        query = query & "cod_producto = '" & v_cod_producto.Replace("'", " ") & "', "
        query = query & "incluir_en_listas_precios = " & CBool(v_incluir_en_listas_precios) & ", "
        query = query & "incluir_en_carro_compras = " & CBool(v_incluir_en_carro_compras) & ", "
        query = query & "discontinuado = " & CBool(v_discontinuado) & ", "
        query = query & "visado = " & CBool(v_visado) & ", "
        query = query & "fk_id_actividad_liquidacion_iva = " & CLng(v_fk_id_actividad_liquidacion_iva) & ", "
        query = query & "fk_id_actividad_liquidacion_dgr = " & CLng(v_fk_id_actividad_liquidacion_dgr) & ", "
        query = query & "fk_id_producto_rubro = " & CLng(v_fk_id_producto_rubro) & ", "
        query = query & "fk_id_producto_marca = " & CLng(v_fk_id_producto_marca) & ", "
        query = query & "fk_id_producto_tipo = " & CLng(v_fk_id_producto_tipo) & ", "
        query = query & "fk_id_producto_unidad_de_medida = " & CLng(v_fk_id_producto_unidad_de_medida) & ", "
        query = query & "agrupar_stock = " & CBool(v_agrupar_stock) & ", "
        query = query & "cod_agrupamiento_stock = '" & Replace(v_cod_agrupamiento_stock, "'", "''") & "', "
        query = query & "imagen_producto = '" & Replace(v_imagen_producto, "'", "''") & "', "
        query = query & "fk_id_tributo = " & CLng(v_fk_id_tributo) & ", "
        query = query & "imp_tributo = " & CDbl(v_imp_tributo) & ", "
        query = query & "incluir_en_comparativa = " & CBool(v_incluir_en_comparativa) & ", "
        ' Taking a product out of the comparison clears its comparative code, cost and supplier in
        ' the same update.
        If CBool(v_incluir_en_comparativa) Then
            query = query & "cod_comparativa = '" & Replace(v_cod_comparativa, "'", "''") & "', "
            query = query & "costo_comparativa = " & CDbl(v_costo_comparativa).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
            query = query & "fk_id_proveedor = " & CLng(v_fk_id_proveedor) & ", "
        Else
            query = query & "cod_comparativa = null, "
            query = query & "costo_comparativa = 0, "
            query = query & "fk_id_proveedor= null, "
        End If

        query = query & "fk_id_plan_de_cuenta = " & CLng(v_fk_id_plan_de_cuenta) & ", "
        query = query & "fk_id_cuenta_imputacion_item_venta = " & CLng(v_fk_id_cuenta_imputacion_item_venta) & ", "
        query = query & "fk_id_moneda = " & CLng(v_fk_id_moneda) & ", "
        query = query & "peso_producto = " & CDbl(v_peso_producto) & ", "
        query = query & "longitud_producto = " & CDbl(v_longitud_producto) & ", "
        query = query & "orden_lista_precio = " & CInt(v_orden_lista_precio) & ", "
        query = query & "obs_producto = '" & v_obs_producto.Replace("'", " ") & "', "
        query = query & "ubi_producto = '" & v_ubi_producto.Replace("'", " ") & "', "
        query = query & "ean_producto = '" & Replace(v_ean_producto, "'", "''") & "', "
        ' The last assignment has no trailing comma because WHERE follows directly. Appending
        ' another assignment after this one means adding a comma here.
        query = query & "pre_producto = '" & v_pre_producto.Replace("'", " ") & "' "
        ' The row is chosen by the idProducto argument, not by v_id_producto, so the loaded fields
        ' can be written onto any product. An id that matches no row changes nothing.
        query = query & "WHERE (id_producto = " & idProducto & ")"

        actualizarProducto = conPostgreSQL.actualizacion(query)

        Finally
            conPostgreSQL.closeConection()
        End Try

    End Function

    ''' <summary>
    ''' Returns False both when the flag is off and when no product has that id.
    ''' </summary>
    Function esProductoInluidoEnListaPrecios(IDProducto As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' Fetches every column although only emptiness is tested. The answer depends solely on
        ' whether some row meets both the id and the flag condition.
        query = "SELECT * "
        query = query & "FROM productos "
        query = query & "WHERE (id_producto = " & IDProducto & ") "
        query = query & "AND incluir_en_listas_precios = True "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            esProductoInluidoEnListaPrecios = False
        Else
            esProductoInluidoEnListaPrecios = True
        End If

        conPostgreSQL.closeConection()

    End Function

    Function esProductoInluidoEnCarroCompras(IDProducto As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM productos "
        query = query & "WHERE (id_producto = " & IDProducto & ") "
        ' Same shape as the price-list check: a False answer does not tell a missing product apart
        ' from one with incluir_en_carro_compras off.
        query = query & "AND incluir_en_carro_compras = True "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            esProductoInluidoEnCarroCompras = False
        Else
            esProductoInluidoEnCarroCompras = True
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' This and the other flag-setting Subs discard the result of actualizacion, so the caller gets
    ''' no success signal.
    ''' </summary>
    Sub actualizarProductoIncluidoEnCarroComprasFALSE(idProducto As Long)

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE productos "
        query = query & "SET incluir_en_carro_compras = False "
        query = query & "WHERE (id_producto = " & idProducto & ")"

        conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Sub

    Sub actualizarProductoIncluidoEnCarroComprasTRUE(idProducto As Long)

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE productos "
        query = query & "SET incluir_en_carro_compras = True "
        query = query & "WHERE (id_producto = " & idProducto & ")"

        conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Sub

    Sub actualizarProductoIncluidoEnListaPreciosFALSE(idProducto As Long)

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE productos "
        query = query & "SET incluir_en_listas_precios = False "
        query = query & "WHERE (id_producto = " & idProducto & ")"

        conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Sub

    Sub actualizarProductoIncluidoEnListaPreciosTRUE(idProducto As Long)

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE productos "
        query = query & "SET incluir_en_listas_precios = True "
        query = query & "WHERE (id_producto = " & idProducto & ")"

        conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Sub

    ''' <summary>
    ''' Unlike actualizarProductoDiscontinuadoTRUE, which returns the result of actualizacion, this
    ''' Sub gives the caller no result.
    ''' </summary>
    Sub actualizarProductoDiscontinuadoFALSE(idProducto As Long)

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE productos "
        query = query & "SET discontinuado = False "
        query = query & "WHERE (id_producto = " & idProducto & ")"

        conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Sub

    ''' <summary>
    ''' Returns what actualizacion reports, so callers can react to a failed discontinuation but not
    ''' to a failed reactivation through the FALSE Sub.
    ''' </summary>
    Function actualizarProductoDiscontinuadoTRUE(idProducto As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE productos "
        query = query & "SET discontinuado = True "
        query = query & "WHERE (id_producto = " & idProducto & ")"

        actualizarProductoDiscontinuadoTRUE = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Stores the stock rounded to two decimals through Format, so 3.456 becomes "3.46" and then
    ''' 3.46. An empty detail leaves stock_temporal_detalle as it was, so this method cannot clear
    ''' it. Apostrophes in the detail are removed rather than escaped.
    ''' </summary>
    Function actualizarStockTemporalProducto(idProducto As Long, StockTemporal As Double, Optional strDetalleStock As String = "") As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE productos "
        query = query & "SET stock_temporal = " & CDbl(Format(StockTemporal, "0.00")) & " "
        If strDetalleStock <> "" Then
            ' The detail is quoted with its apostrophes removed, so text such as it's is stored as
            ' its.
            query = query & ", stock_temporal_detalle = '" & strDetalleStock.Replace("'", "") & "' "
        End If
        ' Whichever piece comes before WHERE, the stock value or the detail, ends with a space, so
        ' the two clauses never run together.
        query = query & "WHERE (id_producto = " & idProducto & ")"

        actualizarStockTemporalProducto = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' There is no WHERE clause, so every product gets the same visado value. The Boolean
    ''' concatenates as True or False, which PostgreSQL accepts as literals.
    ''' </summary>
    Sub actualizarVisadoDeProductos(visado As Boolean)

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE productos "
        query = query & "SET visado = " & visado & "  "

        conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Sub

    ''' <summary>
    ''' Returns the result of actualizacion, unlike the Subs that change the cart and price-list
    ''' flags.
    ''' </summary>
    Function actualizarProductoVisadoFALSE(idProducto As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE productos "
        query = query & "SET visado = False "
        query = query & "WHERE (id_producto = " & idProducto & ")"

        actualizarProductoVisadoFALSE = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Function

    Function actualizarProductoVisadoTRUE(idProducto As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE productos "
        query = query & "SET visado = True "
        query = query & "WHERE (id_producto = " & idProducto & ")"

        actualizarProductoVisadoTRUE = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Description and observation change only when their flags are set. Both cost dates are
    ''' stamped with the current time, even though only costo_producto changes here. Apostrophes are
    ''' kept by doubling, unlike in guardarProducto. Flags and comparative fields stay as stored.
    ''' </summary>
    Function actualizarProductoImportar(idProducto As Long, boolActDetalle As Boolean, boolActObs As Boolean) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        ' Computed once, so both cost dates in this statement receive the same timestamp text.
        Dim fechaActual As String = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")

        query = "UPDATE productos "
        query = query & "SET "
        ' Each optional assignment ends with ", " and is followed by a mandatory one, so skipping
        ' it never leaves a dangling comma or an empty SET. The mandatory cost assignment comes
        ' right after SET for that reason.
        If boolActDetalle Then
            query = query & "des_producto = '" & Replace(v_des_producto, "'", "''") & "', "
        End If
        query = query & "costo_producto = " & CDbl(v_costo_producto).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & "fec_ult_producto_costo = '" & fechaActual & "', "
        query = query & "fec_ult_producto_costo_comparativa = '" & fechaActual & "', "
        query = query & "cod_producto = '" & Replace(v_cod_producto, "'", "''") & "', "
        query = query & "ean_producto = '" & Replace(v_ean_producto, "'", "''") & "', "
        query = query & "porc_iva_producto = " & CDbl(v_porc_iva_producto) & ", "
        ' Unlike in actualizarProducto, the margin is cast here even when empty, so the import
        ' path needs porc_gan_producto set.
        query = query & "porc_gan_producto = " & CDbl(v_porc_gan_producto) & ", "
        query = query & "fk_id_alicuota_iva = " & CLng(v_fk_id_alicuota_iva) & ", "
        query = query & "fk_id_producto_unidad_de_medida = " & CLng(v_fk_id_producto_unidad_de_medida) & ", "
        query = query & "fk_id_producto_rubro = " & CLng(v_fk_id_producto_rubro) & ", "
        query = query & "fk_id_producto_tipo = " & CLng(v_fk_id_producto_tipo) & ", "
        query = query & "fk_id_producto_marca = " & CLng(v_fk_id_producto_marca) & ", "
        query = query & "fk_id_moneda = " & CLng(v_fk_id_moneda) & ", "
        If boolActObs Then
            query = query & "obs_producto = '" & Replace(v_obs_producto, "'", "''") & "', "
        End If
        query = query & "fk_id_tributo = " & CLng(v_fk_id_tributo) & ", "
        query = query & "imp_tributo = " & CDbl(v_imp_tributo) & ", "
        ' Units per package closes the SET list without a comma, right before the WHERE.
        query = query & "cant_unidades_x_envase = " & CDbl(v_cant_unidades_x_envase) & " "
        query = query & "WHERE (id_producto = " & idProducto & ")"

        actualizarProductoImportar = conPostgreSQL.actualizacion(query)

        Finally
            conPostgreSQL.closeConection()
        End Try

    End Function

    ''' <summary>
    ''' Every product whose code equals codProducto exactly gets the new cost, so a code shared by
    ''' several rows updates all of them. Trailing blanks are not stripped before comparing.
    ''' </summary>
    Function actualizarCostoProducto_x_Codigo(codProducto As String, costo As Double) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Dim fechaActual As String = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")

        query = "UPDATE productos "
        ' The cost arrives as a Double, so no user text is parsed here. InvariantCulture keeps the
        ' point as the decimal separator.
        query = query & "SET costo_producto = " & costo.ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        ' Only the standard cost date changes; fec_ult_producto_costo_comparativa is left as
        ' stored.
        query = query & "fec_ult_producto_costo = '" & fechaActual & "' "
        query = query & "WHERE (cod_producto = '" & Replace(codProducto, "'", "''") & "')"

        actualizarCostoProducto_x_Codigo = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Function

    Function actualizarCostoProducto_x_ID(IDProducto As Long, costo As Double) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Dim fechaActual As String = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")

        query = "UPDATE productos "
        query = query & "SET costo_producto = " & costo.ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & "fec_ult_producto_costo = '" & fechaActual & "' "
        ' Same effect as actualizarCostoFijoProducto and actualizarCostoProducto(IDProducto,
        ' costo): an absolute cost for one id plus the current time in fec_ult_producto_costo.
        query = query & "WHERE (id_producto = " & IDProducto & ")"

        actualizarCostoProducto_x_ID = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Affects every product. It removes the acute accent from the five vowels, in both cases, in
    ''' description and observation; other letters such as ñ or ü stay as they are. The targets do
    ''' not overlap, so the nesting order of Replace does not change the result.
    ''' </summary>
    Function actualizarAcentosProductos() As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE productos "
        ' Ten Replace( openers wrap the column, and the ten closers below finish them from the
        ' inside out, so the innermost call handles á first. Both counts must stay equal for the
        ' statement to parse.
        query = query & "SET des_producto =  "
        query = query & "Replace("
        query = query & "Replace("
        query = query & "Replace("
        query = query & "Replace("
        query = query & "Replace("
        query = query & "Replace("
        query = query & "Replace("
        query = query & "Replace("
        query = query & "Replace("
        query = query & "Replace("
        query = query & "des_producto "
        query = query & ",'á','a')"
        query = query & ",'é','e')"
        query = query & ",'í','i')"
        query = query & ",'ó','o')"
        query = query & ",'ú','u')"
        query = query & ",'Á','A')"
        query = query & ",'É','E')"
        query = query & ",'Í','I')"
        query = query & ",'Ó','O')"
        ' This last closer ends with a comma because obs_producto follows in the same SET. The
        ' closer for obs_producto has none because nothing follows it.
        query = query & ",'Ú','U'), "

        query = query & "obs_producto =  "
        query = query & "Replace("
        query = query & "Replace("
        query = query & "Replace("
        query = query & "Replace("
        query = query & "Replace("
        query = query & "Replace("
        query = query & "Replace("
        query = query & "Replace("
        query = query & "Replace("
        query = query & "Replace("
        query = query & "obs_producto "
        query = query & ",'á','a')"
        query = query & ",'é','e')"
        query = query & ",'í','i')"
        query = query & ",'ó','o')"
        query = query & ",'ú','u')"
        query = query & ",'Á','A')"
        query = query & ",'É','E')"
        query = query & ",'Í','I')"
        query = query & ",'Ó','O')"
        query = query & ",'Ú','U') "

        ' There is no WHERE and no date stamp. Every row's description and observation are
        ' rewritten even when they contain no accented vowel.
        actualizarAcentosProductos = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Raises or lowers cost by a percentage of itself: 100 with 10 becomes 110, and with -10 it
    ''' becomes 90. Applying +10 and then -10 leaves 99, not 100. A zero idRubro or idMarca means no
    ''' filter on that field, so both zero updates every product. Every updated row gets the current
    ''' time as its cost date.
    ''' </summary>
    Function actualizarCostoProductos(dblPorcentaje As Double, Optional idRubro As Long = 0, Optional idMarca As Long = 0) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Dim fechaActual As String = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")

        query = "UPDATE productos "
        ' The percentage is concatenated into the expression, so -10 gives "costo_producto + (-10
        ' * costo_producto /100)" and a cost of 200 becomes 180. A percentage of 0 still stamps
        ' the date on every matched row.
        query = query & "Set costo_producto = costo_producto + (" & dblPorcentaje & " * costo_producto /100), "
        query = query & "fec_ult_producto_costo = '" & fechaActual & "' "
        ' "WHERE 1=1" lets the optional filters be appended, each starting with And.
        query = query & "WHERE 1=1 "

        If idRubro <> 0 Then
            ' Each filter is appended without a trailing space, which still parses because the
            ' closing parenthesis separates it from the next And. With idRubro 3 and idMarca 7,
            ' only products in both rubro 3 and marca 7 change.
            query = query & "And (fk_id_producto_rubro = " & idRubro & ")"
        End If

        If idMarca <> 0 Then
            query = query & "And (fk_id_producto_marca = " & idMarca & ")"
        End If

        actualizarCostoProductos = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Applies the same percentage rule to one product. The overload that takes the id first sets
    ''' an absolute cost instead, so argument order decides which one runs.
    ''' </summary>
    Function actualizarCostoProducto(dblPorcentaje As Double, idProducto As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Dim fechaActual As String = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")

        query = "UPDATE productos "
        query = query & "Set costo_producto = costo_producto + (" & dblPorcentaje & " * costo_producto /100), "
        query = query & "fec_ult_producto_costo = '" & fechaActual & "' "
        ' Unlike the bulk version, there is no optional filter, so this targets exactly the given
        ' id. A missing id updates nothing.
        query = query & "WHERE id_producto = " & idProducto & ""

        actualizarCostoProducto = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Function

    Function actualizarMarcaProducto(idProducto As Long, idMarca As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE productos "
        ' The marca id is written without checking that it exists. getProducto inner-joins
        ' productos_marcas, so a marca with no row there makes getProducto find nothing for this
        ' product.
        query = query & "Set fk_id_producto_marca = " & idMarca & " "
        query = query & "WHERE id_producto = " & idProducto & ""

        actualizarMarcaProducto = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Sets an absolute cost and stamps the cost date with the current time.
    ''' </summary>
    Function actualizarCostoFijoProducto(idProducto As Long, dblcosto As Double) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Dim fechaActual As String = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")

        query = "UPDATE productos "
        query = query & "Set costo_producto = " & dblcosto.ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & "fec_ult_producto_costo = '" & fechaActual & "' "
        query = query & "WHERE id_producto = " & idProducto & ""

        actualizarCostoFijoProducto = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Sets an absolute comparative cost and stamps only the comparative cost date.
    ''' </summary>
    Function actualizarCostoComparativaFijoProducto(idProducto As Long, dblcosto As Double) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Dim fechaActual As String = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")

        query = "UPDATE productos "
        query = query & "Set costo_comparativa = " & dblcosto.ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & "fec_ult_producto_costo_comparativa = '" & fechaActual & "' "
        query = query & "WHERE id_producto = " & idProducto & ""

        actualizarCostoComparativaFijoProducto = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Function

    Function actualizarRubroProducto(idProducto As Long, idRubro As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE productos "
        ' The same join rule applies to productos_rubros. Changing the rubro also moves the
        ' product into another group for the bulk updates, which filter on this column.
        query = query & "Set fk_id_producto_rubro = " & idRubro & " "
        query = query & "WHERE id_producto = " & idProducto & ""

        actualizarRubroProducto = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Function

    Function actualizarTipoProducto(idProducto As Long, idTipo As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE productos "
        ' The same join rule applies to productos_tipos: a tipo with no row there leaves
        ' getProducto unable to load the product.
        query = query & "Set fk_id_producto_tipo = " & idTipo & " "
        query = query & "WHERE id_producto = " & idProducto & ""

        actualizarTipoProducto = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Function

    Function actualizarMoneda(idProducto As Long, idMoneda As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE productos "
        ' The same join rule applies to Monedas. The next getProducto reads the description and
        ' imp_moneda_precio from the new currency row.
        query = query & "Set fk_id_moneda  = " & idMoneda & " "
        query = query & "WHERE id_producto = " & idProducto & ""

        actualizarMoneda = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Function

    Function actualizarCuenta(idProducto As Long, idCuenta As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE productos "
        ' Only this column changes; fk_id_plan_de_cuenta is separate and has its own method.
        query = query & "Set fk_id_cuenta_imputacion_item_venta = " & idCuenta & " "
        query = query & "WHERE id_producto = " & idProducto & ""

        actualizarCuenta = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Function

    Function actualizarPlanDeCuenta(idProducto As Long, idPC As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE productos "
        query = query & "Set fk_id_plan_de_cuenta = " & idPC & " "
        query = query & "WHERE id_producto = " & idProducto & ""

        actualizarPlanDeCuenta = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Function

    Function actualizarAlicuota(idProducto As Long, dblPorcIVA As Double, IDAlicuota As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE productos "
        ' Both columns change in one statement, so this method never updates one without the
        ' other. dblPorcIVA is concatenated as text.
        query = query & "Set porc_iva_producto = " & dblPorcIVA & ", "
        query = query & "fk_id_alicuota_iva = " & IDAlicuota & " "
        query = query & "WHERE id_producto = " & idProducto & ""

        actualizarAlicuota = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' IDTributo arrives as a Double, and CLng rounds half to even, so 2.5 becomes 2.
    ''' </summary>
    Function actualizarTributos(idProducto As Long, IDTributo As Double, dblImpTributo As Double) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE productos "
        query = query & "SET fk_id_tributo = " & CLng(IDTributo) & ", "
        query = query & "imp_tributo = " & dblImpTributo & " "
        query = query & "WHERE id_producto = " & idProducto & ""

        actualizarTributos = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Applies a relative change to the comparative cost and stamps its date. The overload that
    ''' takes the id first sets a fixed comparative cost and stamps no date.
    ''' </summary>
    Function actualizarCostoComparativaProducto(dblPorcentaje As Double, idProducto As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Dim fechaActual As String = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")

        query = "UPDATE productos "
        ' Same expression shape as the standard cost: a comparative cost of 50 with 20 becomes 60.
        ' A null comparative cost stays null, since arithmetic with null yields null in SQL.
        query = query & "Set costo_comparativa = costo_comparativa + (" & dblPorcentaje & " * costo_comparativa /100), "
        query = query & "fec_ult_producto_costo_comparativa = '" & fechaActual & "' "
        query = query & "WHERE id_producto = " & idProducto & ""

        actualizarCostoComparativaProducto = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Same percentage rule and filters as actualizarCostoProductos, applied to costo_comparativa
    ''' and its own date.
    ''' </summary>
    Function actualizarCostoComparativaProductos(dblPorcentaje As Double, Optional idRubro As Long = 0, Optional idMarca As Long = 0) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Dim fechaActual As String = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")

        query = "UPDATE productos "
        ' Products outside the comparison hold 0 after guardarProducto or actualizarProducto, so
        ' scaling leaves them at 0 while still stamping their comparative date.
        query = query & "Set costo_comparativa = costo_comparativa + (" & dblPorcentaje & " * costo_comparativa /100), "
        query = query & "fec_ult_producto_costo_comparativa = '" & fechaActual & "' "
        query = query & "WHERE 1=1 "

        If idRubro <> 0 Then
            query = query & "And (fk_id_producto_rubro = " & idRubro & ")"
        End If

        If idMarca <> 0 Then
            query = query & "And (fk_id_producto_marca = " & idMarca & ")"
        End If

        actualizarCostoComparativaProductos = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Scales the margin by a percentage of itself rather than adding points: a margin of 30 with
    ''' 10 becomes 33, not 40. The overload that takes the id first sets the margin outright.
    ''' </summary>
    Function actualizarPorcentajeGananciaProducto(dblPorcentaje As Double, idProducto As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE productos "
        ' A margin of 0 stays 0 whatever the percentage, since the change is proportional to the
        ' current value.
        query = query & "Set porc_gan_producto = porc_gan_producto + (" & dblPorcentaje & " * porc_gan_producto /100) "
        query = query & "WHERE id_producto = " & idProducto & " "

        actualizarPorcentajeGananciaProducto = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Function

    Function actualizarPorcentajeGananciaFijoProducto(idProducto As Long, dblPorcentaje As Double) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE productos "
        ' With 35 the margin becomes 35 whatever it was, unlike the proportional overload that
        ' takes the percentage first.
        query = query & "Set porc_gan_producto = " & dblPorcentaje & " "
        query = query & "WHERE id_producto = " & idProducto & " "

        actualizarPorcentajeGananciaFijoProducto = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Function

    Function actualizarImporteTributo(idProducto As Long, dblImporte As Double) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE productos "
        ' Only the amount changes and fk_id_tributo stays as stored; actualizarTributos changes
        ' both together.
        query = query & "Set imp_tributo = " & dblImporte & " "
        query = query & "WHERE id_producto = " & idProducto & " "

        actualizarImporteTributo = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Applies the same relative scaling to many products; zero filters mean all products. No date
    ''' is stamped for margin changes.
    ''' </summary>
    Function actualizarPorcentajeGananciaProductos(dblPorcentaje As Double, Optional idRubro As Long = 0, Optional idMarca As Long = 0) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE productos "
        ' With idRubro 0 and idMarca 5, only marca 5 products scale. With both zero every
        ' product's margin changes, for example 20 with -50 becomes 10.
        query = query & "Set porc_gan_producto = porc_gan_producto + (" & dblPorcentaje & " * porc_gan_producto /100) "
        query = query & "WHERE 1=1 "

        If idRubro <> 0 Then
            query = query & "And (fk_id_producto_rubro = " & idRubro & ")"
        End If

        If idMarca <> 0 Then
            query = query & "And (fk_id_producto_marca = " & idMarca & ")"
        End If

        actualizarPorcentajeGananciaProductos = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Function

    Function getid_producto() As String
        getid_producto = v_id_producto
    End Function

    Function getdes_producto() As String
        getdes_producto = v_des_producto
    End Function

    Function getcosto_producto() As String
        ' After existeProducto_x_Codigo this holds the found product's cost as produced by
        ' obtenerNumeroNoNulo. After getProducto it comes from obtenerValorNoNulo.
        getcosto_producto = v_costo_producto
    End Function

    Function getcod_producto() As String
        getcod_producto = v_cod_producto
    End Function

    Function getdiscontinuado() As String
        getdiscontinuado = v_discontinuado
    End Function

    Function getobs_producto() As String
        getobs_producto = v_obs_producto
    End Function

    Function getimagen_producto() As String
        getimagen_producto = v_imagen_producto
    End Function

    Function getfk_id_actividad_liquidacion_dgr() As String
        getfk_id_actividad_liquidacion_dgr = v_fk_id_actividad_liquidacion_dgr
    End Function

    Function getfk_id_actividad_liquidacion_iva() As String
        getfk_id_actividad_liquidacion_iva = v_fk_id_actividad_liquidacion_iva
    End Function

    Function getdes_producto_rubro() As String
        ' Holds Nothing until getProducto has run. nuevoProducto does not clear it, so after
        ' nuevoProducto it still names the last loaded product's rubro.
        getdes_producto_rubro = v_des_producto_rubro
    End Function

    Function getdes_producto_marca() As String
        getdes_producto_marca = v_des_producto_marca
    End Function

    Function getpre_producto() As String
        getpre_producto = v_pre_producto
    End Function

    Function getubi_producto() As String
        getubi_producto = v_ubi_producto
    End Function

    Function getean_producto() As String
        getean_producto = v_ean_producto
    End Function

    Function getporc_gan_producto() As String
        getporc_gan_producto = v_porc_gan_producto
    End Function

    Function getporc_precio_producto_marca() As String
        ' Like the other joined values, this changes only when getProducto runs and survives
        ' nuevoProducto.
        getporc_precio_producto_marca = v_porc_precio_producto_marca
    End Function

    Function getfk_id_producto_rubro() As String
        getfk_id_producto_rubro = v_fk_id_producto_rubro
    End Function

    Function getfk_id_producto_marca() As String
        getfk_id_producto_marca = v_fk_id_producto_marca
    End Function

    Function getfk_id_producto_tipo() As String
        getfk_id_producto_tipo = v_fk_id_producto_tipo
    End Function

    Function getdes_producto_tipo() As String
        getdes_producto_tipo = v_des_producto_tipo
    End Function

    Function getfk_id_moneda() As String
        getfk_id_moneda = v_fk_id_moneda
    End Function

    Function getincluir_en_listas_precios() As String
        getincluir_en_listas_precios = v_incluir_en_listas_precios
    End Function

    Function getfk_id_producto_unidad_de_medida() As String
        getfk_id_producto_unidad_de_medida = v_fk_id_producto_unidad_de_medida
    End Function

    Function getcod_producto_unidad_de_medida() As String
        getcod_producto_unidad_de_medida = v_cod_producto_unidad_de_medida
    End Function

    Function getdes_producto_unidad_de_medida() As String
        getdes_producto_unidad_de_medida = v_des_producto_unidad_de_medida
    End Function

    Function getfk_id_plan_de_cuenta() As String
        getfk_id_plan_de_cuenta = v_fk_id_plan_de_cuenta
    End Function

    Function getfk_id_cuenta_imputacion_item_venta() As String
        getfk_id_cuenta_imputacion_item_venta = v_fk_id_cuenta_imputacion_item_venta
    End Function

    Function getstock_temporal() As String
        ' Reflects the last existeProducto call, not getProducto, which does not select
        ' stock_temporal.
        getstock_temporal = v_stock_temporal
    End Function

    Function getincluir_en_carro_compras() As String
        getincluir_en_carro_compras = v_incluir_en_carro_compras
    End Function

    Function getporc_precio_producto_rubro() As String
        getporc_precio_producto_rubro = v_porc_precio_producto_rubro
    End Function

    Function getporc_iva_producto() As String
        getporc_iva_producto = v_porc_iva_producto
    End Function

    Function getimp_moneda_precio() As String
        ' Comes from the currency row joined in getProducto; no setter exists for it.
        getimp_moneda_precio = v_imp_moneda_precio
    End Function

    Function getdes_moneda() As String
        getdes_moneda = v_des_moneda
    End Function

    Function getcant_unidades_x_envase() As String
        getcant_unidades_x_envase = v_cant_unidades_x_envase
    End Function

    Function getvisado() As String
        getvisado = v_visado
    End Function

    Function getincluir_en_comparativa() As String
        getincluir_en_comparativa = v_incluir_en_comparativa
    End Function

    Function getcod_comparativa() As String
        getcod_comparativa = v_cod_comparativa
    End Function

    Function getfk_id_proveedor() As String
        getfk_id_proveedor = v_fk_id_proveedor
    End Function

    Function getcosto_comparativa() As String
        getcosto_comparativa = v_costo_comparativa
    End Function

    Function getnomenclatura_ncm() As String
        getnomenclatura_ncm = v_nomenclatura_ncm
    End Function

    Function getagrupar_stock() As String
        getagrupar_stock = v_agrupar_stock
    End Function

    Function getcod_agrupamiento_stock() As String
        ' Trim throws while the field is still Nothing, which is the case on a new instance until
        ' nuevoProducto, setcod_agrupamiento_stock or getProducto has run.
        getcod_agrupamiento_stock = v_cod_agrupamiento_stock.Trim
    End Function

    Function getfk_id_tributo() As String
        getfk_id_tributo = v_fk_id_tributo
    End Function

    Function getimp_tributo() As String
        getimp_tributo = v_imp_tributo
    End Function

    Function getpeso_producto() As String
        getpeso_producto = v_peso_producto
    End Function

    Function getlongitud_producto() As String
        getlongitud_producto = v_longitud_producto
    End Function

    Function getorden_lista_precio() As String
        getorden_lista_precio = v_orden_lista_precio
    End Function

    Function getfk_id_alicuota_iva() As String
        getfk_id_alicuota_iva = v_fk_id_alicuota_iva
    End Function

    ''' <summary>
    ''' Apostrophes are removed completely here, a third treatment beside the space and the doubling
    ''' used elsewhere.
    ''' </summary>
    Function actualizarDescripcionProducto(IDProducto As Long, strDescripcion As String) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE productos "
        ' The description is not trimmed here, unlike in setdes_producto, so leading and trailing
        ' blanks are stored as given. An input such as it's is stored as its.
        query = query & "Set des_producto = '" & strDescripcion.Replace("'", "") & "' "
        query = query & "WHERE (id_producto = " & IDProducto & ") "

        actualizarDescripcionProducto = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Loads one product together with its rubro, marca, tipo, unidad and moneda. These tables are
    ''' inner-joined, so a product whose foreign key matches no row in any one of them returns
    ''' nothing. The fields are read after the connection is closed.
    ''' </summary>
    Sub getProducto(idProducto As Long)

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT p.id_producto, "
        query = query & "p.des_producto, "
        query = query & "p.costo_producto, "
        query = query & "p.fec_ult_producto_costo, "
        query = query & "p.fec_ult_producto_costo_comparativa, "
        query = query & "p.incluir_en_listas_precios, "
        query = query & "p.cant_unidades_x_envase, "
        query = query & "p.porc_gan_producto, "
        query = query & "p.porc_iva_producto, "
        query = query & "p.cod_producto, "
        query = query & "p.obs_producto, "
        query = query & "p.ubi_producto, "
        query = query & "p.ean_producto, "
        query = query & "p.pre_producto, "
        query = query & "p.peso_producto, "
        query = query & "p.longitud_producto, "
        query = query & "p.orden_lista_precio, "
        query = query & "p.fk_id_plan_de_cuenta, "
        query = query & "p.fk_id_cuenta_imputacion_item_venta, "
        query = query & "p.fk_id_actividad_liquidacion_iva, "
        query = query & "p.fk_id_actividad_liquidacion_dgr, "
        query = query & "p.fk_id_alicuota_iva, "
        query = query & "p.fk_id_moneda, "
        query = query & "p.fk_id_producto_rubro, "
        query = query & "p.fk_id_producto_unidad_de_medida, "
        query = query & "pum.des_producto_unidad_de_medida, "
        query = query & "pum.cod_producto_unidad_de_medida, "
        query = query & "p.incluir_en_comparativa, "
        query = query & "p.incluir_en_carro_compras, "
        query = query & "p.cod_comparativa, "
        query = query & "p.costo_comparativa, "
        query = query & "p.fk_id_proveedor, "
        query = query & "p.nomenclatura_ncm, "
        query = query & "p.imagen_producto, "
        query = query & "p.fk_id_tributo, "
        query = query & "p.imp_tributo, "
        query = query & "p.agrupar_stock, "
        query = query & "p.cod_agrupamiento_stock, "
        query = query & "p.fk_id_producto_marca, "
        query = query & "p.fk_id_producto_tipo, "
        query = query & "p.discontinuado, "
        query = query & "p.visado, "
        query = query & "pr.des_producto_rubro, "
        query = query & "pm.des_producto_marca, "
        query = query & "pt.des_producto_tipo, "
        query = query & "m.imp_moneda_precio, "
        query = query & "m.des_moneda, "
        query = query & "pr.porc_precio_producto_rubro, "
        query = query & "pm.porc_precio_producto_marca "
        ' The tables are listed with commas and related in the WHERE clause, which behaves as
        ' inner joins. Five join conditions plus the id filter follow.
        query = query & "FROM Productos p, "
        query = query & "productos_marcas AS pm, "
        query = query & "productos_tipos AS pt, "
        query = query & "productos_unidades_de_medidas AS pum, "
        query = query & "Monedas AS m, "
        query = query & "productos_rubros AS pr "
        query = query & "WHERE p.fk_id_producto_rubro = pr.id_producto_rubro "
        query = query & "AND p.fk_id_producto_marca = pm.id_producto_marca "
        query = query & "AND p.fk_id_producto_tipo = pt.id_producto_tipo "
        query = query & "AND p.fk_id_producto_unidad_de_medida = pum.id_producto_unidad_de_medida "
        query = query & "AND p.fk_id_moneda = m.id_moneda "
        query = query & "AND p.id_producto = " & idProducto & " "

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        ' Each assignment reads its column by name, so the order of the select list does not
        ' matter, but every name read here must appear in that list.
        v_id_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_producto"))
        v_des_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto"))
        v_costo_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("costo_producto"))
        v_porc_gan_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("porc_gan_producto"))
        v_cod_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cod_producto"))
        v_obs_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("obs_producto"))
        v_pre_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("pre_producto"))
        v_fk_id_producto_rubro = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto_rubro"))
        v_des_producto_rubro = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto_rubro"))
        v_fk_id_moneda = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_moneda"))
        v_porc_iva_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("porc_iva_producto"))
        v_porc_precio_producto_rubro = util.obtenerValorNoNulo(conPostgreSQL.getCampo("porc_precio_producto_rubro"))
        v_porc_precio_producto_marca = util.obtenerValorNoNulo(conPostgreSQL.getCampo("porc_precio_producto_marca"))
        ' Units per package, currency price, comparative cost, supplier, account, alicuota, tax
        ' and dimensions use obtenerNumeroNoNulo, while cost, margin and most ids use
        ' obtenerValorNoNulo. Changing a column's helper changes what its getter returns.
        v_cant_unidades_x_envase = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("cant_unidades_x_envase"))
        v_discontinuado = util.obtenerValorNoNulo(conPostgreSQL.getCampo("discontinuado"))
        v_visado = util.obtenerValorNoNulo(conPostgreSQL.getCampo("visado"))
        v_fk_id_producto_marca = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto_marca"))
        v_fk_id_actividad_liquidacion_iva = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_actividad_liquidacion_iva"))
        v_fk_id_actividad_liquidacion_dgr = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_actividad_liquidacion_dgr"))
        v_fk_id_plan_de_cuenta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_plan_de_cuenta"))
        v_des_producto_marca = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto_marca"))
        v_imp_moneda_precio = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_moneda_precio"))
        v_des_moneda = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_moneda"))
        v_fk_id_producto_unidad_de_medida = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto_unidad_de_medida"))
        v_des_producto_unidad_de_medida = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto_unidad_de_medida"))
        v_cod_producto_unidad_de_medida = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cod_producto_unidad_de_medida"))
        v_incluir_en_listas_precios = util.obtenerValorNoNulo(conPostgreSQL.getCampo("incluir_en_listas_precios"))
        v_ubi_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("ubi_producto"))
        v_ean_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("ean_producto"))
        v_incluir_en_comparativa = util.obtenerValorNoNulo(conPostgreSQL.getCampo("incluir_en_comparativa"))
        v_incluir_en_carro_compras = util.obtenerValorNoNulo(conPostgreSQL.getCampo("incluir_en_carro_compras"))
        v_cod_comparativa = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cod_comparativa"))
        v_costo_comparativa = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("costo_comparativa"))
        v_fk_id_proveedor = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_proveedor"))
        v_fk_id_cuenta_imputacion_item_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_cuenta_imputacion_item_venta"))
        v_fk_id_alicuota_iva = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_alicuota_iva"))
        v_nomenclatura_ncm = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nomenclatura_ncm"))
        ' Trimmed here as well, so a padded stored value reads the same as its trimmed form.
        v_cod_agrupamiento_stock = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cod_agrupamiento_stock")).ToString.Trim
        v_agrupar_stock = util.obtenerValorNoNulo(conPostgreSQL.getCampo("agrupar_stock"))
        v_imagen_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("imagen_producto"))
        v_fk_id_producto_tipo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto_tipo"))
        v_des_producto_tipo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto_tipo"))
        v_fk_id_tributo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_tributo"))
        v_imp_tributo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_tributo"))
        v_peso_producto = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("peso_producto"))
        v_longitud_producto = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("longitud_producto"))
        v_orden_lista_precio = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("orden_lista_precio"))

    End Sub

    ''' <summary>
    ''' Matches the description exactly as given, case included; the text is not trimmed here. Sets
    ''' MensajedeError only when a duplicate is found.
    ''' </summary>
    Function esDetalleProductoRepetido(des_producto As String) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM productos "
        query = query & "WHERE (des_producto = '" & Replace(des_producto, "'", "''") & "')"

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            esDetalleProductoRepetido = False
        Else
            MensajedeError = "Ya existe un producto cargado con este detalle!!"
            esDetalleProductoRepetido = True
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Excludes the product itself, so saving it unchanged is not reported as a duplicate of
    ''' itself.
    ''' </summary>
    Function esDetalleProductoRepetidoActualizar(des_producto As String, idProducto As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM Productos "
        query = query & "WHERE (des_producto = '" & Replace(des_producto, "'", "''") & "') "
        query = query & "AND (id_producto <> " & idProducto & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            esDetalleProductoRepetidoActualizar = False
        Else
            MensajedeError = "Ya existe un producto cargado con este detalle!!"
            esDetalleProductoRepetidoActualizar = True
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' When the product is discontinued, also loads its description and code so the caller can name
    ''' it. Otherwise those fields keep their previous values.
    ''' </summary>
    Function esProductoDiscontinuado(IDProducto As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM productos "
        query = query & "WHERE (id_producto = " & IDProducto & ") "
        query = query & "AND discontinuado = True "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            esProductoDiscontinuado = False
        Else
            esProductoDiscontinuado = True
            v_des_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto"))
            v_cod_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cod_producto"))
        End If

        conPostgreSQL.closeConection()

    End Function

    Function esProductoVisado(IDProducto As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM productos "
        query = query & "WHERE (id_producto = " & IDProducto & ") "
        query = query & "AND visado = True "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            esProductoVisado = False
        Else
            esProductoVisado = True
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' A comparative code is unique per supplier; the same code under a different supplier is
    ''' allowed.
    ''' </summary>
    Function esCodigoComparativaRepetido(strCodigoComparativa As String, IDProveedor As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM productos "
        query = query & "WHERE (cod_comparativa = '" & Replace(strCodigoComparativa, "'", "''") & "') "
        ' The supplier id is concatenated as a number. A code stored with a null supplier never
        ' matches, because null = n is not true in SQL.
        query = query & "AND (fk_id_proveedor = " & IDProveedor & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            esCodigoComparativaRepetido = False
        Else
            MensajedeError = "Ya existe un producto cargado con este código de comparativa y Proveedor!!"
            esCodigoComparativaRepetido = True
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Matches the code exactly as given, with no trimming, and sets MensajedeError only on a
    ''' match.
    ''' </summary>
    Function esCodigoProductoRepetido(cod_producto As String) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM productos "
        ' The code is compared exactly. setcod_producto trims its input, but a stored code that
        ' still carries trailing blanks will not match here, whereas existeProducto_x_Codigo
        ' strips those from stored codes.
        query = query & "WHERE (cod_producto = '" & Replace(cod_producto, "'", "''") & "') "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            esCodigoProductoRepetido = False
        Else
            MensajedeError = "Ya existe un producto cargado con este código!!"
            esCodigoProductoRepetido = True
        End If

        conPostgreSQL.closeConection()

    End Function

    Function esCodigoProductoRepetidoActualizar(cod_producto As String, idProducto As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM Productos "
        query = query & "WHERE (cod_producto = '" & Replace(cod_producto, "'", "''") & "') "
        query = query & "AND (id_producto <> " & idProducto & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            esCodigoProductoRepetidoActualizar = False
        Else
            MensajedeError = "Ya existe un producto cargado con este código!!"
            esCodigoProductoRepetidoActualizar = True
        End If

        conPostgreSQL.closeConection()

    End Function

    Function esCodigoComparativaRepetidoActualizar(strCodigoComparativa As String, IDProveedor As Long, idProducto As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM productos "
        query = query & "WHERE (cod_comparativa = '" & Replace(strCodigoComparativa, "'", "''") & "') "
        query = query & "AND (fk_id_proveedor = " & IDProveedor & ") "
        ' Excludes the product being edited, so keeping its own code and supplier is not a
        ' duplicate. The same null rule on the supplier applies.
        query = query & "AND (id_producto <> " & idProducto & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            esCodigoComparativaRepetidoActualizar = False
        Else
            MensajedeError = "Ya existe un producto cargado con este código de comparativa y Proveedor!!"
            esCodigoComparativaRepetidoActualizar = True
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Besides the yes/no answer, loads stock_temporal into the instance. No other field is
    ''' touched.
    ''' </summary>
    Function existeProducto(idProducto As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM Productos "
        query = query & "WHERE (id_producto = " & idProducto & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existeProducto = False
            ' The message is set when the product is missing, the opposite of the duplicate
            ' checks, which set it when a row is found.
            MensajedeError = "El producto no está cargado !!"
        Else
            ' Only stock_temporal is copied, through obtenerNumeroNoNulo; getstock_temporal then
            ' returns this value.
            v_stock_temporal = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("stock_temporal"))
            existeProducto = True
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Exactly one of esCodigo and esEAN is expected to be True, since each one adds its own WHERE.
    ''' Only id, cost and comparative cost are loaded on a match.
    ''' </summary>
    Function existeProducto_x_Codigo(codProducto As String, esCodigo As Boolean, esEAN As Boolean) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM Productos "
        ' With both flags False no WHERE is added, so the query reads every product and any
        ' product at all makes the result True.
        If esCodigo Then
            ' Trailing whitespace is removed from the stored code only, so a stored "AB12  "
            ' matches "AB12", but blanks in codProducto still count.
            query = query & "WHERE (regexp_replace(cod_producto, '\s+$', '') = '" & Replace(codProducto, "'", "''") & "') "
        End If
        If esEAN Then
            ' The EAN is matched exactly, with no trimming on either side, unlike the code branch.
            query = query & "WHERE ean_producto = '" & Replace(codProducto, "'", "''") & "' "
        End If

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existeProducto_x_Codigo = False
            MensajedeError = "El producto no está cargado !!"
        Else
            existeProducto_x_Codigo = True
            ' Only the id and the two costs are copied. Description, code and the rest keep
            ' earlier values, so getdes_producto does not describe the found product after this
            ' call.
            v_id_producto = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_producto"))
            v_costo_producto = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("costo_producto"))
            v_costo_comparativa = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("costo_comparativa"))
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Compares with a 0.01 tolerance so floating-point noise does not matter: a stored 10.004
    ''' matches 10, but 10.02 does not.
    ''' </summary>
    Function existeProducto_x_Costo_x_IDProducto(idProducto As Long, dblCosto As Double) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM Productos "
        query = query & "WHERE (id_producto = " & idProducto & ") "
        query = query & "AND (abs(costo_producto - " & dblCosto & ") < 0.01) "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existeProducto_x_Costo_x_IDProducto = False
        Else
            existeProducto_x_Costo_x_IDProducto = True
        End If

        conPostgreSQL.closeConection()

    End Function

    Function existeProducto_x_CostoComparativa_x_IDProducto(idProducto As Long, dblCosto As Double) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM Productos "
        query = query & "WHERE (id_producto = " & idProducto & ") "
        ' The same tolerance applies to the comparative cost: with dblCosto 25, stored values from
        ' just above 24.99 to just below 25.01 match.
        query = query & "AND (abs(costo_comparativa - " & dblCosto & ") < 0.01) "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existeProducto_x_CostoComparativa_x_IDProducto = False
        Else
            existeProducto_x_CostoComparativa_x_IDProducto = True
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' True while any product still uses the rubro. The other existe…_en_Producto checks do the
    ''' same for their own reference.
    ''' </summary>
    Function existeRubro_en_Producto(idRubro As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM Productos "
        ' This is a search for any reference, not a count; a single matching product is enough for
        ' True.
        query = query & "WHERE (fk_id_producto_rubro = " & idRubro & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existeRubro_en_Producto = False
        Else
            existeRubro_en_Producto = True
        End If

        conPostgreSQL.closeConection()

    End Function

    Function existeTipo_en_Producto(idTipo As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM Productos "
        ' Same rule for the tipo: one product using it is enough for True.
        query = query & "WHERE (fk_id_producto_tipo = " & idTipo & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existeTipo_en_Producto = False
        Else
            existeTipo_en_Producto = True
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Uses the same 0.01 tolerance for the margin.
    ''' </summary>
    Function existePorcentaje_en_Producto(idProducto As Long, dblPorc As Double) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM Productos "
        query = query & "WHERE (id_producto = " & idProducto & ") "
        ' With dblPorc 30, a stored margin of 29.995 matches and 29.98 does not.
        query = query & "AND (abs(porc_gan_producto - " & dblPorc & ") < 0.01) "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existePorcentaje_en_Producto = False
        Else
            existePorcentaje_en_Producto = True
        End If

        conPostgreSQL.closeConection()

    End Function

    Function existeActividadLiquidacionIVA_en_Producto(idActividadLiquidacionIVA As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM Productos "
        ' A True result means at least one product row still points at this IVA activity.
        query = query & "WHERE (fk_id_actividad_liquidacion_iva = " & idActividadLiquidacionIVA & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existeActividadLiquidacionIVA_en_Producto = False
        Else
            existeActividadLiquidacionIVA_en_Producto = True
        End If

        conPostgreSQL.closeConection()

    End Function

    Function existeActividadLiquidacionDGR_en_Producto(idActividadLiquidacionDGR As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM Productos "
        ' Same rule for the DGR activity column.
        query = query & "WHERE (fk_id_actividad_liquidacion_dgr = " & idActividadLiquidacionDGR & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existeActividadLiquidacionDGR_en_Producto = False
        Else
            existeActividadLiquidacionDGR_en_Producto = True
        End If

        conPostgreSQL.closeConection()

    End Function

    Function existePlanDeCuenta_en_Producto(idPC As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM Productos "
        ' Same rule for fk_id_plan_de_cuenta.
        query = query & "WHERE (fk_id_plan_de_cuenta = " & idPC & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existePlanDeCuenta_en_Producto = False
        Else
            existePlanDeCuenta_en_Producto = True
        End If

        conPostgreSQL.closeConection()

    End Function

    Function existeMarca_en_Producto(idMarca As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM Productos "
        ' Same rule for the marca.
        query = query & "WHERE (fk_id_producto_marca = " & idMarca & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existeMarca_en_Producto = False
        Else
            existeMarca_en_Producto = True
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Deletes the row outright and returns the result of eliminacion.
    ''' </summary>
    Function eliminarProducto(idProducto As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM Productos "
        ' Rows in other tables that reference this product are not touched by this statement.
        ' Whether the delete succeeds while such references exist is up to the database.
        query = query & "WHERE (id_producto = " & idProducto & ") "

        eliminarProducto = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()


    End Function

    ''' <summary>
    ''' Returns one product's stock as a single signed sum of its movements. Adjustments and
    ''' purchases add to it and sales and deliveries subtract from it. Transfers move units between
    ''' warehouses. Production orders consume components and add finished output. esCtaCte "" means
    ''' no filter on that flag; any other value goes through CBool, so it must read as a boolean.
    ''' idDeposito 0 means all warehouses, and strHastaFecha "" means no date limit.
    ''' </summary>
    Function getStock(esCtaCte As String, idProducto As Long, idDeposito As Long, Optional strHastaFecha As String = "") As Double

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' A date-only cutoff is widened to the last second of that day, so documents stamped at
        ' any time on the cutoff day still count. CDate parses with the current culture and throws
        ' on text it cannot read.
        If strHastaFecha <> "" Then
            ' Formatting with yyyy-MM-dd drops any time part the caller passed, so a cutoff given
            ' with a time still covers its whole day up to 23:59:59.
            strHastaFecha = Format(CDate(strHastaFecha), "yyyy-MM-dd") & " 23:59:59"
        End If

        ' The value is one expression: adjustments − sales + purchases, then, unless esCtaCte is
        ' "False", − outgoing notes + incoming notes − transit notes, then − transfers out +
        ' transfers in − consumed components + finished output. For example, 100 − 30 + 20 − 5 + 0
        ' − 2 − 0 + 0 − 10 + 0 = 73.
        query = "SELECT "

        query = query & "("

        ' Each term is wrapped in Coalesce because SUM over no rows yields NULL, and one NULL term
        ' would make the whole stock NULL. An empty source counts as 0 instead.
        query = query & "Coalesce( "
        query = query & "(SELECT SUM(pas.can_producto_ajuste_stock) "
        query = query & "FROM productos_ajustes_stock pas "
        query = query & "WHERE pas.fk_id_producto = p.id_producto "
        ' The guard is needed because CBool("") throws. The es_ctacte flag is only tested when the
        ' caller passes a value.
        If esCtaCte <> "" Then
            ' Adjustments are filtered on their own es_ctacte column, while sales and purchases
            ' are filtered through the es_ctacte of their document type.
            query = query & "AND pas.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        If idDeposito <> 0 Then
            query = query & "AND pas.fk_id_producto_deposito = " & idDeposito & " "
        End If
        If strHastaFecha <> "" Then
            query = query & "AND pas.fec_producto_ajuste_stock <= '" & strHastaFecha & "' "
        End If

        query = query & ") "
        query = query & ",0) "

        query = query & " - "

        ' Sales invoices subtract only when the invoice and its document type both have stock =
        ' True and the invoice is 'activo'.
        query = query & "Coalesce( "
        query = query & "(SELECT SUM(icv.can_item_comprobante_venta) "
        query = query & "FROM Items_Comprobantes_Ventas AS icv, "
        query = query & "productos_x_items_comprobantes_ventas AS picv, "
        query = query & "comprobantes_ventas AS cv, "
        query = query & "tipos_comprobantes_ventas AS tcv "
        query = query & "WHERE icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query = query & "AND cv.stock = True "
        query = query & "AND icv.id_item_comprobante_venta = picv.fk_id_item_comprobante_venta "
        query = query & "AND cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query = query & "AND picv.fk_id_producto = p.id_producto "
        If esCtaCte <> "" Then
            query = query & "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        query = query & "AND tcv.stock = True "
        If idDeposito <> 0 Then
            query = query & "AND cv.fk_id_producto_deposito = " & idDeposito & " "
        End If
        If strHastaFecha <> "" Then
            query = query & "AND cv.fec_comprobante_venta <= '" & strHastaFecha & "' "
        End If
        query = query & "AND cv.estado_comprobante_venta = 'activo') "
        query = query & ",0) "

        query = query & " + "

        ' Purchase invoices add under the same three conditions as sales, applied to the purchase
        ' tables.
        query = query & "Coalesce( "
        query = query & "(SELECT SUM(icc.can_item_comprobante_compra)  "
        query = query & "FROM Items_Comprobantes_Compras AS icc, "
        query = query & "productos_x_items_comprobantes_compras AS picc, "
        query = query & "comprobantes_compras AS cc, "
        query = query & "tipos_comprobantes_compras AS tcc "
        query = query & "WHERE icc.fk_id_comprobante_compra = cc.id_comprobante_compra  "
        query = query & "AND icc.id_item_comprobante_compra = picc.fk_id_item_comprobante_compra "
        query = query & "AND cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
        query = query & "AND picc.fk_id_producto = p.id_producto "
        ' Purchases apply the warehouse, date and es_ctacte filters in a different order from
        ' sales. Because all are joined with AND, the order does not change the result.
        If idDeposito <> 0 Then
            query = query & "AND cc.fk_id_producto_deposito = " & idDeposito & " "
        End If
        If strHastaFecha <> "" Then
            query = query & "AND cc.fec_comprobante_compra <= '" & strHastaFecha & "' "
        End If
        If esCtaCte <> "" Then
            query = query & "AND tcc.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        query = query & "AND cc.estado_comprobante_compra = 'activo'  "
        query = query & "AND cc.stock = True "
        query = query & "AND tcc.stock = True) "
        query = query & ",0) "

        ' Delivery notes and transit notes are counted unless esCtaCte is exactly "False", so both
        ' "" and "True" include them. These three sources are never filtered by es_ctacte.
        If esCtaCte <> "False" Then

            query = query & " - "

            query = query & "Coalesce( "
            query = query & "(SELECT SUM(icv.can_item_remito_venta) "
            query = query & "FROM Items_remitos_Ventas AS icv, "
            query = query & "productos_x_items_remitos_ventas AS picv, "
            query = query & "remitos_ventas AS cv "
            query = query & "WHERE icv.fk_id_remito_venta = cv.id_remito_venta "
            query = query & "AND icv.id_item_remito_venta = picv.fk_id_item_remito_venta "
            query = query & "AND picv.fk_id_producto = p.id_producto "
            ' Outgoing delivery notes subtract only when descuenta_stock is True, while incoming
            ' ones below need suma_stock to be True.
            query = query & "AND cv.descuenta_stock = True "
            If idDeposito <> 0 Then
                query = query & "AND cv.fk_id_producto_deposito = " & idDeposito & " "
            End If
            If strHastaFecha <> "" Then
                query = query & "AND cv.fec_remito_venta <= '" & strHastaFecha & "' "
            End If
            ' Outgoing delivery notes are left out only when marked 'ANULADO', while incoming ones
            ' below must be 'activo'. A note in any other state is therefore counted on the
            ' outgoing side but not on the incoming side.
            query = query & "AND cv.estado_remito_venta <> 'ANULADO') "
            query = query & ",0) "

            query = query & " + "
            query = query & "Coalesce( "
            query = query & "(SELECT SUM(icc.can_item_remito_compra)  "
            query = query & "FROM Items_remitos_Compras AS icc, "
            query = query & "productos_x_items_remitos_compras AS picc, "
            query = query & "remitos_compras AS cc "
            query = query & "WHERE icc.fk_id_remito_compra = cc.id_remito_compra  "
            query = query & "AND icc.id_item_remito_compra = picc.fk_id_item_remito_compra "
            query = query & "AND picc.fk_id_producto = p.id_producto "
            If idDeposito <> 0 Then
                query = query & "AND cc.fk_id_producto_deposito = " & idDeposito & " "
            End If
            If strHastaFecha <> "" Then
                query = query & "AND cc.fec_remito_compra <= '" & strHastaFecha & "' "
            End If
            query = query & "AND cc.estado_remito_compra = 'activo'  "
            query = query & "AND cc.suma_stock = True) "
            query = query & ",0) "

            ' Transit notes subtract whenever rt.stock is True, with no condition on their state.
            query = query & " - "
            query = query & "Coalesce( "
            query = query & "(SELECT SUM(irt.can_item_remito_transito) "
            query = query & "FROM Items_Remitos_Transito AS irt, "
            query = query & "productos_x_items_remitos_transito AS pirt, "
            query = query & "remitos_transito AS rt "
            query = query & "WHERE irt.fk_id_remito_transito = rt.id_remito_transito "
            query = query & "AND irt.id_item_remito_transito = pirt.fk_id_item_remito_transito "
            query = query & "AND pirt.fk_id_producto =  p.id_producto "
            query = query & "And rt.stock = True "
            If idDeposito <> 0 Then
                query = query & "And rt.fk_id_producto_deposito = " & idDeposito & " "
            End If
            If strHastaFecha <> "" Then
                query = query & "And rt.fec_remito_transito <= '" & strHastaFecha & "' "
            End If
            query = query & ") "
            query = query & ",0) "

        End If

        ' Transfers appear twice, once out of the origin warehouse and once into the destination.
        ' With idDeposito 0 both sums cover every transfer and cancel out. For example, moving 5
        ' units subtracts 5 and adds 5, so the all-warehouse total is unchanged.
        query = query & " - "

        query = query & "Coalesce( "
        query = query & "(SELECT SUM(pts.can_producto_transferencia_stock)  "
        query = query & "FROM productos_transferencias_stock AS pts "
        query = query & "WHERE pts.fk_id_producto = p.id_producto "
        If esCtaCte <> "" Then
            query = query & "AND pts.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        If idDeposito <> 0 Then
            ' With a warehouse selected only one side of a transfer applies. Moving 5 units from
            ' warehouse 1 to warehouse 2 gives −5 when idDeposito is 1 and +5 when it is 2.
            query = query & "AND pts.fk_id_producto_deposito_origen = " & idDeposito & " "
        End If
        If strHastaFecha <> "" Then
            query = query & "AND pts.fec_producto_transferencia_stock <= '" & strHastaFecha & "' "
        End If
        query = query & ") "
        query = query & ",0) "


        query = query & " + "

        query = query & "Coalesce( "
        query = query & "(SELECT SUM(pts.can_producto_transferencia_stock)  "
        query = query & "FROM productos_transferencias_stock AS pts "
        query = query & "WHERE pts.fk_id_producto = p.id_producto "
        If esCtaCte <> "" Then
            query = query & "AND pts.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        If idDeposito <> 0 Then
            query = query & "AND pts.fk_id_producto_deposito_destino = " & idDeposito & " "
        End If
        If strHastaFecha <> "" Then
            query = query & "AND pts.fec_producto_transferencia_stock <= '" & strHastaFecha & "' "
        End If
        query = query & ") "
        query = query & ",0) "

        query = query & " - "

        ' Components are consumed as item quantity times order quantity as soon as an order is 'EN
        ' PROCESO' or 'TERMINADA'. An order of 10 whose item quantity is 2 removes 20 units of
        ' that component. The warehouse filter here is the item's warehouse, not the order's.
        query = query & "Coalesce( "
        query = query & "(SELECT SUM(opi.can_orden_produccion_item * op.can_orden_produccion) "
        query = query & "FROM Ordenes_Produccion_Items AS opi, "
        query = query & "Ordenes_Produccion AS op "
        query = query & "WHERE opi.fk_id_orden_produccion = op.id_orden_produccion "
        query = query & "AND opi.fk_id_producto = p.id_producto "
        query = query & "AND (op.estado_orden_produccion = 'TERMINADA' OR op.estado_orden_produccion = 'EN PROCESO')   "
        If esCtaCte <> "" Then
            query = query & "AND op.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        If idDeposito <> 0 Then
            query = query & "AND opi.fk_id_producto_deposito = " & idDeposito & " "
        End If
        If strHastaFecha <> "" Then
            query = query & "AND op.fec_orden_produccion <= '" & strHastaFecha & "' "
        End If
        query = query & ") "
        query = query & ",0) "

        query = query & " + "

        ' Output is added only for 'TERMINADA' orders, as order quantity times
        ' can_producto_formula; with 10 and 3 the finished product gains 30. An order still 'EN
        ' PROCESO' has already consumed its components but has added nothing yet.
        query = query & "Coalesce( "
        query = query & "(SELECT SUM(op.can_orden_produccion * op.can_producto_formula) "
        query = query & "FROM Ordenes_Produccion AS op "
        query = query & "WHERE op.fk_id_producto = p.id_producto "
        query = query & "AND (op.estado_orden_produccion = 'TERMINADA')   "
        If esCtaCte <> "" Then
            query = query & "AND op.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        If idDeposito <> 0 Then
            query = query & "AND op.fk_id_producto_deposito = " & idDeposito & " "
        End If
        If strHastaFecha <> "" Then
            query = query & "AND op.fec_orden_produccion <= '" & strHastaFecha & "' "
        End If
        query = query & ") "
        query = query & ",0) "

        ' The alias is quoted so PostgreSQL keeps the capital S instead of folding it to lower
        ' case; getCampo reads it back as "Stock".
        query = query & ") as ""Stock"" "

        ' Selecting from Productos by id lets every subquery correlate on p.id_producto. An id
        ' with no product row yields no row at all, not a sum of 0.
        query = query & "FROM Productos p "
        query = query & "WHERE p.id_producto = " & idProducto & " "

        conPostgreSQL.consultas(query)

        ' The single column is read through its quoted alias and converted with
        ' obtenerNumeroNoNulo before being returned as a Double.
        getStock = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Stock"))

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Sets the margin outright; no date is stamped.
    ''' </summary>
    Function actualizarPorcentajeGananciaProducto(IDProducto As Long, porc As Double) As Boolean

        ' Same effect as actualizarPorcentajeGananciaFijoProducto, which takes the same argument
        ' types in the same order.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE productos "
        query = query & "SET porc_gan_producto = " & porc & " "
        query = query & "WHERE (id_producto = " & IDProducto & ") "

        actualizarPorcentajeGananciaProducto = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Sets an absolute cost and stamps the date, with the same effect as
    ''' actualizarCostoProducto_x_ID.
    ''' </summary>
    Function actualizarCostoProducto(IDProducto As Long, costo As Double) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Dim fechaActual As String = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")

        query = "UPDATE productos "
        query = query & "SET costo_producto = " & costo.ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & "fec_ult_producto_costo = '" & fechaActual & "' "
        query = query & "WHERE (id_producto = " & IDProducto & ") "

        actualizarCostoProducto = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Apostrophes are doubled, so the observation is stored exactly as given.
    ''' </summary>
    Function actualizarObservacion(idProducto As Long, strDato As String) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE productos "
        ' Doubling keeps apostrophes here, while actualizarProducto and guardarProducto turn them
        ' into spaces. The same observation can therefore be stored differently depending on which
        ' method writes it.
        query = query & "Set obs_producto = '" & Replace(strDato, "'", "''") & "' "
        query = query & "WHERE id_producto = " & idProducto & ""

        actualizarObservacion = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Function

    Function actualizarUbicacion(idProducto As Long, strDato As String) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE productos "
        ' The location is doubled here too. A later save through actualizarProducto turns its
        ' apostrophes into spaces.
        query = query & "Set ubi_producto = '" & Replace(strDato, "'", "''") & "' "
        query = query & "WHERE id_producto = " & idProducto & ""

        actualizarUbicacion = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Function

    Function actualizarImagen(idProducto As Long, strDato As String) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE productos "
        ' Doubled like every other write of imagen_producto, so the stored path keeps its
        ' apostrophes in every write path.
        query = query & "Set imagen_producto = '" & Replace(strDato, "'", "''") & "' "
        query = query & "WHERE id_producto = " & idProducto & ""

        actualizarImagen = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Function

    Function actualizarPresentacion(idProducto As Long, strDato As String) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE productos "
        ' The presentation is doubled here but turned into spaces by the insert and the full
        ' update; actualizarProductoImportar does not touch pre_producto.
        query = query & "Set pre_producto = '" & Replace(strDato, "'", "''") & "' "
        query = query & "WHERE id_producto = " & idProducto & ""

        actualizarPresentacion = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Sets the comparative cost without touching fec_ult_producto_costo_comparativa, unlike
    ''' actualizarCostoComparativaFijoProducto.
    ''' </summary>
    Function actualizarCostoComparativaProducto(IDProducto As Long, costo As Double) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE productos "
        ' With no date stamp, existeProducto_x_CostoComparativa_x_IDProducto can confirm the new
        ' value, but fec_ult_producto_costo_comparativa does not show when it changed.
        query = query & "SET costo_comparativa = " & costo.ToString(System.Globalization.CultureInfo.InvariantCulture) & " "
        query = query & "WHERE (id_producto = " & IDProducto & ") "

        actualizarCostoComparativaProducto = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Copies the comparative cost into the standard cost and stamps only the standard cost date. A
    ''' product saved outside the comparison has a comparative cost of 0, so its cost becomes 0.
    ''' </summary>
    Function reemplazarCostoEstandarPorCostoComparativa(IDProducto As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Dim fechaActual As String = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")

        query = "UPDATE productos "
        ' The copy happens inside the database in one statement, so no client-side Double
        ' conversion is involved and both costs are equal afterwards.
        query = query & "SET costo_producto = costo_comparativa, "
        query = query & "fec_ult_producto_costo = '" & fechaActual & "' "
        query = query & "WHERE (id_producto = " & IDProducto & ") "

        reemplazarCostoEstandarPorCostoComparativa = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Copies the standard cost into the comparative cost and stamps only the comparative date.
    ''' </summary>
    Function reemplazarCostoComparativaPorCostoEstandar(IDProducto As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Dim fechaActual As String = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")

        query = "UPDATE productos "
        ' A product outside the comparison receives its standard cost as comparative cost here.
        ' The next actualizarProducto with the flag off resets it to 0.
        query = query & "SET costo_comparativa = costo_producto, "
        query = query & "fec_ult_producto_costo_comparativa = '" & fechaActual & "' "
        query = query & "WHERE (id_producto = " & IDProducto & ") "

        reemplazarCostoComparativaPorCostoEstandar = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Function


End Class
