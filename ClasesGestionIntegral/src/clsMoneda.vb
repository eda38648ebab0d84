' Keeps one currency row of the monedas table in string fields and reads and writes it in
' PostgreSQL through conPostgreSQL. Callers fill the fields with the set methods, or reset them
' with nuevaMoneda, then call guardarMoneda or actualizarMonedaTipo; getMoneda and existeMoneda
' load fields back, and the get methods read them. Each database method replaces conPostgreSQL
' with a new connection, opens it, runs one statement and closes it. The duplicate checks leave a
' message in MensajedeError, which stays until limpiarMensajedeError clears it.
Imports System.Data.OleDb
Imports ClasesConexionGestionIntegral

Public Class clsMoneda
    Private util As clsUtilidades
    ''' <summary>
    ''' Set only by the two duplicate-name checks; it is never cleared automatically.
    ''' </summary>
    Private MensajedeError As String
    Dim query As String
    ''' <summary>
    ''' All values are held as text; the importes are converted to numbers only when SQL is built.
    ''' </summary>
    Dim v_id_moneda, v_des_moneda, v_imp_moneda, v_es_predeterminada, v_imp_moneda_precio As String

    Public Sub New()
        util = New clsUtilidades()
    End Sub
    Public Sub nuevaMoneda()

        ' v_id_moneda is also cleared, so no earlier id stays behind from getMoneda or
        ' existeMoneda.
        v_id_moneda = ""
        v_des_moneda = ""
        v_imp_moneda = ""
        v_es_predeterminada = ""
        v_imp_moneda_precio = ""

    End Sub

    Public Function guardarMoneda() As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "INSERT INTO monedas "
        query = query & "(des_moneda, "
        query = query & "imp_moneda, "
        query = query & "imp_moneda_precio, "
        query = query & "es_predeterminada) "

        ' Single quotes are doubled so the name stays one SQL literal, e.g. D'Or becomes 'D''Or'.
        query = query & "VALUES ('" & Replace(v_des_moneda, "'", "''") & "', "
        ' CDbl parses with the current culture and the invariant ToString writes a dot decimal,
        ' e.g. "1,5" under a comma culture becomes 1.5; an empty or non-numeric value throws, so
        ' both importes must be set first.
        query = query & CDbl(v_imp_moneda).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & CDbl(v_imp_moneda_precio).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & "'" & Replace(v_es_predeterminada, "'", "''") & "') "

        ' id_moneda is not in the column list, so the database supplies it.
        guardarMoneda = conPostgreSQL.insercion(query)

        conPostgreSQL.closeConection()

    End Function

    Public Function getMensajedeError() As String
        getMensajedeError = MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    '-----------------------------------------------------------
    '                       SET
    '----------------------------------------------------------
    Public Sub setdes_moneda(ByVal des_moneda As String)
        v_des_moneda = des_moneda
    End Sub
    Public Sub setimp_moneda(ByVal imp_moneda As String)
        v_imp_moneda = imp_moneda
    End Sub
    Public Sub setimp_moneda_precio(ByVal imp_moneda_precio As String)
        v_imp_moneda_precio = imp_moneda_precio
    End Sub
    Public Sub setes_predeterminada(ByVal es_predeterminada As String)
        v_es_predeterminada = es_predeterminada
    End Sub

    ''' <summary>
    ''' Overwrites all four editable columns of row idMoneda with the current field values; the same
    ''' numeric rules as in guardarMoneda apply.
    ''' </summary>
    Public Function actualizarMonedaTipo(ByVal idMoneda As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE monedas  "
        query = query & "SET des_moneda = '" & Replace(v_des_moneda, "'", "''") & "', "
        query = query & "es_predeterminada = '" & Replace(v_es_predeterminada, "'", "''") & "', "
        query = query & "imp_moneda = " & CDbl(v_imp_moneda).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & "imp_moneda_precio = " & CDbl(v_imp_moneda_precio).ToString(System.Globalization.CultureInfo.InvariantCulture) & " "
        query = query & "WHERE (id_moneda = " & idMoneda & ")"

        actualizarMonedaTipo = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Clears the default flag on every row except idMoneda, so afterwards only that row can still
    ''' be predeterminada; the row itself is left unchanged.
    ''' </summary>
    Public Function actualizarMonedasPredeterminadas_a_False(ByVal idMoneda As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE monedas  "
        query = query & "SET es_predeterminada = False "
        query = query & "WHERE (id_moneda <> " & idMoneda & ")"

        actualizarMonedasPredeterminadas_a_False = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Function

    '---------------------------------------------------
    '                   GET
    '----------------------------------------------------
    Public Function getid_moneda() As String
        getid_moneda = v_id_moneda
    End Function
    Public Function getdes_moneda() As String
        getdes_moneda = v_des_moneda
    End Function

    Public Function getes_predeterminada() As String
        getes_predeterminada = v_es_predeterminada
    End Function
    Public Function getimp_moneda() As String
        getimp_moneda = v_imp_moneda
    End Function
    Public Function getimp_moneda_precio() As String
        getimp_moneda_precio = v_imp_moneda_precio
    End Function

    ''' <summary>
    ''' Loads one row into the fields; obtenerValorNoNulo is applied to each column read.
    ''' </summary>
    Public Sub getMoneda(ByVal idMoneda As Long)

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT m.id_moneda, "
        query = query & "m.des_moneda, "
        query = query & "m.imp_moneda, "
        query = query & "m.imp_moneda_precio, "
        query = query & "m.es_predeterminada "
        query = query & "FROM monedas AS m "
        query = query & "WHERE m.id_moneda = " & idMoneda & " "

        conPostgreSQL.consultas(query)
        ' The fields are read through getCampo after the connection is closed, from the result
        ' kept by conPostgreSQL.
        conPostgreSQL.closeConection()

        Me.v_id_moneda = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_moneda"))
        Me.v_des_moneda = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_moneda"))
        Me.v_es_predeterminada = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_predeterminada"))
        Me.v_imp_moneda = util.obtenerValorNoNulo(conPostgreSQL.getCampo("imp_moneda"))
        Me.v_imp_moneda_precio = util.obtenerValorNoNulo(conPostgreSQL.getCampo("imp_moneda_precio"))

    End Sub

    ''' <summary>
    ''' Looks a currency up by its description rather than its id.
    ''' </summary>
    Public Function getImporteMoneda(ByVal strDesMoneda As String) As Double

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT imp_moneda "
        query = query & "FROM monedas "
        query = query & "WHERE (des_moneda = '" & Replace(strDesMoneda, "'", "''") & "')"

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            ' A missing currency yields 1, a factor that leaves an amount unchanged.
            getImporteMoneda = 1
        Else
            getImporteMoneda = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_moneda"))
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Used before inserting; a match sets MensajedeError for the caller to show.
    ''' </summary>
    Public Function esMonedaRepetida(ByVal des_moneda As String) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM monedas "
        query = query & "WHERE (des_moneda = '" & Replace(des_moneda, "'", "''") & "')"

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            esMonedaRepetida = False
        Else
            MensajedeError = "Ya hay una Moneda cargada con ese nombre !!"
            esMonedaRepetida = True
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Besides the result, a match stores the row's id in v_id_moneda, readable via getid_moneda.
    ''' </summary>
    Public Function existeMoneda(ByVal strMoneda As String) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM monedas "
        query = query & "WHERE (des_moneda = '" & Replace(strMoneda, "'", "''") & "')"

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            existeMoneda = False
        Else
            v_id_moneda = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_moneda"))
            existeMoneda = True
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' The row being edited is excluded, so saving a currency under its own unchanged name is not a
    ''' duplicate.
    ''' </summary>
    Public Function esMonedaRepetidaActualizar(ByVal des_moneda As String, ByVal id_moneda As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM monedas "
        query = query & "WHERE (des_moneda = '" & Replace(des_moneda, "'", "''") & "')"
        query = query & "AND (id_moneda <> " & id_moneda & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            esMonedaRepetidaActualizar = False
        Else
            MensajedeError = "Ya hay una Moneda cargada con ese nombre !!"
            esMonedaRepetidaActualizar = True
        End If

        conPostgreSQL.closeConection()

    End Function

    Public Function eliminarMoneda(ByVal idMoneda As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM monedas "
        query = query & "WHERE (id_moneda = " & idMoneda & ")"

        eliminarMoneda = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Returns 0 when no row is flagged; if several are, the value comes from the row getCampo
    ''' reads, the first of the result.
    ''' </summary>
    Public Function getIDMonedaPredeterminada() As Long

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM monedas "
        query = query & "WHERE (es_predeterminada = True)"

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            getIDMonedaPredeterminada = 0
        Else
            ' The id is read as text and converted implicitly to Long.
            getIDMonedaPredeterminada = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_moneda"))
        End If

        conPostgreSQL.closeConection()

    End Function


End Class
