' Reads the actividades_liquidacion_iva table as a whole: the highest id, a DataSet for a grid, a
' DataSet of active rows for a combo, and cursor helpers over the last result. Each query method
' assigns a new clsConectarPostgreSQL to conPostgreSQL, queries and closes; the cursor methods use
' whatever conPostgreSQL currently holds, which clsActividad_Liquidacion_IVA also assigns.
Imports System.Data.OleDb
Imports ClasesConexionGestionIntegral


Public Class clsActividades_Liquidacion_IVA

    Private query As String

    Public Function MaximoValor() As String

        conPostgreSQL = New clsConectarPostgreSQL

        conPostgreSQL.openConection("")
        ' The quoted alias keeps the mixed-case name idALI, which getCampo then looks up.
        query = "SELECT MAX(id_actividad_liquidacion_iva) AS ""idALI"" FROM actividades_liquidacion_iva"
        conPostgreSQL.consultas(query)

        'Desconecto la base
        conPostgreSQL.closeConection()

        MaximoValor = conPostgreSQL.getCampo("idALI")

    End Function

    Public Function getActividadesLiquidacionIVA_DataSet() As DataSet

        conPostgreSQL = New clsConectarPostgreSQL

        conPostgreSQL.openConection("")
        ' Aliases become the column headers the caller shows; ORDER BY predeterminada DESC lists
        ' true rows before false ones.
        query = "SELECT id_actividad_liquidacion_iva AS ""ID"", "
        query = query + "cod_actividad_liquidacion_iva AS ""Código"", "
        query = query + "des_actividad_liquidacion_iva AS ""Descripción"", "
        query = query + "predeterminada AS ""Predeterminada"", "
        query = query + "activo AS ""Activo"" "
        query = query + "FROM actividades_liquidacion_iva "
        query = query + "ORDER BY predeterminada Desc "
        getActividadesLiquidacionIVA_DataSet = conPostgreSQL.consultas_DataSet(query)

        'Desconecto la Base de Datos
        conPostgreSQL.closeConection()

    End Function

    Public Function getActividadesLiquidacionIVA_Combo_DataSet() As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT id_actividad_liquidacion_iva AS ""ID"", "
        query = query + "cod_actividad_liquidacion_iva "
        ' Label is code, space, description, so code A1 and description Comercio give A1 Comercio;
        ' in PostgreSQL a NULL in either makes the label NULL.
        query = query + "|| ' ' || "
        query = query + "des_actividad_liquidacion_iva AS ""Descripción"", "
        query = query + "predeterminada AS ""Predeterminada"" "
        query = query + "FROM actividades_liquidacion_iva "
        ' Inactive rows are left out of the combo list.
        query = query + "WHERE activo = True "
        query = query + "ORDER BY predeterminada Desc "
        getActividadesLiquidacionIVA_Combo_DataSet = conPostgreSQL.consultas_DataSet(query)
        'Desconecto la base
        conPostgreSQL.closeConection()

    End Function


    ''' <summary>
    ''' These four act on the last result left by consultas, which in this class only MaximoValor
    ''' runs; the DataSet methods return their rows instead.
    ''' </summary>
    Public Function siguiente() As Boolean
        'Pasa al siguiente registro
        siguiente = conPostgreSQL.Siguiente
    End Function

    Public Function estaVacio() As Boolean
        'Devuelve True si el conjunto de registros esta vacio
        estaVacio = conPostgreSQL.estaVacio
    End Function

    Public Sub primero()
        'Vuelve a empezar por el principio
        conPostgreSQL.Primero()
    End Sub

    Public Function CantidadRegistros() As Long
        'Devuelve la cantidad de registros del conjunto
        CantidadRegistros = conPostgreSQL.TotalFilas
    End Function

End Class
