Imports Xunit

''' <summary>
''' Checks the byte-width string helpers, date validation and the CSV and text file round trips.
''' </summary>
Public Class BaseLib205Tests

#Region "LeftAsc / RightAsc (Shift-JIS バイト幅)"
    <Fact>
    Public Sub LeftAsc_CutsPadsAndKeepsDoubleByteWhole()
        Assert.Equal("家計 ", BaseLib205.LeftAsc("家計簿abc", 5))   '「簿」は 5 バイト目で割れるので入れない
        Assert.Equal("家計簿", BaseLib205.LeftAsc("家計簿", 6))
        Assert.Equal("食費  ", BaseLib205.LeftAsc("食費", 6))
        ' Twelve double-byte characters take 24 bytes, so the cut keeps ten of them and the width
        ' comes out at exactly 20.
        Assert.Equal(20, BaseLib205.LenAsc(BaseLib205.LeftAsc("スーパーマーケット東京店", 20)))
    End Sub

    <Fact>
    Public Sub RightAsc_RightAlignsAndKeepsDoubleByteWhole()
        ' From the right, 簿 and 計 fill 4 of the 5 bytes; 家 would cross the edge, so one space pads
        ' the left.
        Assert.Equal(" 計簿", BaseLib205.RightAsc("家計簿", 5))
        Assert.Equal(" 3", BaseLib205.RightAsc("3", 2))
        Assert.Equal("05", BaseLib205.RightAsc("2024/01/05", 2))
        Assert.Equal("  1,234,567", BaseLib205.RightAsc("1,234,567", 11))
    End Sub
#End Region

#Region "CheckDate"
    <Theory>
    <InlineData("20240229", 0)>
    <InlineData("2024/02/29", 0)>
    <InlineData("2024-02-29", 0)>
    <InlineData("20230229", -1)>
    <InlineData("2024/02/30", -1)>
    <InlineData("2024-13-01", -1)>
    Public Sub CheckDate_AcceptsTheThreeFormsAndRejectsImpossibleDates(ByVal d As String, ByVal expected As Integer)
        ' CheckDate yields 0 for a real date and -1 otherwise; 2023 has no 29 February and month
        ' 13 is rejected.
        Assert.Equal(expected, CInt(BaseLib205.CheckDate(d)))
    End Sub
#End Region

#Region "ファイル"
    <Fact>
    Public Sub CsvWriteThenRead_KeepsCommasQuotesAndEmptyValues()
        Dim f As String = System.IO.Path.GetTempFileName()
        Try
            Dim dt() As String = {"a,b", "", Nothing, "x""y", "家計簿", "end"}
            ' The Nothing entry is written like an empty value, which is why the read-back expects
            ' "" in its place.
            Assert.Equal(6, BaseLib205.CsvWrite(f, dt, "test", 6, False))
            Dim back() As String = Nothing
            Assert.Equal(6, BaseLib205.CsvRead(f, back, "test", 0))
            Assert.Equal(New String() {"a,b", "", "", "x""y", "家計簿", "end"}, back)
        Finally
            System.IO.File.Delete(f)
        End Try
        Dim none() As String = Nothing
        ' Once the file is deleted, CsvRead reports 0 items.
        Assert.Equal(0, BaseLib205.CsvRead(f, none, "test", 0))
    End Sub

    <Fact>
    Public Sub TextRead_CountsEveryLineIncludingEmptyOnes()
        Dim f As String = System.IO.Path.GetTempFileName()
        Try
            ' 403 slots but a count of 402, so index 402 must stay out of the file.
            Dim buf(402) As String
            For i As Integer = 0 To 401
                If i Mod 3 = 0 Then buf(i) = "項目" & i
            Next
            buf(402) = "not written"
            BaseLib205.TextWrite(f, buf, "test", 402, False)
            Dim back() As String = Nothing
            ' Indexes not divisible by 3 are Nothing and still count as lines: 401 is empty, 399
            ' holds its text.
            Assert.Equal(402, CInt(BaseLib205.TextRead(f, back, "test", 0)))
            Assert.Equal("", back(401))
            Assert.Equal("項目399", back(399))
        Finally
            System.IO.File.Delete(f)
        End Try
    End Sub
#End Region

End Class
