' Keeps one cash withdrawal from a bank account in memory and moves it to and from the
' extracciones_efectivo_de_cuentas_bancarias table, by building SQL text and running it through
' clsConectarPostgreSQL. Callers fill the string fields through the set methods, test the number
' with one of the existe methods, then call guardar or actualizar. getExtraccion loads a row,
' joined to its account, bank, cash box and operator, into the same fields that the get methods
' return. Every database method assigns a new connection object to conPostgreSQL, opens it, runs
' one statement and closes it, while the visado date has its own methods to write, clear and test
' it.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Imports System.Math
Imports ClasesConexionGestionIntegral

Public Class clsExtraccion_Efectivo_de_Cuenta_Bancaria

    ''' <summary>
    ''' Helper whose obtenerValorNoNulo and obtenerNumeroNoNulo wrap every column read in
    ''' getExtraccion and in the two duplicate checks.
    ''' </summary>
    Dim util As New clsUtilidades

    ''' <summary>
    ''' Set only by the two duplicate-number checks and kept until limpiarMensajedeError runs, so a
    ''' caller reading it later may see the message from an earlier check.
    ''' </summary>
    Private MensajedeError As String
    ''' <summary>
    ''' Shared by all methods, and each database method rebuilds it from scratch before running it,
    ''' so it only ever holds the last statement built.
    ''' </summary>
    Private query As String

    ' campos
    Private v_id_extraccion_efectivo_de_cuenta_bancaria As String
    ''' <summary>
    ''' All record values are held as strings, keys, dates and amount included; they become numbers
    ''' only when the INSERT is built or when a typed getter returns them.
    ''' </summary>
    Private v_nro_extraccion_efectivo_de_cuenta_bancaria As String
    Private v_obs_extraccion_efectivo_de_cuenta_bancaria As String
    Private v_fk_id_cuenta_bancaria As String
    Private v_fec_extraccion_efectivo_de_cuenta_bancaria As String
    Private v_fec_visado_extraccion_efectivo_de_cuenta_bancaria As String
    Private v_imp_extraccion_efectivo_de_cuenta_bancaria As String

    Private v_fk_id_operario As String
    ''' <summary>
    ''' des_operario, tipo_cuenta_bancaria, des_banco, nro_cuenta_bancaria and des_caja are filled
    ''' only by getExtraccion from the joined tables, and no statement here writes them.
    ''' </summary>
    Private v_des_operario As String
    Private v_tipo_cuenta_bancaria As String
    Private v_des_banco As String
    Private v_nro_cuenta_bancaria As String
    Private v_fk_id_caja As String
    Private v_des_caja As String

#Region "Metodos de Ingreso de Datos"

    ''' <summary>
    ''' Clears the values the INSERT and updates read, plus the id and visado date; the descriptive
    ''' join fields keep whatever an earlier load put there. Because the amount and keys become "",
    ''' the setters must run again before guardar can convert them.
    ''' </summary>
    Public Sub nuevoExtraccion_Efectivo_de_Cuenta_Bancaria()
        Me.v_obs_extraccion_efectivo_de_cuenta_bancaria = ""
        Me.v_id_extraccion_efectivo_de_cuenta_bancaria = ""
        Me.v_nro_extraccion_efectivo_de_cuenta_bancaria = ""
        Me.v_fec_extraccion_efectivo_de_cuenta_bancaria = ""
        Me.v_fk_id_cuenta_bancaria = ""
        Me.v_imp_extraccion_efectivo_de_cuenta_bancaria = ""
        Me.v_fk_id_operario = ""
        Me.v_fk_id_caja = ""
        Me.v_fec_visado_extraccion_efectivo_de_cuenta_bancaria = ""
    End Sub

    ''' <summary>
    ''' Inserts a new row from the current fields without giving an id, so the table supplies it;
    ''' the new id is not read back into the object. Returns whatever insercion reports.
    ''' </summary>
    Public Function guardarExtraccion_Efectivo_de_Cuenta_Bancaria() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL

        query = "INSERT INTO extracciones_efectivo_de_cuentas_bancarias "
        query += "(nro_extraccion_efectivo_de_cuenta_bancaria, "
        query += "obs_extraccion_efectivo_de_cuenta_bancaria, "
        query += "fec_extraccion_efectivo_de_cuenta_bancaria, "
        query += "fk_id_cuenta_bancaria, "
        query += "fk_id_caja, "
        query += "fk_id_operario, "
        query += "imp_extraccion_efectivo_de_cuenta_bancaria) "
        ' Each single quote in the text is doubled so it stays inside the SQL literal, so an input
        ' of a'b is written as 'a''b'.
        query += "VALUES ('" & Replace(Me.v_nro_extraccion_efectivo_de_cuenta_bancaria, "'", "''") & "', "
        query += "'" & Replace(Me.v_obs_extraccion_efectivo_de_cuenta_bancaria, "'", "''") & "', "
        ' The date is already year-month-day text from its setter, so it is quoted without further
        ' change.
        query += "'" & Me.v_fec_extraccion_efectivo_de_cuenta_bancaria & "', "
        ' The three keys go through CLng, so "15" is written as 15; an empty or non-numeric string
        ' raises a conversion error here, before the connection is opened.
        query += CLng(Me.v_fk_id_cuenta_bancaria) & ", "
        query += CLng(Me.v_fk_id_caja) & ", "
        query += CLng(Me.v_fk_id_operario) & ", "
        ' CDbl parses with the current culture and the invariant ToString always writes a dot:
        ' under a comma-decimal culture "1250,75" becomes 1250.75 and is written as 1250.75.
        query += CDbl(Me.v_imp_extraccion_efectivo_de_cuenta_bancaria).ToString(System.Globalization.CultureInfo.InvariantCulture) & ") "
        ' Opening only after the statement is fully built means a conversion failure above never
        ' leaves a connection open.
        conPostgreSQL.openConection("")
        Dim res As Boolean = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()

        Return res
    End Function

    ''' <summary>
    ''' Changes only the number and date of the given row; observation, account, cash box, operator
    ''' and amount stay as stored. The date field must hold year-month-day text, from its setter or
    ''' from getExtraccion.
    ''' </summary>
    Public Function actualizarExtraccion_Efectivo_de_Cuenta_Bancaria(ByVal idExtraccion_Efectivo_de_Cuenta_Bancaria As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE extracciones_efectivo_de_cuentas_bancarias "

        query += "SET nro_extraccion_efectivo_de_cuenta_bancaria = '" & Replace(Me.v_nro_extraccion_efectivo_de_cuenta_bancaria, "'", "''") & "', "
        query += "fec_extraccion_efectivo_de_cuenta_bancaria = '" & Me.v_fec_extraccion_efectivo_de_cuenta_bancaria & "' "
        query += "WHERE (id_extraccion_efectivo_de_cuenta_bancaria = " & idExtraccion_Efectivo_de_Cuenta_Bancaria & ")"

        Dim res As Boolean = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

        Return res
    End Function

    ''' <summary>
    ''' Writes the value held in the visado field to the given row, so its setter must have run
    ''' first to put it in year-month-day form.
    ''' </summary>
    Public Function actualizarFechaVisado(ByVal idExtraccion_Efectivo_de_Cuenta_Bancaria As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE extracciones_efectivo_de_cuentas_bancarias  "
        query += "SET fec_visado_extraccion_efectivo_de_cuenta_bancaria = '" & Me.v_fec_visado_extraccion_efectivo_de_cuenta_bancaria & "' "
        query += "WHERE (id_extraccion_efectivo_de_cuenta_bancaria = " & idExtraccion_Efectivo_de_Cuenta_Bancaria & ")"

        Dim res As Boolean = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

        Return res
    End Function

    ''' <summary>
    ''' Sets the visado date back to SQL NULL, the state that
    ''' existeExtraccion_Efectivo_de_Cuenta_Bancaria_NoVisado looks for.
    ''' </summary>
    Public Function actualizarFechaVisadoANull(ByVal idExtraccion_Efectivo_de_Cuenta_Bancaria As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE extracciones_efectivo_de_cuentas_bancarias  "
        query += "SET fec_visado_extraccion_efectivo_de_cuenta_bancaria = Null "
        query += "WHERE (id_extraccion_efectivo_de_cuenta_bancaria = " & idExtraccion_Efectivo_de_Cuenta_Bancaria & ")"

        Dim res As Boolean = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

        Return res
    End Function

    ''' <summary>
    ''' Returns True only when the id exists and its visado date is NULL; a missing id and a row
    ''' that already has a visado date both give False. No field of the object is touched.
    ''' </summary>
    Public Function existeExtraccion_Efectivo_de_Cuenta_Bancaria_NoVisado(ByVal idExtraccion_Efectivo_de_Cuenta_Bancaria As Long) As Boolean
        Dim res As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT id_extraccion_efectivo_de_cuenta_bancaria "
        query += "FROM extracciones_efectivo_de_cuentas_bancarias "
        query += "WHERE (id_extraccion_efectivo_de_cuenta_bancaria = " & idExtraccion_Efectivo_de_Cuenta_Bancaria & ") "
        query += "AND (fec_visado_extraccion_efectivo_de_cuenta_bancaria IS NULL) "

        conPostgreSQL.consultas(query)

        If (conPostgreSQL.estaVacio()) Then
            res = False
        Else
            res = True
        End If
        conPostgreSQL.closeConection()

        Return res
    End Function

    Public Function getMensajedeError() As String
        Return Me.MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        Me.MensajedeError = ""
    End Sub

#End Region

#Region "Metodos para Setear Propiedades"

    Public Sub setobs_extraccion_efectivo_de_cuenta_bancaria(ByVal obs_extraccion_efectivo_de_cuenta_bancaria As String)
        Me.v_obs_extraccion_efectivo_de_cuenta_bancaria = obs_extraccion_efectivo_de_cuenta_bancaria
    End Sub

    Public Sub setnro_extraccion_efectivo_de_cuenta_bancaria(ByVal nro_extraccion_efectivo_de_cuenta_bancaria As String)
        Me.v_nro_extraccion_efectivo_de_cuenta_bancaria = nro_extraccion_efectivo_de_cuenta_bancaria
    End Sub

    Public Sub setfec_extraccion_efectivo_de_cuenta_bancaria(ByVal fec_extraccion_efectivo_de_cuenta_bancaria As String)
        ' CDate parses the input with the current culture and Format rewrites it as yyyy-MM-dd,
        ' the form the INSERT and UPDATE quote directly; text that is not a date raises a
        ' conversion error and leaves the field unchanged.
        Me.v_fec_extraccion_efectivo_de_cuenta_bancaria = Format(CDate(fec_extraccion_efectivo_de_cuenta_bancaria), "yyyy-MM-dd")
    End Sub

    Public Sub setfk_id_cuenta_bancaria(ByVal fk_id_cuenta_bancaria As String)
        Me.v_fk_id_cuenta_bancaria = fk_id_cuenta_bancaria
    End Sub

    Public Sub setfk_id_caja(ByVal fk_id_caja As String)
        Me.v_fk_id_caja = fk_id_caja
    End Sub

    Public Sub setfk_id_operario(ByVal fk_id_operario As String)
        Me.v_fk_id_operario = fk_id_operario
    End Sub

    Public Sub setimp_extraccion_efectivo_de_cuenta_bancaria(ByVal imp_extraccion_efectivo_de_cuenta_bancaria As String)
        Me.v_imp_extraccion_efectivo_de_cuenta_bancaria = imp_extraccion_efectivo_de_cuenta_bancaria
    End Sub

    Public Sub setfec_visado_extraccion_efectivo_de_cuenta_bancaria(ByVal fec_visado_extraccion_efectivo_de_cuenta_bancaria As String)
        ' Uses the same conversion as the withdrawal date; clearing the visado date is not done
        ' here but by actualizarFechaVisadoANull.
        Me.v_fec_visado_extraccion_efectivo_de_cuenta_bancaria = Format(CDate(fec_visado_extraccion_efectivo_de_cuenta_bancaria), "yyyy-MM-dd")
    End Sub

#End Region

#Region "Metodos para Obtener Propiedades"

    ''' <summary>
    ''' Loads one row by id into every field, the descriptive ones from the joined tables included.
    ''' </summary>
    Public Sub getExtraccion_Efectivo_de_Cuenta_Bancaria(ByVal idExtraccion_Efectivo_de_Cuenta_Bancaria As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query += "eecb.id_extraccion_efectivo_de_cuenta_bancaria, "
        query += "eecb.nro_extraccion_efectivo_de_cuenta_bancaria, "
        query += "eecb.obs_extraccion_efectivo_de_cuenta_bancaria, "
        query += "eecb.fec_extraccion_efectivo_de_cuenta_bancaria, "
        query += "eecb.fk_id_cuenta_bancaria, "
        query += "cb.nro_cuenta_bancaria, "
        query += "cb.tipo_cuenta_bancaria, "
        query += "b.des_banco, "
        query += "eecb.fk_id_caja, "
        query += "eecb.fk_id_operario, "
        query += "c.des_caja, "
        query += "o.des_operario, "
        query += "eecb.fec_visado_extraccion_efectivo_de_cuenta_bancaria, "
        query += "eecb.imp_extraccion_efectivo_de_cuenta_bancaria "
        ' The tables are joined in the WHERE clause, so the row is found only when its account,
        ' that account's bank, its cash box and its operator all have matching rows.
        query += "FROM extracciones_efectivo_de_cuentas_bancarias AS eecb, "
        query += "Cajas AS c, "
        query += "Operarios AS o, "
        query += "Cuentas_Bancarias AS cb, "
        query += "Bancos AS b "
        query += "WHERE eecb.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        query += "AND cb.fk_id_banco = b.id_banco "
        query += "AND eecb.fk_id_caja = c.id_caja "
        query += "AND eecb.fk_id_operario = o.id_operario "
        query += "AND eecb.id_extraccion_efectivo_de_cuenta_bancaria = " & idExtraccion_Efectivo_de_Cuenta_Bancaria & " "

        conPostgreSQL.consultas(query)
        ' The connection is closed before the columns are read, so the reads below depend on
        ' consultas having kept the result inside conPostgreSQL.
        conPostgreSQL.closeConection()

        Me.v_id_extraccion_efectivo_de_cuenta_bancaria = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_extraccion_efectivo_de_cuenta_bancaria"))
        Me.v_nro_extraccion_efectivo_de_cuenta_bancaria = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_extraccion_efectivo_de_cuenta_bancaria"))
        Me.v_obs_extraccion_efectivo_de_cuenta_bancaria = util.obtenerValorNoNulo(conPostgreSQL.getCampo("obs_extraccion_efectivo_de_cuenta_bancaria"))
        Me.v_fec_extraccion_efectivo_de_cuenta_bancaria = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_extraccion_efectivo_de_cuenta_bancaria"))
        Me.v_fk_id_cuenta_bancaria = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cuenta_bancaria"))
        Me.v_nro_cuenta_bancaria = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_cuenta_bancaria"))
        Me.v_fk_id_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_caja"))
        Me.v_fk_id_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_operario"))
        Me.v_des_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_operario"))
        Me.v_fec_visado_extraccion_efectivo_de_cuenta_bancaria = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_visado_extraccion_efectivo_de_cuenta_bancaria"))
        Me.v_imp_extraccion_efectivo_de_cuenta_bancaria = util.obtenerValorNoNulo(conPostgreSQL.getCampo("imp_extraccion_efectivo_de_cuenta_bancaria"))

        Me.v_tipo_cuenta_bancaria = util.obtenerValorNoNulo(conPostgreSQL.getCampo("tipo_cuenta_bancaria"))
        Me.v_des_banco = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_banco"))
        Me.v_des_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_caja"))
    End Sub

    Public Function getdes_caja() As String
        Return Me.v_des_caja
    End Function

    ''' <summary>
    ''' With Option Strict Off the string field is converted to Long on return; call it only after a
    ''' load or a duplicate check has put a number there, since the "" left by nuevo does not
    ''' convert.
    ''' </summary>
    Public Function getid_extraccion_efectivo_de_cuenta_bancaria() As Long
        Return Me.v_id_extraccion_efectivo_de_cuenta_bancaria
    End Function

    Public Function getnro_extraccion_efectivo_de_cuenta_bancaria() As String
        Return Me.v_nro_extraccion_efectivo_de_cuenta_bancaria
    End Function

    Public Function getobs_extraccion_efectivo_de_cuenta_bancaria() As String
        Return Me.v_obs_extraccion_efectivo_de_cuenta_bancaria
    End Function

    Public Function getfec_extraccion_efectivo_de_cuenta_bancaria() As String
        Return Me.v_fec_extraccion_efectivo_de_cuenta_bancaria
    End Function

    ''' <summary>
    ''' Same implicit conversion to Long as the id getter, so the field must hold a numeric key.
    ''' </summary>
    Public Function getfk_id_cuenta_bancaria() As Long
        Return Me.v_fk_id_cuenta_bancaria
    End Function

    Public Function getnro_cuenta_bancaria() As String
        Return Me.v_nro_cuenta_bancaria
    End Function

    Public Function getdes_banco() As String
        Return Me.v_des_banco
    End Function

    Public Function gettipo_cuenta_bancaria() As String
        Return Me.v_tipo_cuenta_bancaria
    End Function

    ''' <summary>
    ''' The stored string is converted implicitly to Double under the current culture when returned;
    ''' an empty field does not convert.
    ''' </summary>
    Public Function getimp_extraccion_efectivo_de_cuenta_bancaria() As Double
        Return Me.v_imp_extraccion_efectivo_de_cuenta_bancaria
    End Function

    Public Function getfk_id_caja() As String
        Return Me.v_fk_id_caja
    End Function

    Public Function getfk_id_operario() As String
        Return Me.v_fk_id_operario
    End Function

    Public Function getdes_operario() As String
        Return Me.v_des_operario
    End Function

    Public Function getfec_visado_extraccion_efectivo_de_cuenta_bancaria() As String
        Return Me.v_fec_visado_extraccion_efectivo_de_cuenta_bancaria
    End Function

#End Region


#Region "Funciones de Validacion"

    ''' <summary>
    ''' Duplicate check for a new record: True when the same number is already stored for the same
    ''' bank account, while the same number on another account does not count.
    ''' </summary>
    Public Function existeExtraccion_Efectivo_de_Cuenta_Bancaria(ByVal nro As String, ByVal idCuentaBancaria As Long) As Boolean
        Dim res As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT id_extraccion_efectivo_de_cuenta_bancaria "
        query += "FROM extracciones_efectivo_de_cuentas_bancarias "
        query += "WHERE (nro_extraccion_efectivo_de_cuenta_bancaria = '" & Replace(nro, "'", "''") & "') "
        query += "AND (fk_id_cuenta_bancaria = " & idCuentaBancaria & ") "
        conPostgreSQL.consultas(query)

        If (conPostgreSQL.estaVacio()) Then
            res = False
        Else
            MensajedeError = "El Deposito con este número ya ha sido cargado !"
            ' On a match the object's id is overwritten with the id of the existing row, replacing
            ' any id loaded before, so the caller can locate the conflicting record.
            Me.v_id_extraccion_efectivo_de_cuenta_bancaria = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_extraccion_efectivo_de_cuenta_bancaria"))
            res = True
        End If
        conPostgreSQL.closeConection()

        Return res
    End Function

    ''' <summary>
    ''' Duplicate check used when editing: the same test but skipping the row being edited. If row 7
    ''' holds number A1 on account 3, editing row 7 and keeping A1 finds nothing and returns False,
    ''' while editing row 9 to A1 finds row 7, returns True and sets the id to 7.
    ''' </summary>
    Public Function existeExtraccion_Efectivo_de_Cuenta_Bancaria_Actualizar(ByVal nro As String, ByVal idExtraccion_Efectivo_de_Cuenta_Bancaria As Long, ByVal idCuentaBancaria As Long) As Boolean
        Dim res As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT id_extraccion_efectivo_de_cuenta_bancaria "
        query += "FROM extracciones_efectivo_de_cuentas_bancarias "
        query += "WHERE (nro_extraccion_efectivo_de_cuenta_bancaria = '" & Replace(nro, "'", "''") & "') "
        query += "AND (fk_id_cuenta_bancaria = " & idCuentaBancaria & ") "
        query += "AND (id_extraccion_efectivo_de_cuenta_bancaria <> " & idExtraccion_Efectivo_de_Cuenta_Bancaria & ") "
        conPostgreSQL.consultas(query)

        If (conPostgreSQL.estaVacio()) Then
            res = False
        Else
            MensajedeError = "El Deposito con este número ya ha sido cargado !"
            Me.v_id_extraccion_efectivo_de_cuenta_bancaria = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_extraccion_efectivo_de_cuenta_bancaria"))
            res = True
        End If
        conPostgreSQL.closeConection()

        Return res
    End Function

    ''' <summary>
    ''' Deletes the row with the given id and returns whatever eliminacion reports; the fields in
    ''' memory keep their values.
    ''' </summary>
    Public Function eliminarExtraccion_Efectivo_de_Cuenta_Bancaria(ByVal idExtraccion_Efectivo_de_Cuenta_Bancaria As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query += "FROM extracciones_efectivo_de_cuentas_bancarias "
        query += "WHERE (id_extraccion_efectivo_de_cuenta_bancaria = " & idExtraccion_Efectivo_de_Cuenta_Bancaria & ") "
        Dim res As Boolean = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

        Return res
    End Function

#End Region

End Class
