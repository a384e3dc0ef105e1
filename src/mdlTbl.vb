''' <summary>
''' Reads and writes the program's table files in two forms: a text file with one value per line
''' holding item IDs and names, handled through TextRead and TextWrite, and random-access record
''' files of ShopType or BrkDnType entries. The text layout is two RegQ values, then the IDs of
''' group 0 and then group 1, then the data strings in the same group order, so the readers and the
''' writer must walk the groups identically. The record readers fill any record the file lacks with
''' defaults from the GetNew routines. The Old variants read the earlier types and counts and write
''' nothing to disk. Return codes are 0 for success, 1 when a record file was absent and defaults
''' were used, and -1 for a missing text file or any exception.
''' </summary>
Module mdlTbl
    ''' <summary>
    ''' Returns 0 after filling RegQ, ID and data, or -1 when the file is missing or any step
    ''' throws, including a line that cannot convert to Short; the arrays may then be partly filled.
    ''' </summary>
    Public Function MxItemRead(FileName As String, _
                               ByRef RegQ() As Short, ByRef ID(,) As Short, ByRef data(,) As String) As Short
        Dim buf() As String = Nothing
        Dim fn As Integer = FreeFile()
        Try
            '存在チェック
            If Dir(FileName) <> "" Then
                Dim lng As Short = TextRead(FileName, buf, "項目名ファイル", 1)
                '内容チェック
                If lng <> 402 Then
                    Throw New Exception("項目名ファイルの内容が異常です")
                End If
                ' p is a single cursor shared by every section and each loop increments it before
                ' reading, so after RegQ(1) at index 1 the first ID is buf(2).
                Dim p As Short = 0
                RegQ(0) = buf(p)
                p += 1
                RegQ(1) = buf(p)
                For i As Short = 0 To 1
                    Dim lngg As Short = ItemDtQ(i)
                    For j As Short = 1 To lngg
                        p += 1
                        ID(i, j - 1) = buf(p)
                    Next j
                Next i
                ' Data strings follow all IDs of both groups; e.g. with ItemDtQ = {120, 80}, IDs
                ' occupy buf(2) to buf(201) and data buf(202) to buf(401).
                For i As Short = 0 To 1
                    Dim lngg As Short = ItemDtQ(i)
                    For j As Short = 1 To lngg
                        p += 1
                        data(i, j - 1) = buf(p)
                    Next
                Next
                Return 0
            Else
                Return -1
            End If
        Catch ex As Exception
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Same walk as MxItemRead, but group sizes come from the ItemDtQold argument instead of
    ''' ItemDtQ, and the 0 or -1 result is boxed as Object.
    ''' </summary>
    Public Function MxItemReadOld(FileName As String, ItemDtQold() As Short, ByRef RegQ() As Short, ByRef ID(,) As Short, ByRef data(,) As String) As Object
        Dim buf() As String = Nothing
        Dim fn As Integer = FreeFile()
        ' Total ID count in the old layout; e.g. ItemDtQold = {50, 30} gives 80, so the file must
        ' hold 2 + 80 * 2 = 162 lines.
        Dim lng0 As Short = ItemDtQold(0) + ItemDtQold(1)
        Try
            '存在チェック
            If Dir(FileName) <> "" Then
                Dim lng As Short = TextRead(FileName, buf, "項目名ファイル", 1)
                '内容チェック
                If lng <> 2 + lng0 * 2 Then
                    Throw New Exception("項目名ファイルの内容が異常です")
                End If
                Dim p As Short = 0
                RegQ(0) = buf(p)
                p += 1
                RegQ(1) = buf(p)
                For i As Short = 0 To 1
                    Dim lngg As Short = ItemDtQold(i)
                    For j As Short = 1 To lngg
                        p += 1
                        ID(i, j - 1) = buf(p)
                    Next j
                Next i
                For i As Short = 0 To 1
                    Dim lngg As Short = ItemDtQold(i)
                    For j As Short = 1 To lngg
                        p += 1
                        data(i, j - 1) = buf(p)
                    Next
                Next
                Return 0
            Else
                Return -1
            End If
        Catch ex As Exception
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Fills buf in exactly the order MxItemRead reads it, so the two stay compatible only while
    ''' ItemDtQ is unchanged between write and read.
    ''' </summary>
    Public Function MxItemWrite(FileName As String, _
                               RegQ() As Short, ID(,) As Short, data(,) As String) As Short
        ' The upper bound sum * 2 + 2 gives one element more than gets filled; p ends at sum * 2 +
        ' 1, e.g. 401 for a sum of 200.
        Dim buf((ItemDtQ(0) + ItemDtQ(1)) * 2 + 2) As String
        Try
            Dim p As Short = 0
            buf(p) = RegQ(0)
            p += 1
            buf(p) = RegQ(1)
            For i As Short = 0 To 1
                Dim lng As Short = ItemDtQ(i)
                For j As Short = 1 To lng
                    p += 1
                    buf(p) = ID(i, j - 1)
                Next j
            Next i
            For i As Short = 0 To 1
                Dim lng As Short = ItemDtQ(i)
                For j As Short = 1 To lng
                    p += 1
                    buf(p) = data(i, j - 1)
                Next
            Next
            ' p + 1 is the number of filled lines (402 in that example), leaving out the trailing
            ' unused element.
            TextWrite(FileName, buf, "項目名ファイル", p + 1, False)
            Return 0
        Catch ex As Exception
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' 仕入先マスタ全件読込
    ''' </summary>
    Function ShopAllRead(FileName As String, ByRef SP() As ShopType) As Short
        ' Returns 0 when the file existed, 1 when it was created, -1 on any exception; SP must
        ' hold at least AllItemDtQ elements, and SP(0) fixes the record length.
        Dim fn As Integer = FreeFile()
        Try
            '基本情報のチェック
            Dim fi As New System.IO.FileInfo(FileName)
            If fi.Exists Then
                '存在すれば
                fn = FreeFile()
                ' Record numbers are 1-based, so record i maps to SP(i - 1).
                FileOpen(fn, FileName, OpenMode.Random, , , Len(SP(0)))
                '件数チェック
                Dim lng0 As Integer = fi.Length / Len(SP(0))
                For i As Short = 1 To AllItemDtQ
                    ' Records past the end are defaulted and written, growing a shorter file to
                    ' AllItemDtQ records.
                    If i > lng0 Then
                        GetNewShop(SP(i - 1))
                        FilePut(fn, SP(i - 1), i)
                    Else
                        FileGet(fn, SP(i - 1), i)
                    End If
                Next
                FileClose(fn)
                Return 0
            Else
                ' Opening a missing file in Random mode creates it; every record is then defaulted
                ' and written.
                FileOpen(fn, FileName, OpenMode.Random, , , Len(SP(0)))
                For i As Short = 1 To AllItemDtQ
                    GetNewShop(SP(i - 1))
                    FilePut(fn, SP(i - 1), i)
                Next
                FileClose(fn)
                Return 1
            End If
        Catch ex As Exception
            FileClose(fn)
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' 仕入先マスタ全件読込
    ''' </summary>
    Function ShopAllReadOld(FileName As String, ByRef SP() As ShopTypeOld) As Short
        Dim fn As Integer = FreeFile()
        ' The record count comes from the caller's array size, not AllItemDtQ, so SP must already
        ' be sized for the old layout.
        Dim lng0 As Short = UBound(SP) + 1
        Try
            '基本情報のチェック
            Dim fi As New System.IO.FileInfo(FileName)
            If fi.Exists Then
                '存在すれば
                fn = FreeFile()
                FileOpen(fn, FileName, OpenMode.Random, , , Len(SP(0)))
                '件数チェック
                Dim SPlg As Integer = fi.Length / Len(SP(0))
                For i As Short = 1 To lng0
                    ' Missing records are defaulted in memory only; nothing is written back to the
                    ' file.
                    If i > SPlg Then
                        GetNewShopOld(SP(i - 1))
                    Else
                        FileGet(fn, SP(i - 1), i)
                    End If
                Next
                FileClose(fn)
                Return 0
            Else
                ' A missing file is not created here; the whole array is defaulted and 1 is
                ' returned.
                For i As Short = 1 To lng0
                    GetNewShopOld(SP(i - 1))
                Next
                Return 1
            End If
        Catch ex As Exception
            FileClose(fn)
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Overwrites records 1 to AllItemDtQ from sp(0) onward; sp must be non-empty, since sp(0) sets
    ''' the record length.
    ''' </summary>
    Function ShopAllWrite(FileName As String, sp() As ShopType) As Short
        Dim fn As Integer = FreeFile()
        Try
            FileOpen(fn, FileName, OpenMode.Random, , , Len(sp(0)))
            For i As Short = 1 To AllItemDtQ
                FilePut(fn, sp(i - 1), i)
            Next
            FileClose(fn)
            Return 0
        Catch ex As Exception
            FileClose(fn)
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Writes only record nm from sp(nm - 1) and leaves the others in place; nm = 1 writes sp(0),
    ''' and nm below 1 indexes out of range and returns -1.
    ''' </summary>
    Function ShopWrite(FileName As String, nm As Short, sp() As ShopType) As Short
        Dim fn As Integer = FreeFile()
        Try
            FileOpen(fn, FileName, OpenMode.Random, , , Len(sp(0)))
            FilePut(fn, sp(nm - 1), nm)
            FileClose(fn)
            Return 0
        Catch ex As Exception
            FileClose(fn)
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Same flow as ShopAllRead for BrkDnType records, including padding short files to AllItemDtQ
    ''' records and creating a missing file.
    ''' </summary>
    Function BrkDnAllRead(FileName As String, ByRef BD() As BrkDnType) As Short
        Dim fn As Integer = FreeFile()
        Try
            '基本情報のチェック
            Dim fi As New System.IO.FileInfo(FileName)
            If fi.Exists Then
                '存在すれば
                fn = FreeFile()
                FileOpen(fn, FileName, OpenMode.Random, , , Len(BD(0)))
                '件数チェック
                Dim lng0 As Integer = fi.Length / Len(BD(0))
                For i As Short = 1 To AllItemDtQ
                    If i > lng0 Then
                        GetNewBrkDn(BD(i - 1))
                        FilePut(fn, BD(i - 1), i)
                    Else
                        FileGet(fn, BD(i - 1), i)
                    End If
                Next
                FileClose(fn)
                Return 0
            Else
                '空ファイルの作成
                FileOpen(fn, FileName, OpenMode.Random, , , Len(BD(0)))
                For i As Short = 1 To AllItemDtQ
                    GetNewBrkDn(BD(i - 1))
                    FilePut(fn, BD(i - 1), i)
                Next
                FileClose(fn)
                Return 1
            End If
        Catch ex As Exception
            FileClose(fn)
            Return -1
        End Try
    End Function
    Function BrkDnAllReadOld(FileName As String, ByRef BD() As BrkDnTypeOld) As Short
        Dim fn As Integer = FreeFile()
        ' As in ShopAllReadOld, the count comes from UBound(BD) + 1, and short files are padded in
        ' memory only.
        Dim lng0 As Short = UBound(BD) + 1
        Try
            '基本情報のチェック
            Dim fi As New System.IO.FileInfo(FileName)
            If fi.Exists Then
                '存在すれば
                fn = FreeFile()
                FileOpen(fn, FileName, OpenMode.Random, , , Len(BD(0)))
                '件数チェック
                Dim BDlg As Integer = fi.Length / Len(BD(0))
                For i As Short = 1 To lng0
                    If i > BDlg Then
                        GetNewBrkDnOld(BD(i - 1))
                    Else
                        FileGet(fn, BD(i - 1), i)
                    End If
                Next
                FileClose(fn)
                Return 0
            Else
                '改造前なのでここには来ない
                For i As Short = 1 To lng0
                    GetNewBrkDnOld(BD(i - 1))
                Next
                Return 1
            End If
        Catch ex As Exception
            FileClose(fn)
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Writes every record from BD(0) onward, mirroring ShopAllWrite.
    ''' </summary>
    Function BrkDnAllWrite(FileName As String, BD() As BrkDnType) As Short
        Dim fn As Integer = FreeFile()
        Try
            FileOpen(fn, FileName, OpenMode.Random, , , Len(BD(0)))
            For i As Short = 1 To AllItemDtQ
                FilePut(fn, BD(i - 1), i)
            Next
            FileClose(fn)
            Return 0
        Catch ex As Exception
            FileClose(fn)
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' nm is the 1-based record number, as in ShopWrite.
    ''' </summary>
    Function BrkDnWrite(FileName As String, nm As Short, BD() As BrkDnType) As Short
        Dim fn As Integer = FreeFile()
        Try
            FileOpen(fn, FileName, OpenMode.Random, , , Len(BD(0)))
            FilePut(fn, BD(nm - 1), nm)
            FileClose(fn)
            Return 0
        Catch ex As Exception
            FileClose(fn)
            Return -1
        End Try
    End Function
    Public Sub GetNewBrkDn(ByRef BD As BrkDnType)
        ' Each of the MaxBrkDnQ slots gets an ID equal to its 1-based position and a name of
        ' BrkDnLen spaces.
        For i As Short = 1 To MaxBrkDnQ
            BD.ID(i - 1) = i
            BD.nam(i - 1) = Space(BrkDnLen)
        Next
        BD.RegQ = 1
        ' Runs after the loop, so it replaces slot 0's blank name while that slot's ID stays 1.
        BD.nam(0) = "その他"
    End Sub
    ''' <summary>
    ''' Same defaults as GetNewBrkDn, sized by MaxShopQ and ShopLen.
    ''' </summary>
    Public Sub GetNewShop(ByRef sp As ShopType)
        For i As Short = 1 To MaxShopQ
            sp.ID(i - 1) = i
            sp.nam(i - 1) = Space(ShopLen)
        Next
        sp.RegQ = 1
        sp.nam(0) = "その他"
    End Sub
    ''' <summary>
    ''' Old-layout defaults use MaxBrkDnQold slots but still pad names to BrkDnLen.
    ''' </summary>
    Public Sub GetNewBrkDnOld(ByRef BD As BrkDnTypeOld)
        For i As Short = 1 To MaxBrkDnQold
            BD.ID(i - 1) = i
            BD.nam(i - 1) = Space(BrkDnLen)
        Next
        BD.RegQ = 1
        BD.nam(0) = "その他"
    End Sub
    ''' <summary>
    ''' Old-layout defaults use MaxShopQold slots with names ShopLen wide.
    ''' </summary>
    Public Sub GetNewShopOld(ByRef SP As ShopTypeOld)
        For i As Short = 1 To MaxShopQold
            SP.ID(i - 1) = i
            SP.nam(i - 1) = Space(ShopLen)
        Next
        SP.RegQ = 1
        SP.nam(0) = "その他"
    End Sub
End Module
