' Keeps one cheque's data as text fields and moves it to and from the Cheques table of a
' PostgreSQL database through clsConectarPostgreSQL. Callers fill the fields with nuevoCheque and
' the setters, then save with guardarCheque or actualizarCheque. They can also load a row with
' getCheque and read it through the getters. Every database method builds its SQL by concatenation
' into the shared query field, opens a fresh connection, runs one statement and closes the
' connection before returning. The existence checks set MensajedeError and v_id_cheque on a hit,
' and the state methods move a cheque between Activo, Entregado, Depositado, Rechazado and
' Cobrado.
Imports ClasesConexionGestionIntegral
''' <summary>
''' Each database method assigns a new clsConectarPostgreSQL to conPostgreSQL before using it, so no
''' method depends on a connection left open by an earlier call.
''' </summary>
Public Class clsCheque
    '--------------- UTILIDADES ---------------------------------
    Private util As clsUtilidades
    '--------------- MENSAJES DE ERROR -------------------------
    Private MensajedeError As String
    '--------------------- QUERYS A EJECUTAR ---------------------
    Private query As String
    '-------------------------- ATRIBUTOS ------------------------
    Private v_id_cheque As String
    ''' <summary>
    ''' All fields hold text, including numbers and dates; the date setters store their value
    ''' already normalised as yyyy-MM-dd, while the bank id and amount are kept as given and
    ''' converted only when used.
    ''' </summary>
    Private v_nro_cheque As String
    ''' <summary>
    ''' Written into SQL inside quotes but not escaped; in this class only setfec_ven_cheque and
    ''' getCheque give it a value other than an empty string.
    ''' </summary>
    Private v_fec_ven_cheque As String
    Private v_fk_id_banco As String
    Private v_loc_cheque As String
    Private v_imp_cheque As String
    Private v_fec_ent_cheque As String
    ''' <summary>
    ''' Only getCheque fills this; guardarCheque always inserts 'Activo', and the state methods
    ''' write the state straight to the table without updating this field.
    ''' </summary>
    Private v_estado_cheque As String
    Private v_tipo_cheque As String
    Private v_fec_dep_cheque As String
    ''' <summary>
    ''' Only nuevoCheque assigns this; actualizarEstado_de_Cheque_a_Depositado writes its own
    ''' parameter to SQL instead.
    ''' </summary>
    Private v_nro_operacion_deposito_cheque As String
    ''' <summary>
    ''' Read by actualizarFechaVisado, so setfec_visado_cheque or getCheque has to run before that
    ''' call.
    ''' </summary>
    Private v_fec_visado_cheque As String
    Private v_fec_rech_cheque As String
    '------------- ATRIBUTOS A PEDIDO -----------------------------
    Private v_des_banco As String

    Public Sub New()
        ' util supplies obtenerValorNoNulo and obtenerNumeroNoNulo for copying query results into
        ' the fields; the cheque fields stay Nothing until nuevoCheque, a setter or getCheque
        ' assigns them.
        util = New clsUtilidades
    End Sub
    '----------------------------------------------------------------
    '----------------------------------------------------------------
    '----------------------------- METODOS --------------------------
    '----------------------------------------------------------------
    '----------------------------------------------------------------
    Public Sub nuevoCheque()
        ' Resets the stored fields to empty strings but leaves v_des_banco as it was; afterwards
        ' getid_cheque, getfk_id_banco and getimp_cheque throw, because CLng and CDbl reject an
        ' empty string.
        v_tipo_cheque = ""
        v_id_cheque = ""
        v_nro_cheque = ""
        v_fec_ven_cheque = ""
        v_fk_id_banco = ""
        v_loc_cheque = ""
        v_imp_cheque = ""
        v_fec_ent_cheque = ""
        v_estado_cheque = ""
        v_fec_dep_cheque = ""
        v_fec_visado_cheque = ""
        v_fec_rech_cheque = ""
        v_nro_operacion_deposito_cheque = ""
    End Sub
    '------------------------- METODOS AFILIADOS A LA TABLA Cheques ----------------------
    Public Function guardarCheque() As Boolean
        ' Inserts a new row whose state is fixed to 'Activo'; id_cheque and the delivery, deposit,
        ' rejection and fec_visado_cheque dates are not supplied here. Returns what insercion
        ' reports, after the connection is closed.
        Dim idBanco As Long = CLng(v_fk_id_banco)
        Dim importe As Double = CDbl(v_imp_cheque)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "INSERT INTO Cheques "
        query = query & "(nro_cheque, "
        query = query & "fec_ven_cheque, "
        query = query & "fk_id_banco, "
        query = query & "tipo_cheque, "
        query = query & "loc_cheque, "
        query = query & "estado_cheque, "
        query = query & "imp_cheque) "
        query = query & "VALUES ('" & Replace(v_nro_cheque, "'", "''") & "', "
        query = query & "'" & v_fec_ven_cheque & "', "
        ' CLng and CDbl parse with the current culture and throw on an empty or non-numeric bank
        ' id or amount, so a cheque left blank by nuevoCheque fails at the start of this method,
        ' before the connection is opened.
        query = query & idBanco & ", "
        query = query & "'" & Replace(v_tipo_cheque, "'", "''") & "', "
        query = query & "'" & Replace(v_loc_cheque, "'", "''") & "', "
        query = query & "'Activo', "
        ' The invariant culture makes the decimal separator a dot whatever the machine's settings,
        ' so an amount of 1500.75 is written as 1500.75 and not 1500,75, which SQL would read as
        ' two separate values.
        query = query & importe.ToString(System.Globalization.CultureInfo.InvariantCulture) & ") "

        Dim resultadoInsercion As Boolean
        resultadoInsercion = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return resultadoInsercion
    End Function
    ''' <summary>
    ''' Rewrites the number, due date, type, locality and bank of an existing cheque; amount and
    ''' state are not touched. The query is built before the connection opens, so a non-numeric bank
    ''' id makes CLng throw without opening it. With idCheque 7, the statement ends WHERE (id_cheque
    ''' = 7).
    ''' </summary>
    Public Function actualizarCheque(ByVal idCheque As Long) As Boolean
        query = "UPDATE Cheques "
        query = query & "SET nro_cheque = '" & Replace(v_nro_cheque, "'", "''") & "', "
        query = query & "fec_ven_cheque = '" & v_fec_ven_cheque & "', "
        query = query & "tipo_cheque = '" & Replace(v_tipo_cheque, "'", "''") & "', "
        query = query & "loc_cheque = '" & Replace(v_loc_cheque, "'", "''") & "', "
        query = query & "fk_id_banco = " & CLng(v_fk_id_banco) & " "
        query = query & "WHERE (id_cheque = " & idCheque & ")"
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Dim resultadoActualizacion As Boolean
        resultadoActualizacion = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
        Return resultadoActualizacion
    End Function
    ''' <summary>
    ''' Only existeCheque, existeChequeActualizar and existeCheque_Actualizar set this message, when
    ''' they find a match, and only limpiarMensajedeError clears it. Callers should clear it before
    ''' a check so they do not read an older message.
    ''' </summary>
    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function
    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub
    '----------------------------- SETTERS -------------------------------
    Public Sub settipo_cheque(ByVal tipo_cheque As String)
        v_tipo_cheque = tipo_cheque
    End Sub
    Public Sub setloc_cheque(ByVal loc_cheque As String)
        v_loc_cheque = loc_cheque
    End Sub
    Public Sub setnro_cheque(ByVal nro_cheque As String)
        v_nro_cheque = nro_cheque
    End Sub
    Public Sub setfec_ven_cheque(ByVal fec_ven_cheque As String)
        ' CDate parses with the current culture and throws on text it cannot read. The result is
        ' kept as yyyy-MM-dd so it can go into SQL as a date literal however the user typed it;
        ' the other date setters below follow the same rule.
        v_fec_ven_cheque = Format(CDate(fec_ven_cheque), "yyyy-MM-dd")
    End Sub
    Public Sub setfk_id_banco(ByVal fk_id_banco As String)
        v_fk_id_banco = fk_id_banco
    End Sub
    Public Sub setimp_cheque(ByVal imp_cheque As String)
        ' Kept as typed; CDbl parses it in the current culture only in guardarCheque and
        ' getimp_cheque.
        v_imp_cheque = imp_cheque
    End Sub
    Public Sub setfec_dep_cheque(ByVal fec_dep_cheque As String)
        v_fec_dep_cheque = Format(CDate(fec_dep_cheque), "yyyy-MM-dd")
    End Sub
    Public Sub setfec_rech_cheque(ByVal fec_rech_cheque As String)
        v_fec_rech_cheque = Format(CDate(fec_rech_cheque), "yyyy-MM-dd")
    End Sub
    Public Sub setfec_visado_cheque(ByVal fec_visado_cheque As String)
        v_fec_visado_cheque = Format(CDate(fec_visado_cheque), "yyyy-MM-dd")
    End Sub
    '----------------------------------------------------------------
    '----------------------------------------------------------------
    '----------------------------- METODOS --------------------------
    '----------------------------------------------------------------
    '----------------------------------------------------------------
    Public Sub getCheque(ByVal idCheque As Long)
        ' Loads one cheque joined to its bank, so des_banco comes with it; a cheque whose
        ' fk_id_banco has no row in Bancos yields no result. The delivery, deposit, rejection and
        ' operation-number fields are not selected and keep whatever values they already had.
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query = query & "c.id_cheque, "
        query = query & "c.nro_cheque, "
        query = query & "c.fec_ven_cheque, "
        query = query & "c.fec_visado_cheque, "
        query = query & "c.fk_id_banco, "
        query = query & "b.des_banco, "
        query = query & "c.loc_cheque, "
        query = query & "c.tipo_cheque, "
        query = query & "c.estado_cheque, "
        query = query & "c.imp_cheque "
        query = query & "FROM Cheques AS c, "
        query = query & "Bancos AS b "
        query = query & "WHERE c.fk_id_banco = b.id_banco "
        query = query & "AND c.id_cheque = " & idCheque & " "
        conPostgreSQL.consultas(query)
        ' The getCampo reads below run after the connection is closed, so they depend on the
        ' result of consultas staying on the object; keep the close before or after the reads only
        ' as long as that holds.
        conPostgreSQL.closeConection()
        v_id_cheque = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_cheque"))
        v_nro_cheque = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_cheque"))
        v_fec_ven_cheque = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_ven_cheque"))
        v_fec_visado_cheque = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_visado_cheque"))
        v_fk_id_banco = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_banco"))
        v_des_banco = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_banco"))
        v_loc_cheque = util.obtenerValorNoNulo(conPostgreSQL.getCampo("loc_cheque"))
        v_estado_cheque = util.obtenerValorNoNulo(conPostgreSQL.getCampo("estado_cheque"))
        v_imp_cheque = util.obtenerValorNoNulo(conPostgreSQL.getCampo("imp_cheque"))
        v_tipo_cheque = util.obtenerValorNoNulo(conPostgreSQL.getCampo("tipo_cheque"))
    End Sub
    Public Function getid_cheque() As Long
        ' Throws when v_id_cheque is empty or not numeric, for example after nuevoCheque with no
        ' load or existence hit in between; existeCheque and its variants set it when they find a
        ' match.
        Return CLng(v_id_cheque)
    End Function
    Public Function getnro_cheque() As String
        Return v_nro_cheque
    End Function
    Public Function gettipo_cheque() As String
        Return v_tipo_cheque
    End Function
    Public Function getfec_ven_cheque() As String
        Return v_fec_ven_cheque
    End Function
    Public Function getfk_id_banco() As Long
        Return CLng(v_fk_id_banco)
    End Function
    Public Function getdes_banco() As String
        Return v_des_banco
    End Function
    Public Function getloc_cheque() As String
        Return v_loc_cheque
    End Function
    Public Function getimp_cheque() As Double
        ' CDbl parses in the current culture and throws on an empty amount.
        Return CDbl(v_imp_cheque)
    End Function
    Public Function getfec_ent_cheque() As String
        Return v_fec_ent_cheque
    End Function
    Public Function getfec_dep_cheque() As String
        Return v_fec_dep_cheque
    End Function
    Public Function getfec_rech_cheque() As String
        Return v_fec_rech_cheque
    End Function
    Public Function getestado_cheque() As String
        Return v_estado_cheque
    End Function
    Public Function getfec_visado_cheque() As String
        Return v_fec_visado_cheque
    End Function
    ''' <summary>
    ''' Looks for a cheque with the same number at the same bank, comparing the number exactly with
    ''' its quotes doubled. On a match it sets MensajedeError and stores the id returned by getCampo
    ''' in v_id_cheque, so getid_cheque then returns the existing cheque. With no match, both are
    ''' left untouched.
    ''' </summary>
    Public Function existeCheque(ByVal nro As String, ByVal idBanco As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT c.id_cheque "
        query = query & "FROM Cheques AS c "
        query = query & "WHERE (c.nro_cheque = '" & Replace(nro, "'", "''") & "') "
        query = query & "AND (c.fk_id_banco = " & idBanco & ") "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio = True Then
            conPostgreSQL.closeConection()
            Return False
        Else
            MensajedeError = "El cheque con este número ya ha sido cargado !"
            v_id_cheque = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_cheque"))
            conPostgreSQL.closeConection()
            Return True
        End If
    End Function
    ''' <summary>
    ''' Runs the same test as existeCheque but ignores the cheque whose id is idCheque, so an edit
    ''' that keeps its own number is not reported as a duplicate. With idCheque 7, only cheques
    ''' other than 7 with the same number and bank count.
    ''' </summary>
    Public Function existeChequeActualizar(ByVal nro As String, ByVal idBanco As Long, ByVal idCheque As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT c.id_cheque "
        query = query & "FROM Cheques AS c "
        query = query & "WHERE (c.nro_cheque = '" & Replace(nro, "'", "''") & "') "
        query = query & "AND (c.fk_id_banco = " & idBanco & ") "
        query = query & "AND (c.id_cheque <>  " & idCheque & ") "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio = True Then
            conPostgreSQL.closeConection()
            Return False
        Else
            MensajedeError = "El cheque con este número ya ha sido cargado !"
            v_id_cheque = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_cheque"))
            conPostgreSQL.closeConection()
            Return True
        End If
    End Function
    ''' <summary>
    ''' Returns True when at least one cheque points to idBanco, whatever its state; it sets neither
    ''' MensajedeError nor v_id_cheque.
    ''' </summary>
    Public Function existeCheque_de_Banco(ByVal idBanco As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT c.id_cheque "
        query = query & "FROM Cheques AS c "
        query = query & "WHERE (c.fk_id_banco = " & idBanco & ") "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio = True Then
            conPostgreSQL.closeConection()
            Return False
        Else
            conPostgreSQL.closeConection()
            Return True
        End If
    End Function
    ''' <summary>
    ''' Reads the state straight from the table without changing v_estado_cheque; an unknown id
    ''' gives an empty string instead of an error.
    ''' </summary>
    Public Function getestado_cheque(ByVal idCheque As Long) As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT estado_cheque "
        query = query & "FROM Cheques AS c "
        query = query & "WHERE (c.id_cheque = " & idCheque & ") "
        conPostgreSQL.consultas(query)
        Dim estado As String
        If conPostgreSQL.estaVacio Then
            estado = ""
        Else
            estado = util.obtenerValorNoNulo(conPostgreSQL.getCampo("estado_cheque"))
        End If
        conPostgreSQL.closeConection()
        Return estado
    End Function
    ''' <summary>
    ''' Builds the same query as existeChequeActualizar and has the same effects on MensajedeError
    ''' and v_id_cheque.
    ''' </summary>
    Public Function existeCheque_Actualizar(ByVal nro As String, ByVal idBanco As Long, ByVal idCheque As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT c.id_cheque "
        query = query & "FROM Cheques AS c "
        query = query & "WHERE (c.nro_cheque = '" & Replace(nro, "'", "''") & "') "
        query = query & "AND (c.fk_id_banco = " & idBanco & ") "
        query = query & "AND (c.id_cheque <> " & idCheque & ") "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio = True Then
            conPostgreSQL.closeConection()
            Return False
        Else
            MensajedeError = "El cheque con este número ya ha sido cargado !"
            v_id_cheque = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_cheque"))
            conPostgreSQL.closeConection()
            Return True
        End If
    End Function

    ''' <summary>
    ''' Deletes the row by id and returns what eliminacion reports; no existence or state check is
    ''' made first.
    ''' </summary>
    Public Function eliminarCheque(ByVal idCheque As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        query = query & "FROM Cheques "
        query = query & "WHERE (id_cheque = " & idCheque & ") "
        Dim resultadoEliminacion As Boolean
        resultadoEliminacion = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
        Return resultadoEliminacion
    End Function

    ''' <summary>
    ''' Returning a cheque to 'Activo' clears the delivery and deposit dates but leaves
    ''' fec_rech_cheque, fec_visado_cheque and nro_operacion_deposito_cheque as they are.
    ''' </summary>
    Public Function actualizarEstado_de_Cheque_a_Activo(ByVal idCheque As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "UPDATE Cheques "
        query = query & "SET estado_cheque = 'Activo', "
        query = query & "fec_ent_cheque = null, "
        query = query & "fec_dep_cheque = null "
        query = query & "WHERE (id_cheque = " & idCheque & ") "
        Dim resultadoActualizacion As Boolean
        resultadoActualizacion = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
        Return resultadoActualizacion
    End Function

    ''' <summary>
    ''' In one statement, resets every cheque that is neither Activo nor Rechazado and is not
    ''' referenced from any of the four link tables, clearing the delivery and deposit dates as
    ''' above.
    ''' </summary>
    Public Function actualizarEstado_de_Cheque_a_Activo_SinEnlazar() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "UPDATE Cheques "
        query = query & "SET estado_cheque = 'Activo', "
        query = query & "fec_ent_cheque = null, "
        query = query & "fec_dep_cheque = null "
        ' A row whose estado_cheque is NULL fails both <> tests in SQL and is left unchanged.
        query = query & "WHERE estado_cheque <> 'Activo' "
        query = query & "AND estado_cheque <> 'Rechazado' "
        ' In SQL, NOT IN against a subquery that returns any NULL fk_id_cheque is never true, so a
        ' single NULL in one link table keeps every row from passing that condition.
        query = query & "AND (id_cheque NOT IN (SELECT fk_id_cheque FROM cheques_en_pagos )) "
        query = query & "AND (id_cheque NOT IN (SELECT fk_id_cheque FROM cheques_a_cuentas_bancarias )) "
        query = query & "AND (id_cheque NOT IN (SELECT fk_id_cheque FROM cheques_en_movimientos_fondos )) "
        query = query & "AND (id_cheque NOT IN (SELECT fk_id_cheque FROM cheques_en_movimientos_caja )) "
        Dim resultadoActualizacion As Boolean
        resultadoActualizacion = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
        Return resultadoActualizacion
    End Function

    Public Function actualizarEstado_de_Cheque_a_Entregado(ByVal idCheque As Long, ByVal fec_ent_cheque As String) As Boolean
        ' The date is converted before the connection opens, so an unreadable date throws without
        ' touching the database; the converted value also stays in v_fec_ent_cheque for
        ' getfec_ent_cheque.
        v_fec_ent_cheque = Format(CDate(fec_ent_cheque), "yyyy-MM-dd")

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "UPDATE Cheques "
        query = query & "SET estado_cheque = 'Entregado', "
        query = query & "fec_ent_cheque = '" & v_fec_ent_cheque & "' "
        query = query & "WHERE (id_cheque = " & idCheque & ") "
        Dim resultadoActualizacion As Boolean
        resultadoActualizacion = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
        Return resultadoActualizacion
    End Function

    ''' <summary>
    ''' Records the deposit date and operation number. The operation number goes into SQL with its
    ''' quotes doubled but is not copied into v_nro_operacion_deposito_cheque, while the converted
    ''' date does stay in v_fec_dep_cheque.
    ''' </summary>
    Public Function actualizarEstado_de_Cheque_a_Depositado(ByVal idCheque As Long, ByVal fec_dep_cheque As String, ByVal nro_operacion_deposito_cheque As String) As Boolean
        v_fec_dep_cheque = Format(CDate(fec_dep_cheque), "yyyy-MM-dd")

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "UPDATE Cheques "
        query = query & "SET estado_cheque = 'Depositado', "
        query = query & "nro_operacion_deposito_cheque = '" & Replace(nro_operacion_deposito_cheque, "'", "''") & "', "
        query = query & "fec_dep_cheque = '" & v_fec_dep_cheque & "' "
        query = query & "WHERE (id_cheque = " & idCheque & ") "
        Dim resultadoActualizacion As Boolean
        resultadoActualizacion = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
        Return resultadoActualizacion
    End Function

    Public Function actualizarEstado_de_Cheque_a_Rechazado(ByVal idCheque As Long, ByVal fec_rech_cheque As String) As Boolean
        ' Follows the delivery and deposit updates: the converted date stays in v_fec_rech_cheque,
        ' and a later return to Activo does not clear it in the table.
        v_fec_rech_cheque = Format(CDate(fec_rech_cheque), "yyyy-MM-dd")

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "UPDATE Cheques "
        query = query & "SET estado_cheque = 'Rechazado', "
        query = query & "fec_rech_cheque = '" & v_fec_rech_cheque & "' "
        query = query & "WHERE (id_cheque = " & idCheque & ") "
        Dim resultadoActualizacion As Boolean
        resultadoActualizacion = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
        Return resultadoActualizacion
    End Function

    ''' <summary>
    ''' Only the state changes; no date column is written for this step.
    ''' </summary>
    Public Function actualizarEstado_de_Cheque_a_Cobrado(ByVal idCheque As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "UPDATE Cheques "
        query = query & "SET estado_cheque = 'Cobrado' "
        query = query & "WHERE (id_cheque = " & idCheque & ") "
        Dim resultadoActualizacion As Boolean
        resultadoActualizacion = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
        Return resultadoActualizacion
    End Function

    ''' <summary>
    ''' Writes whatever v_fec_visado_cheque holds; after nuevoCheque with no setfec_visado_cheque
    ''' call, that is an empty string inside quotes.
    ''' </summary>
    Public Function actualizarFechaVisado(ByVal idCheque As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "UPDATE Cheques  "
        query = query & "SET fec_visado_cheque = '" & v_fec_visado_cheque & "' "
        query = query & "WHERE (id_cheque = " & idCheque & ")"
        Dim resultadoActualizacion As Boolean
        resultadoActualizacion = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
        Return resultadoActualizacion
    End Function

    ''' <summary>
    ''' Clears fec_visado_cheque, the reverse of actualizarFechaVisado; after this,
    ''' existeCheque_NoVisado returns True for the cheque.
    ''' </summary>
    Public Function actualizarFechaVisadoANull(ByVal idCheque As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "UPDATE Cheques "
        query = query & "SET fec_visado_cheque = Null "
        query = query & "WHERE (id_cheque = " & idCheque & ")"
        Dim resultadoActualizacion As Boolean
        resultadoActualizacion = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
        Return resultadoActualizacion
    End Function

    ''' <summary>
    ''' Returns True only when the cheque exists and fec_visado_cheque is NULL. It returns False
    ''' both when that date is set and when idCheque matches no row, so it cannot serve alone as an
    ''' existence test.
    ''' </summary>
    Public Function existeCheque_NoVisado(ByVal idCheque As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT id_cheque "
        query = query & "FROM Cheques "
        query = query & "WHERE (id_cheque = " & idCheque & ") "
        query = query & "AND (fec_visado_cheque IS NULL) "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio = True Then
            conPostgreSQL.closeConection()
            Return False
        Else
            conPostgreSQL.closeConection()
            Return True
        End If
    End Function


End Class
