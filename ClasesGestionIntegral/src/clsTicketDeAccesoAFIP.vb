' Holds one access ticket as text fields and moves it to and from the tickets_de_acceso_afip
' table. Those fields are the token, sign, unique id, generation and expiration times, point of
' sale and service. Callers fill the fields through the set methods, which nuevoTA blanks first,
' and guardarTA inserts them as a new row. getUltimoTA loads the newest row for a service back
' into the same fields for the get methods. Each database method opens a fresh conPostgreSQL
' connection and closes it before returning.
Imports ClasesConexionGestionIntegral

Public Class clsTicketDeAccesoAFIP
    Dim util As New clsUtilidades
    Private MensajedeError As String
    Private query As String

    Private v_id_ticket_de_acceso_afip As String
    Private v_token As String
    Private v_sign As String
    Private v_uniqueid As String
    Private v_generationTime As String
    Private v_expirationTime As String
    Private v_nro_punto_venta As String
    Private v_servicio As String


    Public Sub New()

    End Sub


    ''' <summary>
    ''' Blanks every field except the row id. nro_punto_venta must be set again before guardarTA,
    ''' because CInt of the empty string left here throws an InvalidCastException.
    ''' </summary>
    Public Sub nuevoTA()
        v_token = ""
        v_sign = ""
        v_uniqueid = ""
        v_generationTime = ""
        v_expirationTime = ""
        v_nro_punto_venta = ""
        v_servicio = ""
    End Sub

    Public Function guardarTA() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "INSERT INTO tickets_de_acceso_afip "
        query &= "(token, "
        query &= "sign, "
        query &= "nro_punto_venta, "
        query &= "servicio, "
        query &= "uniqueid, "
        query &= "generationtime, "
        query &= "expirationtime) "
        ' Each text value is put in single quotes with any quote inside it doubled, so ab'c is
        ' written as 'ab''c' and stays one SQL string literal.
        query &= "VALUES ('" & Replace(v_token, "'", "''") & "', "
        query &= "'" & Replace(v_sign, "'", "''") & "', "
        ' The point of sale is written unquoted as a number, so it must hold numeric text: "12"
        ' becomes 12, while empty or non-numeric text makes CInt throw before any SQL runs.
        query &= CInt(v_nro_punto_venta) & ", "
        query &= "'" & Replace(v_servicio, "'", "''") & "', "
        query &= "'" & Replace(v_uniqueid, "'", "''") & "', "
        query &= "'" & Replace(v_generationTime, "'", "''") & "', "
        query &= "'" & Replace(v_expirationTime, "'", "''") & "') "
        Dim resultado As Boolean = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return resultado
    End Function

    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function
    Public Sub setservicio(strServicio As String)
        v_servicio = strServicio
    End Sub
    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub settoken(strValor As String)
        v_token = strValor
    End Sub
    Public Sub setuniqueid(strValor As String)
        v_uniqueid = strValor
    End Sub
    Public Sub setgenerationtime(strValor As String)
        v_generationTime = strValor
    End Sub
    Public Sub setexpirationtime(strValor As String)
        v_expirationTime = strValor
    End Sub
    Public Sub setsign(strValor As String)
        v_sign = strValor
    End Sub
    Public Sub setnro_punto_venta(strValor As String)
        v_nro_punto_venta = strValor
    End Sub

    ''' <summary>
    ''' Returns True and overwrites the ticket fields when a matching row exists. When none exists
    ''' it returns False and leaves the fields as they were.
    ''' </summary>
    Public Function getUltimoTA(NroPuntoVenta As Int32, strServicio As String) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        'Obteniendo el key del último TA para el nrodePuntoVenta y del servicio
        query = "SELECT "
        query &= "token, "
        query &= "sign, "
        query &= "nro_punto_venta, "
        query &= "servicio, "
        query &= "uniqueid, "
        query &= "generationtime, "
        query &= "expirationtime "
        query &= "FROM tickets_de_acceso_afip "
        ' The subquery picks the highest id among rows of the requested service, and the outer
        ' query fetches that single row. The highest id wins, not the latest expirationtime.
        query &= "WHERE id_ticket_de_acceso_afip = (SELECT MAX(ta.id_ticket_de_acceso_afip) "
        query &= "FROM tickets_de_acceso_afip AS ta WHERE ta.servicio = '" & Replace(strServicio, "'", "''") & "'  "
        ' With point of sale 3, the subquery ends "AND ta.nro_punto_venta = 3)" and the outer
        ' query also requires nro_punto_venta = 3. With 0, the subquery closes right after the
        ' service test, so the newest ticket of that service is taken whatever its point of sale.
        If NroPuntoVenta <> 0 Then
            query &= "AND ta.nro_punto_venta = " & NroPuntoVenta & ")  "
            query &= "AND nro_punto_venta = " & NroPuntoVenta & " "
        Else
            query &= ")  "
        End If
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio() Then
            getUltimoTA = False
        Else
            v_expirationTime = util.obtenerValorNoNulo(conPostgreSQL.getCampo("expirationTime"))
            v_generationTime = util.obtenerValorNoNulo(conPostgreSQL.getCampo("generationTime"))
            v_sign = util.obtenerValorNoNulo(conPostgreSQL.getCampo("sign"))
            v_servicio = util.obtenerValorNoNulo(conPostgreSQL.getCampo("servicio"))
            v_nro_punto_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("nro_punto_venta"))
            v_token = util.obtenerValorNoNulo(conPostgreSQL.getCampo("token"))
            v_uniqueid = util.obtenerValorNoNulo(conPostgreSQL.getCampo("uniqueid"))
            getUltimoTA = True
        End If
        conPostgreSQL.closeConection()
    End Function


    Public Function getexpirationTime() As String
        Return v_expirationTime
    End Function
    Public Function getgenerationTime() As String
        Return v_generationTime
    End Function
    Public Function getsign() As String
        Return v_sign
    End Function
    Public Function getnro_punto_venta() As String
        Return v_nro_punto_venta
    End Function
    Public Function gettoken() As String
        Return v_token
    End Function
    Public Function getuniqueid() As String
        Return v_uniqueid
    End Function

End Class
