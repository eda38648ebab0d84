' Runs read queries on pagos_saldos_sin_imputar_en_pago: the highest id, and a DataSet of one
' pago's rows with display column names. The other four methods only wrap the cursor of whatever
' object conPostgreSQL last received. A query method must therefore run before siguiente,
' estaVacio, primero or CantidadRegistros is called.
Imports ClasesConexionGestionIntegral

Public Class clsPagos_Saldos_Sin_Imputar_En_Pago
    Private query As String
    Private util As clsUtilidades

    Public Sub New()
        util = New clsUtilidades()
    End Sub

    Public Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT MAX(id_pago_saldo_sin_imputar_en_pago) AS idPCC FROM pagos_saldos_sin_imputar_en_pago"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        ' The value is read after closeConection, from the result that consultas fetched, and is
        ' returned as text without passing through util.
        MaximoValor = conPostgreSQL.getCampo("idPCC")
    End Function

    Public Function getPagos_Saldos_Sin_Imputar_En_Pago_IDPago_Dataset(ByVal idPago As Long) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT "
        ' Double-quoted aliases keep their capital letters in PostgreSQL, so the DataSet columns
        ' are named exactly ID, Detalle, Importe and IDPagoConSaldo.
        query += "pssip.id_pago_saldo_sin_imputar_en_pago AS ""ID"", "
        query += "pssip.des_pago_saldo_sin_imputar_en_pago AS ""Detalle"", "
        query += "pssip.imp_pago_saldo_sin_imputar_en_pago AS ""Importe"", "
        query += "pssip.fk_id_pago_con_saldo AS ""IDPagoConSaldo"" "
        query += "FROM pagos_saldos_sin_imputar_en_pago AS pssip "
        query += "WHERE pssip.fk_id_pago = " & idPago & " "
        ' closeConection still runs after this assignment, because setting the function name does
        ' not return.
        getPagos_Saldos_Sin_Imputar_En_Pago_IDPago_Dataset = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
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
