' Keeps one sales delivery-note item as text fields (quantity, bul, amount and parent note id) and
' saves, loads or deletes rows of Items_Remitos_Ventas. guardarItem_Remito_Venta converts every
' field while building the INSERT, and only then creates and opens the connection.
' getItem_Remito_Venta reads one row back into the same text fields, and the typed get methods
' convert that text on return. Each database call uses its own clsConectarPostgreSQL and
' overwrites the shared query field.
Imports ClasesConexionGestionIntegral

Public Class clsItem_Remito_Venta

    'Objetos que necesita para trabajar
    Private util As New clsUtilidades
    Private MensajedeError As String
    Private query As String

    'Variables que definen la clase 
    Private v_id_item_remito_venta As String
    Private v_can_item_remito_venta As String
    Private v_imp_item_remito_venta As String
    Private v_bul_item_remito_venta As String
    Private v_fk_id_remito_venta As String

    'Metodos de la clase  
    'Constructor
    Public Sub New()
    End Sub

    'Funcion para limpiar las variables de la clase   
    Public Sub nuevoItem_Remito_Venta()

        ' Every field becomes an empty string, and CDbl or CLng of an empty string throws. All
        ' four set methods must therefore run before guardarItem_Remito_Venta.
        v_id_item_remito_venta = ""
        v_can_item_remito_venta = ""
        v_fk_id_remito_venta = ""
        v_imp_item_remito_venta = ""
        v_bul_item_remito_venta = ""

    End Sub

    'Funcion para almacenar en la base de datos las variables de la clase   
    Public Function guardarItem_Remito_Venta() As Boolean

        ' The whole INSERT is built before any connection object exists, so a value that does not
        ' convert throws before anything is opened.
        query = "INSERT INTO Items_Remitos_Ventas "
        query = query & "(can_item_remito_venta, "
        query = query & "bul_item_remito_venta, "
        query = query & "imp_item_remito_venta, "
        query = query & "fk_id_remito_venta) "
        ' Each number is parsed in the current culture and written with InvariantCulture. For
        ' example, a quantity "2,5" under a decimal-comma culture is sent as 2.5, which keeps the
        ' four values aligned with the four columns.
        query = query & "VALUES (" & CDbl(v_can_item_remito_venta).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & CDbl(v_bul_item_remito_venta).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & CDbl(v_imp_item_remito_venta).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & CLng(v_fk_id_remito_venta) & ") "

        ' A fresh connection object replaces whatever conPostgreSQL held, and the result of
        ' insercion becomes the return value.
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        guardarItem_Remito_Venta = conPostgreSQL.insercion(query)

        conPostgreSQL.closeConection()
    End Function

    'Funciones para setear errores 
    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function
    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    'Funciones para modificar las variables correspondientes a la clase  
    Public Sub setcan_item_remito_venta(ByVal can_item_remito_venta As String)
        Me.v_can_item_remito_venta = can_item_remito_venta
    End Sub
    Public Sub setfk_id_remito_venta(ByVal fk_id_remito_venta As String)
        Me.v_fk_id_remito_venta = fk_id_remito_venta
    End Sub
    Public Sub setimp_item_remito_venta(ByVal imp_item_remito_venta As String)
        Me.v_imp_item_remito_venta = imp_item_remito_venta
    End Sub
    Public Sub setbul_item_remito_venta(ByVal bul_item_remito_venta As String)
        Me.v_bul_item_remito_venta = bul_item_remito_venta
    End Sub

    ''' <summary>
    ''' Loads one item by its id; because the id is a Long, only a number goes into the WHERE
    ''' clause.
    ''' </summary>
    Public Sub getItem_Remito_Venta(ByVal id_item_remito_venta As Long)

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT irv.id_item_remito_venta, "
        query = query & "irv.can_item_remito_venta, "
        query = query & "irv.bul_item_remito_venta, "
        query = query & "irv.imp_item_remito_venta, "
        query = query & "irv.fk_id_remito_venta "
        query = query & "FROM Items_Remitos_Ventas AS irv "
        query = query & "WHERE irv.id_item_remito_venta = " & id_item_remito_venta & " "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        ' Quantity, bul and amount go through obtenerNumeroNoNulo, and only the parent id uses
        ' obtenerValorNoNulo. All of these are read after closeConection.
        v_id_item_remito_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_item_remito_venta"))
        v_can_item_remito_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("can_item_remito_venta"))
        v_bul_item_remito_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("bul_item_remito_venta"))
        v_imp_item_remito_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_item_remito_venta"))
        v_fk_id_remito_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_remito_venta"))
    End Sub

    'Funciones para obtener las variables de la clase 
    Public Function getid_item_remito_venta() As Long
        ' The typed get methods convert the stored text implicitly; an empty string throws
        ' InvalidCastException, and the Double getters parse in the current culture.
        Return v_id_item_remito_venta
    End Function
    Public Function getcan_item_remito_venta() As Double
        Return v_can_item_remito_venta
    End Function
    Public Function getimp_item_remito_venta() As Double
        Return v_imp_item_remito_venta
    End Function
    Public Function getbul_item_remito_venta() As Double
        Return v_bul_item_remito_venta
    End Function
    Public Function getfk_id_remito_venta() As Long
        Return v_fk_id_remito_venta
    End Function

    ''' <summary>
    ''' Deletes every item of the given sales delivery note in one statement and returns the result
    ''' of eliminacion.
    ''' </summary>
    Public Function eliminarItem_Remito_Venta_x_idRemitoVenta(ByVal idRemitoVenta As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM Items_Remitos_Ventas "
        query = query & "WHERE (fk_id_remito_venta = " & idRemitoVenta & ") "

        eliminarItem_Remito_Venta_x_idRemitoVenta = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()
    End Function
End Class
