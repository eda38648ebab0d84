' Holds one transfer between two bank accounts and moves it to and from
' transferencias_entre_cuentas_bancarias. The setters fill string fields, and the two date setters
' store their dates as yyyy-MM-dd. guardar inserts a new row, actualizar changes only its number
' and date, and the visado methods set or clear the approval date.
' getTransferencia_Entre_Cuenta_Bancaria loads one row by id together with readable text for both
' accounts and the operario. The existe methods look for the same number on the same origin
' account, and on a match they store the found id and set MensajedeError for getMensajedeError.
Imports ClasesConexionGestionIntegral

Public Class clsTransferencia_Entre_Cuenta_Bancaria

    Private util As clsUtilidades
    ''' <summary>
    ''' Only the two duplicate checks set this, and only when they find a match. It keeps its text
    ''' until limpiarMensajedeError clears it, because nuevo does not reset it.
    ''' </summary>
    Private MensajedeError As String
    Private query As String

    Private v_id_transferencia_entre_cuenta_bancaria As String
    Private v_nro_transferencia_entre_cuenta_bancaria As String
    Private v_obs_transferencia_entre_cuenta_bancaria As String
    Private v_fk_id_cuenta_bancaria_origen As String
    Private v_fec_transferencia_entre_cuenta_bancaria As String
    Private v_fec_visado_transferencia_entre_cuenta_bancaria As String
    Private v_imp_transferencia_entre_cuenta_bancaria As String
    Private v_fk_id_operario As String
    ''' <summary>
    ''' These three description fields have no setters and are filled only by
    ''' getTransferencia_Entre_Cuenta_Bancaria. They are display text and are never written to the
    ''' table.
    ''' </summary>
    Private v_des_operario As String
    Private v_des_cuenta_origen As String
    Private v_des_cuenta_destino As String
    Private v_fk_id_cuenta_bancaria_destino As String

    Public Sub New()
        util = New clsUtilidades()
    End Sub

    ''' <summary>
    ''' Clears the stored fields but not the three description fields, which keep the text of the
    ''' last loaded transfer. Because CLng and CDbl throw on an empty string, guardar needs both
    ''' account ids, the operario and the amount to be set after this call.
    ''' </summary>
    Public Sub nuevoTransferencia_Entre_Cuenta_Bancaria()
        v_obs_transferencia_entre_cuenta_bancaria = ""
        v_id_transferencia_entre_cuenta_bancaria = ""
        v_nro_transferencia_entre_cuenta_bancaria = ""
        v_fec_transferencia_entre_cuenta_bancaria = ""
        v_fk_id_cuenta_bancaria_origen = ""
        v_imp_transferencia_entre_cuenta_bancaria = ""
        v_fk_id_operario = ""
        v_fk_id_cuenta_bancaria_destino = ""
        v_fec_visado_transferencia_entre_cuenta_bancaria = ""
    End Sub

    ''' <summary>
    ''' The whole INSERT is built before a connection is created, so a failed CLng or CDbl
    ''' conversion throws without opening anything. The id and the visado date are not part of the
    ''' insert.
    ''' </summary>
    Public Function guardarTransferencia_Entre_Cuenta_Bancaria() As Boolean
        query = "INSERT INTO transferencias_entre_cuentas_bancarias "
        query += "(nro_transferencia_entre_cuenta_bancaria, "
        query += "obs_transferencia_entre_cuenta_bancaria, "
        query += "fec_transferencia_entre_cuenta_bancaria, "
        query += "fk_id_cuenta_bancaria_origen, "
        query += "fk_id_cuenta_bancaria_destino, "
        query += "fk_id_operario, "
        query += "imp_transferencia_entre_cuenta_bancaria) "
        ' The number and the observation have their single quotes doubled, so 12'3 is written as
        ' '12''3' and stays a single literal.
        query += "VALUES ('" + Replace(v_nro_transferencia_entre_cuenta_bancaria, "'", "''") + "', "
        query += "'" + Replace(v_obs_transferencia_entre_cuenta_bancaria, "'", "''") + "', "
        ' The date is not escaped. It holds what setfec_transferencia_entre_cuenta_bancaria stored
        ' in yyyy-MM-dd form, or the empty string that nuevo leaves.
        query += "'" + v_fec_transferencia_entre_cuenta_bancaria + "', "
        query += CLng(v_fk_id_cuenta_bancaria_origen) & ", "
        query += CLng(v_fk_id_cuenta_bancaria_destino) & ", "
        query += CLng(v_fk_id_operario) & ", "
        ' CDbl reads the amount in the current culture and InvariantCulture writes it with a
        ' point, so "3,75" under a comma culture is inserted as 3.75.
        query += CDbl(v_imp_transferencia_entre_cuenta_bancaria).ToString(System.Globalization.CultureInfo.InvariantCulture) & ") "
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        guardarTransferencia_Entre_Cuenta_Bancaria = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Changes only the number and the date of the row. The accounts, amount, operario and
    ''' observation keep their stored values whatever the fields hold.
    ''' existeTransferencia_Entre_Cuenta_Bancaria_Actualizar performs the matching duplicate check
    ''' for an edit.
    ''' </summary>
    Public Function actualizarTransferencia_Entre_Cuenta_Bancaria(ByVal idTransferencia_Entre_Cuenta_Bancaria As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "UPDATE transferencias_entre_cuentas_bancarias "
        query += "SET nro_transferencia_entre_cuenta_bancaria = '" + Replace(v_nro_transferencia_entre_cuenta_bancaria, "'", "''") + "', "
        query += "fec_transferencia_entre_cuenta_bancaria = '" + v_fec_transferencia_entre_cuenta_bancaria + "' "
        query += "WHERE (id_transferencia_entre_cuenta_bancaria = " & idTransferencia_Entre_Cuenta_Bancaria & ")"
        actualizarTransferencia_Entre_Cuenta_Bancaria = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Writes v_fec_visado_transferencia_entre_cuenta_bancaria, so
    ''' setfec_visado_transferencia_entre_cuenta_bancaria must be called first. After nuevo, that
    ''' field is an empty string.
    ''' </summary>
    Public Function actualizarFechaVisado(ByVal idTransferencia_Entre_Cuenta_Bancaria As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "UPDATE transferencias_entre_cuentas_bancarias  "
        query += "SET fec_visado_transferencia_entre_cuenta_bancaria = '" + v_fec_visado_transferencia_entre_cuenta_bancaria + "' "
        query += "WHERE (id_transferencia_entre_cuenta_bancaria = " & idTransferencia_Entre_Cuenta_Bancaria & ")"
        actualizarFechaVisado = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Writing NULL makes existeTransferencia_Entre_Cuenta_Bancaria_NoVisado find the row again,
    ''' because that query matches only rows with a NULL visado date.
    ''' </summary>
    Public Function actualizarFechaVisadoANull(ByVal idTransferencia_Entre_Cuenta_Bancaria As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "UPDATE transferencias_entre_cuentas_bancarias  "
        query += "SET fec_visado_transferencia_entre_cuenta_bancaria = Null "
        query += "WHERE (id_transferencia_entre_cuenta_bancaria = " & idTransferencia_Entre_Cuenta_Bancaria & ")"
        actualizarFechaVisadoANull = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns True only when the id exists and its visado date is NULL. A transfer that already
    ''' has a visado date and an unknown id both give False.
    ''' </summary>
    Public Function existeTransferencia_Entre_Cuenta_Bancaria_NoVisado(ByVal idTransferencia_Entre_Cuenta_Bancaria As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT id_transferencia_entre_cuenta_bancaria "
        query += "FROM transferencias_entre_cuentas_bancarias "
        query += "WHERE (id_transferencia_entre_cuenta_bancaria = " & idTransferencia_Entre_Cuenta_Bancaria & ") "
        query += "AND (fec_visado_transferencia_entre_cuenta_bancaria IS NULL) "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            existeTransferencia_Entre_Cuenta_Bancaria_NoVisado = False
        Else
            existeTransferencia_Entre_Cuenta_Bancaria_NoVisado = True
        End If
        conPostgreSQL.closeConection()
    End Function

    Public Function getMensajedeError() As String
        getMensajedeError = MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setobs_transferencia_entre_cuenta_bancaria(ByVal obs_transferencia_entre_cuenta_bancaria As String)
        v_obs_transferencia_entre_cuenta_bancaria = obs_transferencia_entre_cuenta_bancaria
    End Sub

    Public Sub setnro_transferencia_entre_cuenta_bancaria(ByVal nro_transferencia_entre_cuenta_bancaria As String)
        v_nro_transferencia_entre_cuenta_bancaria = nro_transferencia_entre_cuenta_bancaria
    End Sub

    Public Sub setfec_transferencia_entre_cuenta_bancaria(ByVal fec_transferencia_entre_cuenta_bancaria As String)
        ' CDate parses the text in the current culture and Format rewrites it as yyyy-MM-dd, the
        ' form that guardar and actualizar put in their literals. Text that CDate cannot read
        ' throws.
        v_fec_transferencia_entre_cuenta_bancaria = Format(CDate(fec_transferencia_entre_cuenta_bancaria), "yyyy-MM-dd")
    End Sub

    Public Sub setfk_id_cuenta_bancaria_origen(ByVal fk_id_cuenta_bancaria_origen As String)
        v_fk_id_cuenta_bancaria_origen = fk_id_cuenta_bancaria_origen
    End Sub

    Public Sub setfk_id_cuenta_bancaria_destino(ByVal fk_id_cuenta_bancaria_destino As String)
        v_fk_id_cuenta_bancaria_destino = fk_id_cuenta_bancaria_destino
    End Sub

    Public Sub setfk_id_operario(ByVal fk_id_operario As String)
        v_fk_id_operario = fk_id_operario
    End Sub

    Public Sub setimp_transferencia_entre_cuenta_bancaria(ByVal imp_transferencia_entre_cuenta_bancaria As String)
        v_imp_transferencia_entre_cuenta_bancaria = imp_transferencia_entre_cuenta_bancaria
    End Sub

    Public Sub setfec_visado_transferencia_entre_cuenta_bancaria(ByVal fec_visado_transferencia_entre_cuenta_bancaria As String)
        ' Stores the date in the same yyyy-MM-dd form. actualizarFechaVisado writes this field
        ' unescaped.
        v_fec_visado_transferencia_entre_cuenta_bancaria = Format(CDate(fec_visado_transferencia_entre_cuenta_bancaria), "yyyy-MM-dd")
    End Sub

    ''' <summary>
    ''' The comma join with Operarios works as an inner join, so a transfer whose fk_id_operario has
    ''' no matching Operarios row returns no row at all. Each scalar subquery joins the account
    ''' number and bank name with ' - ', so account 123 at bank B gives "123 - B". If the account or
    ''' the bank is missing, the subquery gives NULL.
    ''' </summary>
    Public Sub getTransferencia_Entre_Cuenta_Bancaria(ByVal idTransferencia_Entre_Cuenta_Bancaria As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT "
        query += "tecb.id_transferencia_entre_cuenta_bancaria, "
        query += "tecb.nro_transferencia_entre_cuenta_bancaria, "
        query += "tecb.obs_transferencia_entre_cuenta_bancaria, "
        query += "tecb.fec_transferencia_entre_cuenta_bancaria, "
        query += "tecb.fk_id_cuenta_bancaria_origen, "
        query += "(SELECT "
        query += "cb.nro_cuenta_bancaria "
        query += "|| ' - ' || "
        query += "b.des_banco "
        query += "FROM Cuentas_Bancarias AS cb, Bancos AS b "
        query += "WHERE tecb.fk_id_cuenta_bancaria_origen = cb.id_cuenta_bancaria "
        query += "AND cb.fk_id_banco = b.id_banco) "
        ' The quoted alias keeps the exact case CuentaOrigen, and getCampo is later called with
        ' that exact name.
        query += "AS ""CuentaOrigen"", "
        query += "(SELECT "
        query += "cb.nro_cuenta_bancaria "
        query += "|| ' - ' || "
        query += "b.des_banco "
        query += "FROM Cuentas_Bancarias AS cb, Bancos AS b "
        query += "WHERE tecb.fk_id_cuenta_bancaria_destino = cb.id_cuenta_bancaria "
        query += "AND cb.fk_id_banco = b.id_banco) "
        query += "AS ""CuentaDestino"", "
        query += "tecb.fk_id_cuenta_bancaria_destino, "
        query += "tecb.fk_id_operario, "
        query += "o.des_operario, "
        query += "tecb.fec_visado_transferencia_entre_cuenta_bancaria, "
        query += "tecb.imp_transferencia_entre_cuenta_bancaria "
        query += "FROM transferencias_entre_cuentas_bancarias AS tecb, "
        query += "Operarios AS o "
        query += "WHERE tecb.fk_id_operario = o.id_operario "
        query += "AND tecb.id_transferencia_entre_cuenta_bancaria = " & idTransferencia_Entre_Cuenta_Bancaria & " "
        conPostgreSQL.consultas(query)
        ' The columns are read after closing, from the result that consultas already fetched.
        conPostgreSQL.closeConection()

        v_id_transferencia_entre_cuenta_bancaria = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_transferencia_entre_cuenta_bancaria"))
        v_nro_transferencia_entre_cuenta_bancaria = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_transferencia_entre_cuenta_bancaria"))
        v_obs_transferencia_entre_cuenta_bancaria = util.obtenerValorNoNulo(conPostgreSQL.getCampo("obs_transferencia_entre_cuenta_bancaria"))
        v_fec_transferencia_entre_cuenta_bancaria = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_transferencia_entre_cuenta_bancaria"))
        ' The date read from the database goes back through the setter, so it is held as
        ' yyyy-MM-dd, the same form the insert and update write. The visado date on the next lines
        ' is stored as read, without this step.
        If v_fec_transferencia_entre_cuenta_bancaria <> "" Then setfec_transferencia_entre_cuenta_bancaria(v_fec_transferencia_entre_cuenta_bancaria)
        v_fk_id_cuenta_bancaria_origen = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cuenta_bancaria_origen"))
        v_fk_id_cuenta_bancaria_destino = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cuenta_bancaria_destino"))
        v_des_cuenta_origen = util.obtenerValorNoNulo(conPostgreSQL.getCampo("CuentaOrigen"))
        v_des_cuenta_destino = util.obtenerValorNoNulo(conPostgreSQL.getCampo("CuentaDestino"))
        v_fk_id_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_operario"))
        v_des_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_operario"))
        v_fec_visado_transferencia_entre_cuenta_bancaria = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_visado_transferencia_entre_cuenta_bancaria"))
        v_imp_transferencia_entre_cuenta_bancaria = util.obtenerValorNoNulo(conPostgreSQL.getCampo("imp_transferencia_entre_cuenta_bancaria"))
    End Sub

    Public Function getid_transferencia_entre_cuenta_bancaria() As Long
        getid_transferencia_entre_cuenta_bancaria = CLng(v_id_transferencia_entre_cuenta_bancaria)
    End Function

    Public Function getobs_transferencia_entre_cuenta_bancaria() As String
        getobs_transferencia_entre_cuenta_bancaria = v_obs_transferencia_entre_cuenta_bancaria
    End Function

    Public Function getnro_transferencia_entre_cuenta_bancaria() As String
        getnro_transferencia_entre_cuenta_bancaria = v_nro_transferencia_entre_cuenta_bancaria
    End Function

    Public Function getfec_transferencia_entre_cuenta_bancaria() As String
        getfec_transferencia_entre_cuenta_bancaria = v_fec_transferencia_entre_cuenta_bancaria
    End Function

    ''' <summary>
    ''' CLng throws if the field is empty or not numeric.
    ''' </summary>
    Public Function getfk_id_cuenta_bancaria_origen() As Long
        getfk_id_cuenta_bancaria_origen = CLng(v_fk_id_cuenta_bancaria_origen)
    End Function

    Public Function getdes_cuenta_destino() As String
        getdes_cuenta_destino = v_des_cuenta_destino
    End Function

    Public Function getdes_cuenta_origen() As String
        getdes_cuenta_origen = v_des_cuenta_origen
    End Function

    ''' <summary>
    ''' CDbl reads the stored text in the current culture, and an empty field makes it throw.
    ''' </summary>
    Public Function getimp_transferencia_entre_cuenta_bancaria() As Double
        getimp_transferencia_entre_cuenta_bancaria = CDbl(v_imp_transferencia_entre_cuenta_bancaria)
    End Function

    ''' <summary>
    ''' Unlike the origin getter, this returns the stored text with no conversion, so an empty field
    ''' gives an empty string rather than an exception.
    ''' </summary>
    Public Function getfk_id_cuenta_bancaria_destino() As String
        getfk_id_cuenta_bancaria_destino = v_fk_id_cuenta_bancaria_destino
    End Function

    Public Function getfk_id_operario() As String
        getfk_id_operario = v_fk_id_operario
    End Function

    Public Function getdes_operario() As String
        getdes_operario = v_des_operario
    End Function

    Public Function getfec_visado_transferencia_entre_cuenta_bancaria() As String
        getfec_visado_transferencia_entre_cuenta_bancaria = v_fec_visado_transferencia_entre_cuenta_bancaria
    End Function

    ''' <summary>
    ''' A duplicate means the same number on the same origin account. The same number on a different
    ''' origin account returns False. On a match, the found row's id goes into
    ''' v_id_transferencia_entre_cuenta_bancaria, which getid_transferencia_entre_cuenta_bancaria
    ''' then returns, and MensajedeError is set.
    ''' </summary>
    Public Function existeTransferencia_Entre_Cuenta_Bancaria(ByVal nro As String, ByVal idCuentaBancaria As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT id_transferencia_entre_cuenta_bancaria "
        query += "FROM transferencias_entre_cuentas_bancarias "
        query += "WHERE (nro_transferencia_entre_cuenta_bancaria = '" & Replace(nro, "'", "''") & "') "
        query += "AND (fk_id_cuenta_bancaria_origen = " & idCuentaBancaria & ") "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            existeTransferencia_Entre_Cuenta_Bancaria = False
        Else
            MensajedeError = "El Deposito con este número ya ha sido cargado !"
            v_id_transferencia_entre_cuenta_bancaria = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_transferencia_entre_cuenta_bancaria"))
            existeTransferencia_Entre_Cuenta_Bancaria = True
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Runs the same check but leaves out the transfer being edited. Saving transfer 7 with its own
    ''' unchanged number finds no row and returns False, while another transfer that has that number
    ''' on the same origin account returns True.
    ''' </summary>
    Public Function existeTransferencia_Entre_Cuenta_Bancaria_Actualizar(ByVal nro As String, ByVal idTransferencia_Entre_Cuenta_Bancaria As Long, ByVal idCuentaBancaria As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT id_transferencia_entre_cuenta_bancaria "
        query += "FROM transferencias_entre_cuentas_bancarias "
        query += "WHERE (nro_transferencia_entre_cuenta_bancaria = '" & Replace(nro, "'", "''") & "') "
        query += "AND (fk_id_cuenta_bancaria_origen = " & idCuentaBancaria & ") "
        query += "AND (id_transferencia_entre_cuenta_bancaria <> " & idTransferencia_Entre_Cuenta_Bancaria & ") "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            existeTransferencia_Entre_Cuenta_Bancaria_Actualizar = False
        Else
            MensajedeError = "El Deposito con este número ya ha sido cargado !"
            v_id_transferencia_entre_cuenta_bancaria = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_transferencia_entre_cuenta_bancaria"))
            existeTransferencia_Entre_Cuenta_Bancaria_Actualizar = True
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Deletes only the row with this primary id. Deleting an unknown id matches no row.
    ''' </summary>
    Public Function eliminarTransferencia_Entre_Cuenta_Bancaria(ByVal idTransferencia_Entre_Cuenta_Bancaria As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        query += "FROM transferencias_entre_cuentas_bancarias "
        query += "WHERE (id_transferencia_entre_cuenta_bancaria = " & idTransferencia_Entre_Cuenta_Bancaria & ") "
        eliminarTransferencia_Entre_Cuenta_Bancaria = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function

End Class
