Imports System.Reflection
Imports Xunit

''' <summary>
''' 家計簿ファイルの形式: Io&lt;yyyy&gt;.usr は 108 バイトのレコード (年・月・日 各2, 項目20, 内訳40, 店名30 は
''' Shift-JIS, 入金・出金・残高 各4)、Inf&lt;yyyy&gt;.usr は月別の IoInfStrct (10 バイト) 12 件。
''' mdlMain に触れるメソッド (ElvaraInfWrite, ClearMonthLatter など) は Mono では読み込めないので、触れない部分を確かめる。
''' VB のファイル番号は開いたアセンブリごとなので、mdlIndt が開いた番号はテストからは閉じられない: 番号はテストごとに別にする。
''' Mono の FilePut/FileGet は文字列を現在のカルチャの ANSI コードページで読み書きするので ja-JP (932) にする。
''' </summary>
Public Class ElvaraFileTests
    Implements IDisposable

    ''' <summary>
    ''' Each test object gets a fresh GUID-named temp folder, removed with its contents in Dispose.
    ''' </summary>
    Private ReadOnly Dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "ElvaraFileTests_" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Read before the constructor switches to ja-JP, so Dispose can put the thread culture back.
    ''' </summary>
    Private ReadOnly OldCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private Shared ReadOnly Sjis As Text.Encoding = Text.Encoding.GetEncoding(932)

    Public Sub New()
        IO.Directory.CreateDirectory(Dir)
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("ja-JP")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = OldCulture
        IO.Directory.Delete(Dir, True)
    End Sub

    ''' <summary>
    ''' Points the Io and Inf file names into the temp folder, giving names such as Dir\Io2025.usr,
    ''' with 2024 as year 1.
    ''' </summary>
    Private Function NewInf() As ElvaraInfStrct
        Dim inf As New ElvaraInfStrct
        inf.Initialize()
        inf.IoHead = IO.Path.Combine(Dir, "Io")
        inf.IoPrim = ".usr"
        inf.InfHead = IO.Path.Combine(Dir, "Inf")
        inf.InfPrim = ".usr"
        inf.FstYear = 2024
        Return inf
    End Function

    ''' <summary>1 レコード 108 バイトをテスト側で組み立てる。</summary>
    Private Shared Function RecBytes(ByVal y As Short, ByVal m As Short, ByVal d As Short, ByVal item As String, ByVal outM As Integer, ByVal blnc As Integer) As Byte()
        Dim ms As New IO.MemoryStream
        Dim w As New IO.BinaryWriter(ms)
        w.Write(y) : w.Write(m) : w.Write(d)
        ' Pads by characters so the field is 20 bytes: "食費" has 2 characters and 4 bytes, so it
        ' pads to 18 characters, adding 16 spaces.
        w.Write(Sjis.GetBytes(item.PadRight(20 - (Sjis.GetByteCount(item) - item.Length))))
        w.Write(Sjis.GetBytes(New String(" "c, 40)))
        w.Write(Sjis.GetBytes("東京店" & New String(" "c, 24)))
        ' Three Int32 values (in, out, balance) close the record: 6 + 20 + 40 + 30 + 12 = 108
        ' bytes.
        w.Write(0) : w.Write(outM) : w.Write(blnc)
        Return ms.ToArray()
    End Function

    ''' <summary>
    ''' Finds a non-public shared method of mdlIndt by name and invokes it with the given arguments,
    ''' since the test cannot call it directly.
    ''' </summary>
    Private Shared Function Indt(ByVal name As String, ByVal ParamArray args() As Object) As Object
        Dim t As Type = GetType(ElvaraStrct).Assembly.GetType("Velrodex.mdlIndt")
        Return t.GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, args)
    End Function

    <Fact>
    Public Sub BinaryRecord_ReadsTheByteLayoutAndCountsWholeRecords()
        Dim f As String = IO.Path.Combine(Dir, "Io2024.usr")
        ' A zero-filled first record puts the test record at record 2.
        Dim bytes As New List(Of Byte)(New Byte(107) {})
        bytes.AddRange(RecBytes(2024, 11, 3, "食費", 1280, 98720))
        bytes.AddRange(New Byte(49) {})                                 '端数のレコードは数えない
        IO.File.WriteAllBytes(f, bytes.ToArray())

        Dim e As New ElvaraStrct
        ' 108 + 108 + 50 bytes hold two whole records, so the open reports 2.
        Assert.Equal(2, ElvaraBinaryOpen(f, 201))
        ElvaraBinaryRead(201, 2, e)
        Assert.Equal(New Short() {2024, 11, 3}, New Short() {e.year, e.Month, e.day})
        ' Text fields come back at full byte width, padded with spaces.
        Assert.Equal("食費" & New String(" "c, 16), e.Item)
        Assert.Equal(New String(" "c, 40), e.BrkDn)
        Assert.Equal("東京店" & New String(" "c, 24), e.ShopName)
        Assert.Equal(New Integer() {0, 1280, 98720}, New Integer() {e.InMoney, e.OutMoney, e.Blnc})
    End Sub

    <Fact>
    Public Sub BinaryRecord_WriteThenReadKeepsEachRecordAndCutsJapaneseText()
        Dim f As String = IO.Path.Combine(Dir, "Io2025.usr")
        Dim a As New ElvaraStrct
        a.year = 2025 : a.Month = 1 : a.day = 31
        a.Item = "給与" : a.BrkDn = "とても長い内訳の文字列は四十バイトで切られて残りは捨てられます" : a.ShopName = "株式会社テスト"
        a.InMoney = 250000 : a.Blnc = 348720
        Dim z As New ElvaraStrct
        z.year = 9999 : z.Item = "" : z.BrkDn = "" : z.ShopName = ""
        Dim b As New ElvaraStrct

        ElvaraBinaryOpen(f, 202)
        ' Writing record 3 before record 2 checks that records land by number, not by order of
        ' writing.
        ElvaraBinaryWrite(202, 3, z)
        ElvaraBinaryWrite(202, 2, a)
        ElvaraBinaryRead(202, 2, b)
        Assert.Equal(New Short() {2025, 1, 31}, New Short() {b.year, b.Month, b.day})
        Assert.Equal("給与" & New String(" "c, 16), b.Item)
        ' The long breakdown is stored as its first 40 bytes under the same double-byte rule
        ' LeftAsc uses.
        Assert.Equal(BaseLib205.LeftAsc(a.BrkDn, 40), b.BrkDn)
        Assert.Equal(40, BaseLib205.LenAsc(b.BrkDn))
        Assert.Equal(BaseLib205.LeftAsc("株式会社テスト", 30), b.ShopName)
        Assert.Equal(New Integer() {250000, 0, 348720}, New Integer() {b.InMoney, b.OutMoney, b.Blnc})
        ElvaraBinaryRead(202, 3, b)
        ' Empty strings are stored as spaces, so the 20-byte item field reads back blank.
        Assert.Equal(9999S, b.year)
        Assert.Equal(New String(" "c, 20), b.Item)
    End Sub

    <Fact>
    Public Sub MonthStartsAfterTheSlotsOfTheMonthsBeforeIt()
        Dim sums() As Short = {500, 1000, 1600}
        ' Month 1 starts at record 1; month m starts one past the running total for month m-1, so
        ' month 4 gives 1600 + 1.
        Assert.Equal(1, CInt(Indt("GetStartRecNm", 1S, sums)))
        Assert.Equal(501, CInt(Indt("GetStartRecNm", 2S, sums)))
        Assert.Equal(1601, CInt(Indt("GetStartRecNm", 4S, sums)))
    End Sub

    <Fact>
    Public Sub InfFile_ReadsTwelveMonthRecordsOfTenBytes()
        Dim ms As New IO.MemoryStream
        Dim w As New IO.BinaryWriter(ms)
        For m As Short = 1 To 12
            ' Ten bytes per month: MaxRec 500+m, DataQ m*2, then three zero Shorts; December gives
            ' 512 and 24.
            w.Write(CShort(500 + m)) : w.Write(CShort(m * 2)) : w.Write(0S) : w.Write(0S) : w.Write(0S)
        Next
        IO.File.WriteAllBytes(IO.Path.Combine(Dir, "Inf2025.usr"), ms.ToArray())

        Dim inf As ElvaraInfStrct = NewInf()
        Assert.Equal(0, CInt(ElvaraInfRead(inf, 2)))                   '2 年目 = 2025 年
        Assert.Equal(New Short() {501, 2}, New Short() {inf.IoInf(1, 0).MaxRec, inf.IoInf(1, 0).DataQ})
        Assert.Equal(New Short() {512, 24}, New Short() {inf.IoInf(1, 11).MaxRec, inf.IoInf(1, 11).DataQ})
        ' A missing Inf file makes the read return 1 instead of 0.
        Assert.Equal(1, CInt(ElvaraInfRead(inf, 1)))                   '2024 年の情報ファイルは無い
    End Sub

    <Fact>
    Public Sub InfSub_CountsYearsAndSetsFirstAndLastMonths()
        Dim inf As ElvaraInfStrct = NewInf()
        Dim writeQ As Short = 0
        inf.IoInf(0, 10).DataQ = 4
        inf.IoInf(0, 11).DataQ = 6
        inf.IoInf(2, 0).DataQ = 5
        For y As Short = 2024 To 2026
            ' Called once per year, in order; totals and first and last months build up across the
            ' calls in inf and writeQ.
            ElvaraInfSub(y, writeQ, inf)
        Next
        Assert.Equal(2S, writeQ)
        ' Year totals are 4 + 6 for 2024, none for 2025 and 5 for 2026; writeQ ends at 2, matching
        ' the two years that have data.
        Assert.Equal(New Short() {10, 0, 5}, New Short() {inf.DataQ(0), inf.DataQ(1), inf.DataQ(2)})
        Assert.Equal(15S, inf.AllDataQ)
        ' The first data sits in month index 10, so the first month is 11.
        Assert.Equal(11S, inf.FstMonth)
        Assert.Equal(New Short() {2026, 1}, New Short() {inf.LstYear, inf.LstMonth})
    End Sub

    <Fact>
    Public Sub BlncCarry_RecalculatesEveryLaterRecordAcrossYearFiles()
        ' 2025/01/01 初期残高 100,000、毎月 5,000 の出金。2 月を 6,000 にして 7 月まで書いた後の状態で、
        ' 8 月からの残高は古いまま (12 月 40,000、2026 年 1 月 35,000)。月ごとに 2 レコードの枠。
        Dim inf As ElvaraInfStrct = NewInf()
        inf.FstYear = 2025 : inf.FstMonth = 1 : inf.LstYear = 2026 : inf.LstMonth = 1
        inf.DataQ(0) = 13 : inf.DataQ(1) = 1
        Dim y2025 As New List(Of Byte)
        y2025.AddRange(RecBytes(2025, 1, 1, "初期残高", 0, 100000))
        y2025.AddRange(RecBytes(2025, 1, 25, "食費", 5000, 95000))
        inf.IoInf(0, 0).MaxRec = 2 : inf.IoInf(0, 0).DataQ = 2
        For m As Short = 2 To 12
            Dim outM As Integer = If(m = 2, 6000, 5000)
            ' Records up to July already reflect the 6,000 February withdrawal (89,000 down to
            ' 64,000); later months still use 100,000 - 5,000 × month, so August holds 60,000.
            Dim blnc As Integer = If(m <= 7, 94000 - 5000 * (m - 1), 100000 - 5000 * m)
            y2025.AddRange(RecBytes(2025, m, 25, "食費", outM, blnc))
            y2025.AddRange(New Byte(107) {})
            inf.IoInf(0, m - 1).MaxRec = 2 : inf.IoInf(0, m - 1).DataQ = 1
        Next
        Dim f2025 As String = IO.Path.Combine(Dir, "Io2025.usr")
        Dim f2026 As String = IO.Path.Combine(Dir, "Io2026.usr")
        IO.File.WriteAllBytes(f2025, y2025.ToArray())
        IO.File.WriteAllBytes(f2026, RecBytes(2026, 1, 25, "食費", 5000, 35000))
        inf.IoInf(1, 0).MaxRec = 2 : inf.IoInf(1, 0).DataQ = 1
        ' The balance is the last 4 bytes of each 108-byte record, at offset 104.
        Dim BlncOf = Function(f As String, rec As Integer) BitConverter.ToInt32(IO.File.ReadAllBytes(f), (rec - 1) * 108 + 104)

        ' The start point counts months as year × 12 + zero-based month, so + 7 means August 2025.
        Dim args() As Object = {inf, 2025 * 12 + 7}                    '8 月から
        Assert.Equal(0, CInt(Indt("ElvaraBlncCarry", args)))
        Assert.Equal(64000, BlncOf(f2025, 13))                           '7 月は書き直さない
        ' With two slots a month, month m begins at record 2m - 1: August is record 15 with 64,000
        ' - 5,000 = 59,000, and December is record 23.
        Assert.Equal(59000, BlncOf(f2025, 15))
        Assert.Equal(39000, BlncOf(f2025, 23))
        Assert.Equal(34000, BlncOf(f2026, 1))
        ' The item bytes of record 23 still read 食費, so rewriting the balance leaves the other
        ' fields alone.
        Assert.Equal("食費", Sjis.GetString(IO.File.ReadAllBytes(f2025), 22 * 108 + 6, 4))

        ' 前にレコードの無い開始月からは、初期残高をそのまま使って数え直す
        Assert.Equal(0, CInt(Indt("ElvaraBlncCarry", inf, 2025 * 12)))
        ' From January: 100,000, less 5,000 gives 95,000, less 6,000 gives 89,000, and the carry
        ' again ends at 34,000 in 2026.
        Assert.Equal(New Integer() {100000, 95000, 89000, 34000}, New Integer() {BlncOf(f2025, 1), BlncOf(f2025, 2), BlncOf(f2025, 3), BlncOf(f2026, 1)})
    End Sub

End Class
