' Provides read-only access to Notas_Creditos_Ventas_en_Recibos. MaximoValor returns the highest
' row id, and the DataSet method returns every note row of one receipt. The cursor helpers and
' getid_nota_credito_venta_en_recibo act on whatever result the last consultas call left in
' conPostgreSQL. Because the DataSet method uses consultas_DataSet instead, the result those
' helpers see comes from MaximoValor.
Imports ClasesConexionGestionIntegral

Public Class clsNotas_Creditos_Ventas_en_Recibos

    Private query As String
    Private util As New clsUtilidades

    ''' <summary>
    ''' MAX without GROUP BY always yields exactly one row, and its value is NULL when the table is
    ''' empty. The value is returned without passing through util, and it is read after the
    ''' connection is closed.
    ''' </summary>
    Public Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT MAX(id_nota_credito_venta_en_recibo) AS idNCVR FROM Notas_Creditos_Ventas_en_Recibos"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        MaximoValor = conPostgreSQL.getCampo("idNCVR")
    End Function

    ''' <summary>
    ''' Returns a DataSet holding the note rows of the receipt.
    ''' </summary>
    Public Function getNotas_Creditos_Ventas_en_Recibos_idRecibo_Dataset(ByVal idRecibo As Long) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT ncvr.id_nota_credito_venta_en_recibo, "
        query = query & "ncvr.fk_id_recibo, "
        query = query & "ncvr.fk_id_caja, "
        query = query & "ncvr.fk_id_comprobante_venta "
        query = query & "FROM Notas_Creditos_Ventas_en_Recibos AS ncvr "
        query = query & "WHERE ncvr.fk_id_recibo = " & idRecibo & " "
        getNotas_Creditos_Ventas_en_Recibos_idRecibo_Dataset = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    Public Function getid_nota_credito_venta_en_recibo() As Long
        ' Reads the column from the current row of the last consultas result on conPostgreSQL and
        ' converts it to Long implicitly.
        getid_nota_credito_venta_en_recibo = conPostgreSQL.getCampo("id_nota_credito_venta_en_recibo")
    End Function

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

End Class
