' Holds the font and colour settings last passed to SetFont and SetColor.
Imports BaseLib205

Friend Class frmPsn
    Dim Font205 As FontStrct
    Dim Color205 As ColorStrct

    Public Sub SetFont(ByVal FT As FontStrct)

        Font205 = FT

    End Sub

    Public Sub SetColor(ByVal CS As ColorStrct)

        Color205 = CS

    End Sub

End Class
