' Runs queries that span all promotions. One returns the highest id in promociones. The other
' returns a DataSet listing promotions with their operator, item count and total, filtered by
' text, by a start-date range and by a day of validity. Each method opens a new
' clsConectarPostgreSQL in the shared conPostgreSQL variable and closes it before returning.
Imports ClasesConexionGestionIntegral

Public Class clsPromociones

#Region "Atributos"

    Private query As String
    Private util As clsUtilidades

#End Region

#Region "Constructores"

    Sub New()

        util = New clsUtilidades

    End Sub

#End Region

#Region "Metodos Sobrecargados"
    'Metodos Sobrecargados

#End Region

#Region "Metodos Generales"

    Public Function MaximoValor() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' The quoted alias keeps the mixed case of idP, which getCampo then looks up; PostgreSQL
        ' folds unquoted names to lower case. On an empty table MAX yields NULL.
        query = "SELECT MAX(id_promocion) AS ""idP"" FROM promociones"

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        MaximoValor = conPostgreSQL.getCampo("idP")

    End Function

    Public Function getPromociones_DataSet(Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal strFiltro As String = "", Optional ByVal strfechaVigencia As String = "") As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Try
        query = "SELECT "
        query &= "p.id_promocion AS ""ID"", "
        query &= "p.ini_promocion AS ""Inicio"", "
        query &= "p.fin_promocion AS ""Fin"", "
        query &= "p.des_promocion AS ""Promoción"", "
        query &= "COUNT(pp.id_producto_x_promocion) AS ""Items"", "
        query &= "SUM(pp.can_producto_x_promocion * pp.imp_neto_producto_x_promocion) AS ""$ Total"", "
        query &= "o.des_operario AS ""Usuario"", "
        query &= "p.obs_promocion AS ""Obs."" "
        query &= "FROM promociones AS p "
        ' The LEFT JOIN keeps promotions that have no products, giving Items 0 and a NULL $ Total.
        ' operarios is joined through the WHERE clause, so a promotion without a matching operator
        ' drops out.
        query &= "LEFT JOIN productos_x_promociones AS pp ON pp.fk_id_promocion = p.id_promocion, "
        query &= "operarios AS o "
        query &= "WHERE p.fk_id_operario = o.id_operario "

        If strFiltro <> "" Then
            ' The text is wrapped in % for a substring match, and ILIKE ignores case, so "vera"
            ' finds "Verano 2x1".
            strFiltro = "%" & Replace(strFiltro, "'", "''") & "%"
            query &= "AND ((p.des_promocion ILIKE '" & strFiltro & "') "
            query &= "OR (p.obs_promocion ILIKE '" & strFiltro & "')) "
        End If

        ' The start-date range applies only when both ends are given; either one alone is ignored.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " " & "00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " " & "23:59:59"
            query &= "AND (p.ini_promocion BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        ' Both comparisons are strict. A promotion appears only if it started before the given day
        ' began and ends after that day ends, so one starting or ending on that day is left out.
        If strfechaVigencia <> "" Then
            fechaDesde = Format(CDate(strfechaVigencia), "yyyy-MM-dd") & " " & "00:00:00"
            fechaHasta = Format(CDate(strfechaVigencia), "yyyy-MM-dd") & " " & "23:59:59"
            query &= "AND (p.ini_promocion < '" & fechaDesde & "' AND p.fin_promocion > '" & fechaHasta & "') "
        End If

        ' The aggregates need every non-aggregated output column in GROUP BY, and the newest start
        ' date comes first.
        query &= "GROUP BY p.id_promocion, "
        query &= "p.ini_promocion, "
        query &= "p.fin_promocion, "
        query &= "p.des_promocion, "
        query &= "o.des_operario, "
        query &= "p.obs_promocion "
        query &= "ORDER BY p.ini_promocion DESC"

        getPromociones_DataSet = conPostgreSQL.consultas_DataSet(query)

        Finally
            ' This also runs when CDate or consultas_DataSet throws, so the connection is closed
            ' on every path.
            conPostgreSQL.closeConection()
        End Try

    End Function

#End Region

#Region "Setter"

#End Region

#Region "Getter"

#End Region

End Class
