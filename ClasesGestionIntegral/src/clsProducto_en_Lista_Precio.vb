' Represents one row of productos_en_listas_precios, which ties a product, a price list and an
' operator to a date, a percentage, an amount and a description, and moves that row between memory
' and PostgreSQL. Every value is held as a string. Setters store values, and the insert and update
' methods convert them to numbers while building SQL text. The load and lookup methods fill the
' fields back through getCampo. Each database method creates its own connection object, opens it,
' runs one statement and closes it, and the shared query field always holds the last statement
' built.
Imports System.Data.OleDb
Public Class clsProducto_en_Lista_Precio

    ''' <summary>
    ''' Turns possibly-null database values into strings when the load and lookup methods fill the
    ''' fields.
    ''' </summary>
    Private util As clsUtilidades
    ''' <summary>
    ''' Only returned and cleared within this class.
    ''' </summary>
    Private MensajedeError As String
    Private query As String

    ''' <summary>
    ''' The row key is filled only by the lookup methods; it is absent from the INSERT column list,
    ''' and the UPDATE takes the key as a parameter instead of reading this field.
    ''' </summary>
    Private v_id_producto_en_lista_precio As String
    Private v_fec_producto_en_lista_precio As String
    Private v_porc_producto_en_lista_precio As String
    Private v_des_producto_en_lista_precio As String
    Private v_fk_id_producto As String
    ''' <summary>
    ''' The three des_producto, des_operario and des_lista_precio fields come from the joined tables
    ''' in getProductoEnListaPrecio, have no setters and are never written back to the database.
    ''' </summary>
    Private v_des_producto As String
    Private v_fk_id_operario As String
    Private v_des_operario As String
    Private v_fk_id_lista_precio As String
    Private v_des_lista_precio As String
    Private v_imp_producto_en_lista_precio As String

    Public Sub New()
        util = New clsUtilidades
    End Sub

    ''' <summary>
    ''' Resets the writable fields for a new row but leaves the id and joined descriptions
    ''' untouched. Percentage and amount become "0" so CDbl succeeds on save. The three foreign keys
    ''' become empty and must be set before saving or updating, because CLng of an empty string
    ''' raises an exception.
    ''' </summary>
    Public Sub nuevoProductoEnListaPrecio()
        v_fec_producto_en_lista_precio = ""
        v_porc_producto_en_lista_precio = "0"
        v_des_producto_en_lista_precio = ""
        v_fk_id_producto = ""
        v_fk_id_operario = ""
        v_fk_id_lista_precio = ""
        v_imp_producto_en_lista_precio = "0"
    End Sub

    ''' <summary>
    ''' Inserts the current field values as a new row and returns whatever insercion reports.
    ''' Numbers are parsed with the current culture by CDbl and written with the invariant culture,
    ''' so under a comma-decimal locale "12,5" becomes 12.5 and is sent as 12.5, keeping the SQL
    ''' decimal point a period.
    ''' </summary>
    Public Function guardarProductoEnListaPrecio() As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        query = "INSERT INTO productos_en_listas_precios "
        query = query & "(fec_producto_en_lista_precio, "
        query = query & "porc_producto_en_lista_precio, "
        query = query & "imp_producto_en_lista_precio, "
        query = query & "des_producto_en_lista_precio, "
        query = query & "fk_id_lista_precio, "
        query = query & "fk_id_operario, "
        query = query & "fk_id_producto) "
        ' The date text goes in unchanged, so setfec_producto_en_lista_precio should have produced
        ' the yyyy-MM-dd HH:mm form; after nuevoProductoEnListaPrecio it is an empty quoted
        ' string.
        query = query & "VALUES ('" & v_fec_producto_en_lista_precio & "', "
        query = query & CDbl(v_porc_producto_en_lista_precio).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & CDbl(v_imp_producto_en_lista_precio).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        ' Doubling single quotes keeps a description such as d'oro inside its SQL literal as
        ' 'd''oro'.
        query = query & "'" & Replace(v_des_producto_en_lista_precio, "'", "''") & "', "
        ' CLng rounds non-integer text and fails on empty or non-numeric text before any
        ' connection is opened.
        query = query & CLng(v_fk_id_lista_precio) & ", "
        query = query & CLng(v_fk_id_operario) & ", "
        query = query & CLng(v_fk_id_producto) & ") "

        conPostgreSQL.openConection("")
        Dim blnRetorno As Boolean = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()

        Return blnRetorno

    End Function

    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setfec_producto_en_lista_precio(ByVal fec_producto_en_lista_precio As String)
        ' CDate parses the input with the current culture and Format rewrites it to minute
        ' precision, dropping seconds; unparseable text raises an exception and leaves the field
        ' unchanged.
        v_fec_producto_en_lista_precio = Format(CDate(fec_producto_en_lista_precio), "yyyy-MM-dd HH:mm")
    End Sub

    Public Sub setporc_producto_en_lista_precio(ByVal porc_producto_en_lista_precio As String)
        v_porc_producto_en_lista_precio = porc_producto_en_lista_precio
    End Sub

    Public Sub setdes_producto_en_lista_precio(ByVal des_producto_en_lista_precio As String)
        v_des_producto_en_lista_precio = des_producto_en_lista_precio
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

    Public Sub setimp_producto_en_lista_precio(ByVal imp_producto_en_lista_precio As String)
        v_imp_producto_en_lista_precio = imp_producto_en_lista_precio
    End Sub

    ''' <summary>
    ''' Overwrites all seven writable columns of the row with the given key, so every field must
    ''' hold a valid value first, not just the ones being changed. The result of actualizacion is
    ''' discarded, so the caller cannot tell whether a row matched.
    ''' </summary>
    Public Sub actualizarProductoEnListaPrecio(ByVal idProductoEnListaPrecio As Long)
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        query = "UPDATE productos_en_listas_precios "
        query = query & "SET fec_producto_en_lista_precio  = '" & v_fec_producto_en_lista_precio & "', "
        query = query & "porc_producto_en_lista_precio  = " & CDbl(v_porc_producto_en_lista_precio).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & "imp_producto_en_lista_precio = " & CDbl(v_imp_producto_en_lista_precio).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & "des_producto_en_lista_precio  = '" & Replace(v_des_producto_en_lista_precio, "'", "''") & "', "
        query = query & "fk_id_producto = " & CLng(v_fk_id_producto) & ", "
        query = query & "fk_id_lista_precio = " & CLng(v_fk_id_lista_precio) & ", "
        query = query & "fk_id_operario = " & CLng(v_fk_id_operario) & " "
        query = query & "WHERE (id_producto_en_lista_precio  = " & idProductoEnListaPrecio & ")"

        conPostgreSQL.openConection("")
        conPostgreSQL.actualizacion((query))
        conPostgreSQL.closeConection()
    End Sub

    ''' <summary>
    ''' Sets the amount and stamps the current time on every row matching the product and list pair,
    ''' then returns the actualizacion result. The in-memory fields are not read or changed, so a
    ''' loaded instance keeps its old amount and date.
    ''' </summary>
    Public Function actualizarImporteProducto(ByVal IDProducto As Long, ByVal IDListaPrecio As Long, _
                                              ByVal dblImporte As Double) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Dim strFechaGrab As String

        ' The stamp uses the same minute-precision format that setfec_producto_en_lista_precio
        ' produces, so both paths store dates alike.
        strFechaGrab = Format(Date.Now, "yyyy-MM-dd HH:mm")

        query = "UPDATE productos_en_listas_precios "
        query = query & "SET imp_producto_en_lista_precio = " & dblImporte.ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & "fec_producto_en_lista_precio = '" & strFechaGrab & "' "
        query = query & "WHERE (fk_id_lista_precio = " & IDListaPrecio & ") "
        query = query & "AND (fk_id_producto = " & IDProducto & ") "

        actualizarImporteProducto = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Getters return the stored strings as they are; values from a previous load survive
    ''' nuevoProductoEnListaPrecio for the id and description fields.
    ''' </summary>
    Public Function getid_producto_en_lista_precio() As String
        Return v_id_producto_en_lista_precio
    End Function


    Public Function getfec_producto_en_lista_precio() As String
        Return v_fec_producto_en_lista_precio
    End Function

    Public Function getporc_producto_en_lista_precio() As String
        Return v_porc_producto_en_lista_precio
    End Function

    Public Function getimp_producto_en_lista_precio() As String
        Return v_imp_producto_en_lista_precio
    End Function

    Public Function getdes_producto_en_lista_precio() As String
        Return v_des_producto_en_lista_precio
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

    ''' <summary>
    ''' Loads one row by key together with the product, operator and list descriptions. Because the
    ''' joins are inner joins written in the WHERE clause, the row is found only when all three
    ''' referenced rows exist. Fields are filled from getCampo after the connection is closed, and
    ''' there is no empty-result check.
    ''' </summary>
    Public Sub getProductoEnListaPrecio(ByVal idProductoEnListaPrecio As Long)
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT plp.id_producto_en_lista_precio, "
        query = query & "plp.fec_producto_en_lista_precio, "
        query = query & "plp.porc_producto_en_lista_precio, "
        query = query & "plp.imp_producto_en_lista_precio, "
        query = query & "plp.des_producto_en_lista_precio, "
        query = query & "plp.fk_id_lista_precio, "
        query = query & "lp.des_lista_precio, "
        query = query & "plp.fk_id_producto, "
        query = query & "p.des_producto, "
        query = query & "plp.fk_id_operario, "
        query = query & "o.des_operario "
        query = query & "FROM productos_en_listas_precios plp, "
        query = query & "listas_precios lp, "
        query = query & "productos p, "
        query = query & "operarios o "
        query = query & "WHERE plp.fk_id_producto = p.id_producto "
        query = query & "AND plp.fk_id_operario = o.id_operario "
        query = query & "AND plp.fk_id_lista_precio = lp.id_lista_precio "
        query = query & "AND plp.id_producto_en_lista_precio  = " & idProductoEnListaPrecio & " "

        conPostgreSQL.consultas((query))

        conPostgreSQL.closeConection()

        v_id_producto_en_lista_precio = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_producto_en_lista_precio"))
        v_fec_producto_en_lista_precio = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_producto_en_lista_precio"))
        v_des_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto"))
        ' Numeric columns go through obtenerNumeroNoNulo and text columns through
        ' obtenerValorNoNulo, so a null becomes whatever each helper returns for its kind.
        v_porc_producto_en_lista_precio = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("porc_producto_en_lista_precio"))
        v_imp_producto_en_lista_precio = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_producto_en_lista_precio"))
        v_des_producto_en_lista_precio = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("des_producto_en_lista_precio"))
        v_fk_id_producto = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_producto"))
        v_fk_id_operario = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_operario"))
        v_des_operario = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("des_operario"))
        v_fk_id_lista_precio = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_lista_precio"))
        v_des_lista_precio = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_lista_precio"))

    End Sub

    ''' <summary>
    ''' Reports whether the product appears in any price list or, when idLista is nonzero, in that
    ''' list only; 0 means no list filter. On a match it fills the id, date, percentage, amount and
    ''' description fields, leaving the foreign keys and joined descriptions as they were.
    ''' </summary>
    Public Function existeProducto_en_ListaPrecios(ByVal idProducto As Long, Optional ByVal idLista As Long = 0) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT plp.id_producto_en_lista_precio, "
        query = query & "plp.fec_producto_en_lista_precio, "
        query = query & "plp.porc_producto_en_lista_precio, "
        query = query & "plp.imp_producto_en_lista_precio, "
        query = query & "plp.des_producto_en_lista_precio, "
        query = query & "plp.fk_id_lista_precio "
        query = query & "FROM productos_en_listas_precios plp "
        query = query & "WHERE (plp.fk_id_producto = " & idProducto & ") "

        ' Leaving idLista at its default skips this filter, so a product present in several lists
        ' matches, and the fields come from whatever getCampo returns.
        If idLista <> 0 Then
            query = query & "AND plp.fk_id_lista_precio = " & idLista & " "
        End If

        conPostgreSQL.consultas((query))

        ' On an empty result the fields keep their earlier values, so callers should read them
        ' only after a True return.
        If conPostgreSQL.estaVacio Then
            existeProducto_en_ListaPrecios = False
        Else
            v_id_producto_en_lista_precio = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_producto_en_lista_precio"))
            v_fec_producto_en_lista_precio = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_producto_en_lista_precio"))
            v_porc_producto_en_lista_precio = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("porc_producto_en_lista_precio"))
            v_imp_producto_en_lista_precio = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_producto_en_lista_precio"))
            v_des_producto_en_lista_precio = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("des_producto_en_lista_precio"))

            existeProducto_en_ListaPrecios = True

        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Returns True when at least one row refers to the operator. Nothing is loaded into the
    ''' fields, since only row presence is tested.
    ''' </summary>
    Public Function existeOperario_en_ProductoLP(ByVal idOperario As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM productos_en_listas_precios "
        query = query & "WHERE (fk_id_operario = " & idOperario & ") "

        conPostgreSQL.consultas((query))

        If conPostgreSQL.estaVacio Then
            existeOperario_en_ProductoLP = False
        Else
            existeOperario_en_ProductoLP = True
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Removes the row with the given key and returns the eliminacion result. The in-memory fields
    ''' are not cleared.
    ''' </summary>
    Public Function eliminarProductoEnListaPrecio(ByVal idProductoEnListaPrecio As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM productos_en_listas_precios "
        query = query & "WHERE (id_producto_en_lista_precio  = " & idProductoEnListaPrecio & ") "

        eliminarProductoEnListaPrecio = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Looks up a product in one price list by product code, EAN, or both. esCodigo adds the
    ''' cod_producto condition and esEAN adds the ean_producto condition against the same text. With
    ''' both True, both must match. With both False, any product in the list matches.
    ''' </summary>
    Public Function existeProducto_en_ListaPrecios_x_Codigo(ByVal codProducto As String, _
                                                    ByVal idLista As Long, _
                                                    ByVal esCodigo As Boolean, ByVal esEAN As Boolean) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT plp.id_producto_en_lista_precio, "
        query = query & "plp.fec_producto_en_lista_precio, "
        query = query & "plp.porc_producto_en_lista_precio, "
        query = query & "plp.imp_producto_en_lista_precio, "
        query = query & "plp.des_producto_en_lista_precio, "
        query = query & "plp.fk_id_producto, "
        query = query & "plp.fk_id_lista_precio "
        query = query & "FROM productos_en_listas_precios plp, "
        query = query & "productos p "
        query = query & "WHERE plp.fk_id_producto = p.id_producto "
        query = query & "AND plp.fk_id_lista_precio = " & idLista & " "

        If esCodigo = True Then
            ' The same quote doubling as in the insert keeps codes containing apostrophes inside
            ' the SQL literal.
            query = query & "AND p.cod_producto = '" & Replace(codProducto, "'", "''") & "' "
        End If

        If esEAN = True Then
            query = query & "AND p.ean_producto = '" & Replace(codProducto, "'", "''") & "' "
        End If

        conPostgreSQL.consultas((query))

        If conPostgreSQL.estaVacio Then
            existeProducto_en_ListaPrecios_x_Codigo = False
        Else
            ' Unlike existeProducto_en_ListaPrecios, this lookup also fills fk_id_producto, so the
            ' caller can learn which product the code resolved to. fk_id_lista_precio is still
            ' left unset.
            v_id_producto_en_lista_precio = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_producto_en_lista_precio"))
            v_fk_id_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto"))
            v_fec_producto_en_lista_precio = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_producto_en_lista_precio"))
            v_porc_producto_en_lista_precio = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("porc_producto_en_lista_precio"))
            v_imp_producto_en_lista_precio = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_producto_en_lista_precio"))
            v_des_producto_en_lista_precio = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("des_producto_en_lista_precio"))

            existeProducto_en_ListaPrecios_x_Codigo = True

        End If

        conPostgreSQL.closeConection()

    End Function

End Class
