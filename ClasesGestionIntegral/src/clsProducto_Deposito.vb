' Manages one row of the productos_depositos table, which holds a deposit's description and two
' flags marking it as the default for production and for raw material. Values are staged in the
' string fields through the set methods, or loaded into them by getDeposito_Producto and the
' existeDepositoPredeterminado methods. They are then written by guardarDepositoProducto or
' actualizarDepositoProducto. Each database method assigns a new clsConectarPostgreSQL to
' conPostgreSQL, opens it, runs one statement and closes it, so no connection stays open between
' calls. The duplicate and existence checks report through MensajedeError, which is read with
' getMensajedeError and reset with limpiarMensajedeError.
Imports ClasesConexionGestionIntegral
Public Class clsProducto_Deposito

    Dim util As New clsUtilidades

    ''' <summary>
    ''' Set only by esDepositoProductoRepetido, esDepositoProductoRepetidoActualizar and
    ''' existeDeposito when they find a row, so it keeps its last message until
    ''' limpiarMensajedeError runs.
    ''' </summary>
    Dim MensajedeError As String
    ''' <summary>
    ''' Holds the last SQL text built; each method rebuilds it from scratch before use.
    ''' </summary>
    Dim query As String

    ''' <summary>
    ''' All four values are kept as strings. The two flags become booleans through CBool only when a
    ''' statement is built, so they must hold text CBool accepts, such as "True" or "False".
    ''' </summary>
    Private v_id_producto_deposito As String
    Private v_des_producto_deposito As String
    Private v_es_predeterminado_produccion As String
    Private v_es_predeterminado_materia_prima As String

    ''' <summary>
    ''' Clears the staged values to empty strings. The flags must be set again before saving or
    ''' updating, because CBool raises an InvalidCastException on an empty string.
    ''' </summary>
    Public Sub nuevoDepositoProducto()

        v_id_producto_deposito = ""
        v_des_producto_deposito = ""
        v_es_predeterminado_produccion = ""
        v_es_predeterminado_materia_prima = ""

    End Sub

    ''' <summary>
    ''' Inserts a new row from the staged values and returns what insercion reports. The id is not
    ''' sent, so the database supplies it, and v_id_producto_deposito is left unchanged.
    ''' </summary>
    Public Function guardarDepositoProducto() As Boolean

        conPostgreSQL = New clsConectarPostgreSQL

        query = "INSERT INTO productos_depositos "
        query = query & "(des_producto_deposito, "
        query = query & "es_predeterminado_produccion, "
        query = query & "es_predeterminado_materia_prima) "
        ' Doubling single quotes keeps the description inside the SQL literal: O'Brien is written
        ' as 'O''Brien'.
        query = query & "VALUES ('" & Replace(v_des_producto_deposito, "'", "''") & "', "
        ' CBool("True") joined with & yields the text True, which PostgreSQL reads as a boolean
        ' literal.
        query = query & CBool(v_es_predeterminado_produccion) & ", "
        query = query & CBool(v_es_predeterminado_materia_prima) & ") "

        conPostgreSQL.openConection("")
        guardarDepositoProducto = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()

    End Function

    Public Function getMensajedeError() As String
        getMensajedeError = MensajedeError
    End Function
    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub
    Public Sub setdes_producto_deposito(ByVal des_producto_deposito As String)
        v_des_producto_deposito = des_producto_deposito
    End Sub
    Public Sub setes_predeterminado_produccion(ByVal es_predeterminado_produccion As String)
        v_es_predeterminado_produccion = es_predeterminado_produccion
    End Sub
    Public Sub setes_predeterminado_materia_prima(ByVal es_predeterminado_materia_prima As String)
        v_es_predeterminado_materia_prima = es_predeterminado_materia_prima
    End Sub
    ''' <summary>
    ''' Overwrites the description and both flags of the row with the given id from the staged
    ''' values. It returns nothing, so a caller cannot see whether any row matched.
    ''' </summary>
    Public Sub actualizarDepositoProducto(ByVal idDepositoProducto As Long)

        conPostgreSQL = New clsConectarPostgreSQL

        query = "UPDATE productos_depositos "
        query = query & "SET des_producto_deposito = '" & Replace(v_des_producto_deposito, "'", "''") & "', "
        query = query & "es_predeterminado_produccion = " & CBool(v_es_predeterminado_produccion) & ", "
        query = query & "es_predeterminado_materia_prima = " & CBool(v_es_predeterminado_materia_prima) & " "
        query = query & "WHERE (id_producto_deposito = " & idDepositoProducto & ")"

        conPostgreSQL.openConection("")
        conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Sub
    Public Function getid_producto_deposito() As String
        getid_producto_deposito = v_id_producto_deposito
    End Function

    Public Function getdes_producto_deposito() As String
        getdes_producto_deposito = v_des_producto_deposito
    End Function
    Public Function getes_predeterminado_materia_prima() As String
        getes_predeterminado_materia_prima = v_es_predeterminado_materia_prima
    End Function
    Public Function getes_predeterminado_produccion() As String
        getes_predeterminado_produccion = v_es_predeterminado_produccion
    End Function

    ''' <summary>
    ''' Loads the row with the given id into the staged fields, replacing any values set earlier.
    ''' The fields are read from conPostgreSQL after its connection has been closed.
    ''' </summary>
    Public Sub getDeposito_Producto(ByVal idDepositoProducto As Long)

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT pd.id_producto_deposito, "
        query = query & "pd.des_producto_deposito, "
        query = query & "pd.es_predeterminado_produccion, "
        query = query & "pd.es_predeterminado_materia_prima "
        query = query & "FROM productos_depositos pd "
        query = query & "WHERE pd.id_producto_deposito = " & idDepositoProducto & " "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        v_id_producto_deposito = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_producto_deposito"))
        v_des_producto_deposito = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto_deposito"))
        v_es_predeterminado_materia_prima = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_predeterminado_materia_prima"))
        v_es_predeterminado_produccion = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_predeterminado_produccion"))

    End Sub
    ''' <summary>
    ''' Returns True when some row already has exactly this description. In that case it also sets
    ''' MensajedeError and copies that row's id into v_id_producto_deposito, so
    ''' getid_producto_deposito then gives the existing row.
    ''' </summary>
    Public Function esDepositoProductoRepetido(ByVal des_producto_deposito As String) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM productos_depositos "
        query = query & "WHERE (des_producto_deposito = '" & Replace(des_producto_deposito, "'", "''") & "')"

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            esDepositoProductoRepetido = False
        Else
            MensajedeError = "El deposito ya está cargado !!"
            v_id_producto_deposito = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_producto_deposito"))
            esDepositoProductoRepetido = True
        End If

        conPostgreSQL.closeConection()

    End Function
    ''' <summary>
    ''' Duplicate check for an edit, where the row being edited is excluded by id so it may keep its
    ''' own name. Example: renaming id 5 to Central returns True if id 3 is already called Central,
    ''' and False if only id 5 has that name. Unlike esDepositoProductoRepetido, it leaves
    ''' v_id_producto_deposito alone.
    ''' </summary>
    Public Function esDepositoProductoRepetidoActualizar(ByVal des_producto_deposito As String, _
                                                            ByVal idDepositoProducto As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM productos_depositos "
        query = query & "WHERE (des_producto_deposito = '" & Replace(des_producto_deposito, "'", "''") & "')"
        query = query & "AND (id_producto_deposito <> " & idDepositoProducto & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then

            esDepositoProductoRepetidoActualizar = False

        Else
            MensajedeError = "El deposito ya está cargado !!"
            esDepositoProductoRepetidoActualizar = True
        End If

        conPostgreSQL.closeConection()

    End Function
    ''' <summary>
    ''' Returns whether a row with this id exists; when one does, it sets the same message the
    ''' duplicate checks use.
    ''' </summary>
    Public Function existeDeposito(ByVal idDepositoProducto As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM productos_depositos "
        query = query & "WHERE id_producto_deposito = " & idDepositoProducto & " "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existeDeposito = False
        Else
            MensajedeError = "El deposito ya está cargado !!"
            existeDeposito = True
        End If

        conPostgreSQL.closeConection()

    End Function
    ''' <summary>
    ''' Deletes the row with the given id. The staged fields are not touched, so they still hold
    ''' whatever was last loaded or set.
    ''' </summary>
    Public Sub eliminarDeposito_Producto(ByVal idDepositoProducto As Long)

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM productos_depositos "
        query = query & "WHERE (id_producto_deposito = " & idDepositoProducto & ") "

        conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()

    End Sub
    ''' <summary>
    ''' Returns the id of a row flagged as the production default, or 0 when none is flagged. The
    ''' query has no ORDER BY, so if several rows carry the flag, which one is read is not fixed by
    ''' the query.
    ''' </summary>
    Public Function getIDDepositoPredeterminadpProduccion() As Long
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM productos_depositos "
        query = query & "WHERE (es_predeterminado_produccion = True)"

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            getIDDepositoPredeterminadpProduccion = 0
        Else
            getIDDepositoPredeterminadpProduccion = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_producto_deposito"))
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Same as getIDDepositoPredeterminadpProduccion, but for the raw-material flag; 0 means no row
    ''' is flagged.
    ''' </summary>
    Public Function getIDDepositoPredeterminadpMateriaPrima() As Long
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM productos_depositos "
        query = query & "WHERE (es_predeterminado_materia_prima = True)"

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            getIDDepositoPredeterminadpMateriaPrima = 0
        Else
            getIDDepositoPredeterminadpMateriaPrima = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_producto_deposito"))
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Returns whether any row is the raw-material default and, when one is, loads it into the
    ''' staged fields. Calling it between the set methods and guardarDepositoProducto replaces the
    ''' values about to be saved.
    ''' </summary>
    Public Function existeDepositoPredeterminadpMateriaPrima() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT pd.id_producto_deposito, "
        query = query & "pd.des_producto_deposito, "
        query = query & "pd.es_predeterminado_produccion, "
        query = query & "pd.es_predeterminado_materia_prima "
        query = query & "FROM productos_depositos pd "
        query = query & "WHERE (pd.es_predeterminado_materia_prima = True)"

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existeDepositoPredeterminadpMateriaPrima = False
        Else
            v_id_producto_deposito = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_producto_deposito"))
            v_des_producto_deposito = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto_deposito"))
            v_es_predeterminado_materia_prima = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_predeterminado_materia_prima"))
            v_es_predeterminado_produccion = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_predeterminado_produccion"))
            existeDepositoPredeterminadpMateriaPrima = True
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Like existeDepositoPredeterminadpMateriaPrima, but it ignores the row with id idPD. Example:
    ''' if only id 4 is flagged, passing 4 returns False, while passing 7 returns True and loads row
    ''' 4.
    ''' </summary>
    Public Function existeDepositoPredeterminadoMateriaPrima_Diferente(ByVal idPD As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT pd.id_producto_deposito, "
        query = query & "pd.des_producto_deposito, "
        query = query & "pd.es_predeterminado_produccion, "
        query = query & "pd.es_predeterminado_materia_prima "
        query = query & "FROM productos_depositos pd "
        query = query & "WHERE pd.es_predeterminado_materia_prima = True "
        query = query & "AND pd.id_producto_deposito <> " & idPD & " "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existeDepositoPredeterminadoMateriaPrima_Diferente = False
        Else
            v_id_producto_deposito = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_producto_deposito"))
            v_des_producto_deposito = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto_deposito"))
            v_es_predeterminado_materia_prima = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_predeterminado_materia_prima"))
            v_es_predeterminado_produccion = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_predeterminado_produccion"))
            existeDepositoPredeterminadoMateriaPrima_Diferente = True
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Production counterpart of existeDepositoPredeterminadpMateriaPrima: a True result also
    ''' overwrites the staged fields with the flagged row.
    ''' </summary>
    Public Function existeDepositoPredeterminadpProduccion() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT pd.id_producto_deposito, "
        query = query & "pd.des_producto_deposito, "
        query = query & "pd.es_predeterminado_produccion, "
        query = query & "pd.es_predeterminado_materia_prima "
        query = query & "FROM productos_depositos pd "
        query = query & "WHERE (pd.es_predeterminado_produccion = True) "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existeDepositoPredeterminadpProduccion = False
        Else
            v_id_producto_deposito = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_producto_deposito"))
            v_des_producto_deposito = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto_deposito"))
            v_es_predeterminado_materia_prima = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_predeterminado_materia_prima"))
            v_es_predeterminado_produccion = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_predeterminado_produccion"))
            existeDepositoPredeterminadpProduccion = True
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Production counterpart of existeDepositoPredeterminadoMateriaPrima_Diferente. The row with
    ''' id idPD is never reported, and a match overwrites the staged fields.
    ''' </summary>
    Public Function existeDepositoPredeterminadoProduccion_Diferente(ByVal idPD As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT pd.id_producto_deposito, "
        query = query & "pd.des_producto_deposito, "
        query = query & "pd.es_predeterminado_produccion, "
        query = query & "pd.es_predeterminado_materia_prima "
        query = query & "FROM productos_depositos pd "
        query = query & "WHERE pd.es_predeterminado_produccion = True "
        query = query & "AND pd.id_producto_deposito <> " & idPD & " "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existeDepositoPredeterminadoProduccion_Diferente = False
        Else
            v_id_producto_deposito = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_producto_deposito"))
            v_des_producto_deposito = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto_deposito"))
            v_es_predeterminado_materia_prima = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_predeterminado_materia_prima"))
            v_es_predeterminado_produccion = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_predeterminado_produccion"))
            existeDepositoPredeterminadoProduccion_Diferente = True
        End If

        conPostgreSQL.closeConection()

    End Function


    ''' <summary>
    ''' With no WHERE clause, this sets the production flag on every row at once: "False" clears the
    ''' default everywhere, and "True" flags every row. strTrueFalse must be text CBool accepts.
    ''' </summary>
    Public Sub actualizarPredeterminadaProduccionEnTodos(ByVal strTrueFalse As String)

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE productos_depositos "
        query = query & "SET es_predeterminado_produccion = " & CBool(strTrueFalse) & " "

        conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Sub

    ''' <summary>
    ''' Raw-material counterpart of actualizarPredeterminadaProduccionEnTodos, with the same effect
    ''' on every row.
    ''' </summary>
    Public Sub actualizarPredeterminadaMateriaPrimaEnTodos(ByVal strTrueFalse As String)

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE productos_depositos "
        query = query & "SET es_predeterminado_materia_prima = " & CBool(strTrueFalse) & " "

        conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Sub
End Class
