' Builds DataSet queries over the transportes table for grids and pick lists. They return the
' carrier list with display headings, optionally narrowed by a text filter, and the distinct
' localities and provinces. Each method opens a new conPostgreSQL connection, fetches the DataSet
' and closes it.
Imports ClasesConexionGestionIntegral

Public Class clsTransportes

    Private query As String

    Public Sub New()

    End Sub

    Public Function getTransportes_DataSet(Optional Filtro As String = "") As DataSet
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT id_transporte AS ""ID"", "
        query = query + "des_transporte AS ""Descripción"", "
        query = query + "tel_transporte AS ""Teléfonos"", "
        query = query + "dir_transporte AS ""Domicilio"", "
        query = query + "loc_transporte AS ""Localidad"", "
        query = query + "prov_transporte AS ""Provincia"", "
        query = query + "obs_transporte AS ""Observaciones"" "
        query = query + "FROM transportes "
        If Filtro <> "" Then
            ' The filter is wrapped in % with quotes doubled, so ILIKE matches it
            ' case-insensitively as a substring in any of the six columns. For example, "sur"
            ' becomes '%sur%' and finds "Transportes Sur" or "SURCO". A % or _ typed by the user
            ' still acts as a wildcard.
            Filtro = "%" & Replace(Filtro, "'", "''") & "%"
            query = query + "WHERE ((des_transporte ILIKE '" & Filtro & "') "
            query = query + "or (tel_transporte ILIKE '" & Filtro & "') "
            query = query + "or (dir_transporte ILIKE '" & Filtro & "') "
            query = query + "or (loc_transporte ILIKE '" & Filtro & "') "
            query = query + "or (obs_transporte ILIKE '" & Filtro & "') "
            query = query + "or (prov_transporte ILIKE '" & Filtro & "')) "
        End If
        query = query + "ORDER BY des_transporte"
        Dim dataSet As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return dataSet
    End Function

    Public Function getLocalidades_DataSet() As DataSet
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        ' DISTINCT with ORDER BY gives one row per locality name, in sorted order.
        query = "SELECT DISTINCT loc_transporte AS Localidad "
        query = query + "FROM transportes "
        query = query + "ORDER BY loc_transporte "
        Dim dataSet As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return dataSet
    End Function

    Public Function getProvincias_DataSet() As DataSet
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT DISTINCT prov_transporte AS Provincia "
        query = query + "FROM transportes "
        query = query + "ORDER BY prov_transporte "
        Dim dataSet As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return dataSet
    End Function

    ' Retorna La cantidad de registros
    ' Si el DataSet Tiene datos
    Public Function CantidadRegistros() As Long
        ' TotalFilas is read from whatever object conPostgreSQL holds after the last query, so
        ' call this right after one of the DataSet methods.
        Return conPostgreSQL.TotalFilas
    End Function
End Class
