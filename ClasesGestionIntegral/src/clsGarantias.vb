' Serves list queries over Garantias: the highest warranty id, a filtered DataSet of warranties
' joined to clients and operators, and the distinct vehicles and brands already entered. Each
' query method creates, opens and closes a new conPostgreSQL object. The navigator methods and
' getid_garantia then read whatever result that reference holds.
Imports System.Data.OleDb
Imports ClasesConexionGestionIntegral
Imports ClasesConexionGestionIntegral.clsConectarPostgreSQL

Public Class clsGarantias

    '********************** Inicio Variables Privadas **********************
    Private query As String
    '********************** Fin Variables Privadas *************************

    '********************** Inicio Funciones Publicas **********************
    Public Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT MAX(id_garantia) AS ""idG"" FROM Garantias"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        ' Read after closing, from the stored result. SQL MAX yields NULL when Garantias is empty.
        MaximoValor = conPostgreSQL.getCampo("idG")
    End Function

    Public Function getGarantias_DataSet(Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal strTiposFechas As String = "", Optional ByVal strFiltro As String = "") As DataSet
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT "
        query = query & "g.id_garantia AS ""ID"", "
        query = query & "g.fec_vta_garantia AS ""Fecha Vta."", "
        query = query & "g.fec_vto_garantia AS ""Fecha Vto."", "
        ' Left-pads the branch number with zeros to 4 digits and the receipt number to 8, then
        ' joins them with a dash: branch 12 and receipt 345 give 0012-00000345. A number longer
        ' than its width gets a negative repeat count, which PostgreSQL's repeat turns into an
        ' empty string, so that number appears unpadded.
        query = query & "repeat('0', 4 - length(text(g.nro_suc_comprobante))) || g.nro_suc_comprobante "
        query = query & "|| '-' || "
        query = query & "repeat('0', 8 - length(text(g.nro_comprobante))) || g.nro_comprobante AS ""Comprobante"", "
        query = query & "g.marca AS ""Marca"", "
        query = query & "g.patente AS ""Patente"", "
        query = query & "g.vehiculo AS ""Vehículo"", "
        query = query & "c.raz_soc_cliente AS ""Cliente"", "
        query = query & "c.tel_cliente AS ""Telefono"", "
        query = query & "c.cel_cliente AS ""Celular"", "
        query = query & "c.mail1_cliente AS ""Mail"", "
        query = query & "g.obs_garantia  AS ""Obs."", "
        query = query & "o.des_operario  AS ""Usuario"" "
        query = query & "FROM Garantias AS g, "
        query = query & "Clientes AS c, "
        query = query & "operarios AS o "
        ' The joins are written in the WHERE clause, so a warranty without a matching client or
        ' operator row is left out of the list.
        query = query & "WHERE g.fk_id_operario = o.id_operario "
        query = query & "AND g.fk_id_cliente = c.id_cliente "

        If strFiltro <> "" Then
            '% es el caracter especial para cualquier cadena de caracteres
            strFiltro = "%" & Replace(strFiltro, "'", "''") & "%"
            ' The filter is wrapped in % on both sides and ILIKE matches case-insensitively
            ' anywhere in the client name, brand, plate, vehicle, notes or receipt number text.
            ' For example, a filter of ab becomes %ab% and matches a plate containing AB.
            query = query & "AND ((c.raz_soc_cliente ILIKE '" & strFiltro & "') "
            query = query & "OR (g.marca ILIKE '" & strFiltro & "') "
            query = query & "OR (g.patente ILIKE '" & strFiltro & "') "
            query = query & "OR (g.vehiculo ILIKE '" & strFiltro & "') "
            query = query & "OR (g.obs_garantia ILIKE '" & strFiltro & "') "
            query = query & "OR (text(g.nro_comprobante) ILIKE '" & strFiltro & "') "
            query = query & "OR (g.marca ILIKE '" & strFiltro & "')) "
        End If

        ' A date range is applied only when both dates are given. The bounds are widened to
        ' 00:00:00 and 23:59:59, so both end days are included in full.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            ' Only VENTA and VENCIMIENTO add a date condition and an ORDER BY. Any other
            ' strTiposFechas value leaves the query with no date filter and no ordering. The
            ' filter block must stay before this point because ORDER BY has to come last.
            Select Case strTiposFechas
                Case "VENTA"
                    query = query & "AND (g.fec_vta_garantia BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
                    query = query & "ORDER BY g.fec_vta_garantia "
                Case "VENCIMIENTO"
                    query = query & "AND (g.fec_vto_garantia BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
                    query = query & "ORDER BY g.fec_vto_garantia "
            End Select
        Else
            query = query & "ORDER BY g.fec_vta_garantia "
        End If

        getGarantias_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    Public Function getVehiculos_DataSet() As DataSet
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        ' DISTINCT gives one row per vehicle text, sorted by that text. getMarcas_DataSet does the
        ' same for brands.
        query = "SELECT DISTINCT vehiculo AS ""Vehiculo"" "
        query = query & "FROM Garantias "
        query = query & "ORDER BY vehiculo "
        getVehiculos_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    Public Function getMarcas_DataSet() As DataSet
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT DISTINCT marca AS ""Marca"" "
        query = query & "FROM Garantias "
        query = query & "ORDER BY marca "
        getMarcas_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    'Metodos get
    Public Function getid_garantia() As Long
        ' Reads id_garantia from the current row of conPostgreSQL, so the last query run on it
        ' must return a column with that exact name. getGarantias_DataSet aliases that column as
        ' ID instead.
        getid_garantia = conPostgreSQL.getCampo("id_garantia")
    End Function

    'Metodos del navegador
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
    '********************** Fin Funciones Publicas *************************
End Class
