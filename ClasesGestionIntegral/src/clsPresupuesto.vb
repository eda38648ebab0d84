''' <summary>
''' Holds one budget row of the Presupuestos table as string fields and moves it to and from
''' PostgreSQL through conPostgreSQL. Callers fill the fields with the set methods, which turn dates
''' into ISO text. They then call guardarPresupuesto to insert or actualizarPresupuesto to update.
''' getPresupuesto works the other way: it loads a row, with its operario and moneda descriptions,
''' into the same fields for the get methods. Each database method creates a new connection object,
''' opens it, runs one concatenated statement and closes it.
''' </summary>
Public Class clsPresupuesto

    Dim util As New clsUtilidades
    Dim MensajedeError As String
    Dim query As String
    Dim v_id_presupuesto As String
    Dim v_fec_presupuesto As String
    Dim v_fec_vig_presupuesto As String
    Dim v_fec_cambio_estado_presupuesto As String
    Dim v_obs_presupuesto As String
    Dim v_nota_presupuesto As String
    Dim v_cliente_presupuesto As String
    Dim v_porc_desc_presupuesto As String
    Dim v_sumarizar_presupuesto As String
    Dim v_estado_presupuesto As String
    Dim v_fk_id_operario As String
    Dim v_des_operario As String
    Dim v_fk_id_moneda As String
    Dim v_des_moneda As String
    Dim v_stock As String
    Dim v_fec_recordatorio_presupuesto As String
    Dim v_des_recordatorio_presupuesto As String

    ''' <summary>
    ''' Makes text usable inside a single-quoted SQL literal by doubling each quote, so it's becomes
    ''' it''s. Nothing becomes an empty string, so concatenation never meets a null reference.
    ''' </summary>
    Private Function textoSQL(valor As String) As String
        If valor Is Nothing Then
            Return ""
        End If
        Return valor.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Resets every field except v_des_moneda to empty text. An empty reminder date later makes
    ''' guardarPresupuesto write NULL. Empty sumarizar, stock, percentage, moneda or operario fields
    ''' make CBool, CDbl or CLng throw, so those set methods must run before saving.
    ''' </summary>
    Public Sub nuevoPresupuesto()
        v_fec_recordatorio_presupuesto = ""
        v_des_recordatorio_presupuesto = ""
        v_estado_presupuesto = ""
        v_stock = ""
        v_id_presupuesto = ""
        v_fec_presupuesto = ""
        v_fec_vig_presupuesto = ""
        v_fec_cambio_estado_presupuesto = ""
        v_obs_presupuesto = ""
        v_nota_presupuesto = ""
        v_cliente_presupuesto = ""
        v_fk_id_moneda = ""
        v_porc_desc_presupuesto = ""
        v_fk_id_operario = ""
        v_des_operario = ""
        v_sumarizar_presupuesto = ""
    End Sub

    ''' <summary>
    ''' Inserts the current fields as a new row and returns what insercion reports. id_presupuesto
    ''' is not in the column list, so the database assigns it and this method does not hand it back;
    ''' MaximoValor in clsPresupuestos reads the highest id.
    ''' </summary>
    Public Function guardarPresupuesto() As Boolean

        Dim conexionExitosa As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        query = "INSERT INTO Presupuestos "
        query = query & "(fec_presupuesto, "
        query = query & "fec_vig_presupuesto, "
        query = query & "fec_cambio_estado_presupuesto, "
        query = query & "cliente_presupuesto, "
        query = query & "obs_presupuesto, "
        query = query & "nota_presupuesto, "
        query = query & "sumarizar_presupuesto, "
        query = query & "stock, "
        query = query & "porc_desc_presupuesto, "
        query = query & "estado_presupuesto, "
        query = query & "fec_recordatorio_presupuesto , "
        query = query & "des_recordatorio_presupuesto, "
        query = query & "fk_id_moneda, "
        query = query & "fk_id_operario) "
        ' Dates are quoted exactly as the setters stored them, already formatted as yyyy-MM-dd or
        ' yyyy-MM-dd HH:mm:ss, so they skip textoSQL.
        query = query & "VALUES ('" & v_fec_presupuesto & "', "
        query = query & "'" & v_fec_vig_presupuesto & "', "
        query = query & "'" & v_fec_cambio_estado_presupuesto & "', "
        query = query & "'" & textoSQL(v_cliente_presupuesto) & "', "
        query = query & "'" & textoSQL(v_obs_presupuesto) & "', "
        query = query & "'" & textoSQL(v_nota_presupuesto) & "', "
        ' CBool concatenated into text gives True or False, which PostgreSQL reads as an unquoted
        ' boolean literal.
        query = query & CBool(v_sumarizar_presupuesto) & ", "
        query = query & CBool(v_stock) & ", "
        ' CDbl parses with the current culture, but the literal is written with the invariant
        ' culture so the separator is always a point; under a comma culture "12,5" becomes 12.5 in
        ' the SQL.
        query = query & CDbl(v_porc_desc_presupuesto).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & "'" & textoSQL(v_estado_presupuesto) & "', "
        ' With no reminder date the row gets a NULL date and an empty description, dropping any
        ' description that was set.
        If v_fec_recordatorio_presupuesto.Trim = "" Then
            query = query & "Null, "
            query = query & "'', "
        Else
            query = query & "'" & v_fec_recordatorio_presupuesto & "', "
            query = query & "'" & textoSQL(v_des_recordatorio_presupuesto) & "', "
        End If
        ' CLng converts the ids to bare numbers; non-numeric text throws here, before the
        ' connection is opened.
        query = query & CLng(v_fk_id_moneda) & ", "
        query = query & CLng(v_fk_id_operario) & ") "

        ' The connection is opened only after the whole statement is built, so a conversion error
        ' above leaves no connection open.
        conPostgreSQL.openConection("")
        conexionExitosa = conPostgreSQL.insercion(query)

        conPostgreSQL.closeConection()

        Return conexionExitosa

    End Function

    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    ''' <summary>
    ''' CDate parses with the current culture and throws on text it cannot read; only the date part
    ''' is kept.
    ''' </summary>
    Public Sub setfec_presupuesto(fec_presupuesto As String)
        v_fec_presupuesto = Format(CDate(fec_presupuesto), "yyyy-MM-dd")
    End Sub

    Public Sub setfec_vig_presupuesto(fec_vig_presupuesto As String)
        v_fec_vig_presupuesto = Format(CDate(fec_vig_presupuesto), "yyyy-MM-dd")
    End Sub

    ''' <summary>
    ''' Keeps the time of day, unlike the two date-only setters above.
    ''' </summary>
    Public Sub setfec_cambio_estado_presupuesto(fec_cambio_estado_presupuesto As String)
        v_fec_cambio_estado_presupuesto = Format(CDate(fec_cambio_estado_presupuesto), "yyyy-MM-dd HH:mm:ss")
    End Sub

    ''' <summary>
    ''' CDate cannot parse an empty string, so this setter cannot clear the reminder; an empty
    ''' reminder comes from nuevoPresupuesto or from what getPresupuesto loads.
    ''' </summary>
    Public Sub setfec_recordatorio_presupuesto(fec_recordatorio_presupuesto As String)
        v_fec_recordatorio_presupuesto = Format(CDate(fec_recordatorio_presupuesto), "yyyy-MM-dd HH:mm:ss")
    End Sub

    Public Sub setdes_recordatorio_presupuesto(des_recordatorio_presupuesto As String)
        v_des_recordatorio_presupuesto = des_recordatorio_presupuesto
    End Sub


    Public Sub setcliente_presupuesto(cliente As String)
        v_cliente_presupuesto = cliente
    End Sub


    ''' <summary>
    ''' Kept as text and converted with CBool on save, so it must hold text CBool accepts, such as
    ''' True or False, or a number where zero means False.
    ''' </summary>
    Public Sub setstock(stock As String)
        v_stock = stock
    End Sub


    Public Sub setobs_presupuesto(obs_presupuesto As String)
        v_obs_presupuesto = obs_presupuesto
    End Sub


    Public Sub setnota_presupuesto(nota_presupuesto As String)
        v_nota_presupuesto = nota_presupuesto
    End Sub


    Public Sub setfk_id_operario(fk_id_operario As String)
        v_fk_id_operario = fk_id_operario
    End Sub


    ''' <summary>
    ''' Converted with CDbl on save. clsPresupuestos adds this percentage of each item amount to the
    ''' totals, so a negative value lowers them and a positive one raises them.
    ''' </summary>
    Public Sub setporc_desc_presupuesto(porc_desc_presupuesto As String)
        v_porc_desc_presupuesto = porc_desc_presupuesto
    End Sub


    ''' <summary>
    ''' Same CBool conversion on save as setstock.
    ''' </summary>
    Public Sub setsumarizar_presupuesto(sumarizar_presupuesto As String)
        v_sumarizar_presupuesto = sumarizar_presupuesto
    End Sub


    Public Sub setestado_presupuesto(estado_presupuesto As String)
        v_estado_presupuesto = estado_presupuesto
    End Sub


    ''' <summary>
    ''' Overwrites the row with id idPresupuesto from the current fields and returns what
    ''' actualizacion reports. An empty state-change date leaves that column untouched. An empty
    ''' reminder date clears both reminder columns. Every other column is always written, so all
    ''' fields should be loaded with getPresupuesto or set before calling.
    ''' </summary>
    Public Function actualizarPresupuesto(idPresupuesto As Long) As Boolean

        Dim conexionExitosa As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        query = "UPDATE Presupuestos "
        query = query & "SET fec_presupuesto = '" & v_fec_presupuesto & "', "
        query = query & "fec_vig_presupuesto = '" & v_fec_vig_presupuesto & "', "

        If v_fec_cambio_estado_presupuesto <> "" Then
            query = query & "fec_cambio_estado_presupuesto = '" & v_fec_cambio_estado_presupuesto & "', "
        End If

        If v_fec_recordatorio_presupuesto <> "" Then
            query = query & "fec_recordatorio_presupuesto = '" & v_fec_recordatorio_presupuesto & "', "
            query = query & "des_recordatorio_presupuesto = '" & textoSQL(v_des_recordatorio_presupuesto) & "', "
        Else
            query = query & "fec_recordatorio_presupuesto = null, "
            query = query & "des_recordatorio_presupuesto = '', "
        End If

        query = query & "cliente_presupuesto = '" & textoSQL(v_cliente_presupuesto) & "', "
        query = query & "fk_id_moneda = " & CLng(v_fk_id_moneda) & ", "
        query = query & "estado_presupuesto = '" & textoSQL(v_estado_presupuesto) & "', "
        query = query & "obs_presupuesto = '" & textoSQL(v_obs_presupuesto) & "', "
        query = query & "nota_presupuesto = '" & textoSQL(v_nota_presupuesto) & "', "
        query = query & "sumarizar_presupuesto = " & CBool(v_sumarizar_presupuesto) & ", "
        query = query & "stock = " & CBool(v_stock) & ", "
        query = query & "porc_desc_presupuesto = " & CDbl(v_porc_desc_presupuesto).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & "fk_id_operario = " & CLng(v_fk_id_operario) & " "
        ' idPresupuesto is a Long, so it is concatenated without quotes or escaping.
        query = query & "WHERE (id_presupuesto = " & idPresupuesto & ")"

        conPostgreSQL.openConection("")
        conexionExitosa = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

        Return conexionExitosa

    End Function


    Public Sub setfk_id_moneda(fk_id_moneda As String)
        v_fk_id_moneda = fk_id_moneda
    End Sub


    Public Function getid_presupuesto() As String
        Return v_id_presupuesto
    End Function


    Public Function getcliente_presupuesto() As String
        Return v_cliente_presupuesto
    End Function

    Public Function getdes_operario() As String
        Return v_des_operario
    End Function

    Public Function getfec_presupuesto() As String
        Return v_fec_presupuesto
    End Function


    Public Function getdes_recordatorio_presupuesto() As String
        Return v_des_recordatorio_presupuesto
    End Function


    Public Function getfec_recordatorio_presupuesto() As String
        Return v_fec_recordatorio_presupuesto
    End Function


    Public Function getfec_vig_presupuesto() As String
        Return v_fec_vig_presupuesto
    End Function


    Public Function getfec_cambio_estado_presupuesto() As String
        Return v_fec_cambio_estado_presupuesto
    End Function


    Public Function getporc_desc_presupuesto() As String
        Return v_porc_desc_presupuesto
    End Function


    Public Function getfk_id_moneda() As String
        Return v_fk_id_moneda
    End Function


    Public Function getfk_id_operario() As String
        Return v_fk_id_operario
    End Function


    Public Function getobs_presupuesto() As String
        Return v_obs_presupuesto
    End Function


    Public Function getnota_presupuesto() As String
        Return v_nota_presupuesto
    End Function


    Public Function getsumarizar_presupuesto() As String
        Return v_sumarizar_presupuesto
    End Function


    Public Function getstock() As String
        Return v_stock
    End Function

    Public Function getestado_presupuesto() As String
        Return v_estado_presupuesto
    End Function


    ''' <summary>
    ''' Loads the budget with id idPresupuesto into the fields, together with the operario and
    ''' moneda descriptions. The WHERE clause joins Operarios and monedas, so a budget whose
    ''' operario or moneda has no matching row yields no result, the same as a missing id.
    ''' </summary>
    Public Sub getPresupuesto(idPresupuesto As Long)

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query = query & "p.id_presupuesto, "
        query = query & "p.fec_presupuesto, "
        query = query & "p.fec_vig_presupuesto, "
        query = query & "p.fec_cambio_estado_presupuesto, "
        query = query & "p.cliente_presupuesto, "
        query = query & "p.obs_presupuesto, "
        query = query & "p.nota_presupuesto, "
        query = query & "p.sumarizar_presupuesto, "
        query = query & "p.stock, "
        query = query & "p.porc_desc_presupuesto, "
        query = query & "p.estado_presupuesto, "
        query = query & "p.fec_recordatorio_presupuesto, "
        query = query & "p.des_recordatorio_presupuesto, "
        query = query & "p.fk_id_moneda, "
        query = query & "m.des_moneda, "
        query = query & "p.fk_id_operario, "
        query = query & "o.des_operario "
        query = query & "FROM Presupuestos p, "
        query = query & "Operarios AS o, "
        query = query & "monedas As m "
        query = query & "WHERE p.fk_id_operario = o.id_operario "
        query = query & "AND p.fk_id_moneda = m.id_moneda "
        query = query & "AND p.id_presupuesto = " & idPresupuesto & " "

        conPostgreSQL.consultas(query)
        ' The fields are read after closing, so getCampo works on the result already held by
        ' conPostgreSQL rather than on an open connection.
        conPostgreSQL.closeConection()

        v_id_presupuesto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_presupuesto"))
        v_cliente_presupuesto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cliente_presupuesto"))
        v_des_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_operario"))
        v_fec_presupuesto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_presupuesto"))
        v_fec_vig_presupuesto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_vig_presupuesto"))
        v_fec_cambio_estado_presupuesto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_cambio_estado_presupuesto"))
        ' The percentage uses obtenerNumeroNoNulo, while every other column goes through
        ' obtenerValorNoNulo.
        v_porc_desc_presupuesto = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("porc_desc_presupuesto"))
        v_fk_id_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_operario"))
        v_obs_presupuesto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("obs_presupuesto"))
        v_nota_presupuesto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nota_presupuesto"))
        v_sumarizar_presupuesto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("sumarizar_presupuesto"))
        v_stock = util.obtenerValorNoNulo(conPostgreSQL.getCampo("stock"))
        v_fk_id_moneda = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_moneda"))
        v_des_moneda = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_moneda"))
        v_estado_presupuesto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("estado_presupuesto"))
        v_fec_recordatorio_presupuesto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_recordatorio_presupuesto"))
        v_des_recordatorio_presupuesto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_recordatorio_presupuesto"))


    End Sub

    ''' <summary>
    ''' Deletes the row with the given id and returns what eliminacion reports.
    ''' </summary>
    Public Function eliminarPresupuesto(id_presupuesto As Long) As Boolean

        Dim conexionExitosa As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM Presupuestos "
        query = query & "WHERE (id_presupuesto = " & id_presupuesto & ") "
        conexionExitosa = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()
        Return conexionExitosa

    End Function


    ''' <summary>
    ''' Returns True when the lookup by id finds at least one row, judged by estaVacio on the
    ''' fetched result.
    ''' </summary>
    Public Function existePresupuesto(idPresupuesto As Long) As Boolean
        Dim vacio As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT p.id_presupuesto "
        query = query & "FROM presupuestos AS p "
        query = query & "WHERE p.id_presupuesto = " & idPresupuesto & " "

        conPostgreSQL.consultas(query)
        vacio = conPostgreSQL.estaVacio()
        If vacio = True Then
            existePresupuesto = False
        Else
            existePresupuesto = True
        End If
        conPostgreSQL.closeConection()
        Return existePresupuesto
    End Function

    ''' <summary>
    ''' Returns True when at least one budget has fk_id_operario equal to idOperario.
    ''' </summary>
    Public Function existeOperario_en_Presupuesto(idOperario As Long) As Boolean
        Dim vacio As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT p.id_presupuesto "
        query = query & "FROM presupuestos AS p "
        query = query & "WHERE p.fk_id_operario = " & idOperario & " "

        conPostgreSQL.consultas(query)
        vacio = conPostgreSQL.estaVacio()
        If vacio = True Then
            existeOperario_en_Presupuesto = False
        Else
            existeOperario_en_Presupuesto = True
        End If
        conPostgreSQL.closeConection()
        Return existeOperario_en_Presupuesto
    End Function


End Class
