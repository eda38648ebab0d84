Imports System

Module TXTAccess
    ''' <summary>
    ''' Receives the message, module and method name joined by single spaces.
    ''' </summary>
    Public Sub escribirLineaError(ByVal strError As String)
    End Sub
End Module
