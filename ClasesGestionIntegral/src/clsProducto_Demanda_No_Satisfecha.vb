' Stores one row of productos_demanda_no_satisfecha, which links a client to a product on a date,
' and moves it between private fields and PostgreSQL. Callers clear the fields with
' nuevaProductoDemandaNoSatisfecha or fill them with the set methods, then call
' guardarProductoDemandaNoSatisfecha to insert the row. getProductoDemandaNoSatisfecha loads one
' row, joined with its product description and client name, into the same fields, and the get
' methods read them back. Each database method puts a new clsConectarPostgreSQL in conPostgreSQL,
' which this class uses but does not declare. It then opens the connection, runs one statement and
' closes it.
Imports ClasesConexionGestionIntegral

Public Class clsProducto_Demanda_No_Satisfecha

    Dim util As New clsUtilidades
    Dim MensajedeError As String

    ' Propiedades 
    Private v_fec_producto_demanda_no_satisfecha As String
    Private v_id_producto_demanda_no_satisfecha As String
    Private v_fk_id_producto As String
    Private v_des_producto As String
    Private v_fk_id_cliente As String
    Private v_raz_soc_cliente As String

    ' query
    Dim query As String

    ''' <summary>
    ''' Clears only the id, the date and both foreign keys; the product description and client name
    ''' keep their old values. Both ids must be set again before saving, because CLng in the insert
    ''' throws on an empty string.
    ''' </summary>
    Public Sub nuevaProductoDemandaNoSatisfecha()
        v_id_producto_demanda_no_satisfecha = ""
        v_fec_producto_demanda_no_satisfecha = ""
        v_fk_id_producto = ""
        v_fk_id_cliente = ""
    End Sub

    Public Function guardarProductoDemandaNoSatisfecha() As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Try
        ' The date is written as a quoted literal, so it depends on the text the setter formats.
        ' Both ids go through CLng, which throws InvalidCastException on empty or non-numeric text
        ' before any SQL runs; the Finally block still closes the connection. The id column is
        ' left out of the column list.
        query = "INSERT INTO productos_demanda_no_satisfecha "
        query = query & "(fec_producto_demanda_no_satisfecha, "
        query = query & "fk_id_cliente, "
        query = query & "fk_id_producto) "
        query = query & "VALUES ('" & v_fec_producto_demanda_no_satisfecha & "', "
        query = query & CLng(v_fk_id_cliente) & ", "
        query = query & CLng(v_fk_id_producto) & ") "

        ' Returns whatever insercion reports for the statement.
        guardarProductoDemandaNoSatisfecha = conPostgreSQL.insercion(query)

        Finally
            conPostgreSQL.closeConection()
        End Try

    End Function

    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    ' SECTOR SETS
    Public Sub setfk_id_producto(fk_id_producto As String)
        v_fk_id_producto = fk_id_producto
    End Sub

    Public Sub setfec_producto_demanda_no_satisfecha(fec_producto_demanda_no_satisfecha As String)
        ' CDate parses the text in the current culture and Format rewrites it as a four-digit
        ' year, a two-digit month and day, and 24-hour time with seconds. Text CDate cannot parse
        ' throws InvalidCastException and leaves the field unchanged.
        v_fec_producto_demanda_no_satisfecha = Format(CDate(fec_producto_demanda_no_satisfecha), "yyyy-MM-dd HH:mm:ss")
    End Sub

    Public Sub setfk_id_cliente(fk_id_cliente As String)
        v_fk_id_cliente = fk_id_cliente
    End Sub

    ' SECTOR GETS
    Public Function getid_producto_demanda_no_satisfecha() As String
        Return v_id_producto_demanda_no_satisfecha
    End Function

    Public Function getdes_producto() As String
        Return v_des_producto
    End Function

    Public Function getfec_producto_demanda_no_satisfecha() As String
        Return v_fec_producto_demanda_no_satisfecha
    End Function

    Public Function getfk_id_producto() As String
        Return v_fk_id_producto
    End Function

    Public Function getfk_id_cliente() As String
        Return v_fk_id_cliente
    End Function

    Public Function getraz_soc_cliente() As String
        Return v_raz_soc_cliente
    End Function

    ''' <summary>
    ''' The comma-separated tables act as an inner join, so a row whose product or client is missing
    ''' from productos or clientes returns nothing. The fields are filled from conPostgreSQL after
    ''' closeConection, each value passing through util.obtenerValorNoNulo.
    ''' </summary>
    Public Sub getProductoDemandaNoSatisfecha(ByVal idPDNS As Long)

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT pdns.id_producto_demanda_no_satisfecha, "
        query = query & "p.des_producto, "
        query = query & "pdns.fk_id_producto, "
        query = query & "pdns.fec_producto_demanda_no_satisfecha, "
        query = query & "pdns.fk_id_cliente, "
        query = query & "c.raz_soc_cliente "
        query = query & "FROM productos_demanda_no_satisfecha pdns, "
        query = query & "clientes c, "
        query = query & "productos p "
        query = query & "WHERE pdns.fk_id_producto = p.id_producto "
        query = query & "AND pdns.fk_id_cliente = c.id_cliente "
        query = query & "AND pdns.id_producto_demanda_no_satisfecha = " & idPDNS & " "

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        v_id_producto_demanda_no_satisfecha = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_producto_demanda_no_satisfecha"))
        v_fec_producto_demanda_no_satisfecha = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_producto_demanda_no_satisfecha"))
        v_fk_id_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto"))
        v_fk_id_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cliente"))
        v_des_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto"))
        v_raz_soc_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("raz_soc_cliente"))

    End Sub

    ''' <summary>
    ''' Deletes by primary key and returns the result of eliminacion.
    ''' </summary>
    Public Function eliminarProductoDemandaNoSatisfecha(ByVal idpdns As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM productos_demanda_no_satisfecha "
        query = query & "WHERE (id_producto_demanda_no_satisfecha = " & idpdns & ") "

        eliminarProductoDemandaNoSatisfecha = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Removes every row for the product, whatever the client.
    ''' </summary>
    Public Function eliminarProductoDemandaNoSatisfecha_xIDProducto(ByVal idProd As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM productos_demanda_no_satisfecha "
        query = query & "WHERE (fk_id_producto = " & idProd & ") "

        eliminarProductoDemandaNoSatisfecha_xIDProducto = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' An Optional Long set to Nothing is 0, so if idpdns is omitted or 0, no exclusion is added.
    ''' Example: when checking record 7 for product 3 and client 5, the query adds "id &lt;&gt; 7",
    ''' so record 7 does not match itself.
    ''' </summary>
    Public Function existeProducto_enProductoDemandaNoSatisfecha(ByVal idProducto As Long, ByVal idCliente As Long, Optional ByVal idpdns As Long = Nothing) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query = query & "id_producto_demanda_no_satisfecha, "
        query = query & "can_producto_demanda_no_satisfecha "
        query = query & "FROM productos_demanda_no_satisfecha "
        query = query & "WHERE ((fk_id_producto = " & idProducto & ") "
        query = query & "AND (fk_id_cliente = " & idCliente & ")) "

        If idpdns <> Nothing Then
            query = query & "AND (id_producto_demanda_no_satisfecha <> " & idpdns & ") "
        End If

        conPostgreSQL.consultas(query)

        ' When a row matches, its id overwrites v_id_producto_demanda_no_satisfecha on this
        ' object. When none matches, the field keeps its previous value.
        If conPostgreSQL.estaVacio = True Then
            existeProducto_enProductoDemandaNoSatisfecha = False
        Else
            v_id_producto_demanda_no_satisfecha = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_producto_demanda_no_satisfecha"))
            existeProducto_enProductoDemandaNoSatisfecha = True
        End If

        conPostgreSQL.closeConection()

    End Function

    Public Sub New()

    End Sub

End Class
