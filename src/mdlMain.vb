Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports Velrodex.BaseLib205
Imports Velrodex.Module1

Partial Module mdlMain
  '***********************************************************************
  '           ひとりで使うかんたん家計簿  HhafMain用モジュール
  '***********************************************************************
  '
  '   <<< バージョンアップ時のチェックポイント一覧 >>>
  '
  '    プログラムファイル名、タイトル名、バージョン表示
  '    FormLoad
  '    アイコンデータ (コントロール、ファイル)
  '    データファイルパス名、ファイル名ヘッダー、プライマリー、ルート
  '    製作社名
  '    ヘルプファイルの名称、保管場所のパスとファイル名
  '
  '***********************************************************************

  '---------------------------------------------------------------------------------------------------------------------------------------------------
  '                       　アプリケーション初期設定
  '---------------------------------------------------------------------------------------------------------------------------------------------------

  Public frmMain As New MainWindow
  ''' <summary>
  ''' Each sub window is one shared instance. SetSubFormSize and GetSubFormSize copy their sizes to
  ''' and from IT.FormWidth and IT.FormHeight, and most prompts in this module go through frmMsg.
  ''' </summary>
  Public frmMsg As New MsgWindow
  Public frmSelect As New SelWindow
  Public frmDin As New DinWindow
  Public frmNumBd As New NumBdWindow
  Public frmSplash As New SplsWindow
  Public Grid205 As New DataGrid205Cls
  '---------------------------------------------------------------------------------------------------------------------------------------------------
  '                           Form位置兼用コマンドボタン配列インデックス
  '---------------------------------------------------------------------------------------------------------------------------------------------------
  Enum FormPos
    ''' <summary>
    ''' These values index IT.FormWidth and IT.FormHeight. Counting from MainForm = 0, SelForm is 4,
    ''' MsgForm 5, DinForm 6 and NumBdForm 7, which are the four sub window slots that
    ''' SetSubFormSize and GetSubFormSize use.
    ''' </summary>
    MainForm
    TblMxForm
    TtlForm
    DiaryForm
    SelForm
    MsgForm
    DinForm
    NumBdForm
  End Enum

  ''' <summary>
  ''' InitialPrcs switches on cmd - TestF with cmd fixed at 0. TestF 0 gives case 0, the full
  ''' version with DemoF False. TestF 1 gives case -1, and InitialPrcs returns -1 before the splash
  ''' window appears.
  ''' </summary>
  Public Const TestF As Short = 0               'Tストアー用:0=無効 1=有効
  ''' <summary>
  ''' Set only in InitialPrcs. The demo branch also appends " Demo" to Version.
  ''' </summary>
  Public DemoF As Boolean                       'Tストアー用:0=フル 1=デモ
  Public Const DemoLimitDay As Short = 20       'デモ用の使用可能期間(日)

  Public Const VtFontSetFlag As Boolean = True  'デフォルト及び基本フォントの設定
                                                ' 2016/06/12 True:VS12(VB)
  Public Const IniPrcsType As Short = 1         '初期設定ファイル処理-1.実行時コピー・2.自動作成

  '--------------< プログラム名、タイトル名、バージョン表示 >----------------------2006/09/06
  Public Const Provider As String = "Copyright (C) 2000-2011" & ChrW(12288) & "zenroza associates inc."
  ''' <summary>
  ''' Besides titling every MsgBox, this name is a folder name in FileNamSetBase
  ''' (Documents\205\&lt;ProgramName&gt;\), so changing it moves the whole user data root and hides
  ''' existing data.
  ''' </summary>
  Public Const ProgramName As String = "ひとりで家計簿ｆ"     'アプリケーション名(f:フル f_:デモ)
  ''' <summary>
  ''' Shown on the splash window together with Version.
  ''' </summary>
  Public Const ProgramFile As String = "Elvara205f"
  Public Const VersionNm As String = "1.0.0.1"
  ''' <summary>
  ''' Filled at run time by InitialVarSet as " Ver. " plus VersionNm, so a demo suffix can be
  ''' appended later in InitialPrcs.
  ''' </summary>
  Public Version As String
  Public Const UsrLateDays As Short = 10

  '----------------------------------------------------------------------------
  '                       入出金データ処理用
  '----------------------------------------------------------------------------
  Public FmDataType As Integer                  'ファイル種別 1=RandomAccess 2=Access系
  ''' <summary>
  ''' Set True by Utility after a new settings file has been registered and written.
  ''' </summary>
  Public SystemChangeF As Boolean

  '----------------------------------------------------------------------------
  '                   トップメニュー項目識別数（番号）定数
  '----------------------------------------------------------------------------
  Public Const MenuQ As Short = 5
  Public Const MenuCancelNm As Short = -1

  ''' <summary>
  ''' Top menus are numbered in thousands and each submenu number falls inside its menu's thousand
  ''' block, for example MregInit 4600 under Menu4 4000. Utility matches its argument against these
  ''' values.
  ''' </summary>
  Public Const Menu1 As Short = 1000             'メニュー１（データファイル処理）
  Public Const MenuFileNm As Short = 1000        'メニュー１（データファイル処理）
  Public Const MfilSaveIo As Short = 1100        '　サブメニュー番号
  Public Const MfilSave As Short = 1200          '　サブメニュー番号
  Public Const MfilLoad As Short = 1300          '　サブメニュー番号
  Public Const MfilReStart As Short = 1400       '　サブメニュー番号
  Public Const MfilEnd As Short = 1600           '　サブメニュー番号

  Public Const Menu2 As Short = 2000             'メニュー２（編集処理）
  Public Const MenuEditNm As Short = 2000        'メニュー２（編集処理）
  Public Const MedCut As Short = 2010            '　サブメニュー番号
  Public Const MedCopy As Short = 2020           '　サブメニュー番号
  Public Const MedPaste As Short = 2030          '　サブメニュー番号
  Public Const MedSort As Short = 2050           '　サブメニュー番号
  Public Const MedDelete As Short = 2060         '　サブメニュー番号
  Public Const MedInSert As Short = 2070         '　サブメニュー番号
  Public Const MedMove As Short = 2080           '　サブメニュー番号
  Public Const MedSaveIo As Short = 2100         '　サブメニュー番号

  Public Const Menu3 As Short = 3000             'メニュー３（表示切替処理）
  Public Const MenuDspNm As Short = 3000         'メニュー３（表示切替処理）
  Public Const MdspTotal As Short = 3100         '　サブメニュー番号
  Public Const MdspDiary As Short = 3200         '　サブメニュー番号

  Public Const Menu4 As Short = 4000             'メニュー４（登録処理）
  Public Const MenuRegNm As Short = 4000         'メニュー４（登録処理）
  Public Const MregItem As Short = 4100          '　サブメニュー番号
  Public Const MregBgt As Short = 4200           '　サブメニュー番号
  Public Const MregPsn As Short = 4300           '　サブメニュー番号
  Public Const MregAcc As Short = 4400           '　サブメニュー番号
  Public Const MregInit As Short = 4600          '　サブメニュー番号

  Public Const Menu5 As Short = 5000             'メニュー５（ヘルプ機能）
  Public Const MenuHelp As Short = 5000              'メニュー５（ヘルプ機能）
  Public Const MhlpHelp As Short = 5100              '　サブメニュー番号
  Public Const MhlpVer As Short = 5300               '　サブメニュー番号

  '----------------------------------------------------------------------------
  '                       プライマリー(サフィックス)定数
  '----------------------------------------------------------------------------
  Public Const RgPrim As String = ".hhv"    '内行再設定用
  ''' <summary>
  ''' Entry files and control files of an account share this suffix. FileBackUpPrcs is given "*"
  ''' plus this suffix, so one backup or restore covers both kinds together.
  ''' </summary>
  Public Const IoPrim As String = ".usr"    '入力出力ＵＳＲファイル(主に入出金データ)のプライマリー
  ''' <summary>
  ''' Template files for bank accounts carry this suffix. TableInitPrcs renames the copies to RgPrim
  ''' once they are in an account folder.
  ''' </summary>
  Public Const TbBankPrim As String = ".tbv"    '入力出力テーブルファイル
  Public Const DrPrim As String = ".hhv"    'データ取り出し時、データ追加時に使用

  '----------------------------------------------------------------------------
  '                       データファイルパス名・ファイル名関連
  '----------------------------------------------------------------------------
  Public RootDataPath                     'ユーザー・アカウントデータファイル(ここから下を追加)
  ''' <summary>
  ''' RootDataPath plus "Data&lt;n&gt;\" for the selected user, set by FileNamSetBase. For example,
  ''' user 3 gives ...\Data3\. The settings file, the account file and every Acc&lt;n&gt; folder are
  ''' below it.
  ''' </summary>
  Public DataPath As String
  ''' <summary>
  ''' DataPath plus "Acc&lt;AccNm&gt;\", for example "...\Data1\Acc0\" for cash or "...\Data1\Acc4\"
  ''' for account 4. The UserPrcs loop leaves it pointing at the last slot's folder, so
  ''' FileNamSetAcc must run before TableInitPrcs or FileBackUpPrcs use it.
  ''' </summary>
  Public DataAccPath As String
  ''' <summary>
  ''' DataAccPath plus "BU\". FileBackUpPrcs copies table and entry files between this folder and
  ''' DataAccPath.
  ''' </summary>
  Public BkUpAccPath As String
  Public Const DataPathHd As String = "Data"  'データファイルパス 項目名・内訳名・店名等用データパスヘッダー 必ず固定
  Public Const BkUpPathX As String = "BU\"  'データファイルパス ﾊﾞｯｸｱｯﾌﾟ用データパスヘッダー 必ず固定
  Public Const AccPathHd As String = "Acc"  '口座別パスヘッダー

  '---------------< データファイル名ヘッダー >-----------------------------
  Public InitFile As String                   'データ初期設定ファイル

  Public TbItemFile As String                 '項目名データファイル
  Public TbBrkDnFile As String                '内訳名データファイル
  Public TbShopFile As String                 '店名データファイル

  Public HelpFile As String                   '標準ヘルプファイル
  Public SubHelpFile As String                '補助ヘルプファイル

  Public AccFile As String                    '口座名データファイル

  ''' <summary>
  ''' Full path prefix of the entry files of the current account, set by FileNamSetAcc. AccPrcs
  ''' copies it into ElvaraInf.IoHead.
  ''' </summary>
  Public ElvaraIoHd As String                        '家計簿 入出金データファイル名ヘッダー(後ろにID&Primaryを付加)
  Public ElvaraInfHd As String         '                    入出金単月文字数記録データファイル名ヘッダー

  Public BgtHd As String

  ''' <summary>
  ''' The settings file name. FileNamSetUsr places it directly in DataPath, so all accounts of one
  ''' user share it.
  ''' </summary>
  Private Const InitFilex As String = "INIT" & RgPrim
  Private Const ElvaraIoHdx As String = "Io"             '家計簿 入出金データファイル名ヘッダー(後ろにID&Primaryを付加)
  Private Const ElvaraInfHdx As String = "Inf"             '家計簿 入出金単月文字数記録データファイル名ヘッダー
  Private Const BgtHdx As String = "Bgt"

  ''' <summary>
  ''' Relative names. PsnInfRead and PsnInfSlct receive them as they are, and InitialPrcs has
  ''' already changed the current directory to the application folder, so they resolve there rather
  ''' than under DataPath.
  ''' </summary>
  Public Const PsnInfFile As String = "PsnInf" & RgPrim  '管理ファイル名
  Public Const PsnNameFile As String = "PsnName" & RgPrim

  ''' <summary>
  ''' Only the names are kept here; InitialVarSet builds the public HelpFile and SubHelpFile values
  ''' from them with AddAppPath.
  ''' </summary>
  Private Const HelpFileX As String = "HhafMain.chm" '標準ヘルプファイル
  Private Const SubHelpFileX As String = "HhafSub.chm" '補助ヘルプファイル

  ''' <summary>
  ''' Per-account table file names. FileNamSetAcc joins them to DataAccPath, so each account has its
  ''' own item, breakdown, shop and account-name tables.
  ''' </summary>
  Private Const TbItemFileX As String = "TBITEM" & RgPrim  '項目名データファイル
  Private Const TbBrkDnFileX As String = "TBBRKDN" & RgPrim   '内訳名データファイル
  Private Const TbShopFileX As String = "TBSHOP" & RgPrim  '店名データファイル
  Private Const AccFileX As String = "ACCOUNT" & RgPrim      '口座名データファイル

  '------------------------------------------------------------------------------------------------------------
  '                         背景イメージデータ  04/10/2011 Ver2.05 追加
  '------------------------------------------------------------------------------------------------------------
  Public Const BgImagePath As String = "Images\"      '03/28/2012

  Public DfltBgImageFile As String
  Private Const DfltBgImageFileX As String = "BG_壁紙.gif"  '初期表示時の背景画像ファイル

  '------------------------------------------------------------------------------------------------------------
  '                         アイコン番号
  '------------------------------------------------------------------------------------------------------------
  Public Const IconQ As Short = 5
  Public Const IconTotalNm As Short = 1
  Public Const IconPrNm As Short = 2
  Public Const IconRegNm As Short = 3
  Public Const IconSubNm As Short = 4
  Public Const IconEndNm As Short = 5

  '---------------------------------------------------------------------------------------------------------------------------------------------------
  '                          個人名ファイル管理テーブル  05/04/2011
  '---------------------------------------------------------------------------------------------------------------------------------------------------
  Public PsnInf As PsnInfStrct        '現在選択されている個人名ファイルの保管指定

  ''' <summary>
  ''' Taken from PsnInf.PsnName at PsnNm - 1 with trailing nulls removed. The print routines use it
  ''' as the user name when the stored print user name is empty.
  ''' </summary>
  Public PsnName As String                            'ファイルデータ用ユーザー設定名

  '---------------------------------------------------------------------------------------------------------------------------------------------------
  '                   口座情報ファイルデータサブルーチンテーブル  01/05/2012
  '---------------------------------------------------------------------------------------------------------------------------------------------------
  Public Const AccNameDsp As String = "口座名"    '口座名 規定値 ユーザーが変更可能
  ''' <summary>
  ''' AccPrcs uses this label as AccName when AccNm is 0. For accounts it uses the registered name
  ''' at AccNm - 1 instead.
  ''' </summary>
  Public Const CashNameDsp As String = "現金"
  ''' <summary>
  ''' AccLink.ElvaraInf runs from 0 to MaxAccQ with slot 0 for cash, so accounts use slots 1 to 20.
  ''' AccInf arrays hold 20 names indexed by account number minus 1.
  ''' </summary>
  Public Const MaxAccQ As Short = 20              '口座数の最大
  ''' <summary>
  ''' Matches the VBFixedString(24) width of AccInfStrct.AccName.
  ''' </summary>
  Public Const AccNameLen As Short = 24           '口座名文字数

  Public AccInf As AccInfStrct

  ''' <summary>
  ''' Selects the account: 0 is cash and 1 to MaxAccQ are accounts. It drives the paths in
  ''' FileNamSetAcc, the AccLink slot in AccPrcs and the per-account print titles at AccNm - 1.
  ''' UserPrcs uses it as its loop variable and sets it back to 0.
  ''' </summary>
  Public AccNm As Short
  Public AccName As String                            'ファイルデータ用ユーザー設定名
  Public AccIdNm() As Short                           '口座名選択用ID番号テーブル

  '---------------------------------------------------------------------------------------------------------------------------------------------------
  '                       参照、更新用フォームの内訳コンボボックス内訳部サブルーチンテーブル
  '---------------------------------------------------------------------------------------------------------------------------------------------------
  Public IT As InitStrct

  ''' <summary>
  ''' When the flag argument of a table fill is nonzero, this entry goes first at index 0, so list
  ''' index i shows rank i - 1. TblDel and the fills rely on that one-row offset.
  ''' </summary>
  Public Const NoDtIn As String = "（入力なし）"           ' 2016/09/08 「（入力なし）」に変更
  ''' <summary>
  ''' Nine digits fit the standard field, and MaxMoneyAllSp allows two more characters for the sign.
  ''' MaxMoney is the largest nine-digit value.
  ''' </summary>
  Public Const MaxMoneySp As Short = 9                  '最大金額 標準 枠の文字数
  Public Const MaxMoneyAllSp As Short = 11              '最大金額＋符号文字数
  Public Const MaxMoney As Integer = 999999999          '最大金額 標準 枠内の最大値
  ''' <summary>
  ''' Derived by ITset from IT.FstMonthQ. ElvaraReadInit copies it into ElvaraInf.NowMonthQ on every
  ''' load.
  ''' </summary>
  Public FstNowMonthQ As Short                          '初期設定値上書き時の今月数
  ''' <summary>
  ''' ITset clamps IT.FstMonthQ to the range MinFstNowMonthQ to MaxFstNowMonthQ when it sets
  ''' FstNowMonthQ.
  ''' </summary>
  Public Const MaxFstNowMonthQ As Short = 12            '初期設定今月数の最大値
  Public Const MinFstNowMonthQ As Short = 2             '初期設定今月数の最小値

  ''' <summary>
  ''' Bounds for IT.MaxOnDataQ. ElvaraReadInit can raise IT.MaxOnDataQ to one above the loaded entry
  ''' count, and ITset sets it to 500.
  ''' </summary>
  Public Const MaxMaxOnDataQ As Short = 1500            'メモリ内に保持できる最大データ数
  Public Const MinMaxOnDataQ As Short = 100             'メモリ内に保持できる最小データ数
  Public NowDtQ As Short                                '現在の入出金データ数 - 20/06/2009

  '---------------------------------------------------------------------------------------------------------------------------------------------------
  '                       項目名・内訳名・店名データ用ファイル
  '---------------------------------------------------------------------------------------------------------------------------------------------------
  '---------------------------------------------------------------------------------------------------------------------------------------------------
  '                               項目名データ関連  整理中 22/10/2011
  '---------------------------------------------------------------------------------------------------------------------------------------------------

  Public ItemDtQ(1) As Short                          '項目数
  ''' <summary>
  ''' Registered item count per direction. Only ranks 0 to ItemRegQ(io) - 1 of ItemId are shown or
  ''' searched in rank order.
  ''' </summary>
  Public ItemRegQ(1) As Short                         '項目別登録にデータ数
  ''' <summary>
  ''' Maps rank to a 1-based slot in ItemDt: the name at rank r is ItemDt(io, ItemId(io, r) - 1).
  ''' TblLearn and TblDel reorder only these slot numbers, so a name and its breakdown and shop
  ''' tables stay at the same slot.
  ''' </summary>
  Public ItemId(1, 99) As Short                       '登録件数
  Public ItemDt(1, 99) As String                      '登録データ
  Public Const ItemLen As Short = 20                  '項目名の文字数

  ''' <summary>
  ''' One entry per combined item number minus 1: indexes 0 to 99 are income slots 1 to 100 and 100
  ''' to 199 are expense slots 1 to 100. For example, expense slot 7 uses BrkDnDt(106).
  ''' </summary>
  Public BrkDnDt(199) As BrkDnType                    '内訳データ
  Public Const BrkDnLen As Short = 40                 '内訳名の文字数

  ''' <summary>
  ''' Same indexing as BrkDnDt. It is Private, so the other modules reach shop names only through
  ''' TableSetShop, TblAdd, TblDel and TblLearn.
  ''' </summary>
  Private ShopDt(199) As ShopType                     '店名データ
  Public Const ShopLen As Short = 30                  '店名の文字数

  ''' <summary>
  ''' Dirty flags per table: 0 items, 1 breakdowns, 2 shops. TblDel and TblLearn set them, and
  ''' TableWrite writes each flagged table and clears its flag.
  ''' </summary>
  Public TableChangeF(2) As Short                     'テーブルデータ変更済フラグ(0=項目名 1=内訳名 2=店名)

  '----------------------------------------------------------------------------
  '                       家計簿入出金データフォーマット
  '----------------------------------------------------------------------------
  Public ELVARA() As ElvaraStrct                            '入出金データバッファー

  Public Const ElvaraRecLen As Integer = 108             '1データ全体のバイト長

  ''' <summary>
  ''' Year values that mark a deleted row and the end of the data.
  ''' </summary>
  Public Const DelYear As Short = 8888                '削除行の年設定値
  Public Const DlmtYear As Short = 9999               '終了行の年設定値
  Public Const FstMaxRec As Short = 500               '1シート当りの最大入出金データ件数

  ''' <summary>
  ''' Fifty years of history. ElvaraInfStrct.Initialize uses it to size IoInf and DataQ, matching
  ''' their VBFixedArray(49) bounds.
  ''' </summary>
  Private Const MaxRegYearQ As Short = 50

  ''' <summary>
  ''' Working summary of the account in use. AccPrcs copies it from the AccLink slot, refreshes it
  ''' and stores it back only on the path that returns 0.
  ''' </summary>
  Public ElvaraInf As ElvaraInfStrct                        '単月入出金 文字数 記録データ

  ''' <summary>
  ''' Holds one ElvaraInf summary per slot after UserPrcs, together with the link work arrays of
  ''' AccLinkStrct.
  ''' </summary>
  Public AccLink As AccLinkStrct                      '口座連動用ワーク
  ''' <summary>
  ''' Set from GetAccLinkOn in AccPrcs and cleared again there when the link item names cannot be
  ''' registered in the item table.
  ''' </summary>
  Public AccLinkOnFlag As Boolean                     'ACCリンク処理中フラグ

  '********************************************************************************
  '               口座別データファイル定数
  '
  '********************************************************************************
  Public TbInitPath As String = "TbInit\"          'テーブルデータ用初期ファイルパス(現金)
  ''' <summary>
  ''' Template folders for seeding: TbInitPath above is used for cash and this one for accounts.
  ''' Both start as relative names, and FileNamSetBase prefixes RootDataPath to each of them.
  ''' </summary>
  Public TbBankInitPath As String = "TbBankInit\"  'テーブルデータ用初期ファイルパス
  Public DrHd As String = "Dr"              '各口座用データファイル番号ヘッダー
  Public DrIdHd As String = "DrId"          'データファイル名ワーク番号指定用ヘッダー

  ''' <summary>
  ''' Two reserved item names, index 0 for the income side and 1 for the expense side. AccPrcs sets
  ''' them, and CheckItemNameAcc and TableSetShop compare item names against them.
  ''' </summary>
  Public ItemNameAcc() As String                        '口座連動用項目名指定
  Public ItemNameAccHelp As String                      '口座連動時のヘルプ用項目名

  '********************************************************************************
  '               各ヘルプ用サブメニューコードID定数
  '
  '********************************************************************************
  '-------------------------------------------------------------
  '                   Select
  '-------------------------------------------------------------
  Public Const HelpID_SelMode As Short = 100       'モード選択
  Public Const HelpID_Date As Short = 101          '日付入力
  Public Const HelpID_Item As Short = 102          '項目名
  Public Const HelpID_BrkDn As Short = 103         '内訳名
  Public Const HelpID_Shop As Short = 104          '店名
  Public Const HelpID_Money As Short = 105         '入出金
  Public Const HelpID_Matrix As Short = 106        'マトリックス

  '-------------------------------------------------------------
  '                   Menu3 Set
  '-------------------------------------------------------------
  Public Const HelpID_Total As Short = 200         '累計

  '-------------------------------------------------------------
  '                   Menu4 Regist
  '-------------------------------------------------------------
  Public Const HelpID_TBL As Short = 300           '項目名、内訳名、店名　メニュー
  Public Const HelpID_BGT As Short = 400           '予算設定　メニュー
  Public Const HelpID_INI As Short = 500           'オプション　メニュー
  Public Const HelpID_PrSet As Short = 600          '印刷用紙設定
  Public Const HelpID_USR As Short = 700           '個人データ　メニュー
  Public Const HelpID_Utility As Short = 800       '補助作業　メニュー
  Public Const HelpID_SaveLoad As Short = 810       '家計簿データ読込み保存　メニュー
  '-------------------------------------------------------------
  '       Menu4/HelpID_USR 個人データ名
  '-------------------------------------------------------------
  Public Const HelpID_PsnReg As Short = 900         '個人データの登録処理
  Public Const HelpID_PsnSel As Short = 910         '個人データの選択処理

  '-------------------------------------------------------------
  '       Menu4/HelpID_Acc 口座
  '-------------------------------------------------------------
  Public Const HelpID_Acc As Short = 1000            '口座名登録
  Public Const HelpID_AccReg As Short = 1010         '口座名登録

  '-------------------------------------------------------------
  '                   Menu5 Diary
  '-------------------------------------------------------------
  Public Const HelpID_Diary As Short = 1100         'Diary

  '---------------------------------------------------------------------------------------------------------------------------------------------------
  '                       項目名・内訳名・店名データ用ファイル
  '---------------------------------------------------------------------------------------------------------------------------------------------------
  '            RegQ,ID() テーブル用 11/16/2011
  '***************************************************************************************************************************************************

  Public Const ItemInDtQ As Short = 100           '入金最大テーブル数
  ''' <summary>
  ''' ItemInDtQ also serves as the offset of combined item numbers: expense slot n becomes ItemInDtQ
  ''' + n, as GetItemRegNm and TableSetShop compute.
  ''' </summary>
  Public Const ItemOutDtQ As Short = 100          '出金最大テーブル数
  ''' <summary>
  ''' One hundred income plus one hundred expense items, the same as the 200 entries of BrkDnDt and
  ''' ShopDt.
  ''' </summary>
  Public Const AllItemDtQ As Short = 200          '入金＋出金

  '------------< 内訳・店名テーブル標準登録数 (インデックスは0開始から)--------------
  Public Const MaxBrkDnQ As Short = 100           '１項目のテーブル登録数最大数
  ''' <summary>
  ''' The Old structures below hold fifty names each, against MaxBrkDnQ and MaxShopQ of one hundred
  ''' in the current structures.
  ''' </summary>
  Public Const MaxBrkDnQold As Short = 50           '１項目のテーブル登録数最大数

  Public Const MaxShopQ As Short = 100            '１項目のテーブル登録数最大数
  Public Const MaxShopQold As Short = 50            '１項目のテーブル登録数最大数

  ''' <summary>
  ''' Three-dimensional budget table; it is not sized in this module.
  ''' </summary>
  Public ItemBgt(,,) As Integer                       '項目別予算設定計算値(月別)

  ''' <summary>
  ''' Passed to Elvara_Ttl.TotalPrint by PrintTotalData, one value for A4 paper and one for B5.
  ''' </summary>
  Public Const MaxPrLineQA4 As Short = 55         'マーカー矢印エリア定数(A4タテ)
  Public Const MaxPrLineQB5 As Short = 52         'マーカー矢印エリア定数(B5タテ)

  Public Const BsColTbList As Integer = &HE8F0FF
  Public Const BsColTbList2 As Integer = &HF0FFE8
  '-----< フォーム幅、高さ チェック用 12/08/2013 >-----
  Public MaxFormWidth As Short                    '最大幅
  ''' <summary>
  ''' InitialVarSet sets both values from the primary screen's bounds, so other screens do not
  ''' affect these limits.
  ''' </summary>
  Public MaxFormHeight As Short                   '最大高さ
  ''' <summary>
  ''' Lower size limits and the standard size for forms.
  ''' </summary>
  Public Const MinFormWidth As Short = 300        '最小幅
  Public Const MinFormHeight As Short = 300       '最小高さ
  Public Const DftFormWidth As Short = 715        '標準デフォルト幅 (X8 fontL　長辺数63 A4内枠 24字*2 40金額字)
  Public Const DftFormHeight As Short = 480       '標準デフォルト高さ

  '---------------------- データテーブル・文字フォント定数
  Public BsFontName As String     'Selデータテーブル・標準文字フォント 04/03/2011
  ''' <summary>
  ''' Set by InitialFontSet: BsFontName is the main face and BsFontNameP the proportional one.
  ''' </summary>
  Public BsFontNameP As String    'Selデータテーブル・標準文字フォント
  '---------------------------------------------- 押しボタンの大きさを標準設定
  Public BsBtnWidth As Integer             'Minボタンの標準幅 05/09/2011
  ''' <summary>
  ''' Button sizes chosen by InitialFontSet for each display size step; for example step 0 gives 55
  ''' by 30.
  ''' </summary>
  Public BsBtnHeight As Integer            'Minボタンの標準高さ

  ''' <summary>
  ''' Fixed at 25 by InitialControlSet.
  ''' </summary>
  Public SbarHeight As Short      '画面下部のオプションボタン等のステータス行の高さ 2018/03/07

  '---------------------------------------------- ＡＣACCESS ＤＡＴＡ Defalt Value 23/01/2012 Add 
  Public Const MaxPrintQ As Integer = 1000000           '最大印刷データ数
  Public Const MaxSheet As Short = 30000                '最大シート数

  '----------------------------------------------------------------------------
  '                       イメージデータファイル
  '                            アイコン、タイトル 2018/01/09
  '----------------------------------------------------------------------------
  Public MainTitleImage As System.Windows.Media.Imaging.BitmapImage
  ''' <summary>
  ''' Loaded by InitialVarSet from relative URIs and handed to the splash window by InitialPrcs, so
  ''' InitialVarSet must run before SplashOn.
  ''' </summary>
  Public MainIcon As System.Windows.Media.Imaging.BitmapImage                  '2018/01/09
  Public MainIconImage As System.Windows.Media.Imaging.BitmapImage            '2018/01/09

  '***************************************************************************************************************************************************
  '   ここから各処理
  '***************************************************************************************************************************************************

  '----------------------------------------------------------------------------
  '           変数の初期値設定
  '----------------------------------------------------------------------------
  Public Sub InitialVarSet()

    '-------------------< Version 表示 >----------------------------2006/09/19
    Version = " " & "Ver. " & VersionNm                 'Const⇒ 変数に変更するため

    '----< ウインドウタイトル 06/19/2011 >----
    GetWinSize(WinTitleHeight, WinMenuHeight, WinFrameWidth)  'ウインドウタイトル'2016/06/24

    '-----< フォーム幅、高さ チェック用 11/08/2013 >-----
    MaxFormWidth = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width
    ' Both maximum values come from the primary screen's full bounds, taskbar included.
    MaxFormHeight = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height

    '----------< ヘルプファイルのパスを取得 >-----------------
    HelpFile = AddAppPath(HelpFileX)
    ' The help paths depend on AddAppPath and not on the current directory, so later ChDir calls
    ' do not change them.
    SubHelpFile = AddAppPath(SubHelpFileX)            '12/05/2013

    '----------< 背景イメージのパスを取得 >-----------------
    DfltBgImageFile = AddAppPath(BgImagePath & DfltBgImageFileX)

    ' The title image and icon are created only here; if InitialVarSet has not run they stay
    ' Nothing when InitialPrcs passes them to SplashOn.
    MainTitleImage = New System.Windows.Media.Imaging.BitmapImage(New Uri("Elvara205ftitle.gif", UriKind.Relative))
    MainIcon = New System.Windows.Media.Imaging.BitmapImage(New Uri("Elvara205f.ico", UriKind.Relative))                         '2018/01/09

    BtnCursorType = System.Windows.Input.Cursors.Hand         ' 2016/01/09

    '  ファイル構造の創設 
    PsnInf.Initialize()
    ' AccInf.Initialize gives its name and ID arrays MaxAccQ entries each. Until these calls run,
    ' the structures' arrays are Nothing and cannot take data read from file.
    AccInf.Initialize()

    '----------------------------------------------------------------------------
    '                   入出金データサマリー
    '----------------------------------------------------------------------------
    ElvaraInf.Initialize()
    ' ElvaraInf.Initialize sizes IoInf to 50 years by 12 months and DataQ to 50 years, the shapes
    ' that the reads of entry information expect.
    IT.Initialize()       '13/08/2013 一旦名称戻す

    '----------------------------------------------------------------------------
    '                   標準テーブルデータ
    '----------------------------------------------------------------------------
    '------------------< 内訳・店名 (200件のインデックスは0-199) >----------------- 20/09/2011
    BrkDnDt.Initialize()
    ' These call the array's own Initialize method, not the per-element Initialize subs of
    ' BrkDnType and ShopType.
    ShopDt.Initialize()
  End Sub

  '----------------------------------------------------------------------------
  '           入出金データワークの初期値設定
  '----------------------------------------------------------------------------
  Public Sub InitialElvara(ByRef Elvara As ElvaraStrct)
    ' Only the three strings are cleared; dates, amounts, balance and account fields keep what the
    ' caller's structure already held.
    Elvara.Item = ""
    Elvara.BrkDn = ""
    Elvara.ShopName = ""
  End Sub

  '---------------------------------------------------------------------------------------------------------------------------------------------------
  '                                最初に処理する初期設定場所
  '---------------------------------------------------------------------------------------------------------------------------------------------------
  Public Function InitialPrcs(ByRef f As MainWindow) As Short    '共通LIBS用NEW Ver.05 22/10/2011
    Dim cmd As Short, RetVal As Short
    Dim PathInfo As DirectoryInfo

    ' The current drive and directory are moved to the application folder so that relative names
    ' such as PsnInfFile resolve there. AccPrcs does the same again.
    ChDrive(VB.Left(My.Application.Info.DirectoryPath, 1))        'カレントドライブの指定"C:\" 
    ChDir(My.Application.Info.DirectoryPath)
    '-----< 変数の初期化 >----------------------------------------------------------------------------------------
    InitialVarSet()           '変数等初期化

    '-------------------------------------------------------------------------------------
    '               プログラムの市販版、デモ版の切り替え部分
    '-------------------------------------------------------------------------------------
    cmd = 0
    ' With cmd fixed at 0: TestF 0 gives case 0, the full version, and TestF 1 gives case -1,
    ' which ends startup with -1. The demo case would need cmd - TestF = 1.
    Select Case cmd - TestF     '2011 試験用制御値
      Case -1
        Return -1
      Case 0                                    '**** 市販版 ****
        DemoF = False
      Case 1                                    '***** デモ版 *****
        DemoF = True
        Version = Version & " Demo"
    End Select

    '-----< Splashウィンドウ表示 >-------------------------------------'07/06/2011
    With frmSplash
      ' 2018/01/09
      .SplashOn(MainIcon, MainTitleImage, ProgramName, ProgramFile & " (" & Version & ")", Provider, 0, "", 0)
    End With

    '-------------------------------------------------------------------------------------------------------------------------------
    '                                           ユーザー・アカウント初期システム設定処理
    '-------------------------------------------------------------------------------------------------------------------------------
    On Error GoTo FilePrcsErr                           'エラーの時ジャンプ

    ' The error trap covers only the steps from here on; errors in InitialVarSet or in the splash
    ' call are not caught by FilePrcsErr.
    PsnInfRead(PsnInfFile, PsnInf)            '個人情報ファイルの準備 
    '-----< その他 Defalt Value 再設定 20/01/2012 >----------
    IT.IoDspSize = 0                          'データ表示サイズ 0=X8font 1=X9font
    IT.FormColorType = 0
    '--------------------------< システム関連設定 08/11/2012 >
    InitialControlSet(IT)

    '-------------------------------------------------------- 個人データファイル選択処理 ------- 05/06/2011
    RetVal = PsnInfSlct(PsnInfFile, PsnInf)     'ユーザーデータファイル場所の選択
    If RetVal < 0 Then Return -1                '選択画面でキャンセルされた

    '-----< データファイルパス、ファイル関連 再設定 20/01/2012 >-------07/06/2011
    PsnName = RtrimNull(PsnInf.PsnName(PsnInf.PsnNm - 1))

    ' Must follow PsnInfSlct, because DataPath is built from PsnInf.PsnNm. A selected person 2
    ' gives ...\205\<ProgramName>\Data2\.
    FileNamSetBase()                                    'ファイルパス設定

    ' DirectoryInfo.Create also creates missing parent folders, so the Documents subfolders above
    ' DataPath appear at the same time.
    PathInfo = New DirectoryInfo(DataPath)              'データパス
    If PathInfo.Exists = False Then                     'フォルダーがない時
      PathInfo.Create()                                 'フォルダーを作成
    End If

    '-----< データファイル関連  - 設定 20/01/2012 Add
    FileNamSetUsr()

    '****************************** プリンタデータ初期化
    MaxFldQ = 100
    ' Printer setup comes last. The results of these two calls are kept in RetVal but do not
    ' change the 0 that is returned.
    RetVal = DrvPrInit(0, 0, 0, 0, &HFFFFFF, False, " ", 1.04F, 0)
    RetVal = SetNowPrName(IT.PrinterName)     'プリンタ ver02 23/01/2012

    '****************************** 終了
    Return 0

' Any runtime error after the trap lands here: its description is shown with the program name as
' title, and -1 is returned.
FilePrcsErr:                                          'エラーの時ジャンプ
    RetVal = MsgBox(Err.Description, MsgBoxStyle.Exclamation, ProgramName)   'エラー処理
    Return -1

  End Function

  '----------------------------------------------------------------------------
  '             ユーザーロード処理 Ver.2 10/01/2012
  '----------------------------------------------------------------------------
  Public Function UserPrcs() As Short             'ver.2 
    ' Second startup step; it needs InitFile and AccFile from InitialPrcs. It loads or creates the
    ' settings, applies ITset, reads the account list and fills one AccLink.ElvaraInf entry for
    ' each slot from 0 to MaxAccQ. It returns 0 on every path shown.
    Dim RetVal As Short                           '変数 09/03/2011          
    Dim ni As Integer                       ' 2016/09/16

    '----------------------------------------< 初期設定テーブルの読み込み >-----------------11/01/2012
    RetVal = InitRead(InitFile, IT)               'データの読込
    ' A nonzero result from InitRead means the file gave no usable settings, so InitDefault fills
    ' IT instead. Both routes then pass through ITset.
    If RetVal Then InitDefault(IT)              '初期値が作られていない時は新規作成 11/01/2012

    ' ITset assigns fixed values to the IT fields it lists, such as FstMonthQ 3, MaxOnDataQ 500
    ' and AccLinkF 0, and derives FstNowMonthQ. Fields it does not touch keep what InitRead or
    ' InitDefault stored.
    ITset()   '初期設定テーブル情報から各表示機能へセット 08/11/2012

    '------------------------------------------------< 口座情報テーブル読込み >-------------------------------------------------------------
    AccRead(AccFile, AccInf)

    '------------------------------------------------< 口座別連動テーブル(Group)記録 >-------------------------------------------------------------
    ReDim AccLink.ElvaraInf(MaxAccQ)      '0 を現金用に使用
    For ni = 0 To MaxAccQ
      '------------------------------------------------------------------------------------------------
      '     全ての口座についてAcc'No'のファイル情報を読込み
      '------------------------------------------------------------------------------------------------
      AccNm = ni

      ' Each slot gets its own folder. For slot 3 the heads become DataPath & "Acc3\Io" and
      ' DataPath & "Acc3\Inf", both with the IoPrim suffix.
      With AccLink.ElvaraInf(AccNm)
        .Initialize()

        '-----< 連動テーブル入出金データファイル関連 再設定 20/01/2012 >-------02/16/2012
        DataAccPath = DataPath & AccPathHd & Format(AccNm, "") & "\"
        ' These are the same values that FileNamSetAcc later gives ElvaraIoHd and ElvaraInfHd for
        ' that AccNm, so AccPrcs can overwrite the heads without changing the files they point to.
        .IoHead = DataAccPath & ElvaraIoHdx
        .IoPrim = IoPrim

        '-----< 連動テーブル入出金データ制御ファイル関連 初期設定 20/01/2012 >-------02/16/2012
        .InfHead = DataAccPath & ElvaraInfHdx
        .InfPrim = IoPrim

        '***************************************************************************
        '                   口座別データファイルの取得
        '***************************************************************************
        RetVal = GetElvaraInf(AccLink.ElvaraInf(AccNm))            '入出金データ関連データファイルの状況を読み込む 11/23/2011
      End With
    Next

    ClearLinkData()

    ' After the loop DataAccPath still names the Acc20 folder; AccPrcs calls FileNamSetAcc to
    ' point it at the chosen account again.
    AccNm = 0                         'データセット完了

    Return 0
  End Function

  '----------------------------------------------------------------------------
  '                口座関連初期設定処理 Add Sub 01/05/2012
  '----------------------------------------------------------------------------
  Public Function AccPrcs(ByRef f As MainWindow) As Short           'VB2015 01/05/2011 
    Dim RetVal As Short                           '変数
    Dim PathInfo As DirectoryInfo

    '------------< 口座名サブルーチンエラー対応 01/13/2012 >----------------
    On Error GoTo OpenFileErr                         'エラーの時ジャンプ

    ' TableInitPrcs changes into the account folder and back, so this call starts each preparation
    ' from the application folder.
    ChDrive(VB.Left(My.Application.Info.DirectoryPath, 1))      'カレントドライブの指定"C:\" 
    ChDir(My.Application.Info.DirectoryPath)

    '---------------------------- 口座名( Sub処理 Ver.2 01/13/2012
    FileNamSetAcc()
    ' For example, AccNm 2 reads AccInf.AccName(1) with trailing nulls removed. AccName is later
    ' the default print title for accounts.
    If AccNm = 0 Then
      AccName = CashNameDsp
    Else
      AccName = RtrimNull(AccInf.AccName(AccNm - 1))                      'データ用ユーザー設定名の取得 01/16/2012
    End If

    '---------< Updata 11/18/2011 >---------------------------
    '入出金データのPrimaryフォルダまたはファイルがない時
    If Dir(DataAccPath, FileAttribute.Directory) = "" Or Dir(DataAccPath & "*.*") = "" Then

      ' Reached when the account folder is missing, or exists with no files in it; the two Dir
      ' tests treat both cases alike. The folder is created and then filled from the template by
      ' TableInitPrcs.
      PathInfo = New DirectoryInfo(DataAccPath)
      If PathInfo.Exists = False Then                           'フォルダーがない時
        PathInfo.Create()                                       'フォルダーを作成
      End If
      ' Lets pending window messages run before the template copy starts.
      System.Windows.Forms.Application.DoEvents()               'イベント強制実行

      '----< インストール時テーブルデータの初期ファイルを作成 >-----
      RetVal = TableInitPrcs()    'テーブルデータ用初期ファイルコピー処理
      ' TableInitPrcs has already shown its own message, so AccPrcs only stops here with -1.
      If RetVal Then Return -1
    End If

    '----< 標準テーブル関連初期設定 バックアップフォルダー >----------
    PathInfo = New DirectoryInfo(BkUpAccPath)              'データパス
    If PathInfo.Exists = False Then                        'フォルダーがない時
      PathInfo.Create()                                   'フォルダーを作成
    End If

    '-----------------------------------------------------------------------------------------------------------
    '                                口座連動時の項目名設定
    '-----------------------------------------------------------------------------------------------------------
    ReDim ItemNameAcc(1)
    ' TableSetShop and CheckItemNameAcc compare item names against these exact strings, so
    ' changing them makes names already stored in item tables stop counting as link items.
    ItemNameAcc(0) = "{口座より入金}"       ' 2016/09/16
    ItemNameAcc(1) = "{口座へ出金}"         ' 2016/09/16
    ItemNameAccHelp = "{口座･･･}"           'HELP用項目名

    '----< 付加口座が設定されている場合の項目名登録テーブルへの自動登録 >-----
    AccLinkOnFlag = GetAccLinkOn()                        '口座連動動作の設定

    '----< テーブル関連ファイル初期設定 11/04/2013 >--->>>>>>>>>>>>
    '-----------------------------------< 項目名データ >---------------------
    Do                                                    '最新ファイル
      ' Read, then back up or restore: a result of 0 from the read makes FileBackUpPrcs copy the
      ' file to BU and return 0, so the loop ends. A nonzero read result asks whether to restore;
      ' a restore returns 1 and the read runs again; a refusal or a copy error returns -1.
      ' Capacities are reset on each pass.
      ItemDtQ(0) = ItemInDtQ
      ItemDtQ(1) = ItemOutDtQ
      RetVal = MxItemRead(TbItemFile, ItemRegQ, ItemId, ItemDt) 'ファイルデータ読込み
      RetVal = FileBackUpPrcs(TbItemFile, "項目名データ", RetVal)
      If RetVal < 0 Then Return -1
    Loop Until RetVal <> 1

    Dim io As Integer
    For io = 0 To 1
      ' Both controls of each direction are filled through TableSetItem with flag 1, so NoDtIn is
      ' row 0 and the names follow in ItemId rank order.
      TableSetItem(f.cboITEM(io), ItemRegQ(io), ItemId, ItemDt, io, 1) '項目名
      TableSetItem(f.lstITEM(io), ItemRegQ(io), ItemId, ItemDt, io, 1) '項目名
    Next

    If AccLinkOnFlag = True Then                            'ACCリンク処理中のときチェック
      ' CheckTableItemAcc returns -1 when the table is full or the write fails. Linking is then
      ' turned off in IT and in AccLinkOnFlag for this session.
      RetVal = CheckTableItemAcc(f, ItemRegQ, ItemId, ItemDt)
      If RetVal < 0 Then
        IT.AccLinkF = 0                                     '連動処理をOFFに設定
        AccLinkOnFlag = False                               'ACCリンク処理OFF
      End If
    End If

    '---------------------------------------------------------------------------------
    '                           テーブルファイル 内訳・店名 ファイル
    '---------------------------------------------------------------------------------
    Do                                                    '最新ファイル
      ' The same read, back up or restore loop as for item names, applied to the breakdown table
      ' file.
      RetVal = BrkDnAllRead(TbBrkDnFile, BrkDnDt)                          '内訳データファイルの読み込み
      RetVal = FileBackUpPrcs(TbBrkDnFile, "内訳・備考データ", RetVal)
      If RetVal < 0 Then Return -1
    Loop Until RetVal <> 1

    Do                                                    '最新ファイル
      ' The same loop again for the shop table file.
      RetVal = ShopAllRead(TbShopFile, ShopDt)                             '店名データファイルの読み込み
      RetVal = FileBackUpPrcs(TbShopFile, "店名・相手先データ", RetVal)
      If RetVal < 0 Then Return -1
    Loop Until RetVal <> 1

    '-----------------------------------------------------------------------------------------------------------
    '                           口座別入出金データ初期設定ファイルの準備
    '-----------------------------------------------------------------------------------------------------------
    ElvaraInf = AccLink.ElvaraInf(AccNm)

    '-----< 連動テーブル入出金データファイル関連 再設定 20/01/2012 >-------02/16/2012
    ElvaraInf.IoHead = ElvaraIoHd
    ' The heads are reset from the values FileNamSetAcc built, which match what UserPrcs stored
    ' for the same slot.
    ElvaraInf.IoPrim = IoPrim
    '-----< 連動テーブル入出金データ制御ファイル関連 初期設定 20/01/2012 >-------02/16/2012
    ElvaraInf.InfHead = ElvaraInfHd
    ElvaraInf.InfPrim = IoPrim

    Do                                                        '最新ファイルにて設定 01/03/2011
      ' The summary is read again on each pass, so after a restore the loop works from the
      ' restored control file.
      RetVal = GetElvaraInf(ElvaraInf)                              '入出金データ関連データファイルの状況を読み込む 11/23/2011

      ' A GetElvaraInf result of 0 means the control file exists, so the entries are read. Any other
      ' result skips the read.
      If RetVal = 0 Then RetVal = ElvaraReadInit()               'Infファイルがある時
      ' A 1 from either GetElvaraInf or ElvaraReadInit means no entries are left. A new settings file is
      ' registered, and AccPrcs returns 1 without storing ElvaraInf back.
      If RetVal = 1 Then                                    '入出金データがすべて削除されている時
        RetVal = InitRgst(InitFile, IT)   '登録ファイルの作成 09/13/2010
        If RetVal Then Return -1                                          'ファイル処理エラー
        ITset()                           '登録初期設定テーブルからファイル処理変数へデータセット 06/13/2011

        Return 1
      End If

      ' The pattern makes the backup or restore cover every IoPrim file of the account folder.
      RetVal = FileBackUpPrcs("*" & IoPrim, "入出金データ", RetVal) 'バックアップファイル対応 2/8/97
      If RetVal < 0 Then Return -1
    Loop Until RetVal <> 1
    '------------------------------------------------< 口座別連動テーブル(Group)記録 >-------------------------------------------------------------
    AccLink.ElvaraInf(AccNm) = ElvaraInf

    Return 0

' Runtime errors anywhere after the trap show their description and return -1, without storing
' ElvaraInf back into AccLink.
OpenFileErr:                        'error 
    RetVal = MsgBox(Err.Description, MsgBoxStyle.Exclamation, ProgramName)
    Return -1
  End Function

  '----------------------------------------------------------------------------
  '           テーブル用初期テーブル定数用内訳データ設定
  '----------------------------------------------------------------------------
  Private Sub GetTestBrkDn(ByVal BD() As BrkDnType, ByVal ItemDtQ() As Short, ByVal ItemDt(,) As String)
    Dim itI1 As Short, itI2 As Short
    Dim tmpQ As Short

    For itI1 = 0 To 1
      For itI2 = 1 To ItemDtQ(itI1)
        BD(itI1 * ItemDtQ(0) + itI2 - 1).RegQ = 50
        For tmpQ = 1 To BD(itI1 * ItemDtQ(0) + itI2 - 1).RegQ
          BD(itI1 * ItemDtQ(0) + itI2 - 1).nam(tmpQ - 1) = RTrim(ItemDt(itI1, itI2 - 1)) & ":" & StrConv(Format(tmpQ, ""), VbStrConv.Wide)
        Next
      Next
    Next
  End Sub

  '----------------------------------------------------------------------------
  '     　サブフォームのフォームサイズ設定
  '----------------------------------------------------------------------------
  Sub SetSubFormSize(ByVal IT As InitStrct)             ' 2016/06/30
    ' Pushes the saved sizes from IT into the four sub windows. GetSubFormSize does the reverse,
    ' so a size change survives only if GetSubFormSize runs before IT is saved.
    With frmSelect
      .SelFormWidth = IT.FormWidth(FormPos.SelForm)         'サイズ設定 5/12/97
      .SelFormHeight = IT.FormHeight(FormPos.SelForm)
    End With

    With frmMsg
      .MsgFormWidth = IT.FormWidth(FormPos.MsgForm)         'サイズ設定 5/12/97
      .MsgFormHeight = IT.FormHeight(FormPos.MsgForm)
    End With

    With frmDin
      .DinFormWidth = IT.FormWidth(FormPos.DinForm)         'サイズ設定 5/12/97
      .DinFormHeight = IT.FormHeight(FormPos.DinForm)
    End With

    With frmNumBd
      .NumFormWidth = IT.FormWidth(FormPos.NumBdForm)       'キーボード右側 5/12/97
      .NumFormHeight = IT.FormHeight(FormPos.NumBdForm)
    End With
  End Sub

  '----------------------------------------------------------------------------
  '     　サブフォームのフォームサイズ取得
  '----------------------------------------------------------------------------
  Sub GetSubFormSize(ByRef IT As InitStrct)             ' 2016/06/30
    ' IT is passed ByRef so that the sizes read back reach the caller's structure; SetSubFormSize
    ' takes a copy because it only reads.
    With frmSelect
      IT.FormWidth(FormPos.SelForm) = .SelFormWidth                         'サイズ記録
      IT.FormHeight(FormPos.SelForm) = .SelFormHeight
    End With

    With frmMsg
      IT.FormWidth(FormPos.MsgForm) = .MsgFormWidth                         'サイズ記録
      IT.FormHeight(FormPos.MsgForm) = .MsgFormHeight
    End With

    With frmDin
      IT.FormWidth(FormPos.DinForm) = .DinFormWidth                         'サイズ記録
      IT.FormHeight(FormPos.DinForm) = .DinFormHeight
    End With

    With frmNumBd
      IT.FormWidth(FormPos.NumBdForm) = .NumFormWidth       'キーボード右側 5/12/97
      IT.FormHeight(FormPos.NumBdForm) = .NumFormHeight
    End With
  End Sub

  '----------------------------------------------------------------------------
  '     　　　　データ保管場所の取得
  '----------------------------------------------------------------------------
  Public Function GetDataPath(ByVal PsnNm As Short) As String   '06/19/2011
    ' Person 0 is treated as person 1, so both give "Data1\"; person 5 gives "Data5\". The result
    ' is relative, and FileNamSetBase puts RootDataPath in front of it.
    If PsnNm = 0 Then PsnNm = 1    '11/28
    Return DataPathHd & Format(PsnNm, "") & "\"
  End Function

  '----------------------------------------------------------------------------
  '     　　　　　　テーブル標準データの設定処理
  '----------------------------------------------------------------------------
  Private Function TableInitPrcs() As Short       'テーブルデータの初期設定ファイル処理

    ' Seeds an account folder from a template folder: TbInitPath for cash, TbBankInitPath for
    ' accounts. Returns 0 on success, and -1 when the template folder is missing or the copy
    ' fails, after a critical message. It needs DataAccPath and AccNm to name the same account.
    Dim hFaccDir As String                        ' 2016/09/16
    Dim RetVal As Short
    Dim InitPath As String          'テーブルデータ用初期ファイルパス

    If AccNm = 0 Then                             '現金の時
      InitPath = mdlMain.TbInitPath               '現金用初期設定データの場所指定
    Else                                          '口座の時
      InitPath = TbBankInitPath                   '口座用初期設定データの場所指定
    End If

    '------------------------------------------------------------------------------------------------
    '                               必要なデータファイルがない時
    '------------------------------------------------------------------------------------------------
    If Dir(InitPath, FileAttribute.Directory) = "" Then
      ' Dir with the Directory attribute returns an empty string when the template folder is
      ' absent, and nothing can be seeded then.
      RetVal = -1       'データ初期ファイルの設置がない時、処理不能 05/18/2011
    Else
      '------------< 初期設定用 Primaryﾌｧｲﾙをセット 11/18/2011 >------
      If CopySub("*.*", InitPath, DataAccPath, 1, "") Then
        ' A nonzero result from CopySub is treated as a failed copy of the template files into
        ' DataAccPath.
        RetVal = -1
      Else
        '-----------------------------------------------< Rename テーブル初期設定用テーブル >-----------07/27/2012 
        If AccNm <> 0 Then                                '口座の時
          ' Dir and Rename take names relative to the current directory, so it is
          ' switched to the account folder and switched back afterwards.
          ChDir(DataAccPath)
          ' Dir with a pattern returns the first match, and each later Dir() call returns the next
          ' match until it returns an empty string.
          hFaccDir = RTrim(Dir("*" & TbBankPrim))         '旧名称を新名称にファイル名の変更処理 09/14/2010 作成
          Do While hFaccDir <> ""
            ' Drops the TbBankPrim suffix and adds RgPrim, so "TBITEM.tbv" becomes
            ' "TBITEM.hhv".
            Rename(hFaccDir, VB.Left(hFaccDir, Len(hFaccDir) - Len(TbBankPrim)) & RgPrim)
            hFaccDir = Dir()
          Loop
          ' Switching back keeps relative names such as PsnInfFile resolving against the
          ' application folder.
          ChDir(My.Application.Info.DirectoryPath)
        End If
        RetVal = 0
      End If
    End If

    ' One message covers both failure cases, the missing template folder and the failed copy.
    If RetVal Then MsgBox("テーブルデータ用初期ファイルが異常です" & vbCrLf & "プログラムを終了します。", MsgBoxStyle.Critical)
    Return RetVal

  End Function

  '----------------------------------------------------------------------------
  '         テーブルデータのファイル処理前のバックアップ(処理失敗時を含む）
  '----------------------------------------------------------------------------
  Private Function FileBackUpPrcs(ByVal DataFile As String, ByVal DataName As String, ByVal flag As Short) As Short
    ' flag is the result of the read that came before: 0 copies the file from DataAccPath into
    ' BkUpAccPath and returns 0, or -1 on a copy error. Nonzero asks the user; No gives -1, and
    ' Yes copies the backup back and returns 1, or -1 on a copy error. Only the file part of
    ' DataFile is used, so a pattern such as "*.usr" works too.
    Dim argfile As String = ""    ' 2016/11/26 ファイル名
    Dim argpath As String = ""    ' 2016/11/26
    Dim msg As String                                     ' 2016/09/16
    Dim RetVal As Short
    Dim FlagRet As Short

    Dim dspath As String            ' 2016/11/26
    Dim db2path As String           ' 2016/11/26

    '-----< データファイル保管場所指定 >---------------------------
    dspath = DataAccPath
    ' Both folders come from the current account's globals, so FileNamSetAcc must have run for the
    ' same AccNm that the file belongs to.
    db2path = BkUpAccPath

    '----------------------------------< パスとファイル名の分離 >-------------------- 06/01/2013
    GetPathFile(DataFile, argpath, argfile)

    ' 0 means the previous read succeeded, so the good file becomes the new backup.
    If flag = 0 Then                                        'ファイルの作成が正常に終了している時
      '----------------------------------------------------------------------------------------------------------------------
      '                                   ファイル更新に伴うバックアップファイルの更新処理
      '----------------------------------------------------------------------------------------------------------------------

      RetVal = CopySub(argfile, dspath, db2path, 0, "")       'データベースクラスに修正 07/06/2011 

      ' A nonzero CopySub result is a failed copy.
      If RetVal Then                                          'ファイル処理エラー
        FlagRet = -1
      Else
        FlagRet = 0
      End If

    Else
      '-----------------------------------------------------------------------------------------------------------------------
      'ファイル更新未完のため、前回立ち上げ時のデータ(既にバックアップ済み)に戻す処理                   07/06/2011
      '-----------------------------------------------------------------------------------------------------------------------

      msg = DataName & "が異常です。前回立ち上げ時のデータに戻します。" & vbCrLf _
        & "(前回の登録部分は削除されます)" & ChrW(12288) & ChrW(12288) & "よろしいですか？"

      With frmMsg
        ' Focus starts on button 2 for this prompt only; it is set back to 1 afterwards so later
        ' prompts keep their usual focus.
        .MsgFocusNm = 2                                               'YES(2):NO(3) 小変更 
        RetVal = frmMsg.MsgYesNo(msg, DataName & "異常", Nothing, 1, 0, 0)   'YesNoメッセージ 等
        .MsgFocusNm = 1                                               'YES(2):NO(3) 小変更 
      End With

      ' A nonzero MsgYesNo result means the user declined; the files stay as they are and the
      ' caller stops with -1.
      If RetVal Then                                          '戻さない時     29/06/2011
        FlagRet = -1
      Else
        ' The backup from the last good read overwrites the data file; the message warns that
        ' later entries are lost.
        RetVal = CopySub(argfile, db2path, dspath, 0, "")     'バックアップデータを戻す(VB2015)
        If RetVal Then                                        'ファイル処理エラー
          FlagRet = -1
        Else
          ' 1 makes the caller's Do loop read the restored file again.
          FlagRet = 1                                         '前回のファイルに戻した
        End If
      End If
    End If

    Return FlagRet
  End Function

  '----------------------------------------------------------------------------
  '           項目名登録数表示
  '----------------------------------------------------------------------------
  Public Sub ItemRegQon(ByVal lblRegQ() As System.Windows.Forms.ToolStripStatusLabel)    ' 2016/10/31
    '----------------------------------------------------------------------------
    lblRegQ(1).Text = StrConv(Format(ItemRegQ(0), ""), VbStrConv.Wide, 0)     '入金項目登録数-05/04/2011
    ' Labels 1 and 3 receive the income and expense item counts in full-width digits, so a count
    ' of 12 shows as "１２".
    lblRegQ(3).Text = StrConv(Format(ItemRegQ(1), ""), VbStrConv.Wide, 0)     '出金項目登録数

  End Sub

  '----------------------------------------------------------------------------
  '           入出金年月の設定
  '----------------------------------------------------------------------------
  Public Function ElvaraReadInit() As Short
    ' Resets the current year and month to 0 and the month count to FstNowMonthQ, then loads every
    ' entry into ELVARA when AllDataQ is nonzero. Returns 0 when done or when there is no data;
    ' any nonzero ElvaraRead result is returned as it is, and negative ones are also shown as a
    ' message first.
    Dim RetVal As Short
    Dim tms2 As String, tms3 As String
    '-------< 入出金年月の設定 >--------------------------------------
    ElvaraInf.NowYear = 0
    ElvaraInf.NowMonth = 0                                               '今月数
    ElvaraInf.NowMonthQ = FstNowMonthQ                                  '今月数

    ' AllDataQ 0 means there is nothing on file, so the read is skipped and the buffer count is
    ' set to 0.
    If ElvaraInf.AllDataQ = 0 Then                                       'データファイルがない時
      'ファイル読込みをしないでデータ無しの場合を設定
      NowDtQ = 0                                                      '現在のデータ数
      DataPosF = -2
    Else                                                              'データがある時、すべてを読込む

      '----------------------- 入出金入力データのフォーマット Ver2  2005/01/01
      RetVal = ElvaraRead(ElvaraInf, NowDtQ, ELVARA, 0)                        'データの新規読込み

      ' A positive result is passed back without a message; AccPrcs treats 1 as all entries
      ' deleted.
      If RetVal Then                                                  'データがない時
        If RetVal < 0 Then                                            'エラー処理
          tms2 = "入出金ﾃﾞｰﾀの読込みに失敗しました。"
          tms3 = "入出金データの読込み"
          frmMsg.MsgOK(tms2, tms3, Nothing, 0, 0)
        End If

        Return RetVal
      End If

      ' The buffer has just been loaded from file, so the change flag starts cleared.
      InDtChngF = False                                               '入出金データ変更時フラグ
      '#### 読込んだデータの件数再設定 12/18/2009
      If (NowDtQ + 1) > IT.MaxOnDataQ Then
        ' The limit only grows: 620 loaded entries with MaxOnDataQ 500 give 621, and a smaller
        ' load leaves it unchanged.
        IT.MaxOnDataQ = NowDtQ + 1
      End If
    End If

    Return 0                                                          '正常終了
  End Function

  '----------------------------------------------------------------------------
  '               口座連動 or 口座単独を取得
  '----------------------------------------------------------------------------
  Public Function GetAccLinkOn() As Boolean        ' ver2 
    '----------------------------------------< 連動処理中の時 Ver.1 05/05/2011 >----------------

    If AccInf.AccQ > 0 And IT.AccLinkF > 0 Then
      ' True only with at least one registered account and linking switched on in IT; And
      ' evaluates both sides.
      Return True
    Else
      Return False
    End If

  End Function

  '----------------------------------------------------------------------------
  '     　      　　　　　　 　シリアルナンバーを取得
  '----------------------------------------------------------------------------
  Public Function GetDateSN(ELVARA As ElvaraStrct) As Integer           'Included in UsrDataStrct with VB6.0 05/20/2011
    ' New DateTime throws on an impossible date, such as month 0 or day 31 in a 30-day month.
    ' ToOADate gives whole day numbers because the time is midnight, and these are converted to
    ' Integer.
    Dim dt As New DateTime(ELVARA.year, ELVARA.Month, ELVARA.day)          'シリアルナンバーへ変換
    Return dt.ToOADate()                                          ' 2016/10/08
  End Function

  '----------------------------------------------------------------------------
  '        ボックス上の登録テーブルデータのどの位置にある
  '    かを求める関数 - tbl:ボックス名 dtx:指定データ
  '----------------------------------------------------------------------------
  Public Function SrchTable(ByVal tbl As Object, ByVal dtx As String) As Short

    ' Returns the index of the first item whose right-trimmed text equals dtx without trailing
    ' nulls, or -1 when dtx is empty or not found. tbl is late bound and needs an Items
    ' collection; the index includes a NoDtIn row if the list has one.
    Dim TextTable As String = RtrimNull(dtx)    'データ(NULLコード除く)
    Dim ItNm As Short                           'データボックスアイテム番号

    '-------< 無データの時 >----------------
    If Len(TextTable) = 0 Then Return -1       'データがない時

    SrchTable = -1
    ' The comparison uses RTrim only, so list texts must already be free of nulls to match.
    For ItNm = 0 To CType(tbl.Items.Count - 1, Short)
      If RTrim(tbl.Items.Item(ItNm)) = TextTable Then
        SrchTable = ItNm
        Exit For
      End If
    Next
  End Function

  '-----------------------------------------------------------------------------------------------------------------------------------------------------
  '                   項目名チェック
  '-----------------------------------------------------------------------------------------------------------------------------------------------------
  Public Function SrchItemDt(ByVal dtx As String, InOutF As Short) As Short
    ' Scans ItemDt in slot order over ItemDtQ(InOutF) slots, not in rank order. Returns the
    ' combined number, slot + InOutF * ItemDtQ(0): expense slot 4 with ItemDtQ(0) = 100 gives 104.
    ' Returns 0 when dtx is blank or no slot matches.
    Dim ItemTx As String = RTrim(dtx)            'ItemDT名称チェック ⇒ 注意、追加複写された項目名末尾の空白を削除
    Dim ItNm As Short
    Dim flg As Short

    If Len(ItemTx) = 0 Then Return 0            'データがない時

    flg = 0
    For ItNm = 1 To ItemDtQ(InOutF)
      If RTrim(ItemDt(InOutF, ItNm - 1)) = ItemTx Then flg = 1 : Exit For
    Next
    If flg Then
      ' After Exit For, ItNm still holds the slot that matched.
      Return ItNm + InOutF * ItemDtQ(0)
    Else
      Return 0   '該当する項目名がない
    End If
  End Function

  '-----------------------------------------------------------------------------------------------------------------------------------------------------
  '                   内訳テーブルデータセット
  '-----------------------------------------------------------------------------------------------------------------------------------------------------
  Public Sub TableSetBrkDn(ByRef box As Object, ByVal ItemNm As Short, ByVal flag As Short)
    ' Fills box for combined item number ItemNm: optionally NoDtIn first, then the breakdown names
    ' in rank order, rank r showing nam(ID(r) - 1). For example, ItemNm 103 reads BrkDnDt(102).
    ' ItemNm below 1 leaves only the optional NoDtIn row.
    Dim tbcal As String
    Dim BrnNm As Short, Brn As Short, cnt As Short

    With box                                              'BoxはListBoxに限定 2014/02/12
      .Items.Clear()                                    'データ初期化
      If flag Then .Items.Add(NoDtIn)               ' 2016/09/08
      '-------------------< 内訳テーブルデータセット >--------------------------------- 04/19/2009
      If ItemNm < 1 Then GoTo NoSetting

      '--------------< 内訳名テーブルデータセット Ver2 11/16/2011 >---------------
      BrnNm = BrkDnDt(ItemNm - 1).RegQ
      ' Only the first RegQ ranks are listed; slots outside them are not shown.
      For cnt = 1 To BrnNm
        Brn = BrkDnDt(ItemNm - 1).ID(cnt - 1)
        tbcal = RtrimNull(BrkDnDt(ItemNm - 1).nam(Brn - 1))     'NULL対応　05/04/2011 Ver.1
        .Items.Add(tbcal)
      Next

NoSetting:
    End With

  End Sub

  '----------------------------------------------------------------------------
  '               店名テーブルデータセット
  '----------------------------------------------------------------------------
  Public Sub TableSetShop(ByRef box As Object, ByVal ItemNm As Short, ByVal flag As Short)
    ' Like TableSetBrkDn, but it first checks for a link item. The combined number gives direction
    ' and slot: 103 is expense slot 3, so ItemDt(1, 2) is compared with ItemNameAcc(1). A link
    ' item sets ItemLinkDtF and returns with the box cleared and empty, without NoDtIn.
    Dim tbcal As String
    Dim ShpNm As Short, Shp As Short, cnt As Short, InOutF As Short, ItemNof As Short

    box.Items.Clear()                                     'データ初期化

    ' Numbers above ItemInDtQ are expense items; for example, 103 is expense item 3.
    If ItemNm > ItemInDtQ Then                            '出金ボックス
      InOutF = 1 : ItemNof = ItemNm - ItemInDtQ
    Else
      InOutF = 0 : ItemNof = ItemNm
    End If

    ' ItemNof 0 means no item chosen; that is never a link item.
    If ItemNof = 0 Then
      Module1.frmTBL.ItemLinkDtF = False                  '連動処理ﾃｰﾌﾞﾙ
    Else
      If ItemDt(InOutF, ItemNof - 1) = ItemNameAcc(InOutF) Then
        Module1.frmTBL.ItemLinkDtF = True                 '連動処理ﾃｰﾌﾞﾙ
        Exit Sub
      Else
        Module1.frmTBL.ItemLinkDtF = False                '連動処理ﾃｰﾌﾞﾙ
      End If
    End If

    With box
      If flag Then .Items.Add(NoDtIn) ' 2016/09/08
      '-------------------< 店名テーブルデータセット >--------------------------------- 04/19/2009
      If ItemNm < 1 Then GoTo NoSetting

      ' Shop lists use the same combined numbering: ItemNm 103 reads ShopDt(102).
      ShpNm = ShopDt(ItemNm - 1).RegQ
      For cnt = 1 To ShpNm
        Shp = ShopDt(ItemNm - 1).ID(cnt - 1)

        tbcal = RtrimNull(ShopDt(ItemNm - 1).nam(Shp - 1))  'Null文字の除外 05/04/2011
        .Items.Add(tbcal)
      Next

NoSetting:
    End With

  End Sub

  '----------------------------------------------------------------------------
  '           日付印刷処理
  '----------------------------------------------------------------------------
  Public Sub PrintMainData(Nmx As Short)          'VB2015 05/20/2011
    ' Prepares the entry print titles. It chooses the cash or per-account title, records the
    ' values before any defaults, fills an empty title with AccName for accounts and an empty user
    ' name with PsnName, stores the trimmed values in IT, and writes the settings file if anything
    ' changed. The Do loop takes Case 0 on its first pass and leaves by Exit Do.
    Static LastRtn As Short
    Dim tms1 As String, tms2 As String
    Dim rtn As Short

    Do
      rtn = 0
      Select Case rtn
        Case Is < 0                 '2/6/98
          Exit Do
        Case 0

          '-----------------------------------------------------------------------< ver.2 05/05/2011
          If AccNm = 0 Then
            tms1 = RtrimNull(IT.PrElvaraTitle)
          Else
            tms1 = RtrimNull(IT.PrElvaraTitleAcc(AccNm - 1))
          End If

          tms2 = RtrimNull(IT.PrUsrName)
          '----------------------------------< 初期設定データの記録 >-------------
          CheckPrInitData(tms1, tms2, IT.PPsize, IT.PrBaseX, IT.PrBaseY, 0)
          ' The snapshot is taken before defaults are filled, so an empty account title that
          ' becomes AccName counts as a change and the settings file is written.
          If tms1 = "" Then
            If AccNm > 0 Then tms1 = AccName    ' AccNm > 0の時、口座名を表示
          End If
          If tms2 = "" Then tms2 = PsnName

          tms1 = RTrim(tms1)         'データのセット
          If AccNm = 0 Then
            ' Cash and accounts keep separate titles; account n uses PrElvaraTitleAcc(n - 1).
            IT.PrElvaraTitle = tms1
          Else
            IT.PrElvaraTitleAcc(AccNm - 1) = tms1
          End If

          tms2 = RTrim(tms2)         'データのセット
          IT.PrUsrName = tms2

          '----------------------------------< 初期設定データの更新 >-------------
          CheckPrInitData(tms1, tms2, IT.PPsize, IT.PrBaseX, IT.PrBaseY, 1)
          Exit Do
      End Select
      LastRtn = rtn
    Loop While True

  End Sub

  '----------------------------------------------------------------------------
  '               印刷初期設定データの変更チェック
  '----------------------------------------------------------------------------
  Private Sub CheckPrInitData(ByVal PrTitle As String, ByVal PrUsrName As String, ByVal PPsize As Short, _
                              ByVal PrBaseX As Short, ByVal PrBaseY As Short, flag As Short)
    ' Static values carry the snapshot from the flag 0 call to the flag nonzero call. A change in
    ' any of the five values writes IT to InitFile. Callers must make the flag 0 call first in the
    ' same action, or the comparison uses values recorded by an earlier action.
    Static OldPrTitle As String, OldPrUsrName As String, OldPPsize As Short, OldPrBaseX As Short, OldPrBaseY As Short
    Dim RetVal As Short
    '----------------------------------------------------------------------------------------11/16/2011 start
    If flag = 0 Then                                        '印刷データ登録前の値を記録
      OldPrTitle = PrTitle
      OldPrUsrName = PrUsrName
      OldPPsize = PPsize
      OldPrBaseX = PrBaseX
      OldPrBaseY = PrBaseY
    Else
      If OldPrTitle <> PrTitle Or OldPrUsrName <> PrUsrName Or OldPPsize <> PPsize Or OldPrBaseX <> PrBaseX Or OldPrBaseY <> PrBaseY Then
        RetVal = InitWrite(InitFile, IT)                   '変更時ファイル書込み 09/18/2010
      End If
    End If
  End Sub

  '----------------------------------------------------------------------------
  '           累計印刷処理
  '----------------------------------------------------------------------------
  Public Sub PrintTotalData()    ' 2016/09/16
    ' Same pattern as PrintMainData for the total printout: title by account, snapshot, defaults
    ' (AccName with a total suffix for accounts, PsnName for the user), printing, storing the
    ' trimmed values, then a conditional write of the settings file.
    Dim tms1 As String, tms2 As String

    '-----------------------------------------------------------------------< ver.2 05/05/2011
    If AccNm = 0 Then
      tms1 = RtrimNull(IT.PrTotalTitle)
    Else
      tms1 = RtrimNull(IT.PrTotalTitleAcc(AccNm - 1))
    End If

    tms2 = RtrimNull(IT.PrUsrName)

    '----------------------------------< 初期設定データの記録 >-------------
    CheckPrInitData(tms1, tms2, IT.TotalPPsize, IT.PrTotalBaseX, IT.PrTotalBaseY, 0)

    If tms1 = "" Then
      If AccNm > 0 Then tms1 = AccName & "(集計)"   'AccNm > 0の時、口座名に(集計)を付加
    End If
    If tms2 = "" Then tms2 = PsnName

    ' Printing uses the values with defaults filled in; IT is updated after TotalPrint returns,
    ' whatever it did, because no result is checked.
    Elvara_Ttl.TotalPrint(tms1, tms2, IT.TotalPPsize, IT.PrTotalBaseX, IT.PrTotalBaseY, MaxPrLineQA4, MaxPrLineQB5)

    tms1 = RTrim(tms1)         ' 2016/09/16 データのセット
    If AccNm = 0 Then
      IT.PrTotalTitle = tms1
    Else
      IT.PrTotalTitleAcc(AccNm - 1) = tms1
    End If

    tms2 = RTrim(tms2)         ' 2016/09/16 データのセット
    IT.PrUsrName = tms2

    '----------------------------------< 初期設定データの更新 >-------------
    CheckPrInitData(tms1, tms2, IT.TotalPPsize, IT.PrTotalBaseX, IT.PrTotalBaseY, 1)

  End Sub

  '----------------------------------------------------------------------------
  '               印刷フォントを印刷用DP構造体へ転送
  '----------------------------------------------------------------------------
  Public Sub SetFmFont(ByRef DP As DrvPrStrct, ByVal FmFont As FontWPF)
    ' FontFamily.ToString gives the family source name. Size and italic are copied, while weight
    ' and an oblique style, which leaves FontItalic False, are not carried over.
    DP.FontName = FmFont.FontFamily.ToString
    DP.FontSize = FmFont.Size

    ' Only the Italic style counts; every other style clears FontItalic.
    If FmFont.Style = System.Windows.FontStyles.Italic Then
      DP.FontItalic = True
    Else
      DP.FontItalic = False
    End If
  End Sub

  '----------------------------------------------------------------------------
  '               印刷年月数字入力処理 Ver.2
  '----------------------------------------------------------------------------
  Private Function PrintDateIn(ByRef Year1 As Short, ByRef Month1 As Short, ByRef Day1 As Short, _
                               ByRef Year2 As Short, ByRef Month2 As Short, ByRef Day2 As Short, _
                               ByRef PrTitle As String, ByRef PrUsrName As String, _
                               ByRef PPsize As Short, ByRef PrBaseX As Short, ByRef PrBaseY As Short) As Short

    ' Asks for a print range until it overlaps the recorded data. It proposes the current month,
    ' or the last recorded month when today is later, swaps a reversed range, and clamps the ends
    ' to the first and last recorded days. Returns 0 with the range in the ByRef arguments, or -1
    ' on cancel.
    Dim rstr As String
    Dim rtn As Short
    Dim hflag As Short

    Dim td1 As String
    Dim td2 As String
    Dim DateIn1 As String, DateIn2 As String
    Dim TermStr1 As String, TermStr2 As String
    Dim tdx1 As String

    '-----------< 使用初期設定値のセット 20/11/2011 Ver.2 >------
    Year1 = Val(Format(Now, "yyyy"))                      '年月日配列の準備
    Month1 = Val(Format(Now, "MM"))
    Day1 = 1

    ' A result of 1 means the current month is later than the last recorded one, so the proposed
    ' start moves back to the last recorded month.
    If CmpYrMt(Year1, Month1, ElvaraInf.LstYear, ElvaraInf.LstMonth) = 1 Then    '大きい時入力(記録)済みの日付までさかのぼる 02/06/2012
      Year1 = ElvaraInf.LstYear
      Month1 = ElvaraInf.LstMonth
    End If

    Year2 = Year1                                         '年月日配列の準備
    Month2 = Month1
    Day2 = GetLastDay(Year2, Month2)                      ' 2016/08/02

    '------------------------------------------------------------------------------------
    '                   印刷期間入力の繰り返し入力
    '------------------------------------------------------------------------------------
    hflag = 0
    ' The loop repeats only for a range that lies wholly outside the data; a range that needs
    ' clamping is accepted at once.
    Do
      DateIn1 = Format(Year1, "0000") & "/" & Format(Month1, "00") & "/" & Format(Day1, "00")
      DateIn2 = Format(Year2, "0000") & "/" & Format(Month2, "00") & "/" & Format(Day2, "00")

      tdx1 = "印刷する日付を入力してください。"
      If PrDataIn("入出金データの印刷", tdx1, DateIn1, DateIn2, td1, td2, _
                  PrTitle, PrUsrName, PPsize, PrBaseX, PrBaseY) Then
        hflag = -1                                          'キャンセル
        Exit Do
      End If

      'Swap.
      If (Val(BaseLib205.DateConv(td1, "")) > Val(BaseLib205.DateConv(td2, ""))) Then
        rstr = td1 : td1 = td2 : td2 = rstr
      End If

      ' The returned values are 10-character "yyyy/MM/dd" strings, so characters 1-4, 6-7 and 9-10
      ' hold year, month and day.
      Year1 = Val(Left(td1, 4))                           '年月数字をデーターから分離
      Month1 = Val(Mid(td1, 6, 2))
      Day1 = Val(Right(td1, 2))
      Year2 = Val(Left(td2, 4))                           '年月数字をデーターから分離
      Month2 = Val(Mid(td2, 6, 2))
      Day2 = Val(Right(td2, 2))

      rtn = 0
      ' rtn = 1 marks a clamped range and -1 a range with no data. A start before the first data
      ' day moves to that day; a start after the last data day is -1. For data from month 3 to
      ' month 9 of one year, months 1 to 12 clamp to month 3 to month 9, while months 10 to 12
      ' give -1.
      If CmpYrMtDy(Year1, Month1, Day1, ElvaraInf.FstYear, ElvaraInf.FstMonth, _
                   ElvaraInf.FstDay) = -1 Then
        Year1 = ElvaraInf.FstYear                            '最初のデータ月(古い時のみ)
        Month1 = ElvaraInf.FstMonth
        Day1 = ElvaraInf.FstDay
        rtn = 1
      Else                                                ' ver2
        If CmpYrMtDy(Year1, Month1, Day1, ElvaraInf.LstYear, ElvaraInf.LstMonth, ElvaraInf.LstDay) = 1 Then rtn = -1
      End If

      '----------------------------< check LastDate 10/20/2011 Ver.1 >--- Add
      If rtn >= 0 Then
        ' An end before the first data day gives -1; an end after the last data day is pulled back
        ' to it.
        If CmpYrMtDy(Year2, Month2, Day2, ElvaraInf.FstYear, ElvaraInf.FstMonth, ElvaraInf.FstDay) = -1 Then
          rtn = -1
        ElseIf CmpYrMtDy(Year2, Month2, Day2, ElvaraInf.LstYear, ElvaraInf.LstMonth, ElvaraInf.LstDay) = 1 Then
          Year2 = ElvaraInf.LstYear
          Month2 = ElvaraInf.LstMonth
          Day2 = ElvaraInf.LstDay
          rtn = 1
        End If

      End If

      '----------------------------< 指定日付がない時 10/20/2011 Ver.1 >---
      If rtn < 0 Then
        ' The range is rejected and the dialog opens again with the values just entered.
        frmMsg.MsgOK("該当するデータがありません。", "印刷する日付", Nothing, 0, 0)
      Else
        TermStr1 = Format(Year1, "0000") & "年" & Format(Month1, "00") & "月" & Format(Day1, "00") & "日"
        TermStr2 = Format(Year2, "0000") & "年" & Format(Month2, "00") & "月" & Format(Day2, "00") & "日"
      End If
    Loop While rtn < 0

    Return hflag
  End Function

  '----------------------------------------------------------------------------
  '           印刷データ入力処理
  '----------------------------------------------------------------------------
  Public Function PrDataIn(ByVal ttl As String, ByVal msg As String, ByVal dIn1 As String, _
                           ByVal dIn2 As String, ByRef dOut1 As String, ByRef dOut2 As String, _
                           ByRef PrTitle As String, ByRef PrUsrName As String, _
                           ByRef PPsize As Short, ByRef PrBaseX As Short, _
                           ByRef PrBaseY As Short) As Integer

    ' Splits the two date strings into six fields and shows the print dialog with title, user name
    ' and offsets, asking again until both dates pass CheckDate. Returns the dialog's nonzero
    ' result on cancel, leaving PrTitle, PrUsrName, PPsize and the offsets unchanged. On success
    ' it writes them back, with the offsets limited to 0 through 30.
    Dim DinQ As Short, FsetNm As Short
    Dim fmtin As String = ""
    Dim ttl1(5) As String, ttl2(3) As String
    Dim pos1 As Short

    Dim BuffData(5) As String        '移送用バッファトータル 23/05/2017
    Dim SetData(3) As String

    ttl1(0) = "年"
    ttl1(1) = "月"
    ttl1(2) = "日" & ChrW(12288) & "から"
    ttl1(3) = "年"
    ttl1(4) = "月"
    ttl1(5) = "日" & ChrW(12288) & "まで"
    ttl2(0) = "タイトル名："
    ttl2(1) = "ユーザ名："

    If dIn1 = "" Then                               ' データがない時 15/12/2011
      DinQ = 0
    Else
      DinQ = 6
      ' A 10-character date is taken to have a 4-digit year: "yyyy/MM/dd" gives pos1 = 4 with the
      ' month at position 6. Anything else is treated as a 2-digit year with the month at position
      ' 4.
      If Len(dIn1) = 10 Then pos1 = 4 Else pos1 = 2

      BuffData(0) = Left(dIn1, pos1)
      BuffData(1) = Mid(dIn1, pos1 + 2, 2)
      BuffData(2) = Right(dIn1, 2)
      BuffData(3) = Left(dIn2, pos1)
      BuffData(4) = Mid(dIn2, pos1 + 2, 2)
      BuffData(5) = Right(dIn2, 2)

      ' The character after the year is kept as the separator, so the output dates use the same
      ' separator as the input.
      fmtin = Mid(dIn1, pos1 + 1, 1)
    End If

    SetData(0) = PrTitle
    SetData(1) = PrUsrName
    SetData(2) = Format(PrBaseX, "")
    SetData(3) = Format(PrBaseY, "")

    Dim flg As Integer                            ' 2016/10/31
    Dim Ret As Integer
    ' Paper size 13 maps to flag 1 and every other size to 0; on return flag 1 gives 13 and 0
    ' gives 9, so any other incoming size comes back as 9.
    If PPsize = 13 Then flg = 1 Else flg = 0      ' 11/02/2016

    ' FsetNm becomes 1 or 2 when the start or the end date fails CheckDate, and is passed back to
    ' the dialog on the next round.
    FsetNm = 0
    Do
      ' FsetNm passes to the dialog which date failed on the previous round; 0 on the first call.
      Ret = frmPr.PrSetDataIn(DinQ, ttl1, BuffData, 4, ttl2, SetData, flg, msg, ttl, 0, 0, 3, FsetNm)

      If Ret Then Return Ret                          'キャンセルの時
      '---< チェックなし印刷データなし 15/12/2011
      If DinQ = 0 Then Exit Do                        'データがない時

      ' The fields are padded again: day "7" becomes "07", and with pos1 = 4 a year "24" becomes
      ' "0024".
      dOut1 = Format(Val(BuffData(0)), New String("0"c, pos1)) & fmtin & Format(Val(BuffData(1)), "00") & _
              fmtin & Format(Val(BuffData(2)), "00")
      dOut2 = Format(Val(BuffData(3)), New String("0"c, pos1)) & fmtin & Format(Val(BuffData(4)), "00") & _
              fmtin & Format(Val(BuffData(5)), "00")

      ' The start date is checked first, so when both are bad FsetNm points at the start date.
      If CheckDate(dOut1) <> 0 Then
        FsetNm = 1
      ElseIf CheckDate(dOut2) <> 0 Then
        FsetNm = 2
      Else
        Exit Do
      End If

      frmMsg.MsgOK("　日付が異常です　", "日付入力", Nothing, 0, 0)
    Loop While True

    PrTitle = SetData(0)
    PrUsrName = SetData(1)
    ' Val reads leading digits only, so "12mm" gives 12 and text with no leading digits gives 0,
    ' before the bounds 0 and 30 are applied.
    PrBaseX = CShort(IsMin(IsMax(CInt(Val(SetData(2))), 0), 30))
    PrBaseY = CShort(IsMin(IsMax(CInt(Val(SetData(3))), 0), 30))

    ' Only the two sizes 13 and 9 can come back from this function.
    If flg = 1 Then PPsize = 13 Else PPsize = 9

    Return 0
  End Function

  '----------------------------------------------------------------------------
  '               プリンタセレクト処理
  '       argPrinterName:優先するプリンタ名称
  '       戻り値：現在のプリンタ名
  '----------------------------------------------------------------------------
  Private Function PrinterSelect(ByVal argPrinterName As String) As String
    ' Returns the requested printer name, or the current printer when the request is blank, only
    ' when it appears in the list from GetPrinterName; otherwise it returns an empty string. On
    ' Error Resume Next makes any failing statement fall through to the next one.
    On Error Resume Next

    Dim i As Short, PrQ As Short
    Dim PrinterName() As String
    Dim PrSelectNm As Short
    Dim PrinterX As String

    PrQ = GetPrinterName(PrinterName)                 'プリンタ名を取得
    PrinterX = RtrimNull(argPrinterName)
    If PrinterX = "" Then PrinterX = GetNowPrinter()  'GetNowPrinter

    '---------------------------------------------------------------------- 21/09/2011
    PrSelectNm = -1
    For i = 1 To PrQ
      If PrinterName(i - 1) = PrinterX Then
        PrSelectNm = i
      End If
    Next

    ' PrSelectNm stays -1 when nothing matched, which gives the empty result.
    If PrSelectNm > 0 Then
      Return PrinterName(PrSelectNm - 1)
    Else
      Return ""
    End If
  End Function

  '----------------------------------------------------------------------------
  '               セーブメッセージ表示
  '----------------------------------------------------------------------------
  Public Sub SaveMsgOn()
    ' The call blocks for the WaitSub(0.5) pause while the message is shown, then closes it.
    frmMsg.MsgOn("保存しました。", "")
    WaitSub(0.5)
    frmMsg.MsgOff()
  End Sub

  '------------------------------------------------------------------------------------------------------------------------------
  '　　データパス名を作成（ヘッダー部 Path,File Name Tree Value）
  '                                       11/18/2011
  '------------------------------------------------------------------------------------------------------------------------------
  Private Sub FileNamSetBase()
    ' Builds RootDataPath as <Documents>\205\<ProgramName>\ from the Personal special folder,
    ' prefixes both template folders with it, and sets DataPath for PsnInf.PsnNm. For person 1 the
    ' data ends up in <Documents>\205\<ProgramName>\Data1\.
    Dim RootPathWk As String

    '------- ユーザーデータパス ------

    'ドキュメントのフォルダーを取得 
    RootPathWk = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)

    '----< Tstore対応 05/04/2011 >----
    RootDataPath = RootPathWk & "\205\" & ProgramName & "\"

    ' The template paths are prefixed in place, so they depend on the value they held before this
    ' call.
    TbInitPath = RootDataPath & TbInitPath
    TbBankInitPath = RootDataPath & TbBankInitPath

    ' PsnInf.PsnNm must already be the selected person; GetDataPath maps 0 to Data1.
    DataPath = RootDataPath & GetDataPath(PsnInf.PsnNm)   'データパス

  End Sub

  '------------------------------------------------------------------------------------------------------------------------------
  '　　データファイル名を作成（ヘッダー部 Path,File Name Tree Value ) 2012/02/08
  '------------------------------------------------------------------------------------------------------------------------------
  Private Sub FileNamSetUsr()     ' 2016/07/16

    '------- 口座データファイル ------

    AccFile = DataPath & AccFileX         'データファイル名
    ' These two files sit directly in DataPath and are shared by all accounts of the user, unlike
    ' the table files under Acc<n>.
    InitFile = DataPath & InitFilex       '初期設定ファイル名

  End Sub

  '------------------------------------------------------------------------------------------------------------------------------
  '　　口座別データファイル名を作成（ヘッダー部 Path,File Name Tree Value ) 02/08/2012
  '------------------------------------------------------------------------------------------------------------------------------
  Private Sub FileNamSetAcc()
    '----------------------- データファイルパス ------

    ' 2016/07/16
    DataAccPath = DataPath & AccPathHd & Format(AccNm, "") & "\"
    '----------------------- バックアップデータファイルパス ----
    BkUpAccPath = DataAccPath & BkUpPathX

    '----------------------- データファイル ------
    TbItemFile = DataAccPath & TbItemFileX          '項目名データファイル
    ' Every per-account name depends on AccNm at the time of the call, so switching accounts needs
    ' this to run again. For example, AccNm 0 gives DataPath & "Acc0\TBBRKDN.hhv" for breakdowns,
    ' with backups in "Acc0\BU\".
    TbBrkDnFile = DataAccPath & TbBrkDnFileX        '内訳名データファイル
    TbShopFile = DataAccPath & TbShopFileX          '店名データファイル
    ElvaraIoHd = DataAccPath & ElvaraIoHdx                'データファイルヘッダー(後ろにID&Primaryを付加)
    ElvaraInfHd = DataAccPath & ElvaraInfHdx              '入出金単月文字数記録データファイル名ヘッダー
    BgtHd = DataAccPath & BgtHdx                    'データファイルヘッダー(後ろにID&Primaryを付加)

  End Sub

  '----------------------------------------------------------------------------
  '     　　　　テーブルデータ制御
  '----------------------------------------------------------------------------
  Public Sub TableSetItem(ByRef tbl As System.Windows.Controls.ListBox, ByVal dtQ As Short, ByVal ID(,) As Short, _
                          ByVal tb(,) As String, ByVal io As Short, ByVal flag As Short)
    ' The choice depends on the exact runtime type name: only a control whose type is named
    ' ListBox is filled, and a control of a derived type is left unchanged.
    Dim linktype As String                                ' 2016/10/31
    linktype = tbl.GetType.Name
    If linktype = "ListBox" Then
      TableSetItemLB(tbl, dtQ, ID, tb, io, flag)
    End If
  End Sub

  '----------------------------------------------------------------------------
  '     　　　　　　　コンボボックス用 from TableSetItem
  '----------------------------------------------------------------------------
  Public Sub TableSetItemCB(ByRef tbl As System.Windows.Controls.ListBox, ByVal dtQ As Short, ByVal ID(,) As Short, _
  ByVal tb(,) As String, ByVal io As Short, ByVal flag As Short)
    ' Fills tbl for direction io: NoDtIn first when flag is nonzero, then dtQ names in rank order.
    ' With ID(0, 0) = 5 the first name row is tb(0, 4). Names are right-trimmed before adding.
    Dim tbcal As String
    Dim cnt As Short
    Dim Rnk As Short

    With tbl                                 '11/13/2011
      .Items.Clear()                                    'データ初期化
      If flag Then .Items.Add(NoDtIn)               ' 2016/09/08

      ' dtQ 0 leaves only the optional NoDtIn row.
      For cnt = 1 To dtQ
        Rnk = ID(io, cnt - 1)
        tbcal = RTrim(tb(io, Rnk - 1))
        .Items.Add(tbcal)
      Next
    End With
  End Sub

  '----------------------------------------------------------------------------
  '     　　　　　　　リストボックスの初期設定 from TableSetItem
  '----------------------------------------------------------------------------
  Public Sub TableSetItemLB(ByRef tbl As System.Windows.Controls.ListBox, ByVal dtQ As Short, ByVal ID(,) As Short, _
    ByVal tb(,) As String, ByVal io As Short, ByVal flag As Short)
    ' The same fill as TableSetItemCB. TableSetItem routes here, and TblLearn calls both versions
    ' directly.
    Dim tbcal As String
    Dim cnt As Short
    Dim Rnk As Short

    With tbl                                 '11/13/2011
      .Items.Clear()                                    'データ初期化
      If flag Then .Items.Add(NoDtIn)               ' 2016/09/08

      For cnt = 1 To dtQ
        Rnk = ID(io, cnt - 1)
        tbcal = RTrim(tb(io, Rnk - 1))
        .Items.Add(tbcal)
      Next
    End With
  End Sub

  '----------------------------------------------------------------------------
  '     　　　　　　　項目名チェック・追加処理
  '----------------------------------------------------------------------------
  Public Function CheckTableItemAcc(ByRef f As MainWindow, ByVal RegQ() As Short, ByVal ID(,) As Short, _
  ByVal tb(,) As String) As Short
    ' For each direction, it checks that the link item name is registered. A full table gives a
    ' message and -1; a missing name is added with TblAdd, written to the table file and appended
    ' to both controls, giving 1. A name already registered leaves that direction's result
    ' unchanged.
    Dim tbcal As String
    Dim RetJ As Short, io As Short
    Dim UseCheck As String

    CheckTableItemAcc = 0
    For io = 0 To 1
      If io = 0 Then
        UseCheck = "入金用"
      Else
        UseCheck = "出金用"
      End If

      RetJ = CheckItemNameAcc(RegQ(io), ID, tb, io)
      If RetJ = -1 Then                   '登録数が限界
        tbcal = UseCheck & "[項目名]ﾃﾞｰﾀの登録数が限界のため、口座連動用の項目名が登録できません。" & vbCrLf _
              & "[項目名]ﾃﾞｰﾀから不要な項目名を削除してください。"
        frmMsg.MsgOK(tbcal, "項目名の自動登録", Nothing, 0, 0)

        CheckTableItemAcc = -1                          'エラー
      ElseIf RetJ = 1 Then                '未登録の時
        ' TblAdd with flag 0 appends at the next rank and writes the item table at once; a nonzero
        ' result is a failed write.
        RetJ = TblAdd(0, io, ItemNameAcc(io), True)
        If RetJ Then                                      'ファイル書込みエラー
          tbcal = UseCheck & "[項目名]ﾃﾞｰﾀに、口座連動用の項目名を自動登録する処理で" & vbCrLf _
                & "ファイル書込みに失敗しました。"
          frmMsg.MsgOK(tbcal, "項目名の自動登録", Nothing, 0, 0)

          CheckTableItemAcc = -1                          'ファイルエラー
        Else
          tbcal = ItemNameAcc(io)
          ' The name is added at the end of both controls, which matches its new last rank, so the
          ' lists stay in step with ItemId without a refill.
          f.cboITEM(io).Items.Add(tbcal)
          f.lstITEM(io).Items.Add(tbcal)
          CheckTableItemAcc = 1                           '項目名が登録された
        End If
      End If
    Next
  End Function

  '----------------------------------------------------------------------------
  '       テーブル 項目名 内の口座連動用テーブルの自動登録チェック処理               
  '       登録済み=0 追加登録が必要=1 登録数限界=-1
  '----------------------------------------------------------------------------
  Private Function CheckItemNameAcc(ByVal dtQ As Short, ByVal ID(,) As Short, ByVal tb(,) As String, _
        io As Short) As Short
    ' Returns 0 when the link name is among the registered ranks, 1 when it is missing and there
    ' is room, and -1 when it is missing and the table is full.
    Dim tbcal As String
    Dim cnt As Short
    Dim Rnk As Short
    Dim MaxQ As Short                             ' 2016/11/26

    ' The function name is used as its result variable; it starts at 1, meaning not yet
    ' registered.
    CheckItemNameAcc = 1
    For cnt = 1 To dtQ
      Rnk = ID(io, cnt - 1)
      tbcal = RTrim(tb(io, Rnk - 1))
      If tbcal = ItemNameAcc(io) Then                  'すでに登録されている
        CheckItemNameAcc = 0
        Exit For
      End If
    Next

    If CheckItemNameAcc = 1 Then                      '登録されていない時登録数チェック
      If io = 0 Then                                  '入金の時
        MaxQ = ItemInDtQ
      Else
        MaxQ = ItemOutDtQ
      End If

      ' A full table, 100 entries for either direction, gives -1 only when the name is missing; a
      ' registered name gives 0 even when the table is full.
      If dtQ >= MaxQ Then CheckItemNameAcc = -1         'エラーの時
    End If
  End Function

  '----------------------------------------------------------------------------
  '     　　　　　　　テーブル登録処理               
  '----------------------------------------------------------------------------
  Public Sub TblRgst(ItemRegQ() As Short, ItemId(,) As Short, ItemDt(,) As String)
    ' Opens the table edit window. tbcode marks which tables changed: 0 items, 1 breakdowns, 2
    ' shops. A negative result reloads those tables from file, dropping the in-memory edits; a
    ' positive result writes them and refills the item lists; 0 changes nothing.
    Dim cnt As Short, RetJ As Short
    Dim tbcode(2) As Short

    With Module1.frmTBL               'ver.2
      .FormInit()

      ' The parameters have the same names as the module's item arrays and hide them inside this
      ' sub; the breakdown and shop tables are the module arrays.
      RetJ = .TableRegst(tbcode)

      If RetJ < 0 Then                  'ファイル書込みエラー
        ' Reloading from file gives back the state before the edits that failed to save.
        If tbcode(0) Then RetJ = MxItemRead(TbItemFile, ItemRegQ, ItemId, ItemDt)
        If tbcode(1) Then RetJ = BrkDnAllRead(TbBrkDnFile, BrkDnDt)
        If tbcode(2) Then RetJ = ShopAllRead(TbShopFile, ShopDt)
      ElseIf RetJ > 0 Then

        If tbcode(0) Then           '項目名テーブルの時
          ' After the item table is written, both controls of each direction are refilled so their
          ' rows match the new ranks.
          RetJ = MxItemWrite(TbItemFile, ItemRegQ, ItemId, ItemDt)
          For cnt = 0 To 1
            TableSetItem(frmMain.cboITEM(cnt), ItemRegQ(cnt), ItemId, ItemDt, cnt, 1)   '項目名
            TableSetItem(frmMain.lstITEM(cnt), ItemRegQ(cnt), ItemId, ItemDt, cnt, 1)   '項目名
          Next
        End If
        If tbcode(1) Then RetJ = BrkDnAllWrite(TbBrkDnFile, BrkDnDt)
        If tbcode(2) Then RetJ = ShopAllWrite(TbShopFile, ShopDt)
      End If
    End With
  End Sub

  '----------------------------------------------------------------------------
  '     　　　　　　　項目名・内訳名・店名追加処理
  '----------------------------------------------------------------------------
  Public Function TblAdd(ByVal flag As Short, ByVal nm As Short, ByVal dt As String, _
                               Optional ByVal WriteF As Boolean = True) As Short
    ' Appends dt at the next rank of one table. With flag 0 (item table), nm is the direction 0/1
    ' and the name goes into the slot ItemId names at that rank. With flag 1 (breakdown) or any
    ' other value (shop), nm is the combined item number and the name goes into the nam slot that
    ' ID names at the new RegQ. There is no capacity check here, so callers must test first, as
    ' CheckItemNameAcc does.
    ' Returns the write result, or 0 when WriteF is False.
    Dim tblq As Short, RetVal As Short

    If flag = 0 Then                                      '項目名の時
      tblq = ItemRegQ(nm)
      tblq = tblq + 1                                     'データ数の追加
      ItemRegQ(nm) = tblq                                 '項目名データ数の修正

      ' Example: ItemRegQ(1) = 7 gives new rank 8, which uses the slot at ItemId(1, 7); if that is
      ' 12, the name goes to ItemDt(1, 11).
      ItemDt(nm, ItemId(nm, tblq - 1) - 1) = dt           ' 2016/09/16 追加データをテーブルにセット

      If WriteF Then
        RetVal = MxItemWrite(TbItemFile, ItemRegQ, ItemId, ItemDt)
      End If
    ElseIf flag = 1 Then                                  '内訳の時
      tblq = BrkDnDt(nm - 1).RegQ                            '項目内内訳数を取得
      tblq = tblq + 1                                     '内訳名数の追加
      BrkDnDt(nm - 1).RegQ = tblq   '項目内内訳名データ数の修正

      ' The breakdown list of combined item nm is at BrkDnDt(nm - 1), so expense item 3, number
      ' 103, uses BrkDnDt(102).
      BrkDnDt(nm - 1).nam(BrkDnDt(nm - 1).ID(tblq - 1) - 1) = dt ' 追加データをテーブルにセット

      If WriteF Then
        RetVal = BrkDnWrite(TbBrkDnFile, nm, BrkDnDt)        'テーブルファイルの更新 
      End If
    Else                                                  '店名の時
      tblq = ShopDt(nm - 1).RegQ                             '項目内店名数を取得
      tblq = tblq + 1                                     '店名の追加
      ShopDt(nm - 1).RegQ = tblq    '項目内店名データ数の修正

      ShopDt(nm - 1).nam(ShopDt(nm - 1).ID(tblq - 1) - 1) = dt ' 追加データをテーブルにセット

      If WriteF Then
        RetVal = ShopWrite(TbShopFile, nm, ShopDt)          'テーブルファイルの更新 
      End If
    End If
    Return RetVal
  End Function

  '----------------------------------------------------------------------------
  '     　　　　　　　項目名・内訳名・店名削除処理
  '----------------------------------------------------------------------------
  Public Sub TblDel(ByRef box As System.Windows.Controls.ListBox, ByVal BoxFlag As String, ByVal ItemIo As String, ByRef ItNm As String)
    ' Deletes the selected row of a table list after confirmation. BoxFlag 0 means items, 1
    ' breakdowns, anything else shops. The row leaves the control(s); then the deleted rank's slot
    ' number rotates to position old RegQ - 1 and RegQ drops by one, leaving the slot free for the
    ' next TblAdd. TableChangeF is set so TableWrite saves the change later.
    Dim i As Short, cnt As Short
    Dim tbcal As String
    Dim yorw As String
    Dim ItemNo As Short, ShopBrkNo As Short
    Dim lstT As Short                             'ListBox Item number
    Dim ItemListN As Short                        'First Cut ID value

    ' The list's row 0 is NoDtIn, so a selected index of 1 is rank 0 of the table.
    ItemNo = box.SelectedIndex                    '削除するテーブル番号をセット
    ' Nothing, or （入力なし） at index 0, is selected.
    If ItemNo < 1 Then Exit Sub

    tbcal = RTrim(box.Items(ItemNo))

    yorw = "「" & tbcal & "」を削除してよろしいですか？"

    '--------------------------------------------------------------------------< 項目名の時 >--
    If BoxFlag = 0 Then
      yorw = yorw & vbCrLf & "（[項目名]を削除すると関連する[内訳名][店名]も削除されます）"
    End If

    ' A nonzero MsgYesNo result is the refusal, and nothing is changed.
    If frmMsg.MsgYesNo(yorw, "削除の確認", Nothing, 0, 0, 0) Then Exit Sub                'YesNoメッセージ 等

    ' With item lists shown (ItemWdspF nonzero), deleting an item updates both frmMain controls of
    ' that direction; otherwise only box changes. The selection stays at the same row, or moves to
    ' the new last row.
    If IT.ItemWdspF <> 0 And BoxFlag = 0 Then              '2007/09/02
      With frmMain.cboITEM(ItemIo)
        lstT = .Items.Count                            'リストボックスの確認
        .Items.RemoveAt(ItemNo)                           'データ削除
        .SelectedIndex = IsMin(ItemNo, .Items.Count - 1)  '小さい時のみ-1が初期設定そうでない時はItemNoが指定される
      End With
      With frmMain.lstITEM(ItemIo)
        lstT = .Items.Count                            'リストボックスの確認
        .Items.RemoveAt(ItemNo)                           'データ削除
        .SelectedIndex = IsMin(ItemNo, .Items.Count - 1)  '小さい時のみ-1が初期設定そうでない時はItemNoが指定される
      End With
    Else
      With box
        lstT = .Items.Count                            'リストボックスの確認
        .Items.RemoveAt(ItemNo)                           'データ削除
        .SelectedIndex = IsMin(ItemNo, .Items.Count - 1)  '小さい時のみ-1が初期設定そうでない時はItemNoが指定される
      End With
    End If
    ' The list's rows follow （入力なし）: from here ItemNo is the table rank and lstT the old RegQ.
    ItemNo = ItemNo - 1 : lstT = lstT - 1


    '----------------------------------------------------------------------------------項目名の時
    If BoxFlag = 0 Then
      ' The combined number is taken before the rotation, while the rank still names the deleted
      ' slot; that item's breakdown and shop tables are then reset and marked for writing.
      i = GetItemRegNm(ItemIo, ItemNo)                '項目名のシーケンシャル番号を取得
      Call GetNewBrkDn(BrkDnDt(i - 1))                'ブレークダウン テーブルデータ
      Call GetNewShop(ShopDt(i - 1))                  'ショップ    テーブルデータ
      TableChangeF(1) = 1 : TableChangeF(2) = 1       '消した内訳・店名もファイルに書く

      '--------削除時点で空白を圧縮するように 09/19/2011
      'レコードの移管
      ShopBrkNo = ItemId(ItemIo, ItemNo)
      ' Example: ItemId [4, 1, 3, 2] with RegQ 4, deleting rank 1: slot 1 is saved, ranks 1 and 2
      ' shift down to [4, 3, 2, 2], and position 3 gets slot 1, giving [4, 3, 2, 1] with RegQ 3.
      For cnt = ItemNo To lstT - 2
        ItemId(ItemIo, cnt) = ItemId(ItemIo, cnt + 1)
      Next
      ItemId(ItemIo, lstT - 1) = ShopBrkNo

      ItemRegQ(ItemIo) = ItemRegQ(ItemIo) - 1

      '----------------------------------------------------------------------------------内訳名の時
    ElseIf BoxFlag = 1 Then
      ' ItNm carries the combined item number as text; CShort turns it into the index base.
      ItemListN = CShort(ItNm)
      ShopBrkNo = BrkDnDt(ItemListN - 1).ID(ItemNo)
      'レコードの移管
      For cnt = ItemNo To lstT - 2
        BrkDnDt(ItemListN - 1).ID(cnt) = BrkDnDt(ItemListN - 1).ID(cnt + 1)
      Next

      BrkDnDt(ItemListN - 1).ID(lstT - 1) = ShopBrkNo
      BrkDnDt(ItemListN - 1).RegQ = BrkDnDt(ItemListN - 1).RegQ - 1
      '-------------------------------------------------------------------------------------店名の時
    Else
      ItemListN = CShort(ItNm)
      ShopBrkNo = ShopDt(ItemListN - 1).ID(ItemNo)
      'レコードの移管
      For cnt = ItemNo To lstT - 2
        ShopDt(ItemListN - 1).ID(cnt) = ShopDt(ItemListN - 1).ID(cnt + 1)
      Next

      ShopDt(ItemListN - 1).ID(lstT - 1) = ShopBrkNo
      ShopDt(ItemListN - 1).RegQ = ShopDt(ItemListN - 1).RegQ - 1

    End If

    ' BoxFlag is converted to a number here, so only 0, 1 or 2 index a flag.
    TableChangeF(BoxFlag) = 1                           'テーブルデータ変更済フラグセット
  End Sub

  '----------------------------------------------------------------------------
  '     　　　　　　　項目名・内訳名・店名のテーブル書込み処理               
  '----------------------------------------------------------------------------
  Public Function TableWrite() As Short
    ' Writes each table whose TableChangeF flag is set and clears that flag after the attempt. If
    ' any write failed it shows one message and returns -1; otherwise it returns 0.
    Dim flag As Short, tbcode As Short
    Dim Msg As String, Msg2 As String                    ' 2016/09/16

    flag = 0
    tbcode = 0
    Do
      If TableChangeF(tbcode) Then
        Select Case tbcode
          Case 0                                          '項目名
            If MxItemWrite(TbItemFile, ItemRegQ, ItemId, ItemDt) Then flag = -1       '書込み処理⇒サブにデータエラー対応含む
          Case 1                                          '内訳名
            If BrkDnAllWrite(TbBrkDnFile, BrkDnDt) Then flag = -1     'Path指定による書込み方式に変更 21/09/2011
          Case 2                                          '店名
            If ShopAllWrite(TbShopFile, ShopDt) Then flag = -1     'Path指定による書込み方式に変更 21/09/2011
        End Select

        ' The flag is cleared whether the write succeeded or not.
        TableChangeF(tbcode) = 0
      End If
      tbcode = tbcode + 1
    Loop Until tbcode > 2

    If flag Then
      Msg = "テーブルデータのファイル書き込みに失敗しました"
      Msg2 = "ファイル処理エラー"                    ' 2016/09/16
      frmMsg.MsgOK(Msg, Msg2, Nothing, 0, 0)
    End If

    Return flag
  End Function

  '----------------------------------------------------------------------------
  '     　　　　　　　項目名・内訳名・店名　学習処理(選択データを先頭へ)
  '----------------------------------------------------------------------------
  Public Function TblLearn(ByVal flag As Short, ByVal nm As Short, ByVal dt As String) As Short
    ' Moves the matched name to rank 1 by shifting the ranks above it down by one. ItemId [5, 2,
    ' 9, 7] with a match at rank 3 becomes [9, 5, 2, 7]. Returns -1 when dt is not registered and
    ' 0 otherwise; only a real move refills the controls and sets TableChangeF.
    Dim i As Short, uhBrKnm As Short
    Dim tblq As Short, sameF As Short
    Dim FrmMainWk As MainWindow                           '２重代入エラー対策
    Dim argobj As Object

    sameF = 0
    dt = RTrim(dt)

    If flag = 0 Then                                      '項目名の時
      tblq = ItemRegQ(nm)
      ' The search compares in rank order over the registered count, after trimming both sides.
      For i = 1 To tblq
        If RTrim(ItemDt(nm, ItemId(nm, i - 1) - 1)) = dt Then    ' 2016/09/16 登録項目名と一致する時
          sameF = i
          Exit For
        End If
      Next

      If sameF = 0 Then                                   '不一致の時
        TblLearn = -1
        Return -1
      ElseIf sameF = 1 Then                               'Top項目の時⇒このときはカーソル移動のみの時
        TblLearn = 0
        Return 0
      Else                                                'Top項目でない時
        ' A match already at rank 1 returns earlier without any change, so only matches from rank
        ' 2 on reach this rotation.
        uhBrKnm = ItemId(nm, sameF - 1)                       '一時的に保存
        For i = sameF To 2 Step -1
          ItemId(nm, i - 1) = ItemId(nm, i - 2)            'テーブルを新しい項目名の順番にシフト
        Next
        ItemId(nm, 0) = uhBrKnm

        ' The item combo is refilled in every case; the item list is refilled only when ItemWdspF
        ' is above 0.
        TableSetItemCB(frmMain.cboITEM(nm), tblq, ItemId, ItemDt, nm, 1)

        If IT.ItemWdspF > 0 Then TableSetItemLB(frmMain.lstITEM(nm), tblq, ItemId, ItemDt, nm, 1)
        TableChangeF(flag) = 1                          'テーブルデータ変更済フラグセット
        TblLearn = 0
        Return 0
      End If
    ElseIf flag = 1 Then                                  '内訳の時
      tblq = BrkDnDt(nm - 1).RegQ                         'テーブル内の登録数
      For i = 1 To tblq
        If (RTrim(BrkDnDt(nm - 1).nam(BrkDnDt(nm - 1).ID(i - 1) - 1))) = dt Then sameF = i : Exit For
      Next

      If sameF = 0 Then                                     '新しいデータの時
        TblLearn = -1
        Return -1
      ElseIf sameF = 1 Then
        TblLearn = 0                                        'Top項目の時⇒このときはカーソル移動のみの時
        Return 0
      Else                                                'Top項目でない時
        uhBrKnm = BrkDnDt(nm - 1).ID(sameF - 1)               '一時的に保存
        For i = sameF To 2 Step -1
          BrkDnDt(nm - 1).ID(i - 1) = BrkDnDt(nm - 1).ID(i - 2)
        Next
        BrkDnDt(nm - 1).ID(0) = uhBrKnm

        ' TableSetBrkDn takes its box ByRef as Object, so the control goes through a local and is
        ' assigned back to the same property.
        FrmMainWk = frmMain                             '02/12/2014 cboBrkDn
        argobj = FrmMainWk.cboBrkDn

        '11/10/2011 Updata
        TableSetBrkDn(argobj, nm, 1)

        FrmMainWk.cboBrkDn = argobj

        TableChangeF(flag) = 1                          'テーブルデータ変更済フラグセット
        TblLearn = 0
        Return 0
      End If
    Else                                                '店名の時
      tblq = ShopDt(nm - 1).RegQ                        'テーブル内の登録数
      For i = 1 To tblq
        If (RTrim(ShopDt(nm - 1).nam(ShopDt(nm - 1).ID(i - 1) - 1))) = dt Then sameF = i : Exit For
      Next

      If sameF = 0 Then                                     '新しいデータの時
        TblLearn = -1
        Return -1
      ElseIf sameF = 1 Then
        TblLearn = 0                                        'Top項目の時⇒このときはカーソル移動のみの時
        Return 0
      Else                                                'Top項目でない時
        ' Same rotation as for breakdowns, applied to the shop ranks of item nm.
        uhBrKnm = ShopDt(nm - 1).ID(sameF - 1)                '選択項目をセーブ
        For i = sameF To 2 Step -1
          ShopDt(nm - 1).ID(i - 1) = ShopDt(nm - 1).ID(i - 2)
        Next
        ShopDt(nm - 1).ID(0) = uhBrKnm

        '11/16/2011-- Ver.2

        FrmMainWk = frmMain                             '02/12/2014 cboShop
        argobj = FrmMainWk.cboShop
        TableSetShop(argobj, nm, 1)
        FrmMainWk.cboShop = argobj

        TableChangeF(flag) = 1                          'テーブルデータ変更済フラグセット
        TblLearn = 0
        Return 0
      End If
    End If

  End Function

  '----------------------------------------------------------------------------
  '           リストボックスのコントロール
  '----------------------------------------------------------------------------
  Public Function ListMove(ByRef box As System.Windows.Forms.ListBox, ByVal BoxFlag As Short, _
                           ByVal ItemIo As Short, ByRef ItemNm As Short, _
                           ByVal UdFlag As Short) As Short
    Return 0
  End Function

  Public Sub ListDel(ByRef box As System.Windows.Forms.ListBox, ByVal BoxFlag As String, ByVal ItemIo As String, ByRef ItemNm As String)

  End Sub


  Public Sub ListAdd(ByRef box As System.Windows.Forms.ListBox, ByVal BoxFlag As Short, _
                     ByVal ItemIo As Short, ByRef ItemNm As Short, ByVal AddText As String)

  End Sub

  Public Sub ListChng(ByRef box As System.Windows.Forms.ListBox, ByVal BoxFlag As Short, _
                      ByVal ItemIo As Short, ByVal ItemNm As Short, ByVal NewText As String)
  End Sub

  '----------------------------------------------------------------------------
  '           データ登録作業選択
  '----------------------------------------------------------------------------
  Public Function SelectRegData() As Short
    ' LastSel is Static, so the submenu opens on the previous choice; only positive results are
    ' stored, so a cancel keeps it. Five entries match MenuQ.
    Static LastSel As Short
    Dim Sel(4) As String
    Dim SelNum As Short                        '2005/01/25

    '------------------------------------------------------------------- テーブル作成ルーチン
    Sel(0) = "項目名・内訳名・店名の登録"
    Sel(1) = "予算表の登録"
    Sel(2) = "ユーザ名の登録"
    Sel(3) = "口座名の登録"
    Sel(4) = "オプション設定"

    With frmSelect
      SelNum = .SubMenu("    「 登録 」の 作業選択", LastSel, MenuQ, Sel, System.Windows.HorizontalAlignment.Left)      '2005/01/25
    End With

    If SelNum > 0 Then LastSel = SelNum               '2005/01/25 ⇒ ver.2

    Return SelNum
  End Function

  '----------------------------------------------------------------------------
  '           データ補助作業選択
  '----------------------------------------------------------------------------
  Public Function SelectUtility() As Short
    ' The menu has 4 entries. Only positive results are kept in LastSel.
    Static LastSel As Short
    Dim Sel(3) As String
    Dim SelNum As Short                        '2005/01/25

    '*****************************************  Utility作業の設定

    Sel(0) = "各データの保管"
    Sel(1) = "保管データ復帰"
    Sel(2) = "開始日付の変更"
    ' 2013/03
    Sel(3) = "家計簿ﾃﾞｰﾀのｲﾝﾎﾟｰﾄ"

    With frmSelect
      SelNum = .SubMenuH("    「 補助 」の 作業選択", LastSel, 4, Sel, HelpID_Utility)  '2005/01/25
    End With

    If SelNum > 0 Then LastSel = SelNum

    Return SelNum
  End Function

  '---------------------------------------------------------------------------------------------------------------------------------------------------
  '               初期設定値　(INITALIZE)
  '---------------------------------------------------------------------------------------------------------------------------------------------------
  '---------------------------------< Defalt Value + FunctionKey >---------12/08/2011
  Public Sub ITset()

    ' Sets fixed values for many IT fields and copies some of them into globals used elsewhere. It
    ' runs after InitRead in UserPrcs and after InitRgst in AccPrcs, so those IT fields leave here
    ' with these values whatever the file held.
    IT.IoDspSize = 0                          'データ表示サイズ 0=X8font 1=X9font
    '-----< ver.4 Default Value 05/06/2011
    IT.MaxOnDataQ = 500                       '一度に読込むデータの件数
    IT.FstMonthQ = 3                          '起動時今月を先頭とした単月数
    ' FstMonthQ 3 lies within 2 to 12, so FstNowMonthQ becomes 3.
    FstNowMonthQ = BetweenMaxMin(IT.FstMonthQ, MaxFstNowMonthQ, MinFstNowMonthQ) '初期月数の設定

    IT.IoItWidthInitF = 0                     '入出金項目名幅の初期化処理
    IT.MxItWidthInitF = 0                     'テーブル項目名幅の初期化処理

    IT.FormColorType = 0                      ' 0=明るい 1=通常 2=暗い
    IT.FormBgImageF = 0                       '23/01/2012
    IT.FormBgImageFile = ""                   '23/01/2012

    IT.BtnBackOffF = 0                        '0=通常 1.ボタン背景色△▽
    IT.OnePtHelpF = 0                         '0=1項目ヘルプ表示 1=非表示
    ' The help and function key flags are also copied into the globals that other code reads.
    OnePtHelpF = IT.OnePtHelpF                '1項目ヘルプ表示
    IT.FkeySelF = 0                           '1=ファンクション選択時に色表示
    FkeySelF = IT.FkeySelF                    'ファンクション選択時に色データセット
    IT.ItemWdspF = 1                          '1=項目名編集中にリスト表示
    IT.MxItSelF = 0                           '0=先頭項目選択処理
    IT.HelpNonFocusF = 0                      '0=Focus有効 1=HELP選択時Focusを変更する

    IT.AccLinkF = 0                           '口座連動'01/05/2011
    IT.TbLearnF = 1

    IT.KeyType = 0
    Key205.Type = IT.KeyType                   '0=ノート型キー 1=テンキー付キーボード

  End Sub

  '---------------------------------------------------------------------------------------------------------------------------------------------------
  '                                 データ設定関連
  '---------------------------------------------------------------------------------------------------------------------------------------------------
  Public Sub RegSetData()
  End Sub

  ''' <summary>
  ''' nm is compared late bound against MregInit, the only case handled. IT is written, a new
  ''' settings file is registered, and IT is written again only when registration returns 0; only
  ''' then is SystemChangeF set.
  ''' </summary>
  Public Sub Utility(ByRef nm As Object)
    Dim RetVal As Short

    Select Case nm

      Case MregInit                                       '初期化 12/26/2011

        '-------------------< 初期化テーブルを作成 >----------------------------
        RetVal = InitWrite(InitFile, IT)         '登録されたデータの書込み処理
        ' A nonzero InitRgst result skips the second write and leaves SystemChangeF as it was.
        RetVal = InitRgst(InitFile, IT)          '登録ファイルの作成
        If RetVal = 0 Then
          RetVal = InitWrite(InitFile, IT)       '登録されたデータの書込み処理
          SystemChangeF = True
        End If

    End Select

  End Sub

  '----------------------------------------------------------------------------
  '       ウィンドウズのシステム項目データを取得する
  '       Ver2 ⇒ 内部Subルーチン                     10/01/2010
  '----------------------------------------------------------------------------
  Private Sub GetWinSize(ByRef TitleHt As Integer, ByRef MenuHt As Integer, ByRef FrameWd As Integer)

    ' The three values return ByRef into the variables InitialVarSet passes; the title height is
    ' the metric plus 9.
    TitleHt = GetSystemMetrics(4)                     'タイトルバーの高さを取得
    TitleHt = TitleHt + 9

    MenuHt = GetSystemMetrics(15)                     'メニューバーの高さを取得

    FrameWd = GetSystemMetrics(33)                    'ウインドウ枠の大きさを取得

  End Sub

  '----------------------------------------------------------------------------
  '           フォームの初期設定
  '----------------------------------------------------------------------------
  Public Sub InitialControlSet(ByVal IT As InitStrct)      ' 2016/06/30

    '---------------------------------------< font の設定方法に変更 05/10/2011
    ButtonStyle = CType(frmMain.Resources.Item("BtnDefaultStyle"), System.Windows.Style)      ' 2016/06/02

    ' The style key is looked up in frmMain's resources, so frmMain must exist before this call.
    TextBoxStyle = System.Windows.Forms.BorderStyle.FixedSingle            ' 2016/07/13
    ComboBoxStyle = System.Windows.Forms.FlatStyle.Popup                   ' 2016/06/02
    CheckBoxStyle = System.Windows.Forms.FlatStyle.Flat                    ' 2016/06/02

    ' Fonts come from IT.IoDspSize and colors from IT's color fields; at startup InitialPrcs has
    ' set both IoDspSize and FormColorType to 0.
    InitialFontSet(IT.IoDspSize)                          '12/02/2013

    InitialColorSet(IT)                               'First Color 28/09/2012

    ' The status row height is fixed, whatever the display size.
    SbarHeight = 25                                   'ステータス表示行の高さ 2018/03/06
  End Sub

  '----------------------------------------------------------------------------
  '           初期フォントの設定
  '----------------------------------------------------------------------------
  Public Sub InitialFontSet(DspSize As Short)

    ' Picks six font sizes and the button size for display step -2 to 2. For example, step 0 gives
    ' 15, 12, 10, 9, 8 and 7 points and 55 by 30 buttons. A value outside that range leaves the
    ' sizes as Font205Default.Initialize set them and the button sizes unchanged. Proportional
    ' copies follow, then ConvFontSize.
    Dim strFontNm As String                           ' 2016/09/08
    Dim FontStyle As System.Windows.FontStyle

    strFontNm = "メイリオ"
    FontStyle = System.Windows.FontStyles.Normal          ' 2016/11/08

    BsFontName = strFontNm                            'Selデータテーブル・標準文字フォント 04/03/2011
    BsFontNameP = "ＭＳ Ｐゴシック"                          'Selデータテーブル・標準文字フォント    

    ' フォント設定 2018/01/18   
    Font205Default.Initialize()

    Dim FontWeight As System.Windows.FontWeight           ' 2016/11/08  

    ' Larger steps give larger faces; step 2 goes from 20 down to 8 points.
    Select Case DspSize
      Case -2
        Font205Default.FontLL = New FontWPF(strFontNm, 10, FontStyle, FontWeight)
        Font205Default.FontL = New FontWPF(strFontNm, 9, FontStyle, FontWeight)
        Font205Default.FontM = New FontWPF(strFontNm, 8, FontStyle, FontWeight)
        Font205Default.FontS = New FontWPF(strFontNm, 7, FontStyle, FontWeight)
        Font205Default.FontSS = New FontWPF(strFontNm, 7, FontStyle, FontWeight)
        Font205Default.FontSSS = New FontWPF(strFontNm, 6, FontStyle, FontWeight)

        BsBtnWidth = 49
        BsBtnHeight = 20                              ' 2016/09/30
      Case -1
        Font205Default.FontLL = New FontWPF(strFontNm, 12, FontStyle, FontWeight)
        Font205Default.FontL = New FontWPF(strFontNm, 10, FontStyle, FontWeight)
        Font205Default.FontM = New FontWPF(strFontNm, 9, FontStyle, FontWeight)
        Font205Default.FontS = New FontWPF(strFontNm, 8, FontStyle, FontWeight)
        Font205Default.FontSS = New FontWPF(strFontNm, 7, FontStyle, FontWeight)
        Font205Default.FontSSS = New FontWPF(strFontNm, 6, FontStyle, FontWeight)

        BsBtnWidth = 50
        BsBtnHeight = 21                              ' 2016/09/16   
      Case 0
        Font205Default.FontLL = New FontWPF(strFontNm, 15, FontStyle, FontWeight)
        Font205Default.FontL = New FontWPF(strFontNm, 12, FontStyle, FontWeight)
        Font205Default.FontM = New FontWPF(strFontNm, 10, FontStyle, FontWeight)
        Font205Default.FontS = New FontWPF(strFontNm, 9, FontStyle, FontWeight)
        Font205Default.FontSS = New FontWPF(strFontNm, 8, FontStyle, FontWeight)
        Font205Default.FontSSS = New FontWPF(strFontNm, 7, FontStyle, FontWeight)

        BsBtnWidth = 55
        BsBtnHeight = 30                              ' 2016/09/16

      Case 1
        Font205Default.FontLL = New FontWPF(strFontNm, 18, FontStyle, FontWeight)
        Font205Default.FontL = New FontWPF(strFontNm, 14, FontStyle, FontWeight)
        Font205Default.FontM = New FontWPF(strFontNm, 12, FontStyle, FontWeight)
        Font205Default.FontS = New FontWPF(strFontNm, 11, FontStyle, FontWeight)
        ' 2016/12/04
        Font205Default.FontSS = New FontWPF(strFontNm, 9, FontStyle, FontWeight)
        Font205Default.FontSSS = New FontWPF(strFontNm, 8, FontStyle, FontWeight)

        BsBtnWidth = 56
        BsBtnHeight = 26                              ' 2016/09/16   
      Case 2
        ' 2016/12/04
        Font205Default.FontLL = New FontWPF(strFontNm, 20, FontStyle, FontWeight)
        Font205Default.FontL = New FontWPF(strFontNm, 16, FontStyle, FontWeight)
        Font205Default.FontM = New FontWPF(strFontNm, 14, FontStyle, FontWeight)
        Font205Default.FontS = New FontWPF(strFontNm, 12, FontStyle, FontWeight)
        Font205Default.FontSS = New FontWPF(strFontNm, 10, FontStyle, FontWeight)
        Font205Default.FontSSS = New FontWPF(strFontNm, 8, FontStyle, FontWeight)

        BsBtnWidth = 60
        BsBtnHeight = 26                              ' 2016/09/16   
    End Select

    '---------------------- プロポーショナルフォント(同じサイズ・スタイル)
    Font205Default.FontLLp = New FontWPF("ＭＳ Ｐゴシック", Font205Default.FontLL.Size, Font205Default.FontLL.Style, FontWeight)
    ' Each proportional font copies size and style from its fixed-face partner, so these must be
    ' built after the Select.
    Font205Default.FontLp = New FontWPF("ＭＳ Ｐゴシック", Font205Default.FontL.Size, Font205Default.FontL.Style, FontWeight)
    Font205Default.FontMp = New FontWPF("ＭＳ Ｐゴシック", Font205Default.FontM.Size, Font205Default.FontM.Style, FontWeight)
    Font205Default.FontSp = New FontWPF("ＭＳ Ｐゴシック", Font205Default.FontS.Size, Font205Default.FontS.Style, FontWeight)
    Font205Default.FontSSp = New FontWPF("ＭＳ Ｐゴシック", Font205Default.FontSS.Size, Font205Default.FontSS.Style, FontWeight)
    Font205Default.FontSSSp = New FontWPF("ＭＳ Ｐゴシック", Font205Default.FontSSS.Size, Font205Default.FontSSS.Style, FontWeight)

    ' Runs last, after all twelve fonts are set.
    ConvFontSize(Font205Default)

  End Sub

  '----------------------------------------------------------------------------
  '           初期カラーの設定
  '----------------------------------------------------------------------------
  Public Sub InitialColorSet(ByVal IT As InitStrct)

    ' Button backgrounds use the special color mode unless function key coloring is on and the
    ' background switch is off.
    If IT.FkeySelF = 1 And IT.BtnBackOffF = 0 Then
      BtnBackColorFlag = 0                            '0:通常色 1:点 Mouse
    Else
      BtnBackColorFlag = 1                            'ボタン背景色の特別指定OK
    End If

    Color205Default.Initialize()

    ' Reset before the Select, so palette types that do not set it (2, 3, 4 and any value above 6)
    ' end with 0.
    Color205Default.TermDayBack = 0

    ' Type 0 sets its status bar and help colors here; other types derive them later from
    ' ButtonFore and DarkBack.
    Select Case IT.FormColorType
      Case 0                                          '--------------------< Windows標準(表示形式option)  

        Color205Default.WhiteBack = &HFFFFFF
        Color205Default.LightBack = &HF8FFFF            'ボタン背景色 明るめ
        Color205Default.DarkBack = &HEEEEE8
        Color205Default.ButtonBack = &HE0D8C8           '通常状態ボタンの背景色
        Color205Default.ButtonFore = &H333333           '通常状態ボタンの文字色
        Color205Default.ExtrBack = &H773300             'ボタン背景色
        Color205Default.SbrFore = &H0                           '2020/06/09start
        Color205Default.SbrBack = &HDDDDDD                      '2020/06/09end
        '---------------------------------< Helpボタン Type1 >-------
        Color205Default.HelpBack = &HF8FFFF
        Color205Default.HelpFore = &H806060             '01/26/2012
        Color205Default.HelpBtnBack = &HCCD8BB          '18/08/2011
        Color205Default.HelpBtnFore = &H2200            '18/08/2011
        Color205Default.HelpFrame = &HDDE8DD

        Color205Default.TermDayBack = &H880088

      Case 1
        Color205Default.WhiteBack = &HFFFFFF
        Color205Default.LightBack = &HF0F0F0            'ボタン背景色 明るめ
        Color205Default.DarkBack = &HE0E0E0
        Color205Default.ButtonBack = &HC8C8C8           '通常状態ボタンの背景色
        Color205Default.ButtonFore = &H202020           '通常状態ボタンの文字色
        Color205Default.ExtrBack = &H333333
        Color205Default.TermDayBack = &H777777

      Case 2
        Color205Default.WhiteBack = &HFFFFFF
        Color205Default.LightBack = &HFFFFFF            'ボタン背景色 明るめ
        Color205Default.DarkBack = &HF4F4F4
        Color205Default.ButtonBack = &HE4E4E4           '通常状態ボタンの背景色
        Color205Default.ButtonFore = &H404040           '通常状態ボタンの文字色
        Color205Default.ExtrBack = &H606060

      Case 3
        Color205Default.WhiteBack = &HFFFFFF
        Color205Default.LightBack = &HFFF8F4
        Color205Default.DarkBack = &HFFF4E4
        Color205Default.ButtonBack = &HFFE0C8           '通常状態ボタンの背景色
        Color205Default.ButtonFore = &H442222           '通常状態ボタンの文字色
        Color205Default.ExtrBack = &H884400

      Case 4
        Color205Default.WhiteBack = &HFFFFFF
        Color205Default.LightBack = &HF8FFF8
        Color205Default.DarkBack = &HDDF0DD
        Color205Default.ButtonBack = &HB8D8B8           '通常状態ボタンの背景色
        Color205Default.ButtonFore = &H2200             '通常状態ボタンの文字色
        Color205Default.ExtrBack = &H336622
      Case 5
        Color205Default.WhiteBack = &HFFFFFF
        Color205Default.LightBack = &HFFFAFF
        Color205Default.DarkBack = &HF0E8F8
        Color205Default.ButtonBack = &HD8C8F0           '通常状態ボタンの背景色
        Color205Default.ButtonFore = &H200020           '通常状態ボタンの文字色
        Color205Default.ExtrBack = &H7040B0
        Color205Default.TermDayBack = &H770044

      Case 6
        Color205Default.WhiteBack = &HFFFFFF
        Color205Default.LightBack = &HF0FFFF
        Color205Default.DarkBack = &HD8E8E8
        Color205Default.ButtonBack = &HAAC8D0           '通常状態ボタンの背景色
        Color205Default.ButtonFore = &H1020             '通常状態ボタンの文字色
        Color205Default.ExtrBack = &H222255
        Color205Default.TermDayBack = &H4466AA
    End Select

    '---------------------------------------------------------------------------------------------------------
    '                               ボタンのマウス操作時の色
    '---------------------------------------------------------------------------------------------------------

    If BtnBackColorFlag = 1 Or IT.BtnBackOffF = 1 Then            'FunctionKey+ボタン背景色有効時 
      ' With the special mode or the background switch on, hovering shows the normal button color;
      ' otherwise it uses LightBack.
      Color205Default.ButtonMouseOver = Color205Default.ButtonBack
    Else
      Color205Default.ButtonMouseOver = Color205Default.LightBack
    End If

    Color205Default.ButtonMouseDown = Color205Default.DarkBack    'クリック時のボタン色

    ' Any nonzero FormColorType takes status bar colors from the chosen palette instead of the
    ' type 0 values.
    If IT.FormColorType Then                '標準設定以外
      Color205Default.SbrFore = Color205Default.ButtonFore
      Color205Default.SbrBack = Color205Default.DarkBack      '07/22/2011
    End If

    Color205Default.ExtrFore = &HFFFFFF
    Color205Default.Msg1 = &H101010
    Color205Default.Msg2 = Color205Default.ButtonFore
    Color205Default.ExtrMsg = &HA0            '10/07/2011

    ' Help colors for types other than 0 come from the palette set above, except the fixed
    ' foreground and white background.
    If IT.FormColorType Then

      '---------------------------------< Helpボタン Type1 >-------
      Color205Default.HelpBack = &HFFFFFF
      Color205Default.HelpFore = &H806060             '01/26/2012
      Color205Default.HelpBtnBack = Color205Default.ButtonBack
      Color205Default.HelpBtnFore = Color205Default.ButtonFore
      Color205Default.HelpFrame = Color205Default.DarkBack

    End If

    '---------------------------------------------------------------------------------------------------------
    '                                 TBL用データグリッドカラーの設定
    '---------------------------------------------------------------------------------------------------------

    Color205Default.GridFore = &H0                                        '2020/06/09

    ' Grid colors are taken from the chosen palette, so every type gets matching grid headers and
    ' selection.
    Color205Default.GridBack = Color205Default.WhiteBack
    Color205Default.GridHdFore = Color205Default.ButtonFore
    Color205Default.GridHdBack = Color205Default.DarkBack
    Color205Default.GridRowHdFore = Color205Default.GridHdFore
    Color205Default.GridRowHdBack = Color205Default.GridHdBack
    '-------------------- 編集中フォーカス色 02/13/2012
    Color205Default.GridEditBack = &HFFFF88                               '05/23/2012
    Color205Default.GridSelFore = &HFFFFFF
    Color205Default.GridSelBack = Color205Default.ExtrBack

  End Sub

  '----------------------------------------------------------------------------
  '     　　項目名の登録番号をListNmから取得する
  '       ItemIo (0=入金 1=出金)
  '       ListNm 項目名TBL data Sequential LineNumber
  '----------------------------------------------------------------------------
  Public Function GetItemRegNm(ByVal ItemIo As Short, ByVal ListNm As Short) As Short
    Dim ItemNumber As Short
    ' ListNm is a 0-based rank. The result is ItemIo * ItemInDtQ plus the 1-based slot; for
    ' example, expense slot 7 gives 107, the numbering used by BrkDnDt, ShopDt and TableSetShop.
    ItemNumber = ItemId(ItemIo, ListNm)
    Return ItemIo * ItemInDtQ + ItemNumber
  End Function

  '----------------------------------------------------------------------------
  '     　　1項目ヘルプテキスト設定
  '----------------------------------------------------------------------------
  Public Sub OnePtHelp(ByVal nm As Short, Optional ByVal lin As Short = -1)
    '----------------------------------------------------------------------------------start
    Dim tmpStr As String

    ' nm outside 0 to 9 leaves the label empty; lin does not affect the text.
    tmpStr = ""

    Select Case nm                                        '入力内容別1項目ヘルプ展開処理
      Case 0                                              'モード選択
        tmpStr = "入力したい位置をクリックする(押す)か作業ボタンをクリックします"
        tmpStr = tmpStr & vbCrLf & "スクロール(ﾀｯﾁ:上下フリック)で別データを表示します"

      Case 1, 2, 3                                        '日付選択
        tmpStr = "入力したい日付をクリックします(押します)。年月の変更も可"
        tmpStr = tmpStr & vbCrLf & "データの別の位置をクリックして、その場所の入力・訂正もできます"
      Case 4                                              '項目名選択
        tmpStr = "一覧から該当する項目名をクリックして(押して)選択するか、名称を手入力"
        tmpStr = tmpStr & vbCrLf & "入金・出金どちらからも選択可。切替ボタンで入出金の表示入れ替え"
      Case 5                                              '内訳名選択
        tmpStr = "一覧から該当する内訳名をクリックして(押して)選択するか、名称を手入力"
        tmpStr = tmpStr & vbCrLf & "右クリック(ﾀｯﾁ:長押し)で一覧内の登録データの削除"
      Case 6                                              '店名選択
        tmpStr = "一覧から該当する店名をクリックして(押して)選択するか、名称を手入力"
        tmpStr = tmpStr & vbCrLf & "右クリック(ﾀｯﾁ:長押し)で一覧内の登録データの削除"
      Case 7                                              '数字入力
        tmpStr = "ボードの数字を押し最後に[Enter]を押す。[Ｃ]で1文字 [AC]で全文字削除"
        tmpStr = tmpStr & vbCrLf & "[ESC]で中止。枠をドラグ(押したまま移動)してボードサイズを変更可能"
      Case 8                                              '数字入力
        tmpStr = "ボードの数字を押し最後に[Enter]を押す。[Ｃ]で1文字 [AC]で全文字削除"
        tmpStr = tmpStr & vbCrLf & "[ESC]で中止。枠をドラグ(ﾀｯﾁ:ズーム)してボードサイズを変更可能"
      Case 9                                           '残高調整
        tmpStr = "残高が合わない場合にのみ残高を修正します"
        tmpStr = tmpStr & vbCrLf & "修正金額に応じた入金または出金が一行挿入されます"
    End Select

    '----------------------------------------------------------------------------------end
    frmMain.lblOnePtHelp.Text = tmpStr                         '1 Point Help Message 2016/09/09

  End Sub

  '-----------------------------------------------------------------------------------------------------------------------------------------------------
  '                       ヘルプメッセージコードを区別して
  '-----------------------------------------------------------------------------------------------------------------------------------------------------
  Public Sub SubHelpMain(ByVal nm As Short)
    ' Maps nm to a help ID: 0 mode, 1 to 3 date, 4 item, 5 breakdown, 6 shop.
    Beep()                                            'ビープ必要

    Dim Hno As Short
    Select Case nm
      Case 0                                          'モード選択
        Hno = HelpID_SelMode
      Case 1, 2, 3                                    '日付選択
        Hno = HelpID_Date
      Case 4                                          '項目名選択
        Hno = HelpID_Item
      Case 5                                          '内訳名選択
        Hno = HelpID_BrkDn
      Case 6                                          '店名選択
        Hno = HelpID_Shop
      ' Any other nm, including the number entry and balance cases, falls to the money help ID.
      Case Else
        Hno = HelpID_Money
    End Select

  End Sub

  '---------------------------------------------------------------------------------------------------------------------------------------------------
  '                       項目名・内訳名・店名データ用ファイル
  '---------------------------------------------------------------------------------------------------------------------------------------------------

  '-----------------------------------------------< 口座情報 フォーマット >-------------------01/05/2012
  Public Structure AccInfStrct
    '----------------< 口座数とデータ >----
    Dim AccQ As Short                 '口座数
    ''' <summary>
    ''' AccNm and LastNm are stored with the account list; the AccNm global is separate from this
    ''' field.
    ''' </summary>
    Dim AccNm As Short                '入力アカウント指定
    Dim LastNm As Short               '口座連動画面常駐口座指定 
    '----------------< 口座名データ >----
    <VBFixedArray(19), VBFixedString(24)> Dim AccName() As String    '口座名 口座数の最大値定数
    '-----------------< 口座名用ID >-----
    <VBFixedArray(19)> Dim AccId() As Short
    ''' <summary>
    ''' VBFixedArray and VBFixedString shape the record for file I/O only; the arrays stay Nothing
    ''' until Initialize gives each of them MaxAccQ entries, matching upper bound 19.
    ''' </summary>
    Public Sub Initialize()
      ReDim AccName(MaxAccQ - 1)
      ReDim AccId(MaxAccQ - 1)
    End Sub
  End Structure

  '----------------< 入出金 単月入力文字数記録データテーブル 更新 05/22/2011 >-----------------
  Structure ElvaraInfStrct
    ''' <summary>
    ''' The head and suffix pairs locate one account's entry and control files; UserPrcs and AccPrcs
    ''' set them before GetElvaraInf reads the summary.
    ''' </summary>
    Dim IoHead As String
    Dim IoPrim As String
    Dim InfHead As String
    Dim InfPrim As String

    '----------< 年数 >-----------------------------------------------
    Dim YearQ As Short
    ''' <summary>
    ''' The first and last recorded days bound the print range in PrintDateIn.
    ''' </summary>
    Dim FstYear As Short
    Dim FstMonth As Short
    Dim FstDay As Short
    Dim LstYear As Short
    Dim LstMonth As Short
    Dim LstDay As Short

    ''' <summary>
    ''' A 50-year by 12-month grid of per-month record information; Initialize sizes it.
    ''' </summary>
    <VBFixedArray(49, 11)> Dim IoInf(,) As IoInfStrct  'データポインター

    <VBFixedArray(49)> Dim DataQ() As Short        '年毎データ数
    ''' <summary>
    ''' 0 makes ElvaraReadInit skip the read and set an empty buffer.
    ''' </summary>
    Dim AllDataQ As Short                      'データ総合計数
    Dim NowYear As Short
    Dim NowMonth As Short
    Dim NowMonthQ As Short
    Dim NowBlnc As Integer

    Dim DspYear1 As Short
    Dim DspMonth1 As Short
    Dim DspDay1 As Short
    Dim DspYear2 As Short
    Dim DspMonth2 As Short
    Dim DspDay2 As Short

    Public Sub Initialize()
      ' Sizes come from MaxRegYearQ and the 12 months and must agree with the attribute bounds for
      ' file reads.
      ReDim IoInf(MaxRegYearQ - 1, 11)
      ReDim DataQ(MaxRegYearQ - 1)
    End Sub
  End Structure

  '------------------< 内訳・店名 (200件のインデックスは0-199) >-------------------05/04/2011 change 20/09/2011
  Public Structure BrkDnType
    ''' <summary>
    ''' ID maps rank to a 1-based nam slot. TblAdd fills the slot at ID(RegQ) and TblDel moves a
    ''' freed slot to the end of the used ranks, so ID should stay a permutation of 1 to 100.
    ''' </summary>
    Dim RegQ As Short
    <VBFixedArray(99)> Dim ID() As Short
    <VBFixedArray(99), VBFixedString(40)> Dim nam() As String      '40桁最大100内訳

    Public Sub Initialize()
      ReDim ID(MaxBrkDnQ - 1)
      ReDim nam(MaxBrkDnQ - 1)
    End Sub
  End Structure


  Public Structure BrkDnTypeOld
    ''' <summary>
    ''' A fifty-entry variant; Initialize sizes it with MaxBrkDnQold.
    ''' </summary>
    Dim RegQ As Short
    <VBFixedArray(49)> Dim ID() As Short
    <VBFixedArray(49), VBFixedString(40)> Dim nam() As String      '40桁最大50内訳

    Public Sub Initialize()
      ReDim ID(MaxBrkDnQold - 1)
      ReDim nam(MaxBrkDnQold - 1)
    End Sub
  End Structure

  Public Structure ShopType
    ''' <summary>
    ''' The same rank-to-slot scheme as BrkDnType, with 30-character names.
    ''' </summary>
    Dim RegQ As Short
    <VBFixedArray(99)> Dim ID() As Short
    <VBFixedArray(99), VBFixedString(30)> Dim nam() As String      '30桁最大100店

    Public Sub Initialize()
      ReDim ID(MaxShopQ - 1)
      ReDim nam(MaxShopQ - 1)
    End Sub
  End Structure

  Public Structure ShopTypeOld
    Dim RegQ As Short
    <VBFixedArray(49)> Dim ID() As Short
    <VBFixedArray(49), VBFixedString(30)> Dim nam() As String      '30桁最大50店

    Public Sub Initialize()
      ReDim ID(MaxShopQold - 1)
      ReDim nam(MaxShopQold - 1)
    End Sub
  End Structure

  '***************************************************************************************************************************************************
  Public Structure AccLinkStrct

    ''' <summary>
    ''' One summary per slot, 0 for cash and 1 to MaxAccQ for accounts, sized by UserPrcs; the other
    ''' arrays are not sized in this module.
    ''' </summary>
    Dim ElvaraInf() As ElvaraInfStrct    '口座連動用ワーク

    Dim TempQ As Short             '同時印刷口座数
    Dim TempFlag() As Short        '同時印刷口座フラグ
    Dim TempDataOld() As AccTempStrct '取り出しデータ
    Dim TempDataNew() As AccTempStrct '書込みデータ

    Dim LinkQ() As Short           '連動記録枚数
    Dim LinkDate(,) As Integer

    Dim LinkFlag(,) As Short       '0=both data 1=book only 2=Cash only
    Dim LinkDataOld(,) As AccTempStrct
    Dim LinkDataNew(,) As AccTempStrct
  End Structure

  Public Structure AccTempStrct                 '11/02/2011
    Dim year As Short
    Dim Month As Short
    Dim day As Short
    Dim BrkDn As String
    Dim ShopName As String
    Dim InMoney As Integer
    Dim OutMoney As Integer
    Dim TempRecDt() As TmprcStrct
    Dim TRecSelect As Byte
  End Structure

  '----------------------------------------------------------------------------
  '               入出金データフォーマット
  '----------------------------------------------------------------------------

  Public Structure ElvaraStrct
    '----------< 入出金データ用 >----
    Dim year As Short                     '年
    Dim Month As Short                    '月
    Dim day As Short                      '日
    ''' <summary>
    ''' InitialElvara clears only these three strings.
    ''' </summary>
    Dim Item As String              '項目
    Dim BrkDn As String             '内訳
    Dim ShopName As String          '店名 + トータル・次年送り等々
    Dim InMoney As Integer                '金額（入金）
    Dim OutMoney As Integer               '金額（出金）
    '----------< 残金 >------------------------------------------------
    Dim Blnc As Integer                  '残金
    Dim AccFlag As Short                  '口座データフラグ
    Dim AccLink As Short                  '口座データ番号記録
  End Structure

  '------------< 入出金単月文字数記録データ >--------------------------
  Structure IoInfStrct
    '-----< 記録データ >------------
    Dim MaxRec As Short                   '最大レコード数
    Dim DataQ As Short                    '0 < データ数< MAXREC
    Dim dummy1 As Short
    Dim dummy2 As Short
    Dim dummy3 As Short
  End Structure

End Module
