' Keeps one receipt's fields as strings and moves them between callers and the Recibos table in
' PostgreSQL. Callers clear the fields with nuevoRecibo, fill them through the set methods, then
' insert with guardarRecibo or guardarReciboPDA, or rewrite part of an existing row with one of
' the actualizar methods. getRecibo and several existence checks copy database values back into
' the same fields, where the get methods read them. Every database method builds its SQL in the
' shared query field, creates and opens a new clsConectarPostgreSQL in conPostgreSQL, runs one
' statement and closes it. The two importe functions compute a receipt's total from its linked
' payment and credit-note rows entirely in SQL.
Imports ClasesConexionGestionIntegral

Public Class clsRecibo
    ''' <summary>
    ''' Helper used after each SELECT to turn possibly null result fields into usable values:
    ''' obtenerNumeroNoNulo for numeric columns, obtenerValorNoNulo for the rest.
    ''' </summary>
    Private util As clsUtilidades
    ''' <summary>
    ''' Set to the duplicate message only by existeRecibo, existeRecibo_Actualizar and
    ''' existeReciboPDA when they find a row. Nothing here clears it except limpiarMensajedeError,
    ''' so a caller that reuses the instance sees an old message even after a later check found
    ''' nothing.
    ''' </summary>
    Private MensajedeError As String
    ''' <summary>
    ''' Class-level and overwritten by every database method, so after a call it still holds the
    ''' last SQL text that was sent.
    ''' </summary>
    Private query As String
    '==============================Declaracion de Variables ================================    
    Private v_id_recibo As String
    Private v_fec_recibo As String
    Private v_fec_comision_recibo As String
    Private v_nro_suc_recibo As String
    Private v_nro_recibo As String
    Private v_obs_recibo As String
    Private v_fk_id_cliente As String
    Private v_fk_id_tipo_recibo As String
    Private v_porcentaje_comision As String
    ''' <summary>
    ''' Together with v_raz_soc_cliente, v_des_operario and v_es_ctacte, this is filled only from
    ''' joined tables by getRecibo (v_es_ctacte also by existeReciboPDA) and is never written back
    ''' to the database.
    ''' </summary>
    Private v_des_tipo_recibo As String
    Private v_raz_soc_cliente As String
    Private v_fk_id_operario As String
    Private v_des_operario As String
    Private v_es_anulado As String
    Private v_es_ctacte As String
    ''' <summary>
    ''' Stored in the culture's "0.00" form by setsaldo_ctacte and converted back with CDbl by
    ''' guardarRecibo and guardarReciboPDA.
    ''' </summary>
    Private v_saldo_ctacte As String
    ''' <summary>
    ''' Written to the database only by guardarReciboPDA. existeReciboPDA overwrites it with a text
    ''' built from the found row's branch and receipt numbers, not with the PDA key it searched for.
    ''' </summary>
    Private v_nro_recibo_pda As String
    ''' <summary>
    ''' Set only by existeReciboPDA, from the operario of the receipt's client rather than the
    ''' operario stored on the receipt.
    ''' </summary>
    Private v_fk_id_vendedor As String

    Sub New()
        util = New clsUtilidades
    End Sub

    ''' <summary>
    ''' Resets the fields that the insert methods read, so a reused instance does not carry values
    ''' into a new receipt. The description fields, v_es_ctacte and v_fk_id_vendedor keep whatever
    ''' earlier loads put in them. Number, branch, commission, client, operario and type are left
    ''' empty, so they must be set before guardarRecibo, because CLng and CDbl cannot convert an
    ''' empty string.
    ''' </summary>
    Public Sub nuevoRecibo()
        v_nro_recibo_pda = ""
        v_id_recibo = ""
        v_fec_recibo = ""
        v_nro_suc_recibo = ""
        v_nro_recibo = ""
        v_fk_id_cliente = ""
        v_obs_recibo = ""
        v_fk_id_tipo_recibo = ""
        v_fk_id_operario = ""
        v_porcentaje_comision = ""
        v_fec_comision_recibo = ""
        ' Kept as the text "False" so that CBool in the insert methods converts it without a
        ' setter call; saldo "0" serves CDbl the same way.
        v_es_anulado = "False"
        v_saldo_ctacte = "0"
    End Sub

    ''' <summary>
    ''' Inserts the current fields as a new Recibos row and stamps fec_carga_recibo with the local
    ''' clock. It returns whatever insercion reports. The id of the new row is not read back, so
    ''' v_id_recibo keeps its previous value.
    ''' </summary>
    Public Function guardarRecibo() As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        conPostgreSQL.openConection("")
        '================================declaracion de variables locales ======================================
        Dim fec_carga As String
        Dim res As Boolean

        '================================Inicializacion de variables locales ===================================
        fec_carga = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")

        query = "INSERT INTO Recibos "
        query &= "(fec_recibo, "
        query &= "fec_carga_recibo, "
        query &= "fec_comision_recibo, "
        query &= "nro_recibo, "
        query &= "nro_suc_recibo, "
        query &= "es_anulado, "
        query &= "obs_recibo, "
        query &= "porcentaje_comision, "
        query &= "saldo_ctacte, "
        query &= "fk_id_cliente, "
        query &= "fk_id_operario, "
        query &= "fk_id_tipo_recibo) "
        query &= "VALUES ('" & v_fec_recibo & "', "
        query &= "'" & fec_carga & "', "
        query &= "'" & v_fec_comision_recibo & "', "
        ' A receipt number of 0 is stored as NULL. Those are the rows existeReciboNoImpreso looks
        ' for, and MAX in getMayor_Nro_Recibo skips them. For example, setnro_recibo("0") inserts
        ' NULL, while "153" inserts 153.
        If CLng(v_nro_recibo) = 0 Then
            query &= "Null, "
        Else
            query &= CLng(v_nro_recibo) & ", "
        End If
        query &= CLng(v_nro_suc_recibo) & ", "
        ' Concatenating a Boolean gives the text True or False, which PostgreSQL accepts as a
        ' boolean literal.
        query &= CBool(v_es_anulado) & ", "
        ' Doubling single quotes keeps the observation inside one SQL string literal. For example,
        ' a'b is sent as 'a''b'.
        query &= "'" & Replace(v_obs_recibo, "'", "''") & "', "
        ' InvariantCulture always writes a dot as the decimal separator, so 12,5 entered under a
        ' comma culture reaches SQL as 12.5 instead of breaking the value list.
        query &= CDbl(v_porcentaje_comision).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= CDbl(v_saldo_ctacte).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= CLng(v_fk_id_cliente) & ", "
        query &= CLng(v_fk_id_operario) & ", "
        query &= CLng(v_fk_id_tipo_recibo) & ") "
        res = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return res

    End Function

    ''' <summary>
    ''' Rewrites the editable columns of row idRecibo from the current fields. es_anulado,
    ''' saldo_ctacte, nro_recibo_pda and fec_carga_recibo are left as stored. Unlike guardarRecibo,
    ''' a receipt number of 0 is written as 0, not NULL.
    ''' </summary>
    Public Function actualizarRecibo(ByVal idRecibo As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        '================================declaracion de variables locales ======================================
        Dim res As Boolean
        query = "UPDATE Recibos "
        query &= "SET fec_recibo = '" & v_fec_recibo & "', "
        query &= "fec_comision_recibo = '" & v_fec_comision_recibo & "', "
        ' A NULL number loaded by getRecibo comes back through obtenerNumeroNoNulo, and CLng here
        ' requires the result to be numeric text.
        query &= "nro_recibo = " & CLng(v_nro_recibo) & ", "
        query &= "nro_suc_recibo = " & CLng(v_nro_suc_recibo) & ", "
        query &= "obs_recibo = '" & Replace(v_obs_recibo, "'", "''") & "', "
        query &= "porcentaje_comision = " & CDbl(v_porcentaje_comision).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= "fk_id_cliente = " & CLng(v_fk_id_cliente) & ", "
        query &= "fk_id_operario = " & CLng(v_fk_id_operario) & ", "
        query &= "fk_id_tipo_recibo = " & CLng(v_fk_id_tipo_recibo) & " "
        query &= "WHERE (id_recibo = " & idRecibo & ")"

        res = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
        Return res

    End Function

    ''' <summary>
    ''' Same as actualizarRecibo except that fk_id_cliente and fk_id_operario are not touched, so
    ''' the row keeps its client and operario.
    ''' </summary>
    Public Function actualizarEncabezadoRecibo(ByVal idRecibo As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        conPostgreSQL.openConection("")
        '================================declaracion de variables locales ======================================
        Dim res As Boolean
        query = "UPDATE Recibos "
        query &= "SET fec_recibo = '" & v_fec_recibo & "', "
        query &= "nro_recibo = " & CLng(v_nro_recibo) & ", "
        query &= "nro_suc_recibo = " & CLng(v_nro_suc_recibo) & ", "
        query &= "obs_recibo = '" & Replace(v_obs_recibo, "'", "''") & "', "
        query &= "porcentaje_comision = " & CDbl(v_porcentaje_comision).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= "fec_comision_recibo = '" & v_fec_comision_recibo & "', "
        query &= "fk_id_tipo_recibo = " & CLng(v_fk_id_tipo_recibo) & " "
        query &= "WHERE (id_recibo = " & idRecibo & ")"

        res = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
        Return res

    End Function

    ''' <summary>
    ''' Changes only fec_recibo, so only setfec_recibo needs to have been called beforehand.
    ''' </summary>
    Public Function actualizarFechaRecibo(ByVal idRecibo As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        conPostgreSQL.openConection("")
        '================================declaracion de variables locales ======================================
        Dim res As Boolean
        query = "UPDATE Recibos "
        query &= "SET fec_recibo = '" & v_fec_recibo & "' "
        query &= "WHERE (id_recibo = " & idRecibo & ")"

        res = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
        Return res

    End Function

    ''' <summary>
    ''' Returns the last duplicate message set by an existence check, or the earlier text if none
    ''' has been set since limpiarMensajedeError.
    ''' </summary>
    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setfk_id_operario(ByVal fk_id_operario As String)
        v_fk_id_operario = fk_id_operario
    End Sub

    Public Sub setnro_suc_recibo(ByVal nro_suc_recibo As String)
        v_nro_suc_recibo = nro_suc_recibo
    End Sub

    Public Sub setnro_recibo(ByVal nro_recibo As String)
        v_nro_recibo = nro_recibo
    End Sub

    Public Sub setnro_recibo_pda(ByVal nro_recibo_pda As String)
        v_nro_recibo_pda = nro_recibo_pda
    End Sub

    Public Sub setobs_recibo(ByVal obs_recibo As String)
        v_obs_recibo = obs_recibo
    End Sub

    ''' <summary>
    ''' CDate parses the input with the current culture, and the result is stored as "yyyy-MM-dd
    ''' HH:mm:ss" so that it can be pasted straight into SQL. Text CDate cannot parse throws here
    ''' rather than at save time.
    ''' </summary>
    Public Sub setfec_recibo(ByVal fec_recibo As String)
        v_fec_recibo = Format(CDate(fec_recibo), "yyyy-MM-dd HH:mm:ss")
    End Sub

    ''' <summary>
    ''' Keeps only the date part in yyyy-MM-dd form, so any time of day given is dropped.
    ''' </summary>
    Public Sub setfec_comision_recibo(ByVal fec_comision_recibo As String)
        v_fec_comision_recibo = Format(CDate(fec_comision_recibo), "yyyy-MM-dd")
    End Sub

    Public Sub setfk_id_cliente(ByVal fk_id_cliente As String)
        v_fk_id_cliente = fk_id_cliente
    End Sub

    Public Sub setfk_id_tipo_recibo(ByVal fk_id_tipo_recibo As String)
        v_fk_id_tipo_recibo = fk_id_tipo_recibo
    End Sub

    Public Sub setporcentaje_comision(ByVal porcentaje_comision As String)
        v_porcentaje_comision = porcentaje_comision
    End Sub
    Public Sub setes_anulado(ByVal es_anulado As String)
        v_es_anulado = es_anulado
    End Sub
    ''' <summary>
    ''' Rounds to two decimals in the current culture's format. For example, 7 becomes 7,00 under a
    ''' comma culture; guardarRecibo's CDbl reads it back in that same culture, and InvariantCulture
    ''' then sends 7.
    ''' </summary>
    Public Sub setsaldo_ctacte(ByVal saldo_ctacte As String)
        v_saldo_ctacte = Format(CDbl(saldo_ctacte), "0.00")
    End Sub
    ''' <summary>
    ''' Loads one receipt, plus its client name, operario description and type data, into the
    ''' fields. The joins are written as WHERE conditions, so they act as inner joins: a receipt
    ''' whose client, operario or type row is missing yields no row.
    ''' </summary>
    Public Sub getRecibo(ByVal idRecibo As Long)
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        conPostgreSQL.openConection("")
        query = "SELECT "
        query &= "r.id_recibo, "
        query &= "r.fec_recibo, "
        query &= "r.fec_comision_recibo, "
        query &= "r.nro_recibo, "
        query &= "r.es_anulado, "
        query &= "r.porcentaje_comision, "
        query &= "r.nro_suc_recibo, "
        query &= "r.obs_recibo, "
        query &= "r.saldo_ctacte, "
        query &= "r.fk_id_cliente, "
        query &= "r.fk_id_tipo_recibo, "
        query &= "c.raz_soc_cliente, "
        query &= "r.fk_id_operario, "
        query &= "o.des_operario, "
        query &= "tr.des_tipo_recibo, "
        query &= "tr.es_ctacte "
        query &= "FROM Recibos AS r, "
        query &= "Clientes AS c, "
        query &= "Operarios AS o, "
        query &= "tipos_recibos AS tr "
        query &= "WHERE r.fk_id_cliente = c.id_cliente "
        query &= "AND r.fk_id_tipo_recibo = tr.id_tipo_recibo "
        query &= "AND r.fk_id_operario = o.id_operario "
        query &= "AND r.id_recibo = " & idRecibo & " "
        conPostgreSQL.consultas(query)

        ' The connection is closed before the getCampo calls, so the fields below are read from
        ' the same conPostgreSQL object after the statement has run.
        conPostgreSQL.closeConection()
        ' Numeric columns pass through obtenerNumeroNoNulo and the others through
        ' obtenerValorNoNulo, so the get methods that convert to Long receive text from these
        ' helpers rather than a database null.
        v_id_recibo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_recibo"))
        v_fec_recibo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_recibo"))
        v_fec_comision_recibo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_comision_recibo"))
        v_nro_suc_recibo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_suc_recibo"))
        v_es_anulado = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_anulado"))
        v_porcentaje_comision = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("porcentaje_comision"))

        v_nro_recibo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("nro_recibo"))
        v_obs_recibo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("obs_recibo"))
        v_fk_id_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cliente"))
        v_raz_soc_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("raz_soc_cliente"))
        v_fk_id_tipo_recibo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_tipo_recibo"))
        v_des_tipo_recibo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_tipo_recibo"))
        v_fk_id_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_operario"))
        v_des_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_operario"))
        v_es_ctacte = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_ctacte"))
        v_saldo_ctacte = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("saldo_ctacte"))

    End Sub

    ''' <summary>
    ''' Returns True if at least one receipt references the client. Any row count above zero gives
    ''' the same result.
    ''' </summary>
    Public Function existeCliente_en_Recibo(ByVal idCliente As Long) As Boolean
        Dim salida As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        conPostgreSQL.openConection("")
        query = "SELECT * "
        query &= "FROM Recibos "
        query &= "WHERE (fk_id_cliente = " & idCliente & ") "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio = True Then
            salida = False
        Else
            salida = True
        End If

        conPostgreSQL.closeConection()
        Return salida
    End Function

    ''' <summary>
    ''' Returns True if at least one receipt references the operario, by the same empty-or-not test
    ''' as existeCliente_en_Recibo.
    ''' </summary>
    Public Function existeOperario_en_Recibos(ByVal idOperario As Long) As Boolean
        Dim salida As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        conPostgreSQL.openConection("")
        query = "SELECT * "
        query &= "FROM Recibos "
        query &= "WHERE fk_id_operario = " & idOperario & " "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio = True Then
            salida = False
        Else
            salida = True
        End If

        conPostgreSQL.closeConection()
        Return salida
    End Function

    ''' <summary>
    ''' Like the other Long getters, this converts the stored string implicitly, so it only works
    ''' once the field holds numeric text. After nuevoRecibo it holds an empty string.
    ''' </summary>
    Public Function getid_recibo() As Long
        Return v_id_recibo
    End Function

    Public Function getnro_recibo() As Long
        Return v_nro_recibo
    End Function

    Public Function getnro_suc_recibo() As Long
        Return v_nro_suc_recibo
    End Function

    Public Function getfec_recibo() As String
        Return v_fec_recibo
    End Function

    Public Function getfec_comision_recibo() As String
        Return v_fec_comision_recibo
    End Function

    Public Function getobs_recibo() As String
        Return v_obs_recibo
    End Function

    Public Function getfk_id_operario() As String
        Return v_fk_id_operario
    End Function

    Public Function getdes_operario() As String
        Return v_des_operario
    End Function

    Public Function getporcentaje_comision() As String
        Return v_porcentaje_comision
    End Function

    Public Function getes_anulado() As String
        Return v_es_anulado
    End Function

    ''' <summary>
    ''' Meaningful only after existeReciboPDA has found a row, because nothing else assigns
    ''' v_fk_id_vendedor.
    ''' </summary>
    Public Function getfk_id_vendedor() As String
        Return v_fk_id_vendedor
    End Function

    Public Function getfk_id_cliente() As Long
        Return v_fk_id_cliente
    End Function

    Public Function getraz_soc_cliente() As String
        Return v_raz_soc_cliente
    End Function

    Public Function getfk_id_tipo_recibo() As Long
        Return v_fk_id_tipo_recibo
    End Function

    Public Function getdes_tipo_recibo() As String
        Return v_des_tipo_recibo
    End Function

    Public Function getes_ctacte() As String
        Return v_es_ctacte
    End Function

    Public Function getsaldo_ctacte() As String
        Return v_saldo_ctacte
    End Function

    Public Function getnro_recibo_pda() As String
        Return v_nro_recibo_pda
    End Function

    ''' <summary>
    ''' Tests whether a row with this id exists, without loading any of its fields.
    ''' </summary>
    Public Function existeRecibo_xID(ByVal IDRecibo As Long) As Boolean
        Dim salida As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        conPostgreSQL.openConection("")
        query = "SELECT r.id_recibo "
        query &= "FROM Recibos AS r "
        query &= "WHERE (r.id_recibo  = " & IDRecibo & ") "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio = True Then
            salida = False
        Else
            salida = True

        End If

        conPostgreSQL.closeConection()
        Return salida

    End Function

    ''' <summary>
    ''' Returns True only when the receipt exists and its type has es_ctacte false. A missing
    ''' receipt and a cuenta corriente type both give False, so the result alone cannot tell the two
    ''' apart.
    ''' </summary>
    Public Function existeRecibo_EsCtaCteFalse(ByVal IDRecibo As Long) As Boolean
        Dim salida As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        conPostgreSQL.openConection("")
        query = "SELECT r.id_recibo "
        query &= "FROM Recibos AS r, "
        query &= "Tipos_Recibos AS tr "
        query &= "WHERE r.fk_id_tipo_recibo = tr.id_tipo_recibo "
        query &= "AND r.id_recibo  = " & IDRecibo & " "
        query &= "AND tr.es_ctacte  = False "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio = True Then
            salida = False
        Else
            salida = True

        End If

        conPostgreSQL.closeConection()
        Return salida

    End Function

    ''' <summary>
    ''' Duplicate check on branch and number. On a hit it also sets MensajedeError and v_id_recibo
    ''' to the id read from the result, so a later nuevoRecibo call would clear that id.
    ''' </summary>
    Public Function existeRecibo(ByVal nro_suc As Long, ByVal nro As Long, ByVal idTipo As Long) As Boolean
        Dim salida As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        conPostgreSQL.openConection("")
        query = "SELECT r.id_recibo "
        query &= "FROM Recibos AS r "
        query &= "WHERE (r.nro_recibo = " & nro & ") "
        query &= "AND (r.nro_suc_recibo = " & nro_suc & ") "
        ' An idTipo of 0 drops the type filter. For example, existeRecibo(1, 250, 0) matches
        ' receipt 250 of branch 1 of any type, while idTipo 2 matches it only within type 2.
        If Not idTipo = 0 Then
            query &= "AND (r.fk_id_tipo_recibo = " & idTipo & ") "
        End If

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio = True Then
            salida = False
        Else

            MensajedeError = "El recibo con este número ya ha sido cargado !"
            ' When several rows match, the id stored here is whichever row getCampo reads from the
            ' result.
            v_id_recibo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_recibo"))

            salida = True

        End If

        conPostgreSQL.closeConection()
        Return salida
    End Function

    ''' <summary>
    ''' Duplicate check for an edit: it ignores the receipt being edited, so saving a receipt with
    ''' its own unchanged number does not report itself as a duplicate.
    ''' </summary>
    Public Function existeRecibo_Actualizar(ByVal nro_suc As Long, ByVal nro As Long, _
                                            ByVal idTipo As Long, ByVal idRecibo As Long) As Boolean
        Dim salida As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        conPostgreSQL.openConection("")
        query = "SELECT r.id_recibo "
        query &= "FROM Recibos AS r "
        query &= "WHERE (r.nro_recibo = " & nro & ") "
        query &= "AND (r.nro_suc_recibo = " & nro_suc & ") "
        ' The type filter is always applied here, so passing 0 matches only rows whose type id is
        ' 0, unlike existeRecibo.
        query &= "AND (r.fk_id_tipo_recibo = " & idTipo & ") "
        query &= "AND (r.id_recibo <> " & idRecibo & ") "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio = True Then
            salida = False
        Else

            MensajedeError = "El recibo con este número ya ha sido cargado !"
            v_id_recibo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_recibo"))

            salida = True

        End If

        conPostgreSQL.closeConection()
        Return salida
    End Function

    ''' <summary>
    ''' Looks for a receipt on the given branch whose number is still NULL, which is what
    ''' guardarRecibo stores for number 0. On a hit, the found id is put in v_id_recibo.
    ''' </summary>
    Public Function existeReciboNoImpreso(ByVal nroSucFiscal As Integer) As Boolean
        Dim salida As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "* "
        query &= "FROM Recibos AS r "
        ' IS NULL is required here because the comparison nro_recibo = NULL never matches in SQL.
        query &= "WHERE (r.nro_recibo IS NULL ) "
        query &= "AND (r.nro_suc_recibo = " & nroSucFiscal & ") "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio = True Then
            salida = False
        Else
            v_id_recibo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_recibo"))
            salida = True

        End If

        conPostgreSQL.closeConection()
        Return salida
    End Function

    ''' <summary>
    ''' Deletes only the Recibos row. The link rows in the *_en_Recibos tables that the importe
    ''' queries read are not touched by this statement.
    ''' </summary>
    Public Function eliminarRecibo(ByVal idRecibo As Long) As Boolean
        '================================declaracion de variables locales ======================================
        Dim salida As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        query &= "FROM Recibos "
        query &= "WHERE (id_recibo = " & idRecibo & ") "

        salida = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()
        Return salida
    End Function

    ''' <summary>
    ''' Highest receipt number used on a branch for one type. MAX ignores NULL numbers. For example,
    ''' numbers 10, 11 and NULL give 11. With no rows, MAX yields NULL, which then goes through
    ''' obtenerNumeroNoNulo.
    ''' </summary>
    Public Function getMayor_Nro_Recibo(ByVal nro_suc As Long, ByVal idTipo As Long) As Long
        Dim salida As Long
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        conPostgreSQL.openConection("")
        query = "SELECT MAX(r.nro_recibo) AS nroRecibo "
        query &= "FROM Recibos AS r "
        query &= "WHERE (r.nro_suc_recibo = " & nro_suc & ") "
        query &= "AND (r.fk_id_tipo_recibo = " & idTipo & ") "

        conPostgreSQL.consultas(query)

        salida = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("nroRecibo"))

        conPostgreSQL.closeConection()
        Return salida

    End Function

    ''' <summary>
    ''' Computes the receipt's total in one SQL statement: the sum of its cash, other means, bank
    ''' movements, cheques, card movements and retentions, minus the credit notes attached to it.
    ''' Each part is wrapped in Coalesce, so a payment kind with no linked rows adds 0 instead of
    ''' turning the whole sum into NULL.
    ''' </summary>
    Public Function traerImporteRecibo(ByVal idRecibo As Long) As Double
        Dim salida As Double
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        conPostgreSQL.openConection("")

        ' The outer SUM runs over the single Recibos row picked by id. An aggregate without GROUP
        ' BY still returns one row when the id does not exist, with a NULL value that
        ' obtenerNumeroNoNulo then handles.
        query = "SELECT SUM("
        query &= "Coalesce("
        ' Cash amounts are multiplied by imp_equivalente_peso, so an amount of 100 at a rate of
        ' 3.5 counts as 350.
        query &= "(SELECT SUM(emp.imp_efectivo_medio_de_pago * emp.imp_equivalente_peso) "
        query &= "FROM "
        query &= "Efectivo_Medio_de_Pago AS emp, "
        query &= "Efectivo_Medio_De_Pago_en_Recibos AS empr "
        query &= "WHERE "
        query &= "emp.id_efectivo_medio_de_pago = empr.fk_id_efectivo_medio_de_pago "
        query &= "AND empr.fk_id_recibo = r.id_recibo) "
        query &= ",0)"

        query &= " + "

        query &= "Coalesce("
        query &= "(SELECT SUM(omp.imp_otro_medio_de_pago) "
        query &= "FROM "
        query &= "Otro_Medio_de_Pago AS omp, "
        query &= "Otro_Medio_De_Pago_en_Recibos AS ompr "
        query &= "WHERE "
        query &= "omp.id_otro_medio_de_pago = ompr.fk_id_otro_medio_de_pago "
        query &= "AND ompr.fk_id_recibo = r.id_recibo) "
        query &= ",0)"

        query &= " + "

        query &= "Coalesce("
        query &= "(SELECT SUM(mcb.imp_movimiento_cuenta_bancaria) "
        query &= "FROM "
        query &= "Movimientos_Cuentas_Bancarias AS mcb, "
        query &= "Movimientos_Cuenta_Bancaria_en_Recibos AS mcbr "
        query &= "WHERE "
        query &= "mcb.id_movimiento_cuenta_bancaria = mcbr.fk_id_movimiento_cuenta_bancaria "
        query &= "AND mcbr.fk_id_recibo = r.id_recibo) "
        query &= ",0)"

        query &= " + "

        query &= "Coalesce("
        query &= "(SELECT SUM(c.imp_cheque) "
        query &= "FROM "
        query &= "Cheques AS c, "
        query &= "Cheques_en_Recibos AS cr "
        query &= "WHERE "
        query &= "c.id_cheque = cr.fk_id_cheque "
        query &= "AND cr.fk_id_recibo = r.id_recibo) "
        query &= ",0)"

        query &= " + "

        query &= "Coalesce("
        query &= "(SELECT SUM(mtc.imp_movimiento_tarjeta_credito) "
        query &= "FROM "
        query &= "Movimientos_tarjeta_credito AS mtc, "
        query &= "Movimientos_tarjeta_credito_en_Recibos AS mtcr "
        query &= "WHERE "
        query &= "mtc.id_movimiento_tarjeta_credito = mtcr.fk_id_movimiento_tarjeta_credito "
        query &= "AND mtcr.fk_id_recibo = r.id_recibo) "
        query &= ",0)"

        query &= " + "

        ' ABS makes retentions always add to the total, whether their amounts are stored as
        ' positive or negative. For example, -40 and 40 both add 40.
        query &= "ABS("
        query &= "Coalesce("
        query &= "(SELECT SUM(cor.imp_comprobante_retencion) "
        query &= "FROM "
        query &= "Comprobantes_Retenciones AS cor, "
        query &= "Comprobantes_Retenciones_en_Recibos AS corr "
        query &= "WHERE "
        query &= "cor.id_comprobante_retencion = corr.fk_id_comprobante_retencion "
        query &= "AND corr.fk_id_recibo = r.id_recibo) "
        query &= ",0)"
        query &= ")"

        query &= " + "

        ' Credit notes linked to the receipt: the block below adds up each note's full amount and
        ' the trailing "* -1" turns it into a deduction. If no credit notes are linked, the
        ' aggregates give NULL and the Coalesce turns it into 0.
        query &= "Coalesce("
        query &= "("

        query &= "(SELECT "
        ' Per item, base = quantity × net price. The item percentage is applied as base + porc ×
        ' base / 100, and the note's header percentage is applied the same way to that result. For
        ' example, quantity 2 at 100 with both percentages at 0 gives 200.
        query &= "SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "+ "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100) ) "

        query &= "+ "
        ' IVA is the item's percentage of the same adjusted amount. Continuing the example, 21
        ' percent of 200 adds 42, giving 242, which becomes -242 in the receipt total.
        query &= "SUM(icv.porc_iva_item_comprobante_venta * "
        query &= "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "+ "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100) ) "
        query &= "/ 100) "

        query &= "+ "
        ' Internal taxes are per unit, so they are multiplied by the quantity before summing.
        query &= "(SUM(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta)) "

        query &= "+ "
        query &= "Coalesce( "
        query &= "SUM((SELECT SUM(pcv.imp_percepcion) "
        query &= "FROM percepciones_x_comprobantes_ventas AS pcv "
        query &= "WHERE pcv.fk_id_comprobante_venta = cv.id_comprobante_venta) "
        ' The perception subquery returns the note's whole perception total on every item row of
        ' the join. The CASE keeps it only on the item with the lowest id, so it is counted once
        ' per note. For example, with items 7 and 8 and perceptions of 50, only row 7 contributes,
        ' giving 50 rather than 100.
        query &= "* (CASE WHEN icv.id_item_comprobante_venta = (SELECT MIN(icv2.id_item_comprobante_venta) FROM Items_Comprobantes_Ventas AS icv2 WHERE icv2.fk_id_comprobante_venta = cv.id_comprobante_venta) THEN 1 ELSE 0 END) "
        query &= "), 0 ) "

        query &= "FROM "
        query &= "Comprobantes_ventas AS cv, "
        query &= "Items_Comprobantes_ventas AS icv, "
        query &= "Notas_Creditos_Ventas_en_Recibos AS ncvr "
        query &= "WHERE ncvr.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query &= "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query &= "AND ncvr.fk_id_recibo = r.id_recibo) "
        query &= ") * -1"
        query &= ",0)"

        query &= ")"

        query &= " As Importe "
        query &= "FROM Recibos AS r "
        query &= "WHERE r.id_recibo = " & idRecibo & " "

        conPostgreSQL.consultas(query)
        ' Both branches yield 0 when nothing is found, and CDbl converts the helper's result to
        ' the Double that callers receive.
        If Not conPostgreSQL.estaVacio = True Then
            salida = CDbl(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe")))
        Else
            salida = 0
        End If

        conPostgreSQL.closeConection()
        Return salida
    End Function

    ''' <summary>
    ''' Same total as traerImporteRecibo, minus what the receipt has already applied to cuenta
    ''' corriente adjustments and to sales vouchers. For example, a total of 1000 with 600 applied
    ''' to an invoice and 100 to an adjustment gives 300.
    ''' </summary>
    Public Function traerImporteReciboSinImputar(ByVal idRecibo As Long) As Double
        Dim salida As Double
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        conPostgreSQL.openConection("")

        query = "SELECT SUM("
        query &= "Coalesce("
        query &= "(SELECT SUM(emp.imp_efectivo_medio_de_pago * emp.imp_equivalente_peso) "
        query &= "FROM "
        query &= "Efectivo_Medio_de_Pago AS emp, "
        query &= "Efectivo_Medio_De_Pago_en_Recibos AS empr "
        query &= "WHERE "
        query &= "emp.id_efectivo_medio_de_pago = empr.fk_id_efectivo_medio_de_pago "
        query &= "AND empr.fk_id_recibo = r.id_recibo) "
        query &= ",0)"

        query &= " + "

        query &= "Coalesce("
        query &= "(SELECT SUM(omp.imp_otro_medio_de_pago) "
        query &= "FROM "
        query &= "Otro_Medio_de_Pago AS omp, "
        query &= "Otro_Medio_De_Pago_en_Recibos AS ompr "
        query &= "WHERE "
        query &= "omp.id_otro_medio_de_pago = ompr.fk_id_otro_medio_de_pago "
        query &= "AND ompr.fk_id_recibo = r.id_recibo) "
        query &= ",0)"

        query &= " + "

        query &= "Coalesce("
        query &= "(SELECT SUM(mcb.imp_movimiento_cuenta_bancaria) "
        query &= "FROM "
        query &= "Movimientos_Cuentas_Bancarias AS mcb, "
        query &= "Movimientos_Cuenta_Bancaria_en_Recibos AS mcbr "
        query &= "WHERE "
        query &= "mcb.id_movimiento_cuenta_bancaria = mcbr.fk_id_movimiento_cuenta_bancaria "
        query &= "AND mcbr.fk_id_recibo = r.id_recibo) "
        query &= ",0)"

        query &= " + "

        query &= "Coalesce("
        query &= "(SELECT SUM(c.imp_cheque) "
        query &= "FROM "
        query &= "Cheques AS c, "
        query &= "Cheques_en_Recibos AS cr "
        query &= "WHERE "
        query &= "c.id_cheque = cr.fk_id_cheque "
        query &= "AND cr.fk_id_recibo = r.id_recibo) "
        query &= ",0)"

        query &= " + "

        query &= "Coalesce("
        query &= "(SELECT SUM(mtc.imp_movimiento_tarjeta_credito) "
        query &= "FROM "
        query &= "Movimientos_tarjeta_credito AS mtc, "
        query &= "Movimientos_tarjeta_credito_en_Recibos AS mtcr "
        query &= "WHERE "
        query &= "mtc.id_movimiento_tarjeta_credito = mtcr.fk_id_movimiento_tarjeta_credito "
        query &= "AND mtcr.fk_id_recibo = r.id_recibo) "
        query &= ",0)"

        query &= " + "

        query &= "ABS("
        query &= "Coalesce("
        query &= "(SELECT SUM(cor.imp_comprobante_retencion) "
        query &= "FROM "
        query &= "Comprobantes_Retenciones AS cor, "
        query &= "Comprobantes_Retenciones_en_Recibos AS corr "
        query &= "WHERE "
        query &= "cor.id_comprobante_retencion = corr.fk_id_comprobante_retencion "
        query &= "AND corr.fk_id_recibo = r.id_recibo) "
        query &= ",0)"
        query &= ")"

        query &= " + "

        query &= "Coalesce("
        query &= "("
        query &= "(SELECT "
        query &= "SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "+ "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100) ) "

        query &= "+ "
        query &= "SUM(icv.porc_iva_item_comprobante_venta * "
        query &= "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "+ "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100) ) "
        query &= "/ 100) "

        query &= "+ "
        query &= "(SUM(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta)) "

        query &= "+ "
        query &= "Coalesce( "
        query &= "SUM((SELECT SUM(pcv.imp_percepcion) "
        query &= "FROM percepciones_x_comprobantes_ventas AS pcv "
        query &= "WHERE pcv.fk_id_comprobante_venta = cv.id_comprobante_venta) "
        query &= "* (CASE WHEN icv.id_item_comprobante_venta = (SELECT MIN(icv2.id_item_comprobante_venta) FROM Items_Comprobantes_Ventas AS icv2 WHERE icv2.fk_id_comprobante_venta = cv.id_comprobante_venta) THEN 1 ELSE 0 END) "
        query &= "), 0 ) "

        query &= "FROM "
        query &= "Comprobantes_ventas AS cv, "
        query &= "Items_Comprobantes_ventas AS icv, "
        query &= "Notas_Creditos_Ventas_en_Recibos AS ncvr "
        query &= "WHERE ncvr.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query &= "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query &= "AND ncvr.fk_id_recibo = r.id_recibo) "
        query &= ") * -1"
        query &= ",0)"
        query &= ")"

        ' The subtracted SUM uses Coalesce on each applied-amount subquery, so a receipt that has
        ' not been applied anywhere keeps its full total.
        query &= "-"
        query &= "SUM("
        query &= "Coalesce("
        query &= "(SELECT "
        query &= "SUM (raccc.imp_recibo_en_ajuste_cuenta_corriente_cliente) "
        query &= "FROM Recibos_en_Ajustes_Cuenta_Corriente_Clientes AS raccc "
        query &= "WHERE raccc.fk_id_recibo = r.id_recibo) "
        query &= ",0)"

        query &= " + "

        query &= "Coalesce("
        query &= "(SELECT "
        query &= "SUM (rcv.imp_recibo_en_comprobante_venta) "
        query &= "FROM Recibos_en_Comprobantes_Ventas AS rcv "
        query &= "WHERE rcv.fk_id_recibo = r.id_recibo) "
        query &= ",0)"
        query &= ")"

        ' The double quotes keep the alias in mixed case, because PostgreSQL folds unquoted
        ' identifiers to lower case; the getCampo call below uses this exact spelling.
        query &= " AS ""TotalSinImputar"" "
        query &= "FROM Recibos AS r "
        query &= "WHERE r.id_recibo = " & idRecibo & " "

        conPostgreSQL.consultas(query)
        If Not conPostgreSQL.estaVacio = True Then
            salida = CDbl(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("TotalSinImputar")))
        Else
            salida = 0
        End If

        conPostgreSQL.closeConection()
        Return salida
    End Function

    ''' <summary>
    ''' Looks up a receipt by the key stored in nro_recibo_pda. On a hit it loads the id, client,
    ''' the client's operario as vendedor, and the type's es_ctacte, and sets the duplicate message.
    ''' </summary>
    Public Function existeReciboPDA(ByVal nroPDA As String) As Boolean
        Dim salida As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        conPostgreSQL.openConection("")
        query = "SELECT r.id_recibo, "
        query &= "r.nro_recibo, "
        query &= "r.nro_suc_recibo, "
        query &= "r.fk_id_cliente, "
        ' This reads c.fk_id_operario from Clientes, so v_fk_id_vendedor holds the client's
        ' assigned operario, which can differ from the operario saved on the receipt.
        query &= "c.fk_id_operario, "
        query &= "tr.es_ctacte "
        query &= "FROM Recibos AS r, "
        query &= "tipos_recibos AS tr, "
        query &= "Clientes AS c "
        query &= "WHERE r.fk_id_cliente = c.id_cliente "
        query &= "AND r.fk_id_tipo_recibo = tr.id_tipo_recibo "
        query &= "AND r.nro_recibo_pda = '" & Replace(nroPDA, "'", "''") & "' "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio = True Then
            salida = False
        Else

            MensajedeError = "El recibo con este número ya ha sido cargado !"
            v_id_recibo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_recibo"))
            v_fk_id_cliente = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_cliente"))
            v_fk_id_vendedor = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_operario"))

            ' Replaces the PDA key with text built from the branch and receipt numbers, passed to
            ' completarConCerosIzquierda with widths 4 and 8 and joined by a dash.
            v_nro_recibo_pda = util.completarConCerosIzquierda(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("nro_suc_recibo")), 4)
            v_nro_recibo_pda &= "-"
            v_nro_recibo_pda &= util.completarConCerosIzquierda(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("nro_recibo")), 8)

            v_es_ctacte = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_ctacte"))

            salida = True

        End If

        conPostgreSQL.closeConection()
        Return salida

    End Function

    ''' <summary>
    ''' Insert used for receipts carrying a PDA key. Compared with guardarRecibo, it also writes
    ''' nro_recibo_pda, does not write fec_carga_recibo, and writes nro_recibo as given even when it
    ''' is 0.
    ''' </summary>
    Public Function guardarReciboPDA() As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL


        conPostgreSQL.openConection("")
        '================================declaracion de variables locales ======================================
        Dim salida As Boolean

        query = "INSERT INTO Recibos "
        query &= "(fec_recibo, "
        query &= "fec_comision_recibo, "
        query &= "nro_recibo, "
        query &= "nro_recibo_pda, "
        query &= "nro_suc_recibo, "
        query &= "es_anulado, "
        query &= "obs_recibo, "
        query &= "porcentaje_comision, "
        query &= "saldo_ctacte, "
        query &= "fk_id_cliente, "
        query &= "fk_id_operario, "
        query &= "fk_id_tipo_recibo) "
        query &= "VALUES ('" & v_fec_recibo & "', "
        query &= "'" & v_fec_comision_recibo & "', "
        query &= CLng(v_nro_recibo) & ", "
        ' An empty PDA key is stored as NULL rather than as an empty string. Since nuevoRecibo
        ' sets it to empty, a receipt whose key was never set gets NULL.
        If v_nro_recibo_pda = "" Then
            query &= "Null, "
        Else
            query &= "'" & Replace(v_nro_recibo_pda, "'", "''") & "', "
        End If
        query &= CLng(v_nro_suc_recibo) & ", "
        query &= CBool(v_es_anulado) & ", "
        query &= "'" & Replace(v_obs_recibo, "'", "''") & "', "
        query &= CDbl(v_porcentaje_comision).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= CDbl(v_saldo_ctacte).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= CLng(v_fk_id_cliente) & ", "
        query &= CLng(v_fk_id_operario) & ", "
        query &= CLng(v_fk_id_tipo_recibo) & ") "
        salida = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return salida

    End Function
End Class
