Public Class SelWindow
End Class
