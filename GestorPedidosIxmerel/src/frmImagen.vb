Public Class frmImagen

    Public strNombreImagen As String = ""

    Private Sub frmImagen_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' strNombreImagen is a URL or a file path, as Grilla_SelectionChanged takes it from the
            ' grid; a row without an image keeps the empty picture.
            If strNombreImagen.Trim <> "" Then
                imagen.Load(strNombreImagen.Trim)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            escribirLineaError(ex.Message & Space(1) & Me.Name & Space(1) & "frmImagen_Load")
        End Try
    End Sub

End Class
