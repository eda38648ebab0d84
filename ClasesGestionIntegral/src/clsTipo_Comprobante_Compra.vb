' Loads one row of Tipos_Comprobantes_Compras by id and copies its columns into string fields,
' which the getter functions then return. getTipo_Comprobante_Compra fills the fields for any id.
' esNC fills them only when the row also has es_nc true, and reports whether such a row was found.
' Both methods replace the conPostgreSQL connection object, query through it and read columns with
' the clsUtilidades helpers. The getters return whatever the most recent successful load stored,
' so one of the two methods must run first.
Imports System.Data.OleDb
Imports ClasesConexionGestionIntegral

Public Class clsTipo_Comprobante_Compra
	Dim util As New clsUtilidades
	Dim query As String
	''' <summary>
	''' Every column is kept as a string, including the id, which is converted to Long only when
	''' getid_tipo_comprobante_compra returns it.
	''' </summary>
	Dim v_id_tipo_comprobante_compra, v_des_tipo_comprobante_compra As String
	Dim v_stock, v_en_cuenta_corriente_suma, v_letra, v_es_NC, v_es_ctacte, v_discrimina_iva As String
	Public Sub getTipo_Comprobante_Compra(ByVal id_tipo_comprobante_compra As Long)
		conPostgreSQL = New clsConectarPostgreSQL
		conPostgreSQL.openConection ("")
		query = "SELECT tcc.id_tipo_comprobante_compra, "
		query = query & "tcc.des_tipo_comprobante_compra, "
		query = query & "tcc.stock, "
		query = query & "tcc.en_cuenta_corriente_suma, "
		query = query & "tcc.es_ctacte, "
		query = query & "tcc.es_nc, "
		query = query & "tcc.discrimina_iva, "
		query = query & "tcc.letra "
		query = query & "FROM Tipos_Comprobantes_Compras AS tcc "
		' The Long id is written directly into the SQL text, so only one row can match the primary
		' key filter.
		query = query & "WHERE tcc.id_tipo_comprobante_compra = " & id_tipo_comprobante_compra & " "

		conPostgreSQL.consultas (query)
		' The connection is closed before any field is read, so the reads below use the result
		' that consultas left in the connection object. Unlike esNC, no estaVacio check is made
		' before reading.
		conPostgreSQL.closeConection ()

		v_id_tipo_comprobante_compra = util.obtenerNumeroNoNulo (conPostgreSQL.getCampo("id_tipo_comprobante_compra"))
		v_des_tipo_comprobante_compra = util.obtenerValorNoNulo (conPostgreSQL.getCampo("des_tipo_comprobante_compra"))
		v_stock = util.obtenerValorNoNulo (conPostgreSQL.getCampo("stock"))
		v_en_cuenta_corriente_suma = util.obtenerValorNoNulo (conPostgreSQL.getCampo("en_cuenta_corriente_suma"))
		v_letra = util.obtenerValorNoNulo (conPostgreSQL.getCampo("letra"))
		v_es_NC = util.obtenerValorNoNulo (conPostgreSQL.getCampo("es_nc"))
		v_es_ctacte = util.obtenerValorNoNulo (conPostgreSQL.getCampo("es_ctacte"))
		v_discrimina_iva = util.obtenerValorNoNulo (conPostgreSQL.getCampo("discrimina_iva"))
	End Sub
	Public Function getid_tipo_comprobante_compra() As Long
		getid_tipo_comprobante_compra = v_id_tipo_comprobante_compra
	End Function
	Public Function getdes_tipo_comprobante_compra() As String
		getdes_tipo_comprobante_compra = v_des_tipo_comprobante_compra
	End Function
	Public Function getstock() As String
		getstock = v_stock
	End Function
	Public Function getdiscrimina_iva() As String
		getdiscrimina_iva = v_discrimina_iva
	End Function
	Public Function geten_cuenta_corriente_suma() As String
		geten_cuenta_corriente_suma = v_en_cuenta_corriente_suma
	End Function
	Public Function getletra() As String
		getletra = v_letra
	End Function
	Public Function getes_NC() As String
		getes_NC = v_es_NC
	End Function
	Public Function getes_ctacte() As String
		getes_ctacte = v_es_ctacte
	End Function
	''' <summary>
	''' Returns True and overwrites every field only when the id exists and its es_nc is true.
	''' Otherwise it returns False and leaves the fields from any earlier load unchanged.
	''' </summary>
	Public Function esNC(ByVal id_tipo_comprobante_compra As Long) As Boolean
		conPostgreSQL = New clsConectarPostgreSQL
		conPostgreSQL.openConection ("")
		query = "SELECT tcc.id_tipo_comprobante_compra, "
		query = query & "tcc.des_tipo_comprobante_compra, "
		query = query & "tcc.stock, "
		query = query & "tcc.en_cuenta_corriente_suma, "
		query = query & "tcc.es_ctacte, "
		query = query & "tcc.discrimina_iva, "
		query = query & "tcc.es_nc, "
		query = query & "tcc.letra "
		query = query & "FROM Tipos_Comprobantes_Compras AS tcc "
		query = query & "WHERE tcc.id_tipo_comprobante_compra = " & id_tipo_comprobante_compra & " "
		' Because of this extra condition, an empty result means either that the id does not exist
		' or that its es_nc is not true, and the two cases are not told apart.
		query = query & "AND tcc.es_nc = 'true' "

		conPostgreSQL.consultas (query)

		If conPostgreSQL.estaVacio Then
			esNC = False
		Else
			esNC = True
			v_id_tipo_comprobante_compra = util.obtenerNumeroNoNulo (conPostgreSQL.getCampo("id_tipo_comprobante_compra"))
			v_des_tipo_comprobante_compra = util.obtenerValorNoNulo (conPostgreSQL.getCampo("des_tipo_comprobante_compra"))
			v_stock = util.obtenerValorNoNulo (conPostgreSQL.getCampo("stock"))
			v_en_cuenta_corriente_suma = util.obtenerValorNoNulo (conPostgreSQL.getCampo("en_cuenta_corriente_suma"))
			v_letra = util.obtenerValorNoNulo (conPostgreSQL.getCampo("letra"))
			v_es_NC = util.obtenerValorNoNulo (conPostgreSQL.getCampo("es_nc"))
			v_es_ctacte = util.obtenerValorNoNulo (conPostgreSQL.getCampo("es_ctacte"))
			v_discrimina_iva = util.obtenerValorNoNulo (conPostgreSQL.getCampo("discrimina_iva"))
		End If
		' Here the connection is closed only after the fields have been read, the reverse of the
		' order in getTipo_Comprobante_Compra.
		conPostgreSQL.closeConection ()
	End Function
End Class
