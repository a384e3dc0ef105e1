' Modal message boxes and a borderless, button-less loading window, both built on one WPF window
' class. MsgYesNo and MsgOK fill in button captions and call Msg205. Msg205 applies fonts through
' MsgInit, sizes the window from the measured message text in GetWindowSize, places one or two
' buttons and shows itself modally. A button stores its number in SelNm and hides the window,
' which ends ShowDialog; the title-bar close becomes a hide with SelNm -1. MsgOn opens a separate
' window held in MsgInst, and MsgOff must follow it to close and release that window.
Imports System.Windows

Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Controls


Imports System.ComponentModel

Imports BaseLib205



Partial Public Class MsgWindow

    Private Const MaxMsgFormWidth As Double = 1000.0
    Private Const MaxMsgFormHeight As Double = 1000.0
    Private Const MinMsgFormWidth As Double = 100.0
    Private Const MinMsgFormHeight As Double = 100.0
    Private Const DfltMsgFormWidth As Double = 400.0
    Private Const DfltMsgFormHeight As Double = 400.0

    Public MsgFormHeight As Integer
    Public MsgFormWidth As Integer

    ''' <summary>
    ''' Set to 1 or 2 by the buttons and to -1 by a cancelled close; Msg205 reads it after
    ''' ShowDialog returns.
    ''' </summary>
    Public Property SelNm As Short    'MsgOn()でＭｓｇウィンドウをアクティベート後変数として使用する
    Private InPutF As Short '入力タイプの種別 OK/KEY
    Private txtBoxLen As Short '入力タイプの場合入力文字数の最大値
    Private lstBoxLen As Short
    Const MaxListLineQ As Short = 10  '選択候補表示の最大数
    'maxは20
    Private PsWd As String  'このクラスでパスワード識別
    Private PsWdInF As Boolean 'パスワードウィンドウ２回目起動判定でｲﾝｽﾀﾝｽで可能  InputF=3は２回目から

    Public Property MsgFocusNm As Short
    Public Property MsgOfstF As Boolean             'GUIではダイアログPos問題に対してページにHTML配置する形式になり概念が違ってきた
    Public Property MsgOfstBtnX As Single
    Public Property MsgOfstBtnY As Single

    ''' <summary>
    ''' Loading window from MsgOn; it is set only between MsgOn and MsgOff, and the Closing handler
    ''' branches on it.
    ''' </summary>
    Dim MsgInst As MsgWindow
    Dim Font205 As FontStrct
    Dim Color205 As ColorStrct
#Region "メッセージＢＯＸコード"
#Region "1.その他メソッド類"

    ''' <summary>
    ''' Returns 0 for the first caption and 1 for the second, as Msg205 hands them back.
    ''' </summary>
    Public Function MsgYesNo(ByVal msg As String, ByVal ttl As String, _
    Optional ByVal Frm As System.Windows.Forms.Form = Nothing, _
    Optional ByVal x As Short = 0, Optional ByVal y As Short = 0, _
                                                  Optional ByVal bFlag As Short = 0) As Short
        Dim SelQ As Short = 2
        Dim Sel(1) As String
        Sel(0) = "はい"
        Sel(1) = "いいえ"
        Return Msg205(SelQ, Sel, msg, ttl)

    End Function

    '===8======================================================
    'OKボタンを押すとメッセージは消されるメッセージボックス関数

    Public Sub MsgOK(ByRef msg As String, ByRef ttl As String, _
    Optional ByVal Frm As System.Windows.Forms.Form = Nothing, Optional ByVal x As Short = 0, Optional ByVal y As Short = 0)

        Dim SelQ As Short = 1    '選択数（これは返却数と異なる）OKとNOはOK/Cancelへ
        Dim Sel(0) As String
        Sel(0) = "ＯＫ"
        Msg205(SelQ, Sel, msg, ttl)

    End Sub

#End Region


    Public Function Input205(ByRef txt As String, ByRef msg As String, ByRef ttl As String, _
                             ByRef Frm As Window, ByRef x As Short, ByRef y As Short, _
                ByRef Check As String, Optional ByVal argImgBtnF As Short = 0) As Short

    End Function

#Region "1.2ロード中に表示するウィンドウ"
    ''' <summary>
    ''' Each call builds a fresh window with both buttons hidden and no title bar. It is sized by
    ''' GetWindowSize with no button row and shown without blocking.
    ''' </summary>
    Public Sub MsgOn(ByRef msg As String, ByRef ttl As String)
        MsgInst = New MsgWindow()
        MsgInit(MsgInst)

        With MsgInst
            .WindowStyle = Windows.WindowStyle.None

            .Button1.Visibility = Windows.Visibility.Hidden
            .Button2.Visibility = Windows.Visibility.Hidden
            .Title = ttl

            .txtMsg.Text = msg
            '２．その時のコントロールの大きさで戻して貰う
            Dim SpWd, SaveWd, SaveHt As Double
            With .txtMsg
                SpWd = .Parent.GetValue(WidthProperty)
            End With
            GetWindowSize(.txtMsg, SaveWd, SaveHt, 0)
            .Width = SaveWd
            '３．コントロールの高さと幅に基づいてウィンドウの大きさを設定
            .Height = SaveHt

            CenterForm(MsgInst)

            .Show()
            ' Processes pending window messages before returning, since the window is modeless and
            ' the caller keeps running.
            System.Windows.Forms.Application.DoEvents()
        End With
    End Sub

#End Region


    ''' <summary>
    ''' Must follow MsgOn: with MsgInst Nothing, the RemoveHandler line throws a
    ''' NullReferenceException.
    ''' </summary>
    Public Sub MsgOff()
        ' The loading window's Closing handler, which would only hide it, is taken off first, so
        ' the window is closed and released.
        RemoveHandler MsgInst.Closing, AddressOf MsgInst.MsgWindow_Closing
        MsgInst.Close()
        MsgInst = Nothing

    End Sub
    '選択肢をセットするメッセージ関数はこの関数の簡略版（選択数１）であり引数をダミーで与える場合を含めて
    '複製を作る再利用はしないが選択肢が少ないときの為の別バージョンは作ってある
    '従ってメッセージ窓は起動ごとに初期化し（一応出来る）運用上の修正にも対応できる

    Public Function Msg205(ByVal SelQ As Short, ByVal Sel() As String, ByVal msg As String, ByVal ttl As String) As Short

        'まずは選択数＝size（選択肢メニュー）を求める（配列サイズから）

        Dim BtnMgn As Double = 10.0

        'ウィンドウのサイズを再設定（毎回でも変更した場合のみでも可能）
        With Me

            ' Fonts go on first because GetWindowSize measures the text with txtMsg's font family
            ' and size.
            MsgInit(Me)

            .WindowStyle = Windows.WindowStyle.ToolWindow
            .FontSize = 20.0
            .Title = ttl
            With .txtMsg
                .Text = msg
                ' The wrap correction below assumes this 600 cap; change both together.
                .MaxWidth = 600.0
            End With
            Dim SaveHt, SaveWd As Double
            ' The second out value is the height. A width over 600 is capped, and
            ' the text's own height is multiplied by the lines it wraps onto, one for each 540 of
            ' its width (600 less the margins). Example: a width of 1200 wraps onto 3 lines.
            GetWindowSize(.txtMsg, SaveWd, SaveHt, 2)  '下段にボタンがあるから２を渡してる
            If SaveWd > 600.0 Then
                SaveHt += (SaveHt - WinTitleHeight - WinFrameWidth - 70.0) * (Math.Ceiling((SaveWd - 40.0) / 540.0) - 1.0)
                SaveWd = 600.0
            End If
            .Width = SaveWd
            '２．その時のコントロールの大きさで戻して貰う
            .Height = SaveHt
            '３．コントロールの高さと幅に基づいてウィンドウの大きさを設定

            .Button1.Content = Sel(0)
            .Button1.Width = 100.0
            .Button1.Height = 35.0
            '個数が１の時は中央に縦もボタンセット
            .Button1.Visibility = Visibility.Visible
            Dim SpcX As Double
            ' One button is centred in the client width, which is the window width less
            ' WinFrameWidth.
            If SelQ = 1 Then
                .Button2.Visibility = Visibility.Hidden
                SpcX = (.Width - WinFrameWidth - .Button1.Width) / 2
                Canvas.SetLeft(.Button1, SpcX)

            ElseIf SelQ = 2 Then
                '四角のなかで中央に配置
                .Button2.Content = Sel(1)
                .Button2.Width = 100.0
                .Button2.Height = 35.0
                .Button2.Visibility = Visibility.Visible

                SpcX = (.Width - WinFrameWidth - .Button1.Width - .Button2.Width - BtnMgn) / 2
                ' When two 100-wide buttons and the 10 margin don't fit, the window grows by twice
                ' the shortfall and the buttons start at the left edge; SpcX -15 adds 30 to the
                ' width.
                If SpcX < 0.0 Then
                    Me.Width -= SpcX * 2.0
                    SpcX = 0.0
                End If
                Canvas.SetLeft(.Button1, SpcX)
                Canvas.SetLeft(.Button2, SpcX + .Button1.Width + BtnMgn)
            End If
        End With


        System.Windows.Forms.Application.DoEvents()
        ' Centred only once the width is final, including any widening for two buttons.
        CenterForm(Me)

        Me.ShowDialog()
        ' Button 1 gives 0 and button 2 gives 1; a title-bar close leaves SelNm at -1, so the
        ' result is -2.
        Msg205 = SelNm - 1     '返却: BSなしで１オリジンで返却されるものを０オリジンに

        If Me.SelNm < 0 Then Me.SelNm = -1    '閉じるボタンを押した場合はキャンセルにする 2007-3-5
        ' The Closing handler cancels this close, so the window is only hidden, or its loading
        ' window is taken down; the result is already taken.
        Me.Close()
        ' frmMsg is pointed at a new window, so the next message starts from fresh controls.
        frmMsg = New MsgWindow


    End Function

    ''' <summary>
    ''' Measures Text with GetStringSize, which fills height before width, then pads: width +40,
    ''' height + WinTitleHeight + WinFrameWidth + 40, plus 30 when BtnQ &gt; 0. Example: 300 by 24
    ''' text with BtnQ 2 gives 340 wide and 94 plus title and frame high.
    ''' </summary>
    Private Sub GetWindowSize(ByVal Text As TextBlock, ByRef Wd As Double, ByRef Ht As Double, Optional ByVal BtnQ As Short = 2)
        With Text

            GetStringSize(Me, .Text, .FontFamily, CInt(.FontSize), Ht, Wd, Nothing)

        End With

        'ウィンドウ全体のサイズを決定
        '２．その時のコントロールの大きさで戻して貰う
        Wd += 40.0
        Ht += WinTitleHeight + WinFrameWidth + 40.0
        If BtnQ > 0 Then Ht += 30.0

        '３．コントロールの高さと幅に基づいてウィンドウの大きさを設定
    End Sub

#End Region
#Region "2.ウィンドウに従ったコントロール配置と選択結果反映コード"
    '従って、コントロール類は呼ばれるたびにここにコードを作った時点でアレイにすべきだ
    Private Sub MsgInit(ByRef f As MsgWindow)
        SetCtrlFont(f)

    End Sub

    ''' <summary>
    ''' Font205 falls back to Font205Default, then to Initialize if still uninitialized, and is kept
    ''' for later calls. FontL goes to the message text and FontM to the window and both buttons.
    ''' </summary>
    Private Sub SetCtrlFont(ByVal f As MsgWindow)
        If Font205.InitializedFlag = False Then Font205 = Font205Default
        If Font205.InitializedFlag = False Then Font205.Initialize()
        SetFontWPF(f, Font205.FontM)
        SetFontWPF(f.txtMsg, Font205.FontL)
        SetFontWPF(f.Button1, Font205.FontM)
        SetFontWPF(f.Button2, Font205.FontM)

    End Sub

    Private Sub SetCtrlColor(ByVal f As MsgWindow)


    End Sub

#End Region

    ''' <summary>
    ''' Hiding a window shown with ShowDialog makes ShowDialog return, so this ends Msg205's wait.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button1.Click

        SelNm = 1
        Me.Hide()

    End Sub

    ''' <summary>
    ''' Same as Button1_Click, with SelNm 2.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button2.Click

        SelNm = 2
        Me.Hide()

    End Sub

    Private Sub MsgWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing

        ' Closing is cancelled, except for a loading window, whose handler MsgOff takes off. A
        ' window that owns a loading window takes it down through MsgOff; any other window is
        ' hidden with SelNm -1.
        e.Cancel = True
        If Not IsNothing(MsgInst) Then
            MsgOff()
        Else
            SelNm = -1      'オフではなくここでbyeしている場合クリックしたものを逆検索してリセット CloseSt.Cancel
            Me.Hide()

        End If
    End Sub

#Region " Required by the Visual Component Designer "
#End Region


End Class
