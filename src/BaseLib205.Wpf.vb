''' <summary>
''' The display half of BaseLib205: fonts, colours, windows and buttons.
''' </summary>
Partial Module BaseLib205
    Public Structure FontStrct
    End Structure
    Public Structure ColorStrct
    End Structure
    Public Class FontWPF
    End Class
End Module
