' Shows a reusable WPF dialog where the user picks a date from a calendar, and returns a status
' code with the chosen date written back into a ByRef string. DateInYMD widens a two-digit-year
' string, applies the stored form size and calls DataSelXDate. DataSelXDate fills in the texts,
' preselects the given date, places the window and loops on ShowDialog until the user cancels or a
' valid date is chosen. The window is never closed, only hidden. The flags CancelF, DateChangeF
' and NonClndrF, set by the button, closing and calendar handlers, carry the outcome back to that
' loop. Form size and the last window position persist between calls in fields of the instance.
Imports BaseLib205
Imports System.Windows
Imports System.Windows.Controls

Public Class DinWindow

    Public DinFormHeight As Integer '' -- データ入力用フォーム高サイズ
    Public DinFormWidth As Integer '' -- データ入力用フォーム幅サイズ

    Const MaxDinFormWidth = 1000.0, MaxDinFormHeight = 1000.0    '' データ入力用フォームの最大サイズ
    Const MinDinFormWidth = 150.0, MinDinFormHeight = 100.0 '' データ入力用フォームの最小サイズ
    Const DfltDinFormWidth = 380.0, DfltDinFormHeight = 450.0       '' データ入力用フォームのデフォルトサイズ
    Public CancelBtnText As String = ""

    Const MaxDinQ As Short = 3
    Friend lblDATA() As TextBlock
    Friend txtDATA() As TextBox
    Friend optSel() As RadioButton

    ''' <summary>
    ''' True when the last showing ended without accepting; DataSelXDate reads it after ShowDialog
    ''' returns.
    ''' </summary>
    Private CancelF As Boolean
    Private Font205 As FontStrct
    Private Color205 As ColorStrct

    '''''''''''''' Date対応　''''''''''''''''
    Private DateChangeF As Boolean = False
    ''' <summary>
    ''' NonClndrF keeps SelectedDatesChanged from setting DateChangeF while code sets the date;
    ''' DateChangeF marks a user change that the next calendar mouse release turns into acceptance.
    ''' </summary>
    Private NonClndrF As Boolean = False

    ''' <summary>
    ''' Each side outside its min to max range falls back to its own default, so an unset size of 0
    ''' by 0 gives 380 by 450, while 1200 by 600 gives 380 by 600.
    ''' </summary>
    Private Sub SetFormSize(ByVal FormWidth As Double, ByVal FormHeight As Double)
        Me.WindowState = System.Windows.WindowState.Normal
        If (FormWidth > MaxDinFormWidth) Or (FormWidth < MinDinFormWidth) Then
            FormWidth = DfltDinFormWidth
        End If
        If (FormHeight > MaxDinFormHeight) Or (FormHeight < MinDinFormHeight) Then
            FormHeight = DfltDinFormHeight
        End If
        Me.Width = FormWidth
        Me.Height = FormHeight
    End Sub

    ''' <summary>
    ''' The caller's fields receive the window's current size, including any resize the user made
    ''' while it was shown.
    ''' </summary>
    Private Sub GetFormSize(ByRef FormWidth As Double, ByRef FormHeight As Double)
        FormWidth = Me.Width
        FormHeight = Me.Height
    End Sub

    ''' <summary>
    ''' Closing is cancelled and the window only hidden, so the same instance can be shown again.
    ''' </summary>
    Private Sub DinWindow_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        e.Cancel = True
        ' Hiding ends the modal ShowDialog in DataSelXDate, which then sees CancelF and returns
        ' -1.
        CancelF = True
        Me.Hide()
    End Sub

    Private Sub DinWindow_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
    End Sub

    Private Sub DinWindow_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
    End Sub

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cmdOk.Click
        ' No date is returned here; DataSelXDate reads the calendar's selection after the hide and
        ' reopens the dialog if it fails CheckDate.
        CancelF = False
        Me.Hide()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cmdCancel.Click
        CancelF = True
        Me.Hide()
    End Sub

    Private Sub SetDinData(ByRef DinQ As Short, ByRef Dnam() As String, ByRef dt() As String, ByRef OptQ As Short, ByRef Opt() As String) '' ラベル・データ枠・空白オプションボタンの設定
    End Sub

    ''' <summary>
    ''' Applies fonts, calendar setup, button roles, colors and icon each time a date dialog is
    ''' prepared, then centers the window; DataSelXDate may move it afterwards.
    ''' </summary>
    Private Sub SetDinSelDate()
        Const cb As Integer = 2
        Dim ua As System.Drawing.Image
        Dim vfw As Integer = BsBtnWidth
        Dim vfh As Integer = BsBtnHeight
        Icon = MainIcon
        SetCtrlFont()
        Dim sHeight, tHeight As Integer
        Dim tWidth As Integer
        Dim fStyle As System.Windows.FontStyle
        BaseLib205.GetStringSize(Me, "漢", Me.FontFamily, Me.FontSize, tHeight, tWidth, fStyle)
        Dim ObjHd As Short ''' 項目見出しフォントサイズ
        Dim ObjRw As Short ''' 項目入力枠フォント
        ObjHd = 10
        Dim ttF As FontWPF = Font205.FontS
        Dim FontSbb As New BaseLib205.FontWPF(ttF.FontFamily.Source, ttF.Size, ttF.Style, ttF.Weight)
        Dim ttFs As FontWPF = Font205.FontS
        Dim FontS As New BaseLib205.FontWPF(ttFs.FontFamily.Source, ttFs.Size, ttFs.Style, ttFs.Weight)
        Dim sWidth As Integer
        BaseLib205.GetStringSize(Me, "漢漢漢", FontS.FontFamily, FontS.Size, sHeight, sWidth, fStyle)
        Dim vfLine As Integer
        vfLine = sWidth


        ' Month view with single selection, so one click picks exactly one day; weeks start on
        ' Monday.
        With cldDin
            .DisplayMode = CalendarMode.Month
            .IsTodayHighlighted = True
            .SelectionMode = CalendarSelectionMode.SingleDate
            .FirstDayOfWeek = DayOfWeek.Monday
            .Visibility = System.Windows.Visibility.Visible
        End With

        ' IsDefault lets Enter fire cmdOk_Click and IsCancel lets Esc fire cmdCancel_Click, so
        ' both keys end the dialog through the same handlers as the buttons.
        With cmdOk
            .IsDefault = True
            .Content = "実行"
        End With
        With cmdCancel
            .IsCancel = True
            .Content = "中止"
            SetToolTip(cmdCancel, "作業を中止して終了します")
        End With
        SetCtrlColor()
        With Me
            .Icon = MainIcon
            .WindowStyle = Windows.WindowStyle.ToolWindow
            .Title = "日付選択"
            CenterForm(Me)
        End With
    End Sub

    Private Sub SetToolTip(ByVal ct As Control, ByVal msg As String)
    End Sub

    Private Sub SetCtrlFont()
        ' An uninitialized font set is replaced by the default set, and if that is uninitialized
        ' too it is initialized in place before being applied.
        If Font205.InitializedFlag = False Then Font205 = Font205Default
        If Font205.InitializedFlag = False Then Font205.Initialize()
        SetFontWPF(Me, Font205.FontS)
        SetFontWPF(lblMsg, Font205.FontSS)   '' メッセージラベル
        SetFontWPF(cmdCancel, Font205.FontS) '' 終了ボタン
        SetFontWPF(cmdOk, Font205.FontS)
    End Sub

    Private Sub SetCtrlColor()
    End Sub

    Public Sub SetDinColor(ByRef DinQ As Short, ByRef col1 As Integer, Optional ByRef col2 As Integer = -2, Optional ByRef col3 As Integer = -2)
    End Sub


    ''' <summary>
    ''' Uses a fixed prompt and title and zeroed X and Y, returning whatever DataInX returns.
    ''' </summary>
    Public Function DataIn(ByRef DinQ As Short, ByRef Dnam() As String, ByRef dt() As String) As Short
        Dim X, Y As Short
        Return DataInX(DinQ, Dnam, dt, "該当データを入力してください。", "データ入力", X, Y)
    End Function

    Public Function DataInOpt(ByRef DinQ As Short, ByRef Dnam() As String, ByRef dt() As String, _
                              ByRef msg As String, ByRef ttl As String, ByRef cmd1 As String, ByRef cmd2 As String, _
                              ByRef X As Short, ByRef Y As Short, ByRef OptQ As Short, ByRef Opt() As String, ByRef OptOn() As Boolean) As Short
    End Function

    Public Function DataInX(ByRef DinQ As Short, ByRef Dnam() As String, ByRef dt() As String, _
                            ByRef msg As String, ByRef ttl As String, ByRef X As Short, ByRef Y As Short) As Short
    End Function

    Dim KpLeft As Short, KpTop As Short '' 前回位置保存

    ''' <summary>
    ''' SelDate is read by position: characters 1-4 year, 6-7 month, last two day, and character 5
    ''' is kept as the separator for the result. Returns 0 with SelDate replaced on acceptance, or
    ''' -1 with SelDate unchanged on cancel.
    ''' </summary>
    Public Function DataSelXDate(ByRef SelDate As String, ByRef msg As String, ByRef ttl As String, ByRef cmd1 As String, ByRef cmd2 As String, ByRef X As Integer, ByRef Y As Integer) As Short
        Dim sprc As Short
        Dim ret As Short
        Dim tDate As Date

        Dim Dnam(0) As String
        Dim CrtFMD As String = Mid(SelDate, 5, 1)

        ' The fixed texts of SetDinSelDate are set first, so the caller's texts replace them.
        SetDinSelDate()
        lblMsg.Text = msg
        Me.Title = ttl
        cmdOk.Content = cmd1
        cmdCancel.Content = cmd2
        Dnam(0) = ""

        ' For "2024/05/09" this gives 9 May 2024, and DisplayDate makes the calendar open on that
        ' month.
        tDate = New DateTime(Val(LeftAsc(SelDate, 4)), Val(Mid(SelDate, 6, 2)), Val(RightAsc(SelDate, 2)))
        With cldDin
            .DisplayDate = tDate
            NonClndrF = True
            .SelectedDate = tDate
            NonClndrF = False
        End With


        ' It defaults to cancel, so closing the window any other way than with the OK button or a
        ' date click returns -1. A date changed by keyboard in an earlier showing no longer
        ' counts as a pick.
        CancelF = True
        DateChangeF = False
        ' X and Y both 0 centers the window, X above 0 places it at X,Y, and any other pair, such
        ' as X = -1, reopens it where the previous showing left it.
        If X = 0 And Y = 0 Then
            CenterForm(Me)
        Else
            If X > 0 Then
                Left = X
                Top = Y
            Else
                Left = KpLeft
                Top = KpTop
            End If
        End If
        ' Lets pending Windows messages be processed before the modal loop starts.
        System.Windows.Forms.Application.DoEvents()
        ' Each pass shows the dialog modally until a handler hides it; an invalid date shows a
        ' message and reopens the dialog instead of returning.
        Do While True
            Me.ShowDialog()
            KpLeft = Left
            KpTop = Top
            If CancelF = True Then
                ret = -1
                Exit Do
            End If
            tDate = cldDin.SelectedDate
            ' A CheckDate result of 0 counts as valid; the yyyyMMdd text, e.g. 20240509, goes to
            ' DateConv with the separator taken from the input.
            If CheckDate(Format(tDate, "yyyyMMdd")) = 0 Then
                ret = 0
                SelDate = DateConv(Format(tDate, "yyyyMMdd"), CrtFMD)
                Exit Do
            End If
            MsgBox("日付が異常です")
        Loop
        DataSelXDate = ret
    End Function

    ''' <summary>
    ''' Only a release that follows a user date change accepts, so clicks on the month arrows or
    ''' header leave the dialog open; e.Handled keeps the calendar from processing the same release
    ''' further.
    ''' </summary>
    Private Sub cldDin_PreviewMouseLeftButtonUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles cldDin.PreviewMouseLeftButtonUp
        If DateChangeF = True Then
            e.Handled = True
            DateChangeF = False
            CancelF = False
            Me.Hide()
        End If
    End Sub

    ''' <summary>
    ''' Fires for keyboard and mouse changes alike; only the flag is set here, and acceptance waits
    ''' for the mouse-up handler or OK.
    ''' </summary>
    Private Sub cldDin_SelectedDatesChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles cldDin.SelectedDatesChanged
        If NonClndrF = True Then
        Else
            DateChangeF = True
        End If
    End Sub

    ''' <summary>
    ''' A 10-character input is taken as having a four-digit year; anything else gets "20" in front,
    ''' so "24/05/09" is shown as 2024/05/09. dOut is left unchanged on cancel.
    ''' </summary>
    Public Function DateInYMD(ByRef msg As String, ByVal dIn As String, ByRef dOut As String) As Short
        Dim Yb As Short
        If Len(dIn) = 10 Then
            Yb = 4
        Else
            Yb = 2
            dIn = "20" & dIn
        End If
        ' The stored size is applied before showing and read back after, so a user resize carries
        ' over to the next call.
        SetFormSize(DinFormWidth, DinFormHeight)
        DateInYMD = DataSelXDate(dIn, msg, "日付指定", " 入力確定 ", " 中 止 ", 0, 0)
        GetFormSize(DinFormWidth, DinFormHeight)    '' 変更されたフォームサイズをセーブ
        If DateInYMD <> 0 Then Exit Function
        ' dIn was passed ByRef to DataSelXDate, so it now holds the picked date.
        dOut = dIn
        If Yb = 2 Then
            ' Dropping the first two characters turns the four-digit year back into the two-digit
            ' form the caller gave.
            dOut = Mid(dOut, 3)
        End If
        DateInYMD = 0
    End Function

    Public Function DateInYM(ByRef msg As String, ByVal dIn As String, ByRef dOut As String) As Short
    End Function

End Class
