Public Class DataGrid205Cls
End Class
