' Builds a DataSet of active sales voucher types with ID and Comprobante columns. It can filter
' further by es_nc and es_ctacte, and the sort order depends on esCtaCte. The getters and
' navigation methods read through conPostgreSQL, not through the returned DataSet.
Imports System.Data
Imports System.Data.OleDb
Imports ClasesConexionGestionIntegral

Public Class clsTipos_Comprobantes_Ventas
	Dim query As String
	Public Function getTipos_Comprobantes_Ventas_DataSet(ByVal esCtaCte As String, Optional ByVal strNC As String = "") As DataSet
		conPostgreSQL = New clsConectarPostgreSQL
		conPostgreSQL.openConection ("")
		query = "SELECT tcv.id_tipo_comprobante_venta AS ""ID"", "
		query = query & "tcv.des_tipo_comprobante_venta AS ""Comprobante"" "
		query = query & "FROM Tipos_Comprobantes_Ventas AS tcv "
		' The es_activo condition excludes inactive types in every call, and it lets the optional
		' filters below begin with AND.
		query = query & "WHERE tcv.es_activo = True "

		If strNC <> "" Then
			' strNC is lowercased and its single quotes are doubled, so "TRUE" filters on 'true'.
			' An empty strNC leaves es_nc unfiltered.
			query = query & "AND tcv.es_nc = '" & Replace(LCase(strNC), "'", "''") & "' "
		End If

		If esCtaCte <> "" Then
			query = query & "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "

		End If

		' Only the exact string "False" selects sorting by id alone. "false" still filters
		' es_ctacte through CBool but sorts by letra and then id, as "" and "True" also do.
		If esCtaCte <> "False" Then
			query = query & "ORDER BY tcv.letra, "
			query = query & "tcv.id_tipo_comprobante_venta "
		Else
			query = query & "ORDER BY tcv.id_tipo_comprobante_venta "
		End If

		getTipos_Comprobantes_Ventas_DataSet = conPostgreSQL.consultas_DataSet (query)
		conPostgreSQL.closeConection ()
	End Function
	Public Function getid_tipo_comprobante_venta() As Long
		getid_tipo_comprobante_venta = conPostgreSQL.getCampo("id_tipo_comprobante_venta")
	End Function
	Public Function getdes_tipo_comprobante_venta() As String
		getdes_tipo_comprobante_venta = conPostgreSQL.getCampo("des_tipo_comprobante_venta")
	End Function
	Public Function getstock() As String
		getstock = conPostgreSQL.getCampo("stock")
	End Function
	Public Function geten_cuenta_corriente_suma() As String
		geten_cuenta_corriente_suma = conPostgreSQL.getCampo("en_cuenta_corriente_suma")
	End Function
	Public Function getletra() As String
		getletra = conPostgreSQL.getCampo("letra")
	End Function
	Public Function getes_NC() As String
		getes_NC = conPostgreSQL.getCampo("es_nc")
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
