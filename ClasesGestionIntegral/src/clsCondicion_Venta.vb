' Stores one sales condition as strings and moves it to and from the Condiciones_Venta table in
' PostgreSQL. The condition has a description, a number of days and five true/false flags. Callers
' fill the fields through the set methods or by loading a row with getCondicionVenta,
' existePredeterminado or existePredeterminado_Diferente. They then read the fields with the get
' methods, or write them with guardarCondicionVenta or actualizarCondicionVenta. Each database
' method builds its SQL by concatenation, puts a new clsConectarPostgreSQL in conPostgreSQL, opens
' it, runs one statement and closes it. The duplicate and default-row checks query the same table,
' so a caller can test a description or the default flag before writing.
Imports ClasesConexionGestionIntegral
Public Class clsCondicion_Venta

    '# VARIABLES
    Dim util As New clsUtilidades
    Dim MensajedeError As String
    Dim query As String

    '####### ATRIBUTOS ########
    Dim v_id_condicion_venta As String
    Dim v_des_condicion_venta As String
    ''' <summary>
    ''' Held as text and converted with CInt only when SQL is built, so "30" becomes 30; empty or
    ''' non-numeric text makes CInt throw.
    ''' </summary>
    Dim v_dias_condicion_venta As String
    ''' <summary>
    ''' This field and the three flag fields below, plus v_predeterminado, are text that CBool turns
    ''' into True or False when SQL is built; "True", "False" or numeric text such as "1" work,
    ''' while an empty string throws InvalidCastException.
    ''' </summary>
    Dim v_ctacte As String
    Dim v_advertir_venta_sin_descuento As String
    Dim v_cargar_recibo_efectivo_automatico As String
    Dim v_cargar_recibo_tarjeta_automatico As String
    Dim v_predeterminado As String

    ''' <summary>
    ''' Blanks every value except v_id_condicion_venta, which keeps whatever an earlier load set.
    ''' Because CBool and CInt reject empty text, each set method must be called with a real value
    ''' after this and before guardarCondicionVenta or actualizarCondicionVenta.
    ''' </summary>
    Public Sub nuevaCondicionVenta()
        v_cargar_recibo_tarjeta_automatico = ""
        v_predeterminado = ""
        v_cargar_recibo_efectivo_automatico = ""
        v_des_condicion_venta = ""
        v_dias_condicion_venta = ""
        v_ctacte = ""
        v_advertir_venta_sin_descuento = ""
    End Sub

    ''' <summary>
    ''' Inserts a new row from the current fields and returns the result of insercion.
    ''' id_condicion_venta is not in the column list, so the database supplies it and
    ''' v_id_condicion_venta is not updated.
    ''' </summary>
    Public Function guardarCondicionVenta() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "INSERT INTO Condiciones_Venta "
        query = query & "(des_condicion_venta, "
        query = query & "ctacte, "
        query = query & "cargar_recibo_efectivo_automatico, "
        query = query & "cargar_recibo_tarjeta_automatico, "
        query = query & "advertir_venta_sin_descuento, "
        query = query & "predeterminado, "
        query = query & "dias_condicion_venta) "
        ' Doubling single quotes keeps the description inside its SQL literal, e.g. Cta. 'A'
        ' becomes Cta. ''A''.
        query = query & "VALUES ('" & Replace(v_des_condicion_venta, "'", "''") & "', "
        ' Concatenating a Boolean writes True or False, which PostgreSQL accepts as boolean
        ' literals.
        query = query & CBool(v_ctacte) & ", "
        query = query & CBool(v_cargar_recibo_efectivo_automatico) & ", "
        query = query & CBool(v_cargar_recibo_tarjeta_automatico) & ", "
        query = query & CBool(v_advertir_venta_sin_descuento) & ", "
        query = query & CBool(v_predeterminado) & ", "
        query = query & CInt(v_dias_condicion_venta) & ") "
        guardarCondicionVenta = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
    End Function

#Region "ATRIBUTOS (SET)"
    Public Sub setctacte(ByVal ctacte As String)
        v_ctacte = ctacte
    End Sub

    Public Sub setadvertir_venta_sin_descuento(ByVal advertir_venta_sin_descuento As String)
        v_advertir_venta_sin_descuento = advertir_venta_sin_descuento
    End Sub

    Public Sub setcargar_recibo_efectivo_automatico(ByVal cargar_recibo_efectivo_automatico As String)
        v_cargar_recibo_efectivo_automatico = cargar_recibo_efectivo_automatico
    End Sub
    Public Sub setcargar_recibo_tarjeta_automatico(ByVal cargar_recibo_tarjeta_automatico As String)
        v_cargar_recibo_tarjeta_automatico = cargar_recibo_tarjeta_automatico
    End Sub

    Public Sub setpredeterminado(ByVal predeterminado As String)
        v_predeterminado = predeterminado
    End Sub

    Public Sub setdes_condicion_venta(ByVal des_condicion_venta As String)
        v_des_condicion_venta = des_condicion_venta
    End Sub
    Public Sub setdias_condicion_venta(ByVal dias_condicion_venta As String)
        v_dias_condicion_venta = dias_condicion_venta
    End Sub
#End Region

    ''' <summary>
    ''' Overwrites every column of row idCV with the current fields and returns the result of
    ''' actualizacion. The same CBool and CInt rules as guardarCondicionVenta apply, so all fields
    ''' must be filled even if only one changed.
    ''' </summary>
    Public Function actualizarCondicionVenta(ByVal idCV As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "UPDATE Condiciones_Venta "
        query = query & "SET des_condicion_venta = '" & Replace(v_des_condicion_venta, "'", "''") & "', "
        query = query & "ctacte = " & CBool(v_ctacte) & ", "
        query = query & "predeterminado = " & CBool(v_predeterminado) & ", "
        query = query & "cargar_recibo_tarjeta_automatico = " & CBool(v_cargar_recibo_tarjeta_automatico) & ", "
        query = query & "cargar_recibo_efectivo_automatico = " & CBool(v_cargar_recibo_efectivo_automatico) & ", "
        query = query & "advertir_venta_sin_descuento = " & CBool(v_advertir_venta_sin_descuento) & ", "
        query = query & "dias_condicion_venta = " & CInt(v_dias_condicion_venta) & " "
        query = query & "WHERE (id_condicion_venta = " & idCV & ")"
        actualizarCondicionVenta = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Loads row idCondicionVenta into the fields so the get methods return it. The values are read
    ''' through getCampo after closeConection, so they come from the result kept by conPostgreSQL.
    ''' </summary>
    Public Sub getCondicionVenta(ByVal idCondicionVenta As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT "
        query = query & "cv.id_condicion_venta, "
        query = query & "cv.des_condicion_venta, "
        query = query & "cv.cargar_recibo_efectivo_automatico, "
        query = query & "cv.cargar_recibo_tarjeta_automatico, "
        query = query & "cv.dias_condicion_venta, "
        query = query & "cv.advertir_venta_sin_descuento, "
        query = query & "cv.predeterminado, "
        query = query & "cv.ctacte "
        query = query & "FROM Condiciones_Venta AS cv "
        query = query & "WHERE cv.id_condicion_venta = " & idCondicionVenta & " "
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        ' Numeric columns go through obtenerNumeroNoNulo and the others through obtenerValorNoNulo
        ' before being stored.
        v_id_condicion_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_condicion_venta"))
        v_des_condicion_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_condicion_venta"))
        v_ctacte = util.obtenerValorNoNulo(conPostgreSQL.getCampo("ctacte"))
        v_predeterminado = util.obtenerValorNoNulo(conPostgreSQL.getCampo("predeterminado"))
        v_advertir_venta_sin_descuento = util.obtenerValorNoNulo(conPostgreSQL.getCampo("advertir_venta_sin_descuento"))
        v_cargar_recibo_efectivo_automatico = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cargar_recibo_efectivo_automatico"))
        v_cargar_recibo_tarjeta_automatico = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cargar_recibo_tarjeta_automatico"))
        v_dias_condicion_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("dias_condicion_venta"))
    End Sub

    ''' <summary>
    ''' Returns the id of a row with predeterminado = True, or 0 when none exists. If several rows
    ''' are marked, the id comes from whichever row the result is positioned on.
    ''' </summary>
    Public Function getIDCondicionVentaPredeterminado() As Long
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query = query & "FROM Condiciones_Venta "
        query = query & "WHERE (predeterminado = True)"
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getIDCondicionVentaPredeterminado = 0
        Else
            getIDCondicionVentaPredeterminado = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_condicion_venta"))
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Tests whether a row already has exactly this description. On a match it also sets
    ''' MensajedeError and stores that row's id in v_id_condicion_venta, replacing any id loaded
    ''' before; with no match no field changes.
    ''' </summary>
    Public Function esCondicionVentaRepetido(ByVal strDes As String) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query = query & "FROM condiciones_venta "
        query = query & "WHERE (des_condicion_venta = '" & Replace(strDes, "'", "''") & "')"
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio = True Then
            esCondicionVentaRepetido = False
        Else
            MensajedeError = "La Condición de Venta ya está cargada !!"
            v_id_condicion_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_condicion_venta"))
            esCondicionVentaRepetido = True
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Works like esCondicionVentaRepetido but ignores row idCV, so an update that keeps a row's
    ''' own description is not a duplicate. For example, editing row 4 named Contado only finds
    ''' other rows named Contado. Unlike esCondicionVentaRepetido, it leaves v_id_condicion_venta
    ''' unchanged.
    ''' </summary>
    Public Function esCondicionVentaRepetidoActualizar(ByVal strDes As String, ByVal idCV As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query = query & "FROM condiciones_venta "
        query = query & "WHERE (des_condicion_venta = '" & Replace(strDes, "'", "''") & "') "
        query = query & "AND (id_condicion_venta <> " & idCV & ") "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio = True Then
            esCondicionVentaRepetidoActualizar = False
        Else
            MensajedeError = "La Condición de Venta ya está cargada !!"
            esCondicionVentaRepetidoActualizar = True
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns True when a row has id idCV, without loading its fields.
    ''' </summary>
    Public Function existeCondicionVenta(ByVal idCV As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query = query & "FROM condiciones_venta "
        query = query & "WHERE id_condicion_venta = " & idCV & " "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio = True Then
            existeCondicionVenta = False
        Else
            existeCondicionVenta = True
        End If
        conPostgreSQL.closeConection()
    End Function

#Region "ATRIBUTOS (GET)"
    Public Function getpredeterminado() As String
        getpredeterminado = v_predeterminado
    End Function

    ''' <summary>
    ''' Converts the text id to Long implicitly, so it needs a numeric value from a load method or
    ''' esCondicionVentaRepetido; on a fresh instance the id is Nothing, which converts to 0.
    ''' </summary>
    Public Function getid_condicion_venta() As Long
        getid_condicion_venta = v_id_condicion_venta
    End Function

    Public Function getdes_condicion_venta() As String
        getdes_condicion_venta = v_des_condicion_venta
    End Function

    Public Function getctacte() As String
        getctacte = v_ctacte
    End Function
    ''' <summary>
    ''' Converts the text to Long implicitly; empty text, as left by nuevaCondicionVenta, throws
    ''' InvalidCastException.
    ''' </summary>
    Public Function getdias_condicion_venta() As Long
        getdias_condicion_venta = v_dias_condicion_venta
    End Function

    Public Function getadvertir_venta_sin_descuento() As String
        getadvertir_venta_sin_descuento = v_advertir_venta_sin_descuento
    End Function

    Public Function getcargar_recibo_efectivo_automatico() As String
        getcargar_recibo_efectivo_automatico = v_cargar_recibo_efectivo_automatico
    End Function
    Public Function getcargar_recibo_tarjeta_automatico() As String
        getcargar_recibo_tarjeta_automatico = v_cargar_recibo_tarjeta_automatico
    End Function
#End Region

    ''' <summary>
    ''' Deletes row idCV and returns the result of eliminacion.
    ''' </summary>
    Public Function eliminarCondicionVenta(ByVal idCV As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM Condiciones_Venta "
        query = query & "WHERE (id_condicion_venta = " & idCV & ") "
        eliminarCondicionVenta = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Runs the same query on Condiciones_Venta as getIDCondicionVentaPredeterminado and returns
    ''' the same value: the default row's id, or 0 when none is marked.
    ''' </summary>
    Public Function getIDCondicionCompraPredeterminado() As Long
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query = query & "FROM Condiciones_Venta "
        query = query & "WHERE (predeterminado = True)"
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getIDCondicionCompraPredeterminado = 0
        Else
            getIDCondicionCompraPredeterminado = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_condicion_venta"))
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns whether a row is marked as default and, if so, loads that row into the fields as
    ''' getCondicionVenta does. When none is marked, the fields keep their previous values.
    ''' </summary>
    Public Function existePredeterminado() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query = query & "FROM Condiciones_Venta "
        query = query & "WHERE (predeterminado = True)"
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            existePredeterminado = False
        Else
            v_id_condicion_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_condicion_venta"))
            v_des_condicion_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_condicion_venta"))
            v_ctacte = util.obtenerValorNoNulo(conPostgreSQL.getCampo("ctacte"))
            v_predeterminado = util.obtenerValorNoNulo(conPostgreSQL.getCampo("predeterminado"))
            v_advertir_venta_sin_descuento = util.obtenerValorNoNulo(conPostgreSQL.getCampo("advertir_venta_sin_descuento"))
            v_cargar_recibo_efectivo_automatico = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cargar_recibo_efectivo_automatico"))
            v_cargar_recibo_tarjeta_automatico = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cargar_recibo_tarjeta_automatico"))
            v_dias_condicion_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("dias_condicion_venta"))
            existePredeterminado = True
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Works like existePredeterminado but skips row idCondicionVenta, so a caller editing that row
    ''' can tell whether another row is already the default. On True, the fields are overwritten
    ''' with that other row, so call this before setting the values to be saved.
    ''' </summary>
    Public Function existePredeterminado_Diferente(ByVal idCondicionVenta As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query = query & "FROM Condiciones_Venta "
        query = query & "WHERE (predeterminado = True)"
        query = query & "AND (id_condicion_venta <> " & idCondicionVenta & ")"
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            existePredeterminado_Diferente = False
        Else
            v_id_condicion_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_condicion_venta"))
            v_des_condicion_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_condicion_venta"))
            v_ctacte = util.obtenerValorNoNulo(conPostgreSQL.getCampo("ctacte"))
            v_predeterminado = util.obtenerValorNoNulo(conPostgreSQL.getCampo("predeterminado"))
            v_advertir_venta_sin_descuento = util.obtenerValorNoNulo(conPostgreSQL.getCampo("advertir_venta_sin_descuento"))
            v_cargar_recibo_efectivo_automatico = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cargar_recibo_efectivo_automatico"))
            v_cargar_recibo_tarjeta_automatico = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cargar_recibo_tarjeta_automatico"))
            v_dias_condicion_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("dias_condicion_venta"))
            existePredeterminado_Diferente = True
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Sets predeterminado on every row, as there is no WHERE clause. strTrueFalse is sent as a
    ''' quoted literal such as 'False', which PostgreSQL casts to boolean. Calling it with "False"
    ''' before saving a row whose predeterminado is True leaves that row as the only default.
    ''' </summary>
    Public Sub actualizarPredeterminadoEnTodas(ByVal strTrueFalse As String)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "UPDATE Condiciones_Venta  "
        query = query & "SET predeterminado = '" & Replace(strTrueFalse, "'", "''") & "' "
        conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Sub
End Class
