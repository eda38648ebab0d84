' Loads one tax record by id into text fields, joining its type and account-plan rows, and exposes
' the values through get methods. The getters return Nothing until getTributo has run. The class
' has no set or save methods.
Imports ClasesConexionGestionIntegral

Public Class clsTributo
    Dim util As New clsUtilidades
    Private MensajedeError As String
    Private query As String

    Private v_des_tributo As String
    Private v_es_activo As String
    Private v_id_tributo As String
    Private v_fk_id_tributo_tipo As String
    Private v_fk_id_plan_de_cuenta As String

    Public Sub New()

    End Sub
    Public Function getdes_tributo() As String
        Return v_des_tributo
    End Function

    Public Function getes_activo() As String
        Return v_es_activo
    End Function

    Public Function getid_tributo() As String
        Return v_id_tributo
    End Function
    Public Function getfk_id_plan_de_cuenta() As String
        Return v_fk_id_plan_de_cuenta
    End Function
    Public Function getfk_id_tributo_tipo() As String
        Return v_fk_id_tributo_tipo
    End Function
    Public Sub getTributo(ByVal idTributo As Long)
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT "
        query = query + "t.id_tributo, "
        query = query + "t.des_tributo, "
        query = query + "t.es_activo, "
        query = query + "t.fk_id_plan_de_cuenta, "
        query = query + "t.fk_id_tributo_tipo, "
        query = query + "pc.des_plan_de_cuenta, "
        query = query + "tt.cod_tributo_tipo, "
        query = query + "tt.des_tributo_tipo "
        ' The comma-separated tables joined in WHERE act as inner joins. A tributo whose type or
        ' account-plan row is missing is therefore not returned at all.
        query = query + "FROM tributos AS t, "
        query = query + "tributos_tipos AS tt, "
        query = query + "planes_de_cuentas AS pc "
        query = query + "WHERE t.fk_id_tributo_tipo = tt.id_tributo_tipo "
        query = query + "AND t.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta  "
        query = query + "AND t.id_tributo = " & idTributo & " "
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        v_id_tributo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_tributo"))
        v_des_tributo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_tributo"))
        ' es_activo is stored straight from getCampo, without the util helper used for the other
        ' columns.
        v_es_activo = conPostgreSQL.getCampo("es_activo")
        v_fk_id_plan_de_cuenta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_plan_de_cuenta"))
        v_fk_id_tributo_tipo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_tributo_tipo"))
    End Sub
End Class
