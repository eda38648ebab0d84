' Keeps one purchase regime type, an id and a description, and saves it to or reads it from
' tipos_regimenes_compras. nuevoTipo_Regimen_Compra clears both fields and
' setdes_tipo_regimen_compra fills the description. guardarTipo_Regimen_Compra inserts a row, and
' actualizarTipo_Regimen_Compra rewrites the row with a given id. getTipo_Regimen_Compra fills
' both fields for the getters, the two esTipoRepetido functions look for a matching description,
' and each database method assigns a new clsConectarPostgreSQL to the shared conPostgreSQL
' variable, opens it and closes it before returning.
Imports ClasesConexionGestionIntegral

Public Class clsTipo_Regimen_Compra
    Private util As New clsUtilidades
    Private query As String

    ''' <summary>
    ''' The id is stored as a String, and getid_tipo_regimen_compra converts it to Long implicitly
    ''' when it is read.
    ''' </summary>
    Private v_id_tipo_regimen_compra As String
    Private v_des_tipo_regimen_compra As String

    Public Sub nuevoTipo_Regimen_Compra()
        v_id_tipo_regimen_compra = ""
        v_des_tipo_regimen_compra = ""
    End Sub

    Public Sub guardarTipo_Regimen_Compra()

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "INSERT INTO tipos_regimenes_compras "
        query += "(des_tipo_regimen_compra) "
        ' Doubling single quotes keeps a description containing an apostrophe inside the quoted
        ' SQL value; only the description column is supplied.
        query += "VALUES ('" & Replace(v_des_tipo_regimen_compra, "'", "''") & "') "

        conPostgreSQL.insercion(query)

        conPostgreSQL.closeConection()

    End Sub

    Public Sub actualizarTipo_Regimen_Compra(ByVal id_tipo_regimen_compra As Long)

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE tipos_regimenes_compras "
        query += "SET des_tipo_regimen_compra = '" & Replace(v_des_tipo_regimen_compra, "'", "''") & "' "

        ' The id is appended as digits, so id 5 produces WHERE (id_tipo_regimen_compra = 5), and
        ' only that row's description changes.
        query += "WHERE (id_tipo_regimen_compra = " & id_tipo_regimen_compra & ")"

        conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Sub

    Public Sub setdes_tipo_regimen_compra(ByVal des_tipo_regimen_compra As String)
        v_des_tipo_regimen_compra = des_tipo_regimen_compra
    End Sub

    Public Sub getTipo_Regimen_Compra(ByVal id_tipo_regimen_compra As Long)

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT id_tipo_regimen_compra, "
        query += "des_tipo_regimen_compra "

        query += "FROM tipos_regimenes_compras "
        ' Both fields are overwritten from the row that was read, replacing any value set earlier
        ' with the setter.
        query += "WHERE id_tipo_regimen_compra = " & id_tipo_regimen_compra & " "

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        v_id_tipo_regimen_compra = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_tipo_regimen_compra"))
        v_des_tipo_regimen_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_tipo_regimen_compra"))

    End Sub

    Public Function getid_tipo_regimen_compra() As Long
        Return v_id_tipo_regimen_compra
    End Function

    Public Function getdes_tipo_regimen_compra() As String
        Return v_des_tipo_regimen_compra
    End Function

    Public Function esTipoRepetido(ByVal des_tipo_regimen_compra As String) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query += "FROM tipos_regimenes_compras "
        query += "WHERE (des_tipo_regimen_compra = '" & Replace(des_tipo_regimen_compra, "'", "''") & "')"

        conPostgreSQL.consultas(query)

        ' An empty result returns False; any match, including the row currently being edited,
        ' returns True.
        If conPostgreSQL.estaVacio Then
            conPostgreSQL.closeConection()
            Return False
        End If

        conPostgreSQL.closeConection()
        Return True

    End Function

    Public Function esTipoRepetidoActualizar(ByVal des_tipo_regimen_compra As String, ByVal id_tipo_regimen_compra As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query += "FROM tipos_regimenes_compras "
        query += "WHERE (des_tipo_regimen_compra = '" & Replace(des_tipo_regimen_compra, "'", "''") & "')"
        ' Excluding the edited id means renaming id 3 to a name held only by id 3 returns False,
        ' while a name already used by id 4 returns True.
        query += "AND (id_tipo_regimen_compra <> " & id_tipo_regimen_compra & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            conPostgreSQL.closeConection()
            Return False
        End If

        conPostgreSQL.closeConection()
        Return True

    End Function

    Public Sub eliminarTipoRegimenCompra(ByVal id_tipo_regimen_compra As Long)

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query += "FROM tipos_regimenes_compras "
        query += "WHERE (id_tipo_regimen_compra = " & id_tipo_regimen_compra & ") "

        ' Only the row with this id is deleted, and no repeat or reference check runs first.
        conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()

    End Sub

End Class
