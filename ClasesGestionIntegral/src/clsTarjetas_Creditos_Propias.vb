' Lists own credit cards for display and exposes cursor-style helpers over conPostgreSQL. The
' DataSet method returns columns captioned ID, Detalle, Cuenta Contable, Vencimiento, Obs. and
' Activa, sorted by description. The active flag filter is optional.
Imports ClasesConexionGestionIntegral

Public Class clsTarjetas_Creditos_Propias
    Dim query As String

    Public Function getTarjetas_Creditos_Propios_DataSet(Optional strEsActiva As String = "") As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query = query & "tcp.id_tarjeta_credito_propia AS ""ID"", "
        query = query & "tcp.des_tarjeta_credito_propia AS ""Detalle"", "
        query = query & "pc.cod_plan_de_cuenta "
        ' PostgreSQL's || operator joins the account code and description with a space, giving for
        ' example "1.1 Caja". If either part is NULL, the whole column is NULL.
        query = query & "|| ' ' || "
        query = query & "pc.des_plan_de_cuenta AS ""Cuenta Contable"", "
        query = query & "tcp.fec_venc_tarjeta_credito_propia AS ""Vencimiento"", "
        query = query & "tcp.obs_tarjeta_credito_propia AS ""Obs."", "
        query = query & "tcp.es_activa AS ""Activa"" "
        query = query & "FROM tarjetas_creditos_propias AS tcp, "
        query = query & "Planes_de_Cuentas AS pc "
        query = query & "WHERE tcp.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
        ' Empty text lists every card. Otherwise the text is passed through CBool, so "True" or
        ' "1" keeps only active cards.
        If strEsActiva <> "" Then
            query = query & "AND tcp.es_activa = " & CBool(strEsActiva) & " "
        End If
        query = query & "ORDER BY tcp.des_tarjeta_credito_propia "

        Dim dts As DataSet
        dts = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return dts
    End Function


    ''' <summary>
    ''' These helpers act on whatever object conPostgreSQL currently holds. Every database method
    ''' shown here reassigns it, so the helpers reflect the most recent query run through it.
    ''' </summary>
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
