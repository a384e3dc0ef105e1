Imports BaseLib205
Imports FbLib205

Class frmUsrx

    ''' <summary>
    ''' The body is empty, so this returns 0 whatever DefDate is.
    ''' </summary>
    Function UserCheckPrcs(ByVal DefDate As Short) As Short

    End Function

End Class
