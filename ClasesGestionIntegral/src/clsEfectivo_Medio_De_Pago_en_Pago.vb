' Manages the Efectivo_Medio_de_Pago_en_Pagos rows, which tie a cash payment entry to a payment in
' Pagos and to a cash box. The set methods collect the three ids as text,
' guardarEfectivo_Medio_de_Pago_en_Pago inserts them, and getEfectivo_Medio_de_Pago_en_Pago loads
' one link by its own id. Links can be deleted by cash entry or by payment. existeEMP_en_Pago
' checks whether a cash entry is used in a payment and, when it is, keeps the cash box name, the
' payment date and a formatted description for getdes_caja, getfecha and getdetalle. Every
' database call replaces conPostgreSQL with a new connection and closes it after one statement.
Imports ClasesConexionGestionIntegral
Public Class clsEfectivo_Medio_De_Pago_en_Pago
    Private util As New clsUtilidades
    Private MensajedeError As String
    Private query As String

    Private v_id_efectivo_medio_de_pago_en_pago As String
    Private v_fk_id_pago As String
    Private v_fk_id_efectivo_medio_de_pago As String
    Private v_fk_id_caja As String
    Private v_des_caja As String
    Private v_fecha As String
    Private v_detalle As String

    ''' <summary>
    ''' Clears only the id fields. v_des_caja, v_fecha and v_detalle keep whatever the last
    ''' existeEMP_en_Pago stored.
    ''' </summary>
    Public Sub nuevoEfectivo_Medio_de_Pago_en_Pago()
        v_id_efectivo_medio_de_pago_en_pago = ""
        v_fk_id_efectivo_medio_de_pago = ""
        v_fk_id_pago = ""
        v_fk_id_caja = ""
    End Sub

    ''' <summary>
    ''' Inserts the link with the id column omitted, so the database assigns it. Each stored string
    ''' must parse with CLng, or the call throws while building the VALUES list.
    ''' </summary>
    Public Function guardarEfectivo_Medio_de_Pago_en_Pago() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "INSERT INTO Efectivo_Medio_de_Pago_en_Pagos "
        query = query + "(fk_id_pago, "
        query = query + "fk_id_caja, "
        query = query + "fk_id_efectivo_medio_de_pago) "
        query = query & "VALUES (" & CLng(v_fk_id_pago) & ", "
        query = query & CLng(v_fk_id_caja) & ", "
        query = query & CLng(v_fk_id_efectivo_medio_de_pago) & ") "
        guardarEfectivo_Medio_de_Pago_en_Pago = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return guardarEfectivo_Medio_de_Pago_en_Pago
    End Function

    Public Function getMensajedeError() As String
        getMensajedeError = MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setfk_id_efectivo_medio_de_pago(ByVal fk_id_efectivo_medio_de_pago As String)
        v_fk_id_efectivo_medio_de_pago = fk_id_efectivo_medio_de_pago
    End Sub

    Public Sub setfk_id_pago(ByVal fk_id_pago As String)
        v_fk_id_pago = fk_id_pago
    End Sub

    Public Sub setfk_id_caja(ByVal fk_id_caja As String)
        v_fk_id_caja = fk_id_caja
    End Sub


    ''' <summary>
    ''' Like the other Long getters, this throws on an empty string, for example after
    ''' nuevoEfectivo_Medio_de_Pago_en_Pago.
    ''' </summary>
    Public Function getfk_id_caja() As Long
        Return CLng(v_fk_id_caja)
    End Function

    ''' <summary>
    ''' Loads one link by its primary key, without joins. The columns are read after closeConection,
    ''' so they come from the rows consultas kept.
    ''' </summary>
    Public Sub getEfectivo_Medio_de_Pago_en_Pago(ByVal id_efectivo_medio_de_pago_en_pago As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT empp.id_efectivo_medio_de_pago_en_pago, "
        query = query + "empp.fk_id_pago, "
        query = query + "empp.fk_id_caja, "
        query = query + "empp.fk_id_efectivo_medio_de_pago "
        query = query + "FROM Efectivo_Medio_de_Pago_en_Pagos AS empp "
        query = query & "WHERE empp.id_efectivo_medio_de_pago_en_pago = " & id_efectivo_medio_de_pago_en_pago & " "
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        v_id_efectivo_medio_de_pago_en_pago = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_efectivo_medio_de_pago_en_pago"))
        v_fk_id_efectivo_medio_de_pago = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_efectivo_medio_de_pago"))
        v_fk_id_pago = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_pago"))
        v_fk_id_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_caja"))
    End Sub

    Public Function getfk_id_efectivo_medio_de_pago() As Long
        Return CLng(v_fk_id_efectivo_medio_de_pago)
    End Function

    Public Function getid_efectivo_medio_de_pago_en_pago() As Long
        Return CLng(v_id_efectivo_medio_de_pago_en_pago)
    End Function

    Public Function getfk_id_pago() As Long
        Return CLng(v_fk_id_pago)
    End Function

    ''' <summary>
    ''' Filters on the cash entry id, not on the link id, so every link row of that entry is
    ''' removed, whether there is one or several.
    ''' </summary>
    Public Function eliminarEfectivo_Medio_de_Pago_en_Pago(ByVal fk_id_efectivo_medio_de_pago As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        query = query + "FROM Efectivo_Medio_de_Pago_en_Pagos "
        query = query & "WHERE (fk_id_efectivo_medio_de_pago = " & fk_id_efectivo_medio_de_pago & ") "
        eliminarEfectivo_Medio_de_Pago_en_Pago = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
        Return eliminarEfectivo_Medio_de_Pago_en_Pago
    End Function

    ''' <summary>
    ''' Removes every cash link of the payment, for example before its cash lines are stored again
    ''' or the payment is dropped.
    ''' </summary>
    Public Function eliminarEfectivo_Medio_de_Pago_en_Pago_x_idPago(ByVal fk_id_pago As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        query = query + "FROM Efectivo_Medio_de_Pago_en_Pagos "
        query = query & "WHERE (fk_id_pago = " & fk_id_pago & ") "
        eliminarEfectivo_Medio_de_Pago_en_Pago_x_idPago = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
        Return eliminarEfectivo_Medio_de_Pago_en_Pago_x_idPago
    End Function

    ''' <summary>
    ''' Returns True only when the cash entry has a link row and the joins to Pagos, cajas,
    ''' Tipos_Pagos and Proveedores all find a match. These are plain inner joins, so a link whose
    ''' payment type or supplier row is missing reports False. When several rows match, only the
    ''' current row's values are stored.
    ''' </summary>
    Public Function existeEMP_en_Pago(ByVal idEMP As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' Double-quoted aliases keep their capitals in PostgreSQL, which lets getCampo("Caja"),
        ' ("Fecha") and ("Detalle") find the columns.
        query = "SELECT c.des_caja AS ""Caja"", "
        query = query + "p.fec_pago AS ""Fecha"", "
        query = query + "tp.des_tipo_Pago "
        query = query + "|| ' ' || "
        ' The detail is the payment type, a space, the branch number zero-padded to 4 digits, "-",
        ' the payment number zero-padded to 8 digits, ": " and the supplier name. For example,
        ' type "OP", branch 3 and number 125 give "OP 0003-00000125: " followed by the name.
        ' repeat with a count of zero or less yields an empty string, so longer numbers are kept
        ' whole.
        query = query + "(((repeat('0', 4 - length(text(p.nro_suc_pago))) || p.nro_suc_pago) "
        query = query + "|| '-') || "
        query = query + "repeat('0', 8 - length(text(p.nro_pago)))) || p.nro_pago "
        query = query + "|| ': '  ||  pro.raz_soc_proveedor AS ""Detalle"" "
        query = query + "FROM Proveedores AS pro, "
        query = query + "efectivo_medio_de_pago_en_Pagos AS empp, "
        query = query + "cajas AS c, "
        query = query + "Tipos_Pagos AS tp, "
        query = query + "Pagos AS p "
        query = query & "WHERE empp.fk_id_efectivo_medio_de_pago = " & idEMP & " "
        query = query + "AND empp.fk_id_pago = p.id_Pago "
        query = query + "AND empp.fk_id_caja = c.id_caja "
        query = query + "AND p.fk_id_tipo_Pago = tp.id_tipo_Pago "
        query = query + "AND p.fk_id_proveedor = pro.id_proveedor "
        conPostgreSQL.consultas(query)
        ' Reading the fields is skipped when nothing matched, so the stored description values
        ' stay unchanged on a False result.
        If conPostgreSQL.estaVacio Then
            existeEMP_en_Pago = False
        Else
            v_des_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("Caja"))
            ' The date is kept as the text getCampo returns, without the reformatting used on
            ' write.
            v_fecha = util.obtenerValorNoNulo(conPostgreSQL.getCampo("Fecha"))
            v_detalle = util.obtenerValorNoNulo(conPostgreSQL.getCampo("Detalle"))
            existeEMP_en_Pago = True
        End If
        conPostgreSQL.closeConection()
        Return existeEMP_en_Pago
    End Function

    Public Function getfecha() As String
        Return v_fecha
    End Function

    Public Function getdes_caja() As String
        Return v_des_caja
    End Function


    Public Function getdetalle() As String
        Return v_detalle
    End Function

End Class
