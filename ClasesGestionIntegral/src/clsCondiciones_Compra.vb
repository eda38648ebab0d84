''' <summary>
''' Returns the purchase conditions as a DataSet and wraps cursor calls on conPostgreSQL. siguiente,
''' estaVacio, primero and CantidadRegistros act on whatever object conPostgreSQL holds when they
''' are called, so they follow the last query run by any class that reassigned it.
''' </summary>
Public Class clsCondiciones_Compra
    Private query As String

    Public Sub New()

    End Sub

    Public Function getCondiciones_Compra_DataSet() As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' The quoted aliases become the DataSet column names, such as "Cta. Cte.". Rows with the
        ' highest predeterminado value come first, and ties are sorted by description.
        query = "SELECT cc.id_condicion_compra AS ""ID"", "
        query = query & "cc.des_condicion_compra AS ""Descripción"", "
        query = query & "cc.dias_condicion_compra AS ""Días"", "
        query = query & "cc.predeterminado AS ""Predeterminado"", "
        query = query & "cc.ctacte AS ""Cta. Cte."" "
        query = query & "FROM Condiciones_Compra AS cc "
        query = query & "ORDER BY cc.predeterminado DESC, "
        query = query & "cc.des_condicion_compra ASC "
        getCondiciones_Compra_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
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
        CantidadRegistros = conPostgreSQL.TotalFilas
    End Function
End Class
