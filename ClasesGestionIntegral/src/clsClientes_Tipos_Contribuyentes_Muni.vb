' Builds the listing of every row in clientes_tipos_contribuyentes_muni as a DataSet and offers
' navigation over the shared conPostgreSQL object. The navigation methods keep no state of their
' own and act on whatever result conPostgreSQL last held. They are meaningful only after
' getClientes_Tipos_Contribuyentes_Muni_DataSet, or another query on that same object, has run.
Imports System.Data
Imports System.Data.OleDb

Public Class clsClientes_Tipos_Contribuyentes_Muni
    Dim query As String

    '//////////////////////////////////////////////////////////////////////////////////////CONSULTAS////////////////////////////////////////////////////////////////////////////////////////////////////

    Public Function getClientes_Tipos_Contribuyentes_Muni_DataSet() As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        ' The aliases are in double quotes so PostgreSQL keeps their capitals, spaces, accents and
        ' % signs exactly as written, letting them serve as column headers.
        query = query & "id_cliente_tipo_contribuyente_muni AS ""ID"", "
        query = query & "des_cliente_tipo_contribuyente_muni AS ""Detalle"", "
        query = query & "porc_alicuota_percepcion AS ""% Percepción"", "
        query = query & "porc_alicuota_retencion AS ""% Retención"", "
        query = query & "predeterminado AS ""Predeterminado"" "
        query = query & "FROM clientes_tipos_contribuyentes_muni "

        ' Sorting a boolean in descending order puts the True rows first, so default types head
        ' the list. Rows with the same flag come back in no fixed order.
        query = query & "ORDER BY predeterminado DESC"

        getClientes_Tipos_Contribuyentes_Muni_DataSet = conPostgreSQL.consultas_DataSet(query)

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
