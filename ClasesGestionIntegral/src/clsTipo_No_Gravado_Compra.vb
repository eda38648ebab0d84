' Holds one non-taxed purchase type in memory, made of its description and a linked account id,
' and writes it to or reads it from tipos_no_gravados_compras. To write a row, call
' nuevoTipo_No_Gravado_Compra, fill the fields with the two setters, then call
' guardarTipo_No_Gravado_Compra for a new row or actualizarTipo_No_Gravado_Compra for an existing
' id. getTipo_No_Gravado_Compra loads all three fields for the getters. esTipoRepetido and
' esTipoRepetidoActualizar test a description against stored rows, and each database method
' assigns a new clsConectarPostgreSQL to the shared conPostgreSQL variable and closes it when
' done.
Imports ClasesConexionGestionIntegral

Public Class clsTipo_No_Gravado_Compra
    Private util As New clsUtilidades
    Private query As String

    Private v_id_tipo_no_gravado_compra As String
    Private v_des_tipo_no_gravado_compra As String
    ''' <summary>
    ''' The account id is held as text and converted with CLng only when SQL is built; the reset
    ''' value "0" becomes 0 in the statement.
    ''' </summary>
    Private v_fk_id_plan_de_cuenta As String

    Public Sub nuevoTipo_No_Gravado_Compra()
        v_id_tipo_no_gravado_compra = ""
        v_des_tipo_no_gravado_compra = ""
        v_fk_id_plan_de_cuenta = "0"
    End Sub

    Public Sub guardarTipo_No_Gravado_Compra()

        conPostgreSQL = New clsConectarPostgreSQL

        query = "INSERT INTO tipos_no_gravados_compras "
        query += "(des_tipo_no_gravado_compra, "
        query += "fk_id_plan_de_cuenta) "
        query += "VALUES ('" & Replace(v_des_tipo_no_gravado_compra, "'", "''") & "', "
        ' CLng runs while the text is built, before openConection below, so a non-numeric account
        ' id throws InvalidCastException before any connection is opened; an account id of "15"
        ' ends the statement with 15).
        query += CLng(v_fk_id_plan_de_cuenta) & ")"

        conPostgreSQL.openConection("")
        conPostgreSQL.insercion(query)

        conPostgreSQL.closeConection()

    End Sub

    Public Sub actualizarTipo_No_Gravado_Compra(ByVal id_tipo_no_gravado_compra As Long)

        conPostgreSQL = New clsConectarPostgreSQL

        query = "UPDATE tipos_no_gravados_compras "
        query += "SET des_tipo_no_gravado_compra = '" & Replace(v_des_tipo_no_gravado_compra, "'", "''") & "', "
        ' The description and the account link are always rewritten together, so both fields must
        ' hold the intended values first, or the account becomes 0 after a reset.
        query += "fk_id_plan_de_cuenta = " & CLng(v_fk_id_plan_de_cuenta) & " "

        query += "WHERE (id_tipo_no_gravado_compra = " & id_tipo_no_gravado_compra & ")"

        conPostgreSQL.openConection("")
        conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Sub

    Public Sub setfk_id_plan_de_cuenta(ByVal fk_id_plan_de_cuenta As String)
        v_fk_id_plan_de_cuenta = fk_id_plan_de_cuenta
    End Sub

    Public Sub setdes_tipo_no_gravado_compra(ByVal des_tipo_no_gravado_compra As String)
        v_des_tipo_no_gravado_compra = des_tipo_no_gravado_compra
    End Sub

    Public Sub getTipo_No_Gravado_Compra(ByVal id_tipo_no_gravado_compra As Long)

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT id_tipo_no_gravado_compra, "
        query += "des_tipo_no_gravado_compra, "
        query += "fk_id_plan_de_cuenta "

        query += "FROM tipos_no_gravados_compras "
        ' The id is placed in the statement as plain digits, and the three fields below are filled
        ' from the row that was read.
        query += "WHERE id_tipo_no_gravado_compra = " & id_tipo_no_gravado_compra & " "

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        v_id_tipo_no_gravado_compra = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_tipo_no_gravado_compra"))
        v_des_tipo_no_gravado_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_tipo_no_gravado_compra"))
        v_fk_id_plan_de_cuenta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_plan_de_cuenta"))

    End Sub

    Public Function getid_tipo_no_gravado_compra() As Long
        Return v_id_tipo_no_gravado_compra
    End Function

    Public Function getdes_tipo_no_gravado_compra() As String
        Return v_des_tipo_no_gravado_compra
    End Function

    ''' <summary>
    ''' Unlike the id getter, this returns the account id as the stored String without conversion.
    ''' </summary>
    Public Function getfk_id_plan_de_cuenta() As String
        Return v_fk_id_plan_de_cuenta
    End Function

    Public Function esTipoRepetido(ByVal des_tipo_no_gravado_compra As String) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query += "FROM tipos_no_gravados_compras "
        query += "WHERE (des_tipo_no_gravado_compra = '" & Replace(des_tipo_no_gravado_compra, "'", "''") & "')"

        conPostgreSQL.consultas(query)

        ' An empty result means no stored row uses this exact description, so the function returns
        ' False.
        If conPostgreSQL.estaVacio Then
            conPostgreSQL.closeConection()
            Return False
        End If

        conPostgreSQL.closeConection()
        Return True

    End Function

    Public Function esTipoRepetidoActualizar(ByVal des_tipo_no_gravado_compra As String, ByVal id_tipo_no_gravado_compra As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query += "FROM tipos_no_gravados_compras "
        query += "WHERE (des_tipo_no_gravado_compra = '" & Replace(des_tipo_no_gravado_compra, "'", "''") & "')"
        ' Without this exclusion the edited row would match its own description and would always
        ' be reported as repeated.
        query += "AND (id_tipo_no_gravado_compra <> " & id_tipo_no_gravado_compra & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            conPostgreSQL.closeConection()
            Return False
        End If

        conPostgreSQL.closeConection()
        Return True

    End Function

    Public Sub eliminarTipoNoGravadoCompra(ByVal id_tipo_no_gravado_compra As Long)

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query += "FROM tipos_no_gravados_compras "
        query += "WHERE (id_tipo_no_gravado_compra = " & id_tipo_no_gravado_compra & ") "

        ' Deletes by id only, and does nothing to rows in other tables that point at this type.
        conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()

    End Sub

End Class
