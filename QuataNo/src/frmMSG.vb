' A reusable modal message and input dialog: each public entry point fills in button labels and
' mode flags, calls Msg205set to size and place the controls, then blocks in ShowDialog until a
' button click or key handler hides the form and leaves its 1-based button number in SelNm. Msg205
' and MsgYesNo/MsgOK show plain messages; Input205 and Input205ex add a text box with optional
' numeric range checks; the PsWdIn functions read a masked password; List205 shows a list box;
' MsgOn/MsgOff show a modeless note. The key handlers read shared state: InPutF and PsWdInF say
' which mode is active, txtBoxLen caps typed length, and PsWd collects the real password
' characters. The instance is reused across calls, so each layout pass rebuilds the buttons and
' resets visibility of the text box, list and option control.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Friend Class frmMSG
	Inherits System.Windows.Forms.Form
	'国際化対応時、frmMSG.vbはja用
	'変数モジュール単位　　Glb205用	 (Dim G_... As ...       名称の後ろに _ を追加)
	'配列モジュール単位　　Glb205用	 (Dim  G..._... As ...    名称の前に G とその後ろに _ を追加)
	'手続きモジュール単位　Sub205用	 (Dim  S...._... As ...   名称の前に S とその後ろに _ を追加)
	'手続きルーチン単位　　Sub205内部	 (Dim  ... As ...         名称の前後の文字無し)
	Public SelNm As Short
	''' <summary>
	''' Input mode read by txtData_KeyPress: 1 while Input205 is showing, 2 while Input205ex is
	''' showing, 0 otherwise; it decides how Enter and Esc are treated and whether the length cap
	''' applies.
	''' </summary>
	Dim InPutF As Short
	''' <summary>
	''' Character cap for txtData, set by the input and password functions before layout; Msg205set
	''' sizes the box as StepY * (txtBoxLen + 1), and txtData_KeyPress refuses typing at or past
	''' this caret position except in mode 2.
	''' </summary>
	Dim txtBoxLen As Short
	''' <summary>
	''' Shift_JIS byte count of the widest list item, set by List205 and used by Msg205set for the
	''' list width.
	''' </summary>
	Dim lstBoxLen As Short
    '
    Const MaxListLineQ As Short = 10
	'パスワード設定
	Dim PsWd As String
	''' <summary>
	''' True only while a password dialog is open; txtData_KeyPress then records each typed
	''' character in PsWd and shows '*' in the box.
	''' </summary>
	Dim PsWdInF As Boolean
	'Formパラメータ
	Public MsgFocusNm As Short
	Public MsgOfstF As Boolean 'ボタン大きさ補正
	''' <summary>
	''' Width and height multipliers for the buttons, applied in Msg205set only when MsgOfstF is
	''' True and the multiplier is non-zero.
	''' </summary>
	Public MsgOfstBtnX As Single
	Public MsgOfstBtnY As Single
	''' <summary>
	''' Button style: 0 plain text buttons, 1 every button gets the Play2/Enter image, 2 the first
	''' gets Play2/Enter and the rest Close/ESC. The field keeps its value between calls.
	''' </summary>
	Public ImgBtnF As Integer = 0
	''' <summary>
	''' When True, Msg205 turns on KeyPreview so frmMSG_KeyDown maps Enter to the first button and
	''' Esc to the second.
	''' </summary>
	Public EntEscF As Boolean
	''' <summary>
	''' Font size step for SetCtrlFont, from -2 (smallest) to 2 (largest).
	''' </summary>
	Public MsgFontSize As Short = 0
	''' <summary>
	''' Buttons built by Msg205set; each Tag holds its zero-based index, which cmdSelect_Click turns
	''' into SelNm.
	''' </summary>
	Dim cmdSelect() As System.Windows.Forms.Button
	'フォントデータ構造体
	Dim Font205 As FontStrct
	''' <summary>
	''' Colour set used by SetCtrlColor; when never initialised it falls back to Color205Default.
	''' </summary>
	Dim Color205 As ColorStrct
	'
	Public Sub SetFont(ByVal FT As FontStrct)
		'フォントデータ  (表示する文字サイズにより,以下のパラメータを設定してください。)
		Font205 = FT
	End Sub
	Public Sub SetColor(ByVal CS As ColorStrct)
		'カラーデータ設定  (描画のコントロール色を設定してください。)
		Color205 = CS
	End Sub
	''' <summary>
	''' Shows a two-button yes/no dialog through Msg205.
	''' </summary>
	Function MsgYesNo(ByVal msg As String, ByVal ttl As String, Optional ByVal Frm As System.Windows.Forms.Form = Nothing, Optional ByVal x As Short = 0, Optional ByVal y As Short = 0, Optional ByVal bFlag As Short = 0) As Short
		'- 呼び元 -   Call205.bas,    TabX.frm,
		'- 機能 ----   Message (はい or いいえ) を出力する
		'- ｺｰﾄﾞ ----   i110   はい=0 いいえ=1  をリターンする。
		'-------------------------------------------------------------------------------
		Dim tel(1) As String
		'メッセージセット
		tel(0) = "は   い"
		tel(1) = "い い え"
		' Msg205 returns 1 for the first button and 2 for the second, so subtracting 1 gives 0 for
		' はい and 1 for いいえ.
		MsgYesNo = Msg205(2, tel, msg, ttl, Frm, x, y) - 1
	End Function
	
    ''' <summary>
    ''' Lays out with flag 1, shows modally, and returns the SelNm left by the button or key that
    ''' hid the form.
    ''' </summary>
    Function Msg205(ByVal SelQ As Short, ByVal Sel() As String, ByVal msg As String, ByVal ttl As String, Optional ByVal Frm As System.Windows.Forms.Form = Nothing, Optional ByVal x As Short = 0, Optional ByVal y As Short = 0) As Short
        ' SelQ ： ボタンの数を指定 ( 0 〜 4 個 )
        '  Sel ： ボタンに表示する文字列
        '  msg ： 表示文字列
        '  ttl ： タイトル文字列(無しなら "")
        'この関数が返す数は 1〜 SelQ が押されたボタンの番号、0 だと通常は中止(esc)ボタンが押された事を表す。

        Call Msg205set(SelQ, Sel, msg, ttl, Frm, x, y, 1)

        ' フォームの "escキー" を有効にする場合に、"プレースの許可"を設定

        If EntEscF = True Then
            ' KeyPreview makes the form's KeyDown see keys before the focused control, which
            ' frmMSG_KeyDown needs to catch Enter and Esc.
            KeyPreview = True
        End If

        ''' beep発生
        Beep()

        ' Blocks until cmdSelect_Click or a key handler hides the form.
        Me.ShowDialog()

        ''' 終了するのでbeep発生
        Beep()

        Msg205 = SelNm
        ' A form shown with ShowDialog is not disposed by Close, so the same instance can be laid
        ' out and shown again.
        Me.Close()
    End Function

    ''' <summary>
    ''' Modeless variant with no buttons, for a note that stays up while the caller keeps working;
    ''' MsgOff removes it.
    ''' </summary>
    Sub MsgOn(ByRef msg As String, ByRef ttl As String)
        '表示文字列
        Dim Sel() As String
        ' An empty Sel(0) sets SelOfst to 1 in Msg205set; with SelQ 0 no label is read at all.
        ReDim Sel(0)
        Sel(0) = ""
        ' No Frm is passed, so Msg205set centres the form and the x and y of 10 are not used.
        Msg205set(0, Sel, msg, ttl, , 10, 10, 0)
        Me.Show()
        ' Refresh repaints at once, since Show returns without waiting for the message loop to
        ' draw the form.
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Closes the modeless form opened by MsgOn.
    ''' </summary>
    Sub MsgOff()
        Me.Close()
    End Sub

    Sub MsgOK(ByRef msg As String, ByRef ttl As String, Optional ByVal Frm As System.Windows.Forms.Form = Nothing, Optional ByVal x As Short = 0, Optional ByVal y As Short = 0)
        '  msg ： 表示文字列
        '  ttl ： タイトル文字列(無しなら "")

        'ボタン
        Dim tel(0) As String
        Dim ReturnInt As Short
        'メッセージセット
        tel(0) = "ＯＫ"
        ' Selects the image button style; ImgBtnF stays 1 after this call until something sets it
        ' again.
        ImgBtnF = 1
        ReturnInt = Msg205(1, tel, msg, ttl, Frm, x, y)

    End Sub
	
	''' <summary>
	''' Returns 0 when an in-range value is confirmed with the first button, and -1 for any other
	''' button or Esc. The incoming length of txt sets both the field width and the typing cap, and
	''' the result is cut back to that length.
	''' </summary>
	Function Input205(ByRef txt As String, ByRef msg As String, ByRef ttl As String, ByRef Frm As System.Windows.Forms.Form, ByRef x As Short, ByRef y As Short, ByRef Check As String, Optional ByVal argImgBtnF As Short = 0) As Short
		'認識 :半角全角混在 32文字 リターン:-1 ESC or 処理が 1 以外時は正常終了  ミドル
		'txt   - 表示文字列及び入力された文字列を返すワーク
		'msg   - 表示文字列
		'ttl   - タイトル表示文字列
		'Frm   - 呼び元画面情報
		'y     - 出力位置 y
		'x     - 出力位置 x
		'Check - Check$="" (Enable 範囲指定)
		
		' - 呼び元 -   内部コマンドが集中するメニューから
		' - 機能 ----   実行するか確認する
		' - ｺｰﾄﾞ ----   i110
		'-------------------------------------------------------------------------------
		'ボタン
        If argImgBtnF <> 0 Then
            ImgBtnF = 2
        Else
            ImgBtnF = 0
        End If

        Dim Tel(1) As String
		Dim CheckFH, CheckFL As Boolean
		Dim GData, CkdVal, MaxVal As Single
		Dim ReturnInt As Short
		Dim MSGWork As String
		Dim CMAP As Short
		'
		CheckFH = True
		CheckFL = True
		''ボタン
        If ImgBtnF = 2 Then
            Tel(0) = "確 定"
            Tel(1) = "中 止"
        Else
            Tel(0) = "入力確定"
            Tel(1) = "中  　止"
        End If
		'
		Dim TxtLen As Short = Len(txt)
		txtBoxLen = TxtLen
		' Check forms: "" no range, "lo" lower bound only, ",hi" upper bound only, "lo,hi" both.
		' For "1,10", CMAP is 2, CkdVal is 1 and MaxVal is 10.
		If Check = "" Then
			CheckFH = False
			CheckFL = False
		Else
			CMAP = InStr(Check, ",")
			If CMAP = 0 Then
				CheckFH = False
				CkdVal = Val(Check)
			ElseIf CMAP = 1 Then 
				CheckFL = False
				MaxVal = Val(Mid(Check, 2))
			Else 
				CkdVal = Val(VB.Left(Check, CMAP - 1))
				MaxVal = Val(Mid(Check, CMAP + 1))
			End If
		End If
		'
		MSGWork = msg
		' Every pass re-runs the layout with the current message and refills the box from txt, so
		' a rejected entry is shown again for correction.
		Do 
			'メッセージセット
			Call Msg205set(2, Tel, MSGWork, ttl, Frm, x, y, 2)
			' Filled after Msg205set because the layout sets txtData's size and visibility.
			txtData.Text = txt
			'
			''' beep発生
			InPutF = 1
			Beep()
			Me.ShowDialog()
			''' 終了するのでbeep発生
			Beep()
			InPutF = 0
			' Cut to the original length even when the key handler let more through.
			txt = VB.Left(txtData.Text, TxtLen)
			' Only the first button (or Enter in this mode) confirms; the second button and Esc
			' both give -1.
			If SelNm <> 1 Then
				ReturnInt = -1
				Exit Do
			End If
			' Val reads the leading number, so text that is not numeric is checked as 0.
			GData = Val(txt)
			' The empty Then branches fall through to the error message; only the Else accepts.
			' The 0.0001 slack admits values a hair outside the bounds: with MaxVal 10, 10.00005
			' passes and 10.001 is rejected.
			If CheckFH And (GData > MaxVal + 0.0001) Then
			ElseIf CheckFL And (GData < CkdVal - 0.0001) Then 
			Else
				ReturnInt = 0
				Exit Do
			End If
			' Rebuilt from the original msg each time, so the error suffix never piles up.
			MSGWork = msg & " （入力エラー）"
			Beep()
			' Lets the hidden form finish pending messages before it is laid out and shown again.
			System.Windows.Forms.Application.DoEvents()
		Loop 
		Me.Close()
		Input205 = ReturnInt
	End Function
	
	''' <summary>
	''' Unlike Input205, any button confirms and its 1-based number is returned; only Esc in the
	''' text box gives -1. The text is not length-capped (mode 2) but trailing blanks are removed,
	''' and OptVal is written back only when the entry is accepted.
	''' </summary>
	Function Input205ex(ByRef txt As String, ByRef SelQ As Short, ByRef Sel() As String, ByRef optMsg As String, ByRef OptVal As Boolean, ByRef msg As String, ByRef ttl As String, ByRef Frm As System.Windows.Forms.Form, ByRef x As Short, ByRef y As Short, ByRef Check As String) As Short
		'txt   - 表示文字列及び入力された文字列を返すワーク
		'SelQ  - ボタンの数を指定 ( 0 〜 4 個 )
		'Sel() - ボタンに表示する文字列
		'optMsg- オプションボタンメッセージ
		'OptVal- オプション初期値
		'msg   - 表示文字列
		'ttl   - タイトル表示文字列
		'Frm   - 呼び元画面情報　　　1.Me:画面最上段　0:TAB
		'y     - 出力位置 y
		'x     - 出力位置 x
		'Check - Check$="" (Enable 範囲指定)
		
		' - 呼び元 -   内部コマンドが集中するメニューから
		' - 機能 ----   Input 及び選択する
		' - ｺｰﾄﾞ ----   i110
		' - 戻り値 -   Select 時は、Selectボタンの位置を返す
		'　　　　　　　  0=escキー使用時, 1〜=選択時, -1=入力未処理時 (i100:リターン)
		'--------------------------------------------------------------------------------
		Dim CheckFH, CheckFL As Boolean
		Dim GData, CkdVal, MaxVal As Single
		Dim ReturnInt As Short
		Dim MSGWork As String
		Dim CMAP As Short
		
		CheckFH = True
		CheckFL = True
		
		' Sets the box width only; in mode 2 txtData_KeyPress does not enforce the cap.
		txtBoxLen = Len(txt)
		If Check = "" Then
			CheckFH = False
			CheckFL = False
		Else
			CMAP = InStr(Check, ",")
			If CMAP = 0 Then
				CheckFH = False
				CkdVal = Val(Check)
			ElseIf CMAP = 1 Then 
				CheckFL = False
				MaxVal = Val(Mid(Check, 2))
			Else 
				CkdVal = Val(VB.Left(Check, CMAP - 1))
				MaxVal = Val(Mid(Check, CMAP + 1))
			End If
		End If
		
		MSGWork = msg
		' Laid out before the loop, and again after each rejected entry.
		Call Msg205set(SelQ, Sel, MSGWork, ttl, Frm, x, y, 2, optMsg, OptVal)
		' Filled once; after a rejection the box keeps the user's text rather than being refilled.
		txtData.Text = txt
		Do 
			''' beep発生
			InPutF = 2
			Beep()
			Me.ShowDialog()
			''' 終了するのでbeep発生
			Beep()
			InPutF = 0
			' RTrim drops the padding a caller may have used to size the box.
			txt = RTrim(txtData.Text)
			' SelNm -1 comes only from Esc in txtData_KeyPress, since button clicks always give 1
			' or more.
			If SelNm < 0 Then
				ReturnInt = -1
				Exit Do
			End If
			GData = Val(txt)
			' Same range rule as Input205: empty Then branches mean rejection, Else accepts.
			If CheckFH And (GData > MaxVal + 0.0001) Then
			ElseIf CheckFL And (GData < CkdVal - 0.0001) Then 
			Else
				ReturnInt = SelNm
				' The option state is returned only on acceptance; a cancel leaves the caller's
				' OptVal as it was.
				OptVal = optSET.Checked
				Exit Do
			End If
			MSGWork = msg & " （入力エラー）"
			' Passing optSET.Checked keeps the user's option choice across the relayout.
			Call Msg205set(SelQ, Sel, MSGWork, ttl, Frm, x, y, 2, optMsg, optSET.Checked)
			Beep()
			System.Windows.Forms.Application.DoEvents()
		Loop 
		Me.Close()
		Input205ex = ReturnInt
	End Function
	'****************************************************************************
	' 機能: パスワードイン
	'
	' 戻り:   0 = 正常
	'       - 1 = 中止
	'
	' パラメタ:
	'       Check          パスワード
	'*****************************************************************************
	
	Public Function PsWdIn(ByRef Check As String) As Short
		' A blank Check returns 0 at once with no dialog. Otherwise the loop repeats until the
		' typed password equals Check (returns 0) or the user cancels (returns -1).
		Dim tel(1) As String
		Dim ReturnInt As Short
		Dim msg As String
		Dim TLenMax As Short
		
		ReturnInt = 0
		If RTrim(Check) = "" Then
		Else
			'ボタン
			tel(0) = "入力確定"
			tel(1) = "中  　止"
			'
			TLenMax = Len(Check)
			' The box allows five more characters than the password; a 6-character password gives
			' a cap of 11.
			txtBoxLen = TLenMax + 5
			msg = "パスワードを入力してください｡"
			Do 
				'メッセージセット
				Call Msg205set(2, tel, msg, "PassWord", Me, 0, 0, 2)
				' Both the display and the hidden buffer are cleared each pass, so a retry starts
				' from empty.
				txtData.Text = ""
				PsWd = ""
				''' beep発生
				Beep()
				' Set just around ShowDialog so only this dialog's keystrokes are masked and
				' collected.
				PsWdInF = True 'パスワードINF
				Me.ShowDialog()
				PsWdInF = False
				''' 終了するのでbeep発生
				Beep()
				If SelNm <> 1 Then
					ReturnInt = -1
					Exit Do
				End If
				' Compares the collected characters, not txtData, which holds only asterisks.
				If RTrim(PsWd) = Check Then Exit Do
				msg = "パスワードを入力してください｡ （入力エラー）"
				Beep()
				System.Windows.Forms.Application.DoEvents()
			Loop 
			Me.Close()
		End If
		PsWdIn = ReturnInt
	End Function
	'****************************************************************************
	' 機能: パスワードイン２ パスワード複数
	'
	' 戻り:   0 = 正常
	'       - 1 = 中止
	'
	' パラメタ:
	'       CkQ            パスワードの数
	'       Check()        パスワード
	'*****************************************************************************
	
	Public Function PsWdIn2(ByRef CkQ As Short, ByRef Check() As String) As Short
		' Same as PsWdIn but accepts any of several passwords, read from Check(1) to Check(CkQ);
		' Check(0) is not used. CkQ 0 returns 0 with no dialog.
		Dim tel(1) As String
		Dim i, TLenMax As Short
		Dim ReturnInt As Short
		Dim msg As String
		ReturnInt = 0
		If CkQ = 0 Then
		Else
			'ボタン
			tel(0) = "入力確定"
			tel(1) = "中  　止"
			'
			TLenMax = 1
			' TLenMax starts at 1, so the box cap is at least 6 and otherwise the longest password
			' plus 5.
			For i = 1 To CkQ
				If TLenMax < Len(Check(i)) Then TLenMax = Len(Check(i))
			Next 
			txtBoxLen = TLenMax + 5
			msg = "パスワードを入力してください｡"
			Do 
				'メッセージセット
				Call Msg205set(2, tel, msg, "PassWord", Me, 0, 0, 2)
				txtData.Text = ""
				PsWd = ""
				''' beep発生
				Beep()
				PsWdInF = True 'パスワードINF
				Me.ShowDialog()
				PsWdInF = False
				''' 終了するのでbeep発生
				Beep()
				If SelNm <> 1 Then
					ReturnInt = -1
					Exit Do
				End If
				For i = 1 To CkQ
					' Any match jumps past the loop with ReturnInt still 0.
					If RTrim(PsWd) = Check(i) Then GoTo LoopOut
				Next 
				msg = "パスワードを入力してください｡ （入力エラー）"
				Beep()
				System.Windows.Forms.Application.DoEvents()
			Loop 
LoopOut: 
			Me.Close()
		End If
		PsWdIn2 = ReturnInt
	End Function
	'****************************************************************************
	' 機能: パスワードイン２X１パスワードＸ回規制
	'
	' 戻り:   0 = 正常
	'       - 1 = 中止
	'
	' パラメタ:
	'       Check          パスワード
	'       Times          パスワードコール回数
	'*****************************************************************************
	
	Public Function PsWdIn2X(ByVal Check As String, ByVal Times As Short) As Short
		' Like PsWdIn, but also cancels with -1 once the same wrong entry has been given Times
		' times in a row; differing wrong entries never cancel.
		Dim tel(1) As String
		Dim TLenMax, Cnt As Short
		Dim ReturnInt As Short
		Dim msg, OldPS As String
		' OldPS holds the last wrong entry and Cnt the length of its current run; Cnt starts at 0.
		OldPS = ""
		If RTrim(Check) = "" Then
			PsWdIn2X = 0
			Exit Function
		Else
			'ボタン
			tel(0) = "入力確定"
			tel(1) = "中  　止"
			'
			TLenMax = Len(Check)
			txtBoxLen = TLenMax + 5
			msg = "パスワードを入力してください｡"
			Do 
				'メッセージセット
				Call Msg205set(2, tel, msg, "PassWord", Me, 0, 0, 2)
				txtData.Text = ""
				PsWd = ""
				''' beep発生
				Beep()
				PsWdInF = True  'パスワードINF
				Me.ShowDialog()
				PsWdInF = False
				''' 終了するのでbeep発生
				Beep()
				If SelNm <> 1 Then
					ReturnInt = -1
					Exit Do
				End If
				If RTrim(PsWd) = Check Then
					'正常処理
					ReturnInt = 0
					Exit Do
				End If
				'エラー処理
				msg = "パスワードを入力してください｡ （入力エラー）"
				Beep()
				System.Windows.Forms.Application.DoEvents()
				' A new wrong value restarts the run at 1. With Times 3, "abc" three times gives
				' Cnt 1, 2, 3 and cancels on the third.
				If RTrim(PsWd) <> OldPS Then
					OldPS = RTrim(PsWd)
					Cnt = 1
				Else
					' A repeated wrong value extends the run. An empty first entry matches the
					' initial OldPS, so it counts as Cnt 1 here.
					Cnt = Cnt + 1
					'Times 回連続同じパスワードはキャンセル処理
					If Cnt >= Times Then
						'キャンセル処理
						ReturnInt = -1
						Exit Do
					End If
				End If
			Loop 
			Me.Close()
		End If
		PsWdIn2X = ReturnInt
	End Function
	
    ''' <summary>
    ''' Lays out the whole form top to bottom: StepMsgW is a running vertical cursor that grows past
    ''' the label, then the text box or list, the option control and the button row. The widest of
    ''' these sets the client width. The form is then centred, or placed relative to Frm by the x
    ''' and y codes and kept on the primary screen.
    ''' </summary>
    Sub Msg205set(ByVal SelQ As Short, ByVal Sel() As String, ByVal msg As String, ByVal ttl As String, Optional ByVal Frm As System.Windows.Forms.Form = Nothing, Optional ByVal x As Short = 0, Optional ByVal y As Short = 0, Optional ByVal flag As Short = 0, Optional ByVal optMsg As String = "", Optional ByVal OptVal As Boolean = False)
        '
        ' SelQ ： ボタンの数を指定 ( 0 〜 4 個 )
        '  Sel ： ボタンに表示する文字列
        '  msg ： 表示文字列
        '  ttl ： タイトル文字列(無しなら "")
        '
        ' flag = 0:ImageIcon
        ' flag = 1:X印
        ' flag = 2:文字列入力  txtData.text にパラメータをセットしてコール
        ' flag = 3:文字列リスト選択  lstData にパラメータをセットしてコール

        '
        Dim LeftGapB, StepBtnH, StepBtnW, StepW, StepW4, StepFullW, StepMsgBtn, StepY, StepX As Integer
        Dim Cnt, ImgPtrnQ As Short
        Dim SelW As Integer
        Dim ListLineQ As Short
        Dim SelOfst As Integer = 0
        ' Sel is an array, so this write reaches the caller's array too.
        If IsNothing(Sel(0)) Then
            Sel(0) = ""
        End If
        ' An empty first label shifts the labels used for buttons to Sel(1) onward.
        If Sel(0) = "" Then
            SelOfst = 1
        End If
        If flag = 3 Then
            ListLineQ = IsMin(MaxListLineQ, SelQ)
        End If
        Dim StepMsgW As Integer
        Dim CenterF As Boolean
        ' With no caller form, or when this form is passed as its own parent, x and y are ignored
        ' and the form is centred.
        If IsNothing(Frm) Then
            CenterF = True
        ElseIf Frm.Name = Me.Name Then
            CenterF = True
        Else
            CenterF = False
        End If
        ' Must run before the measuring calls, which read Me.Font.
        SetCtrlFont()
        ' StepW ends up from the "漢" call and serves as the vertical unit for heights and gaps;
        ' StepX is the width unit from "W" and StepY the one from "漢".
        GetStringSize(Me, "W", Me.Font.Name, Me.Font.Size, StepW, StepX, System.Drawing.FontStyle.Regular)
        GetStringSize(Me, "漢", Me.Font.Name, Me.Font.Size, StepW, StepY, System.Drawing.FontStyle.Regular)
        Me.Text = ttl
        ' The left margin is one kanji width; the gap above the label is StepW.
        LeftGapB = StepY
        StepMsgW = StepW
        If flag = 0 Or (flag = 1 And SelQ = 1) Then
            ImgPtrnQ = 1
        ElseIf flag = 1 Then
            ImgPtrnQ = 2
        Else
            ImgPtrnQ = 0
        End If
        ImgPtrnQ = 0
        Dim Img As Image
        Dim SelWork As String
        Dim ImgF As Short
        Dim StrH, StrW As Integer
        ' With ImgPtrnQ set to 0 just above, the picture box is hidden and the label starts at
        ' LeftGapB.
        If ImgPtrnQ > 0 Then
            With picImage
                .Image = ImgIcon.Images.Item(ImgPtrnQ - 1)
                .Left = LeftGapB
                .Top = StepMsgW / 2
                .Visible = True
            End With
        Else
            picImage.Visible = False
        End If

        With lblMsg
            If ImgPtrnQ = 0 Then
                .Left = LeftGapB
            Else
                .Left = picImage.Left + picImage.Width + StepY
            End If
            .Top = StepMsgW
            .Text = msg
            ' Moves the cursor below the label plus one StepW gap.
            StepMsgW = .Top + .Height + StepW
        End With
        '文字列入力処理
        If flag = 2 Then
            lstData.Visible = False
            With txtData
                .Height = StepW * 1.4 '余裕をもたす
                ' One extra kanji width beyond the cap; a cap of 8 gives 9 × StepY.
                .Width = StepY * (txtBoxLen + 1)
                ' Box width plus both margins, so the form is at least this wide later.
                StepMsgBtn = Me.txtData.Width + LeftGapB * 2
                .Top = StepMsgW
                .Left = LeftGapB
                .Visible = True
                StepMsgW = StepMsgW + .Height + StepW
            End With
        ElseIf flag = 3 Then
            'リスト
            txtData.Visible = False
            With lstData
                ' One line of height more than ListLineQ; List205 passes SelQ 2.
                .Height = StepW * (ListLineQ + 1)
                .Width = StepX * (Me.lstBoxLen + 1.5)
                ' Widened by 20 when the list holds more items than ListLineQ.
                If ListLineQ < .Items.Count Then .Width = .Width + 20
                StepMsgBtn = .Width + LeftGapB * 2
                .Top = StepMsgW
                .Left = LeftGapB
                .Visible = True
                .SelectedIndex = 0
                StepMsgW = StepMsgW + .Height + StepW
            End With
        Else
            StepMsgBtn = 0
            txtData.Visible = False
            lstData.Visible = False
        End If
        'オプションボタン
        With optSET
            If optMsg <> "" Then
                .BackColor = Me.BackColor
                .Text = optMsg
                .Top = StepMsgW
                StepMsgW = StepMsgW + .Height + StepW
                .Left = LeftGapB
                .Checked = OptVal
                .Visible = True
            Else
                .Visible = False
            End If
        End With
        If SelQ > 0 Then
            'ボタンパラメタ
            ImgF = 0
            ' All buttons share one width, taken from the first label used (Sel(SelOfst)) plus
            ' five W widths.
            StepBtnW = StepX * (LenAsc(Sel(SelOfst)) + 5)
            StepBtnH = StepW * 1.7
            SelW = StepX
            If ImgBtnF <> 0 Then
                ' Image buttons get one W width plus 20 extra, and a 2-pixel gap instead of one W
                ' width.
                StepBtnW = StepX * (LenAsc(Sel(SelOfst)) + 1) + 20
                SelW = 2
                ImgF = 2
            End If
            If MsgOfstF = True Then
                If MsgOfstBtnX <> 0 Then
                    StepBtnW = StepBtnW * MsgOfstBtnX
                End If
                If MsgOfstBtnY <> 0 Then
                    StepBtnH = StepBtnH * MsgOfstBtnY
                End If
            End If
            '
            ' ボタンインスタンス作成
            '
            If Not IsNothing(Me.cmdSelect) Then
                ' The form is reused, so the previous call's buttons are disposed before new ones
                ' are made.
                For Each OldCmd As System.Windows.Forms.Button In Me.cmdSelect
                    If Not IsNothing(OldCmd) Then OldCmd.Dispose()
                Next
            End If
            ' Holds exactly SelQ buttons, indexed 0 to SelQ - 1.
            ReDim Me.cmdSelect(SelQ - 1)
            For Cnt = 1 To SelQ
                Me.cmdSelect(Cnt - 1) = New System.Windows.Forms.Button
                With cmdSelect(Cnt - 1)
                    RemoveHandler .Click, AddressOf cmdSelect_Click
                    AddHandler .Click, AddressOf cmdSelect_Click
                    ' cmdSelect_Click adds 1 to this Tag, so the first button yields SelNm 1.
                    .Tag = Cnt - 1
                    .Parent = Me
                    SetDefaultButton(Me.cmdSelect(Cnt - 1), ImgF, -2, -2)
                    .Width = StepBtnW
                    .Height = StepBtnH
                    ' SelOfst skips an empty Sel(0).
                    SelWork = Sel(Cnt - 1 + SelOfst)
                    If ImgBtnF = 1 Then
                        If FkeySelF = 0 Then
                            Img = My.Resources.Resources.Play2
                        Else
                            Img = My.Resources.Resources.Enter
                        End If
                        .Font = Font205.FontSS
                        SetWtopButton(Me.cmdSelect(Cnt - 1), Img, SelWork, FkeySelF, 0, 1)
                    ElseIf ImgBtnF = 2 Then
                        If Cnt = 1 Then
                            If FkeySelF = 0 Then
                                Img = My.Resources.Resources.Play2
                            Else
                                Img = My.Resources.Resources.Enter
                            End If
                        Else
                            If FkeySelF = 0 Then
                                Img = My.Resources.Resources.Close
                            Else
                                Img = My.Resources.Resources.ESC
                            End If
                        End If
                        .Font = Font205.FontSS
                        SetWtopButton(Me.cmdSelect(Cnt - 1), Img, SelWork, FkeySelF, 0, 1)
                    Else
                        .Text = SelWork
                        .Font = Font205.FontMp
                        GetStringSize(Me, .Text, .Font.Name, .Font.Size, StrH, StrW, System.Drawing.FontStyle.Regular)
                        ' The font shrinks from FontMp to FontSp to FontSSp while the label plus
                        ' two kanji widths is wider than the button.
                        If StrW + StepY * 2 > StepBtnW Then
                            .Font = Font205.FontSp
                            GetStringSize(Me, .Text, .Font.Name, .Font.Size, StrH, StrW, System.Drawing.FontStyle.Regular)
                            If StrW + StepY * 2 > StepBtnW Then
                                .Font = Font205.FontSSp
                            End If
                        End If
                    End If
                    .Top = StepMsgW
                    ' Buttons sit side by side; with StepBtnW 100, SelW 8 and LeftGapB 16 they
                    ' start at 16 and 124.
                    .Left = LeftGapB + (Cnt - 1) * (StepBtnW + SelW)
                    .Visible = True
                End With
            Next Cnt
            StepMsgW = StepMsgW + StepBtnH + StepW
        End If
        ' Colours are applied after the buttons exist, since SetCtrlColor walks the first SelQ of
        ' them; with SelQ 0 it touches none.
        SetCtrlColor(SelQ)
        Me.Icon = Nothing

        ' Width needed by the label: its right edge plus a right margin equal to the left one.
        StepFullW = Me.lblMsg.Width + Me.lblMsg.Left + LeftGapB
        '
        If SelQ < 1 Then
            StepW4 = StepFullW
        Else
            StepW4 = StepBtnW * SelQ + SelW * (SelQ - 1) + LeftGapB * 2
            If StepW4 < StepFullW Then StepW4 = StepFullW
        End If
        ' The text box or list can widen the form beyond the label and buttons.
        If StepW4 < StepMsgBtn Then StepW4 = StepMsgBtn 'txtDataの幅を合わせる

        Me.Width = StepW4 'フォームの幅
        ' Adds the border and frame width (outer minus client), so the client area ends up StepW4
        ' wide.
        Me.Width = Me.Width + (Me.Width - Me.ClientSize.Width)
        'フォームの高さ計算
        Me.Height = StepMsgW + WinFrameWidth
        If ttl <> "" Then Me.Height = Me.Height + WinTitleHeight
        ' x and y codes are in the comments below; any other value centres on the primary screen
        ' along that axis.
        If CenterF Then
            CenterForm(Me)
        Else
            Select Case x 'X座標 0=画面中央 -2=呼び元入り込み -1=呼び元左位置 1=呼び元右位置 2=呼び元の右側
                Case -2
                    Me.Left = Frm.Left - Me.Width
                Case -1
                    Me.Left = Frm.Left
                Case 0
                    Me.Left = Frm.Left + (Frm.Width - StepW4) \ 2
                Case 1
                    Me.Left = Frm.Left + Frm.Width - Me.Width
                Case 2
                    Me.Left = Frm.Left + Frm.Width
                Case Else
                    Me.Left = (System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width - Me.Width) \ 2
            End Select
            ' Clamped so the form stays within the primary screen horizontally.
            If Me.Left < 0 Then
                Me.Left = 0
            End If
            If Me.Left + Me.Width > System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width Then
                Me.Left = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width - Me.Width
            End If
            Select Case y 'Y座標 0=画面中央 -2=呼び元入り込み -1=呼び元上位置 1=呼び元下位置 2=呼び元の下側 3=呼び元の下１／４
                Case -2
                    Me.Top = Frm.Top - Me.Height
                Case -1
                    Me.Top = Frm.Top
                Case 0
                    Me.Top = Frm.Top + (Frm.Height - Me.Height) \ 2
                Case 1
                    Me.Top = Frm.Top + Frm.Height - Me.Height
                Case 2
                    Me.Top = Frm.Top + Frm.Height
                Case 3
                    Me.Top = Frm.Top + (Frm.Height \ 4) * 3
                Case Else
                    Me.Top = (System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height - Me.Height) \ 2
            End Select
            If Me.Top < 0 Then
                Me.Top = 0
            End If
            If Me.Top + Me.Height > System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height Then
                Me.Top = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height - Me.Height
            End If
        End If
    End Sub
	
	''' <summary>
	''' Picks the form, label, text box and list fonts by MsgFontSize; the form and list use the
	''' plain font of the pair and the label and text box the other one.
	''' </summary>
	Private Sub SetCtrlFont()

        'フォント
        If Font205.InitializedFlag = False Then Font205 = Font205Default
        ' Uses the default font set first, and initialises only if that is still uninitialised.
        If Font205.InitializedFlag = False Then Font205.Initialize()
        Dim FT1, FT2 As System.Drawing.Font
        Select Case MsgFontSize
            Case -2
                FT1 = Font205.FontSS
                FT2 = Font205.FontSSp
            Case -1
                FT1 = Font205.FontS
                FT2 = Font205.FontSp
            Case 0
                FT1 = Font205.FontM
                FT2 = Font205.FontMp
            Case 1
                FT1 = Font205.FontL
                FT2 = Font205.FontLp
            Case 2
                FT1 = Font205.FontLL
                FT2 = Font205.FontLLp
        End Select
        Me.Font = FT1
        lblMsg.Font = FT2
        txtData.Font = FT2
        lstData.Font = FT1


    End Sub

    ''' <summary>
    ''' Applies background, button and label colours; BtnQ must not exceed the number of buttons
    ''' built.
    ''' </summary>
    Private Sub SetCtrlColor(ByVal BtnQ As Short)

        If Color205.InitializedFlag = False Then Color205 = Color205Default
        If Color205.InitializedFlag = False Then Color205.Initialize()

        SetColorFromOle(Me, -2, Color205.LightBack)
        Dim i As Short
        If BtnBackColorFlag = 1 Then
            Dim ColorWork As Integer
            ' BtnBorderColOfst is a shared value, so it is swapped for this form's buttons and
            ' restored afterwards.
            ColorWork = BtnBorderColOfst
            BtnBorderColOfst = 5263440
            For i = 0 To BtnQ - 1
                SetBtnTPColor(Me.cmdSelect(i), Color205, -2, -2, 1)
            Next
            BtnBorderColOfst = ColorWork
        Else
            For i = 0 To BtnQ - 1
                SetColorFromOle(Me.cmdSelect(i), Color205.ButtonFore, Color205.ButtonBack)
            Next
        End If
        SetColorFromOle(lblMsg, Color205.Msg1, -2)


    End Sub

    ''' <summary>
    ''' Hide, not Close, ends ShowDialog while keeping txtData, lstData and optSET readable by the
    ''' caller.
    ''' </summary>
    Private Sub cmdSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' ＯＫバーを押したシグナル
        Dim Index As Integer = sender.tag
        SelNm = Index + 1
        Me.Hide()
    End Sub

    Private Sub frmMSG_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated

        'セーブ中にオートスタートタスクがメッセージ表示した時(Ｒ＃１５８０)
        'lstDataが存在しない時にエラーが走る Ｒ＃１８６２  
        On Error Resume Next

        ' Focus goes to the text box, else the list, else the MsgFocusNm button (1-based), else
        ' the first button; errors here are ignored.
        If Me.txtData.Visible = True Then
            Me.txtData.Focus()
        ElseIf Me.lstData.Visible = True Then
            Me.lstData.Focus()
        ElseIf IsNothing(cmdSelect) Then
        ElseIf Me.MsgFocusNm Then
            Me.cmdSelect(Me.MsgFocusNm - 1).Focus()
        Else
            Me.cmdSelect(0).Focus()
        End If

    End Sub

    ''' <summary>
    ''' With Key205.Type 1 the caret goes to the start with nothing selected; otherwise the whole
    ''' text is selected.
    ''' </summary>
    Private Sub txtData_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtData.Enter
        Dim eventSender As System.Windows.Forms.TextBox = sender
        'フォーカスを得たときの処理
        On Error Resume Next
        If Key205.Type = 1 Then
            eventSender.SelectionLength = 0
            eventSender.SelectionStart = 0
        Else
            eventSender.SelectionStart = 0
            eventSender.SelectionLength = Len(eventSender.Text)
        End If
    End Sub

    Private Sub txtData_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtData.KeyDown
        Dim KeyState As Short

        KeyState = eventArgs.KeyCode
        ' Removing the key code in the low 16 bits leaves the modifier flags; Ctrl+A (&H20041)
        ' gives 2, Shift gives 1, Alt 4.
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        Call KeySet205(2, KeyState, Shift)

    End Sub

    ''' <summary>
    ''' Filters typed characters by mode: confirms or cancels on Enter/Esc, enforces the length cap,
    ''' and masks passwords. Setting KeyAscii to 0 suppresses the character via Handled.
    ''' </summary>
    Private Sub txtData_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtData.KeyPress

        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        ' In Input205 and password mode Enter clicks the first button (SelNm 1) and Esc the second
        ' (SelNm 2, read as cancel).
        If InPutF = 1 Or PsWdInF Then
            If KeyAscii = 13 Then 'Enter
                KeyAscii = 0
                cmdSelect_Click(cmdSelect(0), New System.EventArgs())
            End If

            If KeyAscii = 27 Then 'Esc
                KeyAscii = 0
                cmdSelect_Click(cmdSelect(1), New System.EventArgs())
            End If
        ElseIf InPutF = 2 Then
            ' In Input205ex mode Esc sets SelNm -1, the only way that function returns -1; Enter
            ' is not handled here.
            If KeyAscii = 27 Then 'Esc
                KeyAscii = 0
                SelNm = -1
                Me.Hide()
                GoTo EventExitSub
            End If

        End If
        ' Outside mode 2, only Backspace is allowed once the caret reaches txtBoxLen; with a cap
        ' of 5 and the caret at 5, 'a' is dropped.
        If txtData.SelectionStart >= txtBoxLen And InPutF <> 2 Then
            If KeyAscii <> 8 Then KeyAscii = 0
        Else
            Dim Shift As Short = txtData.SelectionLength
            Call KeySet205(1, KeyAscii, Shift)
            txtData.SelectionLength = Shift
        End If
        'パスワード設定
        If PsWdInF Then
            ' Printable characters go to PsWd and are replaced by '*' (42) in the box; Backspace
            ' drops PsWd's last character.
            If KeyAscii >= 32 Then
                PsWd = PsWd & Chr(KeyAscii)
                KeyAscii = 42
            ElseIf (KeyAscii = 8) And PsWd <> "" Then
                PsWd = VB.Left(PsWd, Len(PsWd) - 1)
            End If
        End If
EventExitSub:
        ' Writes back the possibly changed character; 0 also marks the key handled.
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub
	
	''' <summary>
	''' Returns the 1-based position of the chosen item, or -1 when the second button is used or
	''' nothing is selected. nm preselects an item when it lies within 1 to dtQ.
	''' </summary>
	Public Function List205(ByRef dtQ As Short, ByRef dt() As String, ByRef nm As Short, ByRef msg As String, ByRef ttl As String, ByRef Frm As System.Windows.Forms.Form, ByRef x As Short, ByRef y As Short) As Short
		' dtQ    : リスト数
		' dt()   : リスト
		' nm     : デフォルト位置
		' msg    : Message
		' ttl    : Title
		' Frm    : 画面情報
		' x,y    : 出力位置
		' --- 機能 ---------------------------------------------------------------
		' リストを表示して選択された位置を返す
		'------------------------------------------------------------------------
		Dim tel(1) As String
		Dim i As Short
		Dim OldBtn As System.Windows.Forms.Button
		Dim OutData As Short
        tel(0) = "選択確定"
        tel(1) = "中  　止"
		' Width is the largest Shift_JIS byte count among the items.
		lstBoxLen = 0
		For i = 1 To dtQ
			lstData.Items.Add(dt(i - 1))
			lstBoxLen = IsMax(lstBoxLen, MsgLenAsc(dt(i - 1)))
		Next 
		Call Msg205set(2, tel, msg, ttl, Frm, x, y, 3)
		' Applied after Msg205set, whose layout selects index 0.
		If nm >= 1 And nm <= dtQ Then
			lstData.SelectedIndex = nm - 1
		End If
		'処理を変える OK=0
		OldBtn = Me.CancelButton
		' While the list is shown the form's CancelButton is the first (選択確定) button; the earlier
		' value is restored after ShowDialog.
		Me.CancelButton = cmdSelect(0)
		''' beep発生
		Beep()
		Me.ShowDialog()
		''' 終了するのでbeep発生
		Beep()
		Me.CancelButton = OldBtn
		' Only the first button with a selected item gives a result.
		If SelNm <> 1 Or lstData.SelectedIndex = -1 Then
			OutData = -1
		Else
			OutData = lstData.SelectedIndex + 1
		End If
		Me.Close()
		List205 = OutData
	End Function
	
	''' <summary>
	''' Enter confirms with the first button and Esc cancels with the second.
	''' </summary>
	Private Sub lstData_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles lstData.KeyPress
		
		Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
		
		If KeyAscii = 13 Then 'Enter
			cmdSelect_Click(cmdSelect(0), New System.EventArgs())
		End If
		
		If KeyAscii = 27 Then 'Esc
			cmdSelect_Click(cmdSelect(1), New System.EventArgs())
		End If
		
		eventArgs.KeyChar = Chr(KeyAscii)
		If KeyAscii = 0 Then
			eventArgs.Handled = True
		End If
	End Sub
	
	''' <summary>
	''' A double-click confirms the current item.
	''' </summary>
	Private Sub lstData_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstData.DoubleClick
		cmdSelect_Click(cmdSelect(0), New System.EventArgs())
	End Sub
	
	''' <summary>
	''' Byte count in Shift_JIS, so half-width characters count 1 and full-width 2; "ABC漢字" gives 7.
	''' </summary>
	Private Function MsgLenAsc(ByRef dt As String) As Short
		Dim Enc As System.Text.Encoding
		Enc = System.Text.Encoding.GetEncoding("Shift_JIS")
		MsgLenAsc = Enc.GetByteCount(dt)
	End Function
	
	Private Sub frmMSG_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
		' Runs only when EntEscF has turned on KeyPreview in Msg205; Enter clicks the first button
		' and Esc the second.
		Dim KeyCode As Short = eventArgs.KeyCode
		
		If EntEscF = True Then
			' enter と esc を制御する場合
			Select Case KeyCode
				Case System.Windows.Forms.Keys.Return
					eventArgs.Handled = True
					cmdSelect_Click(cmdSelect(0), New System.EventArgs())
				Case System.Windows.Forms.Keys.Escape
					eventArgs.Handled = True
					cmdSelect_Click(cmdSelect(1), New System.EventArgs())
			End Select
		End If
	End Sub
		
End Class
