' Reads single flags from the configuracion_sistema table and returns each one as text. Every
' getter runs the same steps. It creates a new PostgreSQL connection object in the shared
' conPostgreSQL member and opens it. It builds a one-column SELECT in the shared query member and
' reads the field. It closes the connection before returning. An empty result set gives the string
' "False" rather than an error.
Imports System.Data.Odbc
Partial Public Class clsConfiguracionSistema

#Region "Métodos Generador"

    Public Function getobligar_orden_compra_en_remito_venta() As String

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' There is no WHERE clause, so the column is selected across the whole table, and the
        ' value returned is whatever getCampo reads from that result.
        query = "SELECT obligar_orden_compra_en_remito_venta "
        query &= "FROM configuracion_sistema "
        conPostgreSQL.consultas(query)

        Dim resultado As String

        ' With no configuration row the flag falls back to the text "False", the same default the
        ' other getters here use; a stored value goes through util.obtenerValorNoNulo before being
        ' returned.
        If conPostgreSQL.estaVacio Then
            resultado = "False"
        Else
            resultado = util.obtenerValorNoNulo(conPostgreSQL.getCampo("obligar_orden_compra_en_remito_venta"))
        End If
        conPostgreSQL.closeConection()

        Return resultado

    End Function

    Public Function getobligar_orden_compra_en_cv() As String

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT obligar_orden_compra_en_cv "
        query &= "FROM configuracion_sistema "
        conPostgreSQL.consultas(query)

        Dim resultado As String

        If conPostgreSQL.estaVacio Then
            resultado = "False"
        Else
            resultado = util.obtenerValorNoNulo(conPostgreSQL.getCampo("obligar_orden_compra_en_cv"))
        End If
        conPostgreSQL.closeConection()

        Return resultado

    End Function

    Public Function getmostrar_stock_en_kgs() As String

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT mostrar_stock_en_kgs "
        query &= "FROM configuracion_sistema "
        conPostgreSQL.consultas(query)

        Dim resultado As String

        If conPostgreSQL.estaVacio Then
            resultado = "False"
        Else
            resultado = util.obtenerValorNoNulo(conPostgreSQL.getCampo("mostrar_stock_en_kgs"))
        End If
        conPostgreSQL.closeConection()

        Return resultado

    End Function

    Public Function getmodo_solo_facturador_compras_y_caja() As String

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT modo_solo_facturador_compras_y_caja "
        query &= "FROM configuracion_sistema "
        conPostgreSQL.consultas(query)

        Dim resultado As String

        If conPostgreSQL.estaVacio Then
            resultado = "False"
        Else
            resultado = util.obtenerValorNoNulo(conPostgreSQL.getCampo("modo_solo_facturador_compras_y_caja"))
        End If
        conPostgreSQL.closeConection()

        Return resultado

    End Function

#End Region

End Class
