' Reads the movimientos_tarjeta_credito_a_cuentas_bancarias link table, which pairs credit card
' movements with bank accounts. MaximoValor and the DataSet query each put a fresh connection in
' conPostgreSQL, which is not a member of this class. The cursor methods siguiente, primero,
' estaVacio and CantidadRegistros act on whatever result that variable last holds.
Option Strict On
Imports ClasesConexionGestionIntegral

Public Class clsMovimientos_Tarjeta_Credito_a_Cuentas_Bancarias

    Private query As String

    Sub New()

    End Sub

    ''' <summary>
    ''' Returns the largest link id as the raw getCampo text, read after the connection is closed.
    ''' </summary>
    Public Function MaximoValor() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT MAX(id_movimiento_tarjeta_credito_a_cuenta_bancaria) AS idMovimientoTarjetaCreditoACuentaBancaria FROM movimientos_tarjeta_credito_a_cuentas_bancarias"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        Return conPostgreSQL.getCampo("idMovimientoTarjetaCreditoACuentaBancaria")
    End Function

    Public Function getCheques_x_Clientes_DataSet() As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT id_movimiento_tarjeta_credito_a_cuenta_bancaria, "
        query &= "fk_id_cuenta_bancaria, "
        query &= "fk_id_movimiento_tarjeta_credito "
        query &= "FROM movimientos_tarjeta_credito_a_cuentas_bancarias "
        Dim myDataSet As DataSet
        myDataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return myDataSet
    End Function

    ''' <summary>
    ''' Reads the id from the current row of the last consultas result; callers move through rows
    ''' with siguiente and primero.
    ''' </summary>
    Public Function getid_cheque_a_cuenta_bancaria() As Long
        Return CLng(conPostgreSQL.getCampo("id_movimiento_tarjeta_credito_a_cuenta_bancaria"))
    End Function

    Public Function siguiente() As Boolean
        Return conPostgreSQL.Siguiente()
    End Function

    Public Function estaVacio() As Boolean
        Return conPostgreSQL.estaVacio()
    End Function

    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub

    Public Function CantidadRegistros() As Long
        Return conPostgreSQL.TotalFilas
    End Function

End Class
