''' <summary>
''' Holds one cheque transfer between two cash boxes as text fields and moves it to and from the
''' cajas_transferencias_cheques table. Callers fill the fields through the set methods, or load
''' them with getCajaTransferenciaCheque, and then call guardar or actualizar, which build SQL text
''' from those fields. The get methods read the fields back. Each database method assigns a new
''' conPostgreSQL, opens it, runs one statement and closes it, so no connection is kept between
''' calls. MensajedeError is only read and cleared in this class.
''' </summary>
Public Class clsCaja_Transferencia_Cheque

    Private util As clsUtilidades
    Private MensajedeError, query As String

    ''' <summary>
    ''' All fields are kept as text. Numeric ids become numbers only when CLng runs, either while
    ''' SQL is being built or inside a Long getter.
    ''' </summary>
    Private v_id_caja_transferencia_cheque As String
    Private v_fec_caja_transferencia_cheque As String
    Private v_obs_caja_transferencia_cheque As String
    Private v_fk_id_operario As String
    ''' <summary>
    ''' The des_* descriptions are filled only by the joins in getCajaTransferenciaCheque and are
    ''' never written to the database.
    ''' </summary>
    Private v_des_operario As String
    Private v_fk_id_cheque As String
    Private v_fk_id_caja_origen As String
    Private v_des_caja_origen As String
    Private v_fk_id_caja_destino As String
    Private v_des_caja_destino As String

    Sub New()
        util = New clsUtilidades
    End Sub

    ''' <summary>
    ''' Blanks the editable fields before a new record is built. The des_* descriptions keep
    ''' whatever the last load put there.
    ''' </summary>
    Sub nuevoCajaTransferenciaCheque()
        v_id_caja_transferencia_cheque = ""
        v_fec_caja_transferencia_cheque = ""
        v_fk_id_operario = ""
        v_obs_caja_transferencia_cheque = ""
        v_fk_id_cheque = ""
        v_fk_id_caja_destino = ""
        v_fk_id_caja_origen = ""
    End Sub

    ''' <summary>
    ''' Inserts a new row. The id column is left out of the column list, so the database supplies it
    ''' and v_id_caja_transferencia_cheque stays unchanged.
    ''' </summary>
    Function guardarCajaTransferenciaCheque() As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        'Armo la consulta
        query = "INSERT INTO cajas_transferencias_cheques "
        query += "(fec_caja_transferencia_cheque, "
        query += "obs_caja_transferencia_cheque, "
        query += "fk_id_operario, "
        query += "fk_id_caja_destino, "
        query += "fk_id_caja_origen, "
        query += "fk_id_cheque) "
        ' The date is quoted as it stands, so it should already be in the yyyy-MM-dd HH:mm:ss form
        ' that setfec_caja_transferencia_cheque produces.
        query += "VALUES ('" & v_fec_caja_transferencia_cheque & "', "
        ' Single quotes in the observation are doubled so they stay inside the SQL literal. For
        ' example, it's becomes it''s.
        query += "'" & Replace(v_obs_caja_transferencia_cheque, "'", "''") & "', "
        ' CLng throws on empty or non-numeric text, so the operator, both box ids and the cheque
        ' id must all be set before this call.
        query += CLng(v_fk_id_operario) & ", "
        query += CLng(v_fk_id_caja_destino) & ", "
        query += CLng(v_fk_id_caja_origen) & ", "
        query += CLng(v_fk_id_cheque) & ") "

        guardarCajaTransferenciaCheque = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Overwrites every editable column of the row whose id is passed in, using the current field
    ''' values. The object's own id field is not used.
    ''' </summary>
    Function actualizarCajaTransferenciaCheque(ByVal idcaja_transferencia_cheque As Long) As Boolean
        'Obtener la conexion
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        'Armo la consulta
        query = "UPDATE cajas_transferencias_cheques "
        query += "SET fec_caja_transferencia_cheque = '" & v_fec_caja_transferencia_cheque & "', "

        query += "obs_caja_transferencia_cheque = '" & Replace(v_obs_caja_transferencia_cheque, "'", "''") & "', "
        query += "fk_id_operario = " & CLng(v_fk_id_operario) & ", "
        query += "fk_id_caja_destino = " & CLng(v_fk_id_caja_destino) & ", "
        query += "fk_id_caja_origen = " & CLng(v_fk_id_caja_origen) & ", "
        query += "fk_id_cheque = " & CLng(v_fk_id_cheque) & " "
        query += "WHERE (id_caja_transferencia_cheque = " & idcaja_transferencia_cheque & ")"

        actualizarCajaTransferenciaCheque = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Function

    Function getMensajedeError() As String
        getMensajedeError = MensajedeError
    End Function

    Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Sub setobs_caja_transferencia_cheque(ByVal obs_caja_transferencia_cheque As String)
        v_obs_caja_transferencia_cheque = obs_caja_transferencia_cheque
    End Sub

    Sub setfec_caja_transferencia_cheque(ByVal fec_caja_transferencia_cheque As String)
        ' CDate parses the text with the current culture and throws if it cannot. The result is
        ' normalized to yyyy-MM-dd HH:mm:ss so that the insert and update can embed it directly.
        v_fec_caja_transferencia_cheque = Format(CDate(fec_caja_transferencia_cheque), "yyyy-MM-dd HH:mm:ss")
    End Sub

    Sub setfk_id_operario(ByVal fk_id_operario As String)
        v_fk_id_operario = fk_id_operario
    End Sub

    Sub setfk_id_cheque(ByVal fk_id_cheque As String)
        v_fk_id_cheque = fk_id_cheque
    End Sub

    Sub setfk_id_caja_origen(ByVal fk_id_caja_origen As String)
        v_fk_id_caja_origen = fk_id_caja_origen
    End Sub

    Sub setfk_id_caja_destino(ByVal fk_id_caja_destino As String)
        v_fk_id_caja_destino = fk_id_caja_destino
    End Sub

    ''' <summary>
    ''' Loads one transfer by id into every field, including the operator name and the descriptions
    ''' of the origin and destination boxes.
    ''' </summary>
    Sub getCajaTransferenciaCheque(ByVal idcaja_transferencia_cheque As Long)
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        'Armo la consulta
        query = "SELECT "
        query += "ctc.id_caja_transferencia_cheque, "
        query += "ctc.fec_caja_transferencia_cheque, "
        query += "ctc.obs_caja_transferencia_cheque, "
        query += "ctc.fk_id_operario, "
        query += "o.des_operario, "
        query += "ctc.fk_id_caja_origen, "
        query += "ctc.fk_id_caja_destino, "
        query += "ctc.fk_id_cheque, "
        ' Box descriptions come from correlated subqueries, so a box id with no match gives NULL
        ' instead of removing the row.
        query += "(SELECT c.des_caja FROM cajas AS c WHERE ctc.fk_id_caja_destino = c.id_caja) AS des_caja_destino, "
        query += "(SELECT c.des_caja FROM cajas AS c WHERE ctc.fk_id_caja_origen = c.id_caja) AS des_caja_origen "
        ' The operator table is joined through WHERE, which acts as an inner join: a transfer
        ' whose fk_id_operario has no operarios row returns no row at all.
        query += "FROM cajas_transferencias_cheques AS ctc, "
        query += "operarios AS o "
        query += "WHERE ctc.fk_id_operario = o.id_operario "
        query += "AND ctc.id_caja_transferencia_cheque = " & idcaja_transferencia_cheque & " "

        'Consulta la BD
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        'Cargo los datos devueltos de la BD
        v_id_caja_transferencia_cheque = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_caja_transferencia_cheque"))
        v_fec_caja_transferencia_cheque = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_caja_transferencia_cheque"))
        v_obs_caja_transferencia_cheque = util.obtenerValorNoNulo(conPostgreSQL.getCampo("obs_caja_transferencia_cheque"))
        v_fk_id_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_operario"))
        v_des_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_operario"))
        v_fk_id_cheque = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cheque"))
        v_fk_id_caja_destino = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_caja_destino"))
        v_fk_id_caja_origen = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_caja_origen"))
        v_des_caja_destino = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_caja_destino"))
        v_des_caja_origen = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_caja_origen"))
    End Sub

    ''' <summary>
    ''' Returns True when any cheque linked to receipt idRecibo through cheques_en_recibos has at
    ''' least one transfer row whose operator exists. Only whether the result is empty is checked;
    ''' the selected columns are never read.
    ''' </summary>
    Function existenChequesTransferido(ByVal idRecibo As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        'Armo la consulta
        query = "SELECT "
        query += "ctc.id_caja_transferencia_cheque, "
        query += "ctc.fec_caja_transferencia_cheque, "
        query += "ctc.obs_caja_transferencia_cheque, "
        query += "ctc.fk_id_operario, "
        query += "o.des_operario, "
        query += "ctc.fk_id_caja_origen, "
        query += "ctc.fk_id_caja_destino, "
        query += "ctc.fk_id_cheque, "
        query += "(SELECT c.des_caja FROM cajas AS c WHERE ctc.fk_id_caja_destino = c.id_caja) AS des_caja_destino, "
        query += "(SELECT c.des_caja FROM cajas AS c WHERE ctc.fk_id_caja_origen = c.id_caja) AS des_caja_origen "
        query += "FROM cajas_transferencias_cheques AS ctc, "
        query += "cheques_en_recibos AS cr, "
        query += "operarios AS o "
        query += "WHERE ctc.fk_id_operario = o.id_operario "
        query += "AND ctc.fk_id_cheque = cr.fk_id_cheque "
        query += "AND cr.fk_id_recibo = " & idRecibo & " "

        'Consulta la BD
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            existenChequesTransferido = False
        Else
            existenChequesTransferido = True
        End If
        conPostgreSQL.closeConection()
    End Function

    Function getid_caja_transferencia_cheque() As Long
        ' CLng of an empty id throws InvalidCastException. The id is empty after
        ' nuevoCajaTransferenciaCheque and before any load.
        getid_caja_transferencia_cheque = CLng(v_id_caja_transferencia_cheque)
    End Function

    Function getfec_caja_transferencia_cheque() As String
        getfec_caja_transferencia_cheque = v_fec_caja_transferencia_cheque
    End Function

    Function getobs_caja_transferencia_cheque() As String
        getobs_caja_transferencia_cheque = v_obs_caja_transferencia_cheque
    End Function

    Function getfk_id_operario() As Long
        ' This throws in the same way when the operator id is empty.
        getfk_id_operario = CLng(v_fk_id_operario)
    End Function

    Function getdes_operario() As String
        getdes_operario = v_des_operario
    End Function

    Function getfk_id_cheque() As String
        getfk_id_cheque = v_fk_id_cheque
    End Function

    Function getfk_id_caja_destino() As String
        getfk_id_caja_destino = v_fk_id_caja_destino
    End Function

    Function getfk_id_caja_origen() As String
        getfk_id_caja_origen = v_fk_id_caja_origen
    End Function

    Function getdes_caja_origen() As String
        getdes_caja_origen = v_des_caja_origen
    End Function

    Function getdes_caja_destino() As String
        getdes_caja_destino = v_des_caja_destino
    End Function

    ''' <summary>
    ''' Deletes only the row matching the given id and returns the result of eliminacion.
    ''' </summary>
    Function eliminarcaja_transferencia_cheque(ByVal idcaja_transferencia_cheque As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query += "FROM cajas_transferencias_cheques "
        query += "WHERE (id_caja_transferencia_cheque = " & idcaja_transferencia_cheque & ") "

        eliminarcaja_transferencia_cheque = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function
End Class
