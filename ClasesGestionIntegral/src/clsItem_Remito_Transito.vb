' Queries and writes single item lines of transit remitos: it saves one line, loads one back by
' id, and deletes all lines of a remito. The values are kept as strings and only become numbers
' when the INSERT is built or a getter is called. Each setter must therefore get numeric text
' before guardarItem_Remito_Transito or a getter runs. Each database method assigns a new
' clsConectarPostgreSQL to the conPostgreSQL variable, then opens it, runs one statement and
' closes it.
Imports ClasesConexionGestionIntegral

Public Class clsItem_Remito_Transito
    Private util As New clsUtilidades
    Private MensajedeError As String
    Private query As String
    Private v_id_item_remito_transito As String
    Private v_can_item_remito_transito As String
    Private v_imp_item_remito_transito As String
    Private v_bul_item_remito_transito As String
    Private v_fk_id_remito_transito As String

    ''' <summary>
    ''' This resets all five fields to empty strings, which CDbl and CLng reject. A save or any
    ''' getter called right after a reset throws InvalidCastException until the setters supply
    ''' values.
    ''' </summary>
    Public Sub nuevoItem_Remito_Transito()
        v_id_item_remito_transito = ""
        v_can_item_remito_transito = ""
        v_fk_id_remito_transito = ""
        v_imp_item_remito_transito = ""
        v_bul_item_remito_transito = ""
    End Sub

    Public Function guardarItem_Remito_Transito() As Boolean
        Dim flag As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try
        query = "INSERT INTO Items_Remitos_Transito "
        query &= "(can_item_remito_transito, "
        query &= "bul_item_remito_transito, "
        query &= "imp_item_remito_transito, "
        query &= "fk_id_remito_transito) "
        ' CDbl parses with the current culture, and ToString(InvariantCulture) writes a dot as the
        ' decimal separator. Under a comma-decimal culture, "1,5" reaches SQL as 1.5 and cannot
        ' split the VALUES list. Non-numeric text throws here before anything is sent, and the
        ' Finally block still closes the connection.
        query &= "VALUES (" & CDbl(v_can_item_remito_transito).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= CDbl(v_bul_item_remito_transito).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= CDbl(v_imp_item_remito_transito).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        ' The id column is not part of the INSERT, so a save never writes
        ' v_id_item_remito_transito. The new row's id has to be read afterwards, for example
        ' through MaximoValor in clsItems_Remitos_Transito.
        query &= CLng(v_fk_id_remito_transito).ToString(System.Globalization.CultureInfo.InvariantCulture) & ") "
        ' The Boolean that insercion returns becomes the method's result unchanged.
        flag = conPostgreSQL.insercion(query)
        Finally
        conPostgreSQL.closeConection()
        End Try
        Return flag
    End Function

    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setcan_item_remito_transito(ByVal can_item_remito_transito As String)
        v_can_item_remito_transito = can_item_remito_transito
    End Sub

    Public Sub setfk_id_remito_transito(ByVal fk_id_remito_transito As String)
        v_fk_id_remito_transito = fk_id_remito_transito
    End Sub

    Public Sub setimp_item_remito_transito(ByVal imp_item_remito_transito As String)
        v_imp_item_remito_transito = imp_item_remito_transito
    End Sub

    Public Sub setbul_item_remito_transito(ByVal bul_item_remito_transito As String)
        v_bul_item_remito_transito = bul_item_remito_transito
    End Sub

    ''' <summary>
    ''' The id arrives as a Long, so concatenating it can only add digits to the WHERE clause. The
    ''' fields are read after closeConection, from the row the connection object kept from
    ''' consultas.
    ''' </summary>
    Public Sub getItem_Remito_Transito(ByVal id_item_remito_transito As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT irt.id_item_remito_transito, "
        query &= "irt.can_item_remito_transito, "
        query &= "irt.bul_item_remito_transito, "
        query &= "irt.imp_item_remito_transito, "
        query &= "irt.fk_id_remito_transito "
        query &= "FROM Items_Remitos_Transito AS irt "
        query &= "WHERE irt.id_item_remito_transito = " & id_item_remito_transito & " "
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        v_id_item_remito_transito = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_item_remito_transito"))
        v_can_item_remito_transito = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("can_item_remito_transito"))
        v_bul_item_remito_transito = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("bul_item_remito_transito"))
        v_imp_item_remito_transito = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_item_remito_transito"))
        v_fk_id_remito_transito = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_remito_transito"))
    End Sub

    ''' <summary>
    ''' Each getter converts the stored text on every call. A field still empty after
    ''' nuevoItem_Remito_Transito makes its getter throw.
    ''' </summary>
    Public Function getid_item_remito_transito() As Long
        Return CLng(v_id_item_remito_transito)
    End Function

    Public Function getcan_item_remito_transito() As Double
        Return CDbl(v_can_item_remito_transito)
    End Function

    Public Function getimp_item_remito_transito() As Double
        Return CDbl(v_imp_item_remito_transito)
    End Function

    Public Function getbul_item_remito_transito() As Double
        Return CDbl(v_bul_item_remito_transito)
    End Function

    Public Function getfk_id_remito_transito() As Long
        Return CLng(v_fk_id_remito_transito)
    End Function

    ''' <summary>
    ''' This removes every line whose fk_id_remito_transito equals the given remito id, not one
    ''' line. When nothing matches, the DELETE affects zero rows and the result is whatever
    ''' eliminacion reports.
    ''' </summary>
    Public Function eliminarItem_Remito_Transito_x_idRemitoTransito(ByVal idRemitoTransito As Long) As Boolean
        Dim flag As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        query &= "FROM Items_Remitos_Transito "
        query &= "WHERE (fk_id_remito_transito = " & idRemitoTransito & ") "
        flag = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
        Return flag
    End Function
End Class
