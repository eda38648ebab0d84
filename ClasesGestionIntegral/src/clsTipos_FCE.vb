' Returns Tipos_FCE rows as a DataSet with display column names, ordered by id and optionally
' filtered by en_uso.
Option Strict Off

Public Class clsTipos_FCE

    Private query As String

    ''' <summary>
    ''' Devuelve un dataset con los tipos de FCE
    ''' </summary>
    Public Function getTipos_FCE_Dataset(Optional ByVal enUso As String = "") As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' Double-quoted aliases stop PostgreSQL from folding case, so the DataSet columns are
        ' named exactly ID, Descripción and Código.
        query = "SELECT id_tipo_fce AS ""ID"", "
        query = query & "des_tipo_fce AS ""Descripción"", "
        query = query & "cod_tipo_fce AS ""Código"" "
        query = query & "FROM Tipos_FCE "
        ' An empty enUso means no filter; otherwise CBool("true") yields True, giving "WHERE
        ' en_uso = True ", and text that is not a Boolean raises InvalidCastException.
        If enUso <> "" Then
            query = query & "WHERE en_uso = " & CBool(enUso) & " "
        End If
        query = query & "ORDER BY id_tipo_fce "

        getTipos_FCE_Dataset = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function

End Class
