' An on-screen numeric keypad window with fifteen keys that types digits into a text box, run in
' one of three ways: NumBdInput shows a modal prompt with its own text box and returns the number,
' NumBdInputX edits a caller's text box modally, and NumBdOn shows the board modeless and reports
' the end through a DlgtEndPrcs callback. Each entry point binds the target box and sizes the
' window through NumBdSet, which builds the keys on first use. Btn_Click keeps NowString and the
' bound box in step on every key. ESC and Enter set CancelF and end the session by hiding the
' window. The last size is kept in NumFormWidth and NumFormHeight for the next showing.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.ComponentModel
Imports System.Windows.Threading
Imports BL = Velrodex.BaseLib205


Partial Public Class NumBdWindow
    Private NumED As TextBox
    Public Property NowString As String
    Private NumBdEndPrcs As DlgtEndPrcs
    ''' <summary>
    ''' Text of the bound box when the session began; ESC puts it back.
    ''' </summary>
    Private KpString As String
    ''' <summary>
    ''' True for ShowDialog sessions, where ESC and Enter only hide the window; false for NumBdOn,
    ''' where they also call NumBdEndPrcs.
    ''' </summary>
    Private ModalFlag As Boolean
    Public NumFormHeight As Integer
    Public NumFormWidth As Integer
    ''' <summary>
    ''' Indices into btn of the C, AC, ESC and Enter keys, set in NumBoardInit to 3, 7, 11 and 14;
    ''' Btn_Click selects on them.
    ''' </summary>
    Private ClrNm As Short
    Private AllClrNm As Short
    Private EscNm As Short
    Private EnterNm As Short
    Private Const BtnCols As Integer = 4
    Private Const BtnQ As Short = 15
    ''' <summary>
    ''' SetFormSize replaces a size outside these bounds with the default rather than clamping it to
    ''' the bound.
    ''' </summary>
    Private Const MaxNumFormWidth As Double = 1000
    Private Const MaxNumFormHeight As Double = 1000
    Private Const MinNumFormWidth As Double = 150
    Private Const MinNumFormHeight As Double = 100
    Private Const DfltNumFormWidth As Double = 250
    Private Const DfltNumFormHeight As Double = 250
    Private cBox As Label
    Private btn(BtnQ - 1) As Button
    Private btnText(BtnQ - 1) As String
    Private xmgn As Integer = 0
    Private ymgn As Integer = 0
    Private cmgn As Integer = 0
    Private Const BtnOfstX As Double = 0.75
    Private Const BtnOfstY As Double = 0.75
    Private Const BoxOfstY As Double = 0.75
    Private Const FontRatio As Double = 0.5
    Private Const FontRatio2 As Double = 0.4
    ''' <summary>
    ''' True means the session ended without Enter; it is set before each showing, so any end other
    ''' than the Enter key counts as cancel.
    ''' </summary>
    Private CancelF As Boolean

    ''' <summary>
    ''' Closing is cancelled and the window only hidden, so the same instance can be shown again.
    ''' CancelF makes a close from outside count as Escape. A modeless board that is showing ends
    ''' through the ESC key, so its text is put back and its owner is told.
    ''' </summary>
    Private Sub NumBdWindow_Closing(sender As Object, e As CancelEventArgs) _
    Handles Me.Closing
        e.Cancel = True
        If Not ModalFlag And IsVisible Then
            Btn_Click(btn(EscNm), Nothing)
            Exit Sub
        End If
        CancelF = True
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Returns the typed number, -1 if the prompt ended without Enter, or -2 if anything threw.
    ''' </summary>
    Public Function NumBdInput(ByVal Msg As String,
                               Optional ByVal l As Integer = -1,
                               Optional ByVal t As Integer = -1,
                               Optional ByVal w As Integer = -1,
                               Optional ByVal h As Integer = -1) As Integer
        Dim dnumED As New TextBox()
        ModalFlag = True

        Try
            NumBdSet(dnumED, l, t, w, h, 1, Msg)
            CancelF = True
            If (l < 0) Or (t < 0) Then
                BL.CenterForm(Me)
            End If
            ' In the prompt form the message and text box rows sit above the keys, and the window
            ' is made a quarter taller than NumBdSet left it, e.g. 250 becomes 312.5.
            Me.Height = Me.Height * 1.25
            Me.ShowDialog()

            Me.NumFormHeight = Me.NumFormHeight * 0.8
            ' The size kept for the next showing is read back from the window itself.
            Me.GetFormSize(Me.NumFormWidth, Me.NumFormHeight)


            If CancelF Then
                NumBdInput = -1
            Else
                ' Val reads the leading digits, so "" gives 0 and "0012" gives 12; a value beyond
                ' the Integer range throws inside the Try and ends as -2.
                NumBdInput = Val(NowString)
            End If
        Catch ex As Exception
            NumBdInput = -2
        End Try
        dnumED = Nothing
        ' A new board takes this one's place, so its Closing handler, which would only hide it, is
        ' taken off and the window is closed and released.
        RemoveHandler Me.Closing, AddressOf NumBdWindow_Closing
        Me.Close()
        frmNumBd = New NumBdWindow()
        '２回以上使用した場合の、多重表示による不具合の防止策
    End Function

    ''' <summary>
    ''' The box changes with every key; after the dialog it holds NowString on Enter and its
    ''' starting text otherwise.
    ''' </summary>
    Public Sub NumBdInputX(ByRef ED As TextBox,
                           Optional ByVal l As Integer = -1,
                           Optional ByVal t As Integer = -1,
                           Optional ByVal w As Integer = -1,
                           Optional ByVal h As Integer = -1)
        KpString = ED.Text
        ModalFlag = True
        Try
            Call NumBdSet(ED, l, t, w, h)
            CancelF = True
            Me.ShowDialog()

            Call GetFormSize(NumFormWidth, NumFormHeight)

            If CancelF Then
                ED.Text = KpString
            Else
                ED.Text = NowString
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' f is True when a modeless session ended by ESC, and s is then the restored original text; f
    ''' is False on Enter, and s is the box's final text.
    ''' </summary>
    Delegate Sub DlgtEndPrcs(ByVal f As Boolean, ByVal s As String)

    ''' <summary>
    ''' Returns at once; the end of the session is reported later from Btn_Click through AdOfPrc.
    ''' </summary>
    Public Sub NumBdOn(ByRef ED As TextBox, ByVal AdOfPrc As DlgtEndPrcs,
                       Optional ByVal l As Integer = -1,
                       Optional ByVal t As Integer = -1,
                       Optional ByVal w As Integer = -1,
                       Optional ByVal h As Integer = -1)
        KpString = ED.Text
        ModalFlag = False
        NumBdEndPrcs = AdOfPrc
        Try
            Call NumBdSet(ED, l, t, w, h)
            CancelF = True
            Me.Show()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Keeps the current size, hides the window and lets the Windows Forms message loop process
    ''' pending messages.
    ''' </summary>
    Public Sub NumBdOff()
        Call GetFormSize(NumFormWidth, NumFormHeight)
        Me.Hide()
        Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Replaces the callback that a modeless session calls when it ends.
    ''' </summary>
    Public Sub NumBdDlgtSet(ByVal AdOfPrc As DlgtEndPrcs)
        NumBdEndPrcs = AdOfPrc
    End Sub

    ''' <summary>
    ''' Shared setup for all three entry points; Flag 1 with Msg builds the prompt form.
    ''' </summary>
    Private Sub NumBdSet(ByRef ED As TextBox, _
                         Optional ByVal l As Integer = -1, _
                         Optional ByVal t As Integer = -1, _
                         Optional ByVal w As Integer = -1, _
                         Optional ByVal h As Integer = -1, _
                         Optional ByVal Flag As Short = 0, _
                         Optional ByVal Msg As String = Nothing)
        Try
            With Me
                ' Every call binds the text box passed in. The board is built only on the first
                ' call or for the prompt form.
                NumED = ED
                If (Flag = 1) Or IsNothing(btn(0)) Then
                    Me.NumBoardInit(Flag, Msg)
                End If
                ' A negative argument keeps the current position or the stored size.
                If l >= 0 Then .Left = l
                If t >= 0 Then .Top = t
                Dim Wd, Ht As Integer
                If w >= 0 Then Wd = w Else Wd = NumFormWidth
                If h >= 0 Then Ht = h Else Ht = NumFormHeight
                ' Typing continues from the box's text with trailing spaces dropped, so "12 "
                ' followed by a press of 3 gives "123".
                NowString = RTrim(NumED.Text)
                ' The stored sizes start at 0, which is below the minimum, so a first showing
                ' without w and h gets 250 by 250.
                SetFormSize(Wd, Ht)
            End With 'Me
        Catch ex As Exception
        End Try
    End Sub

    Public Sub dTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    Public Sub NumBoardInit(Optional ByVal Flag As Short = 0, _
                            Optional ByVal Msg As String = "")
        Dim bn As Short = -1
        Dim r, c As Short
        ' Keys are placed row by row as 7 8 9 C, 4 5 6 AC, 1 2 3 ESC, 0 00 Enter, and the index of
        ' each command key is saved as it is placed.
        bn = bn + 1 : btnText(bn) = "7"
        bn = bn + 1 : btnText(bn) = "8"
        bn = bn + 1 : btnText(bn) = "9"
        bn = bn + 1 : btnText(bn) = "C"
        ClrNm = bn
        bn = bn + 1 : btnText(bn) = "4"
        bn = bn + 1 : btnText(bn) = "5"
        bn = bn + 1 : btnText(bn) = "6"
        bn = bn + 1 : btnText(bn) = "AC"
        AllClrNm = bn
        bn = bn + 1 : btnText(bn) = "1"
        bn = bn + 1 : btnText(bn) = "2"
        bn = bn + 1 : btnText(bn) = "3"
        bn = bn + 1 : btnText(bn) = "ESC"
        EscNm = bn
        bn = bn + 1 : btnText(bn) = "0"
        bn = bn + 1 : btnText(bn) = "00"
        bn = bn + 1 : btnText(bn) = "Enter"
        EnterNm = bn

        With Me
            ' With no title bar, the window ends through its keys or the Closing handler.
            .WindowStyle = Windows.WindowStyle.None

            ' Flag 1 puts the message label in row 0 and the board's own text box in row 1;
            ' otherwise the caller's box stays where it is and is only updated.
            If Flag = 1 Then
                Dim cBox As New Label()
                MainGrid.Children.Add(cBox)
                With cBox
                    .Content = Msg
                    .Height = 20
                    Grid.SetRow(cBox, 0)
                    Grid.SetColumn(cBox, 0)
                    Grid.SetColumnSpan(cBox, BtnCols)
                    Call BL.SetFontWPF(cBox, New BL.FontWPF("メイリオ", 8, Nothing, Nothing))
                    .Background = BL.GetBrushFromOle(16777184)
                    .Foreground = BL.GetBrushFromOle(2254438)
                    .BorderBrush = BL.GetBrushFromOle(2254438)
                    .BorderThickness = New Thickness(0)
                    .VerticalAlignment = VerticalAlignment.Center
                End With 'cBox
                MainGrid.Children.Add(NumED)
                With NumED
                    .Height = 30
                    Grid.SetRow(NumED, 1)
                    Grid.SetColumn(NumED, 0)
                    Grid.SetColumnSpan(NumED, BtnCols)
                    Call BL.SetFontWPF(NumED, New BL.FontWPF("メイリオ", 18, Nothing, Nothing))
                    .Background = BL.GetBrushFromOle(16777215)
                    .Foreground = BL.GetBrushFromOle(2245734)
                    .BorderBrush = BL.GetBrushFromOle(1065088)
                    .BorderThickness = New Thickness(2)
                    .VerticalContentAlignment = VerticalAlignment.Center
                End With 'NumED
            Else
            End If

            For n As Short = 0 To BtnQ - 1
                btn(n) = New Button()
                MainGrid.Children.Add(btn(n))
                ' Keys start at grid row 2, below the prompt rows; e.g. n = 14 (Enter) gives row
                ' 14 \ 4 + 2 = 5 and column 14 Mod 4 = 2, and it spans columns 2 and 3.
                r = n \ BtnCols + 2
                c = n Mod BtnCols
                With btn(n)
                    Grid.SetRow(btn(n), r)
                    Grid.SetColumn(btn(n), c)
                    If n = 14 Then Grid.SetColumnSpan(btn(n), 2)
                    .Background = BL.GetBrushFromOle(2254438)
                    .Foreground = Brushes.White
                    ' Btn_Click reads Tag to find which key was pressed.
                    .Tag = n
                    .Content = btnText(n)
                    AddHandler .Click, AddressOf Btn_Click
                End With 'btn
            Next
        End With 'Me

        NowString = ""
    End Sub

    Private Sub Btn_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim b As Integer = sender.tag
        Dim s As String = btn(b).Content

        Select Case b
            Case ClrNm
                If NowString.Length > 0 Then
                    ' C drops the last character; on an empty string it does nothing.
                    NowString = Mid(NowString, 1, NowString.Length - 1)
                    NumED.Text = NowString
                End If
            Case AllClrNm
                NowString = ""
                NumED.Text = NowString
            Case EscNm
                CancelF = True
                ' Hiding the modal window lets ShowDialog return in NumBdInput or NumBdInputX,
                ' which then read CancelF.
                If ModalFlag Then
                    Me.Hide()
                Else
                    Me.NumBdOff()
                    ' The original text is put back before the callback, so the callback receives
                    ' it together with f True.
                    NumED.Text = KpString
                    NumBdEndPrcs.Invoke(True, NumED.Text)
                End If
            Case EnterNm
                CancelF = False
                If ModalFlag Then
                    Me.Hide()
                Else
                    Me.NumBdOff()
                    NumBdEndPrcs.Invoke(False, NumED.Text)
                End If
            Case Else
                ' Digit keys append their label, so "12" followed by 00 gives "1200".
                NowString = NowString & s
                NumED.Text = NowString
        End Select

    End Sub
    ''' <summary>
    ''' A width of 1200 or 120 lies outside 150 to 1000 and becomes 250; the state is set to Normal
    ''' first so the size applies to a restored window.
    ''' </summary>
    Private Sub SetFormSize(ByVal FormWidth As Double, _
                            ByVal FormHeight As Double)
        Me.WindowState = Windows.WindowState.Normal
        If (FormWidth > MaxNumFormWidth) Or (FormWidth < MinNumFormWidth) Then
            FormWidth = DfltNumFormWidth
        End If

        If (FormHeight > MaxNumFormHeight) Or (FormHeight < MinNumFormHeight) Then
            FormHeight = DfltNumFormHeight
        End If

        Me.Width = FormWidth
        Me.Height = FormHeight
    End Sub

    Private Sub GetFormSize(ByRef FormWidth As Double, _
                            ByRef FormHeight As Double)
        ' Callers pass Integer fields, so these Double values are converted when they are written
        ' back.
        FormWidth = Me.Width
        FormHeight = Me.Height
    End Sub
End Class
