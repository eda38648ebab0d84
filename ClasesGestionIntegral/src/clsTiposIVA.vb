' Returns the IVA types as a DataSet with ID and Descripción columns, sorted by description. The
' navigation methods forward to conPostgreSQL, so they act on whatever connection the last query
' method, here or in another class, left in that variable.
Imports System.Data
Imports System.Data.OleDb
Imports ClasesConexionGestionIntegral

Public Class clsTiposIVA
	Dim query As String
	Public Function getTiposIVA_DataSet() As DataSet
		conPostgreSQL = New clsConectarPostgreSQL
		conPostgreSQL.openConection ("")
		query = "SELECT "
		query = query + "id_tipo_iva AS ID, "
		query = query + "des_tipo_iva AS Descripción "
		query = query + "FROM tipos_iva "
		query = query + "ORDER BY des_tipo_iva "

		getTiposIVA_DataSet = conPostgreSQL.consultas_DataSet(query)
		conPostgreSQL.closeConection ()
	End Function
	Public Function siguiente() As Boolean
		siguiente = conPostgreSQL.Siguiente
	End Function
	Public Function estaVacio() As Boolean
		estaVacio = conPostgreSQL.estaVacio
	End Function
	Public Sub primero()
		conPostgreSQL.Primero()
	End Sub
	Public Function CantidadRegistros() As Long
		CantidadRegistros = conPostgreSQL.TotalFilas
	End Function
End Class
