''' <summary>
''' Manages rows of Conceptos_x_Items_Remitos_Transito, each linking a concept from
''' Conceptos_Remitos_Transito to an item id, and keeps one such link plus its concept description
''' in memory. The ids are held as strings: the setters store Long-converted text, and the getters
''' and guardarConcepto_x_Item_Remito_Transito convert it back with CType, so the fields need
''' numeric text. getConcepto_x_Item_Remito_Transito loads a link by its own id, while
''' existeConcepto_x_Item_Remito_Transito and eliminarConcepto_x_Item_Remito_Transito work by item
''' id. Every query goes through the shared conPostgreSQL object, which each call replaces with a
''' new connection object.
''' </summary>
Public Class clsConcepto_x_Item_Remito_Transito


#Region "Variables Locales"
    'Controladores
    Private util As clsUtilidades 'objeto para obtener valores no nulos

    'Datos de Errores
    Private MensajedeError As String

    'Datos
    Private query As String

    'Datos de Concepto
    Private v_id_concepto_x_item_remito_transito As String
    Private v_fk_id_item_remito_transito As String
    Private v_fk_id_concepto_remito_transito As String
    Private v_des_concepto_remito_transito As String
#End Region

#Region "Constructor"
    Public Sub New()
        Me.util = New clsUtilidades
    End Sub
#End Region

#Region "Creacion y persistencia"
    ''' <summary>
    ''' Leaves every id as an empty string; CType of an empty string to Long throws
    ''' InvalidCastException, so both setters must run before
    ''' guardarConcepto_x_Item_Remito_Transito, and a load must run before the Long getters.
    ''' </summary>
    Public Sub nuevoConcepto_x_Item_Remito_Transito()
        Me.v_id_concepto_x_item_remito_transito = ""
        Me.v_des_concepto_remito_transito = ""
        Me.v_fk_id_concepto_remito_transito = ""
        Me.v_fk_id_item_remito_transito = ""
    End Sub
    Public Function guardarConcepto_x_Item_Remito_Transito() As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Me.query = "INSERT INTO Conceptos_x_Items_Remitos_Transito "
        Me.query += "(fk_id_concepto_remito_transito, "
        Me.query += "fk_id_item_remito_transito) "
        ' Both foreign keys are converted to Long while the SQL is built, so the VALUES list holds
        ' only numbers, e.g. concept 3 and item 42 give VALUES (3, 42); the link's own id is left
        ' to the database.
        Me.query += "VALUES (" & CType(Me.v_fk_id_concepto_remito_transito, Long) & ", "
        Me.query += CType(Me.v_fk_id_item_remito_transito, Long) & ") "
        guardarConcepto_x_Item_Remito_Transito = conPostgreSQL.insercion(Me.query)
        conPostgreSQL.closeConection()
    End Function
#End Region

#Region "Manejo de Errores"
    Public Function getMensajedeError() As String
        getMensajedeError = Me.MensajedeError
    End Function
    Public Sub limpiarMensajedeError()
        Me.MensajedeError = ""
    End Sub
#End Region

#Region "Seters"
    Public Sub setfk_id_concepto_remito_transito(ByVal fk_id_concepto_remito_transito As String)
        ' The text is parsed to Long and stored back as its plain decimal string, e.g. "007"
        ' becomes "7"; non-numeric text throws here instead of at save time.
        Me.v_fk_id_concepto_remito_transito = CType(fk_id_concepto_remito_transito, Long)
    End Sub
    Public Sub setfk_id_item_remito_transito(ByVal fk_id_item_remito_transito As String)
        Me.v_fk_id_item_remito_transito = CType(fk_id_item_remito_transito, Long)
    End Sub
#End Region

#Region "Getters"
    Public Sub getConcepto_x_Item_Remito_Transito(ByVal id_concepto_x_item_remito_transito As Long)
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Me.query = "SELECT cirt.id_concepto_x_item_remito_transito, "
        Me.query += "cirt.fk_id_concepto_remito_transito, "
        Me.query += "cirt.fk_id_item_remito_transito, "
        Me.query += "crt.des_concepto_remito_transito "
        Me.query += "FROM Conceptos_x_Items_Remitos_Transito AS cirt, "
        Me.query += "Conceptos_Remitos_Transito AS crt "
        ' The WHERE joins each link to its concept, so a link whose concept id has no matching
        ' concept row returns nothing.
        Me.query += "WHERE cirt.fk_id_concepto_remito_transito = crt.id_concepto_remito_transito "
        Me.query += "AND cirt.id_concepto_x_item_remito_transito = " & id_concepto_x_item_remito_transito & " "
        conPostgreSQL.consultas(Me.query)
        conPostgreSQL.closeConection()
        ' All four fields are overwritten from the current row; the id goes through
        ' obtenerNumeroNoNulo while the other columns go through obtenerValorNoNulo.
        Me.v_id_concepto_x_item_remito_transito = Me.util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_concepto_x_item_remito_transito"))
        Me.v_fk_id_concepto_remito_transito = Me.util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_concepto_remito_transito"))
        Me.v_fk_id_item_remito_transito = Me.util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_item_remito_transito"))
        Me.v_des_concepto_remito_transito = Me.util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_concepto_remito_transito"))
    End Sub
#End Region

#Region "Existencia"
    Public Function existeConcepto_x_Item_Remito_Transito(ByVal id_item_remito_transito As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Me.query = "SELECT cirt.id_concepto_x_item_remito_transito, "
        Me.query += "cirt.fk_id_concepto_remito_transito, "
        Me.query += "cirt.fk_id_item_remito_transito, "
        Me.query += "crt.des_concepto_remito_transito "
        Me.query += "FROM Conceptos_x_Items_Remitos_Transito AS cirt, "
        Me.query += "Conceptos_Remitos_Transito AS crt "
        Me.query += "WHERE cirt.fk_id_concepto_remito_transito = crt.id_concepto_remito_transito "
        ' Filters by item id, not link id; when an item has several concepts the fields come from
        ' the row getCampo is positioned on, and the query has no ORDER BY to fix which one that
        ' is.
        Me.query += "AND cirt.fk_id_item_remito_transito = " & id_item_remito_transito & " "
        conPostgreSQL.consultas(Me.query)
        conPostgreSQL.closeConection()

        If conPostgreSQL.estaVacio Then
            existeConcepto_x_Item_Remito_Transito = False
        Else
            ' Only the description and the concept id are copied; the link id and the item id keep
            ' whatever they held before.
            existeConcepto_x_Item_Remito_Transito = True
            Me.v_des_concepto_remito_transito = Me.util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_concepto_remito_transito"))
            Me.v_fk_id_concepto_remito_transito = Me.util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_concepto_remito_transito"))
        End If
    End Function
#End Region

#Region "Eliminacion"
    Public Function eliminarConcepto_x_Item_Remito_Transito(ByVal iditem_remito_transito As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Me.query = "DELETE "
        Me.query += "FROM Conceptos_x_Items_Remitos_Transito "
        ' Removes every concept link of the item in one statement, e.g. item 42 with three
        ' concepts loses all three rows.
        Me.query += "WHERE (fk_id_item_remito_transito = " & iditem_remito_transito & ") "
        eliminarConcepto_x_Item_Remito_Transito = conPostgreSQL.eliminacion(Me.query)
        conPostgreSQL.closeConection()
    End Function
#End Region

#Region "Getters"
    ''' <summary>
    ''' Converts the stored text back to Long; the empty string left by
    ''' nuevoConcepto_x_Item_Remito_Transito throws here.
    ''' </summary>
    Public Function getid_concepto_x_item_remito_transito() As Long
        getid_concepto_x_item_remito_transito = CType(Me.v_id_concepto_x_item_remito_transito, Long)
    End Function
    Public Function getdes_concepto_remito_transito() As String
        getdes_concepto_remito_transito = Me.v_des_concepto_remito_transito
    End Function
    Public Function getfk_id_concepto_remito_transito() As Long
        getfk_id_concepto_remito_transito = CType(Me.v_fk_id_concepto_remito_transito, Long)
    End Function
    Public Function getfk_id_item_remito_transito() As Long
        getfk_id_item_remito_transito = CType(Me.v_fk_id_item_remito_transito, Long)
    End Function
#End Region

End Class
