''' <summary>
''' Keeps the minimum and ideal stock of one product in one depósito as string fields and moves them
''' to and from the productos_stock_depositos table. Callers fill the fields with the set methods,
''' then call guardarProductoStockDeposito to insert or actualizarProductoStockDeposito to update.
''' getProductoStockDeposito loads a row, plus the product and depósito descriptions, for the get
''' methods. Each database method assigns a new clsConectarPostgreSQL to conPostgreSQL, builds its
''' SQL in query, and runs it between openConection and closeConection. The repetition checks leave
''' a message in MensajedeError, and some also store the id of the row they found.
''' </summary>
Public Class clsProducto_Stock_Deposito
    Private util As clsUtilidades
    ''' <summary>
    ''' Set only by the two repetition checks when they find a row. It keeps its text until
    ''' limpiarMensajedeError clears it, so a later check that finds nothing does not reset it.
    ''' </summary>
    Private MensajedeError As String
    ''' <summary>
    ''' Holds the SQL text of the latest database call; each method overwrites it.
    ''' </summary>
    Private query As String

    'Campos para trabajar
    Private v_id_producto_stock_deposito As String
    ''' <summary>
    ''' Amounts and ids are kept as strings and are converted with CDbl or CLng only when the SQL is
    ''' built.
    ''' </summary>
    Private v_stock_minimo_deposito As String
    Private v_stock_ideal_deposito As String
    Private v_fk_id_producto As String
    Private v_cod_producto As String
    Private v_des_producto As String
    Private v_fk_id_producto_deposito As String
    Private v_des_producto_deposito As String

    Public Sub New()
        util = New clsUtilidades()
    End Sub

    ''' <summary>
    ''' Clears the fields that get written to the database, while the code and descriptions loaded
    ''' earlier stay as they were. CDbl and CLng throw on the empty strings left here, so the
    ''' setters must run before saving.
    ''' </summary>
    Public Sub nuevoProductoStockDeposito()
        v_stock_minimo_deposito = ""
        v_stock_ideal_deposito = ""
        v_id_producto_stock_deposito = ""
        v_fk_id_producto = ""
        v_fk_id_producto_deposito = ""
    End Sub


    Public Function guardarProductoStockDeposito() As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        Me.query = "INSERT INTO productos_stock_depositos "
        Me.query += "(stock_minimo_deposito, "
        Me.query += "stock_ideal_deposito, "
        Me.query += "fk_id_producto_deposito, "
        Me.query += "fk_id_producto) "
        Me.query += "VALUES ("
        ' CDbl parses with the current culture, and ToString(InvariantCulture) writes a dot. Under
        ' a comma-decimal culture, "2,5" therefore reaches the SQL as 2.5.
        Me.query += CDbl(Me.v_stock_minimo_deposito).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        Me.query += CDbl(Me.v_stock_ideal_deposito).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        ' A non-numeric id makes CLng throw before any connection is opened.
        Me.query += CLng(Me.v_fk_id_producto_deposito) & ", "
        Me.query += CLng(Me.v_fk_id_producto) & ") "

        conPostgreSQL.openConection("")
        ' The Boolean from insercion is returned as it is, after the connection has been closed.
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

    Public Sub setstock_minimo_deposito(ByVal stock_minimo_deposito As String)
        Me.v_stock_minimo_deposito = stock_minimo_deposito
    End Sub

    Public Sub setstock_ideal_deposito(ByVal stock_ideal_deposito As String)
        Me.v_stock_ideal_deposito = stock_ideal_deposito
    End Sub

    Public Sub setfk_id_producto(ByVal fk_id_producto As String)
        Me.v_fk_id_producto = fk_id_producto
    End Sub

    Public Sub setfk_id_producto_deposito(ByVal fk_id_producto_deposito As String)
        Me.v_fk_id_producto_deposito = fk_id_producto_deposito
    End Sub


    ''' <summary>
    ''' Writes the two stock levels and the depósito onto row idProductoStockDeposito.
    ''' fk_id_producto is not in the SET list, so an existing row keeps its product.
    ''' esControlStockRepetidoActualizar is the duplicate check that matches this update.
    ''' </summary>
    Public Function actualizarProductoStockDeposito(ByVal idProductoStockDeposito As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        Me.query = "UPDATE productos_stock_depositos "
        Me.query += "SET stock_minimo_deposito  = " & CDbl(Me.v_stock_minimo_deposito).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        Me.query += "stock_ideal_deposito  = " & CDbl(Me.v_stock_ideal_deposito).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        Me.query += "fk_id_producto_deposito = " & CLng(Me.v_fk_id_producto_deposito) & " "
        Me.query += "WHERE (id_producto_stock_deposito = " & idProductoStockDeposito & ")"
        conPostgreSQL.openConection("")
        Dim resultado As Boolean = conPostgreSQL.actualizacion(Me.query)

        conPostgreSQL.closeConection()

        Return resultado

    End Function

    Public Function getid_producto_stock_deposito() As String
        Return Me.v_id_producto_stock_deposito
    End Function


    Public Function getstock_minimo_deposito() As String
        Return Me.v_stock_minimo_deposito
    End Function

    Public Function getstock_ideal_deposito() As String
        Return Me.v_stock_ideal_deposito
    End Function


    Public Function getfk_id_producto_deposito() As String
        Return Me.v_fk_id_producto_deposito
    End Function
    Public Function getfk_id_producto() As String
        Return Me.v_fk_id_producto
    End Function


    Public Function getdes_producto() As String
        Return Me.v_des_producto
    End Function

    Public Function getcod_producto() As String
        Return Me.v_cod_producto
    End Function

    ''' <summary>
    ''' The inner joins mean a row whose product or depósito is absent from productos or
    ''' productos_depositos yields no result. The fields are read through getCampo after
    ''' closeConection has run.
    ''' </summary>
    Public Sub getProductoStockDeposito(ByVal idProductoStockDeposito As Long)
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        conPostgreSQL.openConection("")

        Me.query = "SELECT psd.id_producto_stock_deposito, "
        Me.query += "psd.stock_minimo_deposito, "
        Me.query += "psd.stock_ideal_deposito, "
        Me.query += "psd.fk_id_producto, "
        Me.query += "p.cod_producto, "
        Me.query += "p.des_producto, "
        Me.query += "psd.fk_id_producto_deposito, "
        Me.query += "pd.des_producto_deposito "
        Me.query += "FROM productos_stock_depositos psd, "
        Me.query += "productos p, "
        Me.query += "productos_depositos pd "
        Me.query += "WHERE psd.fk_id_producto = p.id_producto "
        Me.query += "AND psd.fk_id_producto_deposito = pd.id_producto_deposito "
        Me.query += "AND psd.id_producto_stock_deposito = " & idProductoStockDeposito & " "

        conPostgreSQL.consultas(Me.query)
        conPostgreSQL.closeConection()

        'Campos para trabajar
        Me.v_id_producto_stock_deposito = Me.util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_producto_stock_deposito"))
        Me.v_stock_minimo_deposito = Me.util.obtenerValorNoNulo(conPostgreSQL.getCampo("stock_minimo_deposito"))
        Me.v_stock_ideal_deposito = Me.util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("stock_ideal_deposito"))
        Me.v_fk_id_producto = Me.util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_producto"))
        Me.v_fk_id_producto_deposito = Me.util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto_deposito"))
        Me.v_des_producto_deposito = Me.util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto_deposito"))
        Me.v_des_producto = Me.util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto"))
        Me.v_cod_producto = Me.util.obtenerValorNoNulo(conPostgreSQL.getCampo("cod_producto"))
    End Sub
    ''' <summary>
    ''' Sums stock_minimo_deposito over the product's rows. An idDeposito of 0, the default, covers
    ''' every depósito. Example: rows of 5 in depósito 1 and 3 in depósito 2 give 8 with idDeposito
    ''' 0 and give 3 with idDeposito 2.
    ''' </summary>
    Public Function traerStockMinimoSumarizado_x_Producto(idProducto As Long, Optional ByVal idDeposito As Long = 0) As Double
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        conPostgreSQL.openConection("")

        Me.query = "SELECT "
        Me.query += "SUM(stock_minimo_deposito) AS ""Total"" "
        Me.query += "FROM productos_stock_depositos "
        Me.query += "WHERE fk_id_producto = " & idProducto & " "
        ' Because 0 serves as the "all depósitos" marker, a depósito with id 0 cannot be selected
        ' on its own.
        If idDeposito <> 0 Then
            Me.query += "AND fk_id_producto_deposito = " & idDeposito & " "
        End If

        conPostgreSQL.consultas(Me.query)

        Dim resultado As Double

        ' In PostgreSQL, a SUM without GROUP BY returns one row even when nothing matches, with
        ' Total set to NULL. A product with no stock rows therefore reaches the Else branch, where
        ' obtenerNumeroNoNulo handles the NULL.
        If conPostgreSQL.estaVacio() = True Then
            resultado = 0
        Else
            resultado = Me.util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Total"))
        End If

        conPostgreSQL.closeConection()
        Return resultado
    End Function

    ''' <summary>
    ''' Works like traerStockMinimoSumarizado_x_Producto over stock_ideal_deposito, with the same
    ''' idDeposito 0 rule and the same NULL Total when nothing matches.
    ''' </summary>
    Public Function traerStockIdealSumarizado_x_Producto(idProducto As Long, Optional ByVal idDeposito As Long = 0) As Double
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        conPostgreSQL.openConection("")

        Me.query = "SELECT "
        Me.query += "SUM(stock_ideal_deposito) AS ""Total"" "
        Me.query += "FROM productos_stock_depositos "
        Me.query += "WHERE fk_id_producto = " & idProducto & " "
        If idDeposito <> 0 Then
            Me.query += "AND fk_id_producto_deposito = " & idDeposito & " "
        End If

        conPostgreSQL.consultas(Me.query)

        Dim resultado As Double

        If conPostgreSQL.estaVacio() = True Then
            resultado = 0
        Else
            resultado = Me.util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Total"))
        End If

        conPostgreSQL.closeConection()
        Return resultado
    End Function

    ''' <summary>
    ''' On a match, stores the row's id in v_id_producto_stock_deposito for
    ''' getid_producto_stock_deposito to return. On False, the stored id is left unchanged.
    ''' </summary>
    Public Function existeProducto_en_StockDeposito(idProducto As Long, idDeposito As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        conPostgreSQL.openConection("")

        Me.query = "SELECT id_producto_stock_deposito "
        Me.query += "FROM productos_stock_depositos "
        Me.query += "WHERE fk_id_producto = " & idProducto & " "
        Me.query += "AND fk_id_producto_deposito = " & idDeposito & " "

        conPostgreSQL.consultas(Me.query)

        Dim resultado As Boolean

        If conPostgreSQL.estaVacio() = True Then
            resultado = False
        Else
            Me.v_id_producto_stock_deposito = Me.util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_producto_stock_deposito"))
            resultado = True
        End If

        conPostgreSQL.closeConection()
        Return resultado

    End Function

    ''' <summary>
    ''' True when any depósito has a stock row for the product. It reads no fields, so the object's
    ''' state is untouched.
    ''' </summary>
    Public Function existeProducto_en_Stock(idProducto As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        conPostgreSQL.openConection("")

        Me.query = "SELECT * "
        Me.query += "FROM productos_stock_depositos "
        Me.query += "WHERE fk_id_producto = " & idProducto & " "

        conPostgreSQL.consultas(Me.query)

        Dim resultado As Boolean

        If conPostgreSQL.estaVacio() = True Then
            resultado = False
        Else
            resultado = True
        End If

        conPostgreSQL.closeConection()
        Return resultado

    End Function


    ''' <summary>
    ''' Runs the same lookup as existeProducto_en_StockDeposito, with the depósito argument first. A
    ''' match also sets MensajedeError, and True means an insert of the same pair would create a
    ''' second row.
    ''' </summary>
    Public Function esProductoStockRepetido(ByVal idDeposito As Long, idProducto As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        conPostgreSQL.openConection("")

        Me.query = "SELECT id_producto_stock_deposito "
        Me.query += "FROM productos_stock_depositos "
        Me.query += "WHERE fk_id_producto_deposito = " & idDeposito & " "
        Me.query += "AND fk_id_producto = " & idProducto & " "

        conPostgreSQL.consultas(Me.query)

        If conPostgreSQL.estaVacio() = True Then
            ' The function name serves as its result variable, and the Return below passes it
            ' back.
            esProductoStockRepetido = False
        Else
            Me.v_id_producto_stock_deposito = Me.util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_producto_stock_deposito"))
            Me.MensajedeError = "El Stock para este Depósito ya está cargado !!"
            esProductoStockRepetido = True
        End If

        conPostgreSQL.closeConection()

        Return esProductoStockRepetido

    End Function

    ''' <summary>
    ''' The update-time duplicate check skips row idProductoStockDeposito itself. Example: editing
    ''' row 12, which holds product 7 in depósito 3, returns False unless another row also holds 7
    ''' and 3. Unlike the insert check, it stores no id.
    ''' </summary>
    Public Function esControlStockRepetidoActualizar(ByVal idDeposito As Long, idProducto As Long, idProductoStockDeposito As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        conPostgreSQL.openConection("")

        Me.query = "SELECT * "
        Me.query += "FROM productos_stock_depositos "
        Me.query += "WHERE fk_id_producto_deposito = " & idDeposito & " "
        Me.query += "AND fk_id_producto = " & idProducto & " "
        Me.query += "AND id_producto_stock_deposito <> " & idProductoStockDeposito & " "

        conPostgreSQL.consultas(Me.query)

        If conPostgreSQL.estaVacio() = True Then
            esControlStockRepetidoActualizar = False
        Else
            Me.MensajedeError = "El Stock para este Depósito ya está cargado !!"
            esControlStockRepetidoActualizar = True
        End If

        conPostgreSQL.closeConection()

        Return esControlStockRepetidoActualizar

    End Function

    ''' <summary>
    ''' The result of eliminacion is dropped here, so this delete gives the caller no success flag,
    ''' unlike the two delete variants below.
    ''' </summary>
    Public Sub eliminarProductoStockDeposito(ByVal idProductoStockDeposito As Long)
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Me.query = "DELETE "
        Me.query += "FROM productos_stock_depositos "
        Me.query += "WHERE (id_producto_stock_deposito = " & idProductoStockDeposito & ") "

        conPostgreSQL.eliminacion(Me.query)
        conPostgreSQL.closeConection()
    End Sub


    ''' <summary>
    ''' Removes the product's stock rows in every depósito and returns the result of eliminacion.
    ''' </summary>
    Public Function eliminarProductoStockDeposito_x_idProducto(ByVal idProducto As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Me.query = "DELETE "
        Me.query += "FROM productos_stock_depositos "
        Me.query += "WHERE (fk_id_producto = " & idProducto & ") "

        Dim resultado As Boolean = conPostgreSQL.eliminacion(Me.query)
        conPostgreSQL.closeConection()

        Return resultado

    End Function

    ''' <summary>
    ''' Removes the stock rows of every product in the depósito.
    ''' </summary>
    Public Function eliminarProductoStockDeposito_x_idDeposito(ByVal idDeposito As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Me.query = "DELETE "
        Me.query += "FROM productos_stock_depositos "
        Me.query += "WHERE (fk_id_producto_deposito = " & idDeposito & ") "

        Dim resultado As Boolean = conPostgreSQL.eliminacion(Me.query)
        conPostgreSQL.closeConection()

        Return resultado

    End Function

End Class
