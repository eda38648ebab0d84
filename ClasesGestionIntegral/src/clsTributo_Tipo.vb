''' <summary>
''' Empty class with only a parameterless constructor; it holds no data.
''' </summary>
Public Class clsTributo_Tipo

    Public Sub New()

    End Sub
End Class
