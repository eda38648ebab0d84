' Reads and writes purchase delivery notes (remitos de compra) in the Remitos_Compras table of a
' PostgreSQL database. Values are loaded into string fields through the set methods or
' getRemito_Compra, and they are converted to numbers, booleans or a formatted date only when the
' SQL text is built. Every database method assigns a new clsConectarPostgreSQL to conPostgreSQL,
' opens it, runs one statement and closes it, so no connection is held between calls. The
' duplicate-number and annulment checks are separate methods that record a message in
' MensajedeError, and the save, update and annul methods do not run these checks themselves.
Imports ClasesConexionGestionIntegral

Public Class clsRemito_Compra

    ''' <summary>
    ''' Used only to turn database values that may be null into usable values in getRemito_Compra
    ''' and the lookup methods.
    ''' </summary>
    Dim util As clsUtilidades
    ''' <summary>
    ''' Set only by existeRemito_Compra, existeRemito_Compra_Actualizar and
    ''' esPosible_Anular_Remito_Compra. It is never cleared automatically, so a message from an
    ''' earlier check stays until limpiarMensajedeError is called.
    ''' </summary>
    Dim MensajedeError As String
    Dim query As String

    ''' <summary>
    ''' All record fields are kept as strings. CLng or CBool is applied when they are used, so text
    ''' that is not numeric or boolean raises an exception at that point rather than in the setter.
    ''' </summary>
    Dim v_id_remito_compra As String
    Dim v_fec_remito_compra As String
    Dim v_nro_suc_remito_compra As String
    Dim v_nro_remito_compra As String
    Dim v_obs_remito_compra As String
    Dim v_estado_remito_compra As String
    Dim v_fk_id_proveedor As String
    Dim v_fk_id_producto_deposito As String
    ''' <summary>
    ''' Filled only by getRemito_Compra from the joined tables, since these fields are never written
    ''' back.
    ''' </summary>
    Dim v_des_producto_deposito As String
    Dim v_raz_soc_proveedor As String
    Dim v_suma_stock As String


    Sub New()

        util = New clsUtilidades()

    End Sub

    ''' <summary>
    ''' Clears the fields that guardarRemito_Compra and actualizarRemito_Compra send. The state,
    ''' provider name and deposit description fields keep whatever getRemito_Compra last loaded.
    ''' Because the numeric fields become "", a save or a getid/getnro call made before the setters
    ''' run fails in CLng("").
    ''' </summary>
    Public Sub nuevoRemito_Compra()

        v_id_remito_compra = ""
        v_fec_remito_compra = ""
        v_nro_suc_remito_compra = ""
        v_nro_remito_compra = ""
        v_fk_id_proveedor = ""
        v_obs_remito_compra = ""
        v_suma_stock = ""
        v_fk_id_producto_deposito = ""

    End Sub

    ''' <summary>
    ''' Inserts a new row with the current field values and returns the Boolean that
    ''' conPostgreSQL.insercion reports. The new row's id is not read back into v_id_remito_compra.
    ''' </summary>
    Public Function guardarRemito_Compra() As Boolean

        Dim banRes As Boolean

        conPostgreSQL = New clsConectarPostgreSQL()

        '---------------------------------------------------------------------------------------------
        ' Guardamos el Remito_Compra
        query = "INSERT INTO Remitos_Compras "
        query = query & "(fec_remito_compra, "
        query = query & "nro_remito_compra, "
        query = query & "nro_suc_remito_compra, "
        query = query & "obs_remito_compra, "
        query = query & "suma_stock, "
        query = query & "estado_remito_compra, "
        query = query & "fk_id_producto_deposito, "
        query = query & "fk_id_proveedor) "
        ' The date goes in as a quoted literal and already has the yyyy-MM-dd HH:mm:ss form that
        ' setfec_remito_compra produces.
        query = query & "VALUES ('" & v_fec_remito_compra & "', "
        query = query & CLng(v_nro_remito_compra) & ", "
        query = query & CLng(v_nro_suc_remito_compra) & ", "
        ' Single quotes are doubled so the text stays one SQL literal. For example, O'Brien is
        ' written as 'O''Brien'.
        query = query & "'" & Replace(v_obs_remito_compra, "'", "''") & "', "
        ' Concatenating a Boolean yields True or False, which PostgreSQL accepts as boolean
        ' literals. CBool fails on a value such as "" or "si".
        query = query & CBool(v_suma_stock) & ", "
        ' A new remito always starts as 'activo', which is the state that
        ' esPosible_Anular_Remito_Compra requires before annulment.
        query = query & "'activo', "
        query = query & CLng(v_fk_id_producto_deposito) & ", "
        query = query & CLng(v_fk_id_proveedor) & ") "
        '---------------------------------------------------------------------------------------------

        conPostgreSQL.openConection("")
        banRes = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()

        guardarRemito_Compra = banRes

    End Function


    Public Function getMensajedeError() As String

        getMensajedeError = MensajedeError

    End Function

    Public Sub limpiarMensajedeError()

        MensajedeError = ""

    End Sub

    ''' <summary>
    ''' The setters store the text unchanged, except for the date setter. Validation happens only
    ''' when a save or update builds its SQL.
    ''' </summary>
    Public Sub setnro_suc_remito_compra(ByVal nro_suc_remito_compra As String)

        v_nro_suc_remito_compra = nro_suc_remito_compra

    End Sub

    Public Sub setnro_remito_compra(ByVal nro_remito_compra As String)

        v_nro_remito_compra = nro_remito_compra

    End Sub

    Public Sub setobs_remito_compra(ByVal obs_remito_compra As String)

        v_obs_remito_compra = obs_remito_compra

    End Sub

    ''' <summary>
    ''' CDate parses the text using the current culture, so the same text can give a different date
    ''' on another machine. A value with no time part becomes midnight, written as HH:mm:ss
    ''' 00:00:00.
    ''' </summary>
    Public Sub setfec_remito_compra(ByVal fec_remito_compra As String)

        v_fec_remito_compra = Format(CDate(fec_remito_compra), "yyyy-MM-dd HH:mm:ss")

    End Sub

    Public Sub setfk_id_producto_deposito(ByVal fk_id_producto_deposito As String)

        v_fk_id_producto_deposito = fk_id_producto_deposito

    End Sub

    Public Sub setfk_id_proveedor(ByVal fk_id_proveedor As String)

        v_fk_id_proveedor = fk_id_proveedor

    End Sub

    Public Sub setsuma_stock(ByVal suma_stock As String)

        v_suma_stock = suma_stock

    End Sub

    ''' <summary>
    ''' Changes only the branch number and remito number of an existing row. It takes its values as
    ''' arguments rather than from the fields, and it returns no result from actualizacion.
    ''' </summary>
    Public Sub actualizarNumero_Remito_Compra(ByVal id_remito_compra As Long, ByVal nro_suc As Long, ByVal nro As Long)

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        '---------------------------------------------------------------------------------------------
        query = "UPDATE Remitos_Compras "
        query = query & "SET nro_remito_compra = " & nro & ", "
        query = query & "nro_suc_remito_compra = " & nro_suc & " "
        query = query & "WHERE (id_remito_compra = " & id_remito_compra & ")"
        '---------------------------------------------------------------------------------------------

        conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()

    End Sub

    ''' <summary>
    ''' Rewrites every editable column of the row IDRemitoCompra from the current fields and returns
    ''' the result of actualizacion. It leaves estado_remito_compra unchanged, so an annulled remito
    ''' stays annulled after an edit.
    ''' </summary>
    Public Function actualizarRemito_Compra(ByVal IDRemitoCompra As Long) As Boolean

        Dim banRes As Boolean

        conPostgreSQL = New clsConectarPostgreSQL()

        '--------------------------------------------------------------------------
        ' Actualizamos el Remito_Compra
        query = "UPDATE Remitos_Compras "
        ' The same conversions as in guardarRemito_Compra apply here, so empty or non-numeric
        ' fields raise an exception before the query is sent.
        query = query & "SET nro_remito_compra = " & CLng(v_nro_remito_compra) & ", "
        query = query & "nro_suc_remito_compra = " & CLng(v_nro_suc_remito_compra) & ", "
        query = query & "fec_remito_compra = '" & v_fec_remito_compra & "', "
        query = query & "obs_remito_compra = '" & Replace(v_obs_remito_compra, "'", "''") & "', "
        query = query & "suma_stock = " & CBool(v_suma_stock) & ", "
        query = query & "fk_id_producto_deposito = " & CLng(v_fk_id_producto_deposito) & ", "
        query = query & "fk_id_proveedor = " & CLng(v_fk_id_proveedor) & " "
        query = query & "WHERE (id_remito_compra = " & IDRemitoCompra & ")"
        '--------------------------------------------------------------------------

        conPostgreSQL.openConection("")
        banRes = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()

        actualizarRemito_Compra = banRes

    End Function

    ''' <summary>
    ''' Marks the row as 'anulado' instead of deleting it. It does not check the current state;
    ''' esPosible_Anular_Remito_Compra is the method that checks it.
    ''' </summary>
    Public Sub anularRemito_Compra(ByVal idRemitoCompra As Long)

        Dim banRes As Boolean

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        '--------------------------------------------------------------------------
        ' Anulamos el Remito_Compra
        query = "UPDATE Remitos_Compras "
        query = query & "SET estado_remito_compra = 'anulado' "
        query = query & "WHERE (id_remito_compra = " & idRemitoCompra & ")"
        '--------------------------------------------------------------------------

        banRes = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()

    End Sub

    ''' <summary>
    ''' Loads one remito into the fields, together with the provider's business name and the deposit
    ''' description.
    ''' </summary>
    Public Sub getRemito_Compra(ByVal id_remito_compra As Long)

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        '----------------------------------------------------------------------------------------------------------
        query = "SELECT "
        query = query & "rc.id_remito_compra, "
        query = query & "rc.fec_remito_compra, "
        query = query & "rc.nro_remito_compra, "
        query = query & "rc.nro_suc_remito_compra, "
        query = query & "rc.obs_remito_compra, "
        query = query & "rc.suma_stock, "
        query = query & "rc.fk_id_producto_deposito, "
        query = query & "pd.des_producto_deposito, "
        query = query & "rc.fk_id_proveedor, "
        query = query & "rc.estado_remito_compra, "
        query = query & "p.raz_soc_proveedor "
        ' The tables are joined through the WHERE clause, so a remito whose provider or deposit
        ' row is absent returns no row, just like an id that does not exist.
        query = query & "FROM Remitos_Compras AS rc, "
        query = query & "Productos_Depositos AS pd, "
        query = query & "Proveedores AS p "
        query = query & "WHERE rc.fk_id_proveedor = p.id_proveedor "
        query = query & "AND rc.fk_id_producto_deposito = pd.id_producto_deposito "
        query = query & "AND rc.id_remito_compra = " & id_remito_compra & " "
        '----------------------------------------------------------------------------------------------------------

        conPostgreSQL.consultas(query)
        ' The fields are read from the result of consultas after the connection has been closed.
        conPostgreSQL.closeConection()

        ' The id is taken through obtenerNumeroNoNulo and the other columns through
        ' obtenerValorNoNulo.
        v_id_remito_compra = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_remito_compra"))
        v_fec_remito_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_remito_compra"))
        v_nro_suc_remito_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_suc_remito_compra"))
        v_nro_remito_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_remito_compra"))
        v_obs_remito_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("obs_remito_compra"))
        v_suma_stock = util.obtenerValorNoNulo(conPostgreSQL.getCampo("suma_stock"))
        v_fk_id_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_proveedor"))
        v_raz_soc_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("raz_soc_proveedor"))
        v_estado_remito_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("estado_remito_compra"))
        v_fk_id_producto_deposito = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto_deposito"))
        v_des_producto_deposito = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto_deposito"))

    End Sub

    ''' <summary>
    ''' CLng raises an exception if the field is empty, for example after nuevoRemito_Compra or
    ''' before any load.
    ''' </summary>
    Public Function getid_remito_compra() As Long

        getid_remito_compra = CLng(v_id_remito_compra)

    End Function

    Public Function getnro_remito_compra() As Long

        getnro_remito_compra = CLng(v_nro_remito_compra)

    End Function

    Public Function getnro_suc_remito_compra() As Long

        getnro_suc_remito_compra = CLng(v_nro_suc_remito_compra)

    End Function

    Public Function getfec_remito_compra() As String

        getfec_remito_compra = v_fec_remito_compra

    End Function

    ''' <summary>
    ''' Returns the text stored by setsuma_stock or loaded from the database as it is, without the
    ''' CBool conversion that the save applies.
    ''' </summary>
    Public Function getsuma_stock() As String

        getsuma_stock = v_suma_stock

    End Function

    Public Function getobs_remito_compra() As String

        getobs_remito_compra = v_obs_remito_compra

    End Function

    Public Function getfk_id_proveedor() As Long

        getfk_id_proveedor = CLng(v_fk_id_proveedor)

    End Function

    Public Function getraz_soc_proveedor() As String

        getraz_soc_proveedor = v_raz_soc_proveedor

    End Function

    Public Function getestado_remito_compra() As String

        getestado_remito_compra = v_estado_remito_compra

    End Function

    Public Function getdes_producto_deposito() As String

        getdes_producto_deposito = v_des_producto_deposito

    End Function

    ''' <summary>
    ''' Unlike getfk_id_proveedor, this getter returns the stored text rather than a Long.
    ''' </summary>
    Public Function getfk_id_producto_deposito() As String

        getfk_id_producto_deposito = v_fk_id_producto_deposito

    End Function

    ''' <summary>
    ''' Reports whether any remito already uses this pair of branch number and remito number. When
    ''' one does, it also overwrites v_id_remito_compra with that remito's id and sets the duplicate
    ''' message.
    ''' </summary>
    Public Function existeRemito_Compra(ByVal nro_suc As Long, ByVal nro As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        '--------------------------------------------------------------------------------------------------------
        query = "SELECT rc.id_remito_compra "
        query = query & "FROM Remitos_Compras AS rc "
        query = query & "WHERE (rc.nro_remito_compra = " & nro & ") "
        query = query & "AND (rc.nro_suc_remito_compra = " & nro_suc & ") "
        '--------------------------------------------------------------------------------------------------------

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            existeRemito_Compra = False
        Else
            MensajedeError = "El remito con este número ya ha sido cargado !"
            ' If several rows match, the id comes from whichever row getCampo reads.
            v_id_remito_compra = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_remito_compra"))
            existeRemito_Compra = True
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Performs the same duplicate test for an edit. It excludes the row being edited, so saving a
    ''' remito with its own unchanged number does not count as a clash.
    ''' </summary>
    Public Function existeRemito_Compra_Actualizar(ByVal nro_suc As Long, ByVal nro As Long, ByVal idRemitoCompra As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        '--------------------------------------------------------------------------------------------------------
        query = "SELECT rc.id_remito_compra "
        query = query & "FROM Remitos_Compras AS rc "
        query = query & "WHERE (rc.nro_remito_compra = " & nro & ") "
        query = query & "AND (rc.nro_suc_remito_compra = " & nro_suc & ") "
        query = query & "AND (rc.id_remito_compra <> " & idRemitoCompra & ") "
        '--------------------------------------------------------------------------------------------------------

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            existeRemito_Compra_Actualizar = False
        Else
            MensajedeError = "El remito con este número ya ha sido cargado !"
            v_id_remito_compra = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_remito_compra"))
            existeRemito_Compra_Actualizar = True
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Returns True only when the id exists and is still 'activo'. The "already annulled" message
    ''' is also set when no row with that id exists at all.
    ''' </summary>
    Public Function esPosible_Anular_Remito_Compra(ByVal idRemitoCompra As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        '--------------------------------------------------------------------------------------------------------
        query = "SELECT * "
        query = query & "FROM Remitos_Compras AS rc "
        query = query & "WHERE (rc.id_remito_compra = " & idRemitoCompra & ") "
        query = query & "AND (rc.estado_remito_compra = 'activo') "
        '--------------------------------------------------------------------------------------------------------

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            esPosible_Anular_Remito_Compra = False
            MensajedeError = "El remito de compra con este número ya ha sido anulado.!"
        Else
            esPosible_Anular_Remito_Compra = True
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Physically removes the row, unlike anularRemito_Compra. It returns the result of
    ''' eliminacion.
    ''' </summary>
    Public Function eliminarRemito_Compra(ByVal id_remito_compra As Long) As Boolean

        Dim banRes As Boolean

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        '-------------------------------------------------------------------------------------------------------
        ' Eliminamos el Remito_Compra
        query = "DELETE "
        query = query & "FROM Remitos_Compras "
        query = query & "WHERE (id_remito_compra = " & id_remito_compra & ") "
        '-------------------------------------------------------------------------------------------------------

        banRes = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

        eliminarRemito_Compra = banRes

    End Function

    ''' <summary>
    ''' Returns the highest remito number recorded for the branch. When the branch has none, MAX
    ''' produces a single NULL row, and that NULL is passed through obtenerNumeroNoNulo. For
    ''' example, rows numbered 7 and 12 in branch 3 give 12.
    ''' </summary>
    Public Function getMayor_Nro_Remito(ByVal nro_suc As Long) As Long

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        '--------------------------------------------------------------------------------------------------------
        query = "SELECT "
        ' The alias nroRemitoCompra is the name that getCampo looks up below.
        query = query & "MAX(rc.nro_remito_compra) AS nroRemitoCompra "
        query = query & "FROM Remitos_Compras AS rc "
        query = query & "WHERE (rc.nro_suc_remito_compra = " & nro_suc & ") "
        '--------------------------------------------------------------------------------------------------------

        conPostgreSQL.consultas(query)

        getMayor_Nro_Remito = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("nroRemitoCompra"))
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Returns True if at least one remito, in any state, references the provider, annulled ones
    ''' included.
    ''' </summary>
    Public Function existeProveedor_en_Remitos_Compras(ByVal idProveedor As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        '--------------------------------------------------------------------------------------------------------
        query = "SELECT * "
        query = query & "FROM Remitos_Compras "
        query = query & "WHERE (fk_id_proveedor = " & idProveedor & ") "
        '--------------------------------------------------------------------------------------------------------

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            existeProveedor_en_Remitos_Compras = False
        Else
            existeProveedor_en_Remitos_Compras = True
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Performs the same reference test for a deposit, matched against fk_id_producto_deposito.
    ''' </summary>
    Public Function existeDeposito_en_Remitos_Compras(ByVal idDeposito As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        '--------------------------------------------------------------------------------------------------------
        query = "SELECT * "
        query = query & "FROM Remitos_Compras "
        query = query & "WHERE (fk_id_producto_deposito = " & idDeposito & ") "
        '--------------------------------------------------------------------------------------------------------

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            existeDeposito_en_Remitos_Compras = False
        Else
            existeDeposito_en_Remitos_Compras = True
        End If

        conPostgreSQL.closeConection()

    End Function

End Class
