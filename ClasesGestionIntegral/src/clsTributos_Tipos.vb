''' <summary>
''' Empty class with only a parameterless constructor; it holds no data.
''' </summary>
Public Class clsTributos_Tipos

    Public Sub New()

    End Sub

End Class
