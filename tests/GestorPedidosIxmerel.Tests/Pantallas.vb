Imports System.Reflection

''' <summary>
''' Helpers for the program's tests: SQL against the test database, the main window opened as the
''' program opens it, dialogs answered from a timer so no test waits on a MessageBox, and the
''' globals of mdlSistema put back after each test.
''' </summary>
Public Module Pantallas

    Public Function Ejecutar(ByVal sql As String, ByVal ParamArray parametros() As Object) As Boolean
        Dim con As New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        con.openConection()
        Ejecutar = con.insercion(sql, parametros)
        con.closeConection()
    End Function

    ''' <summary>
    ''' The main window after its Load, with its connection timer stopped. Its Disposed handler,
    ''' which ends the process, is taken off, so the test disposes it when done. A failed start's
    ''' Retry/Cancel is answered Cancel. Forms left undisposed crash Mono's finalizer at exit.
    ''' </summary>
    Public Function AbrirMenuPrincipal() As frmMenuPrincipal
        Dim frm As New frmMenuPrincipal
        Dim fin = GetType(frmMenuPrincipal).GetMethod("frmMenuPrincipal_Disposed", BindingFlags.NonPublic Or BindingFlags.Instance)
        RemoveHandler frm.Disposed, CType([Delegate].CreateDelegate(GetType(EventHandler), frm, fin), EventHandler)
        Responder(DialogResult.Cancel, Sub() frm.Show())
        Application.DoEvents()
        frm.Reloj.Enabled = False
        Return frm
    End Function

    ''' <summary>
    ''' Runs accion while every modal window that opens (MessageBox or form) is closed with
    ''' respuesta. Returns the titles of the windows closed, in order.
    ''' </summary>
    Public Function Responder(ByVal respuesta As DialogResult, ByVal accion As Action) As List(Of String)
        Dim titulos As New List(Of String)
        Dim reloj As New Timer With {.Interval = 50}
        Dim abiertas = Application.OpenForms.Cast(Of Form).ToList
        AddHandler reloj.Tick, Sub()
                                   For Each f In Application.OpenForms.Cast(Of Form).ToList
                                       If f.Modal AndAlso Not abiertas.Contains(f) Then
                                           titulos.Add(f.Text)
                                           f.DialogResult = respuesta
                                       End If
                                   Next
                               End Sub
        reloj.Start()
        Try
            accion()
        Finally
            reloj.Stop()
            reloj.Dispose()
        End Try
        Return titulos
    End Function

    ''' <summary>The public fields of mdlSistema and the thread's culture, to put back later.</summary>
    Public Function GuardarGlobales() As Action
        Dim campos = GetType(frmMenuPrincipal).Assembly.GetType("GestorPedidosIxmerel.mdlSistema").GetFields(BindingFlags.Public Or BindingFlags.Static)
        Dim valores = campos.Select(Function(c) c.GetValue(Nothing)).ToList
        Dim cultura = Threading.Thread.CurrentThread.CurrentCulture
        Return Sub()
                   For k = 0 To campos.Length - 1
                       campos(k).SetValue(Nothing, valores(k))
                   Next
                   Threading.Thread.CurrentThread.CurrentCulture = cultura
               End Sub
    End Function

End Module
