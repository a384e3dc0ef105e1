''' <summary>
''' The program's helper library: text, date, number, path and file rules.
''' </summary>
Partial Module BaseLib205

#Region "定数"
    Public Const MaxAcc As Short = 20       '口座数 (印刷タイトル 91～110, 111～130)
    Public Const MaxIoItem As Short = 10    '入出金グリッドの列 0～10 (ElvaraItemQ + NvColQ)
    Public Const MaxMxito As Short = 1      'テーブル項目幅の行 0～1
    Public Const MaxMxItem As Short = 2     'テーブル項目幅の列 0～2
    Public Const MaxForm As Short = 20      'フォーム位置 (設定 151～230 の各 20 件)
#End Region

#Region "文字列"
    ' 幅は Shift-JIS のバイト数で数える
    Private Function SjisEnc() As System.Text.Encoding
        ' Code page 932 is Shift-JIS, so widths here count bytes: half-width characters are 1 and
        ' full-width characters 2.
        Return System.Text.Encoding.GetEncoding(932)
    End Function

    ''' <summary>末尾の NULL と空白を除く。Nothing は ""。</summary>
    Public Function RtrimNull(ByVal s As String) As String
        If s Is Nothing Then Return ""
        ' Only trailing characters are removed, in any mix: "ab" & ChrW(0) & " " gives "ab", and
        ' leading spaces stay.
        Return s.TrimEnd(ChrW(0), " "c)
    End Function

    Public Function LenAsc(ByVal s As String) As Integer
        ' Appending "" turns Nothing into "", so Nothing counts as 0 bytes; "Aあ" counts 3.
        Return SjisEnc().GetByteCount(s & "")
    End Function

    ''' <summary>左から n バイト。全角文字は分けず、足りない分は右を空白で埋めて丁度 n バイトにする。</summary>
    Public Function LeftAsc(ByVal s As String, ByVal n As Integer) As String
        Dim i, w, c As Integer
        s &= ""
        ' Stops at the first character that would go past n, so a full-width character is never
        ' split: "あいう" with n = 5 takes あい (4 bytes) and pads one space. An n below 0 makes New
        ' String throw.
        Do While i < s.Length
            c = SjisEnc().GetByteCount(s.Substring(i, 1))
            If w + c > n Then Exit Do
            w += c
            i += 1
        Loop
        Return s.Substring(0, i) & New String(" "c, n - w)
    End Function

    ''' <summary>右から n バイト。全角文字は分けず、足りない分は左を空白で埋める(右寄せ)。</summary>
    Public Function RightAsc(ByVal s As String, ByVal n As Integer) As String
        Dim w, c As Integer
        s &= ""
        Dim i As Integer = s.Length
        ' Walks back from the end: "abcあ" with n = 3 takes あ (2 bytes), then c (3), stops at b,
        ' and returns "cあ" with no padding.
        Do While i > 0
            c = SjisEnc().GetByteCount(s.Substring(i - 1, 1))
            If w + c > n Then Exit Do
            w += c
            i -= 1
        Loop
        Return New String(" "c, n - w) & s.Substring(i)
    End Function
#End Region

#Region "日付"
    ''' <summary>
    ''' "yyyyMMdd" と区切り付き ("yyyy/MM/dd" 等 10 文字) の文字の入替えのみ。sep = "" で yyyyMMdd。
    ''' 日付の正否は見ない。
    ''' </summary>
    Public Function DateConv(ByVal s As String, ByVal sep As String) As String
        ' Takes characters 1-4, 6-7 and 9-10 whatever the separators are; any other length passes
        ' through, so an 8-character yyyyMMdd value is left as is.
        If Len(s) = 10 Then s = Left(s, 4) & Mid(s, 6, 2) & Right(s, 2)
        If sep = "" Then Return s
        ' Puts sep after the year and after the month, so yyyyMMdd becomes yyyy-MM-dd for sep "-".
        Return Left(s, 4) & sep & Mid(s, 5, 2) & sep & Right(s, 2)
    End Function

    ''' <summary>0:正しい日付 -1:異常 ("yyyyMMdd", "yyyy/MM/dd", "yyyy-MM-dd")</summary>
    Public Function CheckDate(ByVal s As String) As Short
        Dim d As Date
        ' Both separated forms are reduced to yyyyMMdd first, so the exact parse also rejects
        ' impossible values such as month 13 or day 32; any other length fails and gives -1.
        If Date.TryParseExact(DateConv(s, ""), "yyyyMMdd", Globalization.CultureInfo.InvariantCulture,
                              Globalization.DateTimeStyles.None, d) Then Return 0
        Return -1
    End Function

    ''' <summary>"yyyyMMdd" を通し日数に</summary>
    Public Function DateConvToSN(ByVal s As String) As Integer
        ' The OLE Automation serial holds whole days here because the parsed time is midnight, so
        ' CInt is exact. Unlike CheckDate this throws on a bad string, so check first;
        ' DateConvFromSN reverses it.
        Return CInt(Date.ParseExact(s, "yyyyMMdd", Globalization.CultureInfo.InvariantCulture).ToOADate())
    End Function

    ''' <summary>通し日数を DateConv の形 (sep = "" で yyyyMMdd) に</summary>
    Public Function DateConvFromSN(ByVal sn As Integer, ByVal sep As String) As String
        Return DateConv(Format(Date.FromOADate(sn), "yyyyMMdd"), sep)
    End Function

    Public Function GetLastDay(ByVal year As Integer, ByVal month As Integer) As Short
        ' Throws for a month outside 1-12; a leap-year February gives 29.
        Return CShort(Date.DaysInMonth(year, month))
    End Function
#End Region

#Region "数値"
    Public Function IsMin(ByVal a As Integer, ByVal b As Integer) As Integer
        If a < b Then Return a
        Return b
    End Function

    Public Function IsMax(ByVal a As Integer, ByVal b As Integer) As Integer
        If a > b Then Return a
        Return b
    End Function

    ''' <summary>値を min～max に収める</summary>
    Public Function BetweenMaxMin(ByVal v As Integer, ByVal max As Integer, ByVal min As Integer) As Integer
        ' Note the order, max before min: v = 15, max = 10, min = 0 gives IsMax(15, 0) = 15, then
        ' IsMin(15, 10) = 10. If min exceeds max the result is always max.
        Return IsMin(IsMax(v, min), max)
    End Function

    ''' <summary>数字文字を桁区切り付き金額文字に (flag は ToMoney のみ使われる)</summary>
    Public Function ConvGenToCur(ByVal s As String, ByVal flag As Short) As String
        ' Val reads only the leading numeric part, so "12a" becomes 12 and "" becomes 0. The "#,0"
        ' format groups thousands with the current culture's separator and rounds away any
        ' fraction, so "1234567" gives "1,234,567".
        Return Format(Val(s), "#,0")
    End Function

    ''' <summary>
    ''' 四則演算と括弧の式を Decimal で計算する。MaxLen 文字を超える式、計算できない式は例外。
    ''' </summary>
    Public Function CalcDecAll(ByVal dt As String, ByVal MaxLen As Integer) As Decimal
        ' Recursive descent sharing the cursor p: CalcSum handles + and -, CalcTerm * and /, and
        ' CalcFactor signs, brackets and numbers. "2+3*(4-1)" gives 2 + 3 × 3 = 11. Only spaces
        ' are removed, and MaxLen is checked after that.
        Dim s As String = Replace(dt, " ", "")
        Dim p As Integer = 0
        If Len(s) > MaxLen Then Throw New ArgumentException("計算式が長すぎます")
        CalcDecAll = CalcSum(s, p)
        ' Text left unread, as in "1e3" where the number stops at e, means the expression did not
        ' fully parse.
        If p <> Len(s) Then Throw New FormatException("計算式が異常です")
    End Function

    Private Function CalcSum(ByVal s As String, ByRef p As Integer) As Decimal
        CalcSum = CalcTerm(s, p)
        ' Loops rather than recursing, so operators of equal precedence group to the left: "8-2-1"
        ' is 5, not 7.
        Do While p < s.Length AndAlso InStr("+-", s(p)) > 0
            p += 1
            If s(p - 1) = "+"c Then CalcSum += CalcTerm(s, p) Else CalcSum -= CalcTerm(s, p)
        Loop
    End Function

    Private Function CalcTerm(ByVal s As String, ByRef p As Integer) As Decimal
        CalcTerm = CalcFactor(s, p)
        Do While p < s.Length AndAlso InStr("*/", s(p)) > 0
            p += 1
            ' p has already moved past the operator, so s(p - 1) is that operator. Division by
            ' zero throws from Decimal.
            If s(p - 1) = "*"c Then CalcTerm *= CalcFactor(s, p) Else CalcTerm /= CalcFactor(s, p)
        Loop
    End Function

    Private Function CalcFactor(ByVal s As String, ByRef p As Integer) As Decimal
        If p < s.Length AndAlso s(p) = "-"c Then
            p += 1
            ' Recursion allows repeated signs, so "--3" is 3; a leading + is not accepted and
            ' fails as an empty number.
            Return -CalcFactor(s, p)
        End If
        If p < s.Length AndAlso s(p) = "("c Then
            p += 1
            CalcFactor = CalcSum(s, p)
            ' A missing ")" throws here; the closing bracket is consumed so the caller carries on
            ' after it.
            If p >= s.Length OrElse s(p) <> ")"c Then Throw New FormatException("括弧が閉じていません")
            p += 1
            Exit Function
        End If
        Dim st As Integer = p
        Do While p < s.Length AndAlso InStr("0123456789.", s(p)) > 0
            p += 1
        Loop
        ' Only digits and dots are gathered, so "1.2.3", or an empty number such as an operator at
        ' the end, makes Decimal.Parse throw FormatException.
        Return Decimal.Parse(s.Substring(st, p - st), Globalization.CultureInfo.InvariantCulture)
    End Function
#End Region

#Region "パス・ファイル"
    ''' <summary>プログラムのフォルダに付ける (絶対パスはそのまま)</summary>
    Public Function AddAppPath(ByVal name As String) As String
        ' Path.Combine returns name unchanged when it is rooted, and that is what leaves absolute
        ' paths as they are.
        Return System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, name)
    End Function

    ''' <summary>末尾にパス区切りが無ければ付ける</summary>
    Public Function SetPathMark(ByVal pt As String) As String
        If Right(pt, 1) = System.IO.Path.DirectorySeparatorChar Then Return pt
        ' An empty string becomes just the separator.
        Return pt & System.IO.Path.DirectorySeparatorChar
    End Function

    ''' <summary>フルパスをパス (区切り付き) とファイル名に分ける</summary>
    Public Sub GetPathFile(ByVal full As String, ByRef pt As String, ByRef fname As String)
        fname = System.IO.Path.GetFileName(full)
        ' "C:\a\b.txt" gives pt "C:\a\" and fname "b.txt"; a path that ends in a separator gives
        ' an empty fname and a pt equal to the whole path.
        pt = Left(full, Len(full) - Len(fname))
    End Sub

    Public Function LinkPathFile(ByVal pt As String, ByVal fname As String) As String
        Return SetPathMark(pt) & fname
    End Function

    ''' <summary>最後の要素の拡張子を除く</summary>
    Public Function ClearPrimName(ByVal fname As String) As String
        ' Removes everything from the last dot of the last element: "a.b.c" becomes "a.b", and a
        ' name without a dot is unchanged.
        Return System.IO.Path.ChangeExtension(fname, Nothing)
    End Function

    ''' <summary>0:ある 1:無い -1:異常 (パス不正、フォルダが無い)</summary>
    Public Function FileCheck(ByVal fname As String) As Short
        Try
            If System.IO.File.Exists(fname) Then Return 0
            ' Any exception, such as invalid characters, and any path whose folder is not found,
            ' including a root with no parent, fall through to -1.
            If System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(fname))) Then Return 1
        Catch ex As Exception
        End Try
        Return -1
    End Function

    ''' <summary>フォルダを中身ごと削除</summary>
    Public Sub DeleteDirectoryAll(ByVal fldr As String)
        ' Deletes recursively; a missing folder or a file in use throws to the caller.
        System.IO.Directory.Delete(fldr, True)
    End Sub

    ''' <summary>フォルダ直下のファイルを全て削除 (フォルダが無ければ何もしない)</summary>
    Public Sub DeleteFileAll(ByVal fldr As String)
        If Not System.IO.Directory.Exists(fldr) Then Exit Sub
        For Each f As String In System.IO.Directory.GetFiles(fldr)
            ' Subfolders are kept; if one delete throws, the files already deleted stay deleted.
            System.IO.File.Delete(f)
        Next
    End Sub

    ''' <summary>
    ''' 全行 (空行も) を buf に読み、行数を返す。異常は -1 (flag が 0 以外なら name でメッセージ表示)。
    ''' </summary>
    Public Function TextRead(ByVal FileName As String, ByRef buf() As String, ByVal name As String, ByVal flag As Short) As Short
        Try
            ' Reads as Shift-JIS. If the read fails, buf keeps its previous contents; more than
            ' 32767 lines overflow CShort and also return -1, but with buf already replaced.
            buf = System.IO.File.ReadAllLines(FileName, SjisEnc())
            Return CShort(buf.Length)
        Catch ex As Exception
            If flag <> 0 Then ErrDisp(name, ex.Message)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' buf の先頭 count 行を書く (append で追記)。異常は例外のまま呼び出し側の Try に任せる。
    ''' </summary>
    Public Sub TextWrite(ByVal FileName As String, ByVal buf() As String, ByVal name As String, ByVal count As Integer, ByVal append As Boolean)
        Using w As New System.IO.StreamWriter(FileName, append, SjisEnc())
            ' A count above the array length throws after the earlier lines are written, and Using
            ' still closes the file. With append = False the file is replaced.
            For i As Integer = 0 To count - 1
                w.WriteLine(buf(i))
            Next
        End Using
    End Sub

    ''' <summary>
    ''' CSV の全項目 (「,」と改行で区切り、「"」で囲めば「,」「""」も可) を dt に読み、項目数を返す。
    ''' ファイルが無ければ 0、異常は -1 (flag が 0 以外なら name でメッセージ表示)。
    ''' </summary>
    Public Function CsvRead(ByVal FileName As String, ByRef dt() As String, ByVal name As String, ByVal flag As Short) As Integer
        Dim r As New List(Of String)
        Dim sb As New System.Text.StringBuilder
        ' q means inside quotes; has means a field has started and must be added at the next line
        ' break or at the end of the text.
        Dim q, has As Boolean
        Try
            ' A missing file returns 0 and leaves dt untouched.
            If Not System.IO.File.Exists(FileName) Then Return 0
            Dim t As String = System.IO.File.ReadAllText(FileName, SjisEnc())
            For i As Integer = 0 To t.Length - 1
                Dim c As Char = t(i)
                If q Then
                    If c <> """"c Then
                        sb.Append(c)
                    ElseIf i + 1 < t.Length AndAlso t(i + 1) = """"c Then
                        sb.Append(c)
                        i += 1
                    Else
                        ' A closing quote only ends quoting; characters after it still join the
                        ' same field.
                        q = False
                    End If
                ElseIf c = ","c Or c = vbCr Or c = vbLf Then
                    If has Or c = ","c Then r.Add(sb.ToString())
                    sb.Clear()
                    has = (c = ","c)
                Else
                    ' A quote outside quoting opens it, even in the middle of a field, and is not
                    ' kept.
                    If c = """"c Then q = True Else sb.Append(c)
                    has = True
                End If
            Next
            ' Adds the last field when the file does not end in a line break; an unclosed quote
            ' leaves the rest of the file in one field.
            If has Then r.Add(sb.ToString())
            ' All rows flatten into one array, so the caller must know how many fields a row has:
            ' "a,,b" then CRLF gives a, "" and b, a count of 3.
            dt = r.ToArray()
            Return r.Count
        Catch ex As Exception
            If flag <> 0 Then ErrDisp(name, ex.Message)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' dt の先頭 count 項目を 1 行 1 項目で「"」で囲んで書き (append で追記)、書いた数を返す。
    ''' 異常は name でメッセージを出して -1。
    ''' </summary>
    Public Function CsvWrite(ByVal FileName As String, ByVal dt() As String, ByVal name As String, ByVal count As Integer, ByVal append As Boolean) As Integer
        Try
            Using w As New System.IO.StreamWriter(FileName, append, SjisEnc())
                For i As Integer = 0 To count - 1
                    ' Quotes inside an item are doubled within its enclosing quotes, so a"b is
                    ' written "a""b" and CsvRead reads it back as a"b; line breaks inside an item
                    ' survive the same way.
                    w.WriteLine("""" & Replace(dt(i) & "", """", """""") & """")
                Next
            End Using
            Return count
        Catch ex As Exception
            ' Unlike CsvRead, the message is always shown here.
            ErrDisp(name, ex.Message)
            Return -1
        End Try
    End Function
#End Region

#Region "画面"
    Public Sub ErrDisp(ByVal ttl As String, ByVal msg As String)
        MsgBox(msg, MsgBoxStyle.Critical, ttl)
    End Sub

    ''' <summary>画面の処理を続けながら sec 秒待つ</summary>
    Public Sub WaitSub(ByVal sec As Single)
        Dim sw As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
        ' DoEvents pumps the Windows Forms message loop, so other handlers may run during the
        ' wait, and the 10 ms sleep keeps the loop from spinning the CPU. A sec of 0 or less
        ' returns at once.
        Do While sw.Elapsed.TotalSeconds < sec
            System.Windows.Forms.Application.DoEvents()
            System.Threading.Thread.Sleep(10)
        Loop
    End Sub

    ''' <summary>
    ''' フォルダ選択。fldr を初期値に選ばせ、選ばれたら fldr に入れて 0、取消しは 1 (mode は 0 のみ使われる)。
    ''' </summary>
    Public Function GetDirName2(ByVal ttl As String, ByVal msg As String, ByRef fldr As String, ByVal mode As Short) As Short
        Using dlg As New System.Windows.Forms.FolderBrowserDialog
            dlg.Description = ttl & vbCrLf & msg
            dlg.SelectedPath = fldr
            ' On cancel, fldr keeps the value passed in.
            If dlg.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Return 1
            fldr = dlg.SelectedPath
        End Using
        Return 0
    End Function
#End Region

End Module
