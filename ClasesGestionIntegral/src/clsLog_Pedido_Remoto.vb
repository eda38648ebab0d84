Imports ClasesConexionGestionIntegral

Public Class clsLog_Pedido_Remoto
    Private util As New clsUtilidades
    Private MensajedeError As String
    Private query As String

    ''' <summary>
    ''' dtFecha must be parseable by CDate. It is stored to the second, and the result comes
    ''' from insercion.
    ''' </summary>
    Function guardarLog(ByVal dtFecha As String, ByVal strTipo As String, ByVal IDCliente As Long) As Boolean
        'Se abre la conexion a la base
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        'Le doy el fomato a la fecha
        dtFecha = Format(CDate(dtFecha), "yyyy-MM-dd HH:mm:ss")

        'Se genera la consulta
        query = "INSERT INTO log_pedidos_remotos "
        query &= "(fec_log, "
        query &= "tipo_log, "
        query &= "fk_id_cliente) "
        query &= "VALUES ('" & dtFecha & "', "
        ' Doubling quotes keeps the type inside one literal. The numeric IDCliente goes in
        ' unquoted.
        query &= "'" & Replace(strTipo, "'", "''") & "', "
        query &= CStr(IDCliente) & ") "

        guardarLog = conPostgreSQL.insercion(query)

        conPostgreSQL.closeConection()
    End Function

End Class
