Public Class frmLogin

End Class
