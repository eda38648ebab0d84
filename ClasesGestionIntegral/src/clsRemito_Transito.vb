' Keeps one Remitos_Transito record in string fields and moves it to and from PostgreSQL through
' clsConectarPostgreSQL. Callers either fill the fields with the set methods and then call
' guardarRemito_Transito or actualizarRemitoTransito, or load a row by id with getRemito_Transito
' and read it back through the get methods. Each database method creates a new connection object,
' opens it, builds its SQL by concatenation into the shared query field, runs the statement and
' closes the connection. The existe methods report whether any row matches, and the two number
' checks also leave the found id and an error message in the object's state.
Imports ClasesConexionGestionIntegral

Public Class clsRemito_Transito

    ''' <summary>
    ''' Every field read back from a query goes through obtenerNumeroNoNulo or obtenerValorNoNulo on
    ''' this helper.
    ''' </summary>
    Dim util As New clsUtilidades

    ''' <summary>
    ''' Only the two duplicate-number checks assign this. It is Nothing until the first assignment
    ''' and keeps its text until limpiarMensajedeError runs, so a later check that finds nothing
    ''' does not clear it.
    ''' </summary>
    Dim MensajedeError As String
    ''' <summary>
    ''' Each database method starts this with a plain assignment, so no earlier statement carries
    ''' over into the next one.
    ''' </summary>
    Dim query As String

    ''' <summary>
    ''' Every record value is held as text and converted only when SQL is built: CLng for ids and
    ''' numbers, CBool for the two flags, and CDbl for the declared value and package count. A field
    ''' that is empty or non-numeric at that point makes the conversion throw before any SQL runs.
    ''' </summary>
    Dim v_id_remito_transito As String
    Dim v_fec_remito_transito As String
    Dim v_nro_suc_remito_transito As String
    Dim v_nro_remito_transito As String
    Dim v_obs_remito_transito As String
    Dim v_des_destinatario_remito_transito As String
    Dim v_dir_destinatario_remito_transito As String
    Dim v_sit_iva_destinatario_remito_transito As String
    Dim v_doc_destinatario_remito_transito As String
    ''' <summary>
    ''' This is the only optional reference. Empty text is written as SQL null on both insert and
    ''' update.
    ''' </summary>
    Dim v_fk_id_transporte As String
    ''' <summary>
    ''' The four descriptive values v_des_transporte, v_tel_transporte, v_des_operario and
    ''' v_des_producto_deposito are filled only by getRemito_Transito from other tables. No setter
    ''' writes them and they are never saved. nuevoRemito_Transito does not clear them, so they keep
    ''' the values from the last load.
    ''' </summary>
    Dim v_des_transporte As String
    Dim v_tel_transporte As String
    Dim v_fk_id_operario As String
    Dim v_des_operario As String
    Dim v_fk_id_producto_deposito As String
    Dim v_des_producto_deposito As String

    Dim v_valor_declarado As String
    Dim v_cantidad_bultos As String


    Dim v_orden_compra_remito_transito As String
    Dim v_factura_de_venta As String
    Dim v_tipo_bulto_remito_transito As String

    Dim v_stock As String
    Dim v_es_ingreso As String

    ''' <summary>
    ''' Doubles each single quote so the text stays one SQL string literal; for example it's becomes
    ''' it''s, which PostgreSQL stores as it's.
    ''' </summary>
    Private Function textoSQL(ByVal valor As String) As String
        textoSQL = Replace(valor, "'", "''")
    End Function

    ''' <summary>
    ''' Resets the saved fields to empty text before a new record is filled. CLng, CBool and CDbl
    ''' throw on empty strings, so every numeric and flag field except fk_id_transporte must be set
    ''' before guardarRemito_Transito; text fields may stay empty.
    ''' </summary>
    Public Sub nuevoRemito_Transito()
        v_id_remito_transito = ""
        v_fec_remito_transito = ""
        v_nro_suc_remito_transito = ""
        v_nro_remito_transito = ""
        v_dir_destinatario_remito_transito = ""
        v_des_destinatario_remito_transito = ""
        v_obs_remito_transito = ""
        v_fk_id_producto_deposito = ""
        v_fk_id_transporte = ""
        v_valor_declarado = ""
        v_cantidad_bultos = ""
        v_orden_compra_remito_transito = ""
        v_fk_id_operario = ""
        v_tipo_bulto_remito_transito = ""
        v_stock = ""
        v_factura_de_venta = ""
        v_es_ingreso = ""

        v_sit_iva_destinatario_remito_transito = ""
        v_doc_destinatario_remito_transito = ""
        
    End Sub
    ''' <summary>
    ''' Inserts a new row from the current fields and returns whatever insercion reports. The new id
    ''' is not read back, so v_id_remito_transito keeps its previous value.
    ''' </summary>
    Public Function guardarRemito_Transito() As Boolean

        conPostgreSQL = New clsConectarPostgreSQL

        ' The column list and the VALUES list match by position, so adding or moving a column
        ' means changing both lists in the same order.
        query = "INSERT INTO Remitos_Transito "
        query = query & "(fec_remito_transito, "
        query = query & "nro_remito_transito, "
        query = query & "nro_suc_remito_transito, "
        query = query & "obs_remito_transito, "
        query = query & "des_destinatario_remito_transito, "
        query = query & "dir_destinatario_remito_transito, "
        query = query & "sit_iva_destinatario_remito_transito, "
        query = query & "doc_destinatario_remito_transito, "
        query = query & "stock, "
        query = query & "tipo_bulto_remito_transito, "
        query = query & "orden_compra_remito_transito, "
        query = query & "factura_de_venta, "
        query = query & "fk_id_producto_deposito, "
        query = query & "fk_id_transporte, "
        query = query & "valor_declarado, "
        query = query & "cantidad_bultos, "
        query = query & "es_ingreso, "
        query = query & "fk_id_operario) "
        ' The date goes in as a quoted literal that setfec_remito_transito has already
        ' reformatted.
        query = query & "VALUES ('" & v_fec_remito_transito & "', "
        query = query & CLng(v_nro_remito_transito) & ", "
        query = query & CLng(v_nro_suc_remito_transito) & ", "
        query = query & "'" & textoSQL(v_obs_remito_transito) & "', "
        query = query & "'" & textoSQL(v_des_destinatario_remito_transito) & "', "
        query = query & "'" & textoSQL(v_dir_destinatario_remito_transito) & "', "
        query = query & "'" & textoSQL(v_sit_iva_destinatario_remito_transito) & "', "
        query = query & "'" & textoSQL(v_doc_destinatario_remito_transito) & "', "
        ' Concatenating a Boolean produces True or False, and PostgreSQL accepts either as a
        ' boolean literal regardless of case.
        query = query & CBool(v_stock) & ", "
        query = query & "'" & textoSQL(v_tipo_bulto_remito_transito) & "', "
        query = query & "'" & textoSQL(v_orden_compra_remito_transito) & "', "
        query = query & "'" & textoSQL(v_factura_de_venta) & "', "
        query = query & CLng(v_fk_id_producto_deposito) & ", "

        ' Only an exactly empty string counts as no transport; any other non-numeric text makes
        ' CLng throw.
        If v_fk_id_transporte <> "" Then
            query = query & CLng(v_fk_id_transporte) & ", "
        Else
            query = query & "null, "
        End If

        ' CDbl parses with the current culture, and InvariantCulture output uses a dot, so the SQL
        ' gets a plain number. In a culture that uses a comma for decimals, 1234,5 becomes 1234.5.
        query = query & CDbl(v_valor_declarado).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & CDbl(v_cantidad_bultos).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & CBool(v_es_ingreso) & ", "
        query = query & CLng(v_fk_id_operario) & ") "

        ' The connection is opened only after the whole statement is built, so a conversion error
        ' above throws before anything is opened.
        conPostgreSQL.openConection("")
        guardarRemito_Transito = conPostgreSQL.insercion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Returns Nothing before any duplicate has been found, and an empty string after
    ''' limpiarMensajedeError.
    ''' </summary>
    Public Function getMensajedeError() As String
        getMensajedeError = MensajedeError
    End Function
    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub
    ''' <summary>
    ''' These setters store the text unchanged; the only validation is the conversion that happens
    ''' when SQL is built.
    ''' </summary>
    Public Sub setfk_id_producto_deposito(ByVal fk_id_producto_deposito As String)
        v_fk_id_producto_deposito = fk_id_producto_deposito
    End Sub
    Public Sub setnro_suc_remito_transito(ByVal nro_suc_remito_transito As String)
        v_nro_suc_remito_transito = nro_suc_remito_transito
    End Sub
    Public Sub setnro_remito_transito(ByVal nro_remito_transito As String)
        v_nro_remito_transito = nro_remito_transito
    End Sub
    Public Sub setobs_remito_transito(ByVal obs_remito_transito As String)
        v_obs_remito_transito = obs_remito_transito
    End Sub

    ''' <summary>
    ''' Unlike the other setters, this one parses immediately. CDate reads the text in the current
    ''' culture and Format rewrites it as yyyy-MM-dd HH:mm:ss, a form PostgreSQL reads whatever the
    ''' client culture is. Text that CDate cannot parse throws here.
    ''' </summary>
    Public Sub setfec_remito_transito(ByVal fec_remito_transito As String)
        v_fec_remito_transito = Format(CDate(fec_remito_transito), "yyyy-MM-dd HH:mm:ss")
    End Sub

    Public Sub setdir_destinatario_remito_transito(ByVal dir_destinatario_remito_transito As String)
        v_dir_destinatario_remito_transito = dir_destinatario_remito_transito
    End Sub
    Public Sub setdes_destinatario_remito_transito(ByVal des_destinatario_remito_transito As String)
        v_des_destinatario_remito_transito = des_destinatario_remito_transito
    End Sub

    Public Sub setdoc_destinatario_remito_transito(ByVal doc_destinatario_remito_transito As String)
        v_doc_destinatario_remito_transito = doc_destinatario_remito_transito
    End Sub
    Public Sub setsit_iva_destinatario_remito_transito(ByVal sit_iva_destinatario_remito_transito As String)
        v_sit_iva_destinatario_remito_transito = sit_iva_destinatario_remito_transito
    End Sub
    Public Sub setstock(ByVal stock As String)
        v_stock = stock
    End Sub

    Public Sub setvalor_declarado(ByVal valor_declarado As String)
        v_valor_declarado = valor_declarado
    End Sub
    Public Sub setcantidad_bultos(ByVal cantidad_bultos As String)
        v_cantidad_bultos = cantidad_bultos
    End Sub

    Public Sub setfk_id_transporte(ByVal fk_id_transporte As String)
        v_fk_id_transporte = fk_id_transporte
    End Sub
    Public Sub setfk_id_operario(ByVal fk_id_operario As String)
        v_fk_id_operario = fk_id_operario
    End Sub

    Public Sub setorden_compra_remito_transito(ByVal orden_compra_remito_transito As String)
        v_orden_compra_remito_transito = orden_compra_remito_transito
    End Sub
    Public Sub settipo_bulto_remito_transito(ByVal tipo_bulto_remito_transito As String)
        v_tipo_bulto_remito_transito = tipo_bulto_remito_transito
    End Sub
    Public Sub setfactura_de_venta(ByVal factura_de_venta As String)
        v_factura_de_venta = factura_de_venta
    End Sub
    Public Sub setes_ingreso(ByVal es_ingreso As String)
        v_es_ingreso = es_ingreso
    End Sub


    ''' <summary>
    ''' Overwrites the editable columns of the row whose id is idRV, using the same conversions and
    ''' the same transport null rule as guardarRemito_Transito. fk_id_operario is not in the SET
    ''' list, so the operator stays as inserted. The result is whatever actualizacion reports,
    ''' including when no row has that id.
    ''' </summary>
    Public Function actualizarRemitoTransito(ByVal idRV As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL

        query = "UPDATE Remitos_Transito "
        query = query & "SET nro_remito_transito = " & CLng(v_nro_remito_transito) & ", "
        query = query & "nro_suc_remito_transito = " & CLng(v_nro_suc_remito_transito) & ", "
        query = query & "fec_remito_transito = '" & v_fec_remito_transito & "', "
        query = query & "obs_remito_transito = '" & textoSQL(v_obs_remito_transito) & "', "
        query = query & "des_destinatario_remito_transito = '" & textoSQL(v_des_destinatario_remito_transito) & "', "
        query = query & "dir_destinatario_remito_transito = '" & textoSQL(v_dir_destinatario_remito_transito) & "', "
        query = query & "doc_destinatario_remito_transito = '" & textoSQL(v_doc_destinatario_remito_transito) & "', "
        query = query & "sit_iva_destinatario_remito_transito = '" & textoSQL(v_sit_iva_destinatario_remito_transito) & "', "

        query = query & "tipo_bulto_remito_transito = '" & textoSQL(v_tipo_bulto_remito_transito) & "', "
        query = query & "factura_de_venta = '" & textoSQL(v_factura_de_venta) & "', "
        query = query & "orden_compra_remito_transito = '" & textoSQL(v_orden_compra_remito_transito) & "', "
        query = query & "fk_id_producto_deposito = " & CLng(v_fk_id_producto_deposito) & ", "
        query = query & "es_ingreso = " & CBool(v_es_ingreso) & ", "

        If v_fk_id_transporte <> "" Then
            query = query & "fk_id_transporte = " & CLng(v_fk_id_transporte) & ", "
        Else
            query = query & "fk_id_transporte = null, "
        End If

        query = query & "stock = " & CBool(v_stock) & ", "

        query = query & "valor_declarado = " & CDbl(v_valor_declarado).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        ' The last assignment ends with a space rather than a comma because WHERE follows
        ' directly.
        query = query & "cantidad_bultos = " & CDbl(v_cantidad_bultos).ToString(System.Globalization.CultureInfo.InvariantCulture) & " "

        query = query & "WHERE (id_remito_transito = " & idRV & ")"

        conPostgreSQL.openConection("")
        actualizarRemitoTransito = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()

    End Function
    ''' <summary>
    ''' Changes only the branch and number of one row. It opens the connection before building the
    ''' query and discards the result of actualizacion, so callers get no success value.
    ''' </summary>
    Public Sub actualizarNumero_Remito_Transito(ByVal id_remito_transito As Long, ByVal nro_suc As Long, ByVal nro As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE Remitos_Transito "
        query = query & "SET nro_remito_transito = " & nro & ", "
        query = query & "nro_suc_remito_transito = " & nro_suc & " "
        query = query & "WHERE (id_remito_transito = " & id_remito_transito & ")"

        conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()

    End Sub

    ''' <summary>
    ''' Loads one row into the fields. Operarios and Productos_Depositos are inner-joined, so a
    ''' record whose operator or product row is absent returns nothing. The transport name and phone
    ''' come from scalar subqueries, which give null when fk_id_transporte is null.
    ''' </summary>
    Public Sub getRemito_Transito(ByVal id_remito_transito As Long)

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query = query & "rt.id_remito_transito, "
        query = query & "rt.fec_remito_transito, "
        query = query & "rt.nro_remito_transito, "
        query = query & "rt.nro_suc_remito_transito, "
        query = query & "rt.obs_remito_transito, "
        query = query & "rt.des_destinatario_remito_transito, "
        query = query & "rt.dir_destinatario_remito_transito, "
        query = query & "rt.doc_destinatario_remito_transito, "
        query = query & "rt.sit_iva_destinatario_remito_transito, "
        query = query & "rt.factura_de_venta, "
        query = query & "rt.stock, "
        query = query & "rt.es_ingreso, "

        query = query & "rt.fk_id_producto_deposito, "
        query = query & "pd.des_producto_deposito, "

        query = query & "rt.orden_compra_remito_transito, "

        query = query & "rt.fk_id_transporte, "
        query = query & "rt.fk_id_operario, "
        query = query & "o.des_operario, "

        query = query & "(SELECT t.des_transporte "
        query = query & "FROM Transportes AS t "
        query = query & "WHERE t.id_transporte = rt.fk_id_transporte) "
        query = query & "AS des_transporte, "

        query = query & "(SELECT t.tel_transporte "
        query = query & "FROM Transportes AS t "
        query = query & "WHERE t.id_transporte = rt.fk_id_transporte) "
        query = query & "AS tel_transporte, "

        query = query & "rt.valor_declarado, "
        query = query & "rt.tipo_bulto_remito_transito, "

        query = query & "rt.cantidad_bultos "
        query = query & "FROM Remitos_Transito AS rt, "
        query = query & "Operarios AS o, "
        query = query & "Productos_Depositos AS pd "
        query = query & "WHERE rt.fk_id_producto_deposito = pd.id_producto_deposito "
        query = query & "AND rt.fk_id_operario = o.id_operario "
        query = query & "AND rt.id_remito_transito = " & id_remito_transito & " "

        ' The fields below are read after closeConection, relying on the result the connection
        ' object kept from consultas.
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        ' Only the id, branch and number go through obtenerNumeroNoNulo; foreign keys, amounts,
        ' flags and text go through obtenerValorNoNulo. All of them are stored as strings, like
        ' values passed to the setters.
        v_id_remito_transito = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_remito_transito"))
        v_fec_remito_transito = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_remito_transito"))
        v_nro_suc_remito_transito = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("nro_suc_remito_transito"))
        v_nro_remito_transito = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("nro_remito_transito"))
        v_obs_remito_transito = util.obtenerValorNoNulo(conPostgreSQL.getCampo("obs_remito_transito"))
        v_orden_compra_remito_transito = util.obtenerValorNoNulo(conPostgreSQL.getCampo("orden_compra_remito_transito"))
        v_dir_destinatario_remito_transito = util.obtenerValorNoNulo(conPostgreSQL.getCampo("dir_destinatario_remito_transito"))
        v_des_destinatario_remito_transito = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_destinatario_remito_transito"))
        v_doc_destinatario_remito_transito = util.obtenerValorNoNulo(conPostgreSQL.getCampo("doc_destinatario_remito_transito"))
        v_sit_iva_destinatario_remito_transito = util.obtenerValorNoNulo(conPostgreSQL.getCampo("sit_iva_destinatario_remito_transito"))
        v_cantidad_bultos = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cantidad_bultos"))
 
        v_fk_id_transporte = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_transporte"))
        v_des_transporte = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_transporte"))
        v_tel_transporte = util.obtenerValorNoNulo(conPostgreSQL.getCampo("tel_transporte"))
        v_valor_declarado = util.obtenerValorNoNulo(conPostgreSQL.getCampo("valor_declarado"))
        v_tipo_bulto_remito_transito = util.obtenerValorNoNulo(conPostgreSQL.getCampo("tipo_bulto_remito_transito"))
 
        v_fk_id_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_operario"))
        v_des_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_operario"))

        v_stock = util.obtenerValorNoNulo(conPostgreSQL.getCampo("stock"))
        v_es_ingreso = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_ingreso"))
        v_factura_de_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("factura_de_venta"))

        v_fk_id_producto_deposito = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto_deposito"))
        v_des_producto_deposito = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto_deposito"))

    End Sub

    ''' <summary>
    ''' This getter and the next two return Long from string fields by implicit conversion, so they
    ''' throw while the field is empty, for example after nuevoRemito_Transito.
    ''' </summary>
    Public Function getid_remito_transito() As Long
        getid_remito_transito = v_id_remito_transito
    End Function
    Public Function getnro_remito_transito() As Long
        getnro_remito_transito = v_nro_remito_transito
    End Function
    Public Function getnro_suc_remito_transito() As Long
        getnro_suc_remito_transito = v_nro_suc_remito_transito
    End Function
    Public Function getfec_remito_transito() As String
        getfec_remito_transito = v_fec_remito_transito
    End Function
    Public Function getobs_remito_transito() As String
        getobs_remito_transito = v_obs_remito_transito
    End Function

    Public Function getdir_destinatario_remito_transito() As String
        getdir_destinatario_remito_transito = v_dir_destinatario_remito_transito
    End Function

    Public Function getdes_destinatario_remito_transito() As String
        getdes_destinatario_remito_transito = v_des_destinatario_remito_transito
    End Function
    Public Function getdoc_destinatario_remito_transito() As String
        getdoc_destinatario_remito_transito = v_doc_destinatario_remito_transito
    End Function
    Public Function getsit_iva_destinatario_remito_transito() As String
        getsit_iva_destinatario_remito_transito = v_sit_iva_destinatario_remito_transito
    End Function

    Public Function getcantidad_bultos() As String
        getcantidad_bultos = v_cantidad_bultos
    End Function

    Public Function getdes_transporte() As String
        getdes_transporte = v_des_transporte
    End Function
    Public Function getfk_id_transporte() As String
        getfk_id_transporte = v_fk_id_transporte
    End Function
    Public Function gettel_transporte() As String
        gettel_transporte = v_tel_transporte
    End Function
    Public Function getvalor_declarado() As String
        getvalor_declarado = v_valor_declarado
    End Function

    Public Function getorden_compra_remito_transito() As String
        getorden_compra_remito_transito = v_orden_compra_remito_transito
    End Function
    Public Function gettipo_bulto_remito_transito() As String
        gettipo_bulto_remito_transito = v_tipo_bulto_remito_transito
    End Function
 
    Public Function getdes_operario() As String
        getdes_operario = v_des_operario
    End Function
    Public Function getstock() As String
        getstock = v_stock
    End Function
    Public Function getdes_producto_deposito() As String
        getdes_producto_deposito = v_des_producto_deposito
    End Function
    Public Function getfk_id_producto_deposito() As String
        getfk_id_producto_deposito = v_fk_id_producto_deposito
    End Function

    Public Function getfactura_de_venta() As String
        getfactura_de_venta = v_factura_de_venta
    End Function
    Public Function getes_ingreso() As String
        getes_ingreso = v_es_ingreso
    End Function



    ''' <summary>
    ''' Returns True when at least one row references transport idT. SELECT * is used only to test
    ''' whether the result is empty.
    ''' </summary>
    Public Function existeTransporte_en_Remitos_Transito(ByVal idT As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM Remitos_Transito "
        query = query & "WHERE (fk_id_transporte = " & idT & ") "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio() = True Then
            existeTransporte_en_Remitos_Transito = False
        Else
            existeTransporte_en_Remitos_Transito = True
        End If
        conPostgreSQL.closeConection()

    End Function


    ''' <summary>
    ''' Checks whether a branch and number pair is already in use. On a match it sets MensajedeError
    ''' and overwrites v_id_remito_transito with the matching row's id, so getid_remito_transito
    ''' then returns that row and not the record being filled.
    ''' </summary>
    Public Function existeRemito_Transito(ByVal nro_suc As Long, ByVal nro As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT rt.id_remito_transito "
        query = query & "FROM Remitos_Transito AS rt "
        query = query & "WHERE (rt.nro_remito_transito = " & nro & ") "
        query = query & "AND (rt.nro_suc_remito_transito = " & nro_suc & ") "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio() = True Then
            existeRemito_Transito = False
        Else
            MensajedeError = "El remito con este número ya ha sido cargado !"
            v_id_remito_transito = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_remito_transito"))
            existeRemito_Transito = True
        End If
        conPostgreSQL.closeConection()

    End Function


    ''' <summary>
    ''' Runs the same check for an edit, excluding idRemitoTransito so the row being edited does not
    ''' count as its own duplicate. For example, saving row 7 with branch 1 and number 100 unchanged
    ''' finds only row 7, which is excluded, so the method returns False. A match has the same side
    ''' effects as existeRemito_Transito.
    ''' </summary>
    Public Function existeRemito_Transito_Actualizar(ByVal nro_suc As Long, _
                                                     ByVal nro As Long, _
                                                     ByVal idRemitoTransito As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT rt.id_remito_transito "
        query = query & "FROM Remitos_Transito AS rt "
        query = query & "WHERE (rt.nro_remito_transito = " & nro & ") "
        query = query & "AND (rt.nro_suc_remito_transito = " & nro_suc & ") "
        query = query & "AND (rt.id_remito_transito <> " & idRemitoTransito & ") "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio() = True Then
            existeRemito_Transito_Actualizar = False
        Else
            MensajedeError = "El remito con este número ya ha sido cargado !"
            v_id_remito_transito = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_remito_transito"))
            existeRemito_Transito_Actualizar = True
        End If
        conPostgreSQL.closeConection()

    End Function


    ''' <summary>
    ''' Deletes by id and returns whatever eliminacion reports; no other table is touched here.
    ''' </summary>
    Public Function eliminarRemito_Transito(ByVal id_remito_transito As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM Remitos_Transito "
        query = query & "WHERE (id_remito_transito = " & id_remito_transito & ") "

        eliminarRemito_Transito = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

    End Function


    ''' <summary>
    ''' Returns the highest number used in a branch. MAX returns one row even when the branch has no
    ''' rows, and in that case the value passed to obtenerNumeroNoNulo is null. The alias is
    ''' double-quoted because PostgreSQL folds unquoted names to lowercase, while getCampo asks for
    ''' nroRemitoTransito with its capitals.
    ''' </summary>
    Public Function getMayor_Nro_Remito(ByVal nro_suc As Long) As Long

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query = query & "MAX(rt.nro_remito_transito) AS ""nroRemitoTransito"" "
        query = query & "FROM Remitos_Transito AS rt "
        query = query & "WHERE (rt.nro_suc_remito_transito = " & nro_suc & ") "

        conPostgreSQL.consultas(query)
        getMayor_Nro_Remito = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("nroRemitoTransito"))
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Runs the same presence test as existeTransporte_en_Remitos_Transito, for rows whose
    ''' fk_id_operario is idOperario.
    ''' </summary>
    Public Function existeOperario_en_RemitosTransito(ByVal idOperario As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM Remitos_Transito "
        query = query & "WHERE fk_id_operario = " & idOperario & " "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio() = True Then
            existeOperario_en_RemitosTransito = False
        Else
            existeOperario_en_RemitosTransito = True
        End If
        conPostgreSQL.closeConection()
    End Function


    ''' <summary>
    ''' Runs the same presence test, for rows whose fk_id_producto_deposito is idDeposito.
    ''' </summary>
    Public Function existeDeposito_en_Remitos_Transito(ByVal idDeposito As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM Remitos_Transito "
        query = query & "WHERE (fk_id_producto_deposito = " & idDeposito & ") "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio() = True Then
            existeDeposito_en_Remitos_Transito = False
        Else
            existeDeposito_en_Remitos_Transito = True
        End If
        conPostgreSQL.closeConection()
    End Function


End Class
