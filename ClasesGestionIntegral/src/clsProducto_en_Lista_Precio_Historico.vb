''' <summary>
''' Moves one row of productos_en_listas_precios_historicos between PostgreSQL and string fields.
''' Each row links a product to a price list with a percentage, an amount, a date and an operator.
''' The setters fill the fields. guardarProductoEnListaPrecioHistorico inserts them and
''' actualizarProductoEnListaPrecioHistorico overwrites a row by its id. actualizarImporteProducto
''' changes only amount and date for a product/list pair and never touches the fields. The load and
''' existence methods copy a found row back into the fields for the getters. Each database method
''' puts a new connection into the shared conPostgreSQL, builds SQL in query, runs it and closes the
''' connection.
''' </summary>
Public Class clsProducto_en_Lista_Precio_Historico
    ''' <summary>
    ''' Used only to convert values fetched through conPostgreSQL.getCampo into the string fields.
    ''' </summary>
    Private util As clsUtilidades = New clsUtilidades
    Private MensajedeError As String
    Private query As String

    Private v_id_producto_en_lista_precio_historico As String
    ''' <summary>
    ''' Set through its setter as yyyy-MM-dd HH:mm, with minute precision and no seconds.
    ''' </summary>
    Private v_fec_producto_en_lista_precio_historico As String
    ''' <summary>
    ''' Percentage as text, parsed with CDbl in the current culture whenever SQL is built.
    ''' </summary>
    Private v_porc_producto_en_lista_precio_historico As String
    Private v_fk_id_producto As String
    Private v_des_producto As String
    Private v_fk_id_operario As String
    Private v_des_operario As String
    Private v_fk_id_lista_precio As String
    Private v_des_lista_precio As String
    ''' <summary>
    ''' Amount as text; like the percentage, it starts as "0" after
    ''' nuevoProductoEnListaPrecioHistorico.
    ''' </summary>
    Private v_imp_producto_en_lista_precio_historico As String

#Region "Constructores"
    Public Sub New()
    End Sub
#End Region

#Region "Métodos"
    ''' <summary>
    ''' Sets percentage and amount to "0" so they pass CDbl on save, but empties the date and all
    ''' three foreign keys, which must be set before saving or CLng throws; the id and description
    ''' fields are not reset.
    ''' </summary>
    Public Sub nuevoProductoEnListaPrecioHistorico()
        v_fec_producto_en_lista_precio_historico = ""
        v_porc_producto_en_lista_precio_historico = "0"
        v_fk_id_producto = ""
        v_fk_id_operario = ""
        v_fk_id_lista_precio = ""
        v_imp_producto_en_lista_precio_historico = "0"
    End Sub

    ''' <summary>
    ''' The SQL is built before the connection opens, so an empty or non-numeric percentage, amount
    ''' or key throws before any connection exists. The id column is left for the database to
    ''' assign, and insercion's Boolean is returned.
    ''' </summary>
    Public Function guardarProductoEnListaPrecioHistorico() As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        query = "INSERT INTO productos_en_listas_precios_historicos "
        query &= "(fec_producto_en_lista_precio_historico, "
        query &= "porc_producto_en_lista_precio_historico, "
        query &= "imp_producto_en_lista_precio_historico, "
        query &= "fk_id_lista_precio, "
        query &= "fk_id_operario, "
        query &= "fk_id_producto) "
        query &= "VALUES ('" & v_fec_producto_en_lista_precio_historico & "', "
        ' Invariant-culture output keeps the decimal point: "12,5" parsed under a comma culture is
        ' written as 12.5.
        query &= CDbl(v_porc_producto_en_lista_precio_historico).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= CDbl(v_imp_producto_en_lista_precio_historico).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= CLng(v_fk_id_lista_precio) & ", "
        query &= CLng(v_fk_id_operario) & ", "
        query &= CLng(v_fk_id_producto) & ") "

        conPostgreSQL.openConection("")
        Dim resultado As Boolean = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()

        Return resultado
    End Function

    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setfec_producto_en_lista_precio_historico(ByVal fec_producto_en_lista_precio_historico As String)
        ' Minutes only: a time of 14:07:59 is stored as 14:07, and CDate throws on text it cannot
        ' read as a date.
        v_fec_producto_en_lista_precio_historico = Format(CDate(fec_producto_en_lista_precio_historico), "yyyy-MM-dd HH:mm")
    End Sub

    Public Sub setporc_producto_en_lista_precio_historico(ByVal porc_producto_en_lista_precio_historico As String)
        v_porc_producto_en_lista_precio_historico = porc_producto_en_lista_precio_historico
    End Sub

    Public Sub setfk_id_producto(ByVal fk_id_producto As String)
        v_fk_id_producto = fk_id_producto
    End Sub

    Public Sub setfk_id_operario(ByVal fk_id_operario As String)
        v_fk_id_operario = fk_id_operario
    End Sub

    Public Sub setfk_id_lista_precio(ByVal fk_id_lista_precio As String)
        v_fk_id_lista_precio = fk_id_lista_precio
    End Sub

    Public Sub setimp_producto_en_lista_precio_historico(ByVal imp_producto_en_lista_precio_historico As String)
        v_imp_producto_en_lista_precio_historico = imp_producto_en_lista_precio_historico
    End Sub

    ''' <summary>
    ''' Writes every field, including all three foreign keys, to the row with the given id, so all
    ''' of them must hold convertible text. The Boolean from actualizacion is not passed back to the
    ''' caller.
    ''' </summary>
    Public Sub actualizarProductoEnListaPrecioHistorico(ByVal idProductoEnListaPrecioHistorico As Long)
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        query = "UPDATE productos_en_listas_precios_historicos "
        query &= "SET fec_producto_en_lista_precio_historico  = '" & v_fec_producto_en_lista_precio_historico & "', "
        query &= "porc_producto_en_lista_precio_historico  = " & CDbl(v_porc_producto_en_lista_precio_historico).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= "imp_producto_en_lista_precio_historico = " & CDbl(v_imp_producto_en_lista_precio_historico).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= "fk_id_producto = " & CLng(v_fk_id_producto) & ", "
        query &= "fk_id_lista_precio = " & CLng(v_fk_id_lista_precio) & ", "
        query &= "fk_id_operario = " & CLng(v_fk_id_operario) & " "
        query &= "WHERE (id_producto_en_lista_precio_historico  = " & idProductoEnListaPrecioHistorico & ")"

        conPostgreSQL.openConection("")
        conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Sub

    ''' <summary>
    ''' Updates amount and date on every row for the product/list pair, whatever their ids. The
    ''' Double is written directly, so no parsing happens, and the instance fields are neither read
    ''' nor changed. Returns actualizacion's result.
    ''' </summary>
    Public Function actualizarImporteProducto(ByVal IDProducto As Long, IDListaPrecio As Long, dblImporte As Double) As Boolean
        Dim fNow As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' Uses the same minute-precision format as the date setter, taken from the local clock at
        ' the moment of the call.
        fNow = Format(Now, "yyyy-MM-dd HH:mm")
        query = "UPDATE productos_en_listas_precios_historicos "
        query &= "SET imp_producto_en_lista_precio_historico = " & dblImporte.ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= "fec_producto_en_lista_precio_historico = '" & fNow & "' "
        query &= "WHERE (fk_id_lista_precio = " & IDListaPrecio & ") "
        query &= "AND (fk_id_producto = " & IDProducto & ") "

        actualizarImporteProducto = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Function
#End Region

#Region "funciones"
    Public Function getid_producto_en_lista_precio_historico() As String
        Return v_id_producto_en_lista_precio_historico
    End Function
    Public Function getfec_producto_en_lista_precio_historico() As String
        Return v_fec_producto_en_lista_precio_historico
    End Function
    Public Function getporc_producto_en_lista_precio_historico() As String
        Return v_porc_producto_en_lista_precio_historico
    End Function

    Public Function getimp_producto_en_lista_precio_historico() As String
        Return v_imp_producto_en_lista_precio_historico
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
    Public Function getfk_id_lista_precio() As String
        Return v_fk_id_lista_precio
    End Function
    Public Function getdes_lista_precio() As String
        Return v_des_lista_precio
    End Function
#End Region

    ''' <summary>
    ''' The WHERE clause acts as inner joins with lists, products and operators, so a row lacking
    ''' any of those matches returns nothing. The fields are read after closeConection from the
    ''' result kept in conPostgreSQL, and this is the only method that fills the three description
    ''' fields.
    ''' </summary>
    Sub getProductoEnListaPrecioHistorico(ByVal idProductoEnListaPrecioHistorico As Long)
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT plp.id_producto_en_lista_precio_historico, "
        query &= "plp.fec_producto_en_lista_precio_historico, "
        query &= "plp.porc_producto_en_lista_precio_historico, "
        query &= "plp.imp_producto_en_lista_precio_historico, "
        query &= "plp.fk_id_lista_precio, "
        query &= "lp.des_lista_precio, "
        query &= "plp.fk_id_producto, "
        query &= "p.des_producto, "
        query &= "plp.fk_id_operario, "
        query &= "o.des_operario "
        query &= "FROM productos_en_listas_precios_historicos plp, "
        query &= "listas_precios lp, "
        query &= "productos p, "
        query &= "operarios o "
        query &= "WHERE plp.fk_id_producto = p.id_producto "
        query &= "AND plp.fk_id_operario = o.id_operario "
        query &= "AND plp.fk_id_lista_precio = lp.id_lista_precio "
        query &= "AND plp.id_producto_en_lista_precio_historico  = " & idProductoEnListaPrecioHistorico & " "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        v_id_producto_en_lista_precio_historico = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_producto_en_lista_precio_historico"))
        v_fec_producto_en_lista_precio_historico = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_producto_en_lista_precio_historico"))
        v_des_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto"))
        v_porc_producto_en_lista_precio_historico = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("porc_producto_en_lista_precio_historico"))
        v_imp_producto_en_lista_precio_historico = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_producto_en_lista_precio_historico"))
        v_fk_id_producto = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_producto"))
        v_fk_id_operario = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_operario"))
        v_des_operario = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("des_operario"))
        v_fk_id_lista_precio = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_lista_precio"))
        v_des_lista_precio = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_lista_precio"))

    End Sub
    ''' <summary>
    ''' An idLista of 0 means any list: for product 7 with idLista 0, rows from every list match,
    ''' while idLista 3 adds the list filter. On a match, it copies id, date, percentage and amount
    ''' into the fields; the foreign keys and descriptions keep their earlier values.
    ''' </summary>
    Public Function existeProducto_en_ListaPrecios(ByVal idProducto As Long, Optional ByVal idLista As Long = 0) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT plp.id_producto_en_lista_precio_historico, "
        query &= "plp.fec_producto_en_lista_precio_historico, "
        query &= "plp.porc_producto_en_lista_precio_historico, "
        query &= "plp.imp_producto_en_lista_precio_historico, "
        query &= "plp.fk_id_lista_precio "
        query &= "FROM productos_en_listas_precios_historicos plp "
        query &= "WHERE (plp.fk_id_producto = " & idProducto & ") "
        If idLista <> 0 Then
            query &= "AND plp.fk_id_lista_precio = " & idLista & " "
        End If

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existeProducto_en_ListaPrecios = False
        Else
            v_id_producto_en_lista_precio_historico = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_producto_en_lista_precio_historico"))
            v_fec_producto_en_lista_precio_historico = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_producto_en_lista_precio_historico"))
            v_porc_producto_en_lista_precio_historico = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("porc_producto_en_lista_precio_historico"))
            v_imp_producto_en_lista_precio_historico = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_producto_en_lista_precio_historico"))
            existeProducto_en_ListaPrecios = True
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Only reports whether the operator appears in any row; no field is changed.
    ''' </summary>
    Function existeOperario_en_ProductoLP(ByVal idOperario As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query &= "FROM productos_en_listas_precios_historicos "
        query &= "WHERE (fk_id_operario = " & idOperario & ") "


        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existeOperario_en_ProductoLP = False
        Else
            existeOperario_en_ProductoLP = True
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Deletes one row by its own id and returns eliminacion's result.
    ''' </summary>
    Public Function eliminarProductoEnListaPrecioHistorico(ByVal idProductoEnListaPrecioHistorico As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        query &= "FROM productos_en_listas_precios_historicos "
        query &= "WHERE (id_producto_en_lista_precio_historico  = " & idProductoEnListaPrecioHistorico & ") "

        eliminarProductoEnListaPrecioHistorico = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' codProducto is compared with cod_producto when esCodigo is set and with ean_producto when
    ''' esEAN is set. With both set, it must equal both columns. With neither set, any product in
    ''' the list matches, so the result is True whenever the list has any row.
    ''' </summary>
    Function existeProducto_en_ListaPrecios_x_Codigo(ByVal codProducto As String, ByVal idLista As Long, esCodigo As Boolean, esEAN As Boolean) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT plp.id_producto_en_lista_precio_historico, "
        query &= "plp.fec_producto_en_lista_precio_historico, "
        query &= "plp.porc_producto_en_lista_precio_historico, "
        query &= "plp.imp_producto_en_lista_precio_historico, "
        query &= "plp.des_producto_en_lista_precio_historico, "
        query &= "plp.fk_id_producto, "
        query &= "plp.fk_id_lista_precio "
        query &= "FROM productos_en_listas_precios_historicos plp, "
        query &= "productos p "
        query &= "WHERE plp.fk_id_producto = p.id_producto "
        query &= "AND plp.fk_id_lista_precio = " & idLista & " "

        ' Single quotes are doubled so the code stays one literal, e.g. ab'c is sent as 'ab''c'.
        If esCodigo Then query &= "AND p.cod_producto = '" & Replace(codProducto, "'", "''") & "' "
        If esEAN Then query &= "AND p.ean_producto = '" & Replace(codProducto, "'", "''") & "' "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existeProducto_en_ListaPrecios_x_Codigo = False
        Else
            ' On a match, stores id, product id, date, percentage and amount; the list key and
            ' descriptions are left as they were.
            v_id_producto_en_lista_precio_historico = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_producto_en_lista_precio_historico"))
            v_fk_id_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto"))
            v_fec_producto_en_lista_precio_historico = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_producto_en_lista_precio_historico"))
            v_porc_producto_en_lista_precio_historico = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("porc_producto_en_lista_precio_historico"))
            v_imp_producto_en_lista_precio_historico = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_producto_en_lista_precio_historico"))
            existeProducto_en_ListaPrecios_x_Codigo = True
        End If

        conPostgreSQL.closeConection()
    End Function
End Class
