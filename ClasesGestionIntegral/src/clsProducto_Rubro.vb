' Manages one row of productos_rubros through three string fields holding its id, description and
' percentage. Callers fill the fields with the setters or load them with getRubro_Producto or
' existeRubro_Producto, then insert, update or delete. The duplicate and existence checks return a
' Boolean and leave a Spanish message in MensajedeError, which getMensajedeError reads. Each
' method that reaches the database assigns a new clsConectarPostgreSQL to conPostgreSQL, opens it
' with an empty connection string, runs one statement and closes it.
Imports System.Globalization
Imports ClasesConexionGestionIntegral

Public Class clsProducto_Rubro

    Dim util As clsUtilidades
    ''' <summary>
    ''' The checks only set MensajedeError and never clear it, so calling limpiarMensajedeError
    ''' before a run of checks avoids reading a stale message.
    ''' </summary>
    Dim MensajedeError, query As String
    ''' <summary>
    ''' The percentage stays text until a save or update converts it, so bad input fails there, not
    ''' in the setter.
    ''' </summary>
    Dim v_id_producto_rubro, v_des_producto_rubro, v_porc_precio_producto_rubro As String

    Public Sub New()
        util = New clsUtilidades()
    End Sub

    Public Sub nuevoRubro_Producto()

        v_id_producto_rubro = ""
        v_des_producto_rubro = ""
        v_porc_precio_producto_rubro = ""

    End Sub

    ''' <summary>
    ''' No id is sent, so the row gets whatever id the table assigns. CDbl parses with the
    ''' current culture; the value is written with invariant culture. Empty or non-numeric text throws InvalidCastException before
    ''' the insert runs.
    ''' </summary>
    Public Function guardarRubro_Producto() As Boolean

        Dim porcRubro As Double = CDbl(v_porc_precio_producto_rubro)

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "INSERT INTO productos_rubros "
        query += "(des_producto_rubro, "
        query += "porc_precio_producto_rubro) "
        query += "VALUES ('" & Replace(v_des_producto_rubro, "'", "''") & "', "
        query += porcRubro.ToString("R", CultureInfo.InvariantCulture) & ") "

        guardarRubro_Producto = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Inserts with a caller-given id, parsing both id and percentage with invariant culture:
    ''' "12.5" becomes 12.5, while "12,5" fails because NumberStyles.Float allows no group
    ''' separator. Either parse failure returns False before any connection is opened.
    ''' </summary>
    Public Function guardarRubro_Producto_Importar(IDProRub As String) As Boolean

        Dim idImportado As Long
        Dim porcImportado As Double

        If Not Long.TryParse(IDProRub, NumberStyles.Integer, CultureInfo.InvariantCulture, idImportado) OrElse
           Not Double.TryParse(v_porc_precio_producto_rubro, NumberStyles.Float, CultureInfo.InvariantCulture, porcImportado) Then
            Return False
        End If

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "INSERT INTO productos_rubros "
        query += "(id_producto_rubro, "
        query += "des_producto_rubro, "
        query += "porc_precio_producto_rubro) "
        query += "VALUES (" & idImportado.ToString(CultureInfo.InvariantCulture) & ", "
        query += "'" & Replace(v_des_producto_rubro, "'", "''") & "', "
        ' "R" writes enough digits to round-trip the Double, and invariant culture always uses a
        ' period, so the SQL literal reads the same on any machine locale.
        query += porcImportado.ToString("R", CultureInfo.InvariantCulture) & ") "

        guardarRubro_Producto_Importar = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()

    End Function

    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setdes_producto_rubro(ByVal des_producto_rubro As String)
        v_des_producto_rubro = des_producto_rubro
    End Sub

    Public Sub setporc_precio_producto_rubro(ByVal porc_precio_producto_rubro As String)
        v_porc_precio_producto_rubro = porc_precio_producto_rubro
    End Sub

    Public Function actualizarRubro_Producto(ByVal idRubroProducto As Long) As Boolean

        ' CDbl follows the current culture: under a comma-decimal culture "12,5" gives 12.5,
        ' written as 12.5. Invalid text throws here, before a connection is opened.
        Dim porcRubro As Double = CDbl(v_porc_precio_producto_rubro)

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "UPDATE productos_rubros "
        query += "SET des_producto_rubro = '" & Replace(v_des_producto_rubro, "'", "''") & "', "
        query += "porc_precio_producto_rubro = " & porcRubro.ToString("R", CultureInfo.InvariantCulture) & " "
        query += "WHERE (id_producto_rubro = " & idRubroProducto & ")"

        actualizarRubro_Producto = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Function

    Public Function getid_producto_rubro() As String

        Return v_id_producto_rubro

    End Function

    Public Function getdes_producto_rubro() As String

        Return v_des_producto_rubro

    End Function

    Public Function getporc_precio_producto_rubro() As String

        Return v_porc_precio_producto_rubro

    End Function

    ''' <summary>
    ''' Fills all three fields from the row with the given id; callers then read them through the
    ''' getters.
    ''' </summary>
    Public Sub getRubro_Producto(ByVal idRubroProducto As Long)

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT pr.id_producto_rubro, "
        query += "pr.des_producto_rubro, "
        query += "pr.porc_precio_producto_rubro "
        query += "FROM productos_rubros pr "
        query += "WHERE pr.id_producto_rubro = " & idRubroProducto & " "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        v_id_producto_rubro = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_producto_rubro"))
        v_des_producto_rubro = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto_rubro"))
        v_porc_precio_producto_rubro = util.obtenerValorNoNulo(conPostgreSQL.getCampo("porc_precio_producto_rubro"))

    End Sub

    ''' <summary>
    ''' The = comparison is exact, unlike the ILIKE searches elsewhere, so "Bebidas" and "bebidas"
    ''' differ. On a match it also stores the existing row's id, readable through
    ''' getid_producto_rubro.
    ''' </summary>
    Public Function esRubroProductoRepetido(ByVal des_producto_rubro As String) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query += "FROM productos_rubros "
        query += "WHERE (des_producto_rubro = '" & Replace(des_producto_rubro, "'", "''") & "')"

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            esRubroProductoRepetido = False
        Else
            MensajedeError = "El rubro ya está cargado !!"
            v_id_producto_rubro = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_producto_rubro"))
            esRubroProductoRepetido = True
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Excludes the row being edited, so keeping a name unchanged is not a duplicate: id 5 named
    ''' "Bebidas" finds no other row and returns False. Unlike esRubroProductoRepetido, it does not
    ''' store the matching id.
    ''' </summary>
    Public Function esRubroProductoRepetidoActualizar(ByVal des_producto_rubro As String, ByVal idRubroProducto As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query += "FROM productos_rubros "
        query += "WHERE (des_producto_rubro = '" & Replace(des_producto_rubro, "'", "''") & "')"
        query += "AND (id_producto_rubro <> " & idRubroProducto & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            esRubroProductoRepetidoActualizar = False
        Else
            MensajedeError = "El rubro ya está cargado !!"
            esRubroProductoRepetidoActualizar = True
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' On a hit it loads description and percentage but leaves v_id_producto_rubro as it was; on a
    ''' miss all fields keep their previous values.
    ''' </summary>
    Public Function existeRubro_Producto(ByVal idRubroProducto As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT pr.id_producto_rubro, "
        query += "pr.des_producto_rubro, "
        query += "pr.porc_precio_producto_rubro "
        query += "FROM productos_rubros AS pr "
        query += "WHERE (pr.id_producto_rubro = " & idRubroProducto & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existeRubro_Producto = False
            MensajedeError = "El rubro no está cargado !!"
        Else
            v_des_producto_rubro = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto_rubro"))
            v_porc_precio_producto_rubro = util.obtenerValorNoNulo(conPostgreSQL.getCampo("porc_precio_producto_rubro"))
            existeRubro_Producto = True
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Any product whose fk_id_producto_rubro equals the id counts, which lets a caller refuse to
    ''' delete a rubro still in use.
    ''' </summary>
    Public Function existeProducto_en_RubroProducto(ByVal idRubroProducto As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query += "FROM productos "
        query += "WHERE (fk_id_producto_rubro = " & idRubroProducto & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            existeProducto_en_RubroProducto = False
        Else
            MensajedeError = "Existen productos asociados a este rubro !!"
            existeProducto_en_RubroProducto = True
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Deletes by id with no check of its own; the product check is
    ''' existeProducto_en_RubroProducto. The result of eliminacion is not returned.
    ''' </summary>
    Public Sub eliminarRubro_Producto(ByVal idRubroProducto As Long)

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "DELETE "
        query += "FROM productos_rubros "
        query += "WHERE (id_producto_rubro = " & idRubroProducto & ") "
        conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()

    End Sub

End Class
