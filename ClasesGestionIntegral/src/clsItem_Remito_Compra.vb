' Keeps one purchase delivery-note item, its quantity and parent note id, as text, and saves,
' loads or deletes rows of Items_Remitos_Compras. Each database call uses a new
' clsConectarPostgreSQL. The set methods fill the fields after nuevoItem_Remito_Compra clears
' them. CDbl and CLng convert the fields when guardarItem_Remito_Compra builds the INSERT, and the
' typed get methods convert them again implicitly when they return.
Imports ClasesConexionGestionIntegral

Public Class clsItem_Remito_Compra

    'Objetos que necesita para trabajar
    Private util As New clsUtilidades
    Private MensajedeError As String
    Private query As String

    'Variables que definen la clase 
    Private v_id_item_remito_compra As String
    Private v_can_item_remito_compra As String
    Private v_fk_id_remito_compra As String

    'Metodos de la clase  
    'Constructor
    Public Sub New()
    End Sub

    'Funcion para limpiar las variables de la clase   
    Public Sub nuevoItem_Remito_Compra()

        ' Empty strings make CDbl and CLng in guardarItem_Remito_Compra throw
        ' InvalidCastException, so both set methods must be called before saving.
        v_id_item_remito_compra = ""
        v_can_item_remito_compra = ""
        v_fk_id_remito_compra = ""

    End Sub

    'Funcion para almacenar en la base de datos las variables de la clase   
    Public Function guardarItem_Remito_Compra() As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' The close sits in a Finally block, so it still runs for the connection opened just above
        ' when a conversion in the VALUES part fails or insercion throws.
        Try

        query = "INSERT INTO Items_Remitos_Compras "
        query = query & "(can_item_remito_compra, "
        query = query & "fk_id_remito_compra) "
        ' The quantity is parsed in the current culture and written with InvariantCulture, so the
        ' decimal separator in the SQL is always a dot.
        query = query & "VALUES (" & CDbl(v_can_item_remito_compra).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & CLng(v_fk_id_remito_compra) & ") "

        guardarItem_Remito_Compra = conPostgreSQL.insercion(query)

        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function

    'Funciones para setear errores 
    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function
    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    'Funciones para modificar las variables correspondientes a la clase  
    Public Sub setcan_item_remito_compra(ByVal can_item_remito_compra As String)
        Me.v_can_item_remito_compra = can_item_remito_compra
    End Sub
    Public Sub setfk_id_remito_compra(ByVal fk_id_remito_compra As String)
        Me.v_fk_id_remito_compra = fk_id_remito_compra
    End Sub

    ''' <summary>
    ''' Loads one item by its id from a single table. The fields are read from conPostgreSQL after
    ''' closeConection.
    ''' </summary>
    Public Sub getItem_Remito_Compra(ByVal id_item_remito_compra As Long)

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT irc.id_item_remito_compra, "
        query = query & "irc.can_item_remito_compra, "
        query = query & "irc.fk_id_remito_compra "
        query = query & "FROM Items_Remitos_Compras AS irc "
        query = query & "WHERE irc.id_item_remito_compra = " & id_item_remito_compra & " "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        v_id_item_remito_compra = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_item_remito_compra"))
        v_can_item_remito_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("can_item_remito_compra"))
        v_fk_id_remito_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_remito_compra"))
    End Sub

    'Funciones para obtener las variables de la clase 
    Public Function getid_item_remito_compra() As Long
        ' The stored text is converted implicitly on return; an empty string, as left by
        ' nuevoItem_Remito_Compra, throws InvalidCastException.
        Return v_id_item_remito_compra
    End Function
    Public Function getcan_item_remito_compra() As Double
        Return v_can_item_remito_compra
    End Function
    Public Function getfk_id_remito_compra() As Long
        Return v_fk_id_remito_compra
    End Function

    ''' <summary>
    ''' Removes all items of the given purchase delivery note at once and returns the result of
    ''' eliminacion.
    ''' </summary>
    Public Function eliminarItem_Remito_Compra_x_idRemitoCompra(ByVal idRemitoCompra As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM Items_Remitos_Compras "
        query = query & "WHERE (fk_id_remito_compra = " & idRemitoCompra & ") "

        eliminarItem_Remito_Compra_x_idRemitoCompra = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()
    End Function
End Class
