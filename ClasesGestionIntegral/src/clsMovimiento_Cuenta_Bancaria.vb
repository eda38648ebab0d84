Imports ClasesConexionGestionIntegral

Public Class clsMovimiento_Cuenta_Bancaria

    ''' <summary>
    ''' Helper whose obtenerNumeroNoNulo and obtenerValorNoNulo calls wrap every column read back
    ''' from the database in this class.
    ''' </summary>
    Private util As clsUtilidades = New clsUtilidades

#Region "Atributos"

    Private MensajedeError As String
    ''' <summary>
    ''' Rebuilt from scratch by every method that talks to the database, so it only holds the text
    ''' of the latest statement.
    ''' </summary>
    Private query As String
    
    '      /////////////////////////////   CAMPOS DE LA TABLA Movimientos_Cuentas_Bancarias //////////////////////////////

    Private v_id_movimiento_cuenta_bancaria As String
    ''' <summary>
    ''' All row values are kept as String, including ids, amounts and dates; they become numbers
    ''' only when a SQL statement is built (CLng, CDbl) or when a Long/Double getter converts them.
    ''' </summary>
    Private v_nro_movimiento_cuenta_bancaria As String
    Private v_imp_movimiento_cuenta_bancaria As String
    Private v_obs_movimiento_cuenta_bancaria As String
    Private v_tipo_movimiento_cuenta_bancaria As String
    ''' <summary>
    ''' Filled by setfec_movimiento_cuenta_bancaria as "yyyy-MM-dd HH:mm:ss" text, or by
    ''' getMovimiento_Cuenta_Bancaria with whatever the database returns.
    ''' </summary>
    Private v_fec_movimiento_cuenta_bancaria As String

    '      /////////////////////////////   CAMPOS DE LA TABLA CUENTAS BANCARIAS   ///////////////////////////

    Private v_fk_id_cuenta_bancaria As String
    ''' <summary>
    ''' Only written to the database by actualizarFechaVisado; the INSERT and the general UPDATE
    ''' leave this column untouched.
    ''' </summary>
    Private v_fec_visado_movimiento_cuenta_bancaria As String

    '       ////////////////////////    Campos extra para el select //////////////////////////////////
    Private v_nro_cuenta_bancaria As String
    ''' <summary>
    ''' Read-only values that come from the join in getMovimiento_Cuenta_Bancaria; no method writes
    ''' them to the database.
    ''' </summary>
    Private v_tipo_cuenta_bancaria As String
    Private v_des_banco As String

    '       //////////////////////////////   CAMPOS DE LA TABLA PLANES_DE_CUENTAS   ///////////////////////////

    Private v_fk_id_plan_de_cuenta As String

    '       ////////////////////////    Campos extra para el select //////////////////////////////////
    Private v_des_plan_de_cuenta As String
    Private v_cod_plan_de_cuenta As String

#End Region

#Region "Metodos Publicos Modificadores"

    ''' <summary>
    ''' Resets the persisted fields so one instance can prepare a new row; the join-only fields
    ''' (bank, account number and type, plan description and code) keep whatever the last load put
    ''' there. The ids become "", so the foreign-key setters must be called before
    ''' guardarMovimiento_Cuenta_Bancaria, because CLng("") throws.
    ''' </summary>
    Public Sub nuevoMovimiento_Cuenta_Bancaria()
        Me.v_tipo_movimiento_cuenta_bancaria = "TRANSFERENCIA BANCARIA"
        Me.v_id_movimiento_cuenta_bancaria = ""
        Me.v_nro_movimiento_cuenta_bancaria = "" 
        Me.v_fk_id_cuenta_bancaria = "" 
        Me.v_obs_movimiento_cuenta_bancaria = ""
        Me.v_fec_visado_movimiento_cuenta_bancaria = ""
        Me.v_imp_movimiento_cuenta_bancaria = ""
        Me.v_fec_movimiento_cuenta_bancaria = ""
        Me.v_fk_id_plan_de_cuenta = ""
    End Sub
   
    Public Function guardarMovimiento_Cuenta_Bancaria() As Boolean

        Dim resultado As Boolean

        conPostgreSQL = New clsConectarPostgreSQL

        ' The connection is opened before the Try block, so closeConection in Finally runs only
        ' once the open call has returned.
        conPostgreSQL.openConection("")

        Try

        ' The id column is left out, so the new id comes from the table itself; this method never
        ' reads it back into v_id_movimiento_cuenta_bancaria.
        query = "INSERT INTO Movimientos_Cuentas_Bancarias "
        query &= "(nro_movimiento_cuenta_bancaria, "
        query &= "fk_id_cuenta_bancaria, "
        query &= "fk_id_plan_de_cuenta, "
        query &= "tipo_movimiento_cuenta_bancaria, "
        query &= "obs_movimiento_cuenta_bancaria, "
        query &= "fec_movimiento_cuenta_bancaria, "
        query &= "imp_movimiento_cuenta_bancaria) "
        ' Replace doubles each single quote so the text stays one SQL literal, e.g. O'Brien is
        ' written as 'O''Brien'.
        query &= "VALUES ('" & Replace(v_nro_movimiento_cuenta_bancaria, "'", "''") & "', "
        ' CLng throws on an empty or non-numeric id; the Finally block still closes the connection
        ' and the exception reaches the caller.
        query &= CLng(v_fk_id_cuenta_bancaria) & ", "
        query &= CLng(v_fk_id_plan_de_cuenta) & ", "
        query &= "'" & Replace(v_tipo_movimiento_cuenta_bancaria, "'", "''") & "', "
        query &= "'" & Replace(v_obs_movimiento_cuenta_bancaria, "'", "''") & "', "
        ' Written without quote doubling; the setter already reshapes the value into a yyyy-MM-dd
        ' HH:mm:ss string.
        query &= "'" & v_fec_movimiento_cuenta_bancaria & "', "
        ' CDbl parses with the current culture, and InvariantCulture always prints a period, e.g.
        ' "1234,5" under a comma-decimal culture becomes 1234.5 in the SQL.
        query &= CDbl(v_imp_movimiento_cuenta_bancaria).ToString(System.Globalization.CultureInfo.InvariantCulture) & ") "

        resultado = conPostgreSQL.insercion(query)

        Finally
            conPostgreSQL.closeConection()
        End Try

        Return resultado

    End Function

    ''' <summary>
    ''' Rewrites number, plan, amount, type, note and date for the given id; the bank account and
    ''' the visado date are not changed here. All conversions happen while the string is built,
    ''' before the connection is opened, so a bad amount or plan id throws with no connection open.
    ''' </summary>
    Public Function actualizarMovimiento_Cuenta_Bancaria(ByVal idMovimientoCuentaBancaria As Long) As Boolean

        Dim resultado As Boolean

        conPostgreSQL = New clsConectarPostgreSQL

        query = "UPDATE Movimientos_Cuentas_Bancarias "
        query &= "SET nro_movimiento_cuenta_bancaria = '" & Replace(v_nro_movimiento_cuenta_bancaria, "'", "''") & "', "
        query &= "fk_id_plan_de_cuenta = " & CLng(v_fk_id_plan_de_cuenta) & ", "
        query &= "imp_movimiento_cuenta_bancaria = " & CDbl(v_imp_movimiento_cuenta_bancaria).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= "tipo_movimiento_cuenta_bancaria = '" & Replace(v_tipo_movimiento_cuenta_bancaria, "'", "''") & "', "
        query &= "obs_movimiento_cuenta_bancaria = '" & Replace(v_obs_movimiento_cuenta_bancaria, "'", "''") & "', "
        query &= "fec_movimiento_cuenta_bancaria = '" & v_fec_movimiento_cuenta_bancaria & "' "
        query &= "WHERE (id_movimiento_cuenta_bancaria = " & idMovimientoCuentaBancaria & ")"


        conPostgreSQL.openConection("")
        resultado = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

        Return resultado

    End Function

    Public Function getMensajedeError() As String

        Return MensajedeError

    End Function

    Public Sub limpiarMensajedeError()

        MensajedeError = ""

    End Sub
    
    Public Sub settipo_movimiento_cuenta_bancaria(ByVal tipo_movimiento_cuenta_bancaria As String)

        Me.v_tipo_movimiento_cuenta_bancaria = tipo_movimiento_cuenta_bancaria

    End Sub

    Public Sub setobs_movimiento_cuenta_bancaria(ByVal obs_movimiento_cuenta_bancaria As String)

        Me.v_obs_movimiento_cuenta_bancaria = obs_movimiento_cuenta_bancaria

    End Sub

    Public Sub setnro_movimiento_cuenta_bancaria(ByVal nro_movimiento_cuenta_bancaria As String)

        Me.v_nro_movimiento_cuenta_bancaria = nro_movimiento_cuenta_bancaria

    End Sub

    Public Sub setfec_movimiento_cuenta_bancaria(ByVal fec_movimiento_cuenta_bancaria As String)

        ' CDate accepts any date text the current culture understands and throws on anything else;
        ' the stored form is fixed to year-month-day with a 24-hour time so it can be embedded in
        ' the SQL.
        Me.v_fec_movimiento_cuenta_bancaria = Format(CDate(fec_movimiento_cuenta_bancaria), "yyyy-MM-dd HH:mm:ss")

    End Sub

    Public Sub setfk_id_cuenta_bancaria(ByVal fk_id_cuenta_bancaria As String)

        Me.v_fk_id_cuenta_bancaria = fk_id_cuenta_bancaria

    End Sub

    Public Sub setimp_movimiento_cuenta_bancaria(ByVal imp_movimiento_cuenta_bancaria As String)

        Me.v_imp_movimiento_cuenta_bancaria = imp_movimiento_cuenta_bancaria

    End Sub

    Public Sub setfk_id_plan_de_cuenta(ByVal fk_id_plan_de_cuenta As String)

        Me.v_fk_id_plan_de_cuenta = fk_id_plan_de_cuenta

    End Sub

    Public Sub setfec_visado_movimiento_cuenta_bancaria(ByVal fec_visado_movimiento_cuenta_bancaria As String)

        ' Keeps only the date part; actualizarFechaVisado writes this value as-is.
        Me.v_fec_visado_movimiento_cuenta_bancaria = Format(CDate(fec_visado_movimiento_cuenta_bancaria), "yyyy-MM-dd")

    End Sub

#End Region

#Region "Métodos Públicos Accesores"

    ''' <summary>
    ''' Loads one movement together with its account, bank and plan data through implicit inner
    ''' joins. A movement whose account, plan or bank row has no match yields no row, just like a
    ''' missing id.
    ''' </summary>
    Public Sub getMovimiento_Cuenta_Bancaria(ByVal idMovimiento_Cuenta_Bancaria As Long)

        conPostgreSQL = New clsConectarPostgreSQL

        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "mcb.id_movimiento_cuenta_bancaria, "
        query &= "mcb.nro_movimiento_cuenta_bancaria, "
        query &= "mcb.fec_movimiento_cuenta_bancaria, "
        query &= "mcb.fk_id_cuenta_bancaria, "
        query &= "mcb.fec_visado_movimiento_cuenta_bancaria, "
        query &= "b.des_banco, "
        query &= "mcb.obs_movimiento_cuenta_bancaria, "
        query &= "mcb.tipo_movimiento_cuenta_bancaria, "
        query &= "mcb.imp_movimiento_cuenta_bancaria, "
        query &= "mcb.fk_id_plan_de_cuenta, "
        query &= "pc.des_plan_de_cuenta, "
        query &= "pc.cod_plan_de_cuenta, "
        query &= "cb.nro_cuenta_bancaria, "
        query &= "cb.tipo_cuenta_bancaria "
        query &= "FROM Movimientos_Cuentas_Bancarias AS mcb, "
        query &= "Planes_de_Cuentas AS pc, "
        query &= "Cuentas_Bancarias AS cb, "
        query &= "Bancos AS b "
        ' The three join conditions chain movement to account to bank, and movement to plan.
        query &= "WHERE mcb.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        query &= "AND mcb.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
        query &= "AND cb.fk_id_banco = b.id_banco "
        query &= "AND mcb.id_movimiento_cuenta_bancaria = " & idMovimiento_Cuenta_Bancaria & " "

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()
        
        ' The id goes through obtenerNumeroNoNulo while every other column uses
        ' obtenerValorNoNulo.
        Me.v_id_movimiento_cuenta_bancaria = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_movimiento_cuenta_bancaria")) 
        Me.v_nro_movimiento_cuenta_bancaria = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_movimiento_cuenta_bancaria"))
        Me.v_fec_movimiento_cuenta_bancaria = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_movimiento_cuenta_bancaria"))
        Me.v_fk_id_cuenta_bancaria = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cuenta_bancaria"))
        Me.v_obs_movimiento_cuenta_bancaria = util.obtenerValorNoNulo(conPostgreSQL.getCampo("obs_movimiento_cuenta_bancaria"))
        Me.v_imp_movimiento_cuenta_bancaria = util.obtenerValorNoNulo(conPostgreSQL.getCampo("imp_movimiento_cuenta_bancaria"))
        Me.v_des_banco = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_banco"))
        Me.v_fec_visado_movimiento_cuenta_bancaria = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_visado_movimiento_cuenta_bancaria"))
        Me.v_nro_cuenta_bancaria = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_cuenta_bancaria"))
        Me.v_tipo_cuenta_bancaria = util.obtenerValorNoNulo(conPostgreSQL.getCampo("tipo_cuenta_bancaria"))
        Me.v_fk_id_plan_de_cuenta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_plan_de_cuenta"))
        Me.v_des_plan_de_cuenta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_plan_de_cuenta"))
        Me.v_cod_plan_de_cuenta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cod_plan_de_cuenta"))
        Me.v_tipo_movimiento_cuenta_bancaria = util.obtenerValorNoNulo(conPostgreSQL.getCampo("tipo_movimiento_cuenta_bancaria"))

    End Sub

    Public Function gettipo_movimiento_cuenta_bancaria() As String

        Return Me.v_tipo_movimiento_cuenta_bancaria

    End Function

    ''' <summary>
    ''' CLng of the stored text, so it throws while the id is still "" after
    ''' nuevoMovimiento_Cuenta_Bancaria; it has a value only after getMovimiento_Cuenta_Bancaria or
    ''' a true existeMovimiento_Cuenta_Bancaria.
    ''' </summary>
    Public Function getid_movimiento_cuenta_bancaria() As Long
     
        Return CLng(Me.v_id_movimiento_cuenta_bancaria)

    End Function

    Public Function getnro_movimiento_cuenta_bancaria() As String

        Return Me.v_nro_movimiento_cuenta_bancaria

    End Function

    Public Function getfec_movimiento_cuenta_bancaria() As String

        Return Me.v_fec_movimiento_cuenta_bancaria

    End Function

    Public Function getfk_id_cuenta_bancaria() As Long

        Return CLng(Me.v_fk_id_cuenta_bancaria)

    End Function

    Public Function getdes_banco() As String
        Return v_des_banco
    End Function

    Public Function getobs_movimiento_cuenta_bancaria() As String
        Return v_obs_movimiento_cuenta_bancaria
    End Function

    ''' <summary>
    ''' The String field is converted to Double implicitly on return, so an empty value throws here
    ''' as well.
    ''' </summary>
    Public Function getimp_movimiento_cuenta_bancaria() As Double
        Return v_imp_movimiento_cuenta_bancaria
    End Function

    Public Function getnro_cuenta_bancaria() As String

        Return v_nro_cuenta_bancaria
    End Function

    Public Function gettipo_cuenta_bancaria() As String

        Return v_tipo_cuenta_bancaria
    End Function

    ''' <summary>
    ''' Unlike getfk_id_cuenta_bancaria, this returns the raw text without a Long conversion.
    ''' </summary>
    Public Function getfk_id_plan_de_cuenta() As String
        Return v_fk_id_plan_de_cuenta
    End Function

    Public Function getdes_plan_de_cuenta() As String
        Return v_des_plan_de_cuenta
    End Function

    Public Function getcod_plan_de_cuenta() As String
        Return v_cod_plan_de_cuenta
    End Function

    Public Function getfec_visado_movimiento_cuenta_bancaria() As String
        Return Me.v_fec_visado_movimiento_cuenta_bancaria
    End Function

#End Region

#Region "Metodos Públicos Aplicacion"

    ''' <summary>
    ''' Looks up by the movement's own number rather than its id; the number is embedded as quoted
    ''' text, so it is compared as a string. On a match it stores the error message (kept until
    ''' limpiarMensajedeError) and the found id, so getid_movimiento_cuenta_bancaria can be called
    ''' afterwards. On no match, both fields keep their previous values.
    ''' </summary>
    Public Function existeMovimiento_Cuenta_Bancaria(ByVal nro As Long) As Boolean
        
        Dim resultado As Boolean

        conPostgreSQL = New clsConectarPostgreSQL

        conPostgreSQL.openConection("")

        query = "SELECT mcb.id_movimiento_cuenta_bancaria "
        query &= "FROM Movimientos_Cuentas_Bancarias AS mcb "
        query &= "WHERE (mcb.nro_movimiento_cuenta_bancaria = '" & nro & "') "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            resultado = False
        Else
            Me.MensajedeError = "El movimiento de la cuenta bancaria con este número ya ha sido cargado !"
            v_id_movimiento_cuenta_bancaria = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_movimiento_cuenta_bancaria"))
            resultado = True
        End If

        conPostgreSQL.closeConection()

        Return resultado

    End Function

    ''' <summary>
    ''' True when at least one movement row refers to the given bank account, whatever its date or
    ''' visado state.
    ''' </summary>
    Public Function existeMovimiento_en_Cuenta_Bancaria(ByVal idCuentaBancaria As Long) As Boolean

        Dim resultado As Boolean

        conPostgreSQL = New clsConectarPostgreSQL

        conPostgreSQL.openConection("")

        query = "SELECT mcb.id_movimiento_cuenta_bancaria "
        query &= "FROM Movimientos_Cuentas_Bancarias AS mcb "
        query &= "WHERE (mcb.fk_id_cuenta_bancaria = " & idCuentaBancaria & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            resultado = False
        Else
            resultado = True
        End If

        conPostgreSQL.closeConection()

        Return resultado

    End Function

    ''' <summary>
    ''' Deletes only the movement row. Link rows pointing to it in
    ''' Movimientos_Cuenta_Bancaria_en_Pagos are removed by
    ''' clsMovimiento_Cuenta_Bancaria_en_Pago.eliminarMovimiento_Cuenta_Bancaria_en_Pago, which this
    ''' method does not call.
    ''' </summary>
    Public Function eliminarMovimiento_Cuenta_Bancaria(ByVal idMovimiento_Cuenta_Bancaria As Long) As Boolean

        Dim resultado As Boolean

        conPostgreSQL = New clsConectarPostgreSQL

        conPostgreSQL.openConection("")

        query = "DELETE "
        query &= "FROM Movimientos_Cuentas_Bancarias "
        query &= "WHERE (id_movimiento_cuenta_bancaria = " & idMovimiento_Cuenta_Bancaria & ") "

        resultado = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()

        Return resultado

    End Function

    ''' <summary>
    ''' Needs setfec_visado_movimiento_cuenta_bancaria beforehand; otherwise the field still holds
    ''' "" from nuevoMovimiento_Cuenta_Bancaria, or whatever the last load returned.
    ''' </summary>
    Public Function actualizarFechaVisado(ByVal idMovimientoCuentaBancaria As Long) As Boolean

        Dim resultado As Boolean

        conPostgreSQL = New clsConectarPostgreSQL

        conPostgreSQL.openConection("")

        query = "UPDATE Movimientos_Cuentas_Bancarias "
        query &= "SET fec_visado_movimiento_cuenta_bancaria = '" & v_fec_visado_movimiento_cuenta_bancaria & "' "
        query &= "WHERE (id_movimiento_cuenta_bancaria = " & idMovimientoCuentaBancaria & ") "

        resultado = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

        Return resultado

    End Function   

    ''' <summary>
    ''' The keyword Null is written unquoted so the column becomes SQL NULL, the state
    ''' existeMovimientoCuentaBancaria_NoVisado tests for.
    ''' </summary>
    Public Function actualizarFechaVisadoANull(ByVal idMovimientoCuentaBancaria As Long) As Boolean

        Dim resultado As Boolean

        conPostgreSQL = New clsConectarPostgreSQL

        conPostgreSQL.openConection("")

        query = "UPDATE Movimientos_Cuentas_Bancarias "
        query &= "SET fec_visado_movimiento_cuenta_bancaria = Null "
        query &= "WHERE (id_movimiento_cuenta_bancaria = " & idMovimientoCuentaBancaria & ") "

        resultado = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

        Return resultado

    End Function

    ''' <summary>
    ''' False for two different cases: no row with this id, or a row that already has a visado date.
    ''' True only for an existing, not-yet-visado row.
    ''' </summary>
    Public Function existeMovimientoCuentaBancaria_NoVisado(ByVal idMovimientoCuentaBancaria As Long) As Boolean

        Dim resultado As Boolean

        conPostgreSQL = New clsConectarPostgreSQL

        conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM Movimientos_Cuentas_Bancarias "
        query &= "WHERE (id_movimiento_cuenta_bancaria = " & idMovimientoCuentaBancaria & ") "
        query &= "AND (fec_visado_movimiento_cuenta_bancaria IS NULL) "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            resultado = False
        Else
            resultado = True
        End If

        conPostgreSQL.closeConection()

        Return resultado

    End Function

#End Region

End Class
