' Keeps one row of the impuestos_compras table in two fields and moves it to and from PostgreSQL.
' nuevoImpuesto_Compra clears the fields and setdes_impuesto_compra fills the description.
' guardarImpuesto_Compra then inserts a row, and actualizarImpuesto_Compra rewrites the row with a
' given id. getImpuesto_Compra loads a row into the fields so the getters can return it.
' esTipoRepetido and esTipoRepetidoActualizar test the description against stored rows, and every
' database method here assigns a new clsConectarPostgreSQL to the shared conPostgreSQL variable,
' opens it, runs one statement and closes it.
Imports ClasesConexionGestionIntegral

Public Class clsImpuesto_Compra
    Private util As New clsUtilidades
    Private query As String

    ''' <summary>
    ''' The id is held as text, and getid_impuesto_compra turns it into a Long through Visual
    ''' Basic's implicit conversion.
    ''' </summary>
    Private v_id_impuesto_compra As String
    Private v_des_impuesto_compra As String

    Public Sub nuevoImpuesto_Compra()
        v_id_impuesto_compra = ""
        v_des_impuesto_compra = ""
    End Sub

    Public Sub guardarImpuesto_Compra()

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "INSERT INTO impuestos_compras "
        query += "(des_impuesto_compra) "
        ' Each single quote is doubled, so a description such as O'Brien is sent as 'O''Brien' and
        ' stays inside the SQL literal.
        query += "VALUES ('" & Replace(v_des_impuesto_compra, "'", "''") & "') "

        conPostgreSQL.insercion(query)

        conPostgreSQL.closeConection()

    End Sub

    Public Sub actualizarImpuesto_Compra(ByVal id_impuesto_compra As Long)

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE impuestos_compras "
        query += "SET des_impuesto_compra = '" & Replace(v_des_impuesto_compra, "'", "''") & "' "
        ' The Long id is concatenated as its digits, so id 42 gives WHERE (id_impuesto_compra =
        ' 42), and only the description column is changed.
        query += "WHERE (id_impuesto_compra = " & id_impuesto_compra & ")"

        conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Sub

    Public Sub setdes_impuesto_compra(ByVal des_impuesto_compra As String)
        v_des_impuesto_compra = des_impuesto_compra
    End Sub

    Public Sub getImpuesto_Compra(ByVal id_impuesto_compra As Long)

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT id_impuesto_compra, "
        query += "des_impuesto_compra "
        query += "FROM impuestos_compras "
        query += "WHERE id_impuesto_compra = " & id_impuesto_compra & " "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        v_id_impuesto_compra = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_impuesto_compra"))
        v_des_impuesto_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_impuesto_compra"))

    End Sub

    Public Function getid_impuesto_compra() As Long
        Return v_id_impuesto_compra
    End Function

    Public Function getdes_impuesto_compra() As String
        Return v_des_impuesto_compra
    End Function

    Public Function esTipoRepetido(ByVal des_impuesto_compra As String) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query += "FROM impuestos_compras "
        query += "WHERE (des_impuesto_compra = '" & Replace(des_impuesto_compra, "'", "''") & "')"

        conPostgreSQL.consultas(query)

        ' Any row with this description makes the function return True, even the row being edited,
        ' so esTipoRepetidoActualizar is the check for edits.
        If conPostgreSQL.estaVacio Then
            conPostgreSQL.closeConection()
            Return False
        End If

        conPostgreSQL.closeConection()

        Return True

    End Function

    Public Function esTipoRepetidoActualizar(ByVal des_impuesto_compra As String, ByVal id_impuesto_compra As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query += "FROM impuestos_compras "
        query += "WHERE (des_impuesto_compra = '" & Replace(des_impuesto_compra, "'", "''") & "')"
        ' Leaving out the edited row's own id lets an unchanged description pass: if only id 7
        ' holds a name, checking that name for id 7 returns False.
        query += "AND (id_impuesto_compra <> " & id_impuesto_compra & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            conPostgreSQL.closeConection()
            Return False
        End If

        conPostgreSQL.closeConection()

        Return True

    End Function

    Public Sub eliminarImpuestoCompra(ByVal id_impuesto_compra As Long)

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query += "FROM impuestos_compras "
        query += "WHERE (id_impuesto_compra = " & id_impuesto_compra & ") "

        ' Only the row with this id is removed, and no duplicate or reference check runs first.
        conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

    End Sub

End Class
