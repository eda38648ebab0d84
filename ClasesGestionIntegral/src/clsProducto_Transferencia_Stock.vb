''' <summary>
''' Holds one stock transfer of a product between an origin and a destination depot, keeping every
''' value as text, and moves it to and from the productos_transferencias_stock table. Callers fill
''' the fields through the setters and then either insert them with
''' guardarProductoTransferenciaStock or overwrite an existing row with
''' actualizarProductoTransferenciaStock. getProductoTransferenciaStock loads one row together with
''' operator, product and depot descriptions, and the getters hand those values back. Each database
''' method builds its SQL by concatenation, assigns a new conPostgreSQL, opens it, runs a single
''' statement and closes it. Numeric and boolean text is converted only when SQL is built or a typed
''' getter runs, while the date is converted as soon as it is set.
''' </summary>
Public Class clsProducto_Transferencia_Stock

    Private util As clsUtilidades
    Private MensajedeError As String
    ''' <summary>
    ''' Rebuilt from scratch by every database method, so it only ever holds the last statement this
    ''' instance produced.
    ''' </summary>
    Private query As String

    ''' <summary>
    ''' Kept as strings so one record can pass between database reads and form fields unchanged.
    ''' CDbl, CLng and CBool validate the values only when SQL is built or a typed getter is called.
    ''' </summary>
    Private v_id_producto_transferencia_stock As String
    Private v_fec_producto_transferencia_stock As String
    Private v_can_producto_transferencia_stock As String
    Private v_costo_producto_transferencia_stock As String
    Private v_fk_id_operario As String
    ''' <summary>
    ''' The description and code fields are filled only by getProductoTransferenciaStock and are
    ''' never written by guardar or actualizar.
    ''' </summary>
    Private v_des_operario As String
    Private v_fk_id_producto_deposito_origen As String
    Private v_des_producto_deposito_origen As String
    Private v_fk_id_producto_deposito_destino As String
    Private v_des_producto_deposito_destino As String
    Private v_fk_id_producto As String
    Private v_cod_producto As String
    Private v_des_producto As String

    ''' <summary>
    ''' Must hold text that CBool accepts, such as "True" or "False", before a save. An empty value
    ''' throws InvalidCastException while the SQL is being built.
    ''' </summary>
    Private v_es_ctacte As String

    Public Sub New()
        util = New clsUtilidades()
    End Sub

    ''' <summary>
    ''' Resets only the fields that guardar and actualizar write; the descriptions and product code
    ''' keep whatever the last load put there. A save straight after this throws
    ''' InvalidCastException at CDbl("") unless every numeric, boolean and id setter has been
    ''' called.
    ''' </summary>
    Public Sub nuevoProductoTransferenciaStock()
        v_fk_id_producto = ""
        v_costo_producto_transferencia_stock = ""
        v_id_producto_transferencia_stock = ""
        v_fec_producto_transferencia_stock = ""
        v_can_producto_transferencia_stock = ""
        v_fk_id_operario = ""
        v_fk_id_producto_deposito_destino = ""
        v_fk_id_producto_deposito_origen = ""
        v_es_ctacte = ""
    End Sub
    Public Function guardarProductoTransferenciaStock() As Boolean

        ' Replacing conPostgreSQL means any result set from an earlier query can no longer be
        ' reached through it, so siguiente-style readers elsewhere see only this statement.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        query = "INSERT INTO productos_transferencias_stock "
        query += "(fec_producto_transferencia_stock, "
        query += "can_producto_transferencia_stock, "
        query += "costo_producto_transferencia_stock, "
        query += "es_ctacte, "
        query += "fk_id_operario, "
        query += "fk_id_producto_deposito_destino, "
        query += "fk_id_producto_deposito_origen, "
        query += "fk_id_producto) "
        ' Every conversion below runs while the string is being built, before openConection, so a
        ' malformed value throws before any connection is opened.
        query += "VALUES ('" + v_fec_producto_transferencia_stock + "', "
        ' CDbl parses with the current culture and InvariantCulture writes the result, so the
        ' decimal separator in the SQL is always a dot: "2,5" under a comma-decimal culture
        ' becomes 2.5.
        query += CDbl(v_can_producto_transferencia_stock).ToString(System.Globalization.CultureInfo.InvariantCulture) + ", "
        query += CDbl(v_costo_producto_transferencia_stock).ToString(System.Globalization.CultureInfo.InvariantCulture) + ", "
        ' CStr(CBool("true")) yields "True", which PostgreSQL reads as an unquoted boolean
        ' literal.
        query += CStr(CBool(v_es_ctacte)) + ", "
        ' The CLng round-trip means only an integer reaches the SQL; non-numeric text such as
        ' "abc" throws InvalidCastException here.
        query += CStr(CLng(v_fk_id_operario)) + ", "
        query += CStr(CLng(v_fk_id_producto_deposito_destino)) + ", "
        query += CStr(CLng(v_fk_id_producto_deposito_origen)) + ", "
        query += CStr(CLng(v_fk_id_producto)) + ") "

        conPostgreSQL.openConection("")
        guardarProductoTransferenciaStock = conPostgreSQL.insercion(query)

        conPostgreSQL.closeConection()

    End Function
    ''' <summary>
    ''' The row is chosen by the id argument, not by the loaded v_id field, so a record loaded under
    ''' one id can be written over another. An id that matches no row changes nothing.
    ''' </summary>
    Public Function actualizarProductoTransferenciaStock(ByVal idproducto_transferencia_stock As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        query = "UPDATE productos_transferencias_stock "
        ' After a setter call the date is in yyyy-MM-dd HH:mm:ss form. After a load without a
        ' setter call, it is whatever CStr produced from the value read back.
        query += "SET fec_producto_transferencia_stock = '" + v_fec_producto_transferencia_stock + "', "
        query += "can_producto_transferencia_stock = " + CDbl(v_can_producto_transferencia_stock).ToString(System.Globalization.CultureInfo.InvariantCulture) + ", "
        query += "costo_producto_transferencia_stock = " + CDbl(v_costo_producto_transferencia_stock).ToString(System.Globalization.CultureInfo.InvariantCulture) + ", "
        query += "es_ctacte = " + CStr(CBool(v_es_ctacte)) + ", "
        query += "fk_id_operario = " + CStr(CLng(v_fk_id_operario)) + ", "
        query += "fk_id_producto_deposito_destino = " + CStr(CLng(v_fk_id_producto_deposito_destino)) + ", "
        query += "fk_id_producto_deposito_origen = " + CStr(CLng(v_fk_id_producto_deposito_origen)) + ", "
        query += "fk_id_producto = " + CStr(CLng(v_fk_id_producto)) + " "
        query += "WHERE (id_producto_transferencia_stock = " + CStr(idproducto_transferencia_stock) + ")"

        conPostgreSQL.openConection("")
        actualizarProductoTransferenciaStock = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Function
    Public Sub setes_ctacte(ByVal es_ctacte As String)
        v_es_ctacte = es_ctacte
    End Sub

    Public Function getMensajedeError() As String
        getMensajedeError = MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setcosto_producto_transferencia_stock(ByVal costo_producto_transferencia_stock As String)
        v_costo_producto_transferencia_stock = costo_producto_transferencia_stock
    End Sub
    Public Sub setcan_producto_transferencia_stock(ByVal can_producto_transferencia_stock As String)
        v_can_producto_transferencia_stock = can_producto_transferencia_stock
    End Sub
    Public Sub setfec_producto_transferencia_stock(ByVal fec_producto_transferencia_stock As String)
        ' CDate parses with the current culture, so unparseable text throws here rather than at
        ' save time. The 24-hour HH:mm:ss format keeps afternoon times distinct from morning ones.
        v_fec_producto_transferencia_stock = Format(CDate(fec_producto_transferencia_stock), "yyyy-MM-dd HH:mm:ss")
    End Sub
    Public Sub setfk_id_operario(ByVal fk_id_operario As String)
        v_fk_id_operario = fk_id_operario
    End Sub
    Public Sub setfk_id_producto(ByVal fk_id_producto As String)
        v_fk_id_producto = fk_id_producto
    End Sub
    Public Sub setfk_id_producto_deposito_origen(ByVal fk_id_producto_deposito_origen As String)
        v_fk_id_producto_deposito_origen = fk_id_producto_deposito_origen
    End Sub
    Public Sub setfk_id_producto_deposito_destino(ByVal fk_id_producto_deposito_destino As String)
        v_fk_id_producto_deposito_destino = fk_id_producto_deposito_destino
    End Sub
    ''' <summary>
    ''' The plain joins to operarios and productos return the row only when both the operator and
    ''' the product exist. Depot descriptions come from scalar subqueries, so a missing depot yields
    ''' a NULL description instead of dropping the row.
    ''' </summary>
    Public Sub getProductoTransferenciaStock(ByVal idProductoTransferenciaStock As Long)

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query += "pts.id_producto_transferencia_stock, "
        query += "pts.fec_producto_transferencia_stock, "
        query += "pts.can_producto_transferencia_stock, "
        query += "pts.costo_producto_transferencia_stock, "
        query += "pts.fk_id_operario, "
        query += "o.des_operario, "
        query += "pts.fk_id_producto_deposito_origen, "
        query += "pts.fk_id_producto_deposito_destino, "
        query += "pts.fk_id_producto, "
        query += "pts.es_ctacte, "
        query += "p.cod_producto, "
        query += "p.des_producto, "
        query += "(SELECT pd.des_producto_deposito FROM productos_depositos AS pd WHERE pts.fk_id_producto_deposito_destino = pd.id_producto_deposito) AS des_producto_deposito_destino, "
        query += "(SELECT pd.des_producto_deposito FROM productos_depositos AS pd WHERE pts.fk_id_producto_deposito_origen = pd.id_producto_deposito) AS des_producto_deposito_origen "
        query += "FROM productos_transferencias_stock AS pts, "
        query += "operarios AS o, "
        query += "productos As p "
        query += "WHERE pts.fk_id_operario = o.id_operario "
        query += "AND pts.fk_id_producto = p.id_producto "
        query += "AND pts.id_producto_transferencia_stock = " + CStr(idProductoTransferenciaStock) + " "

        conPostgreSQL.consultas(query)

        ' The connection is closed before any getCampo call, so the field reads below rely on
        ' consultas having already loaded the row.
        conPostgreSQL.closeConection()

        ' The id and cost pass through util.obtenerNumeroNoNulo and every other column through
        ' util.obtenerValorNoNulo before CStr turns them into the text fields.
        v_id_producto_transferencia_stock = CStr(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_producto_transferencia_stock")))
        v_fec_producto_transferencia_stock = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_producto_transferencia_stock")))
        v_can_producto_transferencia_stock = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("can_producto_transferencia_stock")))
        v_costo_producto_transferencia_stock = CStr(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("costo_producto_transferencia_stock")))
        v_fk_id_operario = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_operario")))
        v_des_operario = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_operario")))
        v_fk_id_producto = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto")))
        v_fk_id_producto_deposito_destino = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto_deposito_destino")))
        v_fk_id_producto_deposito_origen = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto_deposito_origen")))
        v_des_producto_deposito_destino = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto_deposito_destino")))
        v_des_producto_deposito_origen = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto_deposito_origen")))
        v_des_producto = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto")))

        ' Stores the text form of the boolean read back, which setes_ctacte-style text must match
        ' for CBool on the next save.
        v_es_ctacte = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_ctacte")))

        v_cod_producto = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("cod_producto")))

    End Sub
    Public Function getes_ctacte() As String
        getes_ctacte = v_es_ctacte
    End Function
    ''' <summary>
    ''' CLng("") throws InvalidCastException, so calling this right after
    ''' nuevoProductoTransferenciaStock fails until an id has been loaded.
    ''' </summary>
    Public Function getid_producto_transferencia_stock() As Long
        getid_producto_transferencia_stock = CLng(v_id_producto_transferencia_stock)
    End Function
    Public Function getcan_producto_transferencia_stock() As Double
        getcan_producto_transferencia_stock = CDbl(v_can_producto_transferencia_stock)
    End Function
    Public Function getcosto_producto_transferencia_stock() As Double
        getcosto_producto_transferencia_stock = CDbl(v_costo_producto_transferencia_stock)
    End Function
    Public Function getfec_producto_transferencia_stock() As String
        getfec_producto_transferencia_stock = v_fec_producto_transferencia_stock
    End Function
    Public Function getfk_id_operario() As Long
        getfk_id_operario = CLng(v_fk_id_operario)
    End Function
    Public Function getdes_operario() As String
        getdes_operario = v_des_operario
    End Function
    ''' <summary>
    ''' The product and depot foreign keys are returned as raw strings, unlike getfk_id_operario,
    ''' which converts to Long.
    ''' </summary>
    Public Function getfk_id_producto() As String
        getfk_id_producto = v_fk_id_producto
    End Function
    Public Function getfk_id_producto_deposito_destino() As String
        getfk_id_producto_deposito_destino = v_fk_id_producto_deposito_destino
    End Function
    Public Function getfk_id_producto_deposito_origen() As String
        getfk_id_producto_deposito_origen = v_fk_id_producto_deposito_origen
    End Function
    Public Function getdes_producto_deposito_origen() As String
        getdes_producto_deposito_origen = v_des_producto_deposito_origen
    End Function
    Public Function getdes_producto_deposito_destino() As String
        getdes_producto_deposito_destino = v_des_producto_deposito_destino
    End Function
    Public Function getdes_producto() As String
        getdes_producto = v_des_producto
    End Function
    Public Function getcod_producto() As String
        getcod_producto = v_cod_producto
    End Function
    ''' <summary>
    ''' Deletes the single row with the given id and returns whatever eliminacion reports; an id
    ''' that matches no row deletes nothing.
    ''' </summary>
    Public Function eliminarProducto_Transferencia_Stock(ByVal idproducto_transferencia_stock As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query += "FROM productos_transferencias_stock "
        query += "WHERE (id_producto_transferencia_stock = " + CStr(idproducto_transferencia_stock) + ") "

        eliminarProducto_Transferencia_Stock = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()

    End Function
    ''' <summary>
    ''' Only the emptiness of the result matters: True as soon as one or more transfers reference
    ''' the operator.
    ''' </summary>
    Public Function existeOperario_en_TransferenciaStock(ByVal idOperario As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query += "FROM productos_transferencias_stock "
        query += "WHERE (fk_id_operario = " + CStr(idOperario) + ") "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            existeOperario_en_TransferenciaStock = False
        Else
            existeOperario_en_TransferenciaStock = True
        End If

        conPostgreSQL.closeConection()

    End Function
    ''' <summary>
    ''' True when one or more transfer rows reference the product, False when none do.
    ''' </summary>
    Public Function existeProducto_en_TransferenciasStock(ByVal idproducto As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query += "FROM productos_transferencias_stock "
        query += "WHERE (fk_id_producto = " + CStr(idproducto) + ") "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            existeProducto_en_TransferenciasStock = False
        Else
            existeProducto_en_TransferenciasStock = True
        End If

        conPostgreSQL.closeConection()

    End Function
End Class
