' Lists and navigates the monthly accounting closes as a set. MaximoValor and
' getCierresMensualesContables_DataSet each assign a new conPostgreSQL and run a query. The
' navigation methods then act on whatever that shared object currently holds.
Imports ClasesConexionGestionIntegral.clsConectarPostgreSQL

Public Class clsCierresMensualesContables

#Region "Variables"
    Private query As String
#End Region

    Public Function MaximoValor() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' Returns the highest key, read through getCampo after the connection is closed.
        query = "SELECT MAX(id_cierre_mensual_contable) AS idCierreMensual FROM cierres_mensuales_contables"

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        Return conPostgreSQL.getCampo("idCierreMensual")
    End Function

    Public Function getCierresMensualesContables_DataSet() As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' Período joins month and year with a slash, so 3 and 2024 give 3/2024. Ordering by year
        ' and then month, both descending, puts the newest close first.
        query = "SELECT cmc.id_cierre_mensual_contable AS ""ID"", "
        query &= "cmc.mes_cierre_mensual_contable "
        query &= "|| '/' || "
        query &= "cmc.ano_cierre_mensual_contable AS ""Período"", "
        query &= "cmc.mes_cierre_mensual_contable AS ""Mes"", "
        query &= "cmc.ano_cierre_mensual_contable AS ""Año"", "
        query &= "cmc.fec_cierre_mensual_contable AS ""Fecha Cierre"", "
        query &= "o.des_operario AS ""Usuario"" "
        query &= "FROM cierres_mensuales_contables AS cmc, "
        query &= "operarios AS o "
        query &= "WHERE cmc.fk_id_operario = o.id_operario "
        query &= "ORDER BY "
        query &= "cmc.ano_cierre_mensual_contable DESC, "
        query &= "cmc.mes_cierre_mensual_contable DESC "

        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
        Return ds
    End Function

    ''' <summary>
    ''' This and the next three methods only forward to conPostgreSQL, so they reflect the last
    ''' query run by any method that reassigned it.
    ''' </summary>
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
