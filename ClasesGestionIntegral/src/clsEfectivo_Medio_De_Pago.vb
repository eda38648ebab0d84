' Stores and reads single cash payment entries in the Efectivo_Medio_de_Pago table: an amount, a
' factor that the receipt queries multiply by the amount to get pesos, a currency, a date, an
' account flag and a cash box. Callers fill the private string fields through the set methods and
' then call guardarEfectivo_Medio_de_Pago to insert them. getEfectivo_Medio_de_Pago loads one row
' back into the same fields for the get methods. Each database method assigns a new
' clsConectarPostgreSQL to conPostgreSQL, opens it, runs one SQL string built by concatenation,
' and closes it.
Imports ClasesConexionGestionIntegral
Public Class clsEfectivo_Medio_De_Pago
    Private util As New clsUtilidades
    Private MensajedeError As String
    Private query As String

    ''' <summary>
    ''' Every value is kept as text and only converted with CDbl, CBool or CLng when the SQL is
    ''' built, so bad input fails at save time, not when it is set.
    ''' </summary>
    Private v_id_efectivo_medio_de_pago As String
    Private v_imp_efectivo_medio_de_pago As String
    Private v_imp_equivalente_peso As String
    Private v_fk_id_moneda As String
    Private v_des_moneda As String
    Private v_fecha As String
    Private v_fk_id_caja As String
    Private v_es_ctacte As String

    ''' <summary>
    ''' Resets the row fields to empty strings; v_des_moneda keeps its last value. Calling
    ''' guardarEfectivo_Medio_de_Pago right after this without the setters fails, because CDbl,
    ''' CBool and CLng of an empty string throw.
    ''' </summary>
    Public Sub nuevoEfectivo_Medio_de_Pago()
        v_id_efectivo_medio_de_pago = ""
        v_imp_efectivo_medio_de_pago = ""
        v_imp_equivalente_peso = ""
        v_fk_id_moneda = ""
        v_fecha = ""
        v_fk_id_caja = ""
        v_es_ctacte = ""
    End Sub

    ''' <summary>
    ''' The id column is left out of the column list, so the database supplies it. The new id is not
    ''' read back into v_id_efectivo_medio_de_pago. The result is whatever insercion reports.
    ''' </summary>
    Public Function guardarEfectivo_Medio_de_Pago() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        query = "INSERT INTO Efectivo_Medio_de_Pago "
        query = query + "(imp_efectivo_medio_de_pago, "
        query = query + "imp_equivalente_peso, "
        query = query + "fecha, "
        query = query + "es_ctacte, "
        query = query + "fk_id_caja, "
        query = query + "fk_id_moneda) "
        ' CDbl parses using the current culture, and ToString(InvariantCulture) always writes a
        ' dot. For example, "12,5" under a comma-decimal culture becomes 12.5 and is written as
        ' "12.5", so the comma cannot be taken as a second value in the VALUES list.
        query = query & "VALUES (" & CDbl(v_imp_efectivo_medio_de_pago).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & CDbl(v_imp_equivalente_peso).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        ' v_fecha is already in yyyy-MM-dd HH:mm:ss form because setfecha formats it.
        query = query + "'" + v_fecha + "', "
        ' CBool accepts strings such as "True" or "False" and concatenates as True or False, which
        ' PostgreSQL reads as a boolean literal.
        query = query & CBool(v_es_ctacte) & ", "
        query = query & CLng(v_fk_id_caja) & ", "
        query = query & CLng(v_fk_id_moneda) & ") "

        ' The connection is opened only after every conversion has run, so a conversion error is
        ' raised before any connection exists.
        conPostgreSQL.openConection("")
        guardarEfectivo_Medio_de_Pago = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return guardarEfectivo_Medio_de_Pago
    End Function


    ''' <summary>
    ''' Gives every cash entry linked to the receipt, through Efectivo_Medio_de_Pago_en_Recibos, the
    ''' new cash box and date. A receipt with no linked entries still runs the update and simply
    ''' matches no rows.
    ''' </summary>
    Public Function actualizarCaja_x_IDRecibo(ByVal idRecibo As Long, ByVal IDcaja As Long, ByVal strFecha As String) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' CDate reads the text in the current culture. It is then rewritten in a fixed
        ' year-month-day form, so the SQL literal does not depend on the client culture.
        strFecha = Format(CDate(strFecha), "yyyy-MM-dd HH:mm:ss") 'Formateo la fecha 
        query = "UPDATE Efectivo_Medio_de_Pago "
        query = query & "SET fk_id_caja = " & IDcaja & ", "
        query = query + "fecha = '" + strFecha + "' "
        query = query & "WHERE id_efectivo_medio_de_pago IN (SELECT fk_id_efectivo_medio_de_pago FROM Efectivo_Medio_de_Pago_en_Recibos WHERE fk_id_recibo = " & idRecibo & ")"
        actualizarCaja_x_IDRecibo = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
        Return actualizarCaja_x_IDRecibo
    End Function


    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setimp_efectivo_medio_de_pago(ByVal imp_efectivo_medio_de_pago As String)
        v_imp_efectivo_medio_de_pago = imp_efectivo_medio_de_pago
    End Sub

    Public Sub setfk_id_moneda(ByVal fk_id_moneda As String)
        v_fk_id_moneda = fk_id_moneda
    End Sub

    Public Sub setfk_id_caja(ByVal fk_id_caja As String)
        v_fk_id_caja = fk_id_caja
    End Sub

    Public Sub setimp_equivalente_peso(ByVal imp_equivalente_peso As String)
        v_imp_equivalente_peso = imp_equivalente_peso
    End Sub


    Public Sub setes_ctacte(ByVal es_ctacte As String)
        v_es_ctacte = es_ctacte
    End Sub

    ''' <summary>
    ''' The date is parsed and reformatted here, so an unparseable date throws in this setter rather
    ''' than in guardarEfectivo_Medio_de_Pago.
    ''' </summary>
    Public Sub setfecha(ByVal fecha As String)
        v_fecha = Format(CDate(fecha), "yyyy-MM-dd HH:mm:ss") 'Formateo la fecha 
    End Sub

    ''' <summary>
    ''' Joins on Monedas to also fill v_des_moneda. Date, cash box and account flag are not loaded.
    ''' The fields are read after closeConection, relying on consultas to keep the result rows.
    ''' </summary>
    Public Sub getEfectivo_Medio_de_Pago(ByVal id_efectivo_medio_de_pago As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT emp.id_efectivo_medio_de_pago, "
        query = query + "emp.imp_efectivo_medio_de_pago, "
        query = query + "emp.imp_equivalente_peso, "
        query = query + "emp.fk_id_moneda, "
        query = query + "m.des_moneda "
        query = query + "FROM Efectivo_Medio_de_Pago AS emp, "
        query = query + "Monedas AS m "
        query = query + "WHERE emp.fk_id_moneda = m.id_moneda "
        query = query & "AND emp.id_efectivo_medio_de_pago = " & id_efectivo_medio_de_pago & " "
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        v_id_efectivo_medio_de_pago = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_efectivo_medio_de_pago"))
        v_imp_efectivo_medio_de_pago = util.obtenerValorNoNulo(conPostgreSQL.getCampo("imp_efectivo_medio_de_pago"))
        v_imp_equivalente_peso = util.obtenerValorNoNulo(conPostgreSQL.getCampo("imp_equivalente_peso"))
        v_fk_id_moneda = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_moneda"))
        v_des_moneda = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_moneda"))
    End Sub


    ''' <summary>
    ''' CLng of an empty string throws, so this works only after a successful
    ''' getEfectivo_Medio_de_Pago.
    ''' </summary>
    Public Function getid_efectivo_medio_de_pago() As Long
        Return CLng(v_id_efectivo_medio_de_pago)
    End Function

    Public Function getimp_efectivo_medio_de_pago() As String
        Return v_imp_efectivo_medio_de_pago
    End Function

    Public Function getimp_equivalente_peso() As String
        Return v_imp_equivalente_peso
    End Function
    Public Function getdes_moneda() As String
        Return v_des_moneda
    End Function

    Public Function getfk_id_moneda() As String
        Return v_fk_id_moneda
    End Function

    ''' <summary>
    ''' Removes the entry by primary key only. Link rows in Efectivo_Medio_de_Pago_en_Pagos or
    ''' Efectivo_Medio_de_Pago_en_Recibos are not touched here.
    ''' </summary>
    Public Function eliminarEfectivo_Medio_de_Pago(ByVal id_efectivo_medio_de_pago As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        query = query + "FROM Efectivo_Medio_de_Pago "
        query = query & "WHERE (id_efectivo_medio_de_pago = " & id_efectivo_medio_de_pago & ") "
        eliminarEfectivo_Medio_de_Pago = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
        Return eliminarEfectivo_Medio_de_Pago
    End Function

End Class
