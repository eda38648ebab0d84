''' <summary>
''' Lists the visits recorded on one date for clients whose fk_id_operario equals idVendedor,
''' joining clientes for the business name. dtFecha is formatted as yyyy-MM-dd and compared for
''' equality, so only visits whose stored date equals that day match. A new connection is opened,
''' the DataSet filled, and the connection closed.
''' </summary>
Public Class clsClientes_Visitas
    Private query As String

    ''' <summary>
    ''' Trae todos los clientes visitados por un idVendedor en una fecha
    ''' </summary>
    Public Function getClientesVisitas_DataSet(ByVal idVendedor As Long, ByVal dtFecha As Date) As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT cv.id_cliente_visita AS ""ID"", "
        query &= "cv.fk_id_cliente AS ""IDCliente"", "
        query &= "c.raz_soc_cliente AS ""Cliente"", "
        query &= "cv.fec_cliente_visita AS ""Fecha"", "
        query &= "cv.obs_cliente_visita AS ""Obs."" "
        query &= "FROM clientes_visitas AS cv,  "
        query &= "clientes AS c  "
        query &= "WHERE cv.fk_id_cliente = c.id_cliente "

        Dim strFecha As String
        strFecha = Format(dtFecha, "yyyy-MM-dd")
        query &= "AND cv.fec_cliente_visita = '" & strFecha & "' "
        query &= "AND c.fk_id_operario = " & idVendedor & " "

        getClientesVisitas_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

    End Function

End Class
