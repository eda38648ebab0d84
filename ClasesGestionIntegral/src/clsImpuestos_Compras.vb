' Lists every row of impuestos_compras as a DataSet with ID and Descripción columns, sorted by
' description. siguiente, estaVacio, primero and CantidadRegistros pass straight through to
' whatever result the shared conPostgreSQL object holds at that moment.
Imports System.Data
Imports ClasesConexionGestionIntegral

Public Class clsImpuestos_Compras

    Private query As String

    Public Function getImpuestos_Compras_DataSet() As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' The double-quoted aliases keep the capitalised, accented headers exactly as written.
        query = "SELECT id_impuesto_compra AS ""ID"", "
        query += "des_impuesto_compra AS ""Descripción"" "

        query += "FROM impuestos_compras "
        query += "ORDER BY des_impuesto_compra "

        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return ds

    End Function

    Public Function siguiente() As Boolean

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
