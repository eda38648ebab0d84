' Reads and writes rows of the Remitos_Ventas table in PostgreSQL, one delivery note at a time,
' and keeps every column in a string field. Callers fill the fields through the set methods, after
' nuevoRemito_Venta has blanked most of them. guardarRemito_Venta or actualizarRemitoVenta then
' turn those strings into SQL literals, while getRemito_Venta goes the other way and loads one row
' plus joined names into the same fields for the get methods. Each database method builds its SQL
' by concatenation in the query field, assigns a new clsConectarPostgreSQL to conPostgreSQL (a
' shared name, not a field of this class), runs one statement and closes it. The existe methods
' answer yes/no lookups, and some of them also leave the found id and an error text in the object.
Imports ClasesConexionGestionIntegral

Public Class clsRemito_Venta

    ''' <summary>
    ''' Used only to turn values read through getCampo into field values, with obtenerNumeroNoNulo
    ''' for numeric columns and obtenerValorNoNulo for the rest.
    ''' </summary>
    Private util As New clsUtilidades

    ''' <summary>
    ''' Set by existeRemito_Venta, existeRemito_Venta_Actualizar and esPosible_Anular_Remito_Venta
    ''' when they fail a check, but none of them clears it on success, so an old text stays until
    ''' limpiarMensajedeError is called.
    ''' </summary>
    Private MensajedeError As String

    ''' <summary>
    ''' Shared scratch buffer for SQL; every database method starts it fresh with a plain assignment
    ''' before appending, so no text carries over between calls.
    ''' </summary>
    Private query As String

    ''' <summary>
    ''' Values are stored as given and only converted while SQL is built, so a non-numeric string in
    ''' a numeric field fails later, inside guardarRemito_Venta or actualizarRemitoVenta, with an
    ''' InvalidCastException from CLng or CDbl.
    ''' </summary>
    Private v_id_remito_venta As String
    Private v_fec_remito_venta As String
    Private v_nro_suc_remito_venta As String
    Private v_nro_remito_venta As String
    Private v_obs_remito_venta As String
    Private v_nota_remito_venta As String
    Private v_estado_remito_venta As String

    Private v_fk_id_cliente As String
    ''' <summary>
    ''' This field and the other description fields (des_transporte, tel_transporte, des_operario,
    ''' des_producto_deposito) have no setter; they are filled only by getRemito_Venta from joined
    ''' tables and are never written back.
    ''' </summary>
    Private v_raz_soc_cliente As String

    Private v_fk_id_transporte As String
    Private v_des_transporte As String
    Private v_tel_transporte As String

    Private v_fk_id_operario As String
    Private v_des_operario As String

    Private v_fk_id_producto_deposito As String
    Private v_des_producto_deposito As String

    Private v_valor_declarado As String
    Private v_cantidad_bultos As String

    Private v_orden_compra_remito_venta As String

    Private v_factura_de_venta As String

    Private v_turno_entrega As String

    Private v_tipo_bulto_remito_venta As String

    Private v_descuenta_stock As String

    Private v_fk_id_cliente_domicilio As String

    ''' <summary>
    ''' Blanks the fields before a new note is filled in. It leaves v_estado_remito_venta,
    ''' v_turno_entrega and the description fields untouched, so those keep what a previous load or
    ''' set put there. Because CLng("") throws, every numeric field except fk_id_transporte must be
    ''' set again before saving.
    ''' </summary>
    Public Sub nuevoRemito_Venta()

        v_fk_id_cliente_domicilio = ""

        v_id_remito_venta = ""
        v_fec_remito_venta = ""
        v_nro_suc_remito_venta = ""
        v_nro_remito_venta = ""

        v_fk_id_cliente = ""
        v_obs_remito_venta = ""
        v_nota_remito_venta = ""

        v_fk_id_producto_deposito = ""

        v_fk_id_transporte = ""

        v_valor_declarado = ""
        v_cantidad_bultos = ""

        v_orden_compra_remito_venta = ""

        v_fk_id_operario = ""

        v_tipo_bulto_remito_venta = ""

        v_descuenta_stock = ""

        v_factura_de_venta = ""
    End Sub

    ''' <summary>
    ''' Inserts the fields as a new row; id_remito_venta is not in the column list, so the database
    ''' assigns it. Returns the result of insercion.
    ''' </summary>
    Public Function guardarRemito_Venta() As Boolean
        Dim ok As Boolean

        conPostgreSQL = New clsConectarPostgreSQL

        query = "INSERT INTO Remitos_Ventas "
        query += "(fec_remito_venta, "
        query += "nro_remito_venta, "
        query += "nro_suc_remito_venta, "
        query += "obs_remito_venta, "
        query += "nota_remito_venta, "
        query += "estado_remito_venta, "
        query += "descuenta_stock, "
        query += "tipo_bulto_remito_venta, "
        query += "orden_compra_remito_venta, "
        query += "factura_de_venta, "
        query += "turno_entrega, "
        query += "fk_id_producto_deposito, "
        query += "fk_id_transporte, "
        query += "valor_declarado, "
        query += "cantidad_bultos, "
        query += "fk_id_operario, "
        query += "fk_id_cliente_domicilio, "
        query += "fk_id_cliente) "
        ' The date goes in as quoted text, already in yyyy-MM-dd HH:mm:ss form from
        ' setfec_remito_venta.
        query += "VALUES ('" & v_fec_remito_venta & "', "

        ' A zero number is stored as NULL rather than 0, which is the mark that
        ' existeRemitoNoImpreso looks for; for example "0" writes Null while "1502" writes 1502.
        If cLng(v_nro_remito_venta) = 0 Then
            query += "Null, "
        Else
            query += "" & cLng(v_nro_remito_venta) & ", "
        End If
        ' The branch number is always written, even when the note number is NULL, so an unnumbered
        ' row can still be found by branch.
        query += "" & cLng(v_nro_suc_remito_venta) & ", "

        ' Doubling single quotes keeps text inside its literal: O'Brien becomes 'O''Brien'.
        query += "'" & Replace(v_obs_remito_venta, "'", "''") & "', "
        query += "'" & Replace(v_nota_remito_venta, "'", "''") & "', "
        query += "'" & Replace(v_estado_remito_venta, "'", "''") & "', "
        ' CBool renders as True or False without quotes, which PostgreSQL reads as a boolean; "1"
        ' or "True" gives True, while an empty string throws.
        query += "" & CBool(v_descuenta_stock) & ", "
        query += "'" & Replace(v_tipo_bulto_remito_venta, "'", "''") & "', "
        query += "'" & Replace(v_orden_compra_remito_venta, "'", "''") & "', "
        query += "'" & Replace(v_factura_de_venta, "'", "''") & "', "
        query += "'" & Replace(v_turno_entrega, "'", "''") & "', "
        query += "" & cLng(v_fk_id_producto_deposito) & ", "
        ' The transport is optional: an empty string becomes SQL null, and any other value must be
        ' numeric.
        If Not v_fk_id_transporte = "" Then
            query += "" & CLng(v_fk_id_transporte) & ", "
        Else
            query += "null, "
        End If

        ' CDbl parses with the current culture, but the invariant ToString always writes a dot;
        ' under a comma-decimal culture "12,5" becomes 12.5, so no comma reaches the SQL, where it
        ' would split one value into two.
        query += "" & CDbl(v_valor_declarado).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query += "" & CDbl(v_cantidad_bultos).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "

        query += "" & cLng(v_fk_id_operario) & ", "
        query += "" & cLng(v_fk_id_cliente_domicilio) & ", "

        query += "" & cLng(v_fk_id_cliente) & ") "

        ' The connection is opened only after the SQL text is complete and is closed before the
        ' insercion result is returned.
        conPostgreSQL.openConection("")
        ok = conPostgreSQL.insercion(query)

        conPostgreSQL.closeConection()

        Return ok
    End Function

    Public Function getMensajedeError() As String

        Return Me.MensajedeError
    End Function

    ''' <summary>
    ''' Needed before a new check if the caller inspects the text, since successful checks leave it
    ''' as it was.
    ''' </summary>
    Public Sub limpiarMensajedeError()
        Me.MensajedeError = ""
    End Sub


    Public Sub setfk_id_producto_deposito(ByVal fk_id_producto_deposito As String)
        Me.v_fk_id_producto_deposito = fk_id_producto_deposito
    End Sub

    Public Sub setnro_suc_remito_venta(ByVal nro_suc_remito_venta As String)
        Me.v_nro_suc_remito_venta = nro_suc_remito_venta
    End Sub

    Public Sub setnro_remito_venta(ByVal nro_remito_venta As String)
        Me.v_nro_remito_venta = nro_remito_venta
    End Sub

    Public Sub setobs_remito_venta(ByVal obs_remito_venta As String)
        Me.v_obs_remito_venta = obs_remito_venta
    End Sub

    Public Sub setnota_remito_venta(ByVal nota_remito_venta As String)
        Me.v_nota_remito_venta = nota_remito_venta
    End Sub

    ''' <summary>
    ''' The date is converted at once, so an unparseable string throws here rather than at save
    ''' time. CDate reads it in the current culture and Format rewrites it with a 24-hour clock
    ''' (HH), months as MM and minutes as mm.
    ''' </summary>
    Public Sub setfec_remito_venta(ByVal fec_remito_venta As String)
        Me.v_fec_remito_venta = Format(CDate(fec_remito_venta), "yyyy-MM-dd HH:mm:ss")
    End Sub

    Public Sub setfk_id_cliente(ByVal fk_id_cliente As String)
        Me.v_fk_id_cliente = fk_id_cliente
    End Sub

    Public Sub setfk_id_cliente_domicilio(ByVal fk_id_cliente_domicilio As String)
        Me.v_fk_id_cliente_domicilio = fk_id_cliente_domicilio
    End Sub

    ''' <summary>
    ''' The text must be something CBool accepts, such as "True", "False" or a number, because it is
    ''' converted when the SQL is built.
    ''' </summary>
    Public Sub setdescuenta_stock(ByVal descuenta_stock As String)
        Me.v_descuenta_stock = descuenta_stock
    End Sub

    Public Sub setvalor_declarado(ByVal valor_declarado As String)
        Me.v_valor_declarado = valor_declarado
    End Sub

    Public Sub setcantidad_bultos(ByVal cantidad_bultos As String)
        Me.v_cantidad_bultos = cantidad_bultos
    End Sub

    Public Sub setfk_id_transporte(ByVal fk_id_transporte As String)
        Me.v_fk_id_transporte = fk_id_transporte
    End Sub

    Public Sub setfk_id_operario(ByVal fk_id_operario As String)
        Me.v_fk_id_operario = fk_id_operario
    End Sub

    Public Sub setorden_compra_remito_venta(ByVal orden_compra_remito_venta As String)
        Me.v_orden_compra_remito_venta = orden_compra_remito_venta
    End Sub

    Public Sub settipo_bulto_remito_venta(ByVal tipo_bulto_remito_venta As String)
        Me.v_tipo_bulto_remito_venta = tipo_bulto_remito_venta
    End Sub

    Public Sub setfactura_de_venta(ByVal factura_de_venta As String)
        Me.v_factura_de_venta = factura_de_venta
    End Sub

    Public Sub setturno_entrega(ByVal turno_entrega As String)
        Me.v_turno_entrega = turno_entrega
    End Sub

    Public Sub setestado_remito_venta(ByVal estado_remito_venta As String)
        Me.v_estado_remito_venta = estado_remito_venta
    End Sub

    ''' <summary>
    ''' Rewrites the row whose id is idRV with the current fields, using the same conversion rules
    ''' as guardarRemito_Venta. The id comes from the parameter, not from v_id_remito_venta.
    ''' fk_id_cliente and fk_id_operario are not in the SET list, so they keep their stored values.
    ''' Returns the result of actualizacion.
    ''' </summary>
    Public Function actualizarRemitoVenta(ByVal idRV As Long) As Boolean
        Dim ok As Boolean

        conPostgreSQL = New clsConectarPostgreSQL

        query = "UPDATE Remitos_Ventas "
        ' As in the insert, a zero number is written as NULL, so after this update the note
        ' still matches existeRemitoNoImpreso.
        If CLng(Me.v_nro_remito_venta) = 0 Then
            query += "SET nro_remito_venta = Null, "
        Else
            query += "SET nro_remito_venta = " & CLng(Me.v_nro_remito_venta) & ", "
        End If
        ' Every assignment before the last one ends with a comma; the last one, cantidad_bultos,
        ' ends with a space so the WHERE clause follows correctly.
        query += "nro_suc_remito_venta = " & CLng(Me.v_nro_suc_remito_venta) & ", "
        query += "fec_remito_venta = '" & Me.v_fec_remito_venta & "', "
        query += "obs_remito_venta = '" & Replace(Me.v_obs_remito_venta, "'", "''") & "', "
        query += "nota_remito_venta = '" & Replace(Me.v_nota_remito_venta, "'", "''") & "', "
        query += "tipo_bulto_remito_venta = '" & Replace(Me.v_tipo_bulto_remito_venta, "'", "''") & "', "
        query += "factura_de_venta = '" & Replace(Me.v_factura_de_venta, "'", "''") & "', "
        query += "turno_entrega = '" & Replace(Me.v_turno_entrega, "'", "''") & "', "
        query += "estado_remito_venta = '" & Replace(Me.v_estado_remito_venta, "'", "''") & "', "
        query += "orden_compra_remito_venta = '" & Replace(Me.v_orden_compra_remito_venta, "'", "''") & "', "
        query += "fk_id_cliente_domicilio = " & cLng(v_fk_id_cliente_domicilio) & ", "
        query += "fk_id_producto_deposito = " & cLng(v_fk_id_producto_deposito) & ", "
        ' An empty transport clears the link to null, matching the insert.
        If Not Me.v_fk_id_transporte = "" Then
            query += "fk_id_transporte = " & cLng(v_fk_id_transporte) & ", "
        Else
            query += "fk_id_transporte = null, "
        End If
        query += "descuenta_stock = " & CBool(v_descuenta_stock) & ", "

        query += "valor_declarado = " & cDbl(v_valor_declarado).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query += "cantidad_bultos = " & cDbl(v_cantidad_bultos).ToString(System.Globalization.CultureInfo.InvariantCulture) & " "

        ' idRV is a Long, so it is written as a bare number.
        query += "WHERE (id_remito_venta = " & idRV & ")"

        conPostgreSQL.openConection("")
        ok = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

        Return ok
    End Function

    ''' <summary>
    ''' Writes a number and branch onto an existing row, turning a row with a NULL number into a
    ''' numbered one. The result of actualizacion is discarded, so callers get no success flag.
    ''' </summary>
    Public Sub actualizarNumero_Remito_Venta(ByVal id_remito_venta As Long, ByVal nro_suc As Long, ByVal nro As Long)

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE Remitos_Ventas "
        query += "SET nro_remito_venta = " & nro & ", "
        query += "nro_suc_remito_venta = " & nro_suc & " "
        query += "WHERE (id_remito_venta = " & id_remito_venta & ")"

        conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Sub

    ''' <summary>
    ''' Sets the state to ANULADO whatever the current state is; the PENDIENTE check lives
    ''' separately in esPosible_Anular_Remito_Venta. Returns the actualizacion result.
    ''' </summary>
    Public Function pasarRemitoVenta_a_ANULADO(ByVal idRemitoVenta As Long) As Boolean
        Dim ok As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE Remitos_Ventas "
        query += "SET estado_remito_venta = 'ANULADO' "
        query += "WHERE (id_remito_venta = " & idRemitoVenta & ")"

        ok = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

        Return ok
    End Function

    ''' <summary>
    ''' Like the cancel method, this sets FACTURADO without checking the current state.
    ''' </summary>
    Public Function pasarRemitoVenta_a_FACTURADO(ByVal idRemitoVenta As Long) As Boolean
        Dim ok As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE Remitos_Ventas "
        query += "SET estado_remito_venta = 'FACTURADO' "
        query += "WHERE (id_remito_venta = " & idRemitoVenta & ")"

        ok = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

        Return ok
    End Function

    ''' <summary>
    ''' Loads one note into the fields, together with the client name, deposit name, operator name
    ''' and transport details.
    ''' </summary>
    Public Sub getRemito_Venta(ByVal id_remito_venta As Long)

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query += "rv.id_remito_venta, "
        query += "rv.fec_remito_venta, "
        query += "rv.nro_remito_venta, "
        query += "rv.nro_suc_remito_venta, "
        query += "rv.obs_remito_venta, "
        query += "rv.nota_remito_venta, "
        query += "rv.fk_id_cliente, "
        query += "rv.factura_de_venta, "
        query += "rv.turno_entrega, "
        query += "rv.descuenta_stock, "
        query += "rv.estado_remito_venta, "
        query += "rv.fk_id_cliente_domicilio, "

        query += "c.raz_soc_cliente, "

        query += "rv.fk_id_producto_deposito, "
        query += "pd.des_producto_deposito, "
        query += "rv.orden_compra_remito_venta, "

        query += "rv.fk_id_transporte, "
        query += "rv.fk_id_operario, "
        query += "o.des_operario, "
        ' The transport columns come from correlated subqueries rather than joins, so a note with
        ' a null fk_id_transporte still returns its row, with null description and phone.
        query += "(SELECT t.des_transporte "
        query += "FROM Transportes AS t "
        query += "WHERE t.id_transporte = rv.fk_id_transporte) "
        query += "AS des_transporte, "
        query += "(SELECT t.tel_transporte "
        query += "FROM Transportes AS t "
        query += "WHERE t.id_transporte = rv.fk_id_transporte) "
        query += "AS tel_transporte, "
        query += "rv.valor_declarado, "
        query += "rv.tipo_bulto_remito_venta, "
        query += "rv.cantidad_bultos "

        ' Clients, deposits and operators are inner-joined through the WHERE clause, so a note
        ' missing any of those matches returns no row at all.
        query += "FROM Remitos_Ventas AS rv, "
        query += "Operarios AS o, "
        query += "Productos_Depositos AS pd, "
        query += "Clientes AS c "
        query += "WHERE rv.fk_id_cliente = c.id_cliente "
        query += "AND rv.fk_id_producto_deposito = pd.id_producto_deposito "
        query += "AND rv.fk_id_operario = o.id_operario "
        query += "AND rv.id_remito_venta = " & id_remito_venta & " "

        conPostgreSQL.consultas(query)

        ' The connection is closed before the fields are read, so getCampo has to serve the values
        ' that consultas kept on the conPostgreSQL object.
        conPostgreSQL.closeConection()

        ' The id, number, branch and client address go through obtenerNumeroNoNulo because their
        ' get methods apply CLng; the other fields go through obtenerValorNoNulo.
        v_id_remito_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_remito_venta"))
        v_fec_remito_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_remito_venta"))
        v_nro_suc_remito_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("nro_suc_remito_venta"))
        v_nro_remito_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("nro_remito_venta"))
        v_obs_remito_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("obs_remito_venta"))
        v_nota_remito_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nota_remito_venta"))
        v_orden_compra_remito_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("orden_compra_remito_venta"))

        v_fk_id_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cliente"))
        v_raz_soc_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("raz_soc_cliente"))

        v_estado_remito_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("estado_remito_venta"))
        v_cantidad_bultos = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cantidad_bultos"))

        v_fk_id_transporte = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_transporte"))
        v_des_transporte = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_transporte"))
        v_tel_transporte = util.obtenerValorNoNulo(conPostgreSQL.getCampo("tel_transporte"))
        v_valor_declarado = util.obtenerValorNoNulo(conPostgreSQL.getCampo("valor_declarado"))

        v_tipo_bulto_remito_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("tipo_bulto_remito_venta"))

        v_fk_id_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_operario"))
        v_des_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_operario"))

        v_descuenta_stock = util.obtenerValorNoNulo(conPostgreSQL.getCampo("descuenta_stock"))

        v_factura_de_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("factura_de_venta"))

        v_turno_entrega = util.obtenerValorNoNulo(conPostgreSQL.getCampo("turno_entrega"))

        v_fk_id_producto_deposito = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto_deposito"))
        v_des_producto_deposito = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto_deposito"))

        v_fk_id_cliente_domicilio = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_cliente_domicilio"))
    End Sub

    Public Function getid_remito_venta() As Long
        Return CLng(v_id_remito_venta)
    End Function

    Public Function getnro_remito_venta() As Long
        Return CLng(v_nro_remito_venta)
    End Function

    Public Function getnro_suc_remito_venta() As Long
        Return CLng(v_nro_suc_remito_venta)
    End Function

    Public Function getfec_remito_venta() As String
        Return v_fec_remito_venta
    End Function

    Public Function getobs_remito_venta() As String
        Return v_obs_remito_venta
    End Function

    Public Function getnota_remito_venta() As String
        Return v_nota_remito_venta
    End Function

    Public Function getfk_id_cliente() As Long
        Return CLng(v_fk_id_cliente)
    End Function

    Public Function getfk_id_cliente_domicilio() As Long
        Return CLng(v_fk_id_cliente_domicilio)
    End Function

    Public Function getraz_soc_cliente() As String
        Return v_raz_soc_cliente
    End Function

    Public Function getestado_remito_venta() As String
        Return v_estado_remito_venta
    End Function

    Public Function getcantidad_bultos() As String
        Return v_cantidad_bultos
    End Function

    Public Function getdes_transporte() As String
        Return v_des_transporte
    End Function

    Public Function getfk_id_transporte() As String
        Return v_fk_id_transporte
    End Function

    Public Function gettel_transporte() As String
        Return v_tel_transporte
    End Function

    Public Function getvalor_declarado() As String
        Return v_valor_declarado
    End Function

    Public Function getorden_compra_remito_venta() As String
        Return v_orden_compra_remito_venta
    End Function

    Public Function gettipo_bulto_remito_venta() As String
        Return v_tipo_bulto_remito_venta
    End Function

    Public Function getdes_operario() As String
        Return v_des_operario
    End Function

    Public Function getdescuenta_stock() As String
        Return v_descuenta_stock
    End Function

    Public Function getdes_producto_deposito() As String
        Return v_des_producto_deposito
    End Function

    Public Function getfk_id_producto_deposito() As String
        Return v_fk_id_producto_deposito
    End Function

    Public Function getfactura_de_venta() As String
        Return v_factura_de_venta
    End Function

    Public Function getturno_entrega() As String
        Return v_turno_entrega
    End Function

    ''' <summary>
    ''' Returns True when at least one note points at this transport. SELECT * is used only to test
    ''' whether the result is empty.
    ''' </summary>
    Public Function existeTransporte_en_Remitos_Ventas(ByVal idT As Long) As Boolean
        Dim ok As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query += "FROM Remitos_Ventas "
        query += "WHERE (fk_id_transporte = " & idT & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio = True Then
            ok = False
        Else
            ok = True
        End If

        conPostgreSQL.closeConection()

        Return ok
    End Function

    ''' <summary>
    ''' Same emptiness test as the transport check, keyed on the client.
    ''' </summary>
    Public Function existeCliente_en_Remitos_Ventas(ByVal idCliente As Long) As Boolean
        Dim ok As Boolean

        conPostgreSQL = New clsConectarPostgreSQL

        conPostgreSQL.openConection("")

        query = "SELECT * "
        query += "FROM Remitos_Ventas "
        query += "WHERE (fk_id_cliente = " & idCliente & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio = True Then
            ok = False
        Else
            ok = True
        End If

        conPostgreSQL.closeConection()

        Return ok
    End Function

    ''' <summary>
    ''' Returns True when the branch and number pair is already used.
    ''' </summary>
    Public Function existeRemito_Venta(ByVal nro_suc As Long, _
                                   ByVal nro As Long) As Boolean
        Dim ok As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT rv.id_remito_venta "
        query += "FROM Remitos_Ventas AS rv "
        query += "WHERE (rv.nro_remito_venta = " & nro & ") "
        query += "AND (rv.nro_suc_remito_venta = " & nro_suc & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio = True Then
            ok = False

        Else
            ' On a match it leaves an error text and the clashing row's id in the object, readable
            ' through getMensajedeError and getid_remito_venta.
            MensajedeError = "El remito con este número ya ha sido cargado !"
            v_id_remito_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_remito_venta"))

            ok = True
        End If

        conPostgreSQL.closeConection()

        Return ok
    End Function

    ''' <summary>
    ''' Finds a note in this branch whose number is still NULL, as stored by the save methods when
    ''' the number is zero. On a match it puts that row's id in v_id_remito_venta.
    ''' </summary>
    Public Function existeRemitoNoImpreso(ByVal nroSucFiscal As Integer) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Dim ok As Boolean

        query = "SELECT "
        query += "* "
        query += "FROM Remitos_Ventas AS rv "
        query += "WHERE rv.nro_remito_venta IS NULL "
        query += "AND rv.nro_suc_remito_venta = " & nroSucFiscal & " "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio = True Then
            ok = False
        Else
            v_id_remito_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_remito_venta"))

            ok = True
        End If
        conPostgreSQL.closeConection()

        Return ok
    End Function

    ''' <summary>
    ''' Same duplicate check as existeRemito_Venta, used when editing.
    ''' </summary>
    Public Function existeRemito_Venta_Actualizar(ByVal nro_suc As Long, _
                                   ByVal nro As Long, _
                                   ByVal idRemitoVenta As Long) As Boolean
        Dim ok As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT rv.id_remito_venta "
        query += "FROM Remitos_Ventas AS rv "
        query += "WHERE (rv.nro_remito_venta = " & nro & ") "
        query += "AND (rv.nro_suc_remito_venta = " & nro_suc & ") "
        ' Excluding the note's own id lets a note keep its number; for example id 7 with branch 1
        ' and number 100 only clashes with another row holding branch 1 and number 100.
        query += "AND (rv.id_remito_venta <> " & idRemitoVenta & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio = True Then
            ok = False

        Else
            MensajedeError = "El remito con este número ya ha sido cargado !"
            v_id_remito_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_remito_venta"))

            ok = True
        End If

        conPostgreSQL.closeConection()

        Return ok
    End Function

    ''' <summary>
    ''' Allows cancelling only while the state is PENDIENTE.
    ''' </summary>
    Public Function esPosible_Anular_Remito_Venta(ByVal idRemitoVenta As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Dim ok As Boolean

        query = "SELECT * "
        query += "FROM Remitos_Ventas AS rv "
        query += "WHERE (rv.id_remito_venta = " & idRemitoVenta & ") "
        query += "AND (rv.estado_remito_venta = 'PENDIENTE') "

        conPostgreSQL.consultas(query)

        ' An empty result covers both an unknown id and any state other than PENDIENTE, and both
        ' cases give False with the same message.
        If conPostgreSQL.estaVacio() Then
            ok = False
            MensajedeError = "El remito de venta con este número ya ha sido anulado.!"
        Else
            ok = True
        End If

        conPostgreSQL.closeConection()

        Return ok
    End Function

    ''' <summary>
    ''' Deletes by primary key and returns the result of eliminacion.
    ''' </summary>
    Public Function eliminarRemito_Venta(ByVal id_remito_venta As Long) As Boolean
        Dim ok As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query += "FROM Remitos_Ventas "
        query += "WHERE (id_remito_venta = " & id_remito_venta & ") "

        ok = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()

        Return ok
    End Function

    ''' <summary>
    ''' Returns the highest number used in a branch. MAX skips NULL numbers, so unnumbered notes do
    ''' not count; rows numbered 10 and 11 plus one NULL give 11. If the branch has no numbered
    ''' rows, MAX yields NULL, and the value then depends on obtenerNumeroNoNulo.
    ''' </summary>
    Public Function getMayor_Nro_Remito(ByVal nro_suc As Long) As Long
        Dim nroRemitoVenta As Long = 0

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query += "MAX(rv.nro_remito_venta) AS nroRemitoVenta "
        query += "FROM Remitos_Ventas AS rv "
        query += "WHERE (rv.nro_suc_remito_venta = " & nro_suc & ") "

        conPostgreSQL.consultas(query)

        nroRemitoVenta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("nroRemitoVenta"))

        conPostgreSQL.closeConection()

        Return nroRemitoVenta
    End Function

    ''' <summary>
    ''' Returns True when any note references this operator.
    ''' </summary>
    Public Function existeOperario_en_RemitosVentas(ByVal idOperario As Long) As Boolean
        Dim ok As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query += "FROM Remitos_Ventas "
        query += "WHERE fk_id_operario = " & idOperario & " "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio = True Then
            ok = False
        Else
            ok = True
        End If

        conPostgreSQL.closeConection()

        Return ok
    End Function

    ''' <summary>
    ''' Returns True when any note references this deposit.
    ''' </summary>
    Public Function existeDeposito_en_Remitos_Ventas(ByVal idDeposito As Long) As Boolean
        Dim ok As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query += "FROM Remitos_Ventas "
        query += "WHERE (fk_id_producto_deposito = " & idDeposito & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio = True Then
            ok = False
        Else
            ok = True
        End If

        conPostgreSQL.closeConection()

        Return ok
    End Function
End Class
