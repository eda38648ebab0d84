' Looks up provinces in the provincias table: clsProvincia finds the id for a province code and
' keeps it for getid_provincia, while clsProvincias lists provinces as a DataSet sorted by
' description, optionally only those whose en_uso flag matches.
Imports ClasesConexionGestionIntegral
Public Class clsProvincia
    Private util As New clsUtilidades
    Private MensajedeError As String
    Private query As String

    Private v_id_provincia As String
    
    Public Function existeProvincia(ByVal intCod As Integer) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT id_provincia "
        query = query & "FROM provincias "
        query = query & "WHERE (cod_provincia = " & intCod & ")"

        conPostgreSQL.consultas(query)
        ' On no match v_id_provincia is not touched, so getid_provincia still returns the id from
        ' an earlier successful call, or Nothing.
        If conPostgreSQL.estaVacio Then
            existeProvincia = False
        Else
            v_id_provincia = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_provincia"))
            existeProvincia = True
        End If
        conPostgreSQL.closeConection()
    End Function

    Public Function getid_provincia() As String
        Return v_id_provincia
    End Function
    
End Class

Public Class clsProvincias
    Private query As String

    Public Function getProvincias_Dataset(Optional ByVal enUso As String = "") As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT id_provincia AS ""ID"", "
        query = query & "des_provincia AS ""Descripción"", "
        query = query & "cod_provincia AS ""Código"" "
        query = query & "FROM Provincias "
        ' An empty enUso returns every province; otherwise CBool must accept the text or an
        ' InvalidCastException is raised.
        If enUso <> "" Then
            query = query & "WHERE en_uso = " & CBool(enUso) & " "
        End If
        query = query & "ORDER BY des_provincia "
        Dim dsProvincias As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return dsProvincias

    End Function

    
End Class
