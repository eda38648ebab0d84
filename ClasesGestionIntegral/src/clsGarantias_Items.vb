' Returns, as a DataSet, the items of one warranty with their operator name, ordered by item date.
' It uses a fresh conPostgreSQL object that is opened for the query and closed afterwards.
Imports System.Data.OleDb
Imports ClasesConexionGestionIntegral
Imports ClasesConexionGestionIntegral.clsConectarPostgreSQL

Public Class clsGarantias_Items

    '********************** Inicio Variables Privadas **********************
    Private query As String
    '********************** Fin Variables Privadas *************************

    '********************** Inicio Funciones Publicas **********************
    Public Function getGarantias_DataSet(ByVal IDGarantia As Long) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT "
        query = query & "gi.id_garantia_item AS ""ID"", "
        query = query & "gi.fec_garantia_item AS ""Fecha"", "
        query = query & "gi.generador_garantia AS ""Generador"", "
        query = query & "gi.obs_garantia AS ""Obs."", "
        query = query & "o.des_operario  AS ""Usuario"" "
        query = query & "FROM Garantias_Items AS gi, "
        query = query & "operarios AS o "
        ' The operarios join in the WHERE clause drops items whose operator row is missing. The
        ' fk_id_garantia condition returns no rows for a warranty that has no items.
        query = query & "WHERE gi.fk_id_operario = o.id_operario "
        query = query & "AND gi.fk_id_garantia = " & IDGarantia & " "
        query = query & "ORDER BY gi.fec_garantia_item "
        getGarantias_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function
    '********************** Fin Funciones Publicas *************************
End Class
