' Runs entry of a household ledger of dated income and expense rows in frmMain's DataGrid. It lays
' out the columns, loads a block of consecutive months from per-year binary record files into the
' shared ELVARA array and the grid, checks each cell edit, keeps the running balance column, and
' writes the block back. InDtFormSet must run before InDataStart. CheckInData handles each edited
' cell. ElvaraNowSave, ChangeElvara and InDataEnd save through GetAllInData and ElvaraWrite.
' NowDtQ counts the data rows and InDtChngF marks unsaved edits. ElvaraInf keeps, per year and
' month, the file region size (MaxRec) and record count (DataQ).
Option Explicit On
Imports Velrodex.mdlMain
Imports BaseLib205.BaseLib205
Imports System.Windows
Imports System.Windows.Controls

Module mdlIndt
    ''' <summary>
    ''' Describes the grid layout that InDtDefine fills. ItSpc holds the input width of each data
    ''' column, ItName the column headers (including the two extra columns), ItKflg the input-kind
    ''' flag returned by GetIMEdtin, and LineName the row labels.
    ''' </summary>
    Structure DtInStrct
        Dim DataName As String
        Dim MaxDataQ As Short
        Dim DataQ As Short
        Dim DspLinQ As Short
        Dim ItemQ As Short
        Dim ItSpc() As Short
        Dim ItName() As String
        Dim LineName() As String
        Dim ItKflg() As Short
        Dim ItCheck(,) As String
        Dim MainKey As Short
        Dim SortF As Short
        Dim DelChr As String
        Dim SortKey1 As Short
        Dim SortKey2 As Short
    End Structure

    Public InBoxOnlyF As Boolean

    'データ表示位置フラグ
    ' 1:表示ブロック前　2：ブロック手前(まで)
    '-1:表示ブロック後　-2：ブロック後(まで)
    Public DataPosF As Short

    Public Const DspLinQ As Short = 20

    Public IndtNm As Short
    Public Const ElvaraItemQ As Short = 9

    ''' <summary>
    ''' One-based column numbers of a ledger row. Grid column indexes come from Grid205.DG_GetColNm.
    ''' Numbers 10 and 11 sit in the two extra columns counted by NvColQ, beyond the nine data
    ''' columns of ElvaraItemQ.
    ''' </summary>
    Public Const YearNm As Short = 1
    Public Const MonthNm As Short = 2
    Public Const DayNm As Short = 3
    Public Const ItemNm As Short = 4
    Public Const BrkDnNm As Short = 5
    Public Const ShopNm As Short = 6
    Public Const InMoneyNm As Short = 7
    Public Const OutMoneyNm As Short = 8
    Public Const BlncNm As Short = 9
    Public Const AccFlagNm As Short = 10
    Public Const AccLinkNm As Short = 11

    ''' <summary>
    ''' Number of grid columns after the nine data columns. Every per-column array in InDtInit is
    ''' sized ItemQ + NvColQ, so 11 entries.
    ''' </summary>
    Public Const NvColQ As Short = 2
    '
    Public Const ToGrid As Short = 0
    Public Const ToEdit As Short = 1

    ''' <summary>
    ''' Mode flags for CnvMoney. MoneySp + 2 (11 characters) is the width that ToMoney0 right-aligns
    ''' balances to.
    ''' </summary>
    Public Const ToMoney As Short = 0
    Public Const FromMoney As Short = 1
    Public Const ToMoney0 As Short = 2
    Public Const MoneySp As Short = 9

    ''' <summary>
    ''' Layout of the entry grid, filled by InDtDefine. DataQ is copied from NowDtQ whenever a block
    ''' is loaded.
    ''' </summary>
    Private MX As DtInStrct
    ''' <summary>
    ''' First registered date as yyyyMMdd digits. Check1 compares its first 4 and 6 characters and
    ''' its whole value with entered dates. With "20240401", a year of 23 or a month of 2024/03 is
    ''' rejected as DateOldErr.
    ''' </summary>
    Private BaseDate As String
    Private BaseBlnc As Integer

    Private Const CRtoXY As Short = 0
    Private Const XYtoCR As Short = 1

    ''' <summary>
    ''' Spare rows after MaxDataQ. InDtDefine labels them "*", and InDtInit creates the grid with
    ''' MaxDataQ + 5 rows.
    ''' </summary>
    Private Const DummyDataQ As Short = 5

    ''' <summary>
    ''' Unsaved-edit flag. Edits accepted by CheckInData or Check1 set it, and a successful
    ''' ElvaraWrite clears it. ElvaraNowSave and InDataEnd write only while it is set.
    ''' </summary>
    Public InDtChngF As Boolean

    Private Font205 As FontStrct
    Private Color205 As ColorStrct

    ''' <summary>
    ''' Codes returned by Check1. Codes 1 to 4 index the message array in CheckInData. Code 6
    ''' (DemoDateErr) matches Msg(6). BlncCancel and BlncChange are not messages; CheckInData maps
    ''' them to results -1 and 3.
    ''' </summary>
    Private Const InDtErr As Short = 1
    Private Const DateErr As Short = 2
    Private Const DateOldErr As Short = 3
    Private Const MoneyErr As Short = 4
    Private Const OverErr As Short = 5
    Private Const DemoDateErr As Short = 6
    Private Const BlncCancel As Short = -1
    Private Const BlncChange As Short = 7

    Private Const DateDlmtY As String = "．"
    Private Const DateDlmtM As String = "．"
    Private Const DateDlmtD As String = " "

    Public OnScrollFlag As Boolean = False

    ''' <summary>
    ''' SetFont and SetColor only store the structures. SetCtrlFont and SetCtrlColor replace them
    ''' with the library defaults when they were never initialized.
    ''' </summary>
    Public Sub SetFont(ByVal FT As FontStrct)
        Font205 = FT
    End Sub
    Public Sub SetColor(ByVal CS As ColorStrct)
        Color205 = CS
    End Sub

    '*****入・出金入力開始ルーチン
    Public Function InDataStart(ByRef ElvaraInf As ElvaraInfStrct) As Short
        ' Starts an entry session and returns -1 if the user cancels a prompt, otherwise 0. With
        ' data already loaded, BaseDate comes from the first registered date. With no data, the
        ' user gives a start date and an opening balance, which become a single unsaved row.
        ' Either way the status-bar dates and grid are then refreshed from ELVARA(0 .. NowDtQ -
        ' 1).
        Dim JJ As Short
        Dim InDate As String = ""
        Dim BeforeMonth As Short
        Dim Blnc As Integer
        Dim Grid As DataGrid

        InDtChngF = False
        If NowDtQ <> 0 Then
            ' For example 2023, 4, 1 gives "20230401", the yyyyMMdd form Check1 expects.
            BaseDate = Format(ElvaraInf.FstYear, "0000") & Format(ElvaraInf.FstMonth, "00") & Format(ElvaraInf.FstDay, "00")
        Else
            Beep()
            ' The dialog is seeded in yyyy/MM/dd form, and the Left/Mid/Right parsing below relies
            ' on that form: "2024/03/15" gives 2024, 3 and 15.
            If frmDin.DateInYMD("開始する日付を入力してください。", Format(Today(), "yyyy/MM/dd"), InDate) < 0 Then Return -1
            Do
                ' A result of -1 ends the session. Any other value outside 0 .. MaxMoney shows an
                ' error and asks again, so the loop only leaves with a valid balance.
                Blnc = frmNumBd.NumBdInput("初期残高を入力して[Enter]", -1, -1, -1, -1)
                If Blnc = -1 Then Return -1
                If Blnc < 0 Or Blnc > MaxMoney Then
                    frmMsg.MsgOK("入力内容が異常です", "初期残高入力", Nothing, 0, 0)
                Else
                    Exit Do
                End If
            Loop

            ' Marks the new opening row as unsaved so that InDataEnd or ElvaraNowSave writes it.
            ' Nothing has been written to disk yet.
            InDtChngF = True
            ' The new ledger starts with exactly one record named "初期残高" (initial balance), which
            ' holds the opening balance and no amounts.
            ReDim ELVARA(0)
            ElvaraClr(ELVARA(0))
            With ELVARA(0)
                .year = Val(Left(InDate, 4))
                .Month = Val(Mid(InDate, 6, 2))
                .day = Val(Right(InDate, 2))
                .Item = "初期残高"
                .BrkDn = ""
                .ShopName = ""
                .Blnc = Blnc
            End With
            NowDtQ = 1
            BaseDate = DateConv(InDate, "")
            BaseBlnc = Blnc
        End If
        RegDateOn()
        ' The displayed range runs from the first to the last loaded row, so ELVARA must already
        ' hold NowDtQ entries, with NowDtQ at least 1 on both branches.
        DspDateSet(ELVARA(0).year, ELVARA(0).Month, ELVARA(0).day, ELVARA(NowDtQ - 1).year, ELVARA(NowDtQ - 1).Month, ELVARA(NowDtQ - 1).day)
        DspDateOn()
        With frmMain
            Grid = .dGrid
            MX.DataQ = NowDtQ
            InBoxOnlyF = True
            ' The grid is hidden while SetGridData builds a new DataTable with every row, then
            ' shown again.
            Grid.Visibility = Visibility.Hidden
            Call SetGridData(NowDtQ, ELVARA, True)
            Grid.Visibility = Visibility.Visible
            ' NonScrlF is raised around the move to the entry line. DoEvents lets pending window
            ' messages run before RetNewLine is called.
            .NonScrlF = True
            System.Windows.Forms.Application.DoEvents()
            Call .RetNewLine(Grid)
            .NonScrlF = False

            ' Places the row-number header label from the grid's border and header sizes, then
            ' shows it as "No.".
            Grid205.DG_SetControl(Grid, .lblRowNm, Grid.BorderThickness.Left, Grid.BorderThickness.Top, Grid.RowHeaderWidth, Grid.ColumnHeaderHeight)
            .lblRowNm.Visibility = Visibility.Visible
            .lblRowNm.Content = "No."

            .ToolBtnOnOff(True, -1)
            .MenuBtnOnOff(True, -1)
            Beep()
        End With
        Grid = Nothing

        InDataStart = 0

    End Function

    ''' <summary>
    ''' Ends an entry session. It first saves changed column widths to the settings file. If
    ''' frmMain.MenuSel is -1 it returns -1 without writing data. Otherwise it writes the grid's
    ''' rows when InDtChngF is set and returns -1 only if that write fails.
    ''' </summary>
    Public Function InDataEnd(ByRef ElvaraInf As ElvaraInfStrct) As Short
        Dim ReadQ As Short
        Dim JJ As Short
        Dim II, WW As Integer

        ' This Do ... Loop While False runs once; it only lets Exit Function leave from the
        ' middle.
        Do
            ' Column widths are compared only while IT.IoItWidthInitF is 0. The first ten grid
            ' columns are checked, and any width that differs is stored and triggers one
            ' InitWrite.
            If IT.IoItWidthInitF = 0 Then
                Dim Grid As DataGrid = frmMain.dGrid
                Dim chngF As Short

                For II = 0 To 9
                    WW = Grid.Columns.Item(II).Width.Value
                    If WW <> IT.IoItWidth(II) Then
                        IT.IoItWidth(II) = WW
                        chngF = 1
                    End If
                Next II
                Grid = Nothing
                If chngF Then Call InitWrite(InitFile, IT)
            End If

            ' This check comes before the data write, so a MenuSel of -1 returns -1 even when
            ' unsaved edits exist.
            If frmMain.MenuSel = -1 Then
                InDataEnd = -1
                Exit Function
            End If

            If NowDtQ > 0 And InDtChngF Then
                ReadQ = NowDtQ
                ' A wait message is shown only for blocks of more than 300 rows and is removed
                ' after the write.
                If ReadQ > 300 Then frmMsg.MsgOn("データ書込中、しばらくお待ち下さい", MX.DataName)
                ' Rebuilds ELVARA from the grid. NowDtQ is cut back to the last row with an income
                ' or expense amount.
                Call GetAllInData(NowDtQ, ELVARA)
                ' When no row has an amount, one row is still written, so a block holding only the
                ' opening-balance row keeps it.
                If NowDtQ = 0 Then NowDtQ = 1
                JJ = ElvaraWrite(ElvaraInf, NowDtQ, ELVARA)
                If ReadQ > 300 Then frmMsg.MsgOff()
                ' A nonzero result is a failed write. InDtChngF stays set so the data can be saved
                ' again later.
                If JJ Then
                    InDataEnd = -1
                    Exit Function
                End If

                InDtChngF = False
                ' After a successful write the linked-account copy of ElvaraInf is refreshed.
                ' AccLinkPrcs then runs only when AccLinkOnFlag is set.
                AccLink.ElvaraInf(AccNm) = ElvaraInf
                ' 勘定項目連動チェック
                If AccLinkOnFlag Then
                    JJ = AccLinkPrcs(NowDtQ, ELVARA)
                End If
            End If

            InDataEnd = 0
        Loop While False
    End Function

    ''' <summary>
    ''' Uses the default font when none was set, initializes it if it is still empty, and applies
    ''' FontM to the window, the grid and the edit box.
    ''' </summary>
    Private Sub SetCtrlFont()
        With frmMain
            With .dGrid
                If Font205.InitializedFlag = False Then
                    Font205 = Font205Default
                End If
                If Font205.InitializedFlag = False Then
                    Font205.Initialize()
                End If
                SetFontWPF(frmMain, Font205.FontM)
                SetFontWPF(frmMain.dGrid, Font205.FontM)
                SetFontWPF(frmMain.txtEdit, Font205.FontM)

            End With
        End With
    End Sub
    ''' <summary>
    ''' Makes sure Color205 holds an initialized value. It falls back to Color205Default and then to
    ''' Initialize.
    ''' </summary>
    Private Sub SetCtrlColor()
        If Color205.InitializedFlag = False Then
            Color205 = Color205Default
        End If
        With frmMain
            If Color205.InitializedFlag = False Then Color205.Initialize()
        End With

    End Sub
    ''' <summary>
    ''' Must run before InDataStart: InDtDefine fills MX, and InDtInit builds the grid columns from
    ''' it.
    ''' </summary>
    Public Sub InDtFormSet(ByVal MaxDataQ As Short)

        InDtDefine(MX, MaxDataQ)
        Call InDtInit()

    End Sub

    ''' <summary>
    ''' Builds the grid columns from MX. It picks column widths, sets left or right text alignment,
    ''' marks all columns editable, and creates MaxDataQ + DummyDataQ rows. The grid stays hidden
    ''' and NonScrlF stays raised while the matrix is set up.
    ''' </summary>
    Private Sub InDtInit()
        Dim LL, JJ, JJW, LW As Integer
        Dim DS As Style()
        Dim AL1() As HorizontalAlignment
        Dim CharText() As String
        Dim ColumnWidthList() As Integer
        Dim II As Short
        Dim FontStyle As System.Windows.FontStyle
        Dim bDataGridButtonColumn(5) As Button
        Dim EdtinF() As Boolean
        Dim Grid As DataGrid

        With frmMain
            Grid = .dGrid
            .dGrid.Visibility = Visibility.Hidden

            Call SetCtrlFont()
            Call GetStringSize(frmMain, "A", .FontFamily, CInt(.FontSize), JJ, JJW, FontStyle)
            With Grid

                frmMain.NonScrlF = True

                Grid205.DG_InitialSet(Grid, 0, NvColQ, 0)
                Dim CharTextF As Boolean = False
                ' Widths are measured from header text when saved widths were never initialized or
                ' any saved width is below 2. Otherwise the saved IT.IoItWidth values are used as
                ' they are.
                If IT.IoItWidthInitF > 0 Then
                    CharTextF = True
                Else
                    For II = 0 To MX.ItemQ - 1
                        If IT.IoItWidth(II) < 2 Then
                            CharTextF = True
                            Exit For
                        End If
                    Next II
                End If

                'ＭＸのグリッド数と上記Controlの数(NvColQ)が一致しないとエラー

                ColumnWidthList = New Integer(MX.ItemQ - 1 + NvColQ) {}
                DS = New Style(MX.ItemQ - 1 + NvColQ) {}
                CharText = New String(MX.ItemQ - 1 + NvColQ) {}
                AL1 = New HorizontalAlignment(MX.ItemQ - 1 + NvColQ) {}
                EdtinF = New Boolean(MX.ItemQ - 1 + NvColQ) {}
                For II = 0 To MX.ItemQ - 1
                    If CharTextF Then
                        ' Measured width is header text width plus 5, and the balance column gets
                        ' 5 more. A header 60 wide gives 65, or 70 for the balance column.
                        Call GetStringSize(Grid, MX.ItName(II), .FontFamily, CInt(.FontSize), LL, LW, FontStyle)
                        ColumnWidthList(II) = LW + 5
                        If II = Grid205.DG_GetColNm(BlncNm) Then ColumnWidthList(II) += 5
                    Else
                        ColumnWidthList(II) = IT.IoItWidth(II)
                    End If

                    ' Columns before DG_FixedLeftCols get no style entry, so their DS slot stays
                    ' Nothing.
                    If II < Grid205.DG_FixedLeftCols Then
                    Else
                        ' Columns after DayNm and before InMoneyNm (item, note, shop) are
                        ' left-aligned; all other data columns are right-aligned.
                        If II > Grid205.DG_GetColNm(DayNm) And II < Grid205.DG_GetColNm(InMoneyNm) Then
                            DS(II) = CType(frmMain.Resources("TextLeftStyle"), Style)
                        Else
                            DS(II) = CType(frmMain.Resources("TextRightStyle"), Style)
                        End If
                    End If

                    EdtinF(II) = True
                Next II

                ' The two extra columns get width -1 and are marked editable like the data
                ' columns.
                .MinColumnWidth = 0
                ColumnWidthList(MX.ItemQ) = -1
                ColumnWidthList(MX.ItemQ + 1) = -1
                EdtinF(MX.ItemQ) = True
                EdtinF(MX.ItemQ + 1) = True
                ' The grid gets MaxDataQ + DummyDataQ rows and ItemQ + NvColQ columns, with
                ' MX.ItName as the headers.
                Grid205.DG_MatrixSet( _
                Grid, MX.MaxDataQ + DummyDataQ, MX.ItemQ + NvColQ, MX.ItName, 0, ColumnWidthList, DS, 25, 31, EdtinF)

                .SelectionMode = DataGridSelectionMode.Single
                .Visibility = Visibility.Visible
            End With

            .NonScrlF = False

            ' The edit box is reset to default size, has no border and starts hidden.
            With .txtEdit
                SetDefaultTextBox(frmMain.txtEdit, 0, 0, -2, -2)

                .BorderThickness = New System.Windows.Thickness(0)
                .Visibility = Visibility.Hidden
            End With
            With .lblRowNm
                .Visibility = Visibility.Hidden
            End With

            Call SetCtrlColor()
        End With
        Grid = Nothing
    End Sub
    ''' <summary>
    ''' Copies one record into a table row using the display forms that GetInData reverses. The year
    ''' becomes two digits (2024 gives "24"), and month and day are right-aligned in two characters.
    ''' Text is right-trimmed. A zero AccFlag or AccLink gives an empty cell.
    ''' </summary>
    Private Sub SetInData(ByRef DR As DataRow, ByVal ELVARA As ElvaraStrct)

        DR.Item(0) = Format(ELVARA.year Mod 100, "00")
        DR.Item(1) = RightAsc(Format(ELVARA.Month), 2)
        DR.Item(2) = RightAsc(Format(ELVARA.day), 2)
        DR.Item(3) = RTrim(ELVARA.Item)
        DR.Item(4) = RTrim(ELVARA.BrkDn)
        DR.Item(5) = RTrim(ELVARA.ShopName)
        ' ToMoney uses "#,#", so a zero amount shows as an empty cell. The balance uses ToMoney0,
        ' which keeps "0".
        DR.Item(6) = CnvMoney(Format(ELVARA.InMoney), ToMoney)
        DR.Item(7) = CnvMoney(Format(ELVARA.OutMoney), ToMoney)
        DR.Item(8) = CnvMoney(Format(ELVARA.Blnc), ToMoney0)
        If ELVARA.AccFlag = 0 Then
            DR.Item(9) = ""
        Else
            DR.Item(9) = Format(ELVARA.AccFlag)
        End If
        If ELVARA.AccLink = 0 Then
            DR.Item(10) = ""
        Else
            DR.Item(10) = Format(ELVARA.AccLink)
        End If
    End Sub
    ''' <summary>
    ''' Puts DataQ records into the grid's table and blanks the remaining rows up to DG_MaxDataQ.
    ''' With InitFlag it creates and binds a new DataTable and adds every row. Without it, the
    ''' existing rows are overwritten, so that table must already hold DG_MaxDataQ rows.
    ''' </summary>
    Public Sub SetGridData(ByVal DataQ As Integer, ByVal aELVARA() As ElvaraStrct, Optional ByVal InitFlag As Boolean = False)
        Dim DR As DataRow
        Dim LL, LW As Integer

        If InitFlag Then
            Grid205.DG_Table = New DataTable

            Grid205.DG_SetBindItem(frmMain.dGrid, Grid205.DG_ItemQ, Grid205.DG_Table)

            For LL = 0 To Grid205.DG_MaxDataQ - 1
                DR = Grid205.DG_Table.NewRow()
                ' Rows past DataQ have every column set to "", which clears leftovers from a
                ' longer earlier block.
                If LL > DataQ - 1 Then
                    For LW = 0 To Grid205.DG_ItemQ - 1
                        DR(LW) = ""
                    Next
                Else
                    Call SetInData(DR, aELVARA(LL))
                End If
                Grid205.DG_Table.Rows.Add(DR)
            Next LL

        Else
            For LL = 0 To Grid205.DG_MaxDataQ - 1
                DR = Grid205.DG_Table.Rows(LL)
                If LL > DataQ - 1 Then
                    For LW = 0 To Grid205.DG_ItemQ - 1
                        DR(LW) = ""
                    Next
                Else
                    Call SetInData(DR, aELVARA(LL))
                End If
            Next LL
        End If

    End Sub

    ''' <summary>
    ''' Reads data row nm (1-based, mapped by DG_GetRowNm) back into a record, the reverse of
    ''' SetInData.
    ''' </summary>
    Private Sub GetInData(ByVal nm As Short, ByRef ELVARA As ElvaraStrct)
        Dim II As Short
        Dim Offset As Integer
        Dim wRow As DataRow

        ' Offset turns the 1-based column constants into table column indexes. If column 1 is at
        ' index 0, Offset is 1 and YearNm - Offset is 0.
        Offset = 1 - Grid205.DG_GetColNm(1)
        II = Grid205.DG_GetRowNm(nm)
        wRow = Grid205.DG_Table.Rows(II)

        ' Two-digit years are read as 2000 + value, so "24" gives 2024 and a blank cell gives
        ' 2000.
        ELVARA.year = Val(wRow(YearNm - Offset)) + 2000
        ELVARA.Month = Val(wRow(MonthNm - Offset))
        ELVARA.day = Val(wRow(DayNm - Offset))
        ELVARA.Item = wRow(ItemNm - Offset)
        ELVARA.BrkDn = wRow(BrkDnNm - Offset)
        ELVARA.ShopName = wRow(ShopNm - Offset)
        ' Val alone stops at the first comma ("1,234" gives 1), so amount cells pass through
        ' CnvMoney with FromMoney first.
        ELVARA.InMoney = Val(CnvMoney(wRow(InMoneyNm - Offset), FromMoney))
        ELVARA.OutMoney = Val(CnvMoney(wRow(OutMoneyNm - Offset), FromMoney))
        ELVARA.Blnc = Val(CnvMoney(wRow(BlncNm - Offset), FromMoney))
        ELVARA.AccFlag = Val(wRow(AccFlagNm - Offset))
        ELVARA.AccLink = Val(wRow(AccLinkNm - Offset))
    End Sub

    ''' <summary>
    ''' ReDim drops the old contents of ELVARA. DataQ becomes the last row with income or expense, or 0
    ''' if there is none; rows without an amount in the middle are kept.
    ''' </summary>
    Private Sub GetAllInData(ByRef DataQ As Short, ByRef ELVARA() As ElvaraStrct)
        Dim BB, DD, EndRec As Short

        ' ELVARA is resized to the incoming count. Data row BB goes to ELVARA(BB - 1).
        ReDim ELVARA(DataQ - 1)

        For BB = 1 To DataQ
            Call GetInData(BB, ELVARA(BB - 1))
        Next BB

        EndRec = 0
        ' Counts down from the end. With rows 4 and 5 having no income or expense, DataQ 5 becomes
        ' 3. A row that shows only a balance counts as empty.
        For DD = DataQ To 1 Step -1
            If ELVARA(DD - 1).InMoney > 0 Or ELVARA(DD - 1).OutMoney > 0 Then
                EndRec = DD
                Exit For
            End If
        Next DD
        DataQ = EndRec

    End Sub

#Region "入力チェック処理"

    ''' <summary>
    ''' Checks an edited cell and returns -1 to reject or cancel, 0 to accept, 1 after an error
    ''' message the user did not stop on, 2 after another block was loaded, and 3 after a balance
    ''' adjustment. Only existing data rows and the one row after them can be edited: with NowDtQ
    ''' 10, data row 11 is checked and row 12 returns -1.
    ''' </summary>
    Public Function CheckInData(ByRef dt As String, ByVal col As Integer, ByVal row As Integer) As Short
        Dim CC As Short

        Dim Grid As DataGrid = frmMain.dGrid
        Dim Msg(6) As String
        Dim ReReadF As Short
        Dim BtnNm() As String = {"再 入 力", "入力中止"}
        Dim KK, cx, cy As Short


        Msg(InDtErr) = "  入力内容が異常です。"
        Msg(DateErr) = "　　日付が異常です。　"
        Msg(DateOldErr) = "データ登録の開始日付より前の日付は入力できません。"
        ' The upper limit shown is nine 9s passed through ConvGenToCur.
        Msg(MoneyErr) = "金額が異常です。( 金額の範囲は 0～" & ConvGenToCur(New String("9"c, 9), ToMoney) & " )"
        ' Format(20S) gives "20", the same day limit Check1 applies in demo mode.
        Msg(6) = "試用モードでは" & Format(20S) & "日までしか入力できません。"

        cx = Grid205.DG_GetDataX(col)
        cy = Grid205.DG_GetDataY(row)
        If cy > NowDtQ + 1 Then
            CheckInData = -1
            Exit Function
        End If

        ' Check1 may rewrite dt into its normalized form and sets ReReadF when a block reload was
        ' asked for or cancelled.
        CC = Check1(Grid, dt, col, row, ReReadF)
        If CC = -1 Then
            CheckInData = -1
        ElseIf CC = BlncChange Then
            CheckInData = 3
            InDtChngF = True
        ElseIf CC = OverErr Then
            ElvaraReadOverErr()
            If cx > DayNm Then
                CheckInData = -1
            Else
                CheckInData = 0
            End If
        ElseIf CC > 0 Then
            ' Error codes 1 to 6 show the matching message with two buttons. A nonzero answer
            ' rejects the edit, and zero accepts it with the dirty flag set.
            KK = frmMsg.Msg205(2, BtnNm, Msg(CC), MX.DataName)
            If KK Then
                CheckInData = -1
            Else
                CheckInData = 1
                InDtChngF = True
            End If
        ElseIf ReReadF Then
            If ReReadF = -1 Then
                CheckInData = -1
            Else
                CheckInData = 2
                InDtChngF = True
            End If
        Else
            ' For a plain accepted edit, the data is marked changed only when the trimmed new text
            ' differs from the cell.
            If RTrim(Grid.Items.Item(row).Item(col)) <> RTrim(dt) Then InDtChngF = True
            CheckInData = 0
        End If
        Grid = Nothing
    End Function

    ''' <summary>
    ''' Checks one cell by its data column. It may normalize dt through ByRef, rewrite other cells
    ''' of the row, change NowDtQ or reload a block. It returns 0 or one of the error codes. ReReadF
    ''' is -1 for a cancelled or empty entry, 1 after a reload, and otherwise 0.
    ''' </summary>
    Private Function Check1(ByRef Grid As DataGrid, ByRef dt As String, ByVal col As Integer, ByVal row As Integer, ByRef ReReadF As Short) As Short
        ' BW keeps the year cell's earlier content of row BWRow between calls. A month entry on
        ' that row that causes a reload puts it back in the row before the other block is read.
        Static BW As String
        ' BWRow starts at -1, so the year cell is restored only after a year has been entered on
        ' the same row.
        Static BWRow As Integer = -1
        Dim DateS As String
        Dim iDd, AdjMoney As Integer
        Dim ReReadPos, MM, yyW As Short
        Dim BtnNm1() As String = {"は　い", "変更中止"}
        Dim KK As Short
        Dim YrW, MtW, DyW, BlncW, CalcW As String
        Dim cx, cy, EndRowX As Short
        Dim BackL As Short
        Dim FrontL As Short
        Dim BaseL As Short
        Dim NowL As Short
        Dim ColChngF As Boolean

        Check1 = 0
        cx = Grid205.DG_GetDataX(col)
        cy = Grid205.DG_GetDataY(row)
        ' Rows beyond IT.MaxOnDataQ are refused before any column check.
        If cy > IT.MaxOnDataQ Then
            Check1 = OverErr
            Exit Function
        End If

        ' Date and amount columns are converted to narrow (half-width) characters so Val can read
        ' full-width digits.
        Select Case cx
            Case YearNm, MonthNm, DayNm, InMoneyNm, OutMoneyNm, BlncNm
                dt = StrConv(dt, VbStrConv.Narrow)
        End Select

        Select Case cx
            Case YearNm
                ' Years are two digits from 0 to 80, that is 2000 to 2080, and must not be before
                ' the first registered year.
                If Val(dt) < 0 Or Val(dt) > 80 Then
                    Check1 = DateErr
                ElseIf Val(dt) + 2000 < Val(Left(BaseDate, 4)) Then
                    Check1 = DateOldErr
                End If
                ' CheckDateSort is consulted only while PreSortF is False. Check1 never sets it
                ' back, so one out-of-order date keeps it True.
                If Check1 = 0 And frmMain.PreSortF = False Then frmMain.PreSortF = CheckDateSort(Grid, dt, row, col)
                BW = Grid.Items.Item(row).Item(col) : BWRow = row
            Case MonthNm
                ' A valid month is joined with the year cell of the row. Year "24" and month 3
                ' give 202403, which is compared with the first six digits of BaseDate.
                If Val(dt) < 1 Or Val(dt) > 12 Then
                    Check1 = DateErr
                Else
                    YrW = Grid.Items.Item(row).Item(col - 1)
                    If (Val(YrW) + 2000) * 100 + Val(dt) < Val(Left(BaseDate, 6)) Then
                        Check1 = DateOldErr
                    End If
                End If
                If Check1 = 0 Then
                    ' CheckReReadDate returns -1 when the month is before the loaded block, 1 when
                    ' it is after it, and 0 when it is inside.
                    ReReadPos = CheckReReadDate(Val(YrW) + 2000, Val(dt))

                    ' When the block already reaches the last registered month, a later month is
                    ' new data and needs no reload. The user is asked only when it is more than
                    ' two months after the displayed end: with an end of 2024/05, 2024/08 asks and
                    ' 2024/07 does not.
                    If ReReadPos = 1 And Math.Abs(DataPosF) = 2 Then
                        ReReadF = 0
                        yyW = ElvaraInf.DspYear2
                        MM = ElvaraInf.DspMonth2
                        AddSubMonth(yyW, MM, 2)
                        If CmpYrMt(yyW, MM, Val(YrW) + 2000, Val(dt)) < 0 Then
                            KK = frmMsg.MsgYesNo("この年月のデータを入力しますか？", MX.DataName, Nothing, 0, 0, 0)
                            If KK Then
                                ReReadF = -1        'BtnCancel
                            End If
                        End If
                    Else
                        If ReReadPos <> 0 Then
                            KK = frmMsg.MsgYesNo("この年月のデータを入力しますか？", MX.DataName, Nothing, 0, 0, 0)
                            If KK Then
                                ReReadF = -1        'BtnCancel
                            Else
                                ReReadF = 0         'BtnOK
                                ' Loading an earlier block gives an extra warning. Typing there
                                ' corrects existing rows, and adding a new row there needs the
                                ' insert-line command.
                                If ReReadPos < 0 Then
                                    Dim SS As String = "この年月のデータのブロックを読み込みます。" & vbCrLf & _
                                    "その位置で(訂正でなくて)新規入力する場合は" & vbCrLf & _
                                    "[編集]の[現在行の前に１行挿入する]を使ってデータ入力してください。" & vbCrLf & vbCrLf & _
                                    "処理を続けますか？"
                                    KK = frmMsg.MsgYesNo(SS, MX.DataName, Nothing, 0, 0, 0)
                                    If KK Then ReReadF = -1      'BtnCancel
                                End If
                                If ReReadF = 0 Then
                                    ' The year cell is put back before ReReadIoData replaces the
                                    ' grid. A negative result cancels, and any other result is the
                                    ' grid row to scroll to.
                                    If BWRow = row Then Grid.Items.Item(row).Item(col - 1) = BW
                                    KK = frmMain.ReReadIoData(0, Val(YrW) + 2000, Val(dt))
                                    If KK < 0 Then
                                        ReReadF = -1
                                    Else
                                        Grid.ScrollIntoView(Grid.Items.Item(KK))
                                        ReReadF = 1         '再読込処理終了
                                    End If
                                End If
                            End If
                        Else
                            ReReadF = 0                                 '再読込必要なし
                        End If
                    End If
                    If ReReadF = 0 Then
                        If Check1 = 0 And frmMain.PreSortF = False Then frmMain.PreSortF = CheckDateSort(Grid, dt, row, col)
                    End If
                End If
            Case DayNm
                ' In demo mode any day above 20 is refused with code 6 before the range check.
                If mdlMain.DemoF And Val(dt) > 20 Then
                    Check1 = 6
                Else
                    If Val(dt) < 1 Or Val(dt) > 31 Then
                        ' An empty day on a row past the data cancels quietly through ReReadF,
                        ' with no error message.
                        If cy > NowDtQ And RTrim(dt) = "" Then
                            ReReadF = -1
                        Else
                            Check1 = DateErr
                        End If
                    Else
                        YrW = Grid.Items.Item(row).Item(col - 2)
                        MtW = Grid.Items.Item(row).Item(col - 1)
                        ' Builds yyyyMMdd from the row's year and month cells and the new day.
                        ' "24", "2" and "30" give 20240230, which CheckDate rejects.
                        iDd = (Val(YrW) + 2000) * 10000 + Val(MtW) * 100 + Val(dt)
                        DateS = DateConv(Format(iDd, "00000000"), "-")
                        If CheckDate(DateS) < 0 Then
                            Check1 = DateErr
                        ElseIf iDd < Val(BaseDate) Then
                            Check1 = DateOldErr
                        ElseIf cy <= NowDtQ Then
                            Call DspDateReOn(Val(YrW) + 2000, Val(MtW), Val(dt))
                        ElseIf cy > NowDtQ + 1 Then

                        End If
                        If Check1 = 0 And frmMain.PreSortF = False Then frmMain.PreSortF = CheckDateSort(Grid, dt, row, col)
                    End If
                End If
            Case InMoneyNm, OutMoneyNm
                Do
                    ColChngF = False
                    ' CalcMoney evaluates the entry as an expression. Its "-1" result on failure
                    ' is caught by the range check below.
                    CalcW = CalcMoney(dt)
                    If Trim(CalcW) <> "" And Not IsNumeric(CalcW) Then
                        Check1 = MoneyErr
                        Exit Do
                    End If
                    If Val(CalcW) < 0 Or Val(CalcW) > MaxMoney Then
                        Check1 = MoneyErr
                    ElseIf Val(CalcW) = 0 Then
                        dt = CalcW
                        If cy = NowDtQ + 1 Then
                        Else
                            Grid.Items.Item(row).Item(col) = CnvMoney(dt, ToMoney)
                            Call SetBlnc(Grid, row)
                            ColChngF = True
                        End If
                    Else
                        dt = CalcW
                        ' A nonzero amount on the row after the data adds that row to the data.
                        ' The row's date then widens the displayed range.
                        If cy = NowDtQ + 1 Then
                            NowDtQ += 1
                            ' BaseL steps back from the amount column to the year column, since
                            ' year, month and day are the first three columns. For InMoneyNm (7),
                            ' the year is at col - 6.
                            BaseL = cx - 1
                            YrW = Grid.Items.Item(row).Item(col - BaseL)       '年
                            MtW = Grid.Items.Item(row).Item(col - BaseL + 1)
                            DyW = Grid.Items.Item(row).Item(col - BaseL + 2)

                            Call DspDateReOn(Val(YrW) + 2000, Val(MtW), Val(DyW))
                        End If
                        ' Income and expense sit next to each other and exclude each other.
                        ' Entering one clears the other on the same row before the balances are
                        ' recomputed.
                        If cx = InMoneyNm Then
                            BackL = 1
                        Else
                            BackL = -1
                        End If
                        If Val(Grid.Items.Item(row).Item(col + BackL)) <> 0 Then
                            Grid.Items.Item(row).Item(col + BackL) = ""
                        End If
                        Grid.Items.Item(row).Item(col) = CnvMoney(dt, ToMoney)
                        Call SetBlnc(Grid, row)
                        ColChngF = True
                    End If
                Loop Until True
                If ColChngF Then
                    InDtChngF = True
                End If
            Case BlncNm                                         '残高欄入力の処理
                ' The shown balance is read back as a number so it can be compared with the typed
                ' one.
                BlncW = CnvMoney(Grid.Items.Item(row).Item(col), FromMoney)
                ' AdjMoney is the new balance minus the shown one. For example, shown 10,000 and
                ' entered 12,500 gives +2,500, which is booked as "unknown income" on a new row
                ' below with the same date.
                AdjMoney = Val(dt) - Val(BlncW)                         ' 修正しようとしている金額を計算
                If AdjMoney <> 0 Then                                   ' 修正金額がある場合残高調整処理を行う

                    Beep()
                    KK = frmMsg.Msg205(2, BtnNm1, "残高を変更(残高調整)しますか？", MX.DataName)
                    If KK Then          '残高変更しない
                        Check1 = BlncCancel
                    Else                '残高の変更（入金・出金を調整する項目登録）
                        YrW = Grid.Items.Item(row).Item(Grid205.DG_GetColNm(YearNm))
                        MtW = Grid.Items.Item(row).Item(Grid205.DG_GetColNm(MonthNm))
                        DyW = Grid.Items.Item(row).Item(Grid205.DG_GetColNm(DayNm))

                        ' When the block reaches the last month, the shift also moves the entry
                        ' row below the data.
                        If Math.Abs(DataPosF) = 2 Then
                            EndRowX = NowDtQ + 1
                        Else
                            EndRowX = NowDtQ
                        End If
                        ' Opens an empty row under the edited one. InsGridLine2 only increments
                        ' its local copy, EndRowX, so NowDtQ is raised separately on the next
                        ' line.
                        Call InsGridLine2(Grid, cy + 1, EndRowX)
                        NowDtQ += 1

                        ' The new row gets the target balance, the difference as income or
                        ' expense, the edited row's date, and "残高調整" (balance adjustment) as its
                        ' note.
                        Grid.Items.Item(row + 1).Item(col) = CnvMoney(dt, ToMoney0)
                        If AdjMoney > 0 Then
                            Grid.Items.Item(row + 1).Item(Grid205.DG_GetColNm(InMoneyNm)) = CnvMoney(Format(AdjMoney), ToMoney)
                            Grid.Items.Item(row + 1).Item(Grid205.DG_GetColNm(ItemNm)) = "不明な入金"
                        Else
                            Grid.Items.Item(row + 1).Item(Grid205.DG_GetColNm(OutMoneyNm)) = CnvMoney(Format(AdjMoney * -1), ToMoney)
                            Grid.Items.Item(row + 1).Item(Grid205.DG_GetColNm(ItemNm)) = "不明な出金"
                        End If
                        Grid.Items.Item(row + 1).Item(Grid205.DG_GetColNm(YearNm)) = YrW
                        Grid.Items.Item(row + 1).Item(Grid205.DG_GetColNm(MonthNm)) = MtW
                        Grid.Items.Item(row + 1).Item(Grid205.DG_GetColNm(DayNm)) = DyW
                        Grid.Items.Item(row + 1).Item(Grid205.DG_GetColNm(BrkDnNm)) = "残高調整"

                        ' Recomputing from the edited row leaves that row at its old balance, and
                        ' the new row below ends at the typed balance: 10,000 plus 2,500 income
                        ' gives 12,500.
                        Call SetBlnc(Grid, row)
                        ' The edited row keeps its old balance. The new row inserted below carries
                        ' the adjustment, and BlncChange (7) tells CheckInData (as result 3) that an
                        ' adjustment happened.
                        dt = BlncW
                        Check1 = BlncChange
                    End If
                End If
            Case Else
        End Select
        ' After a reload the grid holds a different block, so dt is not written to the edit box.
        ' Otherwise dt is cut to the column width in MX.ItSpc and shown there.
        If ReReadF = 1 Then
        Else
            dt = LeftAsc(dt, MX.ItSpc(col))
            frmMain.txtEdit.Text = dt
        End If
    End Function
    ''' <summary>
    ''' Returns True when the row's date, with the part being edited replaced by dt, is earlier than
    ''' the previous row's date or later than the next data row's date. A row with any empty date
    ''' part returns False.
    ''' </summary>
    Public Function CheckDateSort(ByRef Grid As DataGrid, ByVal dt As String, ByVal row As Integer, ByVal col As Integer) As Boolean
        Dim Year, Month, day As String
        Dim DateData As Integer
        Dim BeforeData As Integer
        Dim BaseCol As Integer = Grid205.DG_GetColNm(1)
        Dim WsortF As Boolean = False
        With Grid
            dt = RTrim(dt)
            Year = RTrim(.Items.Item(row).Item(BaseCol))
            Month = RTrim(.Items.Item(row).Item(BaseCol + 1))
            day = RTrim(.Items.Item(row).Item(BaseCol + 2))
            Select Case Grid205.DG_GetDataX(col)
                Case YearNm
                    Year = dt
                Case MonthNm
                    Month = dt
                Case DayNm
                    day = dt
            End Select
            If Year = "" Or Month = "" Or day = "" Then
                CheckDateSort = False
                Exit Function
            End If
            ' Dates are compared as yyyyMMdd numbers: "24", "3", "5" gives 20240305.
            DateData = (Val(Year) + 2000) * 10000 + Val(Month) * 100 + Val(day)
            ' The first grid row has nothing before it, so it is compared with 0 and never counts
            ' as early.
            If row = 0 Then
                BeforeData = 0
            Else
                Year = RTrim(.Items.Item(row - 1).Item(BaseCol))
                Month = RTrim(.Items.Item(row - 1).Item(BaseCol + 1))
                day = RTrim(.Items.Item(row - 1).Item(BaseCol + 2))
                BeforeData = (Val(Year) + 2000) * 10000 + Val(Month) * 100 + Val(day)
            End If
            If DateData < BeforeData Then
                CheckDateSort = True
                Exit Function
            End If

            ' The next row is checked only when this data row is before NowDtQ, so the last data
            ' row is compared with its predecessor alone.
            If Grid205.DG_GetDataY(row) < NowDtQ Then
                Year = RTrim(.Items.Item(row + 1).Item(BaseCol))
                Month = RTrim(.Items.Item(row + 1).Item(BaseCol + 1))
                day = RTrim(.Items.Item(row + 1).Item(BaseCol + 2))
                BeforeData = (Val(Year) + 2000) * 10000 + Val(Month) * 100 + Val(day)
                If DateData > BeforeData Then
                    CheckDateSort = True
                    Exit Function
                End If
            End If
        End With

    End Function
    Private Sub AddElvaraTemp(ByVal Grid As Control, ByVal GridNm As Short, ByVal x As Short)
        Dim BW, AW As String

    End Sub
    ''' <summary>
    ''' Places a year and month against the loaded block, which starts at NowYear/NowMonth and runs
    ''' NowMonthQ months. For a block of 2024/01 for 3 months, 2023/12 gives -1, 2024/02 gives 0,
    ''' and 2024/04 gives 1.
    ''' </summary>
    Private Function CheckReReadDate(ByVal year As Short, ByVal Month As Short) As Short
        Dim yrW, mtW As Short
        If CmpYrMt(year, Month, ElvaraInf.NowYear, ElvaraInf.NowMonth) = -1 Then
            Return -1
        End If

        yrW = ElvaraInf.NowYear : mtW = ElvaraInf.NowMonth
        AddSubMonth(yrW, mtW, ElvaraInf.NowMonthQ - 1)
        If CmpYrMt(year, Month, yrW, mtW) = 1 Then
            Return 1                    '次のブロックを読み込む
        End If

        Return 0
    End Function
#End Region

    ''' <summary>
    ''' Returns the input-kind flag set by InDtDefine for data column col: 3 for numeric columns and
    ''' 1 for text. row is not used.
    ''' </summary>
    Public Function GetIMEdtin(ByVal col As Short, ByVal row As Short) As Short
        With frmMain.dGrid
            GetIMEdtin = MX.ItKflg(col)
        End With

    End Function

    Private Function MxNm(ByVal col As Short, ByVal row As Short) As Integer

    End Function
    Private Function ConvCX(ByVal Nm As Short, ByVal flag As Short) As Short


    End Function
    Private Function ConvRY(ByVal Nm As Short, ByVal flag As Short) As Short


    End Function

    Private Sub MxSort(ByVal Grid As Control, ByVal DataQ As Short)

    End Sub


    ''' <summary>
    ''' Converts a record's date to its integral OLE Automation day number through
    ''' DateTime.ToOADate.
    ''' </summary>
    Private Function GetDateSN(ByVal ELVARA As ElvaraStrct) As Integer
        Dim DateW As DateTime

        DateW = New DateTime(ELVARA.year, ELVARA.Month, ELVARA.day)
        GetDateSN = DateW.ToOADate
    End Function

    '********************************************************************************
    '　機能:ファイル中の開始位置を指定ファイル中のデータ数より計算
    '　引数：月番号, データ数格納配列
    ' 戻値: レコード開始番号
    '*******************************************************************************
    Private Function GetStartRecNm(ByVal Mt As Short, ByVal RecSum() As Short) As Integer
        ' RecSum holds running totals of month region sizes. Month 1 starts at record 1, and month
        ' m starts one after the total of the months before it. With 50 records per month, March
        ' starts at 101.
        If Mt = 1 Then Return 1
        Return RecSum(Mt - 2) + 1
    End Function
    '********************************************************************************/
    ' 機能:読込みデータ最大数オーバーメッセージ表示
    ' 引数: なし
    ' 戻値: なし
    '*******************************************************************************/
    Private Sub ElvaraReadOverErr()

        ' Shows the block limits from IT (months per block and rows per block) when a load exceeds
        ' the row limit.
        Dim Msg1, Msg2, Msg3 As String

        Msg1 = "入出金データの読込み最大数をオーバーしました。" & vbCrLf & _
        "このシステムでは[1ﾌﾞﾛｯｸあたり読込み月数]＝" & _
        Format(IT.FstMonthQ) & vbCrLf & _
        "[1ﾌﾞﾛｯｸあたりの入力可能行数]＝" & Format(IT.MaxOnDataQ) & "に設定されています。"
        frmMsg.MsgOK(Msg1, "入出金データの読込みエラー", Nothing, 0, 0)

    End Sub

    '*******************************************************************************/
    '機能:指定レコードの内容をクリア
    '*******************************************************************************/
    Private Sub ClearMonthLatter(ByVal StartRec As Integer, ByVal LastRec As Integer, ByVal flnm As Integer)
        ' Fills the unused part of a month region. Records StartRec .. LastRec - 1 get the DelYear
        ' year, and LastRec gets DlmtYear, the region's end record. A month with 3 records, MaxRec
        ' 50 and start 1 clears records 4 to 49 and ends with record 50.
        Dim ELVARA1 As New ElvaraStrct
        Dim ELVARA2 As New ElvaraStrct
        Dim I As Integer

        InitialElvara(ELVARA1)
        InitialElvara(ELVARA2)

        ELVARA1.year = DelYear
        ELVARA2.year = DlmtYear
        For I = StartRec To LastRec - 1
            ElvaraBinaryWrite(flnm, I, ELVARA1)
        Next I
        ElvaraBinaryWrite(flnm, LastRec, ELVARA2)

    End Sub
    '*******************************************************************************/
    '機能:データファイル書込み
    '*******************************************************************************/
    ''''データ書込みの流れ
    'データチェック(日付が適切なものであること)
    '年を取り出す(二桁年度)　⇒　データファイルを開く
    'データ数の計算(直前の月のデータ数=>開始レコード番号＋１=>書込みレコード数)
    'データが書き込みレコード数に入る
    '(新しいデータ＞最後のデータ の場合)
    'データファイルへの書込み（必要あれば拡張書込み）
    'データ数情報に書込み年月・データ数を追記
    ' 戻値: レコード数/正常　-1/異常
    Private Function ElvaraWriteFileOpen(ByRef ElvaraInf As ElvaraInfStrct, ByVal year As Short, ByVal RecLen As Short, ByRef flnm As Integer) As Integer
        ' Opens a year's record file in binary mode and returns its record count. It returns -1
        ' without opening when FileCheck fails. The caller owns flnm and must close it.
        Dim RetCd As Short
        Dim FileName As String = GetIoFileName(year, ElvaraInf)

        If FileCheck(FileName) < 0 Then
            Return -1
        End If

        flnm = FreeFile()
        Return ElvaraBinaryOpen(FileName, flnm)
    End Function

    ''' <summary>
    ''' Opens the file on the given number and returns the count of whole records from LOF \
    ''' ElvaraRecLen. The file stays open for the caller.
    ''' </summary>
    Public Function ElvaraBinaryOpen(ByVal FileName As String, ByVal flnm As Integer) As Integer
        Dim RecQ As Integer
        FileOpen(flnm, FileName, OpenMode.Binary)

        RecQ = LOF(flnm) \ ElvaraRecLen

        Return RecQ
    End Function
    ''' <summary>
    ''' Each record takes 108 bytes at byte position (rec - 1) * 108 + 1, so record 3 starts at byte
    ''' 217. Fields are written in a fixed order and width (item 20, note 40, shop 30), and
    ''' ElvaraBinaryRead must read them back in exactly that order. AccFlag and AccLink are not part of
    ''' the record.
    ''' </summary>
    Public Sub ElvaraBinaryWrite(ByVal flnm As Integer, ByVal rec As Integer, ByRef dt As ElvaraStrct)
        Dim FilePos As Integer

        FilePos = (rec - 1) * ElvaraRecLen + 1
        FilePut(flnm, dt.year, FilePos)
        FilePut(flnm, dt.Month)
        FilePut(flnm, dt.day)
        FilePut(flnm, LeftAsc(dt.Item, ItemLen), -1, False)
        FilePut(flnm, LeftAsc(dt.BrkDn, BrkDnLen), -1, False)
        FilePut(flnm, LeftAsc(dt.ShopName, ShopLen), -1, False)
        FilePut(flnm, dt.InMoney)
        FilePut(flnm, dt.OutMoney)
        FilePut(flnm, dt.Blnc)

    End Sub

    ''' <summary>
    ''' Reads one 108-byte record in the layout ElvaraBinaryWrite uses. AccFlag and AccLink always come
    ''' back as 0 because the file does not hold them.
    ''' </summary>
    Public Sub ElvaraBinaryRead(ByVal flnm As Integer, ByVal rec As Integer, ByRef dt As ElvaraStrct)
        Dim FilePos As Integer

        FilePos = (rec - 1) * ElvaraRecLen + 1
        FileGet(flnm, dt.year, FilePos)
        FileGet(flnm, dt.Month)
        FileGet(flnm, dt.day)
        ' Seek gives the position after the three date fields, so the text fields can be read at
        ' explicit offsets.
        FilePos = Seek(flnm)

        ' FileGet reads as many characters as the target string already holds, so each text field
        ' is first filled with spaces to its stored width.
        dt.Item = New String(" "c, ItemLen)
        FileGet(flnm, dt.Item, FilePos, False)
        dt.Item = LeftAsc(dt.Item, ItemLen)
        FilePos += ItemLen
        dt.BrkDn = New String(" "c, BrkDnLen)
        FileGet(flnm, dt.BrkDn, FilePos, False)
        dt.BrkDn = LeftAsc(dt.BrkDn, BrkDnLen)
        FilePos += BrkDnLen
        dt.ShopName = New String(" "c, ShopLen)
        FileGet(flnm, dt.ShopName, FilePos, False)
        dt.ShopName = LeftAsc(dt.ShopName, ShopLen)
        FilePos += ShopLen
        FileGet(flnm, dt.InMoney, FilePos)
        FileGet(flnm, dt.OutMoney)
        FileGet(flnm, dt.Blnc)
        dt.AccFlag = 0
        dt.AccLink = 0

    End Sub

    '*******************************************************************************/
    '機能:NowYear・NowMonth から NowMonthQ か月分のデータを読み込む
    '     NowYear = NowMonth = 0 の時は最終データ月で終わるブロックを読み、開始年月を書き戻す
    '引数：情報, データ数, データ, 0=編集用(入力行を残して IT.MaxOnDataQ 件まで) 1=参照用
    '戻値: 0/正常　1/データ無し　-1/異常
    '*******************************************************************************/
    Public Function ElvaraRead(ByRef ElvaraInf As ElvaraInfStrct, ByRef DataQ As Short, ByRef ELVARA() As ElvaraStrct, ByVal flag As Short) As Short
        ' Loads a block of up to NowMonthQ months into ELVARA and stores the months actually read
        ' back into ElvaraInf. The first month is always taken. Later months stop the block once
        ' the running record total exceeds the cap. With NowYear 0, the block is counted backward
        ' from the last month.
        Dim yy, mm, II, QQ As Short
        Dim SumQ, MaxQ As Integer
        Dim DT As New List(Of ElvaraStrct)

        ' The editing mode (flag 0) caps the block at IT.MaxOnDataQ - 1 rows, leaving one free
        ' grid row for new entry. Reference reads have no cap.
        MaxQ = Integer.MaxValue
        If flag = 0 Then MaxQ = IT.MaxOnDataQ - 1
        With ElvaraInf
            If .NowYear = 0 Then
                ' 最終月から前へ、開始月まで (最初の１か月は件数にかかわらず読む)
                yy = .LstYear : mm = .LstMonth
                ' Counting backward with NowMonthQ 3, a cap of 99, and months 2024/03 = 40, 02 =
                ' 50, 01 = 30: the totals are 40 and then 90, and adding January gives 120, so the
                ' block is 2024/02 for 2 months.
                For II = 1 To .NowMonthQ
                    If CmpYrMt(yy, mm, .FstYear, .FstMonth) < 0 Then Exit For
                    SumQ += .IoInf(yy - .FstYear, mm - 1).DataQ
                    If II > 1 And SumQ > MaxQ Then Exit For
                    .NowYear = yy : .NowMonth = mm : QQ = II
                    AddSubMonth(yy, mm, -1)
                Next II
            Else
                ' A start before the first registered month is moved to that month.
                If CmpYrMt(.NowYear, .NowMonth, .FstYear, .FstMonth) < 0 Then .NowYear = .FstYear : .NowMonth = .FstMonth
                yy = .NowYear : mm = .NowMonth
                For II = 1 To .NowMonthQ
                    If CmpYrMt(yy, mm, .LstYear, .LstMonth) > 0 Then Exit For
                    SumQ += .IoInf(yy - .FstYear, mm - 1).DataQ
                    If II > 1 And SumQ > MaxQ Then Exit For
                    QQ = II
                    AddSubMonth(yy, mm, 1)
                Next II
            End If
            ' NowMonthQ becomes the months actually taken. This can be 0, which reads nothing and
            ' returns 1.
            .NowMonthQ = QQ

            yy = .NowYear : mm = .NowMonth
            For II = 1 To QQ
                If ElvaraMonthRead(ElvaraInf, yy, mm, DT) < 0 Then Return -1
                AddSubMonth(yy, mm, 1)
            Next II
        End With
        ' With no records the function returns 1 and leaves DataQ and ELVARA as they were.
        If DT.Count = 0 Then Return 1

        DataQ = DT.Count
        ELVARA = DT.ToArray()
        ' DataPosF is updated only for editing loads, because the grid's edit and delete logic
        ' reads it.
        If flag = 0 Then DataPosF = GetDataPos(ElvaraInf)
        Return 0
    End Function

    '*******************************************************************************/
    '機能:指定年月のデータ(IoInf の DataQ 件)をファイルから読み込みリストに追加
    '戻値: 0/正常　-1/異常
    '*******************************************************************************/
    Private Function ElvaraMonthRead(ByRef ElvaraInf As ElvaraInfStrct, ByVal year As Short, ByVal Mt As Short, ByVal DT As List(Of ElvaraStrct)) As Short
        ' Appends one month's DataQ records to DT, starting at the month's region in the year
        ' file. A month with no records returns at once without opening the file. A file error
        ' closes the file and returns -1.
        Dim RecSum(11) As Short
        Dim II, StartRec As Integer
        Dim flnm As Integer = 0
        Dim YrNm As Short = year - ElvaraInf.FstYear
        Dim W As New ElvaraStrct

        If ElvaraInf.IoInf(YrNm, Mt - 1).DataQ = 0 Then Return 0
        For II = 0 To 11
            RecSum(II) = ElvaraInf.IoInf(YrNm, II).MaxRec
            If II > 0 Then RecSum(II) += RecSum(II - 1)
        Next II
        StartRec = GetStartRecNm(Mt, RecSum)
        Try
            flnm = FreeFile()
            ElvaraBinaryOpen(GetIoFileName(year, ElvaraInf), flnm)
            For II = 0 To ElvaraInf.IoInf(YrNm, Mt - 1).DataQ - 1
                ElvaraBinaryRead(flnm, StartRec + II, W)
                DT.Add(W)
            Next II
            FileClose(flnm)
        Catch ex As System.Exception
            If flnm <> 0 Then FileClose(flnm)
            Return -1
        End Try
        Return 0
    End Function

    '*******************************************************************************/
    '機能:読込みブロックの各月と、その後の新しい月のデータを年別ファイルに書き込み、
    '     年月情報(IoInf, DataQ, AllDataQ, 開始・最終年月日, YearQ)と情報ファイルを更新
    '     読込みブロック外の月は、ファイルのデータに加えて書く。ブロックが最終月までの時は、その後の新しい月をブロックに加える
    '     その後、ブロックより後のレコードの残高を最終月まで書き直す(ElvaraBlncCarry)
    '引数：情報, データ数, データ
    '戻値: 0/正常　-1/異常(メッセージ表示済み)
    '*******************************************************************************/
    Public Function ElvaraWrite(ByRef ElvaraInf As ElvaraInfStrct, ByVal DataQ As Short, ByVal ELVARA() As ElvaraStrct) As Short
        ' A month is numbered year * 12 + month - 1, so 2024/03 is 24290. LS/LE keep the loaded
        ' block's range, while BS/BE widen to every month that holds a row with a month value.
        Dim MD(11) As List(Of ElvaraStrct)
        Dim RecSum(11) As Short
        Dim BS, BE, SS, LS, LE, OldLst As Integer
        Dim yy, mm, YrNm, WriteQ As Short
        Dim II, StartRec As Integer
        Dim flnm As Integer = 0
        Dim dt As ElvaraStrct

        With ElvaraInf
            ' 書き込む月の範囲(月通し番号＝年*12+月-1)：読込みブロックとデータの月
            BS = Integer.MaxValue : BE = -1
            If .NowYear > 0 Then BS = .NowYear * 12 + .NowMonth - 1 : BE = BS + .NowMonthQ - 1
            LS = BS : LE = BE
            OldLst = .LstYear * 12 + .LstMonth - 1
            For II = 0 To DataQ - 1
                If ELVARA(II).Month > 0 Then
                    SS = ELVARA(II).year * 12 + ELVARA(II).Month - 1
                    BS = Math.Min(BS, SS) : BE = Math.Max(BE, SS)
                End If
            Next II
            ' With no loaded block and no dated rows, nothing is written.
            If BE < 0 Then Return 0
            ' For an empty ledger, the first written year becomes the base year for every year
            ' index used below.
            If .YearQ = 0 Then .FstYear = BS \ 12

            Try
                For yy = BS \ 12 To BE \ 12
                    YrNm = yy - .FstYear
                    ' 読込みブロック内の月は新しいデータだけ、ブロック外の月はファイルのデータに加えて年ファイルを書き直す
                    For mm = 1 To 12
                        MD(mm - 1) = New List(Of ElvaraStrct)
                        SS = yy * 12 + mm - 1
                        ' Months outside the block keep their file records, and the new rows for
                        ' that month are added after them. Block months are rebuilt only from the
                        ' rows passed in.
                        If SS < LS Or SS > LE Then
                            If ElvaraMonthRead(ElvaraInf, yy, mm, MD(mm - 1)) < 0 Then Throw New System.IO.IOException()
                        End If
                    Next mm
                    For II = 0 To DataQ - 1
                        If ELVARA(II).year = yy And ELVARA(II).Month > 0 Then MD(ELVARA(II).Month - 1).Add(ELVARA(II))
                    Next II
                    ' 月の最大レコード数はデータ数＋終了行以上
                    For mm = 0 To 11
                        ' A month that would fill its region gets a bigger one: when the record
                        ' count reaches MaxRec, MaxRec becomes count + FstMaxRec. This keeps room
                        ' for the end record written by ClearMonthLatter.
                        If .IoInf(YrNm, mm).MaxRec = 0 Then .IoInf(YrNm, mm).MaxRec = FstMaxRec
                        If MD(mm).Count >= .IoInf(YrNm, mm).MaxRec Then .IoInf(YrNm, mm).MaxRec = MD(mm).Count + FstMaxRec
                        .IoInf(YrNm, mm).DataQ = MD(mm).Count
                        RecSum(mm) = .IoInf(YrNm, mm).MaxRec
                        If mm > 0 Then RecSum(mm) += RecSum(mm - 1)
                    Next mm

                    If ElvaraWriteFileOpen(ElvaraInf, yy, ElvaraRecLen, flnm) < 0 Then Throw New System.IO.IOException()
                    ' Region sizes can change, which moves later months, so every month of the
                    ' year is rewritten at its new start, and the rest of each region is cleared.
                    For mm = 1 To 12
                        StartRec = GetStartRecNm(mm, RecSum)
                        For II = 0 To MD(mm - 1).Count - 1
                            dt = MD(mm - 1)(II)
                            ElvaraBinaryWrite(flnm, StartRec + II, dt)
                        Next II
                        ClearMonthLatter(StartRec + MD(mm - 1).Count, StartRec + .IoInf(YrNm, mm - 1).MaxRec - 1, flnm)
                    Next mm
                    FileClose(flnm)
                    flnm = 0
                    ' ElvaraInfWrite takes a 1-based year index, hence YrNm + 1. Its failure
                    ' returns -1 after its own message.
                    If ElvaraInfWrite(ElvaraInf, YrNm + 1) Then Return -1
                Next yy

                ' 年別データ数・総数・開始/最終年月日を数え直す
                .AllDataQ = 0
                ' Years from FstYear through the later of the old last year and the last written
                ' year are recounted. This also updates FstMonth, LstYear and LstMonth.
                WriteQ = 0
                For yy = .FstYear To Math.Max(.LstYear, BE \ 12)
                    ElvaraInfSub(yy, WriteQ, ElvaraInf)
                Next yy
                If WriteQ > 0 Then
                    .YearQ = .LstYear - .FstYear + 1
                    MD(0) = New List(Of ElvaraStrct)
                    If ElvaraMonthRead(ElvaraInf, .FstYear, .FstMonth, MD(0)) < 0 Then Throw New System.IO.IOException()
                    ' The first and last days come from the first record of the first month and
                    ' the last record of the last month.
                    .FstDay = MD(0)(0).day
                    MD(0).Clear()
                    If ElvaraMonthRead(ElvaraInf, .LstYear, .LstMonth, MD(0)) < 0 Then Throw New System.IO.IOException()
                    .LstDay = MD(0)(MD(0).Count - 1).day
                End If
                ' ブロックより後(ブロックより前の月にも書いた時はその月から)の残高を最終月まで書き直す
                SS = LE + 1 : If BS < LS Then SS = BS
                If ElvaraBlncCarry(ElvaraInf, SS) < 0 Then Throw New System.IO.IOException()
            Catch ex As System.Exception
                If flnm <> 0 Then FileClose(flnm)
                frmMsg.MsgOK("入出金ﾃﾞｰﾀの書込みに失敗しました。", "入出金データの書込み", Nothing, 0, 0)
                Return -1
            End Try

            ' If no block was loaded, the block becomes the written months. If the block reached
            ' the old last month, it grows to include new later months: a block of 2024/01-03 plus
            ' rows in 2024/05 becomes 5 months.
            If LE < 0 Then LS = BS : LE = BE
            If LE >= OldLst Then LE = Math.Max(LE, BE)
            .NowYear = LS \ 12 : .NowMonth = LS Mod 12 + 1 : .NowMonthQ = LE - LS + 1
        End With
        ' ブロック外の月に書いた行は、ブロックを読み直してグリッドから外す
        If (BS < LS Or BE > LE) AndAlso ElvaraRead(ElvaraInf, NowDtQ, mdlMain.ELVARA, 0) = 0 Then
            MX.DataQ = NowDtQ
            SetGridData(NowDtQ, mdlMain.ELVARA)
        End If
        Return 0
    End Function

    '*******************************************************************************/
    '機能:月通し番号 SN(年*12+月-1)の月から最終月まで、年ファイルの順に各レコードの残高を
    '     前のレコードの残高＋入金－出金に書き直す(前にレコードの無い最初のレコードはその残高のまま)
    '戻値: 0/正常　-1/異常
    '*******************************************************************************/
    Private Function ElvaraBlncCarry(ByRef ElvaraInf As ElvaraInfStrct, ByVal SN As Integer) As Short
        ' Loads whole months into MD only to find the balance to carry forward. The main loop then
        ' reads and rewrites each record in place.
        Dim MD As New List(Of ElvaraStrct)
        Dim RecSum(11) As Short
        Dim yy, mm, YrNm As Short
        Dim II, StartRec, Blnc As Integer
        Dim BlncF As Boolean = False
        Dim flnm As Integer = 0
        Dim W As New ElvaraStrct

        With ElvaraInf
            ' 前の残高：SN より前でデータのある最後の月の最終レコード
            yy = (SN - 1) \ 12 : mm = (SN - 1) Mod 12 + 1
            ' Walks back from the month before SN to the first month, and takes the last record's
            ' balance of the first month found with data. If none is found, BlncF stays False.
            Do While CmpYrMt(yy, mm, .FstYear, .FstMonth) >= 0
                If .IoInf(yy - .FstYear, mm - 1).DataQ > 0 Then
                    If ElvaraMonthRead(ElvaraInf, yy, mm, MD) < 0 Then Return -1
                    Blnc = MD(MD.Count - 1).Blnc : BlncF = True
                    Exit Do
                End If
                AddSubMonth(yy, mm, -1)
            Loop
            Try
                ' Years with no records are skipped, and months before SN inside the first year
                ' are passed over.
                For yy = SN \ 12 To .LstYear
                    YrNm = yy - .FstYear
                    If .DataQ(YrNm) = 0 Then Continue For
                    For mm = 0 To 11
                        RecSum(mm) = .IoInf(YrNm, mm).MaxRec
                        If mm > 0 Then RecSum(mm) += RecSum(mm - 1)
                    Next mm
                    flnm = FreeFile()
                    ElvaraBinaryOpen(GetIoFileName(yy, ElvaraInf), flnm)
                    For mm = 1 To 12
                        If yy * 12 + mm - 1 < SN Then Continue For
                        StartRec = GetStartRecNm(mm, RecSum)
                        For II = StartRec To StartRec + .IoInf(YrNm, mm - 1).DataQ - 1
                            ElvaraBinaryRead(flnm, II, W)
                            ' Each balance is the previous one plus income minus expense: 10,000
                            ' followed by 2,000 income gives 12,000. Without a previous balance,
                            ' the first record keeps its own balance.
                            If BlncF Then Blnc += W.InMoney - W.OutMoney Else Blnc = W.Blnc : BlncF = True
                            W.Blnc = Blnc
                            ElvaraBinaryWrite(flnm, II, W)
                        Next II
                    Next mm
                    FileClose(flnm)
                    flnm = 0
                Next yy
            Catch ex As System.Exception
                If flnm <> 0 Then FileClose(flnm)
                Return -1
            End Try
        End With
        Return 0
    End Function

    Public Sub ElvaraConv(ByVal file As String, ByVal file2 As String)
    End Sub
    ''' <summary>
    ''' The data file name is IoHead, the four-digit year, then IoPrim.
    ''' </summary>
    Public Function GetIoFileName(ByVal year As Short, ByVal ElvaraInf As ElvaraInfStrct) As String
        Dim FileName As String

        FileName = ElvaraInf.IoHead & Format(year, "0000") & ElvaraInf.IoPrim

        Return FileName
    End Function

    ''' <summary>
    ''' Takes a 1-based year index: 1 gives FstYear.
    ''' </summary>
    Public Function GetIoFileName2(ByVal YrNm As Short, ByVal ElvaraInf As ElvaraInfStrct) As String
        Dim FileName As String

        FileName = ElvaraInf.IoHead & Format(ElvaraInf.FstYear - 1 + YrNm, "0000") & ElvaraInf.IoPrim

        Return FileName
    End Function
#Region "年別月別情報処理"
    ''' <summary>
    ''' Rebuilds ElvaraInf from the info files on disk. It finds the range of years from the file
    ''' names, reads each year's month table, and totals the counts. It then reads the first and
    ''' last months to set FstDay and LstDay. Returns 0, the first nonzero result of a failed step,
    ''' or 1 from ElvaraRead; only negative results show a message.
    ''' </summary>
    Public Function GetElvaraInf(ByRef ElvaraInf As ElvaraInfStrct) As Short
        Dim Rec, BB As Short
        Dim WriteQ As Short
        Dim ReadQ As Short
        Dim SS, WW As String
        Dim AA As Short
        Dim ELVARA() As ElvaraStrct = Nothing
        ElvaraInf.AllDataQ = 0
        ElvaraInf.YearQ = 0
        WriteQ = 0
        Dim MinYear As Short = 9999
        Dim MaxYear As Short = 0
        Dim RetCd As Short = 0

        With ElvaraInf
            ' Dir is called with the pattern once, then without arguments for each further match
            ' until it returns "".
            SS = Dir(.InfHead & "*" & .InfPrim)
            Do Until SS = ""
                WW = ClearPrimName(SS)
                ' Only names that are exactly ClearPrimName's result plus InfPrim count. Their
                ' last four characters before the extension are read as the year.
                If WW & .InfPrim = SS Then
                    BB = Val(Mid(WW, Len(WW) - 4 + 1, 4))
                    MinYear = IsMin(MinYear, BB)
                    MaxYear = IsMax(MaxYear, BB)
                End If
                SS = Dir()
            Loop
            ' The bounds stay at 9999 and 0 when no file matched, which means no registered data.
            If MinYear > 3000 Or MaxYear < 2000 Then        '登録データ無し

                GoTo K222
            End If
            .FstYear = MinYear
            ' Year indexes are 1-based from MinYear. A missing year file (result 1) adds nothing.
            For BB = MinYear To MaxYear
                AA = ElvaraInfRead(ElvaraInf, (BB - .FstYear) + 1)
                If AA = 0 Then Call ElvaraInfSub(BB, WriteQ, ElvaraInf)
                ' A year file that cannot be read fails the whole read; a missing one is skipped.
                If AA < 0 Then RetCd = AA
            Next BB
K222:

            Do
                If WriteQ > 0 Then      '年度データ有り
                    .YearQ = .LstYear - .FstYear + 1
                    .NowYear = .FstYear
                    .NowMonth = .FstMonth
                    .NowMonthQ = 1

                    ' Reading one month forward from the first month gives FstDay. Setting NowYear
                    ' to 0 then makes ElvaraRead take the last month, whose last record gives
                    ' LstDay.
                    AA = ElvaraRead(ElvaraInf, ReadQ, ELVARA, 1)
                    If AA Then
                        RetCd = AA
                        Exit Do
                    End If

                    .FstDay = ELVARA(0).day

                    .NowYear = 0
                    .NowMonth = 0
                    .NowMonthQ = 1
                    AA = ElvaraRead(ElvaraInf, ReadQ, ELVARA, 1)
                    If AA Then
                        RetCd = AA
                        Exit Do
                    End If

                    .LstDay = ELVARA(ReadQ - 1).day
                Else
                    .FstYear = 0
                    .FstMonth = 0
                    .FstDay = 0
                    .LstYear = 0
                    .LstMonth = 0
                    .LstDay = 0
                    .DspDay1 = 0
                    .DspDay2 = 0
                    .DspMonth1 = 0
                    .DspMonth2 = 0
                    .DspYear1 = 0
                    .DspYear2 = 0
                    For Rec = 1 To 12
                        .IoInf(0, Rec - 1).MaxRec = FstMaxRec
                        .IoInf(0, Rec - 1).DataQ = 0
                    Next Rec
                    .DataQ(0) = 0
                    .YearQ = 0

                End If
                Exit Do
            Loop
        End With
        If RetCd < 0 Then
            frmMsg.MsgOK("入出金ﾃﾞｰﾀの読込みに失敗しました。", "入出金データの読込み", Nothing, 0, 0)
        End If
        Return RetCd
    End Function

    Public Sub CreateElvaraInf(ByRef ElvaraInf As ElvaraInfStrct)

    End Sub

    Private Function ElvaraAllRead(ByVal file As String, ByVal YrNm As Short, ByRef IoInf() As IoInfStrct) As Short
    End Function

    '*******************************************************************************/
    '機能:指定年の入出金情報ファイルを読み込み、情報配列にその年月情報を格納
    '*******************************************************************************/
    Public Function ElvaraInfRead(ByRef ElvaraInf As ElvaraInfStrct, ByVal YrNm As Short) As Short
        ' Reads the month table of year index YrNm (1-based). Returns 0 after reading, 1 when the
        ' file does not exist, and -1 on an exception. It reads as many records as the file holds.
        Dim Readfile As String
        Dim IoInfW As New IoInfStrct
        Dim File1 As System.IO.FileInfo
        Dim RecLen As Short
        Dim Flnm As Short = 0
        Dim ReadQ As Short
        Dim II As Short
        Dim RetCd As Short

        Readfile = ElvaraInf.InfHead & Format(YrNm + ElvaraInf.FstYear - 1, "0000") & ElvaraInf.InfPrim

        Try
            File1 = New System.IO.FileInfo(Readfile)
            If File1.Exists Then            '該当情報ファイル有り

                ' The record length is the size of one month entry, so each record is one month of
                ' the table.
                RecLen = Len(ElvaraInf.IoInf(YrNm - 1, 0))
                Flnm = FreeFile()
                FileOpen(Flnm, Readfile, OpenMode.Random, , , RecLen)
                ReadQ = LOF(Flnm) \ RecLen

                For II = 1 To ReadQ
                    FileGet(Flnm, ElvaraInf.IoInf(YrNm - 1, II - 1), II)
                Next II
                FileClose(Flnm)
                RetCd = 0
            Else
                RetCd = 1
            End If
        Catch ex As System.Exception
            FileClose(Flnm)
            RetCd = -1
        End Try
        Return RetCd
    End Function

    '*******************************************************************************/
    '機能:入出金情報をファイルに書き込む
    '引数：情報ファイルDCB
    '戻り値：書込みエラーの場合は (-1)/正常終了の場合は (0)
    '*******************************************************************************/
    Public Function ElvaraInfWrite(ByRef ElvaraInf As ElvaraInfStrct, ByVal YrNm As Short) As Short
        ' Writes all 12 month entries of year index YrNm (1-based) as fixed-length records 1 to
        ' 12. On failure it shows a message and returns -1.
        Dim Nm As Short
        Dim YrWriteFile As String
        Dim Flnm As Integer = FreeFile()
        Dim RecLen As Short

        YrWriteFile = ElvaraInf.InfHead & Format(YrNm + ElvaraInf.FstYear - 1, "0000") & ElvaraInf.InfPrim
        RecLen = Len(ElvaraInf.IoInf(YrNm - 1, 0))

        Try
            FileOpen(Flnm, YrWriteFile, OpenMode.Random, , , RecLen)
            For Nm = 1 To 12
                FilePut(Flnm, ElvaraInf.IoInf(YrNm - 1, Nm - 1), Nm)
            Next Nm
            FileClose(Flnm)
            Return 0
        Catch oExcept As System.Exception
            FileClose(Flnm)
            Dim MsgS As String = "入出金情報ファイルの書込みに失敗しました。"

            frmMsg.MsgOK(MsgS, "入出金情報ファイルの書込み", Nothing, 0, 0)
            Return -1
        End Try

    End Function

    '*******************************************************************************/
    '機能:指定年の月別データ数から年データ数を求め総数に加える
    '     データのある最初の年は開始月、データのある年は最終年月を設定し WriteQ に数える
    '*******************************************************************************/
    Public Sub ElvaraInfSub(ByVal year As Short, ByRef WriteQ As Short, ByRef ElvaraInf As ElvaraInfStrct)
        ' The first month with data across all years is set only while WriteQ is 0. LstYear and
        ' LstMonth are overwritten by each later month with data, so calling it for years in
        ' rising order leaves the last one.
        Dim Mt As Short
        Dim YrNm As Short = year - ElvaraInf.FstYear

        With ElvaraInf
            .DataQ(YrNm) = 0
            For Mt = 1 To 12
                If .IoInf(YrNm, Mt - 1).DataQ > 0 Then
                    If WriteQ = 0 And .DataQ(YrNm) = 0 Then .FstMonth = Mt
                    .LstYear = year
                    .LstMonth = Mt
                    .DataQ(YrNm) += .IoInf(YrNm, Mt - 1).DataQ
                End If
            Next Mt
            .AllDataQ += .DataQ(YrNm)
            If .DataQ(YrNm) > 0 Then WriteQ += 1
        End With
    End Sub
#End Region

    ''' <summary>
    ''' Fills the layout for the nine data columns. Year, month and day are numeric with width 2.
    ''' Item, note and shop use the stored field lengths. The three amount columns are numeric with
    ''' width 10. The two extra columns get empty headers. Rows 1 .. MaxDataQ are labelled with
    ''' their number and the spare rows with "*".
    ''' </summary>
    Public Sub InDtDefine(ByRef MX As DtInStrct, ByVal MaxDataQ As Short)
        Dim JJ, KK As Short

        InBoxOnlyF = True
        MX.DataName = "家計簿"
        MX.MaxDataQ = MaxDataQ
        MX.DspLinQ = IT.IoDspLinQ
        Dim II As Short
        Dim ItemQ As Short = ElvaraItemQ
        MX.ItemQ = ElvaraItemQ
        MX.MainKey = 1
        MX.SortF = 0
        MX.DelChr = ""
        ReDim MX.ItSpc(ItemQ - 1)

        ReDim MX.ItName(ItemQ - 1 + NvColQ)
        ReDim MX.ItKflg(ItemQ - 1)
        ReDim MX.ItCheck(ItemQ - 1, 1)
        ReDim MX.LineName(MX.MaxDataQ + DummyDataQ - 1)
        II = 0      '１行目

        MX.ItSpc(II) = 2
        MX.ItName(II) = " 年"
        MX.ItCheck(II, 0) = "0" : MX.ItCheck(II, 1) = "99"
        MX.ItKflg(II) = 3        'フラグ＝数字
        II += 1                 ' 日付欄
        MX.ItSpc(II) = 2
        MX.ItName(II) = " 月"
        MX.ItCheck(II, 0) = "0" : MX.ItCheck(II, 1) = "12"
        MX.ItKflg(II) = 3        'フラグ＝数字
        II += 1
        MX.ItSpc(II) = 2
        MX.ItName(II) = " 日"
        MX.ItCheck(II, 0) = "0" : MX.ItCheck(II, 1) = "31"
        MX.ItKflg(II) = 3
        II += 1
        MX.ItSpc(II) = ItemLen                   ' 項目名  20
        MX.ItName(II) = " 　項　目　名      "
        MX.ItCheck(II, 0) = "" : MX.ItCheck(II, 1) = ""
        MX.ItKflg(II) = 1
        II += 1
        MX.ItSpc(II) = BrkDnLen                   ' 内訳欄     40
        MX.ItName(II) = "  内 訳・備 考       "
        MX.ItCheck(II, 0) = "" : MX.ItCheck(II, 1) = ""
        MX.ItKflg(II) = 1
        II += 1
        MX.ItSpc(II) = ShopLen                   ' 店名・会社名欄     30
        MX.ItName(II) = "  店名・相手先     "
        MX.ItCheck(II, 0) = "" : MX.ItCheck(II, 1) = ""
        MX.ItKflg(II) = 1
        II += 1
        MX.ItSpc(II) = 10                   ' 入金記入欄
        MX.ItName(II) = "  入　金  "
        MX.ItCheck(II, 0) = "0" : MX.ItCheck(II, 1) = "10000000"
        MX.ItKflg(II) = 3        'フラグ＝数字
        II += 1
        MX.ItSpc(II) = 10                   ' 出金記入欄
        MX.ItName(II) = "  出　金  "
        MX.ItCheck(II, 0) = "0" : MX.ItCheck(II, 1) = "10000000"
        MX.ItKflg(II) = 3        'フラグ＝数字
        II += 1
        MX.ItSpc(II) = 10                   ' 残高表示欄
        MX.ItName(II) = "  残　高   "
        MX.ItCheck(II, 0) = "0" : MX.ItCheck(II, 1) = "10000000"
        MX.ItKflg(II) = 3        'フラグ＝数字

        For JJ = 1 To NvColQ     '追加２項目
            II += 1
            MX.ItName(II) = ""
        Next JJ
        For KK = 1 To MX.MaxDataQ + DummyDataQ                 '行ﾗﾍﾞﾙ設定
            If KK > MX.MaxDataQ Then
                MX.LineName(KK - 1) = "*"
            Else
                MX.LineName(KK - 1) = CStr(KK)
            End If
        Next
    End Sub
    '*******************************************************************************
    '機能：算用数字文字（ﾃｷｽﾄ）を金額編集用文字に変換する
    '引数：金額文字, 変換フラグ
    ' ToMoney  : 桁区切り付き金額
    ' ToMoney0 : 桁区切り付き金額（残高行）
    ' FromMoney: 数値文字
    '*******************************************************************************
    Public Function CnvMoney(ByVal dt As String, ByVal flag As Short) As String



        ' ToMoney with 1234567 gives "1,234,567", and 0 gives "". ToMoney0 gives "0" for zero and
        ' pads on the left to 11 characters. FromMoney goes through the "General Number" format.
        If flag = ToMoney Then
            CnvMoney = Format(Val(dt), "#,#")
        ElseIf flag = ToMoney0 Then
            CnvMoney = RightAsc(Format(Val(dt), "#,0"), MoneySp + 2)

        Else
            CnvMoney = Format(dt, "General Number")
        End If

        If Val(dt) <> 0 Then

        End If
    End Function
    ''' <summary>
    ''' Shows an input box seeded with Min, cut to 9 characters, and stores Val of the answer in
    ''' mOut. An empty or cancelled answer gives 0. The function result is not assigned, so it is
    ''' always 0.
    ''' </summary>
    Public Function MoneyIn(ByVal msg As String, ByVal Min As Integer, ByRef mOut As Integer) As Short
        Dim SS As String = New String("9"c, 9)
        Dim WW As String

        WW = Format(Min)
        WW = LeftAsc(WW, 9)

        WW = InputBox(msg, "金額入力", WW)
        mOut = Val(WW)

    End Function

    ''' <summary>
    ''' Zeroes the date, text and amount fields. AccFlag and AccLink are left unchanged.
    ''' </summary>
    Private Sub ElvaraClr(ByRef ELVARA As ElvaraStrct)
        ELVARA.year = 0
        ELVARA.Month = 0
        ELVARA.day = 0
        ELVARA.Item = ""
        ELVARA.BrkDn = ""
        ELVARA.ShopName = ""
        ELVARA.InMoney = 0
        ELVARA.OutMoney = 0
        ELVARA.Blnc = 0

    End Sub

    ''' <summary>
    ''' Converts a cell value for column nm in either direction. ToGrid pads the year to two digits,
    ''' right-aligns month and day, and formats amounts (the balance with ToMoney0). ToEdit trims
    ''' dates and turns amounts into plain numbers. Text columns are only right-trimmed, and other
    ''' columns give "".
    ''' </summary>
    Public Function CnvInData(ByVal nm As Short, ByVal dtx As String, ByVal flag As Short) As String
        Dim PP As String
        PP = ""
        dtx = RTrim(dtx)
        Select Case nm
            Case YearNm
                If flag = ToGrid Then
                    PP = Format(Val(dtx), "00")
                Else
                    PP = Trim(dtx)
                End If
            Case MonthNm, DayNm
                If flag = ToGrid Then
                    PP = RightAsc(Format(Val(dtx)), 2)
                Else
                    PP = Trim(dtx)
                End If
            Case InMoneyNm, OutMoneyNm, BlncNm
                If flag = ToGrid Then
                    If nm = BlncNm Then
                        PP = CnvMoney(dtx, ToMoney0)
                    Else
                        PP = CnvMoney(dtx, ToMoney)
                    End If
                Else
                    PP = CnvMoney(dtx, FromMoney)
                End If
            Case ItemNm, BrkDnNm, ShopNm
                PP = RTrim(dtx)
        End Select
        CnvInData = PP
    End Function
    ''' <summary>
    ''' Recomputes balances from grid row row down to data row NowDtQ, starting from the balance
    ''' shown on row - 1, so row must not be the first grid row. An income over 0 is used and the
    ''' expense is then ignored: 10,000 followed by an expense of 3,000 gives 7,000.
    ''' </summary>
    Public Sub SetBlnc(ByVal Grid As DataGrid, ByVal row As Short)
        Dim MW, Blnc As Integer
        Dim NowRow As Short
        Dim InCol As Integer
        Dim OutCol As Integer
        Dim BlncCol As Short

        With Grid
            InCol = Grid205.DG_GetColNm(InMoneyNm)
            OutCol = Grid205.DG_GetColNm(OutMoneyNm)

            BlncCol = Grid205.DG_GetColNm(BlncNm)
            Blnc = CInt(Val(CnvInData(BlncNm, .Items.Item(row - 1).Item(BlncCol), ToEdit)))
            NowRow = Grid205.DG_GetDataY(row)
            Do Until NowRow > NowDtQ
                MW = CInt(Val(CnvInData(InMoneyNm, .Items.Item(row).Item(InCol), ToEdit)))
                If MW > 0 Then
                    Blnc += MW
                Else
                    MW = CInt(Val(CnvInData(OutMoneyNm, .Items.Item(row).Item(OutCol), ToEdit)))
                    Blnc -= MW
                End If
                .Items.Item(row).Item(BlncCol) = CnvMoney(Format(Blnc), ToMoney0)
                NowRow += 1
                row += 1
            Loop
        End With

    End Sub
    ''' <summary>
    ''' Recomputes every data row's balance from data row 1, starting from the given balance before
    ''' that row. DelGridLine and InDtSort2 pass that starting balance in.
    ''' </summary>
    Public Sub SetFirstBlnc(ByRef Grid As DataGrid, ByVal Blnc As Integer)
        Dim wRow As Short
        Dim BaseRow As Short
        Dim amt As Integer
        Dim InCol As Integer
        Dim OutCol As Integer
        Dim BlncCol As Short
        With Grid
            wRow = 1
            BaseRow = Grid205.DG_GetRowNm(wRow)
            BlncCol = Grid205.DG_GetColNm(BlncNm)
            InCol = Grid205.DG_GetColNm(InMoneyNm)
            OutCol = Grid205.DG_GetColNm(OutMoneyNm)
            Do Until wRow > NowDtQ
                amt = CInt(Val(CnvInData(InMoneyNm, .Items.Item(BaseRow).Item(InCol), ToEdit)))
                If amt > 0 Then
                    Blnc = Blnc + amt
                Else
                    amt = CInt(Val(CnvInData(OutMoneyNm, .Items.Item(BaseRow).Item(OutCol), ToEdit)))
                    Blnc = Blnc - amt
                End If
                .Items.Item(BaseRow).Item(BlncCol) = CnvMoney(Format(Blnc), ToMoney0)
                wRow += 1
                BaseRow += 1
            Loop
        End With
    End Sub

    ''' <summary>
    ''' Sorts the grid's rows by date and keeps the original order of rows with equal dates, then
    ''' writes them back and recomputes the balances. Each pass copies every row with the current
    ''' date in row order, then picks the next larger date. Rows dated 03/15, 03/10, 03/15 come out
    ''' as row 2, row 1, row 3. dtQ is updated to the number of rows kept.
    ''' </summary>
    Public Sub InDtSort2(ByRef Grid As DataGrid, ByRef dtQ As Short)
        Dim NxtDate As Integer
        Dim CpyDate As Integer
        Dim JJ, KK, LL As Short
        Dim DD As Integer
        Dim MsgS, MsgNm As String
        Dim NowRec As Short
        Dim HHW() As ElvaraStrct
        Dim Blnc0 As Integer

        ' Fewer than two rows need no sorting. The same holds after trailing rows without amounts
        ' are dropped.
        If dtQ < 2 Then Exit Sub
        frmMain.Cursor = System.Windows.Input.Cursors.Wait
        MsgS = "登録データ並び替え中・・・　" & vbCrLf & "しばらくお待ちください。"
        MsgNm = "登録データ並び替え"
        frmMsg.MsgOn(MsgS, MsgNm)
        LL = dtQ
        ' GetAllInData refills ELVARA from the grid and drops trailing rows that have no amount, so
        ' dtQ can shrink here.
        Call GetAllInData(LL, ELVARA)
        If LL < 2 Then
            frmMsg.MsgOff()
            frmMain.Cursor = System.Windows.Input.Cursors.Arrow
            Exit Sub
        End If

        dtQ = LL
        ' The balance before data row 1, taken before sorting as DelGridLine does it.
        Blnc0 = ELVARA(0).Blnc - ELVARA(0).InMoney + ELVARA(0).OutMoney
        ReDim HHW(dtQ - 1)
        ' Dates are yyyyMMdd numbers from four-digit years, so this start value is above any date.
        ' NowRec marks the first row holding the smallest date.
        NxtDate = 30000000
        '一番若いDATAを探す
        For JJ = 1 To dtQ
            With ELVARA(JJ - 1)
                DD = .year * 10000 + .Month * 100 + .day
            End With
            If DD < NxtDate Then
                NxtDate = DD
                NowRec = JJ                     '開始データが読み込まれているレコード番号
            End If
        Next JJ
        KK = 1
        Do
            CpyDate = NxtDate
            NxtDate = 300000000
            For JJ = 1 To dtQ
                With ELVARA(JJ - 1)
                    DD = .year * 10000 + .Month * 100 + .day
                    ' Rows with the current date are collected only from NowRec on, and NowRec is
                    ' the first row with that date, so equal dates are copied in their original
                    ' order.
                    If JJ >= NowRec Then
                        If DD = CpyDate Then
                            HHW(KK - 1) = ELVARA(JJ - 1)
                            KK += 1
                            If KK > dtQ Then Exit For
                        End If
                    End If
                    ' The same scan finds the smallest date greater than the current one, and its
                    ' first row, for the next pass.
                    If DD > CpyDate Then
                        If DD < NxtDate Then
                            NxtDate = DD
                            NowRec = JJ
                        End If
                    End If
                End With
            Next JJ
        Loop While KK <= dtQ
        With Grid
            ' Rewrites the existing table rows. Rows past dtQ, including trailing rows dropped by
            ' GetAllInData, become empty.
            Call SetGridData(dtQ, HHW, False)
            ' Balances are recounted from the balance before data row 1, so whichever row the sort
            ' brings to the top shows that balance plus its own amount.
            Call SetFirstBlnc(Grid, Blnc0)
        End With

        frmMsg.MsgOff()
        frmMain.Cursor = System.Windows.Input.Cursors.Arrow

    End Sub

    Public Sub SetRegNm(ByVal Grid As Control, ByVal row As Short)

    End Sub

#Region "数式計算"

    ''' <summary>
    ''' Evaluates an amount expression to a whole-number string. Empty input gives "0", and any
    ''' exception gives "-1". A trailing % or * adds tax at IT.TaxRatio percent. At 8 %, 1234* is
    ''' 1332.72, which becomes 1332 with type 0 and 1333 with types 1 and 2.
    ''' </summary>
    Public Function CalcMoney(ByVal dt As String) As String
        Dim dtW As String
        Dim ResultD As Decimal
        Dim TaxF As Boolean
        Dim TaxRatio As Single

        Try
            dtW = Trim(dt)

            If Len(dtW) = 0 Then
                CalcMoney = "0"
                Exit Function
            End If

            TaxF = False
            TaxRatio = IT.TaxRatio / 100

            If InStr("%*", Right(dtW, 1)) Then
                dtW = Left(dtW, Len(dtW) - 1)
                TaxF = True
            End If
            ResultD = CalcDecAll(dtW, 30)
            If TaxF Then
                Select Case IT.TaxCalcType
                    Case 0
                        ' Type 0 rounds down. The added 0.0001 lets a product that is only just
                        ' below a whole number, such as 1099.99995, still give 1100. Type 1 rounds
                        ' half up, and type 2 rounds up.
                        ResultD = Int(ResultD * (1 + TaxRatio) + 0.0001)
                    Case 1
                        ResultD = Int(ResultD * (1 + TaxRatio) + 0.5001)
                    Case 2
                        ResultD = Int(ResultD * (1 + TaxRatio) + 0.9999)
                End Select
            End If
            CalcMoney = Format(ResultD)
        Catch ex As System.Exception
            CalcMoney = Format(-1)
        End Try
    End Function
#End Region

#Region "ｸﾞﾘｯﾄﾞへの線挿入・削除（１行）"

    ''' <summary>
    ''' Opens an empty row at data row nm by moving data rows nm .. dtQ down one, then blanking row
    ''' nm in all 11 columns and incrementing dtQ. Copying runs from the bottom up so no row is
    ''' overwritten before it has moved. The grid must have a row after dtQ.
    ''' </summary>
    Public Sub InsGridLine2(ByRef Grid As DataGrid, ByVal nm As Short, ByRef dtQ As Short)
        Dim BaseCol, col2 As Short
        Dim lineNm As Short
        Dim LL As Integer

        With Grid
            BaseCol = Grid205.DG_GetColNm(1)
            lineNm = Grid205.DG_GetRowNm(dtQ)
            For LL = dtQ To nm Step -1
                For col2 = 0 To 10
                    .Items.Item(lineNm + 1).Item(BaseCol + col2) = .Items.Item(lineNm).Item(BaseCol + col2)
                Next col2
                lineNm -= 1
            Next LL
            lineNm = Grid205.DG_GetRowNm(nm)  '挿入行を空白にする
            For col2 = 0 To 10
                .Items.Item(lineNm).Item(BaseCol + col2) = ""
            Next col2

        End With
        dtQ += 1
    End Sub
    ''' <summary>
    ''' Like InsGridLine2, but row nm first takes a copy of the row above it. Only the item, note,
    ''' shop and amount cells and the two extra columns are cleared, so the inserted row keeps the
    ''' previous row's date and balance.
    ''' </summary>
    Public Sub InsGridLine(ByRef Grid As DataGrid, ByVal nm As Short, ByRef dtQ As Short)
        Dim BaseCol, col2 As Short
        Dim lineNm As Short
        Dim LL As Integer

        With Grid

            BaseCol = Grid205.DG_GetColNm(1)
            For LL = dtQ + 1 To nm Step -1
                lineNm = Grid205.DG_GetRowNm(LL)

                For col2 = 0 To 10
                    .Items.Item(lineNm).Item(BaseCol + col2) = .Items.Item(lineNm - 1).Item(BaseCol + col2)
                Next col2
            Next LL
            lineNm = Grid205.DG_GetRowNm(nm)  '挿入行を空白にする
            For col2 = ItemNm To OutMoneyNm
                .Items.Item(lineNm).Item(Grid205.DG_GetColNm(col2)) = ""
            Next col2
            For col2 = 1 To 2
                .Items.Item(lineNm).Item(Grid205.DG_GetColNm(BlncNm + col2)) = ""
            Next col2
        End With
        dtQ += 1
    End Sub
    ''' <summary>
    ''' Removes data row nm by moving the rows below up one and blanking the last moved row. When
    ''' the block reaches the last month, one extra row, the entry row, is moved too. Deleting past
    ''' dtQ only shifts rows. Otherwise dtQ and NowDtQ drop by one and the balances are recomputed.
    ''' </summary>
    Public Sub DelGridLine(ByRef Grid As DataGrid, ByVal nm As Integer, ByRef dtQ As Integer)
        Dim BaseCol, col2 As Integer
        Dim end1 As Integer
        Dim LL As Integer
        Dim row As Integer
        Dim Blnc0 As Integer

        With Grid
            BaseCol = Grid205.DG_GetColNm(1)            '日付年カラム
            ' 1行目を削除する時は、その行の前の残高から残高を計算し直す
            If nm = 1 Then Blnc0 = Val(CnvInData(BlncNm, .Items(0).Item(Grid205.DG_GetColNm(BlncNm)), ToEdit)) - Val(CnvInData(InMoneyNm, .Items(0).Item(Grid205.DG_GetColNm(InMoneyNm)), ToEdit)) + Val(CnvInData(OutMoneyNm, .Items(0).Item(Grid205.DG_GetColNm(OutMoneyNm)), ToEdit))
            end1 = dtQ - 1
            If Math.Abs(DataPosF) = 2 Then
                end1 = end1 + 1
            End If

            For LL = nm To end1
                row = Grid205.DG_GetRowNm(LL)

                For col2 = 0 To 10
                    .Items.Item(row).Item(BaseCol + col2) = .Items.Item(row + 1).Item(BaseCol + col2)
                Next col2
            Next LL

            row = Grid205.DG_GetRowNm(end1 + 1)  '最終行を空白にする
            For col2 = 0 To 10
                .Items.Item(row).Item(BaseCol + col2) = ""
            Next col2

            If nm > dtQ Then
                Exit Sub
            Else
                dtQ -= 1
                NowDtQ = dtQ
                row = Grid205.DG_GetRowNm(nm)
                ' For the first row, the balance before it was computed before the shift as
                ' balance minus income plus expense: 5,000 with 1,000 income gives 4,000. Other
                ' rows continue from the row above through SetBlnc.
                If nm = 1 Then Call SetFirstBlnc(Grid, Blnc0) Else Call SetBlnc(Grid, row)
            End If

        End With
    End Sub
#End Region


#Region "保存処理"

    'flag:0 ユーザー操作による保存
    Public Function ElvaraNowSave(ByVal flag As Short) As Short
        ' Writes the grid's rows when InDtChngF is set and returns -1 only when that write fails.
        ' A nonzero flag shows the outcome for 1.2 seconds; flag 0 saves silently.
        Dim SS As String
        Dim JJ As Short

        If InDtChngF Then
            Call GetAllInData(NowDtQ, ELVARA)
            ' At least one row is written, so a block with no amounts still keeps its first row.
            If NowDtQ = 0 Then NowDtQ = 1
            JJ = ElvaraWrite(ElvaraInf, NowDtQ, ELVARA)

            If JJ Then
                ElvaraNowSave = -1
                Exit Function
            End If
            SS = "完了しました。"
            InDtChngF = False
            ElvaraNowSave = 0
            If AccLinkOnFlag Then               'アプリケーション呼び出しなら
                AccLink.ElvaraInf(AccNm) = ElvaraInf
                JJ = AccLinkPrcs(NowDtQ, ELVARA)
            End If
        Else            '更新なし
            SS = "すでに最終データが書込まれています。"
            ElvaraNowSave = 0
        End If
        If flag <> 0 And ElvaraNowSave = 0 Then
            frmMsg.MsgOn(SS, "強制保存")
            WaitSub(1.2F)
            frmMsg.MsgOff()
            System.Windows.Forms.Application.DoEvents()

        End If
    End Function
#End Region

    '*******************************************************************************/
    '機能:読込みブロックを保存し、次(1)・前(-1)・指定年月から(0)のブロックを読み込み、
    '     グリッドと日付表示を入れ替える
    '戻値: スクロール先のグリッド行　-1/読込みなし
    '*******************************************************************************/
    Public Function ChangeElvara(ByVal flag As Short, ByVal year As Short, ByVal Month As Short) As Short
        ' Saves the current block first and does nothing more if that save fails. Flag 1 starts
        ' the new block after the current one, flag -1 ends it just before the current one, and
        ' any other flag starts it at the given year and month.
        Dim yy, mm, QQ, RR As Short
        Dim SvYear, SvMonth, SvMonthQ As Short
        Dim DtQ As Short
        Dim SumQ As Integer
        Dim DT() As ElvaraStrct = Nothing
        Dim Grid As DataGrid

        If ElvaraNowSave(0) Then Return -1
        With ElvaraInf
            SvYear = .NowYear : SvMonth = .NowMonth : SvMonthQ = .NowMonthQ
            yy = .NowYear : mm = .NowMonth
            QQ = FstNowMonthQ
            Select Case flag
                Case 1
                    AddSubMonth(yy, mm, .NowMonthQ)
                Case -1
                    ' 今のブロックの前月から前へ、開始月まで・入る件数まで数える (最初の１か月は必ず)
                    QQ = 0
                    ' Counting back from the month before the block: the first month is always
                    ' taken, and later months stop once the total exceeds IT.MaxOnDataQ - 1. If
                    ' the block already starts at the first month, QQ stays 0 and nothing is read.
                    Do While QQ < FstNowMonthQ
                        AddSubMonth(yy, mm, -1)
                        If CmpYrMt(yy, mm, .FstYear, .FstMonth) < 0 Then Exit Do
                        SumQ += .IoInf(yy - .FstYear, mm - 1).DataQ
                        If QQ > 0 And SumQ > IT.MaxOnDataQ - 1 Then Exit Do
                        QQ += 1
                    Loop
                    yy = .NowYear : mm = .NowMonth
                    AddSubMonth(yy, mm, -QQ)
                Case Else
                    yy = year : mm = Month
            End Select
            .NowYear = yy : .NowMonth = mm : .NowMonthQ = QQ
            RR = -1
            If QQ > 0 Then RR = ElvaraRead(ElvaraInf, DtQ, DT, 0)
            ' A load that leaves no free entry row is refused. This can happen when the first
            ' month alone holds IT.MaxOnDataQ rows.
            If RR = 0 And DtQ + 1 > IT.MaxOnDataQ Then
                ElvaraReadOverErr()
                RR = -1
            End If
            ' On failure the previous block settings and DataPosF are restored, and the grid keeps
            ' its old rows.
            If RR <> 0 Then
                .NowYear = SvYear : .NowMonth = SvMonth : .NowMonthQ = SvMonthQ
                DataPosF = GetDataPos(ElvaraInf)
                Return -1
            End If
        End With

        ' The new block replaces the shared rows and count, the status-bar dates and the whole
        ' grid table.
        NowDtQ = DtQ
        ELVARA = DT
        MX.DataQ = NowDtQ
        RegDateOn()
        DspDateSet(ELVARA(0).year, ELVARA(0).Month, ELVARA(0).day, ELVARA(NowDtQ - 1).year, ELVARA(NowDtQ - 1).Month, ELVARA(NowDtQ - 1).day)
        DspDateOn()
        Grid = frmMain.dGrid
        Grid.Visibility = Visibility.Hidden
        Call SetGridData(NowDtQ, ELVARA, True)
        Grid.Visibility = Visibility.Visible
        Grid = Nothing

        ' 前のブロックは最終行、それ以外は先頭行
        If flag = -1 Then Return Grid205.DG_GetRowNm(NowDtQ)
        ' For the previous block the last data row is returned, so scrolling continues from its
        ' end; otherwise the first data row is returned.
        Return Grid205.DG_GetRowNm(1)
    End Function

    '*******************************************************************************/
    '機能:開始日付の変更　新しい開始日より前のデータを消し、その日の初期残高(それまでの残高)
    '     から始まる家計簿に書き直して読み直す
    '戻値: 0/正常・中止　-1/異常
    '*******************************************************************************/
    Public Function InDtRestart(ByRef ElvaraInf As ElvaraInfStrct) As Short
        ' Declining either dialog returns 0 with nothing changed. Only file failures return -1.
        Dim InDate As String = ""
        Dim SS As String
        Dim yy, mm, dd, DtQ, NwQ, OldYear As Short
        Dim II As Integer
        Dim Blnc As Integer
        Dim DT() As ElvaraStrct = Nothing
        Dim NW() As ElvaraStrct

        With ElvaraInf
            SS = Format(.FstYear, "0000") & "/" & Format(.FstMonth, "00") & "/" & Format(.FstDay, "00")
            If frmDin.DateInYMD("新しい開始日付を入力してください。", SS, InDate) <> 0 Then Return 0
            SS = "開始日付を " & InDate & " に変更します。" & vbCrLf & _
                 "この日付より前のデータは削除されます。" & vbCrLf & "よろしいですか？"
            If frmMsg.MsgYesNo(SS, "開始日付の変更", Nothing, 0, 0, 0) <> 0 Then Return 0
            yy = Val(Left(InDate, 4))
            mm = Val(Mid(InDate, 6, 2))
            dd = Val(Right(InDate, 2))

            ' 全データを読み、開始日以後のデータとその前日までの残高を取り出す
            .NowYear = .FstYear : .NowMonth = .FstMonth
            ' NowMonthQ spans every month from the first to the last, and flag 1 has no row cap,
            ' so all records are read at once.
            .NowMonthQ = (.LstYear - .FstYear) * 12 + .LstMonth - .FstMonth + 1
            If ElvaraRead(ElvaraInf, DtQ, DT, 1) <> 0 Then Return -1
            ReDim NW(DtQ)
            NwQ = 1
            ' If no record is on or after the new start date, the new opening balance is the last
            ' record's balance. Otherwise it is the first kept record's balance minus its income
            ' plus its expense.
            Blnc = DT(DtQ - 1).Blnc
            For II = 0 To DtQ - 1
                If CmpYrMtDy(DT(II).year, DT(II).Month, DT(II).day, yy, mm, dd) >= 0 Then
                    If NwQ = 1 Then Blnc = DT(II).Blnc - DT(II).InMoney + DT(II).OutMoney
                    ' Old "初期残高" (initial balance) rows with no amounts are dropped, because NW(0)
                    ' becomes the one opening row.
                    If RTrim(DT(II).Item) <> "初期残高" Or DT(II).InMoney <> 0 Or DT(II).OutMoney <> 0 Then
                        NW(NwQ) = DT(II)
                        NwQ += 1
                    End If
                End If
            Next II
            ElvaraClr(NW(0))
            NW(0).year = yy
            NW(0).Month = mm
            NW(0).day = dd
            NW(0).Item = "初期残高"
            NW(0).Blnc = Blnc

            ' 新しい開始年から書き直してから、それより前の年のファイルを消す
            OldYear = .FstYear
            ' With YearQ 0 and no block, ElvaraWrite rebuilds the years from the new rows alone,
            ' taking the new start year as FstYear. The year files before that year are then
            ' deleted.
            .Initialize()
            .YearQ = 0 : .NowYear = 0 : .NowMonth = 0
            If ElvaraWrite(ElvaraInf, NwQ, NW) Then Return -1
            For II = OldYear To yy - 1
                System.IO.File.Delete(GetIoFileName(II, ElvaraInf))
                System.IO.File.Delete(.InfHead & Format(II, "0000") & .InfPrim)
            Next II

            ' The info files are rescanned and the block ending at the last month is reloaded for
            ' editing, which also sets NowDtQ and ELVARA.
            If GetElvaraInf(ElvaraInf) <> 0 Then Return -1
            .NowYear = 0 : .NowMonth = 0 : .NowMonthQ = FstNowMonthQ
            If ElvaraRead(ElvaraInf, NowDtQ, ELVARA, 0) <> 0 Then Return -1
        End With
        InDtChngF = False
        AccLink.ElvaraInf(AccNm) = ElvaraInf
        Return 0
    End Function

    ''' <summary>
    ''' Adds a month offset and carries into the year: 2024/11 + 3 gives 2025/02, and 2024/01 - 2
    ''' gives 2023/11.
    ''' </summary>
    Public Sub AddSubMonth(ByRef year As Short, ByRef Month As Short, ByVal AddSub As Short)
        Month += AddSub
        Do Until Month <= 12
            Month -= 12
            year += 1
        Loop
        Do Until Month >= 1
            Month = Month + 12
            year -= 1
        Loop

    End Sub

    ''' <summary>
    ''' Shifts a date by whole days through a day serial number. The result is read back from
    ''' yyyyMMdd digits.
    ''' </summary>
    Public Sub AddSubDay(ByRef year As Short, ByRef Month As Short, ByRef day As Short, ByVal AddSub As Short)   '年月日と加減する日数
        Dim DateSN As Integer
        Dim DateS As String

        DateSN = DateConvToSN(Format(year) + Format(Month, "00") + Format(day, "00"))
        DateS = DateConvFromSN(DateSN + AddSub, "")
        year = Val(Left(DateS, 4))
        Month = Val(Mid(DateS, 5, 2))
        day = Val(Right(DateS, 2))
    End Sub
    ''' <summary>
    ''' Compares two year-month pairs as yyyyMM numbers and returns -1, 0 or 1.
    ''' </summary>
    Public Function CmpYrMt(ByVal y1 As Short, ByVal M1 As Short, ByVal y2 As Short, ByVal M2 As Short) As Short
        Dim Yr1, Yr2 As Integer

        Yr1 = y1 * 100 + M1
        Yr2 = y2 * 100 + M2
        If Yr1 < Yr2 Then Return -1
        If Yr1 > Yr2 Then Return 1
        Return 0

    End Function
    ''' <summary>
    ''' Builds the key as year * 1200 + month * 100 + day. Month and day never exceed 1231, so
    ''' 2024/12/31 still sorts before 2025/01/01 (a difference of 70).
    ''' </summary>
    Public Function CmpYrMtDy(ByVal y1 As Short, ByVal M1 As Short, ByVal d1 As Short, ByVal y2 As Short, ByVal M2 As Short, ByVal d2 As Short) As Short
        Dim Ymd1, Ymd2 As Integer
        Const Base As Integer = 100 * 12

        Ymd1 = y1 * Base + M1 * 100 + d1
        Ymd2 = y2 * Base + M2 * 100 + d2
        If Ymd1 < Ymd2 Then Return -1
        If Ymd1 > Ymd2 Then Return 1
        Return 0

    End Function

    ''' <summary>
    ''' Returns 1 when the block starts after the first registered month and -1 otherwise, doubled
    ''' when the block's last month reaches the last registered month. With data from 2023/01 to
    ''' 2024/03, a block of 2024/01 for 3 months gives 2.
    ''' </summary>
    Public Function GetDataPos(ByRef ElvaraInf As ElvaraInfStrct) As Short
        Dim FlgBase As Short
        Dim year1, Month1 As Short

        With ElvaraInf
            year1 = .NowYear : Month1 = .NowMonth
            If CmpYrMt(year1, Month1, .FstYear, .FstMonth) = 1 Then
                FlgBase = 1
            Else
                FlgBase = -1
            End If


            AddSubMonth(year1, Month1, .NowMonthQ - 1)

            If CmpYrMt(year1, Month1, .LstYear, .LstMonth) >= 0 Then
                FlgBase *= 2
            End If

        End With
        Return FlgBase

    End Function

    Public Class MyDataGrid
    End Class

    ''' <summary>
    ''' Shows the registered range, or "登録済みデータ無し" (no registered data), in status-bar slot 1, and
    ''' today's date with "．" separators in slot 5.
    ''' </summary>
    Public Sub RegDateOn()
        Dim StrW As String
        With ElvaraInf
            If .AllDataQ < 1 Then
                StrW = " 登録済みデータ無し"
            Else
                StrW = CStr(.FstYear) & "．" & Format(.FstMonth, "00") & "．" & Format(.FstDay, "00") _
                     & " ～" & CStr(.LstYear) & "．" & Format(.LstMonth, "00") & "．" & Format(.LstDay, "00") & " "
            End If
        End With
        frmMain.TssDate(1).Text = StrW
        Dim TodayS As String = Format(Today(), "yyyyMMdd")

        frmMain.TssDate(5).Text = Left(TodayS, 4) & "．" & Mid(TodayS, 5, 2) & "．" & Right(TodayS, 2) & " "
    End Sub

    ''' <summary>
    ''' Shows the displayed range (DspYear1..DspDay2) in status-bar slot 3.
    ''' </summary>
    Public Sub DspDateOn()
        With frmMain
            With .TssDate(3)
                .Text = CStr(ElvaraInf.DspYear1) & "．" & Format(ElvaraInf.DspMonth1, "00") & "．" & Format(ElvaraInf.DspDay1, "00") _
                    & " ～" & CStr(ElvaraInf.DspYear2) & "．" & Format(ElvaraInf.DspMonth2, "00") & "．" & Format(ElvaraInf.DspDay2, "00") & " "
            End With
        End With

    End Sub
    ''' <summary>
    ''' Widens the displayed range to include the given date: an earlier date moves the start, and a
    ''' later date moves the end. The label is refreshed only when the range changed.
    ''' </summary>
    Public Sub DspDateReOn(ByVal y As Short, ByVal m As Short, ByVal d As Short)
        Dim WW As Short
        Dim result As Short = 0
        WW = CmpYrMtDy(ElvaraInf.DspYear1, ElvaraInf.DspMonth1, ElvaraInf.DspDay1, y, m, d)
        If WW = 1 Then
            ElvaraInf.DspYear1 = y
            ElvaraInf.DspMonth1 = m
            ElvaraInf.DspDay1 = d
            result = 1
        Else
            WW = CmpYrMtDy(ElvaraInf.DspYear2, ElvaraInf.DspMonth2, ElvaraInf.DspDay2, y, m, d)
            If WW = -1 Then
                ElvaraInf.DspYear2 = y
                ElvaraInf.DspMonth2 = m
                ElvaraInf.DspDay2 = d
                result = 1
            End If
        End If
        If result Then DspDateOn()
    End Sub
    ''' <summary>
    ''' Stores the displayed range without refreshing the label; DspDateOn does that.
    ''' </summary>
    Public Sub DspDateSet(ByVal y1 As Short, ByVal m1 As Short, ByVal d1 As Short _
     , ByVal y2 As Short, ByVal m2 As Short, ByVal d2 As Short)
        ElvaraInf.DspYear1 = y1
        ElvaraInf.DspMonth1 = m1
        ElvaraInf.DspDay1 = d1
        ElvaraInf.DspYear2 = y2
        ElvaraInf.DspMonth2 = m2
        ElvaraInf.DspDay2 = d2
    End Sub
End Module
