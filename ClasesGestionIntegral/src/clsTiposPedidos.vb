' Reads order types from Tipos_Pedidos. clsTipos_Pedidos lists the active ones as a DataSet and
' passes cursor calls through to the shared connection. clsTipo_Pedido loads one type by id into
' fields that its getters return. Both use the shared mdlClasesSistema.conPostgreSQL, opening a
' fresh connection per query and closing it before returning.
Imports ClasesConexionGestionIntegral
Public Class clsTipos_Pedidos

#Region "Declaraciones"
    Dim query As String
#End Region

#Region "Constructor"
    Public Sub New()
    End Sub
#End Region

#Region "Operaciones"
    ''' <summary>
    ''' Only active types are listed, sorted by description. An empty esCtaCte lists both kinds;
    ''' otherwise CBool decides which kind is listed, and text that CBool cannot read throws.
    ''' </summary>
    Public Function getTipos_Pedidos_DataSet(ByVal esCtaCte As String) As DataSet
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT tp.id_tipo_pedido AS ""ID"", "
        query += "tp.des_tipo_pedido AS ""Comprobante"" "
        query += "FROM Tipos_Pedidos AS tp "
        query += "WHERE tp.es_activo = True "
        If esCtaCte <> "" Then
            query += "AND tp.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        query += "ORDER BY tp.des_tipo_pedido "
        Dim dtsDataSet As DataSet = mdlClasesSistema.conPostgreSQL.consultas_DataSet(query)

        mdlClasesSistema.conPostgreSQL.closeConection()

        Return dtsDataSet
    End Function

    ''' <summary>
    ''' These four methods act on whatever object mdlClasesSistema.conPostgreSQL holds at the time
    ''' of the call. That is the connection of the latest query made by any class, not necessarily
    ''' by this one.
    ''' </summary>
    Public Function siguiente() As Boolean
        Return mdlClasesSistema.conPostgreSQL.Siguiente()
    End Function


    Public Function estaVacio() As Boolean
        Return mdlClasesSistema.conPostgreSQL.estaVacio()
    End Function

    Public Sub primero()
        mdlClasesSistema.conPostgreSQL.Primero()
    End Sub

    Public Function CantidadRegistros() As Long
        Return mdlClasesSistema.conPostgreSQL.TotalFilas
    End Function

#End Region

End Class
Public Class clsTipo_Pedido

#Region "Declaraciones"
    Dim util As clsUtilidades
    Dim query As String
    Dim v_id_tipo_pedido As String
    Dim v_des_tipo_pedido As String
    Dim v_es_ctacte As String
#End Region

#Region "Constructor"
    Public Sub New()
        util = New clsUtilidades()
    End Sub
#End Region

#Region "Operaciones"
    ''' <summary>
    ''' The three columns are read from the shared connection after closeConection. Only one row can
    ''' match, since the filter is on the id.
    ''' </summary>
    Public Sub getTipo_Pedido(ByVal id_tipo_pedido As Long)
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT tp.id_tipo_pedido, "
        query += "tp.des_tipo_pedido, "
        query += "tp.es_ctacte "
        query += "FROM Tipos_Pedidos AS tp "
        query += "WHERE tp.id_tipo_pedido = " & id_tipo_pedido & " "
        mdlClasesSistema.conPostgreSQL.consultas(query)

        mdlClasesSistema.conPostgreSQL.closeConection()

        v_id_tipo_pedido = util.obtenerNumeroNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("id_tipo_pedido"))
        v_des_tipo_pedido = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("des_tipo_pedido"))
        v_es_ctacte = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("es_ctacte"))
    End Sub
#End Region

#Region "Retorno de Campos"
    ''' <summary>
    ''' v_id_tipo_pedido is stored as text, so this converts it back to Long, and an empty value
    ''' throws.
    ''' </summary>
    Public Function getid_tipo_pedido() As Long
        Return v_id_tipo_pedido
    End Function
    Public Function getdes_tipo_pedido() As String
        Return v_des_tipo_pedido
    End Function
    Public Function getes_ctacte() As String
        Return v_es_ctacte
    End Function
#End Region

End Class
