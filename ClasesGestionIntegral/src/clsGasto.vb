' Loads, holds, inserts, updates and deletes a single expense row in the Gastos table, and checks
' whether a rubro or operario is still used by any expense. Every value is kept as a String in the
' v_ fields. The set methods fill those fields, and guardarGasto or actualizarGasto then builds
' SQL from them. getGasto fills the same fields, plus the joined descriptions, from one row, and
' the get methods read them back. Each database method replaces conPostgreSQL with a new object,
' opens it, runs one statement and closes it.
Imports ClasesConexionGestionIntegral

Public Class clsGasto

    ''' <summary>
    ''' util is used only in getGasto, to turn the fields read from the result into non-null values.
    ''' </summary>
    Dim util As New clsUtilidades
    ''' <summary>
    ''' Only existeRubro_en_Gasto writes a message here, and only when it returns True. It stays set
    ''' until limpiarMensajedeError runs.
    ''' </summary>
    Dim MensajedeError As String
    Dim query As String
    ''' <summary>
    ''' Numeric values stay as text until SQL is built or a typed getter runs. A non-numeric value
    ''' is therefore accepted by its setter and only fails later, at CLng or CDbl.
    ''' </summary>
    Dim v_id_gasto As String
    Dim v_fec_gasto As String
    Dim v_des_gasto As String
    Dim v_obs_gasto As String
    Dim v_imp_gasto As String
    Dim v_fk_id_operario As String
    Dim v_fk_id_gasto_rubro As String
    ''' <summary>
    ''' The four description fields are filled only by getGasto. They are never written to the
    ''' database, and nuevoGasto does not clear them.
    ''' </summary>
    Dim v_des_gasto_rubro As String
    Dim v_des_operario As String
    Dim v_imp_equivalente_peso As String
    Dim v_fk_id_moneda As String
    Dim v_des_moneda As String
    Dim v_fk_id_caja As String
    Dim v_des_caja As String

    ''' <summary>
    ''' Resets the ten stored column values to empty strings. Before guardarGasto, every numeric
    ''' field must be set again, because CLng and CDbl throw on an empty string.
    ''' </summary>
    Public Sub nuevoGasto()

        v_id_gasto = ""
        v_fec_gasto = ""
        v_imp_gasto = ""
        v_des_gasto = ""
        v_fk_id_operario = ""
        v_obs_gasto = ""
        v_fk_id_gasto_rubro = ""
        v_imp_equivalente_peso = ""
        v_fk_id_moneda = ""
        v_fk_id_caja = ""

    End Sub

    ''' <summary>
    ''' Returns whatever insercion reports. The new id_gasto is not read back into v_id_gasto, so
    ''' getid_gasto still reflects the last getGasto.
    ''' </summary>
    Public Function guardarGasto() As Boolean

        query = "INSERT INTO Gastos "
        query += "(fec_gasto, "
        query += "des_gasto, "
        query += "imp_gasto, "
        query += "obs_gasto, "
        query += "fk_id_caja, "
        query += "fk_id_operario, "
        query += "fk_id_gasto_rubro, "
        query += "imp_equivalente_peso, "
        query += "fk_id_moneda) "
        ' v_fec_gasto is inserted as stored. It is already in yyyy-MM-dd HH:mm:ss form only if
        ' setfec_gasto was used.
        query += "VALUES ('" & v_fec_gasto & "', "
        ' Single quotes are doubled so the text stays inside its SQL literal. For example, it's
        ' becomes it''s.
        query += "'" & Replace(v_des_gasto, "'", "''") & "', "
        ' CDbl parses with the current culture, then InvariantCulture writes a dot as the decimal
        ' separator. A value parsed as 12.5 is written 12.5, never 12,5, which SQL would read as
        ' two list items.
        query += CDbl(v_imp_gasto).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query += "'" & Replace(v_obs_gasto, "'", "''") & "', "
        query += CLng(v_fk_id_caja) & ", "
        query += CLng(v_fk_id_operario) & ", "
        query += CLng(v_fk_id_gasto_rubro) & ", "
        query += CDbl(v_imp_equivalente_peso).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query += CLng(v_fk_id_moneda) & ") "

        ' The query is fully built before the connection opens, so a failed conversion throws
        ' before any connection exists.
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        guardarGasto = conPostgreSQL.insercion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Overwrites every column of row idGasto from the current fields. Fields that were not set
    ''' keep the values from the last getGasto, or the empty strings from nuevoGasto.
    ''' </summary>
    Public Function actualizarGasto(idGasto As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL()

        query = "UPDATE Gastos "
        query += "SET fec_gasto = '" & v_fec_gasto & "', "
        query += "des_gasto = '" & Replace(v_des_gasto, "'", "''") & "', "
        query += "imp_gasto = " & CDbl(v_imp_gasto).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query += "obs_gasto = '" & Replace(v_obs_gasto, "'", "''") & "', "
        query += "fk_id_operario = " & CLng(v_fk_id_operario) & ", "
        query += "fk_id_caja = " & CLng(v_fk_id_caja) & ", "
        query += "fk_id_gasto_rubro = " & CLng(v_fk_id_gasto_rubro) & ", "
        query += "imp_equivalente_peso = " & CDbl(v_imp_equivalente_peso).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query += "fk_id_moneda = " & CLng(v_fk_id_moneda) & " "
        query += "WHERE (id_gasto = " & idGasto & ")"

        conPostgreSQL.openConection("")
        actualizarGasto = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Function

    Public Function getMensajedeError() As String

        getMensajedeError = MensajedeError
    End Function

    ''' <summary>
    ''' Needed between checks because existeRubro_en_Gasto sets the message but never clears it on a
    ''' False result.
    ''' </summary>
    Public Sub limpiarMensajedeError()

        MensajedeError = ""

    End Sub

    Public Sub setfk_id_moneda(fk_id_moneda As String)

        v_fk_id_moneda = fk_id_moneda

    End Sub

    Public Sub setimp_equivalente_peso(imp_equivalente_peso As String)

        v_imp_equivalente_peso = imp_equivalente_peso

    End Sub

    Public Sub setfk_id_caja(fk_id_caja As String)

        v_fk_id_caja = fk_id_caja

    End Sub

    Public Sub setimp_gasto(imp_gasto As String)

        v_imp_gasto = imp_gasto

    End Sub

    Public Sub setdes_gasto(des_gasto As String)

        v_des_gasto = des_gasto

    End Sub

    Public Sub setobs_gasto(obs_gasto As String)

        v_obs_gasto = obs_gasto

    End Sub

    ''' <summary>
    ''' The input is parsed with CDate and stored as yyyy-MM-dd HH:mm:ss. A value that parses to
    ''' 14:30 on some day is stored as that day's date followed by 14:30:00. Unparsable text throws
    ''' here.
    ''' </summary>
    Public Sub setfec_gasto(fec_gasto As String)

        v_fec_gasto = Format(CDate(fec_gasto), "yyyy-MM-dd HH:mm:ss")

    End Sub

    Public Sub setfk_id_operario(fk_id_operario As String)

        v_fk_id_operario = fk_id_operario

    End Sub

    Public Sub setfk_id_gasto_rubro(fk_id_gasto_rubro As String)

        v_fk_id_gasto_rubro = fk_id_gasto_rubro

    End Sub

    ''' <summary>
    ''' Loads one expense with its operario, rubro, moneda and caja descriptions into the fields.
    ''' Nothing is returned; callers read the result through the get methods.
    ''' </summary>
    Public Sub getGasto(idGasto As Long)

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT "
        query += "g.id_gasto, "
        query += "g.fec_gasto, "
        query += "g.des_gasto, "
        query += "g.imp_gasto, "
        query += "g.obs_gasto, "
        query += "g.fk_id_operario, "
        query += "g.fk_id_gasto_rubro, "
        query += "o.des_operario, "
        query += "gr.des_gasto_rubro, "
        query += "g.imp_equivalente_peso, "
        query += "g.fk_id_moneda, "
        query += "m.des_moneda, "
        query += "g.fk_id_caja, "
        query += "c.des_caja "
        ' The joins are written as WHERE equalities, so the row is found only when the operario,
        ' moneda, caja and rubro it points to all exist.
        query += "FROM gastos AS g, "
        query += "operarios AS o, "
        query += "gastos_rubros AS gr, "
        query += "cajas AS c, "
        query += "Monedas As m "
        query += "WHERE g.fk_id_operario = o.id_operario "
        query += "AND g.fk_id_moneda = m.id_moneda "
        query += "AND g.fk_id_caja = c.id_caja "
        query += "AND g.fk_id_gasto_rubro = gr.id_gasto_rubro "
        query += "AND g.id_gasto = " & idGasto & " "

        conPostgreSQL.consultas(query)

        ' The connection is closed before the fields are read. The reads use the result held by
        ' the object conPostgreSQL still references.
        conPostgreSQL.closeConection()

        ' The id goes through obtenerNumeroNoNulo, while every other column goes through
        ' obtenerValorNoNulo.
        v_id_gasto = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_gasto"))
        v_fec_gasto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_gasto"))
        v_imp_gasto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("imp_gasto"))
        v_des_gasto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_gasto"))
        v_obs_gasto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("obs_gasto"))
        v_fk_id_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_operario"))
        v_des_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_operario"))
        v_fk_id_gasto_rubro = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_gasto_rubro"))
        v_des_gasto_rubro = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_gasto_rubro"))
        v_fk_id_moneda = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_moneda"))
        v_imp_equivalente_peso = util.obtenerValorNoNulo(conPostgreSQL.getCampo("imp_equivalente_peso"))
        v_des_moneda = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_moneda"))
        v_fk_id_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_caja"))
        v_des_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_caja"))

    End Sub

    ''' <summary>
    ''' Converts with CLng, so it throws if v_id_gasto is empty or not numeric.
    ''' </summary>
    Public Function getid_gasto() As Long

        getid_gasto = CLng(v_id_gasto)

    End Function

    Public Function getdes_gasto() As String

        getdes_gasto = v_des_gasto

    End Function

    Public Function getimp_gasto() As Double

        getimp_gasto = CDbl(v_imp_gasto)
    End Function

    Public Function getfec_gasto() As String

        getfec_gasto = v_fec_gasto
    End Function

    Public Function getobs_gasto() As String

        getobs_gasto = v_obs_gasto
    End Function

    Public Function getfk_id_operario() As Long

        getfk_id_operario = CLng(v_fk_id_operario)
    End Function

    Public Function getdes_operario() As String

        getdes_operario = v_des_operario
    End Function

    Public Function getfk_id_gasto_rubro() As Long

        getfk_id_gasto_rubro = CLng(v_fk_id_gasto_rubro)
    End Function

    Public Function getdes_gasto_rubro() As String

        getdes_gasto_rubro = v_des_gasto_rubro
    End Function

    ''' <summary>
    ''' Unlike the operario and rubro getters, the moneda, equivalence and caja getters return the
    ''' stored text unconverted.
    ''' </summary>
    Public Function getfk_id_moneda() As String

        getfk_id_moneda = v_fk_id_moneda
    End Function

    Public Function getimp_equivalente_peso() As String

        getimp_equivalente_peso = v_imp_equivalente_peso
    End Function

    Public Function getdes_moneda() As String

        getdes_moneda = v_des_moneda
    End Function

    Public Function getfk_id_caja() As String

        getfk_id_caja = v_fk_id_caja
    End Function

    Public Function getdes_caja() As String

        getdes_caja = v_des_caja
    End Function

    ''' <summary>
    ''' Deletes by id and returns what eliminacion reports. None of the stored fields are changed.
    ''' </summary>
    Public Function eliminarGasto(idGasto As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "DELETE "
        query += "FROM Gastos "
        query += "WHERE (id_gasto = " & idGasto & ") "

        eliminarGasto = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Returns True when any expense uses the rubro. Callers use this before deleting a rubro.
    ''' </summary>
    Public Function existeRubro_en_Gasto(idGastoRubro As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query += "FROM gastos "
        query += "WHERE (fk_id_gasto_rubro = " & idGastoRubro & ") "

        conPostgreSQL.consultas(query)

        ' An empty result means no expense references the id.
        If conPostgreSQL.estaVacio() Then

            '-- El registro no existe en otras tablas ni contiene ningun detalle asociado, es decir que se puede eliminar sin problema
            existeRubro_en_Gasto = False

        Else

            '-- El registro ya se encuentra usado en alguna otra tabla, no es posible eliminarlo
            existeRubro_en_Gasto = True
            ' This message is the only one the class produces.
            MensajedeError = "El Rubro está relacionado a algun gasto !!"

        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Same check as existeRubro_en_Gasto, but on fk_id_operario. It leaves MensajedeError
    ''' untouched in both cases.
    ''' </summary>
    Public Function existeOperario_en_Gasto(idOperario As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query += "FROM gastos "
        query += "WHERE (fk_id_operario = " & idOperario & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then

            '-- El registro no existe en otras tablas ni contiene ningun detalle asociado, es decir que se puede eliminar sin problema
            existeOperario_en_Gasto = False

        Else

            '-- El registro ya se encuentra usado en alguna otra tabla, no es posible eliminarlo
            existeOperario_en_Gasto = True

        End If

        conPostgreSQL.closeConection()

    End Function

End Class
