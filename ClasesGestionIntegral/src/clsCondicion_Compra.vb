''' <summary>
''' Keeps one purchase condition in string fields and moves it to and from the Condiciones_Compra
''' table in PostgreSQL through the shared connection object mdlClasesSistema.conPostgreSQL. Each
''' database method puts a new connection object into that shared field, opens it, builds the SQL by
''' concatenation with single quotes doubled in text values, runs it and closes it. Callers fill the
''' fields with the set methods, or clear them with nuevaCondicionCompra, and then save with
''' guardarCondicionCompra or actualizarCondicionCompra. getCondicionCompra and the default-lookup
''' methods load a row back into the same fields, which the get methods return. The duplicate checks
''' set MensajedeError, and actualizarPredeterminadoEnTodas writes the default flag on every row at
''' once.
''' </summary>
Public Class clsCondicion_Compra

    Private util As New clsUtilidades
    ''' <summary>
    ''' Set to the duplicate message only when a duplicate check finds a match; nothing in this
    ''' class resets it, so it can still hold an earlier message.
    ''' </summary>
    Private MensajedeError As String

    Private query As String
    ''' <summary>
    ''' Every field is text, including the flags and the day count. They are converted with CBool
    ''' and CInt only when the SQL is built, so by then they must hold text such as "True", "False"
    ''' or "30".
    ''' </summary>
    Private v_id_condicion_compra As String
    Private v_des_condicion_compra As String
    Private v_dias_condicion_compra As String
    Private v_ctacte As String
    Private v_genera_cta_cte As String
    Private v_predeterminado As String

    '-----Funciones para Nueva Condicion de Compra
    Public Sub nuevaCondicionCompra()
        'Nueva condición de compra
        v_predeterminado = ""
        ' Empty strings are not valid for CBool or CInt, so a save right after this throws unless
        ' the set methods fill the flag and day fields first.
        v_des_condicion_compra = ""
        v_dias_condicion_compra = ""
        v_ctacte = ""
        v_dias_condicion_compra = ""
        v_genera_cta_cte = ""
    End Sub

    Public Function guardarCondicionCompra() As Boolean
        ' Replacing the shared object also replaces whatever result any other class was reading
        ' from it, such as the cursor used by clsCondiciones_Venta.
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        query = "INSERT INTO Condiciones_Compra "
        query &= "(des_condicion_compra, "
        query &= "ctacte, "
        query &= "genera_cta_cte, "
        query &= "predeterminado, "
        query &= "dias_condicion_compra) "
        query &= "VALUES ("
        ' Doubling quotes keeps the text inside its SQL literal: a'b becomes 'a''b'.
        query &= "'" & Replace(v_des_condicion_compra, "'", "''") & "', "
        ' Each Boolean is written as True or False, which PostgreSQL reads as a boolean literal.
        ' All conversions run before the connection is opened, so bad text throws before anything
        ' is sent.
        query &= CBool(v_ctacte) & ", "
        query &= CBool(v_genera_cta_cte) & ", "
        query &= CBool(v_predeterminado) & ", "
        ' CInt turns "30" into 30; text that is not numeric throws an InvalidCastException here.
        query &= CInt(v_dias_condicion_compra) & ") "

        Dim inserto As Boolean
        mdlClasesSistema.conPostgreSQL.openConection("")
        ' The Boolean returned by insercion is passed straight back to the caller.
        inserto = mdlClasesSistema.conPostgreSQL.insercion(query)
        mdlClasesSistema.conPostgreSQL.closeConection()
        Return inserto
    End Function

    Public Sub setctacte(ctacte As String)
        v_ctacte = ctacte
    End Sub

    Public Sub setdes_condicion_compra(des_condicion_compra As String)
        v_des_condicion_compra = des_condicion_compra
    End Sub

    Public Sub setpredeterminado(predeterminado As String)
        v_predeterminado = predeterminado
    End Sub

    Public Sub setdias_condicion_compra(dias_condicion_compra As String)
        v_dias_condicion_compra = dias_condicion_compra
    End Sub

    Public Sub setgenera_cta_cte(genera_cta_cte As String)
        v_genera_cta_cte = genera_cta_cte
    End Sub

    Public Function getpredeterminado() As String
        Return v_predeterminado
    End Function

    ''' <summary>
    ''' Writes the current fields over the row whose id is idCV, with the same conversions and the
    ''' same preconditions as guardarCondicionCompra.
    ''' </summary>
    Public Function actualizarCondicionCompra(ByVal idCV As Long) As Boolean
        'Actualizar los datos de la condición de compra seleccionada
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        query = "UPDATE Condiciones_Compra "
        query &= "SET des_condicion_compra = '" & Replace(v_des_condicion_compra, "'", "''") & "', "
        query &= "ctacte = " & CBool(v_ctacte) & ", "
        query &= "predeterminado = " & CBool(v_predeterminado) & ", "
        query &= "genera_cta_cte = " & CBool(v_genera_cta_cte) & ", "
        query &= "dias_condicion_compra = " & CInt(v_dias_condicion_compra) & " "
        query &= "WHERE (id_condicion_compra = " & idCV & ")"
        Dim actualizoCondicionDeCompra As Boolean

        mdlClasesSistema.conPostgreSQL.openConection("")
        actualizoCondicionDeCompra = mdlClasesSistema.conPostgreSQL.actualizacion(query)
        mdlClasesSistema.conPostgreSQL.closeConection()

        Return actualizoCondicionDeCompra
    End Function

    Public Function esCondicionCompraRepetido(ByVal strDes As String) As Boolean
        'Verificando que no exista la condición de compra que se está queriendo ingresar
        Dim repetido As Boolean
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")
        query = "SELECT * "
        query &= "FROM condiciones_compra "
        ' Matches on exact equality with the description only, so "Contado" and "Contado " count
        ' as different.
        query &= "WHERE (des_condicion_compra = '" & Replace(strDes, "'", "''") & "')"
        mdlClasesSistema.conPostgreSQL.consultas(query)
        If mdlClasesSistema.conPostgreSQL.estaVacio Then
            repetido = False
        Else
            MensajedeError = "La Condición de Compra ya está cargada !!"
            ' On a match, the id of the row read by getCampo is kept, so getid_condicion_compra
            ' then returns the row that already holds this description.
            v_id_condicion_compra = util.obtenerNumeroNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("id_condicion_compra"))
            repetido = True
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()
        Return repetido
    End Function

    Public Function esCondicionCompraRepetidoActualizar(ByVal strDes As String, ByVal idCV As Long) As Boolean
        'Verificando que no exista la condición de compra que se está queriendo ingresar
        Dim repetido As Boolean
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")
        query = "SELECT * "
        query &= "FROM condiciones_compra "
        query &= "WHERE (des_condicion_compra = '" & Replace(strDes, "'", "''") & "') "
        ' Leaves out the row being edited. If row 5 keeps its own description, only row 5 matches,
        ' it is excluded, and the result is False.
        query &= "AND (id_condicion_compra <> " & idCV & ") "
        mdlClasesSistema.conPostgreSQL.consultas(query)
        If mdlClasesSistema.conPostgreSQL.estaVacio Then
            repetido = False
        Else
            MensajedeError = "La Condición de Compra ya está cargada !!"
            repetido = True
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()
        Return repetido
    End Function

    Public Sub getCondicionCompra(ByVal idCondicionCompra As Long)
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")
        query = "SELECT "
        query &= "cc.id_condicion_compra, "
        query &= "cc.des_condicion_compra, "
        query &= "cc.dias_condicion_compra, "
        query &= "cc.predeterminado, "
        query &= "cc.genera_cta_cte, "
        query &= "cc.ctacte "
        query &= "FROM Condiciones_Compra AS cc "
        query &= "WHERE cc.id_condicion_compra = " & idCondicionCompra & " "
        mdlClasesSistema.conPostgreSQL.consultas(query)
        ' The connection is closed before the fields are read, so the values below come from what
        ' consultas left in the shared object.
        mdlClasesSistema.conPostgreSQL.closeConection()

        ' Loads every field from the row, so values set earlier through the set methods are
        ' replaced.
        v_id_condicion_compra = util.obtenerNumeroNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("id_condicion_compra"))
        v_des_condicion_compra = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("des_condicion_compra"))
        v_ctacte = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("ctacte"))
        v_dias_condicion_compra = util.obtenerNumeroNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("dias_condicion_compra"))
        v_genera_cta_cte = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("genera_cta_cte"))
        v_predeterminado = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("predeterminado"))
    End Sub

    Public Function getid_condicion_compra() As Long
        ' The id is kept as text and is converted to Long on return.
        Return v_id_condicion_compra
    End Function

    Public Function getdes_condicion_compra() As String
        Return v_des_condicion_compra
    End Function

    Public Function getctacte() As String
        Return v_ctacte
    End Function

    Public Function getdias_condicion_compra() As String
        Return v_dias_condicion_compra
    End Function

    Public Function getgenera_cta_cte() As String
        Return v_genera_cta_cte
    End Function

    Public Function getIDCondicionCompraPredeterminado() As Long
        'Indica cual condición de compra es la predeterminada
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")
        query = "SELECT * "
        query &= "FROM Condiciones_Compra "
        query &= "WHERE (predeterminado = True)"
        mdlClasesSistema.conPostgreSQL.consultas(query)
        If mdlClasesSistema.conPostgreSQL.estaVacio Then
            ' Returns 0 when no row has predeterminado set to True.
            getIDCondicionCompraPredeterminado = 0
        Else
            ' If several rows are flagged, the id comes from the row that getCampo reads after the
            ' query.
            getIDCondicionCompraPredeterminado = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("id_condicion_compra"))
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    Public Function existePredeterminado() As Boolean
        Dim yaExiste As Boolean
        'Indica si ya existe alguna condicionCompra predeterminada
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")
        query = "SELECT * "
        query &= "FROM Condiciones_Compra "
        query &= "WHERE (predeterminado = True)"
        mdlClasesSistema.conPostgreSQL.consultas(query)
        If mdlClasesSistema.conPostgreSQL.estaVacio Then
            yaExiste = False
        Else
            ' Loads the default row into all fields. Calling this between the set methods and a
            ' save therefore replaces the values about to be written.
            v_id_condicion_compra = util.obtenerNumeroNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("id_condicion_compra"))
            v_des_condicion_compra = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("des_condicion_compra"))
            v_ctacte = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("ctacte"))
            v_dias_condicion_compra = util.obtenerNumeroNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("dias_condicion_compra"))
            v_genera_cta_cte = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("genera_cta_cte"))
            v_predeterminado = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("predeterminado"))
            yaExiste = True
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()
        Return yaExiste
    End Function

    Public Function existePredeterminado_Diferente(ByVal idCondicionCompra As Long) As Boolean
        Dim existe As Boolean
        'Retorna VERDADERO si se trata de cambiar el condicion_compra predeterminado a otro que no es, ósea el seleccionado
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")
        query = "SELECT * "
        query &= "FROM Condiciones_Compra "
        query &= "WHERE (predeterminado = True)"
        ' Leaves out the given id. If row 3 is the default, passing 3 returns False, while passing
        ' 7 returns True and loads row 3 into the fields.
        query &= "AND (id_condicion_compra <> " & idCondicionCompra & ")"
        mdlClasesSistema.conPostgreSQL.consultas(query)
        If mdlClasesSistema.conPostgreSQL.estaVacio Then
            existe = False
        Else
            v_id_condicion_compra = util.obtenerNumeroNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("id_condicion_compra"))
            v_des_condicion_compra = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("des_condicion_compra"))
            v_ctacte = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("ctacte"))
            v_dias_condicion_compra = util.obtenerNumeroNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("dias_condicion_compra"))
            v_genera_cta_cte = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("genera_cta_cte"))
            v_predeterminado = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("predeterminado"))
            existe = True
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()

        Return existe
    End Function


    Public Sub actualizarPredeterminadoEnTodas(ByVal strTrueFalse As String)
        'Al actualizar la condición de compra predeterminada, se actualizan también el resto
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "UPDATE Condiciones_Compra  "
        ' The statement has no WHERE clause, so every row gets the value. The text goes in quoted,
        ' and PostgreSQL reads 'False' as a boolean. Passing "False" before saving one row with
        ' True leaves that row as the only default.
        query &= "SET predeterminado = '" & Replace(strTrueFalse, "'", "''") & "' "
        mdlClasesSistema.conPostgreSQL.actualizacion(query)

        mdlClasesSistema.conPostgreSQL.closeConection()
    End Sub
End Class
