''' <summary>
''' メイン画面のデータグリッド操作クラス
''' データ項目番号(1～)とグリッド列番号(0～)、データ番号(1～)とグリッド行番号(0～)を
''' 固定列・固定行の数で変換する。グリッドの列番号は DG_Table の列番号と同じ。
''' </summary>
Public Class DataGrid205Cls

    ''' <summary>セルの位置と大きさ（グリッド左上からの座標、倍率なし）</summary>
    Public Class DG_Cell
        ''' <summary>
        ''' In device-independent units relative to the grid's top-left corner, as produced by
        ''' DG_GetCellInfo and read by DG_SetControl.
        ''' </summary>
        Public Left, Top, Width, Height As Double
    End Class

    Public DG_Table As DataTable        ' グリッドに表示するデータ
    Public DG_ItemQ As Integer          ' 列数（データ表の項目数）
    Public DG_MaxDataQ As Integer       ' 行数
    ''' <summary>
    ''' Set by DG_InitialSet and used by the four number conversions below.
    ''' </summary>
    Public DG_FixedRows As Integer      ' 先頭の固定行数
    Public DG_FixedLeftCols As Integer  ' 左側の固定列数
    Public DG_FixedRightCols As Integer ' 右側の非表示列数

    ''' <summary>
    ''' グリッドの初期設定（行・列はコードで管理するので利用者の追加・削除・並び替えは不可）
    ''' </summary>
    Public Sub DG_InitialSet(ByVal Grid As DataGrid, ByVal FixedLeftCols As Integer, ByVal FixedRightCols As Integer, ByVal FixedRows As Integer)
        ' These counts must be set before any of the DG_Get conversions is used. With
        ' FixedLeftCols = 1, data item 1 is grid column 1 and data item 2 is column 2.
        DG_FixedLeftCols = FixedLeftCols
        DG_FixedRightCols = FixedRightCols
        DG_FixedRows = FixedRows
        With Grid
            .AutoGenerateColumns = False
            .CanUserAddRows = False
            .CanUserDeleteRows = False
            .CanUserSortColumns = False
            .CanUserReorderColumns = False
            .SelectionUnit = DataGridSelectionUnit.Cell
        End With
    End Sub

    ''' <summary>
    ''' 列を作成する（幅 -1 の列は幅 0 で隠す。見出し行の高さは行の高さと同じ）
    ''' </summary>
    Public Sub DG_MatrixSet(ByVal Grid As DataGrid, ByVal RowQ As Integer, ByVal ColQ As Integer, ByVal ItemName() As String,
                            ByVal FrozenCols As Integer, ByVal ColWidth() As Integer, ByVal ColStyle() As System.Windows.Style,
                            ByVal RowHeight As Double, ByVal RowHeaderWidth As Double, ByVal EditF() As Boolean)
        Dim i As Integer
        Dim dc As DataGridTextColumn

        ' RowQ is only stored; the rows come from the bound DataTable.
        DG_MaxDataQ = RowQ
        DG_ItemQ = ColQ
        With Grid
            ' The old columns are removed, so DG_SetBindItem must be run again to bind the new
            ' ones. ItemName, ColWidth, ColStyle and EditF need at least ColQ entries.
            .Columns.Clear()
            For i = 0 To ColQ - 1
                dc = New DataGridTextColumn
                dc.Header = ItemName(i)
                ' A width of -1 is clamped to 0, which hides the column while keeping its index.
                dc.Width = New DataGridLength(Math.Max(ColWidth(i), 0))
                If Not IsNothing(ColStyle(i)) Then dc.ElementStyle = ColStyle(i)
                dc.IsReadOnly = Not EditF(i)
                .Columns.Add(dc)
            Next
            .FrozenColumnCount = FrozenCols
            .RowHeight = RowHeight
            .ColumnHeaderHeight = RowHeight
            .RowHeaderWidth = RowHeaderWidth
        End With
    End Sub

    ''' <summary>
    ''' データ表に列を作り、グリッドの各列と結び付けて表示元にする
    ''' </summary>
    Public Sub DG_SetBindItem(ByVal Grid As DataGrid, ByVal ItemQ As Integer, ByVal Table As DataTable)
        For i As Integer = 0 To ItemQ - 1
            ' The names item0, item1 and so on are both the table column names and the binding
            ' paths, so a table that already has them throws. Run this after DG_MatrixSet, because
            ' column i must exist and be a text column.
            Table.Columns.Add("item" & i, GetType(String))
            CType(Grid.Columns(i), DataGridTextColumn).Binding = New System.Windows.Data.Binding("item" & i)
        Next
        ' Binding to the DefaultView makes later changes to the Table rows show in the grid.
        Grid.ItemsSource = Table.DefaultView
    End Sub

    ' データ項目番号 → グリッド列番号
    Public Function DG_GetColNm(ByVal DataX As Integer) As Integer
        Return DataX - 1 + DG_FixedLeftCols
    End Function

    ' グリッド列番号 → データ項目番号
    Public Function DG_GetDataX(ByVal Col As Integer) As Integer
        Return Col + 1 - DG_FixedLeftCols
    End Function

    ' データ番号 → グリッド行番号
    Public Function DG_GetRowNm(ByVal DataY As Integer) As Integer
        Return DataY - 1 + DG_FixedRows
    End Function

    ' グリッド行番号 → データ番号
    Public Function DG_GetDataY(ByVal Row As Integer) As Integer
        Return Row + 1 - DG_FixedRows
    End Function

    ' 選択中セルの行番号（なしは -1）
    Public Function DG_GetSelectedRowIndex(ByVal Grid As DataGrid) As Integer
        If Grid.SelectedCells.Count = 0 Then Return -1
        ' Uses only the first selected cell; the index is the position of its item in Items, which
        ' for a DataView is the row order in the view.
        Return Grid.Items.IndexOf(Grid.SelectedCells(0).Item)
    End Function

    ' 選択中セルの列番号（なしは -1）
    Public Function DG_GetSelectedColumnIndex(ByVal Grid As DataGrid) As Integer
        If Grid.SelectedCells.Count = 0 Then Return -1
        Return Grid.Columns.IndexOf(Grid.SelectedCells(0).Column)
    End Function

    ' 選択を解除する（行選択中は行も）
    Public Sub DG_ClearSelectedCell(ByVal Grid As DataGrid)
        Grid.UnselectAllCells()
    End Sub

    ''' <summary>
    ''' セルの位置と大きさ（表示されていない行は Nothing）
    ''' </summary>
    Public Function DG_GetCellInfo(ByVal Grid As DataGrid, ByVal nRow As Integer, ByVal nCol As Integer) As DG_Cell
        ' Row containers are virtualized. A row not yet generated is forced by UpdateLayout, but a
        ' row far outside the view can still have no container, and then Nothing is returned.
        Dim row As DataGridRow = TryCast(Grid.ItemContainerGenerator.ContainerFromIndex(nRow), DataGridRow)
        If row Is Nothing Then
            Grid.UpdateLayout()
            row = TryCast(Grid.ItemContainerGenerator.ContainerFromIndex(nRow), DataGridRow)
            If row Is Nothing Then Return Nothing
        End If
        Dim cont As System.Windows.FrameworkElement = Grid.Columns(nCol).GetCellContent(row)
        If cont Is Nothing Then Return Nothing
        ' GetCellContent returns the cell's TextBlock, whose parent is the DataGridCell that gets
        ' measured.
        Dim cell As DataGridCell = TryCast(cont.Parent, DataGridCell)
        If cell Is Nothing Then Return Nothing
        Dim pt As System.Windows.Point = cell.TranslatePoint(New System.Windows.Point(0, 0), Grid)
        Return New DG_Cell With {.Left = pt.X, .Top = pt.Y, .Width = cell.ActualWidth, .Height = cell.ActualHeight}
    End Function

    ''' <summary>
    ''' グリッド上の座標(x,y)にコントロールを置く（コントロールはグリッドと同じ Canvas 上）
    ''' 幅・高さが負の時は変更しない
    ''' </summary>
    Public Sub DG_SetControl(ByVal Grid As DataGrid, ByVal Ctrl As System.Windows.FrameworkElement,
                             ByVal x As Double, ByVal y As Double, ByVal w As Double, ByVal h As Double)
        ' Ctrl.Parent must be a Canvas. The point is translated from grid coordinates to canvas
        ' coordinates, so the control lands on the cell wherever the grid sits.
        Dim pt As System.Windows.Point = Grid.TranslatePoint(New System.Windows.Point(x, y), CType(Ctrl.Parent, Canvas))
        Canvas.SetLeft(Ctrl, pt.X)
        Canvas.SetTop(Ctrl, pt.Y)
        If w >= 0 Then Ctrl.Width = w
        If h >= 0 Then Ctrl.Height = h
    End Sub

    ''' <summary>
    ''' 編集ボックスをセルの上に置き、セルの内容を入れる
    ''' </summary>
    ''' <returns>0=正常, -1=セルが表示されていない</returns>
    Public Function DG_EditStart(ByVal Grid As DataGrid, ByVal Box As TextBox, ByVal nRow As Integer, ByVal nCol As Integer) As Integer
        Dim cel As DG_Cell = DG_GetCellInfo(Grid, nRow, nCol)
        If cel Is Nothing Then Return -1
        DG_SetControl(Grid, Box, cel.Left, cel.Top, cel.Width, cel.Height)
        ' nCol indexes the DataRowView directly, which works because grid column i is bound to
        ' table column i.
        Box.Text = CStr(CType(Grid.Items(nRow), DataRowView).Item(nCol))
        Box.Visibility = System.Windows.Visibility.Visible
        ' Focus comes after Visible because a hidden element cannot take focus.
        Box.Focus()
        Return 0
    End Function

    ' 表示できる行数（行単位スクロール）
    Public Function DG_GetDispLineQ(ByVal Grid As DataGrid, ByVal nRow As Integer) As Integer
        ' DG_ScrollViewer is the part name in the standard DataGrid template. With row-unit
        ' scrolling, ViewportHeight counts rows, so 12.6 gives 12 whole rows. Returns 0 until the
        ' template is applied.
        Dim sv As ScrollViewer = TryCast(Grid.Template.FindName("DG_ScrollViewer", Grid), ScrollViewer)
        If sv Is Nothing Then Return 0
        Return CInt(Math.Floor(sv.ViewportHeight))
    End Function

    ' 行 nRow の表示位置（先頭表示行が 1）
    Public Function DG_GetDispLineNm(ByVal Grid As DataGrid, ByVal nRow As Integer) As Integer
        Dim sv As ScrollViewer = TryCast(Grid.Template.FindName("DG_ScrollViewer", Grid), ScrollViewer)
        If sv Is Nothing Then Return 0
        Return nRow - CInt(Math.Floor(sv.VerticalOffset)) + 1
    End Function

End Class
