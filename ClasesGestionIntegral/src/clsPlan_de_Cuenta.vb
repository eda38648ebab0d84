' Holds one chart-of-accounts row from planes_de_cuentas in private string fields and moves it to
' and from the database through conPostgreSQL. Callers fill the fields with the set methods or
' getPlanDeCuenta, then call guardarPlanDeCuenta to insert or actualizarPlanDeCuenta to update by
' id. Each database method creates a new clsConectarPostgreSQL, opens it, runs one statement built
' by string concatenation and closes it before returning. The duplicate checks write a message to
' MensajedeError when a match exists, which callers read with getMensajedeError, and two of them
' also store the matching row's id.
Imports ClasesConexionGestionIntegral

Public Class clsPlan_de_Cuenta

    '    Variables globales
    Private util As clsUtilidades = New clsUtilidades
    ''' <summary>
    ''' Only the duplicate checks set this, and only when they find a match. They never clear it, so
    ''' an old message survives a later check that returns False unless limpiarMensajedeError is
    ''' called first.
    ''' </summary>
    Private MensajedeError As String
    ''' <summary>
    ''' Every database method reuses this field, so it holds the text of the last statement built.
    ''' </summary>
    Private query As String
    'Variables de Plan_de_Cuenta
    Private v_id_plan_de_cuenta As String
    Private v_imputable As String
    Private v_des_plan_de_cuenta As String
    Private v_cod_plan_de_cuenta As String
    ''' <summary>
    ''' The flag fields are written between quotes, so whatever text the caller passed, such as
    ''' "True", reaches the column as a literal.
    ''' </summary>
    Private v_es_patrimonial As String
    Private v_es_resultado As String
    Private v_es_activo As String

    'Llamada Al valor vacio Para Nuevo
    Sub nuevoPlanDeCuenta()
        ' Clears every field except v_id_plan_de_cuenta, so an id loaded earlier still comes back
        ' from getid_plan_de_cuenta.
        v_imputable = ""
        v_des_plan_de_cuenta = ""
        v_cod_plan_de_cuenta = ""
        v_es_patrimonial = ""
        v_es_resultado = ""
        v_es_activo = ""
    End Sub

    ' Escapa las comillas simples de un texto para la consulta
    Private Function textoSQL(ByVal valor As String) As String
        ' Doubles each single quote so text stays inside its SQL literal; for example, Caja
        ' d'ahorro becomes Caja d''ahorro. Numeric values are not passed through here.
        Return Replace(valor, "'", "''")
    End Function

    ' Funcion para Guardar Plan_de_Cuenta
    Function guardarPlanDeCuenta() As Boolean
        ' The conversion runs before connecting, so an empty or non-numeric code raises an
        ' exception from CLng and no connection is opened.
        Dim codigo As Long = CLng(v_cod_plan_de_cuenta)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "INSERT INTO planes_de_cuentas "
        query += "(imputable, "
        query += "es_resultado, "
        query += "es_patrimonial, "
        query += "es_activo, "
        query += "des_plan_de_cuenta, "
        query += "cod_plan_de_cuenta) "
        ' id_plan_de_cuenta is left out, so the database supplies the row's id. Text fields go in
        ' quoted and escaped, while the code goes in unquoted as a number.
        query += "VALUES ('" & textoSQL(v_imputable) & "', "
        query += "'" & textoSQL(v_es_resultado) & "', "
        query += "'" & textoSQL(v_es_patrimonial) & "', "
        query += "'" & textoSQL(v_es_activo) & "', "
        query += "'" & textoSQL(v_des_plan_de_cuenta) & "', "
        ' For a code of "1105", the statement ends with ", 1105)".
        query += codigo & ")"

        ' The connection is closed after insercion returns, and its Boolean is passed through
        ' unchanged.
        Dim res As Boolean = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return res
    End Function
    '  Trae Mensaje de Error
    Function getMensajedeError() As String
        Return MensajedeError
    End Function
    ' Inicializar Mensaje de Error
    Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub


    Sub setimputable(ByVal imputable As String)
        ' An empty value becomes "False" so the quoted column never receives an empty string.
        ' Other values, including "True", are stored as given.
        If imputable = "" Then
            v_imputable = "False"
        Else
            v_imputable = imputable
        End If
    End Sub
    Sub setdes_plan_de_cuenta(ByVal des_plan_de_cuenta As String)
        v_des_plan_de_cuenta = des_plan_de_cuenta
    End Sub
    Sub setcod_plan_de_cuenta(ByVal cod_plan_de_cuenta As String)
        v_cod_plan_de_cuenta = cod_plan_de_cuenta
    End Sub

    Sub setes_resultado(ByVal es_resultado As String)
        v_es_resultado = es_resultado
    End Sub
    Sub setes_patrimonial(ByVal es_patrimonial As String)
        v_es_patrimonial = es_patrimonial
    End Sub
    Sub setes_activo(ByVal es_activo As String)
        v_es_activo = es_activo
    End Sub

    Function actualizarPlanDeCuenta(ByVal idPlanDeCuenta As Long) As Boolean
        ' The same CLng rule applies as in guardarPlanDeCuenta. All six columns are set from the
        ' fields, so a field not set beforehand overwrites its column with its current value,
        ' which is empty after nuevoPlanDeCuenta.
        Dim codigo As Long = CLng(v_cod_plan_de_cuenta)
        'conectamos con la base
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        'consultamos a la base


        query = "UPDATE planes_de_cuentas "
        query += "SET imputable = '" & textoSQL(v_imputable) & "', "
        query += "es_activo = '" & textoSQL(v_es_activo) & "', "
        query += "es_resultado = '" & textoSQL(v_es_resultado) & "', "
        query += "es_patrimonial = '" & textoSQL(v_es_patrimonial) & "', "
        query += "des_plan_de_cuenta = '" & textoSQL(v_des_plan_de_cuenta) & "', "
        query += "cod_plan_de_cuenta = " & codigo & " "
        query += "WHERE (id_plan_de_cuenta = " & idPlanDeCuenta & ")"

        Dim res As Boolean = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
        Return res
    End Function

    Function getid_plan_de_cuenta() As String
        Return v_id_plan_de_cuenta
    End Function
    Function getimputable() As String
        Return v_imputable
    End Function
    Function getdes_plan_de_cuenta() As String
        Return v_des_plan_de_cuenta
    End Function
    Function getcod_plan_de_cuenta() As String
        Return v_cod_plan_de_cuenta
    End Function
    Function getes_resultado() As String
        Return v_es_resultado
    End Function
    Function getes_patrimonial() As String
        Return v_es_patrimonial
    End Function
    Function getes_activo() As String
        Return v_es_activo
    End Function


    Sub getPlanDeCuenta(ByVal idPlanDeCuenta As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT pc.id_plan_de_cuenta, "
        query += "pc.imputable, "
        query += "pc.es_resultado, "
        query += "pc.es_activo, "
        query += "pc.es_patrimonial, "
        query += "pc.des_plan_de_cuenta, "
        query += "pc.cod_plan_de_cuenta "
        query += "FROM planes_de_cuentas AS pc "
        query += "WHERE pc.id_plan_de_cuenta = " & idPlanDeCuenta & " "

        conPostgreSQL.consultas(query)
        ' The fields are read after closeConection, so the values come from what consultas left in
        ' conPostgreSQL.
        conPostgreSQL.closeConection()

        ' Each column passes through util.obtenerValorNoNulo before being stored. All seven
        ' fields, the id included, are overwritten.
        v_id_plan_de_cuenta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_plan_de_cuenta"))
        v_imputable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("imputable"))
        v_des_plan_de_cuenta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_plan_de_cuenta"))
        v_cod_plan_de_cuenta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cod_plan_de_cuenta"))
        v_es_patrimonial = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_patrimonial"))
        v_es_resultado = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_resultado"))
        v_es_activo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_activo"))
    End Sub

    ''' <summary>
    ''' Returns True only when one row has both this description and this code; a row matching just
    ''' one of them does not count.
    ''' </summary>
    Function esPlanDeCuentaRepetido(ByVal des_plan_de_cuenta As String, ByVal cod_plan_de_cuenta As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query += "FROM planes_de_cuentas "
        query += "WHERE (des_plan_de_cuenta = '" & textoSQL(des_plan_de_cuenta) & "') "
        query += "AND (cod_plan_de_cuenta = " & cod_plan_de_cuenta & ") "

        conPostgreSQL.consultas(query)

        ' estaVacio decides the result, and the connection is closed on both branches before
        ' returning.
        If conPostgreSQL.estaVacio() Then
            conPostgreSQL.closeConection()
            Return False
        Else
            MensajedeError = "Ya hay un Plan de Cuenta con ese nombre !!"
            conPostgreSQL.closeConection()
            Return True
        End If
    End Function
    ''' <summary>
    ''' Works like esPlanDeCuentaRepetido but ignores the row with id_plan_de_cuenta, so a record
    ''' being edited does not match itself. For example, saving id 7 with its own unchanged values
    ''' returns False.
    ''' </summary>
    Function esPlanDeCuentaRepetidoActualizar(ByVal des_plan_de_cuenta As String, ByVal cod_plan_de_cuenta As Long, ByVal id_plan_de_cuenta As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query += "FROM planes_de_cuentas "
        query += "WHERE (des_plan_de_cuenta = '" & textoSQL(des_plan_de_cuenta) & "')"
        query += "AND (cod_plan_de_cuenta = " & cod_plan_de_cuenta & ") "
        query += "AND (id_plan_de_cuenta <> " & id_plan_de_cuenta & ") "
        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            conPostgreSQL.closeConection()
            Return False
        Else
            MensajedeError = "Ya hay un Plan de Cuenta con ese nombre !!"
            conPostgreSQL.closeConection()
            Return True
        End If
    End Function
    ''' <summary>
    ''' Matches on the description alone. On a match it also stores the found row's id in
    ''' v_id_plan_de_cuenta, replacing any id loaded earlier.
    ''' </summary>
    Function esDetalleRepetido(ByVal det_plan_de_cuenta As String) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query += "FROM planes_de_cuentas "
        query += "WHERE (des_plan_de_cuenta = '" & textoSQL(det_plan_de_cuenta) & "') "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            conPostgreSQL.closeConection()
            Return False
        Else
            v_id_plan_de_cuenta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_plan_de_cuenta"))
            MensajedeError = "Ya hay un Plan de Cuenta con ese Detalle !!"
            conPostgreSQL.closeConection()
            Return True
        End If
    End Function

    ''' <summary>
    ''' Matches on the code alone and, like esDetalleRepetido, stores the matching row's id in
    ''' v_id_plan_de_cuenta.
    ''' </summary>
    Function esCodigoRepetido(ByVal cod_plan_de_cuenta As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query += "FROM planes_de_cuentas "
        query += "WHERE (cod_plan_de_cuenta = " & cod_plan_de_cuenta & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            conPostgreSQL.closeConection()
            Return False
        Else
            v_id_plan_de_cuenta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_plan_de_cuenta"))
            MensajedeError = "Ya hay un Plan de Cuenta con ese Código !!"
            conPostgreSQL.closeConection()
            Return True
        End If
    End Function
    ''' <summary>
    ''' Checks the code alone, skipping the row with the given id. Unlike esCodigoRepetido, it
    ''' leaves v_id_plan_de_cuenta untouched.
    ''' </summary>
    Function esCodigoRepetidoActualizar(ByVal cod_plan_de_cuenta As Long, ByVal id_plan_de_cuenta As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query += "FROM planes_de_cuentas "
        query += "WHERE (cod_plan_de_cuenta = " & cod_plan_de_cuenta & ") "
        query += "AND (id_plan_de_cuenta <> " & id_plan_de_cuenta & ") "
        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            conPostgreSQL.closeConection()
            Return False
        Else
            MensajedeError = "Ya hay un Plan de Cuenta con ese Código !!"
            conPostgreSQL.closeConection()
            Return True
        End If
    End Function

    ''' <summary>
    ''' Deletes by id and returns nothing. Whatever eliminacion reports is discarded, and the fields
    ''' keep their values.
    ''' </summary>
    Sub eliminarPlanDeCuenta(ByVal idPlanDeCuenta As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query += "FROM planes_de_cuentas "
        query += "WHERE (id_plan_de_cuenta = " & idPlanDeCuenta & ")"
        conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Sub
End Class
