' Holds one temporary customer current-account entry as strings set one at a time, then writes it
' as a single row of ctas_ctes_clientes_temp. The date setters reformat their input as soon as
' they are called. The numeric fields stay raw text until guardarCtaCteCliente converts them while
' it builds the INSERT. Callers reset with nuevaCtaCteCliente, call the setters, then save.
Imports ClasesConexionGestionIntegral
Public Class clsCta_Cte_Cliente_Temp
    Private util As New clsUtilidades()
    Private MensajedeError, query As String
    Private v_id_cta_cte_cliente_temp As String
    Private v_fecha_comp As String
    Private v_fecha_venc As String
    Private v_fecha_generacion As String
    Private v_importe As String
    Private v_saldo As String
    Private v_nro_comprobante As String
    Private v_nro_suc_comprobante As String
    Private v_fk_id_cliente As String
    Private v_tipo As String
    Private v_letra As String
    Private v_id_tipo As String


    ''' <summary>
    ''' Sets importe and saldo to "0", so CDbl succeeds on them without a setter. id_tipo, both
    ''' comprobante numbers and fk_id_cliente are left empty, and CLng throws on empty text, so
    ''' their setters must run before saving.
    ''' </summary>
    Public Sub nuevaCtaCteCliente()
        v_id_tipo = ""
        v_tipo = ""
        v_fk_id_cliente = ""
        v_id_cta_cte_cliente_temp = ""
        v_importe = "0"
        v_saldo = "0"
        v_fecha_comp = ""
        v_fecha_venc = ""
        v_fecha_generacion = ""
        v_nro_suc_comprobante = ""
        v_nro_comprobante = ""
        v_letra = ""

    End Sub
    ''' <summary>
    ''' Returns what insercion reports. If a CDbl or CLng conversion below throws, the error reaches
    ''' the caller, and the Finally still closes the connection opened above.
    ''' </summary>
    Public Function guardarCtaCteCliente() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        Try

        query = "INSERT INTO ctas_ctes_clientes_temp "
        query &= "(fecha_comp, "
        query &= "fecha_venc, "
        query &= "fecha_generacion , "
        query &= "letra, "
        query &= "tipo, "
        query &= "importe, "
        query &= "saldo, "
        query &= "id_tipo, "
        query &= "nro_comprobante, "
        query &= "nro_suc_comprobante, "
        query &= "fk_id_cliente) "

        ' The dates are inserted as they are because their setters already reformatted them. In
        ' letra and tipo each single quote is doubled, so O'B becomes O''B inside the literal.
        query &= "VALUES ('" & v_fecha_comp & "', "
        query &= "'" & v_fecha_venc & "', "
        query &= "'" & v_fecha_generacion & "', "
        query &= "'" & Replace(v_letra, "'", "''") & "', "
        query &= "'" & Replace(v_tipo, "'", "''") & "', "
        ' CDbl parses with the current culture, and the invariant output always uses a dot. Under
        ' a comma-decimal culture "1234,5" is written as 1234.5, so it cannot split the VALUES
        ' list.
        query &= CDbl(v_importe).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= CDbl(v_saldo).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= CLng(v_id_tipo) & ", "
        query &= CLng(v_nro_comprobante) & ", "
        query &= CLng(v_nro_suc_comprobante) & ", "
        query &= CLng(v_fk_id_cliente) & ") "

        guardarCtaCteCliente = conPostgreSQL.insercion(query)
        Finally
        conPostgreSQL.closeConection()
        End Try
    End Function
    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function
    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub
    Public Sub setsaldo(ByVal strValor As String)
        v_saldo = strValor
    End Sub
    Public Sub setletra(ByVal strValor As String)
        v_letra = strValor
    End Sub
    Public Sub setimporte(ByVal strValor As String)
        v_importe = strValor
    End Sub
    Public Sub setid_tipo(ByVal strValor As String)
        v_id_tipo = strValor
    End Sub
    Public Sub settipo(ByVal strValor As String)
        v_tipo = strValor
    End Sub
    Public Sub setnro_suc_comprobante(ByVal nro_suc_comprobante As String)
        v_nro_suc_comprobante = nro_suc_comprobante
    End Sub
    Public Sub setnro_comprobante(ByVal nro_comprobante As String)
        v_nro_comprobante = nro_comprobante
    End Sub
    ''' <summary>
    ''' CDate parses with the current culture and throws on text that is not a date; only the day
    ''' part is kept.
    ''' </summary>
    Public Sub setfecha_comp(ByVal fecha_comp As String)
        v_fecha_comp = Format(CDate(fecha_comp), "yyyy-MM-dd")
    End Sub
    Public Sub setfecha_venc(ByVal fecha_venc As String)
        v_fecha_venc = Format(CDate(fecha_venc), "yyyy-MM-dd")
    End Sub
    ''' <summary>
    ''' Unlike the other two dates, this keeps the time of day in 24-hour form.
    ''' </summary>
    Public Sub setfecha_generacion(ByVal fecha_generacion As String)
        v_fecha_generacion = Format(CDate(fecha_generacion), "yyyy-MM-dd HH:mm:ss")
    End Sub
    Public Sub setfk_id_cliente(ByVal fk_id_cliente As String)
        v_fk_id_cliente = fk_id_cliente
    End Sub
    ''' <summary>
    ''' The DELETE has no WHERE, so every row of the table is removed, not just this object's entry.
    ''' </summary>
    Public Function eliminarCtasCtesClientes() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "DELETE "
        query &= "FROM ctas_ctes_clientes_temp "
        eliminarCtasCtesClientes = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function

End Class
