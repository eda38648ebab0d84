' Keeps one Otro_Medio_de_Pago row in memory as three String fields and moves it to and from the
' database. Callers fill the description and amount through the setters and then call
' guardarOtro_Medio_de_Pago. Alternatively they call getOtro_Medio_de_Pago with an id and then
' read the getters. Each database method builds its SQL as text, assigns a new conPostgreSQL
' connection, runs the statement and closes the connection before returning.
Imports System.Data.OleDb


Public Class clsOtro_Medio_De_Pago

    Dim util As New clsUtilidades
    Dim MensajedeError As String
    Dim query As String
    Private v_id_otro_medio_de_pago As String
    Private v_des_otro_medio_de_pago As String
    Private v_imp_otro_medio_de_pago As String

    ''' <summary>
    ''' Resets every field to an empty string. getid_otro_medio_de_pago converts the id text to
    ''' Int64 on return, and an empty string cannot be converted, so load a row before reading the
    ''' id.
    ''' </summary>
    Public Sub nuevoOtro_Medio_de_Pago()
        v_id_otro_medio_de_pago = ""
        v_des_otro_medio_de_pago = ""
        v_imp_otro_medio_de_pago = ""
    End Sub

    Public Function guardarOtro_Medio_de_Pago() As Boolean

        ' The amount is read with CDbl and written back with the invariant culture, so the SQL
        ' always gets a dot as the decimal separator. For example, text that CDbl reads as 1234.5
        ' becomes 1234.5 on every machine. An empty or non-numeric amount throws here, before the
        ' connection is created.
        Dim importe As String = CDbl(v_imp_otro_medio_de_pago).ToString(System.Globalization.CultureInfo.InvariantCulture)

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        '
        ' GUARDA UN NUEVO Otro Medio De Pago EN LA BASE DE DATOS EN LA TABLA Otro_Medio_de_Pago
        '
        query = "INSERT INTO Otro_Medio_de_Pago "
        query += "(des_otro_medio_de_pago, "
        query += "imp_otro_medio_de_pago) "
        ' Single quotes in the description are doubled so they stay inside the SQL literal, e.g.
        ' Don't becomes Don''t. The amount that follows is appended unquoted as a number.
        query += "VALUES ('" & Replace(v_des_otro_medio_de_pago, "'", "''") & "', "
        query += "" & importe & ") "

        Dim insercion As Boolean = conPostgreSQL.insercion(query)

        conPostgreSQL.closeConection()

        Return insercion

    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setdes_otro_medio_de_pago(ByVal des_otro_medio_de_pago As String)
        v_des_otro_medio_de_pago = des_otro_medio_de_pago
    End Sub

    Public Sub setimp_otro_medio_de_pago(ByVal imp_otro_medio_de_pago As String)
        v_imp_otro_medio_de_pago = imp_otro_medio_de_pago
    End Sub

    Public Sub getOtro_Medio_de_Pago(ByVal id_otro_medio_de_pago As Int64)

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        '
        ' CARGO LOS DATOS DEL OBJETO OTRO MEDIO DE PAGO DE LA BASE DE DATOS, SEGUN EL id_otro_medio_de_pago
        '
        ' TABLA EN LA BASE DE DATOS: Otro_Medio_de_Pago
        '
        query = "SELECT id_otro_medio_de_pago, "
        query += "des_otro_medio_de_pago, "
        query += "imp_otro_medio_de_pago "
        query += "FROM Otro_Medio_de_Pago "
        query += "WHERE id_otro_medio_de_pago = " & id_otro_medio_de_pago & " "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        ' The values are read by column name after the query. The id passes through
        ' obtenerNumeroNoNulo and is stored back into a String field.
        Me.v_id_otro_medio_de_pago = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_otro_medio_de_pago"))
        Me.v_des_otro_medio_de_pago = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_otro_medio_de_pago"))
        Me.v_imp_otro_medio_de_pago = util.obtenerValorNoNulo(conPostgreSQL.getCampo("imp_otro_medio_de_pago"))

    End Sub

    Public Function getid_otro_medio_de_pago() As Int64
        Return v_id_otro_medio_de_pago
    End Function

    Public Function getdes_otro_medio_de_pago() As String
        Return v_des_otro_medio_de_pago
    End Function

    Public Function getimp_otro_medio_de_pago() As String
        Return v_imp_otro_medio_de_pago
    End Function

    ''' <summary>
    ''' Deletes by primary key and returns whatever conPostgreSQL.eliminacion reports for the
    ''' statement.
    ''' </summary>
    Public Function eliminarOtro_Medio_de_Pago(ByVal id_otro_medio_de_pago As Int64) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        '
        ' ELIMINA UN Otro Medio De Pago EN LA BASE DE DATOS EN LA TABLA Otro_Medio_de_Pago
        '
        query = "DELETE "
        query += "FROM Otro_Medio_de_Pago "
        query += "WHERE (id_otro_medio_de_pago = " & id_otro_medio_de_pago & ") "
        Dim eliminacion As Boolean = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()

        Return eliminacion

    End Function

End Class
