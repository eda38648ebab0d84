' Appends timestamped lines to the configured error log and swallows every exception, so logging
' never throws to its caller.
Imports System

Public Module TXTAccess
    Public Sub escribirLineaError(ByVal strError As String)
        Try
            System.IO.File.AppendAllText(System.IO.Path.Combine(GetCarpetaErroresSistema(), GetArchivoErroresSistema()), Date.Now.ToString("yyyy-MM-dd HH:mm:ss") & Space(1) & strError & vbCrLf)
        Catch
        End Try
    End Sub
End Module
