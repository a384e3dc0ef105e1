Module mdlDvPr
    ''' <summary>
    ''' Module-level arrays start as Nothing, so DspFld must be ReDim'd before any element is set.
    ''' </summary>
    Public DspFld() As DspFldStrct
    Public DspFldQ As Short

    Public Const FontNamLen As Short = 30 '文字数は2バイト1として計算
    Public Const MaxFldLen As Short = 100 'ラベルの初期値
    Public Const MaxImageSize As Short = 300  'イメージ（ＱＲコード）の初期値

    Public Const MaxLineWidth As Short = 100  '線の太さは0-100 20101216
    Public MaxFldQ As Short
    Public Const MaxFldQmax As Short = 100
    Public Const FmNamLen As Short = 30

    ''' <summary>
    ''' Label size limits in millimetres: width 5 to 500, length 3 to 1000.
    ''' </summary>
    Public Const MaxLblX As Short = 500 'かなりのワイドプリンターでも500mm
    Public Const MinLblX As Short = 5   'ラベルプリンターではもうちょっと狭いかも
    Public Const MaxLblY As Short = 1000    'かなりの長尺プリンターでも1000mm
    Public Const MinLblY As Short = 3   '最初に設定した最低ライン
    Public FmDvFileLen As Short

    '論理削除用
    Public Const IdDelMark As Short = &H7F       'テーブルがＤＥＬＥＴＥされていることを示す印
    ''' <summary>
    ''' Deletion is logical: a record keeps its slot and carries IdDelMark, so a deleted count is
    ''' kept beside the record counts.
    ''' </summary>
    Public FmRegQ As Short       '書式のレコード数
    Public FmDtQ As Short        '書式データのレコード数
    Public FmDelQ As Short       '書式データのＤＥＬＥＴＥ済み数

    ''' <summary>
    ''' A two-character delimiter: control character 3 followed by "1". Because it differs from
    ''' TextLineDlmt, line breaks inside text never split printer data. Data in the older layout
    ''' uses vbNewLine for both.
    ''' </summary>
    Public Const PrDtDlmt As String = Chr(3) & "1"
    Public Const OldPrDtDlmt As String = vbNewLine '旧バージョンは普通の改行

    Public Const TextLineDlmt As String = vbNewLine

    Public Structure DspFldStrct
        Dim x As Single
        Dim y As Single
        Dim DspData As String
        Dim height As Single        '標準文字時の高さ
        Dim width As Single
    End Structure

    '-書式レコードの構造（全長=4+4+4+4+690=706）-----2011-4-21----------------
    ' 付属する書式データは、最大データ量695バイト  2007-05-19
    Public Structure FmDvStrct
        ''' <summary>
        ''' The dummy members hold their places in the layout. Keep member order and types unchanged
        ''' when adding fields.
        ''' </summary>
        Dim FmNam As String 'フォーマットデバイスファイル名
        Dim rec As Short    'レコード数 = Undeleted + Deleted
        Dim Lx As Single    '用紙の幅
        Dim Ly As Single    '用紙の長さ
        Dim PPx As Single   'プリンターポート物理サイズ
        Dim PPy As Single   'プリンターポート物理サイズ
        Dim PrPxOfst As Single  '物理原点から用紙原点へのオフセット
        Dim IntpltType As Short    '用紙からプリンターポートへのマッピング補間方法
        Dim dummy0 As Single

        Dim ScrlX As Short  'スクロール時の１クリック移動量
        Dim ScrlY As Short  'スクロール時の１クリック移動量
        Dim dummy2 As Short
        Dim dummy3 As Short
        Dim PPtype As Short        '用紙種別（シール用はタテ、連続紙はヨコ)
        Dim Tmgn As Single ' 2005-06-17   '用紙と基準サイズの差異（左及び上のマージン）
        Dim Lmgn As Single ' 2005-06-17
        Dim LblXq As Short		'ラベル数（横）2005-09-29VB6移行
        Dim LblYq As Short		'ラベル数（縦）2005-09-29VB6移行
        Dim LxInt As Single     '用紙間隔（横）2005-09-29VB6移行
        Dim LyInt As Single     '用紙間隔（縦）2005-09-29VB6移行
        Dim LoDrct As Short       '用紙・と(1)・よこ（2)       2005-09-29VB6移行
        Dim dummy4 As Short
        Dim LabelRatio As Single   '１ラベルの大きさ係数(1.0/1.2/1.4)font倍率
        Dim Drct As Short          'タテ・ヨコ
        Dim fldQ As Short
        ''' <summary>
        ''' A structure cannot size an array in its declaration, so FldDt is Nothing until it is
        ''' ReDim'd.
        ''' </summary>
        Dim FldDt() As DrvPrStrct
    End Structure

    Public Structure FmAllStrct
        Dim FM As FmDvStrct
        Dim PR As PrdtStrct
    End Structure

    Public Structure PrdtStrct
        Dim PrNam As String
        'NOT,一個のプリンタは複数の書式を持つ（前提）し、書式データは完全に独立(A4/印刷書式、Label/発送書式）
        '誰が一つの書式の構造を書き換えても、一つのプリンタに複数書式が定義されていて整合性は確保できる。
        Dim FmRec As Short  '対応する書式テーブルのレコード番号
        'dummyは今回の変更でFmFld（書式データ）を廃止する為に定義して郵便番号などの
        'IC化したICカードに対応するレジストリーと一致させる。全部被ってる時には改めて
        'ファイルの形にする。一番パターンとしてはあるかな？？
        Dim dummy1 As Integer  '２００５ー０４ーＶＢ４移行はこれで対応
        ' dummyではなく２００４年１２月２３日に修正
        '最後にはプリンタ依存データ、今回は、プリンタ名称、フォーマットデバイス名、用紙指定
        Dim dummy2 As Integer  '２００５ー０４ーＶＢ４移行はこれで対応
        Dim dummy3 As Integer
        Dim PrData As String '固有データ用 dummy&は10文字２０個でちゃんと指定（あとで削除）
    End Structure
    '-------------------------------------------------

    Public Structure PpSizeStrct
        Dim Nm As Short
        Dim Name As String
        Dim x As Single
        Dim y As Single
    End Structure

    Public Const SnMarkAsc As Short = 22    '7,15 ou added 98/06/16  Serial No 1 ou 98/6/2
    '                                    続紙プリンターモード識別子
    Public Const MaxSnLen As Short = 10     'Serial No is added too many  rivision 98/5/26
    ''' <summary>
    ''' A tilde inside serial-number text would be read as a separator.
    ''' </summary>
    Public Const SnDlmt As String = "~"

    Public Const PrNamLen As Short = 30 'プリンター名称文字列最大長

    Public PrDataLen As Short   '１プリンター　データの長さ(40,p.34)
    Public PrFileLen As Short   '１プリンター　書式ありなしで異なる
    Public FmAllFileLen As Integer

    ''' <summary>
    ''' One printable field: the same record carries text, 1D barcode, QR and line settings. The
    ''' Font members must stay in step with FontStrct.
    ''' </summary>
    Public Structure DrvPrStrct         '76バイト 2000-9-3
        Dim FldType As Short
        Dim Atrbt As Short              '属性線文字属性（右寄せなど）
        Dim x As Single                 '座標
        Dim y As Single
        Dim Rot As Short                '文字列回転
        Dim FldLen As Short             '文字列最大長
        Dim Pos As Short                '文字列始点位置（文字数）
        Dim ImgWidth As Short           'Image Field Width
        Dim ImgHeight As Short          'Image Field Height
        Dim LineWidth As Short          'line Field  width
        Dim LineType As Short           'line Field Type
        Dim FontName As String          '文字フォント種別  FontStrct に準拠
        Dim FontSize As Short           '文字大きさ  FontStrct に準拠
        Dim FontBold As Boolean         '太字属性 true=>bold  FontStrct に準拠
        Dim FontItalic As Boolean       '斜体属性 true=>italic  FontStrct に準拠
        Dim FontStrikethrough As Boolean '消し線属性 true=>strikethrough   FontStrct に準拠
        Dim FontUnderline As Boolean    '下線属性 true=>underline   FontStrct に準拠
        Dim FontForeColor As Integer    '文字カラー    FontStrct に準拠
        Dim dummy11 As Short
        Dim LfWidth As Short            '物理文字幅（ハーフ幅）
        Dim FontWdRatio As Single       '相対文字幅（ｘ倍角、ｘ1/2角　ｘ＝FontWidth,ハーフ1.0）
        Dim FontWeight As Short         '文字太さ
        Dim FontPitch As Short          '文数拡大（５０％単位）
        '
        Dim BcType As Short                '1次元バーコードの種類
        Dim Element As Double             '単位太さ　mm単位
        Dim BarHeight As Double            'バーの高さ　mm単位
        Dim Message As Short               'メッセージの種類
        Dim CheckChar As Short             'チェック機能の種類
        Dim BarRatio As Double             '太縦比
        Dim BlackRatio As Integer          '黒色太さ率
        Dim CharHeight As Double           '文字高さ　mm単位
        Dim CharWidth As Double            '文字幅　mm単位
        Dim BarColor As Integer            'バーコード用色
        Dim dummy21 As Integer
        '
        Dim QrModel As Short           'QRcodeのモデル番号
        Dim QrType As Short            'QRcodeデータタイプ（漢数字・固定）
        Dim QrLevel As Short           'QRcodeエラー補正レベル
        '
        Dim dummy22 As Short
    End Structure


    Public Function DrvPrInit(ByRef TestFlag As Short, ByRef Ptype As Short, ByRef UposF As Short, _
                              ByRef Punit As Short, ByRef BcBackCol As Integer, ByRef FontVtSetF As Boolean, _
                              Optional ByRef imgPath As String = Nothing, Optional ByVal ImgOfst As Single = 1.04, Optional ByVal intplt As Short = Nothing) As Short

    End Function

    Public Function SetNowPrName(ByVal PrName As String) As Short
        Return Nothing
    End Function

    Public Function GetPrinterName(ByRef dt() As String) As Integer

    End Function
    '現在の標準プリンター名を返す　2018-5-15　78-1-1
    Public Function GetNowPrinter() As String
        Dim txt As String = Nothing


        Return txt
    End Function

End Module
