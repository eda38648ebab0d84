' Reads individual settings from the configuracion_sistema table, with one public getter per
' column, and each getter returns its value as a String. Every getter follows the same sequence.
' It assigns a new clsConectarPostgreSQL to the class-level conPostgreSQL field, opens it, builds
' a SELECT in the shared query field and runs it through consultas. It then takes a fixed fallback
' when estaVacio is true, or otherwise passes getCampo's result through a util helper, and closes
' the connection before returning. Because conPostgreSQL and query are fields rather than locals,
' calls on one instance must not overlap, or one call would overwrite the other's connection and
' query. Fallbacks differ per setting (empty string, "False", "True" or "0"), so each caller must
' parse the result according to the getter it used.
Partial Public Class clsConfiguracionSistema

    ''' <summary>
    ''' Returns the stored cuerpo_correo text, or an empty string when estaVacio is true after the
    ''' query.
    ''' </summary>
    Public Function getcuerpo_correo() As String
        ' A fresh connection object replaces whatever the shared field held. Each getter closes
        ' the one it created before returning, so in the normal path no earlier connection is left
        ' open when the field is overwritten.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' The SELECT has no WHERE or ORDER BY, so the value comes from whichever row getCampo
        ' reads. Results are only predictable while configuracion_sistema holds a single row.
        query = "SELECT cuerpo_correo "
        query = query & "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        Dim valor As String
        ' estaVacio is tested before getCampo, so the field is read only when the query produced
        ' data, and an empty result yields the fallback instead.
        If conPostgreSQL.estaVacio Then
            valor = ""
        Else
            valor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cuerpo_correo"))
        End If

        ' Closing comes after valor is set, so the field has already been read when the connection
        ' is released.
        conPostgreSQL.closeConection()
        Return valor
    End Function

    ''' <summary>
    ''' Falls back to an empty string, not "False", when estaVacio is true. A caller passing the
    ''' result to Boolean.Parse would get an exception in that case, so it must allow for "".
    ''' </summary>
    Public Function getes_retencion_de_ganancias() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT es_retencion_de_ganancias "
        query = query & "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        Dim valor As String
        If conPostgreSQL.estaVacio Then
            valor = ""
        Else
            valor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_retencion_de_ganancias"))
        End If

        conPostgreSQL.closeConection()
        Return valor
    End Function

    ''' <summary>
    ''' The column name appears twice in each getter, once in the SELECT and once in getCampo.
    ''' Renaming the column, spelled here exactly as in the table, requires changing both strings
    ''' together.
    ''' </summary>
    Public Function getes_retencion_inluida_e_total_a_pagar() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT es_retencion_inluida_e_total_a_pagar "
        query = query & "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        Dim valor As String
        If conPostgreSQL.estaVacio Then
            valor = ""
        Else
            valor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_retencion_inluida_e_total_a_pagar"))
        End If

        conPostgreSQL.closeConection()
        Return valor
    End Function

    ''' <summary>
    ''' Empty-string fallback. A caller testing the result against "True" sees the option as off
    ''' both for a missing row and for a stored false value.
    ''' </summary>
    Public Function getpermitir_agregar_comprobantes_no_validados() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT permitir_agregar_comprobantes_no_validados "
        query = query & "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        Dim valor As String
        If conPostgreSQL.estaVacio Then
            valor = ""
        Else
            valor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("permitir_agregar_comprobantes_no_validados"))
        End If

        conPostgreSQL.closeConection()
        Return valor
    End Function

    ''' <summary>
    ''' The value is read through obtenerValorNoNulo rather than the obtenerNumeroNoNulo used by
    ''' getTiempoEspera and getPuertoSMTP, and it falls back to "" rather than "0". A caller
    ''' converting it with CDbl must therefore handle "", because CDbl("") throws an
    ''' InvalidCastException.
    ''' </summary>
    Public Function getporcentaje_descuento_clientes_pago_termino() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT porcentaje_descuento_clientes_pago_termino "
        query = query & "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        Dim valor As String
        If conPostgreSQL.estaVacio Then
            valor = ""
        Else
            valor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("porcentaje_descuento_clientes_pago_termino"))
        End If

        conPostgreSQL.closeConection()
        Return valor
    End Function

    ''' <summary>
    ''' Each call opens and closes its own connection, so code that reads several of these flags in
    ''' a row uses one connection per flag.
    ''' </summary>
    Public Function getutilizar_busqueda_productos_en_cv() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT utilizar_busqueda_productos_en_cv "
        query = query & "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        Dim valor As String
        If conPostgreSQL.estaVacio Then
            valor = ""
        Else
            valor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("utilizar_busqueda_productos_en_cv"))
        End If

        conPostgreSQL.closeConection()
        Return valor
    End Function

    ''' <summary>
    ''' Empty-string fallback when estaVacio is true; otherwise the value comes from
    ''' util.obtenerValorNoNulo.
    ''' </summary>
    Public Function getbusqueda_clientes_proveedores_por_razon_social() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT busqueda_clientes_proveedores_por_razon_social "
        query = query & "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        Dim valor As String
        If conPostgreSQL.estaVacio Then
            valor = ""
        Else
            valor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("busqueda_clientes_proveedores_por_razon_social"))
        End If

        conPostgreSQL.closeConection()
        Return valor
    End Function

    ''' <summary>
    ''' Same sequence and empty-string fallback as the getters above; only the column name differs.
    ''' </summary>
    Public Function getes_tecla_cambio_ctcte_f10() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT es_tecla_cambio_ctcte_f10 "
        query = query & "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        Dim valor As String
        If conPostgreSQL.estaVacio Then
            valor = ""
        Else
            valor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_tecla_cambio_ctcte_f10"))
        End If

        conPostgreSQL.closeConection()
        Return valor
    End Function

    ''' <summary>
    ''' Returns "" when estaVacio is true, so a missing row and a disabled setting compare the same
    ''' against "True".
    ''' </summary>
    Public Function getimpresion_pagos_notas_creditos_como_imputacion() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT impresion_pagos_notas_creditos_como_imputacion "
        query = query & "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        Dim valor As String
        If conPostgreSQL.estaVacio Then
            valor = ""
        Else
            valor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("impresion_pagos_notas_creditos_como_imputacion"))
        End If

        conPostgreSQL.closeConection()
        Return valor
    End Function

    ''' <summary>
    ''' Empty-string fallback; the stored value is returned as text without interpretation.
    ''' </summary>
    Public Function getocultar_notas_credito_ctacte_clientes() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT ocultar_notas_credito_ctacte_clientes "
        query = query & "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        Dim valor As String
        If conPostgreSQL.estaVacio Then
            valor = ""
        Else
            valor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("ocultar_notas_credito_ctacte_clientes"))
        End If

        conPostgreSQL.closeConection()
        Return valor
    End Function

    ''' <summary>
    ''' Empty-string fallback, unlike the flags further down that default to "False" or "True".
    ''' </summary>
    Public Function getverificar_orden_compra_en_remito_venta() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT verificar_orden_compra_en_remito_venta "
        query = query & "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        Dim valor As String
        If conPostgreSQL.estaVacio Then
            valor = ""
        Else
            valor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("verificar_orden_compra_en_remito_venta"))
        End If

        conPostgreSQL.closeConection()
        Return valor
    End Function

    ''' <summary>
    ''' Falls back to "False" rather than the "" used by the getters above it. With no row this
    ''' option reads as off, and Boolean.Parse on the result succeeds.
    ''' </summary>
    Public Function getutilizar_signo_opuesto_desc_general_cv() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT utilizar_signo_opuesto_desc_general_cv "
        query = query & "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        Dim valor As String
        If conPostgreSQL.estaVacio Then
            ' The literal "False" has the same text as Boolean.FalseString, so both Boolean.Parse
            ' and a comparison with "False" accept it.
            valor = "False"
        Else
            valor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("utilizar_signo_opuesto_desc_general_cv"))
        End If

        conPostgreSQL.closeConection()
        Return valor
    End Function

    ''' <summary>
    ''' Falls back to "True", so with no row this option reads as on. Only three getters here
    ''' default to on: this one, getmodo_solo_facturador_y_caja and getmodo_solo_facturador.
    ''' </summary>
    Public Function getactualizar_cantidad_bultos_remitos_ventas() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT actualizar_cantidad_bultos_remitos_ventas "
        query = query & "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        Dim valor As String
        If conPostgreSQL.estaVacio Then
            valor = "True"
        Else
            valor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("actualizar_cantidad_bultos_remitos_ventas"))
        End If

        conPostgreSQL.closeConection()
        Return valor
    End Function

    ''' <summary>
    ''' Empty-string fallback; the stored value passes through util.obtenerValorNoNulo unchanged in
    ''' type.
    ''' </summary>
    Public Function getpresupuestos_imprimir_por_situacion_iva() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT presupuestos_imprimir_por_situacion_iva "
        query = query & "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        Dim valor As String
        If conPostgreSQL.estaVacio Then
            valor = ""
        Else
            valor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("presupuestos_imprimir_por_situacion_iva"))
        End If

        conPostgreSQL.closeConection()
        Return valor
    End Function

    ''' <summary>
    ''' Read independently of presupuestos_imprimir_por_situacion_iva. A caller needing both makes
    ''' two calls and opens two connections.
    ''' </summary>
    Public Function getpresupuesto_agregar_impresion_detallada() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT presupuesto_agregar_impresion_detallada "
        query = query & "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        Dim valor As String
        If conPostgreSQL.estaVacio Then
            valor = ""
        Else
            valor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("presupuesto_agregar_impresion_detallada"))
        End If

        conPostgreSQL.closeConection()
        Return valor
    End Function

    ''' <summary>
    ''' Read by a separate query from direccion_correo_cco. Both getters return "" when estaVacio is
    ''' true, so with no row the flag and the address come back empty together.
    ''' </summary>
    Public Function getagregar_correo_electronico_cco() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT agregar_correo_electronico_cco "
        query = query & "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        Dim valor As String
        If conPostgreSQL.estaVacio Then
            valor = ""
        Else
            valor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("agregar_correo_electronico_cco"))
        End If

        conPostgreSQL.closeConection()
        Return valor
    End Function

    ''' <summary>
    ''' Returns "" when estaVacio is true, so a caller should check for an empty string before using
    ''' the result as a recipient.
    ''' </summary>
    Public Function getdireccion_correo_cco() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT direccion_correo_cco "
        query = query & "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        Dim valor As String
        If conPostgreSQL.estaVacio Then
            valor = ""
        Else
            valor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("direccion_correo_cco"))
        End If

        conPostgreSQL.closeConection()
        Return valor
    End Function

    ''' <summary>
    ''' Empty-string fallback; the value is returned as stored text, and any conversion is left to
    ''' the caller.
    ''' </summary>
    Public Function getcomisiones_importe_bruto() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT comisiones_importe_bruto "
        query = query & "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        Dim valor As String
        If conPostgreSQL.estaVacio Then
            valor = ""
        Else
            valor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("comisiones_importe_bruto"))
        End If

        conPostgreSQL.closeConection()
        Return valor
    End Function

    ''' <summary>
    ''' Holds a count but is read with obtenerValorNoNulo and an empty-string fallback, unlike the
    ''' "0" fallback of getTiempoEspera. A caller using CInt on the result must guard against "",
    ''' which CInt cannot convert.
    ''' </summary>
    Public Function getcantidad_items_impresion_reducida_comprobantes_ventas() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT cantidad_items_impresion_reducida_comprobantes_ventas "
        query = query & "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        Dim valor As String
        If conPostgreSQL.estaVacio Then
            valor = ""
        Else
            valor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cantidad_items_impresion_reducida_comprobantes_ventas"))
        End If

        conPostgreSQL.closeConection()
        Return valor
    End Function

    ''' <summary>
    ''' Empty-string fallback; same open, query, read and close sequence as the other getters.
    ''' </summary>
    Public Function getmantener_cliente_al_facturar() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT mantener_cliente_al_facturar "
        query = query & "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        Dim valor As String
        If conPostgreSQL.estaVacio Then
            valor = ""
        Else
            valor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("mantener_cliente_al_facturar"))
        End If

        conPostgreSQL.closeConection()
        Return valor
    End Function

    ''' <summary>
    ''' Empty-string fallback when estaVacio is true.
    ''' </summary>
    Public Function gettraer_obs_clientes_remitos_ventas() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT traer_obs_clientes_remitos_ventas "
        query = query & "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        Dim valor As String
        If conPostgreSQL.estaVacio Then
            valor = ""
        Else
            valor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("traer_obs_clientes_remitos_ventas"))
        End If

        conPostgreSQL.closeConection()
        Return valor
    End Function

    ''' <summary>
    ''' Returned as stored text with an empty-string fallback. No mapping to a rounding behaviour
    ''' happens here.
    ''' </summary>
    Public Function getTipoRedondeo() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT tipo_redondeo "
        query = query & "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        Dim valor As String
        If conPostgreSQL.estaVacio Then
            valor = ""
        Else
            valor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("tipo_redondeo"))
        End If

        conPostgreSQL.closeConection()
        Return valor
    End Function

    ''' <summary>
    ''' Falls back to "False". This value is read independently of tiempo_espera and puerto_smtp, so
    ''' assembling mail settings takes one call and one connection per value.
    ''' </summary>
    Public Function getSSLHabilitado() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT ssl_habilitado "
        query = query & "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        Dim valor As String
        If conPostgreSQL.estaVacio Then
            valor = "False"
        Else
            valor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("ssl_habilitado"))
        End If

        conPostgreSQL.closeConection()
        Return valor
    End Function

    ''' <summary>
    ''' Independent of getSSLHabilitado, and nothing here compares the two. Both can therefore
    ''' return "True" at once, and the caller decides how to combine them.
    ''' </summary>
    Public Function getTLSHabilitado() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT tls_habilitado "
        query = query & "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        Dim valor As String
        If conPostgreSQL.estaVacio Then
            valor = "False"
        Else
            valor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("tls_habilitado"))
        End If

        conPostgreSQL.closeConection()
        Return valor
    End Function

    ''' <summary>
    ''' Falls back to "False", so with no row the setting reads as off.
    ''' </summary>
    Public Function getes_agente_de_percepcion() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT es_agente_de_percepcion "
        query = query & "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        Dim valor As String
        If conPostgreSQL.estaVacio Then
            valor = "False"
        Else
            valor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_agente_de_percepcion"))
        End If

        conPostgreSQL.closeConection()
        Return valor
    End Function

    ''' <summary>
    ''' "False" fallback; otherwise the stored value is passed through util.obtenerValorNoNulo.
    ''' </summary>
    Public Function getcero_iva_items_comprobante_x() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT cero_iva_items_comprobante_x "
        query = query & "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        Dim valor As String
        If conPostgreSQL.estaVacio Then
            valor = "False"
        Else
            valor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cero_iva_items_comprobante_x"))
        End If

        conPostgreSQL.closeConection()
        Return valor
    End Function

    ''' <summary>
    ''' "False" fallback when estaVacio is true.
    ''' </summary>
    Public Function getboton_alta_editar_producto_aceptar_predeterminado() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT boton_alta_editar_producto_aceptar_predeterminado "
        query = query & "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        Dim valor As String
        If conPostgreSQL.estaVacio Then
            valor = "False"
        Else
            valor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("boton_alta_editar_producto_aceptar_predeterminado"))
        End If

        conPostgreSQL.closeConection()
        Return valor
    End Function

    ''' <summary>
    ''' "False" fallback; with no row the restriction reads as not active.
    ''' </summary>
    Public Function getutilizar_solo_conceptos_estandares_en_ventas() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT utilizar_solo_conceptos_estandares_en_ventas "
        query = query & "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        Dim valor As String
        If conPostgreSQL.estaVacio Then
            valor = "False"
        Else
            valor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("utilizar_solo_conceptos_estandares_en_ventas"))
        End If

        conPostgreSQL.closeConection()
        Return valor
    End Function

    ''' <summary>
    ''' Independent of getimprimir_cc_cuando_se_crean. Each is fetched by its own query and defaults
    ''' to "False".
    ''' </summary>
    Public Function getimprimir_recibos_cuando_se_crean() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT imprimir_recibos_cuando_se_crean "
        query = query & "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        Dim valor As String
        If conPostgreSQL.estaVacio Then
            valor = "False"
        Else
            valor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("imprimir_recibos_cuando_se_crean"))
        End If

        conPostgreSQL.closeConection()
        Return valor
    End Function

    ''' <summary>
    ''' "False" fallback, matching getimprimir_recibos_cuando_se_crean.
    ''' </summary>
    Public Function getimprimir_cc_cuando_se_crean() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT imprimir_cc_cuando_se_crean "
        query = query & "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        Dim valor As String
        If conPostgreSQL.estaVacio Then
            valor = "False"
        Else
            valor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("imprimir_cc_cuando_se_crean"))
        End If

        conPostgreSQL.closeConection()
        Return valor
    End Function

    ''' <summary>
    ''' "False" fallback, so with no row the setting reads as off.
    ''' </summary>
    Public Function getdiscontinuar_productos_con_stock_cero() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT discontinuar_productos_con_stock_cero "
        query = query & "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        Dim valor As String
        If conPostgreSQL.estaVacio Then
            valor = "False"
        Else
            valor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("discontinuar_productos_con_stock_cero"))
        End If

        conPostgreSQL.closeConection()
        Return valor
    End Function

    ''' <summary>
    ''' Uses util.obtenerNumeroNoNulo instead of obtenerValorNoNulo and falls back to "0". The
    ''' result is still stored in the String valor, so callers receive text such as "0" or "30" and
    ''' must convert it themselves.
    ''' </summary>
    Public Function getTiempoEspera() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT tiempo_espera "
        query = query & "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        Dim valor As String
        If conPostgreSQL.estaVacio Then
            ' The "0" fallback lets a numeric conversion by the caller succeed even when estaVacio
            ' is true. That differs from the "" fallbacks above, which would fail to convert.
            valor = "0"
        Else
            valor = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("tiempo_espera"))
        End If

        conPostgreSQL.closeConection()
        Return valor
    End Function

    ''' <summary>
    ''' Same numeric path as getTiempoEspera. With no row the caller gets "0", which converts to
    ''' port 0 without error, so a zero check is needed before the value is used as a port.
    ''' </summary>
    Public Function getPuertoSMTP() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT puerto_smtp "
        query = query & "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        Dim valor As String
        If conPostgreSQL.estaVacio Then
            valor = "0"
        Else
            valor = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("puerto_smtp"))
        End If

        conPostgreSQL.closeConection()
        Return valor
    End Function

    ''' <summary>
    ''' Stored separately from mostrar_saldo_al_facturar. Each falls back to "False" and is fetched
    ''' by its own query.
    ''' </summary>
    Public Function getmostrar_saldo_vencido_al_facturar() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT mostrar_saldo_vencido_al_facturar "
        query = query & "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        Dim valor As String
        If conPostgreSQL.estaVacio Then
            valor = "False"
        Else
            valor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("mostrar_saldo_vencido_al_facturar"))
        End If

        conPostgreSQL.closeConection()
        Return valor
    End Function

    ''' <summary>
    ''' "False" fallback; independent of getmostrar_saldo_vencido_al_facturar, so both can be on at
    ''' once.
    ''' </summary>
    Public Function getmostrar_saldo_al_facturar() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT mostrar_saldo_al_facturar "
        query = query & "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        Dim valor As String
        If conPostgreSQL.estaVacio Then
            valor = "False"
        Else
            valor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("mostrar_saldo_al_facturar"))
        End If

        conPostgreSQL.closeConection()
        Return valor
    End Function

    ''' <summary>
    ''' Falls back to "True", so with no row this mode reads as active.
    ''' </summary>
    Public Function getmodo_solo_facturador_y_caja() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT modo_solo_facturador_y_caja "
        query = query & "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        Dim valor As String
        If conPostgreSQL.estaVacio Then
            ' The "True" default means a missing row behaves as if the mode were enabled, the
            ' opposite of the "False" defaults around it.
            valor = "True"
        Else
            valor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("modo_solo_facturador_y_caja"))
        End If

        conPostgreSQL.closeConection()
        Return valor
    End Function

    ''' <summary>
    ''' Also defaults to "True" and is read independently of modo_solo_facturador_y_caja. Nothing
    ''' here keeps the two modes exclusive, so both can report "True".
    ''' </summary>
    Public Function getmodo_solo_facturador() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT modo_solo_facturador "
        query = query & "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        Dim valor As String
        If conPostgreSQL.estaVacio Then
            valor = "True"
        Else
            valor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("modo_solo_facturador"))
        End If

        conPostgreSQL.closeConection()
        Return valor
    End Function

    ''' <summary>
    ''' "False" fallback; with no row the validation reads as off.
    ''' </summary>
    Public Function getvalidar_fecha_vencimiento_constancia() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT validar_fecha_vencimiento_constancia "
        query = query & "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        Dim valor As String
        If conPostgreSQL.estaVacio Then
            valor = "False"
        Else
            valor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("validar_fecha_vencimiento_constancia"))
        End If

        conPostgreSQL.closeConection()
        Return valor
    End Function

    ''' <summary>
    ''' "False" fallback when estaVacio is true; the open, query, read and close order is the same
    ''' as in every other getter here.
    ''' </summary>
    Public Function getutilizar_descuento_valor_declarado_remitos() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT utilizar_descuento_valor_declarado_remitos "
        query = query & "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        Dim valor As String
        If conPostgreSQL.estaVacio Then
            valor = "False"
        Else
            valor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("utilizar_descuento_valor_declarado_remitos"))
        End If

        conPostgreSQL.closeConection()
        Return valor
    End Function

End Class
