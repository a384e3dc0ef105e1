' Declares the RetCodex result codes and part of mdlMain. That part creates shared frmBLx and
' frmIni instances and holds the DbErrF and SknType settings.
Imports System
Imports System.Data.SqlClient

Imports System.Windows.Controls

Imports BaseLib205
Imports FbLib205
Imports CalcLib205
Imports CnstLib205

''' <summary>
''' Members take implicit values from 0 in order, so NoExec is 0 and NoError 1; inserting a member
''' shifts every later value.
''' </summary>
Public Enum RetCodex
    NoExec
    NoError
    Cancel
    Err_No_Error
    Err001_Empty
    Err101_System
    Err102_SendMail
    Err103_ReceiveMail
    Err301_OutputFile
    Err302_OutputFolder
    Err321_InputFile
    Err322_InputFolder
    Err901_Others
    Err999_Invalid_Password
End Enum

Partial Module mdlMain

    '最初のHHA204.VBから移行されてないフォーム 2014-04-06
    '残っているmodul及び条件コンパイルなどは以下のプロシージャを使用
    Public frmBL As New frmBLx
    Public frmIni As New frmIni

    Public DbErrF As Boolean = False '初期化プリントスーパーバージョン対応
    Public SknType As Short = 3 '銀行基本種別　2013-02-11

    '----------ＣＳＶ入出力関連ルーチンへの移動-----------------
#Region "AccInfStructから"
#Region "AccInf"   'CSV入出力から移動 2014-04-06
    '全部DB登録時に一覧として渡す様にするか、作るときにコード作成してコントロールの生成も含めてコンパイル
    'いや全部そうした方が良い、二重処理を避けて初期化時に同時に作る発想だ
    '各々のテーブルタブで作るという大発想だ

    '---科目配列関連ルーチン





    'Acc勘定科目の名称を取得 2010-05-13 入力関数の追加 2010-11-10
    Private Function GetAccRecNm(ByVal line As Short) As Short


    End Function

#End Region
#End Region


End Module
