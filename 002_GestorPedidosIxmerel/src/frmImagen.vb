Public Class frmImagen

    Public strNombreImagen As String = ""

End Class
