''' <summary>
''' Keeps one payment to a supplier in string fields and moves it to and from the Pagos table in
''' PostgreSQL through SQL text built by concatenation. Callers fill the fields with the set methods
''' (nuevoPago clears the editable ones first) and then call guardarPago or actualizarPago; getPago
''' fills every field for the get methods, including supplier, operator and payment-type
''' descriptions read through joins. The exist methods check for duplicate numbers or references.
''' The two traerImporte functions compute a payment's total and its unapplied balance, each in a
''' single query. Each database method replaces the shared mdlClasesSistema.conPostgreSQL with a new
''' connection object, opens it, runs one statement and closes it at the end.
''' </summary>
Public Class clsPago

    Dim util As clsUtilidades
    ''' <summary>
    ''' query holds only the last SQL built by any method. MensajedeError is set by the duplicate
    ''' checks and stays set until limpiarMensajedeError clears it.
    ''' </summary>
    Dim MensajedeError, query As String

    ''' <summary>
    ''' Every column value is kept as a string; ids are converted with CLng only when a query is
    ''' built or a getter returns a Long.
    ''' </summary>
    Dim v_id_pago As String
    Dim v_fec_pago As String
    Dim v_nro_suc_pago As String
    Dim v_nro_pago As String
    Dim v_obs_pago As String
    Dim v_fk_id_proveedor As String
    ''' <summary>
    ''' These display fields (supplier name and address, payment type, operator) are filled only by
    ''' getPago and are never written back to the database.
    ''' </summary>
    Dim v_raz_soc_proveedor As String
    Dim v_fk_id_tipo_pago As String
    Dim v_Domicilio As String
    Dim v_CodigoPostal As String
    Dim v_Localidad As String
    Dim v_Provincia As String
    Dim v_des_tipo_pago As String
    Dim v_es_ctacte As String
    Dim v_fk_id_operario As String
    Dim v_des_operario As String

    Public Sub New()
        util = New clsUtilidades
    End Sub

    ''' <summary>
    ''' Doubles every single quote so the value stays inside its SQL string literal, e.g. a'b
    ''' becomes a''b. Nothing becomes an empty string, so the literal is '' rather than an error.
    ''' </summary>
    Private Function escaparTexto(ByVal texto As String) As String
        If texto Is Nothing Then Return ""
        Return texto.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Clears the fields that guardarPago and actualizarPago write; the display fields and
    ''' MensajedeError keep their previous values. Afterwards the three id fields are empty, and
    ''' CLng on an empty string throws, so each id setter must be called before saving.
    ''' </summary>
    Public Sub nuevoPago()
        v_id_pago = ""
        v_fec_pago = ""
        v_nro_suc_pago = ""
        v_nro_pago = ""
        v_fk_id_proveedor = ""
        v_obs_pago = ""
        v_fk_id_tipo_pago = ""
        v_fk_id_operario = ""
    End Sub

    ''' <summary>
    ''' Inserts the current fields as a new row and returns what insercion reports. Text columns go
    ''' through escaparTexto, and v_fec_pago is used as setfec_pago formatted it. The three ids are
    ''' converted with CLng while the text is built, so a non-numeric id throws after the connection
    ''' has been opened and before insercion runs.
    ''' </summary>
    Public Function guardarPago() As Boolean
        Dim rta As Boolean

        ' Each call replaces the shared connection object, so whatever result another method left
        ' on it is gone after this line.
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "INSERT INTO Pagos "

        ' The load timestamp comes from the local clock at save time and is written only here;
        ' actualizarPago leaves it as stored.
        Dim fec_carga_pago As String = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")

        query &= "(fec_pago, "
        query &= "fec_carga_pago, "
        query &= "nro_pago, "
        query &= "nro_suc_pago, "
        query &= "obs_pago, "
        query &= "fk_id_proveedor, "
        query &= "fk_id_operario, "
        query &= "fk_id_tipo_pago) "

        query += "VALUES ('" & v_fec_pago & "', "
        query += "'" & fec_carga_pago & "', "
        query += "'" & escaparTexto(v_nro_pago) & "', "
        query += "'" & escaparTexto(v_nro_suc_pago) & "', "
        query += "'" & escaparTexto(v_obs_pago) & "', "
        ' Ids are not quoted: CLng turns them into numeric literals, e.g. "42" becomes 42.
        query += CLng(v_fk_id_proveedor) & ", "
        query += CLng(v_fk_id_operario) & ", "
        query += CLng(v_fk_id_tipo_pago) & ") "

        rta = mdlClasesSistema.conPostgreSQL.insercion(query)
        mdlClasesSistema.conPostgreSQL.closeConection()

        Return rta
    End Function

    ''' <summary>
    ''' Rewrites every editable column of the row whose id_pago equals idPago, leaving
    ''' fec_carga_pago unchanged; the same CLng conversions as in guardarPago apply. An idPago with
    ''' no row updates nothing, and the outcome is whatever actualizacion returns.
    ''' </summary>
    Public Function actualizarPago(ByVal idPago As Long) As Boolean
        Dim rta As Boolean

        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "UPDATE Pagos "
        query += "SET fec_pago = '" & v_fec_pago & "', "
        query += "nro_pago = '" & escaparTexto(v_nro_pago) & "', "
        query += "nro_suc_pago = '" & escaparTexto(v_nro_suc_pago) & "', "
        query += "obs_pago = '" & escaparTexto(v_obs_pago) & "', "
        query += "fk_id_proveedor = " & CLng(v_fk_id_proveedor) & ", "
        query += "fk_id_operario = " & CLng(v_fk_id_operario) & ", "
        query += "fk_id_tipo_pago = " & CLng(v_fk_id_tipo_pago) & " "
        query += "WHERE (id_pago = " & idPago & ")"

        rta = mdlClasesSistema.conPostgreSQL.actualizacion(query)
        mdlClasesSistema.conPostgreSQL.closeConection()

        Return rta
    End Function

    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setnro_suc_pago(ByVal nro_suc_pago As String)
        v_nro_suc_pago = nro_suc_pago
    End Sub


    Public Sub setnro_pago(ByVal nro_pago As String)
        v_nro_pago = nro_pago
    End Sub

    Public Sub setobs_pago(ByVal obs_pago As String)
        v_obs_pago = obs_pago
    End Sub

    Public Sub setfk_id_operario(ByVal fk_id_operario As String)
        v_fk_id_operario = fk_id_operario
    End Sub

    ''' <summary>
    ''' CDate parses the input with the current culture and throws if it is not a date. The result
    ''' is normalized to yyyy-MM-dd HH:mm:ss, so the text goes into SQL in one fixed order whatever
    ''' the input format was; a value with no time part gets 00:00:00.
    ''' </summary>
    Public Sub setfec_pago(ByVal fec_pago As String)
        v_fec_pago = Format(CDate(fec_pago), "yyyy-MM-dd HH:mm:ss")
    End Sub

    Public Sub setfk_id_proveedor(ByVal fk_id_proveedor As String)
        v_fk_id_proveedor = fk_id_proveedor
    End Sub

    Public Sub setfk_id_tipo_pago(ByVal fk_id_tipo_pago As String)
        v_fk_id_tipo_pago = fk_id_tipo_pago
    End Sub

    ''' <summary>
    ''' Loads one payment with its supplier, operator and payment type into every field. The tables
    ''' are joined through the WHERE clause, so a row comes back only when all three foreign keys
    ''' match existing rows.
    ''' </summary>
    Public Sub getPago(ByVal idPago As Long)
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "p.id_pago, "
        query += "p.fec_pago, "
        query += "p.nro_pago, "
        query += "p.nro_suc_pago, "
        query += "p.obs_pago, "

        query += "p.fk_id_tipo_pago, "

        query += "p.fk_id_proveedor, "

        query += "pro.raz_soc_proveedor, "

        ' PostgreSQL's || yields NULL if any operand is NULL, so one NULL part (a missing floor,
        ' say) makes the whole Domicilio NULL rather than a shorter address. A part that is
        ' present but empty leaves a double space.
        query &= "pro.calle_proveedor "
        query &= "|| ' ' || "
        query &= "pro.nro_casa_proveedor "
        query &= "|| ' ' || "
        query &= "pro.piso_proveedor "
        query &= "|| ' ' || "
        query &= "pro.dpto_proveedor "
        ' Quoted aliases keep their mixed case, which PostgreSQL would otherwise fold to
        ' lowercase; getCampo below asks for these exact names.
        query &= "AS ""Domicilio"", "
        query &= "pro.cp_proveedor AS ""CodigoPostal"", "
        query &= "pro.loc_proveedor AS ""Localidad"", "
        query &= "pro.prov_proveedor AS ""Provincia"", "

        query += "p.fk_id_operario, "
        query += "o.des_operario, "

        query += "tp.des_tipo_pago, "
        query += "tp.es_ctacte "

        query += "FROM Pagos AS p, "
        query += "Proveedores AS pro, "
        query += "Operarios AS o, "
        query += "Tipos_Pagos AS tp "
        query += "WHERE p.fk_id_proveedor = pro.id_proveedor "
        query += "AND p.fk_id_tipo_pago = tp.id_tipo_pago "
        query += "AND p.fk_id_operario = o.id_operario "
        query += "AND p.id_pago = " & idPago & " "
        mdlClasesSistema.conPostgreSQL.consultas(query)

        ' The fields are read from the same connection object after closing it. Keep these reads
        ' before any other call to a database method here: each one creates a new shared
        ' connection object, and this row would be lost.
        mdlClasesSistema.conPostgreSQL.closeConection()

        ' Only id_pago goes through obtenerNumeroNoNulo; the other ids are kept as text and
        ' converted by CLng in their getters.
        v_id_pago = util.obtenerNumeroNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("id_pago"))
        v_fec_pago = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("fec_pago"))
        v_nro_suc_pago = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("nro_suc_pago"))
        v_nro_pago = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("nro_pago"))
        v_obs_pago = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("obs_pago"))
        v_fk_id_proveedor = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("fk_id_proveedor"))
        v_raz_soc_proveedor = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("raz_soc_proveedor"))
        v_fk_id_tipo_pago = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("fk_id_tipo_pago"))
        v_des_tipo_pago = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("des_tipo_pago"))
        v_es_ctacte = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("es_ctacte"))
        v_fk_id_operario = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("fk_id_operario"))
        v_des_operario = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("des_operario"))

        v_Domicilio = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("Domicilio"))
        v_CodigoPostal = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("CodigoPostal"))
        v_Localidad = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("Localidad"))
        v_Provincia = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("Provincia"))

    End Sub

    ''' <summary>
    ''' CLng throws if v_id_pago is empty, e.g. after nuevoPago with no later getPago or duplicate
    ''' check that set it.
    ''' </summary>
    Public Function getid_pago() As Long
        Return CLng(v_id_pago)
    End Function

    Public Function getnro_pago() As String
        Return v_nro_pago
    End Function

    Public Function getnro_suc_pago() As String
        Return v_nro_suc_pago
    End Function

    Public Function getfec_pago() As String
        Return v_fec_pago
    End Function

    Public Function getobs_pago() As String
        Return v_obs_pago
    End Function

    ''' <summary>
    ''' Throws like getid_pago when the field is empty; getfk_id_tipo_pago behaves the same.
    ''' </summary>
    Public Function getfk_id_proveedor() As Long
        Return CLng(v_fk_id_proveedor)
    End Function

    Public Function getraz_soc_proveedor() As String
        Return v_raz_soc_proveedor
    End Function

    Public Function getfk_id_tipo_pago() As Long
        Return CLng(v_fk_id_tipo_pago)
    End Function

    Public Function getdes_tipo_pago() As String
        Return v_des_tipo_pago
    End Function

    ''' <summary>
    ''' Unlike the other id getters, this one returns the raw text, so after nuevoPago it gives ""
    ''' instead of throwing.
    ''' </summary>
    Public Function getfk_id_operario() As String
        Return v_fk_id_operario
    End Function

    Public Function getdes_operario() As String
        Return v_des_operario
    End Function

    Public Function getCodigoPostal() As String
        Return v_CodigoPostal
    End Function

    Public Function getDomicilio() As String
        Return v_Domicilio
    End Function

    Public Function getLocalidad() As String
        Return v_Localidad
    End Function

    Public Function getProvincia() As String
        Return v_Provincia
    End Function

    Public Function getes_ctacte() As String
        Return v_es_ctacte
    End Function

    ''' <summary>
    ''' Returns True when a payment already has this branch number, number and payment type. With
    ''' both numbers empty it returns False without touching the database; with only one empty, the
    ''' query matches rows where that column is the empty string. On a match it sets MensajedeError
    ''' and stores the found id in v_id_pago, overwriting any id already loaded.
    ''' </summary>
    Public Function existePago(ByVal nro_suc As String, ByVal nro As String, ByVal idTipoPago As Long) As Boolean
        Dim rta As Boolean

        If nro = "" And nro_suc = "" Then
            rta = False
        Else
            mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
            mdlClasesSistema.conPostgreSQL.openConection("")

            query = "SELECT p.id_pago "
            query &= "FROM Pagos AS p "
            query += "WHERE (p.nro_pago = '" & escaparTexto(nro) & "') "
            query += "AND (p.nro_suc_pago = '" & escaparTexto(nro_suc) & "') "
            query += "AND (p.fk_id_tipo_pago = " & idTipoPago & ") "
            mdlClasesSistema.conPostgreSQL.consultas(query)

            If mdlClasesSistema.conPostgreSQL.estaVacio Then
                rta = False
            Else
                ' The message is only stored; callers read it with getMensajedeError.
                MensajedeError = "El pago con este número ya ha sido cargado !"
                v_id_pago = util.obtenerNumeroNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("id_pago"))
                rta = True
            End If

            mdlClasesSistema.conPostgreSQL.closeConection()
        End If

        Return rta
    End Function

    ''' <summary>
    ''' True when at least one payment references the supplier; the whole rows are fetched, but only
    ''' whether the result is empty is tested.
    ''' </summary>
    Public Function existeProveedor_en_Pago(ByVal idProveedor As Long) As Boolean
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM Pagos "
        query += "WHERE (fk_id_proveedor = " & idProveedor & ") "
        mdlClasesSistema.conPostgreSQL.consultas(query)

        Dim rta As Boolean
        If mdlClasesSistema.conPostgreSQL.estaVacio Then
            rta = False
        Else
            rta = True
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()

        Return rta
    End Function

    ''' <summary>
    ''' Same test as existeProveedor_en_Pago, but on fk_id_operario.
    ''' </summary>
    Public Function existeOperario_en_Pagos(ByVal idOperario As Long) As Boolean
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM Pagos "
        query += "WHERE fk_id_operario = " & idOperario & " "
        mdlClasesSistema.conPostgreSQL.consultas(query)

        Dim rta As Boolean
        If mdlClasesSistema.conPostgreSQL.estaVacio Then
            rta = False
        Else
            rta = True
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()

        Return rta
    End Function

    ''' <summary>
    ''' Duplicate check for editing. The id_pago &lt;&gt; idPago condition excludes the payment
    ''' being edited, so saving it again with its own unchanged number is not reported. Unlike
    ''' existePago it has no early exit for empty numbers, so two empty numbers match other payments
    ''' stored with empty numbers.
    ''' </summary>
    Public Function existePago_Actualizar(ByVal nro_suc As String, ByVal nro As String, ByVal idTipoPago As Long, ByVal idPago As Long) As Boolean
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT p.id_pago "
        query &= "FROM Pagos AS p "
        query += "WHERE (p.nro_pago = '" & escaparTexto(nro) & "') "
        query += "AND (p.nro_suc_pago = '" & escaparTexto(nro_suc) & "') "
        query += "AND (p.id_pago <> " & idPago & ") "
        query += "AND (p.fk_id_tipo_pago = " & idTipoPago & ") "
        mdlClasesSistema.conPostgreSQL.consultas(query)

        Dim rta As Boolean
        If mdlClasesSistema.conPostgreSQL.estaVacio Then
            rta = False
        Else
            MensajedeError = "El pago con este número ya ha sido cargado !"
            v_id_pago = util.obtenerNumeroNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("id_pago"))
            rta = True
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()

        Return rta
    End Function

    ''' <summary>
    ''' Deletes only the Pagos row and returns what eliminacion reports. No statement here touches
    ''' the *_en_Pagos link tables or retenciones_ganancias.
    ''' </summary>
    Public Function eliminarPago(ByVal idPago As Long) As Boolean
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "DELETE "
        query &= "FROM Pagos "
        query &= "WHERE (id_pago = " & idPago & ") "
        Dim rta As Boolean = mdlClasesSistema.conPostgreSQL.eliminacion(query)

        mdlClasesSistema.conPostgreSQL.closeConection()
        Return rta
    End Function

    ''' <summary>
    ''' Highest nro_pago already used for this branch and payment type. With no matching rows MAX
    ''' gives NULL, which passes through obtenerNumeroNoNulo before CLng.
    ''' </summary>
    Public Function getMayor_Nro_Pago(ByVal nro_suc As Long, ByVal idTipoPago As Long) As Long
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT MAX(p.nro_pago) AS nroPago "
        query &= "FROM Pagos AS p "
        query += "WHERE (p.nro_suc_pago = " & nro_suc & ") "
        query += "AND (p.fk_id_tipo_pago = " & idTipoPago & ") "
        mdlClasesSistema.conPostgreSQL.consultas(query)

        Dim nroPago As Long = CLng(util.obtenerNumeroNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("nroPago")))
        mdlClasesSistema.conPostgreSQL.closeConection()

        Return nroPago
    End Function

    ''' <summary>
    ''' Computes the total of one payment in one statement. It adds retentions, cash and bank
    ''' deposits (each scaled by imp_equivalente_peso), own credit cards, other means, bank-account
    ''' movements, third-party cheques and own cheques, then subtracts the credit notes applied to
    ''' the payment. Each part is a correlated subquery on p.id_pago wrapped in Coalesce, so a
    ''' payment with no instruments of one kind adds 0 instead of making the total NULL.
    ''' </summary>
    Public Function traerImportePago(ByVal idPago As Long) As Double
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        ' The outer SUM runs over the single Pagos row chosen by the WHERE clause. For an idPago
        ' with no payment it still returns one row, whose value is NULL.
        query = "SELECT SUM("

        query &= "Coalesce("
        query &= "(SELECT SUM(rg.imp_retencion) "
        query &= "FROM "
        query &= "retenciones_ganancias AS rg "
        query &= "WHERE rg.fk_id_pago = p.id_pago) "
        query &= ",0)"

        query &= " + "

        query &= "Coalesce("
        ' Example: imp_efectivo_medio_de_pago 100 with imp_equivalente_peso 350 adds 35000.
        query &= "(SELECT SUM(emp.imp_efectivo_medio_de_pago * emp.imp_equivalente_peso) "
        query &= "FROM "
        query &= "Efectivo_Medio_de_Pago AS emp, "
        query &= "Efectivo_Medio_De_Pago_en_Pagos AS empp "
        query &= "WHERE "
        query &= "emp.id_efectivo_medio_de_pago = empp.fk_id_efectivo_medio_de_pago "
        query &= "AND empp.fk_id_pago = p.id_pago) "
        query &= ",0)"

        query &= " + "

        query &= "Coalesce("
        query &= "(SELECT SUM(edb.imp_efectivo_deposito_bancario * edb.imp_equivalente_peso) "
        query &= "FROM "
        query &= "Efectivo_Deposito_Bancario AS edb, "
        query &= "Efectivo_Deposito_Bancario_en_Pagos AS edbp "
        query &= "WHERE "
        query &= "edb.id_efectivo_deposito_bancario = edbp.fk_id_efectivo_deposito_bancario "
        query &= "AND edbp.fk_id_pago = p.id_pago) "
        query &= ",0)"

        query &= " + "

        query &= "Coalesce("
        query &= "(SELECT SUM(tcpp.imp_tarjeta_credito_propia_en_pago) "
        query &= "FROM "
        query &= "tarjetas_creditos_propias_en_pagos AS tcpp "
        query &= "WHERE tcpp.fk_id_pago = p.id_pago) "
        query &= ",0)"

        query &= " + "

        query &= "Coalesce("
        query &= "(SELECT SUM(omp.imp_otro_medio_de_pago) "
        query &= "FROM "
        query &= "Otro_Medio_de_Pago AS omp, "
        query &= "Otro_Medio_De_Pago_en_Pagos AS ompp "
        query &= "WHERE "
        query &= "omp.id_otro_medio_de_pago = ompp.fk_id_otro_medio_de_pago "
        query &= "AND ompp.fk_id_pago = p.id_pago) "
        query &= ",0)"

        query &= " + "

        query &= "Coalesce("
        query &= "(SELECT SUM(mcb.imp_movimiento_cuenta_bancaria) "
        query &= "FROM "
        query &= "Movimientos_Cuentas_Bancarias AS mcb, "
        query &= "Movimientos_Cuenta_Bancaria_en_Pagos AS mcbp "
        query &= "WHERE "
        query &= "mcb.id_movimiento_cuenta_bancaria = mcbp.fk_id_movimiento_cuenta_bancaria "
        query &= "AND mcbp.fk_id_pago = p.id_pago) "
        query &= ",0)"

        query &= " + "

        query &= "Coalesce("
        query &= "(SELECT SUM(c.imp_cheque) "
        query &= "FROM "
        query &= "Cheques AS c, "
        query &= "Cheques_en_Pagos AS cp "
        query &= "WHERE "
        query &= "c.id_cheque = cp.fk_id_cheque "
        query &= "AND cp.fk_id_pago = p.id_pago) "
        query &= ",0)"

        query &= " + "

        ' ABS makes own cheques add their magnitude, whether they are stored as positive or
        ' negative amounts.
        query &= "ABS("
        query &= "Coalesce("
        query &= "(SELECT SUM(chp.imp_cheque_propio) "
        query &= "FROM "
        query &= "Cheques_Propios AS chp, "
        query &= "Cheques_Propios_en_Pagos AS cpp "
        query &= "WHERE "
        query &= "chp.id_cheque_propio = cpp.fk_id_cheque_propio "
        query &= "AND cpp.fk_id_pago = p.id_pago) "
        query &= ",0)"
        query &= ")"

        query &= " + "

        ' Credit-note block. For each item, gross is can * neto plus porc_desc_item percent of
        ' that, so the percentage is added and must be negative to reduce the amount. Then come
        ' the document's porc_desc percent of gross, porc_iva percent of that discounted amount,
        ' can * imp_int and the regimen amounts, and the whole is multiplied by -1 so credit notes
        ' lower the total.
        query &= "Coalesce("
        query &= "("
        query &= "(SELECT "
        ' Example: can 2, neto 100 and porc_desc_item -10 give 200 - 20 = 180;
        ' porc_desc_comprobante 0 leaves 180; porc_iva 21 adds 37.8; imp_int 0; so this note
        ' subtracts 217.8 plus any regimen amounts.
        query &= "SUM(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query &= "+ "
        query &= "(cc.porc_desc_comprobante_compra * "
        query &= "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query &= "/ 100) ) "
        query &= "+ "
        query &= "SUM(icc.porc_iva_item_comprobante_compra * "
        query &= "(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query &= "+ "
        query &= "(cc.porc_desc_comprobante_compra * "
        query &= "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query &= "/ 100) ) "
        query &= "/ 100) "
        query &= "+ "
        query &= "(SUM(icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra)) "
        query &= "+ "
        ' The regimen subquery is correlated only on the payment, not on the item row being
        ' summed, so it is added once to the credit-note total. If the notes have no items, the
        ' item SUMs are NULL, and the outer Coalesce turns the whole block, regimen included, into
        ' 0.
        query &= "Coalesce( "
        query &= "(SELECT SUM(recc.imp_regimen_especial_x_comprobante_compra) "
        query &= "FROM regimenes_especiales_x_comprobantes_compras AS recc, "
        query &= "Notas_Creditos_Compras_en_Pagos AS nccpre "
        query &= "WHERE recc.fk_id_comprobante_compra = nccpre.fk_id_comprobante_compra "
        query &= "AND nccpre.fk_id_pago = p.id_pago) "
        query &= ", 0 ) "
        query &= "FROM Comprobantes_Compras AS cc, "
        query &= "Items_Comprobantes_Compras AS icc, "
        query &= "Notas_Creditos_Compras_en_Pagos AS nccp "
        query &= "WHERE icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query &= "AND nccp.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query &= "AND nccp.fk_id_pago = p.id_pago) "
        query &= ") * -1"
        query &= ",0) "
        query &= ")"

        query &= " As Importe "

        query &= "FROM Pagos AS p "
        query &= "WHERE p.id_pago = " & idPago & " "

        mdlClasesSistema.conPostgreSQL.consultas(query)

        Dim importe As Double
        If Not mdlClasesSistema.conPostgreSQL.estaVacio Then
            importe = CDbl(util.obtenerNumeroNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("Importe")))
        Else
            importe = 0
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()

        Return importe
    End Function

    ''' <summary>
    ''' Returns the part of a payment not yet applied: the same instrument total as
    ''' traerImportePago, minus what has been allocated to supplier current-account adjustments and
    ''' to purchase receipts. Example: a 1000 payment with 600 applied to receipts and 100 to
    ''' adjustments leaves 300. A fully applied payment gives 0, and over-application gives a
    ''' negative value.
    ''' </summary>
    Public Function traerImportePagoSinImputar(ByVal idPago As Long) As Double
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT SUM("

        query &= "Coalesce("
        query &= "(SELECT SUM(rg.imp_retencion) "
        query &= "FROM "
        query &= "retenciones_ganancias AS rg "
        query &= "WHERE rg.fk_id_pago = p.id_pago) "
        query &= ",0)"

        query &= " + "

        query &= "Coalesce("
        query &= "(SELECT SUM(emp.imp_efectivo_medio_de_pago * emp.imp_equivalente_peso) "
        query &= "FROM "
        query &= "Efectivo_Medio_de_Pago AS emp, "
        query &= "Efectivo_Medio_De_Pago_en_Pagos AS empp "
        query &= "WHERE "
        query &= "emp.id_efectivo_medio_de_pago = empp.fk_id_efectivo_medio_de_pago "
        query &= "AND empp.fk_id_pago = p.id_pago) "
        query &= ",0)"

        query &= " + "

        query &= "Coalesce("
        ' Bank cash deposits and own credit cards count here as they do in traerImportePago.
        query &= "(SELECT SUM(edb.imp_efectivo_deposito_bancario * edb.imp_equivalente_peso) "
        query &= "FROM "
        query &= "Efectivo_Deposito_Bancario AS edb, "
        query &= "Efectivo_Deposito_Bancario_en_Pagos AS edbp "
        query &= "WHERE "
        query &= "edb.id_efectivo_deposito_bancario = edbp.fk_id_efectivo_deposito_bancario "
        query &= "AND edbp.fk_id_pago = p.id_pago) "
        query &= ",0)"

        query &= " + "

        query &= "Coalesce("
        query &= "(SELECT SUM(tcpp.imp_tarjeta_credito_propia_en_pago) "
        query &= "FROM "
        query &= "tarjetas_creditos_propias_en_pagos AS tcpp "
        query &= "WHERE tcpp.fk_id_pago = p.id_pago) "
        query &= ",0)"

        query &= " + "

        query &= "Coalesce("
        query &= "(SELECT SUM(omp.imp_otro_medio_de_pago) "
        query &= "FROM "
        query &= "Otro_Medio_de_Pago AS omp, "
        query &= "Otro_Medio_De_Pago_en_Pagos AS ompp "
        query &= "WHERE "
        query &= "omp.id_otro_medio_de_pago = ompp.fk_id_otro_medio_de_pago "
        query &= "AND ompp.fk_id_pago = p.id_pago) "
        query &= ",0)"

        query &= " + "

        query &= "Coalesce("
        query &= "(SELECT SUM(mcb.imp_movimiento_cuenta_bancaria) "
        query &= "FROM "
        query &= "Movimientos_Cuentas_Bancarias AS mcb, "
        query &= "Movimientos_Cuenta_Bancaria_en_Pagos AS mcbp "
        query &= "WHERE "
        query &= "mcb.id_movimiento_cuenta_bancaria = mcbp.fk_id_movimiento_cuenta_bancaria "
        query &= "AND mcbp.fk_id_pago = p.id_pago) "
        query &= ",0)"

        query &= " + "

        query &= "Coalesce("
        query &= "(SELECT SUM(c.imp_cheque) "
        query &= "FROM "
        query &= "Cheques AS c, "
        query &= "Cheques_en_Pagos AS cp "
        query &= "WHERE "
        query &= "c.id_cheque = cp.fk_id_cheque "
        query &= "AND cp.fk_id_pago = p.id_pago) "
        query &= ",0)"

        query &= " + "

        query &= "ABS("
        query &= "Coalesce("
        query &= "(SELECT SUM(chp.imp_cheque_propio) "
        query &= "FROM "
        query &= "Cheques_Propios AS chp, "
        query &= "Cheques_Propios_en_Pagos AS cpp "
        query &= "WHERE "
        query &= "chp.id_cheque_propio = cpp.fk_id_cheque_propio "
        query &= "AND cpp.fk_id_pago = p.id_pago) "
        query &= ",0)"
        query &= ")"

        query &= " + "

        ' Credit notes here leave out the regimen amounts. Those are subtracted by the separate
        ' block below instead of inside this Coalesce, so they still count when the notes have no
        ' items.
        query &= "Coalesce("
        query &= "("
        query &= "(SELECT "
        query &= "SUM(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query &= "+ "
        query &= "(cc.porc_desc_comprobante_compra * "
        query &= "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query &= "/ 100) ) "
        query &= "+ "
        query &= "SUM(icc.porc_iva_item_comprobante_compra * "
        query &= "(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query &= "+ "
        query &= "(cc.porc_desc_comprobante_compra * "
        query &= "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query &= "/ 100) ) "
        query &= "/ 100) "
        query &= "+ "
        query &= "(SUM(icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra)) "
        query &= "FROM Comprobantes_Compras AS cc, "
        query &= "Items_Comprobantes_Compras AS icc, "
        query &= "Notas_Creditos_Compras_en_Pagos AS nccp "
        query &= "WHERE icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query &= "AND nccp.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query &= "AND nccp.fk_id_pago = p.id_pago) "
        query &= ") * -1"

        query &= ",0)"

        query &= "+"

        ' This regimen subquery goes through Comprobantes_Compras, so only regimen rows whose
        ' receipt exists are counted. Its * -1 sits inside the Coalesce, so no rows give 0.
        query &= "Coalesce( "
        query &= "((SELECT SUM(recc.imp_regimen_especial_x_comprobante_compra) "
        query &= "FROM regimenes_especiales_x_comprobantes_compras AS recc, "
        query &= "Comprobantes_Compras AS cc, "
        query &= "Notas_Creditos_Compras_en_Pagos AS nccp "
        query &= "WHERE recc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query &= "AND nccp.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query &= "AND nccp.fk_id_pago = p.id_pago))"
        query &= "* -1"
        query &= ", 0 ) "
        query &= ")"

        ' The first SUM is closed before this subtraction. The second SUM also covers only the one
        ' payment row, so it is just the two allocation totals, each 0 when absent.
        query &= " - "

        query &= "SUM("

        query &= "Coalesce("
        query &= "(SELECT "
        query &= "SUM (paccp.imp_pago_en_ajuste_cuenta_corriente_proveedor) "
        query &= "FROM pagos_en_ajustes_cuenta_corriente_proveedores AS paccp "
        query &= "WHERE paccp.fk_id_pago = p.id_pago) "
        query &= ",0)"

        query &= " + "

        query &= "Coalesce("
        query &= "(SELECT "
        query &= "SUM (pcc.imp_pago_en_comprobante_compra) "
        query &= "FROM Pagos_en_Comprobantes_Compras AS pcc "
        query &= "WHERE pcc.fk_id_pago = p.id_pago) "
        query &= ",0)"

        query &= ")"

        ' The quoted alias keeps the mixed case that getCampo asks for below.
        query &= " As ""TotalSinImputar"" "

        query &= "FROM Pagos AS p "
        query &= "WHERE p.id_pago = " & idPago & " "

        mdlClasesSistema.conPostgreSQL.consultas(query)

        Dim importe As Double
        If Not mdlClasesSistema.conPostgreSQL.estaVacio Then
            importe = CDbl(util.obtenerNumeroNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("TotalSinImputar")))
        Else
            importe = 0
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()

        Return importe
    End Function
End Class
