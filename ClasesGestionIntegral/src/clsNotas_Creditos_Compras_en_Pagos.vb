''' <summary>
''' Works with sets of credit-note links in Notas_Creditos_Compras_en_Pagos: the highest link id,
''' all the links of one payment as a DataSet, and walking the result held by conPostgreSQL.
''' getid_nota_credito_compra_en_pago and the navigation methods run no query themselves. They read
''' whatever result the last consultas call through conPostgreSQL left.
''' </summary>
Public Class clsNotas_Creditos_Compras_en_Pagos

    Dim query As String
    Dim util As New clsUtilidades

    Public Function MaximoValor() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        'armo la sentencia sql
        query = "SELECT MAX(id_nota_credito_compra_en_pago) AS idNCVR FROM Notas_Creditos_Compras_en_Pagos"
        'establezo la consulta
        Call conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        Return conPostgreSQL.getCampo("idNCVR")
    End Function

    Public Function getNotas_Creditos_Compras_en_Pagos_idPago_Dataset(ByVal idPago As Long) As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        'armo la sentencia sql
        query = "SELECT nccp.id_nota_credito_compra_en_pago, "
        query = query & "nccp.fk_id_pago, "
        query = query & "nccp.fk_id_caja, "
        query = query & "nccp.fk_id_comprobante_compra "
        query = query & "FROM Notas_Creditos_Compras_en_Pagos AS nccp "
        query = query & "WHERE nccp.fk_id_pago = " & idPago & " "
        Dim retornoDataSet As DataSet
        ' The rows come back as a DataSet from consultas_DataSet, so the caller iterates its
        ' tables instead of using the siguiente and primero methods of this class.
        retornoDataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
        Return retornoDataSet
    End Function

    Public Function getid_nota_credito_compra_en_pago() As Long
        ' The value from getCampo is converted implicitly to Long on return. The column must be in
        ' the last result read through conPostgreSQL, and the query in MaximoValor does not
        ' include it.
        Return conPostgreSQL.getCampo("id_nota_credito_compra_en_pago")
    End Function

    Public Function siguiente() As Boolean
        Return conPostgreSQL.Siguiente
    End Function

    Public Function estaVacio() As Boolean
        Return conPostgreSQL.estaVacio
    End Function

    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub

    Public Function CantidadRegistros() As Long
        Return conPostgreSQL.TotalFilas
    End Function

End Class
