''' <summary>
''' The help half of BaseLib205: the help file shown in Windows' help viewer.
''' </summary>
Partial Module BaseLib205
    Public HelpFocusOnFlag As Boolean       'ヘルプ表示中(メイン画面が再びアクティブになるとFalse)
    Public HelpNonFocusF As Boolean         'ヘルプにフォーカスを移さない時True

    Private Const HH_CLOSE_ALL As Integer = &H12
    ''' <summary>
    ''' Declared Unicode with the HtmlHelpW entry point, so file names pass as UTF-16 strings; only
    ''' CloseHhelp calls it.
    ''' </summary>
    Private Declare Unicode Function HtmlHelp Lib "hhctrl.ocx" Alias "HtmlHelpW" (ByVal hwndCaller As IntPtr, _
        ByVal pszFile As String, ByVal uCommand As Integer, ByVal dwData As IntPtr) As IntPtr

    '----------------------------------------------------------------------------
    '       ヘルプファイルを表示する（HelpNm は 0 のみ:先頭ページから表示）
    '----------------------------------------------------------------------------
    Public Sub ShowHhelp(ByVal HelpNm As Short, ByVal HelpFileName As String)
        ' Set before the viewer opens because showing help takes focus away from the main screen;
        ' HelpNm does not choose a page here.
        HelpFocusOnFlag = True                  'ヘルプへフォーカスが移る
        System.Windows.Forms.Help.ShowHelp(Nothing, HelpFileName)
    End Sub

    '----------------------------------------------------------------------------
    '       表示中のヘルプをすべて閉じる
    '----------------------------------------------------------------------------
    Public Sub CloseHhelp()
        ' Asks the HTML Help control to close every help window it has open in this process.
        HtmlHelp(IntPtr.Zero, Nothing, HH_CLOSE_ALL, IntPtr.Zero)
    End Sub
End Module
