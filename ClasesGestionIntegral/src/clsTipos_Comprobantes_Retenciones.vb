' Lists withholding voucher types with ID, Comprobante, Abrev. and Cuenta columns, each joined to
' its account in Planes_de_Cuentas and sorted by description. The DataSet is returned to the
' caller. The getters and navigation methods read the conPostgreSQL result instead.
Imports System.Data
Imports System.Data.OleDb
Imports ClasesConexionGestionIntegral

Public Class clsTipos_Comprobantes_Retenciones
	Dim query As String
	Public Function getTipos_Comprobantes_Retenciones_DataSet() As DataSet
		conPostgreSQL = New clsConectarPostgreSQL
		conPostgreSQL.openConection ("")
		query = "SELECT tcr.id_tipo_comprobante_retencion AS ""ID"", "
		query = query & "tcr.des_tipo_comprobante_retencion AS ""Comprobante"", "
		query = query & "tcr.abrev_tipo_comprobante_retencion AS ""Abrev."", "
		query = query & "pc.des_plan_de_cuenta "
		' The || operator joins description and code into one text, so a description Caja with
		' code 1.1 yields "Caja - 1.1". Because the join is written in WHERE, types whose
		' fk_id_plan_de_cuenta matches no account do not appear.
		query = query & "|| ' - ' || "
		query = query & "pc.cod_plan_de_cuenta  "
		query = query & "AS ""Cuenta"" "
		query = query & "FROM Tipos_Comprobantes_Retenciones AS tcr, "
		query = query & "Planes_de_Cuentas AS pc "
		query = query & "WHERE tcr.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
		query = query & "ORDER BY tcr.des_tipo_comprobante_retencion "

		' The same SQL runs twice: consultas loads the result that the getters and navigation
		' methods read, and consultas_DataSet builds the DataSet that is returned.
		conPostgreSQL.consultas (query)
		getTipos_Comprobantes_Retenciones_DataSet = conPostgreSQL.consultas_DataSet (query)
		conPostgreSQL.closeConection ()
	End Function
	Public Function getid_tipo_comprobante_retencion() As Long
		getid_tipo_comprobante_retencion = conPostgreSQL.getCampo("id_tipo_comprobante_retencion")
	End Function
	Public Function getdes_tipo_comprobante_retencion() As String
		getdes_tipo_comprobante_retencion = conPostgreSQL.getCampo("des_tipo_comprobante_retencion")
	End Function
	Public Function getse_incluye_en_libro_IVA_Ventas() As String
		getse_incluye_en_libro_IVA_Ventas = conPostgreSQL.getCampo("se_incluye_en_libro_IVA_Ventas")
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
