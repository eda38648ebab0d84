''' <summary>
''' Holds one product type, with its description and three flags (materia prima, compras, ventas),
''' and moves it to and from the productos_tipos table. Set methods fill the string fields, which
''' guardarTipo_Producto inserts and actualizarTipo_Producto writes over a given id.
''' getTipo_Producto loads the fields back for the get methods. Each database method assigns a new
''' clsConectarPostgreSQL to conPostgreSQL, builds its SQL in query, and runs it between
''' openConection and closeConection. The checks for repeated descriptions, existence and linked
''' productos put a message in MensajedeError for the caller to show.
''' </summary>
Public Class clsProducto_Tipo
    Private util As clsUtilidades
    Private MensajedeError As String
    Private query As String

    'Campos para trabajar
    Private v_id_producto_tipo As String
    Private v_des_producto_tipo As String
    Private v_incluir_ventas As String
    Private v_incluir_compras As String
    Private v_es_materia_prima As String


    Public Sub New()
        util = New clsUtilidades()
    End Sub

    ''' <summary>
    ''' Empties every field, including the id. CBool throws on an empty string, so all three flags
    ''' must be set again before saving.
    ''' </summary>
    Public Sub nuevoTipo_Producto()
        v_id_producto_tipo = ""
        v_des_producto_tipo = ""
        v_incluir_ventas = ""
        v_incluir_compras = ""
        v_es_materia_prima = ""
    End Sub


    Public Function guardarTipo_Producto() As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        Me.query = "INSERT INTO productos_tipos "
        Me.query += "(des_producto_tipo, "
        Me.query += "es_materia_prima, "
        Me.query += "incluir_compras, "
        Me.query += "incluir_ventas) "
        ' Doubling each single quote keeps the description inside its SQL literal, so can't is
        ' written as 'can''t'.
        Me.query += "VALUES ('" & Replace(Me.v_des_producto_tipo, "'", "''") & "', "
        ' CBool accepts "True", "False" or numeric text, where non-zero counts as True.
        ' Concatenating with & renders True or False, which PostgreSQL reads as boolean keywords.
        Me.query += CBool(Me.v_es_materia_prima) & ", "
        Me.query += CBool(Me.v_incluir_compras) & ", "
        Me.query += CBool(Me.v_incluir_ventas) & ") "

        conPostgreSQL.openConection("")

        Dim resultado As Boolean = conPostgreSQL.insercion(Me.query)

        conPostgreSQL.closeConection()

        Return resultado
    End Function

    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setdes_producto_tipo(ByVal des_producto_tipo As String)
        Me.v_des_producto_tipo = des_producto_tipo
    End Sub

    Public Sub setincluir_ventas(ByVal incluir_ventas As String)
        Me.v_incluir_ventas = incluir_ventas
    End Sub

    Public Sub setincluir_compras(ByVal incluir_compras As String)
        Me.v_incluir_compras = incluir_compras
    End Sub
    Public Sub setes_materia_prima(ByVal es_materia_prima As String)
        Me.v_es_materia_prima = es_materia_prima
    End Sub


    ''' <summary>
    ''' Rewrites the description and all three flags of type idTipoProducto. The id comes only from
    ''' the argument, and v_id_producto_tipo is not used here. esTipoProductoRepetidoActualizar is
    ''' the duplicate check that matches this update.
    ''' </summary>
    Public Function actualizarTipo_Producto(ByVal idTipoProducto As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        Me.query = "UPDATE productos_tipos "
        Me.query += "SET des_producto_tipo = '" & Replace(Me.v_des_producto_tipo, "'", "''") & "', "
        Me.query += "es_materia_prima = " & CBool(Me.v_es_materia_prima) & ", "
        Me.query += "incluir_ventas = " & CBool(Me.v_incluir_ventas) & ", "
        Me.query += "incluir_compras = " & CBool(Me.v_incluir_compras) & " "
        Me.query += "WHERE (id_producto_tipo = " & idTipoProducto & ")"
        conPostgreSQL.openConection("")
        Dim resultado As Boolean = conPostgreSQL.actualizacion(Me.query)

        conPostgreSQL.closeConection()

        Return resultado

    End Function

    Public Function getid_producto_tipo() As String
        Return Me.v_id_producto_tipo
    End Function
    Public Function getdes_producto_tipo() As String
        Return Me.v_des_producto_tipo
    End Function

    Public Function getincluir_ventas() As String
        Return Me.v_incluir_ventas
    End Function

    Public Function getincluir_compras() As String
        Return Me.v_incluir_compras
    End Function

    Public Function getes_materia_prima() As String
        Return Me.v_es_materia_prima
    End Function

    ''' <summary>
    ''' The fields are read through getCampo after closeConection has run. The flags pass through
    ''' obtenerNumeroNoNulo and are stored as strings that actualizarTipo_Producto later hands to
    ''' CBool.
    ''' </summary>
    Public Sub getTipo_Producto(ByVal idTipoProducto As Long)
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        conPostgreSQL.openConection("")
        Me.query = "SELECT pr.id_producto_tipo, "
        Me.query += "pr.des_producto_tipo, "
        Me.query += "pr.es_materia_prima, "
        Me.query += "pr.incluir_compras, "
        Me.query += "pr.incluir_ventas "
        Me.query += "FROM productos_tipos pr "
        Me.query += "WHERE pr.id_producto_tipo = " & idTipoProducto & " "

        conPostgreSQL.consultas(Me.query)
        conPostgreSQL.closeConection()


        Me.v_id_producto_tipo = Me.util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_producto_tipo"))
        Me.v_des_producto_tipo = Me.util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto_tipo"))
        Me.v_incluir_ventas = Me.util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("incluir_ventas"))
        Me.v_incluir_compras = Me.util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("incluir_compras"))
        Me.v_es_materia_prima = Me.util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("es_materia_prima"))
    End Sub

    ''' <summary>
    ''' Matches the description exactly, and text = in PostgreSQL is case-sensitive, so Caja and
    ''' caja count as different. On a match, it sets the message and keeps the found id in
    ''' v_id_producto_tipo.
    ''' </summary>
    Public Function esTipoProductoRepetido(ByVal des_producto_tipo As String) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        conPostgreSQL.openConection("")

        Me.query = "SELECT * "
        Me.query += "FROM productos_tipos "
        Me.query += "WHERE (des_producto_tipo = '" & Replace(des_producto_tipo, "'", "''") & "')"
        conPostgreSQL.consultas(Me.query)

        If conPostgreSQL.estaVacio() = True Then
            esTipoProductoRepetido = False
        Else
            Me.MensajedeError = "El tipo ya está cargado !!"
            Me.v_id_producto_tipo = Me.util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_producto_tipo"))
            esTipoProductoRepetido = True
        End If

        conPostgreSQL.closeConection()

        Return esTipoProductoRepetido
    End Function

    ''' <summary>
    ''' Excludes the type being edited, so saving a type under its own description returns False. It
    ''' stores no id.
    ''' </summary>
    Public Function esTipoProductoRepetidoActualizar(ByVal des_producto_tipo As String, ByVal idTipoProducto As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        conPostgreSQL.openConection("")

        Me.query = "SELECT * "
        Me.query += "FROM productos_tipos "
        Me.query += "WHERE (des_producto_tipo = '" & Replace(des_producto_tipo, "'", "''") & "') "
        Me.query += "AND (id_producto_tipo <> " & idTipoProducto & ") "
        conPostgreSQL.consultas(Me.query)

        If conPostgreSQL.estaVacio() = True Then
            esTipoProductoRepetidoActualizar = False
        Else
            Me.MensajedeError = "El tipo ya está cargado !!"
            esTipoProductoRepetidoActualizar = True
        End If

        conPostgreSQL.closeConection()

        Return esTipoProductoRepetidoActualizar

    End Function

    ''' <summary>
    ''' Reverses the message rule of the other checks: the message is set when the id is not found.
    ''' On success, only the description is loaded, not the flags.
    ''' </summary>
    Public Function existeTipo_Producto(ByVal idTipoProducto As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        conPostgreSQL.openConection("")
        Me.query = "SELECT pr.id_producto_tipo, "
        Me.query += "pr.des_producto_tipo "
        Me.query += "FROM productos_tipos AS pr "
        Me.query += "WHERE (pr.id_producto_tipo = " & idTipoProducto & ") "

        conPostgreSQL.consultas(Me.query)
        If (conPostgreSQL.estaVacio()) Then
            existeTipo_Producto = False
            Me.MensajedeError = "El tipo no está cargado !!"
        Else
            Me.v_des_producto_tipo = Me.util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto_tipo"))
            existeTipo_Producto = True
        End If

        conPostgreSQL.closeConection()

        Return existeTipo_Producto
    End Function


    ''' <summary>
    ''' True, together with its message, means productos still point to this type.
    ''' existeProducto_en_TipoProducto is the call that reports this before eliminarTipo_Producto.
    ''' </summary>
    Public Function existeProducto_en_TipoProducto(ByVal idTipoProducto As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        conPostgreSQL.openConection("")
        Me.query = "SELECT * "
        Me.query += "FROM productos "
        Me.query += "WHERE (fk_id_producto_tipo = " & idTipoProducto & ") "

        conPostgreSQL.consultas(Me.query)
        If (conPostgreSQL.estaVacio()) Then
            existeProducto_en_TipoProducto = False
        Else
            Me.MensajedeError = "Existen productos asociados a este Tipo !!"
            existeProducto_en_TipoProducto = True
        End If

        conPostgreSQL.closeConection()

        Return existeProducto_en_TipoProducto
    End Function


    ''' <summary>
    ''' Deletes by id and drops the result of eliminacion, so the caller gets no success flag.
    ''' </summary>
    Public Sub eliminarTipo_Producto(ByVal idTipoProducto As Long)
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Me.query = "DELETE "
        Me.query += "FROM productos_tipos "
        Me.query += "WHERE (id_producto_tipo = " & idTipoProducto & ") "

        conPostgreSQL.eliminacion(Me.query)
        conPostgreSQL.closeConection()
    End Sub

End Class
