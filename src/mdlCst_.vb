' Declares user, print-setting and form-definition record types, plus the characters allowed for
' password entry. FsetForm205 holds arrays of DtOriStrct and DtDspStrct, and each DtOriStrct holds
' its own DtStrct array. The fixed-length string attributes give these records set sizes when
' written with VB file I/O.
Imports System

Imports BaseLib205
Imports CnstLib205

Module mdlCst_

    '''ユーザーデータの型
    Public Structure UsrInfStrct
        Dim DfltUsr As String
        Dim AcptNm As String
        Dim DbUsrNm As String
        Dim AuthLvl As Short
    End Structure

    Public Structure UsrRecStrct
        Dim UsrID As String
        Dim Pswd As String
        Dim Lvl As Short
        Dim dummy1 As Short
        Dim dummy2 As Integer
        Dim dummy3 As Double
    End Structure

    Public Structure PsSetStrct
        Dim Color As Short
        Dim CopyQ As Short
        Dim Dpi As Short
    End Structure

    'User認証キーボード入力制限文字
    'パスワード用
    '数字、アルファベット大文字、小文字、アンダーバー
    Public Const PswdInputKey As String = "1234567890abcdefghijkmnpqrstuvwxyz" _
         & "ABCDEFGHIJKLMNPQRSTUVWXYZ_-+"

    '地域毎の日付フォーマットの指定（Short-date pattern）
    '1st>>'/':区切り文字,'''0'・'yyyy':年'MM'・'M':月'dd'・'d':日'
    '2nd>>'3'・'M月d日':日本語 ＊ただし、この場合Win95動作は無い模様'
    Public Structure FsetForm205
        Dim FormNam As String
        Dim FormNumQ As Short
        Dim Drct As Short    'タテの時１
        Dim DtType() As Short '

        Dim SelF As Boolean
        Dim DvpXID As String  'ＵＡＤプリンタフォーマットＩＤ

        Dim DtOri() As DtOriStrct
        Dim DtDsp() As DtDspStrct
    End Structure

    'Fixed_length_string
    '全て固定長
    Public Structure DtOriStrct
        ''' <summary>
        ''' Fixed at 12 characters; VB file routines pad or truncate to that length.
        ''' </summary>
        <VBFixedString(12)> Dim OriNam As String   'データセットＩＤ
        Dim DtQ As Short         'データ登録数
        Dim DtStNum As Short     '最初の登録データ''dをイニシャライズして順番にカウントアップする変数
        'ＵＡＤプリンタデータＩＤ
        Dim Dt() As DtStrct
    End Structure

    Public Structure DtDspStrct
        ''' <summary>
        ''' 24 plus 4 characters, so each entry's strings take a fixed 28.
        ''' </summary>
        <VBFixedString(24)> Dim Dsp As String
        <VBFixedString(4)> Dim dummy As String
        'ＵＡＤプリンタフォーマットＩＤ
        Dim Drct As Short
    End Structure

    '全角文字内容
    Public Structure DtStrct
        <VBFixedString(12)> Dim Nam As String
        <VBFixedString(4)> Dim dummy As String
    End Structure


End Module
