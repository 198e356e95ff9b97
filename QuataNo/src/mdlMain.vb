' Holds the shared constants, global tables and startup sequence of a household-ledger program,
' plus the table-maintenance and printing routines built on them. Startup runs in three steps:
' InitialPrcs builds the data paths, runs the user check and person selection, and creates the
' user folder. UserPrcs then reads the settings and the account list and prepares one HhaInfStrct
' per account slot. AccPrcs loads the chosen account's item, breakdown and shop tables and its
' ledger records, restoring a backup when a read fails. The List*, Tbl* and TableSet* routines
' edit the global tables in place, keeping each ID order array in step with its name slots. The
' print routines ask for a date range and lay out pages of ledger rows.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.Win32
Imports System
Imports QuataNo.BaseLib205

Partial Friend Module mdlMain

	Public Const TestF As Short = 0         '0:製品ﾊﾞｰｼﾞｮﾝ 1:ﾃｽﾄﾊﾞｰｼﾞｮﾝ


	'** 体験版関連
	Public DemoF As Boolean                   '0:製品ﾊﾞｰｼﾞｮﾝ 1:体験ﾊﾞｰｼﾞｮﾝ
	Public Const DemoLimitDay As Short = 20   '1起動あたりの連続使用日数(ﾃﾞﾓ版のみ)

	'** フォント設定を行うか False:行わない  True:行う
	Public Const VtFontSetFlag As Boolean = True

	'** 初期設定区分 0:開発時  1:製品時
	Public Const IniPrcsType As Short = 1

	'** プロジェクト名
	Public Const Provider As String = "Copyright (C) 2000-2011　zenroza associates inc."
	''' <summary>
	''' All data is kept under Documents\205\ followed by this name (built in InitialPrcs), so
	''' changing it also changes the folder the program looks in for existing data.
	''' </summary>
	Public Const ProgramName As String = "ひとりで家計簿v"
	Public Const ProgramFile As String = "quatano"


	' バージョン
	Public Const VersionNm As String = "5.1.0.1"
	''' <summary>
	''' InitialVarSet sets this to " Ver. " followed by VersionNm, and InitialPrcs appends " Demo"
	''' when the user check returns 1. The result is passed to the splash screen.
	''' </summary>
	Public Version As String

	' ユーザ使用期間
	Public Const UsrLateDays As Short = 10         ' ユーザに使用してもらう期間


	' 入出金データAccess判断用
	Public FmDataType As Integer

	' 制御関連
	Public SystemChangeF As Boolean

	' メニューアイテム名称
	Public Const MenuQ As Short = 5        ' メニュー数
	''' <summary>
	''' Menu IDs are grouped in blocks of 1000: each group heading equals its block base
	''' (Menu1..Menu5) and the items add hundreds, or tens for the edit group. Utility compares its
	''' argument with these values, for example MregInit.
	''' </summary>
	Public Const MenuCancelNm As Short = -1

	' 登録関連
	Public Const Menu1 As Short = 1000
	''' <summary>
	''' The File group occupies 1000..2000; the other groups follow the same block scheme.
	''' </summary>
	Public Const MenuFileNm As Short = 1000
	Public Const MfilSaveIo As Short = 1100
	Public Const MfilSave As Short = 1200
	Public Const MfilLoad As Short = 1300
	Public Const MfilReStart As Short = 1400
	Public Const MfilJrToSr As Short = 1500
	Public Const MfilPrIo As Short = 1700
	Public Const MfilAccSel As Short = 1900
	Public Const MfilEnd As Short = 2000

	' 編集関連
	Public Const Menu2 As Short = 2000
	Public Const MenuEditNm As Short = 2000
	Public Const MedCut As Short = 2010
	Public Const MedCopy As Short = 2020
	Public Const MedPaste As Short = 2030
	Public Const MedSort As Short = 2050
	Public Const MedDelete As Short = 2060
	Public Const MedInSert As Short = 2070
	Public Const MedMove As Short = 2080
	Public Const MedSaveIo As Short = 2100

	' 表示関連
	Public Const Menu3 As Short = 3000
	Public Const MenuDspNm As Short = 3000
	Public Const MdspTotal As Short = 3100
	Public Const MdspDiary As Short = 3200

	' 登録データ関連
	Public Const Menu4 As Short = 4000
	Public Const MenuRegNm As Short = 4000
	Public Const MregItem As Short = 4100
	Public Const MregBgt As Short = 4200
	Public Const MregPsn As Short = 4300
	Public Const MregAcc As Short = 4400
	Public Const MregInit As Short = 4600

	' ヘルプ関連
	Public Const Menu5 As Short = 5000
	Public Const MenuHelp As Short = 5000
	Public Const MhlpHelp As Short = 5100
	Public Const MhlpVer As Short = 5300

	' ﾃﾞｰﾀﾌｧｲﾙ名関連
	Public Const RgPrim As String = ".hhv"
	''' <summary>
	''' IoPrim is also used as the extension of both the ledger and the information files in each
	''' HhaInfStrct, which is why FileBackUpPrcs restores ledger data with the pattern "*.usr".
	''' TbBankPrim is the extension that TableInitPrcs renames to .hhv after copying the bank table
	''' set.
	''' </summary>
	Public Const IoPrim As String = ".usr"
	Public Const TbBankPrim As String = ".tbv"
	Public Const DrPrim As String = ".hhv"

	' ﾊﾟｽ
	Public RootDataPath As String       ' 含む 年

	''' <summary>
	''' Set in InitialPrcs to RootDataPath joined with "Data&lt;n&gt;\". Account folders are then
	''' formed by plain concatenation (DataPath &amp; "Acc" &amp; n &amp; "\"), so they rely on
	''' DataPath ending with a separator.
	''' </summary>
	Public DataPath As String          ' ユーザデータ(UserId)のパス
	''' <summary>
	''' Set both by the UserPrcs loop and by FileNamSetAcc. After UserPrcs it still points at the
	''' folder of the last slot (MaxAccQ), so AccPrcs calls FileNamSetAcc first.
	''' </summary>
	Public DataAccPath As String        ' 口座データのパス
	''' <summary>
	''' DataAccPath &amp; "BU\". FileBackUpPrcs copies files between this folder and DataAccPath in
	''' one direction or the other.
	''' </summary>
	Public BkUpAccPath As String        ' バックアップファイルパス
	Public TbInitPath As String         ' テーブル初期ファイルパス
	Public TbBankInitPath As String     ' 銀行テーブル用初期ファイルパス
	Public BkUpDelPath As String        ' Delファイル用バックアップファイルパス

	Public Const DataPathHd As String = "Data"
	Public Const BkUpPathX As String = "BU\"
	Public Const TbInitPathX As String = "TbInit\"     ' 共通
	Public Const TbBankInitPathX As String = "TbBankInit\"
	Public Const BkUpDelPathX As String = "DataDel\"
	Public Const AccPathHd As String = "Acc"           ' 口座別

	' ﾌｧｲﾙ(変数)
	Public InitFile As String     ' 環境設定ファイル

	''' <summary>
	''' These three are filled by FileNamSetAcc for the current AccNm, so they always refer to the
	''' tables of the account last prepared by AccPrcs.
	''' </summary>
	Public TbItemFile As String   ' 項目テーブルファイル(口座別)
	Public TbBrkDnFile As String  ' 内訳・備考テーブルファイル(口座別)
	Public TbShopFile As String   ' 店名・相手先テーブルファイル(口座別)

	Public HelpFile As String     ' ヘルプファイル
	Public SubHelpFile As String  ' サブヘルプファイル
	Public AccFile As String      ' 口座名テーブルファイル(ユーザ)

	''' <summary>
	''' Full path prefixes inside the account folder (folder &amp; "Io", folder &amp; "Inf").
	''' AccPrcs copies them into HhaInf.IoHead and HhaInf.InfHead, where they are completed with the
	''' IoPrim extension.
	''' </summary>
	Public HhaIoHd As String      ' 家計簿データ(入出力金データ) ユーザId フルパスファイル名
	Public HhaInfHd As String     ' 家計簿データ用ファイル名
	Public BgtHd As String        ' 予算データ(月別) ファイル名ヘッダー部

	Public PsnInfFile As String   ' ユーザ名ファイル名

	Public DrHd As String = "Dr"
	Public DrIdHd As String = "DrId"

	' ﾌｧｲﾙ名称
	Public Const PsnNameFileName As String = "PsnName.hhv"     ' ユーザ名ファイル名
	''' <summary>
	''' Private file and folder name parts. They are joined to RootDataPath, DataPath or the account
	''' folder in InitialPrcs, FileNamSetUsr and FileNamSetAcc; the help and background names are
	''' joined to the application folder with AddAppPath.
	''' </summary>
	Private Const PsnInfFileX As String = "PsnInf.hhv"     ' ユーザ名ファイル名
	Private Const InitFilex As String = "INIT.hhv"       ' 環境設定ファイル
	Private Const HhaIoHdx As String = "Io"            ' 口座別データ名
	Private Const HhaInfHdx As String = "Inf"           ' 口座別データ名 統計データ
	Private Const BgtHdx As String = "Bgt"
	Private Const HelpFileX As String = "HhavMain.chm"       ' ヘルプファイル名
	Private Const SubHelpFileX As String = "HhavSub.chm"      ' サブヘルプファイル名

	Private Const TbItemFileX As String = "TBITEM.hhv"     ' 項目テーブルファイル
	Private Const TbBrkDnFileX As String = "TBBRKDN.hhv"    ' 内訳・備考テーブルファイル
	Private Const TbShopFileX As String = "TBSHOP.hhv"     ' 店名・相手先テーブルファイル

	Private Const AccFileX As String = "ACCOUNT.hhv"    ' 口座名テーブルファイル
	Public DfltBgImageFile As String          ' ﾒｲﾝﾌｫｰﾑ 背景

	Public Const BgImagePath As String = "Images\"
	Private Const DfltBgImageFileX As String = "BG_壁紙.gif"

	''' <summary>
	''' Icon numbers run from 1 to IconQ (5), one per toolbar action.
	''' </summary>
	Public Const IconQ As Short = 5        ' ｱｲｺﾝ数
	Public Const IconTotalNm As Short = 1
	Public Const IconPrNm As Short = 2
	Public Const IconRegNm As Short = 3
	Public Const IconSubNm As Short = 4
	Public Const IconEndNm As Short = 5

	''' <summary>
	''' Filled by mdlPsn.PsnInfRead and then by PsnInfSlct. PsnNm is the 1-based selected entry, so
	''' the current name is PsnName(PsnNm - 1) and the folder is Data&lt;PsnNm&gt;.
	''' </summary>
	Public PsnInf As mdlPsn.PsnInfStrct ' 利用者ﾃﾞｰﾀ
	Public PsnName As String        ' 現在指定されている利用者名


	'** 口座
	Public Const AccNameDsp As String = "口座名"
	''' <summary>
	''' Account number 0 is always the cash book and takes this display name. Bank accounts 1..AccQ
	''' take AccInf.AccName(AccNm - 1).
	''' </summary>
	Public Const CashNameDsp As String = "現金"
	' Structureの最大数は、フォームで参照するため、一覧画面最大数(19)とすること
	'**** 変更によりAccInf,AccNm,AccName,AccIdNm等、複数フォームに影響がある場合、注意すること ****

	Public Const MaxAccQ As Short = 20       ' 口座の最大数 ちょうどになる数とすること

	Public Const AccNameLen As Short = 24         ' 口座名称の文字数

	''' <summary>
	''' Account list read by mdlAcc.AccRead. The VBFixedString and VBFixedArray attributes give the
	''' fields the fixed sizes that the VB file I/O functions expect. The arrays exist only after
	''' Initialize has run; InitialVarSet calls it before anything reads the list.
	''' </summary>
	Public Structure AccInfStrct
		Public AccQ As Short           ' 登録口座数
		Public AccNm As Short
		Public LastNm As Short
		<VBFixedString(AccNameLen), VBFixedArray(MaxAccQ - 1)> Public AccName() As String
		<VBFixedArray(MaxAccQ - 1)> Public AccId() As Short

		Public Sub Initialize()
			ReDim AccName(MaxAccQ - 1)
			ReDim AccId(MaxAccQ - 1)
		End Sub
	End Structure

	''' <summary>
	''' Only the first AccQ entries of AccName and AccId are meaningful. Slot k (0-based) belongs to
	''' account number k + 1.
	''' </summary>
	Public AccInf As AccInfStrct 'Types ＆印字情報
	''' <summary>
	''' Besides marking the chosen account, UserPrcs uses this global as its loop counter over all
	''' slots and sets it back to 0 (cash) afterwards. FileNamSetAcc, TableInitPrcs and the print
	''' routines all read it.
	''' </summary>
	Public AccNm As Short           ' 現在指定されている口座№
	Public AccName As String          ' 現在指定されている口座名

	Public AccIdNm() As Short  ' 口座情報の各口座別idx 0:入力  1:出力


	'** 環境設定
	Public IT As mdlIni.InitStrct


	''** HHAﾃﾞｰﾀ
	Public Const NoDtIn As String = "（入力なし）"     ' 項目テーブルにデータがない場合に追加

	''' <summary>
	''' 999,999,999 has nine digits (MaxMoneySp), and written with digit separators it takes 11
	''' characters (MaxMoneyAllSp). That is also the width PrintHhaData gives the money columns.
	''' </summary>
	Public Const MaxMoneySp As Short = 9
	Public Const MaxMoneyAllSp As Short = 11
	Public Const MaxMoney As Integer = 999999999

	' Handle.Width,Heightで設定する数(一部はラベルで設定する)
	Public FstNowMonthQ As Short    ' 初期画面表示時月数 最初だけ
	''' <summary>
	''' ITset clamps the FstMonthQ setting into this range (2..12) before storing it in
	''' FstNowMonthQ, which HhaReadInit uses as the initial number of months to load.
	''' </summary>
	Public Const MaxFstNowMonthQ As Short = 12   ' オプション画面設定最大値
	Public Const MinFstNowMonthQ As Short = 2    ' オプション画面設定最小値


	''' <summary>
	''' ITset clamps IT.MaxOnDataQ into 100..1500. HhaReadInit may raise it above the loaded record
	''' count between those calls.
	''' </summary>
	Public Const MaxMaxOnDataQ As Short = 1500   ' 直近データの最大可視数
	Public Const MinMaxOnDataQ As Short = 100    ' 直近データの最小可視数

	''' <summary>
	''' Number of records currently held in HHA. It is set by HhaRead in HhaReadInit and forced to 0
	''' when the account has no data.
	''' </summary>
	Public NowDtQ As Short          ' 現在見ているデータ数 

	''** HHAﾃﾞｰﾀ定数型　※変数を増やす場合はHhaRecLenに注意！！
	Public Const ItemLen As Short = 20         ' HHAﾃﾞｰﾀ 項目名最大長
	''' <summary>
	''' Besides bounding the text fields, these lengths are the column widths in half-width cells
	''' used by PrintHhaData, where LeftAsc cuts each text to this width.
	''' </summary>
	Public Const BrkDnLen As Short = 40        ' HHAﾃﾞｰﾀ 内訳名最大長
	Public Const ShopLen As Short = 30         ' HHAﾃﾞｰﾀ 店名最大長(相手先名)

	''' <summary>
	''' One ledger row. InMoney and OutMoney are the amounts and Blnc is the running balance after
	''' the row. PrintHhaData prints year Mod 100, and GetDateSN turns year, month and day into a
	''' date serial.
	''' </summary>
	Public Structure HhaStrct

		Public year As Short                              ' 2
		Public Month As Short                             ' 2
		Public day As Short                               ' 2
		Public Item As String      ' 項目名   20
		Public BrkDn As String    ' 内訳名   40
		Public ShopName As String  ' 店名     30
		Public InMoney As Integer                         ' 入金     4
		Public OutMoney As Integer                        ' 出金     4
		Public Blnc As Integer                            ' 現在残高 4
		Public AccFlag As Short                           ' 0:ノーマル  2:他口座サブ入力データ(コピー入力・連動入力)
		Public AccLink As Short                           ' リンクデータ指標

		'  合 計・･･･108 Byte
	End Structure

	' HHAﾃﾞｰﾀﾚｺｰﾄﾞ長(文字列はﾊﾞｲﾄ数)
	Public Const HhaRecLen As Integer = 108

	' 処理のための定数
	Public Const DelYear As Short = 8888
	Public Const DlmtYear As Short = 9999

	''' <summary>
	''' Records of the current view, filled by HhaRead in mode 0 with NowDtQ entries.
	''' </summary>
	Public HHA() As HhaStrct     ' ﾃﾞｰﾀﾚｺｰﾄﾞ化のため現在見ている口座情報

	'** 入出金データ情報
	Public Const FstMaxRec As Short = 500
	''' <summary>
	''' Sizes the per-year arrays in HhaInfStrct, so at most 50 years of months can be described.
	''' </summary>
	Private Const MaxRegYearQ As Short = 50

	''' <summary>
	''' Per-month bookkeeping, made of five Short fields (10 bytes), one per cell of
	''' HhaInfStrct.IoInf(year, month).
	''' </summary>
	Structure IoInfStrct
		Public MaxRec As Short        ' 実ﾃﾞｰﾀ数
		Public DataQ As Short         ' 現在の登録数
		Public dummy1 As Short        ' 予備
		Public dummy2 As Short        ' 予備
		Public dummy3 As Short        ' 予備
		' 　計 10
	End Structure

	''** HHAﾃﾞｰﾀ 管理用 (1年単位) 使用後"0"クリアする こと
	' 入出金データ変更部のエントリ用の管理領域
	Public HhaInf As HhaInfStrct

	Public Structure HhaInfStrct

		Public IoHead As String                        ' 入出金ファイルヘッダー名
		Public IoPrim As String                        ' プライマリ
		Public InfHead As String                        ' 情報ファイルヘッダー名
		Public InfPrim As String                        ' プライマリ

		Public YearQ As Short                    ' 登録されている年数

		Public FstYear As Short                  ' 最初の年月日
		Public FstMonth As Short
		Public FstDay As Short
		Public LstYear As Short                  ' 最後の年月日
		Public LstMonth As Short
		Public LstDay As Short
		''' <summary>
		''' Indexed (year slot 0..49, month 0..11).
		''' </summary>
		<VBFixedArray(MaxRegYearQ - 1, 11)> Public IoInf(,) As IoInfStrct
		<VBFixedArray(MaxRegYearQ - 1)> Public DataQ() As Short                  ' 登録月データ数*12ヶ月 (年数1の場合 1つ目に11月の数が入っている)
		Public AllDataQ As Short                 ' データ数直接計数 *

		'* 現在データありの月の指定(切替用)
		Public NowYear As Short
		Public NowMonth As Short
		''' <summary>
		''' Number of months to read starting from NowYear/NowMonth. PrintHhaData computes it
		''' inclusively from its start and end months.
		''' </summary>
		Public NowMonthQ As Short                    ' フォームへ最初に表示するときの副下段月数 初期設定後に修正

		Public NowBlnc As Integer                    ' 現在の残高

		' 表示期間
		Public DspYear1 As Short
		Public DspMonth1 As Short
		Public DspDay1 As Short
		Public DspYear2 As Short
		Public DspMonth2 As Short
		Public DspDay2 As Short

		Public Sub Initialize()
			ReDim IoInf(MaxRegYearQ - 1, 11)
			ReDim DataQ(MaxRegYearQ - 1)
		End Sub
	End Structure

	''' <summary>
	''' PrintHhaData uses these as rows per page for A4 and B5, and PrintTotalData passes both to
	''' TotalPrint.
	''' </summary>
	Public Const MaxPrLineQA4 As Short = 55         ' セッティング単票の行数 A4
	Public Const MaxPrLineQB5 As Short = 52         ' セッティング単票の行数 B5


	'** 内訳備考用決定ﾃｰﾌﾞﾙデータ型
	Public Const MaxBrkDnQ As Short = 100
	''' <summary>
	''' The *Old structures below repeat the current layouts with the 50-slot sizes MaxBrkDnQold and
	''' MaxShopQold.
	''' </summary>
	Public Const MaxBrkDnQold As Short = 50   ' 前の最大値
	''' <summary>
	''' One breakdown table per item. The first RegQ entries of ID give the display order, each a
	''' 1-based slot number into nam; the remaining ID entries hold the free slots. TblAdd and
	''' ListAdd add by incrementing RegQ and writing to nam(ID(RegQ-1)-1), and ListDel returns a
	''' freed slot to position RegQ-1 before decrementing. Example: ID = {3,1,2,...} with RegQ 2
	''' shows nam(2) then nam(0), and the next add fills nam(1).
	''' </summary>
	Public Structure BrkDnType
		Public RegQ As Short          ' 内訳データ登録数 
		<VBFixedArray(MaxBrkDnQ - 1)> Public ID() As Short     ' 内訳順
		<VBFixedArray(MaxBrkDnQ - 1), VBFixedString(BrkDnLen)> Public nam() As String ' 内訳

		Public Sub Initialize()
			ReDim ID(MaxBrkDnQ - 1)
			ReDim nam(MaxBrkDnQ - 1)
		End Sub
	End Structure
	Public Structure BrkDnTypeOld
		Public RegQ As Short          ' 内訳データ登録数 
		<VBFixedArray(MaxBrkDnQold - 1)> Public ID() As Short     ' 内訳順
		<VBFixedArray(MaxBrkDnQold - 1), VBFixedString(BrkDnLen)> Public nam() As String ' 内訳

		Public Sub Initialize()
			ReDim ID(MaxBrkDnQold - 1)
			ReDim nam(MaxBrkDnQold - 1)
		End Sub
	End Structure

	'** 
	Public BrkDnDt(AllItemDtQ - 1) As BrkDnType


	'** 店名等の決定ﾃｰﾌﾞﾙデータ型
	Public Const MaxShopQ As Short = 100
	Public Const MaxShopQold As Short = 50    ' 前の最大値
	''' <summary>
	''' Same order/slot scheme as BrkDnType, for shop and counterparty names.
	''' </summary>
	Public Structure ShopType
		Public RegQ As Short          ' 店名等データ登録数 
		<VBFixedArray(MaxShopQ - 1)> Public ID() As Short     ' 内訳順
		<VBFixedString(ShopLen), VBFixedArray(MaxShopQ - 1)> Public nam() As String ' 内訳

		Public Sub Initialize()
			ReDim ID(MaxShopQ - 1)
			ReDim nam(MaxShopQ - 1)
		End Sub
	End Structure
	Public Structure ShopTypeOld
		Public RegQ As Short          ' 店名等データ登録数 
		<VBFixedArray(MaxShopQold - 1)> Public ID() As Short     ' 内訳順
		<VBFixedArray(MaxShopQold - 1), VBFixedString(ShopLen)> Public nam() As String ' 内訳

		Public Sub Initialize()
			ReDim ID(MaxShopQold - 1)
			ReDim nam(MaxShopQold - 1)
		End Sub
	End Structure

	''' <summary>
	''' One ShopType per item table. Like BrkDnDt it is indexed by GetItemRegNm - 1: 0..99 for
	''' income items and 100..199 for expense items, AllItemDtQ (200) in total. Being Private, it is
	''' reached from other modules only through the routines here.
	''' </summary>
	Private ShopDt(AllItemDtQ - 1) As ShopType


	''' <summary>
	''' UserPrcs sizes HhaInf to MaxAccQ + 1 entries (0..20): the cash book plus one per account
	''' slot, each filled whether or not the slot is registered.
	''' </summary>
	Public Structure AccLinkStrct
		Public HhaInf() As HhaInfStrct  ' ﾃﾞｰﾀ管理
		Public TempQ As Short           ' 作業用エリア  連動実行時削除
		Public TempFlag() As Short      ' 変更された口座
		Public TempDataOld() As AccTempStrct  ' 変更前のデータ一時保管部
		Public TempDataNew() As AccTempStrct  ' 変更後のデータ一時保管部
		Public LinkQ() As Short         ' 連動データ数
		Public LinkDate(,) As Integer   ' 編集する月の範囲
		Public LinkFlag(,) As Short     ' 各口座間の連動データを示す
		Public LinkDataOld(,) As AccTempStrct ' 各口座内の連動更新されるデータ  変更前
		Public LinkDataNew(,) As AccTempStrct ' 各口座内の連動更新されるデータ  変更後 
	End Structure


	''' <summary>
	''' Entry AccNm is replaced by HhaInf at the end of AccPrcs, so it holds the information of the
	''' account last opened.
	''' </summary>
	Public AccLink As AccLinkStrct       ' 連動処理のための配列
	''' <summary>
	''' Set from GetAccLinkOn in AccPrcs. It is cleared again, together with IT.AccLinkF, when the
	''' link item names cannot be added to the item table.
	''' </summary>
	Public AccLinkOnFlag As Boolean            ' True:連動処理する


	Public Structure AccTempStrct   ' 変更された項目いづれか
		Public year As Short
		Public Month As Short
		Public day As Short
		Public BrkDn As String  ' 内訳
		Public ShopName As String       ' 店名
		Public InMoney As Integer       ' 入金
		Public OutMoney As Integer      ' 出金
	End Structure

	Public Enum FormPos
		MainForm = 0
		TblMxForm = 1
		TtlForm = 2
		DiaryForm = 3
	End Enum


	''' <summary>
	''' Two entries, set in AccPrcs: index 0 is the income-side link item and index 1 the
	''' expense-side one, matching the rows of ItemDt. TableSetShop and CheckItemNameAcc compare
	''' item names against them.
	''' </summary>
	Public ItemNameAcc() As String      ' ﾐﾆｳｨﾝ用 "口座へ入金" "口座へ出金"
	Public ItemNameAccHelp As String

	' ヘルプID
	Public Const HelpID_SelMode As Short = 100
	''' <summary>
	''' SubHelpMain uses the literals 100..105, which equal HelpID_SelMode through HelpID_Money, and
	''' SelectUtility passes HelpID_Utility to its menu.
	''' </summary>
	Public Const HelpID_Date As Short = 101
	Public Const HelpID_Item As Short = 102
	Public Const HelpID_BrkDn As Short = 103
	Public Const HelpID_Shop As Short = 104
	Public Const HelpID_Money As Short = 105
	Public Const HelpID_Matrix As Short = 106
	Public Const HelpID_Total As Short = 200
	Public Const HelpID_TBL As Short = 300
	Public Const HelpID_BGT As Short = 400
	Public Const HelpID_INI As Short = 500
	Public Const HelpID_PrSet As Short = 600
	Public Const HelpID_USR As Short = 700
	Public Const HelpID_Utility As Short = 800
	Public Const HelpID_SaveLoad As Short = 810
	Public Const HelpID_PsnReg As Short = 900
	Public Const HelpID_PsnSel As Short = 910
	Public Const HelpID_Acc As Short = 1000
	Public Const HelpID_AccReg As Short = 1010
	Public Const HelpID_Diary As Short = 1100


	'** 項目名ﾃｰﾌﾞﾙデータ
	Public Const ItemInDtQ As Short = 100      ' 入金時の項目数
	''' <summary>
	''' AllItemDtQ equals ItemInDtQ + ItemOutDtQ and sizes BrkDnDt and ShopDt, one table per
	''' possible item.
	''' </summary>
	Public Const ItemOutDtQ As Short = 100      ' 出金時の項目数
	Public Const AllItemDtQ As Short = 200      ' 全項目数

	Public ItemBgt(,,) As Integer              ' 予算 先月,当月,来月,来来月まで 0から始まる配列 
	''' <summary>
	''' Row 0 is income and row 1 is expense. Each row uses the same order/slot scheme as BrkDnType:
	''' ItemId(io, pos) is the 1-based slot of ItemDt shown at display position pos.
	''' </summary>
	Public ItemId(1, 99) As Short              ' 内訳 2 1 4 3 5 7 6
	Public ItemDt(1, 99) As String             ' 内訳 ｶｸｶｸｶｸ ｶﾞｿﾘﾝ ｷｬﾝｷｬﾝ 
	''' <summary>
	''' AccPrcs sets both entries to the full capacity (100). SrchItemDt scans this many slots, and
	''' ItemDtQ(0) is the offset for expense item numbers.
	''' </summary>
	Public ItemDtQ(1) As Short                 ' 項目の現在の数
	''' <summary>
	''' Number of item names in use per row. It is changed by TblAdd, ListAdd and ListDel and shown
	''' by ItemRegQon.
	''' </summary>
	Public ItemRegQ(1) As Short                ' 登録最大数


	' フォーム背景色(定数)
	'  ここでは定数のみにすること 色を足すときはmdlIniに
	Public Const BsColTbList As Integer = &HE8FFFF      ' ちょい濃目
	Public Const BsColTbList2 As Integer = &HEBFFEB     ' テーブル一覧の色を微調整
	''' <summary>
	''' These three are loaded from the application resources in InitialVarSet.
	''' </summary>
	Public MainTitleImage As Image    ' メインフォームのタイトル IMAGE
	Public MainIcon As Icon
	Public MainIconImage As Image     ' 用途未定

	''' <summary>
	''' Set from the primary monitor's size in InitialVarSet.
	''' </summary>
	Public MaxFormWidth As Short       ' 最大幅
	Public MaxFormHeight As Short      ' 最大高
	Public Const MinFormWidth As Short = 300
	Public Const MinFormHeight As Short = 300
	Public Const DftFormWidth As Short = 810
	Public Const DftFormHeight As Short = 635

	'** ｺﾝﾄﾛｰﾙ関連

	Public BsFontName As String        ' 標準フォント名 ゴシック
	Public BsFontNameP As String       ' 標準フォント名 Ｐゴシック
	''' <summary>
	''' Set per display size in InitialFontSet.
	''' </summary>
	Public BsBtnWidth As Integer       ' ボタン1文字の幅
	Public BsBtnHeight As Integer      ' ボタンの高さ

	''' <summary>
	''' Fixed to 25 in InitialControlSet.
	''' </summary>
	Public SbarHeight As Short         ' ステータスバー高さ

	Public Const MaxPrintQ As Integer = 1000000   ' 印字の最大数


	Public Const MaxSheet As Short = 30000     ' セッティングシートの紙シート数  45000でエラー


	''' <summary>
	''' Must run before any table or structure is used: it allocates every fixed array through
	''' Initialize, resolves the help and background files against the application folder, and
	''' stores the window metrics. InitialPrcs calls it right after ResetPath.
	''' </summary>
	Public Sub InitialVarSet()
		Version = " Ver. " & VersionNm

		GetWinSize(WinTitleHeight, WinMenuHeight, WinFrameWidth)

		MaxFormWidth = SystemInformation.PrimaryMonitorSize.Width
		MaxFormHeight = SystemInformation.PrimaryMonitorSize.Height

		HelpFile = AddAppPath(HelpFileX)
		SubHelpFile = AddAppPath(SubHelpFileX)
		DfltBgImageFile = AddAppPath(BgImagePath & DfltBgImageFileX)
		MainTitleImage = My.Resources.MainTitle
		MainIcon = My.Resources.MainIcon
		MainIconImage = My.Resources.MainIconimage

		BtnCursorType = Cursors.Default

		' Without these Initialize calls the VBFixedArray fields stay Nothing, and indexing them
		' would throw.
		With PsnInf : .Initialize() : End With 'MyPsnInf
		With AccInf : .Initialize() : End With 'MyAccInf
		With HhaInf : .Initialize() : End With 'MyHhaInf
		With IT : .Initialize() : End With 'MyIT
		' Each loop covers all 200 item tables, income and expense.
		For i As Short = 0 To AllItemDtQ - 1 : BrkDnDt(i).Initialize() : Next
		For i As Short = 0 To AllItemDtQ - 1 : ShopDt(i).Initialize() : Next
	End Sub

	''' <summary>
	''' Only the three strings are reset, so that they are not Nothing; the date, money and link
	''' fields keep their values.
	''' </summary>
	Public Sub InitialHha(ByRef Hha As HhaStrct)
		Hha.Item = ""
		Hha.BrkDn = ""
		Hha.ShopName = ""
	End Sub

	''' <summary>
	''' Returns 0 on success and -1 when the user check, the person selection or an I/O step fails.
	''' The user check runs before the splash and before the error handler is installed, so only
	''' errors from the splash onward reach Err_Renamed. The settings file is not read here:
	''' UserPrcs reads it once DataPath is known.
	''' </summary>
	Public Function InitialPrcs(ByRef f As Form) As Short
		'  変数セット
		'  環境情報読込み
		'  ﾃｰﾌﾞﾙ用初期ﾃﾞｰﾀファイル存在チェック
		'  口座データの存在チェック
		'  テーブルキャッシュ作成

		Dim Path0 As String
		Dim kick As Short

		ResetPath()
		InitialVarSet()

		' -1 stops startup before the splash appears, 1 switches to demo mode, and 0 to the normal
		' product. Any other value leaves DemoF at False.
		kick = frmUsr.UserCheckPrcs(UsrLateDays)
		Select Case kick
			Case -1 : Return -1
			Case 1 : DemoF = True
				Version = Version & " Demo"
			Case 0 : DemoF = False
		End Select

		frmSplash.SplashOn(ProgramName, ProgramFile, Version, Provider, 0)

		' From here on, any runtime error shows its description and makes InitialPrcs return -1.
		On Error GoTo Err_Renamed

		' データｹﾞﾄ
		Path0 = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)
		' Example: with Documents at D, data lives under D\205\<ProgramName>, and TbInit,
		' TbBankInit, DataDel and the person file sit directly below it.
		RootDataPath = BaseLib205.LinkPathFile(Path0, "205\" & ProgramName)

		' ﾃｰﾌﾞﾙ初期時 "NEW"データ
		TbInitPath = BaseLib205.LinkPathFile(RootDataPath, TbInitPathX)
		TbBankInitPath = BaseLib205.LinkPathFile(RootDataPath, TbBankInitPathX)   ' 銀行用
		BkUpDelPath = BaseLib205.LinkPathFile(RootDataPath, BkUpDelPathX)

		'** ユーザ名ファイル用
		PsnInfFile = BaseLib205.LinkPathFile(RootDataPath, PsnInfFileX)

		' 口座によらない設定 ユーザ選択の前に、サブリストに表示する項目をセット
		mdlPsn.PsnInfRead(PsnInfFile, PsnInf)
		' The user's settings have not been loaded yet, so display size and color scheme are
		' forced to their first choices. The person selection dialogs therefore always appear with
		' these defaults.
		IT.IoDspSize = 0
		IT.FormColorType = 0

		InitialControlSet(IT)

		' *** ユーザ判定
		' ユーザー選択後
		kick = mdlPsn.PsnInfSlct(PsnInfFile, PsnInf)
		' A negative result from the selection dialog ends startup.
		If kick < 0 Then
			Return -1
		End If

		' データｹﾞﾄ
		PsnName = RtrimNull(PsnInf.PsnName(PsnInf.PsnNm - 1))
		' GetDataPath turns the 1-based person number into "Data<n>\". For example PsnNm 3 gives
		' RootDataPath\Data3\.
		DataPath = GetDataPath(PsnInf.PsnNm)
		DataPath = BaseLib205.LinkPathFile(RootDataPath, DataPath)

		If (Not System.IO.Directory.Exists(DataPath)) Then
			System.IO.Directory.CreateDirectory(DataPath)
		End If
		' Needs DataPath. It sets AccFile and InitFile, which UserPrcs reads next.
		FileNamSetUsr()
		MaxFldQ = 100

		' *** ｼｽﾃﾑﾌｫﾝﾄﾌｧｲﾙを初期化 'NOWFONT.dat'
		kick = DrvPrInit(0, 0, 0, 0, &HFFFFFF, 0, " ", 1.04!, 0)

		'    ' プリンター関連
		kick = SetNowPrName(IT.PrinterName)

		' The result of SetNowPrName is not checked; when the saved printer is not installed it
		' returns -1 and the current printer stays selected.
		Return 0

Err_Renamed:
		kick = VB.MsgBox(Err.Description, MsgBoxStyle.Exclamation, ProgramName)
		Return -1

	End Function

	' ユーザ処理
	Public Function UserPrcs() As Short
		' 環境情報読込み
		Dim kick As Short
		Dim nm As Short   ' 口座№

		' A non-zero read result offers to create a new settings file. Cancel aborts with -1;
		' otherwise defaults are loaded into IT but not written here.
		kick = mdlIni.InitRead(InitFile, IT)
		If kick <> 0 Then
			If MsgBox("環境設定ファイル(" & InitFile & ")を新規に作成します。", MsgBoxStyle.OkCancel) = MsgBoxResult.Cancel Then Return -1
			mdlIni.InitDefault(IT)
		End If
		Call ITset()

		Call mdlAcc.AccRead(AccFile, AccInf)

		' Every slot from 0 to MaxAccQ is prepared, so the folders of unregistered accounts are
		' probed too. The result of GetHhaInf is not checked.
		ReDim AccLink.HhaInf(MaxAccQ)
		For nm = 0 To MaxAccQ   ' 口座の一覧を表示するとき 現金分の２倍必要
			' The global AccNm serves as the loop counter, so anything called inside the loop sees
			' the slot being prepared. It is reset to 0 after the loop.
			AccNm = nm
			With AccLink.HhaInf(AccNm)
				.Initialize()
				' Example: DataPath ...\Data1\ and slot 3 give the folder ...\Data1\Acc3\, the
				' ledger prefix ...\Acc3\Io and the information prefix ...\Acc3\Inf, both
				' completed with ".usr".
				DataAccPath = DataPath & AccPathHd & VB.Format(AccNm) & "\"
				.IoHead = DataAccPath & HhaIoHdx
				.IoPrim = IoPrim
				.InfHead = DataAccPath & HhaInfHdx
				.InfPrim = IoPrim
				kick = mdlIndt.GetHhaInf(AccLink.HhaInf(AccNm))
			End With ' MyAccLink.HhaInf(AccNm)
		Next nm

		Call ClearLinkData()
		AccNm = 0

		Return 0

	End Function

    ' 口座選択後の処理
    Public Function AccPrcs(ByRef f As Form) As Short
        ' Opens the account in AccNm: it rebuilds its file names, creates the folder from the
        ' initial tables when needed, loads the three name tables and the ledger, and refreshes
        ' the backups. Returns 0 when ready, 1 after the settings dialog has been completed, and
        ' -1 on abort. Each load loop repeats when FileBackUpPrcs returns 1, meaning a backup was
        ' restored and the file must be read again.
        Dim kick As Short
        Dim nm As Short

        On Error GoTo Err_Renamed


        ' AccNm must be set before this call, because every per-account file name is derived from
        ' it here.
        ResetPath()
        FileNamSetAcc()

        ' Cash is account 0 and has no entry in AccInf.
        If AccNm = 0 Then
            AccName = CashNameDsp
        Else
            AccName = RtrimNull(AccInf.AccName(AccNm - 1))
        End If

        ' The initial table set is copied when the folder is missing or holds no normal file. Dir
        ' returns an empty string in both cases.
        If (Dir(DataAccPath, FileAttribute.Directory) = "") Or (Dir(DataAccPath & "*.*", FileAttribute.Normal) = "") Then    ' ﾃﾞｰﾀフォルダ存在チェック
            If (Not System.IO.Directory.Exists(DataAccPath)) Then
                System.IO.Directory.CreateDirectory(DataAccPath)
            End If
            System.Windows.Forms.Application.DoEvents()
            ' TableInitPrcs has already shown its own message on failure.
            kick = TableInitPrcs()
            If kick <> 0 Then
                Return -1
                ' フォルダ新規設定・テーブル初期設定   ＊COPYではDirができない
            End If
        End If

        ' バックアップフォルダ
        If Not System.IO.Directory.Exists(BkUpAccPath) Then
            System.IO.Directory.CreateDirectory(BkUpAccPath)
        End If

        ' Link item names for this account. Row 0 is income and row 1 expense, matching ItemDt.
        ReDim ItemNameAcc(1)
        ItemNameAcc(0) = "{口座より入金}"
        ItemNameAcc(1) = "{口座へ出金}"
        ItemNameAccHelp = "{口座･･･}"

        ' 連動データの確認

        AccLinkOnFlag = GetAccLinkOn()

        ' ItemDtQ is reset to full capacity on every pass. A read result of 0 refreshes the
        ' backup, a restored backup (1) repeats the read, and a failure (-1) offers to import data
        ' from the older program.
        Do ' Case 1 ﾒｯｾｰｼﾞ後の再チェックために必要
            ItemDtQ(0) = ItemInDtQ
            ItemDtQ(1) = ItemOutDtQ
            kick = MxItemRead(TbItemFile, ItemRegQ, ItemId, ItemDt)

            kick = FileBackUpPrcs(TbItemFile, "項目名データ", kick)
            If kick < 0 Then
                ' Whether the conversion succeeds or not, AccPrcs returns -1. After a successful
                ' conversion the user is told to restart.
                If MsgBox("旧プログラムのデータをインポートしますか？", MsgBoxStyle.Question Or MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    kick = mdlSub.ConvToV5()
                    If kick = 0 Then
                        MsgBox("一旦プログラムを終了します。再起動してください。", MsgBoxStyle.OkOnly)
                        Return -1
                    Else
                        Return -1
                    End If
                Else
                    Return -1
                End If
            End If
        Loop While (kick = 1)

        ' ' ｸﾞﾛｰﾊﾞﾙに項目名ﾃｰﾌﾞﾙ設定
        For nm = 0 To 1
            ' Flag 1 puts NoDtIn at the top of both frmMain controls, ahead of the registered
            ' items.
            Call TableSetItem(frmMain.cboITEM(nm), ItemRegQ(nm), ItemId, ItemDt, nm, 1)       ' cboのItems
            Call TableSetItem(frmMain.lstITEM(nm), ItemRegQ(nm), ItemId, ItemDt, nm, 1)
        Next nm

        ' 口座の連動
        If AccLinkOnFlag = True Then
            ' 口座名が追加されていたら追加処理(追加された最初の場合)
            kick = CheckTableItemAcc(f, ItemRegQ, ItemId, ItemDt)
            ' The flag change stays in memory here; it is written only if the settings are saved
            ' later.
            If kick < 0 Then
                '項目名の追加にて失敗した場合は、口座連動自動処理は行わない
                IT.AccLinkF = 0
                AccLinkOnFlag = False
            End If
        End If

        '** 内訳・備考データ　ｸｸﾞﾛｰﾊﾞﾙにﾛｰﾄﾞ   
        Do
            ' Same read–backup–retry loop as for the item table, without the import offer.
            kick = BrkDnAllRead(TbBrkDnFile, BrkDnDt)
            kick = FileBackUpPrcs(TbBrkDnFile, "内訳・備考データ", kick)
            If kick < 0 Then
                Return -1
            End If
        Loop While (kick = 1)

        '** 店名・相手先データ　ｸｸﾞﾛｰﾊﾞﾙにﾛｰﾄﾞ
        Do
            kick = ShopAllRead(TbShopFile, ShopDt)
            kick = FileBackUpPrcs(TbShopFile, "店名・相手先データ", kick)
            If kick < 0 Then
                Return -1
            End If
        Loop While (kick = 1)

        '** 口座の入出金データ
        '口座の入出金データ取得
        HhaInf = AccLink.HhaInf(AccNm)  '二重渡し部分（本当は必要ない）
        ' HhaInf is a structure, so the assignment above copies its fields, while its arrays stay
        ' shared with the AccLink entry. The file prefixes are then set again from the names of
        ' the current account.
        HhaInf.IoHead = HhaIoHd
        HhaInf.IoPrim = IoPrim
        HhaInf.InfHead = HhaInfHd
        HhaInf.InfPrim = IoPrim

        ' GetHhaInf reads the file information and HhaReadInit loads the records. A result of 1
        ' opens the settings dialog (InitRgst) and ends AccPrcs; any other non-zero result goes
        ' through the backup restore for all .usr files.
        Do    ' 項目名設定後に
            kick = GetHhaInf(HhaInf)    ' 全読み込み
            If kick = 0 Then
                kick = HhaReadInit()
            End If

            ' When InitRgst succeeds, its settings are applied with ITset and 1 is returned.
            ' Otherwise AccPrcs returns -1.
            If kick = 1 Then
                kick = InitRgst(InitFile, IT)
                If kick = 0 Then
                    Call ITset()
                    Return 1
                Else
                    Return -1
                End If
            End If

            ' GetPathFile keeps only the "*.usr" pattern, so every ledger file of the account is
            ' copied as one group.
            kick = FileBackUpPrcs("*.usr", "入出金データ", kick)
            If kick < 0 Then
                Return -1
            End If
        Loop While (kick = 1)


        ' Keeps the per-account copy in step with the loaded counts and dates.
        AccLink.HhaInf(AccNm) = HhaInf        ' アドレス渡し

        Return 0

Err_Renamed:
        kick = VB.MsgBox(Err.Description, MsgBoxStyle.Exclamation, ProgramName)
        Return -1
    End Function


	' ﾃﾞｰﾀ処理
	Private Sub GetTestBrkDn(ByVal BD() As BrkDnType, ByVal ItemDtQ() As Short, ByVal ItemDt(,) As String)
		Dim i As Short
		Dim nm As Short
		Dim j As Short

		' Fills each item's breakdown table with 50 generated names of the form
		' "<item>:<full-width number>". The table index is i * ItemDtQ(0) + nm - 1, so expense
		' tables start after ItemDtQ(0) income ones. Only RegQ and nam are set; ID is left as it
		' is. BD is an array, so the writes reach the caller's elements even though it is passed
		' ByVal.
		For i = 0 To 1

			For nm = 1 To ItemDtQ(i)

				BD(i * ItemDtQ(0) + nm - 1).RegQ = 50
				For j = 1 To BD(i * ItemDtQ(0) + nm - 1).RegQ
					BD(i * ItemDtQ(0) + nm - 1).nam(j - 1) = RTrim(ItemDt(i, nm - 1)) & ":" & VB.StrConv(VB.Format(j), VbStrConv.Wide)
				Next j

			Next nm

		Next i


	End Sub
	' Pathも含み、文字列として返す
	Public Function GetDataPath(ByVal PsnNm As Short) As String
		Dim DataPath As String

		' 0 is treated as person 1.
		If (PsnNm = 0) Then
			PsnNm = 1
		End If

		' Example: PsnNm 3 returns "Data3\"; the caller joins it to RootDataPath.
		DataPath = DataPathHd & VB.Format(PsnNm) & "\"

		Return DataPath
	End Function


	'** 初期テーブルコピー
	'------------------------------------------------------------------------
	Private Function TableInitPrcs() As Short
		Dim File As String
		Dim TbFile As String
		Dim kick As Short

		' The cash book copies TbInit and bank accounts copy TbBankInit. Both are copied into
		' DataAccPath, which must already exist. Returns 0 on success and -1 after a critical
		' message when the source folder is missing or the copy fails.
		If (AccNm = 0) Then
			TbFile = TbInitPath
		Else
			TbFile = TbBankInitPath
		End If

		' Dir with FileAttribute.Directory returns an empty string when the folder does not exist.
		If (Dir(TbFile, FileAttribute.Directory) = "") Then
			TableInitPrcs = -1
		Else
			kick = CopySub("*.*", TbFile, DataAccPath, 1, "")
			If kick <> 0 Then
				TableInitPrcs = -1
			Else
				' 銀行テーブル用の初期ファイルをコピーした場合の拡張子リネーム
				If AccNm <> 0 Then
					' Dir("*.tbv") and Rename work on bare file names, so the current folder must
					' be the account folder, and the application folder is restored afterwards.
					' Example: "TBITEM.tbv" loses its last four characters and becomes
					' "TBITEM.hhv".
					ChDir(DataAccPath)
					File = RTrim(Dir("*.tbv")) ' as hhv
					Do Until File = ""
						Rename(File, Left(File, Len(File) - 4) & ".hhv")
						File = Dir()
					Loop
					ChDir(My.Application.Info.DirectoryPath)
				End If
				TableInitPrcs = 0
			End If
		End If

		' The message is shown once for both failure paths, after the return value is known.
		If TableInitPrcs <> 0 Then
			MsgBox("テーブルデータ用初期ファイルが異常です" & vbNewLine & "プログラムを終了します。", MsgBoxStyle.ApplicationModal Or MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly)
		End If
	End Function


	''' <summary>
	''' Keeps one backup per file in BkUpAccPath. With flag 0 (the read succeeded) the current file
	''' is copied to the backup and 0 is returned. With a non-zero flag the user may restore the
	''' backup, giving 1 so the caller reads again, or refuse, giving -1; copy failures also give
	''' -1. Only the file part of DataFile is used, so FileNamSetAcc must have set both folders.
	''' </summary>
	Private Function FileBackUpPrcs(ByVal DataFile As String, ByVal DataName As String, ByVal flag As Short) As Short
		Dim File As String
		Dim Path As String
		Dim DataPathNow As String
		Dim DataBkUpNow As String
		Dim kick As Short
		Dim Str As String

		File = "" : Path = ""
		DataPathNow = DataAccPath
		DataBkUpNow = BkUpAccPath

		GetPathFile(DataFile, Path, File)

		' Example: TbItemFile ...\Acc0\TBITEM.hhv becomes File "TBITEM.hhv" and is copied from
		' ...\Acc0\ to ...\Acc0\BU\.
		If flag = 0 Then
			kick = CopySub(File, DataPathNow, DataBkUpNow, 0, "")   ' 問題ないので特に処理なし
			If kick <> 0 Then
				FileBackUpPrcs = -1
			Else
				FileBackUpPrcs = 0
			End If
		Else
			Str = DataName & "が異常です。前回立ち上げ時のデータに戻します。" & vbCrLf & _
				"(前回の登録部分は削除されます)　　よろしいですか？"
			' The button focus index is set to 2 only for this question and restored to 1
			' afterwards. A non-zero answer means the restore was refused.
			With frmMSG
				.MsgFocusNm = 2
				kick = frmMSG.MsgYesNo(Str, DataName & "異常", frmMain, 1, 0, 0)
				.MsgFocusNm = 1
			End With 'frmMSG
			If kick <> 0 Then
				FileBackUpPrcs = -1
			Else
				' バックアップファイルをコピー
				kick = CopySub(File, DataBkUpNow, DataPathNow, 0, "")   ' 問題ないので特に処理なし
				If kick <> 0 Then
					FileBackUpPrcs = -1
				Else
					FileBackUpPrcs = 1
				End If
			End If
		End If
	End Function

	' ﾒﾆｭｰ処理
	'-------------------------------------------------------------------------

	'------------------------------

	Public Sub ItemRegQon(ByVal lblRegQ() As System.Windows.Forms.ToolStripStatusLabel)
		' Only labels 1 and 3 are written, with full-width digits; for example a count of 12
		' appears as "１２".
		lblRegQ(1).Text = VB.StrConv(VB.Format(ItemRegQ(0)), VbStrConv.Wide)
		lblRegQ(3).Text = VB.StrConv(VB.Format(ItemRegQ(1)), VbStrConv.Wide)
	End Sub

	''' <summary>
	''' Resets the view to the newest months and loads them into HHA. When the account has no
	''' records, no read happens and DataPosF becomes -2. A negative read result shows a message, a
	''' positive one is returned silently, and both are passed back to AccPrcs.
	''' </summary>
	Public Function HhaReadInit() As Short
		HhaInf.NowYear = 0
		HhaInf.NowMonth = 0
		HhaInf.NowMonthQ = FstNowMonthQ

		If HhaInf.AllDataQ = 0 Then
			NowDtQ = 0
			DataPosF = -2
		Else
			' 全読み込み
			Dim kick As Short
			kick = HhaRead(HhaInf, NowDtQ, HHA, 0)
			If kick <> 0 Then
				If kick < 0 Then
					With frmMSG
						.MsgOK("入出金ﾃﾞｰﾀの読込みに失敗しました。", "入出金データの読込み", frmMain, 0, 0)
					End With 'frmMSG
				End If
				Return kick
			End If

			InDtChngF = False
			' The visible-record limit grows to hold everything loaded. For example, 1200 records
			' with a limit of 1000 give 1201, and the next ITset clamps it to 1500 at most.
			If NowDtQ + 1 > IT.MaxOnDataQ Then
				IT.MaxOnDataQ = NowDtQ + 1
			End If

		End If
		Return 0
	End Function

	' 連動処理の確認  Class Flag
	Public Function GetAccLinkOn() As Boolean
		' 口座が１つ以上登録されていて 連動オプション"有"であるとき
		If (AccInf.AccQ > 0 And IT.AccLinkF > 0) Then
			' Both conditions are needed: at least one registered bank account and the link option
			' turned on.
			GetAccLinkOn = True
		Else
			GetAccLinkOn = False
		End If
	End Function

	''' <summary>
	''' Gives the OLE Automation day number of the record's date; ToOADate's Double is narrowed to
	''' Integer, which is exact because the time is midnight. Example: 1900-01-01 gives 2. A date
	''' that does not exist makes the Date constructor throw.
	''' </summary>
	Public Function GetDateSN(ByVal HHA As mdlMain.HhaStrct) As Integer
		Dim Dt As Date
		Dt = New Date(HHA.year, HHA.Month, HHA.day)
		Return Dt.ToOADate
	End Function

	'------------------------------
	Public Function SrchTable(ByVal tbl As Object, ByVal dtx As String) As Short
		Dim dt As String
		SrchTable = -1

		dt = BaseLib205.RtrimNull(dtx)

		If Len(dt) = 0 Then Exit Function

		For i As Short = 0 To tbl.Items.Count - 1
			If RTrim(tbl.Items(i)) = dt Then SrchTable = i : Exit Function
		Next

	End Function

	' インプット型 文字列  結果 項目名の項目番号
	Public Function SrchItemDt(ByVal dtx As String, ByVal InOutF As Short) As Short
		Dim i As Short
		Dim fndF As Short
		Dim dt As String

		' The result is a 1-based item number over both rows: income slots give 1..100 and expense
		' slots 101..200. Slots are scanned in storage order up to ItemDtQ, not in display order.
		' Example: an expense name in slot 5 gives 5 + 1 * 100 = 105. Empty input or no match
		' gives 0.
		dt = RTrim(dtx)

		If Len(dt) = 0 Then
			SrchItemDt = 0
			Exit Function
		End If

		fndF = 0
		For i = 1 To ItemDtQ(InOutF)
			If RTrim(ItemDt(InOutF, i - 1)) = dt Then
				fndF = 1
				Exit For
			End If
		Next i

		If fndF Then
			SrchItemDt = i + (InOutF * ItemDtQ(0))
		Else
			SrchItemDt = 0
		End If

	End Function

	' ＊　テーブルデータセット
	'＊内訳
	'--------------------------------------     
	Public Sub TableSetBrkDn(ByRef box As Object, ByVal ItemNm As Short, ByVal flag As Short)
		Dim I As Short
		Dim ix As Short
		Dim nam As String

		' ItemNm is a table number (1..200) as produced by GetItemRegNm. Below 1, only NoDtIn
		' (when flag is set) remains. Items are cleared before BeginUpdate, and box may be a
		' ComboBox or a ListBox.
		With box
			.Items.Clear()
			.BeginUpdate()  '画面をちらつかせないため
			If flag Then .Items.Add(NoDtIn)

			If ItemNm < 1 Then
				.EndUpdate()
				Exit Sub
			End If

			For I = 1 To BrkDnDt(ItemNm - 1).RegQ
				ix = BrkDnDt(ItemNm - 1).ID(I - 1)
				' ID gives the 1-based name slot for display position I.
				nam = BaseLib205.RtrimNull(BrkDnDt(ItemNm - 1).nam(ix - 1))
				.Items.Add(nam)

			Next I
			.EndUpdate()
		End With
	End Sub

	'＊店名等
	'-----------------------------------------------------------
	Public Sub TableSetShop(ByRef box As Object, ByVal ItemNm As Short, ByVal flag As Short)
		Dim I As Short
		Dim ix As Short
		Dim nam As String
		Dim ConIo As Short
		Dim ConItem As Short

		box.Items.Clear()
		' Splits the table number into row and slot. Example: 105 gives the expense row, slot 5;
		' exactly 100 stays in the income row as slot 100.
		If ItemNm > 100 Then
			ConIo = 1
			ConItem = ItemNm - 100
		Else
			ConIo = 0
			ConItem = ItemNm
		End If

		If ConItem = 0 Then
			frmTBL.ItemLinkDtF = False
		Else
			' For the link item the shop list is left cleared, without even NoDtIn, and
			' frmTBL.ItemLinkDtF is set so the form can treat that field differently.
			If ItemDt(ConIo, ConItem - 1) = ItemNameAcc(ConIo) Then
				' Ｌｓｔｂｏｘを使うか、Shopという項目名を　Shop以外に
				frmTBL.ItemLinkDtF = True
				Exit Sub
			Else
				frmTBL.ItemLinkDtF = False
			End If
		End If

		With box
			.BeginUpdate()  '画面をちらつかせないため
			If flag Then .Items.Add(NoDtIn)
			If ItemNm < 1 Then
				.EndUpdate()
				Exit Sub
			End If

			' ＊２００から始まるIDを　−１００の後　１か　０へ変換必要
			For I = 1 To ShopDt(ItemNm - 1).RegQ
				ix = ShopDt(ItemNm - 1).ID(I - 1)
				nam = BaseLib205.RtrimNull(ShopDt(ItemNm - 1).nam(ix - 1))
				.Items.Add(nam)

			Next I
			.EndUpdate()
		End With
	End Sub

	'------------------------------
	Public Sub PrintMainData(ByVal Nmx As Short)
		' 印刷判定
		Dim ok As Boolean
		Dim PrText1 As String   ' メインのタイトル
		Dim PrText2 As String   ' ユーザ名

		' The selector is the constant 0, so the first branch is always taken and printing always
		' continues.
		Select Case 0
			Case 0
				ok = True
				Exit Select
			Case 1
		End Select
		If ok = False Then
			GoTo Ext_Renamed
		End If

		' The saved title of the current account is snapshotted before any default is filled in. A
		' blank title on a bank account becomes the account name, and a blank user name becomes
		' the current person.
		If AccNm = 0 Then
			PrText1 = RtrimNull(IT.PrHhaTitle)
		Else
			PrText1 = RtrimNull(IT.PrHhaTitleAcc(AccNm - 1))
		End If

		PrText2 = RtrimNull(IT.PrUsrName)

		Call CheckPrInitData(PrText1, PrText2, IT.PPsize, IT.PrBaseX, IT.PrBaseY, 0) ' 0:元値退避

		' Because the snapshot holds the blank value, a filled-in default differs from it, so the
		' settings are rewritten with that default after printing.
		If PrText1 = "" And AccNm > 0 Then
			PrText1 = AccName
		End If

		If PrText2 = "" Then PrText2 = PsnName

		Call PrintHhaData(PrText1, PrText2, IT.PPsize, IT.PrBaseX, IT.PrBaseY)

		' ｲﾆｼｬﾙ登録処理 - Start -
		PrText1 = RTrim(PrText1)
		' PrintHhaData passes the title and user name ByRef down to the input dialog, so the
		' values stored here are those the user confirmed.
		If AccNm = 0 Then
			IT.PrHhaTitle = PrText1
		Else
			IT.PrHhaTitleAcc(AccNm - 1) = PrText1
		End If

		' 現金、口座毎のタイトル名登録処理
		PrText2 = RTrim(PrText2)
		IT.PrUsrName = PrText2
		' Writes the settings only when one of the five values differs from the snapshot taken
		' before printing.
		Call CheckPrInitData(PrText1, PrText2, IT.PPsize, IT.PrBaseX, IT.PrBaseY, 1) ' 1:退避元となる値更新
		' ｲﾆｼｬﾙ登録処理 - End -

Ext_Renamed:
	End Sub

	'
	Private d1Orig, d2Orig As String
	''' <summary>
	''' Snapshot shared by PrintMainData and PrintTotalData: a call with flag 0 must come before the
	''' matching call with flag 1.
	''' </summary>
	Private d3Orig As Short
	Private d4Orig, d5Orig As Short

	''' <summary>
	''' flag 0 stores the five values. Any other flag compares them with the stored ones and writes
	''' the whole settings structure on the first difference.
	''' </summary>
	Private Sub CheckPrInitData(ByVal d1 As String, ByVal d2 As String, ByVal d3 As Short, ByVal d4 As Short, ByVal d5 As Short, ByVal flag As Short)
		Dim kick As Short

		If flag = 0 Then
			d1Orig = d1 : d2Orig = d2 : d3Orig = d3 : d4Orig = d4 : d5Orig = d5
		Else
			If d1Orig <> d1 Or d2Orig <> d2 Or d3Orig <> d3 Or d4Orig <> d4 Or d5Orig <> d5 Then
				kick = mdlIni.InitWrite(InitFile, IT)

			End If
		End If
	End Sub

	''' <summary>
	''' Same snapshot, default and save pattern as PrintMainData, using the totals title, paper and
	''' offset settings; the default title for a bank account is the account name followed by
	''' "(集計)".
	''' </summary>
	Public Sub PrintTotalData()
		Dim d1 As String
		Dim d2 As String

		If AccNm = 0 Then
			d1 = RtrimNull(IT.PrTotalTitle)
		Else
			d1 = RtrimNull(IT.PrTotalTitleAcc(AccNm - 1))
		End If
		d2 = RtrimNull(IT.PrUsrName)
		Call CheckPrInitData(d1, d2, IT.TotalPPsize, IT.PrTotalBaseX, IT.PrTotalBaseY, 0)
		' Defaults are filled in after the snapshot, so using one causes the settings to be saved
		' afterwards.
		If d1 = "" And AccNm > 0 Then
			d1 = AccName & "(集計)"
		End If
		If d2 = "" Then
			d2 = PsnName
		End If
		Call Hha_Ttl.TotalPrint(d1, d2, IT.TotalPPsize, IT.PrTotalBaseX, IT.PrTotalBaseY, MaxPrLineQA4, MaxPrLineQB5)

		d1 = RTrim(d1)
		If AccNm = 0 Then
			IT.PrTotalTitle = d1
		Else
			IT.PrTotalTitleAcc(AccNm - 1) = d1
		End If
		d2 = RTrim(d2)
		IT.PrUsrName = d2
		Call CheckPrInitData(d1, d2, IT.TotalPPsize, IT.PrTotalBaseX, IT.PrTotalBaseY, 1)
	End Sub


	' ＊印刷情報を取得
	'-------------------------------------------------------------------------------------
	Public Sub SetFmFont(ByRef DP As DrvPrStrct, ByVal FmFont As System.Drawing.Font)
		' Copies only name, size, italic and bold; position and the other fields of DP are left
		' unchanged.
		DP.FontName = FmFont.Name
		DP.FontSize = FmFont.Size
		DP.FontItalic = FmFont.Italic
		DP.FontBold = FmFont.Bold
	End Sub

	''' <summary>
	''' Writes two header fields starting at the 1-based index ItNm: the title in a fixed 12-point
	''' Gothic font, and then a line with the user name, the period and the page number. ItNm ends
	''' on the second field, so the caller adds 1 before the next one. NowY moves down 2 lines after
	''' the title and 1.5 lines after the second line. It always returns 0.
	''' </summary>
	Public Function SetPrintTitle(ByVal g As System.Drawing.Graphics, ByRef FM As FmDvStrct, ByRef ItNm As Short, ByRef PrDt() As String, ByVal FstX As Integer, ByRef NowY As Integer, ByVal AllSp As String,
							   ByVal CharY As Integer, ByVal PrTitle As String, ByVal PrUsrName As String, ByVal PrDate As String, ByVal Page As Short, FmFont As System.Drawing.Font)
		' ヘッダーのタイトル名・ユーザ名・日付・ページ番号
		Dim sp As Short

		sp = -1

		SetFmFont(FM.FldDt(ItNm - 1), FmFont)
		With FM.FldDt(ItNm - 1)
			.FontName = "ＭＳ ゴシック" : .FontSize = 12
			.x = PixelToMM_X(FstX, g) : .y = PixelToMM_Y(NowY, g)
		End With
		' The title field is complete, so ItNm moves on to the second field here.
		PrDt(ItNm - 1) = "   " & PrTitle : NowY = NowY + (CharY * 2) : ItNm = ItNm + 1    ' Line 1
		SetFmFont(FM.FldDt(ItNm - 1), FmFont)
		With FM.FldDt(ItNm - 1)
			.x = PixelToMM_X(FstX, g) : .y = PixelToMM_Y(NowY, g)
		End With

		PrDt(ItNm - 1) = "  　" & PrUsrName & "              " & PrDate

		' AllSp is the total line width in half-width cells, converted from its string form.
		' Example: width 138 and a 50-cell text give sp = 138 - 50 - 3 = 85, so the line becomes
		' 50 + 83 spaces + 3 page digits = 136 cells. sp never drops below 10.
		sp = AllSp - LenAsc(PrDt(ItNm - 1)) - 3

		If sp < 10 Then sp = 10

		' The page number is padded to three digits, so page 7 prints as "007".
		PrDt(ItNm - 1) = PrDt(ItNm - 1) & Space(sp - 2) & VB.Format(Page, New String("0", 3))
		NowY = NowY + (CharY * 1.5) : ' Line 2

		Return 0
	End Function

	' 印刷範囲　開始日～終了合計まで  結果は-1:未確定
	Private Function PrintDateIn(ByRef Year1 As Short, ByRef Month1 As Short, ByRef Day1 As Short, ByRef Year2 As Short, ByRef Month2 As Short, ByRef Day2 As Short, ByRef PrTitle As String,
								 ByRef PrUsrName As String, ByRef PPsize As Short, ByRef PrBaseX As Short, ByRef PrBaseY As Short) As Short
		Dim Kick As Short
		Dim pd1 As String
		Dim pd2 As String
		Dim Str As String
		Dim Stx1, Stx2 As String

		' The default range is the current month, moved back to the last month with data when the
		' current month is later.
		Year1 = Val(VB.Format(Now, New String("y", 4)))  ' YYYY
		Month1 = Val(VB.Format(Now, New String("M", 2)))  ' MM
		Day1 = 1

		' CmpYrMt returning 1 means the first year/month is later than the second.
		If CmpYrMt(Year1, Month1, HhaInf.LstYear, HhaInf.LstMonth) = 1 Then
			Year1 = HhaInf.LstYear : Month1 = HhaInf.LstMonth
		End If

		Year2 = Year1 : Month2 = Month1
		Day2 = GetLastDay(Year2, Month2)

		' Repeats until the range overlaps the data. Leaving the dialog with a non-zero result
		' returns -1, and PrintHhaData then stops.
		Do

			' フォーム上で時期降順として表示すること
			pd1 = VB.Format(Year1, "0000") & "/" & VB.Format(Month1, "00") & "/" & VB.Format(Day1, "00")
			pd2 = VB.Format(Year2, "0000") & "/" & VB.Format(Month2, "00") & "/" & VB.Format(Day2, "00")

			Str = "印刷する日付を入力してください。"
			If PrDataIn("入出金データの印刷", Str, pd1, pd2, Stx1, Stx2, PrTitle, PrUsrName, PPsize, PrBaseX, PrBaseY) <> 0 Then
				Return -1
			End If

			' 読込が降順なので
			If Val(DateConv(Stx1, "")) > Val(DateConv(Stx2, "")) Then
				' The two dates are swapped when entered in reverse order, so Stx1 is always the
				' earlier one.
				pd1 = Stx1 : Stx1 = Stx2 : Stx2 = pd1
			End If

			' Relies on the fixed "yyyy/mm/dd" layout that PrDataIn rebuilds from the default
			' strings: year at 1..4, month at 6..7, day at 9..10.
			Year1 = Val(Left(Stx1, 4)) : Month1 = Val(Mid(Stx1, 6, 2)) : Day1 = Val(Right(Stx1, 2))
			Year2 = Val(Left(Stx2, 4)) : Month2 = Val(Mid(Stx2, 6, 2)) : Day2 = Val(Right(Stx2, 2))

			Kick = 0
			' A start before the first record is moved to the first record's date; a start after
			' the last record means nothing can be printed.
			If CmpYrMtDy(Year1, Month1, Day1, HhaInf.FstYear, HhaInf.FstMonth, HhaInf.FstDay) = -1 Then
				Year1 = HhaInf.FstYear : Month1 = HhaInf.FstMonth : Day1 = HhaInf.FstDay
				Kick = 1
			ElseIf CmpYrMtDy(Year1, Month1, Day1, HhaInf.LstYear, HhaInf.LstMonth, HhaInf.LstDay) = 1 Then
				Kick = -1
			End If

			If Kick >= 0 Then
				If CmpYrMtDy(Year2, Month2, Day2, HhaInf.FstYear, HhaInf.FstMonth, HhaInf.FstDay) = -1 Then
					Kick = -1
				ElseIf CmpYrMtDy(Year2, Month2, Day2, HhaInf.LstYear, HhaInf.LstMonth, HhaInf.LstDay) = 1 Then
					Year2 = HhaInf.LstYear : Month2 = HhaInf.LstMonth : Day2 = HhaInf.LstDay
					Kick = 1
				End If
			End If

			' An empty range shows a message and asks again.
			If Kick < 0 Then
				With frmMSG
					.MsgOK("該当するデータがありません。", "印刷する日付", frmMain, 0, 0)
				End With 'frmMSG
			Else
				' 中身に問題がない場合
				pd1 = VB.Format(Year1, "0000") & "年" & VB.Format(Month1, "00") & "月" & VB.Format(Day1, "00") & "日"
				pd2 = VB.Format(Year2, "0000") & "年" & VB.Format(Month2, "00") & "月" & VB.Format(Day2, "00") & "日"
				Exit Do
			End If

		Loop While (Kick < 0) ' システムは入力可なので再度指定
		Return 0
	End Function

	'------------------------------------------------------------------------------------------
	'   Function PrDataIn
	'
	'   機能  ： 画面へ、印字範囲、タイトル、ユーザ名等指定を表示し入力を求める
	'   引数  ：
	'   戻り値：
	'------------------------------------------------------------------------------------------
	Public Function PrDataIn(ByVal ttl As String, ByVal msg As String, ByVal dIn1 As String, ByVal dIn2 As String,
						  ByRef dOut1 As String, ByRef dOut2 As String, ByRef PrTitle As String, ByRef PrUsrName As String, ByRef PPsize As Short, ByRef PrBaseX As Short,
						  ByRef PrBaseY As Short) As Integer

		' With a date given, dIn1 and dIn2 are split into three parts each. A 10-character date
		' has a 4-digit year, shorter ones a 2-digit year, and the separator is the character
		' after the year. An empty dIn1 shows no date fields and leaves dOut1 and dOut2 unset.
		' Returns 0 on confirmation, otherwise the dialog's non-zero result.
		Dim Kick As Short
		Dim PaperF As Integer
		Dim max As Short

		Dim strlist(), d1(), d2() As String
		Dim strlist2() As String

		Dim dtType As Short ' 日付の型 0:年4月2日2

		' default str
		Dim MarkX As String = ""
		ReDim strlist(5) : ReDim d1(5) : ReDim d2(3) : ReDim strlist2(3)

		strlist(0) = "年"
		strlist(1) = "月"
		strlist(2) = "日　から"
		strlist(3) = "年"
		strlist(4) = "月"
		strlist(5) = "日　まで"

		d2(0) = "タイトル名："
		d2(1) = "ユーザ名："

		If dIn1 = "" Then
			max = 0
		Else
			max = 6 ' 2,2,2 2,2,2

			' Example: "yyyy/mm/dd" (10 characters) gives year = Left 4, month = Mid(6, 2), day =
			' Right 2, and MarkX "/".
			If Len(dIn1) = 10 Then ' 0000-00-00:10 00-00-00:8 0000-00:7 00-00:5
				dtType = 4
			Else
				dtType = 2
			End If

			d1(0) = Left(dIn1, dtType) : d1(1) = Mid(dIn1, dtType + 2, 2) : d1(2) = Right(dIn1, 2)
			d1(3) = Left(dIn2, dtType) : d1(4) = Mid(dIn2, dtType + 2, 2) : d1(5) = Right(dIn2, 2)
			MarkX = Mid(dIn1, dtType + 1, 1)
		End If

		strlist2(0) = PrTitle : strlist2(1) = PrUsrName
		strlist2(2) = VB.Format(PrBaseX) : strlist2(3) = VB.Format(PrBaseY)

		' 13 and 9 are the PaperKind values of B5 and A4; the dialog works with a two-way paper
		' flag, which is mapped back at the end.
		If PPsize = 13 Then
			PaperF = 1
		Else
			PaperF = 0
		End If

		Dim cd As Short

		' cd tells the dialog which date to flag: 0 on the first showing, 1 or 2 after the start
		' or end date failed CheckDate.
		cd = 0
		Do
			Kick = frmPr.PrSetDataIn(max, strlist, d1, 4, d2, strlist2, PaperF, msg, ttl, 0, 0, 3, cd)
			If Kick <> 0 Then
				PrDataIn = Kick
				Exit Function
			End If

			If max = 0 Then Exit Do

			dOut1 = VB.Format(Val(d1(0)), New String("0", dtType)) & MarkX & VB.Format(Val(d1(1)), "00") & MarkX & VB.Format(Val(d1(2)), "00")
			dOut2 = VB.Format(Val(d1(3)), New String("0", dtType)) & MarkX & VB.Format(Val(d1(4)), "00") & MarkX & VB.Format(Val(d1(5)), "00")

			' A non-zero CheckDate result marks the date as invalid, which keeps the loop running.
			If CheckDate(dOut1) Then
				cd = 1
			ElseIf CheckDate(dOut2) Then
				cd = 2
			Else
				Exit Do
			End If

			MsgBox("日付が異常です")
		Loop

		PrTitle = strlist2(0) : PrUsrName = strlist2(1)
		PrBaseX = CShort(IsMin(IsMax(Val(strlist2(2)), 0), 30))
		PrBaseY = CShort(IsMin(IsMax(Val(strlist2(3)), 0), 30))


		If PaperF = 1 Then
			PPsize = 13
		Else
			PPsize = 9
		End If

		PrDataIn = 0


	End Function

	' 設定のプリンターを選択する。無い場合は既定のプリンターのままで -1
	Public Function SetNowPrName(ByVal PrName As String) As Short
		Dim nm As String

		' Returns the installed printer whose name matches the setting (or the current printer
		' when the setting is blank); otherwise -1 is returned and pdcPrinter is left unchanged.
		nm = PrinterSelect(PrName)
		If nm = "" Then Return -1
		mdlDvPr.pdcPrinter.PrinterSettings.PrinterName = nm
		Return 0
	End Function

	' 入出金データの印刷
	' 日付範囲・タイトル・ユーザ名・用紙・印字位置を入力し、その範囲のデータを1ページ A4:55行 B5:52行で印刷する
	Friend Sub PrintHhaData(ByRef PrTitle As String, ByRef PrUsrName As String, ByRef PPsize As Short, ByRef PrBaseX As Short, ByRef PrBaseY As Short)
		Const Ttl As String = "入出金データの印刷"
		Dim Year1, Month1, Day1, Year2, Month2, Day2 As Short
		Dim PrInf As HhaInfStrct
		Dim RdQ As Short
		Dim RdHha() As HhaStrct = Nothing
		Dim PrHha() As HhaStrct
		Dim PrQ, Nm As Integer
		Dim Result, i, k, r As Short

		' A negative result means the user cancelled.
		If PrintDateIn(Year1, Month1, Day1, Year2, Month2, Day2, PrTitle, PrUsrName, PPsize, PrBaseX, PrBaseY) < 0 Then Exit Sub

		' 範囲の月を読込む(画面のデータはそのまま)
		PrInf = HhaInf
		' Reading works on a copy, so the month window of the screen view in HhaInf stays as it
		' is. Example: start month 11 and end month 2 of the following year give (1) * 12 + 2 - 11
		' + 1 = 4 months.
		PrInf.NowYear = Year1 : PrInf.NowMonth = Month1
		PrInf.NowMonthQ = (Year2 - Year1) * 12 + Month2 - Month1 + 1
		Result = HhaRead(PrInf, RdQ, RdHha, 1)
		If Result = 1 Then Exit Sub     ' メッセージ表示済み
		If Result <> 0 Then
			frmMSG.MsgOK("入出金ﾃﾞｰﾀの読込みに失敗しました", Ttl, frmMain, 0, 0)
			Exit Sub
		End If

		' 日付の範囲内のデータ
		ReDim PrHha(RdQ)
		PrQ = 0
		For i = 1 To RdQ
			With RdHha(i - 1)
				If CmpYrMtDy(.year, .Month, .day, Year1, Month1, Day1) >= 0 And CmpYrMtDy(.year, .Month, .day, Year2, Month2, Day2) <= 0 Then
					PrHha(PrQ) = RdHha(i - 1)
					PrQ = PrQ + 1
				End If
			End With
		Next i
		If PrQ = 0 Then
			frmMSG.MsgOK("該当するデータがありません。", Ttl, frmMain, 0, 0)
			Exit Sub
		End If

		' 列 年月日 項目名 内訳・備考 店名・相手先 入金 出金 残高 の桁数(半角)、列の間は1桁
		Dim ColW() As Short = {8, ItemLen, BrkDnLen, ShopLen, 11, 11, 11}
		Dim ColNm() As String = {"年月日", "項目名", "内訳・備考", "店名・相手先", "入金", "出金", "残高"}
		Dim ColQ As Short = ColW.Length
		' With one gap cell per column the total is (8 + 20 + 40 + 30 + 11 + 11 + 11) + 7 = 138
		' half-width cells. SetPrintTitle also uses this width to right-align the page number.
		Dim WidthTtl As Short = 0
		For k = 1 To ColQ
			WidthTtl = WidthTtl + ColW(k - 1) + 1
		Next k

		Dim FmDv As FmDvStrct = Nothing
		Dim FontSize As Single
		Dim MaxLine As Short
		GetFmNewDt(FmDv)
		' Paper size in millimetres, font size and rows per page: B5 is 182 × 257 with 7 pt and 52
		' rows, anything else A4 is 210 × 297 with 8 pt and 55 rows.
		If PPsize = 13 Then
			FmDv.PPx = 182 : FmDv.PPy = 257 : FontSize = 7 : MaxLine = MaxPrLineQB5
		Else
			FmDv.PPx = 210 : FmDv.PPy = 297 : FontSize = 8 : MaxLine = MaxPrLineQA4
		End If
		FmDv.Drct = 0
		FmDv.PPtype = PPsize

		' 配置は画面のピクセルで計算して mm に変換する
		Dim PrFont As System.Drawing.Font = SetNewFont("ＭＳ 明朝", FontSize)
		Dim g As System.Drawing.Graphics = frmMain.CreateGraphics()
		' 半角1桁は等幅の明朝で全角(1em)の半分。画面で測ると丸められてプリンターの幅とずれる
		Dim FontWidth As Single = PrFont.SizeInPoints * g.DpiX / 72 / 2
		' FontWidth is half an em. Example: 8 pt at 96 DPI gives 8 × 96 / 72 / 2 ≈ 5.33 px, so the
		' 138-cell table is about 736 px wide. Rows are 1.5 font heights, and the base offsets
		' count half-width cells across and lines down.
		Dim FontHeight As Integer = CInt(PrFont.GetHeight(g))
		Dim RowH As Integer = CInt(FontHeight * 1.5)
		Dim BaseX As Integer = CInt(PrBaseX * FontWidth)
		Dim BaseY As Integer = PrBaseY * FontHeight
		Dim TblW As Single = WidthTtl * FontWidth
		Dim PrDate As String = VB.Format(Year1, "0000") & "年" & VB.Format(Month1, "00") & "月" & VB.Format(Day1, "00") & "日～" _
								& VB.Format(Year2, "0000") & "年" & VB.Format(Month2, "00") & "月" & VB.Format(Day2, "00") & "日"
		Dim FldText() As String
		Dim RowQ, Page As Short
		Dim LineY, TblY As Integer
		Dim x As Single
		Dim BakF As Boolean = False

		frmMain.Cursor = System.Windows.Forms.Cursors.WaitCursor
		Nm = 0 : Page = 0
		Do
			' Example: 120 records on A4 give pages of 55, 55 and 10 rows.
			RowQ = Math.Min(MaxLine, PrQ - Nm)
			' タイトル2 枠1 縦線 ColQ-1 見出しと明細 ColQ*(RowQ+1) 横線 RowQ
			FmDv.fldQ = 3 + (ColQ - 1) + ColQ * (RowQ + 1) + RowQ
			' The field count is 2 title lines, 1 frame, ColQ - 1 column rules, ColQ texts for the
			' header and each row, and RowQ row rules. Example: RowQ 55 gives 3 + 6 + 7 × 56 + 55
			' = 456. The index i below must advance exactly once per field.
			ReDim FmDv.FldDt(FmDv.fldQ - 1)
			ReDim FldText(FmDv.fldQ - 1)
			For k = 1 To FmDv.fldQ
				DrvPrDefault(FmDv.FldDt(k - 1))
			Next k

			Page = Page + 1
			' SetPrintTitle leaves i on the second title field, so the frame takes index 3.
			i = 1 : LineY = BaseY
			Result = SetPrintTitle(g, FmDv, i, FldText, BaseX, LineY, WidthTtl, FontHeight, PrTitle, PrUsrName, PrDate, Page, PrFont)
			If Result <> 0 Then
				BakF = True
				Exit Do
			End If

			TblY = LineY
			' The frame covers the header row plus RowQ data rows and is drawn thick.
			i = i + 1 : SetPrRule(FmDv.FldDt(i - 1), g, BaseX, TblY, TblW, (RowQ + 1) * RowH, 3)
			x = BaseX
			' Each rule sits on the boundary after column k, at the accumulated width plus gap;
			' only the rule after the date column is thick.
			For k = 1 To ColQ - 1
				x = x + (ColW(k - 1) + 1) * FontWidth
				i = i + 1 : SetPrRule(FmDv.FldDt(i - 1), g, x, TblY, 0, (RowQ + 1) * RowH, IIf(k = 1, 3, 0))
			Next k

			For r = 0 To RowQ
				' The rule above data row r; the one under the header (r = 1) is thick.
				If r > 0 Then
					' 横線 見出しの下は太線
					i = i + 1 : SetPrRule(FmDv.FldDt(i - 1), g, BaseX, TblY + r * RowH, TblW, 0, IIf(r = 1, 3, 0))
				End If
				' Text starts half a cell inside its column and is centred vertically in the row.
				x = BaseX + FontWidth / 2
				For k = 1 To ColQ
					i = i + 1
					If r = 0 Then
						FldText(i - 1) = ColNm(k - 1)
					Else
						With PrHha(Nm + r - 1)
							Select Case k
								' Only the last two digits of the year are printed, to fit the
								' 8-cell date column.
								Case 1 : FldText(i - 1) = VB.Format(.year Mod 100, "00") & "/" & VB.Format(.Month, "00") & "/" & VB.Format(.day, "00")
								Case 2 : FldText(i - 1) = LeftAsc(RtrimNull(.Item), ColW(k - 1))
								Case 3 : FldText(i - 1) = LeftAsc(RtrimNull(.BrkDn), ColW(k - 1))
								Case 4 : FldText(i - 1) = LeftAsc(RtrimNull(.ShopName), ColW(k - 1))
								' Income and expense use mode 0 of CnvMoney and the balance uses
								' mode 2.
								Case 5 : FldText(i - 1) = CnvMoney(VB.Format(.InMoney, ""), 0)
								Case 6 : FldText(i - 1) = CnvMoney(VB.Format(.OutMoney, ""), 0)
								Case 7 : FldText(i - 1) = CnvMoney(VB.Format(.Blnc, ""), 2)
							End Select
						End With
					End If
					SetFmFont(FmDv.FldDt(i - 1), PrFont)
					With FmDv.FldDt(i - 1)
						.x = PixelToMM_X(x, g)
						.y = PixelToMM_Y(TblY + r * RowH + (RowH - FontHeight) / 2, g)
					End With
					x = x + (ColW(k - 1) + 1) * FontWidth
				Next k
			Next r

			' Nm advances by the rows laid out on this page before it is printed; the loop ends
			' when every filtered record has been placed.
			Nm = Nm + RowQ
			' A non-zero result from the driver or from the title step stops printing and
			' suppresses the completion message.
			Result = DrvPrint(FmDv, FldText, IT.PrSheet, PrBaseX, PrBaseY, 0)
			If Result <> 0 Then
				BakF = True
				Exit Do
			End If
		Loop While Nm < PrQ
		g.Dispose()
		frmMain.Cursor = System.Windows.Forms.Cursors.Default

		' The completion message repeats the printed range.
		If Not BakF Then
			frmMSG.MsgOK(PrDate & "  印刷完了しました。", Ttl, frmMain, 0, 0)
		End If
	End Sub

	' 罫線・枠のフィールド  位置・長さはピクセル、LineWidth 0:細線 3:太線
	Private Sub SetPrRule(ByRef PD As DrvPrStrct, ByVal g As System.Drawing.Graphics, ByVal x As Single, ByVal y As Single, ByVal w As Single, ByVal h As Single, ByVal LineW As Short)
		' Type 2 is a rule or frame field. Position is converted directly, while width and height
		' are multiplied by 10 before conversion; a zero width or height gives the vertical or
		' horizontal lines used by PrintHhaData.
		With PD
			.FldType = 2
			.x = PixelToMM_X(x, g)
			.y = PixelToMM_Y(y, g)
			.ImgWidth = PixelToMM_X(w * 10, g)
			.ImgHeight = PixelToMM_Y(h * 10, g)
			.LineWidth = LineW
		End With
	End Sub

	''' <summary>
	''' Returns the installed printer equal to the given name, or to the current printer when the
	''' name is blank; with no match, or when the printer list cannot be read, it returns an empty
	''' string.
	''' </summary>
	Private Function PrinterSelect(argPrinterName As String) As String
		Dim Prt() As String = Nothing
		Dim Kick As Short
		Dim i As Short
		Dim PrinterNmI As Short
		Dim PrinterName As String

		' Errors are skipped, so a failed list read leaves Kick at 0 and the search finds nothing.
		On Error Resume Next ' 接続していない場合はエラーとなる

		' プリンター一覧を取得
		Kick = GetPrinterName(Prt)

		PrinterName = RtrimNull(argPrinterName)

		If PrinterName = "" Then
			PrinterName = GetNowPrinter() ' 現在の最上位プリンターの設定
		End If

		PrinterNmI = -1
		' Positions are 1-based, and a later duplicate replaces an earlier match.
		For i = 1 To Kick
			If Prt(i - 1) = PrinterName Then PrinterNmI = i
		Next i
		If PrinterNmI > 0 Then
			Return Prt(PrinterNmI - 1)
		Else
			Return ""
		End If

	End Function

	''' <summary>
	''' Returns 1 when a different printer was chosen (and stored in IT.PrinterName), 0 when the
	''' dialog was accepted without that change, and -1 on cancel or error. Paper sizes other than
	''' A4 or B5 and any orientation change are reverted with a warning. Collated printing is
	''' switched off.
	''' </summary>
	Public Function PrinterSetCDL() As Short
		Dim Str As String
		Dim Cdl As PrintDialog
		Dim Pref1 As Short

		Dim PrtName As String
		Dim Copies As Integer
		Dim Landscape As Boolean
		Dim Pname As System.Drawing.Printing.PaperSize

		Cdl = New PrintDialog()
		Pref1 = 0 : PrinterSetCDL = 0

		Try
			With Cdl
				'** Flag
				.AllowCurrentPage = False
				.AllowPrintToFile = False
				.AllowSelection = False
				.AllowSomePages = False
				.UseEXDialog = False

				'**
				.Document = mdlDvPr.pdcPrinter

				' The copy count is seeded from the settings so the dialog shows the stored value.
				.Document.PrinterSettings.Copies = IT.PrSheet
				.Document.PrinterSettings.Collate = False



				PrtName = .Document.PrinterSettings.PrinterName
				Copies = .Document.PrinterSettings.Copies
				Landscape = .Document.DefaultPageSettings.Landscape
				Pname = .Document.DefaultPageSettings.PaperSize

				' Printer, copies, orientation and paper were captured above so the choices made
				' in the dialog can be compared and reverted.
				If .ShowDialog = Windows.Forms.DialogResult.OK Then
					If PrtName <> .Document.PrinterSettings.PrinterName Then
						IT.PrinterName = .Document.PrinterSettings.PrinterName
						PrinterSetCDL = 1    ' 更新処理用
					End If

					' Size
					Dim sx As System.Drawing.Printing.PaperSize
					sx = .Document.DefaultPageSettings.PaperSize

					' Paper sizes are compared by their string form.
					If Pname.ToString <> sx.ToString Then
						If sx.Kind <> Printing.PaperKind.B5 And sx.Kind <> Printing.PaperKind.A4 Then
							Pref1 = 1
							.Document.DefaultPageSettings.PaperSize = Pname
							' IT.PPsize holds the PaperKind value, which PrDataIn and PrintHhaData
							' read as 13 for B5 and anything else as A4.
							IT.PPsize = Pname.Kind
						Else
							IT.PPsize = sx.Kind
						End If
					End If

					' 印刷の向き
					If Landscape <> .Document.DefaultPageSettings.Landscape Then
						' Pref1 acts as a bit set: 1 for paper size and 2 for orientation.
						Pref1 = Pref1 + 2
						.Document.DefaultPageSettings.Landscape = Landscape
					End If

					Dim LstSheet As Short
					LstSheet = .Document.PrinterSettings.Copies

					' More than one copy needs confirmation; answering No falls back to a single
					' copy.
					If LstSheet > 1 Then
						Str = VB.StrConv(VB.Format(LstSheet), VbStrConv.Wide) & "枚ずつ印刷されます。　よろしいですか？"
						If .Document.PrinterSettings.Collate = True Then
							.Document.PrinterSettings.Collate = False
							Str = Str & vbCrLf & "(部単位の印刷はサポートされていません)"
						End If
						If MsgBox(Str, MsgBoxStyle.YesNo) = MsgBoxResult.No Then
							LstSheet = 1
						End If
					End If


					' The stored copy count changes only when it differs from the count before the
					' dialog.
					If Copies <> LstSheet Then IT.PrSheet = LstSheet
					' Pref1:1 Size 2:LandScape


					If Pref1 > 0 Then
						Str = "[用紙ｻｲｽﾞ]はA4かB5、[印刷の向き]は縦以外は無効です。"
						Beep()
						MsgBox(Str, MsgBoxStyle.OkOnly)
					End If
				Else
					PrinterSetCDL = -1
				End If
			End With

		Catch ex As Exception
			MsgBox("プリンタの設定に失敗しました。" & vbCrLf & "(" & ex.Message & ")", MsgBoxStyle.OkOnly)
			PrinterSetCDL = -1
		End Try
		' Reached after the Try and after the Catch alike, so the dialog is disposed in both
		' cases.
		Cdl.Dispose()
	End Function


	''' <summary>
	''' Shows a "saved" notice for half a second and then closes it.
	''' </summary>
	Public Sub SaveMsgOn()
		With frmMSG
			.MsgOn("保存しました。", "")
			Call WaitSub(0.5!)
			.MsgOff()
		End With 'frmMSG
	End Sub

	' ＊ファイル名の取得

	Private Sub FileNamSetUsr()
		' Both files live in the user folder and are shared by every account of that user.
		AccFile = DataPath & AccFileX

		' ユーザ環境設定ファイル
		InitFile = DataPath & InitFilex      ' 環境設定ファイル

	End Sub

	' ＊ファイル名の取得
	Private Sub FileNamSetAcc()
		' 口座ごと
		DataAccPath = DataPath & AccPathHd & VB.Format(AccNm) & "\"
		' Example: AccNm 2 gives ...\Acc2\BU\, ...\Acc2\TBITEM.hhv and the ledger prefix
		' ...\Acc2\Io.
		BkUpAccPath = DataAccPath & BkUpPathX

		TbItemFile = DataAccPath & TbItemFileX       ' 項目テーブル
		TbBrkDnFile = DataAccPath & TbBrkDnFileX      ' 内訳・備考テーブル
		TbShopFile = DataAccPath & TbShopFileX       ' 店名・相手先テーブル
		HhaIoHd = DataAccPath & HhaIoHdx            ' 家計簿データ(入出力金データ) ユーザId フルパスファイル名
		HhaInfHd = DataAccPath & HhaInfHdx          ' 家計簿データ用ファイル名
		BgtHd = DataAccPath & BgtHdx  ' 予算データ(月別) ファイル名ヘッダー部
	End Sub

	'＊項目名
	'--------------------------------------
	Public Sub TableSetItem(ByRef tbl As Control, ByVal dtQ As Short, ByVal ID(,) As Short, ByVal tb(,) As String, ByVal io As Short, ByVal flag As Short)
		Dim CtlType As String

		' Dispatch uses the exact runtime type name, so a control of any other type, a subclass
		' included, is left unfilled.
		CtlType = tbl.GetType().Name
		If CtlType = "ComboBox" Then
			TableSetItemCB(tbl, dtQ, ID, tb, io, flag)
		ElseIf CtlType = "ListBox" Then
			TableSetItemLB(tbl, dtQ, ID, tb, io, flag)
		End If
	End Sub

	''' <summary>
	''' Lists the first dtQ names of row io in display order, optionally preceded by NoDtIn.
	''' </summary>
	Public Sub TableSetItemCB(ByRef tbl As ComboBox, ByVal dtQ As Short, ByVal ID(,) As Short, ByVal tb(,) As String, ByVal io As Short, ByVal flag As Short)
		Dim I As Short
		Dim ix As Short
		Dim nam As String

		With tbl
			.Items.Clear()
			If flag Then .Items.Add(NoDtIn)

			For I = 1 To dtQ
				ix = ID(io, I - 1)
				nam = RTrim(tb(io, ix - 1))
				.Items.Add(nam)
			Next I
		End With
	End Sub

	''' <summary>
	''' ListBox twin of TableSetItemCB, with the same order and optional NoDtIn entry.
	''' </summary>
	Public Sub TableSetItemLB(ByRef tbl As ListBox, ByVal dtQ As Short, ByVal ID(,) As Short, ByVal tb(,) As String, ByVal io As Short, ByVal flag As Short)
		Dim I As Short
		Dim ix As Short
		Dim nam As String

		With tbl
			.Items.Clear()
			If flag Then .Items.Add(NoDtIn)

			For I = 1 To dtQ
				ix = ID(io, I - 1)
				nam = RTrim(tb(io, ix - 1))
				.Items.Add(nam)
			Next I
		End With
	End Sub

	' 口座連動用の項目名が登録されているかのチェック(なければ追加)
	Public Function CheckTableItemAcc(ByRef f As frmMain, ByVal RegQ() As Short, ByVal ID(,) As Short, ByVal tb(,) As String) As Short
		Dim nam As String
		Dim kick As Short
		Dim io As Short
		Dim IoStr As String
		Dim Str As String
		Dim ret As Short = 0

		' Handles both rows. Returns -1 if either row failed (table full or write error), 1 if a
		' name was added and no row failed, and 0 if both names were already present. New names
		' are appended to the frmMain controls instead of refilling them.
		For io = 0 To 1
			If io = 0 Then
				IoStr = "入金用"
			Else
				IoStr = "出金用"
			End If

			kick = CheckItemNameAcc(RegQ(io), ID, tb, io)
			If kick = -1 Then
				Str = IoStr & "[項目名]ﾃﾞｰﾀの登録数が限界のため、口座連動用の項目名が登録できません。" & vbCrLf & "[項目名]ﾃﾞｰﾀから不要な項目名を削除してください。"
				MsgBox(Str, MsgBoxStyle.Critical, "項目名の自動登録")
				ret = -1
			ElseIf kick = 1 Then
				kick = TblAdd(0, io, ItemNameAcc(io))
				If kick <> 0 Then
					Str = IoStr & "[項目名]ﾃﾞｰﾀに、口座連動用の項目名を自動登録する処理で" & vbCrLf & "ファイル書込みに失敗しました。"
					MsgBox(Str, MsgBoxStyle.Critical, "項目名の自動登録")
					ret = -1
				Else
					nam = ItemNameAcc(io)
					f.cboITEM(io).Items.Add(nam)
					f.lstITEM(io).Items.Add(nam)
					' Once ret is -1 it is never raised back to 1, but a failure on the second row
					' still overrides an earlier 1.
					If ret = 0 Then ret = 1
				End If
			End If
		Next io

		CheckTableItemAcc = ret
	End Function

	' 結果 0:登録済み 1:未登録 -1:登録数が限界
	Private Function CheckItemNameAcc(ByVal dtQ As Short, ByVal ID(,) As Short, ByVal tb(,) As String, ByVal io As Short) As Short
		Dim nam As String
		Dim I As Short
		Dim MaxQ As Short
		Dim ix As Short
		Dim ret As Short = 1

		' Names are checked in display order over the registered entries only.
		For I = 1 To dtQ
			ix = ID(io, I - 1)
			nam = RTrim(tb(io, ix - 1))
			If nam = ItemNameAcc(io) Then
				ret = 0
				Exit For
			End If
		Next I

		If ret = 1 Then
			If io = 0 Then
				MaxQ = ItemInDtQ
			Else
				MaxQ = ItemOutDtQ
			End If
			' Not registered and no free slot left: the income or expense row already holds its
			' maximum of 100.
			If dtQ >= MaxQ Then
				ret = -1
			End If
		End If

		CheckItemNameAcc = ret
	End Function

	' テーブル登録
	Public Sub TblRgst(ByVal ItemRegQ() As Short, ByVal ItemId(,) As Short, ByVal ItemDt(,) As String)
		' One change flag per table: 0 items, 1 breakdowns, 2 shops.
		Dim ChngF(2) As Short
		Dim kick As Short
		Dim io As Short

		' The table form edits the global tables in place. A negative result discards those edits
		' by reading the changed tables back from their files; a positive one writes them. Only
		' the item controls on frmMain are refilled afterwards.
		With frmTBL
			.FormInit()
			For io = 0 To 1
				Call TableSetItem(.lstITEM(io), ItemRegQ(io), ItemId, ItemDt, io, 0)
			Next io

			kick = .TableRegst(ChngF)
			' The TableSetItem calls above fill the form's lists without NoDtIn, so list positions
			' equal ID positions.
			If kick < 0 Then
				' 取り消し時は読み直し
				If ChngF(0) <> 0 Then
					kick = MxItemRead(TbItemFile, ItemRegQ, ItemId, ItemDt)
				End If
				If ChngF(1) <> 0 Then
					kick = BrkDnAllRead(TbBrkDnFile, BrkDnDt)
				End If
				If ChngF(2) <> 0 Then
					kick = ShopAllRead(TbShopFile, ShopDt)
				End If
			ElseIf kick > 0 Then
				' 変更時は書込み
				If ChngF(0) <> 0 Then
					kick = MxItemWrite(TbItemFile, ItemRegQ, ItemId, ItemDt)
					For io = 0 To 1
						Call TableSetItem(frmMain.cboITEM(io), ItemRegQ(io), ItemId, ItemDt, io, 1)
						Call TableSetItem(frmMain.lstITEM(io), ItemRegQ(io), ItemId, ItemDt, io, 1)
					Next io
				End If
				If ChngF(1) <> 0 Then
					kick = BrkDnAllWrite(TbBrkDnFile, BrkDnDt)
				End If
				If ChngF(2) <> 0 Then
					kick = ShopAllWrite(TbShopFile, ShopDt)
				End If
			End If
		End With
	End Sub

	' テーブルへ追加 flag 0:項目名 1:内訳 2:店名
	Public Function TblAdd(ByVal flag As Short, ByVal nm As Short, ByVal dt As String) As Short
		Dim RegQ As Short
		Dim kick As Short

		' For items nm is the row (0 income, 1 expense); for breakdowns and shops it is a table
		' number from GetItemRegNm. The name goes into the first free slot, ID(RegQ - 1), after
		' RegQ is incremented, and the whole table is written. The write result is returned.
		If flag = 0 Then
			RegQ = ItemRegQ(nm)
			RegQ = RegQ + 1
			ItemRegQ(nm) = RegQ
			ItemDt(nm, ItemId(nm, RegQ - 1) - 1) = dt
			kick = MxItemWrite(TbItemFile, ItemRegQ, ItemId, ItemDt)
		ElseIf flag = 1 Then
			RegQ = BrkDnDt(nm - 1).RegQ
			RegQ = RegQ + 1
			BrkDnDt(nm - 1).RegQ = RegQ
			' Breakdown and shop names go to the slot named by the ID at position RegQ - 1, as
			' with items.
			BrkDnDt(nm - 1).nam(BrkDnDt(nm - 1).ID(RegQ - 1) - 1) = dt
			kick = BrkDnWrite(TbBrkDnFile, nm, BrkDnDt)
		Else
			RegQ = ShopDt(nm - 1).RegQ
			RegQ = RegQ + 1
			ShopDt(nm - 1).RegQ = RegQ
			ShopDt(nm - 1).nam(ShopDt(nm - 1).ID(RegQ - 1) - 1) = dt
			kick = ShopWrite(TbShopFile, nm, ShopDt)
		End If

		Return kick
	End Function

	' 使用したデータをテーブルの先頭へ移動 flag 0:項目名 1:内訳 2:店名
	Public Function TblLearn(ByVal flag As Short, ByVal nm As Short, ByVal dt As String) As Short
		Dim I As Short
		Dim TmpId As Short
		Dim FndNm As Short = 0
		Dim RegQ As Short

		' Moves the used name to the front of its display order. Returns -1 when not found and 0
		' when it is already first (nothing written); otherwise the write result. Example: order
		' {4,7,2} with a match at position 3 becomes {2,4,7}.
		dt = RTrim(dt)

		If flag = 0 Then
			RegQ = ItemRegQ(nm)
			For I = 1 To RegQ
				If RTrim(ItemDt(nm, ItemId(nm, I - 1) - 1)) = dt Then
					FndNm = I
					Exit For
				End If
			Next I
			If FndNm = 0 Then Return -1
			If FndNm = 1 Then Return 0

			TmpId = ItemId(nm, FndNm - 1)
			' Shifts the earlier entries down by one to make room at the front.
			For I = FndNm To 2 Step -1
				ItemId(nm, I - 1) = ItemId(nm, I - 2)
			Next I
			ItemId(nm, 0) = TmpId

			' The combo is always refilled; the list only when IT.ItemWdspF is positive.
			Call TableSetItemCB(frmMain.cboITEM(nm), RegQ, ItemId, ItemDt, nm, 1)
			If IT.ItemWdspF > 0 Then
				Call TableSetItemLB(frmMain.lstITEM(nm), RegQ, ItemId, ItemDt, nm, 1)
			End If
			Return MxItemWrite(TbItemFile, ItemRegQ, ItemId, ItemDt)

		ElseIf flag = 1 Then
			With BrkDnDt(nm - 1)
				RegQ = .RegQ
				For I = 1 To RegQ
					If RTrim(.nam(.ID(I - 1) - 1)) = dt Then
						FndNm = I
						Exit For
					End If
				Next I
				If FndNm = 0 Then Return -1
				If FndNm = 1 Then Return 0

				TmpId = .ID(FndNm - 1)
				For I = FndNm To 2 Step -1
					.ID(I - 1) = .ID(I - 2)
				Next I
				.ID(0) = TmpId
			End With

			' The frmMain combo is refilled for the same table, so the moved name appears first.
			Call TableSetBrkDn(frmMain.cboBrkDn, nm, 1)
			Return BrkDnWrite(TbBrkDnFile, nm, BrkDnDt)

		Else
			With ShopDt(nm - 1)
				RegQ = .RegQ
				For I = 1 To RegQ
					If RTrim(.nam(.ID(I - 1) - 1)) = dt Then
						FndNm = I
						Exit For
					End If
				Next I
				If FndNm = 0 Then Return -1
				If FndNm = 1 Then Return 0

				TmpId = .ID(FndNm - 1)
				For I = FndNm To 2 Step -1
					.ID(I - 1) = .ID(I - 2)
				Next I
				.ID(0) = TmpId
			End With

			Call TableSetShop(frmMain.cboShop, nm, 1)
			Return ShopWrite(TbShopFile, nm, ShopDt)
		End If
	End Function

	' リストの並び替え UdFlag 0:上へ 1:下へ
	Public Function ListMove(ByRef box As ListBox, ByVal BoxFlag As Short, ByVal ItemIo As Short, ByRef ItemNm As Short, ByVal UdFlag As Short) As Short
		Dim EndF As Short
		Dim Str As String
		Dim TmpId As Short
		Dim NewIx As Short
		Dim OldIx As Short
		Dim Cnt As Short
		Dim RegNm As Short

		' Swaps the selected entry with its neighbour above (UdFlag 0) or below, in the list box
		' and in the matching ID order. At either end it only beeps and returns 0; otherwise it
		' returns 1. List positions equal ID positions because frmTBL's lists carry no NoDtIn
		' entry.
		With box
			Cnt = box.Items.Count
			OldIx = .SelectedIndex
			Str = .Items(OldIx)

			If UdFlag = 0 Then
				NewIx = OldIx - 1
				If OldIx = 0 Then EndF = 1
			Else
				NewIx = OldIx + 1
				If OldIx = Cnt - 1 Then EndF = 1
			End If

			If EndF <> 0 Then
				Beep()
				Return 0
			End If

			' An item keeps its slot when it moves, so its breakdown and shop tables, keyed by
			' slot through GetItemRegNm, move with it.
			.Items(OldIx) = .Items(NewIx)
			.Items(NewIx) = Str
			.SelectedIndex = NewIx

			' For items, ItemNm follows the selection and the child lists are refilled; for
			' breakdowns and shops, ItemNm selects the owning item's table.
			If BoxFlag = 0 Then
				TmpId = ItemId(ItemIo, OldIx)
				ItemId(ItemIo, OldIx) = ItemId(ItemIo, NewIx)
				ItemId(ItemIo, NewIx) = TmpId
				ItemNm = .SelectedIndex
				RegNm = GetItemRegNm(ItemIo, ItemNm)
				Call TableSetBrkDn(frmTBL.lstBrkDn, RegNm, 0)
				Call TableSetShop(frmTBL.lstShop, RegNm, 0)
			ElseIf BoxFlag = 1 Then
				RegNm = GetItemRegNm(ItemIo, ItemNm)
				TmpId = BrkDnDt(RegNm - 1).ID(OldIx)
				BrkDnDt(RegNm - 1).ID(OldIx) = BrkDnDt(RegNm - 1).ID(NewIx)
				BrkDnDt(RegNm - 1).ID(NewIx) = TmpId
			Else
				RegNm = GetItemRegNm(ItemIo, ItemNm)
				TmpId = ShopDt(RegNm - 1).ID(OldIx)
				ShopDt(RegNm - 1).ID(OldIx) = ShopDt(RegNm - 1).ID(NewIx)
				ShopDt(RegNm - 1).ID(NewIx) = TmpId
			End If
		End With

		Return 1
	End Function

	' リストから削除
	Public Sub ListDel(ByRef box As ListBox, ByVal BoxFlag As String, ByVal ItemIo As String, ByRef ItemNm As String)
		Dim RegNm As Short
		Dim I As Short
		Dim TmpId As Short
		Dim Cnt As Short
		Dim NewRegNm As Short
		Dim SelIx As Short

		' After removal the same index, or the last one when the end was removed, is selected.
		With box
			Cnt = .Items.Count
			SelIx = .SelectedIndex
			.Items.RemoveAt(SelIx)
			.SelectedIndex = IsMin(SelIx, .Items.Count - 1)
		End With
		SelIx = SelIx + 1

		If BoxFlag = 0 Then
			RegNm = GetItemRegNm(ItemIo, ItemNm)
			GetNewBrkDn(BrkDnDt(RegNm - 1))
			GetNewShop(ShopDt(RegNm - 1))

			' The removed slot moves to position Cnt - 1 and the count drops by one, so that slot
			' becomes the first free one. Example: order {5,2,9,1}, deleting position 2 gives
			' {5,9,1,2} and a count of 3. For items, the deleted item's tables were handed to
			' GetNewBrkDn and GetNewShop beforehand.
			TmpId = ItemId(ItemIo, SelIx - 1)
			For I = SelIx To Cnt - 1
				ItemId(ItemIo, I - 1) = ItemId(ItemIo, I + 1 - 1)
			Next I
			ItemId(ItemIo, Cnt - 1) = TmpId
			ItemRegQ(ItemIo) = ItemRegQ(ItemIo) - 1

			ItemNm = box.SelectedIndex
			NewRegNm = GetItemRegNm(ItemIo, ItemNm)
			Call TableSetBrkDn(frmTBL.lstBrkDn, NewRegNm, 0)
			Call TableSetShop(frmTBL.lstShop, NewRegNm, 0)
		ElseIf BoxFlag = 1 Then
			NewRegNm = GetItemRegNm(ItemIo, ItemNm)
			TmpId = BrkDnDt(NewRegNm - 1).ID(SelIx - 1)
			For I = SelIx To Cnt - 1
				BrkDnDt(NewRegNm - 1).ID(I - 1) = BrkDnDt(NewRegNm - 1).ID(I + 1 - 1)
			Next I
			BrkDnDt(NewRegNm - 1).ID(Cnt - 1) = TmpId
			BrkDnDt(NewRegNm - 1).RegQ = BrkDnDt(NewRegNm - 1).RegQ - 1
		Else
			NewRegNm = GetItemRegNm(ItemIo, ItemNm)
			TmpId = ShopDt(NewRegNm - 1).ID(SelIx - 1)
			For I = SelIx To Cnt - 1
				ShopDt(NewRegNm - 1).ID(I - 1) = ShopDt(NewRegNm - 1).ID(I + 1 - 1)
			Next I
			ShopDt(NewRegNm - 1).ID(Cnt - 1) = TmpId
			ShopDt(NewRegNm - 1).RegQ = ShopDt(NewRegNm - 1).RegQ - 1
		End If
	End Sub

	' リストへ追加
	Public Sub ListAdd(ByRef box As ListBox, ByVal BoxFlag As Short, ByVal ItemIo As Short, ByRef ItemNm As Short, ByVal AddText As String)
		Dim Cnt As Short
		Dim RegNm As Short

		With box
			.Items.Add(AddText)
			Cnt = .Items.Count
			.SelectedIndex = Cnt - 1
		End With

		' The new entry takes the next free slot, ID(count - 1), and becomes the selection; for
		' items, its child lists are shown empty-or-current.
		If BoxFlag = 0 Then
			ItemRegQ(ItemIo) = ItemRegQ(ItemIo) + 1
			Cnt = ItemRegQ(ItemIo)
			ItemNm = Cnt - 1
			ItemDt(ItemIo, ItemId(ItemIo, ItemNm) - 1) = AddText

			RegNm = GetItemRegNm(ItemIo, ItemNm)
			Call TableSetBrkDn(frmTBL.lstBrkDn, RegNm, 0)
			Call TableSetShop(frmTBL.lstShop, RegNm, 0)
		ElseIf BoxFlag = 1 Then
			RegNm = GetItemRegNm(ItemIo, ItemNm)
			BrkDnDt(RegNm - 1).RegQ = BrkDnDt(RegNm - 1).RegQ + 1
			Cnt = BrkDnDt(RegNm - 1).RegQ
			BrkDnDt(RegNm - 1).nam(BrkDnDt(RegNm - 1).ID(Cnt - 1) - 1) = AddText
		Else
			RegNm = GetItemRegNm(ItemIo, ItemNm)
			ShopDt(RegNm - 1).RegQ = ShopDt(RegNm - 1).RegQ + 1
			Cnt = ShopDt(RegNm - 1).RegQ
			ShopDt(RegNm - 1).nam(ShopDt(RegNm - 1).ID(Cnt - 1) - 1) = AddText
		End If
	End Sub

	' リストの変更
	Public Sub ListChng(ByRef box As ListBox, ByVal BoxFlag As Short, ByVal ItemIo As Short, ByVal ItemNm As Short, ByVal NewText As String)
		Dim RegNm As Short
		Dim SelNm As Short

		' Renames in place: the list entry and the name slot that its ID position refers to.
		SelNm = box.SelectedIndex
		box.Items(SelNm) = NewText
		SelNm = SelNm + 1

		If BoxFlag = 0 Then
			ItemDt(ItemIo, ItemId(ItemIo, SelNm - 1) - 1) = NewText
		ElseIf BoxFlag = 1 Then
			RegNm = GetItemRegNm(ItemIo, ItemNm)
			BrkDnDt(RegNm - 1).nam(BrkDnDt(RegNm - 1).ID(SelNm - 1) - 1) = NewText
		Else
			RegNm = GetItemRegNm(ItemIo, ItemNm)
			ShopDt(RegNm - 1).nam(ShopDt(RegNm - 1).ID(SelNm - 1) - 1) = NewText
		End If
	End Sub

	' 「登録」の作業選択
	Public Function SelectRegData() As Short
		' Static keeps the last choice between calls, so the menu opens on it; a result of 0 or
		' less leaves it unchanged.
		Static SelNm As Short
		Dim kick As Short
		Dim MenuStr(4) As String

		MenuStr(0) = "項目名・内訳名・店名の登録"
		MenuStr(1) = "予算表の登録"
		MenuStr(2) = "ユーザ名の登録"
		MenuStr(3) = "口座名の登録"
		MenuStr(4) = "オプション設定"

		kick = frmSelect.SubMenu("    「 登録 」の 作業選択", SelNm, 5, MenuStr, DataGridViewContentAlignment.MiddleCenter)
		If kick > 0 Then
			SelNm = kick
		End If

		Return kick
	End Function

	' 「補助」の作業選択
	Public Function SelectUtility() As Short
		' Same remembered-choice behaviour as SelectRegData.
		Static SelNm As Short
		Dim kick As Short
		Dim MenuStr(3) As String

		MenuStr(0) = "各データの保管"
		MenuStr(1) = "保管データ復帰"
		MenuStr(2) = "開始日付の変更"
		MenuStr(3) = "家計簿ﾃﾞｰﾀのｲﾝﾎﾟｰﾄ"

		kick = frmSelect.SubMenuH("    「 補助 」の 作業選択", SelNm, 4, MenuStr, HelpID_Utility)
		If kick > 0 Then
			SelNm = kick
		End If

		Return kick
	End Function

	' 環境設定値を反映
	Public Sub ITset()
		' Copies settings into the globals used by key handling and help. F12Flag is set only when
		' FkeySelF is 1.
		FkeySelF = IT.FkeySelF
		If IT.FkeySelF = 1 Then
			F12Flag = True
		Else
			F12Flag = False
		End If
		OnePtHelpF = IT.OnePtHelpF
		Key205.Type = IT.KeyType
		Key205.WinMoveFlag = 1

		' Clamped values are written back into IT, so a later InitWrite stores them in range.
		FstNowMonthQ = BetweenMaxMin(IT.FstMonthQ, MaxFstNowMonthQ, MinFstNowMonthQ)
		IT.MaxOnDataQ = BetweenMaxMin(IT.MaxOnDataQ, MaxMaxOnDataQ, MinMaxOnDataQ)

		mdlHtmlHelp.HelpNonFocusF = False
	End Sub

	Public Sub RegSetData()
	End Sub

	Public Sub Utility(ByRef nm As Object)
		Dim kick As Short

		' Only MregInit is handled: the current settings are written, the settings dialog runs,
		' and when it returns 0 they are written again and SystemChangeF is raised.
		Select Case nm
			Case MregInit
				kick = mdlIni.InitWrite(InitFile, IT)
				kick = mdlIni.InitRgst(InitFile, IT)
				If kick = 0 Then
					kick = mdlIni.InitWrite(InitFile, IT)
					SystemChangeF = True
				End If
		End Select
	End Sub

	Friend Sub GetWinSize(ByRef TitleHt As Integer, ByRef MenuHt As Integer, ByRef FrameWd As Integer)
		' The three values come from BaseLib205.GetSystemMetrics; the title height is then
		' increased by 9.
		TitleHt = BaseLib205.GetSystemMetrics(4)
		TitleHt += 9 ' 2011/4/7 値調整(XPとWin7(Pro32bit)の双方からの値へ対応)
		MenuHt = BaseLib205.GetSystemMetrics(15)
		FrameWd = BaseLib205.GetSystemMetrics(33)
	End Sub

	Public Sub InitialControlSet(ByVal IT As mdlIni.InitStrct)
        Dim Font As BaseLib205.FontStrct
        Dim Color As BaseLib205.ColorStrct

        ' Sets the control styles, builds the fonts for the chosen display size and passes them to
        ' the forms and modules, then does the same for colors. InitialFontSet and InitialColorSet
        ' must run before their Default structures are read.
        BaseLib205.TextBoxStyle = BorderStyle.FixedSingle
        BaseLib205.ButtonStyle = FlatStyle.Flat
        BaseLib205.ComboBoxStyle = FlatStyle.Popup
        BaseLib205.CheckBoxStyle = FlatStyle.Flat

        ' IT here is the ByVal parameter, a copy of what the caller passed.
        InitialFontSet(IT.IoDspSize)  ' フォントセット

        Font = BaseLib205.Font205Default
        frmMain.SetFont(Font)
        frmMSG.SetFont(Font)
        mdlIni.SetFont(Font)
        frmPsn.SetFont(Font)
        mdlIndt.SetFont(Font)

        InitialColorSet(IT)  ' カラーセット初期設定

        Color = BaseLib205.Color205Default
        frmMain.SetColor(Color)
        mdlIni.SetColor(Color)
        frmPsn.SetColor(Color)
        frmMSG.SetColor(Color)
        mdlIndt.SetColor(Color)

		SbarHeight = 25

	End Sub

    Public Sub InitialFontSet(ByVal DspSize As Short)
        Dim FontNameG As String = "ＭＳ ゴシック"
        Dim FontStyle As FontStyle = FontStyle.Regular

        BsFontName = FontNameG
        BsFontNameP = "ＭＳ Ｐゴシック"

        Font205Default.Initialize()

        ' Display size -2..2 selects six Gothic sizes and a button size. Any other value matches
        ' no case, leaving the fonts as Initialize left them and the button size unchanged. The
        ' proportional (P) variants are then derived with the same sizes and styles.
        Select Case DspSize

            Case -2
                Font205Default.FontLL = New Drawing.Font(FontNameG, 10, FontStyle)
                Font205Default.FontL = New Drawing.Font(FontNameG, 9, FontStyle)
                Font205Default.FontM = New Drawing.Font(FontNameG, 8, FontStyle)
                Font205Default.FontS = New Drawing.Font(FontNameG, 7, FontStyle)
                Font205Default.FontSS = New Drawing.Font(FontNameG, 7, FontStyle)
                Font205Default.FontSSS = New Drawing.Font(FontNameG, 6, FontStyle)
                '
                BsBtnWidth = 49 : BsBtnHeight = 20
            Case -1
                Font205Default.FontLL = New Drawing.Font(FontNameG, 12, FontStyle)
                Font205Default.FontL = New Drawing.Font(FontNameG, 10, FontStyle)
                Font205Default.FontM = New Drawing.Font(FontNameG, 9, FontStyle)
                Font205Default.FontS = New Drawing.Font(FontNameG, 8, FontStyle)
				Font205Default.FontSS = New Drawing.Font(FontNameG, 7, FontStyle)
                Font205Default.FontSSS = New Drawing.Font(FontNameG, 6, FontStyle)
                '
                BsBtnWidth = 50 : BsBtnHeight = 21
            Case 0
                Font205Default.FontLL = New Drawing.Font(FontNameG, 15, FontStyle)
                Font205Default.FontL = New Drawing.Font(FontNameG, 12, FontStyle)
                Font205Default.FontM = New Drawing.Font(FontNameG, 10, FontStyle)
                Font205Default.FontS = New Drawing.Font(FontNameG, 9, FontStyle)
				Font205Default.FontSS = New Drawing.Font(FontNameG, 8, FontStyle)
                Font205Default.FontSSS = New Drawing.Font(FontNameG, 7, FontStyle)
                '
                BsBtnWidth = 55 : BsBtnHeight = 23
            Case 1
                Font205Default.FontLL = New Drawing.Font(FontNameG, 18, FontStyle)
                Font205Default.FontL = New Drawing.Font(FontNameG, 14, FontStyle)
                Font205Default.FontM = New Drawing.Font(FontNameG, 12, FontStyle)
                Font205Default.FontS = New Drawing.Font(FontNameG, 11, FontStyle)
				Font205Default.FontSS = New Drawing.Font(FontNameG, 9, FontStyle)
                Font205Default.FontSSS = New Drawing.Font(FontNameG, 8, FontStyle)
                '
                BsBtnWidth = 56 : BsBtnHeight = 26
            Case 2
                Font205Default.FontLL = New Drawing.Font(FontNameG, 20, FontStyle)
                Font205Default.FontL = New Drawing.Font(FontNameG, 16, FontStyle)
                Font205Default.FontM = New Drawing.Font(FontNameG, 14, FontStyle)
                Font205Default.FontS = New Drawing.Font(FontNameG, 12, FontStyle)
				Font205Default.FontSS = New Drawing.Font(FontNameG, 10, FontStyle)
                Font205Default.FontSSS = New Drawing.Font(FontNameG, 8, FontStyle)
                '
                BsBtnWidth = 60 : BsBtnHeight = 26
        End Select

        ' Each P font takes the size and style of the fixed-pitch font of the same rank.
        Font205Default.FontLLp = New Drawing.Font("ＭＳ Ｐゴシック", Font205Default.FontLL.Size, Font205Default.FontLL.Style)
        Font205Default.FontLp = New Drawing.Font("ＭＳ Ｐゴシック", Font205Default.FontL.Size, Font205Default.FontL.Style)
        Font205Default.FontMp = New Drawing.Font("ＭＳ Ｐゴシック", Font205Default.FontM.Size, Font205Default.FontM.Style)
        Font205Default.FontSp = New Drawing.Font("ＭＳ Ｐゴシック", Font205Default.FontS.Size, Font205Default.FontS.Style)
        Font205Default.FontSSp = New Drawing.Font("ＭＳ Ｐゴシック", Font205Default.FontSS.Size, Font205Default.FontSS.Style)
        Font205Default.FontSSp = New Drawing.Font("ＭＳ Ｐゴシック", Font205Default.FontSS.Size, Font205Default.FontSS.Style)
        Font205Default.FontSSSp = New Drawing.Font("ＭＳ Ｐゴシック", Font205Default.FontSSS.Size, Font205Default.FontSSS.Style)
    End Sub

    Public Sub InitialColorSet(ByVal IT As mdlIni.InitStrct)

        ' Button background coloring is on (flag 0) only when function-key selection is 1 and
        ' BtnBackOffF is 0.
        If IT.FkeySelF = 1 And IT.BtnBackOffF = 0 Then
            BtnBackColorFlag = 0
        Else
            BtnBackColorFlag = 1
        End If

        ' ボタン
        Color205Default.Initialize()

        ' Reset first, so schemes 2, 3 and 4, which do not set it, keep 0.
        Color205Default.TermDayBack = 0

        Select Case IT.FormColorType
            Case 0

				Color205Default.WhiteBack = &HFFFFFF
				Color205Default.LightBack = &HF8FFFF
				Color205Default.DarkBack = &HEEEEE8
                Color205Default.ButtonBack = &HE0D8C8

                Color205Default.ButtonFore = &H333333
                Color205Default.ExtrBack = &H773300
                '
                Color205Default.SbrFore = 0 : Color205Default.SbrBack = &HDDDDDD
                Color205Default.HelpBack = &HF8FFFF
                Color205Default.HelpFore = &H806060
                Color205Default.HelpBtnBack = &HCCD8BB
                Color205Default.HelpBtnFore = &H2200
                Color205Default.HelpFrame = &HDDE8DD
                ' Diary
                Color205Default.TermDayBack = &H880088
            Case 1

                Color205Default.WhiteBack = &HFFFFFF

				Color205Default.LightBack = &HF0F0F0
				Color205Default.DarkBack = &HE0E0E0
                Color205Default.ButtonBack = &HC8C8C8
                Color205Default.ButtonFore = &H202020
                Color205Default.ExtrBack = &H333333

                Color205Default.TermDayBack = &H777777
            Case 2

                Color205Default.WhiteBack = &HFFFFFF

				Color205Default.LightBack = &HFFFFFF
				Color205Default.DarkBack = &HF4F4F4
				Color205Default.ButtonBack = &HE4E4E4
                Color205Default.ButtonFore = &H404040
                Color205Default.ExtrBack = &H606060
            Case 3
                Color205Default.WhiteBack = &HFFFFFF

                Color205Default.LightBack = &HFFF8F4
                Color205Default.DarkBack = &HFFF4E4
                Color205Default.ButtonBack = &HFFE0C8
                Color205Default.ButtonFore = &H442222
                '
                Color205Default.ExtrBack = &H884400

            Case 4
                Color205Default.WhiteBack = &HFFFFFF

				Color205Default.LightBack = &HF8FFF8
				Color205Default.DarkBack = &HDDF0DD
                Color205Default.ButtonBack = &HB8D8B8
                Color205Default.ButtonFore = &H2200
                Color205Default.ExtrBack = &H336622
            Case 5
                Color205Default.WhiteBack = &HFFFFFF
                Color205Default.LightBack = &HFFFAFF
                Color205Default.DarkBack = &HF0E8F8
                Color205Default.ButtonBack = &HD8C8F0
                Color205Default.ButtonFore = &H200020
                Color205Default.ExtrBack = &H7040B0
                Color205Default.TermDayBack = &H770044

            Case 6
                Color205Default.WhiteBack = &HFFFFFF
                Color205Default.LightBack = &HF0FFFF
                Color205Default.DarkBack = &HD8E8E8
                Color205Default.ButtonBack = &HAAC8D0
                Color205Default.ButtonFore = &H1020
                Color205Default.ExtrBack = &H222255
                Color205Default.TermDayBack = &H4466AA

        End Select

        ' With button coloring off, hovering keeps the button color; otherwise it uses the light
        ' background.
        If BtnBackColorFlag = 1 Or IT.BtnBackOffF = 1 Then
            Color205Default.ButtonMouseOver = Color205Default.ButtonBack
        Else
            Color205Default.ButtonMouseOver = Color205Default.LightBack
        End If

        Color205Default.ButtonMouseDown = Color205Default.DarkBack
        ' Only scheme 0 sets its own status bar and help colors; the others derive them from their
        ' palette here and below.
        If IT.FormColorType <> 0 Then
            Color205Default.SbrFore = Color205Default.ButtonFore : Color205Default.SbrBack = Color205Default.DarkBack
        End If
        Color205Default.ExtrFore = &HFFFFFF
        Color205Default.Msg1 = &H101010
        Color205Default.Msg2 = Color205Default.ButtonFore : Color205Default.ExtrMsg = &HA0
        '***
        If IT.FormColorType <> 0 Then
            Color205Default.HelpBack = &HFFFFFF
            Color205Default.HelpFore = &H806060
            Color205Default.HelpBtnBack = Color205Default.ButtonBack : Color205Default.HelpBtnFore = Color205Default.ButtonFore : Color205Default.HelpFrame = Color205Default.DarkBack
        End If
        Color205Default.GridFore = &H0
        Color205Default.GridBack = Color205Default.WhiteBack

		Color205Default.GridHdFore = Color205Default.ButtonFore
		Color205Default.GridHdBack = Color205Default.DarkBack
        Color205Default.GridRowHdFore = Color205Default.GridHdFore : Color205Default.GridRowHdBack = Color205Default.GridHdBack

        Color205Default.GridEditBack = &H88FFFF ' BGR
 
        Color205Default.GridSelFore = &HFFFFFF : Color205Default.GridSelBack = Color205Default.ExtrBack
    End Sub

    '------------------------------

    Public Function GetItemRegNm(ByVal ItemIo As Short, ByVal ListNm As Short) As Short
        Dim ItemCodeNm As Short
        ' ListNm is a 0-based display position, and the value read from ItemId is the item's
        ' 1-based slot. The result is a table number: 1..100 for income and 101..200 for expense.
        ' BrkDnDt and ShopDt use it minus 1. Example: expense position 2 holding slot 7 gives 107,
        ' which is BrkDnDt(106).
        ItemCodeNm = ItemId(ItemIo, ListNm)
        GetItemRegNm = ItemIo * 100 + ItemCodeNm
    End Function

    Public Sub OnePtHelp(ByVal nm As Short, ByVal lin As Short)
        Dim F, D As String
        Dim Str As String
        Str = ""
        ' nm is the input stage: 0 selection, 1..3 date parts, 4 item, 5 breakdown, 6 shop, 7 and
        ' 8 amounts, 9 balance. Any other value leaves the text empty.
        Select Case nm
            Case 0
                Str = "　[↑][↓][→][←]ｷｰで訂正したい位置へ移動し[Enter]ｷｰを押すと入力モードになります"
                Str = Str & vbCrLf & "　マウスで訂正したい位置をＷｸﾘｯｸしても、入力モードになります"
            Case 1, 2, 3
                Select Case nm
                    Case 1 : F = "年:下２桁"
                    Case 2 : F = "月" : D = "年"
                    Case 3 : F = "日" : D = "月"
                End Select
                Str = "　日付(" & F & ")を入力してください"
                If nm <> 1 Then Str = Str & "　[" & D & "]を変更する場合は[←]ｷｰで戻ります"
                Str = Str & vbCrLf & "　[↑]ｷｰ(またはﾏｳｽのｸﾘｯｸ)で、訂正のため別の行へ移動できます"
            Case 4
                Str = "　[↑][↓]で[項目]を選択して[Enter]を押す(またはﾏｳｽのｸﾘｯｸ)　[ESC]ｷｰで、選択を中止"
                Str = Str & vbCrLf & "　[F9]で[入金][出金]一覧の切替"
                Str = Str & "  " & ItemNameAccHelp & "を選択すると各口座間の連動処理ができます"
            Case 5
                Str = "　[↑][↓]ｷｰで[内訳・備考]を選択して[Enter]ｷｰを押してください(またはﾏｳｽのｸﾘｯｸ)"
                Str = Str & vbCrLf & "　[ESC]ｷｰで、選択を中止"
            Case 6
                Str = "　[↑][↓]ｷｰで[店名・相手先]を選択して[Enter]ｷｰを押してください(またはﾏｳｽのｸﾘｯｸ)"
                Str = Str & vbCrLf & "　[ESC]ｷｰで、選択を中止"
            Case 7
                Str = "　入金の金額(収入)を入力してください"
                Str = Str & vbCrLf & "　[↑]ｷｰ(またはﾏｳｽのｸﾘｯｸ)で、訂正のため別の行へ移動できます"
            Case 8
                Str = "　出金の金額(支出)を入力してください"
                Str = Str & "　金額の最後に % か * を付けると消費税を付加します"
                Str = Str & vbCrLf & "　[↑]ｷｰ(またはﾏｳｽのｸﾘｯｸ)で、訂正のため別の行へ移動できます"
            Case 9
                Str = "　残高が合わない場合にのみ残高を修正します"
                Str = Str & vbCrLf & "　[↑]ｷｰ(またはﾏｳｽのｸﾘｯｸ)で、訂正のため別の行へ移動できます"
        End Select
        If lin >= NowDtQ Then
        End If

        ' The text replaces whatever the help label showed before.
        frmMain.lblOnePtHelp.Text = Str
    End Sub

	Public Sub SubHelpMain(ByVal nm As Short)
		Dim CT As Short

		Beep()

		' Stages map to help contexts 100..105, the same values as HelpID_SelMode..HelpID_Money;
		' stage 7 and above share 105.
		Select Case nm
			Case 0 : CT = 100
			Case 1 To 3 : CT = 101
			Case 4 : CT = 102
			Case 5 : CT = 103
			Case 6 : CT = 104
			Case Else
				CT = 105
		End Select

		' Opens the sub help file at that context, owned by the main window's handle.
		Call ShowHhelpCT(frmMain.Handle.ToInt32, SubHelpFile, CT)
	End Sub

End Module
