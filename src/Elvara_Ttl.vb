Imports BaseLib205
Imports FbLib205
Imports CnstLib205

Module Elvara_Ttl
    ''' <summary>
    ''' Returns at once without using any argument, so the ByRef values come back unchanged.
    ''' </summary>
    Public Sub TotalPrint(ByRef PrTitle As String, ByRef PrUsrName As String, ByRef PPsize As Short, ByRef PrBaseX As Short, ByRef PrBaseY As Short, ByVal MaxRowQA4 As Short, ByVal MaxRowQB5 As Short)
        'とりあえず無しで
        Exit Sub

    End Sub

End Module
