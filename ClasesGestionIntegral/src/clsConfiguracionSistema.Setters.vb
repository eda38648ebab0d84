' Stores the system configuration values of clsConfiguracionSistema, one public Sub per setting,
' each writing a single v_ field of the same instance. Every setter takes a String, and all but
' two copy it into their field unchanged, with no parsing, trimming, case change or range check,
' so flags, counts, percentages, addresses and free texts keep exactly the text the caller passed.
' setfecha_tope and setfec_ini_actividades instead parse their argument with CDate and store it
' reformatted as yyyy-MM-dd, so those two are the only setters here that can throw. The setters
' share no state beyond their own fields and need no call order, with one exception:
' settls_habilitado and setTLSHabilitado write the same field, so whichever runs last decides its
' value.
Partial Public Class clsConfiguracionSistema
    ''' <summary>
    ''' The flag text is kept as given, with no case or value normalisation, so "S", "s" and "1" are
    ''' stored as three different strings, and anything that reads this field sees the exact
    ''' spelling the caller used.
    ''' </summary>
    Public Sub setimprime_qr(ByVal imprime_qr As String)
        Me.v_imprime_qr = imprime_qr
    End Sub

    ''' <summary>
    ''' This flag and the one written by setadvertir_CUIT_en_AFIP_al_Facturar live in separate
    ''' fields, so setting one leaves the other at whatever value it already held; nothing here
    ''' stops both from being on at once.
    ''' </summary>
    Public Sub setverificar_CUIT_en_AFIP_al_Facturar(ByVal verificar_CUIT_en_AFIP_al_Facturar As String)
        Me.v_verificar_CUIT_en_AFIP_al_Facturar = verificar_CUIT_en_AFIP_al_Facturar
    End Sub

    Public Sub setadvertir_CUIT_en_AFIP_al_Facturar(ByVal advertir_CUIT_en_AFIP_al_Facturar As String)
        Me.v_advertir_CUIT_en_AFIP_al_Facturar = advertir_CUIT_en_AFIP_al_Facturar
    End Sub

    Public Sub setpermitir_actualizar_productos_por_precio_venta(ByVal permitir_actualizar_productos_por_precio_venta As String)
        Me.v_permitir_actualizar_productos_por_precio_venta = permitir_actualizar_productos_por_precio_venta
    End Sub

    Public Sub setmostrar_columna_producto_sin_iva(ByVal mostrar_columna_producto_sin_iva As String)
        Me.v_mostrar_columna_producto_sin_iva = mostrar_columna_producto_sin_iva
    End Sub

    ''' <summary>
    ''' The two stock flags, this one and setmostrar_stock_detalle_productos_remotos, are written
    ''' independently, so switching this one off does not reset the detail flag.
    ''' </summary>
    Public Sub setmostrar_stock_productos_remotos(ByVal mostrar_stock_productos_remotos As String)
        Me.v_mostrar_stock_productos_remotos = mostrar_stock_productos_remotos
    End Sub

    Public Sub setmostrar_stock_detalle_productos_remotos(ByVal mostrar_stock_detalle_productos_remotos As String)
        Me.v_mostrar_stock_detalle_productos_remotos = mostrar_stock_detalle_productos_remotos
    End Sub

    ''' <summary>
    ''' The local and remote image flags are separate fields; this setter changes only the first,
    ''' and setmostrar_imagenes_productos_remotos must be called on its own to change the second.
    ''' </summary>
    Public Sub setmostrar_imagenes_productos(ByVal mostrar_imagenes_productos As String)
        Me.v_mostrar_imagenes_productos = mostrar_imagenes_productos
    End Sub

    Public Sub setmostrar_imagenes_productos_remotos(ByVal mostrar_imagenes_productos_remotos As String)
        Me.v_mostrar_imagenes_productos_remotos = mostrar_imagenes_productos_remotos
    End Sub

    Public Sub setsolo_imprimir_primer_pagina_nc(ByVal solo_imprimir_primer_pagina_nc As String)
        Me.v_solo_imprimir_primer_pagina_nc = solo_imprimir_primer_pagina_nc
    End Sub

    Public Sub setagregar_iva_costo_producto_utilidad_bruta(ByVal agregar_iva_costo_producto_utilidad_bruta As String)
        Me.v_agregar_iva_costo_producto_utilidad_bruta = agregar_iva_costo_producto_utilidad_bruta
    End Sub

    Public Sub setagregar_iva_costo_producto_listado_stock(ByVal agregar_iva_costo_producto_listado_stock As String)
        Me.v_agregar_iva_costo_producto_listado_stock = agregar_iva_costo_producto_listado_stock
    End Sub

    Public Sub setconceptos_unitario_final_no_aplica(ByVal conceptos_unitario_final_no_aplica As String)
        Me.v_conceptos_unitario_final_no_aplica = conceptos_unitario_final_no_aplica
    End Sub

    Public Sub setadvertir_producto_sin_stock_al_facturar(ByVal advertir_producto_sin_stock_al_facturar As String)
        Me.v_advertir_producto_sin_stock_al_facturar = advertir_producto_sin_stock_al_facturar
    End Sub

    ''' <summary>
    ''' The value is stored as text with no check against a fixed set of values, so an unexpected
    ''' value such as "yes" is stored exactly as passed.
    ''' </summary>
    Public Sub setdescontar_pendientes_automatico(ByVal descontar_pendientes_automatico As String)
        Me.v_descontar_pendientes_automatico = descontar_pendientes_automatico
    End Sub

    Public Sub setpermitir_facturacion_productos_sin_stock(ByVal permitir_facturacion_productos_sin_stock As String)
        Me.v_permitir_facturacion_productos_sin_stock = permitir_facturacion_productos_sin_stock
    End Sub

    Public Sub setrecibos_detalla_items_cv(ByVal recibos_detalla_items_cv As String)
        Me.v_recibos_detalla_items_cv = recibos_detalla_items_cv
    End Sub

    Public Sub sethabilitar_busqueda_rapida_productos(ByVal habilitar_busqueda_rapida_productos As String)
        Me.v_habilitar_busqueda_rapida_productos = habilitar_busqueda_rapida_productos
    End Sub

    Public Sub setresaltar_productos_en_promocion(ByVal resaltar_productos_en_promocion As String)
        Me.v_resaltar_productos_en_promocion = resaltar_productos_en_promocion
    End Sub

    Public Sub setpermitir_facturacion_por_lotes(ByVal permitir_facturacion_por_lotes As String)
        Me.v_permitir_facturacion_por_lotes = permitir_facturacion_por_lotes
    End Sub

    ''' <summary>
    ''' Writes the same field as setTLSHabilitado further down, so the two are interchangeable;
    ''' calling settls_habilitado("1") and then setTLSHabilitado("0") leaves the field holding "0",
    ''' since the later call simply overwrites the earlier one.
    ''' </summary>
    Public Sub settls_habilitado(ByVal tls_habilitado As String)
        Me.v_tls_habilitado = tls_habilitado
    End Sub

    Public Sub setutilizar_descuento_valor_declarado_remitos(ByVal utilizar_descuento_valor_declarado_remitos As String)
        Me.v_utilizar_descuento_valor_declarado_remitos = utilizar_descuento_valor_declarado_remitos
    End Sub

    ''' <summary>
    ''' The unapplied-balance flags for pagos and recibos, this one and
    ''' setrecibos_utilizar_saldos_sin_imputar_recibos_nuevos, are independent fields, so each must
    ''' be set on its own.
    ''' </summary>
    Public Sub setpagos_utilizar_saldos_sin_imputar_pagos_nuevos(ByVal pagos_utilizar_saldos_sin_imputar_pagos_nuevos As String)
        Me.v_pagos_utilizar_saldos_sin_imputar_pagos_nuevos = pagos_utilizar_saldos_sin_imputar_pagos_nuevos
    End Sub

    Public Sub setrecibos_utilizar_saldos_sin_imputar_recibos_nuevos(ByVal recibos_utilizar_saldos_sin_imputar_recibos_nuevos As String)
        Me.v_recibos_utilizar_saldos_sin_imputar_recibos_nuevos = recibos_utilizar_saldos_sin_imputar_recibos_nuevos
    End Sub

    ''' <summary>
    ''' Separate from the two comprobante imputacion_automatica setters further down; setting this
    ''' field does not change them, and they do not change it.
    ''' </summary>
    Public Sub setrecibos_nuevos_imputacion_automatica(ByVal recibos_nuevos_imputacion_automatica As String)
        Me.v_recibos_nuevos_imputacion_automatica = recibos_nuevos_imputacion_automatica
    End Sub

    Public Sub setpreguntar_conserva_datos_alta_compra(ByVal preguntar_conserva_datos_alta_compra As String)
        Me.v_preguntar_conserva_datos_alta_compra = preguntar_conserva_datos_alta_compra
    End Sub

    ''' <summary>
    ''' Nothing here keeps this flag and the one set by setsolo_facturar_iva_cero apart: each setter
    ''' overwrites only its own field, so both can be turned on together.
    ''' </summary>
    Public Sub setsolo_facturar_iva_veintiuno(ByVal solo_facturar_iva_veintiuno As String)
        Me.v_solo_facturar_iva_veintiuno = solo_facturar_iva_veintiuno
    End Sub

    Public Sub setsolo_facturar_iva_cero(ByVal solo_facturar_iva_cero As String)
        Me.v_solo_facturar_iva_cero = solo_facturar_iva_cero
    End Sub

    Public Sub setllevar_columna_obs_productos_mas_cerca(ByVal llevar_columna_obs_productos_mas_cerca As String)
        Me.v_llevar_columna_obs_productos_mas_cerca = llevar_columna_obs_productos_mas_cerca
    End Sub

    ''' <summary>
    ''' The three modo_solo_facturador setters write three separate fields and do not clear one
    ''' another; if only one mode may be active at a time, the caller has to reset the other two.
    ''' </summary>
    Public Sub setmodo_solo_facturador(ByVal modo_solo_facturador As String)
        Me.v_modo_solo_facturador = modo_solo_facturador
    End Sub

    Public Sub setmodo_solo_facturador_compras_y_caja(ByVal modo_solo_facturador_compras_y_caja As String)
        Me.v_modo_solo_facturador_compras_y_caja = modo_solo_facturador_compras_y_caja
    End Sub

    Public Sub setmodo_solo_facturador_y_caja(ByVal modo_solo_facturador_y_caja As String)
        Me.v_modo_solo_facturador_y_caja = modo_solo_facturador_y_caja
    End Sub

    Public Sub setactualiza_costo_producto_en_compras_aplicando_descuento_pago_termino(ByVal actualiza_costo_producto_en_compras_aplicando_descuento_pago_termino As String)
        Me.v_actualiza_costo_producto_en_compras_aplicando_descuento_pago_termino = actualiza_costo_producto_en_compras_aplicando_descuento_pago_termino
    End Sub

    Public Sub setenviar_por_email_recibos_cuando_se_crean(ByVal enviar_por_email_recibos_cuando_se_crean As String)
        Me.v_enviar_por_email_recibos_cuando_se_crean = enviar_por_email_recibos_cuando_se_crean
    End Sub

    ''' <summary>
    ''' The value is kept as a String, with no conversion to a number and no lookup, so "12" and "
    ''' 12" are stored as different values.
    ''' </summary>
    Public Sub setfk_id_concepto_incluido(ByVal fk_id_concepto_incluido As String)
        Me.v_fk_id_concepto_incluido = fk_id_concepto_incluido
    End Sub

    Public Sub setvalidar_items_facturas_ventas_iva_veintiuno(ByVal validar_items_facturas_ventas_iva_veintiuno As String)
        Me.v_validar_items_facturas_ventas_iva_veintiuno = validar_items_facturas_ventas_iva_veintiuno
    End Sub

    Public Sub sethabilitar_busqueda_incremental(ByVal habilitar_busqueda_incremental As String)
        Me.v_habilitar_busqueda_incremental = habilitar_busqueda_incremental
    End Sub

    ''' <summary>
    ''' The title text is stored verbatim, including leading or trailing spaces; nothing is trimmed
    ''' or shortened here.
    ''' </summary>
    Public Sub settitulo_al_enviar_correos_electronicos_raz_soc(ByVal titulo_al_enviar_correos_electronicos_raz_soc As String)
        Me.v_titulo_al_enviar_correos_electronicos_raz_soc = titulo_al_enviar_correos_electronicos_raz_soc
    End Sub

    Public Sub setpredeterminar_tab_productos_en_cv(ByVal predeterminar_tab_productos_en_cv As String)
        Me.v_predeterminar_tab_productos_en_cv = predeterminar_tab_productos_en_cv
    End Sub

    Public Sub setpreguntar_si_elimina_remitos_compra(ByVal preguntar_si_elimina_remitos_compra As String)
        Me.v_preguntar_si_elimina_remitos_compra = preguntar_si_elimina_remitos_compra
    End Sub

    Public Sub setutilizar_marcas_rubros_en_pedidos_remotos(ByVal utilizar_marcas_rubros_en_pedidos_remotos As String)
        Me.v_utilizar_marcas_rubros_en_pedidos_remotos = utilizar_marcas_rubros_en_pedidos_remotos
    End Sub

    ''' <summary>
    ''' The stock flags for facturas, compras and remitos, this one and the two after it, are three
    ''' independent fields, so one setter never changes another.
    ''' </summary>
    Public Sub setdescuenta_stock_facturas(ByVal descuenta_stock_facturas As String)
        Me.v_descuenta_stock_facturas = descuenta_stock_facturas
    End Sub

    Public Sub setsuma_stock_facturas_compras(ByVal suma_stock_facturas_compras As String)
        Me.v_suma_stock_facturas_compras = suma_stock_facturas_compras
    End Sub

    Public Sub setdescuenta_stock_remitos(ByVal descuenta_stock_remitos As String)
        Me.v_descuenta_stock_remitos = descuenta_stock_remitos
    End Sub

    ''' <summary>
    ''' This flag and the ctacte variant set next are independent fields; turning this one off
    ''' leaves the ctacte one unchanged.
    ''' </summary>
    Public Sub setgenera_asientos_contables(ByVal genera_asientos_contables As String)
        Me.v_genera_asientos_contables = genera_asientos_contables
    End Sub

    Public Sub setgenera_asientos_contables_ctacte(ByVal genera_asientos_contables_ctacte As String)
        Me.v_genera_asientos_contables_ctacte = genera_asientos_contables_ctacte
    End Sub

    ''' <summary>
    ''' The body text is stored as passed, line breaks and length included; nothing is escaped,
    ''' encoded or truncated in this setter.
    ''' </summary>
    Public Sub setcuerpo_correo(ByVal cuerpo_correo As String)
        Me.v_cuerpo_correo = cuerpo_correo
    End Sub

    Public Sub setes_retencion_de_ganancias(ByVal es_retencion_de_ganancias As String)
        Me.v_es_retencion_de_ganancias = es_retencion_de_ganancias
    End Sub

    Public Sub setes_retencion_inluida_e_total_a_pagar(ByVal es_retencion_inluida_e_total_a_pagar As String)
        Me.v_es_retencion_inluida_e_total_a_pagar = es_retencion_inluida_e_total_a_pagar
    End Sub

    Public Sub setpermitir_agregar_comprobantes_no_validados(ByVal permitir_agregar_comprobantes_no_validados As String)
        Me.v_permitir_agregar_comprobantes_no_validados = permitir_agregar_comprobantes_no_validados
    End Sub

    ''' <summary>
    ''' No numeric range check happens, so "10", "10.5", "-5" and "150" are all accepted. Because
    ''' the text is never parsed, the decimal separator in it is stored as written and is not
    ''' interpreted here.
    ''' </summary>
    Public Sub setporcentaje_descuento_clientes_pago_termino(ByVal porcentaje_descuento_clientes_pago_termino As String)
        Me.v_porcentaje_descuento_clientes_pago_termino = porcentaje_descuento_clientes_pago_termino
    End Sub

    Public Sub setes_tecla_cambio_ctcte_f10(ByVal es_tecla_cambio_ctcte_f10 As String)
        Me.v_es_tecla_cambio_ctcte_f10 = es_tecla_cambio_ctcte_f10
    End Sub

    Public Sub setutilizar_busqueda_productos_en_cv(ByVal utilizar_busqueda_productos_en_cv As String)
        Me.v_utilizar_busqueda_productos_en_cv = utilizar_busqueda_productos_en_cv
    End Sub

    Public Sub setbusqueda_clientes_proveedores_por_razon_social(ByVal busqueda_clientes_proveedores_por_razon_social As String)
        Me.v_busqueda_clientes_proveedores_por_razon_social = busqueda_clientes_proveedores_por_razon_social
    End Sub

    Public Sub setimpresion_pagos_notas_creditos_como_imputacion(ByVal impresion_pagos_notas_creditos_como_imputacion As String)
        Me.v_impresion_pagos_notas_creditos_como_imputacion = impresion_pagos_notas_creditos_como_imputacion
    End Sub

    Public Sub setdiscriminar_notas_credito_en_total_recibo(ByVal discriminar_notas_credito_en_total_recibo As String)
        Me.v_discriminar_notas_credito_en_total_recibo = discriminar_notas_credito_en_total_recibo
    End Sub

    Public Sub setocultar_notas_credito_ctacte_clientes(ByVal ocultar_notas_credito_ctacte_clientes As String)
        Me.v_ocultar_notas_credito_ctacte_clientes = ocultar_notas_credito_ctacte_clientes
    End Sub

    Public Sub setutilizar_signo_opuesto_desc_general_cv(ByVal utilizar_signo_opuesto_desc_general_cv As String)
        Me.v_utilizar_signo_opuesto_desc_general_cv = utilizar_signo_opuesto_desc_general_cv
    End Sub

    Public Sub setpresupuestos_imprimir_por_situacion_iva(ByVal presupuestos_imprimir_por_situacion_iva As String)
        Me.v_presupuestos_imprimir_por_situacion_iva = presupuestos_imprimir_por_situacion_iva
    End Sub

    Public Sub setpresupuesto_agregar_impresion_detallada(ByVal presupuesto_agregar_impresion_detallada As String)
        Me.v_presupuesto_agregar_impresion_detallada = presupuesto_agregar_impresion_detallada
    End Sub

    Public Sub setactualizar_cantidad_bultos_remitos_ventas(ByVal actualizar_cantidad_bultos_remitos_ventas As String)
        Me.v_actualizar_cantidad_bultos_remitos_ventas = actualizar_cantidad_bultos_remitos_ventas
    End Sub

    Public Sub setcomisiones_importe_bruto(ByVal comisiones_importe_bruto As String)
        Me.v_comisiones_importe_bruto = comisiones_importe_bruto
    End Sub

    Public Sub setagregar_correo_electronico_cco(ByVal agregar_correo_electronico_cco As String)
        Me.v_agregar_correo_electronico_cco = agregar_correo_electronico_cco
    End Sub

    ''' <summary>
    ''' The address is not validated or trimmed, and it is stored separately from the flag set by
    ''' setagregar_correo_electronico_cco, so it keeps its value when that flag is switched off.
    ''' </summary>
    Public Sub setdireccion_correo_cco(ByVal direccion_correo_cco As String)
        Me.v_direccion_correo_cco = direccion_correo_cco
    End Sub

    Public Sub settraer_obs_clientes_remitos_ventas(ByVal traer_obs_clientes_remitos_ventas As String)
        Me.v_traer_obs_clientes_remitos_ventas = traer_obs_clientes_remitos_ventas
    End Sub

    ''' <summary>
    ''' Any text is accepted; this setter does not restrict the value to a fixed set, so a value
    ''' outside whatever set is expected is stored unchanged.
    ''' </summary>
    Public Sub settipo_redondeo(ByVal tipo_redondeo As String)
        Me.v_tipo_redondeo = tipo_redondeo
    End Sub

    ''' <summary>
    ''' The two saldo flags, this one and setmostrar_saldo_al_facturar, are separate fields, so
    ''' enabling one says nothing about the other.
    ''' </summary>
    Public Sub setmostrar_saldo_vencido_al_facturar(ByVal mostrar_saldo_vencido_al_facturar As String)
        Me.v_mostrar_saldo_vencido_al_facturar = mostrar_saldo_vencido_al_facturar
    End Sub

    Public Sub setmostrar_saldo_al_facturar(ByVal mostrar_saldo_al_facturar As String)
        Me.v_mostrar_saldo_al_facturar = mostrar_saldo_al_facturar
    End Sub

    Public Sub setmantener_cliente_al_facturar(ByVal mantener_cliente_al_facturar As String)
        Me.v_mantener_cliente_al_facturar = mantener_cliente_al_facturar
    End Sub

    Public Sub setfacturar_buscar_clientes_nombre_fantasia(ByVal facturar_buscar_clientes_nombre_fantasia As String)
        Me.v_facturar_buscar_clientes_nombre_fantasia = facturar_buscar_clientes_nombre_fantasia
    End Sub

    Public Sub setes_agente_de_percepcion(ByVal es_agente_de_percepcion As String)
        Me.v_es_agente_de_percepcion = es_agente_de_percepcion
    End Sub

    ''' <summary>
    ''' The four aplicar setters write four independent fields: this one,
    ''' setaplicar_cuentas_a_pagos, setaplicar_recibos_a_comprobantes and
    ''' setaplicar_pagos_a_comprobantes. Any combination of values can be stored.
    ''' </summary>
    Public Sub setaplicar_cuentas_a_recibos(ByVal aplicar_cuentas_a_recibos As String)
        Me.v_aplicar_cuentas_a_recibos = aplicar_cuentas_a_recibos
    End Sub

    Public Sub setinluir_presentacion_en_cv(ByVal inluir_presentacion_en_cv As String)
        Me.v_inluir_presentacion_en_cv = inluir_presentacion_en_cv
    End Sub

    Public Sub setpie_comprobante_venta(ByVal pie_comprobante_venta As String)
        Me.v_pie_comprobante_venta = pie_comprobante_venta
    End Sub

    Public Sub setvalidar_fecha_vencimiento_constancia(ByVal validar_fecha_vencimiento_constancia As String)
        Me.v_validar_fecha_vencimiento_constancia = validar_fecha_vencimiento_constancia
    End Sub

    Public Sub setaplicar_cuentas_a_pagos(ByVal aplicar_cuentas_a_pagos As String)
        Me.v_aplicar_cuentas_a_pagos = aplicar_cuentas_a_pagos
    End Sub

    ''' <summary>
    ''' CDate parses the text with the current culture, and Format then writes it back as
    ''' year-month-day, so the stored text no longer depends on how the input was written. Under a
    ''' day-first culture "25/03/2021" becomes "2021-03-25". The time of day is dropped, because the
    ''' pattern has no hour fields, and uppercase MM means months, whereas lowercase mm would mean
    ''' minutes. Text that CDate cannot convert raises InvalidCastException before the assignment
    ''' runs, so the field keeps its previous value.
    ''' </summary>
    Public Sub setfecha_tope(ByVal fecha_tope As String)
        Me.v_fecha_tope = Format(CDate(fecha_tope), "yyyy-MM-dd")
    End Sub

    ''' <summary>
    ''' Writes the same target as settls_habilitado, and the two differ only in name. If one of them
    ''' ever gains extra handling, give the other the same handling, or the field will hold
    ''' different kinds of values depending on which setter was called.
    ''' </summary>
    Public Sub setTLSHabilitado(ByVal tls_habilitado As String)
        Me.v_tls_habilitado = tls_habilitado
    End Sub

    ''' <summary>
    ''' The two clave control setters write separate fields and take their arguments as given, with
    ''' no format or length check.
    ''' </summary>
    Public Sub setclave_segundo_control_dias_credito(ByVal clave_segundo_control_dias_credito As String)
        Me.v_clave_segundo_control_dias_credito = clave_segundo_control_dias_credito
    End Sub

    Public Sub setclave_primer_control_dias_credito(ByVal clave_primer_control_dias_credito As String)
        Me.v_clave_primer_control_dias_credito = clave_primer_control_dias_credito
    End Sub

    ''' <summary>
    ''' The count is kept as text, so "0", negative numbers and non-numeric text all pass through
    ''' unchecked.
    ''' </summary>
    Public Sub setcant_items_factura(ByVal cant_items_factura As String)
        Me.v_cant_items_factura = cant_items_factura
    End Sub

    Public Sub setobservaciones_presupuesto(ByVal observaciones_presupuesto As String)
        Me.v_observaciones_presupuesto = observaciones_presupuesto
    End Sub

    Public Sub setnota_presupuesto(ByVal nota_presupuesto As String)
        Me.v_nota_presupuesto = nota_presupuesto
    End Sub

    ''' <summary>
    ''' The compras and ventas imputacion_automatica flags, this one and the next, are independent
    ''' of each other and of setrecibos_nuevos_imputacion_automatica.
    ''' </summary>
    Public Sub setcomprobante_compras_nuevos_imputacion_automatica(ByVal comprobante_compras_nuevos_imputacion_automatica As String)
        Me.v_comprobante_compras_nuevos_imputacion_automatica = comprobante_compras_nuevos_imputacion_automatica
    End Sub

    Public Sub setcomprobante_ventas_nuevos_imputacion_automatica(ByVal comprobante_ventas_nuevos_imputacion_automatica As String)
        Me.v_comprobante_ventas_nuevos_imputacion_automatica = comprobante_ventas_nuevos_imputacion_automatica
    End Sub

    Public Sub setcargar_producto_selector_facturacion(ByVal cargar_producto_selector_facturacion As String)
        Me.v_cargar_producto_selector_facturacion = cargar_producto_selector_facturacion
    End Sub

    Public Sub setautentificacion_requerida_smtp(ByVal autentificacion_requerida_smtp As String)
        Me.v_autentificacion_requerida_smtp = autentificacion_requerida_smtp
    End Sub

    ''' <summary>
    ''' The text is assigned exactly as passed; this setter does not encode, hash or otherwise
    ''' transform it.
    ''' </summary>
    Public Sub setcontrasena_smtp(ByVal contrasena_smtp As String)
        Me.v_contrasena_smtp = contrasena_smtp
    End Sub

    Public Sub setaplicar_recibos_a_comprobantes(ByVal aplicar_recibos_a_comprobantes As String)
        Me.v_aplicar_recibos_a_comprobantes = aplicar_recibos_a_comprobantes
    End Sub

    Public Sub setaplicar_pagos_a_comprobantes(ByVal aplicar_pagos_a_comprobantes As String)
        Me.v_aplicar_pagos_a_comprobantes = aplicar_pagos_a_comprobantes
    End Sub

    ''' <summary>
    ''' Each SMTP value, such as the account name, server, port and authentication flag, is written
    ''' by its own setter. None of them checks that the others have been set, so a partly filled
    ''' combination can be stored.
    ''' </summary>
    Public Sub setnombre_cuenta_smtp(ByVal nombre_cuenta_smtp As String)
        Me.v_nombre_cuenta_smtp = nombre_cuenta_smtp
    End Sub

    Public Sub setservidor_smtp(ByVal servidor_smtp As String)
        Me.v_servidor_smtp = servidor_smtp
    End Sub

    Public Sub setcuenta_correo(ByVal cuenta_correo As String)
        Me.v_cuenta_correo = cuenta_correo
    End Sub

    ''' <summary>
    ''' No numeric check is made, so a value like "5m" is stored as is.
    ''' </summary>
    Public Sub setfrecuencia_actualizacion_tareas(ByVal frecuencia_actualizacion_tareas As String)
        Me.v_frecuencia_actualizacion_tareas = frecuencia_actualizacion_tareas
    End Sub

    ''' <summary>
    ''' Leading zeros survive, because the value stays a String: "0001" is stored as "0001", not as
    ''' 1. The same holds for the other nro_suc setters that follow, each of which has its own
    ''' field.
    ''' </summary>
    Public Sub setnro_suc_factura(ByVal nro_suc_factura As String)
        Me.v_nro_suc_factura = nro_suc_factura
    End Sub

    Public Sub setnro_suc_remito(ByVal nro_suc_remito As String)
        Me.v_nro_suc_remito = nro_suc_remito
    End Sub

    Public Sub setnro_suc_remito_transito(ByVal nro_suc_remito_transito As String)
        Me.v_nro_suc_remito_transito = nro_suc_remito_transito
    End Sub

    Public Sub setnro_suc_pago(ByVal nro_suc_pago As String)
        Me.v_nro_suc_pago = nro_suc_pago
    End Sub

    Public Sub setnro_suc_recibo(ByVal nro_suc_recibo As String)
        Me.v_nro_suc_recibo = nro_suc_recibo
    End Sub

    ''' <summary>
    ''' The text is never parsed, so "0,01" and "0.01" are kept as two different stored values.
    ''' </summary>
    Public Sub setdiferencia_valida(ByVal diferencia_valida As String)
        Me.v_diferencia_valida = diferencia_valida
    End Sub

    ''' <summary>
    ''' Works like setfecha_tope: CDate parses the text with the current culture, then Format stores
    ''' it as year-month-day text. For example, "1/2/2010" is stored as "2010-02-01" under a
    ''' day-first culture but as "2010-01-02" under a month-first one. Unparseable text throws
    ''' before the assignment, so the field keeps its old value.
    ''' </summary>
    Public Sub setfec_ini_actividades(ByVal fec_ini_actividades As String)
        Me.v_fec_ini_actividades = Format(CDate(fec_ini_actividades), "yyyy-MM-dd")
    End Sub

    ''' <summary>
    ''' Each cant_copias setter, this one and the five after it, writes its own field with no
    ''' numeric check, so no copy count is shared between them.
    ''' </summary>
    Public Sub setcant_copias_factura(ByVal cant_copias_factura As String)
        Me.v_cant_copias_factura = cant_copias_factura
    End Sub

    Public Sub setcant_copias_remito(ByVal cant_copias_remito As String)
        Me.v_cant_copias_remito = cant_copias_remito
    End Sub

    Public Sub setcant_copias_remito_transito(ByVal cant_copias_remito_transito As String)
        Me.v_cant_copias_remito_transito = cant_copias_remito_transito
    End Sub

    Public Sub setcant_copias_pago(ByVal cant_copias_pago As String)
        Me.v_cant_copias_pago = cant_copias_pago
    End Sub

    Public Sub setcant_copias_recibo(ByVal cant_copias_recibo As String)
        Me.v_cant_copias_recibo = cant_copias_recibo
    End Sub

    Public Sub setcant_copias_comprobante_x(ByVal cant_copias_comprobante_x As String)
        Me.v_cant_copias_comprobante_x = cant_copias_comprobante_x
    End Sub

    ''' <summary>
    ''' The name is stored verbatim, with no trimming or case change.
    ''' </summary>
    Public Sub setrazon_social(ByVal razon_social As String)
        Me.v_razon_social = razon_social
    End Sub

    ''' <summary>
    ''' Stored as text, so separators stay as typed: input with dashes and the same digits without
    ''' dashes become two different stored values.
    ''' </summary>
    Public Sub setcuit_empresa(ByVal cuit_empresa As String)
        Me.v_cuit_empresa = cuit_empresa
    End Sub

    Public Sub setib_empresa(ByVal ib_empresa As String)
        Me.v_ib_empresa = ib_empresa
    End Sub

    Public Sub setcond_iva_empresa(ByVal cond_iva_empresa As String)
        Me.v_cond_iva_empresa = cond_iva_empresa
    End Sub

    Public Sub setdomicilio_empresa(ByVal domicilio_empresa As String)
        Me.v_domicilio_empresa = domicilio_empresa
    End Sub

    ''' <summary>
    ''' The value is not converted to an integer, so "2" and "2.0" are stored as different text, and
    ''' the field set by setcant_decimales_compras stays independent.
    ''' </summary>
    Public Sub setcant_decimales_resto(ByVal cant_decimales_resto As String)
        Me.v_cant_decimales_resto = cant_decimales_resto
    End Sub

    Public Sub setcant_decimales_compras(ByVal cant_decimales_compras As String)
        Me.v_cant_decimales_compras = cant_decimales_compras
    End Sub

    Public Sub setaplica_porcentaje_descuento_clientes(ByVal aplica_porcentaje_descuento_clientes As String)
        Me.v_aplica_porcentaje_descuento_clientes = aplica_porcentaje_descuento_clientes
    End Sub

    Public Sub setdireccion_correo_contador(ByVal direccion_correo_contador As String)
        Me.v_direccion_correo_contador = direccion_correo_contador
    End Sub

    Public Sub setimporte_unitario_neto(ByVal importe_unitario_neto As String)
        Me.v_importe_unitario_neto = importe_unitario_neto
    End Sub

    Public Sub setredondear_precios_productos(ByVal redondear_precios_productos As String)
        Me.v_redondear_precios_productos = redondear_precios_productos
    End Sub

    Public Sub setimporte_maximo_sin_doc(ByVal importe_maximo_sin_doc As String)
        Me.v_importe_maximo_sin_doc = importe_maximo_sin_doc
    End Sub

    ''' <summary>
    ''' Stored in its own field, separate from the one written by settls_habilitado and
    ''' setTLSHabilitado; setting one does not change the other.
    ''' </summary>
    Public Sub setSSLHabilitado(ByVal ssl_habilitado As String)
        Me.v_ssl_habilitado = ssl_habilitado
    End Sub

    ''' <summary>
    ''' The value is text only, with no numeric check, so a value like "30s" is stored unchanged.
    ''' </summary>
    Public Sub setTiempoEspera(ByVal tiempo_espera As String)
        Me.v_tiempo_espera = tiempo_espera
    End Sub

    ''' <summary>
    ''' The port is kept as text with no range check, so "0", "70000" or non-digits are accepted
    ''' even though valid TCP ports run from 0 to 65535.
    ''' </summary>
    Public Sub setPuertoSMTP(ByVal puerto_smtp As String)
        Me.v_puerto_smtp = puerto_smtp
    End Sub

    Public Sub setPreguntarSiActualizaCostoProductoEnCompras(ByVal preguntar_si_actualiza_costo_producto_en_compras As String)
        Me.v_preguntar_si_actualiza_costo_producto_en_compras = preguntar_si_actualiza_costo_producto_en_compras
    End Sub

    Public Sub setboton_alta_editar_producto_aceptar_predeterminado(ByVal boton_alta_editar_producto_aceptar_predeterminado As String)
        Me.v_boton_alta_editar_producto_aceptar_predeterminado = boton_alta_editar_producto_aceptar_predeterminado
    End Sub

    Public Sub setutilizar_solo_conceptos_estandares_en_ventas(ByVal utilizar_solo_conceptos_estandares_en_ventas As String)
        Me.v_utilizar_solo_conceptos_estandares_en_ventas = utilizar_solo_conceptos_estandares_en_ventas
    End Sub

    Public Sub setimprimir_recibos_cuando_se_crean(ByVal imprimir_recibos_cuando_se_crean As String)
        Me.v_imprimir_recibos_cuando_se_crean = imprimir_recibos_cuando_se_crean
    End Sub

    Public Sub setdiscontinuar_productos_con_stock_cero(ByVal discontinuar_productos_con_stock_cero As String)
        Me.v_discontinuar_productos_con_stock_cero = discontinuar_productos_con_stock_cero
    End Sub

    Public Sub setcero_iva_items_comprobante_x(ByVal cero_iva_items_comprobante_x As String)
        Me.v_cero_iva_items_comprobante_x = cero_iva_items_comprobante_x
    End Sub

    ''' <summary>
    ''' This field is separate from the one written by setrazon_social; setting one does not fill in
    ''' or change the other.
    ''' </summary>
    Public Sub setnombre_fantasia_empresa(ByVal nombre_fantasia_empresa As String)
        Me.v_nombre_fantasia_empresa = nombre_fantasia_empresa
    End Sub

    Public Sub setcantidad_items_impresion_reducida_comprobantes_ventas(ByVal cantidad_items_impresion_reducida_comprobantes_ventas As String)
        Me.v_cantidad_items_impresion_reducida_comprobantes_ventas = cantidad_items_impresion_reducida_comprobantes_ventas
    End Sub

    Public Sub setverificar_orden_compra_en_remito_venta(ByVal verificar_orden_compra_en_remito_venta As String)
        Me.v_verificar_orden_compra_en_remito_venta = verificar_orden_compra_en_remito_venta
    End Sub

    Public Sub setpedidos_remotos(ByVal pedidos_remotos As String)
        Me.v_pedidos_remotos = pedidos_remotos
    End Sub

    Public Sub setidentificarse_en_pedidos_remotos(ByVal identificarse_en_pedidos_remotos As String)
        Me.v_identificarse_en_pedidos_remotos = identificarse_en_pedidos_remotos
    End Sub

    Public Sub setobservaciones_remito_compra(ByVal observaciones_remito_compra As String)
        Me.v_observaciones_remito_compra = observaciones_remito_compra
    End Sub

    Public Sub setmantener_cantidad_facturador_en_uno(ByVal mantener_cantidad_facturador_en_uno As String)
        Me.v_mantener_cantidad_facturador_en_uno = mantener_cantidad_facturador_en_uno
    End Sub

    Public Sub setadmite_ordenes_produccion(ByVal admite_ordenes_produccion As String)
        Me.v_admite_ordenes_produccion = admite_ordenes_produccion
    End Sub

    Public Sub setactualizar_costos_formulas_automatico(ByVal actualizar_costos_formulas_automatico As String)
        Me.v_actualizar_costos_formulas_automatico = actualizar_costos_formulas_automatico
    End Sub

    Public Sub setpermitir_agrupamiento_stock(ByVal permitir_agrupamiento_stock As String)
        Me.v_permitir_agrupamiento_stock = permitir_agrupamiento_stock
    End Sub

    Public Sub setpreguntar_si_agrega_remito_transito_despues_de_venta(ByVal preguntar_si_agrega_remito_transito_despues_de_venta As String)
        Me.v_preguntar_si_agrega_remito_transito_despues_de_venta = preguntar_si_agrega_remito_transito_despues_de_venta
    End Sub

    Public Sub setcheckear_internet_mediante_ping(ByVal checkear_internet_mediante_ping As String)
        Me.v_checkear_internet_mediante_ping = checkear_internet_mediante_ping
    End Sub

    ''' <summary>
    ''' The obligar and verificar orden_compra setters, for remito venta and for cv, write four
    ''' separate fields, so enabling one of them does not enable any of the others.
    ''' </summary>
    Public Sub setobligar_orden_compra_en_remito_venta(ByVal obligar_orden_compra_en_remito_venta As String)
        Me.v_obligar_orden_compra_en_remito_venta = obligar_orden_compra_en_remito_venta
    End Sub

    Public Sub setobligar_orden_compra_en_cv(ByVal obligar_orden_compra_en_cv As String)
        Me.v_obligar_orden_compra_en_cv = obligar_orden_compra_en_cv
    End Sub

    Public Sub setverificar_orden_compra_en_cv(ByVal verificar_orden_compra_en_cv As String)
        Me.v_verificar_orden_compra_en_cv = verificar_orden_compra_en_cv
    End Sub

    Public Sub setmostrar_stock_en_kgs(ByVal mostrar_stock_en_kgs As String)
        Me.v_mostrar_stock_en_kgs = mostrar_stock_en_kgs
    End Sub

    Public Sub setmantener_datos_cheques_terceros(ByVal mantener_datos_cheques_terceros As String)
        Me.v_mantener_datos_cheques_terceros = mantener_datos_cheques_terceros
    End Sub

    Public Sub setadvertir_si_cambia_precio_producto_al_facturar(ByVal advertir_si_cambia_precio_producto_al_facturar As String)
        Me.v_advertir_si_cambia_precio_producto_al_facturar = advertir_si_cambia_precio_producto_al_facturar
    End Sub

    Public Sub setcerrar_ventana_imprimir_factura(ByVal cerrar_ventana_imprimir_factura As String)
        Me.v_cerrar_ventana_imprimir_factura = cerrar_ventana_imprimir_factura
    End Sub

    Public Sub setactualiza_numero_recibo_automatico(ByVal actualiza_numero_recibo_automatico As String)
        Me.v_actualiza_numero_recibo_automatico = actualiza_numero_recibo_automatico
    End Sub

    ''' <summary>
    ''' Kept as a String with no conversion or lookup, so any text, even one that is not a number,
    ''' is stored unchanged.
    ''' </summary>
    Public Sub setfk_id_moneda_alta_cv(ByVal fk_id_moneda_alta_cv As String)
        Me.v_fk_id_moneda_alta_cv = fk_id_moneda_alta_cv
    End Sub

    Public Sub setmostrar_saldo_dolares_cta_cte_clientes(ByVal mostrar_saldo_dolares_cta_cte_clientes As String)
        Me.v_mostrar_saldo_dolares_cta_cte_clientes = mostrar_saldo_dolares_cta_cte_clientes
    End Sub

    Public Sub setmostrar_nro_recibo_pda(ByVal mostrar_nro_recibo_pda As String)
        Me.v_mostrar_nro_recibo_pda = mostrar_nro_recibo_pda
    End Sub

    ''' <summary>
    ''' Like every setter here, it returns nothing and raises no event, so code that already read
    ''' the old value does not see the change until it reads the field again.
    ''' </summary>
    Public Sub sethabilitar_controles_de_facturacion_en_remitos_ventas(ByVal habilitar_controles_de_facturacion_en_remitos_ventas As String)
        Me.v_habilitar_controles_de_facturacion_en_remitos_ventas = habilitar_controles_de_facturacion_en_remitos_ventas
    End Sub

End Class
