' Keeps one supplier purchase order in string fields and moves it to and from the
' Ordenes_de_Compras_Proveedores table through conPostgreSQL. Callers fill the fields with the set
' methods, or blank them first with nuevoOrden_de_Compra, and then call
' guardarOrden_de_Compra_Proveedor to insert or actualizarOrden_de_Compra_Proveedor to rewrite a
' given id. getOrden_de_Compra_Proveedor loads one order together with the names of its operator,
' transport, supplier, currency and purchase condition, and the get methods then return those
' values. Each database method assigns a new connection object, runs one statement and closes it.
' Numbers and ids stay as text until the SQL is built, and only then are they converted.
Imports ClasesConexionGestionIntegral

Public Class clsOrden_de_Compra_Proveedor
    ''' <summary>
    ''' Created in the constructor. Every column read in this class passes through its
    ''' obtenerNumeroNoNulo or obtenerValorNoNulo.
    ''' </summary>
    Dim util As clsUtilidades
    ''' <summary>
    ''' Only existeOCP sets this, when it finds a duplicate number. The message stays until
    ''' limpiarMensajedeError clears it.
    ''' </summary>
    Dim MensajedeError As String
    ''' <summary>
    ''' Holds the SQL of the last statement built. Each method rebuilds it from scratch.
    ''' </summary>
    Dim query As String
    ''' <summary>
    ''' Every order value is kept as a string. Dates are already formatted by their setters, and
    ''' numbers and ids are held as text that the save and update methods convert with CInt, CLng or
    ''' CDbl.
    ''' </summary>
    Dim v_id_orden_de_compra_proveedor As String
    Dim v_fec_orden_de_compra_proveedor As String
    Dim v_fec_ent_orden_de_compra_proveedor As String
    Dim v_estado_orden_de_compra_proveedor As String
    Dim v_nro_orden_de_compra_proveedor As String
    Dim v_fk_id_transporte As String
    Dim v_fk_id_operario As String
    Dim v_fk_id_proveedor As String
    Dim v_fk_id_condicion_compra As String
    Dim v_obs_orden_de_compra_proveedor As String
    Dim v_porc_desc_orden_de_compra_proveedor As String
    ''' <summary>
    ''' The description, supplier-name and mail fields are filled only by
    ''' getOrden_de_Compra_Proveedor from the joined tables. They are never written to the order
    ''' row.
    ''' </summary>
    Dim v_des_operario As String
    Dim v_raz_soc_proveedor As String
    Dim v_des_condicion_compra As String
    Dim v_des_transporte As String
    Dim v_fk_id_moneda As String
    Dim v_des_moneda As String
    Dim v_mail1_proveedor As String
    Dim v_mail2_proveedor As String
    Dim v_referencia_orden_de_compra_proveedor As String
    Dim v_destino_orden_de_compra_proveedor As String
    Dim v_lugar_entrega_orden_de_compra_proveedor As String
    Dim v_imp_moneda As String
    Dim v_nota_orden_de_compra_proveedor As String

    ''' <summary>
    ''' Order fields start as Nothing until a setter, nuevoOrden_de_Compra or a load assigns them.
    ''' </summary>
    Public Sub New()
        util = New clsUtilidades
    End Sub

	''' <summary>
	''' Blanks the fields that a new order is entered through. The supplier name, mails and
	''' description fields keep their values. CInt, CLng and CDbl throw InvalidCastException on an
	''' empty string, so every numeric field and id must be set again before saving.
	''' </summary>
	Public Sub nuevoOrden_de_Compra()
        v_nota_orden_de_compra_proveedor = ""
        v_destino_orden_de_compra_proveedor = ""
        v_porc_desc_orden_de_compra_proveedor = ""
        v_nro_orden_de_compra_proveedor = ""
        v_id_orden_de_compra_proveedor = ""
        v_fec_orden_de_compra_proveedor = ""
        v_fec_ent_orden_de_compra_proveedor = ""
        v_estado_orden_de_compra_proveedor = ""
        v_des_transporte = ""
        v_fk_id_proveedor = ""
        v_fk_id_condicion_compra = ""
        v_fk_id_transporte = ""
        v_obs_orden_de_compra_proveedor = ""
        v_fk_id_operario = ""
        v_fk_id_moneda = ""
        v_referencia_orden_de_compra_proveedor = ""
        v_lugar_entrega_orden_de_compra_proveedor = ""
        v_imp_moneda = ""
    End Sub

    ''' <summary>
    ''' Builds one INSERT from the current fields and returns the result of conPostgreSQL.insercion.
    ''' The id column is not in the list. Calling existeOCP afterwards with the same number loads
    ''' the stored row's id into this object.
    ''' </summary>
    Public Function guardarOrden_de_Compra_Proveedor() As Boolean
        query = "INSERT INTO Ordenes_de_Compras_Proveedores "
        query &= "(fec_orden_de_compra_proveedor, "
        query &= "fec_ent_orden_de_compra_proveedor, "
        query &= "nro_orden_de_compra_proveedor, "
        query &= "porc_desc_orden_de_compra_proveedor, "
        query &= "estado_orden_de_compra_proveedor, "
        query &= "obs_orden_de_compra_proveedor, "
        query &= "referencia_orden_de_compra_proveedor, "
        query &= "destino_orden_de_compra_proveedor, "
        query &= "nota_orden_de_compra_proveedor, "
        query &= "lugar_entrega_orden_de_compra_proveedor, "
        query &= "imp_moneda, "
        query &= "fk_id_moneda, "
        query &= "fk_id_operario, "
        query &= "fk_id_transporte, "
        query &= "fk_id_proveedor, "
        query &= "fk_id_condicion_compra) "
        ' Dates go in quoted and unescaped, exactly as the date setters formatted them.
        query &= "VALUES ('" & v_fec_orden_de_compra_proveedor & "', "
        query &= "'" & v_fec_ent_orden_de_compra_proveedor & "', "
        ' CInt throws on an empty or non-numeric number, and that happens before any connection is
        ' opened.
        query &= CInt(v_nro_orden_de_compra_proveedor) & ", "
        ' InvariantCulture writes a dot as the decimal separator whatever the regional settings
        ' are. For example, under a comma-decimal culture CDbl reads "12,5" as 12.5, and it is
        ' written as 12.5, not as 12,5, which would split into two SQL values.
        query &= CDbl(v_porc_desc_orden_de_compra_proveedor).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        ' Single quotes are doubled so the literal ends in the right place. For example, it's
        ' becomes it''s and is stored as it's.
        query &= "'" & Replace(v_estado_orden_de_compra_proveedor, "'", "''") & "', "
        query &= "'" & Replace(v_obs_orden_de_compra_proveedor, "'", "''") & "', "
        query &= "'" & Replace(v_referencia_orden_de_compra_proveedor, "'", "''") & "', "
        query &= "'" & Replace(v_destino_orden_de_compra_proveedor, "'", "''") & "', "
        query &= "'" & Replace(v_nota_orden_de_compra_proveedor, "'", "''") & "', "
        query &= "'" & Replace(v_lugar_entrega_orden_de_compra_proveedor, "'", "''") & "', "
        query &= CDbl(v_imp_moneda).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        ' Foreign keys go through CLng, so each one must hold a whole number. An empty id throws
        ' instead of storing null.
        query &= CLng(v_fk_id_moneda) & ", "
        query &= CLng(v_fk_id_operario) & ", "
        query &= CLng(v_fk_id_transporte) & ", "
        query &= CLng(v_fk_id_proveedor) & ", "
        query &= CLng(v_fk_id_condicion_compra) & ") "
        ' The connection is opened only after the whole statement is built, so a conversion error
        ' never reaches openConection.
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        guardarOrden_de_Compra_Proveedor = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Rewrites every editable column of the row with id idOCP from the current fields and returns
    ''' the result of conPostgreSQL.actualizacion. The order number is not in the SET list, so it
    ''' keeps its stored value. Quoting and number conversion follow the same rules as the insert.
    ''' </summary>
    Public Function actualizarOrden_de_Compra_Proveedor(ByVal idOCP As Long) As Boolean
        query = "UPDATE Ordenes_de_Compras_Proveedores "
        query &= "SET fec_orden_de_compra_proveedor = '" & v_fec_orden_de_compra_proveedor & "', "
        query &= "fec_ent_orden_de_compra_proveedor = '" & v_fec_ent_orden_de_compra_proveedor & "', "
        query &= "porc_desc_orden_de_compra_proveedor = " & CDbl(v_porc_desc_orden_de_compra_proveedor).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= "obs_orden_de_compra_proveedor = '" & Replace(v_obs_orden_de_compra_proveedor, "'", "''") & "', "
        query &= "estado_orden_de_compra_proveedor = '" & Replace(v_estado_orden_de_compra_proveedor, "'", "''") & "', "
        query &= "lugar_entrega_orden_de_compra_proveedor = '" & Replace(v_lugar_entrega_orden_de_compra_proveedor, "'", "''") & "', "
        query &= "referencia_orden_de_compra_proveedor = '" & Replace(v_referencia_orden_de_compra_proveedor, "'", "''") & "', "
        query &= "destino_orden_de_compra_proveedor = '" & Replace(v_destino_orden_de_compra_proveedor, "'", "''") & "', "
        query &= "nota_orden_de_compra_proveedor = '" & Replace(v_nota_orden_de_compra_proveedor, "'", "''") & "', "
        query &= "imp_moneda = " & CDbl(v_imp_moneda).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= "fk_id_operario = " & CLng(v_fk_id_operario) & ", "
        query &= "fk_id_moneda = " & CLng(v_fk_id_moneda) & ", "
        query &= "fk_id_transporte = " & CLng(v_fk_id_transporte) & ", "
        query &= "fk_id_proveedor = " & CLng(v_fk_id_proveedor) & ", "
        query &= "fk_id_condicion_compra  = " & CLng(v_fk_id_condicion_compra) & " "
        query &= "WHERE (id_orden_de_compra_proveedor = " & idOCP & ")"
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        actualizarOrden_de_Compra_Proveedor = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Changes only the state column of the row. v_estado is not updated, so this object can differ
    ''' from the row until the order is loaded again.
    ''' </summary>
    Public Function actualizarEstadoOrden_de_Compra_Proveedor(ByVal idOCP As Long, ByVal strEstado As String) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "UPDATE Ordenes_de_Compras_Proveedores "
        query &= "SET estado_orden_de_compra_proveedor = '" & Replace(strEstado, "'", "''") & "' "
        query &= "WHERE (id_orden_de_compra_proveedor = " & idOCP & ")"
        actualizarEstadoOrden_de_Compra_Proveedor = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns the highest order number stored. MAX yields NULL on an empty table, and the value
    ''' goes through util.obtenerNumeroNoNulo before it becomes a Long.
    ''' </summary>
    Public Function getMayor_Nro_OCP() As Long
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' The doubled quotes produce the quoted alias "Nro". PostgreSQL keeps the case of quoted
        ' names, so the alias matches the getCampo("Nro") lookup.
        query = "SELECT MAX(nro_orden_de_compra_proveedor) AS ""Nro"" "
        query &= "FROM Ordenes_de_Compras_Proveedores "
        conPostgreSQL.consultas(query)
        ' The field is read before closeConection here.
        getMayor_Nro_OCP = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Nro"))
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Nothing until existeOCP sets it, and empty after limpiarMensajedeError.
    ''' </summary>
    Public Function getMensajedeError() As String
        getMensajedeError = MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setfk_id_moneda(ByVal fk_id_moneda As String)
        v_fk_id_moneda = fk_id_moneda
    End Sub

    Public Sub setfk_id_operario(ByVal fk_id_operario As String)
        v_fk_id_operario = fk_id_operario
    End Sub

    Public Sub setestado_orden_de_compra_proveedor(ByVal strEstado As String)
        v_estado_orden_de_compra_proveedor = strEstado
    End Sub

    Public Sub setobs_orden_de_compra_proveedor(ByVal obs_orden_de_compra_proveedor As String)
        v_obs_orden_de_compra_proveedor = obs_orden_de_compra_proveedor
    End Sub
    ''' <summary>
    ''' CDate parses the text under the current culture, and the value is stored with date and time
    ''' as yyyy-MM-dd HH:mm:ss, the text the insert and update quote. Text that cannot be parsed
    ''' throws here, not at save time.
    ''' </summary>
    Public Sub setfec_orden_de_compra_proveedor(ByVal fec_orden_de_compra_proveedor As String)
        v_fec_orden_de_compra_proveedor = Format(CDate(fec_orden_de_compra_proveedor), "yyyy-MM-dd HH:mm:ss")
    End Sub

    ''' <summary>
    ''' Works like the order-date setter but keeps only yyyy-MM-dd, so any time of day in the input
    ''' is dropped.
    ''' </summary>
    Public Sub setfec_ent_orden_de_compra_proveedor(ByVal fec_ent_orden_de_compra_proveedor As String)
        v_fec_ent_orden_de_compra_proveedor = Format(CDate(fec_ent_orden_de_compra_proveedor), "yyyy-MM-dd")
    End Sub

    Public Sub setfk_id_transporte(ByVal fk_id_transporte As String)
        v_fk_id_transporte = fk_id_transporte
    End Sub

    ''' <summary>
    ''' Stored exactly as given. It is converted with CInt only when the insert is built.
    ''' </summary>
    Public Sub setnro_orden_de_compra_proveedor(ByVal nro_orden_de_compra_proveedor As String)
        v_nro_orden_de_compra_proveedor = nro_orden_de_compra_proveedor
    End Sub

    Public Sub setdestino_orden_de_compra_proveedor(ByVal destino_orden_de_compra_proveedor As String)
        v_destino_orden_de_compra_proveedor = destino_orden_de_compra_proveedor
    End Sub

    Public Sub setnota_orden_de_compra_proveedor(ByVal nota_orden_de_compra_proveedor As String)
        v_nota_orden_de_compra_proveedor = nota_orden_de_compra_proveedor
    End Sub

    Public Sub setfk_id_condicion_compra(ByVal fk_id_condicion_compra As String)
        v_fk_id_condicion_compra = fk_id_condicion_compra
    End Sub

    Public Sub setfk_id_proveedor(ByVal fk_id_proveedor As String)
        v_fk_id_proveedor = fk_id_proveedor
    End Sub

    ''' <summary>
    ''' Expects text in the current culture's number format. Save and update parse it with CDbl and
    ''' write it with a dot.
    ''' </summary>
    Public Sub setporc_desc_orden_de_compra_proveedor(ByVal porc_desc_orden_de_compra_proveedor As String)
        v_porc_desc_orden_de_compra_proveedor = porc_desc_orden_de_compra_proveedor
    End Sub

    Public Sub setimp_moneda(ByVal imp_moneda As String)
        v_imp_moneda = imp_moneda
    End Sub

    Public Sub setlugar_entrega_orden_de_compra_proveedor(ByVal lugar_entrega_orden_de_compra_proveedor As String)
        v_lugar_entrega_orden_de_compra_proveedor = lugar_entrega_orden_de_compra_proveedor
    End Sub

    Public Sub setreferencia_orden_de_compra_proveedor(ByVal referencia_orden_de_compra_proveedor As String)
        v_referencia_orden_de_compra_proveedor = referencia_orden_de_compra_proveedor
    End Sub

   
    ''' <summary>
    ''' Loads the order with the given id. The joins to operator, transport, supplier, currency and
    ''' purchase condition are equality conditions in the WHERE clause, so an order lacking any one
    ''' of these links returns no row.
    ''' </summary>
    Public Sub getOrden_de_Compra_Proveedor(ByVal id_orden_de_compra_proveedor As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT "
        query &= "oc.id_orden_de_compra_proveedor, "
        query &= "oc.fec_orden_de_compra_proveedor, "
        query &= "oc.fec_ent_orden_de_compra_proveedor, "
        query &= "oc.nro_orden_de_compra_proveedor, "
        query &= "oc.porc_desc_orden_de_compra_proveedor, "
        query &= "oc.estado_orden_de_compra_proveedor, "
        query &= "oc.obs_orden_de_compra_proveedor, "
        query &= "oc.lugar_entrega_orden_de_compra_proveedor, "
        query &= "oc.referencia_orden_de_compra_proveedor, "
        query &= "oc.destino_orden_de_compra_proveedor, "
        query &= "oc.nota_orden_de_compra_proveedor, "
        query &= "oc.imp_moneda, "
        query &= "oc.fk_id_moneda, "
        query &= "m.des_moneda, "
        query &= "oc.fk_id_proveedor, "
        query &= "p.raz_soc_proveedor, "
        query &= "p.mail1_proveedor, "
        query &= "p.mail2_proveedor, "
        query &= "oc.fk_id_transporte, "
        query &= "t.des_transporte, "
        query &= "oc.fk_id_operario, "
        query &= "o.des_operario, "
        query &= "oc.fk_id_condicion_compra, "
        query &= "coc.des_condicion_compra "
        query &= "FROM Ordenes_de_Compras_Proveedores AS oc, "
        query &= "Operarios AS o, "
        query &= "Transportes AS t, "
        query &= "Proveedores AS p, "
        query &= "Monedas AS m, "
        query &= "Condiciones_Compra AS coc "
        query &= "WHERE oc.fk_id_transporte = t.id_transporte "
        query &= "AND oc.fk_id_proveedor = p.id_proveedor "
        query &= "AND oc.fk_id_moneda = m.id_moneda "
        query &= "AND oc.fk_id_operario = o.id_operario "
        query &= "AND oc.fk_id_condicion_compra = coc.id_condicion_compra "
        query &= "AND oc.id_orden_de_compra_proveedor = " & id_orden_de_compra_proveedor & " "
        conPostgreSQL.consultas(query)
        ' The field reads below come after closeConection and use the row that consultas left in
        ' conPostgreSQL.
        conPostgreSQL.closeConection()
        ' Numeric columns go through obtenerNumeroNoNulo, and text, date and id columns through
        ' obtenerValorNoNulo. The dates are stored as returned and do not pass through the
        ' setters' formatting.
        v_id_orden_de_compra_proveedor = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_orden_de_compra_proveedor"))
        v_fec_orden_de_compra_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_orden_de_compra_proveedor"))
        v_fec_ent_orden_de_compra_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_ent_orden_de_compra_proveedor"))
        v_nro_orden_de_compra_proveedor = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("nro_orden_de_compra_proveedor"))
        v_estado_orden_de_compra_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("estado_orden_de_compra_proveedor"))
        v_obs_orden_de_compra_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("obs_orden_de_compra_proveedor"))
        v_porc_desc_orden_de_compra_proveedor = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("porc_desc_orden_de_compra_proveedor"))
        v_fk_id_transporte = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_transporte"))
        v_des_transporte = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_transporte"))
        v_fk_id_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_proveedor"))
        v_raz_soc_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("raz_soc_proveedor"))
        v_mail1_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("mail1_proveedor"))
        v_mail2_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("mail2_proveedor"))
        v_fk_id_condicion_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_condicion_compra"))
        v_des_condicion_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_condicion_compra"))
        v_fk_id_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_operario"))
        v_des_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_operario"))
        v_fk_id_moneda = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_moneda"))
        v_des_moneda = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_moneda"))
        v_imp_moneda = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_moneda"))
        v_referencia_orden_de_compra_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("referencia_orden_de_compra_proveedor"))
        v_destino_orden_de_compra_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("destino_orden_de_compra_proveedor"))
        v_lugar_entrega_orden_de_compra_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("lugar_entrega_orden_de_compra_proveedor"))
        v_nota_orden_de_compra_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nota_orden_de_compra_proveedor"))
    End Sub

    Public Function getdes_moneda() As String
        getdes_moneda = v_des_moneda
    End Function

    Public Function getfk_id_moneda() As String
        getfk_id_moneda = v_fk_id_moneda
    End Function

    Public Function getimp_moneda() As String
        getimp_moneda = v_imp_moneda
    End Function

    Public Function getlugar_entrega_orden_de_compra_proveedor() As String
        getlugar_entrega_orden_de_compra_proveedor = v_lugar_entrega_orden_de_compra_proveedor
    End Function

    Public Function getreferencia_orden_de_compra_proveedor() As String
        getreferencia_orden_de_compra_proveedor = v_referencia_orden_de_compra_proveedor
    End Function

    Public Function getdestino_orden_de_compra_proveedor() As String
        getdestino_orden_de_compra_proveedor = v_destino_orden_de_compra_proveedor
    End Function

    Public Function getnota_orden_de_compra_proveedor() As String
        getnota_orden_de_compra_proveedor = v_nota_orden_de_compra_proveedor
    End Function

    Public Function getdes_operario() As String
        getdes_operario = v_des_operario
    End Function

    Public Function getfk_id_operario() As String
        getfk_id_operario = v_fk_id_operario
    End Function

    ''' <summary>
    ''' The string field is converted to Long on return, so this throws while the id is empty, for
    ''' example right after nuevoOrden_de_Compra.
    ''' </summary>
    Public Function getid_orden_de_compra_proveedor() As Long
        getid_orden_de_compra_proveedor = v_id_orden_de_compra_proveedor
    End Function

    Public Function getfec_orden_de_compra_proveedor() As String
        getfec_orden_de_compra_proveedor = v_fec_orden_de_compra_proveedor
    End Function

    Public Function getnro_orden_de_compra_proveedor() As String
        getnro_orden_de_compra_proveedor = v_nro_orden_de_compra_proveedor
    End Function

    Public Function getfec_ent_orden_de_compra_proveedor() As String
        getfec_ent_orden_de_compra_proveedor = v_fec_ent_orden_de_compra_proveedor
    End Function

    Public Function getestado_orden_de_compra_proveedor() As String
        getestado_orden_de_compra_proveedor = v_estado_orden_de_compra_proveedor
    End Function

    Public Function getobs_orden_de_compra_proveedor() As String
        getobs_orden_de_compra_proveedor = v_obs_orden_de_compra_proveedor
    End Function

    ''' <summary>
    ''' The string id is converted to Long on return, so a numeric id must already be set or loaded.
    ''' </summary>
    Public Function getfk_id_transporte() As Long
        getfk_id_transporte = v_fk_id_transporte
    End Function

    Public Function getdes_transporte() As String
        getdes_transporte = v_des_transporte
    End Function

    ''' <summary>
    ''' Trim removes surrounding spaces. The mail fields are filled only by
    ''' getOrden_de_Compra_Proveedor, so that load must come first.
    ''' </summary>
    Public Function getmail1_proveedor() As String
        getmail1_proveedor = v_mail1_proveedor.Trim
    End Function

    Public Function getmail2_proveedor() As String
        getmail2_proveedor = v_mail2_proveedor.Trim
    End Function

    Public Function getfk_id_proveedor() As Long
        getfk_id_proveedor = v_fk_id_proveedor
    End Function

    Public Function getraz_soc_proveedor() As String
        getraz_soc_proveedor = v_raz_soc_proveedor
    End Function

    Public Function getfk_id_condicion_compra() As Long
        getfk_id_condicion_compra = v_fk_id_condicion_compra
    End Function

    Public Function getdes_condicion_compra() As String
        getdes_condicion_compra = v_des_condicion_compra
    End Function

    Public Function getporc_desc_orden_de_compra_proveedor() As String
        getporc_desc_orden_de_compra_proveedor = v_porc_desc_orden_de_compra_proveedor
    End Function

   
    ''' <summary>
    ''' Returns True when any order row references idProveedor, judged only by whether the result is
    ''' empty.
    ''' </summary>
    Public Function existeProveedor_en_Ordenes_de_Compras_Proveedores(ByVal idProveedor As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query &= "FROM Ordenes_de_Compras_Proveedores "
        query &= "WHERE (fk_id_proveedor = " & idProveedor & ") "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            existeProveedor_en_Ordenes_de_Compras_Proveedores = False
        Else
            existeProveedor_en_Ordenes_de_Compras_Proveedores = True
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Checks whether an order with number nro exists. When one is found, it also sets
    ''' MensajedeError and loads that row's id, which getid_orden_de_compra_proveedor then returns.
    ''' When none is found, neither is touched, so an earlier message or id remains.
    ''' </summary>
    Public Function existeOCP(ByVal nro As Integer) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT id_orden_de_compra_proveedor "
        query &= "FROM Ordenes_de_Compras_Proveedores "
        query &= "WHERE nro_orden_de_compra_proveedor = " & nro & " "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            existeOCP = False
        Else
            MensajedeError = "La Orden de Compra con ese número ya ha sido cargada !"
            ' If several rows share the number, the id comes from the row the result is positioned
            ' on after consultas.
            v_id_orden_de_compra_proveedor = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_orden_de_compra_proveedor"))
            existeOCP = True
        End If
        conPostgreSQL.closeConection()
    End Function

   
    ''' <summary>
    ''' Deletes the order row with the given id and returns the result of conPostgreSQL.eliminacion.
    ''' This object's fields stay as they were.
    ''' </summary>
    Public Function eliminarOrden_de_Compra(ByVal id_orden_de_compra_proveedor As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        query &= "FROM Ordenes_de_Compras_Proveedores "
        query &= "WHERE (id_orden_de_compra_proveedor = " & id_orden_de_compra_proveedor & ") "
        eliminarOrden_de_Compra = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function


End Class
