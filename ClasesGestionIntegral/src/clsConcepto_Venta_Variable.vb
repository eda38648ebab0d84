' Manages one row of conceptos_ventas_variables. Setters fill the v_ fields,
' guardarConceptoVentaVariable and actualizarConceptoVentaVariable write them, and
' getConceptoVentaVariable loads a row by id for the getters. The amount and active flag are held
' as strings and converted to a number and a boolean only when the SQL is built, so invalid text
' fails at that point. The duplicate-name checks set MensajedeError, which getMensajedeError reads
' and limpiarMensajedeError resets. Each database method replaces the shared conPostgreSQL object
' with a new connection and closes it before returning.
Imports ClasesConexionGestionIntegral

Public Class clsConcepto_Venta_Variable
    Dim util As New clsUtilidades
    Private MensajedeError As String
    Private query As String

    Dim v_id_concepto_venta_variable As String
    Dim v_des_concepto_venta_variable As String
    Dim v_es_activo As String
    Dim v_imp_neto_concepto_venta_variable As String

    ''' <summary>
    ''' The id field is not cleared, so getid_concepto_venta_variable still returns the last loaded
    ''' id after this call.
    ''' </summary>
    Public Sub nuevoConceptoVentaVariable()
        v_imp_neto_concepto_venta_variable = ""
        v_des_concepto_venta_variable = ""
        v_es_activo = ""
    End Sub

    Public Sub guardarConceptoVentaVariable()
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' The Try/Finally closes the connection even when CDbl or CBool throws on text it cannot
        ' convert, such as an empty string.
        Try

        query = "INSERT INTO conceptos_ventas_variables "
        query = query & "(des_concepto_venta_variable, "
        query = query & "imp_neto_concepto_venta_variable, "
        query = query & "es_activo)"
        query = query & "VALUES ('" & Replace(v_des_concepto_venta_variable, "'", "''") & "', "
        ' CDbl parses with the current culture, and ToString(InvariantCulture) always writes a dot
        ' as the decimal separator. So 12,5 typed under a comma-decimal culture becomes 12.5 in
        ' the SQL.
        query = query & CDbl(v_imp_neto_concepto_venta_variable).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        ' CBool turns True or False text into a Boolean. Concatenation writes it as True or False,
        ' unquoted literals that PostgreSQL accepts for a boolean column.
        query = query & CBool(v_es_activo) & ") "

        conPostgreSQL.insercion(query)
        Finally
        conPostgreSQL.closeConection()
        End Try
    End Sub

    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setdes_concepto_venta_variable(ByVal des_concepto_venta_variable As String)
        v_des_concepto_venta_variable = des_concepto_venta_variable
    End Sub

    Public Sub setimp_neto_concepto_venta_variable(ByVal imp_neto_concepto_venta_variable As String)
        v_imp_neto_concepto_venta_variable = imp_neto_concepto_venta_variable
    End Sub

    Public Sub setes_activo(ByVal es_activo As String)
        v_es_activo = es_activo
    End Sub

    Public Function actualizarConceptoVentaVariable(ByVal idConceptoVentaVariable As Int64) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' Uses the same conversions as guardarConceptoVentaVariable. The Finally closes the
        ' connection both on success and when a conversion fails.
        Try

        query = "UPDATE conceptos_ventas_variables "
        query = query & "SET des_concepto_venta_variable = '" & Replace(v_des_concepto_venta_variable, "'", "''") & "', "
        query = query & "imp_neto_concepto_venta_variable = " & CDbl(v_imp_neto_concepto_venta_variable).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & "es_activo = " & CBool(v_es_activo) & " "
        query = query & "WHERE (id_concepto_venta_variable = " & idConceptoVentaVariable & ")"

        ' The result is whatever conPostgreSQL.actualizacion returns. If CDbl or CBool throws, the
        ' exception propagates instead.
        actualizarConceptoVentaVariable = conPostgreSQL.actualizacion(query)

        Finally
        conPostgreSQL.closeConection()
        End Try
    End Function

    Public Function getid_concepto_venta_variable() As String
        Return v_id_concepto_venta_variable
    End Function

    Public Function getdes_concepto_venta_variable() As String
        Return v_des_concepto_venta_variable
    End Function

    Public Function getimp_neto_concepto_venta_variable() As String
        Return v_imp_neto_concepto_venta_variable
    End Function

    Public Function getes_activo() As String
        Return v_es_activo
    End Function

    Public Sub getConceptoVentaVariable(ByVal idConceptoVentaVariable As Int64)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT id_concepto_venta_variable, "
        query = query & "des_concepto_venta_variable, "
        query = query & "imp_neto_concepto_venta_variable, "
        query = query & "es_activo "
        query = query & "FROM conceptos_ventas_variables "
        query = query & "WHERE id_concepto_venta_variable = " & idConceptoVentaVariable & " "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        v_id_concepto_venta_variable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_concepto_venta_variable"))
        v_des_concepto_venta_variable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_concepto_venta_variable"))
        ' The amount goes through obtenerNumeroNoNulo and is stored back into a string field by
        ' implicit conversion.
        v_imp_neto_concepto_venta_variable = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_neto_concepto_venta_variable"))
        v_es_activo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_activo"))
    End Sub

    Public Function esConceptoVentaVariableRepetido(ByVal des_concepto_venta_variable As String) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM conceptos_ventas_variables "
        query = query & "WHERE (des_concepto_venta_variable = '" & Replace(des_concepto_venta_variable, "'", "''") & "')"

        conPostgreSQL.consultas(query)

        ' The description must match exactly, and any matching row counts as a duplicate,
        ' including the concept itself. So this check suits new concepts only.
        If conPostgreSQL.estaVacio Then
            esConceptoVentaVariableRepetido = False
        Else
            MensajedeError = "Ya hay un Concepto con ese nombre !!"
            esConceptoVentaVariableRepetido = True
        End If

        conPostgreSQL.closeConection()
    End Function

    Public Function esConceptoVentaVariableRepetidoActualizar(ByVal des_concepto_venta_variable As String, ByVal id_concepto_venta_variable As Int64) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM conceptos_ventas_variables "
        query = query & "WHERE (des_concepto_venta_variable = '" & Replace(des_concepto_venta_variable, "'", "''") & "')"
        ' Excluding the edited concept's own id lets an update keep its name. A name taken by
        ' another concept is still rejected.
        query = query & "AND (id_concepto_venta_variable <> " & id_concepto_venta_variable & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            esConceptoVentaVariableRepetidoActualizar = False
        Else
            MensajedeError = "Ya hay un Concepto con ese nombre !!"
            esConceptoVentaVariableRepetidoActualizar = True
        End If

        conPostgreSQL.closeConection()
    End Function


    ''' <summary>
    ''' Deletes by id, with no check here for other rows that refer to the concept.
    ''' </summary>
    Public Sub eliminarConceptoVentaVariable(ByVal idConceptoVentaVariable As Int64)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM conceptos_ventas_variables "
        query = query & "WHERE (id_concepto_venta_variable = " & idConceptoVentaVariable & ")"

        conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Sub

End Class
