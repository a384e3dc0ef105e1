Public Class SplsWindow
End Class
