' Records and removes entries in the logs_sistema table. guardarLog_Sistema opens its own
' PostgreSQL connection and stamps the entry with the local time and an identifier for the
' workstation and Windows user. It builds an INSERT statement from the arguments, runs it, closes
' the connection and returns the success flag from insercion. eliminarLog_Sistema follows the same
' open, run, close pattern with a DELETE keyed on the entry id.
Imports System.Data.Odbc
Imports System.Security.Principal

Public Class clsLog_Sistema

    Private util As clsUtilidades
    Private MensajedeError As String
    Private query As String
    Private v_id_log_sistema As String
    Private v_fec_log_sistema As String
    Private v_tipo_log_sistema As String
    Private v_tipo_cbte_log_sistema As String
    Private v_detalle_log_sistema As String
    Private v_fk_id_tipo As String
    Private v_fk_id_operario As String
    Private v_des_operario As String

    Public Sub New()
        util = New clsUtilidades
    End Sub

    Public Function guardarLog_Sistema(ByVal strTipo As String, _
                                       ByVal strTipoCbte As String, _
                                       ByVal strDetalle As String, _
                                       ByVal IDOperario As Long, _
                                       ByVal fkIDTipo As Long, _
                                       ByVal strOrigen As String) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' The time comes from the local clock in 24-hour form, so an afternoon entry reads
        ' 14:05:09 rather than 2:05:09 PM.
        v_fec_log_sistema = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")
        Dim resultadoB As Boolean
        Dim equipo As String
        ' The machine name and account name are joined with " | " into one text value, identifying
        ' where the entry was produced.
        equipo = My.Computer.Name & " | " & WindowsIdentity.GetCurrent.Name

        query = "INSERT INTO logs_sistema "
        query &= "(fec_log_sistema, "
        query &= "tipo_log_sistema, "
        query &= "tipo_cbte_log_sistema, "
        query &= "equipo_log_sistema, "
        query &= "fk_id_operario, "
        query &= "detalle_log_sistema, "
        query &= "origen_log_sistema, "
        query &= "fk_id_tipo) "
        query &= "VALUES ('" & v_fec_log_sistema & "', "
        ' Each text value has its single quotes doubled so it stays inside its SQL literal; a
        ' detail of it's is written as 'it''s'.
        query &= "'" & Replace(strTipo, "'", "''") & "', "
        query &= "'" & Replace(strTipoCbte, "'", "''") & "', "
        query &= "'" & Replace(equipo, "'", "''") & "', "
        ' The numeric ids are appended without quotes; VB string concatenation turns each Long
        ' into its decimal digits.
        query &= IDOperario & ", "
        query &= "'" & Replace(strDetalle, "'", "''") & "', "
        query &= "'" & Replace(strOrigen, "'", "''") & "', "
        query &= fkIDTipo & ") "

        resultadoB = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return resultadoB

    End Function

    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Function eliminarLog_Sistema(ByVal id_log_sistema As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query &= "FROM logs_sistema "
        query &= "WHERE (id_log_sistema = " & id_log_sistema & ") "

        Dim resultado As Boolean
        resultado = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

        Return resultado

    End Function

End Class
