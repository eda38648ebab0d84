' Reads receipt types from tipos_recibos into string fields exposed by the getters, either by id
' or by the es_ctacte flag, each call opening and closing a fresh connection held in the shared
' conPostgreSQL. getTipo_Recibo always overwrites the fields, while getexisteTipo_Recibo_Por_Tipo
' reports whether a match exists and only then loads it.
Imports ClasesConexionGestionIntegral
Public Class clsTipo_Recibo
    Private v_id_tipo_recibo As String
    Private v_des_tipo_recibo As String
    Private v_es_ctacte As String
    Private v_es_fiscal As String

    Private util As New clsUtilidades
    Private query As String
    Public Sub getTipo_Recibo(ByVal idTipoRecibo As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT tr.id_tipo_recibo, "
        query = query & "tr.des_tipo_recibo, "
        query = query & "tr.es_fiscal, "
        query = query & "tr.es_ctacte "
        query = query & "FROM tipos_recibos AS tr "
        ' An id of 0 drops the WHERE clause, so every type is returned and the fields come from
        ' whichever row getCampo yields, with no ORDER BY to fix it.
        If idTipoRecibo <> 0 Then
            query = query & "WHERE tr.id_tipo_recibo = " & idTipoRecibo & " "
        End If
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        v_id_tipo_recibo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_tipo_recibo"))
        v_des_tipo_recibo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_tipo_recibo"))
        v_es_ctacte = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_ctacte"))
        v_es_fiscal = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_fiscal"))

    End Sub

    Public Function getexisteTipo_Recibo_Por_Tipo(ByVal boolEsCtaCte As Boolean) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT tr.id_tipo_recibo, "
        query = query & "tr.des_tipo_recibo, "
        query = query & "tr.es_fiscal, "
        query = query & "tr.es_ctacte "
        query = query & "FROM tipos_recibos AS tr "
        ' The Boolean is concatenated as True or False, giving for example WHERE tr.es_ctacte =
        ' True; several types can match and no order is set.
        query = query & "WHERE tr.es_ctacte = " & boolEsCtaCte & " "

        conPostgreSQL.consultas(query)

        ' On no match the fields keep their earlier values.
        If conPostgreSQL.estaVacio Then
            conPostgreSQL.closeConection()
            Return False
        Else
            v_id_tipo_recibo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_tipo_recibo"))
            v_des_tipo_recibo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_tipo_recibo"))
            v_es_ctacte = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_ctacte"))
            v_es_fiscal = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_fiscal"))
            conPostgreSQL.closeConection()
            Return True
        End If

    End Function

    Public Function getid_tipo_recibo() As Long
        Return v_id_tipo_recibo
    End Function
    Public Function getdes_tipo_recibo() As String
        Return v_des_tipo_recibo
    End Function
    Public Function getes_ctacte() As String
        Return v_es_ctacte
    End Function
    Public Function getes_fiscal() As String
        Return v_es_fiscal
    End Function
End Class
