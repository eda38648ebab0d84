' Reads the supplier purchase-order concepts table. One method returns the highest concept id and
' another returns a DataSet of distinct concept descriptions; each creates a fresh conPostgreSQL
' object, opens it, runs one query and closes it. The navigator methods work on whatever result
' that conPostgreSQL reference holds at the time, so a query method has to run first.
Imports System.Data.OleDb
Imports ClasesConexionGestionIntegral
Imports ClasesConexionGestionIntegral.clsConectarPostgreSQL

Public Class clsConceptos_Ordenes_de_Compras_Proveedores

    '********************** Inicio Variables Privadas **********************
    Private query As String
    '********************** Fin Variables Privadas *************************

    '********************** Inicio Funciones Publicas **********************
    Public Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT MAX(id_concepto_orden_de_compra_proveedor) AS ""idConceptoOrdenDeCompraProveedor"" FROM Conceptos_Ordenes_de_Compras_Proveedores"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        ' The MAX is read after closeConection, from the result that consultas stored in
        ' conPostgreSQL. On an empty table SQL MAX yields NULL rather than a number, so callers
        ' should not assume numeric text.
        MaximoValor = conPostgreSQL.getCampo("idConceptoOrdenDeCompraProveedor")
    End Function

    Public Function getDescripciones_de_Conceptos_DataSet() As DataSet
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT DISTINCT cc.des_concepto_orden_de_compra_proveedor AS ""Concepto"" "
        query = query & "FROM Conceptos_Ordenes_de_Compras_Proveedores cc "
        query = query & "ORDER BY cc.des_concepto_orden_de_compra_proveedor "
        ' DISTINCT collapses repeated description texts, so the DataSet has one row per distinct
        ' text, ordered by that text.
        getDescripciones_de_Conceptos_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    'Metodos del navegador
    Public Function siguiente() As Boolean
        ' These four methods act on the conPostgreSQL reference last assigned by a query method,
        ' not on a result owned by this instance.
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
