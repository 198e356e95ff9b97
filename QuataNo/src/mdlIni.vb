' Loads and saves the household-book option settings as a numbered list of records, and runs the
' option dialog that edits a subset of them. InitRgst drives the sequence: InitRead fills an
' InitStrct from the file, with InitDefault supplying values when the file has no records.
' InitDefine2 then describes each dialog row in the shared MX structure and a parallel string
' array, and MxInit2 builds the tab pages and one control per row on frmINI. SetIniData and
' GetIniData move values between that array and the controls, and InitSet plus InitWrite store the
' result. MX, TabQ, cmdDataBfr and the font and color copies are module state shared by these
' steps, so InitDefine2 must run before MxInit2, and MxInit2 before SetIniData.
Option Strict Off
Option Explicit On

Imports BaseLib205

Module mdlIni

	'初期設定ファイル読み込み、書き込み

	'== は、Boolean 方式(-1:true, 0:false)
	'初期設定構造体
	Public Structure InitStrct   'BaseLib205.vb側に同じデータあり
		''' <summary>
		''' Fields are filled from numbered file records by InitReadSet. The array fields stay
		''' Nothing until Initialize runs, and InitReadSet, InitWriteSet and InitDefault all index
		''' them.
		''' </summary>
		Dim nam As String          ' 1 ファイル名
		Dim KeyType As Short       ' 2 DOSﾀｲﾌﾟ キー入力方式選択
		Dim Wstat As Short         ' 3 最大化フラグ(0のときは最大化なし)
		Dim WstatTotal As Short    ' 5
		Dim WstatDiary As Short    '
		Dim FstMonthQ As Short     '11 家計データファイル１ブロックあたり読込み月数
		Dim MaxOnDataQ As Short    '12 家計データテーブルのバッファーサイズ（組数）
		Dim IoDspLinQ As Short     '13 入出金表の１画面表示行数
		Dim TermEndDay As Short    '14 家計データ月末締め日
		Dim IoDspSize As Short     '21 入出金フォームの文字サイズ切り替えモード(-2～0～2)
		Dim FormColorType As Short '22 フォームの色構成
		Dim FormBgImageF As Short  '23 フォームの背景画像表示フラグ
		Dim FormBgImageFile As String  '24 フォームの背景画像ファイル
		Dim BtnBackOffF As Short   '25 メイン画面のボタン背景を隠す
		Dim PrHhaTitle As String   '30
		Dim PrTotalTitle As String
		Dim PrUsrName As String
		Dim PPsize As Short        '34
		Dim PrBaseX As Short
		Dim PrBaseY As Short
		Dim TotalPPsize As Short
		Dim PrTotalBaseX As Short
		Dim PrTotalBaseY As Short
		Dim PrinterName As String  '40
		Dim PrSheet As Short
		Dim ItemWdspF As Short         '41 入出金項目選択BOX２ボックス表示フラグ
		Dim MxItSelF As Short          '42 入出金登録時のマトリックス選択入力フラグ
		Dim TaxRatio As Short          '43 消費税率
		Dim TaxCalcType As Short       '44 消費税の端数処理タイプ
		Dim OnePtHelpF As Short        '45 ワンポイントヘルス表示フラグ
		Dim FkeySelF As Short          '46 ボタン選択入力で"F"キー使用フラグ
		Dim BackUpPath As String       '47 家計簿データのバックアップ先パス名
		Dim HelpNonFocusF As Short     '48 ヘルプ(第４Form)表示後、入力項目にFocusを戻さない（新仕様）
		Dim TbLearnF As Short          '49 Tabel の学習機能を使用するScombo等のフラグ
		Dim AccLinkF As Short          '50 外部口座間、入出金の連動機能 ＯＮ（=1)/ＯＦＦ(=0)
		Dim IoItWidthInitF As Short    '61 入出金データ一覧のデータ巾初期化フラグ
		''' <summary>
		''' Twelve column widths (indices 0 To IoItemQ), packed into record 62 as four-digit groups.
		''' </summary>
		Dim IoItWidth() As Integer       '                                   Size=0～11
		Dim MxItWidthInitF As Short    '63 マトリックス選択のデータ巾初期化フラグ
		''' <summary>
		''' Two rows of 101 widths, packed into record 64 as 808 characters; row 1 starts at
		''' character 405.
		''' </summary>
		Dim MxItWidth(,) As Integer      '                                   Size=0～1,0～100
		Dim PrHhaTitleAcc() As String
		Dim PrTotalTitleAcc() As String
		''' <summary>
		''' Each of the four form-geometry arrays holds 20 entries and maps to records 151–170,
		''' 171–190, 191–210 and 211–230 respectively.
		''' </summary>
		Dim FormPosX() As Integer      '71 フォーム位置Ｌ
		Dim FormPosY() As Integer      '91 フォーム位置Ｔ
		Dim FormWidth() As Integer     '111 フォーム巾
		Dim FormHeight() As Integer    '131 フォーム高さ

		''' <summary>
		''' Must be called on a fresh InitStrct before InitRead or InitDefault. ReDim without
		''' Preserve discards earlier contents, so calling it after a read wipes the loaded arrays.
		''' </summary>
		Public Sub Initialize()
			'配列のメモリ確保
			ReDim PrHhaTitleAcc(19)
			ReDim PrTotalTitleAcc(19)
			ReDim IoItWidth(11)
			ReDim MxItWidth(1, 100)
			ReDim FormPosX(19)
			ReDim FormPosY(19)
			ReDim FormWidth(19)
			ReDim FormHeight(19)
		End Sub
	End Structure

	Public Structure InitStrctBak
		Dim nam As String
		Dim KeyType As Short
		Dim Wstat As Short
		Dim FormColorType As Short
		Dim ZoomModeF As Short
		Dim FormWidth As Short
		Dim FormHeight As Short
		Dim FmGrpF As Short
		Dim FmGrpQ As Short
		Dim FmGrpNm As Short
		Dim FmFldExF As Short
		Dim FmSortF As Short
		Dim PrdtNm As Short
		Dim PrdtSortF As Short
		Dim BcPr As Short
		Dim UnderPosF As Short
		Dim FmDataType As Short
		Dim FmDataName As String
		Dim PRport As Short
		Dim PrPar As String
		Dim PRsimF As Short
		Dim PrType As Short
		Dim PrPulse As Single
		Dim PrWait As Single
		Dim PrAjst As Single
		Dim PrBaseX As Single
		Dim PrBaseY As Single
		Dim Pr1F As Short
		Dim RsvStrtF As Short
		Dim ImgDpiOfst As Single
		Dim ImgIntplt As Integer
		Dim TotalF As Short
		Dim TotalPath As String
		Dim AllPrintQ As Single
		Dim FilePrPathName As String
		Dim FilePrSheetName As String
		Dim FilePrStartRowNm As Short
		Dim FilePrPrintRowQ As Short
		Dim FilePrStPerRow As Short
		Dim FilePrRepeat As Short
		Dim FilePrSelMode As Short
		Dim PrinterName As String
		Dim FormPosX() As Integer
		Dim FormPosY() As Integer

		''' <summary>
		''' Allocates 20 slots each for FormPosX and FormPosY. Indexing them before this call fails,
		''' because the arrays are Nothing.
		''' </summary>
		Public Sub Initialize()
			ReDim FormPosX(19)
			ReDim FormPosY(19)
		End Sub
	End Structure

	''' <summary>
	''' Single shared row definition for the option dialog. InitDefine2 rebuilds it on each InitRgst
	''' call, and the layout, color, transfer and check routines read it.
	''' </summary>
	Private MX As MxIniStrct

	'汎用テーブルマトリクス情報
	Public Structure MxIniStrct
		Dim FileName As String           'マトリクステーブルファイル名
		Dim DataName As String           'データ名
		Dim MaxDataQ As Short            'データ数の最大
		Dim DataQ As Short               'データー数（初期設定データ数）
		Dim DspLinQ As Short             '１画面表示行数
		Dim ItemQ As Short               '初期設定データ項目数
		Dim ItSpc() As Short             'データ項目スペース
		Dim ItName() As String           'データー項目名
		Dim ItKflg() As Short            'データー項目キー入力フラグ
		''' <summary>
		''' Indexed (row, 0) for the minimum and (row, 1) for the maximum, both as text. An empty
		''' string disables that bound in CheckIniData2, and the length of the maximum's text also
		''' sets the MaskedTextBox digit count.
		''' </summary>
		Dim ItCheck(,) As String         'データチェックフラグ
		Dim MainKey As Short             'データーメインキー項目番号
		Dim SortF As Short               'ソートフラグ （０：しない）
		Dim DelChr As String             'データーデリミタ（初期設定ファイルは　スペース)
		''' <summary>
		''' Each *Nm field holds the dialog row index assigned by InitDefine2. The Select Case
		''' blocks in this module compare the loop row against these fields to pick the control
		''' type; if two fields shared an index, only the first matching Case would apply.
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
		Dim ItemWdspFNm As Short         '入出金項目選択BOX２ボックス表示フラグ
		Dim MxItSelFNm As Short          '入出金登録時のマトリックス選択入力フラグ
		Dim HelpNonFocusFNm As Short     'ヘルプ(第４Form)表示後、入力項目にFocusを戻さない（新仕様）
		Dim AccLinkFNm As Short          '外部口座間、入出金の連動機能 ＯＮ（=1)/ＯＦＦ(=0)
		Dim TbLearnFNm As Short          'Table学習機能 使用
		Dim KeyTypeNm As Short           'DOSﾀｲﾌﾟ キー入力方式選択
		''' <summary>
		''' Per-row caption and tooltip text, sized 0 to 40 by InitDefine2.
		''' </summary>
		Dim LineName() As String
		Dim ToolTip() As String
	End Structure

	''' <summary>
	''' Loops run 0 To IoItemQ inclusive, so 12 widths are read and written.
	''' </summary>
	Private Const IoItemQ As Short = 11    '入出金データ一覧のデータ項目数

	''' <summary>
	''' Number of per-account print titles. It is also the offset that maps records 111–130 onto
	''' PrTotalTitleAcc(0–19).
	''' </summary>
	Private Const MaxAccQIni As Short = 20
	Private Const AccNameLenIni As Short = 30

	Private MxType As Short

	''' <summary>
	''' Holds the chosen file path for rows shown as a browse button, indexed by row. MxInit2 sizes
	''' it to DataQ, SetIniData fills it and cmdData_Click updates it.
	''' </summary>
	Private cmdDataBfr() As String

	''' <summary>
	''' Number of tab pages, computed in MxInit2; SetCtrlFont and SetCtrlColor loop over this many
	''' pages.
	''' </summary>
	Private TabQ As Short

	Public Const CDLpathEXE As Short = 1
	Public Const CDLpathTXT As Short = 2
	Public Const CDLpathALL As Short = 3
	Public Const CDLpathDIR As Short = 10
	Public Const CDLpathDRV As Short = 20

	'----------------------------------------
	'環境情報のフォント、色情報
	Private Font205 As FontStrct
	''' <summary>
	''' Copies set through SetFont and SetColor. While they are still uninitialized, the dialog
	''' falls back to Font205Default and Color205Default.
	''' </summary>
	Private Color205 As ColorStrct

	'----------------------------------------
	'環境情報のフォント情報を得る
	Public Sub SetFont(ByVal FT As FontStrct)

		' The stored font takes effect the next time SetCtrlFont runs while the dialog is built.
		Font205 = FT

	End Sub

	'----------------------------------------
	'環境情報の色彩情報を得る
	Public Sub SetColor(ByVal CS As ColorStrct)

		Color205 = CS

	End Sub

	'-------------------------------------
	'初期設定データベース
	Public Function InitRgst(ByVal InitFile As String, _
	  ByRef IT As InitStrct) As Short
		' Return codes: -1 when the file could not be read, 1 when the dialog is cancelled, -2
		' when writing fails, and 0 when the new settings were saved.
		Dim dt() As String = Nothing
		Dim rtn As Short

		Dim Dtl As frmINI
		' frmINI is the form's default instance. Because it is disposed at the end, the next
		' reference yields a new form, so the next call builds its controls onto a new form.
		Dtl = frmINI

		rtn = InitRead(InitFile, IT)
		If rtn < 0 Then
			InitRgst = -1
			Exit Function
		End If
		' A file with no records is treated as first use: defaults are filled in and then shown in
		' the dialog like loaded values.
		If rtn = 1 Then 'データが無いとき
			Call InitDefault(IT)
		End If

		' InitDefine2 must run first. It assigns the row indices, DataQ and DspLinQ, and fills dt
		' with the current values that MxInit2 and SetIniData rely on.
		Call InitDefine2(InitFile, IT, dt)
		Call MxInit2()

		Call SetIniData(MX.DataQ, dt)
		Call CenterForm2(Dtl, frmMain)

		' A nonzero result from MxRgst is treated as cancel, and nothing is copied back or
		' written.
		rtn = Dtl.MxRgst()                  'マトリックス登録画面

		If rtn <> 0 Then
			InitRgst = 1    'Cancel
		Else
			' Control values flow back into dt, then InitSet converts them into IT. Only the
			' dialog's fields change; all other records keep what was read or defaulted before
			' InitWrite stores the full record list.
			Call GetIniData(MX.DataQ, dt)
			Call InitSet(IT, dt)

			rtn = InitWrite(InitFile, IT)
			If rtn < 0 Then
				InitRgst = -2
			Else
				InitRgst = 0
			End If
		End If

		Call Dtl.Close()    'Unload は隠すだけのため、オブジェクトを完全に開放しない
		Call Dtl.Dispose()

	End Function

	'----------------------------------------------------
	'アイテムから呼ばれるルーチン　表示項目のフォント定義
	Private Sub SetCtrlFont(ByVal itemQ As Integer)
		Dim i As Short, j As Short

		Dim Frm As frmINI
		Frm = frmINI

		' If Font205 is uninitialized, Font205Default is taken, and if that is uninitialized too,
		' Initialize is called. tpgIni must already hold TabQ pages, which MxInit2 creates before
		' calling here and before any text is measured.
		If Font205.InitializedFlag = False Then Font205 = Font205Default
		If Font205.InitializedFlag = False Then Font205.Initialize()
		Frm.Font = Font205.FontM
		Frm.tabIni.Font = Font205.FontSSp

		For j = 1 To TabQ
			Frm.tpgIni(j - 1).Font = Font205.FontS
		Next

		Frm.lblOnePtHelp.Font = Font205.FontSSp

		Frm.cmdCancel.Font = Font205.FontSS
		Frm.cmdOK.Font = Font205.FontSS
		Frm.cmdHelp.Font = Font205.FontSS


	End Sub


	'----------------------------------------------------
	'アイテムから呼ばれるルーチン　１画面表示行数の分、色初期設定を繰り返す
	Private Sub SetCtrlColor(ByVal itemQ As Integer)
		Dim i As Short    '行Index

		' Same fallback as the font: the default color set is used first, then Initialize if that
		' is still empty.
		If Color205.InitializedFlag = False Then Color205 = Color205Default

		Dim Frm As frmINI
		Frm = frmINI

		If Color205.InitializedFlag = False Then Color205.Initialize()

		'ベースフォームの色(枠)
		SetColorFromOle(Frm, -2, Color205.LightBack)

		'ラベル
		For i = 0 To itemQ - 1
			' The row-to-control mapping here must match MxInit2. Each row has only the control
			' created there (combo, masked text, browse button or check box), and the other arrays
			' hold Nothing at that index.
			Select Case i
				Case MX.FstMonthQNm, MX.IoDspSizeNm, MX.FormColorTypeNm, _
				     MX.OnePtHelpFNm, MX.TaxCalcTypeNm
					SetColorFromOle(Frm.lblData(i), Color205.Msg2, Color205.LightBack)
					SetColorFromOle(Frm.cboData(i), Color205.Msg1, Color205.WhiteBack)
					SetBoxSelColor(Frm.cboData(i), -2, Color205.GridSelBack)

				Case MX.MaxOnDataQNm, MX.TaxRatioNm
					SetColorFromOle(Frm.lblData(i), Color205.Msg2, Color205.LightBack)
					SetColorFromOle(Frm.txtData(i), Color205.Msg1, -2)

				Case MX.FormBgImageFileNm
					SetColorFromOle(Frm.lblData(i), Color205.Msg2, Color205.LightBack)
					SetColorFromOle(Frm.cmdData(i), Color205.ButtonFore, Color205.ButtonBack)

				Case Else
					SetColorFromOle(Frm.ChkData(i), Color205.Msg2, Color205.LightBack)
			End Select
		Next i

		'タグ
		SetColorFromOle(Frm.tabIni, Color205.Msg2, Color205.LightBack)
		' The tab control and its pages copy the form's back color, so the pages take the frame
		' color set above.
		Frm.tabIni.BackColor = Frm.BackColor

		For i = 1 To TabQ
			Frm.tpgIni(i - 1).BackColor = Frm.BackColor
		Next

		'ヘルプ用フレーム
		'ヘルプメッセージ部分
		SetColorFromOle(Frm.lblOnePtHelp, Color205.HelpFore, Color205.HelpBack)
		'ヘルプ枠
		SetColorFromOle(Frm.picHelpFrame, -2, Color205.HelpFrame)

		'アプリケーション起動ボタンのON,OFF
		If BtnBackColorFlag = 1 Then

			Dim Tmp As Integer
			' BtnBorderColOfst is a library-wide setting. It is overridden only while the three
			' dialog buttons are colored, and restored afterwards so other forms keep their value.
			Tmp = BaseLib205.BtnBorderColOfst                    '上書き不可
			BaseLib205.BtnBorderColOfst = &H505050 'RGB(80, 80, 80)

			SetBtnTPColor(Frm.cmdOK, Color205)
			SetBtnTPColor(Frm.cmdCancel, Color205)
			SetBtnTPColor(Frm.cmdHelp, Color205)

			BaseLib205.BtnBorderColOfst = Tmp

		Else

			SetColorFromOle(Frm.cmdOK, Color205.ButtonFore, Color205.ButtonBack)
			SetColorFromOle(Frm.cmdCancel, Color205.ButtonFore, Color205.ButtonBack)
			SetColorFromOle(Frm.cmdHelp, Color205.ButtonFore, Color205.ButtonBack)
		End If

		SetColorFromOle(Frm.lblMsg, Color205.Msg1, -2)

	End Sub

	'-------------------------------------
	'アイテムから呼ばれるルーチン Ini Select項目の値を指示する
	Private Sub SetIniCboBox(ByRef CboBox As ComboBox, ByVal ItemNm As Short, ByVal Fwidth As Integer)
		Dim i As Short
		With CboBox

			' Items are added only to an empty list, so calling this twice does not duplicate
			' entries. The list position is what gets stored: FstMonthQ stores position + 2
			' (position 4 is six months), IoDspSize stores position − 2 (position 2 is size 0),
			' and the other lists store the position itself.
			If .Items.Count = 0 Then

				Select Case ItemNm

					Case MX.FstMonthQNm
						.Width = 7.5 * Fwidth

						.Items.Insert(0, "２")
						.Items.Insert(1, "３")
						.Items.Insert(2, "４")
						.Items.Insert(3, "５")
						.Items.Insert(4, "６")
						.Items.Insert(5, "７")
						.Items.Insert(6, "８")
						.Items.Insert(7, "９")
						.Items.Insert(8, "１０")
						.Items.Insert(9, "１１")
						.Items.Insert(10, "１２")

					Case MX.IoDspSizeNm
						.Width = 8 * Fwidth

						.Items.Insert(0, "特小")
						.Items.Insert(1, "小")
						.Items.Insert(2, "中")
						.Items.Insert(3, "大")
						.Items.Insert(4, "特大")

					Case MX.FormColorTypeNm
						.Width = 12 * Fwidth

						.Items.Insert(0, "ノーマル")
						.Items.Insert(1, "グレー")
						.Items.Insert(2, "ホワイト")
						.Items.Insert(3, "ブルー")
						.Items.Insert(4, "グリーン")
						.Items.Insert(5, "ピンク")
						.Items.Insert(6, "ブラウン")

					Case MX.OnePtHelpFNm
						.Width = 14 * Fwidth

						.Items.Insert(0, "常になし")
						.Items.Insert(1, "常にあり")
						.Items.Insert(2, "ﾒｲﾝ画面なし")

					Case MX.TaxCalcTypeNm
						.Width = 12 * Fwidth

						.Items.Insert(0, "切り捨て")
						.Items.Insert(1, "四捨五入")
						.Items.Insert(2, "切り上げ")

				End Select
			End If

		End With

	End Sub

	'----------------------------------------------------
	'アイテムから呼ばれるルーチン
	Private Sub OnePtHelpSet(ByVal picInt As Short)
		Dim i As Short    '行Index

		Dim Dtl As frmINI
		Dtl = frmINI

		Dim Fheigh As Integer, Fwidth As Integer
		Dim BtnWidth As Integer, BtnHeight As Integer
		Dim BtnDistance As Integer     'ボタン距離
		Dim TextMsgDistance As Integer '文字列の幅
		Dim TextAreaDistance As Integer
		Dim LblDistance As Integer

		BtnWidth = mdlMain.BsBtnWidth
		BtnHeight = mdlMain.BsBtnHeight

		With Dtl

			If BaseLib205.FkeySelF = 0 Then
				SetWtopButton(.cmdHelp, My.Resources.Help, "説明", BaseLib205.FkeySelF)
			Else
				SetWtopButton(.cmdHelp, My.Resources.F1, "説明", BaseLib205.FkeySelF)
			End If

			' With one-point help on, the help button and the message label are moved into
			' picHelpFrame, with the button at the left and the label just to its right, and the
			' frame is sized to enclose both. With help off, the button goes back onto the form at
			' standard size and the frame is hidden. MxInit2 then positions whichever of the two
			' is visible.
			If BaseLib205.OnePtHelpF <> 0 Then

				With .lblOnePtHelp
					.Visible = True
					.Parent = Dtl.picHelpFrame
					GetStringSize(Dtl.lblOnePtHelp, "漢", .Font.Name, .Font.Size, Fheigh, Fwidth)
					' Smaller display sizes (negative IoDspSize) drop the top padding and add 5
					' pixels of width instead.
					If mdlMain.IT.IoDspSize >= 0 Then
						.Padding = New Padding(0, 2, 0, 0)
						LblDistance = 0
					Else
						.Padding = New Padding(0, 0, 0, 0)
						LblDistance = 5
					End If
					.Text = " 該当項目を設定して、[登録]ボタンを押す" & vbNewLine & _
					" （中止＝[ESC]:ページ切替＝[Page]ｷｰ ）"
					GetStringSize(Dtl.lblOnePtHelp, .Text, .Font.Name, .Font.Size, TextMsgDistance, TextAreaDistance)
					' Label width = measured text width + two character widths + LblDistance.
					' Height is two character heights, for the two message lines.
					.Width = TextAreaDistance + Fwidth * 2 + LblDistance
					.Height = Fheigh * 2
					.Top = 1
					.Left = BtnWidth

				End With

				With .cmdHelp
					.Parent = Dtl.picHelpFrame
					.Top = 0
					.Left = 0
					.Width = BtnWidth
					' The button is at least as tall as the label plus 2, and the frame takes the
					' button's height, so both fill the frame.
					.Height = IsMax(Dtl.lblOnePtHelp.Height + 2, BtnHeight)
				End With

				With .picHelpFrame
					.Visible = True
					.BorderStyle = BorderStyle.None
					.Width = Dtl.lblOnePtHelp.Right + 1
					.Height = Dtl.cmdHelp.Height
				End With

			Else
				.picHelpFrame.Visible = False
				.lblOnePtHelp.Visible = False

				With .cmdHelp
					.Parent = Dtl
					.Width = BtnWidth
					.Height = BtnHeight
				End With

			End If
		End With

	End Sub

	'------------------------------------------------------------
	'     ＭＸボックス　初期設定　サブルーチン
	Private Sub MxInitSub(ByRef Ctrl As Control, _
	  ByVal index As Short, _
	  ByVal NowTop As Integer, _
	  ByVal NowLeft As Integer, _
	  ByVal Prnt As Control)
		' With On Error Resume Next, a property that the control type rejects is skipped, and the
		' remaining assignments still run.
		On Error Resume Next
		With Ctrl
			.Parent = Prnt  '親をコンテナーに指定
			' The row index in Tag is how cmdData_Click finds which row's path buffer to update.
			.Tag = index    '項目の属性はタグに記録してある
			.AutoSize = True
			.Font = Font205.FontS
			' Every control gets the row caption as Text; for check boxes this is their visible
			' label.
			.Text = MX.LineName(index) '明細ごと
			.Top = NowTop
			.Left = NowLeft
			.Visible = True
		End With

		Call SetToolTip(index, Ctrl)

	End Sub

	Private Sub cmdData_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs)

		Dim index As Short = Sender.tag

		Dim Dir As String, FN As String, bfr As String
		Dim Rtn As String

		Select Case index

			Case MX.FormBgImageFileNm

				Dir = "" : FN = ""
				bfr = cmdDataBfr(index)
				' If the current path does not point to an existing file, browsing starts from the
				' default background image instead.
				If Not System.IO.File.Exists(bfr) Then bfr = mdlMain.DfltBgImageFile

				Call GetPathFile(bfr, Dir, FN)

				Rtn = GetOpenFileName205(Dir, FN, "背景画像を指定してください", _
				"イメージ ファイル|*.jpg;*.gif;*.jpeg;*.bmp;*.ico;*.png")

				' An empty result is taken as cancel and leaves the stored path unchanged. The
				' path reaches the settings only when GetIniData copies cmdDataBfr.
				If Rtn <> "" Then
					cmdDataBfr(index) = Rtn
				End If

		End Select

	End Sub

	'-------------------------------------
	Private Sub SetToolTip(ByVal nm As Short, ByRef ct As Control)

		Dim wk As String
		' Tooltip text comes from the same row index as the caption.
		wk = MX.ToolTip(nm)

		Call frmINI.ToolTip1.SetToolTip(ct, wk)

	End Sub

	'--------------------------------------------------
	'Ini 項目の初期設定　コントロールに引数をセット
	Private Sub SetIniData(ByRef dtQ As Short, _
	  ByRef dt() As String)
		Dim i As Short
		Dim wk As String
		Dim IndexWk As Integer


		' dtQ is MX.DataQ. Each row goes to the control type that MxInit2 created for it, and
		' stored numbers are converted to list positions. For example, a stored FstMonthQ of 6
		' selects position 4, and an IoDspSize of -1 selects position 1.
		For i = 0 To dtQ - 1

			Select Case i
				Case MX.FstMonthQNm, MX.IoDspSizeNm, MX.FormColorTypeNm, _
					MX.OnePtHelpFNm, MX.TaxCalcTypeNm
					With frmINI.cboData(i)

						If i = MX.FstMonthQNm Then
							.SelectedIndex = Val(dt(i)) - 2
						ElseIf i = MX.IoDspSizeNm Then
							.SelectedIndex = Val(dt(i)) + 2
						Else
							.SelectedIndex = Val(dt(i))
						End If

					End With

				Case MX.MaxOnDataQNm, MX.TaxRatioNm
					With frmINI.txtData(i)
						.Text = dt(i)
					End With

				Case MX.FormBgImageFileNm
					cmdDataBfr(i) = dt(i)

				Case Else
					With frmINI.ChkData(i)
						' Any nonzero value, not only 1, checks the box.
						If Val(dt(i)) = 0 Then
							.CheckState = System.Windows.Forms.CheckState.Unchecked
						Else
							.CheckState = System.Windows.Forms.CheckState.Checked
						End If
					End With
			End Select
		Next

	End Sub

	'--------------------------------------------------
	'Ini 項目をシートに戻すため、コントロールから下請け引数にセット
	Private Sub GetIniData(ByRef dtQ As Short, _
	  ByRef dt() As String)
		Dim i As Short

		' Reverse of SetIniData. List positions become stored numbers again (position 4 of
		' FstMonthQ gives "6", position 0 of IoDspSize gives "-2"), check boxes become "0" or "1",
		' and text boxes and the path buffer are copied as text.
		For i = 0 To dtQ - 1

			Select Case i

				Case MX.FstMonthQNm, MX.IoDspSizeNm, MX.FormColorTypeNm, _
						MX.OnePtHelpFNm, MX.TaxCalcTypeNm
					dt(i) = Format(frmINI.cboData(i).SelectedIndex, "")

					If i = MX.FstMonthQNm Then
						dt(i) = Format(Val(dt(i)) + 2, "")  '２～１２月
					ElseIf i = MX.IoDspSizeNm Then
						dt(i) = Format(Val(dt(i)) - 2, "")  '-2(特小)～2(特大)
					End If

				Case MX.MaxOnDataQNm, MX.TaxRatioNm
					' Text-box rows are passed as typed; their range is checked by
					' CheckIniDataAll, not here.
					dt(i) = frmINI.txtData(i).Text

				Case MX.FormBgImageFileNm
					dt(i) = cmdDataBfr(i)

				Case Else
					With frmINI.ChkData(i)
						If .CheckState = System.Windows.Forms.CheckState.Unchecked Then
							dt(i) = "0"
						Else
							dt(i) = "1"
						End If
					End With
			End Select
		Next

	End Sub

	'--------------------------------------------------------------------------------
	'初期設定データのチェックロジック
	'--------------------------------------------------------------------------------
	Public Function CheckIniData2(ByVal ArgDt As String, ByVal nm As Short) As Short

		CheckIniData2 = 0
		Dim NgFlg As Boolean = False


		Dim wk As String
		' Returns -1 when the trimmed value is below the row's minimum or above its maximum, and 0
		' otherwise. Val reads leading digits and gives 0 for empty text. So for MaxOnDataQ (100
		' to 1500), an empty box or "50" fails and "800" passes; for TaxRatio (0 to 30), an empty
		' box passes as 0.
		wk = RTrim(ArgDt)

		If MX.ItCheck(nm, 0) <> "" Then 'Minデータのチェック
			If Val(wk) < Val(MX.ItCheck(nm, 0)) Then
				NgFlg = True
			End If
		End If

		If MX.ItCheck(nm, 1) <> "" Then 'Maxデータのチェック
			If Val(wk) > Val(MX.ItCheck(nm, 1)) Then
				NgFlg = True
			End If
		End If

		If NgFlg = True Then
			CheckIniData2 = -1
		End If

	End Function

	'---------------------------------------------
	'サブフォームからの値参照
	Public Function CheckIniDataAll() As Short
		Dim wk As String, msg As String
		Dim nm As Short

		Dim Rtn As Short

		' Only the two free-text rows are checked, MaxOnDataQ first. When it fails, the jump skips
		' the TaxRatio check, so nm still names the failing row for the message and the focus.
		nm = MX.MaxOnDataQNm '固定
		With frmINI.txtData(nm)
			wk = RTrim(.Text)
			Rtn = CheckIniData2(wk, nm)
		End With

		If Rtn < 0 Then GoTo ChkLbl

		nm = MX.TaxRatioNm '固定
		With frmINI.txtData(nm)
			wk = RTrim(.Text)
			Rtn = CheckIniData2(wk, nm)
		End With

ChkLbl:
		If Rtn < 0 Then

			msg = "[" & frmINI.lblData(nm).Text & "] の入力内容が異常です。"
			Beep()
			Call frmMSG.MsgOK(msg, MX.DataName, frmINI)
			frmINI.txtData(nm).Focus()

		End If

		' Returns 0 when both rows pass, and -1 when one fails, after the message has been shown.
		CheckIniDataAll = Rtn

	End Function

	'----------------------------------------------------
	'環境設定設定定義ファイル書込み
	Public Function InitWrite(ByRef FileName As String, _
	  ByRef IT As InitStrct) As Short
		Dim dt() As String, i As Integer, cnt As Short

		Dim Fname As String
		Fname = mdlMain.InitFile
		dt = Nothing
		cnt = 0
		Dim dataWk As String = Nothing
		' Records are requested by number from 1 upward until InitWriteSet reports the end; record
		' 231 hits Case Else, giving 230 records in dt(0..229). Unused slots are kept as Nothing,
		' so every value stays at its record number. An exception in InitWriteSet also ends the
		' loop, so only the records before it are collected.
		Do
			cnt += 1
			If InitWriteSet(IT, cnt, dataWk) = True Then
				i = cnt - 1 '条件を抜けた項目通番 - 1 = データ数
				Exit Do
			End If

			ReDim Preserve dt(cnt - 1)
			dt(cnt - 1) = dataWk
		Loop

		i = CsvWrite(FileName, dt, Fname, i)

		' CsvWrite's result is compared with the number of collected records; any other count
		' returns -1.
		If i <> cnt - 1 Then
			InitWrite = -1 'False
			Exit Function
		End If
		InitWrite = 0 'True

	End Function

	'----------------------------------------------------
	'環境設定設定定義ファイル読込み
	Public Function InitRead(ByVal FileName As String, _
	  ByRef IT As InitStrct) As Short
		Dim i As Integer, dtQ As Integer, dt() As String

		Dim Fname As String
		Fname = mdlMain.InitFile
		dt = Nothing

		' Return codes: 1 when the file has no records (the caller then uses InitDefault), -1 when
		' it has fewer than 10, and 0 otherwise. Records beyond 230 match no case in InitReadSet
		' and are ignored. Missing trailing records leave their fields unchanged.
		dtQ = CsvRead(FileName, dt, Fname, 0)

		If dtQ = 0 Then
			InitRead = 1
			Exit Function
		End If

		If dtQ < 10 Then
			InitRead = -1
			Exit Function
		End If

		For i = 1 To dtQ

			Call InitReadSet(IT, i, dt(i - 1))

		Next

		InitRead = 0

	End Function

	'----------------------------------------------------
	'環境設定設定定義 データセット
	Private Function InitWriteSet(ByVal IT As InitStrct, _
	  ByVal nm As Short, ByRef dt As String) As Boolean
		' Maps record number nm to the text stored for it. It returns True only past the last
		' record or on an exception, which is InitWrite's stop signal. Under Option Strict Off,
		' numeric fields become text by plain assignment.
		Dim Errflg As Boolean = False
		Try
			Dim i As Short
			Select Case nm
				Case 1 : dt = IT.nam
				Case 2 : dt = IT.KeyType
				Case 3 : dt = IT.Wstat
				Case 4 : dt = Nothing
				Case 5 : dt = IT.WstatTotal
				Case 6 : dt = IT.WstatDiary
				Case 7 : dt = Nothing
				Case 8 : dt = Nothing
				Case 9 : dt = Nothing
				Case 10 : dt = Nothing
				Case 11 : dt = IT.FstMonthQ
				Case 12 : dt = IT.MaxOnDataQ
				Case 13 : dt = IT.IoDspLinQ
				Case 14 : dt = IT.TermEndDay
				Case 15 : dt = IT.IoDspSize
				Case 16 : dt = IT.FormColorType
				Case 17 : dt = IT.FormBgImageF
				Case 18 : dt = IT.FormBgImageFile
				Case 19 : dt = IT.BtnBackOffF
				Case 20 : dt = Nothing
				Case 21 : dt = IT.PrHhaTitle
				Case 22 : dt = IT.PrTotalTitle
				Case 23 : dt = IT.PrUsrName
				Case 24 : dt = IT.PPsize
				Case 25 : dt = IT.PrBaseX
				Case 26 : dt = IT.PrBaseY
				Case 27 : dt = IT.TotalPPsize
				Case 28 : dt = IT.PrTotalBaseX
				Case 29 : dt = IT.PrTotalBaseY
				Case 30 : dt = IT.PrinterName
				Case 31 : dt = IT.PrSheet
				Case 32, 33, 34, 35, 36, 37, 38, 39, 40 : dt = Nothing
				Case 41 : dt = CStr(IT.ItemWdspF)
				Case 42 : dt = CStr(IT.TaxRatio)
				Case 43 : dt = CStr(IT.OnePtHelpF)
				Case 44 : dt = IT.BackUpPath
				Case 45 : dt = IT.MxItSelF
				Case 46 : dt = IT.TbLearnF
				Case 47 : dt = Nothing  ' 使用なし
				Case 48 : dt = IT.FkeySelF
				Case 49 : dt = IT.TaxCalcType

				Case 50 : dt = Nothing  ' 使用なし
				Case 51 : dt = IT.AccLinkF

				Case 52, 53, 54, 55, 56, 57, 58, 59, 60
					dt = Nothing
				Case 61 : dt = CStr(IT.IoItWidthInitF)
				Case 62 : dt = ""
					For i = 0 To IoItemQ
						' Each width takes four digits, e.g. 85 becomes "0085", so the 12 widths
						' give a 48-character record. A value outside 0 to 9999 would take more
						' characters and shift every later width when read back.
						dt = dt & Format(IT.IoItWidth(i), "0000")
					Next
				Case 63 : dt = CStr(IT.MxItWidthInitF)
				Case 64 : dt = ""
					For j As Integer = 0 To 1
						For i = 0 To 100
							' Row j=0 fills characters 1–404 and row j=1 fills characters 405–808,
							' matching the offsets that InitReadSet uses.
							dt = dt & Format(IT.MxItWidth(j, i), "0000")
						Next
					Next
				Case 65, 66, 67, 68, 69, 70, 71, 72, 73, 74, _
				   75, 76, 77, 78, 79, 80, 81, 82, 83, 84, _
				   85, 86, 87, 88, 89, 90
					dt = Nothing
				Case 91, 92, 93, 94, 95, 96, 97, 98, 99, 100, _
					   101, 102, 103, 104, 105, 106, 107, 108, 109, 110
					' Records 91–110 map to PrHhaTitleAcc(0–19), each passed through LeftAsc with
					' 24.
					dt = LeftAsc(IT.PrHhaTitleAcc(nm - 91), 24)
				Case 111, 112, 113, 114, 115, 116, 117, 118, 119, 120, _
					   121, 122, 123, 124, 125, 126, 127, 128, 129, 130
					' nm − 91 − 20 equals nm − 111, so record 111 is PrTotalTitleAcc(0) and record
					' 130 is index 19.
					dt = LeftAsc(IT.PrTotalTitleAcc(nm - 91 - MaxAccQIni), 24)
				Case 131, 132, 133, 134, 135, 136, 137, 138, 139, 140, _
					  141, 142, 143, 144, 145, 146, 147, 148, 149, 150
					dt = Nothing
				'Fromの位置
				Case 151 To 170 : dt = IT.FormPosX(nm - 151)
				' Each form-geometry block covers 20 records, from record 151 for FormPosX(0) to
				' record 230 for FormHeight(19).
				Case 171 To 190 : dt = IT.FormPosY(nm - 171)
				Case 191 To 210 : dt = IT.FormWidth(nm - 191)
				Case 211 To 230 : dt = IT.FormHeight(nm - 211)
				Case Else
					' Record 231 is the first number with no case, and reaching it ends
					' InitWrite's loop.
					Errflg = True
			End Select

			InitWriteSet = Errflg

		Catch ex As Exception
			Dim msg As String
			msg = "初期設定ファイル書き込み処理中のエラーです。(No." & Format(nm) & ")" & vbNewLine & _
			  "(" & ex.Message & ")"
			MsgBox(msg)
			InitWriteSet = True

		End Try

	End Function

	'----------------------------------------------------
	'環境設定設定定義 データセット
	Private Sub InitReadSet(ByRef IT As InitStrct, _
	   ByVal nm As Short, ByVal dt As String)

		Try

			Dim i As Integer, j As Integer

			' Fills one field of IT from record nm. The body is wrapped in a Try with an empty
			' Catch, so a record that cannot be converted or indexed leaves that field as it was
			' and reading continues. This includes the case where the arrays were never allocated
			' by Initialize.
			Select Case nm
				Case 1 : IT.nam = dt
				Case 2 : IT.KeyType = Val(dt)
				Case 3 : IT.Wstat = Val(dt)
				' The colon ends the empty Case 4 and starts Case 5, so record 4 is ignored and
				' only record 5 sets WstatTotal.
				Case 4 : Case 5 : IT.WstatTotal = Val(dt)
				Case 6 : IT.WstatDiary = Val(dt)
				Case 7, 8, 9, 10
				Case 11 : IT.FstMonthQ = Val(dt)
				Case 12 : IT.MaxOnDataQ = Val(dt)
				Case 13 : IT.IoDspLinQ = Val(dt)
				Case 14 : IT.TermEndDay = Val(dt)
				Case 15 : IT.IoDspSize = Val(dt)
				Case 16 : IT.FormColorType = Val(dt)
				Case 17 : IT.FormBgImageF = Val(dt)
				Case 18 : IT.FormBgImageFile = dt
				Case 19 : IT.BtnBackOffF = Val(dt)

				Case 20
				Case 21 : IT.PrHhaTitle = dt
				Case 22 : IT.PrTotalTitle = dt
				Case 23 : IT.PrUsrName = dt
				Case 24 : IT.PPsize = Val(dt)
				Case 25 : IT.PrBaseX = Val(dt)
				Case 26 : IT.PrBaseY = Val(dt)
				Case 27 : IT.TotalPPsize = Val(dt)
				Case 28 : IT.PrTotalBaseX = Val(dt)
				Case 29 : IT.PrTotalBaseY = Val(dt)
				Case 30 : IT.PrinterName = dt
				Case 31 : IT.PrSheet = Val(dt)
				Case 32, 33, 34, 35, 36, 37, 38, 39, 40
				Case 41 : IT.ItemWdspF = Val(dt)
				Case 42 : IT.TaxRatio = Val(dt)
				Case 43 : IT.OnePtHelpF = Val(dt)

				Case 44 : IT.BackUpPath = dt

				Case 45 : IT.MxItSelF = Val(dt)
				Case 46 : IT.TbLearnF = Val(dt)

				Case 47 : dt = Nothing ' 使用なし
				Case 48 : IT.FkeySelF = Val(dt)
				Case 49 : IT.TaxCalcType = Val(dt)

				Case 50 ' 使用なし
				Case 51 : IT.AccLinkF = Val(dt)

				Case 52, 53, 54, 55, 56, 57, 58, 59, 60
				Case 61 : IT.IoItWidthInitF = Val(dt)
				Case 62
					For i = 0 To IoItemQ
						' Mid past the end of a short record returns an empty string, which Val
						' turns into 0, so missing widths read as 0.
						IT.IoItWidth(i) = Val(Mid(dt, i * 4 + 1, 4))
					Next
				Case 63 : IT.MxItWidthInitF = Val(dt)
				Case 64
					For j = 0 To 1
						For i = 0 To 100
							' Start = i*4 + 1 + j*404; e.g. j=1, i=2 reads characters 413–416.
							IT.MxItWidth(j, i) = Val(Mid(dt, i * 4 + 1 + j * 4 * 101, 4))
						Next
					Next
				Case 65, 66, 67, 68, 69, 70, 71, 72, 73, 74, _
				   75, 76, 77, 78, 79, 80, 81, 82, 83, 84, _
				   85, 86, 87, 88, 89, 90
				Case 91, 92, 93, 94, 95, 96, 97, 98, 99, 100, _
					   101, 102, 103, 104, 105, 106, 107, 108, 109, 110
					IT.PrHhaTitleAcc(nm - 91) = dt
				Case 111, 112, 113, 114, 115, 116, 117, 118, 119, 120, _
					   121, 122, 123, 124, 125, 126, 127, 128, 129, 130
					IT.PrTotalTitleAcc(nm - 91 - MaxAccQIni) = dt
				Case 131, 132, 133, 134, 135, 136, 137, 138, 139, 140, _
					   141, 142, 143, 144, 145, 146, 147, 148, 149, 150 'Fromの位置

				Case 151 To 170 : IT.FormPosX(nm - 151) = Val(dt)
				Case 171 To 190 : IT.FormPosY(nm - 171) = Val(dt)
				Case 191 To 210 : IT.FormWidth(nm - 191) = Val(dt)
				Case 211 To 230 : IT.FormHeight(nm - 211) = Val(dt)

			End Select
		Catch ex As Exception


		End Try

	End Sub

	'----------------------------------------------------
	'データ定義
	Private Sub InitDefine2(ByRef InitFile As String, _
	   ByRef IT As InitStrct, ByRef dt() As String)
		' Builds the dialog rows in display order. Each block takes the next row index, sets the
		' caption, the current value in dt, the tooltip and the min/max, and stores the index in
		' the matching *Nm field. With the 18 rows below, DataQ is 18, DspLinQ is 12, and MxInit2
		' makes two pages (rows 0–11 and 12–17).
		Dim ItemNumMax As Short = 12 '行あたりの最大項目数
		Dim IndexWk As Integer    ' 設定データ数
		'＊アプリケーション名と違うaccess名をマスターにDB名を定義する
		MX.FileName = InitFile
		MX.DataName = "オプション設定"
		MX.ItemQ = 1
		MX.MainKey = 0 'アカウント名称
		MX.SortF = 0
		MX.DelChr = ""

		ReDim MX.ItSpc(MX.ItemQ)
		ReDim MX.ItName(MX.ItemQ)
		' Row tables are sized 0 to 40, so at most 41 rows fit in ItCheck, LineName, ToolTip and
		' dt.
		ReDim MX.ItCheck(40, 1)
		ReDim MX.ItKflg(MX.ItemQ)
		ReDim MX.LineName(40)
		ReDim MX.ToolTip(40)
		ReDim dt(40)

		'項目設定ここから
		Dim PrmQMin, PrmQMax As String '項目ごとの最小、最大人数

		' IndexWk starts at -1 and is incremented before each row. The first row is therefore 0,
		' and after the final increment IndexWk equals the row count.
		IndexWk = -1

		IndexWk = IndexWk + 1

		MX.LineName(IndexWk) = "文字やボタンのサイズ (特小～特大)" '配列ではないフィールドのためー１
		dt(IndexWk) = Format(IT.IoDspSize, "")
		MX.ToolTip(IndexWk) = "文字やボタンのサイズを変更します"
		MX.ItCheck(IndexWk, 0) = "-2" '特小 ＝-2
		MX.ItCheck(IndexWk, 1) = "2" '特大 = 2
		MX.IoDspSizeNm = IndexWk  'タイプ

		IndexWk = IndexWk + 1

		MX.LineName(IndexWk) = "フォームの基本色" '配列ではないフィールドのためー１
		dt(IndexWk) = Format(IT.FormColorType, "")
		MX.ToolTip(IndexWk) = "フォーム全体の色を変更します"
		MX.ItCheck(IndexWk, 0) = "0"
		MX.ItCheck(IndexWk, 1) = "6"
		MX.FormColorTypeNm = IndexWk  'タイプ

		IndexWk = IndexWk + 1

		MX.LineName(IndexWk) = "フォームの背景画像を表示する" '配列ではないフィールドのためー１
		dt(IndexWk) = Format(IT.FormBgImageF, "")
		MX.ToolTip(IndexWk) = "フォームの背景に任意の画像を表示します"
		MX.ItCheck(IndexWk, 0) = "0"
		MX.ItCheck(IndexWk, 1) = "1"
		MX.FormBgImageFNm = IndexWk  'タイプ

		IndexWk = IndexWk + 1

		MX.LineName(IndexWk) = "フォームの背景画像の指定" '配列ではないフィールドのためー１
		dt(IndexWk) = IT.FormBgImageFile
		MX.ToolTip(IndexWk) = "フォームの背景に表示する画像を指定します"
		MX.ItCheck(IndexWk, 0) = ""
		MX.ItCheck(IndexWk, 1) = ""
		MX.FormBgImageFileNm = IndexWk  'タイプ

		IndexWk = IndexWk + 1

		MX.LineName(IndexWk) = "メイン画面のボタン背景色を透明にする" '配列ではないフィールドのためー１
		dt(IndexWk) = Format(IT.BtnBackOffF, "")
		MX.ToolTip(IndexWk) = "メイン画面のボタンの背景色を透明にします"
		MX.ItCheck(IndexWk, 0) = "0"
		MX.ItCheck(IndexWk, 1) = "1"
		MX.BtnBackOffFNm = IndexWk  'タイプ

		IndexWk = IndexWk + 1

		MX.LineName(IndexWk) = "ワンポイントヘルプ表示のタイプ" '配列ではないフィールドのためー１
		dt(IndexWk) = Format(IT.OnePtHelpF, "")
		MX.ToolTip(IndexWk) = "ワンポイントヘルプの表示タイプを選択します"
		MX.ItCheck(IndexWk, 0) = "0"
		MX.ItCheck(IndexWk, 1) = "1"
		MX.OnePtHelpFNm = IndexWk  'タイプ

		IndexWk = IndexWk + 1

		MX.LineName(IndexWk) = "メイン画面の各横巾の初期化" '配列ではないフィールドのためー１
		dt(IndexWk) = Format(IT.IoItWidthInitF, "")
		MX.ToolTip(IndexWk) = "メイン画面の各横巾を変更した場合、初期状態に戻します"
		MX.ItCheck(IndexWk, 0) = "0"
		MX.ItCheck(IndexWk, 1) = "1"
		MX.IoItWidthInitFNm = IndexWk  'タイプ

		IndexWk = IndexWk + 1

		MX.LineName(IndexWk) = "マトリクス選択画面の各横巾の初期化" '配列ではないフィールドのためー１
		dt(IndexWk) = Format(IT.MxItWidthInitF, "")
		MX.ToolTip(IndexWk) = "マトリクス選択画面の各横巾を変更した場合、初期状態に戻します"
		MX.ItCheck(IndexWk, 0) = "0"
		MX.ItCheck(IndexWk, 1) = "1"
		MX.MxItWidthInitFNm = IndexWk  'タイプ

		IndexWk = IndexWk + 1

		MX.LineName(IndexWk) = "ボタン選択にＦ(ﾌｧﾝｸｼｮﾝ)キーを使用する" '配列ではないフィールドのためー１
		dt(IndexWk) = Format(IT.FkeySelF, "")
		MX.ToolTip(IndexWk) = "Ｆ(ﾌｧﾝｸｼｮﾝ)キーでボタン選択を可能にします"
		MX.ItCheck(IndexWk, 0) = "0"
		MX.ItCheck(IndexWk, 1) = "1"
		MX.FkeySelFNm = IndexWk  'キーセレクト入力フラグ

		IndexWk = IndexWk + 1

		MX.LineName(IndexWk) = "入出金[項目]選択Boxの２Box表示" '配列ではないフィールドのためー１
		dt(IndexWk) = Format(IT.ItemWdspF, "")
		MX.ToolTip(IndexWk) = "入出金[項目]選択Boxを[入金][出金]の２Box表示します"
		MX.ItCheck(IndexWk, 0) = "0"
		MX.ItCheck(IndexWk, 1) = "1"
		MX.ItemWdspFNm = IndexWk  '入出金項目選択BOX２ボックス表示フラグ

		IndexWk = IndexWk + 1

		MX.LineName(IndexWk) = "入出金登録時 マトリクス選択入力" '配列ではないフィールドのためー１
		dt(IndexWk) = Format(IT.MxItSelF, "")
		MX.ToolTip(IndexWk) = "入出金登録時に マトリクス選択入力を可能にします"
		MX.ItCheck(IndexWk, 0) = "0"
		MX.ItCheck(IndexWk, 1) = "1"
		MX.MxItSelFNm = IndexWk  'キーセレクト入力フラグIOボタン選択

		IndexWk = IndexWk + 1

		MX.LineName(IndexWk) = "入出金登録時 データ選択の学習機能" '配列ではないフィールドのためー１
		dt(IndexWk) = Format(IT.TbLearnF, "")
		MX.ToolTip(IndexWk) = "入出金登録時に[選択Box]の学習機能を有効にします"
		MX.ItCheck(IndexWk, 0) = "0"
		MX.ItCheck(IndexWk, 1) = "1"
		MX.TbLearnFNm = IndexWk

		IndexWk = IndexWk + 1

		MX.LineName(IndexWk) = "各口座間の入出金連動処理" '配列ではないフィールドのためー１
		dt(IndexWk) = Format(IT.AccLinkF, "")
		MX.ToolTip(IndexWk) = "各口座間の入出金連動処理を有効にします"
		MX.ItCheck(IndexWk, 0) = "0"
		MX.ItCheck(IndexWk, 1) = "1"
		MX.AccLinkFNm = IndexWk

		IndexWk = IndexWk + 1
		MX.LineName(IndexWk) = "DOSﾀｲﾌﾟ キー入力方式選択 " '配列ではないフィールドのためー１
		dt(IndexWk) = Format(IT.KeyType, "")
		MX.ToolTip(IndexWk) = "上書きﾓｰﾄﾞ、[Enter]での項目移動を有効にします"
		MX.ItCheck(IndexWk, 0) = "0"
		MX.ItCheck(IndexWk, 1) = "1"
		MX.KeyTypeNm = IndexWk

		IndexWk = IndexWk + 1

		' The range 2 to ItemNumMax (12) matches the combo list of 2 to 12 months, and the bounds
		' are also built into the caption text.
		PrmQMin = Format(2S, "") : PrmQMax = Format(ItemNumMax, "")
		MX.ItCheck(IndexWk, 0) = PrmQMin
		MX.ItCheck(IndexWk, 1) = PrmQMax
		MX.LineName(IndexWk) = "家計簿データの１ﾌﾞﾛｯｸあたり読込み月数 " & _
		  "(" & PrmQMin & "～" & PrmQMax & ")"
		dt(IndexWk) = Format(IT.FstMonthQ, "")
		MX.ToolTip(IndexWk) = "１度に読み込むデータの月数を選択します"
		MX.FstMonthQNm = IndexWk

		IndexWk = IndexWk + 1

		' The maximum's text "1500" has four characters, which gives this row a four-digit mask in
		' MxInit2; the TaxRatio maximum "30" gives two.
		PrmQMin = Format(100S, "") : PrmQMax = Format(1500S, "")
		MX.ItCheck(IndexWk, 0) = PrmQMin
		MX.ItCheck(IndexWk, 1) = PrmQMax
		MX.LineName(IndexWk) = "１ﾌﾞﾛｯｸあたりの最大入力可能数 " & _
		  "(" & PrmQMin & "～" & PrmQMax & ")"
		dt(IndexWk) = Format(IT.MaxOnDataQ, "")
		MX.ToolTip(IndexWk) = "１度の読み込みで画面入力できる最大のデータ数を入力します"
		MX.MaxOnDataQNm = IndexWk

		IndexWk = IndexWk + 1

		MX.ItCheck(IndexWk, 0) = "0"
		MX.ItCheck(IndexWk, 1) = "30"
		MX.LineName(IndexWk) = "消費税の税率設定 　( ％ )"
		dt(IndexWk) = Format(IT.TaxRatio, "")
		MX.ToolTip(IndexWk) = "消費税の税率を入力します"
		MX.TaxRatioNm = IndexWk

		IndexWk = IndexWk + 1

		MX.ItCheck(IndexWk, 0) = "0"
		MX.ItCheck(IndexWk, 1) = "2"
		MX.LineName(IndexWk) = "消費税の端数計算タイプ"
		dt(IndexWk) = Format(IT.TaxCalcType, "")
		MX.ToolTip(IndexWk) = "消費税の端数の計算方法を選択します"
		MX.TaxCalcTypeNm = IndexWk

		IndexWk = IndexWk + 1

		MX.DataQ = IndexWk
		MX.MaxDataQ = MX.DataQ
		' Rows per page are capped at 12 and never exceed the row count.
		MX.DspLinQ = IsMin(ItemNumMax, MX.DataQ)

		'項目設定ここまで

	End Sub

	'----------------------------------------------------
	Private Sub InitSet(ByRef IT As InitStrct, ByRef dt() As String)

		' Copies only the 18 dialog rows back into IT, converting text with Val. The printer,
		' window, width and account fields keep their read or default values.
		IT.FstMonthQ = Val(dt(MX.FstMonthQNm))
		IT.MaxOnDataQ = Val(dt(MX.MaxOnDataQNm))

		IT.IoDspSize = Val(dt(MX.IoDspSizeNm))

		IT.IoItWidthInitF = Val(dt(MX.IoItWidthInitFNm))
		IT.MxItWidthInitF = Val(dt(MX.MxItWidthInitFNm))

		IT.FormColorType = Val(dt(MX.FormColorTypeNm))
		IT.FormBgImageF = Val(dt(MX.FormBgImageFNm))
		IT.FormBgImageFile = dt(MX.FormBgImageFileNm)

		IT.BtnBackOffF = Val(dt(MX.BtnBackOffFNm))

		IT.OnePtHelpF = Val(dt(MX.OnePtHelpFNm))

		IT.FkeySelF = Val(dt(MX.FkeySelFNm))

		IT.TaxRatio = Val(dt(MX.TaxRatioNm))
		IT.TaxCalcType = Val(dt(MX.TaxCalcTypeNm))

		IT.ItemWdspF = Val(dt(MX.ItemWdspFNm))

		IT.MxItSelF = Val(dt(MX.MxItSelFNm))

		IT.TbLearnF = Val(dt(MX.TbLearnFNm))

		IT.AccLinkF = Val(dt(MX.AccLinkFNm))

		IT.KeyType = Val(dt(MX.KeyTypeNm))

	End Sub

	'----------------------------------------------------
	Public Sub InitDefault(ByRef IT As InitStrct)

		' Used when the file has no records. It sets the dialog fields and the print defaults, but
		' leaves PrinterName, nam, IoDspLinQ, the width arrays and the form-geometry arrays
		' untouched. The account-title loop needs IT.Initialize to have been called.
		IT.Wstat = 0
		IT.WstatTotal = 0
		IT.WstatDiary = 0

		IT.FstMonthQ = 6 '６ヶ月分をデフォルト
		IT.MaxOnDataQ = 500
		IT.IoDspSize = 0
		IT.IoItWidthInitF = 0
		IT.MxItWidthInitF = 0
		IT.TermEndDay = 31
		IT.TaxRatio = 5
		IT.TaxCalcType = 0     '０：切り捨て
		IT.ItemWdspF = 1       '項目選択をWBox表示'管理情報
		IT.MxItSelF = 1        'マトリックス選択入力を可能
		IT.BackUpPath = ""
		IT.TbLearnF = 0
		IT.IoDspSize = 0      '標準  0 特小(-2) 小(-1) 中 (0) 大 (1) 特大 (2)
		IT.FormColorType = 0
		IT.FormBgImageF = 1
		IT.FormBgImageFile = DfltBgImageFile
		IT.BtnBackOffF = 1
		IT.OnePtHelpF = 1     '常にサブフォームあり
		IT.FkeySelF = 0        '項目移動にキー入力を可能にする
		IT.KeyType = 0        'DOSﾀｲﾌﾟ キー入力方式選択 (0:なし 1:あり)

		IT.PrHhaTitle = "家計簿"
		IT.PrTotalTitle = "家計簿(集計)"
		IT.PrUsrName = ""
		IT.PPsize = 9
		IT.PrBaseX = 4
		IT.PrBaseY = 2
		IT.TotalPPsize = 9
		IT.PrTotalBaseX = 5
		IT.PrTotalBaseY = 0
		IT.PrSheet = 1

		IT.AccLinkF = 1 '入出金連動処理 ＜＞０　on

		For i As Short = 1 To MaxAccQIni
			IT.PrHhaTitleAcc(i - 1) = ""
			IT.PrTotalTitleAcc(i - 1) = ""
		Next

	End Sub

	'----------------------------------------------------
	Public Sub ChangeIniTabPage(ByVal flag As Short)
		' Moves the selected tab by flag and wraps around. With 2 pages, +1 on the last page goes
		' to page 0, and -1 on page 0 goes to the last page.
		Dim wkPg As Short
		With frmINI.tabIni
			wkPg = .SelectedIndex
			wkPg = wkPg + flag
			Select Case wkPg
				Case Is > .TabCount - 1 : wkPg = 0
				Case Is < 0 : wkPg = .TabCount - 1
			End Select
			.SelectedIndex = wkPg
		End With

	End Sub

	'------------------------------------------------------------
	'     オプション設定画面の作成（タブページと行ごとのコントロール）
	Private Sub MxInit2()
		Dim i As Short, pg As Short
		Dim Fwidth As Integer, Fheigh As Integer
		Dim w As Integer, h As Integer
		Dim LblWidth As Integer      'ラベル列の幅
		Dim InLeft As Integer        '入力コントロールの左位置
		Dim LinPitch As Integer      '行の間隔
		Dim PgWidth As Integer, PgHeight As Integer
		Dim NowTop As Integer
		Dim ImgF As Image

		Dim Dtl As frmINI
		Dtl = frmINI

		' DspLinQ 行ごとに１ページ（18行なら２ページ）
		TabQ = (MX.DataQ + MX.DspLinQ - 1) \ MX.DspLinQ

		' tabIni is replaced with a new TabControl, and the per-row arrays are resized to DataQ.
		' Each index will hold only the one control type chosen below; the rest stay Nothing.
		With Dtl
			.Icon = MainIcon
			.tabIni = New TabControl
			ReDim .tpgIni(TabQ - 1)
			For pg = 0 To TabQ - 1
				.tpgIni(pg) = New TabPage
				.tpgIni(pg).Text = " ページ" & Format(pg + 1) & " "
			Next
			.tabIni.TabPages.AddRange(.tpgIni)
			.Controls.Add(.tabIni)

			ReDim .lblData(MX.DataQ - 1)
			ReDim .cboData(MX.DataQ - 1)
			ReDim .txtData(MX.DataQ - 1)
			ReDim .cmdData(MX.DataQ - 1)
			ReDim .ChkData(MX.DataQ - 1)
		End With
		ReDim cmdDataBfr(MX.DataQ - 1)

		' フォントを先に決めて、文字サイズから配置を計算する
		Call SetCtrlFont(MX.DataQ)
		' One full-width character's height and width are the unit for all spacing, and each row
		' takes two character heights.
		GetStringSize(Dtl, "漢", Font205.FontS.Name, Font205.FontS.Size, Fheigh, Fwidth)
		LinPitch = Fheigh * 2

		' ラベル列の幅 = ラベル付きの行で最長の項目名
		LblWidth = 0
		' Only rows with a separate label contribute to the label column. Check-box rows carry
		' their caption themselves and start at the left margin.
		For i = 0 To MX.DataQ - 1
			Select Case i
				Case MX.FstMonthQNm, MX.IoDspSizeNm, MX.FormColorTypeNm, _
				     MX.OnePtHelpFNm, MX.TaxCalcTypeNm, _
				     MX.MaxOnDataQNm, MX.TaxRatioNm, MX.FormBgImageFileNm
					GetStringSize(Dtl, MX.LineName(i), Font205.FontS.Name, Font205.FontS.Size, h, w)
					LblWidth = IsMax(LblWidth, w)
			End Select
		Next
		' Input controls start one character after the widest label, with one character of margin
		' on the left.
		InLeft = Fwidth + LblWidth + Fwidth

		PgWidth = 0
		For i = 0 To MX.DataQ - 1
			pg = i \ MX.DspLinQ
			' Row top = 0.8 character height + position within its page × LinPitch. For example,
			' with a 16-pixel character, CInt(12.8) = 13, so row 14 (page 14 \ 12 = 1, position 14
			' Mod 12 = 2) sits at 13 + 2×32 = 77. Labels go 3 pixels below that top, and the
			' browse button 1 pixel above it.
			NowTop = CInt(Fheigh * 0.8) + (i Mod MX.DspLinQ) * LinPitch

			Select Case i
				Case MX.FstMonthQNm, MX.IoDspSizeNm, MX.FormColorTypeNm, _
				     MX.OnePtHelpFNm, MX.TaxCalcTypeNm
					Dtl.lblData(i) = New Label
					Call MxInitSub(Dtl.lblData(i), i, NowTop + 3, Fwidth, Dtl.tpgIni(pg))

					Dtl.cboData(i) = New ComboBox
					Dtl.cboData(i).DropDownStyle = ComboBoxStyle.DropDownList
					Call MxInitSub(Dtl.cboData(i), i, NowTop, InLeft, Dtl.tpgIni(pg))
					Call SetIniCboBox(Dtl.cboData(i), i, Fwidth)
					' PgWidth tracks the rightmost control edge over all pages, so every page gets
					' the width of the widest row.
					PgWidth = IsMax(PgWidth, Dtl.cboData(i).Right)

				Case MX.MaxOnDataQNm, MX.TaxRatioNm
					Dtl.lblData(i) = New Label
					Call MxInitSub(Dtl.lblData(i), i, NowTop + 3, Fwidth, Dtl.tpgIni(pg))

					' 数字のみ（桁数は上限値の桁数）
					Dtl.txtData(i) = New MaskedTextBox
					' Mask width comes from the length of the maximum's text: "1500" gives "9999"
					' and "30" gives "99". The box is two characters wider than the mask.
					Dtl.txtData(i).Mask = New String("9"c, Len(MX.ItCheck(i, 1)))
					Dtl.txtData(i).PromptChar = " "c
					Call MxInitSub(Dtl.txtData(i), i, NowTop, InLeft, Dtl.tpgIni(pg))
					Dtl.txtData(i).Width = Fwidth * (Len(MX.ItCheck(i, 1)) + 2)
					PgWidth = IsMax(PgWidth, Dtl.txtData(i).Right)

				Case MX.FormBgImageFileNm
					Dtl.lblData(i) = New Label
					Call MxInitSub(Dtl.lblData(i), i, NowTop + 3, Fwidth, Dtl.tpgIni(pg))

					Dtl.cmdData(i) = New Button
					Call MxInitSub(Dtl.cmdData(i), i, NowTop - 1, InLeft, Dtl.tpgIni(pg))
					Dtl.cmdData(i).Text = "参照..."
					' The handler finds its row through Tag, set by MxInitSub.
					AddHandler Dtl.cmdData(i).Click, AddressOf cmdData_Click
					PgWidth = IsMax(PgWidth, Dtl.cmdData(i).Right)

				Case Else
					Dtl.ChkData(i) = New CheckBox
					Call MxInitSub(Dtl.ChkData(i), i, NowTop, Fwidth, Dtl.tpgIni(pg))
					PgWidth = IsMax(PgWidth, Dtl.ChkData(i).Right)
			End Select
		Next
		PgWidth = PgWidth + Fwidth
		' Page height = a top and bottom margin of 0.8 character height each, plus DspLinQ rows,
		' so a partly filled last page is as tall as a full one.
		PgHeight = CInt(Fheigh * 0.8) * 2 + MX.DspLinQ * LinPitch

		' Colors and the help layout come after all controls exist, since both walk the row
		' controls. The help frame's size is also needed for the placement below.
		Call SetCtrlColor(MX.DataQ)
		Call OnePtHelpSet(1)

		With Dtl
			.Text = MX.DataName
			' FirstCtrl points at the IoDspSize combo, which is row 0 on the first page.
			.FirstCtrl = .cboData(MX.IoDspSizeNm)

			With .lblMsg
				.Text = "各項目を設定して、[登録]ボタンを押してください。"
				.Top = Fheigh
				.Left = Fwidth
			End With

			With .tabIni
				.Left = Fwidth
				.Top = Dtl.lblMsg.Bottom + Fheigh \ 2
				' 見出しタブと枠の分を加える（ハンドル作成前は DisplayRectangle が見出しを含まない）
				.Width = PgWidth + 8
				.Height = PgHeight + IsMax(.ItemSize.Height, Fheigh + 8) + 8
			End With

			' 登録・中止ボタン
			If FkeySelF = 0 Then
				ImgF = My.Resources.Play2
			Else
				ImgF = My.Resources.F12
			End If
			Call SetWtopButton(.cmdOK, ImgF, "登録", FkeySelF, 0, 1)
			If FkeySelF = 0 Then
				ImgF = My.Resources.Close
			Else
				ImgF = My.Resources.ESC
			End If
			Call SetWtopButton(.cmdCancel, ImgF, "中止", FkeySelF, 0, 1)

			' The bottom row of buttons starts half a character height below the tab control.
			NowTop = .tabIni.Bottom + Fheigh \ 2

			' 説明ボタン（ヘルプ枠の中、またはフォーム上）は左下
			If BaseLib205.OnePtHelpF <> 0 Then
				.picHelpFrame.Top = NowTop
				.picHelpFrame.Left = .tabIni.Left
				w = .picHelpFrame.Right
				h = .picHelpFrame.Bottom
			Else
				.cmdHelp.Top = NowTop
				.cmdHelp.Left = .tabIni.Left
				w = .cmdHelp.Right
				h = .cmdHelp.Bottom
			End If

			' 登録・中止は右下（説明と重なるときは右へ）
			With .cmdOK
				.Width = mdlMain.BsBtnWidth
				.Height = mdlMain.BsBtnHeight
				.Top = NowTop
				' OK and Cancel are right-aligned under the tab control, unless that would overlap
				' the help area, whose right edge is w; in that case OK starts one character to
				' its right.
				.Left = IsMax(Dtl.tabIni.Right - .Width * 2 - 2, w + Fwidth)
			End With
			With .cmdCancel
				.Width = mdlMain.BsBtnWidth
				.Height = mdlMain.BsBtnHeight
				.Top = NowTop
				.Left = Dtl.cmdOK.Right + 2
			End With

			' The client area reaches the farther of the tab control and Cancel on the right, and
			' the lower of the help area and the buttons at the bottom, plus one character of
			' margin each.
			.ClientSize = New Size(IsMax(.tabIni.Right, .cmdCancel.Right) + Fwidth, _
			  IsMax(h, .cmdOK.Bottom) + Fheigh)
		End With

	End Sub
End Module
