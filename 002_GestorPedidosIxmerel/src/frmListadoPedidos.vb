Public Class frmListadoPedidos

End Class
