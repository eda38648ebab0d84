Imports System.Data
Imports ClasesConexionGestionIntegral

''' <summary>
''' Lists regime types ordered by description as "ID" and "Descripción". siguiente, estaVacio,
''' primero and CantidadRegistros read whatever result conPostgreSQL last held.
''' </summary>
Public Class clsTipos_Regimenes_Compras

    Private query As String

    Public Function getTipos_Regimenes_Compras_DataSet() As DataSet

        ' Each call replaces the shared conPostgreSQL with a new object, so any result it held
        ' before is gone once this runs.
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' Doubled quotes send "ID" and "Descripción" as quoted identifiers, keeping their capital
        ' letters and accent as the DataSet column names.
        query = "SELECT id_tipo_regimen_compra AS ""ID"", "
        query += "des_tipo_regimen_compra AS ""Descripción"" "

        query += "FROM tipos_regimenes_compras "
        query += "ORDER BY des_tipo_regimen_compra "

        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(query)
        ' The DataSet is built before the connection closes and returned after it.
        conPostgreSQL.closeConection()

        Return ds

    End Function

    Public Function siguiente() As Boolean

        ' This needs conPostgreSQL to have been assigned first, for example by
        ' getTipos_Regimenes_Compras_DataSet.
        If conPostgreSQL.Siguiente() Then
            Return True
        End If

        Return False

    End Function

    Public Function estaVacio() As Boolean
        If conPostgreSQL.estaVacio Then
            Return True
        End If
        Return False
    End Function

    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub

    Public Function CantidadRegistros() As Long
        Return conPostgreSQL.TotalFilas
    End Function

End Class
