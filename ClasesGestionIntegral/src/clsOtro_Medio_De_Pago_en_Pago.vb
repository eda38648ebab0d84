' Handles one row of Otro_Medio_de_Pago_en_Pagos, which links a payment, a caja and an
' Otro_Medio_de_Pago row through three foreign keys. State lives in four String fields. The
' setters fill the keys before guardarOtro_Medio_de_Pago_en_Pago inserts them, and
' getOtro_Medio_de_Pago_en_Pago fills all four from a row. The Int64 getters convert the fields
' back on return. Two delete methods remove link rows in bulk, either by payment method or by
' payment, and every database call assigns its own conPostgreSQL connection and closes it before
' returning.
Imports System.Data.OleDb

Public Class clsOtro_Medio_De_Pago_en_Pago

    Dim util As New clsUtilidades
    Dim MensajedeError As String
    Dim query As String
    ''' <summary>
    ''' All ids are held as text. The Int64 getters convert them on return, so the empty values left
    ''' by nuevoOtro_Medio_de_Pago_en_Pago cannot be read back through them.
    ''' </summary>
    Private v_id_otro_medio_de_pago_en_pago As String
    Private v_fk_id_pago As String
    Private v_fk_id_otro_medio_de_pago As String
    Private v_fk_id_caja As String

    Public Sub nuevoOtro_Medio_de_Pago_en_Pago()
        v_id_otro_medio_de_pago_en_pago = ""
        v_fk_id_otro_medio_de_pago = ""
        v_fk_id_pago = ""
        v_fk_id_caja = ""
    End Sub

    Public Function guardarOtro_Medio_de_Pago_en_Pago() As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        '
        ' GUARDA UN NUEVO Otro Medio De Pago EN PAGO EN LA BASE DE DATOS EN LA TABLA Otro_Medio_de_Pago_en_Pagos
        '
        query = "INSERT INTO Otro_Medio_de_Pago_en_Pagos "
        query += "(fk_id_pago, "
        query += "fk_id_caja, "
        query += "fk_id_otro_medio_de_pago) "
        ' Each key goes through CLng before concatenation, so only whole numbers reach the SQL; an
        ' empty or non-numeric key throws here. The id column is omitted so the table supplies it.
        query += "VALUES (" & (CLng(v_fk_id_pago)) & ", "
        query += "" & (CLng(v_fk_id_caja)) & ", "
        query += "" & (CLng(v_fk_id_otro_medio_de_pago)) & ") "
        Dim insercion As Boolean = conPostgreSQL.insercion(query)

        conPostgreSQL.closeConection()

        Return insercion

    End Function

    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setfk_id_otro_medio_de_pago(ByVal fk_id_otro_medio_de_pago As String)
        v_fk_id_otro_medio_de_pago = fk_id_otro_medio_de_pago
    End Sub

    Public Sub setfk_id_pago(ByVal fk_id_pago As String)
        v_fk_id_pago = fk_id_pago
    End Sub

    Public Sub setfk_id_caja(ByVal fk_id_caja As String)
        v_fk_id_caja = fk_id_caja
    End Sub

    Public Function getfk_id_caja() As Int64
        Return v_fk_id_caja
    End Function

    Public Sub getOtro_Medio_de_Pago_en_Pago(ByVal id_otro_medio_de_pago_en_pago As Int64)

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        '
        ' CARGO LOS DATOS DE OTRO MEDIO DE PAGO EN PAGO DE LA BASE DE DATOS, SEGUN EL Codigo
        '
        ' TABLA EN LA BASE DE DATOS: Otro_Medio_de_Pago_en_Pagos
        '
        query = "SELECT ompp.id_otro_medio_de_pago_en_pago, "
        query += "ompp.fk_id_pago, "
        query += "ompp.fk_id_caja, "
        query += "ompp.fk_id_otro_medio_de_pago "
        query += "FROM Otro_Medio_de_Pago_en_Pagos AS ompp "
        ' The row is looked up by its own id, while both delete methods below match on a foreign
        ' key instead.
        query += "WHERE ompp.id_otro_medio_de_pago_en_pago = " & id_otro_medio_de_pago_en_pago & " "
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        ' The column names carry no ompp. prefix because PostgreSQL returns the bare column names
        ' for alias-qualified columns in the SELECT list.
        Me.v_id_otro_medio_de_pago_en_pago = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_otro_medio_de_pago_en_pago"))
        Me.v_fk_id_otro_medio_de_pago = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_otro_medio_de_pago"))
        Me.v_fk_id_pago = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_pago"))
        Me.v_fk_id_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_caja"))

    End Sub

    Public Function getfk_id_otro_medio_de_pago() As Int64
        Return v_fk_id_otro_medio_de_pago
    End Function

    Public Function getid_otro_medio_de_pago_en_pago() As Int64
        Return v_id_otro_medio_de_pago_en_pago
    End Function

    Public Function getfk_id_pago() As Int64
        Return v_fk_id_pago
    End Function

    ''' <summary>
    ''' Removes every link row that references the given Otro_Medio_de_Pago id, whatever payment it
    ''' belongs to. The parameter is a foreign key, not the id of this link table.
    ''' </summary>
    Public Function eliminarOtro_Medio_de_Pago_en_Pago(ByVal fk_id_otro_medio_de_pago As Int64) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        '
        ' ELIMINA UN OTRO MEDIO DE PAGO EN PAGO EN LA BASE DE DATOS EN LA TABLA Otro_Medio_de_Pago_en_Pagos
        '
        query = "DELETE "
        query += "FROM Otro_Medio_de_Pago_en_Pagos "
        query += "WHERE (fk_id_otro_medio_de_pago = " & fk_id_otro_medio_de_pago & ") "
        Dim eliminacion As Boolean = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()

        Return eliminacion

    End Function

    ''' <summary>
    ''' Removes every Otro_Medio_de_Pago link of one payment in a single statement; the
    ''' Otro_Medio_de_Pago rows themselves are not deleted here.
    ''' </summary>
    Public Function eliminarOtro_Medio_de_Pago_en_Pago_x_idPago(ByVal fk_id_pago As Int64) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        '
        ' ELIMINA UN Otro Medio De Pago EN Pago EN LA BASE DE DATOS EN LA TABLA Otro_Medio_de_Pago_en_Pagos
        '
        query = "DELETE "
        query += "FROM Otro_Medio_de_Pago_en_Pagos "
        query += "WHERE (fk_id_pago = " & fk_id_pago & ") "
        Dim eliminacion As Boolean = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()

        Return eliminacion

    End Function

End Class
