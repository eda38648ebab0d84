' Lists rows of actividades_liquidacion_dgr for display and offers cursor helpers over the last
' query run. Each query method assigns a new connection to conPostgreSQL, runs its SELECT and
' closes it. siguiente, estaVacio, primero and CantidadRegistros then act on whatever
' conPostgreSQL refers to at that moment. That may be an object set later by
' clsActividad_Liquidacion_DGR, since both classes assign the same name.
Imports ClasesConexionGestionIntegral
Public Class clsActividades_Liquidacion_DGR

    Dim query As String

    Public Sub New()

    End Sub

    Public Function MaximoValor() As String
        
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' The alias is double-quoted because PostgreSQL folds unquoted names to lower case, and
        ' getCampo below asks for idALI with exactly this casing.
        query = "SELECT MAX(id_actividad_liquidacion_dgr) AS ""idALI"" FROM actividades_liquidacion_dgr"
        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        Return conPostgreSQL.getCampo("idALI")

    End Function

    Public Function getActividadesLiquidacionDGR_DataSet() As Data.DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT id_actividad_liquidacion_dgr AS ""ID"", "
        query &= "cod_actividad_liquidacion_dgr AS ""Código"", "
        query &= "des_actividad_liquidacion_dgr AS ""Descripción"", "
        query &= "predeterminada AS ""Predeterminada"", "
        query &= "activo AS ""Activo"" "
        query &= "FROM actividades_liquidacion_dgr "
        ' DESC on the boolean column sorts true before false, so the default row comes first.
        query &= "ORDER BY predeterminada Desc "
        getActividadesLiquidacionDGR_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function

    Public Function getActividadesLiquidacionDGR_Combo_DataSet() As Data.DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' Code and description are joined with a space into one Descripción column. In PostgreSQL,
        ' a NULL on either side makes the whole value NULL.
        query = "SELECT id_actividad_liquidacion_dgr AS ""ID"", "
        query &= "cod_actividad_liquidacion_dgr "
        query &= "|| ' ' || "
        query &= "des_actividad_liquidacion_dgr AS ""Descripción"", "
        query &= "predeterminada AS ""Predeterminada"" "
        query &= "FROM actividades_liquidacion_dgr "
        ' Only active rows are offered here, unlike the full list above.
        query &= "WHERE activo = True "
        query &= "ORDER BY predeterminada Desc "
        getActividadesLiquidacionDGR_Combo_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function

    Public Function siguiente() As Boolean
        Return (conPostgreSQL.Siguiente())
    End Function

    Public Function estaVacio() As Boolean
        Return (conPostgreSQL.estaVacio)
    End Function

    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub

    Public Function CantidadRegistros() As Long
        Return conPostgreSQL.TotalFilas
    End Function

End Class
