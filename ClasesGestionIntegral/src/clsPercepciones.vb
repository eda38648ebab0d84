' Lists percepciones as a DataSet, optionally filtered by the enabled flag, and offers navigation
' over the result left in the shared conPostgreSQL. The navigation methods hold no state
' themselves, so they only make sense after getPercepciones_DataSet has run.
Imports System.Data
Imports System.Data.OleDb

Public Class clsPercepciones
    Dim query As String

    '//////////////////////////////////////////////////////////////////////////////////////CONSULTAS////////////////////////////////////////////////////////////////////////////////////////////////////

    Public Function getPercepciones_DataSet(Optional ByVal soloHabilitados As String = "") As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query = query & "p.id_percepcion AS ""ID"", "
        query = query & "p.des_percepcion AS ""Detalle"", "
        query = query & "p.habilitado AS ""Habilitado"" "
        query = query & "FROM percepciones AS p "

        ' An empty soloHabilitados means no filter. Any other value must be convertible by CBool:
        ' "True" adds WHERE p.habilitado = True, "False" keeps only disabled rows, and
        ' unconvertible text throws before the query runs.
        If soloHabilitados <> "" Then
            query = query & "WHERE p.habilitado = " & CStr(CBool(soloHabilitados)) & " "
        End If

        ' Rows are sorted by description, whether or not the filter was added.
        query = query & "ORDER BY p.des_percepcion "

        getPercepciones_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function

    '------------------------------------------------------------------------------NAVEGACION------------------------------------------------------------------------------------------------------

    Function siguiente() As Boolean

        siguiente = conPostgreSQL.Siguiente

    End Function

    Function estaVacio() As Boolean

        estaVacio = conPostgreSQL.estaVacio

    End Function

    Sub primero()

        conPostgreSQL.Primero()

    End Sub

    Function CantidadRegistros() As Long

        CantidadRegistros = conPostgreSQL.TotalFilas()

    End Function

End Class
