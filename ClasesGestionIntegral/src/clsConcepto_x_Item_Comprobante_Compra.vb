''' <summary>
''' Stores one link between a purchase concept and an item of a purchase voucher, and reads or
''' writes it in Conceptos_x_Items_Comprobantes_Compras. Each database method puts a new connection
''' object in conPostgreSQL, opens it, runs one concatenated SQL statement and closes it. To write a
''' link, call nuevo..., then both setters, then guardar.... To read one, call getConcepto... or
''' existe... before the getters. The Long getters run CLng on the stored strings, so a field must
''' be set or loaded first.
''' </summary>
Public Class clsConcepto_x_Item_Comprobante_Compra
    Private util As clsUtilidades
    Private MensajedeError As String
    Private query As String

    Private v_id_concepto_x_item_comprobante_compra As String
    Private v_fk_id_item_comprobante_compra As String
    Private v_fk_id_concepto_compra As String
    Private v_des_concepto_compra As String

    Public Sub New()
        util = New clsUtilidades
    End Sub

    ''' <summary>
    ''' Clears all four fields to empty strings so one instance can be reused. Until a setter or a
    ''' load fills a field again, its Long getter fails, because CLng of an empty string throws
    ''' InvalidCastException.
    ''' </summary>
    Public Sub nuevoConcepto_x_Item_Comprobante_Compra()
        v_id_concepto_x_item_comprobante_compra = ""
        v_des_concepto_compra = ""
        v_fk_id_concepto_compra = ""
        v_fk_id_item_comprobante_compra = ""
    End Sub

    ''' <summary>
    ''' Only the two foreign keys are listed, so the link id comes from the table's default. Both
    ''' keys must hold numeric text, otherwise CLng throws while the query is being built, after the
    ''' connection has been opened. The result is whatever insercion returns.
    ''' </summary>
    Public Function guardarConcepto_x_Item_Comprobante_Compra() As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "INSERT INTO Conceptos_x_Items_Comprobantes_Compras "
        query = query & "(fk_id_concepto_compra, "
        query = query & "fk_id_item_comprobante_compra) "
        query = query & "VALUES (" & CLng(v_fk_id_concepto_compra) & ", "
        query = query & CLng(v_fk_id_item_comprobante_compra) & ") "
        guardarConcepto_x_Item_Comprobante_Compra = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
    End Function

    Public Function getMensajedeError() As String
        getMensajedeError = MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    ''' <summary>
    ''' CLng parses the text and rounds any fraction, so "7.6" becomes 8. The Long is then stored
    ''' back as the string "8". Text that is not a number throws InvalidCastException.
    ''' </summary>
    Public Sub setfk_id_concepto_compra(ByVal fk_id_concepto_compra As String)
        v_fk_id_concepto_compra = CLng(fk_id_concepto_compra)
    End Sub

    Public Sub setfk_id_item_comprobante_compra(ByVal fk_id_item_comprobante_compra As String)
        v_fk_id_item_comprobante_compra = CLng(fk_id_item_comprobante_compra)
    End Sub

    ''' <summary>
    ''' Loads one link by its own id. The WHERE clause joins to Conceptos_Compras, so a link whose
    ''' concept has no row there returns nothing. The id is appended as decimal text: 42 gives "= 42
    ''' ".
    ''' </summary>
    Public Sub getConcepto_x_Item_Comprobante_Compra(ByVal id_concepto_x_item_comprobante_compra As Long)
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT cicc.id_concepto_x_item_comprobante_compra, "
        query = query & "cicc.fk_id_concepto_compra, "
        query = query & "cicc.fk_id_item_comprobante_compra, "
        query = query & "cc.des_concepto_compra "
        query = query & "FROM Conceptos_x_Items_Comprobantes_Compras AS cicc, "
        query = query & "Conceptos_Compras AS cc "
        query = query & "WHERE cicc.fk_id_concepto_compra = cc.id_concepto_compra "
        query = query & "AND cicc.id_concepto_x_item_comprobante_compra = " & id_concepto_x_item_comprobante_compra & " "
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        ' These reads come after closeConection and take their values from the result
        ' conPostgreSQL kept from consultas.
        v_id_concepto_x_item_comprobante_compra = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_concepto_x_item_comprobante_compra"))
        v_fk_id_concepto_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_concepto_compra"))
        v_fk_id_item_comprobante_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_item_comprobante_compra"))
        v_des_concepto_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_concepto_compra"))
    End Sub

    ''' <summary>
    ''' Searches by item id rather than by link id and returns True when any row matches. On a match
    ''' it copies only the concept id and the description. The link id and item id fields keep their
    ''' earlier values.
    ''' </summary>
    Public Function existeConcepto_x_Item_Comprobante_Compra(ByVal id_item_comprobante_compra As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT cicc.id_concepto_x_item_comprobante_compra, "
        query = query & "cicc.fk_id_concepto_compra, "
        query = query & "cc.des_concepto_compra "
        query = query & "FROM Conceptos_x_Items_Comprobantes_Compras AS cicc, "
        query = query & "Conceptos_Compras AS cc "
        query = query & "WHERE cicc.fk_id_concepto_compra = cc.id_concepto_compra "
        query = query & "AND cicc.fk_id_item_comprobante_compra = " & id_item_comprobante_compra & " "
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        If conPostgreSQL.estaVacio Then
            existeConcepto_x_Item_Comprobante_Compra = False
        Else
            existeConcepto_x_Item_Comprobante_Compra = True
            v_fk_id_concepto_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_concepto_compra"))
            v_des_concepto_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_concepto_compra"))
        End If
    End Function

    Public Function getid_concepto_x_item_comprobante_compra() As Long
        getid_concepto_x_item_comprobante_compra = CLng(v_id_concepto_x_item_comprobante_compra)
    End Function

    Public Function getdes_concepto_compra() As String
        getdes_concepto_compra = v_des_concepto_compra
    End Function

    Public Function getfk_id_concepto_compra() As Long
        getfk_id_concepto_compra = CLng(v_fk_id_concepto_compra)
    End Function

    Public Function getfk_id_item_comprobante_compra() As Long
        getfk_id_item_comprobante_compra = CLng(v_fk_id_item_comprobante_compra)
    End Function

    ''' <summary>
    ''' Deletes every link of the given item, not a single link by its own id. It returns the
    ''' Boolean from eliminacion.
    ''' </summary>
    Public Function eliminarConcepto_x_Item_Comprobante_Compra(ByVal iditem_comprobante_compra As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        query = query & "FROM Conceptos_x_Items_Comprobantes_Compras "
        query = query & "WHERE (fk_id_item_comprobante_compra = " & iditem_comprobante_compra & ") "
        eliminarConcepto_x_Item_Comprobante_Compra = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function

End Class
