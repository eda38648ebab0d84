' Keeps one sales concept description in memory and moves it to and from the Conceptos_Ventas
' table. Each database method puts a new clsConectarPostgreSQL in conPostgreSQL, which is not
' declared in this class. It opens the connection, runs one SQL string built in the query field,
' and closes the connection before returning. Call setdes_concepto_venta or existeConcepto_Venta
' first, because guardarConcepto_Venta inserts the description they left. nuevoConcepto_Venta
' clears it.
Imports ClasesConexionGestionIntegral
Public Class clsConcepto_Venta

    Dim util As New clsUtilidades
    Dim MensajedeError As String
    Dim query As String

    Dim v_id_concepto_venta As String
    Dim v_des_concepto_venta As String


    ''' <summary>
    ''' Clears both fields so a later save does not reuse a description from existeConcepto_Venta or
    ''' an earlier set call.
    ''' </summary>
    Public Sub nuevoConcepto_Venta()
        v_id_concepto_venta = ""
        v_des_concepto_venta = ""
    End Sub


    Public Function guardarConcepto_Venta() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")
        query = "INSERT INTO Conceptos_Ventas "
        query += "(des_concepto_venta) "
        ' Only the description column is sent. Single quotes are doubled to keep the text inside
        ' the SQL literal, so it's becomes 'it''s'.
        query += "VALUES ('" + Replace(v_des_concepto_venta, "'", "''") + "') "


        ' The result comes straight from insercion. The connection is closed only after insercion
        ' returns.
        guardarConcepto_Venta = conPostgreSQL.insercion(query)
        Call conPostgreSQL.closeConection()


    End Function


    Public Function getMensajedeError() As String
        getMensajedeError = MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub


    Public Sub setdes_concepto_venta(ByVal des_concepto_venta As String)
        v_des_concepto_venta = des_concepto_venta
    End Sub


    Public Function eliminarConcepto_Venta(ByVal id_concepto_venta As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")
        query = "DELETE "
        query += "FROM Conceptos_Ventas "
        ' The Long id goes through CStr, which yields only digits and a possible minus sign. For
        ' example, id 12 gives WHERE (id_concepto_venta = 12).
        query += "WHERE (id_concepto_venta = " + CStr(id_concepto_venta) + ") "

        eliminarConcepto_Venta = conPostgreSQL.eliminacion(query)
        Call conPostgreSQL.closeConection()
    End Function


    Public Function getdes_concepto(ByVal id_concepto_venta As Long) As String

        conPostgreSQL = New clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")
        query = "SELECT des_concepto_venta "
        query += "FROM Conceptos_Ventas "
        query += "WHERE (id_concepto_venta = " + CStr(id_concepto_venta) + ") "

        conPostgreSQL.consultas(query)
        ' Only the description field of the current result is read.
        getdes_concepto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_concepto_venta"))
        Call conPostgreSQL.closeConection()
    End Function


    Public Function existeConcepto_Venta(ByVal id_concepto_venta As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")
        query = "SELECT id_concepto_venta, "
        query += "des_concepto_venta "
        query += "FROM Conceptos_Ventas "
        query += "WHERE (id_concepto_venta = " + CStr(id_concepto_venta) + ") "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio() Then
            existeConcepto_Venta = False
        Else
            existeConcepto_Venta = True
            ' A found row also loads its description into the object, so a following
            ' guardarConcepto_Venta would insert that text again unless set or reset first.
            v_des_concepto_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_concepto_venta"))
        End If
        Call conPostgreSQL.closeConection()
    End Function
End Class
