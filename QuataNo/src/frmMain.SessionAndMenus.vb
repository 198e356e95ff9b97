' Runs the main window's session cycle: startup, user and account selection, grid data entry, and
' menu dispatch. Load calls MainLoop, which passes control through InitialPrcs, UserPrcs and a
' repeated AccPrcs before MenuLoop opens data entry with InDataStart. A file-menu pick sets
' MenuSel and calls WorkSelPrcs, which closes entry with InDataEnd, runs the chosen job, and then
' either reopens entry through MenuLoop(1) or re-enters MainLoop at a stage picked by the job.
' AccNm carries a pending account switch between these steps, and IT holds window and option
' settings that AllEndPrcs writes to the init file on exit.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports BaseLib205.Module1
Imports DataGrid205.DataGrid205
Partial Friend Class frmMain
	Inherits System.Windows.Forms.Form

    Public Sub SetFont(ByVal FT As BaseLib205.FontStrct)
		Font205 = FT
	End Sub
	Public Sub SetColor(ByVal CS As BaseLib205.ColorStrct)
        Color205 = CS
	End Sub
	
	''' <summary>
	''' Load runs the whole first session cycle synchronously. The static LoadF stops a second Load
	''' event from starting another one, and any error reports the procedure name and then exits,
	''' still saving the init information.
	''' </summary>
	Private Sub frmMain_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		'''''''''''''''''''''''''''''''''''''''''''''''''''''''
		'   主口座選択・メニュー（アクセス）のループ処理
		'''''''''''''''''''''''''''''''''''''''''''''''''''''''
		Static LoadF As Boolean
		
		On Error GoTo StPrcs
		If LoadF Then Exit Sub
		LoadF = True
		
		Me.KeyPreview = True
        Call MainLoop(0)

		Exit Sub
StPrcs: 
		Call ErrTrapPrcs("fM.Load")
		Call AllEndPrcs(0)
	End Sub
	''' <summary>
	''' flag picks the entry stage. 0 does full initialisation, then user selection, then account
	''' selection. 1 starts at user selection and is used after a restore. 2 goes straight to
	''' account selection and is used after an account switch or an option change. Negative results
	''' end the program; AccPrcs returning 1 repeats the account step.
	''' </summary>
	Private Sub MainLoop(ByVal flag As Short)
		'''''''''''''''''''''''''''''''''''''''''''''''''''''''
		'   主口座選択・メニュー（アクセス）のループ処理
		'''''''''''''''''''''''''''''''''''''''''''''''''''''''
		Dim stat As Short

		Try
			'初期定義・初期設定の実行
			If flag = 0 Then
				Call InitialControlSet(IT)

                If InitialPrcs(Me) < 0 Then
                    frmSplash.SplashOff()
                    ' Exit code 1 skips SaveFormInfo and InitWrite, so a failed startup leaves the
                    ' init file untouched.
                    Call AllEndPrcs(1)
                    Return
                End If

			End If

			'ユーザ選択処理
			If flag <= 1 Then
				If UserPrcs() < 0 Then
					frmSplash.SplashOff()
					If flag = 0 Then
						Call AllEndPrcs(1)
					Else
						Call AllEndPrcs(0)
					End If
					Exit Sub
				End If
			End If
			' Runs for every flag value, so control settings are reapplied after a user change as
			' well as at startup.
			Call InitialControlSet(IT)

			If flag = 0 Then Call FormInit(True, False)

            Do
                stat = AccPrcs(Me)
                If stat < 0 Then
                    frmSplash.SplashOff()
                    Call AllEndPrcs(0)
                    Exit Sub
                End If
            Loop While (stat = 1)

			Call MenuLoop(0)

        Catch ex As Exception
			Call ErrTrapPrcs("StPrcs:" & Err.Description)
			Call AllEndPrcs(0)
		End Try

	End Sub
    ''' <summary>
    ''' InitFlag true rebuilds the title, adding the user name only when PsnName is not empty, and
    ''' runs FormSet(0). False only re-shows the form and re-enables the grid after WorkSelPrcs
    ''' disabled it.
    ''' </summary>
    Public Sub MainFormOn(ByVal InitFlag As Boolean)
        '----------------------------------------------
        '   メイン　フォーム　オン
        '----------------------------------------------
        With Me
            If InitFlag Then
                .Text = "ひとりで家計簿v " & Version
                If (PsnName <> "") Then .Text = .Text & " ( " & PsnName & " ) "
                .FormSet(0)
            End If
            .Show()
            If (.WindowState = Windows.Forms.FormWindowState.Maximized) Then
                ' A maximised window raises no Resize when shown, so the layout is sized here
                ' instead.
                Call ResizeSet(2)
            End If
            .Dgrid.Enabled = True
            ' Lets the Show and layout messages be processed before data entry starts.
            Application.DoEvents()
        End With
    End Sub
	''' <summary>
	''' flag 0 is the first entry after MainLoop. It restores the saved window state, rebuilds the
	''' menu bar and shows the form. Any other flag only re-shows the form if the grid is still
	''' disabled. Both paths then open data entry, and a negative InDataStart ends the program
	''' unless an account switch is pending.
	''' </summary>
	Public Sub MenuLoop( ByVal flag As Short)
		'----------------------------------------------------------------------
		'	入力データのチェック　＆　メニュー記入処理（手入力まで含む）
		'----------------------------------------------------------------------
		Dim wstat As Short

		With Me
			'''初期設定
			If flag = 0 Then
				' The form stays hidden while WindowState is set, which also makes frmMain_Resize
				' return early during this step.
				.Visible = False 'リサイズが遅い問題 2007.11.07
				' Only Maximized is restored; a saved Minimized state comes back as Normal, so the
				' window never reopens minimised.
				If IT.Wstat = System.Windows.Forms.FormWindowState.Maximized Then
					.WindowState = System.Windows.Forms.FormWindowState.Maximized
				Else
					.WindowState = System.Windows.Forms.FormWindowState.Normal
				End If
				Me.GridInitFlag = False

				'入出力データ管理定義の再初期設定
				Call InDtFormSet(IT.MaxOnDataQ)

				'MENUの初期設定
				Call MenuInit()

				Call MainFormOn(True)

                frmSplash.SplashOff()

			ElseIf Not .Dgrid.Enabled Then 
				Call MainFormOn(False)
			End If

			'会計処理データの記入
			Me.GridInitFlag = True
			wstat = InDataStart(HhaInf)
			If wstat < 0 Then
				'口座切替ならば会計処理メニュー表示
				If AccNm Then
					' AccNm is cleared before MainLoop(2), so the next account selection starts
					' without a pending switch.
					AccNm = 0
                    Call MainLoop(2)			'会計処理・メニュー
				Else
					Call AllEndPrcs(0)
				End If
				Exit Sub
			End If

		End With
	End Sub
	''' <summary>
	''' Runs after a file-menu choice set MenuSel. Data entry is ended first, and then the job for
	''' MenuSel runs. Jobs that change the user, the account or the options re-enter MainLoop and
	''' return at once. Every other job, including a failed one, re-enables the buttons, clears
	''' MenuSel and goes back to data entry through MenuLoop(1).
	''' </summary>
	Private Sub WorkSelPrcs()
		'''''''''''''''''''''''''''''''''''''''''''''''''''''''
		'   作業選択メニューによるプログラム分岐
		'''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '-------------------バックアップ--------------------------
        Dim BackUpNo As Short
        Dim FileNm As String
        Dim BackUpDataQ As Short
        '---------------------------------------------------------
		Dim wstat As Short
		Dim tblNow(10) As Short
		Dim AccLinkBfr As Boolean

		FileNm = ""

		With Me
			' Window geometry is captured only in the Normal state, so a maximised window does not
			' overwrite the restore size.
			If .WindowState = Windows.Forms.FormWindowState.Normal Then
				IT.FormPosX(0) = .Left
				IT.FormPosY(0) = .Top
				IT.FormWidth(0) = .Width
				IT.FormHeight(0) = .Height
			End If
		End With

		'入出金データ入力終了処理
		wstat = InDataEnd(HhaInf)
		If wstat < 0 Then
			'口座切替ならば会計処理メニュー表示
			If AccNm Then
				AccNm = 0
                Call MainLoop(2)			'会計処理・メニュー
			Else
				Call AllEndPrcs(0)
			End If
			Exit Sub
		End If

		With Me
			' The grid stays disabled while a job runs; MenuLoop(1) re-enables it through
			' MainFormOn(False).
			.Dgrid.Enabled = False

			Select Case .MenuSel

				Case 2000 '終了
					Call AllEndPrcs(0)
					Exit Sub

				Case 1200 '会計データ保管
					' BackUpDataQ 1 means save and 2 means restore. The same selection dialog and
					' copy routine serve both directions.
					BackUpDataQ = 1
					wstat = SelectCopyData(BackUpDataQ, BackUpNo, FileNm)
					If wstat = 0 Then
						wstat = AllFileCopy(BackUpDataQ, BackUpNo, FileNm, PsnName)
					End If

				Case 1300 '会計データ復帰
					BackUpDataQ = 2
					wstat = SelectCopyData(BackUpDataQ, BackUpNo, FileNm)
					If wstat = 0 Then
						wstat = AllFileCopy(BackUpDataQ, BackUpNo, FileNm, PsnName)
						If wstat = 0 Then
							' After a successful restore the session restarts at user selection,
							' because the restored files can hold other users and accounts.
							Call MainLoop(1)			'会計処理･メニュー位置補正
							Exit Sub
						End If
					End If

				Case 1400 '開始年月の変更
					wstat = InDtRestart(HhaInf)
					If wstat Then
						Call AllEndPrcs(0)
						Exit Sub
					End If

				Case 1500 'ｽｸﾞﾙｰﾌﾟ会計処理の変換
					wstat = ConvToV5()
					If wstat = 0 Then
						' When ConvToV5 returns 0 the whole startup runs again, as on first load.
						Call MainLoop(0)			'初期処理へ移行
						Exit Sub
					End If

				Case 1700 '帳票印刷

					Call PrintMainData(.MenuSel)

				Case 1900 '口座の選択
					' tblNow(0) keeps the account's LastNm from before the dialog, so the file is
					' written only when the selection really changed it.
					tblNow(0) = AccInf.LastNm
					wstat = AccNameSel(AccInf)
					' A negative result or the same account counts as no switch, and the job falls
					' through to the shared return to data entry.
					If (wstat >= 0) And (wstat <> AccNm) Then
						AccNm = wstat
						If (AccNm <> 0) And (AccInf.LastNm <> tblNow(0)) Then
							'AccInfのLastNm（後半・前半）の保存
							Call AccWrite(AccFile, AccInf)
						End If
						Call MainLoop(2)			'会計処理・メニュー
						Exit Sub
					End If

				Case 3100 '集計の表示
					' Totals are shown only when AllDataQ is more than 1.
					If HhaInf.AllDataQ > 1 Then
						Call DspTotal()
					End If

				Case 3200 '日記のタイトル表示
					cmdDiary.PerformClick()

				Case 4100 '項目・内訳・店名登録
					Call TblRgst(ItemRegQ, ItemId, ItemDt)

				Case 4200 '予算表の登録
					wstat = BgtRgst(ItemRegQ, ItemId, ItemDt)

				Case 4300 'ユーザー名の登録
					wstat = PsnRegModeSel(PsnInf)
					If wstat > 0 Then
						Call PsnInfRgst(PsnInfFile, PsnInf, wstat)
					End If

				Case 4400 '口座名の登録

					Call AccRgst(AccFile, AccInf)

					' The item-to-account table is checked only when the link goes from off to on.
					' If the check fails, both IT.AccLinkF and AccLinkOnFlag are set back to off.
					AccLinkBfr = AccLinkOnFlag
					AccLinkOnFlag = GetAccLinkOn()
					If Not AccLinkBfr And AccLinkOnFlag Then
						wstat = CheckTableItemAcc(Me, ItemRegQ, ItemId, ItemDt)
						If wstat < 0 Then
							IT.AccLinkF = 0
							AccLinkOnFlag = False
						End If
					End If

				Case 4600 'オプション設定
					Call SaveFormInfo()

					wstat = InitWrite(InitFile, IT)

					' tblNow(0..6) keeps the option values from before InitRgst, so later steps
					' can react only to the options that changed.
					tblNow(0) = IT.FstMonthQ
					tblNow(1) = IT.MaxOnDataQ
					tblNow(2) = IT.IoDspSize
					tblNow(3) = IT.FormColorType
					tblNow(4) = IT.OnePtHelpF
					tblNow(5) = IT.FkeySelF
					tblNow(6) = IT.BtnBackOffF

					wstat = InitRgst(InitFile, IT)
					'【コントロール変数にオプションの初期情報をコピー】
                    Call ITset()

					'ACC状態一致チェック
					AccLinkBfr = AccLinkOnFlag
					AccLinkOnFlag = GetAccLinkOn()
					If Not AccLinkBfr And AccLinkOnFlag Then
						wstat = CheckTableItemAcc(Me, ItemRegQ, ItemId, ItemDt)
						If wstat < 0 Then
							IT.AccLinkF = 0
							AccLinkOnFlag = False
						End If
					End If

					'表示項目のステータスが大きい方を入出金データの表示項目の初期化
					If IT.IoDspSize <> tblNow(2) Then
						IT.IoItWidthInitF = 1
					End If

					'ステータスによって、フレーム・コントロールの色を変更
					Call InitialColorSet(IT)

					'ＦキーON・OFFを変更した場合には、
					'メニューリストに色を付けるので、画面をあらかじめ作成
					If IT.FkeySelF <> tblNow(5) Then
						Call FormInit(True, False)
					End If

					Call MainLoop(2)			'会計処理・メニュー
					Exit Sub

                Case 5100 '操作説明
					' FocusStat(0) runs before the help window opens and FocusStat(2) after it
					' closes, around the wait below.
					Call FocusStat(0)
					Call ShowHhelp(.Handle.ToInt32, HelpFile)
					If HelpNonFocusF = False Then					'0.non focusでhelp呼び出し時は抜ける
						' The loop pumps messages until frmMain_Activated clears HelpFocusOnFlag,
						' which happens when the main form becomes active again.
						Do While HelpFocusOnFlag = True				'１．HTML HelpのQuitが押されるのを待つ
							System.Windows.Forms.Application.DoEvents()
						Loop
					End If
					Call FocusStat(2)

                Case 5300 'バージョン表示
                    With frmSplash
                        .SplashOn("ひとりで家計簿v", "quatano", Version, "Copyright (C) 2000-2011　Example Soft", 1)
                    End With

			End Select

            Call ToolBtnOnOff(True, -1)
            Call MenuBtnOnOff(True, -1)

			.MenuSel = 0
		End With

		Call MenuLoop(1)			'会計処理・メニュー
	End Sub


	''' <summary>
	''' flag 0 saves the window state and writes the init file before exiting; 1 skips the save and
	''' is used when startup or user selection fails. Even if the save raises an error, the
	''' application still exits.
	''' </summary>
	Private Sub AllEndPrcs(Optional ByVal flag As Short = 0)
		'''''''''''''''''''''''''''''''''''''''''''''''''''''''
		'   全て終了処理
		'''''''''''''''''''''''''''''''''''''''''''''''''''''''
		Dim wstat As Short

		On Error GoTo ErrPrcs

		'エラー以外の場合は初期定義情報をセーブ
		If flag = 0 Then
			Call SaveFormInfo()
			'初期定義ファイル書き込み
			wstat = InitWrite(InitFile, IT)
		End If

		Beep()


		' Application.Exit raises FormClosing with a reason other than UserClosing, so the exit
		' question in frmMain_FormClosing is not asked again.
		System.Windows.Forms.Application.Exit()
		Exit Sub

ErrPrcs: 
		Call ErrTrapPrcs("AePrcs")
		System.Windows.Forms.Application.Exit()
	End Sub
	''' <summary>
	''' Position and size are copied into slot 0 of IT only in the Normal state, but the window
	''' state is always recorded. For example, closing while maximised keeps the earlier normal size
	''' and stores Maximized.
	''' </summary>
	Private Sub SaveFormInfo()

		With Me
			If .WindowState = Windows.Forms.FormWindowState.Normal Then
				IT.FormPosX(0) = .Left
				IT.FormPosY(0) = .Top
				IT.FormWidth(0) = .Width
				IT.FormHeight(0) = .Height
			End If
			IT.Wstat = .WindowState
		End With
	End Sub
	''' <summary>
	''' Returns 0 when exit may go on, and nonzero when the user declined. While the question is
	''' shown, all controls are locked except exit button 4.
	''' </summary>
	Private Function DinEndPrcs(ByVal flag As Integer) As Integer
		'''''''''''''''''''''''''''''''''''''''''''''''''''''''
		'終了処理
		'''''''''''''''''''''''''''''''''''''''''''''''''''''''

        Call FocusStat(1)

		'フォームのロック
		Me.Dgrid.Enabled = False
		Call ToolBtnOnOff(False, -1)
		Call MenuBtnOnOff(False, -1)

		Call MenuBtnOnOff(True, 4)		'終了だけは無条件に使用可能とする

		'終了処理の確認
        'フラグに応じて質問を設定 200703
		If PreSortF Then
			DinEndPrcs = frmMSG.MsgYesNo("日付順に並び替えてから終了します。" & vbCrLf & "よろしいですか？", "終了", Me, 0, 0, 0)
			If DinEndPrcs = 0 Then
				Call InDtSort2(Me.Dgrid, NowDtQ)
				InDtChngF = True
				PreSortF = False
			End If
		ElseIf flag Then
			DinEndPrcs = frmMSG.MsgYesNo("家計簿プログラムを終了します。" & vbCrLf & "よろしいですか？", "終了", Me, 0, 0, 0)
		Else
            ' With flag 0 and nothing to sort, no question is asked and exit goes ahead.
            DinEndPrcs = 0
		End If

		' On a declined exit, the controls locked above are unlocked again and focus is restored.
		If DinEndPrcs Then
			Me.Dgrid.Enabled = True
			Call ToolBtnOnOff(True, -1)
			Call MenuBtnOnOff(True, -1)
			Call FocusStat(2)
		End If

	End Function
	Private Sub ErrTrapPrcs(ByVal ErrPrcName As String)
		'''''''''''''''''''''''''''''''''''''''''''''''''''''''
		'   エラートラップ処理 
		'''''''''''''''''''''''''''''''''''''''''''''''''''''''
		MsgBox("予期せぬエラーが発生しました。プログラムを終了します。" & vbCrLf & "(" & ErrPrcName & ")", MsgBoxStyle.Exclamation)
	End Sub

	''' <summary>
	''' A user close (the title-bar button or Alt+F4) is always cancelled. On Yes it is sent to exit
	''' button 4, the same path as F12, so data is saved through the normal exit route. Any other
	''' close reason only closes the help window and lets closing go on.
	''' </summary>
	Private Sub frmMain_FormClosing(ByVal eventSender As System.Object, ByVal MainEventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
		'''''''''''''''''''''''''''''''''''''''''''''''''''''''
		'   フォーム終了時点の処理
		'''''''''''''''''''''''''''''''''''''''''''''''''''''''
		Dim Cancel As Boolean = MainEventArgs.Cancel
		Dim UnloadMode As System.Windows.Forms.CloseReason = MainEventArgs.CloseReason	

		If UnloadMode = System.Windows.Forms.CloseReason.UserClosing Then
			Cancel = True
            If MsgBox("プログラムを終了してもよろしいですか。", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "ひとりで家計簿v") = MsgBoxResult.Yes Then
                Call cmdMenu_Click(Me.cmdMenu(4), New System.EventArgs())
			End If
			MainEventArgs.Cancel = True
		Else
			Call CloseHhelp()
		End If

	End Sub

	''' <summary>
	''' Skipped while fResizeF is set, while the form is hidden or minimised. In the Normal state
	''' width and height are clamped to between 300 and MaxFormWidth or MaxFormHeight. For example,
	''' a width of 250 becomes 300; that assignment raises Resize again, and the second pass finds
	''' the width in range.
	''' </summary>
	Private Sub frmMain_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Resize
		'''''''''''''''''''''''''''''''''''''''''''''''''''''''
		'   リサイズ時の処理
		'''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'システムイベントの処理待ちができてない
        'フォームサイズ小さく設定して、表示 200703
        If fResizeF Then Exit Sub
		With Me
			If Not .Visible Or (.WindowState = Windows.Forms.FormWindowState.Minimized) Then Exit Sub
			If .WindowState = Windows.Forms.FormWindowState.Normal Then
                If .Width > MaxFormWidth Then .Width = MaxFormWidth
                If .Width < 300 Then .Width = 300

                If .Height > MaxFormHeight Then .Height = MaxFormHeight
                If .Height < 300 Then .Height = 300
			End If
			Call ResizeSet(2)			'フォームサイズ情報取得
		End With

	End Sub

    ''' <summary>
    ''' Coming back from help clears HelpFocusOnFlag, which ends the wait loop in the help job, and
    ''' returns early. Otherwise KeyPreview is switched back on.
    ''' </summary>
    Private Sub frmMain_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        ''ヘルプを使った後、親の画面に自動で戻る
        Me.BringToFront()  'Mainが一番前にならないとき対策
        If HelpFocusOnFlag = True Then
            HelpFocusOnFlag = False
            Exit Sub
        End If
        Me.KeyPreview = True


    End Sub

    ''' <summary>
    ''' KeyPreview lets the form see keys before the focused control. While help is shown, Alt+F4
    ''' only closes help. Otherwise, F2 to F12 are ignored when IT.FkeySelF is 0, while F1 always
    ''' opens help.
    ''' </summary>
    Private Sub frmMain_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
		'''''''''''''''''''''''''''''''''''''''''''''''''''''''
		'   ホットキー処理（各種ボタンへのホットキー設定）
		'''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim menuF As Short
        Dim KeyNum As Short
        Dim Alt As Boolean

        KeyNum = eventArgs.KeyCode

        Alt = eventArgs.Alt

        If (Alt = True) And (KeyNum = System.Windows.Forms.Keys.F4) Then	'AltF4
            If (HelpOnF = 0) Then
            Else
                eventArgs.Handled = True
                Call CloseHhelp()               'ヘルプ表示中はclose
                Exit Sub
            End If
        Else
            If IT.FkeySelF = 0 Then
                Select Case KeyNum
                    Case System.Windows.Forms.Keys.F2 To System.Windows.Forms.Keys.F12
                        Exit Sub
                End Select
            End If

            Select Case KeyNum
                Case System.Windows.Forms.Keys.F1        'ヘルプ
                    eventArgs.Handled = True
                    Call cmdSubHelp_Click(Me.cmdSubHelp, New System.EventArgs())
                Case System.Windows.Forms.Keys.F2 To System.Windows.Forms.Keys.F5 'メニュー
                    ' The F keys have consecutive codes, so F2 gives menuF 2 and button index 0,
                    ' and F5 gives menuF 5 and index 3.
                    menuF = KeyNum - (System.Windows.Forms.Keys.F1) + 1
                    eventArgs.Handled = True
                    Call cmdMenu_Click(Me.cmdMenu(menuF - 2), New System.EventArgs())
                ''20080307sub
                Case System.Windows.Forms.Keys.F9
                    eventArgs.Handled = True
                    Call cmdDiary_Click(Me.cmdDiary, New System.EventArgs())
                Case System.Windows.Forms.Keys.F10
                    eventArgs.Handled = True
                    Call cmdAccSel_Click(Me.cmdAccSel, New System.EventArgs())
                Case System.Windows.Forms.Keys.F11
                    eventArgs.Handled = True
                    Call cmdTool_Click(Me.cmdTool(1), New System.EventArgs())
                Case System.Windows.Forms.Keys.F12
                    eventArgs.Handled = True
                    ' F12 uses button 4, the same route as the confirmed window close in
                    ' frmMain_FormClosing.
                    Call cmdMenu_Click(Me.cmdMenu(4), New System.EventArgs())

                    '***文字・ＣＯＭＢＯ	「ヘルプ」
                Case System.Windows.Forms.Keys.Z
                    ' Z is only marked as handled; no action is run for it.
                    eventArgs.Handled = True
            End Select
        End If


    End Sub

	''' <summary>
	''' Builds five top menus and their submenus on each MenuLoop(0) and assigns the result to
	''' Me.Menu, replacing the previous menu bar. Each top item's Tag is its index. Items with the
	''' text "-" become separators but still take a Tag position.
	''' </summary>
	Private Sub MenuInit()
		'''''''''''''''''''''''''''''''''''''''''''''''''''''''
		'   メニューの初期設定
		'''''''''''''''''''''''''''''''''''''''''''''''''''''''
		MenuQ = 5
		Dim i As Integer
		Dim MainMnu As New System.Windows.Forms.MainMenu
		Dim MnuItem(MenuQ - 1) As System.Windows.Forms.MenuItem
		Dim MainNm As Integer
		Dim n As Integer
		Dim Scut() As System.Windows.Forms.Shortcut
		Dim Sname() As String
		Dim SubQ As Integer

		ReDim MenuName(MenuQ - 1)
		MenuName(0) = "ファイル(&F)"
		MenuName(1) = "編集(&E)"
		MenuName(2) = "表示(&V)"
		MenuName(3) = "登録(&R)"
		MenuName(4) = "ヘルプ(&H)"

		For i = 0 To MenuQ - 1
			MnuItem(i) = New System.Windows.Forms.MenuItem
			With MnuItem(i)
				.Text = MenuName(i)
				RemoveHandler .Click, AddressOf MenuAry_Click
				AddHandler .Click, AddressOf MenuAry_Click
				.Tag = i
			End With
			MainMnu.MenuItems.Add(MnuItem(i))
		Next

		'ファイル
		SubQ = 10
		' Both arrays have exactly SubQ entries, and n must end on SubQ-1. Scut entries that are
		' not set keep the default value 0, which is Shortcut.None, so only the first item gets
		' Ctrl+S.
		ReDim Sname(SubQ - 1)
		ReDim Scut(SubQ - 1)
		n = -1
		n = n + 1
		Sname(n) = "入出金データの強制保存(&S)"
		Scut(n) = System.Windows.Forms.Shortcut.CtrlS
		n = n + 1
		Sname(n) = "各データの保管(&A)"
		n = n + 1
		Sname(n) = "保管データの復帰(&N)"
		n = n + 1
		Sname(n) = "開始日付の変更(&R)"
		n = n + 1
		Sname(n) = "家計簿データのインポート(&I)"
		n = n + 1
		Sname(n) = "-"
		n = n + 1
		Sname(n) = "入出金データの印刷(&P)"
		n = n + 1
		Sname(n) = "-"
		n = n + 1
		Sname(n) = "口座の切替(&B)"
		n = n + 1
		Sname(n) = "終了(&X)"
		MainNm = 0
		Call SubMenuSet(SubQ, MainNm, MnuItem(MainNm), Sname, Scut)

		'編集
		SubQ = 10
		ReDim Sname(SubQ - 1)
		ReDim Scut(SubQ - 1)
		n = -1
		n = n + 1
		Sname(n) = "切り取り(&T)"
		n = n + 1
		Sname(n) = "コピー(&C)"
		n = n + 1
		Sname(n) = "貼り付け(&P)"
		n = n + 1
		Sname(n) = "-"
		n = n + 1
		Sname(n) = "入出金データを日付順に並び替え(&M)"
		n = n + 1
		Sname(n) = "入出金データの行削除(&D)"
		n = n + 1
		Sname(n) = "入出金データの１行挿入(&I)"
		n = n + 1
		Sname(n) = "入力位置を指定日付へ移動(&G)"
		n = n + 1
		Sname(n) = "-"
		n = n + 1
		Sname(n) = "入出金データの強制保存(&S)"
		MainNm = 1
		Call SubMenuSet(SubQ, MainNm, MnuItem(MainNm), Sname, Scut)

		'表示
		SubQ = 2
		ReDim Sname(SubQ - 1)
		ReDim Scut(SubQ - 1)
		n = -1
		n = n + 1
		Sname(n) = "集計の表示(&T)"
		n = n + 1
		Sname(n) = "日記の表示(&D)"
		MainNm = 2
		Call SubMenuSet(SubQ, MainNm, MnuItem(MainNm), Sname, Scut)

		'登録
		SubQ = 6
		ReDim Sname(SubQ - 1)
		ReDim Scut(SubQ - 1)
		n = -1
		n = n + 1
		Sname(n) = "項目名・内訳名・店名の登録(&R)"
		n = n + 1
		Sname(n) = "予算表の登録(&B)"
		n = n + 1
		Sname(n) = "ユーザ名の登録(&U)"
		n = n + 1
		Sname(n) = "口座名の登録(&A)"
		n = n + 1
		Sname(n) = "-"
		n = n + 1
		Sname(n) = "オプション設定(&O)"
		MainNm = 3
		Call SubMenuSet(SubQ, MainNm, MnuItem(MainNm), Sname, Scut)

		'ヘルプ
		SubQ = 3
		ReDim Sname(SubQ - 1)
		ReDim Scut(SubQ - 1)
		n = -1
		n = n + 1
		Sname(n) = "操作説明(&H)"
		n = n + 1
		Sname(n) = "-"
		n = n + 1
		Sname(n) = "バージョン表示(&A)"
		MainNm = 4
		Call SubMenuSet(SubQ, MainNm, MnuItem(MainNm), Sname, Scut)

		Me.Menu = MainMnu
	End Sub

	''' <summary>
	''' Item i gets Tag i, and the top-menu index picks which of the five click handlers serves the
	''' submenu, so each handler turns Tag into its own menu code.
	''' </summary>
	Private Sub SubMenuSet(ByRef SubMenuQ As Short, ByRef mainMenuNm As Integer, ByRef mainMenuItem As System.Windows.Forms.MenuItem, ByRef Sname() As String, ByRef Scut() As System.Windows.Forms.Shortcut)
		'''''''''''''''''''''''''''''''''''''''''''''''''''''''
		'   サブメニューの設定
		'''''''''''''''''''''''''''''''''''''''''''''''''''''''
		Dim i As Short
		Dim SubMnu(SubMenuQ - 1) As System.Windows.Forms.MenuItem

		For i = 0 To SubMenuQ - 1
			SubMnu(i) = New System.Windows.Forms.MenuItem
			With SubMnu(i)
				.Text = Sname(i)
				.Shortcut = Scut(i)
				.Tag = i
				Select Case mainMenuNm
					Case 0
						RemoveHandler .Click, AddressOf SubMenu1Ary_Click
						AddHandler .Click, AddressOf SubMenu1Ary_Click
					Case 1
						RemoveHandler .Click, AddressOf SubMenu2Ary_Click
						AddHandler .Click, AddressOf SubMenu2Ary_Click
					Case 2
						RemoveHandler .Click, AddressOf SubMenu3Ary_Click
						AddHandler .Click, AddressOf SubMenu3Ary_Click
					Case 3
						RemoveHandler .Click, AddressOf SubMenu4Ary_Click
						AddHandler .Click, AddressOf SubMenu4Ary_Click
					Case 4
						RemoveHandler .Click, AddressOf SubMenu5Ary_Click
						AddHandler .Click, AddressOf SubMenu5Ary_Click
				End Select
			End With
			mainMenuItem.MenuItems.Add(SubMnu(i))
		Next
	End Sub

	Private Sub MenuAry_Click(ByVal sender As Object, ByVal e As System.EventArgs)
	End Sub

	''' <summary>
	''' The code is 1000 + (Tag + 1) * 100, so Tag 0 gives 1100 and Tag 9 gives 2000. The two
	''' separators would give 1600 and 1800. First the row being edited is finished through
	''' InDataRegEnd (mode 2, or 1 for printing), and the order is checked with SortCheck. A nonzero
	''' result cancels the job before MenuSel is set. Code 1400 has no case and goes straight to
	''' WorkSelPrcs.
	''' </summary>
	Private Sub SubMenu1Ary_Click(ByVal sender As Object, ByVal ea As System.EventArgs)
		'''''''''''''''''''''''''''''''''''''''''''''''''''''''
		'   ファイルメニューの選択処理
		'''''''''''''''''''''''''''''''''''''''''''''''''''''''
		Dim wstat As Short
		Dim MenuNo As Short = 1000 + (sender.tag + 1) * 100

		Select Case MenuNo
			' Forced save is handled fully here and returns without WorkSelPrcs, so data entry is
			' never closed. HhaNowSave runs only when SortCheck returns 0.
			Case 1100 '入出金データの強制保存
				Call FocusStat(1)
				wstat = InDataRegEnd(2)
				wstat = SortCheck()
				If wstat = 0 Then
					wstat = HhaNowSave(1)
				End If
				Beep()
				Call FocusStat(2)
				Exit Sub

			Case 1200 '各データの保管
				wstat = InDataRegEnd(2)
				wstat = SortCheck()
				If wstat Then Exit Sub

			Case 1300 '保管データの復帰
				wstat = InDataRegEnd(2)
				wstat = SortCheck()
				If wstat Then Exit Sub

			Case 1500 '家計簿データのインポート
				wstat = InDataRegEnd(2)
				If wstat Then Exit Sub

			Case 1700 '入出金データの印刷
				wstat = InDataRegEnd(1)
				If wstat Then Exit Sub
				' Here the SortCheck result is not tested, so printing goes ahead whatever it
				' returns.
				wstat = SortCheck()

			Case 1900 '口座の切替
				wstat = InDataRegEnd(2)
				wstat = SortCheck()
				If wstat Then Exit Sub

			Case 2000 '終了
				wstat = InDataRegEnd(2)
				If wstat = 0 Then
					' DinEndPrcs(0) asks only the sort-before-exit question, because a plain exit
					' asks nothing here.
					wstat = DinEndPrcs(0)
				End If
				If wstat Then Exit Sub
		End Select

		MenuSel = MenuNo
		Call WorkSelPrcs()
	End Sub
End Class
