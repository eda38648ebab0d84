''' <summary>
''' Holds one daily financial snapshot from the valores_situacion_diaria table as string fields,
''' with methods to insert it, load it by id, find it by calendar day and delete it by id. A caller
''' empties the fields with nuevoVSD, fills them through the set methods and calls guardarVSD, which
''' parses every amount with CDbl and writes it with two decimals. getVSD copies a subset of the
''' columns back into the same fields, which the get methods then return. Each database method
''' replaces the module-level conPostgreSQL with a new connection, runs one statement and closes it.
''' </summary>
Public Class clsValor_Situacion_Diaria
    Private util As New clsUtilidades

    Private MensajedeError As String
    ''' <summary>
    ''' Each database method rebuilds this from scratch, so it holds only the most recent statement.
    ''' </summary>
    Private query As String

    'variables de la clase
    Private v_id_valor_situacion_diaria As String
    Private v_fec_valor_situacion_diaria As String
    Private v_dolar As String
    Private v_disponibilidad_pesos As String
    Private v_disponibilidad_cheques As String
    Private v_disponibilidad_banco As String
    Private v_disponibilidad_dolares As String
    Private v_disponibilidad As String
    Private v_creditos As String
    Private v_creditos_clientes As String
    Private v_stock As String
    Private v_cheques_emitidos As String
    Private v_deudas_proveedores As String
    Private v_situacion As String

    ''' <summary>
    ''' Sets every field to an empty string. Before guardarVSD, the date and each amount must be set
    ''' again, because CDbl("") throws InvalidCastException before any SQL is sent.
    ''' </summary>
    Public Sub nuevoVSD()
        v_id_valor_situacion_diaria = ""
        v_fec_valor_situacion_diaria = ""
        v_disponibilidad_pesos = ""
        v_disponibilidad_cheques = ""
        v_disponibilidad_banco = ""
        v_disponibilidad_dolares = ""
        v_disponibilidad = ""
        v_creditos_clientes = ""
        v_stock = ""
        v_cheques_emitidos = ""
        v_deudas_proveedores = ""
        v_dolar = ""
        v_creditos = ""
        v_deudas_proveedores = ""
        v_situacion = ""
    End Sub

    ''' <summary>
    ''' The column list leaves out id_valor_situacion_diaria, so the new row's id is not read back
    ''' into v_id_valor_situacion_diaria. The return value is whatever insercion reports.
    ''' </summary>
    Public Function guardarVSD() As Boolean
        query = "INSERT INTO valores_situacion_diaria "
        query += "(fec_valor_situacion_diaria, "
        query += "dolar, "
        query += "disponibilidad_pesos, "
        query += "disponibilidad_cheques, "
        query += "disponibilidad_banco, "
        query += "disponibilidad_dolares, "
        query += "disponibilidad, "
        query += "creditos, "
        query += "creditos_clientes, "
        query += "stock, "
        query += "cheques_emitidos, "
        query += "deudas_proveedores, "
        query += "situacion) "
        ' The date is written as quoted text and relies on setfec_valor_situacion_diaria having
        ' stored it as yyyy-MM-dd HH:mm:ss. If that setter has not been called, whatever text is
        ' in the field is sent unchanged.
        query = query & "VALUES ('" & v_fec_valor_situacion_diaria & "', "
        ' "0.00" rounds to two decimals with no grouping, so 1234.567 becomes 1234.57. CDbl
        ' follows the current culture, and the amounts are written with the invariant culture so
        ' the SQL always gets a dot as the decimal separator.
        query = query & CDbl(v_dolar).ToString("0.00", System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & CDbl(v_disponibilidad_pesos).ToString("0.00", System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & CDbl(v_disponibilidad_cheques).ToString("0.00", System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & CDbl(v_disponibilidad_banco).ToString("0.00", System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & CDbl(v_disponibilidad_dolares).ToString("0.00", System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & CDbl(v_disponibilidad).ToString("0.00", System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & CDbl(v_creditos).ToString("0.00", System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & CDbl(v_creditos_clientes).ToString("0.00", System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & CDbl(v_stock).ToString("0.00", System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & CDbl(v_cheques_emitidos).ToString("0.00", System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & CDbl(v_deudas_proveedores).ToString("0.00", System.Globalization.CultureInfo.InvariantCulture) & ", "
        ' situacion is the last value, so this line also closes the VALUES parenthesis.
        query = query & CDbl(v_situacion).ToString("0.00", System.Globalization.CultureInfo.InvariantCulture) & ") "
        ' The connection opens only after the whole statement has been built, so a CDbl failure
        ' above throws without leaving a connection open.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        guardarVSD = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
    End Function

    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function
    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setdisponibilidad_pesos(ByVal disponibilidad_pesos As String)
        v_disponibilidad_pesos = disponibilidad_pesos
    End Sub

    Public Sub setdisponibilidad_cheques(ByVal disponibilidad_cheques As String)
        v_disponibilidad_cheques = disponibilidad_cheques
    End Sub

    Public Sub setdisponibilidad(ByVal disponibilidad As String)
        v_disponibilidad = disponibilidad
    End Sub

    Public Sub setdisponibilidad_dolares(ByVal disponibilidad_dolares As String)
        v_disponibilidad_dolares = disponibilidad_dolares
    End Sub

    Public Sub setdisponibilidad_banco(ByVal disponibilidad_banco As String)
        v_disponibilidad_banco = disponibilidad_banco
    End Sub

    Public Sub setstock(ByVal stock As String)
        v_stock = stock
    End Sub
    Public Sub setcheques_emitidos(ByVal cheques_emitidos As String)
        v_cheques_emitidos = cheques_emitidos
    End Sub
    Public Sub setdolar(ByVal dolar As String)
        v_dolar = dolar
    End Sub
    Public Sub setcreditos(ByVal creditos As String)
        v_creditos = creditos
    End Sub
    Public Sub setcreditos_clientes(ByVal creditos_clientes As String)
        v_creditos_clientes = creditos_clientes
    End Sub
    Public Sub setsituacion(ByVal situacion As String)
        v_situacion = situacion
    End Sub
    Public Sub setdeudas_proveedores(ByVal deudas_proveedores As String)
        v_deudas_proveedores = deudas_proveedores
    End Sub

    Public Sub setfec_valor_situacion_diaria(ByVal fec_valor_situacion_diaria As String)
        ' CDate parses the text using the current culture, so the order of day and month depends
        ' on the machine's settings. Format then rewrites the date with a four-digit year,
        ' two-digit month and day, and 24-hour time, which is the form guardarVSD quotes into SQL.
        ' Text that CDate cannot parse throws here rather than at save time.
        v_fec_valor_situacion_diaria = Format(CDate(fec_valor_situacion_diaria), "yyyy-MM-dd HH:mm:ss")
    End Sub

    ''' <summary>
    ''' Loads only the id, date, dolar, disponibilidad_pesos, disponibilidad_cheques, creditos,
    ''' deudas_proveedores and situacion columns; the other amount fields keep whatever they held
    ''' before the call. Because idVSD is a Long, concatenating it into the WHERE clause yields a
    ''' plain integer.
    ''' </summary>
    Public Sub getVSD(ByVal idVSD As Long)
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT "
        query += "vsd.id_valor_situacion_diaria, "
        query += "vsd.fec_valor_situacion_diaria, "
        query += "vsd.dolar, "
        query += "vsd.disponibilidad_pesos, "
        query += "vsd.disponibilidad_cheques, "
        query += "vsd.creditos, "
        query += "vsd.deudas_proveedores, "
        query += "vsd.situacion "
        query += "FROM valores_situacion_diaria AS vsd "
        query = query & "WHERE vsd.id_valor_situacion_diaria = " & idVSD & " "
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        ' Numeric columns go through obtenerNumeroNoNulo and the date goes through
        ' obtenerValorNoNulo; CStr then converts each result to the string form the fields hold.
        v_id_valor_situacion_diaria = CStr(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_valor_situacion_diaria")))
        v_fec_valor_situacion_diaria = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_valor_situacion_diaria")))
        v_disponibilidad_pesos = CStr(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("disponibilidad_pesos")))
        v_disponibilidad_cheques = CStr(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("disponibilidad_cheques")))
        v_dolar = CStr(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("dolar")))
        v_creditos = CStr(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("creditos")))
        v_deudas_proveedores = CStr(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("deudas_proveedores")))
        v_situacion = CStr(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("situacion")))
    End Sub

    Public Function getdisponibilidad_pesos() As String
        Return v_disponibilidad_pesos
    End Function
    Public Function getdisponibilidad_cheques() As String
        Return v_disponibilidad_cheques
    End Function
    Public Function getdolar() As String
        Return v_dolar
    End Function
    Public Function getcreditos() As String
        Return v_creditos
    End Function
    Public Function getdeudas_proveedores() As String
        Return v_deudas_proveedores
    End Function
    Public Function getsituacion() As String
        Return v_situacion
    End Function
    ''' <summary>
    ''' CLng needs a numeric string, so this works only after getVSD has filled the id. After
    ''' nuevoVSD the field is empty and CLng throws.
    ''' </summary>
    Public Function getid_valor_situacion_diaria() As Long
        Return CLng(v_id_valor_situacion_diaria)
    End Function
    Public Function getfec_valor_situacion_diaria() As String
        Return v_fec_valor_situacion_diaria
    End Function

    ''' <summary>
    ''' Matches on the day, month and year parts of the stored timestamp and ignores the time of
    ''' day. For example, a dtFecha with month 3 and day 5 matches every row on that date, whatever
    ''' its hour. The result is True whenever estaVacio is False, so one matching row and several
    ''' matching rows give the same answer.
    ''' </summary>
    Public Function existeVSD(ByVal dtFecha As Date) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query += "FROM valores_situacion_diaria "
        query = query & "WHERE date_part('month', fec_valor_situacion_diaria) = " & dtFecha.Month & " "
        query = query & "AND date_part('year', fec_valor_situacion_diaria) = " & dtFecha.Year & " "
        query = query & "AND date_part('day', fec_valor_situacion_diaria) = " & dtFecha.Day & " "
        conPostgreSQL.consultas(query)

        If (conPostgreSQL.estaVacio()) Then
            existeVSD = False
        Else
            existeVSD = True
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Deletes by id only and returns what eliminacion reports. Fields already loaded by getVSD are
    ''' left unchanged.
    ''' </summary>
    Public Function eliminarVSD(ByVal idVSD As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        query += "FROM valores_situacion_diaria "
        query = query & "WHERE (id_valor_situacion_diaria = " & idVSD & ") "
        eliminarVSD = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function

End Class
