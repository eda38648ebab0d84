' Runs read-only queries over the gastos table for listings, currency totals, period counts and
' sums, and rubro rankings. DataSet methods return their whole result at once. MaximoValor and the
' period methods instead read one field from conPostgreSQL after closing it. siguiente, primero,
' estaVacio, CantidadRegistros and the field getters act on whichever result the conPostgreSQL
' object currently holds, that is, the one assigned by the last query method called. Most query
' methods wrap their work in Try/Finally so closeConection runs even when the query throws.
Imports ClasesConexionGestionIntegral

Public Class clsGastos

    Dim query As String
    Dim util As New clsUtilidades

    ''' <summary>
    ''' Returns the highest id_gasto as raw text from getCampo. It is read after the Finally block
    ''' has closed the connection.
    ''' </summary>
    Public Function MaximoValor() As String

        '-- Conectar a la base y obtener la ultima ID --
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        Try

        query = "SELECT MAX(id_gasto) AS idGasto FROM Gastos"

        conPostgreSQL.consultas(query)

        Finally
            conPostgreSQL.closeConection()
        End Try

        MaximoValor = conPostgreSQL.getCampo("idGasto")

    End Function

    ''' <summary>
    ''' Returns each distinct expense description once, in alphabetical order, under the column
    ''' Detalle.
    ''' </summary>
    Public Function getDetalles_de_Gastos_DataSet() As DataSet

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        Try

        '-- Consulto todos los Gastos
        query = "SELECT DISTINCT g.des_gasto AS ""Detalle"" "
        query += "FROM gastos g "
        query += "ORDER BY g.des_gasto "

        getDetalles_de_Gastos_DataSet = conPostgreSQL.consultas_DataSet(query)

        Finally
            conPostgreSQL.closeConection()
        End Try

    End Function

    ''' <summary>
    ''' Lists expenses with display-ready column names. Each optional filter adds one AND clause
    ''' only when it has a non-default value. Results are ordered by date.
    ''' </summary>
    Public Function getGastos_DataSet(Optional fechaDesde As String = "", Optional fechaHasta As String = "", _
                                      Optional FiltroDetalle As String = "", Optional FiltroIDRubro As Long = 0, _
                                      Optional FiltroIDCaja As Long = 0) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        query += "g.id_gasto AS ""ID"", "
        query += "g.fec_gasto AS ""Fecha"", "
        query += "g.des_gasto AS ""Detalle"", "
        query += "g.imp_gasto AS ""Importe"", "
        query += "m.des_moneda AS ""Moneda"", "
        ' Pesos is the amount times its equivalence rate. For example, Importe 10 with
        ' imp_equivalente_peso 350 gives 3500.
        query += "(g.imp_gasto * g.imp_equivalente_peso) AS ""Pesos"", "
        query += "gr.des_gasto_rubro AS ""Rubro"", "
        query += "o.des_operario AS ""Usuario"", "
        query += "g.obs_gasto AS ""Observaciones"", "
        query += "c.des_caja AS ""Caja"" "
        query += "FROM gastos AS g, "
        query += "operarios AS o, "
        query += "gastos_rubros AS gr, "
        query += "cajas AS c, "
        query += "Monedas As m "
        query += "WHERE g.fk_id_operario = o.id_operario "
        query += "AND g.fk_id_moneda = m.id_moneda "
        query += "AND g.fk_id_caja = c.id_caja "
        query += "AND g.fk_id_gasto_rubro = gr.id_gasto_rubro "

        ' A caja or rubro id of 0 means no filter.
        If FiltroIDCaja <> 0 Then

            query += "AND (g.fk_id_caja = " & FiltroIDCaja & ") "

        End If

        If FiltroIDRubro <> 0 Then

            query += "AND (gr.id_gasto_rubro = " & FiltroIDRubro & ") "

        End If

        ' ILIKE makes the match case-insensitive. agua becomes %agua% and matches Pago de Agua.
        ' Quotes are doubled after the % signs are added.
        If FiltroDetalle <> "" Then

            '-- Aplicar una busqueda del estilo LIKE '%Detalle% --
            FiltroDetalle = "%" & FiltroDetalle & "%"
            query += "AND (g.des_gasto ILIKE '" & Replace(FiltroDetalle, "'", "''") & "') "


        End If

        ' The date filter applies only when both ends are given. A single bound is ignored.
        If fechaDesde <> "" And fechaHasta <> "" Then

            ' The bounds are widened to whole days, and BETWEEN includes both ends. Expenses at
            ' any time on the first or last day are counted.
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query += "AND (g.fec_gasto BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "

        End If

        query += "ORDER BY g.fec_gasto"

        getGastos_DataSet = conPostgreSQL.consultas_DataSet(query)

        Finally
            conPostgreSQL.closeConection()
        End Try

    End Function

    ''' <summary>
    ''' One row per currency that has at least one matching expense. Importe is the sum in that
    ''' currency and Pesos is the converted sum. The caja and date filters behave as in
    ''' getGastos_DataSet.
    ''' </summary>
    Public Function getGastos_x_Moneda_Dataset(Optional fechaDesde As String = "", Optional fechaHasta As String = "", Optional FiltroIDCaja As Long = 0) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        Try

        query = "SELECT m.id_moneda AS ""ID"", "
        query += "m.des_moneda AS ""Moneda"", "
        query += "SUM(g.imp_gasto) AS ""Importe"", "
        query += "SUM(g.imp_gasto * g.imp_equivalente_peso) AS ""Pesos"" "
        query += "FROM gastos AS g, "
        query += "Monedas As m "
        query += "WHERE g.fk_id_moneda = m.id_moneda "

        If FiltroIDCaja <> 0 Then

            query += "AND (g.fk_id_caja = " & FiltroIDCaja & ") "

        End If

        If fechaDesde <> "" And fechaHasta <> "" Then

            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query += "AND (g.fec_gasto BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "

        End If

        query += "GROUP BY "
        query += "m.id_moneda, "
        query += "m.des_moneda "

        getGastos_x_Moneda_Dataset = conPostgreSQL.consultas_DataSet(query)

        Finally
            conPostgreSQL.closeConection()
        End Try

    End Function

    ''' <summary>
    ''' Totals per currency for everything strictly before fechaHasta. idCaja 0 includes every caja.
    ''' </summary>
    Public Function getGastos_HastaFecha_Dataset(fechaHasta As String, idCaja As Long) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        Try

        query = "SELECT m.id_moneda AS ""ID"", "
        query += "m.des_moneda AS ""Moneda"", "
        query += "SUM(g.imp_gasto) AS ""Importe"", "
        query += "SUM(g.imp_gasto * g.imp_equivalente_peso) AS ""Pesos"" "
        query += "FROM gastos AS g, "
        query += "Monedas As m "
        query += "WHERE g.fk_id_moneda = m.id_moneda "

        If idCaja <> 0 Then

            query += "AND (g.fk_id_caja = " & idCaja & ") "

        End If

        ' Time is fixed at 00:00:00 and the comparison is strict, so expenses on the fechaHasta
        ' day itself are excluded.
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"
        query += "AND (g.fec_gasto < '" & fechaHasta & "') "

        query += "GROUP BY "
        query += "m.id_moneda, "
        query += "m.des_moneda "

        getGastos_HastaFecha_Dataset = conPostgreSQL.consultas_DataSet(query)

        Finally
            conPostgreSQL.closeConection()
        End Try

    End Function

    ''' <summary>
    ''' These read from the current row of the result conPostgreSQL holds. They only return data if
    ''' that result has a column with the requested name.
    ''' </summary>
    Public Function getid_gasto() As Long

        getid_gasto = conPostgreSQL.getCampo("id_gasto")

    End Function

    Public Function getimp_gasto() As Double

        getimp_gasto = conPostgreSQL.getCampo("imp_gasto")

    End Function

    Public Function getdes_gasto() As String

        getdes_gasto = conPostgreSQL.getCampo("des_gasto")

    End Function

    ''' <summary>
    ''' Cursor controls over the same result the getters read.
    ''' </summary>
    Public Function siguiente() As Boolean

        siguiente = conPostgreSQL.Siguiente()
    End Function

    Public Function estaVacio() As Boolean

        estaVacio = conPostgreSQL.estaVacio()
    End Function

    Public Sub primero()

        conPostgreSQL.Primero()
    End Sub

    Public Function CantidadRegistros() As Long

        CantidadRegistros = conPostgreSQL.TotalFilas

    End Function

    ''' <summary>
    ''' Counts expenses from month mesDesde of anoDesde through month mesHasta of anoHasta,
    ''' inclusive, comparing only year and month.
    ''' </summary>
    Public Function getCantidadGastosPorPeriodo(mesDesde As Integer, anoDesde As Integer, mesHasta As Integer, anoHasta As Integer) As String

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        Try

        query = "SELECT COUNT(g.id_gasto) AS ""Cantidad"" "
        query += "FROM gastos g "
        query += "WHERE "
        ' Trace with desde month 11 of year Y and hasta month 2 of year Y+1. Month 12 of Y passes
        ' the first group on month and year, and the second on year < Y+1. Month 1 of Y+1 passes
        ' the first on year > Y, and the second on month <= 2 and year <= Y+1.
        query += " ((date_part('year', g.fec_gasto) > " & anoDesde & ") "
        query += "OR (date_part('month', g.fec_gasto) >= " & mesDesde & " "
        query += "AND date_part('year', g.fec_gasto) >= " & anoDesde & ")) "
        query += "AND ((date_part('year', g.fec_gasto) < " & anoHasta & ") "
        query += "OR (date_part('month', g.fec_gasto) <= " & mesHasta & " "
        query += "AND date_part('year', g.fec_gasto) <= " & anoHasta & ")) "

        conPostgreSQL.consultas(query)

        Finally
            conPostgreSQL.closeConection()
        End Try

        ' COUNT yields 0 when nothing matches, and the result is returned as text.
        getCantidadGastosPorPeriodo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Cantidad"))

    End Function

    ''' <summary>
    ''' Sums the converted amounts over the same month range as getCantidadGastosPorPeriodo. SUM
    ''' yields NULL when no row matches, and that NULL passes through obtenerNumeroNoNulo.
    ''' </summary>
    Public Function getImporteGastosPorPeriodo(mesDesde As Integer, anoDesde As Integer, mesHasta As Integer, anoHasta As Integer) As String

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        query += "SUM(g.imp_gasto * g.imp_equivalente_peso) AS ""Importe"" "
        query += "FROM gastos AS g "
        query += "WHERE "
        query += " ((date_part('year', g.fec_gasto) > " & anoDesde & ") "
        query += "OR (date_part('month', g.fec_gasto) >= " & mesDesde & " "
        query += "AND date_part('year', g.fec_gasto) >= " & anoDesde & ")) "
        query += "AND ((date_part('year', g.fec_gasto) < " & anoHasta & ") "
        query += "OR (date_part('month', g.fec_gasto) <= " & mesHasta & " "
        query += "AND date_part('year', g.fec_gasto) <= " & anoHasta & ")) "

        conPostgreSQL.consultas(query)

        Finally
            conPostgreSQL.closeConection()
        End Try

        getImporteGastosPorPeriodo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))

    End Function

    ''' <summary>
    ''' Ranks rubros by their total converted amount, largest first, and keeps the first limite
    ''' rows. With limite 5, the five rubros with the biggest totals come back.
    ''' </summary>
    Public Function getTopGastosPorRubro_Dataset(desdeFecha As Date, hastaFecha As Date, limite As Integer) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        query += "gr.id_gasto_rubro AS ""ID"", "
        query += "gr.des_gasto_rubro AS ""Rubro"", "
        query += "SUM(g.imp_gasto * g.imp_equivalente_peso) AS ""Importe"" "
        query += "FROM gastos AS g, "
        query += "gastos_rubros AS gr "
        query += "WHERE g.fk_id_gasto_rubro = gr.id_gasto_rubro "
        ' Only the year and month of each date are used, so the day parts of desdeFecha and
        ' hastaFecha have no effect.
        query += "AND ((date_part('year', g.fec_gasto) > " & desdeFecha.Year & ") "
        query += "OR (date_part('month', g.fec_gasto) >= " & desdeFecha.Month & " "
        query += "AND date_part('year', g.fec_gasto) >= " & desdeFecha.Year & ")) "
        query += "AND ((date_part('year', g.fec_gasto) < " & hastaFecha.Year & ") "
        query += "OR (date_part('month', g.fec_gasto) <= " & hastaFecha.Month & " "
        query += "AND date_part('year', g.fec_gasto) <= " & hastaFecha.Year & ")) "
        query += "GROUP BY "
        query += "gr.id_gasto_rubro, "
        query += "gr.des_gasto_rubro "
        query += "ORDER BY "
        query += "SUM(g.imp_gasto * g.imp_equivalente_peso) "
        query += " DESC "
        query += "LIMIT " & limite & " "

        getTopGastosPorRubro_Dataset = conPostgreSQL.consultas_DataSet(query)

        Finally
            conPostgreSQL.closeConection()
        End Try

    End Function

End Class
