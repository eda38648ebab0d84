' Returns payment types as a DataSet with ID and Comprobante columns, optionally limited by
' es_ctacte. The navigation methods act on whatever the conPostgreSQL variable currently holds.
Imports System.Data
Imports System.Data.OleDb
Imports ClasesConexionGestionIntegral

Public Class clsTipos_Pagos
	Dim query As String
	Public Function getTipos_Pagos_DataSet(ByVal esCtaCte As String) As DataSet
		conPostgreSQL = New clsConectarPostgreSQL
		conPostgreSQL.openConection ("")
		query = "SELECT tp.id_tipo_pago AS ""ID"", "
		query = query & "tp.des_tipo_pago AS ""Comprobante"" "
		query = query & "FROM tipos_pagos AS tp "
		' An empty esCtaCte adds no WHERE clause, so every payment type is returned. Since the
		' query has no ORDER BY, the row order is whatever PostgreSQL returns.
		If esCtaCte <> "" Then
			query = query & "WHERE tp.es_ctacte = " & CBool(esCtaCte) & " "
		End If

		getTipos_Pagos_DataSet = conPostgreSQL.consultas_DataSet (query)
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
