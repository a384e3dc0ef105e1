' Defines one temporary record structure. It holds five Short identifier fields, a DataId and
' RecData pair of Shorts, and three string fields: Data, FieldData1 and FieldData2.
Imports System
Imports Microsoft.VisualBasic
Imports BaseLib205
Imports CnstLib205

Module mdlAcc_Temp

    Public Structure TmprcStrct     'Temp_Structure　----０６４３代へ
        'テンポランデータレコードモジュール Attribute フィールド定数宣言
        Dim TableID As Short
        Dim TempRecNo As Short
        Dim TempAccCd As Short '
        '
        Dim TempTkRec As Short
        Dim TempTk_Id As Short   'Accdata.tk_dataレコードデータＩＤ
        'ElvaraStrct ----------------------------------------------
        'テンポランデータレコードモジュール Attribute フィールド定数宣言
        Dim DataId As Short
        Dim RecData As Short
        Dim Data As String
        Dim FieldData1 As String  '任意の文字情報（日付テーブルインデックス/顧客ID）,Integer.Max=２１億
        Dim FieldData2 As String  '自由文字項目
    End Structure
End Module
