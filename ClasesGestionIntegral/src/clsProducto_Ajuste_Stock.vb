''' <summary>
''' Holds one stock adjustment record (date, quantity, description, current-account flag and the
''' product, operator and deposit keys) in string fields, and moves it to and from the
''' productos_ajustes_stock table. Callers fill the fields through the set methods, after
''' nuevoProductoAjustesStock when starting blank. They then call guardarProductoAjustesStock to
''' insert, or actualizarProductoAjustesStock to overwrite a row by id. getProductoAjustesStock
''' works the other way: it loads a row plus the joined product, operator and deposit names for the
''' get methods. The existe methods report whether any adjustment points at a given product,
''' operator or deposit. Each database method replaces conPostgreSQL, which this class uses but does
''' not declare, and builds its SQL by string concatenation.
''' </summary>
Public Class clsProducto_Ajuste_Stock
    Private util As New clsUtilidades
    ''' <summary>
    ''' Set only by existeProducto_en_AjustesStock and existeOperario_en_AjustesStock when they find
    ''' a reference; read with getMensajedeError and reset with limpiarMensajedeError.
    ''' </summary>
    Private MensajedeError As String
    Private query As String
    ''' <summary>
    ''' Filled only by getProductoAjustesStock; the insert and update never write it, and the update
    ''' takes its target id as a parameter instead.
    ''' </summary>
    Private v_id_producto_ajuste_stock As String
    Private v_fec_producto_ajuste_stock As String
    Private v_can_producto_ajuste_stock As String
    Private v_des_producto_ajuste_stock As String
    Private v_fk_id_producto As String
    ''' <summary>
    ''' v_des_producto, v_cod_producto, v_des_operario and v_des_producto_deposito come from the
    ''' joined tables in getProductoAjustesStock; no set method or SQL write uses them.
    ''' </summary>
    Private v_des_producto As String
    Private v_cod_producto As String
    Private v_fk_id_operario As String
    Private v_des_operario As String
    Private v_fk_id_producto_deposito As String
    Private v_des_producto_deposito As String
    Private v_es_ctacte As String

    ''' <summary>
    ''' Blanks the fields the writers use, plus v_des_producto; the id and the other joined
    ''' descriptions keep whatever an earlier getProductoAjustesStock loaded. Calling
    ''' guardarProductoAjustesStock right after this, without the setters, makes CDbl, CBool or CLng
    ''' fail on the empty strings.
    ''' </summary>
    Public Sub nuevoProductoAjustesStock()
        v_fec_producto_ajuste_stock = ""
        v_des_producto = ""
        v_can_producto_ajuste_stock = ""
        v_des_producto_ajuste_stock = ""
        v_fk_id_producto = ""
        v_fk_id_operario = ""
        v_fk_id_producto_deposito = ""
        v_es_ctacte = ""
    End Sub
    ''' <summary>
    ''' Returns whatever insercion reports for the INSERT; the new row's id is not read back, so
    ''' getid_producto_ajuste_stock does not change.
    ''' </summary>
    Public Function guardarProductoAjustesStock() As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        query = "INSERT INTO productos_ajustes_stock "
        query &= "(fec_producto_ajuste_stock, "
        query &= "can_producto_ajuste_stock, "
        query &= "des_producto_ajuste_stock, "
        query &= "es_ctacte, "
        query &= "fk_id_producto_deposito, "
        query &= "fk_id_operario, "
        query &= "fk_id_producto) "
        ' Quoted text values have embedded single quotes doubled, so a description such as it's is
        ' sent as 'it''s'.
        query &= "VALUES ('" & Replace(v_fec_producto_ajuste_stock, "'", "''") & "', "
        ' The numbers are converted in the current culture's format; the quantity is written back
        ' with the invariant culture's decimal point.
        query &= CDbl(v_can_producto_ajuste_stock).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= "'" & Replace(v_des_producto_ajuste_stock, "'", "''") & "', "
        ' CBool turns text it can convert into True or False, which concatenation writes as a bare
        ' literal that PostgreSQL reads as a boolean; other text throws before any connection is
        ' opened.
        query &= CBool(v_es_ctacte) & ", "
        ' CLng throws on empty or non-numeric keys, so a missing deposit, operator or product
        ' stops the insert before the query runs.
        query &= CLng(v_fk_id_producto_deposito) & ", "
        query &= CLng(v_fk_id_operario) & ", "
        query &= CLng(v_fk_id_producto) & ") "

        ' The connection opens only after the whole SQL string is built, so a conversion failure
        ' above never leaves a connection open.
        conPostgreSQL.openConection("")
        Dim Inserto As Boolean = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()

        Return Inserto
    End Function

    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    ''' <summary>
    ''' CDate parses with the current culture, and the value is kept as yyyy-MM-dd HH:mm with
    ''' seconds dropped. Both the INSERT and the UPDATE quote this normalized text, and unparseable
    ''' input throws here rather than at save time.
    ''' </summary>
    Public Sub setfec_producto_ajuste_stock(ByVal fec_producto_ajuste_stock As String)
        v_fec_producto_ajuste_stock = Format(CDate(fec_producto_ajuste_stock), "yyyy-MM-dd HH:mm")
    End Sub
    ''' <summary>
    ''' Stored as given; the number is checked later, when guardarProductoAjustesStock or
    ''' actualizarProductoAjustesStock call CDbl on it.
    ''' </summary>
    Public Sub setcan_producto_ajuste_stock(ByVal can_producto_ajuste_stock As String)
        v_can_producto_ajuste_stock = can_producto_ajuste_stock
    End Sub
    Public Sub setdes_producto_ajuste_stock(ByVal des_producto_ajuste_stock As String)
        v_des_producto_ajuste_stock = des_producto_ajuste_stock
    End Sub
    Public Sub setfk_id_producto(ByVal fk_id_producto As String)
        v_fk_id_producto = fk_id_producto
    End Sub
    Public Sub setfk_id_operario(ByVal fk_id_operario As String)
        v_fk_id_operario = fk_id_operario
    End Sub
    Public Sub setfk_id_producto_deposito(ByVal fk_id_producto_deposito As String)
        v_fk_id_producto_deposito = fk_id_producto_deposito
    End Sub
    Public Sub setes_ctacte(ByVal es_ctacte As String)
        v_es_ctacte = es_ctacte
    End Sub
    ''' <summary>
    ''' Overwrites every writable column of the row with the given id from the current fields. The
    ''' result of actualizacion is discarded, so callers get no indication of whether a row matched.
    ''' </summary>
    Public Sub actualizarProductoAjustesStock(ByVal idProductoAjustesStock As Long)
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        query = "UPDATE productos_ajustes_stock "
        query &= "SET fec_producto_ajuste_stock  = '" & Replace(v_fec_producto_ajuste_stock, "'", "''") & "', "
        query &= "can_producto_ajuste_stock  = " & CDbl(v_can_producto_ajuste_stock).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= "des_producto_ajuste_stock  = '" & Replace(v_des_producto_ajuste_stock, "'", "''") & "', "
        query &= "es_ctacte = " & CBool(v_es_ctacte) & ", "
        query &= "fk_id_producto = " & CLng(v_fk_id_producto) & ", "
        query &= "fk_id_producto_deposito = " & CLng(v_fk_id_producto_deposito) & ", "
        query &= "fk_id_operario = " & CLng(v_fk_id_operario) & " "
        query &= "WHERE (id_producto_ajuste_stock  = " & idProductoAjustesStock & ")"

        conPostgreSQL.openConection("")
        conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Sub

    Public Function getid_producto_ajuste_stock() As String
        Return v_id_producto_ajuste_stock
    End Function
    Public Function getfec_producto_ajuste_stock() As String
        Return v_fec_producto_ajuste_stock
    End Function
    Public Function getcan_producto_ajuste_stock() As String
        Return v_can_producto_ajuste_stock
    End Function
    Public Function getdes_producto_ajuste_stock() As String
        Return v_des_producto_ajuste_stock
    End Function
    Public Function getfk_id_producto() As String
        Return v_fk_id_producto
    End Function
    Public Function getdes_producto() As String
        Return v_des_producto
    End Function
    Public Function getfk_id_operario() As String
        Return v_fk_id_operario
    End Function
    Public Function getdes_operario() As String
        Return v_des_operario
    End Function
    Public Function getcod_producto() As String
        Return v_cod_producto
    End Function
    Public Function getfk_id_producto_deposito() As String
        Return v_fk_id_producto_deposito
    End Function
    Public Function getdes_producto_deposito() As String
        Return v_des_producto_deposito
    End Function
    Public Function getes_ctacte() As String
        Return v_es_ctacte
    End Function
    ''' <summary>
    ''' Loads one adjustment by id into all fields. The implicit inner join with productos,
    ''' operarios and productos_depositos finds the row only when all three referenced records
    ''' exist.
    ''' </summary>
    Public Sub getProductoAjustesStock(ByVal idProductoAjustesStock As Long)
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT ras.id_producto_ajuste_stock, "
        query &= "ras.fec_producto_ajuste_stock, "
        query &= "ras.can_producto_ajuste_stock, "
        query &= "ras.des_producto_ajuste_stock, "
        query &= "ras.fk_id_producto_deposito, "
        query &= "ras.es_ctacte, "
        query &= "pd.des_producto_deposito, "
        query &= "ras.fk_id_producto, "
        query &= "r.des_producto, "
        query &= "r.cod_producto, "
        query &= "ras.fk_id_operario, "
        query &= "o.des_operario "
        query &= "FROM productos_ajustes_stock ras, "
        query &= "productos_depositos pd, "
        query &= "productos r, "
        query &= "operarios o "
        query &= "WHERE ras.fk_id_producto = r.id_producto "
        query &= "AND ras.fk_id_operario = o.id_operario "
        query &= "AND ras.fk_id_producto_deposito = pd.id_producto_deposito "
        query &= "AND ras.id_producto_ajuste_stock  = " & idProductoAjustesStock & " "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        ' The row is read through getCampo after closeConection, so this code relies on the loaded
        ' result staying on conPostgreSQL once the connection is closed.
        v_id_producto_ajuste_stock = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_producto_ajuste_stock")))
        v_fec_producto_ajuste_stock = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_producto_ajuste_stock")))
        v_cod_producto = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("cod_producto")))
        v_des_producto = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto")))
        v_can_producto_ajuste_stock = CStr(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("can_producto_ajuste_stock")))
        v_des_producto_ajuste_stock = CStr(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("des_producto_ajuste_stock")))
        v_fk_id_producto = CStr(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_producto")))
        v_fk_id_operario = CStr(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_operario")))
        v_des_operario = CStr(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("des_operario")))
        v_fk_id_producto_deposito = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto_deposito")))
        v_des_producto_deposito = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto_deposito")))
        v_es_ctacte = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_ctacte")))
    End Sub
    ''' <summary>
    ''' True when at least one adjustment row references the product, and only then sets
    ''' MensajedeError. A false result leaves any earlier message in place, so call
    ''' limpiarMensajedeError first when checking several references.
    ''' </summary>
    Public Function existeProducto_en_AjustesStock(ByVal idProducto As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM productos_ajustes_stock "
        query &= "WHERE (fk_id_producto = " & idProducto & ") "

        conPostgreSQL.consultas(query)
        Dim haceReferencia As Boolean
        If conPostgreSQL.estaVacio = True Then
            haceReferencia = False
        Else
            haceReferencia = True
            MensajedeError = "El Producto esta relacionado a algun Ajuste de Stock  !!"
        End If
        conPostgreSQL.closeConection()

        Return haceReferencia
    End Function

    ''' <summary>
    ''' Same check as existeProducto_en_AjustesStock, but on fk_id_operario and with its own
    ''' message.
    ''' </summary>
    Public Function existeOperario_en_AjustesStock(ByVal idOperario As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM productos_ajustes_stock "
        query &= "WHERE (fk_id_operario = " & idOperario & ") "

        conPostgreSQL.consultas(query)
        Dim haceReferencia As Boolean
        If conPostgreSQL.estaVacio = True Then
            haceReferencia = False
        Else
            haceReferencia = True
            MensajedeError = "El Operario esta relacionado a algun Ajuste de Stock  !!"
        End If
        conPostgreSQL.closeConection()

        Return haceReferencia
    End Function

    ''' <summary>
    ''' Deletes the adjustment with the given id and returns what eliminacion reports.
    ''' </summary>
    Public Function eliminarProductoAjustesStock(ByVal idProductoAjustesStock As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query &= "FROM productos_ajustes_stock "
        query &= "WHERE (id_producto_ajuste_stock  = " & idProductoAjustesStock & ") "

        Dim Elimino As Boolean = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

        Return Elimino
    End Function

    ''' <summary>
    ''' Same reference check on fk_id_producto_deposito, but it leaves MensajedeError unchanged, so
    ''' the caller supplies any message.
    ''' </summary>
    Public Function existeDeposito_en_AjusteStock(ByVal idDeposito As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM productos_ajustes_stock "
        query &= "WHERE (fk_id_producto_deposito = " & idDeposito & ") "

        conPostgreSQL.consultas(query)
        Dim haceReferencia As Boolean
        If conPostgreSQL.estaVacio = True Then
            haceReferencia = False
        Else
            haceReferencia = True
        End If
        conPostgreSQL.closeConection()

        Return haceReferencia
    End Function

End Class
