' Builds and runs a modal data-entry dialog whose labels and text boxes are created at run time
' from the caller's name and value arrays. DataInX lays them out in one column through SetDinData,
' shows the form, and copies the edited texts back into the caller's array unless the dialog was
' cancelled. DataInXDate uses the grid layout of SetDinDataDate and reshows the dialog until the
' entered parts form a date CheckDate accepts. DateInYMD and DateInYM split a date string into
' those parts and join the result again. CancelF is set before each ShowDialog and changed by the
' button handlers, and it is how the result methods tell OK from cancel.
Option Strict Off
Option Explicit On

Friend Class frmDIN
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Replaces the cancel button caption when not empty; only the date layout in SetDinDataDate
    ''' reads it.
    ''' </summary>
    Public CancelBtnText As String = ""

    ''' <summary>
    ''' Rebuilt by ReDim on every layout call, one label and one text box per data item, indexed
    ''' from 0 in the same order as the caller's Dnam and dt arrays; optSel holds one radio button
    ''' per option.
    ''' </summary>
    Friend lblDATA() As System.Windows.Forms.Label
    Friend txtDATA() As System.Windows.Forms.TextBox
    Friend optSel() As System.Windows.Forms.RadioButton

    Const MaxDinQ As Short = 3 '貸しデータ数

    'cancel ボタンで中止されたか確認する
    Dim CancelF As Boolean

    ''' <summary>
    ''' Font and color sets given through SetFont/SetColor; while their InitializedFlag is False,
    ''' SetCtrlFont and SetCtrlColor substitute Font205Default and Color205Default.
    ''' </summary>
    Dim Font205 As FontStrct
    Dim Color205 As ColorStrct

	'フォントをセット
	Public Sub SetFont(ByVal FT As FontStrct)
		Font205 = FT
	End Sub
	'カラーをセット
	Public Sub SetColor(ByVal CS As ColorStrct)
		Color205 = CS
	End Sub

	'開始時処理(フォームのショーで自動的に実行されます)
    Private Sub frmDIN_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        ' KeyPreview lets frmDIN_KeyDown see Escape and F12 before the focused text box does;
        ' focus goes to the first generated text box when it is shown.
        Me.KeyPreview = True
        If txtDATA(0).Visible Then
            txtDATA(0).Focus()
        End If
    End Sub
    'キー取り込み処理
    Private Sub frmDIN_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        ' Alt+F4 is consumed only while help is open, closing the help window instead of the
        ' dialog; otherwise Escape acts as the cancel button and F12 as OK, the latter only when
        ' F12Flag is set.
        If eventArgs.Alt And KeyCode = System.Windows.Forms.Keys.F4 Then
            If HelpOnF Then
                eventArgs.Handled = True
                mdlHtmlHelp.CloseHhelp()
            End If
        Else
            Select Case KeyCode
                Case System.Windows.Forms.Keys.Escape
                    eventArgs.Handled = True
                    cmdCancelbtn_Click(cmdCancel, New System.EventArgs())
                Case System.Windows.Forms.Keys.F12
                    If F12Flag Then
                        eventArgs.Handled = True
                        cmdOkBtn_Click(cmdOK, New System.EventArgs())
                    End If
            End Select
        End If
    End Sub


    ''' <summary>
    ''' The cmdOK/cmdCancel pair, which both result methods hide, behaves like
    ''' cmdOkBtn/cmdCancelBtn. Cancel closes the form while OK only hides it; either ends
    ''' ShowDialog, and CancelF is what the calling method reads afterwards to decide whether to
    ''' copy the text boxes back.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        CancelF = True
        Me.Close()
    End Sub

    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        CancelF = False
        Me.Hide()

    End Sub
    '中止ボタン
    Private Sub cmdCancelbtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancelBtn.Click
        CancelF = True
        Me.Close()
    End Sub
    Private Sub cmdOkBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOkBtn.Click
        CancelF = False
        Me.Hide()

    End Sub

    'ダイアログデータをセット
    Private Sub SetDinData(ByRef DinQ As Short, ByRef Dnam() As String, ByRef dt() As String, ByRef OptQ As Short, ByRef Opt() As String)
        Dim ExBtnWidth As Integer = 60  'ＯＫ・キャンセルボタン幅
        Dim ExBtnHeight As Integer = 22 'ＯＫ・キャンセルボタン高さ
        Dim BtnOfst As Integer = 2 'ボタン間隔
        Dim IntvlT As Short
        Dim w1 As Integer
        Dim i As Short
        Dim Xmgn As Short

        Icon = MainIcon
        SetCtrlFont()

        Dim w2 As Integer
        Dim w3, w4, h4, w0, mgn0 As Integer

        ' The two values measured for one kanji in the form font serve throughout as the vertical
        ' unit w0 and the horizontal margin mgn0.
        GetStringSize(Me, "漢", Font.Name, Font.Size, w0, mgn0, System.Drawing.FontStyle.Regular)
        Dim LftOstD As Short = 30
        lblMsg.Left = LftOstD + 7

        'ラジオボタンの設定
        If OptQ > 0 Then
            ReDim optSel(OptQ - 1)
            For i = 1 To OptQ
                optSel(i - 1) = New System.Windows.Forms.RadioButton
                optSel(i - 1).Text = Opt(i)
            Next i
            Me.Controls.AddRange(optSel)
        End If

        IntvlT = lblMsg.Top + lblMsg.Height + w0

        Dim HH As System.Drawing.Font = Font205.FontS
        Dim ff As System.Drawing.Font = Font205.FontM

        'テキストの幅をチェック
        GetStringSize(Me, "漢漢漢", ff.Name, ff.Size, w2, h4, System.Drawing.FontStyle.Regular)
        w1 = h4
        For i = 1 To DinQ
            GetStringSize(Me, Dnam(i - 1), HH.Name, HH.Size, w2, w4, System.Drawing.FontStyle.Regular)
            GetStringSize(Me, dt(i - 1), ff.Name, ff.Size, w2, w3, System.Drawing.FontStyle.Regular)
            If h4 < w4 Then h4 = w4
            If w1 < w3 Then w1 = w3
        Next i

        ReDim lblDATA(DinQ - 1)
        ReDim txtDATA(DinQ - 1)
        For i = 0 To DinQ - 1
            lblDATA(i) = New System.Windows.Forms.Label
            With lblDATA(i)
                .Width = h4 + mgn0
                .Left = LftOstD
                ' Xmgn is where the text box starts: label right edge plus half a margin. For
                ' LftOstD 30, h4 60 and mgn0 12 the label is 72 wide and the box starts at 30 + 72
                ' + 6 = 108.
                Xmgn = CShort(.Left + .Width + mgn0 * 1 / 2)
                .Top = IntvlT
                .Text = Dnam(i)
                .Font = HH
                .Visible = True
                .BorderStyle = 0
                .Tag = i
            End With

            txtDATA(i) = New System.Windows.Forms.TextBox
            With txtDATA(i)
                SetDefaultTextBox(txtDATA(i), 0, 0, -2, -2)
                .Width = w1 + mgn0
                .Left = Xmgn
                .Top = IntvlT - 2
                .Text = dt(i)
                .Font = ff

                .Visible = True
                ' TabIndex follows item order so Tab walks the fields top to bottom.
                .TabIndex = i
                SetInBoxHandler(txtDATA(i), True, True, True)
                .Tag = i
            End With
            ' Next row is 1.6 w0 lower; with w0 = 15 the rows are 24 apart.
            IntvlT = CShort(IntvlT + w0 * 1.6)
        Next i
        Me.Controls.AddRange(lblDATA)
        Me.Controls.AddRange(txtDATA)
        Dim EXBtnH As Short = CShort(txtDATA(0).Height * 1.5)

        Dim B1 As System.Windows.Forms.Button
        B1 = cmdOkBtn
        SetDefaultButton(cmdOkBtn, 2, -2, -2)
        If F12Flag Then
            B1.Image = My.Resources.F12
        Else
            B1.Image = My.Resources.Enter
        End If
        B1.Width = ExBtnWidth
        B1.Height = ExBtnHeight
        ' The OK button sits 1.5 text-box heights below the last label's top.
        B1.Top = lblDATA(DinQ - 1).Top + EXBtnH
        ' Centres the OK/cancel pair (two widths plus the gap, 122) between the left margin and
        ' the right edge of the text boxes: with boxes ending at 250, (250 - 30 - 122) / 2 + 30 =
        ' 79.
        B1.Left = CInt(LftOstD + (txtDATA(0).Left + txtDATA(0).Width - LftOstD - (ExBtnWidth * 2 + BtnOfst)) / 2)

        B1 = Nothing

        With cmdCancelBtn
            SetDefaultButton(cmdCancelBtn, 2, -2, -2)
            .Image = My.Resources.ESC
            .Width = ExBtnWidth
            .Height = ExBtnHeight
            .Top = cmdOkBtn.Top
            .Left = cmdOkBtn.Left + ExBtnWidth + BtnOfst
        End With

        'ラジオボタンの座標
        If OptQ <> 0 Then
            ' Radio buttons are stacked one under another, each advancing by its own height,
            ' starting w0 below cmdOK.
            IntvlT = CShort(cmdOK.Top + cmdOK.Height + w0)
            For i = 1 To OptQ
                optSel(i - 1).Top = IntvlT
                IntvlT = CShort(IntvlT + optSel(i - 1).Height)
                optSel(i - 1).Left = LftOstD
                optSel(i - 1).Font = Font205.FontSS
            Next i
        End If

        ' Coloring has to come after the controls exist, because SetCtrlColor walks lblDATA,
        ' txtDATA and optSel by the same counts.
        SetCtrlColor(DinQ, OptQ)

        Dim W5, H5, ScrnMgn As Integer
        GetWinSize(W5, H5, ScrnMgn)
        ' Width fits the widest of the message, the text boxes and the cancel button, plus the
        ' left margin on both sides and ScrnMgn twice. Height ends w0 below whichever OK button is
        ' visible, plus one row per radio button and the values from GetWinSize.
        Dim W6 As Short = CShort(IsMax(lblMsg.Left + lblMsg.Width, txtDATA(0).Left + txtDATA(0).Width))
        W6 = IsMax(W6, cmdCancelBtn.Left + cmdCancelBtn.Width)
        Me.Width = W6 + LftOstD * 2 + ScrnMgn * 2

        Me.Height = cmdOK.Top + cmdOK.Height + w0
        If cmdOK.Visible = False Then
            Me.Height = cmdOkBtn.Top + cmdOkBtn.Height + w0
        End If
        If OptQ <> 0 Then Me.Height = Me.Height + optSel(0).Height * OptQ + w0

        Me.Height = Me.Height + (ScrnMgn + W5)

    End Sub
    '日付データセット
    Private Sub SetDinDataDate(ByRef DinQ As Short, ByRef Dnam() As String, ByRef dt() As String, ByRef OptQ As Short, ByRef Opt() As String, ByRef ColQ As Short)
        Dim ExBtnWidth As Integer = mdlMain.BsBtnWidth 'ＯＫ・キャンセルボタン幅
        Dim ExBtnHeight As Integer = mdlMain.BsBtnHeight 'ＯＫ・キャンセルボタン高さ
        Dim BtnOfst As Integer = 2 'ボタン間隔
        Dim BtnImg As System.Drawing.Image
        Dim msg As String
        Dim mgn1 As Integer
        Dim w1 As Integer
        Dim i, w9 As Short

        Icon = MainIcon
        SetCtrlFont()

        Dim w3, w4, h4, w0, mgn0 As Integer

        GetStringSize(Me, "漢", Font.Name, Font.Size, w0, mgn0, System.Drawing.FontStyle.Regular)
        Dim LftOstD As Short = 30
        lblMsg.Left = LftOstD + 7

        'ラジオボタンの設定
        If OptQ > 0 Then
            ReDim optSel(OptQ - 1)
            For i = 1 To OptQ
                optSel(i - 1) = New System.Windows.Forms.RadioButton
                optSel(i - 1).Text = Opt(i)
            Next i
            Me.Controls.AddRange(optSel)
        End If

        Dim IntvlT As Short
        IntvlT = lblMsg.Top + lblMsg.Height + w0

        Dim HH As System.Drawing.Font = Font205.FontS
        Dim ff As System.Drawing.Font = Font205.FontM

        'テキストの幅をチェック
        GetStringSize(Me, "漢漢漢", ff.Name, ff.Size, mgn1, h4, System.Drawing.FontStyle.Regular)
        w1 = h4
        Dim XLft(DinQ - 1) As Short
        Dim j As Short
        For i = 1 To DinQ
            GetStringSize(Me, Dnam(i - 1), HH.Name, HH.Size, mgn1, w3, System.Drawing.FontStyle.Regular)
            GetStringSize(Me, dt(i - 1), ff.Name, ff.Size, mgn1, w4, System.Drawing.FontStyle.Regular)
            XLft(i - 1) = w3
            If h4 < w3 Then h4 = w3
            If w1 < w4 Then w1 = w4
        Next i


        Dim Rw As Short = CShort(DinQ \ ColQ)
        Dim IntLft As Short
        Dim mgn2 As Short
        Dim Rwof As Short
        ' Rows step down by 1.5 w0; IntLft is the top of the current row and, after the loop, of
        ' the last row, which places the buttons.
        mgn2 = CShort(w0 * 1.5)

        ReDim lblDATA(DinQ - 1)
        ReDim txtDATA(DinQ - 1)

        For i = 1 To Rw
            ' w9 is the running x position within a row; each label moves it to the label's right
            ' edge plus mgn0 for the next cell.
            w9 = LftOstD
            IntLft = CShort(IntvlT + (i - 1) * mgn2)
            For j = 1 To ColQ
                Rwof = CShort((i - 1) * ColQ + j - 1)


                txtDATA(Rwof) = New System.Windows.Forms.TextBox
                With txtDATA(Rwof)
                    SetDefaultTextBox(txtDATA(Rwof), 0, 0, -2, -2)
                    .Width = w1 + mgn0
                    .Height = CInt(w0 * 1.3)
                    .Left = w9
                    .Top = IntLft

                    .Text = dt(Rwof)
                    .Font = ff
                    .Visible = True
                    .TabIndex = Rwof
                    SetInBoxHandler(txtDATA(Rwof), True, True, True)
                    .Tag = Rwof
                End With
                lblDATA(Rwof) = New System.Windows.Forms.Label
                With lblDATA(Rwof)
                    .Width = XLft(Rwof)
                    ' The label starts a third of a margin right of its box and w0/3 lower than
                    ' the box top.
                    .Left = CInt(txtDATA(Rwof).Right + mgn0 / 3)
                    w9 = .Right + mgn0
                    .Top = CInt(IntLft + w0 / 3)
                    .Text = Dnam(Rwof)
                    .Font = HH
                    .Visible = True
                    .BorderStyle = 0
                    .Tag = Rwof
                End With

            Next j
        Next i
        Me.Controls.AddRange(lblDATA)
        Me.Controls.AddRange(txtDATA)
        Dim EXBtnH As Short
        If F12Flag Then
            EXBtnH = txtDATA(0).Height * 2
        Else
            EXBtnH = txtDATA(0).Height * 2
        End If

        'コマンドボタンの座標
        cmdOK.Visible = False
        ' Only the image buttons are used; with cmdOK hidden, the height calculation below falls
        ' back to cmdOkBtn.
        cmdCancel.Visible = False

        With cmdOkBtn
            ' With FkeySelF = 0 the buttons show Play2/Close2 images; otherwise they show the key
            ' they answer to, F12 or Enter for OK depending on F12Flag, and ESC for cancel.
            If FkeySelF = 0 Then
                BtnImg = My.Resources.Play2
            Else
                If F12Flag Then
                    BtnImg = My.Resources.F12
                Else
                    BtnImg = My.Resources.Enter
                End If

            End If
            msg = "実行"
            SetWtopButton(cmdOkBtn, BtnImg, msg, FkeySelF, 0, 1)
            .Width = ExBtnWidth
            .Height = ExBtnHeight
            ' Buttons go two text-box heights below the top of the last row, left-aligned with the
            ' grid.
            .Top = IntLft + EXBtnH
            .Left = LftOstD
            SetToolTip(cmdOkBtn, "この内容で確定します")
        End With

        With cmdCancelBtn
            If FkeySelF = 0 Then
                BtnImg = My.Resources.Close2
            Else
                BtnImg = My.Resources.ESC
            End If
            msg = "中止"
            SetWtopButton(cmdCancelBtn, BtnImg, msg, FkeySelF, 0, 1)

            .Width = ExBtnWidth
            .Height = ExBtnHeight
            .Top = cmdOkBtn.Top
            .Left = cmdOkBtn.Left + ExBtnWidth + BtnOfst
            If CancelBtnText <> "" Then .Text = CancelBtnText
            SetToolTip(cmdCancelBtn, "作業を中止して終了します")
        End With


        'ラジオボタンの座標
        If OptQ <> 0 Then
            IntvlT = CShort(cmdOK.Top + cmdOK.Height + w0)
            For i = 1 To OptQ
                optSel(i - 1).Top = IntvlT
                IntvlT = CShort(IntvlT + optSel(i - 1).Height)
                optSel(i - 1).Left = LftOstD
                optSel(i - 1).Font = Font205.FontSS
            Next i
        End If


        SetCtrlColor(DinQ, OptQ)

        Dim W5, H5, ScrnMgn As Integer
        GetWinSize(W5, H5, ScrnMgn)

        ' Width is taken from the last label of the first row, the grid's right edge, and adds
        ' LftOstD only once, unlike SetDinData.
        Dim W6 As Short = CShort(IsMax(lblMsg.Left + lblMsg.Width, lblDATA(ColQ - 1).Left + lblDATA(ColQ - 1).Width))
        W6 = IsMax(W6, cmdCancelBtn.Left + cmdCancelBtn.Width)
        Me.Width = W6 + LftOstD + ScrnMgn * 2

        Me.Height = CInt(cmdOK.Top + cmdOK.Height + w0 * 1.5)
        If cmdOK.Visible = False Then
            Me.Height = CInt(cmdOkBtn.Top + cmdOkBtn.Height + w0 * 1.5)
        End If

        If OptQ <> 0 Then Me.Height = Me.Height + optSel(0).Height * OptQ + w0

        Me.Height = Me.Height + (ScrnMgn + W5)


    End Sub

    'フォームにToolTipをセット
    Private Sub SetToolTip(ByVal ct As System.Windows.Forms.Control, ByVal msg As String)
        ToolTip1.SetToolTip(ct, msg)
    End Sub

    'コントロールフォントセット
    Private Sub SetCtrlFont()
        ' Falls back to Font205Default when no font set was given, and initializes it if that
        ' default is not initialized either; must run before SetDinData reads Font205.FontS and
        ' FontM.
        If Font205.InitializedFlag = False Then
            Font205 = Font205Default
        End If
        If Font205.InitializedFlag = False Then Font205.Initialize()
        '	フォームサイズ
        Me.Font = Font205.FontM
        '	見出し１
        lblMsg.Font = Font205.FontSp
        '	Ｂ　ボタン
        cmdCancelBtn.Font = Font205.FontSS
        cmdOkBtn.Font = Font205.FontSS
    End Sub
    'コントロールカラーセット
    Private Sub SetCtrlColor(ByVal DinQ As Short, ByVal OptQ As Short)
        Dim i As Short

        ' Same fallback as SetCtrlFont, using Color205Default.
        If Color205.InitializedFlag = False Then
            Color205 = Color205Default
        End If
        If Color205.InitializedFlag = False Then Color205.Initialize()

        '	フォーム
        SetColorFromOle(Me, -2, Color205.LightBack)
        '	ラジオボタン
        For i = 1 To OptQ
            SetColorFromOle(optSel(i - 1), -2, Color205.LightBack)
        Next i


        For i = 1 To DinQ
            SetColorFromOle(lblDATA(i - 1), Color205.Msg2, Color205.LightBack)
            SetColorFromOle(txtDATA(i - 1), Color205.Msg1, -2)
        Next i
        '   実行ボタン
        If BtnBackColorFlag = 1 Then
            Dim bc As Integer
            bc = BtnBorderColOfst
            BtnBorderColOfst = &H505050
            SetBtnTPColor(cmdOkBtn, Color205, -2, -2, 1)
            SetBtnTPColor(cmdCancelBtn, Color205, -2, -2, 1)
            BtnBorderColOfst = bc
        Else
            SetColorFromOle(cmdOkBtn, Color205.ButtonFore, Color205.ButtonBack)
            SetColorFromOle(cmdCancelBtn, Color205.ButtonFore, Color205.ButtonBack)
        End If
        '	見出し１
        SetColorFromOle(lblMsg, Color205.Msg1, -2)
    End Sub
    'ダイアログカラーをセット
    Public Sub SetDinColor(ByRef DinQ As Short, ByRef col1 As Integer, Optional ByRef col2 As Integer = -2, Optional ByRef col3 As Integer = -2)

    End Sub

    'データ入れる関数
    Public Function DataIn(ByRef DinQ As Short, ByRef Dnam() As String, ByRef dt() As String) As Short
        Dim OptQ, OptOn As Short
        OptQ = 0
        OptOn = 0
        DataIn = DataInX(DinQ, Dnam, dt, "該当データを入力してください。", "データ入力", OptQ, OptOn)
    End Function

    '選択肢付データイン
    Public Function DataInOpt(ByRef DinQ As Short, ByRef Dnam() As String, ByRef dt() As String, ByRef msg As String, ByRef ttl As String, ByRef cmd1 As String, ByRef cmd2 As String, ByRef X As Short, ByRef Y As Short, ByRef OptQ As Short, ByRef Opt() As String, ByRef OptOn() As Boolean) As Short


    End Function

    'データを入力する。中止時は -1 を返す
    Public Function DataInX(ByRef DinQ As Short, ByRef Dnam() As String, ByRef dt() As String, ByRef msg As String, ByRef ttl As String, ByRef X As Short, ByRef Y As Short) As Short
        ' Static, so the last position survives between calls on the same form object.
        Static otlLeft As Short
        Static otlTop As Short
        Dim i As Short
        Dim Opt(0) As String
        lblMsg.Text = msg
        Me.Text = ttl

        cmdOK.Visible = False
        cmdCancel.Visible = False
        cmdOkBtn.Visible = True
        cmdCancelBtn.Visible = True
        ' Enter triggers OK only when Key205.Type is 0; Escape is always the cancel button.
        If Key205.Type = 0 Then Me.AcceptButton = cmdOkBtn '1.01g
        Me.CancelButton = cmdCancelBtn
        Opt(0) = ""
        Call SetDinData(DinQ, Dnam, dt, 0, Opt)

        ' Assume cancel until an OK handler clears it, so closing the window any other way counts
        ' as cancel.
        CancelF = True

        If X = 0 And Y = 0 Then
            CenterForm2(Me, frmMain)
        Else
            If X > 0 Then
                Me.Left = X
                Me.Top = Y
            Else
                Me.Left = otlLeft
                Me.Top = otlTop
            End If
        End If


        System.Windows.Forms.Application.DoEvents()
        Me.ShowDialog()

        ' The controls are read after ShowDialog returns; on the OK path the form was only hidden,
        ' so the text boxes still hold the entered values.
        otlLeft = Me.Left
        otlTop = Me.Top
        If CancelF Then
            Me.Close()
            DataInX = -1
        Else
            For i = 1 To DinQ
                dt(i - 1) = txtDATA(i - 1).Text
            Next i
            Me.Close()
            DataInX = 0
        End If
    End Function
    'dataを日付として入力する。
    Public Function DataInXDate(ByRef DinQ As Short, ByRef Dnam() As String, ByRef dt() As String, ByRef msg As String, ByRef ttl As String, ByRef cmd1 As String, ByRef cmd2 As String, ByRef X As Short, ByRef Y As Short, ByRef ColQ As Short) As Short
        Static otdLeft As Short
        Static otdTop As Short
        Dim i As Short
        Dim Opt(0) As String
        Dim ErrMsg As String

        lblMsg.Text = msg
        Me.Text = ttl
        cmdOK.Text = cmd1
        cmdCancel.Text = cmd2

        Opt(0) = ""
        Call SetDinDataDate(DinQ, Dnam, dt, 0, Opt, ColQ)

        CancelF = True

        If X = 0 And Y = 0 Then
            CenterForm2(Me, frmMain)
        Else
            If X > 0 Then
                Me.Left = X
                Me.Top = Y
            Else
                Me.Left = otdLeft
                Me.Top = otdTop
            End If
        End If

        System.Windows.Forms.Application.DoEvents()

        Do
            Me.ShowDialog()

            otdLeft = Me.Left
            otdTop = Me.Top
            If CancelF Then
                Me.Close()
                DataInXDate = -1
                Exit Function
            Else
                ' dt is overwritten on every OK, even when the date is then rejected.
                For i = 1 To DinQ
                    dt(i - 1) = txtDATA(i - 1).Text
                Next i
            End If
            ' Parts are padded with Format and Val, e.g. 2024, 2, 30 gives 2024/02/30, which
            ' CheckDate then judges; an empty part becomes 0. With ColQ other than 3 the day is
            ' fixed to 01 so a year-month entry can be checked.
            ErrMsg = Format(Val(dt(0)), "0000") & "/" & Format(Val(dt(1)), "00")
            If ColQ = 3 Then
                ErrMsg = ErrMsg & "/" & Format(Val(dt(2)), "00")
            Else
                ErrMsg = ErrMsg & "/01"
            End If
            If CheckDate(ErrMsg) <> 0 Then
                MsgBox("日付が異常です")
            Else
                Me.Close()
                DataInXDate = 0
                Exit Do
            End If
        Loop
    End Function
    'Date(1993/01/01 形式）を入力する。
    '引き渡し文字列の日付を西暦。月、日に分ける。
    Public Function DateInYMD(ByRef msg As String, ByVal dIn As String, ByRef dOut As String) As Short
        Dim i As Short
        Dim itm(2) As String
        Dim itmOut(2) As String
        Dim bar As String

        itm(0) = "年"
        itm(1) = "月"
        itm(2) = "日"

        If Len(dIn) = 10 Then
            i = 4
        Else
            i = 2
        End If
        itmOut(0) = LeftAsc(dIn, i)
        itmOut(1) = Mid(dIn, i + 2, 2)
        itmOut(2) = RightAsc(dIn, 2)
        bar = Mid(dIn, i + 1, 1)
        DateInYMD = DataInXDate(3, itm, itmOut, msg, "日付入力", " 入力確定 ", " 中 止 ", 0, 0, 3)
        If DateInYMD <> 0 Then Exit Function
        dOut = Format(Val(itmOut(0)), New String("0"c, i)) & bar & Format(Val(itmOut(1)), "00") & bar & Format(Val(itmOut(2)), "00")
        DateInYMD = 0
    End Function

    'Date(1993/01 形式）を入力する。
    '引き渡し文字列の日付を西暦、月に分ける。
    Public Function DateInYM(ByRef msg As String, ByVal dIn As String, ByRef dOut As String) As Short
        Dim i As Short
        Dim itm(1) As String
        Dim itmOut(1) As String
        Dim bar As String

        itm(0) = "年"
        itm(1) = "月"

        If Len(dIn) = 7 Then
            i = 4
        Else
            i = 2
        End If
        itmOut(0) = LeftAsc(dIn, i)
        itmOut(1) = RightAsc(dIn, 2)
        bar = Mid(dIn, i + 1, 1)
        DateInYM = DataInXDate(2, itm, itmOut, msg, "日付入力", " 入力確定 ", " 中 止 ", 0, 0, 2)
        If DateInYM <> 0 Then Exit Function
        dOut = Format(Val(itmOut(0)), New String("0"c, i)) & bar & Format(Val(itmOut(1)), "00")
        DateInYM = 0
    End Function

End Class
