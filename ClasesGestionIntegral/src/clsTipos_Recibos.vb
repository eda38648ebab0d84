' Returns receipt types as a DataSet with ID and Comprobante columns, optionally filtered by
' es_ctacte. The navigation methods act on the connection currently held in conPostgreSQL.
Imports System.Data
Imports System.Data.OleDb
Imports ClasesConexionGestionIntegral

Public Class clsTipos_Recibos
	Dim query As String
	Public Function getTipos_Recibos_DataSet(ByVal esCtaCte As String) As DataSet
		conPostgreSQL = New clsConectarPostgreSQL
		conPostgreSQL.openConection ("")
		query = "SELECT tr.id_tipo_recibo AS ""ID"", "
		query += "tr.des_tipo_recibo AS ""Comprobante"" "
		query += "FROM tipos_recibos AS tr "
		If esCtaCte <> "" Then
			query += "WHERE tr.es_ctacte = " & CBool(esCtaCte) & " "
		End If

		' ORDER BY is appended after the optional WHERE, so rows follow nro_orden_tipo_recibo
		' whether or not esCtaCte filters them.
		query += "ORDER BY tr.nro_orden_tipo_recibo "
		getTipos_Recibos_DataSet = conPostgreSQL.consultas_DataSet (query)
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
