''' <summary>
''' Stores one link between a credit-card movement, a fund movement and a caja in
''' Movimientos_Tarjeta_Credito_en_movimientos_fondos. Ids are held as strings, filled by the
''' setters or by getMovimiento_Tarjeta_Credito_en_MovimientoFondo, and converted with CLng on
''' insert and in the Long getters. Every database method assigns a new object to the shared
''' conPostgreSQL, opens it, runs one statement and closes it. actualizarCaja, the two deletes and
''' getIDMovimientoTarjetaCredito work only from their parameters and ignore the object's fields;
''' guardar and the getters work only from the fields.
''' </summary>
Public Class clsMovimiento_Tarjeta_Credito_en_Movimiento_Fondo

    ' ---------------------------------------------------------------------------------------------------------------------------------------
    ' Definición de las variables.
    ' ---------------------------------------------------------------------------------------------------------------------------------------
    Private util As New clsUtilidades
    Private MensajedeError As String
    Private query As String
    ''' <summary>
    ''' Assigned only by the load method or reset by nuevo...; the INSERT lists no id column, so it
    ''' stays unset after saving.
    ''' </summary>
    Private v_id_movimiento_tarjeta_credito_en_movimiento_fondo As String
    Private v_fk_id_movimiento_fondo As String
    Private v_fk_id_movimiento_tarjeta_credito As String
    Private v_fk_id_caja As String
    ' ---------------------------------------------------------------------------------------------------------------------------------------


    ' ---------------------------------------------------------------------------------------------------------------------------------------
    ' SETEO EL objeto con VALORES NULOS o VACIOS.
    ' ---------------------------------------------------------------------------------------------------------------------------------------
    Public Sub nuevoMovimiento_Tarjeta_Credito_en_MovimientoFondo()

        ' Clears all four ids to empty strings; guardar and the Long getters then throw
        ' InvalidCastException until the setters or a load put numbers back.
        v_id_movimiento_tarjeta_credito_en_movimiento_fondo = ""
        v_fk_id_movimiento_tarjeta_credito = ""
        v_fk_id_movimiento_fondo = ""
        v_fk_id_caja = ""

    End Sub
    ' ---------------------------------------------------------------------------------------------------------------------------------------


    ' ---------------------------------------------------------------------------------------------------------------------------------------
    ' Funcion    : Guarda los Datos
    ' Retorno    : True o False
    ' ---------------------------------------------------------------------------------------------------------------------------------------
    Public Function guardarMovimiento_Tarjeta_Credito_en_MovimientoFondo() As Boolean

        Dim resultado As Boolean

        ' Conecto con la BD
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' arma la sentencia SQL
        query = "INSERT INTO Movimientos_Tarjeta_Credito_en_movimientos_fondos "
        query = query & "(fk_id_movimiento_fondo, "
        query = query & "fk_id_caja, "
        query = query & "fk_id_movimiento_tarjeta_credito) "
        ' All three ids must be set first: CLng turns each string into a bare numeric literal, and
        ' an empty or non-numeric value throws InvalidCastException while the text is being built.
        query = query & "VALUES (" & CLng(v_fk_id_movimiento_fondo) & ", "
        query = query & CLng(v_fk_id_caja) & ", "
        query = query & CLng(v_fk_id_movimiento_tarjeta_credito) & ") "

        ' The Boolean from insercion is returned as is; the new row's id is not read back.
        resultado = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()

        Return resultado

    End Function

    Public Function actualizarCaja(ByVal idMov As Long, ByVal idCaja As Long) As Boolean

        Dim resultado As Boolean

        ' Conecto con la BD
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' arma la sentencia SQL
        query = "UPDATE Movimientos_Tarjeta_Credito_en_movimientos_fondos "
        query = query & "SET fk_id_caja = " & idCaja & " "
        ' Matches the link row's own id, so idMov is that id (for example the ID column of the
        ' list DataSet), not a card or fund movement id; v_fk_id_caja on this object is not
        ' changed.
        query = query & "WHERE (id_movimiento_tarjeta_credito_en_movimiento_fondo = " & idMov & ")"

        resultado = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()

        Return resultado

    End Function

    ' ---------------------------------------------------------------------------------------------------------------------------------------
    ' Setea la caja del movimiento.
    Public Sub setfk_id_caja(ByVal fk_id_caja As String)

        ' Stored as text and only converted by CLng when the link is inserted or read back through
        ' getfk_id_caja.
        v_fk_id_caja = fk_id_caja

    End Sub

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
    Public Sub setfk_id_movimiento_tarjeta_credito(ByVal fk_id_movimiento_tarjeta_credito As String)
        v_fk_id_movimiento_tarjeta_credito = fk_id_movimiento_tarjeta_credito
    End Sub

    ' ------------------------------------------------------------------------------------------------------------
    Public Sub setfk_id_movimiento_fondo(ByVal fk_id_movimiento_fondo As String)
        v_fk_id_movimiento_fondo = fk_id_movimiento_fondo
    End Sub

    ' ------------------------------------------------------------------------------------------------------------    
    Public Sub getMovimiento_Tarjeta_Credito_en_MovimientoFondo(ByVal id_movimiento_tarjeta_credito_en_movimiento_fondo As Long)

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT mtcmf.id_movimiento_tarjeta_credito_en_movimiento_fondo, "
        query = query & "mtcmf.fk_id_movimiento_fondo, "
        query = query & "mtcmf.fk_id_caja, "
        query = query & "mtcmf.fk_id_movimiento_tarjeta_credito "
        query = query & "FROM Movimientos_Tarjeta_Credito_en_movimientos_fondos AS mtcmf "
        ' Selects by the link's own id; the Long is concatenated directly into the WHERE clause.
        query = query & "WHERE mtcmf.id_movimiento_tarjeta_credito_en_movimiento_fondo = " & id_movimiento_tarjeta_credito_en_movimiento_fondo & " "
        conPostgreSQL.consultas(query)


        conPostgreSQL.closeConection()
        ' Read after the connection is closed, from the result the connection object still holds;
        ' the own id goes through obtenerNumeroNoNulo and the foreign keys through
        ' obtenerValorNoNulo.
        v_id_movimiento_tarjeta_credito_en_movimiento_fondo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_movimiento_tarjeta_credito_en_movimiento_fondo"))
        v_fk_id_movimiento_tarjeta_credito = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_movimiento_tarjeta_credito"))
        v_fk_id_movimiento_fondo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_movimiento_fondo"))
        v_fk_id_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_caja"))

    End Sub

    ' ------------------------------------------------------------------------------------------------------------
    Public Function getfk_id_movimiento_tarjeta_credito() As Long
        ' Each Long getter converts on every call and throws while its field is empty, Nothing or
        ' non-numeric.
        Return CLng(v_fk_id_movimiento_tarjeta_credito)
    End Function
    ' ------------------------------------------------------------------------------------------------------------
    Public Function getid_movimiento_tarjeta_credito_en_movimiento_fondo() As Long
        Return CLng(v_id_movimiento_tarjeta_credito_en_movimiento_fondo)
    End Function
    ' ------------------------------------------------------------------------------------------------------------
    Public Function getfk_id_movimiento_fondo() As Long
        Return CLng(v_fk_id_movimiento_fondo)
    End Function

    ' ------------------------------------------------------------------------------------------------------------
    Public Function getfk_id_caja() As Long
        Return CLng(v_fk_id_caja)
    End Function

    ' ------------------------------------------------------------------------------------------------------------    
    ' Funcion: eliminarMovimiento_Tarjeta_Credito_en_MovimientoFondo_x_idMovimientoFondo.
    Public Function eliminarMovimiento_Tarjeta_Credito_en_MovimientoFondo_x_idMovimientoFondo(ByVal idMovimientoFondo As Long) As Boolean

        Dim resultado As Boolean

        ' Conecto con la BD
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' arma la sentencia SQL
        query = "DELETE "
        query = query & "FROM Movimientos_Tarjeta_Credito_en_movimientos_fondos "
        ' Removes every link row of that fund movement, which may be several, and reports only
        ' eliminacion's Boolean.
        query = query & "WHERE (fk_id_movimiento_fondo = " & idMovimientoFondo & ") "


        resultado = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

        Return resultado

    End Function

    ' ------------------------------------------------------------------------------------------------------------    
    ' Funcion: eliminarMovimiento_Tarjeta_Credito_en_MovimientoFondo.
    Public Function eliminarMovimiento_Tarjeta_Credito_en_MovimientoFondo(ByVal fk_id_movimiento_tarjeta_credito As Long) As Boolean

        Dim resultado As Boolean

        ' Conecto con la BD
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")


        ' arma la sentencia SQL
        query = "DELETE "
        query = query & "FROM Movimientos_Tarjeta_Credito_en_movimientos_fondos "
        ' Same delete, keyed on the credit-card movement, so all of that movement's links to fund
        ' movements go at once.
        query = query & "WHERE (fk_id_movimiento_tarjeta_credito = " & fk_id_movimiento_tarjeta_credito & ") "


        resultado = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

        Return resultado

    End Function


    ' Dado un ID de Mov_Fondo, devuelve el ID de Mov_Tarj_Credito al que pertenece.
    Public Function getIDMovimientoTarjetaCredito(ByVal IDMovimientoFondo As Long) As Long

        ' Conecto con la BD
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT mtcmf.fk_id_movimiento_tarjeta_credito AS ""ID"" "
        query = query & "FROM Movimientos_Tarjeta_Credito_en_movimientos_fondos AS mtcmf "
        ' Finds the link by the fund movement, the reverse of the foreign-key lookup used by the
        ' deletes.
        query = query & "WHERE mtcmf.fk_id_movimiento_fondo = " & IDMovimientoFondo & " "
        conPostgreSQL.consultas(query)
        ' 0 is returned when the fund movement has no card link, so callers test for 0 rather than
        ' catching an error.
        If Not conPostgreSQL.estaVacio Then
            getIDMovimientoTarjetaCredito = CLng(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("ID")))
        Else
            getIDMovimientoTarjetaCredito = 0
        End If
        conPostgreSQL.closeConection()

    End Function


End Class
