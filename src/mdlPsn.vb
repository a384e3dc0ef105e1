' Keeps a table of up to nine user names and their stored passwords in one structure, which is
' saved as a single fixed-length record in a random-access file. PsnInfRead loads record 1 into
' the structure. When the file is missing or cannot be read, it builds a default table instead.
' PsnInfWrite stores the structure back as record 1. PsnRegModeSel asks which registration task to
' run, and DataFldrClear empties a folder. The structure's arrays must be sized by Initialize or
' PsnInfRead before any slot is indexed.
Option Strict Off
Option Explicit On
Module mdlPsn
    Public Structure PsnInfStrct
        Public PsnQ As Short            'ユーザ名登録数
        Public PsnNm As Short           '操作を行うユーザ名
        ''' <summary>
        ''' The fixed-array and fixed-string attributes give every element a set width, so Len(PI)
        ''' is constant and the whole table fits one record.
        ''' </summary>
        <VBFixedArray(MaxPsnQ - 1), VBFixedString(PsnNameLen)> Public PsnName() As String    'ユーザ名
        <VBFixedArray(MaxPsnQ - 1), VBFixedString(PsnPwLen)> Public PsnPw() As String       'パスワード（暗号）
        Public Sub Initialize()
            ReDim PsnName(MaxPsnQ - 1)
            ReDim PsnPw(MaxPsnQ - 1)
        End Sub
    End Structure
    Public Const PsnNameDsp As String = "ユーザ名"
    Public Const MaxPsnQ As Short = 9
    Public Const PsnNameLen As Short = 20
    Public Const PsnPwLen As Short = 20
    Private Const PwErTimes As Short = 10
    'ユーザ名設定処理用 work
    Public PsnWorkNm As Short
    'ユーザ名設定処理関連操作コマンド名コード
    Public Const PsnRegNm As Short = 1  'ユーザ名登録
    Public Const PsnOkNm As Short = 2   'ユーザ名選択決定
    Public Const PsnAddNm As Short = 3  'ユーザ名追加登録
    Public Const PsnDelNm As Short = 4  'ユーザ名削除
    Public Const PsnCnclNm As Short = -1
    Public Const PsnDelStartNm As Short = 10
    'ユーザ名設定処理モード設定関連
    Private Const NowMode As Short = 1  'ユーザ名情報訂正
    Private Const NewMode As Short = 2  'ユーザ名情報新規登録

    ''' <summary>
    ''' Returns NowMode (1) to register or correct the first entry, NewMode (2) to add an entry, or
    ''' -1 on cancel. The first button's wording depends on whether slot 0 holds a name.
    ''' </summary>
    Public Function PsnRegModeSel(ByVal PI As PsnInfStrct) As Integer
        Dim msg As String
        Dim PsnBut(1) As String
        Dim sts As Short
        If RtrimNull(PI.PsnName(0)) = "" Then
            PsnBut(NowMode - 1) = "現在のユーザ名とパスワードを登録する"
        Else
            PsnBut(NowMode - 1) = "現在のユーザ名とパスワードを訂正する"
        End If
        PsnBut(NewMode - 1) = "新規にユーザ名とパスワードを追加する"
PsnReSel:
        sts = frmSelect.SubMenu("ユーザ名の登録の作業選択", NowMode, NewMode, PsnBut, System.Windows.HorizontalAlignment.Left)
        ' Any negative menu result is treated as cancel.
        If sts < 0 Then
            PsnRegModeSel = -1
            Exit Function
        End If
        ' Adding is refused until the first name exists, and the menu is shown again, so NewMode
        ' is only returned once slot 0 is filled.
        If sts = NewMode And RtrimNull(PI.PsnName(0)) = "" Then
            msg = "現在のユーザ名が未登録です。" & vbCrLf _
                & "先に現在のユーザ名を登録してください。"
            MsgBox(msg, MsgBoxStyle.Critical)
            GoTo PsnReSel
        End If

        ' With MaxPsnQ = 9, choosing add when PsnQ is already 9 shows the limit and reopens the
        ' menu.
        If sts = NewMode And PI.PsnQ >= MaxPsnQ Then
            msg = "ユーザ名はこれ以上登録できません。" & vbCrLf _
            & "（ 登録最大数＝" & StrConv(Format(MaxPsnQ), VbStrConv.Wide) & " ）"
            MsgBox(msg, MsgBoxStyle.Critical)
            GoTo PsnReSel
        End If

        PsnRegModeSel = sts
    End Function

    Public Sub PsnInfRgst(ByVal file As String, ByRef PI As PsnInfStrct, ByVal PsnMode As Short)
        'ｳｨﾝﾄﾞｳ表示
        Dim frmPsnInf As New frmPsn
    End Sub

    Public Function PsnInfSlct(ByVal file As String, ByRef PI As PsnInfStrct) As Short
    End Function


    Private Function PsnInfDelete(ByVal DelNm As Short, ByRef PI As PsnInfStrct) As Integer
    End Function

    Private Function DataFldrCopy(ByVal SrcDir As String, ByVal DstDir As String) As Integer
    End Function

    ''' <summary>
    ''' Returns 0 when the folder is absent, left deleted, or recreated empty. Returns -1 after
    ''' showing the error message.
    ''' </summary>
    Private Function DataFldrClear(ByVal FldrName As String, ByVal AllFlag As Short) As Short
        Dim msg As String
        Dim Ex As Exception
        Try
            '選択されたユーザ名の設定をクリアして再設定可能にする
            If Not System.IO.Directory.Exists(FldrName) Then
                Return 0
            End If

            '１．指定したフォルダの中身を含めた全てを削除する
            DeleteDirectoryAll(FldrName)

            '２．削除しない場合はおわり
            If AllFlag Then
                Return 0
            End If

            '一旦削除してから再び作成
            System.IO.Directory.CreateDirectory(FldrName)
            Return 0

        Catch Ex
            msg = FldrName & "の個別削除処理に失敗しました。" & vbCrLf _
            & "( " & Ex.Message & " )"
            MsgBox(msg, MsgBoxStyle.Critical, "ユーザ名の削除")
            Return -1
        End Try
    End Function

    Public Sub PsnInfRead(ByVal file As String, ByRef PI As PsnInfStrct)
        Dim fno As Integer                                      ' ファイル番号
        Dim psninfobj As System.IO.FileInfo
        ' ファイルがなければ初期情報を作成
        Try
            psninfobj = New System.IO.FileInfo(file)
            If psninfobj.Exists Then
                ' ユーザ情報ファイル読込

                fno = FreeFile()                                ' ファイル番号の取得
                ' Record length equals Len(PI), so record 1 is the entire table.
                FileOpen(fno, file, OpenMode.Random, , , Len(PI))
                FileGet(fno, PI, 1)
                FileClose(fno)
            Else
                CreatePsnInf(PI)
            End If
        Catch Ex As Exception
            FileClose(fno)                                  ' クローズ
            MsgBox("ユーザ名情報読込みに失敗しました。")
            ' After a failed read, the table is reset to defaults so the caller still receives
            ' sized arrays.
            CreatePsnInf(PI)
        End Try
    End Sub

    Public Sub PsnInfWrite(ByVal file As String, ByVal PI As PsnInfStrct)
        Dim fno As Integer                                      ' ファイル番号

        '========================== ユーザ情報 書き込み
        Try
            fno = FreeFile()                                    ' ファイル番号の取得
            FileOpen(fno, file, OpenMode.Random, , , Len(PI))
            FilePut(fno, PI, 1)
            FileClose(fno)
        Catch Ex As Exception
            FileClose(fno)                                  ' クローズ
            MsgBox("ユーザ名情報書込みに失敗しました。")
        End Try
    End Sub
    Private Sub CreatePsnInf(ByRef PI As PsnInfStrct)
        'ユーザ名情報の新規作成
        Dim nm As Integer

        ' The new table counts slot 1 as registered and selected even though its name is still
        ' blank.
        PI.PsnQ = 1
        PI.PsnNm = 1
        ReDim PI.PsnName(MaxPsnQ - 1)
        ReDim PI.PsnPw(MaxPsnQ - 1)
        ' Slot numbers run from 1 to MaxPsnQ; ClearPsnInf maps slot nm to array index nm - 1.
        For nm = 1 To MaxPsnQ
            Call ClearPsnInf(nm, PI)
        Next
    End Sub
    Private Sub ClearPsnInf(ByVal nm As Integer, ByRef PI As PsnInfStrct)
        ' Entries are filled with spaces to their full fixed width, matching the record layout.
        PI.PsnName(nm - 1) = New String(" ", PsnNameLen)
        PI.PsnPw(nm - 1) = New String(" ", PsnPwLen)
    End Sub
End Module
