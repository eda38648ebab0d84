' Keeps one warranty record, a Garantias row, in private string fields that callers fill through
' the set methods or load with getGarantia and read back through the get methods. guardarGarantia
' inserts and actualizarGarantia updates from those fields, while eliminarGarantia and
' existeCliente_en_Garantias act directly on ids. Every database method creates its own
' conPostgreSQL object, opens it, runs one statement and closes it, so no connection is held
' between calls. Numeric values stay as text until the SQL is built or a getter runs, where CLng
' or CDbl converts them.
Imports System.Data.OleDb
Imports ClasesConexionGestionIntegral
Imports ClasesConexionGestionIntegral.clsConectarPostgreSQL

Public Class clsGarantia

    '********************** Inicio Variables Privadas **********************
    Private util As clsUtilidades = New clsUtilidades()
    Private MensajedeError As String
    Private query As String

    'Datos de la Garantia
    Private v_id_garantia As String
    ''' <summary>
    ''' The set methods store both dates already formatted as yyyy-MM-dd HH:mm:ss, so they are
    ''' concatenated into the SQL as they are.
    ''' </summary>
    Private v_fec_vta_garantia As String
    Private v_fec_vto_garantia As String
    ''' <summary>
    ''' The receipt number, the branch number and the two foreign keys must hold text CLng accepts
    ''' before guardarGarantia or actualizarGarantia runs. An empty string, as nuevaGarantia leaves
    ''' them, makes CLng throw.
    ''' </summary>
    Private v_nro_comprobante As String
    Private v_nro_suc_comprobante As String
    Private v_fk_id_operario As String
    ''' <summary>
    ''' Filled only from the operarios join in getGarantia and never written to Garantias.
    ''' </summary>
    Private v_des_operario As String
    Private v_fk_id_cliente As String

    'Datos del Vehiculo
    Private v_marca As String
    Private v_vehiculo As String
    Private v_patente As String

    'Datos Varios
    Private v_obs_garantia As String
    '********************** Fin Variables Privadas *************************

    '********************** Inicio Funciones Publicas **********************
    Public Sub nuevaGarantia()
        ' Resets every field to empty text so the next record starts clean. After this the numeric
        ' setters must be called before saving or before using the numeric getters.
        Me.v_id_garantia = ""
        Me.v_fec_vta_garantia = ""
        Me.v_nro_suc_comprobante = ""
        Me.v_des_operario = ""
        Me.v_nro_comprobante = ""
        Me.v_fk_id_operario = ""
        Me.v_fec_vto_garantia = ""
        Me.v_fk_id_cliente = ""
        'Datos del Vehiculo
        Me.v_marca = ""
        Me.v_vehiculo = ""
        Me.v_patente = ""
        'Datos Varios
        Me.v_obs_garantia = ""
    End Sub

    Public Function guardarGarantia() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL()

        ' Builds the INSERT by concatenation. Free-text values have single quotes doubled so each
        ' SQL literal stays closed, dates go in as the setters formatted them, and numbers go in
        ' bare after CLng. id_garantia is not in the column list, so its value comes from the
        ' table's default.
        query = "INSERT INTO Garantias "
        query = query & "(fec_vta_garantia, "
        query = query & "fec_vto_garantia, "
        query = query & "marca, "
        query = query & "obs_garantia, "
        query = query & "patente, "
        query = query & "vehiculo, "
        query = query & "nro_comprobante, "
        query = query & "nro_suc_comprobante, "
        query = query & "fk_id_operario, "
        query = query & "fk_id_cliente) "
        query = query & "VALUES ('" & Me.v_fec_vta_garantia & "', "
        query = query & "'" & Me.v_fec_vto_garantia & "', "
        query = query & "'" & Replace(Me.v_marca, "'", "''") & "', "
        query = query & "'" & Replace(Me.v_obs_garantia, "'", "''") & "', "
        query = query & "'" & Replace(Me.v_patente, "'", "''") & "', "
        query = query & "'" & Replace(Me.v_vehiculo, "'", "''") & "', "
        query = query & CLng(Me.v_nro_comprobante) & ", "
        query = query & CLng(Me.v_nro_suc_comprobante) & ", "
        query = query & CLng(Me.v_fk_id_operario) & ", "
        query = query & CLng(Me.v_fk_id_cliente) & ") "
        conPostgreSQL.openConection("")
        ' Returns what insercion reports. This method does not read back the id the new row
        ' received.
        guardarGarantia = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
    End Function

    Public Sub actualizarGarantia(ByVal idGarantia As Long)
        conPostgreSQL = New clsConectarPostgreSQL()
        ' Rewrites every stored column of the row whose id_garantia equals idGarantia from the
        ' current fields, using the same escaping and CLng conversions as the insert. As a Sub it
        ' gives the caller no result.
        query = "UPDATE Garantias "
        query = query & "SET fec_vta_garantia = '" & Me.v_fec_vta_garantia & "', "
        query = query & "fec_vto_garantia = '" & Me.v_fec_vto_garantia & "', "
        query = query & "marca = '" & Replace(Me.v_marca, "'", "''") & "', "
        query = query & "obs_garantia = '" & Replace(Me.v_obs_garantia, "'", "''") & "', "
        query = query & "patente = '" & Replace(Me.v_patente, "'", "''") & "', "
        query = query & "vehiculo = '" & Replace(Me.v_vehiculo, "'", "''") & "', "
        query = query & "nro_comprobante = " & CLng(Me.v_nro_comprobante) & ", "
        query = query & "nro_suc_comprobante = " & CLng(Me.v_nro_suc_comprobante) & ", "
        query = query & "fk_id_cliente = " & CLng(Me.v_fk_id_cliente) & ", "
        query = query & "fk_id_operario = " & CLng(Me.v_fk_id_operario) & " "
        query = query & "WHERE (id_garantia = " & idGarantia & ")"
        conPostgreSQL.openConection("")
        conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Sub

    Public Function getMensajedeError() As String
        getMensajedeError = Me.MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        Me.MensajedeError = ""
    End Sub

    'Metodos set
    Public Sub setpatente(ByVal strValor As String)
        Me.v_patente = strValor
    End Sub

    Public Sub setmarca(ByVal strValor As String)
        Me.v_marca = strValor
    End Sub

    Public Sub setobs_garantia(ByVal strValor As String)
        Me.v_obs_garantia = strValor
    End Sub

    Public Sub setvehiculo(ByVal strValor As String)
        Me.v_vehiculo = strValor
    End Sub

    Public Sub setnro_suc_comprobante(ByVal nro_suc_comprobante As String)
        Me.v_nro_suc_comprobante = nro_suc_comprobante
    End Sub

    Public Sub setnro_comprobante(ByVal nro_comprobante As String)
        Me.v_nro_comprobante = nro_comprobante
    End Sub

    Public Sub setfec_vta_garantia(ByVal fec_vta_garantia As String)
        ' CDate parses the text using the current culture, and Format rewrites it as yyyy-MM-dd
        ' HH:mm:ss, an ISO form PostgreSQL reads regardless of culture. Text that CDate cannot
        ' parse throws here, before anything reaches the database.
        Me.v_fec_vta_garantia = Format(CDate(fec_vta_garantia), "yyyy-MM-dd HH:mm:ss")
    End Sub

    Public Sub setfec_vto_garantia(ByVal fec_vto_garantia As String)
        Me.v_fec_vto_garantia = Format(CDate(fec_vto_garantia), "yyyy-MM-dd HH:mm:ss")
    End Sub

    Public Sub setfk_id_operario(ByVal fk_id_operario As String)
        Me.v_fk_id_operario = fk_id_operario
    End Sub

    Public Sub setfk_id_cliente(ByVal fk_id_cliente As String)
        Me.v_fk_id_cliente = fk_id_cliente
    End Sub

    Public Sub getGarantia(ByVal id_garantia As Long)
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        ' Joins Garantias to operarios through the WHERE clause, so a warranty whose
        ' fk_id_operario has no matching operarios row returns no row.
        query = "SELECT "
        query = query & "g.id_garantia, "
        query = query & "g.fec_vta_garantia, "
        query = query & "g.fec_vto_garantia, "
        query = query & "g.nro_comprobante, "
        query = query & "g.nro_suc_comprobante, "
        query = query & "g.marca, "
        query = query & "g.obs_garantia, "
        query = query & "g.patente, "
        query = query & "g.vehiculo, "
        query = query & "g.fk_id_operario, "
        query = query & "g.fk_id_cliente, "
        query = query & "o.des_operario "
        query = query & "FROM Garantias AS g, "
        query = query & "operarios AS o "
        query = query & "WHERE g.fk_id_operario = o.id_operario "
        query = query & "AND g.id_garantia = " & id_garantia & " "
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        ' Values are read after closeConection, from the result consultas left in conPostgreSQL,
        ' and each passes through a util helper before being stored as text.
        Me.v_id_garantia = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_garantia"))
        Me.v_fec_vta_garantia = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_vta_garantia"))
        Me.v_fec_vto_garantia = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_vto_garantia"))
        Me.v_nro_suc_comprobante = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("nro_suc_comprobante"))
        Me.v_nro_comprobante = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("nro_comprobante"))
        Me.v_fk_id_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_operario"))
        Me.v_des_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_operario"))
        Me.v_fk_id_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cliente"))

        Me.v_marca = util.obtenerValorNoNulo(conPostgreSQL.getCampo("marca"))
        Me.v_vehiculo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("vehiculo"))

        Me.v_obs_garantia = util.obtenerValorNoNulo(conPostgreSQL.getCampo("obs_garantia"))
        Me.v_patente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("patente"))
    End Sub

    'Metodos get
    Public Function getid_garantia() As Long
        ' The CLng and CDbl getters throw if their field is empty text, so call them only after
        ' getGarantia or the matching setters have filled it.
        getid_garantia = CLng(Me.v_id_garantia)
    End Function

    Public Function getnro_comprobante() As String
        getnro_comprobante = Me.v_nro_comprobante
    End Function

    Public Function getnro_suc_comprobante() As Double
        ' Converted to Double, while getnro_comprobante hands back the stored string unchanged.
        getnro_suc_comprobante = CDbl(Me.v_nro_suc_comprobante)
    End Function

    Public Function getfec_vta_garantia() As String
        getfec_vta_garantia = Me.v_fec_vta_garantia
    End Function

    Public Function getfec_vto_garantia() As String
        getfec_vto_garantia = Me.v_fec_vto_garantia
    End Function

    Public Function getfk_id_operario() As Long
        getfk_id_operario = CLng(Me.v_fk_id_operario)
    End Function

    Public Function getfk_id_cliente() As Long
        getfk_id_cliente = CLng(Me.v_fk_id_cliente)
    End Function

    Public Function getmarca() As String
        getmarca = Me.v_marca
    End Function

    Public Function getvehiculo() As String
        getvehiculo = Me.v_vehiculo
    End Function

    Public Function getpatente() As String
        getpatente = Me.v_patente
    End Function

    Public Function getdes_operario() As String
        getdes_operario = Me.v_des_operario
    End Function

    Public Function getobs_garantia() As String
        getobs_garantia = Me.v_obs_garantia
    End Function

    Public Function eliminarGarantia(ByVal id_garantia As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        ' Deletes only the Garantias row. Its Garantias_Items rows are removed separately by
        ' clsGarantia_Item.eliminarGarantiaItems, which matches on fk_id_garantia.
        query = "DELETE "
        query = query & "FROM Garantias "
        query = query & "WHERE (id_garantia = " & id_garantia & ") "
        eliminarGarantia = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function

    Public Function existeCliente_en_Garantias(ByVal idCliente As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        ' Any row with this client id makes the result non-empty, so the function returns True for
        ' one or many warranties and False only when estaVacio reports no rows.
        query = "SELECT * "
        query = query & "FROM Garantias "
        query = query & "WHERE (fk_id_cliente = " & idCliente & ") "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio() Then
            existeCliente_en_Garantias = False
        Else
            existeCliente_en_Garantias = True
        End If
        conPostgreSQL.closeConection()
    End Function
    '********************** Fin Funciones Publicas *************************
End Class
