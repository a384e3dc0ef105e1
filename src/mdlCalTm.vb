Imports BaseLib205


''' <summary>
''' Its date and remaining-days region declares no members, so the module exposes nothing.
''' </summary>
Module mdlCalTm
#Region "日付・残日数関連コード"
    '日付を基準にした関数機能群


#End Region
End Module
