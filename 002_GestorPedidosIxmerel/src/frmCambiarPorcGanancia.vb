Public Class frmCambiarPorcGanancia

End Class
