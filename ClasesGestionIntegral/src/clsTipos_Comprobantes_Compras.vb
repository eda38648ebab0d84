' Builds a DataSet of purchase voucher types with ID and Comprobante columns, optionally filtered
' by es_nc and es_ctacte, and sorted by description. The field getters and the navigation methods
' all read through conPostgreSQL. They act on the connection the last query method stored there,
' not on the DataSet this class returned.
Imports System.Data
Imports System.Data.OleDb
Imports ClasesConexionGestionIntegral

Public Class clsTipos_Comprobantes_Compras
	Dim query As String
	Public Function getTipos_Comprobantes_Compras_DataSet(ByVal esCtaCte As String, Optional ByVal strNC As String = "") As DataSet
		conPostgreSQL = New clsConectarPostgreSQL
		conPostgreSQL.openConection("")
		query = "SELECT tcc.id_tipo_comprobante_compra AS ""ID"", "
		query = query & "tcc.des_tipo_comprobante_compra AS ""Comprobante"" "
		query = query & "FROM Tipos_Comprobantes_Compras AS tcc "
		' WHERE 1 = 1 lets each optional filter begin with AND, whether or not the other filter
		' was added.
		query = query & "WHERE 1 = 1 "

		If strNC <> "" Then
			' strNC is lowercased and its single quotes are doubled before quoting, so "True"
			' becomes 'true'. An empty strNC adds no filter at all.
			query = query & "AND tcc.es_nc = '" & Replace(LCase(strNC), "'", "''") & "' "
		End If

		If esCtaCte <> "" Then
            ' CBool accepts strings such as "True" or "false", and a text that cannot be converted
            ' raises an exception. The Boolean is then concatenated as text, so "false" produces
            ' "AND tcc.es_ctacte = False".
            query = query & "AND tcc.es_ctacte = " & CBool(esCtaCte) & " "
		End If

		query = query & "ORDER BY tcc.des_tipo_comprobante_compra "

		getTipos_Comprobantes_Compras_DataSet = conPostgreSQL.consultas_DataSet (query)
		conPostgreSQL.closeConection ()
	End Function
	Public Function getid_tipo_comprobante_compra() As Long
		getid_tipo_comprobante_compra = conPostgreSQL.getCampo("id_tipo_comprobante_compra")
	End Function
	Public Function getdes_tipo_comprobante_compra() As String
		getdes_tipo_comprobante_compra = conPostgreSQL.getCampo("des_tipo_comprobante_compra")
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
