' Loads, edits and saves the program's option settings, which are kept as a numbered list of text
' lines read and written through CsvRead and CsvWrite. InitRgst drives the whole cycle. InitRead
' fills an InitStrct line by line, or InitDefault supplies values when the file is empty.
' InitDefine2 then builds the module-level option table MX and a parallel string array of current
' values, and SetIniData copies those values into the frmIni controls. After the form's MxRgst
' accepts, GetIniData and InitSet copy them back, and InitWrite saves every line. The line-number
' mapping in InitWriteSet and InitReadSet must stay mirrored, because a line's number is its only
' key.
Imports BaseLib205
Imports System.Windows.Controls

Module mdlIni
    ''' <summary>
    ''' Settings record. InitReadSet and InitWriteSet tie each scalar field to a fixed line number
    ''' in the settings file. The array fields stay Nothing until Initialize runs.
    ''' </summary>
    Public Structure InitStrct
        Public nam As String
        Public KeyType As Short
        Public Wstat As Short
        Public WstatTotal As Short
        Public WstatDiary As Short
        Public MainZoomRatio As Double
        '
        Public FstMonthQ As Short '　１フォームのデータを読みこむ際の月数
        Public MaxOnDataQ As Short
        Public IoDspLinQ As Short
        Public TermEndDay As Short
        '
        Public IoDspSize As Short
        '
        Public FormColorType As Short
        Public FormBgImageF As Short
        Public FormBgImageFile As String
        Public BtnBackOffF As Short
        '
        Public PrElvaraTitle As String
        Public PrTotalTitle As String
        Public PrUsrName As String
        '       個別データ印刷用
        Public PPsize As Short
        Public PrBaseX As Short
        Public PrBaseY As Short
        '       集計・残高データ印刷用
        Public TotalPPsize As Short
        Public PrTotalBaseX As Short
        Public PrTotalBaseY As Short
        Public PrinterName As String
        Public PrSheet As Short
        '
        Public ItemWdspF As Short
        Public MxItSelF As Short
        '
        Public TaxRatio As Short
        Public TaxCalcType As Short
        '
        Public OnePtHelpF As Short
        Public FkeySelF As Short
        Public BackUpPath As String
        '
        Public HelpNonFocusF As Short
        Public TbLearnF As Short
        Public AccLinkF As Short
        '
        Public IoItWidthInitF As Short          '   各画面の項目出力幅の初期化
        Public IoItWidth() As Integer           '   項目の出力Ｘ座標
        Public MxItWidthInitF As Short
        Public MxItWidth(,) As Integer
        '
        Public PrElvaraTitleAcc() As String        '個別データ印刷
        Public PrTotalTitleAcc() As String      '集計 ・ 残高 データ印刷
        '
        Public FormPosX() As Integer
        Public FormPosY() As Integer
        Public FormWidth() As Integer
        Public FormHeight() As Integer
        '
        Public Sub Initialize()
            ReDim PrElvaraTitleAcc(MaxAcc - 1)
            ReDim PrTotalTitleAcc(MaxAcc - 1)
            ReDim IoItWidth(MaxIoItem)
            ReDim MxItWidth(MaxMxito, MaxMxItem)
            ReDim FormPosX(MaxForm - 1)
            ReDim FormPosY(MaxForm - 1)
            ReDim FormWidth(MaxForm - 1)
            ReDim FormHeight(MaxForm - 1)
        End Sub
    End Structure

    Public Structure InitStrctBak
        Public nam As String
        Public KeyType As Short
        Public Wstat As Short
        Public FormColorType As Short
        Public ZoomModeF As Short
        Public FormWidth As Short
        Public FormHeight As Short
        Public FmGrpF As Short
        Public FmGrpQ As Short
        Public FmGrpNm As Short
        Public FmFldExF As Short
        Public FmSortF As Short
        Public PrdtNm As Short
        Public PrdtSortF As Short
        Public BcPr As Short
        Public UnderPosF As Short
        Public FmDataType As Short
        Public FmDataName As String
        Public PRport As Short
        Public PrPar As String
        Public PRsimF As Short
        Public PrType As Short
        Public PrPulse As Single
        Public PrWait As Single
        Public PrAjst As Single
        Public PrBaseX As Single
        Public PrBaseY As Single
        Public Pr1F As Short
        Public RsvStrtF As Short
        Public ImgDpiOfst As Single
        Public ImgIntplt As Integer
        Public TotalF As Short
        Public TotalPath As String
        Public AllPrintQ As Single

        Public FilePrPathName As String
        Public FilePrSheetName As String
        Public FilePrStartRowNm As Short
        Public FilePrPrintRowQ As Short
        Public FilePrStPerRow As Short
        Public FilePrRepeat As Short
        Public FilePrSelMode As Short
        Public PrinterName As String

        Public FormPosX() As Integer
        Public FormPosY() As Integer
        ''' <summary>
        ''' Allocates only the two position arrays; ReDim without Preserve clears any earlier
        ''' contents.
        ''' </summary>
        Public Sub Initialize()
            ReDim FormPosX(MaxForm - 1)
            ReDim FormPosY(MaxForm - 1)
        End Sub
    End Structure

    ''' <summary>
    ''' Describes the option grid shown on frmIni. The per-row arrays are indexed by row number, and
    ''' each *Nm field records the row that InitDefine2 assigned to a setting, so callers find
    ''' controls and values by these fields, never by fixed numbers.
    ''' </summary>
    Public Structure MxIniStrct
        Dim FileName As String
        Dim DataName As String
        Dim MaxDataQ As Short
        Dim DataQ As Short
        Dim DspLinQ As Short
        Dim ItemQ As Short
        Dim ItSpc() As Short
        Dim ItName() As String
        Dim ItKflg() As Short
        ''' <summary>
        ''' ItCheck(row, 0) is the lower bound and ItCheck(row, 1) the upper bound, both held as
        ''' strings; an empty string means no bound on that side.
        ''' </summary>
        Dim ItCheck(,) As String
        Dim MainKey As Short
        Dim SortF As Short
        Dim DelChr As String

        ''' <summary>
        ''' Each field holds the row index InitDefine2 gave that setting; a field it does not assign
        ''' keeps 0, which is also the first row.
        ''' </summary>
        Dim FstMonthQNm As Short
        Dim MaxOnDataQNm As Short
        Dim IoDspSizeNm As Short
        Dim IoItWidthInitFNm As Short
        Dim MxItWidthInitFNm As Short
        Dim FormColorTypeNm As Short
        Dim FormBgImageFNm As Short
        Dim FormBgImageFileNm As Short
        Dim BtnBackOffFNm As Short
        Dim OnePtHelpFNm As Short
        Dim FkeySelFNm As Short
        Dim TaxRatioNm As Short
        Dim TaxCalcTypeNm As Short
        Dim ItemWdspFNm As Short
        Dim MxItSelFNm As Short
        Dim HelpNonFocusFNm As Short
        Dim AccLinkFNm As Short
        Dim TbLearnFNm As Short
        Dim KeyTypeNm As Short

        Dim LineName() As String
        Dim ToolTip() As String
    End Structure

    Public Const CDLpathEXE As Short = 1
    Public Const CDLpathTXT As Short = 2
    Public Const CDLpathALL As Short = 3
    Public Const CDLpathDIR As Short = 10
    Public Const CDLpathDRV As Short = 20

    ''' <summary>
    ''' Shared by every routine below, so InitDefine2 must fill it before SetIniData, GetIniData,
    ''' SetIniCboBox, CheckIniData2, CheckIniDataAll or InitSet use its row indices.
    ''' </summary>
    Dim MX As MxIniStrct

    Const IoItemQ As Short = 11
    Const MaxAccQIni As Short = 20
    Const AccNameLenIni As Short = 30

    Dim MxType As Short
    '   メイン処理

    Dim cmdDataBfr() As String
    Dim TabQ As Short
    '
    Dim Font205 As BaseLib205.FontStrct
    Dim Color205 As BaseLib205.ColorStrct

    Public Sub SetFont(ByVal FT As FontStrct)
        Font205 = FT
    End Sub

    Public Sub SetColor(ByVal CS As ColorStrct)
        Color205 = CS
    End Sub

    ''' <summary>
    ''' Returns 0 when the settings were edited and saved, 1 when MxRgst returns nonzero (nothing is
    ''' written), -1 when reading fails and -2 when writing fails. IT is passed ByRef and is updated
    ''' in place.
    ''' </summary>
    Public Function InitRgst(ByVal InitFile As String, ByRef IT As InitStrct) As Short
        Dim dt() As String = Nothing
        '
        Dim IniForm As frmIni = mdlMain.frmIni
        '
        Dim RetCod As Short
        ''
        RetCod = InitRead(InitFile, IT)
        ' InitRead returns a negative value for an unreadable file or one with fewer than 10
        ' lines; 1 means the file held no lines, so defaults are loaded before the form is built.
        If (RetCod < 0) Then Return -1
        If (RetCod = 1) Then InitDefault(IT)
        '
        InitDefine2(InitFile, IT, dt)
        MxInit2()
        SetIniData(MX.DataQ, dt)
        '
        CenterForm(IniForm)
        ' A nonzero result skips GetIniData, InitSet and InitWrite, so the file stays as it was
        ' and IT keeps the values read or defaulted above.
        RetCod = IniForm.MxRgst()
        If (RetCod <> 0) Then Return 1
        GetIniData(MX.DataQ, dt)
        ' InitSet copies only the settings that have rows in MX; other fields of IT keep what
        ' InitRead or InitDefault gave them and are rewritten unchanged.
        InitSet(IT, dt)
        '
        RetCod = InitWrite(InitFile, IT)
        If (RetCod < 0) Then Return -2
        Return 0
    End Function

    Private Sub SetCtrlFont(ByVal itemQ As Integer)
        Return
    End Sub

    Private Sub SetCtrlColor(ByVal itemQ As Integer)
        Return
    End Sub

    ''' <summary>
    ''' Fills a combo box once; a box that already has items is left alone, so repeated calls do not
    ''' duplicate entries. Widths are multiples of Fwidth, for example 8 * Fwidth for the size list.
    ''' </summary>
    Private Sub SetIniCboBox(ByRef CboBox As ComboBox, ByVal ItemNm As Short, ByVal Fwidth As Integer)
        Dim WdCbo As ComboBox
        WdCbo = CboBox
        If (WdCbo.Items.Count <> 0) Then Exit Sub
        ' The Case values are MX fields evaluated at run time, so this only works after
        ' InitDefine2; before that, every *Nm is 0 and the first Case matches any ItemNm of 0.
        Select Case ItemNm
            Case MX.FstMonthQNm
                WdCbo.Width = CInt(7.5 * Fwidth)
                ' SetIniData selects the entry at (stored value - MinFstNowMonthQ), and GetIniData
                ' reverses that, so list position rather than the displayed text decides the saved
                ' number.
                WdCbo.Items.Insert(0, "２")
                WdCbo.Items.Insert(1, "３")
                WdCbo.Items.Insert(2, "４")
                WdCbo.Items.Insert(3, "５")
                WdCbo.Items.Insert(4, "６")
                WdCbo.Items.Insert(5, "７")
                WdCbo.Items.Insert(6, "８")
                WdCbo.Items.Insert(7, "９")
                WdCbo.Items.Insert(8, "１０")
                WdCbo.Items.Insert(9, "１１")
                WdCbo.Items.Insert(10, "１２")

            Case MX.IoDspSizeNm
                WdCbo.Width = 8 * Fwidth
                ' Five entries, indexes 0-4, match stored sizes -2 to 2 through the +2 offset used
                ' in SetIniData and GetIniData; for example, stored -1 selects index 1.
                WdCbo.Items.Insert(0, "特小")
                WdCbo.Items.Insert(1, "小")
                WdCbo.Items.Insert(2, "中")
                WdCbo.Items.Insert(3, "大")
                WdCbo.Items.Insert(4, "特大")

            Case MX.FormColorTypeNm
                WdCbo.Width = 12 * Fwidth
                ' Seven entries, indexes 0-6; the index is stored directly and matches the 0-6
                ' range InitDefine2 sets for this row.
                WdCbo.Items.Insert(0, "ノーマル")
                WdCbo.Items.Insert(1, "グレー")
                WdCbo.Items.Insert(2, "ホワイト")
                WdCbo.Items.Insert(3, "ブルー")
                WdCbo.Items.Insert(4, "グリーン")
                WdCbo.Items.Insert(5, "ピンク")
                WdCbo.Items.Insert(6, "ブラウン")

            Case MX.OnePtHelpFNm
                WdCbo.Width = 14 * Fwidth
                ' The selected index is saved directly as OnePtHelpF, so entry order defines the
                ' stored codes 0, 1 and 2.
                WdCbo.Items.Insert(0, "常になし")
                WdCbo.Items.Insert(1, "常にあり")
                WdCbo.Items.Insert(2, "ﾒｲﾝ画面なし")

            Case MX.TaxCalcTypeNm
                WdCbo.Width = 12 * Fwidth
                ' The index is saved directly as TaxCalcType, 0 to 2, matching the row's range in
                ' InitDefine2.
                WdCbo.Items.Insert(0, "切り捨て")
                WdCbo.Items.Insert(1, "四捨五入")
                WdCbo.Items.Insert(2, "切り上げ")
        End Select
    End Sub

    Private Sub MxInit2()
    End Sub

    Private Sub OnePtHelpSet(ByVal picInt As Short)
    End Sub

    Private Sub MxInitSub(ByRef Ctrl As Control, ByVal index As Short, _
            ByVal NowTop As Integer, ByVal NowLeft As Integer, ByVal Prnt As Control)
    End Sub

    Private Sub cmdData_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub SetToolTip(ByVal nm As Short, ByRef ct As Control)
    End Sub

    ''' <summary>
    ''' Pushes the value strings from InitDefine2 into frmIni. Combo rows become SelectedIndex
    ''' values, the two numeric rows become text, and the image file path is kept in cmdDataBfr;
    ''' every other row has no control here.
    ''' </summary>
    Private Sub SetIniData(ByRef dtQ As Short, ByRef dt() As String)
        Dim IniForm As frmIni = mdlMain.frmIni
        Dim II As Short
        Dim IniCbo As ComboBox
        Dim IniTxt As TextBox

        For II = 0 To dtQ - 1
            Select Case II
                ' Val of the stored text gives the index; text that Val cannot read yields 0,
                ' which selects the first entry.
                Case MX.FstMonthQNm, MX.IoDspSizeNm, MX.FormColorTypeNm, MX.OnePtHelpFNm, MX.TaxCalcTypeNm
                    IniCbo = IniForm.cboData(II)
                    If (II = MX.FstMonthQNm) Then
                        ' Example: a stored month count equal to MinFstNowMonthQ + 4 selects index
                        ' 4.
                        IniCbo.SelectedIndex = Val(dt(II)) - MinFstNowMonthQ
                    ElseIf (II = MX.IoDspSizeNm) Then
                        ' Example: a stored size of 2 selects index 4, the last of the five
                        ' entries.
                        IniCbo.SelectedIndex = Val(dt(II)) + 2
                    Else
                        IniCbo.SelectedIndex = Val(dt(II))
                    End If
                    IniCbo = Nothing
                ' These two rows are free-text boxes whose ranges CheckIniDataAll checks before
                ' values are accepted.
                Case MX.MaxOnDataQNm, MX.TaxRatioNm
                    IniTxt = IniForm.txtData(II)
                    IniTxt.Text = dt(II)
                    IniTxt = Nothing
                Case MX.FormBgImageFileNm
                    ' The path has no visible control here, so it is kept in cmdDataBfr and
                    ' returned unchanged by GetIniData unless cmdDataBfr is changed in between.
                    cmdDataBfr(II) = dt(II)

                ' Rows with no control (the 0/1 flags) are not touched, so their dt strings reach
                ' InitSet exactly as InitDefine2 built them.
                Case Else
            End Select
        Next

        Return
    End Sub

    ''' <summary>
    ''' Reverse of SetIniData: reads each control back into dt, undoing the same index offsets so
    ''' that InitSet receives stored values, not list positions.
    ''' </summary>
    Private Sub GetIniData(ByRef dtQ As Short, ByRef dt() As String)
        Dim IniForm As frmIni = mdlMain.frmIni
        Dim II As Short
        '
        For II = 0 To dtQ - 1
            Select Case II
                Case MX.FstMonthQNm, MX.IoDspSizeNm, MX.FormColorTypeNm, MX.OnePtHelpFNm, MX.TaxCalcTypeNm
                    ' With no selection, SelectedIndex is -1, which becomes "-1" before the
                    ' offsets below are applied.
                    dt(II) = Format(IniForm.cboData(II).SelectedIndex)
                    If (II = MX.FstMonthQNm) Then
                        ' Example: index 3 becomes 3 + MinFstNowMonthQ.
                        dt(II) = Format(Val(dt(II)) + MinFstNowMonthQ)
                    ElseIf (II = MX.IoDspSizeNm) Then
                        ' Example: index 0 becomes -2 and index 4 becomes 2.
                        dt(II) = Format((Val(dt(II)) - 2))
                    Else

                    End If

                Case MX.MaxOnDataQNm, MX.TaxRatioNm
                    ' Raw text is taken without trimming or checking; CheckIniDataAll does the
                    ' range check on these rows.
                    dt(II) = IniForm.txtData(II).Text

                Case MX.FormBgImageFileNm
                    ' Returns the path SetIniData parked in the buffer at the same row index.
                    dt(II) = cmdDataBfr(II)

                Case Else
            End Select
        Next

        '
        Return
    End Sub

    ''' <summary>
    ''' Returns -1 when the value falls outside either non-empty bound in MX.ItCheck for row nm, and
    ''' 0 otherwise; a row with both bounds empty always passes.
    ''' </summary>
    Public Function CheckIniData2(ByVal ArgDt As String, ByVal nm As Short) As Short
        '       ＩＮＩファイル登録データの範囲をチェックする
        Dim dt As String

        Dim errFlg As Boolean = False
        '
        dt = RTrim(ArgDt)
        '
        If (MX.ItCheck(nm, 0) <> "") Then
            ' Val reads only a leading number, so "12x" counts as 12 and non-numeric text as 0;
            ' empty input is checked as 0 against the lower bound.
            If (Val(dt) < Val(MX.ItCheck(nm, 0))) Then
                errFlg = True
            End If
        End If

        ' Both bounds are inclusive; for the tax row, with bounds 0 and 30, "30" passes and "31"
        ' returns -1.
        If (MX.ItCheck(nm, 1) <> "") Then
            If (Val(dt) > Val(MX.ItCheck(nm, 1))) Then
                errFlg = True
            End If
        End If

        If (errFlg) Then
            Return -1
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Checks the two free-text rows in order and stops at the first failure. nm is ByRef and
    ''' returns the row last checked, which is the failing row on error.
    ''' </summary>
    Public Function CheckIniDataAll(ByRef nm As Short) As Short
        Dim dt As String
        Dim WK As String
        Dim RetCod As Short
        '
        Dim IniFrm As frmIni = mdlMain.frmIni
        '
        Dim wk1 As TextBox
        Dim wk2 As TextBox
        '
        Do

            ' The Do ... Exit Do block serves only as an early exit; nm is set before each check
            ' so the message below names the right row.
            nm = MX.MaxOnDataQNm
            wk1 = IniFrm.txtData(nm)
            dt = RTrim(wk1.Text)
            RetCod = CheckIniData2(dt, nm)
            If (RetCod < 0) Then Exit Do
            wk1 = Nothing
            ''
            nm = MX.TaxRatioNm
            wk2 = IniFrm.txtData(nm)
            dt = RTrim(wk2.Text)
            RetCod = CheckIniData2(dt, nm)
            If (RetCod < 0) Then Exit Do
            wk2 = Nothing
            '
            Exit Do
        Loop

        '
        If (RetCod < 0) Then
            ' The row's label text becomes the field name in the error message, and the dialog
            ' title comes from MX.DataName.
            WK = "[" & IniFrm.lblData(nm).Content & "] の入力内容が異常です。"
            Beep()
            frmMsg.MsgOK(WK, MX.DataName, Nothing, 0, 0)
            ' Focus returns to the failing text box so the user can correct it at once.
            IniFrm.txtData(nm).Focus()
        End If
        '
        Return RetCod
    End Function

    Public Function InitWrite(ByRef FileName As String, ByRef IT As InitStrct) As Short
        Dim dt() As String
        '
        Dim II As Short
        Dim DitCnt As Integer
        Dim DatQ As Short
        Dim RetVal As Integer
        '
        dt = Nothing

        II = 0

        Dim wk As String = Nothing
        Do
            II = II + 1
            If (InitWriteSet(IT, II, wk)) Then
                ' Normally 230, the last line number InitWriteSet handles; after an exception at
                ' line k it is k - 1.
                DitCnt = II - 1
                Exit Do
            End If
            ' The array grows by one per line, so dt(k - 1) holds file line k.
            ReDim Preserve dt(II - 1)
            dt(II - 1) = wk
        Loop
        '
        RetVal = CsvWrite(FileName, dt, InitFile, DitCnt, False)
        ' A short or failed write is reported as -1; lines already written are not undone here.
        If (RetVal <> DitCnt) Then
            Return -1
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Returns 1 when the file yields no lines, -1 when CsvRead returns anything below 10, and 0
    ''' after every line read has been passed to InitReadSet.
    ''' </summary>
    Public Function InitRead(ByVal FileName As String, ByRef IT As InitStrct) As Short
        '
        Dim dt() As String
        Dim DiCnt As Integer
        Dim RetVal As Integer
        Dim ItNm As Short
        '
        dt = Nothing

        ItNm = 0
        ''
        RetVal = CsvRead(FileName, dt, InitFile, 0)
        ' 0 lines is treated as a missing or empty file, which InitRgst answers with InitDefault.
        If (RetVal = 0) Then
            Return 1
        End If

        ' Negative results and files of 1-9 lines both count as unreadable.
        If (RetVal < 10) Then
            Return -1
        End If
        '
        For DiCnt = 1 To RetVal
            ' File line k goes to InitReadSet as number k; fields with no line in the file keep
            ' their current values in IT.
            InitReadSet(IT, DiCnt, dt(DiCnt - 1))
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Gives the text for file line nm in dt and returns False, or True when nm is past the last
    ''' line or an error occurred. Numeric fields are turned into text by implicit conversion, and
    ''' reserved lines are written as Nothing so every later line keeps its number.
    ''' </summary>
    Private Function InitWriteSet(ByVal IT As InitStrct, ByVal nm As Short, ByRef dt As String) As Boolean
        Dim i As Short
        Dim j As Short
        Dim ExError As Boolean = False
        Dim wstr As String
        Try
            Select Case nm

                Case 1

                    dt = IT.nam

                Case 2      'DOSﾀｲﾌﾟ キー入力方式選択 
                    ' The Short is converted to its decimal text, for example 1 becomes "1", and
                    ' InitReadSet turns it back with Val.
                    dt = IT.KeyType

                Case 3

                    dt = IT.Wstat

                Case 4

                    ' Reserved line with no field behind it; it is still emitted so the numbering
                    ' stays fixed.
                    dt = Nothing

                Case 5

                    dt = IT.WstatTotal

                Case 6

                    dt = IT.WstatDiary

                Case 7

                    dt = Nothing

                Case 8

                    dt = Nothing

                Case 9

                    dt = Nothing

                Case 10

                    ' The only Double field; it is written by implicit conversion and read back
                    ' with Val.
                    dt = IT.MainZoomRatio

                Case 11

                    dt = IT.FstMonthQ

                Case 12

                    dt = IT.MaxOnDataQ

                Case 13

                    dt = IT.IoDspLinQ

                Case 14

                    dt = IT.TermEndDay

                Case 15

                    dt = IT.IoDspSize

                Case 16

                    dt = IT.FormColorType

                Case 17

                    dt = IT.FormBgImageF

                Case 18

                    dt = IT.FormBgImageFile

                Case 19

                    dt = IT.BtnBackOffF

                Case 20

                    dt = Nothing

                Case 21

                    dt = IT.PrElvaraTitle

                Case 22

                    dt = IT.PrTotalTitle

                Case 23

                    dt = IT.PrUsrName

                Case 24            '   個別データ印刷用
                    dt = IT.PPsize

                Case 25

                    dt = IT.PrBaseX

                Case 26

                    dt = IT.PrBaseY

                Case 27            '   集計・残高データ印刷用
                    dt = IT.TotalPPsize

                Case 28

                    dt = IT.PrTotalBaseX

                Case 29

                    dt = IT.PrTotalBaseY

                Case 30

                    dt = IT.PrinterName

                Case 31

                    dt = IT.PrSheet

                Case 32

                    dt = Nothing

                Case 33

                    dt = Nothing

                Case 34

                    dt = Nothing

                Case 35

                    dt = Nothing

                Case 36

                    dt = Nothing

                Case 37

                    dt = Nothing

                Case 38

                    dt = Nothing

                Case 39

                    dt = Nothing

                Case 40

                    dt = Nothing

                Case 41

                    dt = IT.ItemWdspF

                Case 42

                    dt = IT.TaxRatio

                Case 43

                    dt = IT.OnePtHelpF

                Case 44

                    dt = IT.BackUpPath

                Case 45

                    dt = IT.MxItSelF

                Case 46

                    dt = IT.TbLearnF

                Case 47

                    dt = Nothing

                Case 48

                    dt = IT.FkeySelF

                Case 49

                    dt = IT.TaxCalcType

                Case 50

                    dt = Nothing

                Case 51

                    dt = IT.AccLinkF

                Case 52

                    dt = Nothing

                Case 53

                    dt = Nothing

                Case 54

                    dt = Nothing

                Case 55

                    dt = Nothing

                Case 56

                    dt = Nothing

                Case 57

                    dt = Nothing

                Case 58

                    dt = Nothing

                Case 59

                    dt = Nothing

                Case 60

                    dt = Nothing

                Case 61

                    dt = IT.IoItWidthInitF

                Case 62
                    ' Packs each width as a zero-padded 4-digit field; for example, widths 120 and
                    ' 45 become "01200045". InitReadSet slices fixed 4-character pieces, so each
                    ' width must stay within 0 to 9999 to round-trip.
                    dt = ""
                    For j = 0 To MaxIoItem
                        dt = dt & Format(IT.IoItWidth(j), "0000")
                    Next

                Case 63

                    dt = IT.MxItWidthInitF

                Case 64

                    dt = ""
                    ' Rows are written one after another, each with MaxMxItem + 1 fields, in the
                    ' same order that InitReadSet's offset formula expects.
                    For i = 0 To MaxMxito
                        For j = 0 To MaxMxItem
                            dt = dt & Format(IT.MxItWidth(i, j), "0000")
                        Next
                    Next

                Case 65

                    dt = Nothing

                Case 66

                    dt = Nothing

                Case 67

                    dt = Nothing

                Case 68

                    dt = Nothing

                Case 69

                    dt = Nothing

                Case 70

                    dt = Nothing

                Case 71

                    dt = Nothing

                Case 72

                    dt = Nothing

                Case 73

                    dt = Nothing

                Case 74

                    dt = Nothing

                Case 75

                    dt = Nothing

                Case 76

                    dt = Nothing

                Case 77

                    dt = Nothing

                Case 78

                    dt = Nothing

                Case 79

                    dt = Nothing

                Case 80

                    dt = Nothing

                Case 81

                    dt = Nothing

                Case 82

                    dt = Nothing

                Case 83

                    dt = Nothing

                Case 84

                    dt = Nothing

                Case 85

                    dt = Nothing

                Case 86

                    dt = Nothing

                Case 87

                    dt = Nothing

                Case 88

                    dt = Nothing

                Case 89

                    dt = Nothing

                Case 90

                    dt = Nothing

                Case 91, 92, 93, 94, 95, 96, 97, 98, 99, 100, _
                       101, 102, 103, 104, 105, 106, 107, 108, 109, 110
                    dt = LeftAsc(IT.PrElvaraTitleAcc(nm - 91), 24)

                Case 111, 112, 113, 114, 115, 116, 117, 118, 119, 120, _
                        121, 122, 123, 124, 125, 126, 127, 128, 129, 130
                    dt = LeftAsc(IT.PrTotalTitleAcc(nm - 91 - MaxAcc), 24)

                Case 131

                    dt = Nothing

                Case 132

                    dt = Nothing

                Case 133

                    dt = Nothing

                Case 134

                    dt = Nothing

                Case 135

                    dt = Nothing

                Case 136

                    dt = Nothing

                Case 137

                    dt = Nothing

                Case 138

                    dt = Nothing

                Case 139

                    dt = Nothing

                Case 140

                    dt = Nothing

                Case 141

                    dt = Nothing

                Case 142

                    dt = Nothing

                Case 143

                    dt = Nothing

                Case 144

                    dt = Nothing

                Case 145

                    dt = Nothing

                Case 146

                    dt = Nothing

                Case 147

                    dt = Nothing

                Case 148

                    dt = Nothing

                Case 149

                    dt = Nothing

                Case 150

                    dt = Nothing

                Case 151 To 170

                    dt = IT.FormPosX(nm - 151)

                Case 171 To 190

                    dt = IT.FormPosY(nm - 171)

                Case 191 To 210

                    dt = IT.FormWidth(nm - 191)

                Case 211 To 230

                    dt = IT.FormHeight(nm - 211)

                Case Else
                    ' Any number past 230 ends InitWrite's loop; this is the normal way the write
                    ' stops.
                    ExError = True

            End Select

            Return ExError
        Catch ex As Exception
            ' Any exception, such as an index outside an array, is shown with the line number, and
            ' True is returned so InitWrite stops collecting lines.
            wstr = "初期設定ファイル書き込み処理中のエラーです。" & _
                 "(No." & Format(nm) & ")" & vbCrLf & _
                 "(" & ex.Message & ")"
            frmMsg.MsgOK(wstr, "ファイル書き込みエラー", Nothing, 0, 0)
            Return True
        End Try
        '
    End Function

    ''' <summary>
    ''' Mirror of InitWriteSet: parses file line nm into the matching field of IT. Lines with no
    ''' field are ignored, and any exception makes the call return silently, leaving the rest of
    ''' that line's field unchanged.
    ''' </summary>
    Private Sub InitReadSet(ByRef IT As InitStrct, ByVal nm As Short, ByVal dt As String)
        Dim i As Integer
        Dim j As Integer
        Try
            Select Case nm

                Case 1

                    IT.nam = dt

                Case 2      'DOSﾀｲﾌﾟ キー入力方式選択 
                    ' Val returns a Double that is narrowed to Short with rounding, for example
                    ' "1.5" to 2; a value outside the Short range raises an exception that the
                    ' Catch swallows.
                    IT.KeyType = Val(dt)

                Case 3
                    IT.Wstat = Val(dt)

                ' Empty Cases mark reserved line numbers, which are accepted and ignored.
                Case 4

                Case 5

                    IT.WstatTotal = Val(dt)

                Case 6

                    IT.WstatDiary = Val(dt)

                Case 7

                Case 8

                Case 9

                Case 10
                    IT.MainZoomRatio = Val(dt)

                Case 11
                    IT.FstMonthQ = Val(dt)

                Case 12

                    IT.MaxOnDataQ = Val(dt)

                Case 13

                    IT.IoDspLinQ = Val(dt)

                Case 14

                    IT.TermEndDay = Val(dt)

                Case 15

                    IT.IoDspSize = Val(dt)

                Case 16

                    IT.FormColorType = Val(dt)

                Case 17

                    IT.FormBgImageF = Val(dt)

                Case 18

                    IT.FormBgImageFile = dt

                Case 19

                    IT.BtnBackOffF = Val(dt)

                Case 20

                Case 21

                    IT.PrElvaraTitle = dt

                Case 22

                    IT.PrTotalTitle = dt

                Case 23

                    IT.PrUsrName = dt

                Case 24            '   個別データ印刷用
                    IT.PPsize = Val(dt)

                Case 25

                    IT.PrBaseX = Val(dt)

                Case 26

                    IT.PrBaseY = Val(dt)

                Case 27            '   集計・残高データ印刷用
                    IT.TotalPPsize = Val(dt)

                Case 28

                    IT.PrTotalBaseX = Val(dt)

                Case 29

                    IT.PrTotalBaseY = Val(dt)

                Case 30

                    IT.PrinterName = dt

                Case 31

                    IT.PrSheet = Val(dt)

                Case 32

                Case 33

                Case 34

                Case 35

                Case 36

                Case 37

                Case 38

                Case 39

                Case 40

                Case 41

                    IT.ItemWdspF = Val(dt)

                Case 42

                    IT.TaxRatio = Val(dt)

                Case 43

                    IT.OnePtHelpF = Val(dt)

                Case 44

                    IT.BackUpPath = dt

                Case 45

                    IT.MxItSelF = Val(dt)

                Case 46

                    IT.TbLearnF = Val(dt)

                Case 47

                    dt = Nothing

                Case 48

                    IT.FkeySelF = Val(dt)

                Case 49
                    IT.TaxCalcType = Val(dt)

                Case 50

                Case 51

                    IT.AccLinkF = Val(dt)

                Case 52

                Case 53

                Case 54

                Case 55

                Case 56

                Case 57

                Case 58

                Case 59

                Case 60

                Case 61

                    IT.IoItWidthInitF = Val(dt)

                Case 62
                    For j = 0 To MaxIoItem
                        ' Example: field j = 2 is Mid(dt, 9, 4). Mid past the end of a short
                        ' string gives "", so missing widths read as 0.
                        IT.IoItWidth(j) = Val(Mid(dt, j * 4 + 1, 4))
                    Next

                Case 63

                    IT.MxItWidthInitF = Val(dt)

                Case 64
                    For i = 0 To MaxMxito
                        For j = 0 To MaxMxItem
                            ' The offset skips i whole rows of 4 * (MaxMxItem + 1) characters; for
                            ' example, with 4 fields per row, i = 1 and j = 2 start at position 9
                            ' + 16 = 25.
                            IT.MxItWidth(i, j) = Val(Mid(dt, j * 4 + 1 + i * 4 * (MaxMxItem + 1), 4))
                        Next
                    Next

                Case 65

                Case 66

                Case 67

                Case 68

                Case 69

                Case 70

                Case 71

                Case 72

                Case 73

                Case 74

                Case 75

                Case 76

                Case 77

                Case 78

                Case 79

                Case 80

                Case 81

                Case 82

                Case 83

                Case 84

                Case 85

                Case 86

                Case 87

                Case 88

                Case 89

                Case 90

                Case 91 To 110

                    IT.PrElvaraTitleAcc(nm - 91) = dt

                Case 111 To 130

                    IT.PrTotalTitleAcc(nm - 91 - MaxAcc) = dt

                Case 131

                Case 132

                Case 133

                Case 134

                Case 135

                Case 136

                Case 137

                Case 138

                Case 139

                Case 140

                Case 141

                Case 142

                Case 143

                Case 144

                Case 145

                Case 146

                Case 147

                Case 148

                Case 149

                Case 150

                Case 151 To 170

                    IT.FormPosX(nm - 151) = Val(dt)

                Case 171 To 190

                    IT.FormPosY(nm - 171) = Val(dt)

                Case 191 To 210

                    IT.FormWidth(nm - 191) = Val(dt)

                Case 211 To 230

                    IT.FormHeight(nm - 211) = Val(dt)

            End Select
        Catch ex As Exception
            ' Errors are dropped so one bad line cannot stop InitRead from loading the lines after
            ' it.
            Return

        End Try
        '
    End Sub

    ''' <summary>
    ''' Builds the option table in MX from IT. It gives each setting a row with label, tooltip and
    ''' range strings, puts the current value text into dt at that row, and records the row in the
    ''' matching *Nm field. The order of the blocks below decides every row index used elsewhere.
    ''' </summary>
    Private Sub InitDefine2(ByRef InitFile As String, ByRef IT As InitStrct, ByRef dt() As String)
        '
        Dim c1 As String
        Dim c2 As String
        Dim itemQ As Short

        Dim wQ As Short
        '
        wQ = 12 '１フォームに表示する最大行数

        '
        MX.FileName = InitFile
        ' Shown as the title of CheckIniDataAll's error dialog.
        MX.DataName = "オプション設定"
        MX.ItemQ = 1
        MX.MainKey = 0      ' 入出金帳簿の表示順 0：日付
        MX.SortF = 0
        MX.DelChr = ""
        '
        ReDim MX.ItSpc(MX.ItemQ)
        ReDim MX.ItName(MX.ItemQ)
        ' ItCheck, LineName, ToolTip, dt and cmdDataBfr are sized for rows 0-40, so the table can
        ' hold at most 41 rows.
        ReDim MX.ItCheck(40, 1)
        ReDim MX.ItKflg(MX.ItemQ)
        '
        ReDim MX.LineName(40)
        ReDim MX.ToolTip(40)
        ReDim dt(40)
        ReDim cmdDataBfr(40)

        ' Starting at -1 makes the first itemQ += 1 produce row 0.
        itemQ = -1
        '

        '
        itemQ += 1
        MX.LineName(itemQ) = "文字やボタンのサイズ (特小～特大)"
        dt(itemQ) = Format(IT.IoDspSize)
        MX.ToolTip(itemQ) = "文字やボタンのサイズを変更します"
        ' Bounds -2 to 2 match the five size entries through the +2 offset.
        MX.ItCheck(itemQ, 0) = "-2"
        MX.ItCheck(itemQ, 1) = "2"
        MX.IoDspSizeNm = itemQ

        '
        itemQ += 1
        MX.LineName(itemQ) = "フォームの基本色"
        dt(itemQ) = Format(IT.FormColorType)
        MX.ToolTip(itemQ) = "フォーム全体の色を変更します"
        MX.ItCheck(itemQ, 0) = "0"
        ' Upper bound "6" matches the seven color entries, indexes 0-6.
        MX.ItCheck(itemQ, 1) = (7 - 1).ToString
        MX.FormColorTypeNm = itemQ

        itemQ += 1
        MX.LineName(itemQ) = "フォームの背景画像を表示する"
        dt(itemQ) = Format(IT.FormBgImageF)
        MX.ToolTip(itemQ) = "フォームの背景に任意の画像を表示します"
        MX.ItCheck(itemQ, 0) = "0"
        MX.ItCheck(itemQ, 1) = "1"
        MX.FormBgImageFNm = itemQ

        itemQ += 1
        MX.LineName(itemQ) = "フォームの背景画像の指定"
        dt(itemQ) = IT.FormBgImageFile
        MX.ToolTip(itemQ) = "フォームの背景に表示する画像を指定します"
        ' Empty bounds mean CheckIniData2 accepts any value for the path row.
        MX.ItCheck(itemQ, 0) = ""
        MX.ItCheck(itemQ, 1) = ""
        MX.FormBgImageFileNm = itemQ

        itemQ += 1
        MX.LineName(itemQ) = "メイン画面のボタン背景色を透明にする"
        dt(itemQ) = Format(IT.BtnBackOffF)
        MX.ToolTip(itemQ) = "メイン画面のボタンの背景色を透明にします"
        MX.ItCheck(itemQ, 0) = "0"
        MX.ItCheck(itemQ, 1) = "1"
        MX.BtnBackOffFNm = itemQ


        itemQ += 1
        MX.LineName(itemQ) = "ワンポイントヘルプ表示のタイプ"
        dt(itemQ) = Format(IT.OnePtHelpF)
        MX.ToolTip(itemQ) = "ワンポイントヘルプの表示タイプを選択します"
        MX.ItCheck(itemQ, 0) = "0"
        MX.ItCheck(itemQ, 1) = "1"
        MX.OnePtHelpFNm = itemQ

        '
        itemQ += 1
        MX.LineName(itemQ) = "メイン画面の各横巾の初期化"
        dt(itemQ) = Format(IT.IoItWidthInitF)
        MX.ToolTip(itemQ) = "メイン画面の各横巾を変更した場合、初期状態に戻します"
        MX.ItCheck(itemQ, 0) = "0"
        MX.ItCheck(itemQ, 1) = "1"
        MX.IoItWidthInitFNm = itemQ

        itemQ += 1
        MX.LineName(itemQ) = "マトリクス選択画面の各横巾の初期化"
        dt(itemQ) = Format(IT.MxItWidthInitF)
        MX.ToolTip(itemQ) = "マトリクス選択画面の各横巾を変更した場合、初期状態に戻します"
        MX.ItCheck(itemQ, 0) = "0"
        MX.ItCheck(itemQ, 1) = "1"
        MX.MxItWidthInitFNm = itemQ

        itemQ += 1
        MX.LineName(itemQ) = "ボタン選択にＦ(ﾌｧﾝｸｼｮﾝ)キーを使用する"
        dt(itemQ) = Format(IT.FkeySelF)
        MX.ToolTip(itemQ) = "Ｆ(ﾌｧﾝｸｼｮﾝ)キーでボタン選択を可能にします"
        MX.ItCheck(itemQ, 0) = "0"
        MX.ItCheck(itemQ, 1) = "1"
        MX.FkeySelFNm = itemQ


        itemQ += 1
        MX.LineName(itemQ) = "入出金[項目]選択Boxの２Box表示"
        dt(itemQ) = Format(IT.ItemWdspF)
        MX.ToolTip(itemQ) = "入出金[項目]選択Boxを[入金][出金]の２Box表示します"
        MX.ItCheck(itemQ, 0) = "0"
        MX.ItCheck(itemQ, 1) = "1"
        MX.ItemWdspFNm = itemQ

        itemQ += 1
        MX.LineName(itemQ) = "入出金登録時 マトリクス選択入力"
        dt(itemQ) = Format(IT.MxItSelF)
        MX.ToolTip(itemQ) = "入出金登録時に マトリクス選択入力を可能にします"
        MX.ItCheck(itemQ, 0) = "0"
        MX.ItCheck(itemQ, 1) = "1"
        MX.MxItSelFNm = itemQ

        itemQ += 1
        MX.LineName(itemQ) = "入出金登録時 データ選択の学習機能"
        dt(itemQ) = Format(IT.TbLearnF)
        MX.ToolTip(itemQ) = "入出金登録時に[選択Box]の学習機能を有効にします"
        MX.ItCheck(itemQ, 0) = "0"
        MX.ItCheck(itemQ, 1) = "1"
        MX.TbLearnFNm = itemQ

        itemQ += 1
        MX.LineName(itemQ) = "各口座間の入出金連動処理"
        dt(itemQ) = Format(IT.AccLinkF)
        MX.ToolTip(itemQ) = "各口座間の入出金連動処理を有効にします"
        MX.ItCheck(itemQ, 0) = "0"
        MX.ItCheck(itemQ, 1) = "1"
        MX.AccLinkFNm = itemQ


        itemQ += 1
        MX.LineName(itemQ) = "DOSﾀｲﾌﾟ キー入力方式選択 "
        dt(itemQ) = Format(IT.KeyType)
        MX.ToolTip(itemQ) = "上書きﾓｰﾄﾞ、[Enter]での項目移動を有効にします"
        MX.ItCheck(itemQ, 0) = "0"
        MX.ItCheck(itemQ, 1) = "1"
        MX.KeyTypeNm = itemQ

        itemQ += 1
        ' Bounds come from MinFstNowMonthQ and MaxFstNowMonthQ and are also shown in the row
        ' label.
        c1 = Format(MinFstNowMonthQ)
        c2 = Format(MaxFstNowMonthQ)
        MX.ItCheck(itemQ, 0) = c1
        MX.ItCheck(itemQ, 1) = c2
        MX.LineName(itemQ) = "家計簿データの１ﾌﾞﾛｯｸあたり読込み月数 (" & c1 & "～" & c2 & ")"
        dt(itemQ) = Format(IT.FstMonthQ)
        MX.ToolTip(itemQ) = "１度に読み込むデータの月数を選択します"
        MX.FstMonthQNm = itemQ
        '
        itemQ += 1
        c1 = Format(MinMaxOnDataQ)
        c2 = Format(MaxMaxOnDataQ)
        MX.ItCheck(itemQ, 0) = c1
        MX.ItCheck(itemQ, 1) = c2
        MX.LineName(itemQ) = "１ﾌﾞﾛｯｸあたりの最大入力可能数 (" & c1 & "～" & c2 & ")"
        dt(itemQ) = Format(IT.MaxOnDataQ)
        MX.ToolTip(itemQ) = "１度の読み込みで画面入力できる最大のデータ数を入力します"
        MX.MaxOnDataQNm = itemQ

        itemQ += 1
        MX.ItCheck(itemQ, 0) = "0"
        ' Tax rate bounds 0 to 30, enforced by CheckIniDataAll when the form is confirmed.
        MX.ItCheck(itemQ, 1) = "30"
        MX.LineName(itemQ) = "消費税の税率設定 　( ％ )"
        dt(itemQ) = Format(IT.TaxRatio)
        MX.ToolTip(itemQ) = "消費税の税率を入力します"
        MX.TaxRatioNm = itemQ

        itemQ += 1
        MX.ItCheck(itemQ, 0) = "0"
        MX.ItCheck(itemQ, 1) = "2"
        MX.LineName(itemQ) = "消費税の端数計算タイプ"
        dt(itemQ) = Format(IT.TaxCalcType)
        MX.ToolTip(itemQ) = "消費税の端数の計算方法を選択します"
        MX.TaxCalcTypeNm = itemQ
        '
        MX.DataQ = itemQ + 1
        ' At this point itemQ is 17, so DataQ is 18 rows (0-17); SetIniData and GetIniData loop
        ' over exactly these rows.
        MX.MaxDataQ = MX.DataQ
        ' Row count per page comes from IsMin with 12 and DataQ.
        MX.DspLinQ = IsMin(wQ, MX.DataQ)   ' １フォーム中の表示行数
        '
    End Sub

    ''' <summary>
    ''' Copies the edited dt strings back into IT through the row indices from InitDefine2; fields
    ''' without a row are left as they were.
    ''' </summary>
    Private Sub InitSet(ByRef IT As InitStrct, ByRef dt() As String)
        '
        IT.FstMonthQ = Val(dt(MX.FstMonthQNm))
        IT.MaxOnDataQ = Val(dt(MX.MaxOnDataQNm))
        IT.IoDspSize = Val(dt(MX.IoDspSizeNm))
        IT.IoItWidthInitF = Val(dt(MX.IoItWidthInitFNm))
        IT.MxItWidthInitF = Val(dt(MX.MxItWidthInitFNm))
        '
        IT.FormColorType = Val(dt(MX.FormColorTypeNm))
        IT.FormBgImageF = Val(dt(MX.FormBgImageFNm))
        ' The path is copied as text, without Val.
        IT.FormBgImageFile = dt(MX.FormBgImageFileNm)
        IT.BtnBackOffF = Val(dt(MX.BtnBackOffFNm))
        IT.OnePtHelpF = Val(dt(MX.OnePtHelpFNm))
        IT.FkeySelF = Val(dt(MX.FkeySelFNm))
        '
        IT.TaxRatio = Val(dt(MX.TaxRatioNm))
        IT.TaxCalcType = Val(dt(MX.TaxCalcTypeNm))
        IT.ItemWdspF = Val(dt(MX.ItemWdspFNm))
        IT.MxItSelF = Val(dt(MX.MxItSelFNm))
        IT.TbLearnF = Val(dt(MX.TbLearnFNm))
        IT.AccLinkF = Val(dt(MX.AccLinkFNm))
        IT.KeyType = Val(dt(MX.KeyTypeNm))
        Return
    End Sub

    ''' <summary>
    ''' Sets the starting values used when the settings file has no lines. nam, the paper sizes,
    ''' PrinterName, the width arrays and the form positions are not set, so they keep whatever IT
    ''' already held.
    ''' </summary>
    Public Sub InitDefault(ByRef IT As InitStrct)
        '
        Dim i As Short

        IT.Wstat = 0
        IT.WstatTotal = 0
        IT.WstatDiary = 0
        IT.MainZoomRatio = 1.0
        IT.FstMonthQ = 6
        IT.MaxOnDataQ = 500
        IT.IoDspSize = 0
        IT.IoItWidthInitF = 0   '   各画面の項目出力幅の初期化
        IT.MxItWidthInitF = 0
        IT.TermEndDay = 31
        IT.TaxRatio = 5
        IT.TaxCalcType = 0
        IT.ItemWdspF = 1
        IT.MxItSelF = 1
        IT.BackUpPath = ""
        IT.TbLearnF = 0
        IT.IoDspSize = 0
        IT.FormColorType = 0  'ノーマル
        IT.FormBgImageF = 1
        ' Default background image file, taken from DfltBgImageFile.
        IT.FormBgImageFile = DfltBgImageFile
        IT.BtnBackOffF = 1
        IT.OnePtHelpF = 1
        IT.FkeySelF = 0
        IT.KeyType = 0
        '
        IT.PrElvaraTitle = "家計簿"
        IT.PrTotalTitle = "家計簿(集計)"
        IT.PrUsrName = ""
        IT.PrBaseX = 4
        IT.PrBaseY = 2
        IT.PrTotalBaseX = 5
        IT.PrTotalBaseY = 0
        IT.PrSheet = 1
        IT.AccLinkF = 1

        ' Writes indexes 0 to MaxAcc - 1, so Initialize must already have allocated both title
        ' arrays.
        For i = 1 To MaxAcc
            IT.PrElvaraTitleAcc(i - 1) = ""
            IT.PrTotalTitleAcc(i - 1) = ""
        Next


    End Sub

    Public Sub ChangeIniTabPage(ByVal flag As Short)
        Dim IniFm As frmIni = mdlMain.frmIni
        Dim TB As TabControl
        '
        TB = IniFm.tabIni
        TB = Nothing
    End Sub
End Module
