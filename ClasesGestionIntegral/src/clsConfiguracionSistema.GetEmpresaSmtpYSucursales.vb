' Reads single settings from the configuracion_sistema table, with one PostgreSQL round trip per
' getter. Every function runs the same steps in the same order. It creates a new
' clsConectarPostgreSQL in the shared conPostgreSQL variable, opens it, builds the SELECT in the
' shared query variable, runs it and tests estaVacio. It then reads the one selected column
' through getCampo and closes the connection. When no row comes back, each getter returns a fixed
' default for its kind: "False" for switches, "" for text and most numbers, and "0" for the
' maximum amount without a document. All results are returned as String for callers to convert.
Imports ClasesConexionGestionIntegral
Partial Public Class clsConfiguracionSistema

    ''' <summary>
    ''' The selected column name is shorter than the function name (desc_pago_termino). The column
    ''' in the SELECT list and the key passed to getCampo must stay identical, or getCampo looks up
    ''' a field the query never returned.
    ''' </summary>
    Public Function getactualiza_costo_producto_en_compras_aplicando_descuento_pago_termino() As String
        ' Each call assigns a new connection object to conPostgreSQL, replacing whatever an
        ' earlier getter left there. Because conPostgreSQL and query are not local, one getter
        ' must finish before another starts on the same instance.
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' The query has no WHERE or ORDER BY. If configuracion_sistema held several rows, the row
        ' that supplies the value would depend on the order the database returns them.
        query = "SELECT actualiza_costo_producto_compras_aplicando_desc_pago_termino "
        query = query + "FROM configuracion_sistema "
        conPostgreSQL.consultas(query)
        ' An empty result means no settings row exists, so the switch falls back to the text
        ' "False". A caller parsing it with CBool then gets False; CBool("") would throw an
        ' InvalidCastException instead.
        If conPostgreSQL.estaVacio() Then
            getactualiza_costo_producto_en_compras_aplicando_descuento_pago_termino = "False"
        Else
            ' A row was found, so the field goes through util.obtenerValorNoNulo instead of the
            ' default. A NULL in the column is therefore handled by that helper, not by the empty
            ' check above.
            getactualiza_costo_producto_en_compras_aplicando_descuento_pago_termino = util.obtenerValorNoNulo(conPostgreSQL.getCampo("actualiza_costo_producto_compras_aplicando_desc_pago_termino"))
        End If
        ' The connection closes only after both branches have assigned the return value, so the
        ' result no longer depends on the open connection.
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Uses the same sequence as the getter above, for the
    ''' preguntar_si_actualiza_costo_producto_en_compras column, with "False" when the table is
    ''' empty.
    ''' </summary>
    Public Function getpreguntar_si_actualiza_costo_producto_en_compras() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT preguntar_si_actualiza_costo_producto_en_compras "
        query = query + "FROM configuracion_sistema "
        conPostgreSQL.consultas(query)
        ' Here estaVacio is called without parentheses. In Visual Basic that is the same call as
        ' estaVacio() in the first getter.
        If conPostgreSQL.estaVacio Then
            getpreguntar_si_actualiza_costo_producto_en_compras = "False"
        Else
            getpreguntar_si_actualiza_costo_producto_en_compras = util.obtenerValorNoNulo(conPostgreSQL.getCampo("preguntar_si_actualiza_costo_producto_en_compras"))
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' The column is spelled inluir_presentacion_en_cv in both the SELECT and the getCampo key.
    ''' Renaming one side without the other breaks the lookup.
    ''' </summary>
    Public Function getinluir_presentacion_en_cv() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT inluir_presentacion_en_cv "
        query = query + "FROM configuracion_sistema "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getinluir_presentacion_en_cv = "False"
        Else
            getinluir_presentacion_en_cv = util.obtenerValorNoNulo(conPostgreSQL.getCampo("inluir_presentacion_en_cv"))
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' This switch getter, like every getter in the class, passes "" to openConection. None of them
    ''' chooses a different connection target.
    ''' </summary>
    Public Function getdiscriminar_notas_credito_en_total_recibo() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT discriminar_notas_credito_en_total_recibo "
        query = query + "FROM configuracion_sistema "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getdiscriminar_notas_credito_en_total_recibo = "False"
        Else
            getdiscriminar_notas_credito_en_total_recibo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("discriminar_notas_credito_en_total_recibo"))
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' This getter is paired with the ventas getter below. They share the same query shape but read
    ''' separate columns, so the compras and ventas switches are stored and returned independently.
    ''' </summary>
    Public Function getcomprobante_compras_nuevos_imputacion_automatica() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT comprobante_compras_nuevos_imputacion_automatica "
        query = query + "FROM configuracion_sistema "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getcomprobante_compras_nuevos_imputacion_automatica = "False"
        Else
            getcomprobante_compras_nuevos_imputacion_automatica = util.obtenerValorNoNulo(conPostgreSQL.getCampo("comprobante_compras_nuevos_imputacion_automatica"))
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' This is the ventas counterpart of the compras switch above, with the same "False" default
    ''' when there is no row.
    ''' </summary>
    Public Function getcomprobante_ventas_nuevos_imputacion_automatica() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT comprobante_ventas_nuevos_imputacion_automatica "
        query = query + "FROM configuracion_sistema "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getcomprobante_ventas_nuevos_imputacion_automatica = "False"
        Else
            getcomprobante_ventas_nuevos_imputacion_automatica = util.obtenerValorNoNulo(conPostgreSQL.getCampo("comprobante_ventas_nuevos_imputacion_automatica"))
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' This getter reads aplicar_cuentas_a_recibos. The matching switch for pagos is read by
    ''' getaplicar_cuentas_a_pagos further down, from its own column.
    ''' </summary>
    Public Function getaplicar_cuentas_a_recibos() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT aplicar_cuentas_a_recibos "
        query = query + "FROM configuracion_sistema "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getaplicar_cuentas_a_recibos = "False"
        Else
            getaplicar_cuentas_a_recibos = util.obtenerValorNoNulo(conPostgreSQL.getCampo("aplicar_cuentas_a_recibos"))
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' redondear_precios_productos is a switch getter with a "False" default. The stored value is
    ''' returned as text, not as a Boolean.
    ''' </summary>
    Public Function getredondear_precios_productos() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT redondear_precios_productos "
        query = query + "FROM configuracion_sistema "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getredondear_precios_productos = "False"
        Else
            getredondear_precios_productos = util.obtenerValorNoNulo(conPostgreSQL.getCampo("redondear_precios_productos"))
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' This switch getter reads abm_productos_col_proveedor_comparativa with the same "False"
    ''' default and null-handling helper as the other switches.
    ''' </summary>
    Public Function getabm_productos_col_proveedor_comparativa() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT abm_productos_col_proveedor_comparativa "
        query = query + "FROM configuracion_sistema "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getabm_productos_col_proveedor_comparativa = "False"
        Else
            getabm_productos_col_proveedor_comparativa = util.obtenerValorNoNulo(conPostgreSQL.getCampo("abm_productos_col_proveedor_comparativa"))
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' This is the pagos counterpart of getaplicar_cuentas_a_recibos, reading a separate column
    ''' with the same "False" default.
    ''' </summary>
    Public Function getaplicar_cuentas_a_pagos() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT aplicar_cuentas_a_pagos "
        query = query + "FROM configuracion_sistema "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getaplicar_cuentas_a_pagos = "False"
        Else
            getaplicar_cuentas_a_pagos = util.obtenerValorNoNulo(conPostgreSQL.getCampo("aplicar_cuentas_a_pagos"))
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' fecha_tope comes back as text from obtenerValorNoNulo, not as a Date. The empty-table
    ''' default is "", so a caller using CDate must check for "" first, because CDate("") throws.
    ''' </summary>
    Public Function getfecha_tope() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT fecha_tope "
        query = query + "FROM configuracion_sistema "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            ' The empty string here takes the place of a date. It is not a valid date value.
            getfecha_tope = ""
        Else
            getfecha_tope = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fecha_tope"))
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' This getter has a text default "", not "False". An empty table and a stored empty string
    ''' both return "", so callers cannot tell the two cases apart from the result.
    ''' </summary>
    Public Function getclave_segundo_control_dias_credito() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT clave_segundo_control_dias_credito "
        query = query + "FROM configuracion_sistema "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getclave_segundo_control_dias_credito = ""
        Else
            getclave_segundo_control_dias_credito = util.obtenerValorNoNulo(conPostgreSQL.getCampo("clave_segundo_control_dias_credito"))
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' This switch getter reads aplicar_pagos_a_comprobantes. getaplicar_recibos_a_comprobantes
    ''' reads the matching switch for recibos from its own column.
    ''' </summary>
    Public Function getaplicar_pagos_a_comprobantes() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT aplicar_pagos_a_comprobantes "
        query = query + "FROM configuracion_sistema "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getaplicar_pagos_a_comprobantes = "False"
        Else
            getaplicar_pagos_a_comprobantes = util.obtenerValorNoNulo(conPostgreSQL.getCampo("aplicar_pagos_a_comprobantes"))
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Despite its amount-like name, importe_unitario_neto is treated as a switch. It defaults to
    ''' "False" and goes through obtenerValorNoNulo, unlike the numeric getters lower down that use
    ''' obtenerNumeroNoNulo.
    ''' </summary>
    Public Function getimporte_unitario_neto() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT importe_unitario_neto "
        query = query + "FROM configuracion_sistema "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getimporte_unitario_neto = "False"
        Else
            getimporte_unitario_neto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("importe_unitario_neto"))
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' This text getter reads direccion_correo_contador. It returns "" both when the table is empty
    ''' and when the stored value is empty.
    ''' </summary>
    Public Function getdireccion_correo_contador() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT direccion_correo_contador "
        query = query + "FROM configuracion_sistema "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getdireccion_correo_contador = ""
        Else
            getdireccion_correo_contador = util.obtenerValorNoNulo(conPostgreSQL.getCampo("direccion_correo_contador"))
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' This is the recibos counterpart of getaplicar_pagos_a_comprobantes, with a "False" default
    ''' when there is no row.
    ''' </summary>
    Public Function getaplicar_recibos_a_comprobantes() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT aplicar_recibos_a_comprobantes "
        query = query + "FROM configuracion_sistema "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getaplicar_recibos_a_comprobantes = "False"
        Else
            getaplicar_recibos_a_comprobantes = util.obtenerValorNoNulo(conPostgreSQL.getCampo("aplicar_recibos_a_comprobantes"))
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' This switch getter reads aplica_porcentaje_descuento_clientes. It returns the stored text as
    ''' is, or "False" when there is no row.
    ''' </summary>
    Public Function getaplica_porcentaje_descuento_clientes() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT aplica_porcentaje_descuento_clientes "
        query = query + "FROM configuracion_sistema "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getaplica_porcentaje_descuento_clientes = "False"
        Else
            getaplica_porcentaje_descuento_clientes = util.obtenerValorNoNulo(conPostgreSQL.getCampo("aplica_porcentaje_descuento_clientes"))
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' This getter pairs with getclave_segundo_control_dias_credito. Both use the text default ""
    ''' and the obtenerValorNoNulo helper, each reading its own column.
    ''' </summary>
    Public Function getclave_primer_control_dias_credito() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT clave_primer_control_dias_credito "
        query = query + "FROM configuracion_sistema "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getclave_primer_control_dias_credito = ""
        Else
            getclave_primer_control_dias_credito = util.obtenerValorNoNulo(conPostgreSQL.getCampo("clave_primer_control_dias_credito"))
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' razon_social is read as text through obtenerValorNoNulo, with "" when the table has no row.
    ''' </summary>
    Public Function getrazon_social() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT razon_social "
        query = query + "FROM configuracion_sistema "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getrazon_social = ""
        Else
            getrazon_social = util.obtenerValorNoNulo(conPostgreSQL.getCampo("razon_social"))
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' This switch getter reads descontar_pendientes_automatico, with the "False" default for a
    ''' missing row.
    ''' </summary>
    Public Function getdescontar_pendientes_automatico() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT descontar_pendientes_automatico "
        query = query + "FROM configuracion_sistema "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getdescontar_pendientes_automatico = "False"
        Else
            getdescontar_pendientes_automatico = util.obtenerValorNoNulo(conPostgreSQL.getCampo("descontar_pendientes_automatico"))
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' This switch getter reads advertir_producto_sin_stock_al_facturar, using the same open,
    ''' query, check and close order as the others.
    ''' </summary>
    Public Function getadvertir_producto_sin_stock_al_facturar() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT advertir_producto_sin_stock_al_facturar "
        query = query + "FROM configuracion_sistema "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getadvertir_producto_sin_stock_al_facturar = "False"
        Else
            getadvertir_producto_sin_stock_al_facturar = util.obtenerValorNoNulo(conPostgreSQL.getCampo("advertir_producto_sin_stock_al_facturar"))
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' This switch getter reads permitir_actualizar_productos_por_precio_venta, with "False" when
    ''' the table has no row.
    ''' </summary>
    Public Function getpermitir_actualizar_productos_por_precio_venta() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT permitir_actualizar_productos_por_precio_venta "
        query = query + "FROM configuracion_sistema "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getpermitir_actualizar_productos_por_precio_venta = "False"
        Else
            getpermitir_actualizar_productos_por_precio_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("permitir_actualizar_productos_por_precio_venta"))
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' nombre_fantasia_empresa is a text getter with an empty default. It reads a separate column
    ''' from razon_social.
    ''' </summary>
    Public Function getnombre_fantasia_empresa() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT nombre_fantasia_empresa "
        query = query + "FROM configuracion_sistema "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getnombre_fantasia_empresa = ""
        Else
            getnombre_fantasia_empresa = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nombre_fantasia_empresa"))
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' cond_iva_empresa goes through the text helper obtenerValorNoNulo, not the numeric one, so
    ''' whatever text is stored is returned unchanged in form.
    ''' </summary>
    Public Function getcond_iva_empresa() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT cond_iva_empresa "
        query = query + "FROM configuracion_sistema "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getcond_iva_empresa = ""
        Else
            getcond_iva_empresa = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cond_iva_empresa"))
        End If
        conPostgreSQL.closeConection()
    End Function

    Public Function getdomicilio_empresa() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT domicilio_empresa "
        query = query + "FROM configuracion_sistema "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getdomicilio_empresa = ""
        Else
            getdomicilio_empresa = util.obtenerValorNoNulo(conPostgreSQL.getCampo("domicilio_empresa"))
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' The function name drops the _empresa suffix, but the column read is cuit_empresa. The value
    ''' passes through the numeric helper obtenerNumeroNoNulo, unlike the company text fields above,
    ''' yet an empty table still yields "" rather than a number.
    ''' </summary>
    Public Function getcuit() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT cuit_empresa "
        query = query + "FROM configuracion_sistema "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getcuit = ""
        Else
            getcuit = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("cuit_empresa"))
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Unlike fecha_tope, this date-named column goes through obtenerNumeroNoNulo. The empty-table
    ''' default is also "", so CDate or numeric conversion of the result needs a check first.
    ''' </summary>
    Public Function getfec_ini_actividades() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT fec_ini_actividades "
        query = query + "FROM configuracion_sistema "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getfec_ini_actividades = ""
        Else
            getfec_ini_actividades = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fec_ini_actividades"))
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' getIB reads the column ib_empresa. As with getcuit, the function name and the column name
    ''' differ, and both the SELECT and getCampo use the column name.
    ''' </summary>
    Public Function getIB() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT ib_empresa "
        query = query + "FROM configuracion_sistema "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getIB = ""
        Else
            getIB = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("ib_empresa"))
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' servidor_smtp is returned as stored text, or "" when there is no row. A caller building a
    ''' mail client from "" has no server name to use.
    ''' </summary>
    Public Function getservidor_smtp() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT servidor_smtp "
        query = query + "FROM configuracion_sistema "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getservidor_smtp = ""
        Else
            getservidor_smtp = util.obtenerValorNoNulo(conPostgreSQL.getCampo("servidor_smtp"))
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' This is the only SMTP setting here with a switch default. It returns "False" when the table
    ''' is empty, while the other SMTP getters return "".
    ''' </summary>
    Public Function getautentificacion_requerida_smtp() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT autentificacion_requerida_smtp "
        query = query + "FROM configuracion_sistema "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getautentificacion_requerida_smtp = "False"
        Else
            getautentificacion_requerida_smtp = util.obtenerValorNoNulo(conPostgreSQL.getCampo("autentificacion_requerida_smtp"))
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' nombre_cuenta_smtp is returned as text through obtenerValorNoNulo, with "" when there is no
    ''' row.
    ''' </summary>
    Public Function getnombre_cuenta_smtp() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT nombre_cuenta_smtp "
        query = query + "FROM configuracion_sistema "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getnombre_cuenta_smtp = ""
        Else
            getnombre_cuenta_smtp = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nombre_cuenta_smtp"))
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' The SMTP password is returned as the plain stored string, with no transformation in this
    ''' code. It is "" when the table is empty.
    ''' </summary>
    Public Function getcontrasena_smtp() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT contrasena_smtp "
        query = query + "FROM configuracion_sistema "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getcontrasena_smtp = ""
        Else
            getcontrasena_smtp = util.obtenerValorNoNulo(conPostgreSQL.getCampo("contrasena_smtp"))
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' cuenta_correo is a separate column from nombre_cuenta_smtp and is read with the same text
    ''' helper and empty default.
    ''' </summary>
    Public Function getcuenta_correo() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT cuenta_correo "
        query = query + "FROM configuracion_sistema "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getcuenta_correo = ""
        Else
            getcuenta_correo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cuenta_correo"))
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' This getter uses the numeric helper with an empty-table default of "". CInt("") throws, so a
    ''' caller converting the result needs a check first. getimporte_maximo_sin_doc returns "0" in
    ''' that case instead.
    ''' </summary>
    Public Function getnro_suc_factura() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT nro_suc_factura "
        query = query + "FROM configuracion_sistema "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getnro_suc_factura = ""
        Else
            getnro_suc_factura = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("nro_suc_factura"))
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' nro_suc_remito follows the same numeric pattern as nro_suc_factura, reading its own column,
    ''' so each document type can have its own number.
    ''' </summary>
    Public Function getnro_suc_remito() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT nro_suc_remito "
        query = query + "FROM configuracion_sistema "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getnro_suc_remito = ""
        Else
            getnro_suc_remito = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("nro_suc_remito"))
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' nro_suc_remito_transito is stored separately from nro_suc_remito, with the same numeric
    ''' helper and "" default.
    ''' </summary>
    Public Function getnro_suc_remito_transito() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT nro_suc_remito_transito "
        query = query + "FROM configuracion_sistema "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getnro_suc_remito_transito = ""
        Else
            getnro_suc_remito_transito = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("nro_suc_remito_transito"))
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' This getter reads nro_suc_pago with obtenerNumeroNoNulo. An empty table returns "", not "0".
    ''' </summary>
    Public Function getnro_suc_pago() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT nro_suc_pago "
        query = query + "FROM configuracion_sistema "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getnro_suc_pago = ""
        Else
            getnro_suc_pago = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("nro_suc_pago"))
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' This getter reads nro_suc_recibo, the last of the per-document sucursal numbers, with the
    ''' same numeric handling.
    ''' </summary>
    Public Function getnro_suc_recibo() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT nro_suc_recibo "
        query = query + "FROM configuracion_sistema "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getnro_suc_recibo = ""
        Else
            getnro_suc_recibo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("nro_suc_recibo"))
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Like importe_minimo_fce, its empty-table default is "0". CDec("0") gives 0, so callers can
    ''' convert the result without an empty check in that case.
    ''' </summary>
    Public Function getimporte_maximo_sin_doc() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT importe_maximo_sin_doc "
        query = query + "FROM configuracion_sistema "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getimporte_maximo_sin_doc = "0"
        Else
            ' The "0" above only covers a missing row. When a row exists, a NULL in
            ' importe_maximo_sin_doc is left to obtenerNumeroNoNulo.
            getimporte_maximo_sin_doc = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("importe_maximo_sin_doc"))
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' This numeric column defaults to "", unlike importe_maximo_sin_doc, which defaults to "0".
    ''' When the table is empty, CDec on that getter's result gives 0, but CDec on this one throws
    ''' an InvalidCastException.
    ''' </summary>
    Public Function getdiferencia_valida() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT diferencia_valida "
        query = query + "FROM configuracion_sistema "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getdiferencia_valida = ""
        Else
            ' When a row exists, the value goes through the same numeric helper as the other
            ' amount and number getters, so only the missing-row default differs.
            getdiferencia_valida = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("diferencia_valida"))
        End If
        conPostgreSQL.closeConection()
    End Function

End Class
