Imports ClasesConexionGestionIntegral

''' <summary>
''' Holds one operator record from the operarios table as string fields and moves it to and from
''' PostgreSQL through the conPostgreSQL connection object. Callers fill the fields with the set
''' methods, or load them with getOperario, then call guardarOperario to insert or
''' actualizarOperario to update. Both of those convert the flag strings with CBool and the id and
''' branch strings with CInt only when they build the query. Every database method creates a new
''' connection object, opens it, builds its SQL by concatenation with single quotes doubled by
''' escaparTexto, runs the statement and closes the connection. The login and duplicate checks
''' return a Boolean and leave a message in MensajedeError, which stays until limpiarMensajedeError
''' is called; some of them also store the matched id in v_id_operario.
''' </summary>
Public Class clsOperario


    '''SENTENCIAS COMUNES SQL
    Dim query As String '''Para el manejo de las sentencias sql
    ''' <summary>
    ''' Supplies obtenerValorNoNulo and obtenerNumeroNoNulo, which getOperario and the login and
    ''' duplicate checks apply to the columns they read back.
    ''' </summary>
    Dim util As New clsUtilidades
    ''' <summary>
    ''' Set only when a check or the password update fails. No method here clears it except
    ''' limpiarMensajedeError, so a caller should clear it before an operation whose message it will
    ''' read, or an older message may still be there.
    ''' </summary>
    Dim MensajedeError As String
    ''' <summary>
    ''' Filled by setid_operario, getOperario, validarOperario, validarOperarioEsHabilitado and
    ''' esOperarioRepetido. The save, update and delete methods take the id as a parameter instead
    ''' of reading this field, and nuevoOperario leaves it untouched.
    ''' </summary>
    Dim v_id_operario As String
    Dim v_des_operario As String
    Dim v_nombre_usuario As String
    Dim v_contrasena_usuario As String
    ''' <summary>
    ''' This and every flag field below are held as text. guardarOperario and actualizarOperario
    ''' pass them through CBool, so each must be a string CBool accepts, such as "True", "False",
    ''' "1" or "0". An empty string makes CBool raise InvalidCastException.
    ''' </summary>
    Dim v_habilitado As String
    Dim v_permitir_modificar_precios As String
    Dim v_permitir_editar_costos_productos_abm As String
    Dim v_permitir_ver_costos_stock As String
    Dim v_permitir_eliminar_costos_productos As String
    Dim v_permitir_realizar_transferencias_entre_cajas As String
    Dim v_permitir_adm_cv_cta_cte As String
    Dim v_permitir_adm_cv_stock As String
    Dim v_permitir_eliminar_factura_electronica As String
    Dim v_permitir_cambiar_lista_precios_en_facturador As String

    Dim v_mostrar_imagenes_productos_predeterminado As String
    Dim v_mostrar_total_facturacion As String
    Dim v_mostrar_disponibilidad_total As String

    Dim v_limitar_caja_desposito_punto_venta_local As String
    ''' <summary>
    ''' These three hold numbers as text and go through CInt when written. They must parse as
    ''' integers, and an empty or non-numeric string raises an exception before any SQL is sent.
    ''' </summary>
    Dim v_fk_id_caja As String
    Dim v_fk_id_deposito As String
    Dim v_nro_sucursal As String
    Dim v_mail_usuario As String
    Dim v_contacto_usuario As String
    Dim v_contrasena_mail_usuario As String


    Dim v_utilizar_mail_usuario_para_envio As String


    Dim v_agregar_lista_usuarios_en_facturador As String


    ''' <summary>
    ''' Doubles every single quote so the value can sit inside a SQL string literal. For example,
    ''' O'Neil becomes O''Neil, which PostgreSQL stores as O'Neil. Every text column in this class
    ''' goes through it, while flags and numbers are converted with CBool and CInt instead.
    ''' </summary>
    Private Function escaparTexto(ByVal valor As String) As String
        escaparTexto = Replace(valor, "'", "''")
    End Function


    ''' <summary>
    ''' Resets every field except v_id_operario to an empty string. Because the save and update
    ''' methods apply CBool and CInt to these fields, each flag and number must be set again after
    ''' this call. Otherwise guardarOperario or actualizarOperario throws on the conversion.
    ''' </summary>
    Public Sub nuevoOperario()

        v_permitir_adm_cv_stock = ""
        v_agregar_lista_usuarios_en_facturador = ""
        v_contacto_usuario = ""

        v_permitir_cambiar_lista_precios_en_facturador = ""

        v_permitir_editar_costos_productos_abm = ""

        v_mostrar_disponibilidad_total = ""
        v_mostrar_total_facturacion = ""
        v_mostrar_imagenes_productos_predeterminado = ""

        v_utilizar_mail_usuario_para_envio = ""

        v_des_operario = ""
        v_nombre_usuario = ""
        v_contrasena_usuario = ""
        v_permitir_modificar_precios = ""
        v_permitir_ver_costos_stock = ""
        v_habilitado = ""
        v_permitir_eliminar_costos_productos = ""
        v_limitar_caja_desposito_punto_venta_local = ""
        v_permitir_adm_cv_cta_cte = ""
        v_permitir_eliminar_factura_electronica = ""
        v_fk_id_caja = ""
        v_fk_id_deposito = ""
        v_nro_sucursal = ""
        v_permitir_realizar_transferencias_entre_cajas = ""
        v_mail_usuario = ""
        v_contrasena_mail_usuario = ""

    End Sub


    ''' <summary>
    ''' Inserts a new row from the current fields and returns the Boolean from insercion.
    ''' id_operario is not in the column list, so the database assigns it, and this method does not
    ''' read it back into v_id_operario. It sets no MensajedeError on failure.
    ''' </summary>
    Public Function guardarOperario() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "INSERT INTO operarios "
        query += "(des_operario, "
        query += "nombre_usuario, "
        query += "contacto_usuario, "
        query += "habilitado, "
        query += "permitir_eliminar_costos_productos, "
        query += "permitir_adm_cv_cta_cte, "
        query += "permitir_adm_cv_stock, "
        query += "permitir_modificar_precios, "
        query += "permitir_editar_costos_productos_abm, "
        query += "permitir_ver_costos_stock, "
        query += "permitir_realizar_transferencias_entre_cajas, "
        query += "permitir_eliminar_factura_electronica, "
        query += "permitir_cambiar_lista_precios_en_facturador, "
        query += "mostrar_imagenes_productos_predeterminado, "

        query += "mostrar_total_facturacion , "
        query += "mostrar_disponibilidad_total, "

        query += "agregar_lista_usuarios_en_facturador, "
        query += "limitar_caja_desposito_punto_venta_local, "
        query += "fk_id_caja, "
        query += "fk_id_deposito, "
        query += "nro_sucursal, "
        query += "utilizar_mail_usuario_para_envio, "
        query += "mail_usuario, "
        query += "contrasena_mail_usuario, "
        query += "contrasena_usuario) "

        ' Values follow the column list above one for one: text is quoted and escaped, flags are
        ' unquoted True/False, and numbers are unquoted integers. Adding a column means adding it
        ' to both lists at the same position.
        query += "VALUES ('" & escaparTexto(v_des_operario) & "', "
        query += "'" & escaparTexto(v_nombre_usuario) & "', "
        query += "'" & escaparTexto(v_contacto_usuario) & "', "
        ' CBool turns the stored text into a Boolean, and concatenation writes it as True or
        ' False, which PostgreSQL reads as a boolean literal without quotes. For example, a stored
        ' "1" is written as True.
        query += "" & CBool(v_habilitado) & ", "
        query += "" & CBool(v_permitir_eliminar_costos_productos) & ", "
        query += "" & CBool(v_permitir_adm_cv_cta_cte) & ", "
        query += "" & CBool(v_permitir_adm_cv_stock) & ", "
        query += "" & CBool(v_permitir_modificar_precios) & ", "
        query += "" & CBool(v_permitir_editar_costos_productos_abm) & ", "
        query += "" & CBool(v_permitir_ver_costos_stock) & ", "
        query += "" & CBool(v_permitir_realizar_transferencias_entre_cajas) & ", "
        query += "" & CBool(v_permitir_eliminar_factura_electronica) & ", "
        query += "" & CBool(v_permitir_cambiar_lista_precios_en_facturador) & ", "
        query += "" & CBool(v_mostrar_imagenes_productos_predeterminado) & ", "

        query += "" & CBool(v_mostrar_total_facturacion) & ", "
        query += "" & CBool(v_mostrar_disponibilidad_total) & ", "

        query += "" & CBool(v_agregar_lista_usuarios_en_facturador) & ", "
        query += "" & CBool(v_limitar_caja_desposito_punto_venta_local) & ", "
        ' CInt's result is written without quotes. A value such as "3" becomes 3 in the SQL.
        query += "" & CInt(v_fk_id_caja) & ", "
        query += "" & CInt(v_fk_id_deposito) & ", "
        query += "" & CInt(v_nro_sucursal) & ", "
        query += "" & CBool(v_utilizar_mail_usuario_para_envio) & ", "

        query += "'" & escaparTexto(v_mail_usuario) & "', "
        query += "'" & escaparTexto(v_contrasena_mail_usuario) & "', "
        query += "'" & escaparTexto(v_contrasena_usuario) & "') "
        guardarOperario = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns the last message left by a failed check or password update. It returns Nothing if no
    ''' failure has happened since the object was created, and an empty string after
    ''' limpiarMensajedeError.
    ''' </summary>
    Public Function getMensajedeError() As String
        getMensajedeError = MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    ''' <summary>
    ''' Each set method stores the string it receives without checking it. A bad flag or number only
    ''' shows up later, when guardarOperario or actualizarOperario applies CBool or CInt.
    ''' </summary>
    Public Sub setid_operario(ByVal id_operario As String)
        v_id_operario = id_operario
    End Sub

    Public Sub setdes_operario(ByVal des_operario As String)
        v_des_operario = des_operario
    End Sub

    Public Sub setnombre_usuario(ByVal nombre_usuario As String)
        v_nombre_usuario = nombre_usuario
    End Sub

    Public Sub setcontrasena_usuario(ByVal contrasena_usuario As String)
        v_contrasena_usuario = contrasena_usuario
    End Sub

    Public Sub setcontacto_usuario(ByVal contacto_usuario As String)
        v_contacto_usuario = contacto_usuario
    End Sub

    Public Sub setpermitir_modificar_precios(ByVal permitir_modificar_precios As String)
        v_permitir_modificar_precios = permitir_modificar_precios
    End Sub

    Public Sub setpermitir_ver_costos_stock(ByVal permitir_ver_costos_stock As String)
        v_permitir_ver_costos_stock = permitir_ver_costos_stock
    End Sub

    Public Sub setpermitir_realizar_transferencias_entre_cajas(ByVal permitir_realizar_transferencias_entre_cajas As String)
        v_permitir_realizar_transferencias_entre_cajas = permitir_realizar_transferencias_entre_cajas
    End Sub

    Public Sub setpermitir_eliminar_factura_electronica(ByVal permitir_eliminar_factura_electronica As String)
        v_permitir_eliminar_factura_electronica = permitir_eliminar_factura_electronica
    End Sub

    Public Sub setpermitir_cambiar_lista_precios_en_facturador(ByVal permitir_cambiar_lista_precios_en_facturador As String)
        v_permitir_cambiar_lista_precios_en_facturador = permitir_cambiar_lista_precios_en_facturador
    End Sub

    Public Sub setpermitir_adm_cv_cta_cte(ByVal permitir_adm_cv_cta_cte As String)
        v_permitir_adm_cv_cta_cte = permitir_adm_cv_cta_cte
    End Sub


    ''' <summary>
    ''' Stored in the habilitado column, which validarOperarioEsHabilitado requires to be True for a
    ''' login to pass.
    ''' </summary>
    Public Sub sethabilitado(ByVal habilitado As String)
        v_habilitado = habilitado
    End Sub

    Public Sub setpermitir_eliminar_costos_productos(ByVal permitir_eliminar_costos_productos As String)
        v_permitir_eliminar_costos_productos = permitir_eliminar_costos_productos
    End Sub

    Public Sub setlimitar_caja_desposito_punto_venta_local(ByVal limitar_caja_desposito_punto_venta_local As String)
        v_limitar_caja_desposito_punto_venta_local = limitar_caja_desposito_punto_venta_local
    End Sub

    Public Sub setnro_sucursal(ByVal nro_sucursal As String)
        v_nro_sucursal = nro_sucursal
    End Sub

    Public Sub setfk_id_deposito(ByVal fk_id_deposito As String)
        v_fk_id_deposito = fk_id_deposito
    End Sub

    Public Sub setfk_id_caja(ByVal fk_id_caja As String)
        v_fk_id_caja = fk_id_caja
    End Sub

    Public Sub setcontrasena_mail_usuario(ByVal contrasena_mail_usuario As String)
        v_contrasena_mail_usuario = contrasena_mail_usuario
    End Sub

    Public Sub setmail_usuario(ByVal mail_usuario As String)
        v_mail_usuario = mail_usuario
    End Sub


    Public Sub setutilizar_mail_usuario_para_envio(ByVal utilizar_mail_usuario_para_envio As String)
        v_utilizar_mail_usuario_para_envio = utilizar_mail_usuario_para_envio
    End Sub

    Public Sub setmostrar_imagenes_productos_predeterminado(ByVal mostrar_imagenes_productos_predeterminado As String)
        v_mostrar_imagenes_productos_predeterminado = mostrar_imagenes_productos_predeterminado
    End Sub

    Public Sub setmostrar_total_facturacion(ByVal mostrar_total_facturacion As String)
        v_mostrar_total_facturacion = mostrar_total_facturacion
    End Sub

    Public Sub setmostrar_disponibilidad_total(ByVal mostrar_disponibilidad_total As String)
        v_mostrar_disponibilidad_total = mostrar_disponibilidad_total
    End Sub


    Public Sub setpermitir_editar_costos_productos_abm(ByVal permitir_editar_costos_productos_abm As String)
        v_permitir_editar_costos_productos_abm = permitir_editar_costos_productos_abm
    End Sub

    Public Sub setagregar_lista_usuarios_en_facturador(ByVal agregar_lista_usuarios_en_facturador As String)
        v_agregar_lista_usuarios_en_facturador = agregar_lista_usuarios_en_facturador
    End Sub

    Public Sub setpermitir_adm_cv_stock(ByVal permitir_adm_cv_stock As String)
        v_permitir_adm_cv_stock = permitir_adm_cv_stock
    End Sub


    ''' <summary>
    ''' Overwrites every column of the row with this id from the current fields. A text field left
    ''' empty replaces the stored value with an empty string, and an empty flag or number makes
    ''' CBool or CInt throw. Loading the row with getOperario first and then changing only what is
    ''' needed keeps the other columns as they were. Returns the Boolean from actualizacion.
    ''' </summary>
    Public Function actualizarOperario(ByVal idOperario As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "UPDATE operarios "
        ' Unlike the INSERT, order in the SET list is free, because each column is named next to
        ' its value on the same line.
        query += "SET des_operario = '" & escaparTexto(v_des_operario) & "', "
        query += "nombre_usuario = '" & escaparTexto(v_nombre_usuario) & "', "
        query += "contacto_usuario = '" & escaparTexto(v_contacto_usuario) & "', "
        query += "permitir_eliminar_costos_productos = " & CBool(v_permitir_eliminar_costos_productos) & ", "
        query += "permitir_modificar_precios = " & CBool(v_permitir_modificar_precios) & ", "
        query += "permitir_realizar_transferencias_entre_cajas = " & CBool(v_permitir_realizar_transferencias_entre_cajas) & ", "
        query += "limitar_caja_desposito_punto_venta_local = " & CBool(v_limitar_caja_desposito_punto_venta_local) & ", "
        query += "agregar_lista_usuarios_en_facturador = " & CBool(v_agregar_lista_usuarios_en_facturador) & ", "
        query += "permitir_editar_costos_productos_abm = " & CBool(v_permitir_editar_costos_productos_abm) & ", "

        query += "permitir_ver_costos_stock = " & CBool(v_permitir_ver_costos_stock) & ", "
        query += "permitir_adm_cv_cta_cte = " & CBool(v_permitir_adm_cv_cta_cte) & ", "
        query += "permitir_adm_cv_stock = " & CBool(v_permitir_adm_cv_stock) & ", "
        query += "permitir_eliminar_factura_electronica = " & CBool(v_permitir_eliminar_factura_electronica) & ", "
        query += "permitir_cambiar_lista_precios_en_facturador = " & CBool(v_permitir_cambiar_lista_precios_en_facturador) & ", "

        query += "mostrar_imagenes_productos_predeterminado = " & CBool(v_mostrar_imagenes_productos_predeterminado) & ", "
        query += "mostrar_total_facturacion = " & CBool(v_mostrar_total_facturacion) & ", "
        query += "mostrar_disponibilidad_total = " & CBool(v_mostrar_disponibilidad_total) & ", "

        query += "utilizar_mail_usuario_para_envio = " & CBool(v_utilizar_mail_usuario_para_envio) & ", "

        query += "habilitado = " & CBool(v_habilitado) & ", "


        query += "nro_sucursal = " & CInt(v_nro_sucursal) & ", "
        query += "fk_id_caja = " & CInt(v_fk_id_caja) & ", "
        query += "fk_id_deposito = " & CInt(v_fk_id_deposito) & ", "
        query += "mail_usuario = '" & escaparTexto(v_mail_usuario) & "', "
        query += "contrasena_mail_usuario = '" & escaparTexto(v_contrasena_mail_usuario) & "', "
        query += "contrasena_usuario = '" & escaparTexto(v_contrasena_usuario) & "' "

        ' idOperario is a Long, so it is concatenated as a plain number with no quoting.
        query += "WHERE (id_operario = " & idOperario & ")"
        actualizarOperario = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Changes only contrasena_usuario, taking the value set by setcontrasena_usuario. Being a Sub,
    ''' it reports failure by setting MensajedeError instead of returning False. Callers should
    ''' clear the message first and read getMensajedeError afterwards.
    ''' </summary>
    Public Sub actualizarContrasenaOperario(ByVal idOperario As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "UPDATE operarios "
        query += "SET contrasena_usuario = '" & escaparTexto(v_contrasena_usuario) & "' "
        query += "WHERE (id_operario = " & idOperario & ")"
        If Not conPostgreSQL.actualizacion(query) Then
            MensajedeError = "No se pudo actualizar la contraseña del operario."
        End If
        conPostgreSQL.closeConection()
    End Sub

    ''' <summary>
    ''' The get methods return the fields exactly as stored: either as set, or as getOperario loaded
    ''' them through the null helpers. Flags are not converted to Boolean here.
    ''' </summary>
    Public Function getid_operario() As String
        getid_operario = v_id_operario
    End Function

    Public Function getcontrasena_usuario() As String
        getcontrasena_usuario = v_contrasena_usuario
    End Function

    Public Function getnombre_usuario() As String
        getnombre_usuario = v_nombre_usuario
    End Function

    Public Function getcontacto_usuario() As String
        getcontacto_usuario = v_contacto_usuario
    End Function

    Public Function getdes_operario() As String
        getdes_operario = v_des_operario
    End Function

    Public Function getpermitir_modificar_precios() As String
        getpermitir_modificar_precios = v_permitir_modificar_precios
    End Function

    Public Function getpermitir_ver_costos_stock() As String
        getpermitir_ver_costos_stock = v_permitir_ver_costos_stock
    End Function

    Public Function getpermitir_eliminar_costos_productos() As String
        getpermitir_eliminar_costos_productos = v_permitir_eliminar_costos_productos
    End Function

    Public Function getpermitir_adm_cv_cta_cte() As String
        getpermitir_adm_cv_cta_cte = v_permitir_adm_cv_cta_cte
    End Function

    Public Function getpermitir_adm_cv_stock() As String
        getpermitir_adm_cv_stock = v_permitir_adm_cv_stock
    End Function

    Public Function getpermitir_realizar_transferencias_entre_cajas() As String
        getpermitir_realizar_transferencias_entre_cajas = v_permitir_realizar_transferencias_entre_cajas
    End Function

    Public Function getpermitir_eliminar_factura_electronica() As String
        getpermitir_eliminar_factura_electronica = v_permitir_eliminar_factura_electronica
    End Function

    Public Function getlimitar_caja_desposito_punto_venta_local() As String
        getlimitar_caja_desposito_punto_venta_local = v_limitar_caja_desposito_punto_venta_local
    End Function

    Public Function getfk_id_caja() As String
        getfk_id_caja = v_fk_id_caja
    End Function

    Public Function getfk_id_deposito() As String
        getfk_id_deposito = v_fk_id_deposito
    End Function

    Public Function getnro_sucursal() As String
        getnro_sucursal = v_nro_sucursal
    End Function

    Public Function gethabilitado() As String
        gethabilitado = v_habilitado
    End Function

    Public Function getcontrasena_mail_usuario() As String
        getcontrasena_mail_usuario = v_contrasena_mail_usuario
    End Function

    Public Function getmail_usuario() As String
        getmail_usuario = v_mail_usuario
    End Function


    Public Function getutilizar_mail_usuario_para_envio() As String
        getutilizar_mail_usuario_para_envio = v_utilizar_mail_usuario_para_envio
    End Function

    Public Function getmostrar_imagenes_productos_predeterminado() As String
        getmostrar_imagenes_productos_predeterminado = v_mostrar_imagenes_productos_predeterminado
    End Function

    Public Function getmostrar_total_facturacion() As String
        getmostrar_total_facturacion = v_mostrar_total_facturacion
    End Function

    Public Function getmostrar_disponibilidad_total() As String
        getmostrar_disponibilidad_total = v_mostrar_disponibilidad_total
    End Function

    Public Function getpermitir_editar_costos_productos_abm() As String
        getpermitir_editar_costos_productos_abm = v_permitir_editar_costos_productos_abm
    End Function

    Public Function getpermitir_cambiar_lista_precios_en_facturador() As String
        getpermitir_cambiar_lista_precios_en_facturador = v_permitir_cambiar_lista_precios_en_facturador
    End Function

    Public Function getagregar_lista_usuarios_en_facturador() As String
        getagregar_lista_usuarios_en_facturador = v_agregar_lista_usuarios_en_facturador
    End Function

    ''' <summary>
    ''' Loads one row by id into the fields. It sets no MensajedeError and returns nothing, so it
    ''' gives no direct sign whether the id existed; existeOperario answers that question.
    ''' </summary>
    Public Sub getOperario(ByVal idOperario As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT o.id_operario, "
        query += "o.des_operario, "
        query += "o.nombre_usuario, "
        query += "o.contacto_usuario, "
        query += "o.permitir_modificar_precios, "
        query += "o.permitir_ver_costos_stock, "
        query += "o.permitir_editar_costos_productos_abm, "
        query += "o.permitir_eliminar_costos_productos, "
        query += "o.permitir_realizar_transferencias_entre_cajas, "
        query += "o.permitir_eliminar_factura_electronica, "
        query += "o.permitir_cambiar_lista_precios_en_facturador, "
        query += "o.mostrar_imagenes_productos_predeterminado, "
        query += "o.agregar_lista_usuarios_en_facturador, "
        query += "o.mostrar_total_facturacion, "
        query += "o.mostrar_disponibilidad_total, "
        query += "o.permitir_adm_cv_cta_cte, "
        query += "o.permitir_adm_cv_stock, "
        query += "o.utilizar_mail_usuario_para_envio,  "
        query += "o.limitar_caja_desposito_punto_venta_local, "
        query += "o.mail_usuario, "
        query += "o.contrasena_mail_usuario, "

        query += "o.nro_sucursal, "
        query += "o.fk_id_caja, "
        query += "o.fk_id_deposito, "
        query += "o.habilitado, "
        query += "o.contrasena_usuario "
        query += "FROM operarios As o "
        query += "WHERE o.id_operario = " & idOperario & " "
        ' consultas runs the SELECT, and each getCampo below reads one column of its result by
        ' name.
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        v_id_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_operario"))
        v_des_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_operario"))
        v_contacto_usuario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("contacto_usuario"))
        ' The login password is the only column stored straight from getCampo, without going
        ' through obtenerValorNoNulo.
        v_contrasena_usuario = conPostgreSQL.getCampo("contrasena_usuario")
        v_nombre_usuario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nombre_usuario"))


        v_permitir_modificar_precios = util.obtenerValorNoNulo(conPostgreSQL.getCampo("permitir_modificar_precios"))
        v_limitar_caja_desposito_punto_venta_local = util.obtenerValorNoNulo(conPostgreSQL.getCampo("limitar_caja_desposito_punto_venta_local"))


        v_mostrar_imagenes_productos_predeterminado = util.obtenerValorNoNulo(conPostgreSQL.getCampo("mostrar_imagenes_productos_predeterminado"))
        v_mostrar_total_facturacion = util.obtenerValorNoNulo(conPostgreSQL.getCampo("mostrar_total_facturacion"))
        v_mostrar_disponibilidad_total = util.obtenerValorNoNulo(conPostgreSQL.getCampo("mostrar_disponibilidad_total"))

        v_permitir_ver_costos_stock = util.obtenerValorNoNulo(conPostgreSQL.getCampo("permitir_ver_costos_stock"))

        v_permitir_editar_costos_productos_abm = util.obtenerValorNoNulo(conPostgreSQL.getCampo("permitir_editar_costos_productos_abm"))
        v_permitir_eliminar_costos_productos = util.obtenerValorNoNulo(conPostgreSQL.getCampo("permitir_eliminar_costos_productos"))
        v_permitir_realizar_transferencias_entre_cajas = util.obtenerValorNoNulo(conPostgreSQL.getCampo("permitir_realizar_transferencias_entre_cajas"))

        v_permitir_adm_cv_cta_cte = util.obtenerValorNoNulo(conPostgreSQL.getCampo("permitir_adm_cv_cta_cte"))
        v_permitir_adm_cv_stock = util.obtenerValorNoNulo(conPostgreSQL.getCampo("permitir_adm_cv_stock"))

        v_permitir_eliminar_factura_electronica = util.obtenerValorNoNulo(conPostgreSQL.getCampo("permitir_eliminar_factura_electronica"))
        v_permitir_cambiar_lista_precios_en_facturador = util.obtenerValorNoNulo(conPostgreSQL.getCampo("permitir_cambiar_lista_precios_en_facturador"))
        v_utilizar_mail_usuario_para_envio = util.obtenerValorNoNulo(conPostgreSQL.getCampo("utilizar_mail_usuario_para_envio"))
        v_agregar_lista_usuarios_en_facturador = util.obtenerValorNoNulo(conPostgreSQL.getCampo("agregar_lista_usuarios_en_facturador"))

        v_habilitado = util.obtenerValorNoNulo(conPostgreSQL.getCampo("habilitado"))

        ' The three numeric columns use obtenerNumeroNoNulo rather than obtenerValorNoNulo. Their
        ' text is what CInt converts when the record is saved again.
        v_nro_sucursal = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("nro_sucursal"))
        v_fk_id_deposito = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_deposito"))
        v_fk_id_caja = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_caja"))
        v_mail_usuario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("mail_usuario"))
        v_contrasena_mail_usuario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("contrasena_mail_usuario"))

    End Sub


    ''' <summary>
    ''' Checks a login by looking for a row whose nombre_usuario and contrasena_usuario both equal
    ''' the given strings. On no match it sets MensajedeError and returns False. On a match it
    ''' stores the row's id in v_id_operario and returns True. It ignores habilitado, which
    ''' validarOperarioEsHabilitado adds as a condition.
    ''' </summary>
    Public Function validarOperario(ByVal strNombre As String, ByVal strContrasena As String) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "Select o.id_operario "
        query += "FROM operarios As o "
        query += "WHERE (o.nombre_usuario = '" & escaparTexto(strNombre) & "') "
        query += "AND (o.contrasena_usuario = '" & escaparTexto(strContrasena) & "') "
        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() = True Then
            MensajedeError = "Incorrecto!!. Verifique nombre de usuario y contraseña."
            validarOperario = False
        Else
            ' Only the id is loaded here; calling getOperario with it fills the other fields.
            v_id_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_operario"))
            validarOperario = True
        End If
        conPostgreSQL.closeConection()
    End Function


    ''' <summary>
    ''' The same login check as validarOperario, plus the condition habilitado = True, and it also
    ''' loads des_operario. One empty result covers a wrong name, a wrong password and a disabled
    ''' operator alike, so every False carries the "Usuario Inhabilitado" message. Running
    ''' validarOperario first tells those cases apart.
    ''' </summary>
    Public Function validarOperarioEsHabilitado(ByVal strNombre As String, ByVal strContrasena As String) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT o.id_operario, "
        query += "o.des_operario "
        query += "FROM operarios AS o "
        query += "WHERE (o.nombre_usuario = '" & escaparTexto(strNombre) & "') "
        query += "AND (o.contrasena_usuario = '" & escaparTexto(strContrasena) & "') "
        ' Rows whose habilitado is false or NULL fail this comparison and are left out.
        query += "AND (o.habilitado = True) "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() = True Then
            MensajedeError = "Usuario Inhabilitado!!."
            validarOperarioEsHabilitado = False
        Else
            v_id_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_operario"))
            v_des_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_operario"))
            validarOperarioEsHabilitado = True
        End If
        conPostgreSQL.closeConection()
    End Function


    ''' <summary>
    ''' Returns True when any row already has this des_operario, for use before guardarOperario. On
    ''' a match it sets MensajedeError and also overwrites v_id_operario with the matched row's id,
    ''' replacing any id this object already held.
    ''' </summary>
    Public Function esOperarioRepetido(ByVal des_operario As String) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query += "FROM operarios "
        query += "WHERE (des_operario = '" & escaparTexto(des_operario) & "')"
        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            esOperarioRepetido = False
        Else
            MensajedeError = "Ya hay un operario con ese nombre !!"
            v_id_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_operario"))
            esOperarioRepetido = True
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Version for updates: the id_operario &lt;&gt; condition leaves out the row being edited, so
    ''' keeping its own name is not counted as a duplicate. For example, if row 5 is named Caja1,
    ''' calling this with ("Caja1", 5) returns False unless another row shares that name, while
    ''' esOperarioRepetido("Caja1") returns True. This version does not change v_id_operario.
    ''' </summary>
    Public Function esOperarioRepetidoActualizar(ByVal des_operario As String, ByVal id_operario As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query += "FROM operarios "
        query += "WHERE (des_operario = '" & escaparTexto(des_operario) & "')"
        ' No space comes before AND, but the closing parenthesis still separates the tokens, so
        ' the SQL reads ...')AND (id_operario <> 5).
        query += "AND (id_operario <> " & id_operario & ") "
        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            esOperarioRepetidoActualizar = False
        Else
            MensajedeError = "Ya hay un operario con ese nombre !!"
            esOperarioRepetidoActualizar = True
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns True when a row with this id exists and False otherwise. It reads no columns and
    ''' leaves v_id_operario alone.
    ''' </summary>
    Public Function existeOperario(ByVal id_operario As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query += "FROM operarios "
        query += "WHERE id_operario = " & id_operario & " "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            existeOperario = False
        Else
            MensajedeError = "Ya hay un operario con ese nombre !!"
            existeOperario = True
        End If
        conPostgreSQL.closeConection()
    End Function



    ''' <summary>
    ''' Same pattern as esOperarioRepetido, but on nombre_usuario, the column the login methods
    ''' match against. Checking it before a save keeps two operators saved through this class from
    ''' sharing a login name. It leaves v_id_operario alone.
    ''' </summary>
    Public Function esNombreUsuarioRepetido(ByVal nombre_usuario As String) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query += "FROM operarios "
        query += "WHERE (nombre_usuario = '" & escaparTexto(nombre_usuario) & "')"
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio() Then
            esNombreUsuarioRepetido = False
        Else
            MensajedeError = "Ya hay un operario con ese nombre de usuario !!"
            esNombreUsuarioRepetido = True
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Update version: it leaves out the row with this id, so the operator being edited may keep
    ''' its own login name.
    ''' </summary>
    Public Function esNombreUsuarioRepetidoActualizar(ByVal nombre_usuario As String, ByVal id_operario As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query += "FROM operarios "
        query += "WHERE (nombre_usuario = '" & escaparTexto(nombre_usuario) & "')"
        query += "AND (id_operario <> " & id_operario & ") "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio() Then
            esNombreUsuarioRepetidoActualizar = False
        Else
            MensajedeError = "Ya hay un operario con ese nombre de usuario !!"
            esNombreUsuarioRepetidoActualizar = True
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Deletes the row with this id and returns the Boolean from eliminacion. It sets no
    ''' MensajedeError and does not reset this object's fields, which still hold the deleted
    ''' operator's data if it was loaded.
    ''' </summary>
    Public Function eliminarOperario(ByVal idOperario As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        query += "FROM operarios "
        query += "WHERE (id_operario = " & idOperario & ")"
        eliminarOperario = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function



End Class
