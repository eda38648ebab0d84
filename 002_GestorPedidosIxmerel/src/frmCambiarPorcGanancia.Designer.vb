<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCambiarPorcGanancia
    Inherits System.Windows.Forms.Form

End Class
