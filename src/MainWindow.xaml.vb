' Runs the main window of a single-user household account book, in which a DataGrid lists dated
' deposit and withdrawal rows and a balance row. Startup runs from Loaded through MainLoop
' (settings, user, account choice) and then MenuLoop, which lays out the window and loads rows
' with InDataStart. A cell edit goes through GridEditStart, which lays the txtEdit box over the
' cell and opens a calendar, pick list or number board for the column. CopyBoxToCell then checks
' the text and writes it back, and GridEditStartNext moves on through GetNextPos2. The methods
' share NowInRow/NowInCol, EditOnFlag, TbSelF, ItemInF, InOutF and PreSortF, and NonScrlF keeps
' the scroll and click handlers out of scrolling the code does itself. Menu and button actions
' first commit the open edit with InDataRegEnd and then dispatch on MenuSel in WorkSelPrcs, which
' writes the data and returns to MenuLoop(1).
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Text
Imports Microsoft.Win32


''' <summary>
'''   ひとりで家計簿 メインウインドウ処理
''' </summary>
Partial Public Class MainWindow

    '**** 表示ｼｽﾃﾑ関連 ****
    Public GridWidth As Int16 = 500
    ''' <summary>
    ''' MenuLoop clears this before it sizes the grid for a fresh start and sets it once the form
    ''' setup is done.
    ''' </summary>
    Private GridInitFlag As Boolean = False
    ''' <summary>
    ''' CopyBoxToCell returns 0 at once while this is False, so a value reaches the grid only while
    ''' txtEdit is open over a cell. GridEditStart sets it, and GridEditEnd or a refused write-back
    ''' clears it.
    ''' </summary>
    Public EditOnFlag As Boolean = False        'セルエディット中 ON/OFF

    '***** 初期情報 *****
    Public Const MainItemQ As Integer = 9
    Public MainItemName() As String
    Public MaxDataQ As Integer
    Public Const colQ As Int16 = 9              ' 列数（項目数）

    Public MainDataQ As Integer

    Dim m_table As New DataTable

    '**** 入出金関連  （TableBox関連） ****
    Dim BoxFlag As Int16                        '選択中テキストボックス種別NO
    ''' <summary>
    ''' 0 means a deposit row and 1 a withdrawal row. ListBoxOn sets it from whichever money cell is
    ''' non-zero, and BoxChange flips it. It picks the item list through BoxFlag, which SetComboBox
    ''' maps as 0/1 to cboITEM(0)/(1), 2 to cboBrkDn and 3 to cboShop.
    ''' </summary>
    Dim InOutF As Integer
    ''' <summary>
    ''' Result of SrchItemDt for the row's item name, or 0 while InOutF is negative. GetTblInfo
    ''' treats 0 as having no breakdown or shop table to register into, and the right-click delete
    ''' handlers pass it to TblDel.
    ''' </summary>
    Dim Brec As Int16
    ''' <summary>
    ''' ListBoxOn sets this to 1 when neither money cell of the row holds a non-zero value and to 0
    ''' otherwise.
    ''' </summary>
    Dim NewLineF As Int16                       '新規行入力フラグ
    Dim gbTopMgn As Int16                       '編集中のＹ座標
    Dim gbLeftMgn As Int16                      '編集中のＸ座標

    '***** テキストボックス関連　（ﾘｽﾄﾎﾞｯｸｽ関連） *****
    Public cboITEM(1) As ListBox                '項目名用ボックス
    ''' <summary>
    ''' Index 0 holds deposit item names and 1 withdrawal names, as GetTblInfo and CopyBoxToCell use
    ''' them. cboITEM is the box the value is picked from. ItemDspSub shows lstITEM for the opposite
    ''' side beside it, and a click there switches sides through lstITEM_MouseUp. FormInit binds
    ''' both arrays to the XAML boxes and tags each with its index.
    ''' </summary>
    Friend lstITEM(1) As ListBox                '項目名用リストボックス

    '***** 入出金関連 （TableBox関連）　*****
    Private BtnSetFlag As Boolean               'ボタンのセットを行う場合はTRUE
    ''' <summary>
    ''' Matches the three menu buttons that FormInit builds. The loops there and in MenuBtnOnOff use
    ''' the literal upper bound 2.
    ''' </summary>
    Const cmdMenuBtnQ As Integer = 3
    Friend cmdMenu() As Button                  ' 処理選択メニューボタン
    ''' <summary>
    ''' Matches the two tool buttons. FormInit and ToolBtnOnOff loop from 0 to 1.
    ''' </summary>
    Const cmdToolBtnQ As Integer = 2
    Friend cmdTool() As Button                  ' 入出金テーブル用ボタン
    Public Const TssDateQ As Integer = 6        ' ステータスバー中の表示用テキスト数
    ''' <summary>
    ''' StatusBarSet fills these. Even indexes hold fixed captions and odd indexes are value blocks
    ''' that it leaves empty.
    ''' </summary>
    Public TssDate(TssDateQ - 1) As TextBlock   ' ステータスバー中の表示用テキスト
    '** Box定数 **
    Private GridBottomSpace As Int16
    ''' <summary>
    ''' Side recorded in CopyBoxToCell when the item cell of a new line is confirmed. ListBoxOn
    ''' reuses it for that line's breakdown and shop cells, because their money cells are still
    ''' empty.
    ''' </summary>
    Private NewLineInOutF As Int16
    ''' <summary>
    ''' Holds a menu code such as MfilEnd, MfilSave or MhlpHelp. WorkSelPrcs dispatches on it and
    ''' resets it to 0 before it returns to the menu loop.
    ''' </summary>
    Public MenuSel As Int16                     ' 選択中　メニューNo
    Public MinWidth
    ''' <summary>
    ''' FormSet sets this to 1 while it applies the saved state and size. MainWindow_SizeChanged
    ''' returns at once while it is set, so the size it is applying is not clamped or laid out again
    ''' halfway.
    ''' </summary>
    Dim fResizeF As Int16                       ' サイズ変更中フラグ
    Public FocusF As Int16                      ' フォーカスのある位置
    '** Box View データ **
    Private btnWd As Integer
    ''' <summary>
    ''' FormSet copies btnWd and btnHt from BsBtnWidth and BsBtnHeight. Menu buttons are btnWd wide
    ''' and tool buttons 1.2 times that.
    ''' </summary>
    Private btnHt As Integer
    ''' <summary>
    ''' SetCtrlColor passes ColTbList and ColTbList2 to SetColorFromOle as the backgrounds of
    ''' lstITEM(0) and lstITEM(1). The matching cboITEM boxes copy those brushes.
    ''' </summary>
    Const ColTbList As Integer = &HE8F0FF
    Const ColTbList2 As Integer = &HF0FFE8
    Const CollblAccName0 As Integer = &H306030
    Const CollblAccName1 As Integer = &H200050

    ''' <summary>
    ''' True while a pick list belongs to the open cell. CopyBoxToCell then checks the text against
    ''' that list, may offer to register it, and records the row's side.
    ''' </summary>
    Dim TbSelF As Boolean                       'テーブルボックス選択状態中フラグ
    ''' <summary>
    ''' ListBoxOn sets this for the item column only. AllTbBoxOff and CopyBoxToCell clear it.
    ''' GetTblInfo uses it to choose the item-name table.
    ''' </summary>
    Dim ItemInF As Boolean                      '項目名設定状態中はTRUE
    Dim RegEndF As Boolean                      '強制的に現在行を登録する場合はTRUE
    ''' <summary>
    ''' CopyBoxToCell sets -1 when the item of a new line is left empty. GetNextPos2 skips the
    ''' deposit cell while this is 1.
    ''' </summary>
    Public InOutRowF As Int16                   '０＝入金、１＝出金
    ''' <summary>
    ''' InDataRegEnd sets this when the row just edited is dated before the row above it or after
    ''' the row below it. IoSort, SortCheck, ReReadIoData and DinEndPrcs clear it once InDtSort2 has
    ''' run. LineMove finds only exact dates while it is True.
    ''' </summary>
    Public PreSortF As Boolean                  ' 未ソート時TRUE
    Dim InOutBoxF As Int16                      ' 入金/出金行入力後 Box初期表示種別
    Dim MxBrkDn As String                       ' 内訳テーブル中最大値
    '** Focus つなぎ **
    Private FocusCtrl As Control
    ''' <summary>
    ''' KpFocus stores a control in FocusCtrl (the breakdown and shop boxes do this on GotFocus).
    ''' FocusStat copies FocusCtrl into KpFocusCtrl before a dialog and copies it back, then
    ''' refocuses it, afterwards.
    ''' </summary>
    Private KpFocusCtrl As Control              ' 一時フォーカス保管場所
    ''' <summary>
    ''' Raised around scrolling and resizing that the code performs itself. GridScroll_ScrollChanged
    ''' ignores scroll events while it is True, and Dgrid_PreviewMouseLeftButtonUp lets one click
    ''' pass by clearing it. ReReadIoData saves and restores it so a caller's setting survives the
    ''' reload.
    ''' </summary>
    Public NonScrlF As Boolean
    '** 選択オブジェクト **
    Dim NowInRow As Integer = -1
    ''' <summary>
    ''' NowInRow and NowInCol are the grid row and column of the cell being edited, -1 before any
    ''' edit. GridEditStart and LineMove set them. CopyBoxToCell, DateRegEnd, GridEditStartNext and
    ''' InDataRegEnd read them.
    ''' </summary>
    Dim NowInCol As Integer = -1

    Public MenuQ As Int16                       'ボタン数

    '// メニュー名
    Dim MenuName() As String

    'フォーム座標・大きさ・内容サイズ関連
    Public GridDispLineQ As Integer = -1

    ' *** 文字セット・色セット関連 ***
    Public MainZoomRatio As Double = 1
    ''' <summary>
    ''' SetCtrlFont and SetCtrlColor fill these from the library defaults the first time they find
    ''' them uninitialised.
    ''' </summary>
    Dim Font205 As BaseLib205.FontStrct
    Dim Color205 As BaseLib205.ColorStrct

    '*** フォーム追加・削除用 ***
    Dim NormalEndF As Boolean = False           ' FORMをUNLOADする前にTRUE
    Dim GridFirstOnFlag As Boolean = True       ' フォーム表示後データグリッド初回表示処理は、TRUE

    '*** フォーム参照用 ***
    Dim ReCallQ As Int16 = 0
    Private ItemScrlF As Boolean = False
    Private DateChangeF As Boolean = False
    ''' <summary>
    ''' CalendarOn raises this around its own SelectedDate assignment, so
    ''' dCalendar_SelectedDatesChanged does not take that as a date picked by the user.
    ''' </summary>
    Private NonClndrF As Boolean = False        'CalendarのSelectedDate再セットはTrue

    ''' <summary>
    ''' Routed command owned by this window. OpenCommand_Executed handles it by showing an open-file
    ''' dialog.
    ''' </summary>
    Public Shared ReadOnly OpenCommand As ICommand = New RoutedCommand("OpenCommand", GetType(MainWindow))

#Region "***** フォーム処理 ******"

    ''' <summary>
    ''' Only builds the XAML controls. The rest of setup waits for Loaded, where MainLoop(0) runs.
    ''' </summary>
    Public Sub New()
        ' この呼び出しはデザイナーで必要です。
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Any activation clears HelpFocusOnFlag, and clearing it ends the DoEvents wait loop that
    ''' WorkSelPrcs runs while help is shown.
    ''' </summary>
    Private Sub MainWindow_Activated(sender As Object, e As System.EventArgs) Handles Me.Activated
        Activate()
        If HelpFocusOnFlag = True Then
            HelpFocusOnFlag = False
        End If
    End Sub

    ' フォームがロードされた時
    Private Sub MainWindow_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        ' Stored in frmMain so that CalendarOn, SelBoxOn and AllEndPrcs can reach this window
        ' through it.
        frmMain = Me

        ' Loaded can fire more than once. The static flag limits MainLoop(0) to the first time.
        Static FirstC As Boolean = False

        Try
            If FirstC Then
                Exit Sub
            End If
            FirstC = True  '// 最初のＣＡＬＬ時のみ
            MainLoop(0)
        Catch ex As Exception
            ' Any exception that escapes startup shows the routine name and ends the process
            ' through AllEndPrcs, which finishes with Environment.Exit.
            ErrTrapPrcs("fM.Load")
            AllEndPrcs()
        End Try
    End Sub

    Private Sub MainWindow_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' NormalEndF is False from its declaration, so this confirmation runs on a close unless
        ' another path has set it. MsgYesNo returns 0 for the confirming answer in every use in
        ' this file, so any other value cancels the close.
        If NormalEndF = False Then
            ' 通常の終了手順と異なる場合
            If frmMsg.MsgYesNo("プログラムを終了してもよろしいですか。", "終了確認", Nothing, 0, 0, 0) <> 0 Then
                e.Cancel = True
                Exit Sub
            End If
        End If
        ' The entries are committed and written as the exit menu does. An edit that is refused
        ' keeps the window open.
        If InDataRegEnd(2) <> 0 Then
            e.Cancel = True
            Exit Sub
        End If
        ' After the commit, InDataEnd writes the rows, help is closed and AllEndPrcs ends the
        ' process. The Closing event therefore does not hand control back to the normal close
        ' path.
        InDataEnd(ElvaraInf)
        CloseHhelp()
        AllEndPrcs()
    End Sub

    ''' <summary>
    '''   開始処理
    ''' </summary>
    ''' <remarks>
    ''' ⇒　初期化 ⇒　各種設定 ⇒　アカウント選択 ⇒　入出金処理実行
    ''' </remarks>
    Public Sub MainLoop(ByVal flag As Int16)

        ' // flag = 0 ：通常の起動
        ' //      = 1 ：再起動
        ' //      = 2 ：アカウント変更

        Dim result As Int16

        ' flag 0 runs everything: control setup, InitialPrcs, reading the user and account choice.
        ' flag 1 starts from reading the user, and flag 2 only redoes account choice. A startup
        ' failure calls AllEndPrcs(1), which skips writing the settings because they were never
        ' fully loaded.
        Try
            '***** 初期処理準備 *****
            If flag = 0 Then
                InitialControlSet(IT)
                If InitialPrcs(Me) < 0 Then
                    frmSplash.SplashOff()
                    AllEndPrcs(1)
                    Exit Sub
                End If
            End If

            '***** 利用者情報読み込み関連 *****
            If flag <= 1 Then
                ' When UserPrcs fails on a restart (flag 1), the settings are already valid, so
                ' the normal AllEndPrcs writes them back.
                If UserPrcs() < 0 Then
                    frmSplash.SplashOff()
                    If flag = 0 Then
                        AllEndPrcs(1)
                    Else
                        AllEndPrcs()
                    End If
                    Exit Sub
                End If
                SetSubFormSize(IT)
            End If
            ' Runs for every flag, after the user data is read, so controls reflect that user's
            ' settings. FormInit must run before FormSet(0), because BoxSet and AllTbBoxOff use
            ' the cboITEM and lstITEM arrays it fills.
            InitialControlSet(IT)
            If flag = 0 Then
                FormInit(True, False)
            End If

            '***** アカウント選択等 *****
            Do
                ' AccPrcs repeats while it returns 1. A negative result ends the program, and any
                ' other value goes on to the data screen.
                result = AccPrcs(Me)
                If result < 0 Then
                    frmSplash.SplashOff()
                    AllEndPrcs()
                    Exit Sub
                End If
            Loop While result = 1

            '***** 入出金データ入力準備処理 *****
            MenuLoop(0)

        Catch ex As Exception
            ErrTrapPrcs("StPrcs:" & Err.Description)
            AllEndPrcs()
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' メニューのLoop
    ''' </summary>
    ''' <param name="flag">flag=0:初期設定 ,  1:入力・更新処理</param>
    Public Sub MenuLoop(ByVal flag As Int16)
        ' flag 0 hides the window, restores its saved state, sets how many rows the grid holds and
        ' builds the form. flag 1 only enables the grid again if a menu action disabled it. Both
        ' paths then load rows with InDataStart.
        Dim result As Int16

        With Me
            If flag = 0 Then
                .Visibility = Visibility.Hidden
                ' IT.Wstat holds a WindowState value.
                If IT.Wstat = WindowState.Maximized Then
                    .WindowState = WindowState.Maximized
                Else
                    .WindowState = WindowState.Normal
                End If
                GridInitFlag = False
                InDtFormSet(IT.MaxOnDataQ)    ' 画面に表示する入出金データ件数を設定
                MenuInit()
                MainFormOn(True)
            Else
                If .dGrid.IsEnabled = False Then
                    MainFormOn(False)
                End If
            End If
            GridInitFlag = True

            '***** 新しい Grid 用データ読込み *****
            result = InDataStart(ElvaraInf)
            ' When the data cannot be loaded, a non-zero AccNm is reset to 0 and MainLoop(2) goes
            ' back to account choice. With AccNm already 0 the program ends.
            If result < 0 Then
                ' 「家計簿データ」ファイルが見つかりません。
                If AccNm <> 0 Then
                    AccNm = 0
                    MainLoop(2)        '   Start Menuに戻る
                Else
                    AllEndPrcs()
                End If
            Else
                ' The window is shown only after the rows have loaded. DoEvents lets it draw
                ' before the splash is removed.
                .Show()
                System.Windows.Forms.Application.DoEvents()
                frmSplash.SplashOff()
            End If
        End With
    End Sub

    ''' <summary>
    ''' フォームの表示
    ''' </summary>
    Public Sub MainFormOn(ByVal InitFlag As Boolean)
        ' With InitFlag True the title gets Version and, when set, PsnName in parentheses, and
        ' FormSet(0) does the full layout. A maximized window then has its grid fitted to the
        ' canvas.
        With Me
            '***** フォーム 初期設定 *****
            If InitFlag = True Then
                .Title = "ひとりで家計簿ｆ " + Version
                If PsnName <> "" Then
                    .Title = .Title + " ( " + PsnName + " ) "
                End If
                .FormSet(0)
            End If

            '***** フォーム 最大化設定 *****
            If .WindowState = WindowState.Maximized Then
                ResizeSet(2)
            End If

            ' 入出力フォームをアクティブにする
            .dGrid.IsEnabled = True
        End With
    End Sub

    ''' <summary>
    ''' 保管/復帰/開始日/説明処理
    ''' </summary>
    ''' <remarks>処理後 MenuLoop へ</remarks>
    Private Sub WorkSelPrcs()
        ' Handles the file and help codes held in MenuSel. SaveFormInfo and InDataEnd first store
        ' the window state and write the rows, and a failed write goes back to account choice or
        ' ends the program. Exit ends the program, and a successful restore restarts it. The other
        ' codes come back to re-enable all buttons, clear MenuSel and reload the grid through
        ' MenuLoop(1).
        Dim Pos As Int16
        Dim FrNm As Int16
        Dim result As Int16
        Dim PrgrstFolder(10) As Int16       ' 保管／復帰フォルダ配列エリア
        Dim FlNmEx As String = ""           ' 保管／復帰処理ガイダンス表示用

        ' *** 既存データの強制上書き保存 ***
        If MenuSel = MfilEnd Then
            frmMsg.MsgOn("終了処理中...", "終了")
        End If
        SaveFormInfo()
        result = InDataEnd(ElvaraInf)  ' 入力データをファイルに記録
        If result < 0 Then
            If AccNm <> 0 Then
                AccNm = 0
                MainLoop(2)        '   Start Menuに戻る
            Else
                AllEndPrcs()
            End If
        Else
            With Me
                .dGrid.IsEnabled = False

                ' MfilEnd ends here through AllEndPrcs, after the data write above has succeeded.
                If .MenuSel = MfilEnd Then
                    AllEndPrcs()
                Else
                    Select Case .MenuSel
                        Case MfilSave
                            '***** 入出金データファイルを指定保管 *****
                            FrNm = 1    ' 保管
                            ' AllFileCopy runs only when SelectCopyData returns 0. Pos and FlNmEx
                            ' go from the selection step to the copy. FrNm 1 means store and 2
                            ' means restore.
                            result = SelectCopyData(FrNm, Pos, FlNmEx)
                            If result = 0 Then result = AllFileCopy(FrNm, Pos, FlNmEx, PsnName)

                        Case MfilLoad
                            '***** 保管データの復帰 *****
                            FrNm = 2    ' 復帰
                            result = SelectCopyData(FrNm, Pos, FlNmEx)
                            If result = 0 Then
                                result = AllFileCopy(FrNm, Pos, FlNmEx, PsnName)
                                If result = 0 Then
                                    ' AllEndPrcs(10) shows the restart message, saves the settings
                                    ' and restarts the application, so the restored files are read
                                    ' by a fresh instance.
                                    AllEndPrcs(10)      ' 復帰後は再起動
                                    Exit Sub
                                End If
                            End If

                        Case MfilReStart
                            '*** 開始日付の変更処理 *****
                            result = InDtRestart(ElvaraInf)
                            If result <> 0 Then
                                AllEndPrcs()
                                Exit Sub
                            End If

                        Case MhlpHelp
                            '*** 説明画面を表示する *****
                            FocusStat(0)

                            ' FocusStat(0) has saved the focus. The loop below pumps messages
                            ' while HelpFocusOnFlag stays True, and MainWindow_Activated clears it
                            ' when this window is activated again. FocusStat(2) then restores the
                            ' saved focus.
                            ShowHhelp(0, HelpFile) '//  HELP を表示する
                            HelpNonFocusF = False
                            If HelpNonFocusF = False Then
                                ' Hhelpがフォーカス中
                                Do While HelpFocusOnFlag = True
                                    System.Windows.Forms.Application.DoEvents()
                                Loop
                            End If
                            FocusStat(2)
                    End Select

                    ' *** ボタンを全て使用可能にする ***
                    ToolBtnOnOff(True, -1)
                    MenuBtnOnOff(True, -1)
                    .MenuSel = 0

                    MenuLoop(1)
                End If
            End With
        End If

    End Sub

    ''' <summary>
    ''' 最後の終了処理
    ''' </summary>
    Private Sub AllEndPrcs(Optional ByVal flag As Int16 = 0)
        ' flag = 0:Close機能での通常終了処理
        ' flag = 1:IT内容更新なし
        ' flag = 10:復帰後の再起動
        Dim result As Int16

        ' flag 1 skips saving settings and closing the sub-windows; MainLoop uses it when startup
        ' failed. flag 10 shows the restart message and restarts. Every path, including the
        ' exception path, ends with Environment.Exit, so code placed after a call to this routine
        ' does not run.
        Try

            If flag <> 1 Then
                If flag = 10 Then
                    frmMsg.MsgOn("再起動処理中...", "再起動")
                Else
                    frmMsg.MsgOn("終了処理中...", "終了")
                End If
                SaveFormInfo()
                GetSubFormSize(IT)
                ' InitWrite writes IT to InitFile, including the geometry stored by SaveFormInfo
                ' and the sub-form sizes read by GetSubFormSize just before it.
                result = InitWrite(InitFile, IT)   ' 初期情報 再書込み
                frmSelect.Close()
                frmSelect = Nothing
                frmDin.Close()
                frmDin = Nothing
                frmNumBd.Close()
                frmNumBd = Nothing
                frmSplash = Nothing
                Grid205 = Nothing
                frmMain = Nothing
                frmMsg.MsgOff()
                frmMsg.Close()
                frmMsg = Nothing
            End If
            Beep()
            ' Application.Restart launches a new instance, and Environment.Exit right after ends
            ' this one.
            If flag = 10 Then System.Windows.Forms.Application.Restart()
            Environment.Exit(0)
        Catch ex As Exception
            ErrTrapPrcs("AePrcs")
            Environment.Exit(-1)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' フォームの最終状態（位置/表示状態）をIT構造体に保存する
    ''' </summary>
    Private Sub SaveFormInfo()
        ' Position and size are stored only while the window is Normal, so a maximized or
        ' minimized window keeps its last normal geometry for the next start.
        If Me.WindowState = WindowState.Normal Then
            ' フォーム座標・大きさ情報
            IT.FormPosX(0) = CInt(Me.Left)               ' ｱﾌﾟﾘｹｰｼｮﾝ表示位置　横
            IT.FormPosY(0) = CInt(Me.Top)                ' ｱﾌﾟﾘｹｰｼｮﾝ表示位置　縦
            IT.FormWidth(0) = CInt(Me.Width)             ' ｱﾌﾟﾘｹｰｼｮﾝ大きさ　横
            IT.FormHeight(0) = CInt(Me.Height)           ' ｱﾌﾟﾘｹｰｼｮﾝ大きさ　縦
        End If
        IT.Wstat = CShort(Me.WindowState)
        IT.MainZoomRatio = Me.MainZoomRatio
    End Sub

    ''' <summary>
    ''' 入出金画面の終了確認
    ''' </summary>
    ''' <param name="flag">0:終了メニュー,1:自動終了</param>
    Private Function DinEndPrcs(ByVal flag As Integer) As Integer
        ' Returns 0 when ending may go on. Unsorted data first offers a sort, and declining it
        ' counts as a cancel. flag other than 0 asks a plain confirmation, and flag 0 with sorted
        ' data goes on without asking. On a cancel the grid, all buttons and the saved focus are
        ' restored.
        Dim Finish As Integer

        ' *** 現在行が入力中の場合の最終処理 ***
        FocusStat(1)

        dGrid.IsEnabled = False

        '***** ボタンの操作 *****
        ToolBtnOnOff(False, -1) ' 入出力データエディットボタン無効
        MenuBtnOnOff(False, -1) ' メニュー機能ボタン無効
        MenuBtnOnOff(True, 4)

        If PreSortF = True Then
            Finish = frmMsg.MsgYesNo("日付順に並び替えてから終了します。" & vbCrLf &
                                         "よろしいですか？", "終了", Nothing, 0, 0, 0)
            If Finish = 0 Then
                ' The rows are sorted before ending, and InDtChngF marks them changed so the
                ' sorted order gets written.
                InDtSort2(dGrid, NowDtQ)
                InDtChngF = True
                PreSortF = False
            End If
        ElseIf flag <> 0 Then
            Finish = frmMsg.MsgYesNo("家計簿プログラムを終了します。" & vbCrLf & "よろしいですか？", "終了", Nothing, 0, 0, 0)
        Else
            Finish = 0
        End If

        If Finish <> 0 Then
            '***** 終了キャンセル時の処理 *****
            dGrid.IsEnabled = True
            ToolBtnOnOff(True, -1)
            MenuBtnOnOff(True, -1)
            FocusStat(2)
        End If
        DinEndPrcs = Finish
    End Function

    ''' <summary>
    ''' エラー時の最終処理
    ''' </summary>
    Private Sub ErrTrapPrcs(ByVal ErrPrcName As String)
        ' Only shows the error; the callers end the program themselves afterwards.
        Dim BtnMsg As String

        BtnMsg = "深刻なエラー発生によりプログラムを終了します。" & Chr(13) & Chr(10) & "(" & ErrPrcName & ")"
        MsgBox(BtnMsg, MsgBoxStyle.Exclamation)

    End Sub

    Private Sub MainWindow_SizeChanged(sender As Object, e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged

        ' Skipped while FormSet applies the saved size (fResizeF), and while the window is hidden
        ' or minimized.
        If fResizeF <> 0 Then
            Exit Sub
        End If
        With Me
            If .Visibility = Visibility.Hidden Or .WindowState = WindowState.Minimized Then
                Exit Sub
            End If
            ' Only a Normal window is held between MinFormWidth/MinFormHeight and
            ' MaxFormWidth/MaxFormHeight.
            If .WindowState = WindowState.Normal Then
                If .Width > MaxFormWidth Then
                    .Width = MaxFormWidth
                End If
                If .Width < MinFormWidth Then
                    .Width = MinFormWidth
                End If
                If .Height > MaxFormHeight Then
                    .Height = MaxFormHeight
                End If
                If .Height < MinFormHeight Then
                    .Height = MinFormHeight
                End If
            End If

            ' After any accepted resize the grid is fitted again. GridDispLineQ is set to -1 so
            ' the count of visible rows is worked out again when it is next needed.
            ResizeSet(2)
            GridDispLineQ = -1
        End With
    End Sub

#End Region

#Region "***** Control サイズ関連 *****"

    ''' <summary>
    '''  現在のフォーカス位置を記録する
    ''' </summary>
    ''' <param name="flag"></param>
    ''' <remarks>
    '''   flag = 0:保存  1:現在ｾﾙが入力中の場合
    '''   flag = 2:KpFocusCtrl → FocusCtrl に復帰
    ''' </remarks>
    Private Sub FocusStat(ByVal flag As Int16)
        ' flag 1 first lets pending input finish and, while InBoxOnlyF is set, restarts editing on
        ' the current line so an open cell edit is committed. flags 0 and 1 then save FocusCtrl
        ' into KpFocusCtrl, and flag 2 restores it, makes it visible and focuses it. The Try
        ' swallows errors such as no control having been saved.
        If flag = 1 Then
            System.Windows.Forms.Application.DoEvents()
            If InBoxOnlyF = True Then
                ' ※ セル内編集中の場合
                RetNowLine(dGrid)
            End If
            System.Windows.Forms.Application.DoEvents()
        End If
        Try
            If flag < 2 Then
                KpFocusCtrl = FocusCtrl
            Else
                FocusCtrl = KpFocusCtrl
                FocusCtrl.Visibility = Visibility.Visible
                FocusCtrl.Focus()
            End If
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region "***** 初期の表示状態セット関連 ***** "

    ''' <summary>
    ''' Menuの関連セット
    ''' </summary>
    Public Sub MenuOn()
    End Sub

    ''' <summary>
    '''　Menuの関連設定を停止する
    ''' </summary>
    Public Sub MenuOff()

    End Sub

    ''' <summary>
    '''　ToolBarのボタン Enabled 変更
    ''' </summary>
    Public Sub ToolBtnOnOff(ByVal OnFlag As Boolean, ByVal Index As Int16)
        ' An Index below 0 applies OnFlag to both tool buttons, 0 or 1 to that button alone, and
        ' any other Index changes none.
        Dim i As Int16

        For i = 0 To 1
            If Index < 0 Or Index = i Then
                cmdTool(i).IsEnabled = OnFlag
            End If
        Next

    End Sub

    ''' <summary>
    ''' メニューボタンの ON/OFF
    ''' </summary>
    Public Sub MenuBtnOnOff(ByVal OnFlag As Boolean, ByVal Index As Int16)
        ' An Index below 0 applies OnFlag to all three menu buttons, 0 to 2 to that button alone,
        ' and any other Index changes none.
        Dim i As Int16

        For i = 0 To 2
            If Index < 0 Or Index = i Then
                cmdMenu(i).IsEnabled = OnFlag
            End If
        Next

    End Sub

    ''' <summary>
    ''' ボタンバーのサイズを決め・定位置に移動する。
    ''' </summary>
    Private Sub ToolBtnSet(ByVal BtnInt As Integer)
        ' Tool buttons are 1.2 times btnWd wide, so btnWd 60 gives 72. Each button after the first
        ' is placed at the Canvas.Right value read from the one before, and picTool takes the
        ' second button's Canvas.Right as its width.
        Dim toolBtnWd As Int16 = CShort(btnWd * 1.2)
        Dim Index As Int16

        For Index = 0 To 1
            With cmdTool(Index)
                SetValue(Canvas.TopProperty, 0.0)
                .Width = toolBtnWd
                If Index = 0 Then
                    .SetValue(Canvas.LeftProperty, 0.0)
                Else
                    .SetValue(Canvas.LeftProperty, cmdTool(Index - 1).GetValue(Canvas.RightProperty))
                End If
                .Height = btnHt
            End With
        Next
        With picTool
            .Width = CDbl(cmdTool(1).GetValue(Canvas.RightProperty))
            .Height = btnHt
        End With
    End Sub

    ''' <summary>
    ''' メニューボタンのサイズを設定する。
    ''' </summary>
    Private Sub MenuBtnSet(ByVal BtnInt As Integer)
        ' Sets only the size of the three menu buttons and the height of their bar; no position is
        ' set here.
        Dim menuBtnWd As Int16 = CShort(btnWd)
        Dim Index As Int16

        BtnInt = 3 - 1
        For Index = 0 To 2
            With cmdMenu(Index)
                .Width = menuBtnWd
                .Height = btnHt
            End With
        Next
        With picMenu
            .Height = btnHt
        End With
    End Sub

    ''' <summary>
    ''' 入出金初期画面 / 説明画面・・・ボタンの表示・位置
    ''' </summary>
    Private Sub DiaryBtnSet(ByVal BtnInt As Integer)
    End Sub

    ''' <summary>
    ''' アカウントラベルの設定
    ''' </summary>
    Private Sub AccSelSet(ByVal Picint As Integer)
    End Sub

#End Region

#Region "***** Keyboard Event・メニュー関連 ****"

    Private Sub MainWindow_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
    End Sub

    Private Sub MenuInit()

    End Sub

    ''' <summary>
    ''' サブメニューの項目数・項目名をセットする
    ''' </summary>
    Private Sub SubMenuSet(ByRef SubMenuQ As Int16, ByRef mainMenuNm As Integer, ByRef mainMenuItem As MenuItem,
                           ByRef Sname() As String, ByRef Scut() As String)
        ' Builds one menu's items from Sname and Scut. "-" becomes a separator and any other entry
        ' a MenuItem wired to the click handler for mainMenuNm 0 to 4. Each Tag is the entry's
        ' position in Sname, separators included, and the click handlers turn it into a menu code.
        ' Removing each handler before adding it keeps it from being attached twice.
        Dim i As Int16
        Dim SMenu(SubMenuQ - 1) As MenuItem

        For i = 0 To SubMenuQ - 1
            If Sname(i) = "-" Then
                mainMenuItem.Items.Add(New Separator())
            Else
                SMenu(i) = New MenuItem
                With SMenu(i)
                    .Header = Sname(i)
                    .InputGestureText = Scut(i)
                    .Tag = i
                    Select Case mainMenuNm
                        Case 0 '　処理選択
                            RemoveHandler .Click, AddressOf SubMenu1Ary_Click
                            AddHandler .Click, AddressOf SubMenu1Ary_Click
                        Case 1 '　編集
                            RemoveHandler .Click, AddressOf SubMenu2Ary_Click
                            AddHandler .Click, AddressOf SubMenu2Ary_Click
                        Case 2 '　ファイル
                            RemoveHandler .Click, AddressOf SubMenu3Ary_Click
                            AddHandler .Click, AddressOf SubMenu3Ary_Click
                        Case 3 '　オプション（機能設定）
                            RemoveHandler .Click, AddressOf SubMenu4Ary_Click
                            AddHandler .Click, AddressOf SubMenu4Ary_Click
                        Case 4 '  ヘルプ
                            RemoveHandler .Click, AddressOf SubMenu5Ary_Click
                            AddHandler .Click, AddressOf SubMenu5Ary_Click
                    End Select
                End With
                mainMenuItem.Items.Add(SMenu(i))
            End If
        Next

    End Sub

    Private Sub MenuAry_Click(sender As Object, e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' 処理選択
    ''' </summary>
    Private Sub SubMenu1Ary_Click(sender As Object, ByVal ea As System.EventArgs)
        Dim MenuNo As Int16
        Dim Finish As Int16

        ' Codes step by 100 per 1-based item position, so tag 2 gives Menu1 + 300. The Select
        ' below compares the result with the Mfil constants.
        MenuNo = Menu1 + (sender.tag + 1) * 100

        Select Case MenuNo
            ' Saving in place commits the open edit and writes the data without leaving the grid.
            ' FocusStat(1) first commits any in-cell edit on the current line.
            Case MfilSaveIo
                ' 前のフォーカス位置を復帰させる
                FocusStat(1)
                ' 現在情報を記録
                Finish = InDataRegEnd(2)
                If Finish = 0 Then Finish = ElvaraNowSave(1)

                Beep()

                FocusStat(2)
                Exit Sub

            ' Codes that WorkSelPrcs handles first commit pending edits. If the commit is refused,
            ' MenuSel is left unchanged and nothing runs.
            Case MfilSave, MfilLoad, MfilReStart
                Finish = InDataRegEnd(2)
                If Finish <> 0 Then
                    Exit Sub
                End If

            Case MfilEnd
                Finish = InDataRegEnd(2)
                If Finish <> 0 Then
                    Exit Sub
                End If
        End Select

        MenuSel = MenuNo
        WorkSelPrcs()
    End Sub

    Private Sub SubMenu2Ary_Click(sender As Object, ByVal ea As System.EventArgs)
        Dim MenuNo As Int16
        Dim Finish As Int16
        ' The focused element is captured before FocusStat runs, so cut, copy and paste act on the
        ' control that was focused when the menu was clicked.
        Dim focusObj As Object = FocusManager.GetFocusedElement(Me)

        ' Edit codes step by 10 per 1-based position, so tag 0 gives Menu2 + 10.
        MenuNo = Menu2 + (sender.tag + 1) * 10

        FocusStat(0)

        Select Case MenuNo
            Case MedCut      '　切り取り
                BaseLib205.EditCut(focusObj, 0)

            Case MedCopy     '  コピー
                BaseLib205.EditCopy(focusObj, 0)

            Case MedPaste    '  貼付け
                BaseLib205.EditPaste(focusObj, 0)

            ' The row operations call FocusStat(1) first, so an open cell edit is committed before
            ' rows are sorted, deleted, inserted or moved. FocusStat(2) after the Select restores
            ' the saved focus for every choice.
            Case MedSort     '　並び替え
                FocusStat(1)
                IoSort()

            Case MedDelete   '  行削除
                FocusStat(1)
                IoDelete()

            Case MedInSert   '  行挿入
                FocusStat(1)
                IoInsert()

            Case MedMove     '  移動
                FocusStat(1)
                IoMove()

            Case MedSaveIo   '   強制保存
                FocusStat(1)
                Finish = InDataRegEnd(2)
                If Finish = 0 Then Finish = ElvaraNowSave(1)
                Beep()

        End Select
        FocusStat(2)
    End Sub

    ''' <summary>
    ''' データの保管 / 復帰
    ''' </summary>
    Private Sub SubMenu3Ary_Click(sender As Object, ByVal ea As System.EventArgs)
        ' Any open edit is committed first. A refused value leaves the window as it is and runs no
        ' file action.
        Dim Finish As Int16

        ' 編集中状態の強制終了
        Finish = InDataRegEnd(2)
        If Finish <> 0 Then Exit Sub

        ' Codes are Menu3 plus 100 per 1-based item position, as in SubMenu1Ary_Click.
        MenuSel = Menu3 + (sender.tag + 1) * 100

        WorkSelPrcs()
    End Sub

    ''' <summary>
    ''' Works like SubMenu3Ary_Click, with codes based on Menu4.
    ''' </summary>
    Private Sub SubMenu4Ary_Click(sender As Object, ByVal ea As System.EventArgs)
        Dim Finish As Int16

        Finish = InDataRegEnd(2)
        If Finish <> 0 Then Exit Sub

        MenuSel = Menu4 + (sender.tag + 1) * 100

        WorkSelPrcs()
    End Sub

    ''' <summary>
    ''' ヘルプ
    ''' </summary>
    Private Sub SubMenu5Ary_Click(sender As Object, ByVal ea As System.EventArgs)
        ' Help codes go straight to WorkSelPrcs without committing the open edit, because that
        ' routine writes the data itself.
        MenuSel = Menu5 + (sender.tag + 1) * 100

        WorkSelPrcs()
    End Sub

    ''' <summary>
    ''' Menuボタン,Toolbarボタンのサイズ・位置等の標準値設定
    ''' </summary>
    Public Sub FormInit(ByVal BtnFlag As Boolean, ByVal TlbFlag As Boolean)
        ' With BtnFlag True this builds the three menu buttons and two tool buttons, with
        ' captions, tooltips and click handlers, and adds them to their bars. With BtnFlag False
        ' both bars are hidden. In both cases the zoom buttons are set up and the item boxes are
        ' put into their arrays with their handlers.
        Dim newImage As System.Windows.Media.Imaging.BitmapImage = Nothing
        Dim BtnCap As String = Nothing
        Dim Index As Int16

        ' *** Menuボタン/ Toolbarボタンのキャプション等の設定 ***
        If BtnFlag = True Then
            ReDim cmdMenu(2)
            For Index = 0 To 2
                cmdMenu(Index) = New Button
                With cmdMenu(Index)
                    ' ｸﾘｯｸ時実行対象コントロールに登録
                    RemoveHandler .Click, AddressOf cmdMenu_Click
                    AddHandler .Click, AddressOf cmdMenu_Click

                    .Tag = Index
                    ' Captions are assigned only when IT.FkeySelF is 0. Otherwise BtnCap stays
                    ' Nothing, and SetWtopButton gets only the FkeySelF mode for these buttons.
                    If IT.FkeySelF = 0 Then
                        Select Case Index
                            Case 0 : BtnCap = "説明"
                            Case 1 : BtnCap = "ﾌｧｲﾙ"
                            Case 2 : BtnCap = "終了"
                        End Select
                    End If
                End With
                BaseLib205.SetWtopButton(cmdMenu(Index), newImage, BtnCap, IT.FkeySelF, 0, 1)

                '  tooltip表示
                Select Case Index
                    Case 0 : SetToolTip(cmdMenu(Index), "説明画面(ヘルプ)を表示します")
                    Case 1 : SetToolTip(cmdMenu(Index), "ファイルの保存・復帰、開始日付変更")
                    Case 2 : SetToolTip(cmdMenu(Index), "「ひとりで家計簿」を終了します")
                End Select
            Next
            ' Buttons are added in reverse index order, so the last menu button becomes the first
            ' child of picMenu. The tool buttons below are added the same way.
            For Index = 2 To 0 Step -1
                picMenu.Children.Add(cmdMenu(Index))
            Next
            picMenu.Visibility = Visibility.Visible

            ReDim cmdTool(1)
            For Index = 0 To 1
                cmdTool(Index) = New Button
                With cmdTool(Index)
                    ' ｸﾘｯｸ時実行対象コントロールに登録
                    RemoveHandler .Click, AddressOf cmdTool_Click
                    AddHandler .Click, AddressOf cmdTool_Click

                    .Tag = Index
                    If IT.FkeySelF = 0 Then
                        Select Case Index
                            Case 0 : BtnCap = "入力中止"
                            Case 1 : BtnCap = "ﾃﾞｰﾀ編集"
                        End Select
                    End If
                End With
                BaseLib205.SetWtopButton(cmdTool(Index), newImage, BtnCap, IT.FkeySelF, 0, 1)

                Select Case Index
                    Case 0 : SetToolTip(cmdTool(Index), "入力中の作業をキャンセルします")
                    Case 1 : SetToolTip(cmdTool(Index), "行データの削除・移動・挿入等")
                End Select
            Next
            For Index = 1 To 0 Step -1
                picTool.Children.Add(cmdTool(Index))
            Next
            picTool.Visibility = Visibility.Visible
        Else
            picMenu.Visibility = Visibility.Hidden
            picTool.Visibility = Visibility.Hidden
        End If

        BtnCap = "拡大"
        BaseLib205.SetWtopButton(cmdZoomIn, newImage, BtnCap, IT.FkeySelF, 1, 1)
        SetToolTip(cmdZoomIn, "表示内容を拡大します")
        BtnCap = "縮小"
        BaseLib205.SetWtopButton(cmdZoomOut, newImage, BtnCap, IT.FkeySelF, 1, 1)
        SetToolTip(cmdZoomOut, "表示内容を縮小します")

        ' The XAML boxes cboITEM_0 and cboITEM_1 go into the array, each tagged with its index.
        ' The right-click and mouse handlers read that tag as the deposit or withdrawal list
        ' number. Removing each handler before adding it keeps repeated FormInit calls from
        ' attaching handlers twice.
        cboITEM(0) = cboITEM_0
        cboITEM(1) = cboITEM_1
        For Index = 0 To 1
            With cboITEM(Index)
                .Tag = Index
                RemoveHandler .MouseUp, AddressOf cboITEM_MouseUp
                RemoveHandler .KeyDown, AddressOf cboITEM_KeyDown
                RemoveHandler .GotFocus, AddressOf cboITEM_GotFocus
                RemoveHandler .PreviewKeyDown, AddressOf cboITEM_PreviewKeyDown
                RemoveHandler .SelectionChanged, AddressOf cboITEM_SelectionChanged
                RemoveHandler .PreviewMouseRightButtonUp, AddressOf cboITEM_PreviewMouseRightButtonUp
                AddHandler .MouseUp, AddressOf cboITEM_MouseUp
                AddHandler .KeyDown, AddressOf cboITEM_KeyDown
                AddHandler .GotFocus, AddressOf cboITEM_GotFocus
                AddHandler .PreviewKeyDown, AddressOf cboITEM_PreviewKeyDown
                AddHandler .SelectionChanged, AddressOf cboITEM_SelectionChanged
                AddHandler .PreviewMouseRightButtonUp, AddressOf cboITEM_PreviewMouseRightButtonUp
            End With
        Next
        lstITEM(0) = lstITEM_0
        lstITEM(1) = lstITEM_1
        For Index = 0 To 1
            With lstITEM(Index)
                .Tag = Index
                RemoveHandler .MouseUp, AddressOf lstITEM_MouseUp
                AddHandler .MouseUp, AddressOf lstITEM_MouseUp
                ' The opposite-side lists share the right-click handler with the item boxes, so
                ' deleting an entry there also goes through TblDel with the list's tag.
                RemoveHandler .PreviewMouseRightButtonUp, AddressOf cboITEM_PreviewMouseRightButtonUp
                AddHandler .PreviewMouseRightButtonUp, AddressOf cboITEM_PreviewMouseRightButtonUp
            End With
        Next

        BtnSetFlag = BtnFlag
        ' The static flag lets the icon be set only on the first call. On Error Resume Next keeps
        ' a failed icon assignment from stopping setup.
        Static FirstF As Boolean = False
        If FirstF Then
            Exit Sub
        End If
        On Error Resume Next
        Icon = MainIcon
        FirstF = True

    End Sub

    Private Sub SetToolTip(ct As Control, msg As String)
        ct.ToolTip = msg
    End Sub

    ''' <summary>
    ''' Control宣言に対するフォント関連
    ''' </summary>
    Private Sub SetCtrlFont()
        Dim fi As Int16 = 0     ' For Index

        ' Font205 falls back to the library default and, if that is still uninitialised,
        ' initialises itself. The window gets FontM and the pick lists below get the same font.
        If Font205.InitializedFlag = False Then Font205 = BaseLib205.Font205Default
        If Font205.InitializedFlag = False Then Font205.Initialize()
        BaseLib205.SetFontWPF(Me, Font205.FontM)

        Dim f As BaseLib205.FontWPF = Font205.FontM    ' ﾌｫｰﾑを除くｴﾃﾞｨｯﾄｺﾝﾄﾛｰﾙは下を標準に

        With Me
            ' 項目名・内訳等
            BaseLib205.SetFontWPF(.cboITEM(0), f)
            BaseLib205.SetFontWPF(.cboITEM(1), f)
            BaseLib205.SetFontWPF(.cboBrkDn, f)
            BaseLib205.SetFontWPF(.cboShop, f)
            BaseLib205.SetFontWPF(.lstITEM(0), f)
            BaseLib205.SetFontWPF(.lstITEM(1), f)
            BaseLib205.SetFontWPF(.cmdItem, f)

            ' ボタン等
            For fi = 1 To 3
                ' All menu and tool buttons get FontSS. After that, cmdTool(0) and both zoom
                ' buttons get a copy one point smaller, built from FontSS's family, style and
                ' weight.
                BaseLib205.SetFontWPF(.cmdMenu(fi - 1), Font205.FontSS)
            Next
            For fi = 1 To 2
                BaseLib205.SetFontWPF(.cmdTool(fi - 1), Font205.FontSS)
            Next
            f = New BaseLib205.FontWPF(Font205.FontSS.FontFamily.Source, Font205.FontSS.Size - 1, Font205.FontSS.Style, Font205.FontSS.Weight)
            BaseLib205.SetFontWPF(.cmdTool(0), f)
            BaseLib205.SetFontWPF(.cmdZoomIn, f)
            BaseLib205.SetFontWPF(.cmdZoomOut, f)
            BaseLib205.SetFontWPF(.cmdItem, Font205.FontSS)
            BaseLib205.SetFontWPF(.lblOnePtHelp, Font205.FontSS)
        End With

    End Sub

    ''' <summary>
    ''' Control宣言に対する色関連
    ''' </summary>
    Private Sub SetCtrlColor()
        Dim frmBack As Integer
        Dim btnBack As Integer

        ' Color205 is filled the same way as Font205, from the default first and then by
        ' Initialize if still needed.
        If Color205.InitializedFlag = False Then Color205 = BaseLib205.Color205Default
        With Me
            If Color205.InitializedFlag = False Then Color205.Initialize()
            frmBack = Color205.LightBack
            If BaseLib205.BtnBackColorFlag = 1 Then
                btnBack = frmBack
            Else
                btnBack = Color205.ButtonBack
            End If
            ' While IT.BtnBackOffF is 1 a larger border offset is used for this setup. The last
            ' line of the method puts the standard value back.
            If IT.BtnBackOffF = 1 Then
                BaseLib205.BtnBorderColOfst = &H505050
            Else
                BaseLib205.BtnBorderColOfst = &H222222      ' 標準の境界部色
            End If

            BaseLib205.SetColorFromOle(Me, 0, frmBack)
            Dim SetBtnCol As New Style
            SetBtnCol = BaseLib205.ButtonStyle
            BaseLib205.SetColorFromOle(lstITEM(0), 0, ColTbList)

            BaseLib205.SetColorFromOle(lstITEM(1), 0, ColTbList2)

            ' The item boxes copy the background brushes of the matching lstITEM lists set just
            ' above, so each side's box and list look the same.
            cboITEM(0).Background = lstITEM(0).Background
            cboITEM(1).Background = lstITEM(1).Background

            BaseLib205.SetColorFromOle(cboBrkDn, 0, &HFFFFE0)
            BaseLib205.SetColorFromOle(cboShop, 0, &HFFFFE0)
            ' ツール/メニューの背景色を透明化
            picTool.Background = Brushes.Transparent
            picMenu.Background = Brushes.Transparent

            BaseLib205.BtnBorderColOfst = &H222222
        End With
    End Sub

    ''' <summary>
    ''' Form/Canvasのサイズ・初期位置設定
    ''' </summary>
    Public Sub FormSet(ByVal flag As Int16)
        Dim fontWidth As Integer
        Dim fontHeight As Integer
        Dim fStyle As FontStyle

        ' A stored zoom of 0 is taken as 1.
        MainZoomRatio = IT.MainZoomRatio
        If MainZoomRatio = 0 Then MainZoomRatio = 1

        btnWd = BsBtnWidth
        btnHt = BsBtnHeight

        ' flag 0 does the full style setup in order: hide all helpers, apply list styles, fonts,
        ' the hint label, both button bars and colours. Other flags only restore the window
        ' geometry.
        If flag = 0 Then
            ' *** 文字セットおよび色指定 ***
            Call AllTbBoxOff()
            Call BoxSet()
            SetCtrlFont()               ' 標準文字セット
            OnePtHelpSet(1)
            MenuBtnSet(2)               ' メニューボタンのセット
            ToolBtnSet(2)               ' ツールボタンのセット
            AccSelSet(1)                '// アカウントラベルの設定
            DiaryBtnSet(2)
            SetCtrlColor()              ' 表示色セット
        End If
        BaseLib205.GetStringSize(Me, "A", Me.FontFamily, CInt(Me.FontSize), fontHeight, fontWidth, fStyle)

        '*****   ウインドウ サイズ *****
        With Me
            ' fResizeF stays 1 until the end of this block, so the SizeChanged events that the
            ' size changes below raise are ignored.
            fResizeF = 1

            '**** 入出金フォーム 表示状態復帰 *****
            .WindowState = CType(IT.Wstat, System.Windows.WindowState)
            ' A window saved minimized reopens as Normal.
            If .WindowState = WindowState.Minimized Then
                .WindowState = WindowState.Normal
            End If

            ' A stored size outside its allowed range falls back to the default, for width and
            ' height separately.
            If .WindowState = WindowState.Normal Then
                'サイズのチェック
                If IT.FormWidth(0) > MaxFormWidth Or IT.FormWidth(0) < MinFormWidth Then
                    ' A stored size outside MinFormWidth/MinFormHeight to the maximum is replaced
                    ' by DftFormWidth × DftFormHeight.
                    IT.FormWidth(0) = DftFormWidth
                End If
                If IT.FormHeight(0) > MaxFormHeight Or IT.FormHeight(0) < MinFormHeight Then
                    IT.FormHeight(0) = DftFormHeight
                End If

                .Width = IT.FormWidth(0)
                .Height = IT.FormHeight(0)

                '座標のチェック
                If IT.FormPosX(0) > (.Width * -1 / 2) And IT.FormPosY(0) > -10 Then
                    ' The saved position is used only while X is above minus half the width and Y
                    ' is above -10, so an 800-wide window accepts X from -399.
                    .Left = IT.FormPosX(0)
                    .Top = IT.FormPosY(0)
                Else
                    ' Otherwise the window is centred horizontally on the primary screen and
                    ' placed 100 units above vertical centre.
                    .Left = (System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width - .Width) \ 2
                    .Top = (System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height - .Height) \ 2 - 100
                End If
            End If

            ' ** フォーム以外のコントロールサイズ ****
            ResizeSet(2)

            ' ステータスバー設定
            StatusBarSet()

            ' ZoomPrcs(0) reapplies the current zoom ratio to the canvas without changing it.
            ZoomPrcs(0)

            fResizeF = 0
        End With

    End Sub

    Private Sub ResizeSet(Optional ByVal BtnInt As Int16 = 2)
        ' NonScrlF keeps the scroll handler from reacting while GridSet changes the grid size.
        NonScrlF = True
        GridSet(0)
        NonScrlF = False
    End Sub

    ''' <summary>
    ''' GridCanvas is scaled by MainZoomRatio, so the grid is sized to the canvas divided by that
    ''' ratio. A canvas 900 wide at ratio 1.5 gives a grid 600 wide that draws 900 wide.
    ''' </summary>
    Private Sub GridSet(ByVal Picint As Int32)
        Dim item = dGrid

        item.Width = GridCanvas.ActualWidth / MainZoomRatio
        item.Height = GridCanvas.ActualHeight / MainZoomRatio
    End Sub

    Private Sub BoxSet()

        Dim stl, styleItem As Style
        ' Applies the same ListBoxStyle and ListBoxItemStyle from the window resources to all six
        ' pick lists: both item boxes, both opposite lists, breakdown and shop.
        stl = Resources("ListBoxStyle")
        styleItem = Resources("ListBoxItemStyle")
        For Index As Int16 = 0 To 1
            With cboITEM(Index)
                .ItemContainerStyle = styleItem
                .Style = stl
            End With
            With lstITEM(Index)
                .ItemContainerStyle = styleItem
                .Style = stl
            End With
        Next

        With cboBrkDn
            .ItemContainerStyle = styleItem
            .Style = stl
        End With
        With cboShop
            .ItemContainerStyle = styleItem
            .Style = stl
        End With
    End Sub

    Private Sub OnePtHelpSet(ByRef Picint As Int32)
        With lblOnePtHelp
            .Visibility = Visibility.Visible
        End With
    End Sub

    ''' <summary>
    ''' ステータスバー表示のセット
    ''' </summary>
    Private Sub StatusBarSet()
        ' Creates the six text blocks only while the status bar holds fewer than six items, so a
        ' later call restyles the existing blocks and does not add them again. Even indexes get
        ' fixed captions in the small font and a set colour; odd indexes get a bold font and empty
        ' text here.
        Dim i As Int32
        Dim fontNameS As BaseLib205.FontWPF = Font205.FontSSp
        Dim fontNameM As BaseLib205.FontWPF
        Dim colorOdDt As Brush
        Dim colorEvDt As Brush
        Dim newTb As Boolean
        Dim Mtxt As String
        Dim fStyle As FontStyle
        fontNameM = New BaseLib205.FontWPF(Font205.FontMp.FontFamily.Source, Font205.FontS.Size, fStyle, FontWeights.Bold)
        colorOdDt = Brushes.Red
        colorEvDt = BaseLib205.GetBrushFromOle(&H4060B0)
        With Me
            If .stsDate.Items.Count < 6 Then newTb = True Else newTb = False
            For i = 0 To 5
                If newTb = True Then
                    .TssDate(i) = New TextBlock
                End If
                With .TssDate(i)
                    .Tag = i
                    If i Mod 2 = 0 Then
                        BaseLib205.SetFontWPF(TssDate(i), fontNameS)
                        .Foreground = colorEvDt
                    Else
                        BaseLib205.SetFontWPF(TssDate(i), fontNameM)
                    End If
                    Select Case i
                        Case 0 : .Text = "登録データ"
                        Case 2 : .Text = "表示データ"
                        Case 4 : .Text = "本日"
                        Case Else
                            .Text = ""
                    End Select
                End With
                If newTb = True Then .stsDate.Items.Add(.TssDate(i))
            Next
            Mtxt = "[登録データ]は登録済全データの開始～最終日付、[表示データ]は現在読込済データの開始～最終日付"
            SetToolTip(.stsDate, Mtxt)
        End With
    End Sub

#End Region

#Region "***** アカウントリンク関連 *****"

    ''' <summary>
    ''' Returns the link number held in the row's AccLinkNm column, 0 when the row has none. Val
    ''' gives 0 for empty or non-numeric text.
    ''' </summary>
    Private Function AccLinkCheck(ByVal row As Int16) As Int16
        AccLinkCheck = Val(dGrid.Items(row).item(Grid205.DG_GetColNm(AccLinkNm)))
    End Function

    ''' <summary>
    ''' nm is a data row number, turned into a grid row by DG_GetRowNm. Writing "0" removes the
    ''' row's link number.
    ''' </summary>
    Public Sub AccLinkClear(ByVal nm As Int16)
        dGrid.Items(Grid205.DG_GetRowNm(nm)).item(Grid205.DG_GetColNm(AccLinkNm)) = "0"
    End Sub

    Private Sub AccLinkSet(ByVal row As Int16, ByVal flag As Int16)
        ' //  0=行削除待機、１＝行変更待機
        AccLink.TempQ += 1
        ' TempQ counts entries and is stored in the AccLinkNm column as the 1-based link. The
        ' first entry writes "1" and uses array index 0.
        dGrid.Items(row).item(Grid205.DG_GetColNm(AccLinkNm)) = Format(AccLink.TempQ, "")
        ' The three arrays are grown together to TempQ entries, so index TempQ - 1 is valid in
        ' each. flag 0 stores the row's contents as the old data (before a delete), and flag 1 as
        ' the new data (after a change).
        ReDim Preserve AccLink.TempFlag(AccLink.TempQ - 1)
        ReDim Preserve AccLink.TempDataOld(AccLink.TempQ - 1)
        ReDim Preserve AccLink.TempDataNew(AccLink.TempQ - 1)
        AccLink.TempFlag(AccLink.TempQ - 1) = flag
        If flag = 0 Then
            GetAccLinkData(AccLink.TempDataOld(AccLink.TempQ - 1), row)
        ElseIf flag = 1 Then
            GetAccLinkData(AccLink.TempDataNew(AccLink.TempQ - 1), row)
        End If
    End Sub

    Public Sub CellMove(ByRef Grid As DataGrid, ByVal col As Integer, ByVal row As Integer)
    End Sub

#End Region

#Region "***** データの挿入/移動/削除 *****"

    ''' <summary>
    ''' 現在のカーソル行を取得する
    ''' </summary>
    Private Function GetNowRowIndex() As Integer
        ' Uses the selected row while it lies from 0 to the last data row. Failing that it uses
        ' NowInRow, and failing that the last data row. So with no selection, NowInRow 7 and last
        ' data row 5, the result is 5.
        Dim Mrow As Integer

        Mrow = Grid205.DG_GetRowNm(NowDtQ)

        GetNowRowIndex = Grid205.DG_GetSelectedRowIndex(dGrid)
        If GetNowRowIndex < 0 Or GetNowRowIndex > Mrow Then
            GetNowRowIndex = NowInRow
            If GetNowRowIndex < 0 Or GetNowRowIndex > Mrow Then
                GetNowRowIndex = Mrow
            End If
        End If
    End Function

    ''' <summary>
    ''' 現在行の前に新しいデータ行を挿入する
    ''' </summary>
    Private Sub IoInsert()
        Dim Mrow As Integer      ' 現在行
        Dim MnowNm As Integer    ' 現在行のデータ番号

        ' No row is inserted once NowDtQ has reached IT.MaxOnDataQ, the number of rows the grid
        ' was set up for.
        If NowDtQ >= IT.MaxOnDataQ Then
            ' データの件数が多すぎます。
            Exit Sub
        End If

        ' *** 挿入位置を算出する ***
        Mrow = GetNowRowIndex()
        If Mrow < 1 Then Exit Sub  ' 先頭の場合は挿入不可
        ' DG_GetDataY turns the grid row into a data number. InsGridLine and the check below work
        ' with data numbers.
        MnowNm = Grid205.DG_GetDataY(Mrow)

        ' With DataPosF at 2 or -2 and the cursor past the last entry, there is no entry to insert
        ' before, so editing moves to the new-entry line instead.
        If Math.Abs(DataPosF) = 2 And MnowNm > NowDtQ Then
            ' データ終了後の行の場合は入力行へ
            RetNewLine(dGrid)
            Exit Sub
        End If

        ' *** 一行挿入する ***
        InsGridLine(dGrid, CShort(MnowNm), NowDtQ)
        ' InDtChngF marks the shown rows as changed so they are written back later.
        InDtChngF = True

        ' *** 元の位置へ入力用カーソルを戻す ***
        RetNowLine(dGrid)

    End Sub

    ''' <summary>
    ''' 現在行を削除し下の行を一行上にずらす
    ''' </summary>
    Private Sub IoDelete()
        Dim SelMode As Int16
        Dim SelUnit As Int16
        Dim LstRow As Integer
        Dim FstCol As Integer
        Dim LstYear As Int16
        Dim LstMonth As Int16
        Dim LstDay As Int16

        Dim IoY As Integer
        Dim MnowNm As Integer
        Dim Finish As Int16
        Dim AcsR As Int16

        With dGrid
            ' The row to delete is taken from the selection, then NowInRow, then the last data
            ' row, as in GetNowRowIndex.
            InBoxOnlyF = False

            ' ※　現在行を選択
            IoY = GetNowRowIndex()
            MnowNm = Grid205.DG_GetDataY(IoY)
            If Math.Abs(DataPosF) = 2 And MnowNm > NowDtQ Then
                ' 登録データの範囲外の行
            Else
                ' The grid is switched to single full-row selection so the row being deleted is
                ' highlighted while the confirmation shows. The previous selection unit and mode
                ' are restored before the answer is checked.
                SelUnit = CShort(.SelectionUnit)
                SelMode = CShort(.SelectionMode)
                .SelectionUnit = DataGridSelectionUnit.FullRow
                .SelectionMode = DataGridSelectionMode.Single

                .SelectedIndex = IoY
                Finish = frmMsg.MsgYesNo("現在カーソルのある行を削除します。" & vbCrLf &
                                             "よろしいですか？", "行削除", Nothing, 0, 1, 0)
                Grid205.DG_ClearSelectedCell(dGrid)
                .SelectionUnit = SelUnit
                .SelectionMode = SelMode
                If Finish <> 0 Then Exit Sub
                InDtChngF = True ' 表示中ﾃﾞｰﾀの更新
            End If

            ' With account linking on, the row's pending link entry is updated before the row
            ' goes, so the linked account can be told about the delete.
            If AccLinkOnFlag = True Then
                AcsR = AccLinkCheck(CShort(IoY))
                If AcsR <> 0 Then
                    ' The AccLinkNm column holds a 1-based index into the AccLink temp arrays. A
                    ' pending change (flag 1) is withdrawn (-1) and the row unlinked. Any other
                    ' state is marked 3, delete.
                    If AccLink.TempFlag(AcsR - 1) = 1 Then
                        ' 変更データを一旦取り消す処理
                        AccLink.TempFlag(AcsR - 1) = -1
                        dGrid.Items(IoY).item(Grid205.DG_GetColNm(AccLinkNm)) = "0"
                    Else
                        ' 項目削除処理
                        AccLink.TempFlag(AcsR - 1) = 3
                    End If
                ElseIf CheckAccRow(CShort(IoY)) <> 0 Then
                    ' A row with an account item but no link entry gets a new entry storing its
                    ' current contents, and that entry is marked 3 (delete).
                    AccLinkSet(CShort(IoY), 0)
                    AccLink.TempFlag(AccLink.TempQ - 1) = 3
                End If
            End If

            DelGridLine(dGrid, MnowNm, NowDtQ)

            ' When MnowNm is now beyond NowDtQ, the display end date is reset from row NowDtQ.
            If MnowNm > NowDtQ Then
                ' *** 表示データの最終日付をセットし直し ***
                LstRow = Grid205.DG_GetRowNm(NowDtQ)
                FstCol = Grid205.DG_GetColNm(YearNm)
                LstYear = Val(.Items(LstRow).item(FstCol))
                LstMonth = Val(.Items(LstRow).item(FstCol + 1))
                LstDay = Val(.Items(LstRow).item(FstCol + 2))
                ' Grid years are stored as offsets from 2000, so a cell value of 24 becomes 2024
                ' here. DspDateOn then shows the new display range.
                ElvaraInf.DspYear2 = CShort(LstYear + 2000)
                ElvaraInf.DspMonth2 = LstMonth
                ElvaraInf.DspDay2 = LstDay
                DspDateOn()
            End If
        End With
    End Sub

    ''' <summary>
    ''' 希望する日付の箇所に移動
    ''' </summary>
    Private Sub IoMove()
        Dim GetY As Int16
        Dim GetM As Int16
        Dim GetD As Int16
        Dim RetRow As Int16
        Dim GetDat As String = ""
        Dim sDate As String
        Dim RowDate As Integer

        ' ※　現在行の日付に設定しておく
        RowDate = GetGridDate(CShort(GetNowRowIndex()))
        ' The dialog opens on the current row's date, formatted by DateConv with "/" separators.
        sDate = DateConv(Format(RowDate, ""), "/")

        Do
            With frmDin
                ' A non-zero result from DateInYMD is a cancel and leaves the loop. Loop While 1 =
                ' 0 runs the body once, and Exit Do and Exit Sub serve as early exits.
                If .DateInYMD("移動先の日付を指定してください", sDate, GetDat) <> 0 Then
                    Exit Do
                End If
            End With
            ' *** 文字列から年月日情報を取得 ***
            GetY = Val(BaseLib205.LeftAsc(GetDat, 4))
            ' GetDat is read as the year in the first four characters, the month at characters 6
            ' and 7, and the day in the last two. "2024/03/15" gives 2024, 3 and 15.
            GetM = Val(Mid(GetDat, 6, 2))
            GetD = Val(BaseLib205.RightAsc(GetDat, 2))

            ' *** 表示データより前の日付の場合 ***
            If CmpYrMtDy(GetY, GetM, GetD, ElvaraInf.DspYear1, ElvaraInf.DspMonth1, ElvaraInf.DspDay1) = -1 Then
                ' A date before the loaded range is clamped to the first stored date, and its
                ' month is loaded with ReReadIoData. If that load fails or is declined, the move
                ' ends.
                If CmpYrMtDy(GetY, GetM, GetD, ElvaraInf.FstYear, ElvaraInf.FstMonth, ElvaraInf.FstDay) = -1 Then
                    GetY = ElvaraInf.FstYear
                    GetM = ElvaraInf.FstMonth
                    GetD = ElvaraInf.FstDay
                End If
                RetRow = ReReadIoData(0, GetY, GetM)
                If RetRow >= 0 Then
                    dGrid.ScrollIntoView(dGrid.Items(RetRow))
                Else
                    Exit Sub
                End If

                ' *** 表示データより後の日付の場合 ***
            ElseIf CmpYrMtDy(GetY, GetM, GetD, ElvaraInf.DspYear2, ElvaraInf.DspMonth2, ElvaraInf.DspDay2) = 1 Then
                ' A date after the loaded range is clamped to the last stored date in the same way
                ' before its month is loaded.
                If CmpYrMtDy(GetY, GetM, GetD, ElvaraInf.LstYear, ElvaraInf.LstMonth, ElvaraInf.LstDay) = 1 Then
                    GetY = ElvaraInf.LstYear
                    GetM = ElvaraInf.LstMonth
                    GetD = ElvaraInf.LstDay
                End If
                RetRow = ReReadIoData(0, GetY, GetM)
                If RetRow >= 0 Then
                    dGrid.ScrollIntoView(dGrid.Items(RetRow))
                Else
                    Exit Sub
                End If
            End If

            ' A date on or after the last stored date goes to the new-entry line. An earlier date
            ' is located by LineMove.
            If CmpYrMtDy(GetY, GetM, GetD, ElvaraInf.LstYear, ElvaraInf.LstMonth, ElvaraInf.LstDay) >= 0 Then
                RetNewLine(dGrid)
            Else
                LineMove(GetY, GetM, GetD)
            End If
        Loop While 1 = 0

    End Sub

    ''' <summary>
    ''' 日付順の並び替え
    ''' </summary>
    Private Sub IoSort()
        Dim InsertF As Int16

        ' When the rows are already sorted, a notice is shown, held by WaitSub(1.2F) and removed,
        ' and InsertF 1 skips the sort. Otherwise the user is asked, and 0 sorts.
        If PreSortF = False Then
            frmMsg.MsgOn("並び替えは完了しています。", "並び替え")
            BaseLib205.WaitSub(1.2F)
            frmMsg.MsgOff()
            System.Windows.Forms.Application.DoEvents()
            InsertF = 1
        Else
            InsertF = frmMsg.MsgYesNo("日付順に並び替えをします。" & vbCrLf &
                                      "よろしいですか？", "並び替え", Nothing, 0, 0, 0)
        End If
        If InsertF = 0 Then
            InDtSort2(dGrid, NowDtQ)
            PreSortF = False
            InDtChngF = True
        End If
    End Sub

    ''' <summary>
    ''' 指定した日付の行へ移動する
    ''' </summary>
    Private Sub LineMove(ByVal year As Int16, ByVal Month As Int16, ByVal day As Int16)
        ' Scans data rows 1 to NowDtQ for an exact date match. While sorted (PreSortF False), the
        ' scan also stops at the first later year, month or day and steps back one row. Seeking
        ' the 10th among rows dated the 8th, 9th and 12th of the same month stops on the 12th and
        ' lands on the 9th.
        Dim iRow As Integer
        Dim YearCol As Integer          ' 年の列番号
        Dim RowItem As Integer

        With dGrid
            YearCol = Grid205.DG_GetColNm(YearNm)
            For iRow = 1 To NowDtQ
                RowItem = Grid205.DG_GetRowNm(iRow)
                If Val(.Items(RowItem).item(YearCol)) + 2000 = year Then
                    If Val(.Items(RowItem).item(YearCol + 1)) = Month Then
                        If Val(.Items(RowItem).item(YearCol + 2)) = day Then
                            Exit For
                        ElseIf Not PreSortF Then
                            If Val(.Items(RowItem).item(YearCol + 2)) > day Then
                                iRow -= 1
                                Exit For
                            End If
                        End If
                    ElseIf Not PreSortF Then
                        If Val(.Items(RowItem).item(YearCol + 1)) > Month Then
                            iRow -= 1
                            Exit For
                        End If
                    End If
                ElseIf Not PreSortF Then
                    If Val(.Items(RowItem).item(YearCol)) + 2000 > year Then
                        iRow -= 1
                        Exit For
                    End If
                End If
            Next
            ' A scan with no stop leaves iRow at NowDtQ + 1, which is clamped to the last row. A
            ' later date on the first row leaves 0, clamped to row 1.
            If iRow > NowDtQ Then
                iRow = NowDtQ
            ElseIf iRow < 1 Then
                iRow = 1
            End If
            RowItem = Grid205.DG_GetRowNm(iRow)
            .ScrollIntoView(.Items(RowItem))
            System.Windows.Forms.Application.DoEvents()
            ' The found row becomes NowInRow, so LineEdit and the next edit start from it.
            NowInRow = RowItem
        End With

    End Sub

#End Region

#Region "***** データグリッドでの入力データチェック *****"

    ''' <summary>
    ''' ｼｮｯﾌﾟ名選択項目に対するスキップ判定
    ''' </summary>
    Private Function CheckShopSkip() As Int16
        ' Checks the currently selected cell; CheckShopSkip2 does the work.
        Dim nRow As Integer
        Dim nCol As Integer

        nRow = Grid205.DG_GetSelectedRowIndex(dGrid)
        nCol = Grid205.DG_GetSelectedColumnIndex(dGrid)
        CheckShopSkip = CheckShopSkip2(nCol, nRow)
    End Function

    ''' <summary>
    ''' ｼｮｯﾌﾟ名選択項目に対するスキップ判定
    ''' </summary>
    Private Function CheckShopSkip2(ByVal col As Int32, ByVal row As Int32) As Int16
        ' Returns 1 only when account linking is on, col is the shop column, and the row's item is
        ' one of the two account items.
        CheckShopSkip2 = 0  ' 未スキップ
        If AccLinkOnFlag = True Then
            With dGrid
                ' ** アカウントリンク中にフォーカス位置が店名欄上にある場合
                If Grid205.DG_GetDataX(col) = ShopNm Then
                    ' ShopNm is the shop column, which linked account rows skip.
                    If CheckAccRow(CShort(row)) <> 0 Then CheckShopSkip2 = 1
                End If
            End With
        End If
    End Function

    ''' <summary>
    ''' アカウントリンク対象行の判定
    ''' </summary>
    Public Function CheckAccRow(ByVal row As Int16) As Int16
        ' Compares the trimmed item name of the row with the two account item names. The result is
        ' 1 for ItemNameAcc(0), 2 for ItemNameAcc(1) and 0 otherwise.
        Dim nm As String

        With dGrid
            nm = RTrim(.Items(row).item(Grid205.DG_GetColNm(ItemNm)))
        End With

        If nm = ItemNameAcc(0) Then
            CheckAccRow = 1
        ElseIf nm = ItemNameAcc(1) Then
            CheckAccRow = 2
        Else
            CheckAccRow = 0
        End If
    End Function

#End Region

#Region "***** データグリッド上の編集関連 ******"

    ''' <summary>
    ''' 次のフォーカスすべき位置を確定する
    ''' </summary>
    Private Function NextCellPos(ByRef Col As Integer, ByRef Row As Integer,
                            ByVal KeyCode As Int16, Optional ByVal Shift As Int16 = 0) As Int16
    End Function

    ''' <summary>
    ''' 指定行を表示エリアに移動する
    ''' </summary>
    Private Function GridCellMove(ByVal nRow As Integer, ByVal nCol As Integer) As Int16
        With dGrid
            .ScrollIntoView(.Items(nRow))
        End With
    End Function

    ''' <summary>
    ''' データグリッド上でのデータ入力開始
    ''' </summary>
    ''' <param name="CheckF">FALSEの時、CopyBoxToCellを行わない。</param>
    ''' <returns>　0=正常 , -1=入力キャンセル, -2=入力不可, 1=編集継続</returns>
    Private Function GridEditStart(ByVal nRow As Integer, ByVal nCol As Integer, Optional ByVal CheckF As Boolean = True) As Int16
        ' Steps, in order: write back the previous edit (when CheckF is True), check the target
        ' with CsrPosCheck, scroll, open txtEdit over the cell with DG_EditStart, set the IME,
        ' convert the text and open the helper for the column. The helper's result is returned, so
        ' a helper that scrolls the grid and reopens the edit decides the result.
        Dim nItm As Integer
        Dim Rtn As Int16

        ' A negative row or column means no cell is selected, and -2 tells callers to close the
        ' edit without starting another.
        If nCol < 0 Or nRow < 0 Then
            Return -2
        End If

        ' 前回の編集データを記録する
        If CheckF = True Then
            ' A non-zero write-back result (1 keep editing, negative refused) is returned before
            ' the cursor moves, so the old cell keeps the editor.
            Rtn = CopyBoxToCell()
            If Rtn <> 0 Then
                Return Rtn
            End If
        End If

        ' ****** データ入力位置のチェック ******
        Rtn = CsrPosCheck(nRow, nCol)
        ' CsrPosCheck may change nRow and nCol. -1 sends editing to the new-entry line, 1 means
        ' the position was corrected and editing goes on at the new one, and -2 cancels.
        If Rtn = -1 Then
            RetNewLine(dGrid)
            Return 0
        ElseIf Rtn = 1 Then
            Grid205.DG_ClearSelectedCell(dGrid)
        ElseIf Rtn = -2 Then
            Return -1
        End If

        ' ***** 編集セルの表示 ******
        NonScrlF = True
        ' NonScrlF covers ScrollIntoView, so the scroll it causes does not start the scroll
        ' handler's write-back and reload logic.
        With dGrid
            .ScrollIntoView(.Items(nRow), .Columns(nCol))
        End With

        If Grid205.DG_EditStart(dGrid, txtEdit, nRow, nCol) <> 0 Then
            NonScrlF = False
            Return -2
        End If

        ' *** 編集ボックスのIME設定 ***
        Select Case GetIMEdtin(CShort(nCol), CShort(nRow))
            Case 0, 2, 3    '*** 半角英数記号（0) , 数値入力（2,3) ***
                InputMethod.Current.ImeState = InputMethodState.Off
            Case Else       '*** 日本語優先入力（1) ***
                InputMethod.Current.ImeState = InputMethodState.On
        End Select

        nItm = Grid205.DG_GetDataX(nCol)
        ' ToEdit turns the stored cell text into the form shown while editing. CopyBoxToCell
        ' converts back with ToGrid.
        txtEdit.Text = CnvInData(CShort(nItm), txtEdit.Text, ToEdit)

        ' *** テキストボックス内部のデータを選択状態にする ***
        txtEdit.SelectAll()

        ' EditOnFlag and the NowInRow/NowInCol pair are set only after the editor is in place,
        ' because CopyBoxToCell uses them to decide where and whether to write.
        EditOnFlag = True

        NowInRow = nRow
        NowInCol = nCol

        ' Shows the one-line hint for the cell's data item; GridEditEnd clears it with
        ' OnePtHelp(0, -1).
        OnePtHelp(CShort(Grid205.DG_GetDataX(nCol)), -1)

        NonScrlF = False

        ' *** 入力補助の表示 ***
        Select Case Grid205.DG_GetDataX(nCol)
            ' The date items open the calendar, the item, breakdown and shop items the pick
            ' lists, and the money and balance items the number board.
            Case ItemNm, BrkDnNm, ShopNm          '*** 選択ボックス ***
                Return ListBoxOn(dGrid, nRow, nCol, False)
            Case YearNm, MonthNm, DayNm           '*** カレンダー表示 ***
                Return CalendarOn(dGrid, dCalendar, nRow, nCol)
            Case InMoneyNm, OutMoneyNm, BlncNm    '*** 数値ボード ***
                Return NumBoardOn(dGrid, nRow, nCol)
        End Select
        Return 0

    End Function

#End Region

#Region "***** 数値ボード操作関連 ****"

    ''' <summary>
    ''' 数字ボードを表示する
    ''' </summary>
    Private Function NumBoardOn(ByRef Grid As DataGrid, ByVal nRow As Integer, ByVal nCol As Integer) As Int16
        ' Places the number board just under the cell in screen units. Cell coordinates are scaled
        ' by MainZoomRatio and offset by the grid's screen origin. If the board would pass
        ' MaxFormWidth it shifts left by the overflow. If it would pass MaxFormHeight, the grid
        ' scrolls by whole rows instead.
        Dim cellD As DataGrid205Cls.DG_Cell = Grid205.DG_GetCellInfo(Grid, nRow, nCol)
        Dim overLen As Double
        Dim scrPt As Point
        Dim nBottom As Double
        Dim nX As Integer
        Dim nRight As Integer
        Dim nY As Double
        Dim ScrlLineQ As Integer
        Dim lnHt As Double

        ' No cell information means the cell is not laid out, so the board cannot be placed.
        If IsNothing(cellD) Then Return -2

        With cellD
            scrPt = Grid.PointToScreen(New Point(0, 0))
            nX = CInt(.Left)
            nX = CInt(nX * MainZoomRatio)
            nRight = nX + frmNumBd.NumFormWidth
            overLen = MaxFormWidth - (nRight + scrPt.X)
            If overLen < 0 Then nX = CInt(nX + overLen)

            nY = .Top + .Height + 2
            nY *= MainZoomRatio
            nBottom = nY + frmNumBd.Height
            overLen = MaxFormHeight - (nBottom + scrPt.Y)
            If overLen < 0 Then
                ' 画面下にはみ出す場合はスクロールする
                lnHt = .Height * MainZoomRatio
                ' The overflow becomes a row count rounded by CInt. An overflow of 70 with rows 25
                ' high at zoom 1 gives 2.8, rounded to 3 rows. Under half a row rounds to 0, and
                ' the board then opens where it is.
                ScrlLineQ = CInt(Math.Abs(overLen) / lnHt)
                If ScrlLineQ > 0 Then
                    Return ScrollForBoard(Grid, nRow, nCol, ScrlLineQ, "数字ボード")
                End If
            End If

            nX = CInt(nX + scrPt.X)
            nY += scrPt.Y
            ' NumBdEndPrcs is passed as the callback that runs when the board closes.
            frmNumBd.NumBdOn(txtEdit, New NumBdWindow.DlgtEndPrcs(AddressOf NumBdEndPrcs), nX, CInt(nY), -1, -1)
        End With
        Return 0

    End Function

    ''' <summary>
    ''' 縦画面のスクロール処理を行う
    ''' </summary>
    Private Function ScrollForBoard(ByVal Grid As DataGrid, ByVal nRow As Integer, ByVal nCol As Integer, ByVal ScrlLineQ As Integer, ByVal BdName As String) As Int16
        ' Scrolls so the edited row moves up by ScrlLineQ rows, then calls GridEditStart with
        ' CheckF False to place the helper again. If the row is too close to the top to move that
        ' far, a message asks for a bigger window and -2 is returned.
        Dim NowRowNm As Int32      ' 表示行番号
        Dim RetY As Int32
        Dim MesgP As String
        Dim MesgC As String

        ' GridDispLineQ is the number of grid rows visible at once, -1 when unknown. Resizing and
        ' zooming reset it, and it is counted here and in CopyBoxToCell when next needed. If it
        ' still cannot be counted, the function returns 0 and the helper stays closed.
        If GridDispLineQ < 1 Then
            GridDispLineQ = Grid205.DG_GetDispLineQ(Grid, nRow)
        End If
        If GridDispLineQ < 1 Then
            Exit Function
        End If

        ' 表示しきれる位置にあるかをチェック
        NowRowNm = Grid205.DG_GetDispLineNm(Grid, nRow)
        If ScrlLineQ > NowRowNm - 1 Then
            MesgP = BdName & "を表示できません。ウインドウを拡大してください。"
            MesgC = "画面表示情報"
            frmMsg.MsgOK(MesgP, MesgC, Nothing, 0, 0)
            Return -2
        End If

        RetY = nRow + (GridDispLineQ - NowRowNm)

        NonScrlF = True
        Grid.ScrollIntoView(Grid.Items(RetY + ScrlLineQ))
        System.Windows.Forms.Application.DoEvents()
        NonScrlF = False

        ' ReCallQ counts nested passes, since GridEditStart can come back here through its helper.
        ' The third nested pass resets the count and returns 0 without reopening, which ends the
        ' recursion.
        ReCallQ += 1
        If ReCallQ > 2 Then
            ReCallQ = 0
            Return 0
        End If
        GridEditStart(nRow, nCol, False)       ' List等の再表示
        ReCallQ = 0

        Return 0
    End Function

    ''' <summary>
    '''  数値ボードの終了処理
    ''' </summary>
    Private Sub NumBdEndPrcs(ByVal CancelF As Boolean, ByVal GetText As String)
        ' A cancel closes the edit without writing the box back. Otherwise GridEditStartNext
        ' writes it and moves one cell on.
        If CancelF = True Then
            GridEditEnd(False)
        Else
            GridEditStartNext(1)
        End If
    End Sub

    ''' <summary>
    ''' 数値ボードをセットする（未使用）
    ''' </summary>
    Private Sub NumBdSet(ByRef DG As DataGrid, ByRef dNum As NumBdWindow,
                         Optional ByVal l As Int32 = -1, Optional ByVal t As Int32 = -1, Optional ByVal w As Int32 = -1, Optional ByVal h As Int32 = -1)
    End Sub

    ''' <summary>
    ''' 計算式・合計を終了する
    ''' </summary>
    Private Sub CalcOff()
    End Sub

#End Region

#Region "***** カレンダー操作 ******"

    ''' <summary>
    ''' Puts a computed amount into txtEdit and moves to the next cell. GridEditStartNext writes the
    ''' amount back through CopyBoxToCell on the way.
    ''' </summary>
    Public Sub CalcRegEnd(ByVal money As String)
        Dim Bx2 As Integer
        With dGrid
            Bx2 = Grid205.DG_GetDataX(NowInCol)
            txtEdit.Text = money
        End With

        Grid205.DG_ClearSelectedCell(dGrid)

        ' ** 数字ボードのクリア **
        Call CalcOff()

        ' 次の入力位置へ
        GridEditStartNext(1)
    End Sub

    ''' <summary>
    ''' カレンダー表示
    ''' </summary>
    ''' <returns>　= 0 : 正常
    ''' 　　　-2 : 表示不可
    ''' </returns>
    Private Function CalendarOn(ByRef Grid As DataGrid, ByRef CLNDR As Calendar, ByVal nRow As Integer, ByVal nCol As Integer) As Int16
        Dim ScaleMove As Double
        Dim nY As Double
        Dim nCell As DataGrid205Cls.DG_Cell
        Dim cYear, cMonth, cDay As Int32
        Dim strD As String
        Dim nLeft As Int32
        Dim nTop As Int32
        Dim mvScrn As Double
        Dim scrPt As Point
        Dim moveRow As Int32
        Dim lnHt As Double
        Dim gpDate As DateTime
        Dim scTrans As ScaleTransform

        With Grid
            ' The calendar starts on the row's own date. A blank date uses the previous data row's
            ' date, or today on the first data row. A date that CheckDate rejects also falls back
            ' to today.
            cYear = 2000 + Val(.Items(nRow).item(Grid205.DG_GetColNm(YearNm)))
            cMonth = Val(.Items(nRow).item(Grid205.DG_GetColNm(MonthNm)))
            cDay = Val(.Items(nRow).item(Grid205.DG_GetColNm(DayNm)))

            strD = Format(cYear, "") & Format(cMonth, "00") & Format(cDay, "00")
            ' Mid from the second character drops the leading digit of the year. A blank row gives
            ' 2000, "00" and "00", so strD is "20000000", the rest is "0000000", and Val returns
            ' 0.
            If Val(Mid(strD, 2)) = 0 Then
                ' ※　日付が未入力の場合
                If Grid205.DG_GetDataY(nRow) > 1 Then
                    ' ※　前行の日付を使う
                    cYear = 2000 + Val(.Items(nRow - 1).item(Grid205.DG_GetColNm(YearNm)))
                    cMonth = Val(.Items(nRow - 1).item(Grid205.DG_GetColNm(MonthNm)))
                    cDay = Val(.Items(nRow - 1).item(Grid205.DG_GetColNm(DayNm)))
                    strD = Format(cYear, "") & Format(cMonth, "00") & Format(cDay, "00")
                Else
                    ' ※　最初の入力データの場合は本日
                    strD = Format(Today, "yyyyMMdd")
                End If
            Else
                If BaseLib205.CheckDate(strD) <> 0 Then
                    ' ※ 日付不正の場合は本日
                    strD = Format(Today, "yyyyMMdd")
                End If
            End If
        End With

        ' *** カレンダー表示位置 ***
        nCell = Grid205.DG_GetCellInfo(Grid, nRow, Grid205.DG_GetColNm(YearNm))
        ' The calendar is placed against the year cell, so the row must have a laid-out year cell.
        If IsNothing(nCell) Then Return -2
        ' The calendar is drawn at 1.6 times its size by the RenderTransform below, so the height
        ' it needs is ActualHeight times 1.6 times the zoom.
        ScaleMove = 1.6
        nY = CLNDR.ActualHeight * ScaleMove
        nY = nY * MainZoomRatio

        With nCell
            scrPt = Grid.PointToScreen(New Point(0, 0))
            nTop = CInt(.Top + .Height - 4)
            ' The cell top is in unscaled grid units, so it is zoomed like the calendar height.
            mvScrn = frmMain.Top + frmMain.Height - (nTop * MainZoomRatio + nY + scrPt.Y)
            ' The status bar's height is also taken off the room below, so the calendar is not
            ' drawn over it.
            mvScrn = mvScrn - stsDate.ActualHeight
            If mvScrn < 0 Then
                ' 画面下にはみ出す場合はスクロールする
                lnHt = .Height * MainZoomRatio
                moveRow = CInt(Math.Abs(mvScrn) / lnHt)
                If moveRow > 0 Then
                    Return ScrollForBoard(Grid, nRow, nCol, moveRow, "カレンダー")
                End If
            End If
            nLeft = CInt(.Left)
            ' The calendar goes 4 units above the bottom edge of the year cell, at the cell's
            ' left.
            Grid205.DG_SetControl(Grid, CLNDR, nLeft, nTop, -1, -1)
        End With

        With CLNDR
            .DisplayMode = CalendarMode.Month
            .IsTodayHighlighted = True
            .SelectionMode = CalendarSelectionMode.SingleDate
            .FirstDayOfWeek = DayOfWeek.Monday
            gpDate = New DateTime(CInt(Val(BaseLib205.LeftAsc(strD, 4))), CInt(Val(Mid(strD, 5, 2))), CInt(Val(BaseLib205.RightAsc(strD, 2))))
            scTrans = New ScaleTransform
            .DisplayDate = gpDate
            ' NonClndrF covers the SelectedDate assignment, so this does not count as a date
            ' picked by the user.
            NonClndrF = True
            .SelectedDate = gpDate
            NonClndrF = False
            scTrans.ScaleX = ScaleMove
            scTrans.ScaleY = ScaleMove
            .RenderTransform = scTrans
            .Visibility = Visibility.Visible
        End With
        Return 0
    End Function

#End Region

#Region "***** リストボックス関連 ****"

    ''' <summary>
    ''' リストボックス表示
    ''' </summary>
    ''' <param name="FocusFlag">TRUEの時　エディットボックスにフォーカススタート</param>
    Private Function ListBoxOn(ByRef DG As DataGrid, ByVal nRow As Integer, ByVal nCol As Integer, Optional ByVal FocusFlag As Boolean = False) As Int16
        ' Decides the side and the list to open. A non-zero deposit cell means side 0 and a
        ' non-zero withdrawal cell side 1; neither marks a new line. The item column opens the
        ' item box of that side, with a new line defaulting to withdrawal. The breakdown and shop
        ' columns fill their lists for the row's item through Brec and use BoxFlag 2 or 3.
        Dim Rtn As Int16 = 0
        Dim Lbox As ListBox = Nothing
        Dim strMn As String
        Dim nm As Int16 = 0
        Dim sRow As Int16
        Dim dt As String
        Dim pos As Int16

        With DG
            nm = Grid205.DG_GetColNm(InMoneyNm)
            sRow = nRow
            If Val(.Items(sRow).item(nm)) <> 0 Then
                ' 入金額がある場合
                InOutF = 0
                NewLineF = 0
            Else
                nm = Grid205.DG_GetColNm(OutMoneyNm)
                If Val(.Items(sRow).item(nm)) <> 0 Then
                    ' 出金額がある場合
                    InOutF = 1
                    NewLineF = 0
                Else
                    ' 新規入力行の場合
                    NewLineF = 1
                End If
            End If

            If Grid205.DG_GetDataX(nCol) = ItemNm Then
                ItemInF = True  ' 項目名選択開始
                If NewLineF Then
                    InOutF = 1
                End If
                BoxFlag = InOutF
            Else
                ' A new line reuses the side recorded when its item was entered. A negative side
                ' (no item yet) gives Brec 0, so no item-specific entries can be registered.
                If NewLineF Then InOutF = NewLineInOutF
                nm = Grid205.DG_GetColNm(ItemNm)
                strMn = .Items(sRow).item(nm)
                If InOutF < 0 Then
                    Brec = 0
                Else
                    Brec = SrchItemDt(strMn, CShort(InOutF))
                End If
                If Grid205.DG_GetDataX(nCol) = BrkDnNm Then
                    BoxFlag = 2
                    TableSetBrkDn(cboBrkDn, Brec, 1)
                Else
                    BoxFlag = 3
                    TableSetShop(cboShop, Brec, 1)
                End If
            End If
        End With

        ' The current box text goes to SelBoxOn so that it can select the matching entry.
        dt = txtEdit.Text   ' 編集中の文字列を記録
        ' SetComboBox sets Lbox to the box that BoxFlag picks, so the open box always matches the
        ' side and column decided above.
        SetComboBox(Lbox, BoxFlag)
        Rtn = SelBoxOn(Lbox, DG, dt, nRow, nCol)
        If Rtn = 0 Then
            If ItemInF = True Then
                System.Windows.Forms.Application.DoEvents()
            End If
            TbSelF = True
            pos = MenuSel
        End If
        Return Rtn
    End Function

    ''' <summary>
    ''' 選択ボックスを表示する
    ''' </summary>
    ''' <param name="dt">既に編集中の文字列</param>
    Private Function SelBoxOn(ByRef box As ListBox, ByRef Grid As DataGrid, ByVal dt As String, ByVal nRow As Integer, ByVal nCol As Integer) As Int16
        Dim b As Int16

        Dim selWndH As Int32 = BaseLib205.WinTitleHeight + BaseLib205.WinMenuHeight + BaseLib205.WinFrameWidth

        Dim cel As DataGrid205Cls.DG_Cell
        cel = Grid205.DG_GetCellInfo(Grid, nRow, nCol)
        If IsNothing(cel) Then Return -2

        Try
            Dim rowQ As Int16, cellHt As Double, cellWd As Double, newY As Double, newX As Double
            Dim ScreenY As Double, ScrlLineQ As Int32, ScrlLine As Double

            With cel
                ' ※ (.Height + 1) 1行当たりの高さ
                rowQ = BaseLib205.IsMin(7, box.Items.Count)
                cellHt = (.Height + 1) * rowQ

                ' *** リストボックスの表示＿座標・位置 ***
                cellWd = .Width

                newY = .Top + .Height
                newX = .Left

                ' 画面下端までの余裕
                ScreenY = frmMain.Top + frmMain.Height - (newY + cellHt) * MainZoomRatio - Grid.PointToScreen(New Point(0, 0)).Y
                ScreenY -= stsDate.ActualHeight

                If ScreenY < 0 Then
                    ' *** グリッドをスクロールさせて選択ボックスを表示する ***
                    ScrlLine = .Height * MainZoomRatio
                    ScrlLineQ = CInt(Math.Abs(ScreenY) / ScrlLine)

                    If ScrlLineQ > 0 Then
                        ' ItemScrlF makes the mouse-up handler mark its click handled after the
                        ' grid scrolls away under the pointer.
                        ItemScrlF = True
                        Return ScrollForBoard(Grid, nRow, nCol, ScrlLineQ, "選択ボックス")
                    End If
                End If
            End With

            ' ****** コントロールの位置・大きさを決定する ******
            Grid205.DG_SetControl(Grid, box, newX, newY, cellWd, cellHt)

            With box
                ' An empty cell selects the first entry and shows the NoDtIn placeholder.
                ' Otherwise an entry equal to the text, if SrchTable finds one, is selected and
                ' scrolled into view.
                If RTrim(dt) = "" Then
                    .SelectedIndex = 0
                    txtEdit.Text = NoDtIn
                    txtEdit.SelectAll()
                Else
                    b = SrchTable(box, dt)
                    If b >= 0 Then
                        ' 入力値が項目として存在している場合
                        .SelectedIndex = b
                        .ScrollIntoView(.Items(b))
                    End If
                End If
                .Visibility = Visibility.Visible
                TbSelF = True
                ' For the item column, ItemDspSub adds the side-switch button and the opposite
                ' side's list to the right of the box.
                If ItemInF = True Then
                    ItemDspSub(Grid, box, CShort(InOutF))
                    System.Windows.Forms.Application.DoEvents()
                End If
            End With
            Return 0

        Catch ex As Exception
            BaseLib205.ErrDisp("選択Box表示", ex.Message)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' 項目名ボックスの表示
    ''' </summary>
    Private Sub ItemDspSub(ByRef Grid As DataGrid, ByVal Mbox As ListBox, ByVal InOutF As Int16)
        ' The two captions differ only in their last word, and ItemBtnTxt(InOutF) picks one for
        ' cmdItem.
        Dim ItemBtnTxt(0 To 1) As String
        ItemBtnTxt(0) = "入金" & vbCrLf & "出金" & vbCrLf &
                    "切替" & vbCrLf & vbCrLf & vbCrLf &
                    vbCrLf & vbCrLf & " ←" & vbCrLf & "入金"
        ItemBtnTxt(1) = "入金" & vbCrLf & "出金" & vbCrLf &
                    "切替" & vbCrLf & vbCrLf & vbCrLf &
                    vbCrLf & vbCrLf & " ←" & vbCrLf & "出金"

        Dim txtHt, txtWd As Double, TopY, LeftX As Double
        With Mbox
            txtHt = .Height
            txtWd = .Width
            TopY = .GetValue(Canvas.TopProperty)
            LeftX = .GetValue(Canvas.LeftProperty)
        End With
        ' DG_SetControl takes the grid's coordinates.
        Dim gPt As Point = GridCanvas.TranslatePoint(New Point(LeftX, TopY), Grid) : LeftX = gPt.X : TopY = gPt.Y
        Grid205.DG_SetControl(Grid, cmdItem, LeftX + txtWd, TopY, -1, txtHt)

        With cmdItem
            .Content = ItemBtnTxt(InOutF)
            .Visibility = Visibility.Visible
        End With

        ' Setting ItemWdspF to 1 makes the opposite-side list appear here, and lets BoxChange and
        ' CopyBoxToCell hide it later.
        IT.ItemWdspF = 1
        Dim cmb As ListBox
        If IT.ItemWdspF <> 0 Then
            If InOutF <> 0 Then
                cmb = lstITEM(0)
            Else
                cmb = lstITEM(1)
            End If

            ' ***** リストボックス位置セット *****
            cmdItem.UpdateLayout() : LeftX += txtWd
            Grid205.DG_SetControl(Grid, cmb, LeftX + cmdItem.ActualWidth, TopY, txtWd, txtHt)

            With cmb
                .SelectedIndex = -1
                .Visibility = Visibility.Visible
            End With
        End If

    End Sub

    ''' <summary>
    ''' リストボックス内の項目を検索する
    ''' </summary>
    Private Function SrchListBox(ByVal Lbox As ListBox, ByVal dt As String) As Int32
        ' ＜返り値＞ Index = Lboxでの位置
        Dim Ldt As String = Trim(dt)
        ' Returns the first index whose trimmed text equals the trimmed dt, or -1 when none
        ' matches.
        SrchListBox = -1
        Dim i As Int32

        With Lbox
            For i = 0 To .Items.Count - 1
                If Trim(.Items(i)) = Ldt Then
                    SrchListBox = i  ' データを発見した場合
                    Exit For
                End If
            Next
        End With
    End Function

    ''' <summary>
    ''' 選択セルでの編集開始
    ''' </summary>
    Private Function GridEditStartSelected() As Int16
        ' Starts editing the selected cell, writing the previous edit back first.
        Dim nRow As Int32
        Dim nCol As Int32

        nRow = Grid205.DG_GetSelectedRowIndex(dGrid)
        nCol = Grid205.DG_GetSelectedColumnIndex(dGrid)

        Return GridEditStart(nRow, nCol, True)
    End Function

    ''' <summary>
    ''' 編集終了後、次のデータの編集を開始する
    ''' </summary>
    Private Sub GridEditStartNext(Optional ByVal Add As Int32 = 1)
        ' Writes the box back first. A result of 1 reopens the same cell, and other non-zero
        ' results hide the editor. After a successful write, GetNextPos2 finds the target: -1
        ' reopens the current cell, 1 goes to the new-entry line, and otherwise editing starts at
        ' the target, falling back to the current cell when it answers -2 or 1.
        Dim RetC As Int16
        Dim nRow As Int32
        Dim nCol As Int32

        RetC = CopyBoxToCell()
        If RetC <> 0 Then
            Grid205.DG_ClearSelectedCell(dGrid)
            If RetC = 1 Then
                RetC = GridEditStart(NowInRow, NowInCol, False)
            Else
                txtEdit.Visibility = Visibility.Hidden
                EditOnFlag = False
            End If
            Exit Sub
        End If

        ' nRow and nCol are copies, because GetNextPos2 changes them ByRef and NowInRow/NowInCol
        ' must still name the cell just written.
        nRow = NowInRow
        nCol = NowInCol
        ' 項目的に次の入力要求場所を求める
        RetC = GetNextPos2(dGrid, nRow, nCol, Add, 0)

        If RetC = -1 Then
            RetC = GridEditStart(NowInRow, NowInCol, False)
            Exit Sub
        End If

        Grid205.DG_ClearSelectedCell(dGrid)
        If RetC = 1 Then
            ' ***** 入力データ最終行＋１に登録カーソル移動 *****
            RetNewLine(dGrid)
            Exit Sub
        Else
            RetC = GridEditStart(nRow, nCol, False)
            If RetC = -2 Or RetC = 1 Then
                RetC = GridEditStart(NowInRow, NowInCol, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' 項目的に次の入力要求場所を求める
    ''' </summary>
    Public Function GetNextPos2(ByVal DG As DataGrid, ByRef nRow As Integer, ByRef nCol As Integer,
                                ByVal Add As Integer, Optional ByVal RowFlag As Int16 = 0) As Int16
        ' Add > 0 with RowFlag 0 moves right. It skips the shop cell on linked account rows, the
        ' deposit cell on withdrawal rows and the withdrawal cell once deposit is non-zero. At the
        ' balance column it wraps to the next row's day column, or returns 1 on the last row. A
        ' non-zero RowFlag moves rows instead, and Add < 0 moves left or up, returning -1 at the
        ' start.
        Dim PosI As Int16 = 0
        Dim MxCol As Int32
        Dim rowQ As Int32
        Dim ChgF As Boolean
        With DG
            ' MxCol is the last editable column index, not counting the fixed right columns.
            MxCol = (.Columns.Count - 1) - Grid205.DG_FixedRightCols
            rowQ = .Items.Count - 1
            If Add > 0 Then
                If RowFlag = 0 Then
                    ' ****  列移動の場合 **
                    If MxCol < nCol + Add Then
                        ' Wrapping is allowed only while a following data row exists. Otherwise 1
                        ' sends the caller to the new-entry line.
                        If nRow < NowDtQ - 1 Then
                            nRow += 1
                            ' The next row starts at the day column.
                            nCol = Grid205.DG_GetColNm(DayNm)
                        Else
                            Return 1
                        End If
                    Else
                        nCol += Add
                        ' The skip checks run one after another on the updated nCol, so a cell
                        ' reached by skipping the shop column is itself checked for the deposit
                        ' and withdrawal rules.
                        ChgF = CheckShopSkip2(nCol, nRow)
                        If ChgF Then
                            nCol = nCol + 1
                        End If
                        If Grid205.DG_GetDataX(nCol) = InMoneyNm Then
                            ' 出金行の場合は入金額をスキップ
                            If InOutRowF = 1 Then
                                nCol += 1
                            End If
                        End If
                        If Grid205.DG_GetDataX(nCol) = OutMoneyNm Then
                            ' 入金額が入力済みの場合は出金額をスキップ
                            If Val(RTrim(.Items(nRow).item(nCol - 1))) <> 0 Then
                                ' The cell left of the withdrawal column is read as the deposit
                                ' amount, so a non-zero deposit moves the cursor past withdrawal
                                ' to the balance test below.
                                nCol += 1
                            End If
                        End If
                        ' ※　カーソルが最大列を越えた場合
                        If nCol >= Grid205.DG_GetColNm(BlncNm) Then
                            ' At or past the balance column, the move wraps to the next row, or
                            ' returns 1 on the last row.
                            If nRow < NowDtQ - 1 Then
                                nRow += 1
                                nCol = Grid205.DG_GetColNm(DayNm)
                            Else
                                Return 1
                            End If
                        End If
                    End If
                Else
                    ' ****  行移動の場合 **
                    If nRow + Add <= rowQ Then
                        ' A row move past the last grid item returns 1, in the same way as a
                        ' column move past the last data row.
                        nRow += Add
                    Else
                        Return 1
                    End If
                End If

            ElseIf Add < 0 Then
                ' ****  列移動を行う場合 **
                If RowFlag = 0 Then
                    If Grid205.DG_FixedLeftCols > nCol + Add Then
                        ' ※　先頭列を越える場合
                        If nRow > Grid205.DG_FixedRows Then
                            nRow -= 1   ' 一行上がる
                            ' Wrapping backwards lands on the last editable column. With 1
                            ' fixed left column, nCol 1 and Add -1, nCol becomes MxCol -
                            ' DG_FixedRightCols.
                            nCol = MxCol - (Grid205.DG_FixedLeftCols - (nCol + Add)) - Grid205.DG_FixedRightCols + 1
                        Else
                            Return -1
                        End If
                    Else
                        nCol += Add
                    End If
                Else
                    ' ****  行を移動する場合 **
                    If Grid205.DG_FixedRows <= nRow + Add Then
                        ' A row move above the fixed rows returns -1, and the caller then keeps
                        ' the current cell.
                        nRow += Add
                    Else
                        Return -1
                    End If
                End If
            End If
        End With
        Return PosI
    End Function

    ''' <summary>
    ''' 入金/出金の切り替え
    ''' </summary>
    Private Sub cmdITEM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdItem.Click
        BoxChange(dGrid)
    End Sub

    ''' <summary>
    ''' 入金/出金の項目名ボックスを切り替える
    ''' </summary>
    Private Sub BoxChange(ByRef Grid As DataGrid)
        ' Hides the current item box, flips InOutF, and hides the list of the side now being
        ' edited. It then redraws the switch button and the opposite list, and opens the other
        ' side's item box at the current cell with empty text.
        Dim Mbox As ListBox = Nothing

        SetComboBox(Mbox, BoxFlag)
        Mbox.Visibility = Visibility.Hidden

        ' ※ InOutF の切り替え
        If InOutF Then
            InOutF = 0
        Else
            InOutF = 1
        End If

        If IT.ItemWdspF <> 0 Then
            ' After the flip, lstITEM(InOutF) holds the names of the new side, which now appear in
            ' the main box, so this copy is hidden.
            lstITEM(InOutF).Visibility = Visibility.Hidden
        End If

        ItemDspSub(Grid, Mbox, CShort(InOutF))

        ' BoxFlag follows the new side so that CopyBoxToCell checks the value against the right
        ' list.
        BoxFlag = InOutF
        SetComboBox(Mbox, BoxFlag)
        SelBoxOn(Mbox, Grid, "", NowInRow, NowInCol)

    End Sub

#End Region

#Region "***** 入出力データ入力用カーソル・一般 *****"
    ''' <summary>
    ''' 全てのデータ入力用ボックスを見えなくする
    ''' </summary>
    Private Sub AllTbBoxOff()
        ' Hides the calendar, the number board, all six pick lists and the switch button. ItemInF
        ' and TbSelF are cleared, so a later write-back takes the box as plain text.
        dCalendar.Visibility = Visibility.Hidden
        If frmNumBd.Visibility = Visibility.Visible Then
            frmNumBd.NumBdOff()
        End If

        cboITEM(0).Visibility = Visibility.Hidden
        cboITEM(1).Visibility = Visibility.Hidden
        lstITEM(0).Visibility = Visibility.Hidden
        lstITEM(1).Visibility = Visibility.Hidden
        cboBrkDn.Visibility = Visibility.Hidden
        cboShop.Visibility = Visibility.Hidden

        cmdItem.Visibility = Visibility.Hidden

        ItemInF = False
        TbSelF = False
    End Sub

    ''' <summary>
    ''' フォーカス位置の記録
    ''' </summary>
    Private Sub KpFocus(ByVal c As Control)
        ' Only records the control; FocusStat saves and restores it.
        FocusCtrl = c
    End Sub

    Private Sub EditBoxOn()
    End Sub

    ''' <summary>
    ''' 日付順でない状態の場合に、並び替えを行う
    ''' </summary>
    Private Function SortCheck() As Int16
        ' Returns 0 when the rows were already sorted or the user agreed and the sort was done.
        ' Otherwise it returns the MsgYesNo answer, which callers take as a refusal.
        If PreSortF Then
            SortCheck = frmMsg.MsgYesNo("まず入出力ﾃﾞｰﾀを日付順に並び替えます。" & vbCrLf &
                                       "よろしいですか？", "前処理", Nothing, 0, 0, 0)

            If SortCheck = 0 Then
                InDtSort2(dGrid, NowDtQ)
                InDtChngF = True
                PreSortF = False
            End If
        End If
    End Function

    ''' <summary>
    ''' 入出金データの再読込み
    ''' </summary>
    ''' <param name="flag">1 = 後, -1 = 前, 0 = 指定年月</param>
    Public Function ReReadIoData(ByVal flag As Int16, ByVal year As Int16, ByVal Month As Int16) As Int16
        ' flag 1 loads the data after the shown range, -1 the data before it, and 0 the month
        ' given by year and Month. Unsorted rows must be sorted first; declining returns -1 and
        ' nothing is loaded.
        Dim wStr As String, Wstr1 As String, KpNonScrlF As Boolean

        ' The final return value is ChangeElvara's result. Callers use a non-negative value as
        ' the item index to scroll to.
        ReReadIoData = 0

        With txtEdit
            ' flag 0 for the month already shown at the end is worded as a forced write. Other
            ' requests are worded as loading other data.
            If flag = 0 And year = ElvaraInf.DspYear2 And Month = ElvaraInf.DspMonth2 Then
                Wstr1 = "強制書込み"
            Else
                Wstr1 = "別データ読込み"
            End If
            wStr = "入力済みﾃﾞｰﾀを日付順に並べ替えてから" & Wstr1 & "します。" & vbCrLf &
                   "よろしいですか？"
            ' Any open edit is closed without writing it back before the rows are replaced.
            ReReadIoData = GridEditEnd(False)

            If PreSortF = True Then
                ' *** 日付順に並べ替える ***
                ReReadIoData = frmMsg.MsgYesNo(wStr, "並べ替え確認", Nothing, 0, 0, 0)
                If ReReadIoData <> 0 Then
                    ' キャンセル時
                    Return -1
                End If
                InDtSort2(dGrid, NowDtQ)
                System.Windows.Forms.Application.DoEvents()
                InDtChngF = True
                PreSortF = False
            End If
        End With

        ' The wait cursor covers the file read, and NonScrlF is saved and restored so the reload's
        ' scrolling is ignored without changing the caller's setting.
        Me.Cursor = System.Windows.Input.Cursors.Wait
        KpNonScrlF = NonScrlF
        NonScrlF = True

        ' ファイルからデータを取り出し
        ReReadIoData = ChangeElvara(flag, year, Month)
        System.Windows.Forms.Application.DoEvents()
        NonScrlF = KpNonScrlF
        Me.Cursor = System.Windows.Input.Cursors.Arrow

    End Function

#End Region

#Region "***** データの保存・復帰関連 *****"
    ''' <summary>
    ''' 行の日付を数値(yyyyMMdd)で求める
    ''' </summary>
    Private Function GetGridDate(ByVal row As Int16) As Int32
        Dim tnt, tnm, ttd As Int32
        Dim nm As Int16
        With dGrid
            nm = Grid205.DG_GetColNm(YearNm)
            tnt = CInt(.Items(row).item(nm)) + 2000
            tnm = CInt(.Items(row).item(nm + 1))
            ttd = CInt(.Items(row).item(nm + 2))
        End With

        ' Builds yyyyMMdd as a number: year 24, month 3 and day 5 give 20240305. Numbers in this
        ' form compare in date order.
        GetGridDate = tnt * 10000 + tnm * 100 + ttd
    End Function

    ''' <summary>
    ''' グリッド内で更新等があった場合に情報確定
    ''' </summary>
    ''' <remarks>0 = 終了 </remarks>
    Public Function InDataRegEnd(ByVal SortF As Int16) As Int16
        ' Commits the open edit, writes the tables, and then checks whether the row just edited
        ' breaks date order with its neighbours. If it does, a sort is offered. Returns -1 when
        ' the edit or the table write is refused, or when SortF is 2 and the sort is declined;
        ' otherwise 0.
        Dim tDate As Integer
        Dim tDate2 As Integer
        Dim BckRow As Integer
        Dim BckCol As Integer
        Dim bmJmp As Integer
        Dim CalDateF As Int16

        ' A value that still needs fixing keeps the editor open, and the caller stops its action.
        If GridEditEnd(True) <> 0 Then
            Return -1
        End If

        Grid205.DG_ClearSelectedCell(dGrid)

        ' *** テーブルファイル書込み ***
        If TableWrite() <> 0 Then Return -1

        BckRow = NowInRow
        BckCol = NowInCol
        ' No cell has been edited yet, so there is no row to check.
        If BckRow < 0 Or BckCol < 0 Then
            Return 0
        End If

        With dGrid
            bmJmp = Grid205.DG_GetDataY(BckRow)
            ' The new-entry line is not part of the stored data yet, so its date is not checked.
            If bmJmp > NowDtQ Then
                ' 新規入力行
            ElseIf NowDtQ < 2 Then
                ' With fewer than two entries the order cannot be broken.
                PreSortF = False
            ElseIf PreSortF = False Then
                tDate = GetGridDate(CShort(BckRow))
                tDate2 = GetGridDate(CShort(BckRow - 1))

                ' 20240310 below 20240312 marks the data unsorted. Unless the row is the last
                ' entry, it is also compared with the row below.
                If tDate < tDate2 Then
                    PreSortF = True
                ElseIf bmJmp < NowDtQ Then
                    ' ※　最終行でない場合は次の行と比較
                    tDate2 = GetGridDate(CShort(BckRow + 1))
                    If tDate > tDate2 Then
                        PreSortF = True
                    End If
                End If
            End If
        End With

        If PreSortF Then
            CalDateF = SortCheck()
            ' With SortF 2, declining the sort restores focus and blocks the caller's action.
            ' Other SortF values return 0 and leave the rows unsorted.
            If CalDateF <> 0 And SortF = 2 Then
                FocusStat(2)
                Return -1
            End If
        End If

        Return 0

    End Function

    Private Sub InModeToSelMode()

    End Sub

    Private Sub SelModeToInMode()

    End Sub

    ''' <summary>
    ''' 新規行入力位置を設定する
    ''' </summary>
    Public Sub RetNewLine(ByRef Grid As DataGrid)
        ' Prepares the row after the last entry. It copies the previous row's year, month and day,
        ' blanks the next eight columns, and then starts editing at the day cell. A negative
        ' result closes the edit, and 1 reopens the current cell.
        Dim Newcol As Int16, NewRow As Int16, CopyCnt As Int32, rtn As Int16

        ' With no entries there is no previous row to copy the date from.
        If NowDtQ = 0 Then Exit Sub  ' *** 入力データが空の場合 ***

        With Grid
            Newcol = Grid205.DG_GetColNm(YearNm)
            NewRow = Grid205.DG_GetRowNm(NowDtQ + 1)
            ' 前行の日付をコピー
            For CopyCnt = 0 To 2
                .Items(NewRow).item(Newcol + CopyCnt) = .Items(NewRow - 1).item(Newcol + CopyCnt)
            Next
            For CopyCnt = 3 To 10
                .Items(NewRow).item(Newcol + CopyCnt) = ""
            Next

            ' Year, month and day sit in three adjacent columns, so two columns after the year is
            ' the day cell.
            Newcol += 2
            Grid205.DG_ClearSelectedCell(dGrid)
            ' *** 最下行のカーソルセット ***
            NonScrlF = True
            ' CheckF True writes back whatever was open before the cursor moves, including when
            ' this runs as the Escape handler.
            rtn = GridEditStart(NewRow, Newcol, True)
            If rtn < 0 Then
                GridEditEnd(False)
            ElseIf rtn = 1 Then
                Grid205.DG_ClearSelectedCell(dGrid)
                rtn = GridEditStart(NowInRow, NowInCol, False)
            End If
            NonScrlF = False
        End With
    End Sub

    ''' <summary>
    ''' 現在行の入力を再開する
    ''' </summary>
    Public Sub RetNowLine(ByRef Grid As DataGrid)
        ' Restarts editing at the day cell of NowInRow, writing the open edit back first. A
        ' negative result closes the edit, and 1 reopens the current cell.
        Dim rtn As Int16

        Grid205.DG_ClearSelectedCell(dGrid)

        NonScrlF = True
        ' The current line restarts at the day column.
        Dim newCol As Int16 = Grid205.DG_GetColNm(DayNm)
        rtn = GridEditStart(NowInRow, newCol, True)
        If rtn < 0 Then
            GridEditEnd(False)
        ElseIf rtn = 1 Then
            Grid205.DG_ClearSelectedCell(dGrid)
            rtn = GridEditStart(NowInRow, NowInCol, False)
        End If
        NonScrlF = False
    End Sub

#End Region

#Region "***** データグリッド描画関連 *****"

    Private Sub dGrid_AutoGeneratedColumns(sender As System.Object, e As System.EventArgs) Handles dGrid.AutoGeneratedColumns
    End Sub

    Private Sub dGrid_ColumnHeaderDragCompleted(sender As Object, e As System.Windows.Controls.Primitives.DragCompletedEventArgs) Handles dGrid.ColumnHeaderDragCompleted
    End Sub

    Private Sub Dgrid_GotFocus(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles dGrid.GotFocus
    End Sub

    Private Sub Dgrid_LostFocus(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles dGrid.LostFocus
    End Sub

    Private Sub Dgrid_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles dGrid.PreviewKeyDown
    End Sub

    ''' <summary>
    ''' マウスによるデータ入力開始要求
    ''' </summary>
    Private Sub Dgrid_PreviewMouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles dGrid.PreviewMouseLeftButtonUp
        Dim Rtn As Int16
        ' A click that arrives while NonScrlF is set is ignored once, and the flag is cleared so
        ' the next click starts an edit.
        If NonScrlF = True Then
            NonScrlF = False
            Exit Sub
        End If

        ' -1 and -2 close the editor without opening another. 1 reopens the current cell so the
        ' value can be fixed.
        Rtn = GridEditStartSelected()
        If Rtn = -1 Then
            GridEditEnd(False)
        ElseIf Rtn = -2 Then
            GridEditEnd(False)    ' フォーカスのみ移動
        ElseIf Rtn = 1 Then
            Grid205.DG_ClearSelectedCell(dGrid)
            Rtn = GridEditStart(NowInRow, NowInCol, False)
        End If

        If ItemScrlF Then
            ItemScrlF = False
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' CheckFlag True writes the box back first. A result of 1 reopens the editor and returns -1.
    ''' Any other result hides the editor and returns 0, including a negative write-back result.
    ''' </summary>
    Private Function GridEditEnd(Optional ByVal CheckFlag As Boolean = True) As Int16
        Dim Rtn As Int16

        Grid205.DG_ClearSelectedCell(dGrid)

        If CheckFlag Then
            ' *** 編集項目の値をグリッド上に反映させる ***
            Rtn = CopyBoxToCell()
        Else
            Rtn = 0
        End If
        If Rtn = 1 Then
            ' 編集を継続する場合
            GridEditStart(NowInRow, NowInCol, False)
            Rtn = -1
        Else
            txtEdit.Visibility = Visibility.Hidden       ' 編集を終了する場合
            EditOnFlag = False
            Rtn = 0
        End If

        If Rtn = 0 Then OnePtHelp(0, -1)
        Return Rtn
    End Function

    Private Sub GridScroll_ScrollChanged(sender As Object, e As System.Windows.Controls.ScrollChangedEventArgs) Handles GridScroll.ScrollChanged
        ' Reacts only to vertical scrolls while rows are loaded. NonScrlF blocks re-entry while
        ' GridScrollPrcs scrolls the grid itself.
        If e.VerticalChange = 0 Then Exit Sub
        If NowDtQ = 0 Then Exit Sub
        If NonScrlF Then Exit Sub
        NonScrlF = True
        GridScrollPrcs(e)
        NonScrlF = False
    End Sub

    Private Sub dGrid_LoadingRow(sender As Object, e As DataGridRowEventArgs) Handles dGrid.LoadingRow
        ' Row headers are the 1-based index plus the fixed row count, so index 0 with one fixed
        ' row shows 2.
        e.Row.Header = e.Row.GetIndex() + 1 + Grid205.DG_FixedRows
    End Sub

    Private Sub dGrid_UnloadingRow(sender As Object, e As DataGridRowEventArgs) Handles dGrid.UnloadingRow
    End Sub

    ''' <summary>
    ''' グリッドスクロール時の処理
    ''' </summary>
    Private Sub GridScrollPrcs(ByVal e As System.Windows.Controls.ScrollChangedEventArgs)
        Dim MvLine As Int16

        NonScrlF = True
        ' The open edit is written back first. A value that must be fixed cancels the reaction, so
        ' the grid is not reloaded under it.
        If GridEditEnd(True) <> 0 Then
            NonScrlF = False
            Exit Sub
        End If
        NonScrlF = True

        With dGrid
            Dim ScrlChg As Int32
            ScrlChg = e.VerticalChange
            Dim ScrlOft As Int32
            ScrlOft = e.VerticalOffset
            Dim LstRow As Int32

            ' LstRow is the grid row of the last entry and is the point the view snaps back to
            ' when no load happens.
            LstRow = Grid205.DG_GetRowNm(NowDtQ)
            ' Scrolling down past the last data row either snaps back (all data loaded, or the
            ' load declined) or loads later data.
            If ScrlChg > 0 And ScrlOft > LstRow Then
                ' ※ 最下行を越えて下へスクロールした場合
                If Math.Abs(DataPosF) = 2 Then
                    ' 全データ表示中
                    .ScrollIntoView(.Items(LstRow))
                Else
                    ' SelReRead asks first. On 0, ReReadIoData loads the later data and the grid
                    ' scrolls to the row it returns; a refusal snaps back to LstRow.
                    MvLine = SelReRead(1)
                    If MvLine = 0 Then
                        MvLine = ReReadIoData(1, 0, 0)
                        If MvLine >= 0 Then
                            .ScrollIntoView(.Items(MvLine))
                        End If
                    Else
                        .ScrollIntoView(.Items(LstRow))
                    End If
                End If

            ElseIf ScrlChg < 0 And ScrlOft < 1 Then
                ' ※ 先頭行を越えて上へスクロールした場合
                If DataPosF >= 0 Then
                    ' A DataPosF of 0 or more means earlier data can be loaded; the same
                    ' ask-then-load steps run for the earlier side.
                    MvLine = SelReRead(-1)
                    If MvLine = 0 Then
                        MvLine = ReReadIoData(-1, 0, 0)
                        If MvLine >= 0 Then
                            .ScrollIntoView(.Items(MvLine))
                        End If
                    Else
                        MvLine = -1
                    End If
                End If
            End If

        End With
        NonScrlF = False
    End Sub

    ''' <summary>
    ''' グリッドスクロール時の処理（旧）
    ''' </summary>
    Private Sub GridScrollPrcsOld(ByVal e As System.Windows.Controls.ScrollChangedEventArgs)
        OnScrollFlag = True

        GridEditEnd()
        OnScrollFlag = False

        NonScrlF = True
        NonScrlF = False
    End Sub

    ''' <summary>
    ''' 前後のデータを読み込むかを確認する
    ''' </summary>
    ''' <param name="flag">1 = 後, -1 = 前</param>
    ''' <returns> = 0 : 読み込む
    ''' = -1 : 中止</returns>
    Private Function SelReRead(ByVal flag As Int16) As Int16
        ' The message names the shown end date for flag 1 and the shown start date otherwise,
        ' formatted by DateConv. Msg205 returns 0 for the first of the two buttons, which means
        ' load.
        Dim WStr As String
        Dim ncd As Int16
        Dim BtnMsg As String
        Dim MsgCap As String

        If flag = 1 Then
            WStr = DateConv(Format(ElvaraInf.DspYear2, "") & Format(ElvaraInf.DspMonth2, "00") & Format(ElvaraInf.DspDay2, "00"), "/")
            MsgCap = "後"
        Else
            WStr = DateConv(Format(ElvaraInf.DspYear1, "") & Format(ElvaraInf.DspMonth1, "00") & Format(ElvaraInf.DspDay1, "00"), "/")
            MsgCap = "前"
        End If

        ncd = 2
        Dim itm(1) As String
        itm(0) = "Ｏ Ｋ"
        itm(1) = "中 止"

        BtnMsg = WStr & "より" & MsgCap & "のデータを読み込みます。"

        If frmMsg.Msg205(ncd, itm, BtnMsg, "入出金データの読み替え") = 0 Then
            SelReRead = 0
        Else
            SelReRead = -1
        End If
    End Function

    ''' <summary>
    ''' 選択中のセルを入力位置とする
    ''' </summary>
    Private Sub SetNowInPos()
        NowInRow = Grid205.DG_GetSelectedRowIndex(dGrid)
        NowInCol = Grid205.DG_GetSelectedColumnIndex(dGrid)
    End Sub

#End Region

#Region "***** ComboBox関連 *****"
    ''' <summary>
    ''' 変数に対し、リストBOXの参照を登録する
    ''' </summary>
    Private Sub SetComboBox(ByRef box As ListBox, ByVal BoxFlag As Int16)
        ' A BoxFlag outside 0 to 3 leaves box unchanged, so callers passing Nothing would keep
        ' Nothing.
        Select Case BoxFlag
            Case 0, 1
                box = cboITEM(BoxFlag)
            Case 2
                box = cboBrkDn
            Case 3
                box = cboShop
        End Select
    End Sub

    ''' <summary>
    ''' 現在編集中の内容を、エディットボックス内からグリッド上にコピーを行う
    ''' </summary>
    ''' <returns>0=正常 , 1=編集継続, -1=入力エラー, -2=対象外</returns>
    Private Function CopyBoxToCell() As Int16
        ' Result: 0 written or nothing to do, 1 keep editing, -1 refused, -2 no valid target. For
        ' a pick-list cell, text that is not in the list may be registered in the table that
        ' GetTblInfo names, and with learning on a selected entry goes to TblLearn. CheckInData
        ' then decides whether the value is written.
        Dim rtNum As Int16
        Dim UpdtBc As String
        Dim ItNm As Int16
        Dim cellStr As String
        Dim svR As Int16 = -2
        Dim tbSel As Boolean
        Dim txtvl As String
        Dim scrlRow As Integer
        Dim Mbox As ListBox = Nothing
        Dim TblNo As Int16
        Dim msg As String
        Dim TblNm As Int16
        Dim dt As String
        Dim TblF As Boolean
        Dim TblNam As String

        ' The Do ... Loop While 1 = 0 block runs once and exits early on any reason not to write:
        ' no position, a row past NowDtQ or a column past 8, a hidden editor, or Nothing text. svR
        ' then stays -2.
        Do
            If EditOnFlag = False Then Return 0

            If NowInRow < 0 Or NowInCol < 0 Then
                ' *** 定義域外の場合 ***
                Exit Do
            End If
            If NowInRow > NowDtQ - 1 + 1 Or NowInCol > 8 Then
                Exit Do
            End If

            If txtEdit.Visibility = Visibility.Hidden Then
                Exit Do
            End If

            txtvl = txtEdit.Text
            If IsNothing(txtvl) Then
                Exit Do
            End If

            svR = 0
        Loop While 1 = 0

        If svR = -2 Then Return svR

        UpdtBc = ""
        With dGrid
            tbSel = TbSelF
            If tbSel Then
                ItNm = Grid205.DG_GetDataX(NowInCol)
                TblF = False
                SetComboBox(Mbox, BoxFlag)
                dt = txtEdit.Text
                TblNam = ""
                ' Text that matches an entry counts as a table value, and empty text is never
                ' offered for registration.
                If SrchTable(Mbox, dt) < 0 Then
                    ' *** 項目に存在しない場合は登録を確認 ***
                    If RTrim(dt) <> "" Then
                        TblNo = GetTblInfo(CShort(InOutF), ItNm, Brec, TblNm, TblNam)
                        If TblNo >= 0 Then
                            msg = "[" & RTrim(dt) & "]を" & TblNam & "に登録しますか？"
                            rtNum = frmMsg.MsgYesNo(msg, TblNam, Nothing, 0, 0, 0)
                            If rtNum = 0 Then
                                Mbox.Items.Add(RTrim(dt))
                                ' An item name is also added to the lstITEM list of the same side,
                                ' so both copies of the item list stay the same.
                                If TblNo = 0 Then lstITEM(TblNm).Items.Add(RTrim(dt))
                                rtNum = TblAdd(TblNo, TblNm, dt, False)
                                TableChangeF(TblNo) = 1
                                Beep()
                                TblF = True
                            End If
                        End If
                    End If
                Else
                    TblF = True
                End If
                UpdtBc = dt
                ' The NoDtIn placeholder means no value: the cell gets empty text, and nothing is
                ' learned.
                If UpdtBc = NoDtIn Then
                    UpdtBc = ""
                    TblF = False
                End If

                ' *** テーブル学習 ***
                If TblF And IT.TbLearnF <> 0 And Mbox.SelectedIndex >= 0 Then
                    ' TblNam is still empty when the value was found without registration, so the
                    ' table is looked up here before learning.
                    If TblNam = "" Then TblNo = GetTblInfo(CShort(InOutF), ItNm, Brec, TblNm, TblNam)
                    If TblNo >= 0 Then TblLearn(TblNo, TblNm, CStr(Mbox.Items(Mbox.SelectedIndex)))
                End If

                ' An empty item on a new line leaves the row's side undecided (-1) and keeps the
                ' box side in InOutBoxF. Otherwise the row takes the side of the list used.
                If ItemInF And NewLineF = 1 And RTrim(UpdtBc) = "" Then
                    InOutRowF = -1
                    InOutBoxF = CShort(InOutF)
                Else
                    InOutRowF = CShort(InOutF)
                End If
                If ItemInF Then
                    If NewLineF <> 0 Then NewLineInOutF = InOutRowF
                End If
                cmdItem.Visibility = Visibility.Hidden
                lstITEM(0).Visibility = Visibility.Hidden
                lstITEM(1).Visibility = Visibility.Hidden
                ItemInF = False
                TbSelF = False
            Else
                UpdtBc = txtEdit.Text
            End If

            cellStr = .Items(NowInRow).item(NowInCol)
            ' scrlRow is the grid's bottom visible row, used when CheckInData returns 1 and the
            ' row must be scrolled into view.
            If GridDispLineQ < 0 Then
                Me.GridDispLineQ = Grid205.DG_GetDispLineQ(dGrid, NowInRow)
            End If
            If GridDispLineQ > 0 Then
                scrlRow = NowInRow + GridDispLineQ - Grid205.DG_GetDispLineNm(dGrid, NowInRow)
            End If

            ' *** 入力データのチェック ***
            rtNum = CheckInData(UpdtBc, NowInCol, NowInRow)
            If rtNum = 1 And GridDispLineQ > 0 Then .ScrollIntoView(.Items(scrlRow))
            ' CheckInData returns 0 and 3 as accept, 2 to restore the cell's earlier text in plain
            ' boxes, 1 to keep editing and -1 for an error.
            If rtNum = 3 Then rtNum = 0
            ' Plain boxes show the checked text. For 2 the box is reset from the cell through
            ' CnvInData with ToEdit.
            If Not tbSel Then
                If rtNum <> 2 Then
                    txtEdit.Text = UpdtBc
                Else
                    ' 元のデータに戻す
                    cellStr = .Items(NowInRow).item(NowInCol)
                    txtEdit.Text = CnvInData(CShort(Grid205.DG_GetDataX(NowInCol)), cellStr, ToEdit)
                    UpdtBc = txtEdit.Text
                End If
            End If
            ' All helpers are hidden before the write, so a reopened editor starts with clean
            ' helper state.
            AllTbBoxOff()

            ' *** データグリッドにデータを書込む ***
            If rtNum = 0 Then
                ' Only a result of 0 writes to the cell; ToGrid converts the box text to the
                ' stored form.
                .Items(NowInRow).item(NowInCol) = CnvInData(CShort(Grid205.DG_GetDataX(NowInCol)), UpdtBc, ToGrid)
            End If
            If rtNum = -1 Then
                svR = -1
            ElseIf rtNum = 1 Then
                svR = 1
            End If
        End With
        Return svR
    End Function

    ''' <summary>
    ''' 登録先テーブルの情報
    ''' </summary>
    ''' <returns>0=項目名, 1=内訳・備考, 2=店名・相手先, -1=登録先なし</returns>
    Private Function GetTblInfo(ByVal InOutF As Int16, ByVal ItNm As Int16, ByVal Brec As Int16,
                                ByRef nm As Int16, ByRef TblNam As String) As Int16
        ' ItemInF takes precedence over ItNm. The breakdown and shop tables return -1 when Brec is
        ' 0, because those tables are kept per item.
        If ItemInF Then
            ' *** 項目名選択欄の場合 ***
            If InOutF = 0 Then
                TblNam = "入金項目名"
                nm = 0
            Else
                TblNam = "出金項目名"
                nm = 1
            End If
            GetTblInfo = 0
        ElseIf ItNm = BrkDnNm Then
            ' *** 内訳項目選択時 ***
            TblNam = "内訳・備考"

            If Brec = 0 Then
                Return -1
            Else
                nm = Brec
                Return 1
            End If

        Else
            ' *** 店名・相手先選択時 ****
            TblNam = "店名・相手先"

            If Brec = 0 Then
                Return -1
            Else
                nm = Brec
                Return 2
            End If
        End If
    End Function

#End Region

#Region "***** テキストボックス・位置関連 *****"

    Private Sub txtEdit_LostFocus(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles txtEdit.LostFocus
    End Sub

    Private Sub Dgrid_SelectedCellsChanged(sender As System.Object, e As System.Windows.Controls.SelectedCellsChangedEventArgs) Handles dGrid.SelectedCellsChanged
    End Sub

    ''' <summary>
    ''' Canvas内コントロールの位置設定
    ''' </summary>
    Public Sub SetCanvasControl(ByRef c As Control, Optional ByVal l As Int32 = Nothing, Optional ByVal t As Int32 = Nothing,
                                Optional ByVal w As Int32 = Nothing, Optional ByVal h As Int32 = Nothing)
        If IsNothing(l) = False Then
            Canvas.SetLeft(c, l)
        End If
        If IsNothing(l) = False Then
            Canvas.SetTop(c, t)
        End If
        If IsNothing(w) = False Then
            c.Width = w
        End If
        If IsNothing(h) = False Then
            c.Height = h
        End If
    End Sub

    ''' <summary>
    ''' 書込み開始位置が定義域内にあるか
    ''' </summary>
    ''' <returns>0:定義域内, 1:位置を変更, -1:新規行へ, -2:入力キャンセル</returns>
    Private Function CsrPosCheck(ByRef row As Int32, ByRef col As Int32) As Int16
        ' Static ExitF turns a nested call into an immediate 0 while the outer check is still
        ' running its dialogs or reloads. Result: 0 in range, 1 position changed, -1 new-entry
        ' line, -2 cancel. row and col are changed ByRef when the position moves.
        Static ExitF As Boolean
        Dim Blnc As Integer
        Dim Rtn As Int16

        ' *** 再入の防止 ***
        If ExitF = True Then Return 0
        ExitF = True

        ' 入出金データが一件もない場合
        If NowDtQ = 0 Then
            ' With no entries every position is accepted, and ExitF is cleared before returning.
            ExitF = False
            Return 0
        End If

        ' ****** 現在のカーソル行、列の内容チェック ******
        With dGrid
            Dim Idcol As Int16
            Dim sRow As Int16

            Rtn = 0

            Idcol = Grid205.DG_GetDataX(col)
            sRow = Grid205.DG_GetDataY(row)
            ' A column beyond data item colQ is pulled back to colQ's column.
            If Idcol > colQ Then
                col = Grid205.DG_GetColNm(colQ)
                Rtn = 1
            ElseIf sRow = 1 Then
                ' ****** 先頭行（残高行）の場合 ******
                If DataPosF < 0 Then
                    ' On the balance row with DataPosF below 0, only the balance item (BlncNm) can
                    ' be changed.
                    If Idcol = BlncNm Then
                        ' *** 初期残高の変更 ***
                        If frmMsg.MsgYesNo("初期残高を変更してもよろしいですか ?", "初期残高 変更", Nothing, 0, 0, 0) = 0 Then
                            ' The dialog repeats until it is cancelled (-1) or a value from 0 to
                            ' MaxMoney is entered. SetFirstBlnc stores the value, and InDtChngF
                            ' marks the data for writing.
                            Do
                                Blnc = frmNumBd.NumBdInput("初期残高を入力して[Enter]", -1, -1, -1, -1)
                                If Blnc = -1 Then Exit Do

                                ' Values outside 0 to MaxMoney are refused and asked for
                                ' again.
                                If Blnc < 0 Or Blnc > MaxMoney Then
                                    frmMsg.MsgOK("入力内容が異常です", "初期残高入力", Nothing, 0, 0)
                                Else
                                    txtEdit.Text = Format(Blnc, "")
                                    ' 初期残高の更新
                                    SetFirstBlnc(dGrid, Blnc)
                                    System.Windows.Forms.Application.DoEvents()
                                    InDtChngF = True
                                    Exit Do
                                End If
                            Loop While True
                        End If
                        ' -2 stops GridEditStart, so no cell editor opens on the balance row after
                        ' the dialog.
                        Rtn = -2
                    Else
                        ' Other columns of the balance row move the cursor one row down to the
                        ' first entry.
                        Beep()
                        row += 1
                        Rtn = 1
                    End If
                Else
                    ' ※　前のデータを読み込む
                    Rtn = ReReadIoData(-1, 0, 0)
                    ' When earlier data loads, the cursor moves to the row that ReReadIoData
                    ' returns. If loading fails or is declined, it drops to the first entry.
                    If Rtn >= 0 Then
                        .ScrollIntoView(.Items(Rtn))
                        row = Rtn : Rtn = 0
                    Else
                        Beep()
                        row += 1
                        Rtn = 1
                    End If
                End If
            ElseIf sRow > NowDtQ Then
                ' 登録データの範囲外の行
                If Math.Abs(DataPosF) = 2 Then
                    ' With all data loaded, only the new-entry line just after the last entry
                    ' stays editable. Any row further down returns -1.
                    If sRow > NowDtQ + 1 Then Rtn = -1
                Else
                    ' ※　後のデータを読み込む
                    Rtn = ReReadIoData(1, 0, 0)
                    ' When later data loads, the grid scrolls to the returned row and the position
                    ' is kept. Otherwise the cursor goes back to the last entry.
                    If Rtn >= 0 Then
                        .ScrollIntoView(.Items(Rtn))
                        Rtn = 0
                    Else
                        row = Grid205.DG_GetRowNm(NowDtQ)
                        Beep()
                        Rtn = 1
                    End If
                End If
            End If
        End With

        ' Every path that gets this far clears the guard before returning.
        ExitF = False
        Return Rtn

    End Function

    Private Sub txtEdit_PreviewKeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles txtEdit.PreviewKeyDown
        Dim Add As Int16
        With dGrid
            ' Enter moves to the next cell and Shift+Enter to the previous one. Escape goes to the
            ' new-entry line, where GridEditStart still writes the box back first.
            Select Case e.Key
                Case Key.Return
                    e.Handled = True
                    Add = 1
                    If e.KeyboardDevice.Modifiers = ModifierKeys.Shift Then
                        Add = -1
                    End If
                    GridEditStartNext(Add)
                Case Key.Cancel, Key.Escape
                    e.Handled = True
                    RetNewLine(dGrid)
            End Select
        End With
    End Sub

    Private Sub txtEdit_KeyDown(sender As Object, e As KeyEventArgs) Handles txtEdit.KeyDown
    End Sub

#End Region

#Region "***** テスト用スタブ *****"
    Private Sub cmdTest_KeyDown205(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Tmsg("cmdTest:KeyDown")
    End Sub
    Private Sub Tmsg(ByVal msg As String)
        ' ※　実機での使用時は表示を行わない。
    End Sub
    Private Sub MainWindow_TouchEnter(sender As Object, e As System.Windows.Input.TouchEventArgs) Handles Me.TouchEnter
        Tmsg("MainWindow_TouchEnter")
    End Sub
    Private Sub Dgrid_CurrentCellChanged(sender As System.Object, e As System.EventArgs) Handles dGrid.CurrentCellChanged
    End Sub
    Private Sub Dgrid_KeyDown(sender As Object, e As KeyEventArgs) Handles dGrid.KeyDown
        Tmsg("KeyDown:")
    End Sub
    Private Sub Dgrid_TouchDown(sender As System.Object, e As System.Windows.Input.TouchEventArgs) Handles dGrid.TouchDown
        Tmsg("Dgrid_TouchDown")
    End Sub
    Private Sub Dgrid_TouchEnter(ByVal sender As System.Object, ByVal e As System.Windows.Input.TouchEventArgs) Handles dGrid.TouchEnter
        Tmsg("Dgrid_TouchEnter")
    End Sub

    Private Sub Dgrid_TouchLeave(ByVal sender As System.Object, ByVal e As System.Windows.Input.TouchEventArgs) Handles dGrid.TouchLeave
        Tmsg("Dgrid_TouchLeave")
    End Sub

    Private Sub Dgrid_TouchMove(ByVal sender As System.Object, ByVal e As System.Windows.Input.TouchEventArgs) Handles dGrid.TouchMove
        Tmsg("Dgrid_TouchMove")
    End Sub
    Private Sub Dgrid_TouchUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.TouchEventArgs) Handles dGrid.TouchUp
        Tmsg("Dgrid_TouchUp")
    End Sub
#End Region

#Region "***** メインメニュー処理 *****"
    ''' <summary>
    ''' Close goes through MainWindow_Closing, which asks for confirmation, commits the edit and
    ''' writes the data.
    ''' </summary>
    Private Sub menuExit_Click(sender As Object, e As RoutedEventArgs)
        Me.Close()
    End Sub

    Private Sub OpenCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
    End Sub

    Private Sub OpenCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        Dim dialog As New OpenFileDialog()
        If dialog.ShowDialog() = True Then
            Using reader As New System.IO.StreamReader(dialog.FileName, System.Text.Encoding.GetEncoding("SJIS"))
            End Using
        End If
    End Sub

    ''' <summary>
    ''' メインメニューボタンをクリックした。
    ''' </summary>
    Private Sub cmdMenu_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' Tag 0 is help, 1 file and 2 exit. Except for help, the open edit and tables are
        ' committed first, and a refusal restores focus and stops.
        Dim UbtnNo As Int16 = CType(sender.tag, Short)
        Dim Finish As Int16
        Dim ncd As Int16

        ' カーソル移動前のデータ保存関連
        FocusStat(0)

        ' 未入力データの強制保存
        If UbtnNo <> 0 Then
            If InDataRegEnd(2) <> 0 Then
                ' 記録失敗
                FocusStat(2)
                Exit Sub
            End If
        End If

        Select Case UbtnNo

            Case 2
                MenuSel = MfilEnd

            Case 1
                ' *** ファイル処理の選択 ***
                Dim Sname(3) As String
                Dim FlF As Int16 = -1

                FlF += 1
                Sname(FlF) = "入出金データの上書き保存"
                FlF += 1
                Sname(FlF) = "各データの保管"
                FlF += 1
                Sname(FlF) = "保管データの復帰"
                FlF += 1
                Sname(FlF) = "開始日付の変更"

                ' SubMenu returns the 1-based choice here and a negative value on cancel. Choice 1
                ' saves in place and returns to the grid without WorkSelPrcs.
                ncd = frmSelect.SubMenu("「ファイル」処理選択", 0, 4, Sname, HorizontalAlignment.Left)
                If ncd < 0 Then
                    FocusStat(2)
                    Exit Sub
                End If

                Select Case ncd
                    Case 1
                        ' *** 入力ファイルの上書き ***
                        Finish = ElvaraNowSave(1)
                        Beep()
                        FocusStat(2)
                        Exit Sub
                    Case 2
                        MenuSel = MfilSave                ' 保管
                    Case 3
                        MenuSel = MfilLoad                ' 復帰
                    Case 4
                        MenuSel = MfilReStart             ' 開始日付変更
                End Select

            Case 0
                MenuSel = MhlpHelp

        End Select

        ' While WorkSelPrcs runs, only the pressed menu button stays enabled. WorkSelPrcs enables
        ' them all again when it returns to the menu loop.
        ToolBtnOnOff(False, -1)     ' ツールボタンを使用不能にする
        MenuBtnOnOff(False, -1)     ' メニューボタンを使用不能にする
        MenuBtnOnOff(True, UbtnNo)  ' 押されたボタンを使用可能
        WorkSelPrcs()

    End Sub

    Private Sub cmdTool_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs)
        ' Button 0 ends the edit through GridEditEnd with write-back and beeps. Button 1 ends the
        ' edit the same way and opens the row-edit menu.
        Select Case CType(eventSender.tag, Int16)
            Case 0      '中止
                GridEditEnd()
                Beep()

            Case 1
                ' ******エディット選択の処理*****
                GridEditEnd()
                cmdToolEdit()

        End Select

    End Sub

    Private Sub StringEdit()
        Dim focusObj As Object
        Dim Mbar(2) As String

        Mbar(0) = "切り取り"
        Mbar(1) = "コピー"
        Mbar(2) = "貼り付け"

        FocusStat(0)

        ' The focused element is captured before the menu opens, so cut, copy and paste act on it,
        ' not on the menu.
        focusObj = FocusManager.GetFocusedElement(Me)

        ' An empty CancelBtnText is passed to the select window for this menu.
        frmSelect.CancelBtnText = ""
        Select Case frmSelect.SubMenu("     「 文字列 」の 作業選択", 0, 3, Mbar, HorizontalAlignment.Left)
            Case 0
                BaseLib205.EditCut(focusObj, 0)
            Case 1
                BaseLib205.EditCopy(focusObj, 0)
            Case 2
                ' *** 貼付け ***
                BaseLib205.EditPaste(focusObj, 0)
        End Select
        FocusStat(2)
    End Sub

    ''' <summary>
    ''' The menu buttons and tool button 0 are disabled while the row-edit menu is open and enabled
    ''' again afterwards.
    ''' </summary>
    Private Sub cmdToolEdit()
        MenuBtnOnOff(False, -1)
        ToolBtnOnOff(False, 0)
        LineEdit()
        ToolBtnOnOff(True, 0)
        MenuBtnOnOff(True, -1)
    End Sub

    ''' <summary>
    ''' 行データの編集（並び替え・削除・挿入・移動・保存）
    ''' </summary>
    Private Sub LineEdit()
        ' LastSel keeps the last choice between calls and is passed to SubMenu as the default.
        ' Delete and move keep the menu open for another action on the updated row; sort, insert
        ' and save close it.
        Static LastSel As Int16
        Dim cRow As Integer, Finish As Int16, Rtn As Int16
        Dim SelMod, SelUnit As Int16
        Dim MnuBtnTxt(4) As String

        MnuBtnTxt(0) = "入出金データを日付順に並び替える"
        MnuBtnTxt(1) = "現在行を削除する"
        MnuBtnTxt(2) = "現在行の前に１行挿入する"
        MnuBtnTxt(3) = "希望する日付の入力位置へ移動する"
        MnuBtnTxt(4) = "入出金データを強制保存する"

        frmSelect.CancelBtnText = ""
        With dGrid
            ' The grid's selection mode and unit are saved, and the loop switches to single
            ' full-row selection to highlight cRow. The saved values are put back after the loop.
            SelMod = .SelectionMode
            SelUnit = .SelectionUnit
            cRow = Me.GetNowRowIndex

            Do
                .SelectionUnit = DataGridSelectionUnit.FullRow
                .SelectionMode = DataGridSelectionMode.Single
                .SelectedIndex = cRow

                Finish = frmSelect.SubMenu("     「 編集 」の 作業選択", LastSel, 5, MnuBtnTxt, HorizontalAlignment.Left)
                If Finish < 0 Then
                    FocusStat(2)
                    Exit Do
                End If
                LastSel = Finish

                ' *** 選択項目に対する処理呼出し ***
                Select Case Finish - 1
                    ' SubMenu returns the 1-based choice, so Finish - 1 picks the entry in
                    ' MnuBtnTxt.
                    Case 0
                        IoSort()
                        Exit Do
                    Case 1
                        ' *** 行削除 ***
                        IoDelete()
                        ' After a delete, cRow is held to the row of the last remaining entry
                        ' through IsMin.
                        cRow = BaseLib205.IsMin(cRow, Grid205.DG_GetRowNm(NowDtQ))
                    Case 2
                        ' *** 行挿入 ***
                        IoInsert()
                        Exit Do
                    Case 3
                        ' *** 指定行へ移動 ***
                        IoMove()
                        cRow = NowInRow
                        ' A move to the new-entry line closes the menu, since there is no stored
                        ' row to highlight.
                        If cRow > Grid205.DG_GetRowNm(NowDtQ) Then
                            Exit Do
                        End If
                    Case 4
                        ' *** データ強制書込み ***
                        FocusStat(1)
                        ' Saving needs sorted rows. A declined sort skips ElvaraNowSave, but the
                        ' beep still sounds.
                        Rtn = SortCheck()
                        If Rtn = 0 Then
                            Rtn = ElvaraNowSave(1)
                        End If
                        Beep()
                        Exit Do
                    Case Else
                        frmMsg.MsgOK("「" & MnuBtnTxt(Finish) & "」機能は現在使用できません。",
                                     "     「 編集 」の 作業選択", Nothing, 0, 0)
                End Select
            Loop While True

            .SelectionUnit = CType(SelUnit, DataGridSelectionUnit)
            .SelectionMode = CType(SelMod, DataGridSelectionMode)
        End With
    End Sub

#End Region

#Region "***** Combo/List Box関連 ***"
    ''' <summary>
    ''' 選択ボックスのキー操作
    ''' </summary>
    Private Sub ComboKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        ' Enter first copies the list's selection into txtEdit and then moves on, backwards with
        ' Shift. Escape restarts the current line, which writes the box back first.
        Dim Add As Int16

        With dGrid
            Select Case e.Key
                Case Key.Return
                    e.Handled = True
                    SelectionChanged(sender, False)
                    Add = 1
                    If e.KeyboardDevice.Modifiers = ModifierKeys.Shift Then
                        Add = -1
                    End If
                    GridEditStartNext(Add)
                Case Key.Cancel, Key.Escape
                    e.Handled = True
                    RetNowLine(dGrid)
            End Select
        End With
    End Sub

    Private Sub cboITEM_PreviewKeyDown(sender As Object, e As KeyEventArgs)
        ComboKeyDown(sender, e)
        Select Case e.Key
            ' Tab takes the selection and moves one cell on, like Enter, but it is not marked
            ' handled.
            Case Key.Tab
                SelectionChanged(sender, False)
                GridEditStartNext(1)
        End Select
    End Sub

    Private Sub cboITEM_KeyDown(sender As Object, e As KeyEventArgs)
    End Sub

    Private Sub cboITEM_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs)
    End Sub

    Private Sub cboITEM_GotFocus(sender As Object, e As EventArgs)

    End Sub

    ''' <summary>
    ''' クリック選択
    ''' </summary>
    Private Sub cboITEM_MouseUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        ' A click picks the entry and moves on at once, because EditFlag is True.
        SelectionChanged(sender, True)
    End Sub

    ''' <summary>
    ''' クリック選択以外の場合
    ''' </summary>
    Private Sub cboITEM_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles cboBrkDn.SelectionChanged
        ' A selection changed by keyboard or code only copies the entry into txtEdit, without
        ' moving on.
        SelectionChanged(sender, False)
    End Sub

    ''' <summary>
    ''' A click in the opposite-side list switches sides with BoxChange. The same index is then
    ''' selected in that side's item box, which takes the value and moves on.
    ''' </summary>
    Private Sub lstITEM_MouseUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        Dim bNo As Int16            ' 表示中ボックス
        Dim btNo As Int16           ' 選択された項目
        bNo = CType(sender.tag, Short)
        btNo = CType(sender.selectedindex, Short)
        BoxChange(dGrid)
        cboITEM(bNo).SelectedIndex = btNo
        SelectionChanged(cboITEM(bNo), True)
    End Sub

    Private Sub cboBrkDn_MouseUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles cboBrkDn.MouseUp
        SelectionChanged(sender, True)
    End Sub

    ''' <summary>
    ''' 選択項目を編集用ボックスに移動させる
    ''' </summary>
    Private Sub SelectionChanged(ByVal sender As Object, Optional ByVal EditFlag As Boolean = False)
        ' Nothing happens without a selection or while the editor is hidden. Index 0 clears
        ' txtEdit; any other index copies that entry's text.
        If sender.SelectedIndex < 0 Then Exit Sub
        If txtEdit.Visibility = Visibility.Visible Then
            If sender.selectedindex = 0 Then
                txtEdit.Text = ""
            Else
                txtEdit.Text = sender.Items(sender.SelectedIndex)
            End If

            If EditFlag Then
                GridEditStartNext(1)
            End If
        End If
    End Sub

    Private Sub cboBrkDn_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles cboBrkDn.SelectionChanged
        SelectionChanged(sender, False)
    End Sub

    Private Sub cboShop_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles cboShop.PreviewKeyDown
        ComboKeyDown(sender, e)
    End Sub

    Private Sub cboShop_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles cboShop.SelectionChanged
        SelectionChanged(sender, False)
    End Sub

    ''' <summary>
    ''' Records the breakdown box for FocusStat, as cboShop_GotFocus does for the shop box.
    ''' </summary>
    Private Sub cboBrkDn_GotFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles cboBrkDn.GotFocus
        KpFocus(cboBrkDn)
    End Sub

    Private Sub cboBrkDn_PreviewKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles cboBrkDn.PreviewKeyDown
        ComboKeyDown(sender, e)
    End Sub

    Private Sub cboBrkDn_KeyDown(sender As Object, e As KeyEventArgs) Handles cboBrkDn.KeyDown
    End Sub

    Private Sub cboShop_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles cboShop.MouseUp
        SelectionChanged(sender, True)
    End Sub

    Private Sub cboShop_GotFocus(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles cboShop.GotFocus
        KpFocus(cboShop)
    End Sub

    Private Sub cboShop_KeyDown(sender As Object, e As KeyEventArgs) Handles cboShop.KeyDown
    End Sub
#End Region

#Region "***** Calendar関連 *****"

    ''' <summary>
    ''' クリック時動作の確定
    ''' </summary>
    Private Sub dCalendar_PreviewMouseLeftButtonUp(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles dCalendar.PreviewMouseLeftButtonUp
        Dim clndrDate As Date
        ' Only a click that follows a change of the selected date commits. Clicks that leave the
        ' selection alone keep the calendar open.
        If DateChangeF Then
            e.Handled = True
            DateChangeF = False
            clndrDate = dCalendar.SelectedDate
            DateRegEnd(dCalendar, clndrDate)
        End If
    End Sub

    ''' <summary>
    ''' 日付の変更
    ''' </summary>
    Private Sub dCalendar_SelectedDatesChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles dCalendar.SelectedDatesChanged
        If NonClndrF Then Exit Sub
        DateChangeF = True
    End Sub

    Private Sub dCalendar_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles dCalendar.PreviewKeyDown
        Dim rtn As Short
        Dim clnDate As Date

        ' Enter commits the selected date. Escape closes the edit through GridEditEnd, which
        ' writes the box back first.
        Select Case e.Key
            Case Key.Return
                e.Handled = True
                clnDate = dCalendar.SelectedDate
                DateRegEnd(dCalendar, clnDate)
            Case Key.Escape
                e.Handled = True
                rtn = GridEditEnd()
        End Select

    End Sub

    ''' <summary>
    ''' カレンダーの日付を確定する
    ''' </summary>
    Private Sub DateRegEnd(ByRef CLNDR As Calendar, ByVal NowDate As Date)
        ' Writes the date into the year, month and day cells in turn. NowInCol is pointed at data
        ' items 1, 2 and 3 and CopyBoxToCell runs for each, so 2024-03-05 writes "24", "03" and
        ' "05". A refused part stops the rest: 1 reopens that cell, other results close the
        ' editor.
        Dim backf As Integer, i As Int16, rtn As Int16
        backf = NowInCol
        With dGrid
            i = 1
            Do
                NowInCol = Grid205.DG_GetColNm(i)
                Select Case i
                    Case 1
                        txtEdit.Text = Format(NowDate, "yy")
                    Case 2
                        txtEdit.Text = Format(NowDate, "MM")
                    Case 3
                        txtEdit.Text = Format(NowDate, "dd")
                End Select

                rtn = CopyBoxToCell()
                If rtn <> 0 Then
                    Grid205.DG_ClearSelectedCell(dGrid)
                    If rtn = 1 Then
                        rtn = GridEditStart(NowInRow, NowInCol, False)
                    Else
                        txtEdit.Visibility = Visibility.Hidden
                        EditOnFlag = False
                    End If
                    Exit Sub
                End If
                i += 1
            Loop While i <= 3
        End With

        ' 一旦選択された状態を解除
        Grid205.DG_ClearSelectedCell(dGrid)

        ' After the date, editing moves to the item column with write-back on, and its pick list
        ' opens there.
        CLNDR.Visibility = Visibility.Hidden
        ' After the date, editing moves on to the item name column.
        rtn = GridEditStart(NowInRow, Grid205.DG_GetColNm(ItemNm), True)
        If rtn < 0 Then
            GridEditEnd(False)
        ElseIf rtn = 1 Then
            rtn = GridEditStart(NowInRow, NowInCol, False)
        End If
    End Sub

#End Region

#Region "***** 項目削除・ズーム *****"

    Private Sub dGrid_PreviewMouseWheel(sender As Object, e As MouseWheelEventArgs) Handles dGrid.PreviewMouseWheel
    End Sub

    Private Sub cboITEM_PreviewMouseRightButtonUp(sender As Object, e As MouseButtonEventArgs)
        ' ※マウス右ボタンで項目の削除を行う。
        Dim bNo As Int16
        Dim kNo As Int16

        ' A right click deletes the selected entry through TblDel. Item lists pass table 0 with
        ' their tag as the side, while the breakdown and shop lists below pass tables 1 and 2 with
        ' the current side and Brec.
        bNo = CType(sender.tag, Short)
        kNo = CType(sender.selectedindex, Short)
        e.Handled = True
        TblDel(sender, 0, bNo, kNo)

    End Sub

    Private Sub cboBrkDn_PreviewMouseRightButtonUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles cboBrkDn.PreviewMouseRightButtonUp
        e.Handled = True
        TblDel(cboBrkDn, 1, InOutF, Brec)
    End Sub

    Private Sub cboShop_PreviewMouseRightButtonUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles cboShop.PreviewMouseRightButtonUp
        e.Handled = True
        TblDel(cboShop, 2, InOutF, Brec)
    End Sub

    Private Sub cmdZoomIn_Click(sender As Object, e As RoutedEventArgs) Handles cmdZoomIn.Click
        ZoomPrcs(1)
    End Sub

    Private Sub cmdZoomOut_Click(sender As Object, e As RoutedEventArgs) Handles cmdZoomOut.Click
        ZoomPrcs(-1)
    End Sub

    Private Sub ZoomPrcs(ByVal InOut As Int16)
        Dim ZoomRatio As Double
        Dim scal As ScaleTransform

        ' A value that is still being fixed blocks zooming. GridEditEnd returns -1 in that case
        ' and leaves the editor open.
        If GridEditEnd() < 0 Then Exit Sub

        ' Zoom changes the visible row count, so it is reset for recounting.
        GridDispLineQ = -1

        If MainZoomRatio = 0 Then
            MainZoomRatio = 1
        End If
        ' Each step multiplies the ratio by 1.05 or 0.95, so steps compound: two zoom-ins from 1
        ' give 1.1025. InOut 0 reapplies the current ratio.
        Select Case InOut
            Case 1
                ZoomRatio = 1.05
            Case -1
                ZoomRatio = 0.95
            Case Else
                ZoomRatio = 1
        End Select
        MainZoomRatio *= ZoomRatio
        ' The ratio is held from 0.6 to 4. A value within 0.025 of 1 snaps to 1, so zooming in and
        ' then out gives 0.95 × 1.05 = 0.9975, which becomes 1.
        If MainZoomRatio > 4 Then MainZoomRatio = 4
        If MainZoomRatio < 0.6 Then MainZoomRatio = 0.6
        If Math.Abs(Math.Abs(MainZoomRatio) - 1) < 0.025 Then
            MainZoomRatio = 1
        End If
        scal = New ScaleTransform
        scal.ScaleX = MainZoomRatio
        scal.ScaleY = MainZoomRatio
        GridCanvas.RenderTransform = scal

        ' GridSet divides the canvas size by the new ratio, so the scaled grid still fills the
        ' canvas exactly.
        GridSet(0)
    End Sub

#End Region

End Class
