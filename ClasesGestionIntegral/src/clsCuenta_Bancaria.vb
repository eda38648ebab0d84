''' <summary>
''' Keeps one bank account record in memory as strings and moves it to and from the
''' Cuentas_Bancarias table in PostgreSQL. Callers fill the fields with the set methods, or blank
''' them with nuevaCuenta_Bancaria, and then call guardarCuenta_Bancaria to insert or
''' actualizarCuenta_Bancaria to update. getCuenta_Bancaria goes the other way: it loads a row, plus
''' its bank and chart-of-accounts descriptions, into the same fields for the get methods to return.
''' Each database method opens its own clsConectarPostgreSQL connection, builds the SQL by string
''' concatenation and closes the connection when done. The duplicate checks put a user-facing text
''' into MensajedeError, which stays there until limpiarMensajedeError clears it.
''' </summary>
Public Class clsCuenta_Bancaria


    '--------------------------------------------------
    ' Atributos Privados.
    '--------------------------------------------------
    Private util As clsUtilidades
    ''' <summary>
    ''' User-facing validation text: the check methods set it on a hit and never reset it on a miss,
    ''' so a stale message survives until limpiarMensajedeError is called.
    ''' </summary>
    Private MensajedeError As String
    ''' <summary>
    ''' Holds the SQL text of the latest call; each database method starts it with a plain
    ''' assignment before appending, so no earlier query leaks into the next.
    ''' </summary>
    Private query As String

    ''' <summary>
    ''' All record fields are kept as strings; the ids and the active flag are converted with CLng
    ''' or CBool only when a query is built.
    ''' </summary>
    Private v_id_cuenta_bancaria As String
    Private v_nro_cuenta_bancaria As String
    Private v_fec_cuenta_bancaria As String
    Private v_tipo_cuenta_bancaria As String
    Private v_fk_id_banco As String
    Private v_des_banco As String
    Private v_fk_id_plan_de_cuenta As String
    Private v_cod_plan_de_cuenta As String
    Private v_des_plan_de_cuenta As String
    Private v_fk_id_plan_de_cuenta_plazo_fijo As String
    Private v_es_activa As String

    '--------------------------------------------------
    ' Constructor de la Clase
    '--------------------------------------------------
    Public Sub New()

        util = New clsUtilidades()

    End Sub

    ''' <summary>
    ''' Blanks only the fields that guardarCuenta_Bancaria writes; the bank description and plan
    ''' code and description loaded by getCuenta_Bancaria keep their old values. The three id fields
    ''' and es_activa must be set again before saving, because CLng and CBool throw
    ''' InvalidCastException on an empty string.
    ''' </summary>
    Public Sub nuevaCuenta_Bancaria()
        v_es_activa = ""
        v_fk_id_plan_de_cuenta_plazo_fijo = ""
        v_id_cuenta_bancaria = ""
        v_nro_cuenta_bancaria = ""
        v_fk_id_banco = ""
        v_tipo_cuenta_bancaria = ""
        v_fec_cuenta_bancaria = ""
        v_fk_id_plan_de_cuenta = ""


    End Sub

    Public Sub guardarCuenta_Bancaria()

        ' A new connection object is created on every call, so nothing from a previous query's
        ' result is reused.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        conPostgreSQL.openConection("")

        ' Try/Finally closes the connection even when a CLng or CBool conversion or the insert
        ' itself throws; the exception still reaches the caller.
        Try
        ' Armado del query de ingreso
        query = "INSERT INTO Cuentas_Bancarias "
        query &= "(nro_cuenta_bancaria, "
        query &= "fk_id_banco, "
        query &= "es_activa, "
        query &= "fk_id_plan_de_cuenta, "
        query &= "fk_id_plan_de_cuenta_plazo_fijo, "
        query &= "tipo_cuenta_bancaria, "
        query &= "fec_cuenta_bancaria) "
        ' Text values go inside single quotes with each quote doubled, so a number like AB'12 is
        ' written as 'AB''12' and stays one literal.
        query &= "VALUES ('" & Replace(v_nro_cuenta_bancaria, "'", "''") & "', "
        ' Numeric and boolean values are written unquoted; CBool renders as True or False, which
        ' PostgreSQL reads as boolean literals. No id column is listed, so this class supplies no
        ' id for the new row.
        query &= CLng(v_fk_id_banco) & ", "
        query &= CBool(v_es_activa) & ", "
        query &= CLng(v_fk_id_plan_de_cuenta) & ", "
        query &= CLng(v_fk_id_plan_de_cuenta_plazo_fijo) & ", "
        query &= "'" & Replace(v_tipo_cuenta_bancaria, "'", "''") & "', "
        ' The date text is already in yyyy-MM-dd HH:mm:ss form when it was set through
        ' setfec_cuenta_bancaria.
        query &= "'" & Replace(v_fec_cuenta_bancaria, "'", "''") & "') "

        '  Ejecucion del query de ingreso
        conPostgreSQL.insercion(query)

        Finally
            conPostgreSQL.closeConection()
        End Try

    End Sub

    ''' <summary>
    ''' Overwrites every writable column of the row whose id is passed in, using the current field
    ''' values. v_id_cuenta_bancaria is not used, so only the argument picks the row, and the
    ''' conversion rules of guardarCuenta_Bancaria apply here too.
    ''' </summary>
    Public Sub actualizarCuenta_Bancaria(idCuentaBancaria As Long)

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        conPostgreSQL.openConection("")

        Try
        ' Armado del query de actualizacion
        query = "UPDATE Cuentas_Bancarias "
        query &= "SET nro_cuenta_bancaria = '" & Replace(v_nro_cuenta_bancaria, "'", "''") & "', "
        query &= "tipo_cuenta_bancaria = '" & Replace(v_tipo_cuenta_bancaria, "'", "''") & "', "
        query &= "es_activa = " & CBool(v_es_activa) & ", "
        query &= "fec_cuenta_bancaria = '" & Replace(v_fec_cuenta_bancaria, "'", "''") & "', "
        query &= "fk_id_plan_de_cuenta = " & CLng(v_fk_id_plan_de_cuenta) & ", "
        query &= "fk_id_plan_de_cuenta_plazo_fijo = " & CLng(v_fk_id_plan_de_cuenta_plazo_fijo) & ", "
        query &= "fk_id_banco = " & CLng(v_fk_id_banco) & " "
        query &= "WHERE (id_cuenta_bancaria = " & idCuentaBancaria & ")"


        '  Ejecucion del query de actualizacion
        conPostgreSQL.actualizacion(query)

        Finally
            conPostgreSQL.closeConection()
        End Try

    End Sub

    ' Manejo de errores
    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function

    Public Sub limpiarMensajedeError()

        MensajedeError = ""

    End Sub

    '--------------------------------------------------
    ' Set de atributos
    '--------------------------------------------------
    Public Sub settipo_cuenta_bancaria(tipo_cuenta_bancaria As String)

        v_tipo_cuenta_bancaria = tipo_cuenta_bancaria

    End Sub
    
    Public Sub setnro_cuenta_bancaria(nro_cuenta_bancaria As String)

        v_nro_cuenta_bancaria = nro_cuenta_bancaria

    End Sub

    Public Sub setfk_id_banco(fk_id_banco As String)

        v_fk_id_banco = fk_id_banco

    End Sub

    Public Sub setfec_cuenta_bancaria(fec_cuenta_bancaria As String)

        ' CDate parses the text with the current culture, and Format re-renders it in a fixed
        ' order that does not depend on culture; a date with no time part comes out with 00:00:00.
        ' Text that CDate cannot parse throws before the field changes.
        v_fec_cuenta_bancaria = Format(CDate(fec_cuenta_bancaria), "yyyy-MM-dd HH:mm:ss")

    End Sub

    Public Sub setfk_id_plan_de_cuenta(fk_id_plan_de_cuenta As String)

        v_fk_id_plan_de_cuenta = fk_id_plan_de_cuenta

    End Sub

    Public Sub setfk_id_plan_de_cuenta_plazo_fijo(fk_id_plan_de_cuenta_plazo_fijo As String)

        v_fk_id_plan_de_cuenta_plazo_fijo = fk_id_plan_de_cuenta_plazo_fijo

    End Sub

    Public Sub setes_activa(es_activa As String)

        v_es_activa = es_activa

    End Sub

    ''' <summary>
    ''' Loads one account joined to its bank and to the plan named by fk_id_plan_de_cuenta. The
    ''' joins are inner joins written in the WHERE clause, so an account whose bank or plan row is
    ''' missing gives no result. The fixed-term plan id is read but that plan is not joined, so
    ''' des_plan_de_cuenta and cod_plan_de_cuenta always describe the main plan.
    ''' </summary>
    Public Sub getCuenta_Bancaria(id_Cuenta_Bancaria As Long)

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        conPostgreSQL.openConection("")

        ' Armado del query de busqueda
        query = "SELECT "
        query &= "cb.id_cuenta_bancaria, "
        query &= "cb.nro_cuenta_bancaria, "
        query &= "cb.fk_id_banco, "
        query &= "cb.es_activa, "
        query &= "b.des_banco, "
        query &= "cb.fk_id_plan_de_cuenta, "
        query &= "cb.fk_id_plan_de_cuenta_plazo_fijo, "
        query &= "pc.des_plan_de_cuenta, "
        query &= "pc.cod_plan_de_cuenta, "
        query &= "cb.tipo_cuenta_bancaria, "
        query &= "cb.fec_cuenta_bancaria "
        query &= "FROM Cuentas_Bancarias AS cb, "
        query &= "Planes_de_Cuentas AS pc, "
        query &= "Bancos AS b "

        query &= "WHERE cb.fk_id_banco = b.id_banco "
        query &= "AND cb.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
        query &= "AND cb.id_cuenta_bancaria = " & id_Cuenta_Bancaria & " "

        ' Ejecucion del query de busqueda
        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        v_id_cuenta_bancaria = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_cuenta_bancaria"))

        v_nro_cuenta_bancaria = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_cuenta_bancaria"))

        v_fk_id_banco = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_banco"))

        v_tipo_cuenta_bancaria = util.obtenerValorNoNulo(conPostgreSQL.getCampo("tipo_cuenta_bancaria"))

        v_fec_cuenta_bancaria = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_cuenta_bancaria"))

        v_des_banco = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_banco"))

        v_fk_id_plan_de_cuenta_plazo_fijo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_plan_de_cuenta_plazo_fijo"))

        v_fk_id_plan_de_cuenta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_plan_de_cuenta"))

        v_des_plan_de_cuenta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_plan_de_cuenta"))

        v_cod_plan_de_cuenta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cod_plan_de_cuenta"))

        v_es_activa = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_activa"))

    End Sub

    ''' <summary>
    ''' The String field is converted implicitly to Long on return; it holds a number only after
    ''' getCuenta_Bancaria or after a hit in existeCuenta_Bancaria.
    ''' </summary>
    Public Function getid_cuenta_bancaria() As Long

        Return v_id_cuenta_bancaria

    End Function

    ''' <summary>
    ''' Uses the same implicit String-to-Long conversion as getid_cuenta_bancaria; the value comes
    ''' from setfk_id_banco or getCuenta_Bancaria.
    ''' </summary>
    Public Function getfk_id_banco() As Long

        Return v_fk_id_banco

    End Function

    Public Function getdes_banco() As String

        Return v_des_banco

    End Function

    Public Function getfec_cuenta_bancaria() As String

        Return v_fec_cuenta_bancaria

    End Function

    Public Function getnro_cuenta_bancaria() As String

        Return v_nro_cuenta_bancaria

    End Function

    Public Function gettipo_cuenta_bancaria() As String

        Return v_tipo_cuenta_bancaria

    End Function

    Public Function getcod_plan_de_cuenta() As String

        Return v_cod_plan_de_cuenta

    End Function

    Public Function getdes_plan_de_cuenta() As String

        Return v_des_plan_de_cuenta

    End Function

    Public Function getfk_id_plan_de_cuenta() As String

        Return v_fk_id_plan_de_cuenta

    End Function

    Public Function getfk_id_plan_de_cuenta_plazo_fijo() As String

        Return v_fk_id_plan_de_cuenta_plazo_fijo

    End Function

    Public Function getes_activa() As String

        Return v_es_activa

    End Function
  
    ''' <summary>
    ''' Looks for the number across every bank, unlike esCuenta_BancariaRepetida, which restricts
    ''' the search to one bank. On a hit it sets the error text and stores the matching id in
    ''' v_id_cuenta_bancaria, so getid_cuenta_bancaria then returns it; on a miss neither is
    ''' touched.
    ''' </summary>
    Public Function existeCuenta_Bancaria(nro As String) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        conPostgreSQL.openConection("")

        ' Armado del query de busqueda
        query = "SELECT cb.id_cuenta_bancaria "
        query &= "FROM Cuentas_Bancarias AS cb "
        query &= "WHERE (cb.nro_cuenta_bancaria = '" & Replace(nro, "'", "''") & "') "

        ' Ejecucion del query de busqueda
        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            existeCuenta_Bancaria = False

        Else

            ' Asigno el mensaje de error
            MensajedeError = "La cuenta bancaria con este número ya ha sido cargada !"

            v_id_cuenta_bancaria = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_cuenta_bancaria"))

            existeCuenta_Bancaria = True
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Reports whether any account belongs to the bank, for example before the bank is removed;
    ''' unlike the other checks it sets no error text.
    ''' </summary>
    Public Function existeCuenta_Bancaria_de_Banco(idBanco As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        conPostgreSQL.openConection("")

        ' Armado del query de busqueda
        query = "SELECT cb.id_cuenta_bancaria "
        query &= "FROM Cuentas_Bancarias AS cb "
        query &= "WHERE (cb.fk_id_banco = " & idBanco & ") "

        ' Ejecucion del query de busqueda
        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then

            existeCuenta_Bancaria_de_Banco = False

        Else

            existeCuenta_Bancaria_de_Banco = True

        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' A duplicate here means the same number within the same bank, so one number may exist under
    ''' two different banks. It is meant to be checked before guardarCuenta_Bancaria.
    ''' </summary>
    Public Function esCuenta_BancariaRepetida(nro As String, idBanco As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        conPostgreSQL.openConection("")

        ' Armado del query de busqueda
        query = "SELECT * "
        query &= "FROM Cuentas_Bancarias AS cb "
        query &= "WHERE (cb.fk_id_banco = " & idBanco & ") "
        query &= "AND (cb.nro_cuenta_bancaria = '" & Replace(nro, "'", "''") & "') "

        ' Ejecucion del query de busqueda
        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            esCuenta_BancariaRepetida = False

        Else

            ' Asigno el mensaje de error
            MensajedeError = "La Cuenta Bancaria ya está cargado !!"

            esCuenta_BancariaRepetida = True
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Runs the same test for an edit but excludes the row being edited: saving account 7 with its
    ''' unchanged number and bank finds no other row and returns False, while another row holding
    ''' that pair returns True.
    ''' </summary>
    Public Function esCuenta_BancariaRepetidaActualizar(nro As String, idBanco As Long, idCuentaBancaria As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        conPostgreSQL.openConection("")

        ' Armado del query de busqueda
        query = "SELECT * "
        query &= "FROM Cuentas_Bancarias AS cb "
        query &= "WHERE (cb.fk_id_banco = " & idBanco & ") "
        query &= "AND (cb.nro_cuenta_bancaria = '" & Replace(nro, "'", "''") & "') "
        query &= "AND (cb.id_cuenta_bancaria <> " & idCuentaBancaria & ") "

        ' Ejecucion del query de busqueda
        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            esCuenta_BancariaRepetidaActualizar = False

        Else

            ' Asigno el mensaje de error
            MensajedeError = "La Cuenta Bancaria ya está cargado !!"

            esCuenta_BancariaRepetidaActualizar = True
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Deletes by id without checking that the row exists or whether other tables still refer to
    ''' it.
    ''' </summary>
    Public Sub eliminarCuenta_Bancaria(id_cuenta_bancaria As Long)

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        ' aca la conexion
        conPostgreSQL.openConection("")

        query = "DELETE "
        query &= "FROM Cuentas_Bancarias "
        query &= "WHERE (id_cuenta_bancaria = " & id_cuenta_bancaria & ") "

        ' Ejecucion del query de eliminacion
        conPostgreSQL.eliminacion(query)


        conPostgreSQL.closeConection()

    End Sub

End Class
