' Reads single settings from the configuracion_sistema table, with one public getter per column,
' and returns each stored value as a String. Every getter follows the same path. It puts a new
' connection object in the shared conPostgreSQL field and opens it. It writes its SELECT into the
' shared query field and runs it. If estaVacio reports no rows, it returns a hard-coded fallback;
' otherwise it returns the column read through getCampo and a util helper. The connection is
' closed only after the return value is assigned, and no getter depends on another having run
' first. Fallbacks differ: 20 of the 39 getters return "False", 16 return "", and one each returns
' "true", "True" or "1".
Partial Public Class clsConfiguracionSistema


#Region "Metodos Get de la clase"

    ''' <summary>
    ''' Assigns a new connection object to the class field conPostgreSQL, so any object left there
    ''' by an earlier getter is replaced rather than reused. The open, query, check and close steps
    ''' below all act on this new object.
    ''' </summary>
    Public Function geten_cuentas_imputacion_sumar_ctacte() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' The trailing space after the column name keeps it apart from FROM when the two pieces
        ' are joined. Without it the text would read "SELECT
        ' en_cuentas_imputacion_sumar_ctacteFROM configuracion_sistema ".
        Me.query = "SELECT en_cuentas_imputacion_sumar_ctacte "
        Me.query = Me.query & "FROM configuracion_sistema "
        conPostgreSQL.consultas(Me.query)

        ' estaVacio is checked right after consultas, so it reflects this query's result. When no
        ' row comes back, the method returns "False" instead of reading a field.
        If (conPostgreSQL.estaVacio) Then
            geten_cuentas_imputacion_sumar_ctacte = "False"
        Else
            ' Assigning to the function name sets the return value without leaving the function,
            ' so execution still continues to closeConection below.
            geten_cuentas_imputacion_sumar_ctacte = util.obtenerValorNoNulo(conPostgreSQL.getCampo("en_cuentas_imputacion_sumar_ctacte"))
        End If

        ' Runs on both branches because neither branch exits early, so the caller gets its value
        ' only after closeConection has been called.
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Same open, select, check and close sequence, here for ocultar_conceptos_en_ventas. An empty
    ''' table gives the String "False", not a Boolean.
    ''' </summary>
    Public Function getocultar_conceptos_en_ventas() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' Me.query is a class field, so after this call it holds this getter's SELECT until the
        ' next getter overwrites it.
        Me.query = "SELECT ocultar_conceptos_en_ventas "
        Me.query = Me.query & "FROM configuracion_sistema "
        conPostgreSQL.consultas(Me.query)

        If (conPostgreSQL.estaVacio) Then
            getocultar_conceptos_en_ventas = "False"
        Else
            getocultar_conceptos_en_ventas = util.obtenerValorNoNulo(conPostgreSQL.getCampo("ocultar_conceptos_en_ventas"))
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' The result is not converted to Boolean here, so the caller decides how to read both the
    ''' stored text and the "False" fallback.
    ''' </summary>
    Public Function getmostrar_columna_producto_sin_iva() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' No WHERE clause filters the table, so the value returned is whatever getCampo reads from
        ' the result of selecting this column over all of configuracion_sistema.
        Me.query = "SELECT mostrar_columna_producto_sin_iva "
        Me.query = Me.query & "FROM configuracion_sistema "
        conPostgreSQL.consultas(Me.query)

        If (conPostgreSQL.estaVacio) Then
            getmostrar_columna_producto_sin_iva = "False"
        Else
            getmostrar_columna_producto_sin_iva = util.obtenerValorNoNulo(conPostgreSQL.getCampo("mostrar_columna_producto_sin_iva"))
        End If

        conPostgreSQL.closeConection()
    End Function


    ''' <summary>
    ''' Each call opens and closes its own connection. Calling this getter and
    ''' getmostrar_stock_productos_remotos back to back therefore runs two separate connections and
    ''' two queries.
    ''' </summary>
    Public Function getmostrar_stock_detalle_productos_remotos() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Me.query = "SELECT mostrar_stock_detalle_productos_remotos "
        Me.query = Me.query & "FROM configuracion_sistema "
        conPostgreSQL.consultas(Me.query)

        If (conPostgreSQL.estaVacio) Then
            getmostrar_stock_detalle_productos_remotos = "False"
        Else
            getmostrar_stock_detalle_productos_remotos = util.obtenerValorNoNulo(conPostgreSQL.getCampo("mostrar_stock_detalle_productos_remotos"))
        End If

        conPostgreSQL.closeConection()
    End Function


    ''' <summary>
    ''' Reads a column separate from the one read by the getter above, and neither call uses the
    ''' other's result.
    ''' </summary>
    Public Function getmostrar_stock_productos_remotos() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Me.query = "SELECT mostrar_stock_productos_remotos "
        Me.query = Me.query & "FROM configuracion_sistema "
        conPostgreSQL.consultas(Me.query)

        If (conPostgreSQL.estaVacio) Then
            getmostrar_stock_productos_remotos = "False"
        Else
            getmostrar_stock_productos_remotos = util.obtenerValorNoNulo(conPostgreSQL.getCampo("mostrar_stock_productos_remotos"))
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Falls back to "False" on an empty table, like the other display settings above it.
    ''' </summary>
    Public Function getmostrar_imagenes_productos() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Me.query = "SELECT mostrar_imagenes_productos "
        Me.query = Me.query & "FROM configuracion_sistema "
        conPostgreSQL.consultas(Me.query)

        If (conPostgreSQL.estaVacio) Then
            getmostrar_imagenes_productos = "False"
        Else
            getmostrar_imagenes_productos = util.obtenerValorNoNulo(conPostgreSQL.getCampo("mostrar_imagenes_productos"))
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Reads mostrar_imagenes_productos_remotos with its own query, apart from
    ''' getmostrar_imagenes_productos, so the two columns are returned independently.
    ''' </summary>
    Public Function getmostrar_imagenes_productos_remotos() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Me.query = "SELECT mostrar_imagenes_productos_remotos "
        Me.query = Me.query & "FROM configuracion_sistema "
        conPostgreSQL.consultas(Me.query)

        If (conPostgreSQL.estaVacio) Then
            getmostrar_imagenes_productos_remotos = "False"
        Else
            getmostrar_imagenes_productos_remotos = util.obtenerValorNoNulo(conPostgreSQL.getCampo("mostrar_imagenes_productos_remotos"))
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' A caller converting this result with CBool gets False from the "False" fallback, because
    ''' CBool accepts the text "False" in any letter case.
    ''' </summary>
    Public Function getpreguntar_si_agrega_remito_transito_despues_de_venta() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Me.query = "SELECT preguntar_si_agrega_remito_transito_despues_de_venta "
        Me.query = Me.query & "FROM configuracion_sistema "
        conPostgreSQL.consultas(Me.query)

        If (conPostgreSQL.estaVacio) Then
            getpreguntar_si_agrega_remito_transito_despues_de_venta = "False"
        Else
            getpreguntar_si_agrega_remito_transito_despues_de_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("preguntar_si_agrega_remito_transito_despues_de_venta"))
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' When estaVacio is true this also returns "False"; the query text differs from its neighbours
    ''' only in the column named.
    ''' </summary>
    Public Function getsolo_imprimir_primer_pagina_nc() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Me.query = "SELECT solo_imprimir_primer_pagina_nc "
        Me.query = Me.query & "FROM configuracion_sistema "
        conPostgreSQL.consultas(Me.query)

        If (conPostgreSQL.estaVacio) Then
            getsolo_imprimir_primer_pagina_nc = "False"
        Else
            getsolo_imprimir_primer_pagina_nc = util.obtenerValorNoNulo(conPostgreSQL.getCampo("solo_imprimir_primer_pagina_nc"))
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Reads agregar_iva_costo_producto_utilidad_bruta, a column separate from the one read by
    ''' getagregar_iva_costo_producto_listado_stock below, so each value is fetched on its own.
    ''' </summary>
    Public Function getagregar_iva_costo_producto_utilidad_bruta() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Me.query = "SELECT agregar_iva_costo_producto_utilidad_bruta "
        Me.query = Me.query & "FROM configuracion_sistema "
        conPostgreSQL.consultas(Me.query)

        If (conPostgreSQL.estaVacio) Then
            getagregar_iva_costo_producto_utilidad_bruta = "False"
        Else
            getagregar_iva_costo_producto_utilidad_bruta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("agregar_iva_costo_producto_utilidad_bruta"))
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Worked case: with no rows the method returns "False" without calling getCampo. With a row it
    ''' returns the text util.obtenerValorNoNulo gives for agregar_iva_costo_producto_listado_stock.
    ''' </summary>
    Public Function getagregar_iva_costo_producto_listado_stock() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Me.query = "SELECT agregar_iva_costo_producto_listado_stock "
        Me.query = Me.query & "FROM configuracion_sistema "
        conPostgreSQL.consultas(Me.query)

        If (conPostgreSQL.estaVacio) Then
            getagregar_iva_costo_producto_listado_stock = "False"
        Else
            getagregar_iva_costo_producto_listado_stock = util.obtenerValorNoNulo(conPostgreSQL.getCampo("agregar_iva_costo_producto_listado_stock"))
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Opens its own connection rather than reusing one from a previous getter, since every getter
    ''' ends by calling closeConection on its object.
    ''' </summary>
    Public Function getresaltar_productos_en_promocion() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Me.query = "SELECT resaltar_productos_en_promocion "
        Me.query = Me.query & "FROM configuracion_sistema "
        conPostgreSQL.consultas(Me.query)

        If (conPostgreSQL.estaVacio) Then
            getresaltar_productos_en_promocion = "False"
        Else
            getresaltar_productos_en_promocion = util.obtenerValorNoNulo(conPostgreSQL.getCampo("resaltar_productos_en_promocion"))
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Unlike most getters here, an empty table yields the lowercase text "true", so a missing row
    ''' reads as true rather than false. CBool and Boolean.Parse ignore case, but an exact
    ''' comparison with "True" would not match it.
    ''' </summary>
    Public Function getpermitir_facturacion_productos_sin_stock() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Me.query = "SELECT permitir_facturacion_productos_sin_stock "
        Me.query = Me.query & "FROM configuracion_sistema "
        conPostgreSQL.consultas(Me.query)

        If (conPostgreSQL.estaVacio) Then
            getpermitir_facturacion_productos_sin_stock = "true"
        Else
            getpermitir_facturacion_productos_sin_stock = util.obtenerValorNoNulo(conPostgreSQL.getCampo("permitir_facturacion_productos_sin_stock"))
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Falls back to "False". Among the flag getters, only
    ''' getpermitir_facturacion_productos_sin_stock and getpredeterminar_tab_productos_en_cv fall
    ''' back to a true value.
    ''' </summary>
    Public Function getconceptos_unitario_final_no_aplica() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Me.query = "SELECT conceptos_unitario_final_no_aplica "
        Me.query = Me.query & "FROM configuracion_sistema "
        conPostgreSQL.consultas(Me.query)

        If (conPostgreSQL.estaVacio) Then
            getconceptos_unitario_final_no_aplica = "False"
        Else
            getconceptos_unitario_final_no_aplica = util.obtenerValorNoNulo(conPostgreSQL.getCampo("conceptos_unitario_final_no_aplica"))
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Falls back to "False", while gethabilitar_busqueda_incremental further down falls back to ""
    ''' instead.
    ''' </summary>
    Public Function gethabilitar_busqueda_rapida_productos() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Me.query = "SELECT habilitar_busqueda_rapida_productos "
        Me.query = Me.query & "FROM configuracion_sistema "
        conPostgreSQL.consultas(Me.query)

        If (conPostgreSQL.estaVacio) Then
            gethabilitar_busqueda_rapida_productos = "False"
        Else
            gethabilitar_busqueda_rapida_productos = util.obtenerValorNoNulo(conPostgreSQL.getCampo("habilitar_busqueda_rapida_productos"))
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' The String result must be converted before it is used as a condition; the "False" fallback
    ''' converts to False with CBool.
    ''' </summary>
    Public Function getpermitir_agrupamiento_stock() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Me.query = "SELECT permitir_agrupamiento_stock "
        Me.query = Me.query & "FROM configuracion_sistema "
        conPostgreSQL.consultas(Me.query)

        If (conPostgreSQL.estaVacio) Then
            getpermitir_agrupamiento_stock = "False"
        Else
            getpermitir_agrupamiento_stock = util.obtenerValorNoNulo(conPostgreSQL.getCampo("permitir_agrupamiento_stock"))
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Both the fallback and the stored value come back through the same String return, so the
    ''' caller cannot tell which branch produced "False".
    ''' </summary>
    Public Function getpedir_clave_nc_importe_producto_mayor() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Me.query = "SELECT pedir_clave_nc_importe_producto_mayor "
        Me.query = Me.query & "FROM configuracion_sistema "
        conPostgreSQL.consultas(Me.query)

        If (conPostgreSQL.estaVacio) Then
            getpedir_clave_nc_importe_producto_mayor = "False"
        Else
            getpedir_clave_nc_importe_producto_mayor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("pedir_clave_nc_importe_producto_mayor"))
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' getCampo reads the field by name, so the name passed there must match the name in the SELECT
    ''' list above.
    ''' </summary>
    Public Function getrecibos_detalla_items_cv() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Me.query = "SELECT recibos_detalla_items_cv "
        Me.query = Me.query & "FROM configuracion_sistema "
        conPostgreSQL.consultas(Me.query)

        If (conPostgreSQL.estaVacio) Then
            getrecibos_detalla_items_cv = "False"
        Else
            getrecibos_detalla_items_cv = util.obtenerValorNoNulo(conPostgreSQL.getCampo("recibos_detalla_items_cv"))
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' The column name appears twice, in the SELECT and in getCampo. Renaming it means changing
    ''' both, or getCampo will ask for a field the query did not return.
    ''' </summary>
    Public Function getllevar_columna_obs_productos_mas_cerca() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Me.query = "SELECT llevar_columna_obs_productos_mas_cerca "
        Me.query = Me.query & "FROM configuracion_sistema "
        conPostgreSQL.consultas(Me.query)

        If (conPostgreSQL.estaVacio) Then
            getllevar_columna_obs_productos_mas_cerca = "False"
        Else
            getllevar_columna_obs_productos_mas_cerca = util.obtenerValorNoNulo(conPostgreSQL.getCampo("llevar_columna_obs_productos_mas_cerca"))
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Falls back to "False" when the table holds no rows.
    ''' </summary>
    Public Function getpreguntar_conserva_datos_alta_compra() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Me.query = "SELECT preguntar_conserva_datos_alta_compra "
        Me.query = Me.query & "FROM configuracion_sistema "
        conPostgreSQL.consultas(Me.query)

        If (conPostgreSQL.estaVacio) Then
            getpreguntar_conserva_datos_alta_compra = "False"
        Else
            getpreguntar_conserva_datos_alta_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("preguntar_conserva_datos_alta_compra"))
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' This is the last getter in the region whose empty-table fallback is "False".
    ''' </summary>
    Public Function getenviar_por_email_recibos_cuando_se_crean() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Me.query = "SELECT enviar_por_email_recibos_cuando_se_crean "
        Me.query = Me.query & "FROM configuracion_sistema "
        conPostgreSQL.consultas(Me.query)

        If (conPostgreSQL.estaVacio) Then
            getenviar_por_email_recibos_cuando_se_crean = "False"
        Else
            getenviar_por_email_recibos_cuando_se_crean = util.obtenerValorNoNulo(conPostgreSQL.getCampo("enviar_por_email_recibos_cuando_se_crean"))
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Reads a numeric column but still returns a String. An empty table gives "1"; otherwise the
    ''' value goes through util.obtenerNumeroNoNulo instead of obtenerValorNoNulo, and this is the
    ''' only getter here that uses that helper.
    ''' </summary>
    Public Function getfk_id_concepto_incluido() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Me.query = "SELECT fk_id_concepto_incluido "
        Me.query = Me.query & "FROM configuracion_sistema "
        conPostgreSQL.consultas(Me.query)

        If (conPostgreSQL.estaVacio) Then
            getfk_id_concepto_incluido = "1"
        Else
            ' Worked case: with no rows the caller gets "1". With a row, the text comes from
            ' obtenerNumeroNoNulo applied to the stored value, and the declared return type is
            ' String either way.
            getfk_id_concepto_incluido = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_concepto_incluido"))
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Reads a text setting rather than a flag. It returns "" when the table has no rows, so the
    ''' caller gets text from both branches.
    ''' </summary>
    Public Function gettitulo_al_enviar_correos_electronicos_raz_soc() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Me.query = "SELECT titulo_al_enviar_correos_electronicos_raz_soc "
        Me.query = Me.query & "FROM configuracion_sistema "
        conPostgreSQL.consultas(Me.query)

        If (conPostgreSQL.estaVacio) Then
            gettitulo_al_enviar_correos_electronicos_raz_soc = ""
        Else
            gettitulo_al_enviar_correos_electronicos_raz_soc = util.obtenerValorNoNulo(conPostgreSQL.getCampo("titulo_al_enviar_correos_electronicos_raz_soc"))
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' From here on, most flag getters fall back to "" rather than "False". CBool("") and
    ''' Boolean.Parse("") both throw, so callers that convert the result must handle the empty text
    ''' first.
    ''' </summary>
    Public Function getsolo_facturar_iva_veintiuno() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Me.query = "SELECT solo_facturar_iva_veintiuno "
        Me.query = Me.query & "FROM configuracion_sistema "
        conPostgreSQL.consultas(Me.query)

        If (conPostgreSQL.estaVacio) Then
            getsolo_facturar_iva_veintiuno = ""
        Else
            getsolo_facturar_iva_veintiuno = util.obtenerValorNoNulo(conPostgreSQL.getCampo("solo_facturar_iva_veintiuno"))
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Has the same empty-string fallback as the neighbouring solo_facturar_iva_* getters, each of
    ''' which reads its own column with its own query.
    ''' </summary>
    Public Function getsolo_facturar_iva_estandar() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Me.query = "SELECT solo_facturar_iva_estandar "
        Me.query = Me.query & "FROM configuracion_sistema "
        conPostgreSQL.consultas(Me.query)

        If (conPostgreSQL.estaVacio) Then
            getsolo_facturar_iva_estandar = ""
        Else
            getsolo_facturar_iva_estandar = util.obtenerValorNoNulo(conPostgreSQL.getCampo("solo_facturar_iva_estandar"))
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Worked case: on an empty table this returns "", and a caller doing CBool on it raises
    ''' InvalidCastException, whereas the earlier getters returning "False" would yield False.
    ''' </summary>
    Public Function getsolo_facturar_iva_cero() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Me.query = "SELECT solo_facturar_iva_cero "
        Me.query = Me.query & "FROM configuracion_sistema "
        conPostgreSQL.consultas(Me.query)

        If (conPostgreSQL.estaVacio) Then
            getsolo_facturar_iva_cero = ""
        Else
            getsolo_facturar_iva_cero = util.obtenerValorNoNulo(conPostgreSQL.getCampo("solo_facturar_iva_cero"))
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Reads validar_items_facturas_ventas_iva_veintiuno, a column distinct from
    ''' solo_facturar_iva_veintiuno above; the two are fetched by separate queries and connections.
    ''' </summary>
    Public Function getvalidar_items_facturas_ventas_iva_veintiuno() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Me.query = "SELECT validar_items_facturas_ventas_iva_veintiuno "
        Me.query = Me.query & "FROM configuracion_sistema "
        conPostgreSQL.consultas(Me.query)

        If (conPostgreSQL.estaVacio) Then
            getvalidar_items_facturas_ventas_iva_veintiuno = ""
        Else
            getvalidar_items_facturas_ventas_iva_veintiuno = util.obtenerValorNoNulo(conPostgreSQL.getCampo("validar_items_facturas_ventas_iva_veintiuno"))
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Falls back to "", so a caller that treats a missing row as false must check for the empty
    ''' text explicitly.
    ''' </summary>
    Public Function gethabilitar_busqueda_incremental() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Me.query = "SELECT habilitar_busqueda_incremental "
        Me.query = Me.query & "FROM configuracion_sistema "
        conPostgreSQL.consultas(Me.query)

        If (conPostgreSQL.estaVacio) Then
            gethabilitar_busqueda_incremental = ""
        Else
            gethabilitar_busqueda_incremental = util.obtenerValorNoNulo(conPostgreSQL.getCampo("habilitar_busqueda_incremental"))
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Builds the SELECT from two concatenated pieces stored in Me.query before running it, the
    ''' same two-step build every getter here uses.
    ''' </summary>
    Public Function getpreguntar_si_elimina_remitos_compra() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Me.query = "SELECT preguntar_si_elimina_remitos_compra "
        Me.query = Me.query & "FROM configuracion_sistema "
        conPostgreSQL.consultas(Me.query)

        If (conPostgreSQL.estaVacio) Then
            getpreguntar_si_elimina_remitos_compra = ""
        Else
            getpreguntar_si_elimina_remitos_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("preguntar_si_elimina_remitos_compra"))
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Falls back to "True" with a capital T, unlike the lowercase "true" from
    ''' getpermitir_facturacion_productos_sin_stock. Case-insensitive conversions treat both alike;
    ''' exact string comparisons do not.
    ''' </summary>
    Public Function getpredeterminar_tab_productos_en_cv() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Me.query = "SELECT predeterminar_tab_productos_en_cv "
        Me.query = Me.query & "FROM configuracion_sistema "
        conPostgreSQL.consultas(Me.query)

        If (conPostgreSQL.estaVacio) Then
            getpredeterminar_tab_productos_en_cv = "True"
        Else
            getpredeterminar_tab_productos_en_cv = util.obtenerValorNoNulo(conPostgreSQL.getCampo("predeterminar_tab_productos_en_cv"))
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' The empty-table result "" is passed to callers unchanged, with no conversion.
    ''' </summary>
    Public Function getutilizar_marcas_rubros_en_pedidos_remotos() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Me.query = "SELECT utilizar_marcas_rubros_en_pedidos_remotos "
        Me.query = Me.query & "FROM configuracion_sistema "
        conPostgreSQL.consultas(Me.query)

        If (conPostgreSQL.estaVacio) Then
            getutilizar_marcas_rubros_en_pedidos_remotos = ""
        Else
            getutilizar_marcas_rubros_en_pedidos_remotos = util.obtenerValorNoNulo(conPostgreSQL.getCampo("utilizar_marcas_rubros_en_pedidos_remotos"))
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Each getter ends by calling closeConection, so calling this right after the previous getter
    ''' opens a new connection again rather than sharing one.
    ''' </summary>
    Public Function getidentificarse_en_pedidos_remotos() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Me.query = "SELECT identificarse_en_pedidos_remotos "
        Me.query = Me.query & "FROM configuracion_sistema "
        conPostgreSQL.consultas(Me.query)

        If (conPostgreSQL.estaVacio) Then
            getidentificarse_en_pedidos_remotos = ""
        Else
            getidentificarse_en_pedidos_remotos = util.obtenerValorNoNulo(conPostgreSQL.getCampo("identificarse_en_pedidos_remotos"))
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Reads descuenta_stock_remitos as text with a "" fallback; what the value means for stock is
    ''' left entirely to the caller.
    ''' </summary>
    Public Function getdescuenta_stock_remitos() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Me.query = "SELECT descuenta_stock_remitos "
        Me.query = Me.query & "FROM configuracion_sistema "
        conPostgreSQL.consultas(Me.query)

        If (conPostgreSQL.estaVacio) Then
            getdescuenta_stock_remitos = ""
        Else
            getdescuenta_stock_remitos = util.obtenerValorNoNulo(conPostgreSQL.getCampo("descuenta_stock_remitos"))
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Reads suma_stock_facturas_compras with its own query, apart from descuenta_stock_facturas
    ''' below, so the two columns can hold different values.
    ''' </summary>
    Public Function getsuma_stock_facturas_compras() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Me.query = "SELECT suma_stock_facturas_compras "
        Me.query = Me.query & "FROM configuracion_sistema "
        conPostgreSQL.consultas(Me.query)

        If (conPostgreSQL.estaVacio) Then
            getsuma_stock_facturas_compras = ""
        Else
            getsuma_stock_facturas_compras = util.obtenerValorNoNulo(conPostgreSQL.getCampo("suma_stock_facturas_compras"))
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' estaVacio is checked before getCampo, so no field is read from an empty result; the ""
    ''' fallback is returned instead.
    ''' </summary>
    Public Function getdescuenta_stock_facturas() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Me.query = "SELECT descuenta_stock_facturas "
        Me.query = Me.query & "FROM configuracion_sistema "
        conPostgreSQL.consultas(Me.query)

        If (conPostgreSQL.estaVacio) Then
            getdescuenta_stock_facturas = ""
        Else
            getdescuenta_stock_facturas = util.obtenerValorNoNulo(conPostgreSQL.getCampo("descuenta_stock_facturas"))
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Reads genera_asientos_contables. getgenera_asientos_contables_ctacte below reads a separate
    ''' column, so the two values are fetched and returned independently.
    ''' </summary>
    Public Function getgenera_asientos_contables() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Me.query = "SELECT genera_asientos_contables "
        Me.query = Me.query & "FROM configuracion_sistema "
        conPostgreSQL.consultas(Me.query)

        If (conPostgreSQL.estaVacio) Then
            getgenera_asientos_contables = ""
        Else
            getgenera_asientos_contables = util.obtenerValorNoNulo(conPostgreSQL.getCampo("genera_asientos_contables"))
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Worked case: a table with no rows makes both this getter and the one above return "", so
    ''' callers see the same empty text from each.
    ''' </summary>
    Public Function getgenera_asientos_contables_ctacte() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Me.query = "SELECT genera_asientos_contables_ctacte "
        Me.query = Me.query & "FROM configuracion_sistema "
        conPostgreSQL.consultas(Me.query)

        If (conPostgreSQL.estaVacio) Then
            getgenera_asientos_contables_ctacte = ""
        Else
            getgenera_asientos_contables_ctacte = util.obtenerValorNoNulo(conPostgreSQL.getCampo("genera_asientos_contables_ctacte"))
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns cbu_fce as stored text passed through util.obtenerValorNoNulo, or "" when the table
    ''' is empty; this method checks nothing about the value's content.
    ''' </summary>
    Public Function getcbu_fce() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Me.query = "SELECT cbu_fce "
        Me.query = Me.query & "FROM configuracion_sistema "
        conPostgreSQL.consultas(Me.query)

        If (conPostgreSQL.estaVacio) Then
            getcbu_fce = ""
        Else
            getcbu_fce = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cbu_fce"))
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Last getter in the region. Like every method here, it leaves conPostgreSQL holding the
    ''' object it just called closeConection on, and Me.query holding its SELECT.
    ''' </summary>
    Public Function getalias_cbu_fce() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Me.query = "SELECT alias_cbu_fce "
        Me.query = Me.query & "FROM configuracion_sistema "
        conPostgreSQL.consultas(Me.query)

        If (conPostgreSQL.estaVacio) Then
            getalias_cbu_fce = ""
        Else
            getalias_cbu_fce = util.obtenerValorNoNulo(conPostgreSQL.getCampo("alias_cbu_fce"))
        End If

        conPostgreSQL.closeConection()
    End Function

#End Region

End Class
