' Loads one payment type by id from tipos_pagos into string fields read back through the getters,
' using a fresh connection in the shared conPostgreSQL that is closed before the fields are read.
Imports ClasesConexionGestionIntegral
Public Class clsTipo_Pago
    Private v_id_tipo_pago As String
    Private v_des_tipo_pago As String
    Private v_es_ctacte As String

    Private util As New clsUtilidades
    Private query As String

    Public Sub getTipo_Pago(ByVal idTipoPago As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT tp.id_tipo_pago, "
        query = query & "tp.des_tipo_pago, "
        query = query & "tp.es_ctacte "
        query = query & "FROM tipos_pagos AS tp "
        query = query & "WHERE tp.id_tipo_pago = " & idTipoPago & " "
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        ' No estaVacio check is made, so an unknown id is not reported and the fields are filled
        ' from whatever the query left.
        v_id_tipo_pago = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_tipo_pago"))
        v_des_tipo_pago = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_tipo_pago"))
        v_es_ctacte = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_ctacte"))

    End Sub

    Public Function getid_tipo_pago() As Long
        Return v_id_tipo_pago
    End Function
    Public Function getdes_tipo_pago() As String
        Return v_des_tipo_pago
    End Function
    Public Function getes_ctacte() As String
        Return v_es_ctacte
    End Function

End Class
