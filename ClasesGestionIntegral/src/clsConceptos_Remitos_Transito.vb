''' <summary>
''' Gives table-wide reads of Conceptos_Remitos_Transito: the highest id, an alphabetically sorted
''' list of distinct descriptions, and row navigation over the shared conPostgreSQL object. The
''' navigation methods act on whatever result that shared object holds. Any of these classes
''' replaces that object when it runs a query, so navigation must follow the query it is meant to
''' walk.
''' </summary>
Public Class clsConceptos_Remitos_Transito

    Private query As String

#Region "MaximoValor"
    Public Function MaximoValor() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' On an empty table MAX still yields one row, holding NULL, and that field is returned
        ' without the null filtering used elsewhere.
        Me.query = "SELECT MAX(id_concepto_remito_transito) AS id_concepto_remito_transito FROM Conceptos_Remitos_Transito"
        conPostgreSQL.consultas(Me.query)
        conPostgreSQL.closeConection()
        MaximoValor = conPostgreSQL.getCampo("id_concepto_remito_transito")
    End Function
#End Region

#Region "Listado"
    Public Function getDescripciones_de_Conceptos_Remitos_Transito_DataSet() As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Me.query = "SELECT DISTINCT crt.des_concepto_remito_transito AS ""Concepto"" "
        Me.query += "FROM Conceptos_Remitos_Transito crt "
        Me.query += "ORDER BY crt.des_concepto_remito_transito "
        getDescripciones_de_Conceptos_Remitos_Transito_DataSet = conPostgreSQL.consultas_DataSet(Me.query)
        conPostgreSQL.closeConection()
    End Function
#End Region

#Region "Funciones de navegacion"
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
#End Region


End Class
