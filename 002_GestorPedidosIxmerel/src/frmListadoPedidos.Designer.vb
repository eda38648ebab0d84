<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmListadoPedidos
    Inherits System.Windows.Forms.Form

End Class
