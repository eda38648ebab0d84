''' <summary>
''' Reads and writes the report settings kept in the configuracion_informes table. Callers fill the
''' private v_ fields through the set methods and then call actualizarConfiguracionInformes, which
''' writes them all in one UPDATE to the row with id 1. The getters that query the database never
''' read those fields; each queries the database again on every call. Every database method assigns
''' a new connection object to the module-level conPostgreSQL from mdlClasesSistema, opens it, runs
''' one statement and closes it, so that shared variable is replaced on each call. When estaVacio
''' reports no rows, each getter returns a fixed default instead of a stored value.
''' </summary>
Public Class clsConfiguracionInformes

    Private util As New clsUtilidades

    Private MensajedeError As String
    ''' <summary>
    ''' Each database method overwrites this with the statement it builds, so it carries nothing
    ''' from one call to the next.
    ''' </summary>
    Private query As String

    'variables de la clase
    Private v_id_configuracion_informes As String
    ''' <summary>
    ''' Report flags held as strings. Apart from total_vendido, actualizarConfiguracionInformes
    ''' passes each one through CBool, so each must hold text that CBool accepts, such as "True",
    ''' "False" or a number.
    ''' </summary>
    Private v_total_vendido As String
    Private v_ventas_separadas_por_puntos_ventas As String
    Private v_total_cobrado As String
    Private v_total_comprado As String
    Private v_total_pagado As String
    Private v_top_cinco_ventas_diarias As String
    Private v_top_diez_clientes_mensuales As String

    ''' <summary>
    ''' Text settings: the two addresses and the send time are written as quoted SQL literals, so
    ''' any text can be stored, including an empty string.
    ''' </summary>
    Private v_correo_informes_gi1 As String
    Private v_correo_informes_gi2 As String
    Private v_hora_informes_gi As String
    Private v_enviar_informe_dia_anterior As String
    Private v_enviar_iva_ventas_compras As String
    Private v_ventas_agrupadas_por_vendedor As String
    Private v_incluir_iva As String

    ''' <summary>
    ''' Sets every setting field to an empty string. The quoted text fields can be saved like that,
    ''' but the CBool-converted flags cannot, because CBool("") throws InvalidCastException. Each of
    ''' those flags therefore needs a set call before actualizarConfiguracionInformes.
    ''' </summary>
    Public Sub nuevoConfiguracionInformes()
        v_enviar_informe_dia_anterior = ""
        v_correo_informes_gi1 = ""
        v_correo_informes_gi2 = ""
        v_hora_informes_gi = ""
        v_total_vendido = ""
        v_ventas_separadas_por_puntos_ventas = ""
        v_total_cobrado = ""
        v_total_comprado = ""
        v_top_cinco_ventas_diarias = ""
        v_top_diez_clientes_mensuales = ""
        v_total_pagado = ""
        v_enviar_iva_ventas_compras = ""
        v_ventas_agrupadas_por_vendedor = ""
        v_incluir_iva = ""

    End Sub

    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function
    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    ''' <summary>
    ''' The time is stored exactly as given and written as quoted text. No format check happens
    ''' here, so gethora_informes_gi later returns whatever text was saved.
    ''' </summary>
    Public Sub sethora_informes_gi(ByVal hora_informes_gi As String)
        v_hora_informes_gi = hora_informes_gi
    End Sub
    Public Sub setcorreo_informes_gi2(ByVal correo_informes_gi2 As String)
        v_correo_informes_gi2 = correo_informes_gi2
    End Sub
    Public Sub setcorreo_informes_gi1(ByVal correo_informes_gi1 As String)
        v_correo_informes_gi1 = correo_informes_gi1
    End Sub
    Public Sub settotal_pagado(ByVal total_pagado As String)
        v_total_pagado = total_pagado
    End Sub
    Public Sub settotal_comprado(ByVal total_comprado As String)
        v_total_comprado = total_comprado
    End Sub
    Public Sub settotal_cobrado(ByVal total_cobrado As String)
        v_total_cobrado = total_cobrado
    End Sub
    Public Sub settop_diez_clientes_mensuales(ByVal top_diez_clientes_mensuales As String)
        v_top_diez_clientes_mensuales = top_diez_clientes_mensuales
    End Sub
    Public Sub settop_cinco_ventas_diarias(ByVal top_cinco_ventas_diarias As String)
        v_top_cinco_ventas_diarias = top_cinco_ventas_diarias
    End Sub
    Public Sub settotal_vendido(ByVal total_vendido As String)
        v_total_vendido = total_vendido
    End Sub
    Public Sub setventas_separadas_por_puntos_ventas(ByVal ventas_separadas_por_puntos_ventas As String)
        v_ventas_separadas_por_puntos_ventas = ventas_separadas_por_puntos_ventas
    End Sub

    Public Sub setenviar_informe_dia_anterior(ByVal enviar_informe_dia_anterior As String)
        v_enviar_informe_dia_anterior = enviar_informe_dia_anterior
    End Sub

    Public Sub setenviar_iva_ventas_compras(ByVal enviar_iva_ventas_compras As String)
        v_enviar_iva_ventas_compras = enviar_iva_ventas_compras
    End Sub
    Public Sub setventas_agrupadas_por_vendedor(ByVal ventas_agrupadas_por_vendedor As String)
        v_ventas_agrupadas_por_vendedor = ventas_agrupadas_por_vendedor
    End Sub
    Public Sub setincluir_iva(ByVal incluir_iva As String)
        v_incluir_iva = incluir_iva
    End Sub

    ''' <summary>
    ''' Builds a single UPDATE from the current field values and hands it to actualizacion; nothing
    ''' is returned and MensajedeError is not touched. The Finally block closes the connection even
    ''' when building or running the statement throws, for example when CBool rejects a flag.
    ''' </summary>
    Public Sub actualizarConfiguracionInformes()
        ' Assigns a new object to the module-level conPostgreSQL, replacing whichever connection
        ' object was stored there before.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try
        query = "UPDATE configuracion_informes "
        ' Doubling each single quote keeps the value inside its SQL string literal: a value ab'c
        ' is sent as 'ab''c'. total_vendido takes this quoted text path, while the other flags
        ' below go through CBool.
        query = query & "SET total_vendido = '" & Replace(v_total_vendido, "'", "''") & "', "
        query = query & "correo_informes_gi1 = '" & Replace(v_correo_informes_gi1, "'", "''") & "', "
        query = query & "correo_informes_gi2 = '" & Replace(v_correo_informes_gi2, "'", "''") & "', "
        query = query & "hora_informes_gi = '" & Replace(v_hora_informes_gi, "'", "''") & "', "
        ' CBool followed by CStr turns the string into the bare word True or False, which
        ' PostgreSQL reads as a boolean literal without quotes. For example, "1" becomes True and
        ' "0" becomes False. A value that CBool cannot parse throws before any statement is sent.
        query = query & "enviar_iva_ventas_compras = " & CStr(CBool(v_enviar_iva_ventas_compras)) & ", "
        query = query & "enviar_informe_dia_anterior = " & CStr(CBool(v_enviar_informe_dia_anterior)) & ", "
        query = query & "ventas_separadas_por_puntos_ventas = " & CStr(CBool(v_ventas_separadas_por_puntos_ventas)) & ", "
        query = query & "top_cinco_ventas_diarias = " & CStr(CBool(v_top_cinco_ventas_diarias)) & ", "
        query = query & "total_pagado = " & CStr(CBool(v_total_pagado)) & ", "
        query = query & "top_diez_clientes_mensuales = " & CStr(CBool(v_top_diez_clientes_mensuales)) & ", "
        query = query & "ventas_agrupadas_por_vendedor = " & CStr(CBool(v_ventas_agrupadas_por_vendedor)) & ", "
        query = query & "incluir_iva = " & CStr(CBool(v_incluir_iva)) & ", "
        query = query & "total_cobrado = " & CStr(CBool(v_total_cobrado)) & ", "
        query = query & "total_comprado = " & CStr(CBool(v_total_comprado)) & " "
        ' The update only touches the row with id 1. The getters read their column with no WHERE,
        ' so they agree with this update only when that row is the one their query returns.
        query += "WHERE id_configuracion_informes = 1 "
        conPostgreSQL.actualizacion(query)
        Finally
            conPostgreSQL.closeConection()
        End Try
    End Sub
    ''' <summary>
    ''' Each getter follows one pattern: open a new connection, select one column from
    ''' configuracion_informes, and return a default if estaVacio is True. Otherwise it returns the
    ''' column value passed through util.obtenerValorNoNulo and CStr. For this getter and the others
    ''' down to getcorreo_informes_gi2, the default is an empty string.
    ''' </summary>
    Public Function getincluir_iva() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT incluir_iva "
        query += "FROM configuracion_informes "
        conPostgreSQL.consultas(query)

        If (conPostgreSQL.estaVacio()) Then
            ' The function name serves as the result variable. The Return at the end hands it back
            ' only after the connection has been closed.
            getincluir_iva = ""
        Else
            ' getCampo reads from the result of the consultas call above, so the name passed here
            ' must match the column named in the SELECT.
            getincluir_iva = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("incluir_iva")))
        End If
        conPostgreSQL.closeConection()
        Return getincluir_iva
    End Function

    Public Function getventas_agrupadas_por_vendedor() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT ventas_agrupadas_por_vendedor "
        query += "FROM configuracion_informes "
        conPostgreSQL.consultas(query)

        If (conPostgreSQL.estaVacio()) Then
            getventas_agrupadas_por_vendedor = ""
        Else
            getventas_agrupadas_por_vendedor = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("ventas_agrupadas_por_vendedor")))
        End If
        conPostgreSQL.closeConection()
        Return getventas_agrupadas_por_vendedor
    End Function

    Public Function getenviar_iva_ventas_compras() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT enviar_iva_ventas_compras "
        query += "FROM configuracion_informes "
        conPostgreSQL.consultas(query)

        If (conPostgreSQL.estaVacio()) Then
            getenviar_iva_ventas_compras = ""
        Else
            getenviar_iva_ventas_compras = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("enviar_iva_ventas_compras")))
        End If
        conPostgreSQL.closeConection()
        Return getenviar_iva_ventas_compras
    End Function
    Public Function getenviar_informe_dia_anterior() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT enviar_informe_dia_anterior "
        query += "FROM configuracion_informes "
        conPostgreSQL.consultas(query)

        If (conPostgreSQL.estaVacio()) Then
            getenviar_informe_dia_anterior = ""
        Else
            getenviar_informe_dia_anterior = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("enviar_informe_dia_anterior")))
        End If
        conPostgreSQL.closeConection()
        Return getenviar_informe_dia_anterior
    End Function
    Public Function getcorreo_informes_gi1() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT correo_informes_gi1 "
        query += "FROM configuracion_informes "
        conPostgreSQL.consultas(query)

        If (conPostgreSQL.estaVacio()) Then
            getcorreo_informes_gi1 = ""
        Else
            getcorreo_informes_gi1 = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("correo_informes_gi1")))
        End If
        conPostgreSQL.closeConection()
        Return getcorreo_informes_gi1
    End Function
    Public Function getcorreo_informes_gi2() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT correo_informes_gi2 "
        query += "FROM configuracion_informes "
        conPostgreSQL.consultas(query)

        If (conPostgreSQL.estaVacio()) Then
            getcorreo_informes_gi2 = ""
        Else
            getcorreo_informes_gi2 = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("correo_informes_gi2")))
        End If
        conPostgreSQL.closeConection()
        Return getcorreo_informes_gi2
    End Function
    ''' <summary>
    ''' Unlike the text getters above, an empty result here returns the fixed time "12:00" rather
    ''' than an empty string.
    ''' </summary>
    Public Function gethora_informes_gi() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT hora_informes_gi "
        query += "FROM configuracion_informes "
        conPostgreSQL.consultas(query)

        If (conPostgreSQL.estaVacio()) Then
            gethora_informes_gi = "12:00"
        Else
            gethora_informes_gi = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("hora_informes_gi")))
        End If
        conPostgreSQL.closeConection()
        Return gethora_informes_gi
    End Function
    ''' <summary>
    ''' From here on, the flag getters return the text "False" when no row is found. CBool accepts
    ''' that text, so a value read this way can be passed back through its setter and saved.
    ''' </summary>
    Public Function gettotal_pagado() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT total_pagado "
        query += "FROM configuracion_informes "
        conPostgreSQL.consultas(query)

        If (conPostgreSQL.estaVacio()) Then
            gettotal_pagado = "False"
        Else
            gettotal_pagado = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("total_pagado")))
        End If
        conPostgreSQL.closeConection()
        Return gettotal_pagado
    End Function
    Public Function gettop_diez_clientes_mensuales() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT top_diez_clientes_mensuales "
        query += "FROM configuracion_informes "
        conPostgreSQL.consultas(query)

        If (conPostgreSQL.estaVacio()) Then
            gettop_diez_clientes_mensuales = "False"
        Else
            gettop_diez_clientes_mensuales = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("top_diez_clientes_mensuales")))
        End If
        conPostgreSQL.closeConection()
        Return gettop_diez_clientes_mensuales
    End Function
    Public Function gettotal_comprado() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT total_comprado "
        query += "FROM configuracion_informes "
        conPostgreSQL.consultas(query)

        If (conPostgreSQL.estaVacio()) Then
            gettotal_comprado = "False"
        Else
            gettotal_comprado = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("total_comprado")))
        End If
        conPostgreSQL.closeConection()
        Return gettotal_comprado
    End Function

    Public Function gettop_cinco_ventas_diarias() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT top_cinco_ventas_diarias "
        query += "FROM configuracion_informes "
        conPostgreSQL.consultas(query)

        If (conPostgreSQL.estaVacio()) Then
            gettop_cinco_ventas_diarias = "False"
        Else
            gettop_cinco_ventas_diarias = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("top_cinco_ventas_diarias")))
        End If
        conPostgreSQL.closeConection()
        Return gettop_cinco_ventas_diarias
    End Function
    Public Function gettotal_cobrado() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT total_cobrado "
        query += "FROM configuracion_informes "
        conPostgreSQL.consultas(query)

        If (conPostgreSQL.estaVacio()) Then
            gettotal_cobrado = "False"
        Else
            gettotal_cobrado = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("total_cobrado")))
        End If
        conPostgreSQL.closeConection()
        Return gettotal_cobrado
    End Function
    Public Function getventas_separadas_por_puntos_ventas() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT ventas_separadas_por_puntos_ventas "
        query += "FROM configuracion_informes "
        conPostgreSQL.consultas(query)

        If (conPostgreSQL.estaVacio()) Then
            getventas_separadas_por_puntos_ventas = "False"
        Else
            getventas_separadas_por_puntos_ventas = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("ventas_separadas_por_puntos_ventas")))
        End If
        conPostgreSQL.closeConection()
        Return getventas_separadas_por_puntos_ventas
    End Function

    ''' <summary>
    ''' Same "False" fallback as the other flag getters, although actualizarConfiguracionInformes
    ''' stores this flag as quoted text rather than through CBool.
    ''' </summary>
    Public Function gettotal_vendido() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT total_vendido "
        query += "FROM configuracion_informes "
        conPostgreSQL.consultas(query)

        If (conPostgreSQL.estaVacio()) Then
            gettotal_vendido = "False"
        Else
            gettotal_vendido = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("total_vendido")))
        End If
        conPostgreSQL.closeConection()
        Return gettotal_vendido
    End Function


End Class
