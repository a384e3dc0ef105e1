''' <summary>
''' Shows a splash window filled with the given icon, title image, program name, version and
''' provider text, positioned with CenterForm, and SplashOff hides it again. Fonts from the shared
''' Font205 settings are applied first on every SplashOn call.
''' </summary>
Public Class SplsWindow

    Private Font205 As FontStrct

    ''' <summary>
    ''' 起動中の表示。Show ですぐ戻るので、呼び出し側は表示中も処理を続ける。
    ''' 後ろの三つ（呼び出しは 0, "", 0）は使わない。
    ''' </summary>
    Public Sub SplashOn(ByVal SplIcon As System.Windows.Media.ImageSource, ByVal TitleImage As System.Windows.Media.ImageSource, _
                        ByVal PrgName As String, ByVal VerText As String, ByVal PrvText As String, _
                        ByVal Opt1 As Short, ByVal OptText As String, ByVal Opt2 As Short)
        SetCtrlFont()
        Icon = SplIcon
        Title = PrgName
        imgTitle.Source = TitleImage
        lblName.Text = PrgName
        lblVersion.Text = VerText
        lblProvider.Text = PrvText

        CenterForm(Me)
        Me.Show()
        ' 呼び出し側の処理が続く前に表示させる
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Public Sub SplashOff()
        Me.Hide()
    End Sub

    Private Sub SetCtrlFont()
        ' An uninitialized field takes Font205Default, and Initialize runs only when that value
        ' still reports uninitialized, so later calls keep the fonts already set.
        If Font205.InitializedFlag = False Then Font205 = Font205Default
        If Font205.InitializedFlag = False Then Font205.Initialize()
        SetFontWPF(Me, Font205.FontM)
        SetFontWPF(lblName, Font205.FontL)
        SetFontWPF(lblVersion, Font205.FontM)
        SetFontWPF(lblProvider, Font205.FontS)
    End Sub

End Class
