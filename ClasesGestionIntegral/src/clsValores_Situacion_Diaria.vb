''' <summary>
''' Declares a class with no members, so it has no state or behaviour.
''' </summary>
Public Class clsValores_Situacion_Diaria

End Class
