' Provides list-level queries over the tributos table. One returns the highest id in use. The
' other returns a DataSet joining each tax to its type and account, optionally limited by the
' active flag. Each method opens a new conPostgreSQL connection and closes it before returning.
Imports ClasesConexionGestionIntegral
Public Class clsTributos
    Dim util As New clsUtilidades
    Private query As String

    Public Sub New()

    End Sub
    Public Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        ' The maximum id comes back as text through getCampo under the alias idT. With an empty
        ' table, MAX yields NULL.
        query = "SELECT MAX(id_tributo) AS ""idT"" FROM tributos"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        Return conPostgreSQL.getCampo("idT")

    End Function

    Public Function getTributos_DataSet(Optional EsActivo As String = "") As DataSet
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT "
        query = query + "t.id_tributo AS ""ID"", "
        query = query + "t.des_tributo AS ""Tributo"", "
        query = query + "t.es_activo AS ""Activo"", "
        query = query + "t.fk_id_plan_de_cuenta AS ""IDPlanCuenta"", "
        query = query + "pc.des_plan_de_cuenta AS ""Cuenta"", "
        query = query + "tt.cod_tributo_tipo AS ""Código"", "
        query = query + "tt.des_tributo_tipo AS ""Detalle"" "
        query = query + "FROM tributos AS t, "
        query = query + "tributos_tipos AS tt, "
        query = query + "planes_de_cuentas AS pc "
        query = query + "WHERE t.fk_id_tributo_tipo = tt.id_tributo_tipo "
        query = query + "AND t.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta  "
        ' EsActivo must be text that CBool accepts, such as "True", "False" or a number. For
        ' example, "1" becomes True and the SQL gets "AND t.es_activo = True", which PostgreSQL
        ' reads as a boolean. Empty text applies no filter.
        If EsActivo <> "" Then
            query = query + "AND t.es_activo = " & CBool(EsActivo) & " "
        End If
        query = query + "ORDER BY t.des_tributo "
        Dim dataSet As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
        Return dataSet
    End Function
End Class
