''' <summary>
''' Keeps one product-pending-for-client record as text fields and moves it to and from the
''' productos_pendientes_clientes table in PostgreSQL. Callers fill the fields through the set
''' methods, or blank them with nuevaProductoPendienteCliente, and then call the insert or update
''' method, which builds SQL text from those fields. getProductoPendienteCliente and
''' existeProducto_enProductoPendienteCliente load fields back from the database for the get methods
''' to return. Each database method assigns a new connection object to the shared conPostgreSQL,
''' opens it, runs one statement and closes it. Quantity and ids are kept as strings and converted
''' with CDbl or CLng only when a statement is built, so a blank or non-numeric value fails then,
''' not when it is set.
''' </summary>
Public Class clsProducto_Pendiente_Cliente
    Private util As clsUtilidades
    Private MensajedeError As String
    Private query As String
    Private v_fec_producto_pendiente_cliente As String
    Private v_estado_producto_pendiente_cliente As String
    Private v_obs_producto_pendiente_cliente As String
    Private v_can_producto_pendiente_cliente As String
    Private v_id_producto_pendiente_cliente As String
    Private v_fk_id_producto As String
    ''' <summary>
    ''' v_des_producto, v_raz_soc_cliente and v_des_operario have no setter and are never written by
    ''' the insert or update; only getProductoPendienteCliente fills them from the joined tables.
    ''' </summary>
    Private v_des_producto As String
    Private v_fk_id_operario As String
    Private v_des_operario As String
    Private v_fk_id_cliente As String
    Private v_raz_soc_cliente As String

    Public Sub New()
        util = New clsUtilidades()
    End Sub

    ''' <summary>
    ''' Blanks only the stored columns and leaves the three description fields as a previous load
    ''' set them. After this call the quantity and the three ids must be set before
    ''' guardarProductoPendienteCliente or actualizarProductoPendienteCliente, because CDbl and CLng
    ''' raise an exception on an empty string.
    ''' </summary>
    Public Sub nuevaProductoPendienteCliente()

        v_id_producto_pendiente_cliente = ""
        v_can_producto_pendiente_cliente = ""
        v_obs_producto_pendiente_cliente = ""
        v_fec_producto_pendiente_cliente = ""
        v_fk_id_producto = ""
        v_fk_id_cliente = ""
        v_fk_id_operario = ""
        v_estado_producto_pendiente_cliente = ""

    End Sub
    'metodo que nos permite ingresar un nuevo Producto Pendiente Cliente
    Public Function guardarProductoPendienteCliente() As Boolean

        ' id_producto_pendiente_cliente is left out of the column list, so the database assigns
        ' it; v_id_producto_pendiente_cliente is not updated by this method.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        query = "INSERT INTO productos_pendientes_clientes "
        query = query & "(fec_producto_pendiente_cliente, "
        query = query & "estado_producto_pendiente_cliente, "
        query = query & "obs_producto_pendiente_cliente, "
        query = query & "can_producto_pendiente_cliente, "
        query = query & "fk_id_cliente, "
        query = query & "fk_id_operario, "
        query = query & "fk_id_producto) "
        ' Single quotes inside text values are doubled so the literal stays closed; an observation
        ' O'Brien becomes 'O''Brien'.
        query = query & "VALUES ('" & Replace(v_fec_producto_pendiente_cliente, "'", "''") & "', "
        query = query & "'" & Replace(v_estado_producto_pendiente_cliente, "'", "''") & "', "
        query = query & "'" & Replace(v_obs_producto_pendiente_cliente, "'", "''") & "', "
        ' CDbl reads the text with the current culture and InvariantCulture writes it with a dot,
        ' so "2,5" under a comma-decimal culture becomes 2.5 in the SQL.
        query = query & CDbl(v_can_producto_pendiente_cliente).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & CLng(v_fk_id_cliente) & ", "
        query = query & CLng(v_fk_id_operario) & ", "
        query = query & CLng(v_fk_id_producto) & ") "

        conPostgreSQL.openConection("")
        ' The result is the Boolean that insercion returns for the statement.
        guardarProductoPendienteCliente = conPostgreSQL.insercion(query)

        conPostgreSQL.closeConection()

    End Function
    ''' <summary>
    ''' Overwrites every stored column of the row whose id is passed in; the WHERE uses the
    ''' argument, not v_id_producto_pendiente_cliente, so a loaded record can be written to a
    ''' different row. Quoting and number conversion follow the insert.
    ''' </summary>
    Public Function actualizarProductoPendienteCliente(ByVal idProductoPendienteCliente As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        query = "UPDATE productos_pendientes_clientes "
        query = query & "SET fec_producto_pendiente_cliente = '" & Replace(v_fec_producto_pendiente_cliente, "'", "''") & "', "
        query = query & "can_producto_pendiente_cliente = " & CDbl(v_can_producto_pendiente_cliente).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & "estado_producto_pendiente_cliente = '" & Replace(v_estado_producto_pendiente_cliente, "'", "''") & "', "
        query = query & "obs_producto_pendiente_cliente = '" & Replace(v_obs_producto_pendiente_cliente, "'", "''") & "', "
        query = query & "fk_id_producto = " & CLng(v_fk_id_producto) & ", "
        query = query & "fk_id_cliente = " & CLng(v_fk_id_cliente) & ", "
        query = query & "fk_id_operario = " & CLng(v_fk_id_operario) & " "
        query = query & "WHERE (id_producto_pendiente_cliente  = " & idProductoPendienteCliente & ")"

        conPostgreSQL.openConection("")
        actualizarProductoPendienteCliente = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Function
    ''' <summary>
    ''' Changes only the quantity, taking it from the argument rather than from
    ''' v_can_producto_pendiente_cliente, and leaves every field of this object untouched.
    ''' </summary>
    Public Function actualizarCantidadProductoPendienteCliente(ByVal idProductoPendienteCliente As Long, ByVal cantidad As Double) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        conPostgreSQL.openConection("")

        query = "UPDATE productos_pendientes_clientes "
        query = query & "SET can_producto_pendiente_cliente = " & cantidad.ToString(System.Globalization.CultureInfo.InvariantCulture) & " "
        query = query & "WHERE (id_producto_pendiente_cliente  = " & idProductoPendienteCliente & ")"

        actualizarCantidadProductoPendienteCliente = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Function
    Public Function getMensajedeError() As String
        getMensajedeError = MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub
    Public Sub setcan_producto_pendiente_cliente(ByVal can_producto_pendiente_cliente As String)
        v_can_producto_pendiente_cliente = can_producto_pendiente_cliente
    End Sub
    Public Sub setfk_id_producto(ByVal fk_id_producto As String)
        v_fk_id_producto = fk_id_producto
    End Sub
    Public Sub setfec_producto_pendiente_cliente(ByVal fec_producto_pendiente_cliente As String)
        ' CDate parses the text with the current culture, then the date is stored as yyyy-MM-dd,
        ' so getfec_producto_pendiente_cliente returns that normalized form rather than the text
        ' passed in. Text CDate cannot parse raises an exception here.
        v_fec_producto_pendiente_cliente = Format(CDate(fec_producto_pendiente_cliente), "yyyy-MM-dd")
    End Sub
    Public Sub setfk_id_cliente(ByVal fk_id_cliente As String)
        v_fk_id_cliente = fk_id_cliente
    End Sub
    Public Sub setfk_id_operario(ByVal fk_id_operario As String)
        v_fk_id_operario = fk_id_operario
    End Sub
    Public Sub setobs_producto_pendiente_cliente(ByVal obs_producto_pendiente_cliente As String)
        v_obs_producto_pendiente_cliente = obs_producto_pendiente_cliente
    End Sub
    ''' <summary>
    ''' Accepts any text. The three methods below set the fixed states ACTIVO, ANULADO and
    ''' ENTREGADO, and traerCantidadProductoPendiente counts only rows in ACTIVO.
    ''' </summary>
    Public Sub setestado_producto_pendiente_cliente(ByVal strEstado As String)
        v_estado_producto_pendiente_cliente = strEstado
    End Sub
    Public Sub setestado_producto_pendiente_cliente_a_ACTIVO()
        v_estado_producto_pendiente_cliente = "ACTIVO"
    End Sub
    Public Sub setestado_producto_pendiente_cliente_a_ANULADO()
        v_estado_producto_pendiente_cliente = "ANULADO"
    End Sub
    Public Sub setestado_producto_pendiente_cliente_a_ENTREGADO()
        v_estado_producto_pendiente_cliente = "ENTREGADO"
    End Sub
    Public Function getid_producto_pendiente_cliente() As String
        getid_producto_pendiente_cliente = v_id_producto_pendiente_cliente
    End Function

    Public Function getdes_producto() As String
        getdes_producto = v_des_producto
    End Function

    Public Function getcan_producto_pendiente_cliente() As String
        getcan_producto_pendiente_cliente = v_can_producto_pendiente_cliente
    End Function
    Public Function getfec_producto_pendiente_cliente() As String
        getfec_producto_pendiente_cliente = v_fec_producto_pendiente_cliente
    End Function

    Public Function getfk_id_producto() As String
        getfk_id_producto = v_fk_id_producto
    End Function
    Public Function getfk_id_cliente() As String
        getfk_id_cliente = v_fk_id_cliente
    End Function
    Public Function getraz_soc_cliente() As String
        getraz_soc_cliente = v_raz_soc_cliente
    End Function
    Public Function getestado_producto_pendiente_cliente() As String
        getestado_producto_pendiente_cliente = v_estado_producto_pendiente_cliente
    End Function
    Public Function getobs_producto_pendiente_cliente() As String
        getobs_producto_pendiente_cliente = v_obs_producto_pendiente_cliente
    End Function
    Public Function getfk_id_operario() As String
        getfk_id_operario = v_fk_id_operario
    End Function
    Public Function getdes_operario() As String
        getdes_operario = v_des_operario
    End Function
    ''' <summary>
    ''' Joins the record to its product, operator and client through WHERE conditions, so a row
    ''' whose product, operator or client id has no match in those tables is not returned.
    ''' </summary>
    Public Sub getProductoPendienteCliente(ByVal idPPC As Long)

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT ppc.id_producto_pendiente_cliente, "
        query = query & "p.des_producto, "
        query = query & "ppc.fk_id_producto, "
        query = query & "ppc.can_producto_pendiente_cliente, "
        query = query & "ppc.fec_producto_pendiente_cliente, "
        query = query & "ppc.estado_producto_pendiente_cliente, "
        query = query & "ppc.obs_producto_pendiente_cliente, "
        query = query & "ppc.fk_id_cliente, "
        query = query & "c.raz_soc_cliente, "
        query = query & "ppc.fk_id_operario, "
        query = query & "o.des_operario "
        query = query & "FROM productos_pendientes_clientes ppc, "
        query = query & "operarios o, "
        query = query & "clientes c, "
        query = query & "productos p "
        query = query & "WHERE ppc.fk_id_producto = p.id_producto "
        query = query & "AND ppc.fk_id_operario = o.id_operario "
        query = query & "AND ppc.fk_id_cliente = c.id_cliente "
        query = query & "AND ppc.id_producto_pendiente_cliente = " & idPPC & " "

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        ' Each column is copied into its field, so after this call every get method reflects the
        ' loaded row, including the three description fields.
        v_id_producto_pendiente_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_producto_pendiente_cliente"))
        v_can_producto_pendiente_cliente = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("can_producto_pendiente_cliente"))
        v_fec_producto_pendiente_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_producto_pendiente_cliente"))
        v_fk_id_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto"))
        v_fk_id_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cliente"))
        v_raz_soc_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("raz_soc_cliente"))
        v_des_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto"))
        v_estado_producto_pendiente_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("estado_producto_pendiente_cliente"))
        v_obs_producto_pendiente_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("obs_producto_pendiente_cliente"))
        v_fk_id_operario = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_operario"))
        v_des_operario = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("des_operario"))
    End Sub
    ''' <summary>
    ''' Deletes the single row with that id and returns the result of eliminacion.
    ''' </summary>
    Public Function eliminarProductoPendienteCliente(ByVal idPPC As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM productos_pendientes_clientes "
        query = query & "WHERE (id_producto_pendiente_cliente = " & idPPC & ") "

        eliminarProductoPendienteCliente = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()
    End Function
    'Esta funcion permite eliminar todos los Productos Pendiente Cliente mediante ID de Producto
    Public Function eliminarProductoPendienteCliente_xIDProducto(ByVal idProd As Long) As Boolean

        ' Deletes every pending row for the product, whatever its client or state.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM productos_pendientes_clientes "
        query = query & "WHERE (fk_id_producto = " & idProd & ") "

        eliminarProductoPendienteCliente_xIDProducto = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()
    End Function

    'Esta funcion permite visualizar si existe un producto pendiente para un cliente
    Public Function existeProducto_enProductoPendienteCliente(ByVal idProducto As Long, ByVal idCliente As Long, Optional ByVal idPPC As Long = 0) As Boolean
        ' The optional idPPC excludes that record from the search, so when an existing record is
        ' edited it is not reported as its own duplicate; 0 means no exclusion. With idPPC 7, a
        ' row with id 7 is ignored and any other row for the same product and client still counts.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        conPostgreSQL.openConection("")

        query = "SELECT "
        query = query & "id_producto_pendiente_cliente, "
        query = query & "can_producto_pendiente_cliente "
        query = query & "FROM productos_pendientes_clientes "
        query = query & "WHERE ((fk_id_producto = " & idProducto & ") "
        query = query & "AND (fk_id_cliente = " & idCliente & ")) "
        If idPPC <> 0 Then
            query = query & "AND (id_producto_pendiente_cliente <> " & idPPC & ") "
        End If

        conPostgreSQL.consultas(query)
        ' When a match exists, only v_id_producto_pendiente_cliente and
        ' v_can_producto_pendiente_cliente are overwritten, with the values getCampo returns;
        ' these are the two values actualizarCantidadProductoPendienteCliente takes. Other fields
        ' keep their values.
        If conPostgreSQL.estaVacio() Then
            existeProducto_enProductoPendienteCliente = False
        Else
            v_id_producto_pendiente_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_producto_pendiente_cliente"))
            v_can_producto_pendiente_cliente = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("can_producto_pendiente_cliente"))
            existeProducto_enProductoPendienteCliente = True
        End If
        conPostgreSQL.closeConection()

    End Function
    ''' <summary>
    ''' Adds up quantities of ACTIVO rows for the product across all clients. With rows 3 ACTIVO, 2
    ''' ACTIVO and 5 ENTREGADO it returns 5. SQL SUM yields NULL when no row matches, so the value
    ''' passes through obtenerNumeroNoNulo.
    ''' </summary>
    Public Function traerCantidadProductoPendiente(ByVal idProducto As Long) As Double

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query = query & "SUM(can_producto_pendiente_cliente) AS ""Cantidad"" "
        query = query & "FROM productos_pendientes_clientes "
        query = query & "WHERE (fk_id_producto = " & idProducto & ") "
        query = query & "AND estado_producto_pendiente_cliente = 'ACTIVO' "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        traerCantidadProductoPendiente = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Cantidad"))

    End Function
End Class
