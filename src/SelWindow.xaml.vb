''' <summary>
''' Shows a reusable modal menu that turns an array of labels into one button each and returns the
''' 1-based number of the button pressed, or -1 when cancelled. SubMenu builds the buttons, sizes
''' and centres the window, then blocks in ShowDialog. Each click handler records SelNm and hides
''' the window, which ends the dialog without closing it, so the same instance can be shown again.
''' SelFormWidth and SelFormHeight carry the size in and are updated with the size the user left,
''' and SelMenuMsg is shown once and then cleared.
''' </summary>
Public Class SelWindow

    ''' <summary>
    ''' Stored as Integer, so the size read back after the dialog is rounded to whole units.
    ''' </summary>
    Public SelFormHeight As Integer '' -- 選択メニュー用フォーム高サイズ
    Public SelFormWidth As Integer '' -- 選択メニュー用フォーム幅サイズ

    Const MaxSelFormWidth = 1000.0, MaxSelFormHeight = 1000.0    '' 選択メニュー用フォームの最大サイズ
    Const MinSelFormWidth = 150.0, MinSelFormHeight = 100.0 '' 選択メニュー用フォームの最小サイズ
    Const DfltSelFormWidth = 400.0, DfltSelFormHeight = 350.0       '' 選択メニュー用フォームのデフォルトサイズ

    ''' <summary>
    ''' 中止ボタンの表示文字。"" のときは「中止」。
    ''' </summary>
    Public CancelBtnText As String = ""
    ''' <summary>
    ''' 選択ボタンの上に出すメッセージ。次の SubMenu 一回だけ表示して "" に戻す。
    ''' </summary>
    Public SelMenuMsg As String = ""

    ''' <summary>
    ''' 押された選択ボタンの番号（1から）。中止ボタン・Esc・閉じるボタンでは -1。
    ''' </summary>
    Private SelNm As Short
    Private Font205 As FontStrct

    ''' <summary>
    ''' 範囲外の大きさ（保存前の 0 を含む）は 400 x 350 にする。
    ''' </summary>
    Private Sub SetFormSize(ByVal FormWidth As Double, ByVal FormHeight As Double)
        Me.WindowState = System.Windows.WindowState.Normal
        ' The range is inclusive: a width of 0 (never saved) becomes 400, 1200 also becomes 400,
        ' and 150 is kept.
        If (FormWidth > MaxSelFormWidth) Or (FormWidth < MinSelFormWidth) Then
            FormWidth = DfltSelFormWidth
        End If
        If (FormHeight > MaxSelFormHeight) Or (FormHeight < MinSelFormHeight) Then
            FormHeight = DfltSelFormHeight
        End If
        Me.Width = FormWidth
        Me.Height = FormHeight
    End Sub

    Private Sub GetFormSize(ByRef FormWidth As Double, ByRef FormHeight As Double)
        FormWidth = Me.Width
        FormHeight = Me.Height
    End Sub

    ''' <summary>
    ''' Sel(0)～Sel(SelQ-1) をボタンにして選ばせる。選ばれたボタンの番号（1から）を返し、中止は -1。
    ''' InitSel（1から）のボタンにフォーカスを置く。範囲外（0 など）は先頭のボタン。
    ''' </summary>
    Public Function SubMenu(ByVal ttl As String, ByVal InitSel As Short, ByVal SelQ As Short, _
                            ByVal Sel() As String, ByVal Align As System.Windows.HorizontalAlignment) As Short
        Dim i As Short
        Dim btn As Button

        SetCtrlFont()
        Icon = MainIcon
        WindowStyle = System.Windows.WindowStyle.ToolWindow
        Title = ttl

        With txtMsg
            .Text = SelMenuMsg
            If SelMenuMsg = "" Then
                .Visibility = System.Windows.Visibility.Collapsed
            Else
                .Visibility = System.Windows.Visibility.Visible
            End If
        End With
        SelMenuMsg = ""

        If CancelBtnText = "" Then
            cmdCancel.Content = "中止"
        Else
            cmdCancel.Content = CancelBtnText
        End If

        BtnPanel.Children.Clear()
        For i = 1 To SelQ
            btn = New Button
            With btn
                .Content = Sel(i - 1)
                ' Tag holds the Short 1-based number that SelBtn_Click returns through SelNm.
                .Tag = i
                .Height = 35.0
                .Margin = New System.Windows.Thickness(0, 2, 0, 2)
                .Padding = New System.Windows.Thickness(10, 0, 10, 0)
                .HorizontalContentAlignment = Align
                SetFontWPF(btn, Font205.FontM)
                AddHandler .Click, AddressOf SelBtn_Click
            End With
            BtnPanel.Children.Add(btn)
        Next i
        ' SelQ must be at least 1, since focus is placed on Children(InitSel - 1).
        If InitSel < 1 Or InitSel > SelQ Then InitSel = 1
        ' Sets logical focus within the window, so this button has keyboard focus once the dialog
        ' activates.
        System.Windows.Input.FocusManager.SetFocusedElement(Me, BtnPanel.Children(InitSel - 1))

        SetFormSize(SelFormWidth, SelFormHeight)
        CenterForm(Me)
        ' Preset to -1 so that every way out other than a choice button returns cancel.
        SelNm = -1
        System.Windows.Forms.Application.DoEvents()
        ' Returns when any handler calls Hide.
        Me.ShowDialog()
        ' 利用者が変えた大きさは次回の SetFormSize と設定ファイル（GetSubFormSize）へ
        GetFormSize(SelFormWidth, SelFormHeight)    '' 変更されたフォームサイズをセーブ

        Return SelNm
    End Function

    ''' <summary>
    ''' ヘルプ番号付きの SubMenu（左寄せ）。HelpID は表示に使わない。
    ''' </summary>
    Public Function SubMenuH(ByVal ttl As String, ByVal InitSel As Short, ByVal SelQ As Short, _
                             ByVal Sel() As String, ByVal HelpID As Short) As Short
        Return SubMenu(ttl, InitSel, SelQ, Sel, System.Windows.HorizontalAlignment.Left)
    End Function

    Private Sub SetCtrlFont()
        ' 共通の既定フォントを使い、それも未初期化なら初期化する
        If Font205.InitializedFlag = False Then Font205 = Font205Default
        ' Applies to the private copy only; Font205Default itself stays uninitialized.
        If Font205.InitializedFlag = False Then Font205.Initialize()
        SetFontWPF(Me, Font205.FontM)
        SetFontWPF(txtMsg, Font205.FontS)   '' メッセージ
        SetFontWPF(cmdCancel, Font205.FontS) '' 中止ボタン
    End Sub

    Private Sub SelBtn_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        SelNm = sender.Tag
        ' Hide で ShowDialog を終える（ウィンドウは次回も使う）
        Me.Hide()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles cmdCancel.Click
        SelNm = -1
        Me.Hide()
    End Sub

    Private Sub SelWindow_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' 表示中に閉じるボタンで閉じられたら中止として隠すだけ。
        ' 隠れているときの Close（AllEndPrcs）はそのまま閉じる。
        If Me.IsVisible Then
            ' Cancelling the close keeps the instance usable for the next SubMenu.
            e.Cancel = True
            SelNm = -1
            Me.Hide()
        End If
    End Sub

End Class
