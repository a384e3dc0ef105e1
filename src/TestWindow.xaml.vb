' Sets up a test window around a WPF DataGrid that shows a string-only DataTable. FormSet runs the
' setup in a fixed order: it fills the header texts and binding names, builds grid columns bound
' to those names over the table's default view, applies styling, fills the table and sizes the
' window. The zoom buttons scale the scrolled grid area by a ratio kept in IT.MainZoomRatio, which
' is clamped on each click.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Controls
Imports BaseLib205

Public Class TestWindow
    ''' <summary>
    ''' Backs the grid's ItemsSource; its column names come from BindItem so that each grid column's
    ''' binding path finds a table column.
    ''' </summary>
    Dim m_table As New DataTable    '*****************Table
    Public GridWidth As Short = 500
    Dim GridInitFlag As Boolean = False
    Public EditOnFlag As Boolean = False
    Public KeepRow As Integer = -1
    Public KeepCol As Integer = -1

    Public Const MainItemQ As Integer = 9
    Public MainItemName() As String
    Private BindItem() As String

    Public MaxDataQ As Integer
    Public Const colQ As Int16 = 9
    Public MainDataQ As Integer
    Public NowDtQ As Integer

    ''' <summary>
    ''' The order is required: InitialTest fills MainItemName and BindItem, which the later steps
    ''' index, and DataGridTest reads .Columns(0) and .Columns(2), which exist only after
    ''' SetDataGrid.
    ''' </summary>
    Public Sub FormSet()
        InitialTest()
        SetDataGrid()
        DataGridTest()
        GetMainData()
        SetFormSize()
    End Sub

    Private Sub SetFormSize()
        Width = 700
        Height = 500
        ' With the 700 width set above, the canvas becomes 690 and the grid 670.
        GridCanvasx.Width = Width - 10
        DataGrid1.Width = GridCanvasx.Width - 20
    End Sub

    Private Sub GetMainData()
        MainDataQ = 5
        NowDtQ = MainDataQ
        Dim nDtRow As Integer
        ' Clearing the columns first keeps a repeat call from adding a second column with an
        ' existing name, which DataTable rejects.
        m_table.Columns.Clear()
        For nCol As Integer = 0 To colQ - 1
            m_table.Columns.Add(BindItem(nCol), GetType(String))
        Next
        ' Adds MaxDataQ rows (100 from InitialTest). Only the first MainDataQ rows (5) get text,
        ' for example row 2, column 3 gives "行2,列3". Rows 5 to 99 hold empty strings.
        For nDtRow = 0 To MaxDataQ - 1
            Dim dr As DataRow = m_table.NewRow()
            If nDtRow > MainDataQ - 1 Then
                For nCol As Integer = 0 To colQ - 1
                    dr.Item(nCol) = ""
                Next
            Else
                For nCol As Integer = 0 To colQ - 1
                    dr.Item(nCol) = "行" + nDtRow.ToString + ",列" + nCol.ToString
                Next
            End If
            m_table.Rows.Add(dr)
        Next
    End Sub

    Private Sub InitialTest()
        ReDim MainItemName(MainItemQ - 1)
        Dim i As Integer = -1
        Dim nHeight As Integer, nWidth As Integer
        i = i + 1   ' 年
        MainItemName(i) = "年"
        i = i + 1   ' 月
        MainItemName(i) = "月"
        i = i + 1   ' 日
        MainItemName(i) = "日"
        i = i + 1   ' 項目名
        MainItemName(i) = "項目名"
        i = i + 1   ' 内訳・備考
        MainItemName(i) = "内訳・備考"
        i = i + 1   ' 入出金先
        MainItemName(i) = "店名・相手先"
        i = i + 1   ' 入金
        MainItemName(i) = "入金"
        i = i + 1   ' 出金
        MainItemName(i) = "出金"
        i = i + 1   ' 残高
        MainItemName(i) = "残高"

        Call GetStringSize(Me, "山田太郎", New FontFamily("ＭＳ ゴシック"), 20, nHeight, nWidth, Nothing)

        MaxDataQ = 100

        ' These names, "item0" to "item8", are used both as the table's column names and as the
        ' grid's binding paths, so the two lists must stay in step.
        ReDim BindItem(MainItemQ - 1)
        For i = 0 To MainItemQ - 1
            BindItem(i) = "item" + i.ToString
        Next
        Dim gsbr As New SolidColorBrush     ' Grid上の文字色
        'ｸﾞﾘｯﾄﾞ実際に適用したフォント
        Dim lastfont As New FontWPF("ＭＳ 明朝", 30, FontStyles.Italic, Nothing)
        'グリッドのフォントを初期設定
        With DataGrid1
            .FontFamily = New FontFamily("メイリオ")
            .FontSize = 12
            .FontStyle = FontStyles.Normal
        End With
        Dim rect As System.Drawing.Rectangle = System.Windows.Forms.Screen.PrimaryScreen.Bounds
        nWidth = rect.Width
        rect = System.Windows.Forms.Screen.PrimaryScreen.Bounds
        nHeight = rect.Height
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Private Sub SetDataGrid()
        For i As Integer = 0 To MainItemQ - 1
            Dim dc As DataGridTextColumn = New DataGridTextColumn
            With dc
                .Header = MainItemName(i)
                .Binding = New System.Windows.Data.Binding(BindItem(i))
                ' Widths grow by 5 per column: column 0 is 50 wide and column 8 is 90.
                .Width = 50 + 5 * i                       'とりあえず
            End With
            DataGrid1.Columns.Add(dc)
        Next
        DataGrid1.ColumnHeaderHeight = 35
        With DataGrid1
            ' Turning auto-generation off stops the grid from adding its own columns for the
            ' table's item columns next to the ones built above.
            .AutoGenerateColumns = False
            .ItemsSource = m_table.DefaultView
            .RowHeaderWidth = 40
            .RowHeight = 25
        End With
    End Sub

    Private Sub DataGridTest()
        With DataGrid1
            .Foreground = New SolidColorBrush(Color.FromRgb(0, 128, 128))
            .BorderBrush = New SolidColorBrush(Colors.LightPink)
            .BorderThickness = New Thickness(1, 2, 3, 4)

            .VerticalGridLinesBrush = New SolidColorBrush(Colors.DarkViolet)
            .HorizontalGridLinesBrush = New SolidColorBrush(Colors.DarkOliveGreen)

            .HeadersVisibility = DataGridHeadersVisibility.All
            .GridLinesVisibility = DataGridGridLinesVisibility.All

            .FrozenColumnCount = 0

            .CanUserReorderColumns = False
            .CanUserResizeColumns = True
            .CanUserSortColumns = False

            .VerticalScrollBarVisibility = ScrollBarVisibility.Visible
            .HorizontalScrollBarVisibility = ScrollBarVisibility.Visible

            .IsReadOnly = True

            .SelectionMode = DataGridSelectionMode.Single
            .SelectionUnit = DataGridSelectionUnit.Cell
            .CurrentCell = New System.Windows.Controls.DataGridCellInfo(2, .Columns(0))
            Dim col As DataGridTextColumn = .Columns(2)
        End With
    End Sub

    Private Sub cmdZoomIn_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles cmdZoomIn.Click
        ZoomInOut(1)
    End Sub

    Private Sub cmdZoomOut_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles cmdZoomOut.Click
        ZoomInOut(-1)
    End Sub

    'メイン画面スケール変更
    Private Sub ZoomInOut(ByVal InOut As Int16)
        Dim OneStep As Double
        '画面を拡大or縮小
        Select Case InOut
            Case 1  '拡大
                OneStep = 1.05
            Case -1  '縮小
                OneStep = 0.95
            Case Else
                OneStep = 1
        End Select
        ' Each click multiplies the ratio rather than adding to it, so steps do not cancel
        ' exactly. From 1.0, zooming in gives 1.05 and zooming out again gives 0.9975. The result
        ' is then held within 0.5 to 10.
        IT.MainZoomRatio = IT.MainZoomRatio * OneStep
        If IT.MainZoomRatio > 10 Then IT.MainZoomRatio = 10
        If IT.MainZoomRatio < 0.5 Then IT.MainZoomRatio = 0.5
        Dim scl As New ScaleTransform
        scl.ScaleX = IT.MainZoomRatio
        scl.ScaleY = IT.MainZoomRatio
        ' A RenderTransform scales only how the area is drawn. Its layout size stays the same, so
        ' the surrounding layout does not grow or shrink with the zoom.
        Me.GridScroll.RenderTransform = scl
    End Sub
End Class
