' Stores and reads price lists in the PostgreSQL table listas_precios, and computes product prices
' from them. Each database method works the same way: it builds one SQL string in the shared query
' field, puts a fresh clsConectarPostgreSQL in conPostgreSQL, opens it, runs the statement and
' closes it. List attributes are held as strings in the v_ fields. The setters fill these fields
' before guardarLista_Precio or actualizarLista_Precio, while getLista_Precio and the existe
' lookups overwrite them from the database for the getters to read. The checks set MensajedeError
' but never clear it; only limpiarMensajedeError does. getPrecioProducto and getPrecioNetoProducto
' evaluate the whole price formula in SQL, with optional ceiling rounding, and return a Double.
Imports ClasesConexionGestionIntegral

Public Class clsLista_Precio

    ''' <summary>
    ''' Helper whose obtenerValorNoNulo, obtenerNumeroNoNulo and esTipoRedondeo calls turn result
    ''' fields into plain values and validate rounding labels.
    ''' </summary>
    Dim util As clsUtilidades = New clsUtilidades
    ''' <summary>
    ''' MensajedeError keeps the last message written by a failed check until limpiarMensajedeError
    ''' runs. query is rebuilt from scratch by every database method, so its content is only
    ''' meaningful during one call.
    ''' </summary>
    Dim MensajedeError, query As String

    ''' <summary>
    ''' All list attributes are kept as text, booleans included. They are converted with CDbl and
    ''' CBool only when a statement is built. v_porc_iva_producto is written only by
    ''' getPrecioProducto.
    ''' </summary>
    Dim v_id_lista_precio, v_des_lista_precio, v_porc_lista_precio, v_lista_predeterminada, v_utiliza_porc_producto, v_utiliza_porc_iva, v_porc_iva_producto, v_utiliza_importes_manuales As String

    ''' <summary>
    ''' Blanks the list attributes before a new list is entered. v_porc_iva_producto and
    ''' MensajedeError are left as they were. Saving right after this without calling the setters
    ''' makes CDbl("") or CBool("") throw InvalidCastException.
    ''' </summary>
    Public Sub nuevaLista_Precio()

        v_id_lista_precio = ""
        v_des_lista_precio = ""
        v_porc_lista_precio = ""
        v_lista_predeterminada = ""
        v_utiliza_porc_producto = ""
        v_utiliza_porc_iva = ""
        v_utiliza_importes_manuales = ""

    End Sub
    ''' <summary>
    ''' Inserts a new row from the v_ fields and lets the database assign id_lista_precio, which is
    ''' why the id is not in the column list. Every field used here must already hold convertible
    ''' text, such as "True", "False" or a number.
    ''' </summary>
    Public Sub guardarLista_Precio()
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' insertar una lista de precio
        query = "INSERT INTO listas_precios "
        query += "(des_lista_precio, "
        query += "porc_lista_precio, "
        query += "utiliza_porc_producto, "
        query += "utiliza_porc_iva, "
        query += "utiliza_importes_manuales, "
        query += "lista_predeterminada) "
        ' Doubling each single quote keeps the name inside one SQL string literal, so a name like
        ' Lista 'A' is sent as 'Lista ''A'''.
        query += "VALUES ('" & Replace(v_des_lista_precio, "'", "''") & "', "
        ' CDbl parses with the current culture and the result is then written with the invariant
        ' culture, so the SQL always gets a dot as decimal separator. For example, "12,5" in a
        ' comma-decimal culture becomes 12.5.
        query += CDbl(v_porc_lista_precio).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        ' A Boolean concatenated to a string becomes True or False, which PostgreSQL accepts as
        ' boolean literals.
        query += CBool(v_utiliza_porc_producto) & ", "
        query += CBool(v_utiliza_porc_iva) & ", "
        query += CBool(v_utiliza_importes_manuales) & ", "
        query += CBool(v_lista_predeterminada) & ") "

        conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()

    End Sub

    ''' <summary>
    ''' Returns the message of the last check that failed, or the empty string after
    ''' limpiarMensajedeError. Because the checks only ever set it, the caller should clear it
    ''' before starting a new round of validation.
    ''' </summary>
    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setdes_lista_precio(ByVal des_lista_precio As String)

        v_des_lista_precio = des_lista_precio

    End Sub
    ''' <summary>
    ''' Kept as text; it is parsed with CDbl only when the list is saved or updated, so a value that
    ''' is not numeric fails there rather than here.
    ''' </summary>
    Public Sub setporc_lista_precio(ByVal porc_lista_precio As String)

        v_porc_lista_precio = porc_lista_precio

    End Sub

    ''' <summary>
    ''' The text must be something CBool accepts, for example "True", "False" or a number, or the
    ''' later save throws.
    ''' </summary>
    Public Sub setlista_predeterminada(ByVal lista_predeterminada As String)

        v_lista_predeterminada = lista_predeterminada

    End Sub

    Public Sub setutiliza_porc_producto(ByVal utiliza_porc_producto As String)

        v_utiliza_porc_producto = utiliza_porc_producto

    End Sub

    Public Sub setutiliza_porc_iva(ByVal utiliza_porc_iva As String)

        v_utiliza_porc_iva = utiliza_porc_iva

    End Sub

    Public Sub setutiliza_importes_manuales(ByVal utiliza_importes_manuales As String)

        v_utiliza_importes_manuales = utiliza_importes_manuales

    End Sub

    ''' <summary>
    ''' Rewrites every editable column of the row whose id is given. The id comes from the argument,
    ''' not from v_id_lista_precio, so the fields can be loaded from one list and written to
    ''' another. The same conversion rules as guardarLista_Precio apply to each field.
    ''' </summary>
    Public Sub actualizarLista_Precio(idListaPrecio As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' actualizar una lista de precio
        query = "UPDATE listas_precios  "
        query += "SET des_lista_precio = '" & Replace(v_des_lista_precio, "'", "''") & "', "
        query += "lista_predeterminada = " & CBool(v_lista_predeterminada) & ", "
        query += "utiliza_porc_producto = " & CBool(v_utiliza_porc_producto) & ", "
        query += "utiliza_importes_manuales = " & CBool(v_utiliza_importes_manuales) & ", "
        query += "utiliza_porc_iva = " & CBool(v_utiliza_porc_iva) & ", "
        query += "porc_lista_precio = " & CDbl(v_porc_lista_precio).ToString(System.Globalization.CultureInfo.InvariantCulture) & " "
        ' The numeric id parameter is concatenated directly, so only whole numbers reach the WHERE
        ' clause.
        query += "WHERE (id_lista_precio = " & idListaPrecio & ")"

        conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()

    End Sub

    ''' <summary>
    ''' Filled only by getLista_Precio and the existe lookups; guardarLista_Precio does not read the
    ''' new id back.
    ''' </summary>
    Public Function getid_lista_precio() As String

        getid_lista_precio = v_id_lista_precio

    End Function

    Public Function getdes_lista_precio() As String

        getdes_lista_precio = v_des_lista_precio

    End Function
    Public Function getlista_predeterminada() As String

        getlista_predeterminada = v_lista_predeterminada

    End Function

    Public Function getutiliza_porc_producto() As String

        getutiliza_porc_producto = v_utiliza_porc_producto

    End Function

    Public Function getutiliza_porc_iva() As String

        getutiliza_porc_iva = v_utiliza_porc_iva

    End Function

    Public Function getutiliza_importes_manuales() As String

        getutiliza_importes_manuales = v_utiliza_importes_manuales

    End Function
    Public Function getporc_lista_precio() As String

        getporc_lista_precio = v_porc_lista_precio

    End Function
    ''' <summary>
    ''' Holds the product's VAT percentage from the last getPrecioProducto call that found a row.
    ''' Nothing else in this class writes it, so it may still belong to an earlier product.
    ''' </summary>
    Public Function getporc_iva_producto() As String

        getporc_iva_producto = v_porc_iva_producto

    End Function

    ''' <summary>
    ''' Loads all the list's attributes into the v_ fields so the getters can return them.
    ''' </summary>
    Public Sub getLista_Precio(idListaPrecio As Long)

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT lp.id_lista_precio, "
        query += "lp.des_lista_precio, "
        query += "lp.utiliza_porc_producto, "
        query += "lp.utiliza_importes_manuales, "
        query += "lp.utiliza_porc_iva, "
        query += "lp.porc_lista_precio, "
        query += "lp.lista_predeterminada "
        query += "FROM listas_precios AS lp "
        query += "WHERE lp.id_lista_precio = " & idListaPrecio & " "

        ' No estaVacio check is made here; existeLista_Precio is the variant that reports a
        ' missing id.
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        ' The values are read from conPostgreSQL after closeConection has run.
        v_id_lista_precio = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_lista_precio"))
        v_des_lista_precio = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_lista_precio"))
        v_utiliza_porc_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("utiliza_porc_producto"))
        v_utiliza_porc_iva = util.obtenerValorNoNulo(conPostgreSQL.getCampo("utiliza_porc_iva"))
        v_utiliza_importes_manuales = util.obtenerValorNoNulo(conPostgreSQL.getCampo("utiliza_importes_manuales"))
        v_lista_predeterminada = util.obtenerValorNoNulo(conPostgreSQL.getCampo("lista_predeterminada"))
        v_porc_lista_precio = util.obtenerValorNoNulo(conPostgreSQL.getCampo("porc_lista_precio"))


    End Sub

    ''' <summary>
    ''' Returns the id of the list flagged as default, or 0 when none is flagged. As a side effect
    ''' it caches that list's three pricing flags in the v_ fields, which the pricing callers can
    ''' read through the getters. v_id_lista_precio and the description are not updated here.
    ''' </summary>
    Public Function getIDListaPrecioPredeterminada() As Long

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query += "FROM listas_precios "
        query += "WHERE (lista_predeterminada = True)"

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            getIDListaPrecioPredeterminada = 0
        Else
            Dim id_lista_precio As Long = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_lista_precio"))
            v_utiliza_importes_manuales = util.obtenerValorNoNulo(conPostgreSQL.getCampo("utiliza_importes_manuales"))
            v_utiliza_porc_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("utiliza_porc_producto"))
            v_utiliza_porc_iva = util.obtenerValorNoNulo(conPostgreSQL.getCampo("utiliza_porc_iva"))
            getIDListaPrecioPredeterminada = id_lista_precio
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Returns True when any list already uses this exact description, and also sets MensajedeError
    ''' for display. On False the message is left untouched, so an older message survives unless
    ''' limpiarMensajedeError was called first.
    ''' </summary>
    Public Function esLista_PrecioRepetida(des_lista_precio As String) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query += "FROM listas_precios "
        query += "WHERE (des_lista_precio = '" & Replace(des_lista_precio, "'", "''") & "')"

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            esLista_PrecioRepetida = False
        Else
            MensajedeError = "Ya hay una lista cargada con ese nombre !!"
            esLista_PrecioRepetida = True
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Same duplicate check as esLista_PrecioRepetida, but the list being edited is excluded by id.
    ''' This way, saving a list under its own unchanged name does not count as a duplicate.
    ''' </summary>
    Public Function esLista_PrecioRepetidaActualizar(des_lista_precio As String, id_lista_precio As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query += "FROM listas_precios "
        query += "WHERE (des_lista_precio = '" & Replace(des_lista_precio, "'", "''") & "')"
        query += "AND (id_lista_precio <> " & id_lista_precio & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            esLista_PrecioRepetidaActualizar = False
        Else
            MensajedeError = "Ya hay una lista cargada con ese nombre !!"
            esLista_PrecioRepetidaActualizar = True
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Computes a product's final price for one list entirely in SQL and returns it, also storing
    ''' the product's VAT percentage in v_porc_iva_producto. The flags choose between a manually
    ''' entered amount and a price built from cost, and decide whether VAT, the product's own
    ''' markup, the tribute and rounding are applied. The result is 0.0 when the query returns no
    ''' row.
    ''' </summary>
    Public Function getPrecioProducto(idListaPrecio As Long, idProducto As Long, boolUtilizaPorcentajeProducto As Boolean, boolRedondea As Boolean, strTipoRedondeo As String, boolUtilizaPorcIVA As Boolean, boolIncluyeTributo As Boolean, boolUtilizaImporteManual As Boolean) As Double

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "select "
        query += "p.porc_iva_producto, "
        ' The CEIL( and CAST( opened here are closed only by one of the six strTipoRedondeo cases
        ' below, so any other label turns rounding off.
        If Not util.esTipoRedondeo(strTipoRedondeo) Then boolRedondea = False
        ' CEIL( is written before CAST( so that the closing suffix, such as " AS NUMERIC)/5.0)*5",
        ' closes the cast first and then the ceiling.
        If boolRedondea Then
            query += "CEIL("
        End If
        If boolRedondea Then
            query += "CAST("
        End If
        ' Manual mode uses the amount stored in productos_en_listas_precios for this product and
        ' list. Coalesce turns a missing entry into 0. With VAT, an amount of 200 and 21 percent
        ' VAT give 21*200/100 + 200 = 242. The rubro, brand and list percentages play no part in
        ' this mode.
        If boolUtilizaImporteManual = True Then
            If boolUtilizaPorcIVA = True Then
                query += "(p.porc_iva_producto * "
                query += "Coalesce( "
                query += "(SELECT plp.imp_producto_en_lista_precio FROM productos_en_listas_precios AS plp "
                query += "WHERE plp.fk_id_producto = p.id_producto "
                query += "AND plp.fk_id_lista_precio = lp.id_lista_precio) "
                query += ",0) "
                query += "/ 100) "
                query += "+ "
                query += "Coalesce( "
                query += "(SELECT plp.imp_producto_en_lista_precio FROM productos_en_listas_precios AS plp "
                query += "WHERE plp.fk_id_producto = p.id_producto "
                query += "AND plp.fk_id_lista_precio = lp.id_lista_precio) "
                query += ",0) "
            Else
                query += "Coalesce( "
                query += "(SELECT plp.imp_producto_en_lista_precio FROM productos_en_listas_precios AS plp "
                query += "WHERE plp.fk_id_producto = p.id_producto "
                query += "AND plp.fk_id_lista_precio = lp.id_lista_precio) "
                query += ",0) "
            End If
        Else

            ' Cost-based price without the product markup, built in this order: cost in the
            ' product currency times the currency rate, then the rubro percentage, then the list
            ' percentage, then VAT, and finally the brand percentage on top of the VAT-inclusive
            ' amount. Example: cost 100, rate 1, rubro 10, list 20, VAT 21 and brand 5 give 110,
            ' then 132, then 159.72, then 167.706.
            If boolUtilizaPorcentajeProducto = False Then

                If boolUtilizaPorcIVA = True Then
                    query += "((p.porc_iva_producto * ("
                    query += "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "
                    query += " + "
                    query += "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100) "
                    query += ") / 100) "
                    query += " + "
                    query += "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "
                    query += " + "
                    query += "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100)) "
                    query += " + "
                    query += "(pm.porc_precio_producto_marca * "
                    query += "((p.porc_iva_producto * ("
                    query += "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "
                    query += " + "
                    query += "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100) "
                    query += ") / 100) "
                    query += " + "
                    query += "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "
                    query += " + "
                    query += "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100)) "
                    query += "/ 100 "
                    query += ") "
                Else
                    ' Same expression shape as the VAT branch, with the VAT percentage replaced by
                    ' 0. The VAT term vanishes, leaving the list price plus the brand percentage;
                    ' with the numbers above, 132 + 6.6 = 138.6.
                    query += "((0 * ("
                    query += "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "
                    query += " + "
                    query += "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100) "
                    query += ") / 100) "
                    query += " + "
                    query += "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "
                    query += " + "
                    query += "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100)) "
                    query += " + "
                    query += "(pm.porc_precio_producto_marca * "
                    query += "((0 * ("
                    query += "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "
                    query += " + "
                    query += "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100) "
                    query += ") / 100) "
                    query += " + "
                    query += "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "
                    query += " + "
                    query += "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100)) "
                    query += "/ 100 "
                    query += ") "
                End If

            Else
                ' Same chain as the cost-only branch, but the base is first raised by the
                ' product's own markup, porc_gan_producto. A cost of 100 with 30 percent markup
                ' starts the chain at 130 instead of 100.
                If boolUtilizaPorcIVA = True Then
                    query += "((p.porc_iva_producto * ("
                    query += "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) "
                    query += " + "
                    query += "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100) "
                    query += ") / 100) "
                    query += " + "
                    query += "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) "
                    query += " + "
                    query += "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100)) "
                    query += " + "
                    query += "(pm.porc_precio_producto_marca * "
                    query += "((p.porc_iva_producto * ("
                    query += "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) "
                    query += " + "
                    query += "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100) "
                    query += ") / 100) "
                    query += " + "
                    query += "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) "
                    query += " + "
                    query += "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100)) "
                    query += "/ 100 "
                    query += ") "
                Else
                    query += "((0 * ("
                    query += "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) "
                    query += " + "
                    query += "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100) "
                    query += ") / 100) "
                    query += " + "
                    query += "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) "
                    query += " + "
                    query += "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100)) "
                    query += " + "
                    query += "(pm.porc_precio_producto_marca * "
                    query += "((0 * ("
                    query += "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) "
                    query += " + "
                    query += "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100) "
                    query += ") / 100) "
                    query += " + "
                    query += "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) "
                    query += " + "
                    query += "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100)) "
                    query += "/ 100 "
                    query += ") "
                End If
            End If

        End If

        ' The tribute is appended before the rounding suffix, so it is inside the CAST and CEIL
        ' and gets rounded together with the price.
        If boolIncluyeTributo = True Then
            query += " + p.imp_tributo "
        End If

        If boolRedondea Then
            ' Each label divides the value by a step, takes the ceiling and multiplies back. For
            ' example, 167.706 becomes 170 with "Enteros de 10 en 10" and 170 with "Enteros de 5
            ' en 5". "Decimal" gives 168, and "Centecimal" gives CEIL(1677.06)*0.10 = 167.8.
            Select Case strTipoRedondeo
                Case "Centecimal"
                    query += " AS NUMERIC)/0.10) * 0.10 "
                Case "Decimal"
                    query += " AS NUMERIC)) "
                Case "Enteros de 5 en 5"
                    query += " AS NUMERIC)/5.0)*5 "
                Case "Enteros de 10 en 10"
                    query += " AS NUMERIC)/10.0)*10 "
                Case "Enteros de 50 en 50"
                    query += " AS NUMERIC)/50.0)*50 "
                Case "Enteros de 100 en 100"
                    query += " AS NUMERIC)/100.0)*100 "
            End Select
        End If

        ' The alias is quoted because PostgreSQL would otherwise fold it to lower case;
        ' getCampo("Precio") depends on this exact spelling.
        query += "AS ""Precio"" "
        ' Implicit joins: the product must have matching rubro, brand and currency rows, and the
        ' list is only filtered by id, never joined to the product. If the product or the list id
        ' does not exist, or any of those rows is missing, no row comes back.
        query += "FROM "
        query += "productos AS p, "
        query += "monedas AS m, "
        query += "productos_rubros as pr, "
        query += "productos_marcas as pm, "
        query += "listas_precios AS lp "
        query += "WHERE p.fk_id_producto_rubro = pr.id_producto_rubro "
        query += "AND p.fk_id_producto_marca = pm.id_producto_marca "
        query += "AND p.fk_id_moneda = m.id_moneda "
        query += "AND p.id_producto = " & idProducto & " "
        query += "AND lp.id_lista_precio = " & idListaPrecio & " "

        conPostgreSQL.consultas(query)

        ' An empty result is reported as a price of 0.0, the same value a manual list gives for a
        ' product with no stored amount.
        If conPostgreSQL.estaVacio Then
            getPrecioProducto = 0.0
        Else
            getPrecioProducto = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Precio"))
            v_porc_iva_producto = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("porc_iva_producto"))
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Computes the price without VAT or tribute, using the same joins, rounding suffixes and
    ''' empty-result rule as getPrecioProducto. It does not touch v_porc_iva_producto.
    ''' </summary>
    Public Function getPrecioNetoProducto(idListaPrecio As Long, idProducto As Long, boolUtilizaPorcentajeProducto As Boolean, boolRedondea As Boolean, strTipoRedondeo As String, boolUtilizaImporteManual As Boolean) As Double

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "select "
        ' A rounding type that esTipoRedondeo does not know turns rounding off.
        If Not util.esTipoRedondeo(strTipoRedondeo) Then boolRedondea = False
        If boolRedondea Then
            query += "CEIL("
        End If
        If boolRedondea Then
            query += "CAST("
        End If

        ' Both manual branches give the stored amount unchanged: the first adds 0 * amount / 100,
        ' so an amount of 200 stays 200 whether or not the product markup flag is set.
        If boolUtilizaImporteManual = True Then
            If boolUtilizaPorcentajeProducto = True Then
                query += "(0 * "
                query += "Coalesce( "
                query += "(SELECT plp.imp_producto_en_lista_precio FROM productos_en_listas_precios AS plp "
                query += "WHERE plp.fk_id_producto = p.id_producto "
                query += "AND plp.fk_id_lista_precio = lp.id_lista_precio) "
                query += ",0) "
                query += "/ 100) "
                query += "+ "
                query += "Coalesce( "
                query += "(SELECT plp.imp_producto_en_lista_precio FROM productos_en_listas_precios AS plp "
                query += "WHERE plp.fk_id_producto = p.id_producto "
                query += "AND plp.fk_id_lista_precio = lp.id_lista_precio) "
                query += ",0) "
            Else
                query += "Coalesce( "
                query += "(SELECT plp.imp_producto_en_lista_precio FROM productos_en_listas_precios AS plp "
                query += "WHERE plp.fk_id_producto = p.id_producto "
                query += "AND plp.fk_id_lista_precio = lp.id_lista_precio) "
                query += ",0) "
            End If
        Else


            ' Net chain: cost times rate, then the rubro percentage, then the list percentage,
            ' then the brand percentage on the result. With cost 100, rubro 10, list 20 and brand
            ' 5 this gives 110, then 132, then 138.6. The flag's other branch first applies
            ' porc_gan_producto to the cost.
            If boolUtilizaPorcentajeProducto = False Then
                query += "("
                query += "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "
                query += " + "
                query += "((lp.porc_lista_precio) * (((p.costo_producto * m.imp_moneda_precio)) + ((pr.porc_precio_producto_rubro * ((p.costo_producto * m.imp_moneda_precio))) / 100)) / 100) "
                query += ")"
                query += " + "
                query += "("
                query += "pm.porc_precio_producto_marca "
                query += " * "
                query += "("
                query += "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "
                query += " + "
                query += "((lp.porc_lista_precio) * (((p.costo_producto * m.imp_moneda_precio)) + ((pr.porc_precio_producto_rubro * ((p.costo_producto * m.imp_moneda_precio))) / 100)) / 100) "
                query += ")"
                query += " / 100 "
                query += ")"
            Else
                query += "("
                query += "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) "
                query += " + "
                query += "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100) "
                query += ")"
                query += " + "
                query += "("
                query += "pm.porc_precio_producto_marca "
                query += " * "
                query += "("
                query += "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) "
                query += " + "
                query += "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100) "
                query += ")"
                query += " / 100 "
                query += ")"
            End If
        End If

        ' Same rounding suffixes as in getPrecioProducto; for example, 138.6 with "Enteros de 50
        ' en 50" becomes CEIL(2.772)*50 = 150.
        If boolRedondea Then
            Select Case strTipoRedondeo
                Case "Centecimal"
                    query += " AS NUMERIC)/0.10) * 0.10 "
                Case "Decimal"
                    query += " AS NUMERIC)) "
                Case "Enteros de 5 en 5"
                    query += " AS NUMERIC)/5.0)*5 "
                Case "Enteros de 10 en 10"
                    query += " AS NUMERIC)/10.0)*10 "
                Case "Enteros de 50 en 50"
                    query += " AS NUMERIC)/50.0)*50 "
                Case "Enteros de 100 en 100"
                    query += " AS NUMERIC)/100.0)*100 "
            End Select
        End If


        query += "AS ""Precio"" "
        query += "FROM "
        query += "productos AS p, "
        query += "monedas AS m, "
        query += "productos_rubros as pr, "
        query += "productos_marcas as pm, "
        query += "listas_precios AS lp "
        query += "WHERE p.fk_id_producto_rubro = pr.id_producto_rubro "
        query += "AND p.fk_id_producto_marca = pm.id_producto_marca "
        query += "AND p.fk_id_moneda = m.id_moneda "
        query += "AND p.id_producto = " & idProducto & " "
        query += "AND lp.id_lista_precio = " & idListaPrecio & " "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            getPrecioNetoProducto = 0.0
        Else
            getPrecioNetoProducto = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Precio"))
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Checks that the id exists. If it does, it loads the id, description, percentage and default
    ''' flag into the v_ fields; the three utiliza flags keep their previous values. A missing id
    ''' returns False and sets MensajedeError.
    ''' </summary>
    Public Function existeLista_Precio(idListaPrecio As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT lp.id_lista_precio, "
        query += "lp.des_lista_precio, "
        query += "lp.porc_lista_precio, "
        query += "lp.lista_predeterminada "
        query += "FROM listas_precios AS lp "
        query += "WHERE (lp.id_lista_precio = " & idListaPrecio & ")"

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existeLista_Precio = False
            MensajedeError = "La lista de precios no está cargada !!"
        Else
            v_id_lista_precio = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_lista_precio"))
            v_des_lista_precio = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_lista_precio"))
            v_lista_predeterminada = util.obtenerValorNoNulo(conPostgreSQL.getCampo("lista_predeterminada"))
            v_porc_lista_precio = util.obtenerValorNoNulo(conPostgreSQL.getCampo("porc_lista_precio"))
            existeLista_Precio = True
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Reports whether any list is flagged as default and loads its id, description, percentage,
    ''' default flag and two of its utiliza flags. utiliza_importes_manuales is not read here;
    ''' getIDListaPrecioPredeterminada is the lookup that reads it.
    ''' </summary>
    Public Function existeLista_Precio_Predeterminada() As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query += "FROM listas_precios AS lp "
        query += "WHERE (lp.lista_predeterminada = True)"

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existeLista_Precio_Predeterminada = False
        Else
            v_id_lista_precio = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_lista_precio"))
            v_des_lista_precio = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_lista_precio"))
            v_lista_predeterminada = util.obtenerValorNoNulo(conPostgreSQL.getCampo("lista_predeterminada"))
            v_porc_lista_precio = util.obtenerValorNoNulo(conPostgreSQL.getCampo("porc_lista_precio"))
            v_utiliza_porc_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("utiliza_porc_producto"))
            v_utiliza_porc_iva = util.obtenerValorNoNulo(conPostgreSQL.getCampo("utiliza_porc_iva"))
            existeLista_Precio_Predeterminada = True
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Reports whether a list other than the given one is already flagged as default. A True result
    ''' overwrites v_des_lista_precio, v_lista_predeterminada and v_porc_lista_precio with that
    ''' other list's values. Calling it between the setters and guardarLista_Precio or
    ''' actualizarLista_Precio would therefore save the other list's values.
    ''' </summary>
    Public Function existeLista_Precio_Predeterminada_Diferente(idListaPrecio As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT lp.id_lista_precio, "
        query += "lp.des_lista_precio, "
        query += "lp.porc_lista_precio, "
        query += "lp.lista_predeterminada "
        query += "FROM listas_precios AS lp "
        query += "WHERE (lp.lista_predeterminada = True) "
        query += "AND (lp.id_lista_precio <> " & idListaPrecio & ")"

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existeLista_Precio_Predeterminada_Diferente = False
        Else
            v_id_lista_precio = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_lista_precio"))
            v_des_lista_precio = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_lista_precio"))
            v_lista_predeterminada = util.obtenerValorNoNulo(conPostgreSQL.getCampo("lista_predeterminada"))
            v_porc_lista_precio = util.obtenerValorNoNulo(conPostgreSQL.getCampo("porc_lista_precio"))
            existeLista_Precio_Predeterminada_Diferente = True
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Deletes the row with this id. When no row matches, nothing is deleted, and the statement is
    ''' still sent through eliminacion.
    ''' </summary>
    Public Sub eliminarListaPrecio(idListaPrecio As Long)

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        query += "FROM listas_precios "
        query += "WHERE (id_lista_precio = " & idListaPrecio & ")"

        conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

    End Sub

    ''' <summary>
    ''' Has no WHERE clause, so it sets the default flag on every list at once. Passing "False"
    ''' clears it everywhere, after which saving one list with the flag True leaves that list as the
    ''' only one flagged. The text must be accepted by CBool, or this throws before any SQL runs.
    ''' </summary>
    Public Sub actualizarListaPredeterminadaEnTodas(strTrueFalse As String)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "UPDATE listas_precios  "
        query += "SET lista_predeterminada = " & CBool(strTrueFalse) & " "

        conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()

    End Sub

End Class
