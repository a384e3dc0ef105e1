' Declares PrSetDataIn on the print form. It takes two name/value array pairs, an option number,
' message text, title, position and a column count.
Imports System.Drawing

Imports BaseLib205
Imports FbLib205
Imports CalcLib205
Imports CnstLib205


Imports System.Drawing.Printing

Friend Class frmPrx


#Region "印刷条件指定変更"
    Public Function PrSetDataIn(ByVal DinQ As Short, ByVal Dnam() As String, ByRef dt() As String, _
                                ByVal DinQ2 As Short, ByVal Dnam2() As String, ByRef dt2() As String, _
                                ByRef OptNm As Short, _
                                ByVal msg As String, ByVal ttl As String, _
                                ByVal x As Short, ByVal y As Short, _
                            ByVal ColQ As Short, Optional ByVal FsetNm As Short = 0) As Short

    End Function

#End Region
End Class
