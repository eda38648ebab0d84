' Keeps one product brand (id, description, price percentage) as strings and moves it to and from
' the productos_marcas table through the shared connection variable conPostgreSQL. Every method
' replaces that variable with a fresh clsConectarPostgreSQL, opens it, uses it and closes it. The
' setters or getMarca_Producto fill the fields, and the guardar and actualizar methods write them.
' The es and existe checks are meant to run first, and they leave a text in MensajedeError when
' they fail. The percentage is validated and normalised before any write, and single quotes in the
' description are doubled so it stays one SQL literal.
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.Globalization
Imports ClasesConexionGestionIntegral
Imports ClasesGestionIntegral.mdlClasesSistema

Public Class clsProducto_Marca
    ''' <summary>
    ''' Turns possibly null database fields into strings when a row is loaded.
    ''' </summary>
    Private util As clsUtilidades
    ''' <summary>
    ''' Only the failing checks set this, and they never reset it, so callers should call
    ''' limpiarMensajedeError before a new round of checks.
    ''' </summary>
    Private MensajedeError As String
    Private query As String

    ''' <summary>
    ''' All three fields are strings. The id is filled only by getMarca_Producto or
    ''' esMarcaProductoRepetido, never by the insert methods.
    ''' </summary>
    Private v_id_producto_marca As String
    Private v_des_producto_marca As String
    Private v_porc_precio_producto_marca As String

    Sub New()
        util = New clsUtilidades()
    End Sub

    ''' <summary>
    ''' Resets every field to an empty string. An empty percentage makes every save or update return
    ''' False until setporc_precio_producto_marca is called.
    ''' </summary>
    Public Sub nuevoMarca_Producto()
        Me.v_id_producto_marca = ""
        Me.v_des_producto_marca = ""
        Me.v_porc_precio_producto_marca = ""
    End Sub

    ''' <summary>
    ''' Parses with the invariant culture and NumberStyles.Float, which allows a sign, a dot and an
    ''' exponent but no thousands separator, then writes the number back with a dot so the SQL is
    ''' the same under any machine culture. For example, "12.5" gives "12.5" and "1e2" gives "100",
    ''' while "12,5" or "" fail and leave resultado empty.
    ''' </summary>
    Private Function formatearDecimal(ByVal valor As String, ByRef resultado As String) As Boolean
        Dim numero As Decimal
        If Decimal.TryParse(valor, NumberStyles.Float, CultureInfo.InvariantCulture, numero) Then
            resultado = numero.ToString(CultureInfo.InvariantCulture)
            Return True
        End If
        resultado = ""
        Return False
    End Function

    Public Function guardarMarca_Producto() As Boolean
        Dim porcentaje As String = ""
        ' Validation runs before the connection is opened, so a bad percentage returns False
        ' without touching the database.
        If Not formatearDecimal(Me.v_porc_precio_producto_marca, porcentaje) Then
            guardarMarca_Producto = False
            Exit Function
        End If

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' The id column is left out, so the database supplies its own value for id_producto_marca.
        query = "INSERT INTO productos_marcas "
        query += "(des_producto_marca, "
        query += "porc_precio_producto_marca) "

        query += "VALUES ("
        ' Doubling quotes keeps the description inside the literal, so O'Neil is written as
        ' 'O''Neil'.
        query += "'" & Replace(Me.v_des_producto_marca, "'", "''") & "', "
        ' porcentaje comes from formatearDecimal, so it is a plain number and is written without
        ' quotes.
        query += porcentaje & ") "

        ' The result is whatever insercion reports.
        guardarMarca_Producto = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Performs the same insert but writes the given id instead of letting the database choose one.
    ''' IDProMar must parse as a whole number under NumberStyles.Integer (" 15 " passes, "15.0" or
    ''' "" do not), otherwise False is returned before any connection is opened.
    ''' </summary>
    Public Function guardarMarca_Producto_Importar(ByVal IDProMar As String) As Boolean
        Dim porcentaje As String = ""
        Dim idMarca As Long
        If Not Long.TryParse(IDProMar, NumberStyles.Integer, CultureInfo.InvariantCulture, idMarca) _
            OrElse Not formatearDecimal(Me.v_porc_precio_producto_marca, porcentaje) Then
            guardarMarca_Producto_Importar = False
            Exit Function
        End If

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "INSERT INTO productos_marcas "
        query += "(id_producto_marca, "
        query += "des_producto_marca, "
        query += "porc_precio_producto_marca) "

        query += "VALUES ("
        ' Writing the parsed Long rather than IDProMar puts a normalised integer into the SQL.
        query += idMarca.ToString(CultureInfo.InvariantCulture) & ", "
        query += "'" & Replace(Me.v_des_producto_marca, "'", "''") & "', "
        query += porcentaje & ") "

        guardarMarca_Producto_Importar = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
    End Function

    Public Function getMensajedeError() As String
        getMensajedeError = Me.MensajedeError
    End Function
    Public Sub limpiarMensajedeError()
        Me.MensajedeError = ""
    End Sub

    Public Sub setdes_producto_marca(ByVal des_producto_marca As String)
        Me.v_des_producto_marca = des_producto_marca
    End Sub

    Public Sub setporc_precio_producto_marca(ByVal porc_precio_producto_marca As String)
        Me.v_porc_precio_producto_marca = porc_precio_producto_marca
    End Sub

    ''' <summary>
    ''' Overwrites the description and percentage of the row with idMarcaProducto. No row is added
    ''' if the id does not exist, and the result is whatever actualizacion reports.
    ''' </summary>
    Public Function actualizarMarca_Producto(ByVal idMarcaProducto As Long) As Boolean
        Dim porcentaje As String = ""
        If Not formatearDecimal(Me.v_porc_precio_producto_marca, porcentaje) Then
            actualizarMarca_Producto = False
            Exit Function
        End If

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE productos_marcas "
        query += "SET des_producto_marca = '" & Replace(Me.v_des_producto_marca, "'", "''") & "', "
        query += "porc_precio_producto_marca = " & porcentaje & " "

        query += "WHERE (id_producto_marca = " & idMarcaProducto & ")"

        actualizarMarca_Producto = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Function

    Function getid_producto_marca() As String
        getid_producto_marca = v_id_producto_marca
    End Function
    Function getdes_producto_marca() As String
        getdes_producto_marca = v_des_producto_marca
    End Function
    Function getporc_precio_producto_marca() As String
        getporc_precio_producto_marca = v_porc_precio_producto_marca
    End Function
    ''' <summary>
    ''' Loads one row into the fields, which are read after closeConection from the result the
    ''' connection object holds. Null values are replaced through obtenerValorNoNulo for text and
    ''' obtenerNumeroNoNulo for the percentage.
    ''' </summary>
    Public Sub getMarca_Producto(ByVal idMarcaProducto As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT pr.id_producto_marca, "
        query += "pr.des_producto_marca, "
        query += "pr.porc_precio_producto_marca "

        query += "FROM productos_marcas pr "

        query += "WHERE pr.id_producto_marca = " & idMarcaProducto & " "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        Me.v_id_producto_marca = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_producto_marca"))
        Me.v_des_producto_marca = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto_marca"))
        Me.v_porc_precio_producto_marca = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("porc_precio_producto_marca"))
    End Sub

    ''' <summary>
    ''' Matches the description by exact text. On a hit it also stores the existing id in
    ''' v_id_producto_marca, where getid_producto_marca can return it.
    ''' </summary>
    Public Function esMarcaProductoRepetido(ByVal des_producto_marca As String) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "

        query += "FROM productos_marcas "

        query += "WHERE (des_producto_marca = '" & Replace(des_producto_marca, "'", "''") & "')"

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            esMarcaProductoRepetido = False
        Else
            Me.MensajedeError = "El marca ya está cargada !!"
            Me.v_id_producto_marca = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_producto_marca"))
            esMarcaProductoRepetido = True
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Runs the same check for edits, but excludes the row being edited by id. Saving a brand under
    ''' its own unchanged name is therefore not reported as a repeat, while taking another brand's
    ''' name is.
    ''' </summary>
    Public Function esMarcaProductoRepetidoActualizar(ByVal des_producto_marca As String, ByVal idMarcaProducto As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "

        query += "FROM productos_marcas "

        query += "WHERE (des_producto_marca = '" & Replace(des_producto_marca, "'", "''") & "')"

        query += "AND (id_producto_marca <> " & idMarcaProducto & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            esMarcaProductoRepetidoActualizar = False
        Else
            Me.MensajedeError = "El marca ya está cargada !!"
            esMarcaProductoRepetidoActualizar = True
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' On success only the description is copied into the fields, so the id and percentage keep
    ''' their previous values.
    ''' </summary>
    Public Function existeMarca_Producto(ByVal idMarcaProducto As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT pr.id_producto_marca, "
        query += "pr.des_producto_marca "

        query += "FROM productos_marcas AS pr "

        query += "WHERE (pr.id_producto_marca = " & idMarcaProducto & ") "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio() Then
            existeMarca_Producto = False
            Me.MensajedeError = "El marca no está cargada !!"
        Else
            Me.v_des_producto_marca = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto_marca"))
            existeMarca_Producto = True
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Looks in productos for any product that points at this brand. eliminarMarca_Producto does no
    ''' such check itself, so this is the guard against deleting a brand that is still in use.
    ''' </summary>
    Public Function existeProducto_en_MarcaProducto(ByVal idMarcaProducto As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "

        query += "FROM productos "

        query += "WHERE (fk_id_producto_marca = " & idMarcaProducto & ") "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio() Then
            existeProducto_en_MarcaProducto = False
        Else
            Me.MensajedeError = "Existen productos asociados a este marca !!"
            existeProducto_en_MarcaProducto = True
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Deletes by id and returns nothing, discarding the result of eliminacion.
    ''' </summary>
    Public Sub eliminarMarca_Producto(ByVal idMarcaProducto As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query += "FROM productos_marcas "
        query += "WHERE (id_producto_marca = " & idMarcaProducto & ") "

        conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()
    End Sub

End Class
