Public Class frmCambiarContrasena

End Class
