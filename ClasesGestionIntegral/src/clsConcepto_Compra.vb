' Keeps one purchase concept description in memory and moves it to and from the Conceptos_Compras
' table. Each database method puts a new clsConectarPostgreSQL in conPostgreSQL, which is not
' declared in this class. It opens the connection, runs one SQL string built in the query field,
' and closes the connection before returning. Call setdes_concepto_compra or existeConcepto_Compra
' first, because guardarConcepto_Compra inserts whatever description those left.
' nuevoConcepto_Compra clears it.
Imports ClasesConexionGestionIntegral
Public Class clsConcepto_Compra

    Dim util As New clsUtilidades
    Dim MensajedeError As String
    Dim query As String

    Dim v_id_concepto_compra As String
    Dim v_des_concepto_compra As String


    ''' <summary>
    ''' Clears both fields so a later save does not reuse a description from existeConcepto_Compra
    ''' or an earlier set call.
    ''' </summary>
    Public Sub nuevoConcepto_Compra()
        v_id_concepto_compra = ""
        v_des_concepto_compra = ""
    End Sub


    Public Function guardarConcepto_Compra() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")
        query = "INSERT INTO Conceptos_Compras "
        query += "(des_concepto_compra) "
        ' Only the description column is sent. Each single quote is doubled so the text stays
        ' inside the SQL literal: it's becomes 'it''s'.
        query += "VALUES ('" + Replace(v_des_concepto_compra, "'", "''") + "') "


        ' The result comes straight from insercion. closeConection runs only after insercion
        ' returns.
        guardarConcepto_Compra = conPostgreSQL.insercion(query)
        Call conPostgreSQL.closeConection()


    End Function


    Public Function getMensajedeError() As String
        getMensajedeError = MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub


    Public Sub setdes_concepto_compra(ByVal des_concepto_compra As String)
        v_des_concepto_compra = des_concepto_compra
    End Sub


    Public Function eliminarConcepto_Compra(ByVal id_concepto_compra As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")
        query = "DELETE "
        query += "FROM Conceptos_Compras "
        ' CStr of a Long gives only digits and an optional minus sign, so no quoting is needed.
        ' For example, id 7 gives WHERE (id_concepto_compra = 7).
        query += "WHERE (id_concepto_compra = " + CStr(id_concepto_compra) + ") "

        eliminarConcepto_Compra = conPostgreSQL.eliminacion(query)
        Call conPostgreSQL.closeConection()
    End Function


    Public Function getdes_concepto(ByVal id_concepto_compra As Long) As String

        conPostgreSQL = New clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")
        query = "SELECT des_concepto_compra "
        query += "FROM Conceptos_Compras "
        query += "WHERE (id_concepto_compra = " + CStr(id_concepto_compra) + ") "

        conPostgreSQL.consultas(query)
        ' Only the first field of the current result is read, so one description comes back per
        ' id.
        getdes_concepto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_concepto_compra"))
        Call conPostgreSQL.closeConection()
    End Function


    Public Function existeConcepto_Compra(ByVal id_concepto_compra As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")
        query = "SELECT id_concepto_compra, "
        query += "des_concepto_compra "
        query += "FROM Conceptos_Compras "
        query += "WHERE (id_concepto_compra = " + CStr(id_concepto_compra) + ") "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio() Then
            existeConcepto_Compra = False
        Else
            existeConcepto_Compra = True
            ' Finding a row also loads its description into the object, so a following
            ' guardarConcepto_Compra would insert that same text unless set or reset first.
            v_des_concepto_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_concepto_compra"))
        End If
        Call conPostgreSQL.closeConection()
    End Function
End Class
