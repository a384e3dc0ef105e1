Imports Xunit

''' <summary>
''' 起動時にプログラムのフォルダから相対名で開くファイル (タイトル画像・アイコン・ヘルプ) が、ビルド出力の exe の横にあること。
''' </summary>
Public Class BuildOutputTests

    <Fact>
    Public Sub StartFilesSitBesideTheExe()
        ' CodeBase gives the assembly location as a URI; LocalPath turns it into a file path whose
        ' folder is the build output.
        Dim exeDir As String = IO.Path.GetDirectoryName(New Uri(GetType(ElvaraStrct).Assembly.CodeBase).LocalPath)
        For Each name As String In {"Elvara205ftitle.gif", "Elvara205f.ico", "HhafMain.chm"}
            Assert.True(IO.File.Exists(IO.Path.Combine(exeDir, name)), name & " is not beside the exe")
        Next
    End Sub

End Class
