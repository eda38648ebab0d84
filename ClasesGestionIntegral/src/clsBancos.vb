' Lists banks for grids and exposes the shared conPostgreSQL result as a cursor. getBancos_DataSet
' returns id and description columns, optionally filtered and sorted by description, and
' MaximoValor gives the highest bank id. The remaining methods read, advance or rewind whatever
' result conPostgreSQL currently holds, so they depend on the last query run through that shared
' variable.
Imports ClasesConexionGestionIntegral

Public Class clsBancos
    Private query As String

    Public Function MaximoValor() As String

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT MAX(id_banco) AS idBanco FROM Bancos"

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        ' Returned as text from the idBanco alias, read after the connection is closed.
        Return conPostgreSQL.getCampo("idBanco")

    End Function

    Public Function getBancos_DataSet(Optional ByVal Filtro As String = "") As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT b.id_banco AS ""ID"", "
        query &= "b.des_banco AS ""Descripción"" "
        query &= "FROM Bancos AS b "

        ' The filter becomes a case-insensitive substring match: "nac" turns into '%nac%' and
        ' matches any description containing it in any case.
        If Filtro <> "" Then
            Filtro = "%" & Replace(Filtro, "'", "''") & "%"
            query &= "WHERE (b.des_banco ILIKE '" & Filtro & "') "
        End If

        query &= "ORDER BY b.des_banco"

        getBancos_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

    End Function
    ''' <summary>
    ''' Reads id_banco from the current row of the shared result, so the last query must have
    ''' selected that column. The DataSet query names its columns ID and Descripción instead.
    ''' </summary>
    Public Function getid_banco() As Long
        Return CLng(conPostgreSQL.getCampo("id_banco"))
    End Function
    Public Function getdes_banco() As String
        Return conPostgreSQL.getCampo("des_banco")
    End Function
    Public Function siguiente() As Boolean
        Return conPostgreSQL.Siguiente()
    End Function
    Public Function estaVacio() As Boolean
        Return conPostgreSQL.estaVacio()
    End Function
    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub
    Public Function CantidadRegistros() As Long
        Return conPostgreSQL.TotalFilas
    End Function
End Class
