''' <summary>
''' Stores one link between a bank-account movement, a fund movement and a caja, and moves it to and
''' from the Movimientos_Cuenta_Bancaria_en_movimientos_fondos table. Ids are kept as strings. They
''' are filled through the setters or by getMovimiento_Cuenta_Bancaria_en_MovimientoFondo, and are
''' converted with CLng only when inserted or read through the Long getters. Each database method
''' assigns a new object to the shared conPostgreSQL, opens it, runs one statement and closes it, so
''' nothing carries over between calls except the fields. existeMCB_en_MovimientoFondo is the one
''' method that fills the caja, date, detail and income/expense fields, and the getters at the end
''' of the class only return what it cached.
''' </summary>
Public Class clsMovimiento_Cuenta_Bancaria_en_Movimiento_Fondo

    ' ---------------------------------------------------------------------------------------------------------------------------------------
    ' Definición de las variables.
    ' ---------------------------------------------------------------------------------------------------------------------------------------
    Private util As New clsUtilidades
    Private MensajedeError As String
    Private query As String
    ''' <summary>
    ''' Written only by getMovimiento_Cuenta_Bancaria_en_MovimientoFondo and nuevo...; the INSERT
    ''' lists no id column, so saving never fills it.
    ''' </summary>
    Private v_id_movimiento_cuenta_bancaria_en_movimiento_fondo As String
    Private v_fk_id_movimiento_fondo As String
    Private v_fk_id_movimiento_cuenta_bancaria As String
    Private v_fk_id_caja As String

    ''' <summary>
    ''' These five fields are assigned only by existeMCB_en_MovimientoFondo, so they stay Nothing
    ''' until a check finds a row.
    ''' </summary>
    Private v_es_ingreso As String
    Private v_es_egreso As String
    Private v_des_caja As String
    Private v_fecha As String
    Private v_detalle As String
    ' ---------------------------------------------------------------------------------------------------------------------------------------


    ' ---------------------------------------------------------------------------------------------------------------------------------------
    ' SETEO EL objeto con VALORES NULOS o VACIOS.
    ' ---------------------------------------------------------------------------------------------------------------------------------------
    Public Sub nuevoMovimiento_Cuenta_Bancaria_en_MovimientoFondo()

        ' Resets only the four id fields; caja description, date, detail and income/expense keep
        ' whatever an earlier existeMCB call left. After this, guardar and the Long getters throw
        ' InvalidCastException on the empty strings until the setters are called again.
        v_id_movimiento_cuenta_bancaria_en_movimiento_fondo = ""
        v_fk_id_movimiento_cuenta_bancaria = ""
        v_fk_id_movimiento_fondo = ""
        v_fk_id_caja = ""

    End Sub
    ' ---------------------------------------------------------------------------------------------------------------------------------------


    ' ---------------------------------------------------------------------------------------------------------------------------------------
    ' Funcion    : Guarda los Datos
    ' Retorno    : True o False
    ' ---------------------------------------------------------------------------------------------------------------------------------------
    Public Function guardarMovimiento_Cuenta_Bancaria_en_MovimientoFondo() As Boolean

        Dim resultado As Boolean

        ' arma la sentencia SQL
        query = "INSERT INTO Movimientos_Cuenta_Bancaria_en_movimientos_fondos "
        query = query & "(fk_id_movimiento_fondo, "
        query = query & "fk_id_caja, "
        query = query & "fk_id_movimiento_cuenta_bancaria) "
        ' CLng runs while the text is built, before the connection is opened, so an empty or
        ' non-numeric id throws with no connection left open; setfk_id_movimiento_fondo("15") ends
        ' up as the bare literal 15 in VALUES.
        query = query & "VALUES (" & CLng(v_fk_id_movimiento_fondo) & ", "
        query = query & CLng(v_fk_id_caja) & ", "
        query = query & CLng(v_fk_id_movimiento_cuenta_bancaria) & ") "


        ' Conecto con la BD
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' insercion's Boolean is the method's only result; the id the database gives the new row
        ' is not read back into v_id_movimiento_cuenta_bancaria_en_movimiento_fondo.
        resultado = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()

        Return resultado

    End Function
    ' ---------------------------------------------------------------------------------------------------------------------------------------

    ' ---------------------------------------------------------------------------------------------------------------------------------------
    ' Devuelve el mensaje de error
    ' ---------------------------------------------------------------------------------------------------------------------------------------
    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function

    ' ---------------------------------------------------------------------------------------------------------------------------------------
    ' Limpio el mensaje de error
    ' ---------------------------------------------------------------------------------------------------------------------------------------
    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub
    ' ---------------------------------------------------------------------------------------------------------------------------------------


    ' ------------------------------------------------------------------------------------------------------------
    Public Sub setfk_id_movimiento_cuenta_bancaria(ByVal fk_id_movimiento_cuenta_bancaria As String)
        ' Setters store the text unchecked; a value like "abc" is accepted here and only fails
        ' later, when CLng converts it.
        v_fk_id_movimiento_cuenta_bancaria = fk_id_movimiento_cuenta_bancaria
    End Sub

    ' ------------------------------------------------------------------------------------------------------------
    Public Sub setfk_id_movimiento_fondo(ByVal fk_id_movimiento_fondo As String)
        v_fk_id_movimiento_fondo = fk_id_movimiento_fondo
    End Sub

    ' ------------------------------------------------------------------------------------------------------------
    Public Sub setfk_id_caja(ByVal fk_id_caja As String)
        v_fk_id_caja = fk_id_caja
    End Sub

    ' ------------------------------------------------------------------------------------------------------------
    Public Function getfk_id_caja() As Long
        ' Converts on every call, so it throws whenever the field is empty, Nothing or
        ' non-numeric.
        Return CLng(v_fk_id_caja)
    End Function

    ' ------------------------------------------------------------------------------------------------------------    
    Public Sub getMovimiento_Cuenta_Bancaria_en_MovimientoFondo(ByVal id_movimiento_cuenta_bancaria_en_movimiento_fondo As Long)

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT mcbmf.id_movimiento_cuenta_bancaria_en_movimiento_fondo, "
        query = query & "mcbmf.fk_id_movimiento_fondo, "
        query = query & "mcbmf.fk_id_caja, "
        query = query & "mcbmf.fk_id_movimiento_cuenta_bancaria "
        query = query & "FROM Movimientos_Cuenta_Bancaria_en_movimientos_fondos AS mcbmf "
        ' Looks the link up by its own id, not by either foreign key; the Long is concatenated
        ' straight into the WHERE clause.
        query = query & "WHERE mcbmf.id_movimiento_cuenta_bancaria_en_movimiento_fondo = " & id_movimiento_cuenta_bancaria_en_movimiento_fondo & " "
        conPostgreSQL.consultas(query)


        conPostgreSQL.closeConection()
        ' Fields are read after closeConection, from the result the connection object still holds;
        ' the own id goes through obtenerNumeroNoNulo and the foreign keys through
        ' obtenerValorNoNulo.
        v_id_movimiento_cuenta_bancaria_en_movimiento_fondo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_movimiento_cuenta_bancaria_en_movimiento_fondo"))
        v_fk_id_movimiento_cuenta_bancaria = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_movimiento_cuenta_bancaria"))
        v_fk_id_movimiento_fondo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_movimiento_fondo"))
        v_fk_id_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_caja"))

    End Sub

    ' ------------------------------------------------------------------------------------------------------------
    Public Function getfk_id_movimiento_cuenta_bancaria() As Long
        Return CLng(v_fk_id_movimiento_cuenta_bancaria)
    End Function
    ' ------------------------------------------------------------------------------------------------------------
    Public Function getid_movimiento_cuenta_bancaria_en_movimiento_fondo() As Long
        Return CLng(v_id_movimiento_cuenta_bancaria_en_movimiento_fondo)
    End Function
    ' ------------------------------------------------------------------------------------------------------------
    Public Function getfk_id_movimiento_fondo() As Long
        Return CLng(v_fk_id_movimiento_fondo)
    End Function

    ' ------------------------------------------------------------------------------------------------------------    
    ' Funcion: eliminarMovimiento_Cuenta_Bancaria_en_MovimientoFondo_x_idMovimientoFondo.
    Public Function eliminarMovimiento_Cuenta_Bancaria_en_MovimientoFondo_x_idMovimientoFondo(ByVal fk_id_movimiento_fondo As Long) As Boolean

        Dim resultado As Boolean

        ' Conecto con la BD
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")


        ' arma la sentencia SQL
        query = "DELETE "
        query = query & "FROM Movimientos_Cuenta_Bancaria_en_movimientos_fondos "
        ' Deletes every link row of that fund movement, however many there are; the caller only
        ' gets eliminacion's Boolean, not a count.
        query = query & "WHERE (fk_id_movimiento_fondo = " & fk_id_movimiento_fondo & ") "


        resultado = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

        Return resultado

    End Function
    ' ------------------------------------------------------------------------------------------------------------

    ' ------------------------------------------------------------------------------------------------------------    
    ' Funcion: eliminarMovimiento_Cuenta_Bancaria_en_MovimientoFondo.
    Public Function eliminarMovimiento_Cuenta_Bancaria_en_MovimientoFondo(ByVal fk_id_movimiento_cuenta_bancaria As Long) As Boolean

        Dim resultado As Boolean

        ' Conecto con la BD
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")


        ' arma la sentencia SQL
        query = "DELETE "
        query = query & "FROM Movimientos_Cuenta_Bancaria_en_movimientos_fondos "
        ' Same delete keyed on the bank-account movement instead, removing all of its links to
        ' fund movements.
        query = query & "WHERE (fk_id_movimiento_cuenta_bancaria = " & fk_id_movimiento_cuenta_bancaria & ") "


        resultado = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

        Return resultado

    End Function
    ' ------------------------------------------------------------------------------------------------------------


    ' ------------------------------------------------------------------------------------------------------------    
    ' Funcion    : existeMCB_en_MovimientoFondo
    ' Parametros : Recibe el ID del movimiento de cuenta bancaria.
    ' Retorno    : True o False.
    ' ------------------------------------------------------------------------------------------------------------
    Public Function existeMCB_en_MovimientoFondo(ByVal idMCB As Long) As Boolean

        ' Conecto con la BD
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' The joins written in the WHERE clause are inner joins, so a link only counts as existing
        ' when its fund movement, operario, tipo, categoria and caja rows all match too.
        query = "SELECT mcbmf.id_movimiento_cuenta_bancaria_en_movimiento_fondo AS ""ID"", "
        query = query & "mcbmf.fk_id_movimiento_fondo, "
        query = query & "mf.fec_movimiento_fondo AS ""Fecha"", "
        query = query & "mft.des_movimiento_fondo_tipo AS ""Tipo"", "
        query = query & "mfc.des_movimiento_fondo_categoria AS ""Categoría"", "
        query = query & "mft.des_movimiento_fondo_tipo "
        ' Detalle is tipo, a space, categoria, ' | ', then the description: tipo Pago, categoria
        ' Servicios and description Luz give "Pago Servicios | Luz". In PostgreSQL a NULL in any
        ' part makes the whole Detalle NULL.
        query = query & "|| ' ' || "
        query = query & "mfc.des_movimiento_fondo_categoria "
        query = query & "|| ' | ' || "
        query = query & "mf.des_movimiento_fondo AS ""Detalle"", "
        query = query & "o.des_operario AS ""Usuario"", "
        query = query & "c.des_caja AS ""Caja"", "
        query = query & "mf.es_ingreso AS ""Ingreso"", "
        query = query & "mf.es_egreso AS ""Egreso"", "
        query = query & "mf.obs_movimiento_fondo AS ""Observaciones"" "
        query = query & "FROM Movimientos_Cuenta_Bancaria_en_movimientos_fondos AS mcbmf, "
        query = query & "movimientos_fondos AS mf, "
        query = query & "operarios AS o, "
        query = query & "movimientos_fondos_tipos AS mft, "
        query = query & "movimientos_fondos_categorias AS mfc, "
        query = query & "cajas AS c "
        query = query & "WHERE mcbmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo "
        query = query & "AND mf.fk_id_operario = o.id_operario "
        query = query & "AND mcbmf.fk_id_caja = c.id_caja "
        query = query & "AND mf.fk_id_movimiento_fondo_tipo = mft.id_movimiento_fondo_tipo "
        query = query & "AND mft.fk_id_movimiento_fondo_categoria = mfc.id_movimiento_fondo_categoria "
        query = query & "AND mcbmf.fk_id_movimiento_cuenta_bancaria = " & idMCB & " "

        conPostgreSQL.consultas(query)

        ' On an empty result the cached fields are left untouched, so getfecha and the other
        ' getters still return values from any earlier match.
        If conPostgreSQL.estaVacio() Then
            ' No Existe
            existeMCB_en_MovimientoFondo = False
        Else
            v_des_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("Caja"))
            v_fecha = util.obtenerValorNoNulo(conPostgreSQL.getCampo("Fecha"))
            v_detalle = util.obtenerValorNoNulo(conPostgreSQL.getCampo("Detalle"))
            ' This overwrites any id set through setfk_id_movimiento_fondo, so a guardar call
            ' after a successful check inserts the looked-up fund movement.
            v_fk_id_movimiento_fondo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_movimiento_fondo"))
            v_es_egreso = util.obtenerValorNoNulo(conPostgreSQL.getCampo("Egreso"))
            v_es_ingreso = util.obtenerValorNoNulo(conPostgreSQL.getCampo("Ingreso"))
            ' Existe
            existeMCB_en_MovimientoFondo = True
        End If
        ' Closed on both branches, only after the fields have been read.
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Returns text cached by existeMCB_en_MovimientoFondo, or Nothing if no check has matched yet.
    ''' </summary>
    Public Function getfecha() As String

        Return v_fecha

    End Function
    Public Function getdes_caja() As String

        Return v_des_caja

    End Function

    Public Function getdetalle() As String

        Return v_detalle

    End Function

    ''' <summary>
    ''' The egreso and ingreso flags are held as String, so callers get the flag's text, not a
    ''' Boolean.
    ''' </summary>
    Public Function getes_egreso() As String

        Return v_es_egreso

    End Function
    Public Function getes_ingreso() As String

        Return v_es_ingreso

    End Function
End Class
