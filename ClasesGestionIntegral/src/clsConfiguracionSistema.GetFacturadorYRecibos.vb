Imports ClasesConexionGestionIntegral

Partial Public Class clsConfiguracionSistema

    ''' <summary>
    ''' Returns the habilitar_controles_de_facturacion_en_remitos_ventas setting as text, not as a
    ''' Boolean. With an empty table it returns the literal "False".
    ''' </summary>
    Public Function gethabilitar_controles_de_facturacion_en_remitos_ventas() As String

        ' Each getter creates and opens its own connection. Reading five settings therefore costs
        ' five connect, query and close cycles.
        conPostgreSQL = New clsConectarPostgreSQL
        ' The new instance is opened here and the same instance is closed at the end of the
        ' method. No other getter's connection is reused or closed by this call.
        conPostgreSQL.openConection("")
        ' The trailing space ends the column name before the FROM fragment is appended. Without it
        ' the SQL would read "...remitos_ventasFROM configuracion_sistema" and fail to parse.
        query = "SELECT habilitar_controles_de_facturacion_en_remitos_ventas "
        ' There is no WHERE clause, so configuracion_sistema is read as a single-row table. If it
        ' held several rows, the value would come from whichever row getCampo exposes.
        query &= "FROM configuracion_sistema "

        ' consultas, estaVacio and getCampo all act on the same conPostgreSQL instance, in that
        ' order. The emptiness test and the field read therefore both see the result of this
        ' SELECT and not one left by an earlier getter.
        conPostgreSQL.consultas(query)
        ' Only a result with no rows gets the literal default. Any row that is present goes
        ' through obtenerNumeroNoNulo in the Else branch, whatever the column holds.
        If conPostgreSQL.estaVacio Then
            ' The result is assigned to the function name instead of using Return, so execution
            ' carries on to closeConection below. A Return here would leave the method before the
            ' connection is closed. Every getter in this class follows the same pattern.
            gethabilitar_controles_de_facturacion_en_remitos_ventas = "False"
        Else
            ' The name passed to getCampo must match the column in the SELECT text exactly. If one
            ' string is renamed without the other, getCampo is asked for a field the query never
            ' returned.
            gethabilitar_controles_de_facturacion_en_remitos_ventas = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("habilitar_controles_de_facturacion_en_remitos_ventas"))
        End If
        ' The close sits after End If so that both the default branch and the read branch release
        ' the connection.
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Reads preguntar_si_actualiza_precios_en_pedidos with the same open, query, test and close
    ''' sequence as the getter above. An empty table gives "False". When a row exists, the result is
    ''' whatever obtenerNumeroNoNulo makes of the column.
    ''' </summary>
    Public Function getpreguntar_si_actualiza_precios_en_pedidos() As String

        ' conPostgreSQL is declared outside this method, so this assignment replaces any instance
        ' an earlier getter left in it. From here on the method uses only the new object.
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' query is also declared outside the method. The plain assignment here, rather than &=,
        ' discards any text a previous getter built, so the SELECT never carries leftovers.
        query = "SELECT preguntar_si_actualiza_precios_en_pedidos "
        query &= "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getpreguntar_si_actualiza_precios_en_pedidos = "False"
        Else
            getpreguntar_si_actualiza_precios_en_pedidos = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("preguntar_si_actualiza_precios_en_pedidos"))
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Reads mostrar_ean as text. getmostrar_ean_facturador further down queries a different
    ''' column, so the two settings are stored and returned independently despite the shared prefix.
    ''' </summary>
    Public Function getmostrar_ean() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT mostrar_ean "
        query &= "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        ' On an empty table the literal "False" is returned without consulting the column at all,
        ' so the result does not depend on how the column is defined.
        If conPostgreSQL.estaVacio Then
            getmostrar_ean = "False"
        Else
            getmostrar_ean = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("mostrar_ean"))
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Reads mostrar_col_unidades_x_bulto_en_listados_stock through obtenerNumeroNoNulo, with
    ''' "False" when the table has no rows. It follows the same sequence as the getters above it.
    ''' </summary>
    Public Function getmostrar_col_unidades_x_bulto_en_listados_stock() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT mostrar_col_unidades_x_bulto_en_listados_stock "
        query &= "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getmostrar_col_unidades_x_bulto_en_listados_stock = "False"
        Else
            getmostrar_col_unidades_x_bulto_en_listados_stock = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("mostrar_col_unidades_x_bulto_en_listados_stock"))
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Same read sequence as its neighbours. Only the empty-table literal differs, so a caller
    ''' cannot tell from the result alone whether the value was stored or defaulted.
    ''' </summary>
    Public Function getpermitir_cambiar_importe_recibo_en_cv() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT permitir_cambiar_importe_recibo_en_cv "
        query &= "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            ' This is one of the few flags whose empty-table default is "True" rather than
            ' "False". The others are cerrar_ventana_imprimir_factura, mostrar_stock_facturador
            ' and cargar_producto_selector_facturacion.
            getpermitir_cambiar_importe_recibo_en_cv = "True"
        Else
            ' Once any row exists, the stored column value decides the result and the "True"
            ' default plays no part.
            getpermitir_cambiar_importe_recibo_en_cv = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("permitir_cambiar_importe_recibo_en_cv"))
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Reads mostrar_ean_facturador, the invoicing-screen counterpart of mostrar_ean. It opens its
    ''' own connection, so callers needing both values pay for two queries.
    ''' </summary>
    Public Function getmostrar_ean_facturador() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT mostrar_ean_facturador "
        query &= "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getmostrar_ean_facturador = "False"
        Else
            getmostrar_ean_facturador = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("mostrar_ean_facturador"))
        End If
        conPostgreSQL.closeConection()

    End Function
    ''' <summary>
    ''' Reads mostrar_col_nom_fan_primero_clientes with the shared pattern. Empty table gives
    ''' "False", and a present row goes through obtenerNumeroNoNulo.
    ''' </summary>
    Public Function getmostrar_col_nom_fan_primero_clientes() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT mostrar_col_nom_fan_primero_clientes "
        query &= "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getmostrar_col_nom_fan_primero_clientes = "False"
        Else
            getmostrar_col_nom_fan_primero_clientes = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("mostrar_col_nom_fan_primero_clientes"))
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Reads mostrar_nro_recibo_pda. The empty default is "False", and the connection is closed on
    ''' both branches before the method ends.
    ''' </summary>
    Public Function getmostrar_nro_recibo_pda() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT mostrar_nro_recibo_pda "
        query &= "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getmostrar_nro_recibo_pda = "False"
        Else
            getmostrar_nro_recibo_pda = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("mostrar_nro_recibo_pda"))
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Reads mostrar_saldo_dolares_cta_cte_clientes. Like the other flags here it returns String,
    ''' so callers compare text rather than a Boolean.
    ''' </summary>
    Public Function getmostrar_saldo_dolares_cta_cte_clientes() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT mostrar_saldo_dolares_cta_cte_clientes "
        query &= "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getmostrar_saldo_dolares_cta_cte_clientes = "False"
        Else
            getmostrar_saldo_dolares_cta_cte_clientes = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("mostrar_saldo_dolares_cta_cte_clientes"))
        End If
        conPostgreSQL.closeConection()

    End Function


    ''' <summary>
    ''' Unlike the surrounding flags, this value is an identifier, yet it is still returned as
    ''' String. A caller that needs a number must convert the text itself, including the "1"
    ''' fallback.
    ''' </summary>
    Public Function getfk_id_moneda_alta_cv() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT fk_id_moneda_alta_cv "
        query &= "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            ' With no rows the currency id falls back to "1". A stored value goes through
            ' obtenerNumeroNoNulo, the same as the flags above.
            getfk_id_moneda_alta_cv = "1"
        Else
            ' A stored identifier replaces the "1" fallback entirely. Example: an empty table
            ' gives "1", while a row holding another id gives that id as text via
            ' obtenerNumeroNoNulo.
            getfk_id_moneda_alta_cv = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_moneda_alta_cv"))
        End If
        conPostgreSQL.closeConection()

    End Function


    ''' <summary>
    ''' An empty table returns "" here. Callers therefore see three kinds of outcome: empty text, or
    ''' the stored value in whatever form obtenerValorNoNulo gives it.
    ''' </summary>
    Public Function getactualiza_numero_recibo_automatico() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT actualiza_numero_recibo_automatico "
        query &= "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            ' Here an empty table yields empty text, not "False", so a caller testing for "True"
            ' or "False" matches neither. The getters down to getalertar_en_recibos_si_tiene_nc
            ' share this empty default.
            getactualiza_numero_recibo_automatico = ""
        Else
            ' From here through getalertar_en_recibos_si_tiene_nc the column is read with
            ' obtenerValorNoNulo instead of obtenerNumeroNoNulo.
            getactualiza_numero_recibo_automatico = util.obtenerValorNoNulo(conPostgreSQL.getCampo("actualiza_numero_recibo_automatico"))
        End If
        ' Reached from both branches, so the empty-text default and the stored value alike leave
        ' the connection closed.
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Reads alta_cv_llevar_foco_al_producto through obtenerValorNoNulo. An empty table returns ""
    ''' rather than "False", so a check for "False" does not catch the unconfigured case.
    ''' </summary>
    Public Function getalta_cv_llevar_foco_al_producto() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT alta_cv_llevar_foco_al_producto "
        query &= "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getalta_cv_llevar_foco_al_producto = ""
        Else
            getalta_cv_llevar_foco_al_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("alta_cv_llevar_foco_al_producto"))
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Reads cambiar_nombre_impresora_redireccionada with the empty-text default. Callers should
    ''' treat "" as "no row present" and not as a stored setting.
    ''' </summary>
    Public Function getcambiar_nombre_impresora_redireccionada() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT cambiar_nombre_impresora_redireccionada "
        query &= "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getcambiar_nombre_impresora_redireccionada = ""
        Else
            getcambiar_nombre_impresora_redireccionada = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cambiar_nombre_impresora_redireccionada"))
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Reads advertir_comprobantes_x_con_alicuota_iva. The paired bloquear_ setting below uses a
    ''' separate column and its own connection, so each can be set without the other.
    ''' </summary>
    Public Function getadvertir_comprobantes_x_con_alicuota_iva() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT advertir_comprobantes_x_con_alicuota_iva "
        query &= "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getadvertir_comprobantes_x_con_alicuota_iva = ""
        Else
            getadvertir_comprobantes_x_con_alicuota_iva = util.obtenerValorNoNulo(conPostgreSQL.getCampo("advertir_comprobantes_x_con_alicuota_iva"))
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Reads bloquear_comprobantes_x_con_alicuota_iva. The empty default is "", and a present row
    ''' goes through obtenerValorNoNulo.
    ''' </summary>
    Public Function getbloquear_comprobantes_x_con_alicuota_iva() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT bloquear_comprobantes_x_con_alicuota_iva "
        query &= "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getbloquear_comprobantes_x_con_alicuota_iva = ""
        Else
            getbloquear_comprobantes_x_con_alicuota_iva = util.obtenerValorNoNulo(conPostgreSQL.getCampo("bloquear_comprobantes_x_con_alicuota_iva"))
        End If
        conPostgreSQL.closeConection()

    End Function


    ''' <summary>
    ''' Reads listado_stock_incluir_impuestos. It shares the "" default and obtenerValorNoNulo
    ''' reader with the getters just above it.
    ''' </summary>
    Public Function getlistado_stock_incluir_impuestos() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT listado_stock_incluir_impuestos "
        query &= "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getlistado_stock_incluir_impuestos = ""
        Else
            getlistado_stock_incluir_impuestos = util.obtenerValorNoNulo(conPostgreSQL.getCampo("listado_stock_incluir_impuestos"))
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Last getter in the run that returns "" on an empty table. The one after it returns "False"
    ''' again.
    ''' </summary>
    Public Function getalertar_en_recibos_si_tiene_nc() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT alertar_en_recibos_si_tiene_nc "
        query &= "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getalertar_en_recibos_si_tiene_nc = ""
        Else
            getalertar_en_recibos_si_tiene_nc = util.obtenerValorNoNulo(conPostgreSQL.getCampo("alertar_en_recibos_si_tiene_nc"))
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Reads guardar_saldo_ctacte_en_recibo. The connection opened on the next lines is the one
    ''' closed at the end of this method.
    ''' </summary>
    Public Function getguardar_saldo_ctacte_en_recibo() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT guardar_saldo_ctacte_en_recibo "
        query &= "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            ' From this getter onward the empty-table default is "False" again, and the value is
            ' read through obtenerNumeroNoNulo.
            getguardar_saldo_ctacte_en_recibo = "False"
        Else
            getguardar_saldo_ctacte_en_recibo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("guardar_saldo_ctacte_en_recibo"))
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Reads advertir_si_cambia_desc_gral_cliente_al_facturar. An empty table gives "False", and a
    ''' row gives the obtenerNumeroNoNulo result.
    ''' </summary>
    Public Function getadvertir_si_cambia_desc_gral_cliente_al_facturar() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT advertir_si_cambia_desc_gral_cliente_al_facturar "
        query &= "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getadvertir_si_cambia_desc_gral_cliente_al_facturar = "False"
        Else
            getadvertir_si_cambia_desc_gral_cliente_al_facturar = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("advertir_si_cambia_desc_gral_cliente_al_facturar"))
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Reads advertir_si_cambia_precio_producto_al_facturar. It is a separate column from the
    ''' general-discount flag above, and the two are fetched by separate queries.
    ''' </summary>
    Public Function getadvertir_si_cambia_precio_producto_al_facturar() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT advertir_si_cambia_precio_producto_al_facturar "
        query &= "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getadvertir_si_cambia_precio_producto_al_facturar = "False"
        Else
            getadvertir_si_cambia_precio_producto_al_facturar = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("advertir_si_cambia_precio_producto_al_facturar"))
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Reads avisar_no_dia_actual_en_carga_recibos with the shared sequence. An empty table gives
    ''' "False".
    ''' </summary>
    Public Function getavisar_no_dia_actual_en_carga_recibos() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT avisar_no_dia_actual_en_carga_recibos "
        query &= "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getavisar_no_dia_actual_en_carga_recibos = "False"
        Else
            getavisar_no_dia_actual_en_carga_recibos = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("avisar_no_dia_actual_en_carga_recibos"))
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Reads mantener_datos_cheques_terceros. Its empty default and reader match the flags around
    ''' it.
    ''' </summary>
    Public Function getmantener_datos_cheques_terceros() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT mantener_datos_cheques_terceros "
        query &= "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getmantener_datos_cheques_terceros = "False"
        Else
            getmantener_datos_cheques_terceros = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("mantener_datos_cheques_terceros"))
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Reads aplicar_descuento_items_en_conceptos_venta. An empty table gives "False", and any
    ''' stored value goes through obtenerNumeroNoNulo.
    ''' </summary>
    Public Function getaplicar_descuento_items_en_conceptos_venta() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT aplicar_descuento_items_en_conceptos_venta "
        query &= "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getaplicar_descuento_items_en_conceptos_venta = "False"
        Else
            getaplicar_descuento_items_en_conceptos_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("aplicar_descuento_items_en_conceptos_venta"))
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Reads cerrar_ventana_imprimir_factura with the shared sequence. Only the empty default,
    ''' "True", sets it apart from the flags just above.
    ''' </summary>
    Public Function getcerrar_ventana_imprimir_factura() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT cerrar_ventana_imprimir_factura "
        query &= "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            ' The empty-table default here is "True", so an unconfigured system behaves as if this
            ' option were on.
            getcerrar_ventana_imprimir_factura = "True"
        Else
            getcerrar_ventana_imprimir_factura = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("cerrar_ventana_imprimir_factura"))
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Reads identificar_usuario_al_recibir. The matching setting for invoicing is a separate
    ''' column read by the next getter.
    ''' </summary>
    Public Function getidentificar_usuario_al_recibir() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT identificar_usuario_al_recibir "
        query &= "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getidentificar_usuario_al_recibir = "False"
        Else
            getidentificar_usuario_al_recibir = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("identificar_usuario_al_recibir"))
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Reads identificar_usuario_al_facturar, independent of the receiving counterpart above. An
    ''' empty table gives "False".
    ''' </summary>
    Public Function getidentificar_usuario_al_facturar() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT identificar_usuario_al_facturar "
        query &= "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getidentificar_usuario_al_facturar = "False"
        Else
            getidentificar_usuario_al_facturar = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("identificar_usuario_al_facturar"))
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Reads mostrar_imagenes_listas_precios. An empty table gives "False", and a row goes through
    ''' obtenerNumeroNoNulo.
    ''' </summary>
    Public Function getmostrar_imagenes_listas_precios() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT mostrar_imagenes_listas_precios "
        query &= "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getmostrar_imagenes_listas_precios = "False"
        Else
            getmostrar_imagenes_listas_precios = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("mostrar_imagenes_listas_precios"))
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Reads checkear_internet_mediante_ping as text. This method only returns the stored setting
    ''' and does not check connectivity itself.
    ''' </summary>
    Public Function getcheckear_internet_mediante_ping() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT checkear_internet_mediante_ping "
        query &= "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getcheckear_internet_mediante_ping = "False"
        Else
            getcheckear_internet_mediante_ping = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("checkear_internet_mediante_ping"))
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Reads aplica_descuento_sobre_unitario_final with the shared pattern. An empty table gives
    ''' "False".
    ''' </summary>
    Public Function getaplica_descuento_sobre_unitario_final() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT aplica_descuento_sobre_unitario_final "
        query &= "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getaplica_descuento_sobre_unitario_final = "False"
        Else
            getaplica_descuento_sobre_unitario_final = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("aplica_descuento_sobre_unitario_final"))
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Reads mostrar_selector_tipo_producto_facturador. The client-type selector below has its own
    ''' column and its own query.
    ''' </summary>
    Public Function getmostrar_selector_tipo_producto_facturador() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT mostrar_selector_tipo_producto_facturador "
        query &= "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getmostrar_selector_tipo_producto_facturador = "False"
        Else
            getmostrar_selector_tipo_producto_facturador = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("mostrar_selector_tipo_producto_facturador"))
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Reads mostrar_selector_tipo_clientes_facturador. An empty table gives "False", the same as
    ''' the product-type selector above.
    ''' </summary>
    Public Function getmostrar_selector_tipo_clientes_facturador() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT mostrar_selector_tipo_clientes_facturador "
        query &= "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getmostrar_selector_tipo_clientes_facturador = "False"
        Else
            getmostrar_selector_tipo_clientes_facturador = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("mostrar_selector_tipo_clientes_facturador"))
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Reads mostrar_stock_facturador with the shared sequence. Only the empty default differs from
    ''' its neighbours.
    ''' </summary>
    Public Function getmostrar_stock_facturador() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT mostrar_stock_facturador "
        query &= "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            ' The empty-table default here is "True", unlike the neighbouring facturador flags,
            ' which default to "False".
            getmostrar_stock_facturador = "True"
        Else
            getmostrar_stock_facturador = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("mostrar_stock_facturador"))
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Reads comprobantes_posteriores_meses_ctacte_clientes, a count rather than a flag. Example:
    ''' an empty table gives "24", while a row holding 12 gives the obtenerNumeroNoNulo text for 12.
    ''' </summary>
    Public Function getcomprobantes_posteriores_meses_ctacte_clientes() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT comprobantes_posteriores_meses_ctacte_clientes "
        query &= "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            ' Both month settings return "24" when the table is empty. Otherwise the stored number
            ' comes back as text from obtenerNumeroNoNulo, not as an Integer.
            getcomprobantes_posteriores_meses_ctacte_clientes = "24"
        Else
            getcomprobantes_posteriores_meses_ctacte_clientes = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("comprobantes_posteriores_meses_ctacte_clientes"))
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Reads comprobantes_posteriores_meses, a separate column from the client-account variant
    ''' above. Both share the "24" fallback, but each is queried on its own connection.
    ''' </summary>
    Public Function getcomprobantes_posteriores_meses() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT comprobantes_posteriores_meses "
        query &= "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getcomprobantes_posteriores_meses = "24"
        Else
            getcomprobantes_posteriores_meses = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("comprobantes_posteriores_meses"))
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Reads cargar_producto_selector_facturacion. Its "True" default is overridden by any stored
    ''' row.
    ''' </summary>
    Public Function getcargar_producto_selector_facturacion() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT cargar_producto_selector_facturacion "
        query &= "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getcargar_producto_selector_facturacion = "True"
        Else
            ' This flag defaults to "True" and, unlike most "True"/"False" flags, is read through
            ' obtenerValorNoNulo.
            getcargar_producto_selector_facturacion = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cargar_producto_selector_facturacion"))
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Reads importe_minimo_fce as text. An empty table gives "0", and a row goes through
    ''' obtenerValorNoNulo, so a caller doing arithmetic must convert the string, including the
    ''' fallback.
    ''' </summary>
    Public Function getimporte_minimo_fce() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT importe_minimo_fce "
        query &= "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getimporte_minimo_fce = "0"
        Else
            getimporte_minimo_fce = util.obtenerValorNoNulo(conPostgreSQL.getCampo("importe_minimo_fce"))
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Reads tildar_stock_al_abrir_facturador_f_uno using the same open, query, test and close
    ''' sequence as every getter above.
    ''' </summary>
    Public Function gettildar_stock_al_abrir_facturador_f_uno() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT tildar_stock_al_abrir_facturador_f_uno "
        query &= "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            ' The empty-table default is "False", but a stored value is read through
            ' obtenerValorNoNulo, the same as in gethabilitar_modulo_garantias below.
            gettildar_stock_al_abrir_facturador_f_uno = "False"
        Else
            gettildar_stock_al_abrir_facturador_f_uno = util.obtenerValorNoNulo(conPostgreSQL.getCampo("tildar_stock_al_abrir_facturador_f_uno"))
        End If
        conPostgreSQL.closeConection()

    End Function


    ''' <summary>
    ''' Reads habilitar_modulo_garantias. An empty table gives "False", and a stored value goes
    ''' through obtenerValorNoNulo.
    ''' </summary>
    Public Function gethabilitar_modulo_garantias() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT habilitar_modulo_garantias "
        query &= "FROM configuracion_sistema "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            gethabilitar_modulo_garantias = "False"
        Else
            gethabilitar_modulo_garantias = util.obtenerValorNoNulo(conPostgreSQL.getCampo("habilitar_modulo_garantias"))
        End If
        ' Closes the connection opened for this getter on both branches.
        conPostgreSQL.closeConection()

    End Function

End Class
