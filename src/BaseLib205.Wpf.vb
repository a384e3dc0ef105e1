''' <summary>
''' The display half of BaseLib205: fonts, colours, windows and buttons.
''' </summary>
Partial Module BaseLib205

    '----------------------------------------------------------------------------
    '           表示関連の共通変数 (WPF の型は Object で保持する)
    '----------------------------------------------------------------------------
    Public Font205Default As FontStrct              '標準フォント (InitialFontSet で設定)
    Public Color205Default As ColorStrct            '標準カラー (InitialColorSet で設定)

    Public WinTitleHeight As Integer                'タイトルバーの高さ
    Public WinMenuHeight As Integer                 'メニューバーの高さ
    Public WinFrameWidth As Integer                 'ウインドウ枠の大きさ

    ''' <summary>
    ''' SetWtopButton assigns ButtonStyle to Button.Style (only when StyleF = 1) and BtnCursorType
    ''' to Button.Cursor, so these two must hold a WPF Style and Cursor, or Nothing.
    ''' </summary>
    Public ButtonStyle As Object                    'ボタンの Style (BtnDefaultStyle)
    Public TextBoxStyle As Object                   'テキストボックスの枠 (Forms.BorderStyle)
    Public ComboBoxStyle As Object                  'コンボボックスの FlatStyle
    Public CheckBoxStyle As Object                  'チェックボックスの FlatStyle
    Public BtnCursorType As Object                  'ボタン上のカーソル

    Public BtnBackColorFlag As Short                '0:通常色 1:ボタン背景色の特別指定
    Public BtnBorderColOfst As Integer              'ボタン境界部の色
    Public FkeySelF As Short                        '1=ファンクション選択時に色表示
    Public OnePtHelpF As Short                      '0=1項目ヘルプ表示 1=非表示

    Public Structure KeyStrct
        Public Type As Short                        '0=ノート型キー 1=テンキー付キーボード
    End Structure
    Public Key205 As KeyStrct

    ''' <summary>
    ''' Win32 call; the metrics it returns are in physical pixels, not WPF device-independent units.
    ''' </summary>
    Public Declare Function GetSystemMetrics Lib "user32" (ByVal nIndex As Integer) As Integer

    '----------------------------------------------------------------------------
    '           フォント (名前・大きさ・スタイル・太さ)
    '----------------------------------------------------------------------------
    Public Class FontWPF
        ''' <summary>
        ''' Size is in WPF units only after ConvFontSize has run; SetFontWPF copies all four fields
        ''' onto an element.
        ''' </summary>
        Public FontFamily As System.Windows.Media.FontFamily
        Public Size As Double
        Public Style As System.Windows.FontStyle
        Public Weight As System.Windows.FontWeight

        Public Sub New(ByVal Name As String, ByVal Size As Double, ByVal Style As System.Windows.FontStyle, ByVal Weight As System.Windows.FontWeight)
            Me.FontFamily = New System.Windows.Media.FontFamily(Name)
            Me.Size = Size
            Me.Style = Style
            Me.Weight = Weight
        End Sub
    End Class

    ''' <summary>
    ''' Twelve size tiers, each with a p-suffixed proportional twin; InitializedFlag tells
    ''' SelWindow.SetCtrlFont whether a copy must be built. FontWPF is a class, so copying this
    ''' structure copies references and both copies share the same font objects.
    ''' </summary>
    Public Structure FontStrct
        Public InitializedFlag As Boolean
        Public FontLL As FontWPF
        Public FontL As FontWPF
        Public FontM As FontWPF
        Public FontS As FontWPF
        Public FontSS As FontWPF
        Public FontSSS As FontWPF
        Public FontLLp As FontWPF                   'プロポーショナルフォント
        Public FontLp As FontWPF
        Public FontMp As FontWPF
        Public FontSp As FontWPF
        Public FontSSp As FontWPF
        Public FontSSSp As FontWPF

        ''' <summary>
        ''' 全フォントをシステムのメッセージフォントで作成する
        ''' </summary>
        Public Sub Initialize()
            ' Every tier gets the same system message font family and size, so the tiers differ
            ' only once something reassigns them; Style and Weight are passed as their default
            ' values.
            Dim Nm As String = System.Windows.SystemFonts.MessageFontFamily.Source
            Dim Sz As Double = System.Windows.SystemFonts.MessageFontSize
            FontLL = New FontWPF(Nm, Sz, Nothing, Nothing)
            FontL = New FontWPF(Nm, Sz, Nothing, Nothing)
            FontM = New FontWPF(Nm, Sz, Nothing, Nothing)
            FontS = New FontWPF(Nm, Sz, Nothing, Nothing)
            FontSS = New FontWPF(Nm, Sz, Nothing, Nothing)
            FontSSS = New FontWPF(Nm, Sz, Nothing, Nothing)
            FontLLp = New FontWPF(Nm, Sz, Nothing, Nothing)
            FontLp = New FontWPF(Nm, Sz, Nothing, Nothing)
            FontMp = New FontWPF(Nm, Sz, Nothing, Nothing)
            FontSp = New FontWPF(Nm, Sz, Nothing, Nothing)
            FontSSp = New FontWPF(Nm, Sz, Nothing, Nothing)
            FontSSSp = New FontWPF(Nm, Sz, Nothing, Nothing)
            ' Set last, so the flag is True only once all twelve fonts exist.
            InitializedFlag = True
        End Sub
    End Structure

    '----------------------------------------------------------------------------
    '           カラー (OLE カラー &HBBGGRR)
    '----------------------------------------------------------------------------
    Public Structure ColorStrct
        Public InitializedFlag As Boolean
        Public WhiteBack As Integer
        Public LightBack As Integer
        Public DarkBack As Integer
        Public ButtonBack As Integer
        Public ButtonFore As Integer
        Public ButtonMouseOver As Integer
        Public ButtonMouseDown As Integer
        Public ExtrBack As Integer
        Public ExtrFore As Integer
        Public ExtrMsg As Integer
        Public Msg1 As Integer
        Public Msg2 As Integer
        Public SbrFore As Integer
        Public SbrBack As Integer
        Public HelpBack As Integer
        Public HelpFore As Integer
        Public HelpBtnBack As Integer
        Public HelpBtnFore As Integer
        Public HelpFrame As Integer
        Public TermDayBack As Integer
        Public GridFore As Integer
        Public GridBack As Integer
        Public GridHdFore As Integer
        Public GridHdBack As Integer
        Public GridRowHdFore As Integer
        Public GridRowHdBack As Integer
        Public GridEditBack As Integer
        Public GridSelFore As Integer
        Public GridSelBack As Integer

        Public Sub Initialize()
            ' Only marks the set as ready; no colour field is assigned here, so each keeps the
            ' value it already had.
            InitializedFlag = True
        End Sub
    End Structure

    '----------------------------------------------------------------------------
    '           フォント・カラーの設定
    '----------------------------------------------------------------------------
    ''' <summary>
    ''' コントロール(またはTextBlock)にフォントを設定する
    ''' </summary>
    Public Sub SetFontWPF(ByVal Obj As System.Windows.DependencyObject, ByVal F As FontWPF)
        With Obj
            ' TextElement's attached font properties inherit down the element tree, so setting
            ' them on a window or panel also gives the text inside it this font unless a child
            ' sets its own.
            .SetValue(System.Windows.Documents.TextElement.FontFamilyProperty, F.FontFamily)
            .SetValue(System.Windows.Documents.TextElement.FontSizeProperty, F.Size)
            .SetValue(System.Windows.Documents.TextElement.FontStyleProperty, F.Style)
            .SetValue(System.Windows.Documents.TextElement.FontWeightProperty, F.Weight)
        End With
    End Sub

    ''' <summary>
    ''' ポイント単位のフォントサイズを WPF の単位 (1/96 インチ) に変換する
    ''' </summary>
    Public Sub ConvFontSize(ByRef FS As FontStrct)
        ' Scales by 96/72 because a point is 1/72 inch and a WPF unit 1/96, so a 9-point size
        ' becomes 12. Each call scales again, so run it once per set, and all twelve fonts must
        ' exist first or F is Nothing. The fonts are shared objects, so the change also shows in
        ' any FontStrct copied from this one.
        For Each F As FontWPF In {FS.FontLL, FS.FontL, FS.FontM, FS.FontS, FS.FontSS, FS.FontSSS,
                                  FS.FontLLp, FS.FontLp, FS.FontMp, FS.FontSp, FS.FontSSp, FS.FontSSSp}
            F.Size = F.Size * 96.0 / 72.0
        Next
    End Sub

    ''' <summary>
    ''' 文字列の表示サイズ (高さ・幅) を求める
    ''' </summary>
    Public Sub GetStringSize(ByVal Vs As System.Windows.Media.Visual, ByVal Str As String, ByVal Family As System.Windows.Media.FontFamily,
                             ByVal Size As Double, ByRef Height As Double, ByRef Width As Double, ByVal Style As System.Windows.FontStyle)
        ' Weight and stretch are fixed at Normal, so bold text measures as regular; PixelsPerDip
        ' comes from the display scale of Vs, and Height and Width come out in device-independent
        ' units.
        Dim Ft As New System.Windows.Media.FormattedText(Str, System.Globalization.CultureInfo.CurrentCulture,
                System.Windows.FlowDirection.LeftToRight,
                New System.Windows.Media.Typeface(Family, Style, System.Windows.FontWeights.Normal, System.Windows.FontStretches.Normal),
                Size, System.Windows.Media.Brushes.Black, System.Windows.Media.VisualTreeHelper.GetDpi(Vs).PixelsPerDip)
        Height = Ft.Height
        Width = Ft.Width
    End Sub

    ''' <summary>
    ''' OLE カラー (&amp;HBBGGRR) からブラシを作る
    ''' </summary>
    Public Function GetBrushFromOle(ByVal OleColor As Integer) As System.Windows.Media.Brush
        ' Masks one byte at a time, so the top byte is ignored: &H0080FF gives red &HFF, green
        ' &H80 and blue 0.
        Return New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(
            CByte(OleColor And &HFF), CByte((OleColor >> 8) And &HFF), CByte((OleColor >> 16) And &HFF)))
    End Function

    ''' <summary>
    ''' OLE カラーを背景色に設定する (ColType 0 = 背景)
    ''' </summary>
    Public Sub SetColorFromOle(ByVal Ctrl As System.Windows.Controls.Control, ByVal ColType As Short, ByVal OleColor As Integer)
        ' Any other ColType leaves the control unchanged.
        If ColType = 0 Then Ctrl.Background = GetBrushFromOle(OleColor)
    End Sub

    '----------------------------------------------------------------------------
    '           ウインドウ・コントロール
    '----------------------------------------------------------------------------
    ''' <summary>
    ''' ウインドウを画面の中央に置く (ウインドウ以外は何もしない)
    ''' </summary>
    Public Sub CenterForm(ByVal Frm As Object)
        ' Uses the window's Width and Height, so they must be set first (SelWindow calls
        ' SetFormSize before this); centres on the primary screen only.
        Dim W As System.Windows.Window = TryCast(Frm, System.Windows.Window)
        If W Is Nothing Then Exit Sub
        W.Left = (System.Windows.SystemParameters.PrimaryScreenWidth - W.Width) / 2
        W.Top = (System.Windows.SystemParameters.PrimaryScreenHeight - W.Height) / 2
    End Sub

    ''' <summary>
    ''' テキストボックスを Canvas 上の X,Y に置き、幅 W・高さ H にする (負の値は自動)
    ''' </summary>
    Public Sub SetDefaultTextBox(ByVal Tb As System.Windows.Controls.TextBox, ByVal X As Double, ByVal Y As Double, ByVal W As Double, ByVal H As Double)
        System.Windows.Controls.Canvas.SetLeft(Tb, X)
        System.Windows.Controls.Canvas.SetTop(Tb, Y)
        ' WPF treats NaN as automatic size, so -1 lets the box size itself from its content and
        ' layout.
        Tb.Width = If(W < 0, Double.NaN, W)
        Tb.Height = If(H < 0, Double.NaN, H)
    End Sub

    ''' <summary>
    ''' メニュー・ツール・拡大縮小ボタンの設定: StyleF = 1 で ButtonStyle を使い、Caption を表示する
    ''' </summary>
    Public Sub SetWtopButton(ByVal Btn As System.Windows.Controls.Button, ByVal Img As System.Windows.Media.ImageSource, ByVal Caption As String,
                             ByVal FkeyF As Short, ByVal BtnType As Short, ByVal StyleF As Short)
        ' Cursor and caption are set on every call; the style changes only when StyleF = 1,
        ' otherwise the button keeps its current style.
        If StyleF = 1 Then Btn.Style = ButtonStyle
        Btn.Cursor = BtnCursorType
        Btn.Content = Caption
    End Sub

    '----------------------------------------------------------------------------
    '           編集 (フォーカスのあるテキストボックス)
    '----------------------------------------------------------------------------
    Public Sub EditCut(ByVal Obj As Object, ByVal Mode As Short)
        ' Late-bound call: only TextBoxBase objects (TextBox, RichTextBox) act on their current
        ' selection; any other object, or Nothing, is ignored.
        If TypeOf Obj Is System.Windows.Controls.Primitives.TextBoxBase Then Obj.Cut()
    End Sub

    Public Sub EditCopy(ByVal Obj As Object, ByVal Mode As Short)
        ' Same type check as EditCut, so a focused element that is not a text box does nothing.
        If TypeOf Obj Is System.Windows.Controls.Primitives.TextBoxBase Then Obj.Copy()
    End Sub

    Public Sub EditPaste(ByVal Obj As Object, ByVal Mode As Short)
        ' Same type check as EditCut; the paste goes into the text box at its caret or selection.
        If TypeOf Obj Is System.Windows.Controls.Primitives.TextBoxBase Then Obj.Paste()
    End Sub

End Module
