Imports CnstLib205
Imports BaseLib205
Imports FbLib205
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives


Class frmTBLx


    Public ItemLinkDtF As Boolean

    Sub FormInit()
    End Sub

    ''' <summary>
    ''' The body is empty, so the call always returns 0, the Short default, and ignores flag.
    ''' </summary>
    Function TableRegst(ByVal flag() As Short) As Short

    End Function

End Class
