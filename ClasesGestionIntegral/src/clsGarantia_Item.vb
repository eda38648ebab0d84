' Keeps one warranty item, a Garantias_Items row that points to its warranty through
' fk_id_garantia, in private string fields filled by the setters or by getGarantia.
' guardarGarantiaItem inserts and actualizarGarantia updates from those fields.
' eliminarGarantiaItem deletes one item by its id, and eliminarGarantiaItems deletes every item of
' a warranty. Each database method creates, opens and closes its own conPostgreSQL object, and
' numeric values stay as text until CLng converts them.
Imports System.Data.OleDb
Imports ClasesConexionGestionIntegral
Imports ClasesConexionGestionIntegral.clsConectarPostgreSQL

Public Class clsGarantia_Item

    '********************** Inicio Variables Privadas **********************
    Private util As clsUtilidades = New clsUtilidades()
    Private MensajedeError As String
    Private query As String

    'Datos de la Garantia
    Private v_id_garantia_item As String
    Private v_fec_garantia_item As String
    ''' <summary>
    ''' fk_id_operario and fk_id_garantia must hold text CLng accepts before saving.
    ''' nuevaGarantiaItem leaves them empty, and CLng on an empty string throws.
    ''' </summary>
    Private v_fk_id_operario As String
    Private v_des_operario As String
    Private v_fk_id_garantia As String
    Private v_generador_garantia As String

    'Datos Varios
    Private v_obs_garantia As String
    '********************** Fin Variables Privadas *************************

    '********************** Inicio Funciones Publicas **********************
    Public Sub nuevaGarantiaItem()
        Me.v_id_garantia_item = ""
        Me.v_fec_garantia_item = ""
        Me.v_fk_id_operario = ""
        Me.v_fk_id_garantia = ""
        'Datos del Vehiculo
        Me.v_generador_garantia = ""
        'Datos Varios
        Me.v_obs_garantia = ""
    End Sub

    Public Function guardarGarantiaItem() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL()

        ' Follows the same rules as the warranty insert. generador_garantia and obs_garantia have
        ' single quotes doubled, the date goes in as setfec_garantia_item formatted it, and both
        ' keys are converted with CLng. id_garantia_item is not listed, so the table default
        ' supplies it.
        query = "INSERT INTO Garantias_Items "
        query = query & "(fec_garantia_item, "
        query = query & "generador_garantia, "
        query = query & "obs_garantia, "
        query = query & "fk_id_operario, "
        query = query & "fk_id_garantia) "
        query = query & "VALUES ('" & Me.v_fec_garantia_item & "', "
        query = query & "'" & Replace(Me.v_generador_garantia, "'", "''") & "', "
        query = query & "'" & Replace(Me.v_obs_garantia, "'", "''") & "', "
        query = query & CLng(Me.v_fk_id_operario) & ", "
        query = query & CLng(Me.v_fk_id_garantia) & ") "
        conPostgreSQL.openConection("")
        guardarGarantiaItem = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
    End Function

    Public Sub actualizarGarantia(ByVal idGarantia As Long)
        conPostgreSQL = New clsConectarPostgreSQL()
        ' idGarantia is compared with id_garantia_item, not with fk_id_garantia. Because
        ' fk_id_garantia is not in the SET list, an update never moves an item to another
        ' warranty.
        query = "UPDATE Garantias_Items "
        query = query & "SET fec_garantia_item = '" & Me.v_fec_garantia_item & "', "
        query = query & "generador_garantia = '" & Replace(Me.v_generador_garantia, "'", "''") & "', "
        query = query & "obs_garantia = '" & Replace(Me.v_obs_garantia, "'", "''") & "', "
        query = query & "fk_id_operario = " & CLng(Me.v_fk_id_operario) & " "
        query = query & "WHERE (id_garantia_item = " & idGarantia & ")"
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
    Public Sub setgenerador_garantia(ByVal strValor As String)
        Me.v_generador_garantia = strValor
    End Sub

    Public Sub setobs_garantia(ByVal strValor As String)
        Me.v_obs_garantia = strValor
    End Sub

    Public Sub setfec_garantia_item(ByVal fec_garantia_item As String)
        ' CDate reads the text in the current culture, and Format rewrites it as yyyy-MM-dd
        ' HH:mm:ss for the SQL. Text that cannot be parsed throws here.
        Me.v_fec_garantia_item = Format(CDate(fec_garantia_item), "yyyy-MM-dd HH:mm:ss")
    End Sub

    Public Sub setfk_id_operario(ByVal fk_id_operario As String)
        Me.v_fk_id_operario = fk_id_operario
    End Sub

    Public Sub setfk_id_garantia(ByVal fk_id_garantia As String)
        Me.v_fk_id_garantia = fk_id_garantia
    End Sub

    Public Sub getGarantia(ByVal id_garantia_item As Long)
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        ' The operarios join in the WHERE clause means an item whose operator row is missing is
        ' not found. Values are read after closeConection, from the result consultas stored.
        query = "SELECT "
        query = query & "gi.id_garantia_item, "
        query = query & "gi.fec_garantia_item, "
        query = query & "gi.generador_garantia, "
        query = query & "gi.obs_garantia, "
        query = query & "gi.fk_id_operario, "
        query = query & "gi.fk_id_garantia, "
        query = query & "o.des_operario "
        query = query & "FROM Garantias_Items AS gi, "
        query = query & "operarios AS o "
        query = query & "WHERE gi.fk_id_operario = o.id_operario "
        query = query & "AND gi.id_garantia_item = " & id_garantia_item & " "
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        Me.v_id_garantia_item = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_garantia_item"))
        Me.v_fec_garantia_item = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_garantia_item"))
        Me.v_fk_id_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_operario"))
        Me.v_des_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_operario"))
        Me.v_fk_id_garantia = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_garantia"))
        Me.v_generador_garantia = util.obtenerValorNoNulo(conPostgreSQL.getCampo("generador_garantia"))

        Me.v_obs_garantia = util.obtenerValorNoNulo(conPostgreSQL.getCampo("obs_garantia"))
    End Sub

    'Metodos get
    Public Function getid_garantia_item() As Long
        ' These CLng getters throw on the empty text that nuevaGarantiaItem leaves, so call them
        ' after getGarantia or the setters.
        getid_garantia_item = CLng(Me.v_id_garantia_item)
    End Function

    Public Function getfec_garantia_item() As String
        getfec_garantia_item = Me.v_fec_garantia_item
    End Function

    Public Function getfk_id_operario() As Long
        getfk_id_operario = CLng(Me.v_fk_id_operario)
    End Function

    Public Function getfk_id_garantia() As Long
        getfk_id_garantia = CLng(Me.v_fk_id_garantia)
    End Function

    Public Function getgenerador_garantia() As String
        getgenerador_garantia = Me.v_generador_garantia
    End Function

    Public Function getdes_operario() As String
        getdes_operario = Me.v_des_operario
    End Function

    Public Function getobs_garantia() As String
        getobs_garantia = Me.v_obs_garantia
    End Function

    ''' <summary>
    ''' Removes a single item by its own id. eliminarGarantiaItems below removes all items of one
    ''' warranty.
    ''' </summary>
    Public Function eliminarGarantiaItem(ByVal id_garantia_item As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "DELETE "
        query = query & "FROM Garantias_Items "
        query = query & "WHERE (id_garantia_item = " & id_garantia_item & ") "
        eliminarGarantiaItem = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function

    Public Function eliminarGarantiaItems(ByVal IDGarantia As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "DELETE "
        query = query & "FROM Garantias_Items "
        ' Matches on fk_id_garantia, so every item of the warranty is removed in one statement.
        ' For a warranty with no items, no rows are deleted.
        query = query & "WHERE fk_id_garantia = " & IDGarantia & " "
        eliminarGarantiaItems = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function
    '********************** Fin Funciones Publicas *************************
End Class
