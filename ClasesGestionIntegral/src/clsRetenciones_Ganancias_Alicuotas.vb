''' <summary>
''' Loads withholding rate rows from PostgreSQL as DataSets, either with all columns or as an ID
''' plus a combined code and description, both ordered by code. Both methods replace the connection
''' object in conPostgreSQL, open it, run the SQL built in the query field and close it, and both
''' take the same optional enabled filter.
''' </summary>
Public Class clsRetenciones_Ganancias_Alicuotas
    Private query As String

#Region "METODOS PUBLICOS"

    ''' <summary>
    ''' boolHabilitada is a string so that empty means no filter; any other value goes through
    ''' CBool, and the resulting True or False is written into the SQL as a boolean literal, while
    ''' text CBool cannot read throws InvalidCastException before the query runs.
    ''' </summary>
    Public Function getRetenciones_Ganancias_Alicuotas_DataSet(Optional ByVal boolHabilitada As String = "") As DataSet
        ' Instanciamos la clase de conexión con PostgreSQL
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        ' Abrimos con conexión
        conPostgreSQL.openConection("")

        query = "SELECT rta.id_retencion_ganancia_alicuota AS ""ID"", "
        query &= "rta.cod_retencion_ganancia_alicuota AS ""Código"", "
        query &= "rta.des_retencion_ganancia_alicuota AS ""Descripción"", "
        query &= "rta.porc_insc_retencion_ganancia_alicuota AS ""% Insc."", "
        query &= "rta.porc_no_insc_retencion_ganancia_alicuota AS ""% No Insc."", "
        query &= "rta.imp_minimo_retencion_ganancia_alicuota AS ""Mínimo Imponible"", "
        query &= "rta.obs_retencion_ganancia_alicuota AS ""Obs."", "
        query &= "rta.habilitada AS ""En Uso"" "
        query &= "FROM retenciones_ganancias_alicuotas AS rta "

        If boolHabilitada <> "" Then
            query &= "WHERE rta.habilitada = " & CBool(boolHabilitada) & " "
        End If

        query &= "ORDER BY rta.cod_retencion_ganancia_alicuota"

        ' Ejecutamos la consulta
        getRetenciones_Ganancias_Alicuotas_DataSet = conPostgreSQL.consultas_DataSet(query)

        ' Cerramos la conexión.
        conPostgreSQL.closeConection()
    End Function

    Public Function getRetenciones_Ganancias_Alicuotas_Combo_DataSet(Optional ByVal boolHabilitada As String = "") As DataSet
        ' Instanciamos la clase de conexión con PostgreSQL
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        ' Abrimos con conexión
        conPostgreSQL.openConection("")

        query = "SELECT rta.id_retencion_ganancia_alicuota AS ""ID"", "
        query &= "rta.cod_retencion_ganancia_alicuota "
        ' The || join produces the code, a spaced dash and the description, so code 5 with
        ' description X gives 5 - X, and a NULL description makes the whole column NULL.
        query &= "|| ' - ' || "
        query &= "rta.des_retencion_ganancia_alicuota AS ""Descripción"" "
        query &= "FROM retenciones_ganancias_alicuotas AS rta "

        If boolHabilitada <> "" Then
            query &= "WHERE rta.habilitada = " & CBool(boolHabilitada) & " "
        End If

        query &= "ORDER BY rta.cod_retencion_ganancia_alicuota"

        ' Ejecutamos la consulta
        getRetenciones_Ganancias_Alicuotas_Combo_DataSet = conPostgreSQL.consultas_DataSet(query)

        ' Cerramos la conexión.
        conPostgreSQL.closeConection()
    End Function


#End Region


End Class
