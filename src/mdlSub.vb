' Backs up and restores the application's data folders, and imports data from an earlier program
' layout into the current one. AllFileCopy drives backup and restore. SelectCopyData picks what to
' copy, SelCopyFile and GetFileList offer a per-year choice of income/expense files, and CopySub
' does the copying. ConvToV5 drives the import: BackUpFolder snapshots the current data folder
' into BackUpFldr, and CopySub brings over each account folder. ConvTblData then rewrites the
' three name tables into the new format, and RestoreFolder puts the snapshot back if a step fails.
' GetFileList temporarily changes the process current directory, and BackUpFldr is a relative name
' resolved against that directory, so the two share state through it.
Imports System.IO
Module mdlSub
    Public Const SetNameQ As Short = 3
    Public Const SetAllPrQNm As Short = 0
    Public Const SetXofNm As Short = 1
    Public Const SetYofNm As Short = 2
    ''' <summary>
    ''' Relative folder name, so it resolves against the process current directory whenever
    ''' BackUpFolder and RestoreFolder use it; both remove it whole with DeleteDirectoryAll before
    ''' or after copying.
    ''' </summary>
    Private BackUpFldr As String = "_BUP_"
    '*
    '*  Module Name : mdlSub
    '*
    '*  Comment : サブ ルーチン群
    '*
    '*  Histroy :
    '*      1.0.0   : New :
    '*                    SelCopyFile : ファイル(hhv)選択
    '*                    GetFileList : ファイル(hhv)リスト情報読込
    '*                    CopySub : ファイルコピー
    '*                    SelectCopyData : コピーType選択
    '*                    AllFileCopy : 全データコピー(指定年)
    '*                    PsnNameCheck : PsnNameファイル内容チェック
    '*                    PsnNameWrite : PsnNameデータＷｒｉｔｅ
    '*                    BackUpFolder : フォルダーのBackUp(保存)
    '*                    RestoreFolder : フォルダーのRestore(復帰)
    '*                    ConvToV5 : Ver.5 への変換･取込み
    '*                    GetOldPsnPath : 以前のPathのある場所
    '*                    PsnInfSlctImport : PsnInfの選択
    '*                    ConvBgtData : 予算データの変換
    '*
    '*



    '*
    '*  Function Name : SelCopyFile
    '*
    '*  Comment : ファイルを選択する
    '*
    '*  Arguments
    '*      pt      :   パス名
    '*      Hd      :   検索ファイル名
    '*      PM      :   プライムネーム
    '*      tdate   :   検索年月
    '*  Return Value : 選択数
    '*
    '*  Histroy :
    '*      1.14.0  : New : Dat9997'
    '*

    Public Function SelCopyFile(ByVal pt As String, ByVal Hd As String, ByVal PM As String, ByRef Tdate As String) As Short
        ' Lists the files in pt whose names are Hd, any text, then PM, and lets the user pick one
        ' year or all years. The return value is the number of matching files, 0 or -1 when none
        ' matched or on error, and -1 on menu cancel. The choice comes back in Tdate as four
        ' characters taken from a file name, or "*" for all.
        Dim nam As String
        Dim nRtn As Short
        Dim n As Short
        Dim cnt As Short   '総数
        Dim FileList() As String = Nothing
        Dim MenuTtl() As String
        Dim i As Short
        Dim LenYM As Short
        Dim PathName As String
        Dim SrchName As String
        Dim Fnam As String
        Dim r As Short
        Dim OrgFile As String

        PathName = SetPathMark(pt)

        ' For Hd "inf" and PM ".usr" the pattern is "inf*.usr"; LenYM marks where the four year
        ' characters start in each matching name.
        SrchName = Hd & "*" & PM
        LenYM = Len(Hd)

        i = GetFileList(PathName, SrchName, FileList, PM)
        ' i is 0 when nothing matched and -1 when GetFileList failed; both show the same message
        ' and are returned unchanged, and AllFileCopy treats either as a cancel.
        If i < 1 Then
            frmMsg.MsgOK("該当ファイルがありません。" & vbCrLf & "作業を終了します。", "ファイル選択エラー", Nothing, 0, 0)
            SelCopyFile = i
            Exit Function
        End If

        ' MenuTtl holds i + 1 entries: index 0 is the all-years choice and index n is the year
        ' taken from FileList(n - 1).
        ReDim MenuTtl(i)
        MenuTtl(0) = "   全年度の入出金データ   "
        For n = 1 To i
            ' Takes the four characters right after the Hd prefix and then overwrites FileList
            ' with them, so from here on FileList holds years, not file names.
            nam = Mid(FileList(n - 1), LenYM + 1, 4)
            MenuTtl(n) = "   " & StrConv(nam, VbStrConv.Wide) & "年の入出金データ   "
            FileList(n - 1) = nam
        Next n
        ' With a single matching file there is no menu; Tdate is set to that one year, never to
        ' "*".
        If i = 1 Then
            Tdate = FileList(0)
            SelCopyFile = i
            Exit Function
        End If

        '全年度・年度選択(新規)
        nRtn = frmSelect.SubMenu("入出金データの年度を選択して下さい。", 1, (i + 1), MenuTtl, System.Windows.HorizontalAlignment.Left)
        ' SubMenu returns the 1-based chosen entry; anything below 1 is treated as cancel.
        If nRtn < 1 Then
            SelCopyFile = -1
            Exit Function
        End If
        If nRtn = 1 Then
            Tdate = "*"
            SelCopyFile = i
            Exit Function
        End If
        ' Menu entry 1 is all years, so entry k maps to FileList(k - 2); for example, choosing the
        ' third entry gives FileList(1), the year of the second matching file.
        Tdate = FileList(nRtn - 1 - 1)
        SelCopyFile = i
    End Function
    '*
    '*  Function Name : GetFileList
    '*
    '*  Comment : 指定検索名で該当するファイルリストを読み込む
    '*
    '*  Arguments
    '*      Fldr      :   フォルダ
    '*      SrchName  :   検索名(*付き)
    '*      FileName()        :   該当ファイルリスト（Out）
    '*      Prim      :   プライム
    '*
    '*  Return Value : 該当ファイル数
    '*
    '*  Histroy :
    '*      1.00    : New : (Common)
    '*
    Public Function GetFileList(ByVal Fldr As String, ByVal SrchName As String, ByRef FileName() As String, Optional ByVal Prim As String = "") As Short
        ' Fills FileName with the non-empty files in Fldr that match SrchName and returns their
        ' count, or -1 when the folder cannot be entered or the search throws. FileName is only
        ' grown with ReDim Preserve, so with zero matches it is left as the caller passed it.
        Dim FileQ As Short
        Dim LineD As String
        Dim CurrentFldr As String
        Dim FilterF As Boolean

        ' Dir and FileLen below take bare names, so the search runs with the current directory
        ' switched to Fldr. It is restored before every return.
        CurrentFldr = My.Computer.FileSystem.CurrentDirectory   '現在のフォルダを記録
        Try
            My.Computer.FileSystem.CurrentDirectory = Fldr
        Catch ex As Exception
            My.Computer.FileSystem.CurrentDirectory = CurrentFldr   'フォルダを戻す
            Return -1
        End Try
        Try
            FileQ = 0
            LineD = Dir(SrchName)                       ' 最初のファイル名を取得します。
            Do While LineD <> ""                        ' この記述は、該当するすべてのファイル名を
                FilterF = False
                If Prim <> "" Then
                    ' With Prim given, a match is kept only if ClearPrimName of its name followed
                    ' by Prim reproduces the name exactly; names the wildcard let through with a
                    ' different ending are dropped.
                    If ClearPrimName(LineD) & Prim <> LineD Then FilterF = True
                End If
                If FilterF = False Then
                    ' Zero-length files are skipped and not counted.
                    If FileLen(LineD) > 0 Then
                        FileQ += 1                      ' ファイル数を１つ増やす
                        ReDim Preserve FileName(FileQ - 1)
                        FileName(FileQ - 1) = LineD     ' ファイル名を取得し、
                    End If
                End If
                LineD = Dir()                           ' 次のファイル名を取得します。
            Loop
            My.Computer.FileSystem.CurrentDirectory = CurrentFldr   'フォルダを戻す
            GetFileList = FileQ              ' ファイル数を関数値として返す
        Catch ex As Exception
            My.Computer.FileSystem.CurrentDirectory = CurrentFldr   'フォルダを戻す
            GetFileList = -1
        End Try
    End Function
    '*
    '*  Function Name : CopySubNew
    '*
    '*  Comment : ファイル コピー
    '*
    '*  Arguments
    '*       Fname    :   Sorceファイル名
    '*       Spath   :   Sorceパス名
    '*       Dpath   :   Destinationパス名
    '*
    '*  Return Value : 0=Normal
    '*                 -1=Error
    '*
    '*  Histroy
    '*      1.4.0   : New : (Common)
    '*
    Public Function CopySubNew(ByVal Fnam As String,
                              ByVal Spath As String,
                              ByVal Dpath As String,
                              ByVal FldrCopyF As Integer) As Integer

        ' Copies one file or wildcard pattern from Spath into Dpath through a late-bound
        ' Scripting.FileSystemObject, creating Dpath first when it does not exist.
        Dim Fso As Object = CreateObject("Scripting.FileSystemObject")

        If Directory.Exists(Dpath) = False Then Directory.CreateDirectory(Dpath)
        Try
            ' With the overwrite argument False, an existing destination file raises an error.
            ' That error and a missing source are both caught by the handler below, and the copy
            ' is skipped in those cases.
            Fso.CopyFile(Spath & Fnam, Dpath, False)
        Catch ex As Exception
            'コピーしたいファイルが存在しない
        End Try
    End Function
    '*
    '*  Function Name : CopySub
    '*
    '*  Comment : ファイル コピー
    '*
    '*  Arguments
    '*       Fname    :   Sorceファイル名
    '*       Spath   :   Sorceパス名
    '*       Dpath   :   Destinationパス名
    '*       DstPrim  :   コピーした時の新しい拡張名
    '*
    '*  Return Value : 0=Normal
    '*                 -1=Error
    '*
    '*  Histroy
    '*      1.14.0   : New : Dat9997
    '*
    Public Function CopySub(ByVal Fnam As String,
                            ByVal SpathArg As String,
                            ByVal DpathArg As String,
                            ByVal FldrCopyF As Short,
                            Optional ByVal DstPrim As String = "") As Short
        ' Copies Fnam from SpathArg to DpathArg and returns 0, or -1 if any step throws; files
        ' copied before the failure stay in place. A name starting or ending with "*" is a
        ' pattern, and any other name is a single file. With pattern "*.*" and FldrCopyF = 1 the
        ' immediate subfolders of the source are copied too, one level deep only, and DstPrim is
        ' applied to top-level files only.
        Dim i As Short
        Dim n As Short
        Dim m As Short

        Dim a As String
        Dim FileAry() As String
        Dim Sdir As String
        Dim Ddir As String
        Dim Ddirw As String

        Dim SubFld As Short
        Dim Fldr() As String
        Dim CopyF As Boolean
        Dim SDrt As String
        Dim DirNam As String
        Dim FileQ As Short

        ' Normalizes the new ending, so "hhv" and ".hhv" both become ".hhv".
        If DstPrim <> "" And Left(DstPrim, 1) <> "." Then
            DstPrim = "." & DstPrim
        End If

        SDrt = SetPathMark(SpathArg)        ' "C:\Data1" -> "C:\Data1\"
        Ddirw = SetPathMark(DpathArg)       ' "C:\_BUP_" -> "C:\_BUP_\" 'これより上でCheck済
        '
        ' コピー先フォルダーがなければ作成
        If IO.Directory.Exists(Ddirw) = False Then
            IO.Directory.CreateDirectory(Ddirw)
        End If
        '
        '作業用の配列はここで全部破棄　ここより下ではReDim Preserveしかやらない
        Erase FileAry
        Erase Fldr          '作業用の配列はここで全部破棄　ここより下ではReDim Preserveしかやらない
        Try
            ' Only a leading or trailing "*" makes this a pattern; a name with "*" only in the
            ' middle goes to the single-file branch.
            If Left(Fnam, 1) = "*" Or Right(Fnam, 1) = "*" Then

                If Fnam = "*.*" And FldrCopyF = 1 Then
                    SubFld = 0
                    ' Dir keeps one shared enumeration, so all subfolder names are collected
                    ' first; the per-folder Dir calls below would otherwise restart it and lose
                    ' the place in this listing.
                    DirNam = Dir(SDrt & Fnam, vbDirectory)         ' 最初のﾌｫﾙﾀﾞをとりだす。
                    Do While DirNam <> ""               ' この記述は、該当するすべてのﾌｫﾙﾀﾞ名を
                        If DirNam <> "." And DirNam <> ".." Then
                            ' Dir with vbDirectory also returns plain files, so the attribute test
                            ' keeps directories only. Each one is stored with a trailing backslash
                            ' so it can be joined directly between SDrt and a file name.
                            If (GetAttr(SDrt & DirNam) And FileAttribute.Directory) =
                                                        FileAttribute.Directory Then
                                SubFld += 1                      ' ファイル数を１つ増やす
                                ReDim Preserve Fldr(SubFld - 1)
                                Fldr((SubFld - 1)) = DirNam & "\"     ' ファイル名を取得し、
                            End If
                        End If
                        DirNam = Dir()                           ' 次のﾌｫﾙﾀﾞ名を取得します。
                    Loop
                    For m = 1 To SubFld
                        ' vbNormal lists files only, so folders nested deeper than one level are
                        ' never copied.
                        DirNam = Dir(SDrt & Fldr(m - 1) & Fnam, vbNormal)         ' 最初のファイル名を取得します。
                        FileQ = 0
                        Do While DirNam <> ""               ' この記述は、該当するすべてのファイル名を
                            FileQ += 1                      ' ファイル数を１つ増やす
                            ' FileAry is reused for each folder. Only the first FileQ entries belong
                            ' to the current one.
                            ReDim Preserve FileAry(FileQ - 1)
                            FileAry(FileQ - 1) = DirNam     ' ファイル名を取得し、
                            DirNam = Dir()                           ' 次のファイル名を取得します。
                        Loop
                        ' The destination subfolder is created even when it holds no files, so
                        ' empty first-level folders are reproduced.
                        If IO.Directory.Exists(Ddirw & Fldr(m - 1)) = False Then
                            IO.Directory.CreateDirectory(Ddirw & Fldr(m - 1))
                        End If
                        For n = 1 To FileQ
                            ' FileCopy overwrites an existing destination file, and no DstPrim
                            ' renaming happens in this subfolder pass.
                            FileCopy(SDrt & Fldr(m - 1) & FileAry(n - 1), Ddirw & Fldr(m - 1) & FileAry(n - 1))
                        Next n
                    Next m
                End If
                '
                DirNam = Dir(SDrt & Fnam, vbNormal)         ' 最初のファイル名を取得します。
                FileQ = 0
                Do While DirNam <> ""               ' この記述は、該当するすべてのファイル名を
                    FileQ += 1                      ' ファイル数を１つ増やす
                    ReDim Preserve FileAry(FileQ - 1)
                    FileAry(FileQ - 1) = DirNam     ' ファイル名を取得し、
                    DirNam = Dir()                           ' 次のファイル名を取得します。
                Loop
            Else
                FileQ = 1
                ReDim FileAry(0)
                FileAry(0) = Fnam
            End If

            For n = 1 To FileQ

                CopyF = True

                If CopyF = True Then
                    If DstPrim <> "" Then
                        ' With DstPrim set, the copy is named ClearPrimName of the source name
                        ' followed by DstPrim; ConvToV5 uses this to give the account file the
                        ' ".hhv" ending.
                        a = ClearPrimName(FileAry(n - 1)) & DstPrim
                    Else
                        a = FileAry(n - 1)
                    End If
                    FileCopy(SDrt & FileAry(n - 1), Ddirw & a)
                End If
            Next n
            ' Returns 0 even when the pattern matched nothing.
            CopySub = 0

        Catch ex As Exception
            CopySub = -1
            Exit Function
        End Try
    End Function
    '*
    '*  Function Name : SelectCopyData
    '*
    '*  Comment : コピーするData type　選択
    '*
    '*  Arguments
    '*       CopyType  :   1=Save,2=Restore
    '*       DataType  :   (out)=1:Full Copy,2=Dat9997,
    '*       DataTypeName : (Out) Date type Name(Trim()済)
    '*
    '*  Return Value : 0=Normal
    '*                 -1=Error (Cancel)
    '*  Histroy :
    '*      1.14.0  : New : Dat9997'
    '*
    Public Function SelectCopyData(ByVal CopyType As Short,
                                   ByRef DataType As Short,
                                   ByRef DataTypeName As String) As Short
        ' Shows a three-entry menu and returns 0 with DataType set to the 1-based choice: 1 all
        ' data, 2 income/expense data, 3 item, breakdown and shop name tables. On cancel it
        ' returns -1 and leaves both outputs untouched. AllFileCopy uses DataType to choose its
        ' file patterns.
        Dim nRtn As Short
        Dim TitleMsg As String
        Dim MnMsg As String
        Dim j As Short
        Const MxItems As Short = 3
        Dim mName(MxItems - 1) As String
        Dim CopyWd As String

        'menu message 作成用
        If CopyType = 1 Then
            CopyWd = "保管"
        Else
            CopyWd = "復帰"
        End If
        TitleMsg = CopyWd & "するデータを選択してください。"
        '長いナンバーが最大のUnderLine 表示位置になる
        MnMsg = "                            "
        j = LenAsc(MnMsg)

        j = -1
        j += 1
        mName(j) = "全 データ"
        j += 1
        mName(j) = "入出金データ"
        j += 1
        mName(j) = "項目名・内訳名・店名"

        nRtn = frmSelect.SubMenu(TitleMsg, 1, MxItems, mName, System.Windows.HorizontalAlignment.Left)
        If nRtn < 1 Then
            SelectCopyData = -1
            Exit Function
        End If
        'dataType はその時の値でダブルチェックする
        DataType = nRtn
        'データ名を取得
        DataTypeName = RTrim(mName(DataType - 1))
        SelectCopyData = 0
    End Function
    '*
    '*  Function Name : AllFileCopy
    '*
    '*  Comment : バックアップ ファイルの 復帰
    '*            バックアップ ファイルの 保存
    '*
    '*  Arguments
    '*      CopyType    :   1=save,2=Restore
    '*      DataType    :   1=Full data,2=action data,3=IndexData
    '*      DtMsg       :   Date name 内容
    '*      PsnName     :   PsnNo
    '*
    '*  Return Value : 0=Normal,-1=Error(cancel)
    '*
    '*  Histroy :
    '*      1.14.0  : New : Dat9997'
    Public Function AllFileCopy(ByVal CopyType As Short,
                                ByVal DataType As Short,
                                ByVal DtMsg As String,
                                ByVal PsnName As String) As Short
        ' Copies data between the live data folder and a user-chosen backup location. CopyType 1
        ' copies from DataPath plus CopyDivNo to the chosen folder plus CopyDivNo; any other value
        ' copies the other way. Every cancel or copy failure jumps to ProgEnd, which shows the
        ' reason and returns -1; an unexpected exception shows its message and returns -1.
        Dim RsltMsg As String
        Dim RsltRsn As String
        Dim Rslt As Short
        Dim CpDrt As String
        Dim CpSdir As String
        Dim CpDdir As String
        Dim ans As Short
        Dim LoopCnt As Short
        Dim YhSDir As String
        Dim YhDDir As String
        Dim BackUpDirSave As String
        Dim CopyDivNo As String
        Dim DivNo As Short
        Dim Dn As String
        Dim MxDate As Short
        Dim Dt() As String
        Dim Dname As String
        Dim FldPath As String
        Dim DtrName As String
        Dim FldrCopyF As Short
        Dim i As Short
        Dim StFldr As String
        Dim DdirN As String
        Dim TtlStr As String
        Dim MsgStr As String
        Dim ActWd As String

        DdirN = ""
        YhSDir = ""
        YhDDir = ""
        CpDrt = ""
        Erase Dt
        '
        '
        BackUpDirSave = RtrimNull(IT.BackUpPath)
        '
        If CopyType = 1 Then
            DtrName = "各データの保管"
            ActWd = "保管"
        Else
            DtrName = "保管データの復帰"
            ActWd = "復帰"
        End If
        RsltMsg = "データの" & ActWd & "を中止します。"

        DivNo = 0
        ' CopyDivNo is AccPathHd followed by "0\", since Format(0, "") yields "0"; both the live
        ' side and the backup side use this one subfolder name.
        CopyDivNo = AccPathHd & Format(DivNo, "") & "\"  'folder name
        Dn = DataPath & CopyDivNo     ' _BUP_
        If CopyType = 2 Then
            YhSDir = DataPath       '   保管データ入力
            YhDDir = Dn         '       出力用ディレクトリ受け取り変由
            '
            'バックアップデータのフォルダ名をGET
            '   戻り     0:OK,関数に戻る
            '            1:Cancel
            MsgStr = "保管データのあるフォルダ(ドライブ)を指定してください。"
            ' The folder dialog starts at the last saved backup location, and GetDirName2 returns
            ' the chosen folder in CpDrt; a nonzero result means cancel.
            CpDrt = BackUpDirSave
            ans = GetDirName2(DtrName, MsgStr, CpDrt, 0)
            If ans <> 0 Then
                RsltRsn = "処理のキャンセル"
                GoTo ProgEnd
            End If
            ' RTrim and SetPathMark make CpDrt end in a backslash before CopyDivNo is compared or
            ' appended.
            CpDrt = SetPathMark(RTrim(CpDrt))
            BackUpDirSave = CpDrt
            ' The user may pick either the backup root or the CopyDivNo subfolder itself, and the
            ' suffix test avoids appending it twice. A chosen X\ gives X\ plus CopyDivNo, while a
            ' folder already ending in CopyDivNo is used as is.
            If Right(CpDrt, Len(CopyDivNo)) = CopyDivNo Then
                DdirN = CpDrt
            Else
                DdirN = CpDrt & CopyDivNo
            End If
        Else
            ' For saves the source is set here, before the Select, so that SelCopyFile below lists
            ' the years present in the live data.
            DdirN = Dn
        End If
        '
        '
        Select Case DataType
            ' Dt holds MxDate file patterns, each passed to CopySub in turn.
            Case 1
                MxDate = 1
                ReDim Dt(MxDate - 1)
                Dt(0) = "*.*"
            Case 2
                StFldr = "inf"
                Dname = ""

                ' Lists "inf*.usr" files in the source folder; a result below 1 means no files, an
                ' error or a cancel, and each of these ends the run.
                Rslt = SelCopyFile(DdirN, StFldr, ".usr", Dname)
                If Rslt < 1 Then
                    RsltRsn = "処理のキャンセル"
                    GoTo ProgEnd
                End If
                If Dname = "*" Then
                    MxDate = 1
                    ReDim Dt(MxDate - 1)
                    Dt(0) = "*.usr"
                    DtMsg = DtMsg & "(全年度)"
                Else
                    ' A single year copies two files, the "inf" and "io" files of that year; year
                    ' Y gives infY.usr and ioY.usr.
                    MxDate = 2
                    ReDim Dt(MxDate - 1)
                    Dt(0) = StFldr & Dname & ".usr"
                    Dt(1) = "io" & Dname & ".usr"
                    DtMsg = DtMsg & "(" & Dname & "年)"
                End If
            Case 3
                MxDate = 1
                ReDim Dt(MxDate - 1)
                Dt(0) = "*.hhv"
        End Select

        If CopyType = 1 Then
            CpDrt = DataPath
            DdirN = Dn
            '
            'バックアップフォルダーのGET
            '   戻り     0:OK,関数に戻る
            '            1:Cancel

            MsgStr = "保管先のフォルダ(ドライブ)を指定してください。"
            YhSDir = BackUpDirSave
            ' The save-destination dialog also starts at the last backup location.
            ans = GetDirName2(DtrName, MsgStr, YhSDir, 0)
            If ans <> 0 Then
                RsltRsn = "処理のキャンセル"
                GoTo ProgEnd
            End If
            '
            YhSDir = SetPathMark(RTrim(YhSDir))
            BackUpDirSave = YhSDir
            YhDDir = YhSDir & CopyDivNo         '保管データ入
        End If
        '
        '
        Dim FldrName(1) As String

        If CopyType = 1 Then
            TtlStr = "( " & DtMsg & " を " & YhSDir & " へ )"
        Else
            TtlStr = "( " & CpDrt & " の " & DtMsg & " をシステムへ )"
        End If
        '終了チェック(Backup 処理を開始してよいか)
        MsgStr = "データの" & ActWd & "を開始します。" & vbCrLf & TtlStr
        FldrName(0) = "Ｏ  Ｋ"
        FldrName(1) = "中  止"
        ' Any nonzero result from the two-button dialog is treated as cancel.
        If frmMsg.Msg205(2, FldrName, MsgStr, DtrName) <> 0 Then
            RsltRsn = "処理のキャンセル"
            GoTo ProgEnd
        End If
        Try
            System.Windows.Forms.Application.DoEvents()
            frmMsg.MsgOn("データの" & ActWd & "中・・・・", DtrName)
            ' Subfolders are copied only for a full copy, which uses the "*.*" pattern CopySub
            ' needs for that.
            If DataType = 1 Then
                FldrCopyF = 1
            Else
                FldrCopyF = 0
            End If
            For LoopCnt = 1 To MxDate
                ' The first failing pattern stops the loop; patterns already copied are not
                ' undone.
                If CopySub(Dt(LoopCnt - 1), DdirN, YhDDir, FldrCopyF) <> 0 Then
                    RsltRsn = "データコピー中のエラー"
                    GoTo ProgEnd
                End If
            Next LoopCnt
            'バックアップフォルダ対応　コピー最後に記録
            If RtrimNull(IT.BackUpPath) <> BackUpDirSave Then
                If CopyType = 2 And DataType <= 2 Then
                    ans = InitRead(InitFile, IT)
                End If
                IT.BackUpPath = BackUpDirSave
                ans = InitWrite(InitFile, IT)
            End If
            frmMsg.MsgOff()
        Catch ex As Exception
            frmMsg.MsgOff()
            TtlStr = RsltMsg & vbCrLf & "(" & ex.Message & ")"
            frmMsg.MsgOK(TtlStr, DtrName, Nothing, 0, 0)
            AllFileCopy = -1
            Exit Function
        End Try
        AllFileCopy = 0
        Exit Function

' Shared exit for every cancel and copy error: it shows RsltMsg, plus RsltRsn in parentheses when
' set.
ProgEnd:
        TtlStr = RsltMsg
        If RsltRsn <> "" Then TtlStr &= vbCrLf & "(" & RsltRsn & ")"
        frmMsg.MsgOK(TtlStr, DtrName, Nothing, 0, 0)
        AllFileCopy = -1
    End Function
    '*
    '*  Function Name : PsnNameCheck
    '*
    '*  Comment : PsnNameファイルをチェック
    '*            PsnNameの抜き出し
    '*
    '*  Arguments
    '*      PtName      :   Path name
    '*      PsnName     :   PsnNo
    '*      GetName     :   out PsnName
    '*
    '*  Return Value : 0=Same,1=Diff,-1=Error(cancel)
    '*
    '*  Histroy :
    '*      1.14.0  : New : Dat9997'
    '*      1.14.1  : Add : move from Init form
    Private Function PsnNameCheck(ByVal PtName As String,
                                  ByVal PsnName As String,
                                  ByRef GetName As String) As Short
        ' Compares PsnName with the first value read from PsnNameFile under PtName: 0 when equal,
        ' 1 when different, -1 when CsvRead returns 0 or less. PtName is joined directly to the
        ' file name, so it needs its trailing backslash.
        Dim sfn As String       'Source file name
        Dim Path() As String
        '

        sfn = PtName & PsnNameFile
        Erase Path

        If CsvRead(sfn, Path, "ファイル", 0) > 0 Then

            If PsnName = Path(0) Then
                PsnNameCheck = 0
            Else
                PsnNameCheck = 1
            End If

        Else
            PsnNameCheck = -1
        End If
    End Function
    '*
    '*  Sub Name : PsnNameWrite
    '*
    '*  Comment : PsnNameデータの書出し
    '*
    '*  Arguments
    '*      PtName      :   PathName
    '*      PsnName     :   PsnNo
    '*
    '*
    '*  Histroy :
    '*      1.14.0  : New : Dat9997'
    '*      1.14.1  : Add : move from Init form
    '*

    Private Sub PsnNameWrite(ByVal PtName,
                             ByVal PsnName)
        ' Writes PsnName as the only value of PsnNameFile under PtName, the same file PsnNameCheck
        ' reads back.
        Dim CsvFile
        Dim Path(0) As String
        '
        CsvFile = PtName & PsnNameFile
        Path(0) = PsnName
        Call CsvWrite(CsvFile, Path, "使用者名ファイル", 1, False)
    End Sub


    '*
    '*  Function Name : AllFileCopyLP
    '*
    '*  Comment : バックアップ ファイルの 復帰
    '*            バックアップ ファイルの 保存
    '*             Usr file 版
    '*  Arguments
    '*      CopyType    :   1=save,2=Restore
    '*      DataType    :   1=Full data,2=action data,3=IndexData
    '*
    '*  Return Value : 0=Normal,-1=Error(cancel)
    '*
    '*  Histroy :
    '*      1.14.0  : New : Dat9997'

    Public Function AllFileCopyLP(ByVal CopyType As Short,
                            ByVal DataType As Short) As Short
    End Function
    '*
    '*  Function Name : CheckTblFile
    '*
    '*  Comment : Table data 存在チェック
    '*
    '*  Arguments
    '*      NewFile :   新しいファイル
    '*      OldFile :   古いファイル
    '*
    '*  Return Value : 0=古いファイルのみ存在
    '*                 1=新しいファイルのみ存在
    '*                 2=新・古存在
    '*                 -1=Error(ファイル 無し)
    '*  Histroy
    '*      1.14.0   : New : Dat9997
    '*
    Public Function CheckTblFile(ByVal NewFile As String,
                                 ByVal OldFile As String) As Short
        ' Returns FileCheck(NewFile) unchanged unless it is 1. When it is 1, this returns 2 if
        ' FileCheck(OldFile) is also 1, -1 if that check is negative, and 1 otherwise. ConvTblData
        ' reads 0 as the new file already being present, 1 as ready to convert and 2 as the old
        ' table being absent.
        Dim Rtn As Short
        Rtn = FileCheck(NewFile)
        If Rtn <> 1 Then Return (Rtn)
        Rtn = FileCheck(OldFile)
        If Rtn < 0 Then Return -1
        If Rtn = 1 Then Return 2
        Return 1
    End Function
    '*
    '*  Function Name : ConvTblData
    '*
    '*  Comment : Table data Ver.4 から Ver.5　への変換
    '*
    '*  Arguments
    '*      ItemPath    :   item path    name
    '*      BrkDnPath   :   Break down path name
    '*      ShopPath    :   Shop path name
    '*
    '*  Return Value : 0 = 正常終了
    '*                -1 = 異常終了
    '*  Histroy
    '*      1.14.0   : New : Dat9997
    '*
    Public Function ConvTblData(ByVal ItemPath As String,
                                ByVal BrkDnPath As String,
                                ByVal ShopPath As String) As Short
        ' Converts the item, breakdown and shop tables at the given paths into new files named
        ' ClearPrimName of each path plus ".hhv", deleting each old file once its new file is
        ' written. It returns 0, or -1 after an error message or a declined question. A -1 can
        ' leave earlier tables already converted and their old files deleted; ConvToV5 then
        ' restores its backup of the whole data folder.
        Dim Path As String              '変換対象パス名
        Dim NewPath As String           '新しいパス名
        Dim SrcFile As String           '変換元ファイル名
        '
        Dim DtrName As String           '項目名 ディレクトリ
        Dim BrkName As String           '内訳・備考ディレクトリー
        Dim ShopName As String          '相手先・店名ディレクトリー
        Dim CnvEnd As Short
        Dim TblSts As Short
        Dim MsgStr As String
        Dim TtlStr As String
        '

        '終了チェック(table convert を開始してよいか)
        Path = ""

        ' All three tables are checked before any is converted, so a cancel during the checks
        ' changes nothing on disk.
        For CnvEnd = 1 To 3
            Select Case CnvEnd
                Case 1
                    Path = ItemPath
                Case 2
                    Path = BrkDnPath
                Case 3
                    Path = ShopPath
            End Select
            '   新 table file 設定
            NewPath = ClearPrimName(Path) & ".hhv"

            'すでに新しいファイルが存在するか
            TblSts = CheckTblFile(NewPath, Path)
            Select Case TblSts
                Case -1             '   null diskr error
                    Return -1
                Case 0              '   新しいファイルが存在(上書確認)
                    MsgStr = "すでにVer.5用データが存在します。上書きしてよいですか？" & vbCrLf & "(" & NewPath & ")"
                    If frmMsg.MsgYesNo(MsgStr, "テーブルデータの変換", Nothing, 0, 0, 0) <> 0 Then
                        Return -1
                    End If
                Case 1
                Case 2
                    ' A missing item table stops the run outright; a missing breakdown or shop
                    ' table only asks whether to go on, and the read step further down then
                    ' handles that table.
                    If CnvEnd = 1 Then
                        ErrDisp("テーブルデータの変換", "該当するテーブルデータ(" & Path & ")がありません")
                        Return -1
                    Else
                        MsgStr = "該当するテーブルデータ(" & Path & ")がありません" & vbCrLf & "処理を続けますか？"
                        If frmMsg.MsgYesNo(MsgStr, "テーブルデータの変換", Nothing, 0, 0, 0) <> 0 Then
                            Return -1
                        End If
                    End If
            End Select
        Next
        '項目名
        Path = ItemPath
        NewPath = ClearPrimName(Path) & ".hhv"
        Dim ItemRecMaxOld(1) As Short
        Dim ItemRegQOld(1) As Short
        Dim ItemIdOld(1, 49) As Short
        Dim ItemDtOld(1, 49) As String
        ' The old item table has two groups of 20 and 50 records, held in the 2 x 50 old arrays.
        ItemRecMaxOld(0) = 20
        ItemRecMaxOld(1) = 50
        TblSts = MxItemReadOld(Path, ItemRecMaxOld, ItemRegQOld, ItemIdOld, ItemDtOld)
        If TblSts < 0 Then
            MsgStr = "旧「項目名」の読込みエラー"
            ErrDisp("テーブルデータの変換", MsgStr)
            Return -1
        End If
        '
        Dim nm As Short
        Dim n As Short
        Dim i As Short
        'ver.3のデータ用に新規項目IDを追加
        'EV4，EV5分極
        For nm = 0 To 1
            ItemRegQ(nm) = ItemRegQOld(nm)
            ' Copies the old records, then fills each position n from ItemRecMaxOld(nm) + 1 to
            ' ItemDtQ(nm) with ID n and an empty name. For group 0 the first added slot, index 20,
            ' gets ID 21. If ItemDtQ(nm) is not larger than the old maximum, no slots are added.
            For i = 1 To ItemRecMaxOld(nm)
                ItemId(nm, i - 1) = ItemIdOld(nm, i - 1)
                ItemDt(nm, i - 1) = ItemDtOld(nm, i - 1)
            Next i
            For n = ItemRecMaxOld(nm) + 1 To ItemDtQ(nm)
                ItemId(nm, n - 1) = n
                ItemDt(nm, n - 1) = ""
            Next n
        Next nm

        '   新ファイルに書き出し
        TblSts = MxItemWrite(NewPath, ItemRegQ, ItemId, ItemDt)
        If TblSts <> 0 Then
            TtlStr = "テーブルデータの変換"
            MsgStr = "新「項目名」の書込みエラー"
            ErrDisp(TtlStr, MsgStr)
            Return -1
        End If
        '
        File.Delete(Path)
        '
        '
        Path = BrkDnPath
        NewPath = ClearPrimName(Path) & ".hhv"
        Dim BrkDnAry(199) As BrkDnType               '*.dat   branch Data
        Dim BrkDnOldAry(69) As BrkDnTypeOld             '*.dat   branch Old Data

        ' Only the first AllItemDtQ of the 200 new entries are initialized and prepared, while all
        ' 70 old entries are initialized.
        For i = 1 To AllItemDtQ
            BrkDnAry(i - 1).Initialize()
        Next
        For i = 1 To 70
            BrkDnOldAry(i - 1).Initialize()
        Next

        'Convert
        TblSts = BrkDnAllReadOld(Path, BrkDnOldAry)            '*.dat   branch Old Data
        If TblSts <> 0 Then
            ' BrkDnAllReadOld returning 1 is treated as a missing file that the user may continue
            ' past; any other nonzero result is fatal.
            If TblSts = 1 Then
                MsgStr = "内訳・備考ファイルがありません。" & vbCrLf & "処理を続けますか？"
                If frmMsg.MsgYesNo(MsgStr, "テーブルデータの変換", Nothing, 0, 0, 0) <> 0 Then
                    Return -1
                End If
            Else
                MsgStr = "内訳・備考ファイルが異常です。"
                ErrDisp("テーブルデータの変換", MsgStr)
                Return -1
            End If
        End If
        For nm = 1 To AllItemDtQ
            GetNewBrkDn(BrkDnAry(nm - 1))      '新しいデータ・ファイルに書き込めるデータを作る
        Next
        '旧ファイルから新ファイルにデータを写す
        Dim ID As Short
        'ver.3のデータ用に新規項目IDを追加
        'EV4，EV5分極
        For nm = 1 To 70
            ' Old entries 1 to 20 go to new indexes 0 to 19, and old entries 21 to 70 are shifted
            ' by 80 to indexes 100 to 149; old entry 21 lands at index 100.
            If nm <= 20 Then
                i = 0
            Else
                i = 80
            End If
            With BrkDnAry(nm - 1 + i)
                .RegQ = BrkDnOldAry(nm - 1).RegQ
                ' Only the first MaxBrkDnQold IDs and names of each entry are copied; later slots
                ' keep what they held after GetNewBrkDn.
                For ID = 1 To MaxBrkDnQold
                    .ID(ID - 1) = BrkDnOldAry(nm - 1).ID(ID - 1)
                    .nam(ID - 1) = BrkDnOldAry(nm - 1).nam(ID - 1)
                Next
            End With
        Next
        '   新ファイルに書き出し
        TblSts = BrkDnAllWrite(NewPath, BrkDnAry)
        If TblSts <> 0 Then
            TtlStr = "テーブルデータの変換"
            MsgStr = "新「内訳・備考」の書込みエラー"
            ErrDisp(TtlStr, MsgStr)
            Return -1
        End If
        '
        File.Delete(Path)
        '
        Path = ShopPath
        NewPath = ClearPrimName(Path) & ".hhv"
        Dim ShopAry(199) As ShopType               '*.dat   branch Data
        Dim ShopOldAry(69) As ShopTypeOld             '*.dat   branch Old Data

        'Convert
        For i = 1 To AllItemDtQ
            ShopAry(i - 1).Initialize()
        Next
        For i = 1 To 70
            ShopOldAry(i - 1).Initialize()
        Next

        '
        TblSts = ShopAllReadOld(Path, ShopOldAry)
        ' Same rules as for the breakdown table: 1 may be continued past, and any other nonzero
        ' result stops.
        If TblSts <> 0 Then
            If TblSts = 1 Then
                MsgStr = "店名・相手先ファイルがありません。" & vbCrLf & "処理を続けますか？"
                If frmMsg.MsgYesNo(MsgStr, "テーブルデータの変換", Nothing, 0, 0, 0) <> 0 Then
                    Return -1
                End If
            Else
                MsgStr = "店名・相手先ファイルが異常です。"
                ErrDisp("テーブルデータの変換", MsgStr)
                Return -1
            End If
        End If
        For nm = 1 To AllItemDtQ
            GetNewShop(ShopAry(nm - 1))      '新しいデータ・ファイルに書き込めるデータを作る
        Next
        '旧ファイルから新ファイルにデータを写す
        For nm = 1 To 70
            ' Same placement as for breakdowns: old entries 1 to 20 keep indexes 0 to 19, and
            ' entries 21 to 70 go to indexes 100 to 149.
            If nm <= 20 Then
                i = 0
            Else
                i = 80
            End If
            With ShopAry(nm - 1 + i)
                .RegQ = ShopOldAry(nm - 1).RegQ
                For ID = 1 To MaxShopQold
                    .ID(ID - 1) = ShopOldAry(nm - 1).ID(ID - 1)
                    .nam(ID - 1) = ShopOldAry(nm - 1).nam(ID - 1)
                Next
            End With
        Next
        '   新ファイルに書き出し
        TblSts = ShopAllWrite(NewPath, ShopAry)
        If TblSts <> 0 Then
            TtlStr = "テーブルデータの変換"
            MsgStr = "新「店名・相手先」の書込みエラー"
            ErrDisp(TtlStr, MsgStr)
            Return -1
        End If
        '
        File.Delete(Path)
        '
        Return 0

    End Function

    '*
    '*  Function Name : BackUpFolder
    '*
    '*  Comment : フォルダーのBackUp(保存)
    '*
    '*  Arguments
    '*      Fldr      :   バックアップするフォルダー(フルパス)
    '*
    '*  Return Value : 0=Normal,-1=Error
    '*
    '*  Histroy :
    '*      1.14.1  : New : (Common)
    '*
    Private Function BackUpFolder(ByVal Fldr As String) As Short

        '保存先フォルダーが存在すれば削除
        If Directory.Exists(BackUpFldr) Then
            ' Replaces any existing BackUpFldr with a copy of Fldr's top-level files and
            ' first-level subfolders, the depth CopySub gives for "*.*" with FldrCopyF 1. A
            ' failure shows an error and returns -1, leaving whatever was copied so far in
            ' BackUpFldr.
            DeleteDirectoryAll(BackUpFldr)
        End If
        'フォルダー(配下の全てのフォルダー、ファイル)copy
        If CopySub("*.*", Fldr, BackUpFldr, 1) <> 0 Then
            'Copy 中のエラー
            ErrDisp("フォルダーのバックアップ(保存)", BackUpFldr)
            Return -1
        End If
        Return 0

    End Function
    '*
    '*  Function Name : RestoreFolder
    '*
    '*  Comment : フォルダーのRestore(復帰)
    '*
    '*  Arguments
    '*      Fldr      :   リストアするフォルダー(フルパス)
    '*
    '*  Return Value : 0=Normal,-1=Error
    '*
    '*  Histroy :
    '*      1.14.1  : New : (Common)
    '*
    Private Function RestoreFolder(ByVal Fldr As String) As Short

        '保存先フォルダーが存在すれば削除
        If Directory.Exists(Fldr) Then
            ' Deletes Fldr whole and copies BackUpFldr back into it. BackUpFldr is removed only
            ' after a successful copy, so a failed restore leaves the backup in place.
            DeleteDirectoryAll(Fldr)
        End If
        'フォルダー(配下の全てのフォルダー、ファイル)copy
        If CopySub("*.*", BackUpFldr, Fldr, 1) <> 0 Then
            'Copy 中のエラー
            ErrDisp("フォルダーのリストア(復帰)", Fldr)
            Return -1
        End If
        DeleteDirectoryAll(BackUpFldr)
        Return 0

    End Function
    '*
    '*  Function Name : ConvToV5
    '*
    '*  Comment : Ver.5 への変換･取込み
    '*
    '*  Arguments
    '*      無し
    '*
    '*  Return Value : 0=Normal,-1=Error
    '*
    '*  Histroy :
    '*      1.14.1  : New : (Common)
    '*
    Public Function ConvToV5() As Short  'Main
        ' Imports data from an earlier program install into the current data folder. The user
        ' picks the source type (SelNum 0 for the single-account layout, 1 for the multi-account
        ' one), confirms, and picks the install folder. The current data folder is then backed up,
        ' and later failures restore it. The function returns 0 on success and -1 on any cancel or
        ' failure.
        Const VerStr As String = "1.0.0.1"
        Dim AllErr As Boolean
        Dim Buff As String
        Dim DnRtn As Short
        Dim SelList(1) As String
        Dim SelMsg As String
        Dim SelNum As Short
        Dim TtlStr As String
        Dim MsgStr As String
        Dim ItemPath As String
        Dim BrkDnPath As String
        Dim ShopPath As String
        Dim SnPath As String
        Dim RsltRsn As String
        Dim DstName As String
        Dim IniData As InitStrct
        Dim Copy5th As String       '第５世代
        Dim Copy4th As String       '第4世代
        Dim Fnam As String
        Dim PrgName4 As String
        Dim PrgName5 As String
        Dim ExeName As String
        Dim AccSrc As String
        Dim AccDst As String


        SelList(0) = "ひとりで家計簿(通常ﾀｲﾌﾟ：Ver.4 以前)"
        SelList(1) = "ひとりで家計簿Sr(複数口座対応ﾀｲﾌﾟ)"
        '選択Window表示
        With frmSelect
            .SelMenuMsg = "データのインポートをする元プログラムを選択してください" & vbCrLf &
                                "(クリックするか、↓↑で選択して[実行])"
            ' SubMenu is 1-based, so subtracting 1 gives 0 or 1, and a cancel gives a negative
            ' value.
            SelNum = .SubMenu("データのインポート", 1, 2,
                                   SelList, System.Windows.HorizontalAlignment.Left) - 1
        End With
        If SelNum < 0 Then Return -1

        PrgName4 = SelList(SelNum)
        Buff = Left(VerStr, InStr(VerStr, ".") - 1)
        PrgName5 = "ひとりで家計簿v(Ver." & Buff & ")"

        SelMsg = PrgName4 & "用のデータを" & vbCrLf & PrgName5 & "で使えるように変換･取込み(ｲﾝﾎﾟｰﾄ)します。" _
                & vbCrLf & "( " & PrgName5 & "の(現在の使用者の)入力中のデータは書き換えられます )" & vbCrLf _
                & vbCrLf & "よろしいですか？"
        'default button  is No.2   ---> Cancel
        frmMsg.MsgFocusNm = 2
        If frmMsg.MsgYesNo(SelMsg, "データのインポート", Nothing, 2, 0, 0) <> 0 Then
            Return -1
        End If
        Copy5th = AddAppPath(DataPath)
        ' SelNum is used as a Boolean here: 1 selects the multi-account layout and 0 the
        ' single-account one.
        If SelNum Then
            Copy4th = "c:\Program Files\elvara205Sr\"
            ExeName = "elvara205Sr.exe"
        Else
            Copy4th = "c:\Program Files\elvara205\"
            ExeName = "elvara205.exe"
        End If

        'original Data あるフォルダ(ドライブ)を指定
        SelMsg = PrgName4 & "のあるフォルダ(ドライブ)を指定してください。"
        ' When the expected program file is not in the default folder, the dialog starts at the
        ' Program Files folder instead and the message says it was not found.
        If Dir(Copy4th & ExeName, vbNormal) <> "" Then
            SelMsg &= vbCrLf & "（ 特別な場合以外はこのフォルダ名を変更する必要はありません ）"
        Else
            Copy4th = "c:\Program Files"
            SelMsg &= vbCrLf & "（ 通常のフォルダには見当たりません ）"
        End If


        ' GetDirName2 returns the chosen folder in Copy4th; any nonzero result is a cancel.
        DnRtn = GetDirName2("データのインポート", SelMsg, Copy4th, 0)
        If DnRtn <> 0 Then Return -1
        Copy4th = SetPathMark(RTrim(Copy4th))
        If SelNum Then
            ' For the multi-account layout, the chosen user's data folder replaces Copy4th; an
            ' empty result means cancel.
            Copy4th = GetOldPsnPath(Copy4th)
            If Copy4th = "" Then Return -1
        Else
            ' The single-account layout keeps its data in Data1\, which is appended unless the
            ' chosen folder already ends with it.
            If Right(Copy4th, Len("Data1\")) <> "Data1\" Then
                Copy4th &= "Data1\"
            End If
        End If


        RsltRsn = ""
        Try
            Beep()
            If MsgBox("変換･取込み(ｲﾝﾎﾟｰﾄ)を開始します。", MsgBoxStyle.OkCancel) =
                MsgBoxResult.Cancel Then
                Return -1
            End If
            'NEXT処理を想定して惰性で書く
            Do
                ' The backup is taken before anything in Copy5th changes, and that is what lets
                ' each later RestoreFolder call undo the import.
                If BackUpFolder(Copy5th) <> 0 Then Return -1
                Dim stInfo As New InitStrct

                'バックアップフォルダーの初期化
                stInfo.Initialize()
                InitDefault(stInfo)
                InitWrite(Copy5th & "INIT.hhv", stInfo)
                '口座情報ファイル コピー
                If SelNum Then
                    ' Only the multi-account layout has an account file, and without it the import
                    ' stops.
                    If File.Exists(Copy4th & "ACCOUNT.elvara") Then
                        ' The Sr edition needs ACCOUNT.elvara. Its copy gets ".hhv" through DstPrim.
                        If CopySub("ACCOUNT.elvara", Copy4th, Copy5th, 0, ".hhv") < 0 Then
                            RestoreFolder(Copy5th)
                            AllErr = True
                            RsltRsn = "口座情報データのコピーに失敗"
                            Exit Do
                        End If
                    Else
                        RestoreFolder(Copy5th)
                        AllErr = True
                        RsltRsn = "口座情報ファイルが見つかりません"
                        Exit Do
                    End If
                End If

                Dim Dirs() As String
                Dim n As Integer
                Dim strTmp As String            '一時領域
                Try
                    If SelNum Then
                        'Accフォルダ一覧読み込み
                        Dirs = Directory.GetDirectories(Copy4th, "Acc*", SearchOption.TopDirectoryOnly)
                    Else
                        ReDim Dirs(0)
                        Dirs(0) = "Acc0"   '自前でフォルダ情報を作成(一件)
                    End If

                    'Accフォルダ毎処理実行
                    For n = 1 To Dirs.Length
                        If SelNum Then
                            AccSrc = Dirs(n - 1)
                        Else
                            AccSrc = Copy4th
                        End If
                        ' Path.GetFileName takes the last part of each entry, so the destination
                        ' under Copy5th keeps the source folder's name; for the single-account
                        ' case it is Acc0.
                        AccDst = Copy5th & Path.GetFileName(Dirs(n - 1))
                        DeleteFileAll(AccDst)

                        Fnam = "*.elvara"
                        ' Copies the old-format files unchanged; INIT.elvara is then removed from
                        ' the copy, and the .usr files are copied with the same ending.
                        DnRtn = CopySub(Fnam, AccSrc, AccDst, 0)
                        If DnRtn = 0 Then
                            'Ver.5で初期化
                            If File.Exists(SetPathMark(AccDst) & "INIT.elvara") Then
                                File.Delete(SetPathMark(AccDst) & "INIT.elvara")
                            End If

                            Fnam = "*.usr"
                            DnRtn = CopySub(Fnam, AccSrc, AccDst, 0, ".usr")
                        End If

                        ' DnRtn is nonzero when either copy returned -1; the data folder is then
                        ' restored and the loop ends.
                        If DnRtn Then
                            RestoreFolder(Copy5th)

                            AllErr = True
                            RsltRsn = PrgName5 & "用ﾃﾞｰﾀﾌｫﾙﾀﾞへｺﾋﾟｰ中のｴﾗｰ"
                            Exit Do
                        End If

                        ' Failures of ConvBgtData and ConvTblData restore the folder and return -1
                        ' at once, without the summary message below.
                        If ConvBgtData(AccDst) <> 0 Then
                            RestoreFolder(Copy5th)
                            Return -1
                        End If

                        ' Only the third output of GetPathFile is used; strTmp is overwritten by
                        ' each call.
                        GetPathFile(TbItemFile, strTmp, ItemPath)
                        ' Each table name is ClearPrimName of the configured name followed by
                        ' ".elvara", joined to the account folder.
                        ItemPath = ClearPrimName(ItemPath) & ".elvara"
                        ItemPath = LinkPathFile(AccDst, ItemPath)

                        GetPathFile(TbBrkDnFile, strTmp, BrkDnPath)
                        BrkDnPath = ClearPrimName(BrkDnPath) & ".elvara"
                        BrkDnPath = LinkPathFile(AccDst, BrkDnPath)

                        GetPathFile(TbShopFile, strTmp, ShopPath)
                        ShopPath = ClearPrimName(ShopPath) & ".elvara"
                        ShopPath = LinkPathFile(AccDst, ShopPath)

                        If ConvTblData(ItemPath, BrkDnPath, ShopPath) Then
                            RestoreFolder(Copy5th)
                            Return -1
                        End If
                    Next

                    ' The backup is discarded only after every account folder has been copied and
                    ' converted.
                    DeleteDirectoryAll(BackUpFldr)
                Catch ex As Exception
                    RestoreFolder(Copy5th)
                    AllErr = True
                    RsltRsn = ex.Message
                    Exit Do
                End Try
            Loop While False
        Catch ex As Exception
            ' Exceptions outside the inner Try, such as from BackUpFolder, are only recorded here
            ' and reported below.
            RsltRsn = ex.Message
            AllErr = True
        End Try

        ' Every path that set AllErr ends with one critical message carrying the reason, and
        ' returns -1.
        If AllErr Then
            RsltRsn = "ひとりで家計簿ﾃﾞｰﾀの変換･取込み処理に失敗しました。" & vbCrLf _
                  & "( " & RsltRsn & " )"
            MsgBox(RsltRsn, vbCritical, "データのインポート")
            Return -1
        End If

        '完了
        MsgStr = "ひとりで家計簿ﾃﾞｰﾀの変換･取込み処理を完了しました。"
        MsgBox(MsgStr, , "データのインポート")
        Return 0
    End Function
    '*
    '*  Function Name : GetOldPsnPath
    '*
    '*  Comment : 以前のPathのある場所
    '*
    '*  Arguments
    '*      SyspathOld  :   System path Old
    '*  Return Value : Pas Name
    '*
    '*  Histroy
    '*      1.14.1   : New : Dat9997
    '*
    Private Function GetOldPsnPath(ByVal SyspathOld As String) As String
        ' Reads the per-user list from the old system folder, lets the user choose one entry and
        ' returns that user's data folder, or an empty string when nothing is chosen.
        Dim Fnam As String
        Dim PI As PsnInfStrct
        Dim SelPsn As Short

        ' The list file name is ClearPrimName of PsnInfFile followed by ".elvara", placed in the
        ' old system folder.
        Fnam = ClearPrimName(PsnInfFile) & ".elvara"
        Fnam = LinkPathFile(SyspathOld, Fnam)

        '   PsnInf.dat 旧パスから読み込み
        PI = Nothing
        PsnInfRead(Fnam, PI)
        '
        SelPsn = PsnInfSlctImport(PI)
        If SelPsn < 1 Then Return ""
        ' The folder is SyspathOld, DataPathHd, the chosen number and a backslash; choice 2 gives
        ' SyspathOld & DataPathHd & "2\".
        Return (SyspathOld & DataPathHd & Format(SelPsn, "") & "\")


    End Function
    '*
    '*  Function Name : PsnInfSlctImport
    '*
    '*  解説 : PsnInfの選択
    '*          Menuを表示して選択
    '*
    '*  Arguments
    '*      PI  :[I]PsnInfデータ(import = No Yes を設定)
    '*  Return Value : Select No
    '*                  -1 = cancel
    '*  Histroy :
    '*      1.0.0 : New :
    '*
    Private Function PsnInfSlctImport(ByRef PI As PsnInfStrct) As Short
    End Function
    '*
    '*  Function Name : ConvBgtData
    '*
    '*  解説 : Ver.5 への予算データ取込時の変換
    '*
    '*  Arguments
    '*      Dpath    :   Ver.5パス名(current,Acc*\)
    '*  Return Value : 0=Noemal,-1=Error(Stop System)
    '*
    '*  Histroy
    '*      1.14.1   : New : initialize
    '*      1.14.2   : Add : Ver.5対応
    '*
    Private Function ConvBgtData(ByVal Dpath As String) As Short
    End Function
End Module
