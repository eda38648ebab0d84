' Stores and queries per-client discount percentages keyed by product rubro, marca and tipo in the
' clientes_descuentos_x_rubros table. clsCliente_Descuento_x_Rubro holds one row as strings. The
' setters fill it, guardar and actualizar convert the strings to numbers while building SQL, and
' getClienteDescuento_x_Rubro refills it from the database. The duplicate and existence checks
' answer yes/no and may record a message in MensajedeError, while clsClientes_Descuentos_x_Rubros
' runs list and lookup queries and exposes cursor methods over the last result. Every method opens
' its own connection through conPostgreSQL, runs one statement and closes it; conPostgreSQL is not
' a field of either class, so each call replaces the object that name holds.
Imports System.Data.OleDb
Imports ClasesConexionGestionIntegral

''' <summary>
''' Row values are kept as strings and are only checked when guardar or actualizar converts them
''' with CLng and CDbl, so bad text surfaces there as a conversion exception, not in the setters.
''' </summary>
Public Class clsCliente_Descuento_x_Rubro

    Private util As New clsUtilidades
    ''' <summary>
    ''' Set only by the duplicate checks; nothing but limpiarMensajedeError clears it, so a later
    ''' False result leaves an old message in place.
    ''' </summary>
    Private MensajedeError As String
    Dim query As String
    Private v_fk_id_cliente As String
    Private v_porcentaje As String
    Private v_fk_id_producto_rubro As String
    Private v_fk_id_producto_marca As String
    Private v_id_cliente_descuento_x_rubro As String
    Private v_fk_id_producto_tipo As String

    ''' <summary>
    ''' Blanks every field, including the id. A save right after this without calling every setter
    ''' fails, because CLng and CDbl throw InvalidCastException on an empty string.
    ''' </summary>
    Sub nuevoClienteDescuento_x_Rubro()
        v_id_cliente_descuento_x_rubro = ""
        v_fk_id_cliente = ""
        v_fk_id_producto_rubro = ""
        v_fk_id_producto_marca = ""
        v_fk_id_producto_tipo = ""
        v_porcentaje = ""
    End Sub

    ''' <summary>
    ''' The id column is not part of the insert, and the fk values pass through CLng so only whole
    ''' numbers reach the SQL text. Returns what conPostgreSQL.insercion reports, taken before the
    ''' connection is closed.
    ''' </summary>
    Function guardarClienteDescuento_x_Rubro() As Boolean

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "INSERT INTO clientes_descuentos_x_rubros "
        query &= "(fk_id_cliente, "
        query &= "porcentaje, "
        query &= "fk_id_producto_marca, "
        query &= "fk_id_producto_tipo, "
        query &= "fk_id_producto_rubro) "
        query &= "VALUES (" & CLng(v_fk_id_cliente) & ", "
        ' CDbl parses with the current culture and ToString(InvariantCulture) writes a dot
        ' decimal, so under a comma-decimal culture the text 12,5 becomes 12.5 in the SQL.
        query &= CDbl(v_porcentaje).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= CLng(v_fk_id_producto_marca) & ", "
        query &= CLng(v_fk_id_producto_tipo) & ", "
        query &= CLng(v_fk_id_producto_rubro) & ") "

        guardarClienteDescuento_x_Rubro = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()

    End Function
    Function getMensajedeError() As String
        Return MensajedeError
    End Function

    Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub
    Sub setfk_id_cliente(ByVal fk_id_cliente As String)
        Me.v_fk_id_cliente = fk_id_cliente
    End Sub
    Sub setporcentaje(ByVal porcentaje As String)
        Me.v_porcentaje = porcentaje
    End Sub
    Sub setfk_id_producto_rubro(ByVal fk_id_producto_rubro As String)
        Me.v_fk_id_producto_rubro = fk_id_producto_rubro
    End Sub
    Sub setfk_id_producto_marca(ByVal fk_id_producto_marca As String)
        Me.v_fk_id_producto_marca = fk_id_producto_marca
    End Sub
    Sub setfk_id_producto_tipo(ByVal fk_id_producto_tipo As String)
        Me.v_fk_id_producto_tipo = fk_id_producto_tipo
    End Sub

    ''' <summary>
    ''' Rewrites percentage, marca, tipo and rubro of one row chosen by id; fk_id_cliente is not
    ''' changed here. The same CLng/CDbl conversions as guardar apply, so all four of those fields
    ''' must be set first.
    ''' </summary>
    Function actualizarClienteDescuento_x_Rubro(ByVal idClienteDescuento_x_Rubro As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "UPDATE clientes_descuentos_x_rubros "
        query &= "SET porcentaje = " & CDbl(v_porcentaje).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= "fk_id_producto_marca = " & CLng(v_fk_id_producto_marca) & ", "
        query &= "fk_id_producto_tipo = " & CLng(v_fk_id_producto_tipo) & ", "
        query &= "fk_id_producto_rubro = " & CLng(v_fk_id_producto_rubro) & " "
        query &= "WHERE (id_cliente_descuento_x_rubro = " & idClienteDescuento_x_Rubro & ")"

        actualizarClienteDescuento_x_Rubro = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()

    End Function
    Function getid_cliente_descuento_x_rubro() As String
        Return v_id_cliente_descuento_x_rubro
    End Function
    Function getfk_id_cliente() As String
        Return v_fk_id_cliente
    End Function
    Function getporcentaje() As String
        Return v_porcentaje
    End Function
    Function getfk_id_producto_rubro() As String
        Return v_fk_id_producto_rubro
    End Function
    Function getfk_id_producto_marca() As String
        Return v_fk_id_producto_marca
    End Function
    Function getfk_id_producto_tipo() As String
        Return v_fk_id_producto_tipo
    End Function
    ''' <summary>
    ''' Loads one row into the fields. The query runs before closeConection and the getCampo reads
    ''' come after both, so keep that order. Id, client and percentage go through
    ''' obtenerNumeroNoNulo while the three product keys go through obtenerValorNoNulo.
    ''' </summary>
    Sub getClienteDescuento_x_Rubro(ByVal idClienteDescuento_x_Rubro As Long)

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT cdr.id_cliente_descuento_x_rubro, "
        query &= "cdr.fk_id_cliente, "
        query &= "cdr.porcentaje, "
        query &= "cdr.fk_id_producto_tipo, "
        query &= "cdr.fk_id_producto_marca, "
        query &= "cdr.fk_id_producto_rubro "
        query &= "FROM clientes_descuentos_x_rubros AS cdr "
        query &= "WHERE cdr.id_cliente_descuento_x_rubro = " & idClienteDescuento_x_Rubro & " "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        v_id_cliente_descuento_x_rubro = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_cliente_descuento_x_rubro"))
        v_fk_id_cliente = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_cliente"))
        v_porcentaje = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("porcentaje"))
        v_fk_id_producto_rubro = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto_rubro"))
        v_fk_id_producto_marca = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto_marca"))
        v_fk_id_producto_tipo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto_tipo"))

    End Sub
    ''' <summary>
    ''' True when a row already has the same rubro, marca, tipo and client, so the combination is
    ''' taken for an insert. On a match it also copies that row's id into
    ''' v_id_cliente_descuento_x_rubro and sets MensajedeError; on no match neither is touched.
    ''' </summary>
    Function esRubroClienteRepetido(ByVal idProductoRubro As Long, ByVal idProductoMarca As Long, ByVal idProductoTipo As Long, ByVal idCliente As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT id_cliente_descuento_x_rubro "
        query &= "FROM clientes_descuentos_x_rubros "
        query &= "WHERE (fk_id_producto_rubro = " & idProductoRubro & ") "
        query &= "AND (fk_id_producto_marca = " & idProductoMarca & ") "
        query &= "AND (fk_id_producto_tipo = " & idProductoTipo & ") "
        query &= "AND (fk_id_cliente = " & idCliente & ") "

        conPostgreSQL.consultas(query)

        '!Busca Dato repetido
        If (conPostgreSQL.estaVacio()) Then
            esRubroClienteRepetido = False
        Else
            v_id_cliente_descuento_x_rubro = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_cliente_descuento_x_rubro"))
            MensajedeError = "Ya existe el descuento de Marca y Rubro para este Cliente!!"
            esRubroClienteRepetido = True
        End If
        conPostgreSQL.closeConection()

    End Function
    ''' <summary>
    ''' Same test as esRubroClienteRepetido but leaves out the row being edited: updating row 7
    ''' without changing its keys finds only row 7, which the &lt;&gt; condition drops, so it is not
    ''' reported as its own duplicate.
    ''' </summary>
    Function esRubroClienteRepetidoActualizar(ByVal idProductoRubro As Long, ByVal idProductoMarca As Long, ByVal idProductoTipo As Long, ByVal idCliente As Long, ByVal idClienteDescuento_x_Rubro As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT id_cliente_descuento_x_rubro "
        query &= "FROM clientes_descuentos_x_rubros "
        query &= "WHERE (fk_id_producto_rubro = " & idProductoRubro & ") "
        query &= "AND (fk_id_producto_marca = " & idProductoMarca & ") "
        query &= "AND (fk_id_producto_tipo = " & idProductoTipo & ") "
        query &= "AND (fk_id_cliente = " & idCliente & ") "
        query &= "AND (id_cliente_descuento_x_rubro <> " & idClienteDescuento_x_Rubro & ") "

        conPostgreSQL.consultas(query)

        If (conPostgreSQL.estaVacio()) Then
            esRubroClienteRepetidoActualizar = False
        Else
            v_id_cliente_descuento_x_rubro = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_cliente_descuento_x_rubro"))
            MensajedeError = "Ya existe el descuento de Marca y Rubro para este Cliente!!"
            esRubroClienteRepetidoActualizar = True
        End If
        conPostgreSQL.closeConection()

    End Function


    ''' <summary>
    ''' True when at least one discount row points at this rubro; the rows themselves are not read.
    ''' existeMarca and existeTipo below do the same for the marca and tipo keys.
    ''' </summary>
    Public Function existeRubro_en_ClientesDescuentosRubros(ByVal idRubro As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM clientes_descuentos_x_rubros "
        query &= "WHERE (fk_id_producto_rubro = " & idRubro & ") "

        conPostgreSQL.consultas(query)
        '!Busca Dato repetido
        If (conPostgreSQL.estaVacio()) Then
            existeRubro_en_ClientesDescuentosRubros = False
        Else
            existeRubro_en_ClientesDescuentosRubros = True
        End If
        conPostgreSQL.closeConection()

    End Function

    Public Function existeMarca_en_ClientesDescuentosRubros(ByVal idMarca As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM clientes_descuentos_x_rubros "
        query &= "WHERE (fk_id_producto_marca = " & idMarca & ") "

        conPostgreSQL.consultas(query)
        '!Busca Dato repetido
        If (conPostgreSQL.estaVacio()) Then
            existeMarca_en_ClientesDescuentosRubros = False
        Else
            existeMarca_en_ClientesDescuentosRubros = True
        End If
        conPostgreSQL.closeConection()

    End Function
    Public Function existeTipo_en_ClientesDescuentosRubros(ByVal idTipo As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM clientes_descuentos_x_rubros "
        query &= "WHERE (fk_id_producto_tipo = " & idTipo & ") "

        conPostgreSQL.consultas(query)
        '!Busca Dato repetido
        If (conPostgreSQL.estaVacio()) Then
            existeTipo_en_ClientesDescuentosRubros = False
        Else
            existeTipo_en_ClientesDescuentosRubros = True
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Deletes every discount row of the client, however many there are; the result is what
    ''' conPostgreSQL.eliminacion reports.
    ''' </summary>
    Function eliminarClienteDescuento_x_Rubro_x_idCliente(ByVal idCliente As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "DELETE "
        query &= "FROM clientes_descuentos_x_rubros "
        query &= "WHERE (fk_id_cliente = " & idCliente & ") "

        eliminarClienteDescuento_x_Rubro_x_idCliente = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Deletes a single row chosen by its own id.
    ''' </summary>
    Function eliminarClienteDescuento_x_Rubro(ByVal idClienteDescuento_x_Rubro As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "DELETE "
        query &= "FROM clientes_descuentos_x_rubros "
        query &= "WHERE (id_cliente_descuento_x_rubro = " & idClienteDescuento_x_Rubro & ") "

        eliminarClienteDescuento_x_Rubro = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

    End Function

End Class
''' <summary>
''' Read-only queries over the discount table. The cursor helpers at the end act on conPostgreSQL as
''' the last query left it, so one of the query methods must run first.
''' </summary>
Public Class clsClientes_Descuentos_x_Rubros
    Dim query As String
    Private util As New clsUtilidades
    '-------------------------------------
    '---FUNCIONES SOBRE LA BASE DE DATOS--
    '-------------------------------------
    Function MaximoValor() As String
        ' Returns the highest id as read from the idP alias; like the other single-row reads, the
        ' value is taken after the connection is closed.
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT MAX(id_cliente_descuento_x_rubro) AS idP FROM clientes_descuentos_x_rubros"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        Return conPostgreSQL.getCampo("idP")
    End Function
    ''' <summary>
    ''' Lists discounts with readable rubro, marca and tipo names. The comma-separated FROM with
    ''' WHERE equalities is an inner join, so a discount whose rubro, marca or tipo row is absent
    ''' does not appear. An idCliente of 0 drops the client filter and lists every client's
    ''' discounts. Quoted aliases keep their case and allow the % sign in a column name.
    ''' </summary>
    Function getClientesDescuentos_x_Rubros_DataSet(ByVal idCliente As Long) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT cdr.id_cliente_descuento_x_rubro AS ""ID"", "
        query &= "pr.des_producto_rubro AS ""Rubro"", "
        query &= "pr.id_producto_rubro AS ""IDRubro"", "
        query &= "pm.des_producto_marca AS ""Marca"", "
        query &= "pm.id_producto_marca AS ""IDMarca"", "
        query &= "pt.des_producto_tipo AS ""Tipo"", "
        query &= "cdr.porcentaje AS ""% Descuento"", "
        query &= "cdr.fk_id_cliente AS ""IDCliente"" "
        query &= "FROM productos_rubros AS pr, "
        query &= "productos_marcas AS pm, "
        query &= "productos_tipos AS pt, "
        query &= "clientes_descuentos_x_rubros AS cdr "
        query &= "WHERE cdr.fk_id_producto_rubro = pr.id_producto_rubro "
        query &= "AND cdr.fk_id_producto_marca = pm.id_producto_marca "
        query &= "AND cdr.fk_id_producto_tipo = pt.id_producto_tipo "
        If idCliente <> 0 Then
            query &= "AND cdr.fk_id_cliente = " & idCliente & " "
        End If
        query &= "ORDER BY pr.des_producto_rubro "
        getClientesDescuentos_x_Rubros_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Like the list above but without the productos_tipos join or a client filter: every client's
    ''' rows are returned and a row is kept whatever its tipo.
    ''' </summary>
    Function getDescuentosActualziarTipos_DataSet() As DataSet
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT cdr.id_cliente_descuento_x_rubro AS ""ID"", "
        query &= "pr.des_producto_rubro AS ""Rubro"", "
        query &= "pr.id_producto_rubro AS ""IDRubro"", "
        query &= "pm.des_producto_marca AS ""Marca"", "
        query &= "pm.id_producto_marca AS ""IDMarca"", "
        query &= "cdr.porcentaje AS ""% Descuento"", "
        query &= "cdr.fk_id_cliente AS ""IDCliente"" "
        query &= "FROM productos_rubros AS pr, "
        query &= "productos_marcas AS pm, "
        query &= "clientes_descuentos_x_rubros AS cdr "
        query &= "WHERE cdr.fk_id_producto_rubro = pr.id_producto_rubro "
        query &= "AND cdr.fk_id_producto_marca = pm.id_producto_marca "
        query &= "ORDER BY pr.des_producto_rubro "
        getDescuentosActualziarTipos_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Finds a product's discount by matching its rubro, marca and tipo against the client's
    ''' discount rows. For example, a product with rubro 3, marca 5 and tipo 2 and a client row (3,
    ''' 5, 2, 15) gives 15. With no matching row the result is 0, and if several match only the one
    ''' getCampo reads is used.
    ''' </summary>
    Function getPorcentaje(ByVal idCliente As Long, ByVal idProducto As Long) As Double
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT cdr.porcentaje "
        query &= "FROM productos AS p, "
        query &= "productos_rubros AS pr, "
        query &= "productos_tipos AS pt, "
        query &= "productos_marcas AS pm, "
        query &= "clientes_descuentos_x_rubros AS cdr "
        query &= "WHERE p.fk_id_producto_rubro = pr.id_producto_rubro "
        query &= "AND cdr.fk_id_producto_rubro = pr.id_producto_rubro "
        query &= "AND p.fk_id_producto_marca = pm.id_producto_marca "
        query &= "AND cdr.fk_id_producto_tipo = pt.id_producto_tipo "
        query &= "AND p.fk_id_producto_tipo = pt.id_producto_tipo "
        query &= "AND cdr.fk_id_producto_marca = pm.id_producto_marca "
        query &= "AND cdr.fk_id_cliente = " & idCliente & " "
        query &= "AND p.id_producto = " & idProducto & " "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio() Then
            getPorcentaje = 0
        Else
            getPorcentaje = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("porcentaje"))
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Moves to the next row of whatever result conPostgreSQL holds, which another class's query
    ''' may have replaced since this class last queried.
    ''' </summary>
    Function siguiente() As Boolean
        siguiente = conPostgreSQL.Siguiente()
    End Function

    Function estaVacio() As Boolean
        estaVacio = conPostgreSQL.estaVacio()
    End Function
    Sub primero()
        conPostgreSQL.Primero()
    End Sub
    ''' <summary>
    ''' Row count of that same last result.
    ''' </summary>
    Function CantidadRegistros() As Long
        CantidadRegistros = conPostgreSQL.TotalFilas
    End Function
End Class
