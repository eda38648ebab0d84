' Reads individual settings from the configuracion_sistema table and returns each one as a String,
' with one function per column. Every function runs the same steps in order: it stores a new
' clsConectarPostgreSQL in the shared mdlClasesSistema.conPostgreSQL field, opens it, builds a
' SELECT in the shared query variable, runs it with consultas, checks estaVacio, reads the column
' with getCampo and then closes the connection. When no rows come back, each function returns a
' fixed default, which is "", "0", "1" or "False" depending on the setting. Numeric columns go
' through util.obtenerNumeroNoNulo and text or flag columns through util.obtenerValorNoNulo. The
' connection and the query text live in shared fields, so these calls must run one at a time.
Partial Public Class clsConfiguracionSistema


    ''' <summary>
    ''' Returns cant_copias_factura. In VB, assigning to the function name sets the return value
    ''' without leaving the function. Execution therefore still reaches closeConection after the If,
    ''' whichever branch ran.
    ''' </summary>
    Function getcant_copias_factura() As String
        ' The new object replaces whatever the shared field held. The steps below (consultas,
        ' estaVacio, getCampo, closeConection) all go through this same field. If another getter
        ' reassigned it before this one reached its close, the rest of this method would act on
        ' the other call's object.
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        ' Every getter in this class opens the connection with the same empty-string argument, so
        ' they all share one connection setup.
        mdlClasesSistema.conPostgreSQL.openConection("")

        ' The statement has no WHERE clause, so it selects the column from every row of
        ' configuracion_sistema. The value returned is whatever getCampo yields for that result
        ' set.
        query = "SELECT cant_copias_factura "
        query += "FROM configuracion_sistema "
        mdlClasesSistema.conPostgreSQL.consultas(query)
        ' estaVacio being True means the query returned no rows. In that case this getter returns
        ' "" rather than a number, so a caller that converts the result to an integer has to
        ' handle the empty string.
        If mdlClasesSistema.conPostgreSQL.estaVacio = True Then
            getcant_copias_factura = ""
        Else
            ' The raw field passes through util.obtenerNumeroNoNulo, and its result is converted
            ' to the String return type. This branch, not the "" default, decides what a row with
            ' a NULL column produces.
            getcant_copias_factura = util.obtenerNumeroNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("cant_copias_factura"))
        End If
        ' The close sits after the If, so it runs on both the empty and the non-empty path.
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Same sequence as getcant_copias_factura, reading cant_copias_remito, with "" as the result
    ''' when the table has no rows.
    ''' </summary>
    Function getcant_copias_remito() As String
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT cant_copias_remito "
        query += "FROM configuracion_sistema "
        mdlClasesSistema.conPostgreSQL.consultas(query)
        If mdlClasesSistema.conPostgreSQL.estaVacio = True Then
            getcant_copias_remito = ""
        Else
            ' The numeric wrapper is used here because the column holds a count.
            getcant_copias_remito = util.obtenerNumeroNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("cant_copias_remito"))
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Reads cant_copias_remito_transito. It is a separate column from cant_copias_remito, with its
    ''' own query and connection, and returns "" on an empty table.
    ''' </summary>
    Function getcant_copias_remito_transito() As String
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT cant_copias_remito_transito "
        query += "FROM configuracion_sistema "
        mdlClasesSistema.conPostgreSQL.consultas(query)
        If mdlClasesSistema.conPostgreSQL.estaVacio = True Then
            getcant_copias_remito_transito = ""
        Else
            getcant_copias_remito_transito = util.obtenerNumeroNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("cant_copias_remito_transito"))
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Reads cant_copias_pago with the same open, query, check, read, close order. An empty table
    ''' gives "".
    ''' </summary>
    Function getcant_copias_pago() As String
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT cant_copias_pago "
        query += "FROM configuracion_sistema "
        mdlClasesSistema.conPostgreSQL.consultas(query)
        If mdlClasesSistema.conPostgreSQL.estaVacio = True Then
            getcant_copias_pago = ""
        Else
            getcant_copias_pago = util.obtenerNumeroNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("cant_copias_pago"))
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Reads cant_copias_recibo. The blank line inside the body changes nothing: the query is still
    ''' two concatenated fragments, and the trailing space in "SELECT cant_copias_recibo " keeps the
    ''' column name separate from FROM.
    ''' </summary>
    Function getcant_copias_recibo() As String
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT cant_copias_recibo "
        query += "FROM configuracion_sistema "

        mdlClasesSistema.conPostgreSQL.consultas(query)
        If mdlClasesSistema.conPostgreSQL.estaVacio = True Then
            getcant_copias_recibo = ""
        Else
            getcant_copias_recibo = util.obtenerNumeroNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("cant_copias_recibo"))
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns cant_decimales_compras. Unlike the copy-count getters above, an empty table yields
    ''' "0". A caller that parses the result therefore gets zero decimals instead of a conversion
    ''' failure on "".
    ''' </summary>
    Function getcant_decimales_compras() As String
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT cant_decimales_compras "
        query += "FROM configuracion_sistema "

        mdlClasesSistema.conPostgreSQL.consultas(query)
        If mdlClasesSistema.conPostgreSQL.estaVacio = True Then
            ' The "0" fallback is a numeric string, so converting it with CInt gives 0.
            getcant_decimales_compras = "0"
        Else
            getcant_decimales_compras = util.obtenerNumeroNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("cant_decimales_compras"))
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns cant_copias_comprobante_x. It is the only getter in this class whose empty-table
    ''' fallback is "1".
    ''' </summary>
    Function getcant_copias_comprobante_x() As String
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT cant_copias_comprobante_x "
        query += "FROM configuracion_sistema "
        mdlClasesSistema.conPostgreSQL.consultas(query)
        If mdlClasesSistema.conPostgreSQL.estaVacio = True Then
            ' The fallback "1" is a literal string. A caller doing CInt on it gets 1 copy even
            ' when the table has no rows.
            getcant_copias_comprobante_x = "1"
        Else
            getcant_copias_comprobante_x = util.obtenerNumeroNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("cant_copias_comprobante_x"))
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns cant_decimales_resto. It follows the same "0" fallback rule as
    ''' getcant_decimales_compras, so both decimal settings parse cleanly when the table is empty.
    ''' </summary>
    Function getcant_decimales_resto() As String
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT cant_decimales_resto "
        query += "FROM configuracion_sistema "

        mdlClasesSistema.conPostgreSQL.consultas(query)
        If mdlClasesSistema.conPostgreSQL.estaVacio = True Then
            getcant_decimales_resto = "0"
        Else
            getcant_decimales_resto = util.obtenerNumeroNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("cant_decimales_resto"))
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns cant_items_factura, with "0" on an empty table. If the caller uses it as a limit, an
    ''' empty table therefore gives a limit of zero rather than an error.
    ''' </summary>
    Function getcant_items_factura() As String
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT cant_items_factura "
        query += "FROM configuracion_sistema "

        mdlClasesSistema.conPostgreSQL.consultas(query)
        If mdlClasesSistema.conPostgreSQL.estaVacio = True Then
            getcant_items_factura = "0"
        Else
            getcant_items_factura = util.obtenerNumeroNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("cant_items_factura"))
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns the text column observaciones_presupuesto. Text columns are read through
    ''' util.obtenerValorNoNulo rather than the numeric wrapper, and an empty table gives "".
    ''' </summary>
    Function getobservaciones_presupuesto() As String
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT observaciones_presupuesto "
        query += "FROM configuracion_sistema "

        mdlClasesSistema.conPostgreSQL.consultas(query)
        If mdlClasesSistema.conPostgreSQL.estaVacio = True Then
            getobservaciones_presupuesto = ""
        Else
            ' From here on, most getters use obtenerValorNoNulo, since the columns they read hold
            ' text or flags rather than counts.
            getobservaciones_presupuesto = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("observaciones_presupuesto"))
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns presupuesto_cambio_precios_sin_preguntar_si_esta_vencido. An empty table gives the
    ''' literal text "False", so a caller comparing the result to "True" or "False" always matches
    ''' one of them in that case.
    ''' </summary>
    Function getpresupuesto_cambio_precios_sin_preguntar_si_esta_vencido() As String
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT presupuesto_cambio_precios_sin_preguntar_si_esta_vencido "
        query += "FROM configuracion_sistema "

        mdlClasesSistema.conPostgreSQL.consultas(query)
        If mdlClasesSistema.conPostgreSQL.estaVacio = True Then
            ' This is the only flag getter before
            ' getrecibos_utilizar_saldos_sin_imputar_recibos_nuevos whose default is "False"
            ' rather than "".
            getpresupuesto_cambio_precios_sin_preguntar_si_esta_vencido = "False"
        Else
            getpresupuesto_cambio_precios_sin_preguntar_si_esta_vencido = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("presupuesto_cambio_precios_sin_preguntar_si_esta_vencido"))
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function


    ''' <summary>
    ''' Returns dias_venc_presupuesto. The value goes through the numeric wrapper, yet the
    ''' empty-table default is "" rather than "0". A caller doing date arithmetic with it, such as
    ''' adding the days to an issue date, must check for "" first.
    ''' </summary>
    Function getdias_venc_presupuesto() As String
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT dias_venc_presupuesto "
        query += "FROM configuracion_sistema "

        mdlClasesSistema.conPostgreSQL.consultas(query)
        If mdlClasesSistema.conPostgreSQL.estaVacio = True Then
            getdias_venc_presupuesto = ""
        Else
            ' When a row exists, the numeric wrapper decides the result. For example, a column
            ' holding 15 comes back as "15".
            getdias_venc_presupuesto = util.obtenerNumeroNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("dias_venc_presupuesto"))
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns the text column nota_presupuesto, or "" when the table has no rows.
    ''' </summary>
    Function getnota_presupuesto() As String
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT nota_presupuesto "
        query += "FROM configuracion_sistema "

        mdlClasesSistema.conPostgreSQL.consultas(query)
        If mdlClasesSistema.conPostgreSQL.estaVacio = True Then
            getnota_presupuesto = ""
        Else
            getnota_presupuesto = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("nota_presupuesto"))
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns pie_comprobante_venta as text through obtenerValorNoNulo, or "" on an empty table.
    ''' </summary>
    Function getpie_comprobante_venta() As String
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT pie_comprobante_venta "
        query += "FROM configuracion_sistema "

        mdlClasesSistema.conPostgreSQL.consultas(query)
        If mdlClasesSistema.conPostgreSQL.estaVacio = True Then
            getpie_comprobante_venta = ""
        Else
            getpie_comprobante_venta = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("pie_comprobante_venta"))
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns facturar_buscar_clientes_nombre_fantasia. On an empty table the result is "", which
    ''' equals neither "True" nor "False", so a caller testing for "True" treats that case as off.
    ''' </summary>
    Function getfacturar_buscar_clientes_nombre_fantasia() As String
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT facturar_buscar_clientes_nombre_fantasia "
        query += "FROM configuracion_sistema "

        mdlClasesSistema.conPostgreSQL.consultas(query)
        If mdlClasesSistema.conPostgreSQL.estaVacio = True Then
            getfacturar_buscar_clientes_nombre_fantasia = ""
        Else
            getfacturar_buscar_clientes_nombre_fantasia = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("facturar_buscar_clientes_nombre_fantasia"))
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns controlar_items_de_pedidos_al_remitar. It has a separate companion getter,
    ''' getcontrolar_items_de_pedidos_al_facturar, with its own query and connection.
    ''' </summary>
    Function getcontrolar_items_de_pedidos_al_remitar() As String
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT controlar_items_de_pedidos_al_remitar "
        query += "FROM configuracion_sistema "

        mdlClasesSistema.conPostgreSQL.consultas(query)
        If mdlClasesSistema.conPostgreSQL.estaVacio = True Then
            ' The "" default means an empty table reports this flag as neither set nor explicitly
            ' cleared.
            getcontrolar_items_de_pedidos_al_remitar = ""
        Else
            getcontrolar_items_de_pedidos_al_remitar = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("controlar_items_de_pedidos_al_remitar"))
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns controlar_items_de_pedidos_al_facturar, with "" on an empty table. Reading both this
    ''' flag and its remito companion costs two separate open, query and close cycles.
    ''' </summary>
    Function getcontrolar_items_de_pedidos_al_facturar() As String
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT controlar_items_de_pedidos_al_facturar "
        query += "FROM configuracion_sistema "

        mdlClasesSistema.conPostgreSQL.consultas(query)
        If mdlClasesSistema.conPostgreSQL.estaVacio = True Then
            getcontrolar_items_de_pedidos_al_facturar = ""
        Else
            getcontrolar_items_de_pedidos_al_facturar = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("controlar_items_de_pedidos_al_facturar"))
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns advertir_CUIT_en_AFIP_al_Facturar. The column name is written in mixed case and
    ''' unquoted, and it is passed to getCampo in the same spelling.
    ''' </summary>
    Function getadvertir_CUIT_en_AFIP_al_Facturar() As String
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT advertir_CUIT_en_AFIP_al_Facturar "
        query += "FROM configuracion_sistema "

        mdlClasesSistema.conPostgreSQL.consultas(query)
        If mdlClasesSistema.conPostgreSQL.estaVacio = True Then
            getadvertir_CUIT_en_AFIP_al_Facturar = ""
        Else
            ' getCampo receives the mixed-case name exactly as it appears in the SELECT.
            getadvertir_CUIT_en_AFIP_al_Facturar = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("advertir_CUIT_en_AFIP_al_Facturar"))
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns verificar_CUIT_en_AFIP_al_Facturar. It is a separate column from the advertir flag
    ''' above, read with its own connection, and an empty table gives "".
    ''' </summary>
    Function getverificar_CUIT_en_AFIP_al_Facturar() As String
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT verificar_CUIT_en_AFIP_al_Facturar "
        query += "FROM configuracion_sistema "

        mdlClasesSistema.conPostgreSQL.consultas(query)
        If mdlClasesSistema.conPostgreSQL.estaVacio = True Then
            getverificar_CUIT_en_AFIP_al_Facturar = ""
        Else
            getverificar_CUIT_en_AFIP_al_Facturar = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("verificar_CUIT_en_AFIP_al_Facturar"))
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns imprime_qr as text through obtenerValorNoNulo, or "" when the table has no rows.
    ''' </summary>
    Function getimprime_qr() As String
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT imprime_qr "
        query += "FROM configuracion_sistema "

        mdlClasesSistema.conPostgreSQL.consultas(query)
        If mdlClasesSistema.conPostgreSQL.estaVacio = True Then
            getimprime_qr = ""
        Else
            getimprime_qr = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("imprime_qr"))
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns utilizar_tls12 as stored text, or "" on an empty table. This method only reads the
    ''' setting; it changes nothing about the database connection it uses.
    ''' </summary>
    Function getutilizar_tls12() As String
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT utilizar_tls12 "
        query += "FROM configuracion_sistema "

        mdlClasesSistema.conPostgreSQL.consultas(query)
        If mdlClasesSistema.conPostgreSQL.estaVacio = True Then
            getutilizar_tls12 = ""
        Else
            getutilizar_tls12 = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("utilizar_tls12"))
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns afip_validacion_local, or "" on an empty table. It uses the same shared connection
    ''' field as the other getters, so it must not overlap with them.
    ''' </summary>
    Function getafip_validacion_local() As String
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT afip_validacion_local "
        query += "FROM configuracion_sistema "

        mdlClasesSistema.conPostgreSQL.consultas(query)
        If mdlClasesSistema.conPostgreSQL.estaVacio = True Then
            getafip_validacion_local = ""
        Else
            getafip_validacion_local = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("afip_validacion_local"))
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns facturar_remito_tomar_importe_seteado_en_remito, or "" when no rows exist.
    ''' </summary>
    Function getfacturar_remito_tomar_importe_seteado_en_remito() As String
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT facturar_remito_tomar_importe_seteado_en_remito "
        query += "FROM configuracion_sistema "

        mdlClasesSistema.conPostgreSQL.consultas(query)
        If mdlClasesSistema.conPostgreSQL.estaVacio = True Then
            getfacturar_remito_tomar_importe_seteado_en_remito = ""
        Else
            getfacturar_remito_tomar_importe_seteado_en_remito = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("facturar_remito_tomar_importe_seteado_en_remito"))
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns facturar_pedido_tomar_importe_seteado_en_pedido. It is the pedido counterpart of the
    ''' remito flag above, with the same "" default.
    ''' </summary>
    Function getfacturar_pedido_tomar_importe_seteado_en_pedido() As String
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT facturar_pedido_tomar_importe_seteado_en_pedido "
        query += "FROM configuracion_sistema "

        mdlClasesSistema.conPostgreSQL.consultas(query)
        If mdlClasesSistema.conPostgreSQL.estaVacio = True Then
            getfacturar_pedido_tomar_importe_seteado_en_pedido = ""
        Else
            getfacturar_pedido_tomar_importe_seteado_en_pedido = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("facturar_pedido_tomar_importe_seteado_en_pedido"))
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns pasar_pedido_facturado as text, or "" on an empty table.
    ''' </summary>
    Function getpasar_pedido_facturado() As String
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT pasar_pedido_facturado "
        query += "FROM configuracion_sistema "

        mdlClasesSistema.conPostgreSQL.consultas(query)
        If mdlClasesSistema.conPostgreSQL.estaVacio = True Then
            getpasar_pedido_facturado = ""
        Else
            getpasar_pedido_facturado = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("pasar_pedido_facturado"))
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns pedidos_remotos as text through obtenerValorNoNulo, or "" when the table has no
    ''' rows.
    ''' </summary>
    Function getpedidos_remotos() As String
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT pedidos_remotos "
        query += "FROM configuracion_sistema "

        mdlClasesSistema.conPostgreSQL.consultas(query)
        If mdlClasesSistema.conPostgreSQL.estaVacio = True Then
            getpedidos_remotos = ""
        Else
            getpedidos_remotos = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("pedidos_remotos"))
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns the text column observaciones_remito_compra, or "" on an empty table.
    ''' </summary>
    Function getobservaciones_remito_compra() As String
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT observaciones_remito_compra "
        query += "FROM configuracion_sistema "

        mdlClasesSistema.conPostgreSQL.consultas(query)
        If mdlClasesSistema.conPostgreSQL.estaVacio = True Then
            getobservaciones_remito_compra = ""
        Else
            getobservaciones_remito_compra = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("observaciones_remito_compra"))
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns mantener_cantidad_facturador_en_uno. Although the name suggests a quantity, the
    ''' column is read through obtenerValorNoNulo like the other flags, and an empty table gives "".
    ''' </summary>
    Function getmantener_cantidad_facturador_en_uno() As String
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT mantener_cantidad_facturador_en_uno "
        query += "FROM configuracion_sistema "

        mdlClasesSistema.conPostgreSQL.consultas(query)
        If mdlClasesSistema.conPostgreSQL.estaVacio = True Then
            getmantener_cantidad_facturador_en_uno = ""
        Else
            getmantener_cantidad_facturador_en_uno = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("mantener_cantidad_facturador_en_uno"))
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Returns recibos_nuevos_imputacion_automatica, or "" on an empty table. The query variable is
    ''' overwritten here, so the previous getter's statement does not carry over.
    ''' </summary>
    Function getrecibos_nuevos_imputacion_automatica() As String
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT recibos_nuevos_imputacion_automatica "
        query += "FROM configuracion_sistema "

        mdlClasesSistema.conPostgreSQL.consultas(query)
        If mdlClasesSistema.conPostgreSQL.estaVacio = True Then
            getrecibos_nuevos_imputacion_automatica = ""
        Else
            getrecibos_nuevos_imputacion_automatica = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("recibos_nuevos_imputacion_automatica"))
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Returns pagos_utilizar_saldos_sin_imputar_pagos_nuevos, or "" on an empty table. Its
    ''' receipts counterpart, getrecibos_utilizar_saldos_sin_imputar_recibos_nuevos, defaults to
    ''' "False" instead.
    ''' </summary>
    Function getpagos_utilizar_saldos_sin_imputar_pagos_nuevos() As String
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT pagos_utilizar_saldos_sin_imputar_pagos_nuevos "
        query += "FROM configuracion_sistema "

        mdlClasesSistema.conPostgreSQL.consultas(query)
        If mdlClasesSistema.conPostgreSQL.estaVacio = True Then
            getpagos_utilizar_saldos_sin_imputar_pagos_nuevos = ""
        Else
            getpagos_utilizar_saldos_sin_imputar_pagos_nuevos = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("pagos_utilizar_saldos_sin_imputar_pagos_nuevos"))
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns permitir_facturacion_por_lotes, or "" when the table has no rows.
    ''' </summary>
    Function getpermitir_facturacion_por_lotes() As String
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT permitir_facturacion_por_lotes "
        query += "FROM configuracion_sistema "

        mdlClasesSistema.conPostgreSQL.consultas(query)
        If mdlClasesSistema.conPostgreSQL.estaVacio = True Then
            getpermitir_facturacion_por_lotes = ""
        Else
            getpermitir_facturacion_por_lotes = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("permitir_facturacion_por_lotes"))
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns recibos_utilizar_saldos_sin_imputar_recibos_nuevos. From this getter to the end of
    ''' the class, every empty-table fallback is "False" rather than "".
    ''' </summary>
    Function getrecibos_utilizar_saldos_sin_imputar_recibos_nuevos() As String
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT recibos_utilizar_saldos_sin_imputar_recibos_nuevos "
        query += "FROM configuracion_sistema "

        mdlClasesSistema.conPostgreSQL.consultas(query)
        If mdlClasesSistema.conPostgreSQL.estaVacio = True Then
            ' Because the default is "False" rather than "", a caller comparing the result with
            ' "False" sees a match when the table is empty.
            getrecibos_utilizar_saldos_sin_imputar_recibos_nuevos = "False"
        Else
            getrecibos_utilizar_saldos_sin_imputar_recibos_nuevos = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("recibos_utilizar_saldos_sin_imputar_recibos_nuevos"))
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Returns admite_ordenes_produccion, with "False" on an empty table.
    ''' </summary>
    Function getadmite_ordenes_produccion() As String
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT admite_ordenes_produccion "
        query += "FROM configuracion_sistema "

        mdlClasesSistema.conPostgreSQL.consultas(query)
        If mdlClasesSistema.conPostgreSQL.estaVacio = True Then
            getadmite_ordenes_produccion = "False"
        Else
            getadmite_ordenes_produccion = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("admite_ordenes_produccion"))
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Returns actualizar_costos_formulas_automatico_en_producto_producido. It is a different
    ''' column from actualizar_costos_formulas_automatico below, and each has its own query.
    ''' </summary>
    Function getactualizar_costos_formulas_automatico_en_producto_producido() As String
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT actualizar_costos_formulas_automatico_en_producto_producido "
        query += "FROM configuracion_sistema "

        mdlClasesSistema.conPostgreSQL.consultas(query)
        If mdlClasesSistema.conPostgreSQL.estaVacio = True Then
            getactualizar_costos_formulas_automatico_en_producto_producido = "False"
        Else
            getactualizar_costos_formulas_automatico_en_producto_producido = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("actualizar_costos_formulas_automatico_en_producto_producido"))
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Returns actualizar_costos_formulas_automatico, with "False" on an empty table.
    ''' </summary>
    Function getactualizar_costos_formulas_automatico() As String
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT actualizar_costos_formulas_automatico "
        query += "FROM configuracion_sistema "

        mdlClasesSistema.conPostgreSQL.consultas(query)
        If mdlClasesSistema.conPostgreSQL.estaVacio = True Then
            getactualizar_costos_formulas_automatico = "False"
        Else
            getactualizar_costos_formulas_automatico = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("actualizar_costos_formulas_automatico"))
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Returns agregar_producto_doble_click_grilla_alta_venta as text, or "False" when no rows
    ''' exist.
    ''' </summary>
    Function getagregar_producto_doble_click_grilla_alta_venta() As String
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT agregar_producto_doble_click_grilla_alta_venta "
        query += "FROM configuracion_sistema "

        mdlClasesSistema.conPostgreSQL.consultas(query)
        If mdlClasesSistema.conPostgreSQL.estaVacio = True Then
            getagregar_producto_doble_click_grilla_alta_venta = "False"
        Else
            getagregar_producto_doble_click_grilla_alta_venta = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("agregar_producto_doble_click_grilla_alta_venta"))
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Returns utilizar_caja_preterminada_en_usuario exactly as spelled in the column name, both in
    ''' the SELECT and in getCampo. An empty table gives "False".
    ''' </summary>
    Function getutilizar_caja_preterminada_en_usuario() As String
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT utilizar_caja_preterminada_en_usuario "
        query += "FROM configuracion_sistema "

        mdlClasesSistema.conPostgreSQL.consultas(query)
        If mdlClasesSistema.conPostgreSQL.estaVacio = True Then
            getutilizar_caja_preterminada_en_usuario = "False"
        Else
            getutilizar_caja_preterminada_en_usuario = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("utilizar_caja_preterminada_en_usuario"))
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Returns mostrar_selector_actividades_facturador, or "False" on an empty table.
    ''' </summary>
    Function getmostrar_selector_actividades_facturador() As String
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT mostrar_selector_actividades_facturador "
        query += "FROM configuracion_sistema "

        mdlClasesSistema.conPostgreSQL.consultas(query)
        If mdlClasesSistema.conPostgreSQL.estaVacio = True Then
            getmostrar_selector_actividades_facturador = "False"
        Else
            getmostrar_selector_actividades_facturador = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("mostrar_selector_actividades_facturador"))
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Returns verificar_orden_compra_en_cv, or "False" on an empty table. Like every getter here,
    ''' it replaces the shared connection, runs one query and closes it before returning.
    ''' </summary>
    Function getverificar_orden_compra_en_cv() As String
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT verificar_orden_compra_en_cv "
        query += "FROM configuracion_sistema "

        mdlClasesSistema.conPostgreSQL.consultas(query)
        If mdlClasesSistema.conPostgreSQL.estaVacio = True Then
            getverificar_orden_compra_en_cv = "False"
        Else
            getverificar_orden_compra_en_cv = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("verificar_orden_compra_en_cv"))
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()

    End Function

End Class
