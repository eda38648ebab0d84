' Manages the link rows in Conceptos_x_Items_Presupuesto that tie a budget concept to a budget
' item. The setters take both ids through CLng, and guardarConcepto_x_Item_Presupuesto then
' inserts the pair. The two lookups join the link to Conceptos_Presupuestos and copy the row into
' the v_ fields that the getters return. The existence check and the delete take an item id, while
' getConcepto_x_Item_Presupuesto takes a link id. Each database method opens its own connection in
' conPostgreSQL and closes it.
Imports ClasesConexionGestionIntegral
Public Class clsConcepto_x_Item_Presupuesto
    Private util As New clsUtilidades

    Private MensajedeError As String
    Private query As String
    ''' <summary>
    ''' All four fields are strings, and the Long getters convert them on return, so they must hold
    ''' numeric text by the time they are read.
    ''' </summary>
    Private v_id_concepto_x_item_presupuesto As String
    Private v_fk_id_item_presupuesto As String
    Private v_fk_id_concepto_presupuesto As String
    Private v_des_concepto_presupuesto As String

    Public Sub nuevoConcepto_x_Item_Presupuesto()
        v_id_concepto_x_item_presupuesto = ""
        v_des_concepto_presupuesto = ""
        v_fk_id_concepto_presupuesto = ""
        v_fk_id_item_presupuesto = ""
    End Sub

    Public Function guardarConcepto_x_Item_Presupuesto() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "INSERT INTO Conceptos_x_Items_Presupuesto "
        query += "(fk_id_concepto_presupuesto, "
        query += "fk_id_item_presupuesto) "
        ' CLng turns each stored id back into a number so that only digits reach the SQL; it
        ' throws if the field does not hold a number.
        query += "VALUES (" & CLng(v_fk_id_concepto_presupuesto) & ", "
        query += CLng(v_fk_id_item_presupuesto) & ") "

        guardarConcepto_x_Item_Presupuesto = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
    End Function

    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setfk_id_concepto_presupuesto(ByVal fk_id_concepto_presupuesto As String)
        ' Parsing with CLng here makes a non-numeric id fail at set time and stores the normalised
        ' number as text; for example " 15 " is kept as "15".
        v_fk_id_concepto_presupuesto = CLng(fk_id_concepto_presupuesto)
    End Sub

    Public Sub setfk_id_item_presupuesto(ByVal fk_id_item_presupuesto As String)
        v_fk_id_item_presupuesto = CLng(fk_id_item_presupuesto)
    End Sub

    Public Sub getConcepto_x_Item_Presupuesto(ByVal id_concepto_x_item_presupuesto As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT cip.id_concepto_x_item_presupuesto, "
        query += "cip.fk_id_concepto_presupuesto, "
        query += "cip.fk_id_item_presupuesto, "
        query += "cp.des_concepto_presupuesto "
        query += "FROM Conceptos_x_Items_Presupuesto AS cip, "
        query += "Conceptos_Presupuestos AS cp "
        ' The join in the WHERE clause means that a link whose concept row is missing returns no
        ' row, even though the link itself exists.
        query += "WHERE cip.fk_id_concepto_presupuesto = cp.id_concepto_presupuesto "
        query += "AND cip.id_concepto_x_item_presupuesto = " & id_concepto_x_item_presupuesto & " "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        v_id_concepto_x_item_presupuesto = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_concepto_x_item_presupuesto"))
        v_fk_id_concepto_presupuesto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_concepto_presupuesto"))
        v_fk_id_item_presupuesto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_item_presupuesto"))
        v_des_concepto_presupuesto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_concepto_presupuesto"))
    End Sub

    Public Function existeConcepto_x_Item_Presupuesto(ByVal id_item_presupuesto As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT cip.id_concepto_x_item_presupuesto, "
        query += "cip.fk_id_concepto_presupuesto, "
        query += "cip.fk_id_item_presupuesto, "
        query += "cp.des_concepto_presupuesto "
        query += "FROM Conceptos_x_Items_Presupuesto AS cip, "
        query += "Conceptos_Presupuestos AS cp "
        query += "WHERE cip.fk_id_concepto_presupuesto = cp.id_concepto_presupuesto "
        ' The filter is by item, so an item with several concepts yields several rows, and only
        ' the row that getCampo reads is copied into the fields.
        query += "AND cip.fk_id_item_presupuesto = " & id_item_presupuesto & " "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        ' On False the v_ fields keep their earlier values, so call
        ' nuevoConcepto_x_Item_Presupuesto first if ids from an earlier lookup must not carry
        ' over.
        If conPostgreSQL.estaVacio Then
            existeConcepto_x_Item_Presupuesto = False
        Else
            existeConcepto_x_Item_Presupuesto = True

            v_id_concepto_x_item_presupuesto = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_concepto_x_item_presupuesto"))
            v_fk_id_concepto_presupuesto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_concepto_presupuesto"))
            v_fk_id_item_presupuesto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_item_presupuesto"))
            v_des_concepto_presupuesto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_concepto_presupuesto"))
        End If
    End Function

    Public Function getid_concepto_x_item_presupuesto() As Long
        Return v_id_concepto_x_item_presupuesto
    End Function

    Public Function getdes_concepto_presupuesto() As String
        Return v_des_concepto_presupuesto
    End Function

    Public Function getfk_id_concepto_presupuesto() As Long
        Return v_fk_id_concepto_presupuesto
    End Function

    Public Function getfk_id_item_presupuesto() As Long
        Return v_fk_id_item_presupuesto
    End Function

    ''' <summary>
    ''' Removes every concept link of the given item in one statement; for example, an item with
    ''' three linked concepts loses all three, and the concept rows themselves are not touched.
    ''' </summary>
    Public Function eliminarConcepto_x_Item_Presupuesto(ByVal iditem_presupuesto As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query += "FROM Conceptos_x_Items_Presupuesto "
        query += "WHERE (fk_id_item_presupuesto = " & iditem_presupuesto & ") "

        eliminarConcepto_x_Item_Presupuesto = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function

End Class
