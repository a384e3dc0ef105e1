Imports System
Imports System.IO

Imports BaseLib205
Imports FbLib205
Imports CnstLib205
Imports CalcLib205



Module mdlAcc

    Public Sub AccRead(ByVal file As String, ByRef AI As AccInfStrct)

    End Sub


    '---ＤＢ処理での連動処理、次のルーチンを一般化できるか--- 2002.04.25
    '   連動処理を追加【２００２年４月】
    'このルーチンは履歴から取引レコードを作成するものでDBのテーブルとは直接対応してないので
    'この位置にある
    '作成する取引のテーブルインデックスの配列と選択用のhhaレコードを付加的に設定する必要
    'だがdataNameSelは初期設定されている事を前提にしない。SF_IndexAレコード番号とdataNameを設定すれば良い
    'ちなみにTskプログラム側の埋め込み項目で処理する問題もあるが本件への影響は無し

    Public Sub ClearLinkData()

        Dim row As Short

    End Sub

    Public Sub GetAccLinkData(ByRef T As AccTempStrct, ByVal row As Short)

    End Sub

    ''' <summary>
    ''' ELVARA is ByRef, so a ReDim inside the routine is seen by the caller.
    ''' </summary>
    Public Function AccLinkPrcs(ByVal IoDtQ As Integer, ByRef ELVARA() As ElvaraStrct) As Short

        Exit Function
    End Function


    Public Function AccNameSel2(ByVal AI As AccInfStrct, ByVal msg As String) As Short

        ' Returning the function name returns its implicit result, which stays 0 unless something
        ' assigns it.
        Return AccNameSel2
    End Function

    Public Function GetAccDspName(ByVal Acc As String) As String


        Return Nothing
    End Function


End Module
