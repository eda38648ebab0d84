' Holds one payment made with an own credit card inside a fund movement, keeps every field as
' text, and moves it to and from the Tarjetas_Creditos_Propias_en_Movimientos_Fondos table. A
' caller can clear the fields with nuevoTarjeta_Credito_Propia_en_Movimiento_Fondo, fill them
' through the set methods and then call guardarTarjeta_Credito_Propia_en_Movimiento_Fondo.
' Alternatively, a caller loads a row by its id with
' getTarjeta_Credito_Propia_en_Movimiento_Fondo, after which the get methods return the loaded
' values. Each database method replaces the shared conPostgreSQL object with a new
' clsConectarPostgreSQL, opens it, runs one statement built in the query field and closes it. The
' two delete methods remove every row of a card or of a fund movement, not one row by its own id.
Imports ClasesConexionGestionIntegral

Public Class clsTarjeta_Credito_Propia_en_Movimiento_Fondo

    Private util As clsUtilidades = New clsUtilidades
    Private MensajedeError As String
    ''' <summary>
    ''' SQL text rebuilt from scratch by each database method; it only ever holds the last statement
    ''' built.
    ''' </summary>
    Private query As String

    ''' <summary>
    ''' Row fields kept as text; the ids and the amount are converted with CLng or CDbl only when
    ''' written into SQL or read through the Long getters, so a non-numeric value fails there and
    ''' not when it is set.
    ''' </summary>
    Private v_id_tarjeta_credito_propia_en_movimiento_fondo As String
    Private v_fk_id_movimiento_fondo As String
    Private v_fk_id_tarjeta_credito_propia As String
    Private v_fk_id_caja As String
    Private v_imp_tarjeta_credito_propia_en_movimiento_fondo As String
    Private v_cbte_tarjeta_credito_propia_en_movimiento_fondo As String
    Private v_obs_tarjeta_credito_propia_en_movimiento_fondo As String


    ''' <summary>
    ''' Resets every field to empty text before a new record is filled; the Long getters then fail
    ''' until the ids are set again, because CLng cannot convert empty text.
    ''' </summary>
    Public Sub nuevoTarjeta_Credito_Propia_en_Movimiento_Fondo()
        v_id_tarjeta_credito_propia_en_movimiento_fondo = ""
        v_fk_id_tarjeta_credito_propia = ""
        v_fk_id_movimiento_fondo = ""
        v_fk_id_caja = ""
        v_imp_tarjeta_credito_propia_en_movimiento_fondo = ""
        v_cbte_tarjeta_credito_propia_en_movimiento_fondo = ""
        v_obs_tarjeta_credito_propia_en_movimiento_fondo = ""
    End Sub

    ''' <summary>
    ''' Inserts the current fields as a new row without writing the id column, and returns what
    ''' conPostgreSQL.insercion reports.
    ''' </summary>
    Public Function guardarTarjeta_Credito_Propia_en_Movimiento_Fondo() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "INSERT INTO Tarjetas_Creditos_Propias_en_Movimientos_Fondos "
        query &= "(fk_id_movimiento_fondo, "
        query &= "fk_id_caja, "
        query &= "cbte_tarjeta_credito_propia_en_movimiento_fondo, "
        query &= "obs_tarjeta_credito_propia_en_movimiento_fondo, "
        query &= "imp_tarjeta_credito_propia_en_movimiento_fondo, "
        query &= "fk_id_tarjeta_credito_propia) "
        ' The ids pass through CLng before concatenation, so a non-numeric id raises a conversion
        ' error before any SQL is sent.
        query &= "VALUES (" & CLng(v_fk_id_movimiento_fondo) & ", "
        query &= CLng(v_fk_id_caja) & ", "
        ' Single quotes in the voucher and the notes are doubled so each text stays one SQL string
        ' literal, e.g. it's becomes it''s.
        query &= "'" & Replace(v_cbte_tarjeta_credito_propia_en_movimiento_fondo, "'", "''") & "', "
        query &= "'" & Replace(v_obs_tarjeta_credito_propia_en_movimiento_fondo, "'", "''") & "', "
        ' CDbl parses the amount with the current culture and InvariantCulture writes it back with
        ' a dot, e.g. the text 1234,5 under a comma-decimal culture becomes 1234.5 in the SQL.
        query &= CDbl(v_imp_tarjeta_credito_propia_en_movimiento_fondo).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= CLng(v_fk_id_tarjeta_credito_propia) & ") "
        ' Assigning to the function name sets the result without leaving the function, so the
        ' connection is still closed on the next line.
        guardarTarjeta_Credito_Propia_en_Movimiento_Fondo = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
    End Function
    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function
    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub


    Public Sub setfk_id_tarjeta_credito_propia(fk_id_tarjeta_credito_propia As String)
        v_fk_id_tarjeta_credito_propia = fk_id_tarjeta_credito_propia
    End Sub

    Public Sub setfk_id_movimiento_fondo(fk_id_movimiento_fondo As String)
        v_fk_id_movimiento_fondo = fk_id_movimiento_fondo
    End Sub

    Public Sub setfk_id_caja(fk_id_caja As String)
        v_fk_id_caja = fk_id_caja
    End Sub

    Public Sub setimp_tarjeta_credito_propia_en_movimiento_fondo(imp_tarjeta_credito_propia_en_movimiento_fondo As String)
        v_imp_tarjeta_credito_propia_en_movimiento_fondo = imp_tarjeta_credito_propia_en_movimiento_fondo
    End Sub

    Public Sub setcbte_tarjeta_credito_propia_en_movimiento_fondo(cbte_tarjeta_credito_propia_en_movimiento_fondo As String)
        v_cbte_tarjeta_credito_propia_en_movimiento_fondo = cbte_tarjeta_credito_propia_en_movimiento_fondo
    End Sub
    Public Sub setobs_tarjeta_credito_propia_en_movimiento_fondo(obs_tarjeta_credito_propia_en_movimiento_fondo As String)
        v_obs_tarjeta_credito_propia_en_movimiento_fondo = obs_tarjeta_credito_propia_en_movimiento_fondo
    End Sub

    Public Function getfk_id_caja() As Long
        Return CLng(v_fk_id_caja)
    End Function

    ''' <summary>
    ''' Loads one row by its primary key into the fields. The columns are read through getCampo
    ''' after closeConection, so the fetched row must stay readable on the conPostgreSQL object once
    ''' the connection is closed.
    ''' </summary>
    Public Sub getTarjeta_Credito_Propia_en_Movimiento_Fondo(id_tarjeta_credito_propia_en_movimiento_fondo As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT tcpmf.id_tarjeta_credito_propia_en_movimiento_fondo, "
        query &= "tcpmf.fk_id_movimiento_fondo, "
        query &= "tcpmf.fk_id_caja, "
        query &= "tcpmf.fk_id_tarjeta_credito_propia, "
        query &= "tcpmf.cbte_tarjeta_credito_propia_en_movimiento_fondo, "
        query &= "tcpmf.obs_tarjeta_credito_propia_en_movimiento_fondo, "
        query &= "tcpmf.imp_tarjeta_credito_propia_en_movimiento_fondo "
        query &= "FROM Tarjetas_Creditos_Propias_en_Movimientos_Fondos AS tcpmf "
        query &= "WHERE tcpmf.id_tarjeta_credito_propia_en_movimiento_fondo = " & id_tarjeta_credito_propia_en_movimiento_fondo & " "
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        ' The id and the amount go through obtenerNumeroNoNulo and the other columns through
        ' obtenerValorNoNulo; each result is stored here as text.
        v_id_tarjeta_credito_propia_en_movimiento_fondo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_tarjeta_credito_propia_en_movimiento_fondo"))
        v_fk_id_tarjeta_credito_propia = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_tarjeta_credito_propia"))
        v_imp_tarjeta_credito_propia_en_movimiento_fondo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_tarjeta_credito_propia_en_movimiento_fondo"))
        v_cbte_tarjeta_credito_propia_en_movimiento_fondo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cbte_tarjeta_credito_propia_en_movimiento_fondo"))
        v_obs_tarjeta_credito_propia_en_movimiento_fondo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("obs_tarjeta_credito_propia_en_movimiento_fondo"))
        v_fk_id_movimiento_fondo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_movimiento_fondo"))
        v_fk_id_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_caja"))
    End Sub

    Public Function getfk_id_tarjeta_credito_propia() As Long
        Return CLng(v_fk_id_tarjeta_credito_propia)
    End Function

    ''' <summary>
    ''' Returns the amount text as stored, unlike the id getters, which convert to Long.
    ''' </summary>
    Public Function getimp_tarjeta_credito_propia_en_movimiento_fondo() As String
        Return v_imp_tarjeta_credito_propia_en_movimiento_fondo
    End Function
    Public Function getcbte_tarjeta_credito_propia_en_movimiento_fondo() As String
        Return v_cbte_tarjeta_credito_propia_en_movimiento_fondo
    End Function
    Public Function getobs_tarjeta_credito_propia_en_movimiento_fondo() As String
        Return v_obs_tarjeta_credito_propia_en_movimiento_fondo
    End Function


    Public Function getid_tarjeta_credito_propia_en_movimiento_fondo() As Long
        Return CLng(v_id_tarjeta_credito_propia_en_movimiento_fondo)
    End Function

    Public Function getfk_id_movimiento_fondo() As Long
        Return CLng(v_fk_id_movimiento_fondo)
    End Function
    ''' <summary>
    ''' Deletes every payment row of the given card across all fund movements, and returns what
    ''' eliminacion reports.
    ''' </summary>
    Public Function eliminarTarjeta_Credito_Propia_en_Movimiento_Fondo(fk_id_tarjeta_credito_propia As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        query &= "FROM Tarjetas_Creditos_Propias_en_Movimientos_Fondos "
        query &= "WHERE (fk_id_tarjeta_credito_propia = " & fk_id_tarjeta_credito_propia & ") "
        eliminarTarjeta_Credito_Propia_en_Movimiento_Fondo = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Deletes all card payment rows attached to one fund movement, whatever card they use.
    ''' </summary>
    Public Function eliminarTarjeta_Credito_Propia_en_Movimiento_Fondo_x_idMF(fk_id_movimiento_fondo As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        query &= "FROM Tarjetas_Creditos_Propias_en_Movimientos_Fondos "
        query &= "WHERE (fk_id_movimiento_fondo = " & fk_id_movimiento_fondo & ") "
        eliminarTarjeta_Credito_Propia_en_Movimiento_Fondo_x_idMF = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function
End Class
