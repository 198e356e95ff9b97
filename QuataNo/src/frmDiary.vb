' Edits one diary entry in a form with a date area (button, date label and a hidden month
' calendar), a title box, and a rich-text body with a formatting and clipboard toolbar, plus
' Register, Delete and Cancel buttons. FormSet prepares everything before the form is shown: it
' builds the toolbar, applies fonts, restores the saved size and position, lays controls out top
' to bottom, and then colours and sizes them. The outcome goes back through the shared DiaryRetSel
' (0 register, 1 delete, -1 cancel), and the form hides instead of closing. Every edit sets the
' shared DiaryChngF, which is checked before changes are discarded or the date is switched through
' DiaryOff and DiaryOn.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Imports BaseLib205
Partial Friend Class frmDiary
    Inherits System.Windows.Forms.Form

    Const tlsIconQ As Integer = 2
    Friend tlsIcon(tlsIconQ - 1) As ToolStrip
    ''' <summary>
    ''' Each member's value (0 to 6) is both an index into TlbBtn and the Tag of that button, which
    ''' tlbBtn_Click reads back.
    ''' </summary>
    Enum DrTlb
        FontNm
        ColorNm
        CutNm
        CopyNm
        PasteNm
        UndoNm
        RedoNm
    End Enum

    'ツールバー用
    Public TitleFocusF As Boolean = False   '０なら日記本文、−１なら日記タイトル
    ''' <summary>
    ''' Equals the number of DrTlb members; ToolBarSet creates exactly this many buttons, and the
    ''' loops over TlbBtn depend on it.
    ''' </summary>
    Public Const MaxTlbBtn As Integer = 7
    Public TlbBtn() As System.Windows.Forms.ToolStripButton
    Public TlbBtn2() As System.Windows.Forms.ToolStripButton
    ''' <summary>
    ''' fResizeF is nonzero only while FormSet restores the size, so the Resize handler does nothing
    ''' then. BottomSpace is computed once in FormSet and used by ResizeSet.
    ''' </summary>
    Dim fResizeF, BottomSpace As Short

    ''' <summary>
    ''' Set when the help window is opened, so that closing paths and Alt+F4 also call CloseHhelp.
    ''' </summary>
    Dim SubHelpOnF As Boolean = False
    Dim PsnMode, textPos As Short
    Dim PsWd(1) As String
    ''' <summary>
    ''' Filled by SetFont and SetColor, which must run before FormSet because SetCtrlFont and
    ''' SetCtrlColor read these then.
    ''' </summary>
    Dim Font205 As FontStrct, Color205 As ColorStrct
    Sub SetFont(ByVal FT As FontStrct)
        Font205 = FT
    End Sub
    Sub SetColor(ByVal CS As ColorStrct)
        Color205 = CS
    End Sub
    ''' <summary>
    ''' Falls back to Font205Default and, if that is not initialized either, initializes it in
    ''' place. It needs TlbBtn to exist, so ToolBarSet must run first.
    ''' </summary>
    Private Sub SetCtrlFont()
        With Me
            If Not Font205.InitializedFlag Then Font205 = Font205Default
            If Not Font205.InitializedFlag Then Font205.Initialize()
            .Font = Font205.FontMp
            .lblDate.Font = Font205.FontS
            .lblOnePtHelp.Font = Font205.FontSSp
            .cmdHelp.Font = Font205.FontSS
            .cmdReg.Font = Font205.FontSS
            .cmdDel.Font = Font205.FontSS
            .cmdCancel.Font = Font205.FontSS
            .cmdDate.Font = Font205.FontSS
            .rtfData.Font = Font205.FontS
            .txtTitle.Font = Font205.FontMp
            .lblTitle.Font = Font205.FontSp
            Dim BoldFont As Font
            Dim ctn As Short
            With .lblTitle.Font
                ' Builds a bold copy of the label's current font that keeps its family, size and
                ' any other style bits.
                BoldFont = New Font(.FontFamily, .Size, .Style Or FontStyle.Bold)
                Me.lblTitle.Font = BoldFont
            End With
            'ツールバー設定
            For ctn = 0 To MaxTlbBtn - 1
                TlbBtn(ctn).Font = Font205.FontSSSp
            Next
        End With
    End Sub
    ''' <summary>
    ''' Uses the same fallback as SetCtrlFont: the default colour set first, then in-place
    ''' initialization.
    ''' </summary>
    Private Sub SetCtrlColor()
        Dim cntnm As Short
        With Me
            If Not Color205.InitializedFlag Then Color205 = Color205Default
            If Not Color205.InitializedFlag Then Color205.Initialize()
            SetColorFromOle(Me, -2, Color205.LightBack)
            SetColorFromOle(.lblDate, Color205.ButtonFore, Color205.LightBack)

            ' lblDate sits inside picDateFrame, so a transparent back lets the frame's DarkBack
            ' show through behind the date.
            .lblDate.BackColor = Color.Transparent

            SetColorFromOle(.picDateFrame, -2, Color205.DarkBack)
            SetColorFromOle(.lblOnePtHelp, Color205.HelpFore, Color205.HelpBack)
            SetColorFromOle(.picHelpFrame, -2, Color205.HelpFrame)
            SetColorFromOle(.lblTitle, Color205.HelpFore, -2)
            .lblTitle.BackColor = Color.Transparent
            SetColorFromOle(.txtTitle, Color205.Msg1, Color205.WhiteBack)
            SetColorFromOle(.rtfData, Color205.Msg1, Color205.WhiteBack)
            ' The global border offset is changed only for these five buttons and restored
            ' afterwards, so other forms that read it keep their value.
            If BtnBackColorFlag = 1 Then
                Dim OldColor As Int32 = BtnBorderColOfst
                BtnBorderColOfst = 5263440
                SetBtnTPColor(.cmdHelp, Color205, -2, -2, 1)
                SetBtnTPColor(.cmdDel, Color205, -2, -2, 1)
                SetBtnTPColor(.cmdReg, Color205, -2, -2, 1)
                SetBtnTPColor(.cmdCancel, Color205, -2, -2, 1)
                SetBtnTPColor(.cmdDate, Color205, -2, -2, 1)
                BtnBorderColOfst = OldColor
            Else
                SetColorFromOle(.cmdHelp, Color205.HelpBtnFore, Color205.HelpBtnBack)
                SetColorFromOle(.cmdDel, Color205.ButtonFore, Color205.ButtonBack)
                SetColorFromOle(.cmdReg, Color205.ButtonFore, Color205.ButtonBack)
                SetColorFromOle(.cmdCancel, Color205.ButtonFore, Color205.ButtonBack)
                SetColorFromOle(.cmdDate, Color205.HelpBtnFore, Color205.ButtonBack)
            End If

            '選択ボタン部分
            picMenu.BackColor = Color.Transparent
            'ツールバー設定
            For cntnm = 0 To MaxTlbBtn - 1
                ' Toolbar buttons get their font again here, together with the foreground colour,
                ' so the two stay in step after a colour change.
                With TlbBtn(cntnm)
                    .Font = Font205.FontSSSp
                    .ForeColor = ColorTranslator.FromOle(Color205.ButtonFore)
                End With
            Next

        End With
    End Sub
    ''' <summary>
    ''' Must be called before the form is shown. Everything below is placed using the text height ty
    ''' and width tx of one full-width character, and BtnSet, SetCtrlColor and ResizeSet run last
    ''' because they need the finished controls.
    ''' </summary>
    Sub FormSet()

        Dim Img As Image, nm0 As String

        Dim txtMgl As Integer = 20 'テキスト左端マージン
        Dim txtMgt As Integer = 20 'テキスト上端マージン
        Dim txtMgr As Integer = 20 'テキスト右端マージン

        Dim Btm, Lft, X1, Y1, ty, tx, hgh, wdh As Integer
        Dim Pw As Short

        Icon = MainIcon
        Text = DiaryDispName

        ToolBarSet()
        '初期のループでフォント、色情報を渡す。

        SetCtrlFont()
        ' ty and tx come out as the pixel height and width of one full-width character and act as
        ' the layout units.
        GetStringSize(Me, "漢", Me.Font.Name, Me.Font.Size, ty, tx, FontStyle.Regular)
        ' Guards frmDiary_Resize while the window state, size and position are applied below.
        fResizeF = 1
        Me.WindowState = CType(IT.WstatDiary, FormWindowState)
        If Me.WindowState = FormWindowState.Normal Then
            ' A saved size outside 300 to the maximum is replaced: the width becomes 810 (690 +
            ' 120) and the height 635 (570 + 65).
            If IT.FormWidth(3) > MaxFormWidth Or IT.FormWidth(3) < 300 Then IT.FormWidth(3) = 690 + 120
            If IT.FormHeight(3) > MaxFormHeight Or IT.FormHeight(3) < 300 Then IT.FormHeight(3) = 570 + 65
            Me.Width = IT.FormWidth(3)
            Me.Height = IT.FormHeight(3)
            ' The saved position is used only if the left edge is greater than minus half the
            ' width and the top is greater than -10. With a width of 810, X must exceed -405;
            ' otherwise the form is centred and raised by 100 pixels.
            If IT.FormPosX(3) > (Me.Width * -1 / 2) And IT.FormPosY(3) > -10 Then
                Me.Left = IT.FormPosX(3)
                Me.Top = IT.FormPosY(3)
            Else
                Me.Left = (Screen.PrimaryScreen.Bounds.Width - Me.Width) \ 2 '
                Me.Top = (Screen.PrimaryScreen.Bounds.Height - Me.Height) \ 2 - 100

            End If
        End If
        fResizeF = 0

        '日付選択エリア
        Pw = tx * 6
        ' For example, with tx = 12, Pw is 72. It becomes 84 when IoDspSize is negative.
        If IT.IoDspSize < 0 Then Pw = Pw + tx

        ' The date row starts one character height below the toolbar.
        Btm = tlsSel.Bottom + ty
        ' When FkeySelF is nonzero, the button shows the F2 image that matches its shortcut in the
        ' KeyDown handlers instead of the calendar icon.
        If FkeySelF = 0 Then
            Img = My.Resources.Calendar_schedule
        Else
            Img = My.Resources.F2
        End If
        nm0 = "日付設定"
        SetWtopButton(cmdDate, Img, nm0, FkeySelF, 0, 1)
        With cmdDate
            .Parent = picDateFrame
            .Width = Pw
            .Height = BsBtnHeight
            .Top = -1
            .Left = -1
        End With
        SetToolTip(cmdDate, "ここで日付を選択します")

        ' The placeholder date makes the auto-sized label as wide as a full date string, so the
        ' frame width computed from it fits any real date.
        With lblDate
            .Parent = picDateFrame
            .AutoSize = True
            .Text = "0000年00月00日"
            ' Centres the label vertically against the date button. The -1 matches the button's
            ' own -1 offset.
            Y1 = CShort((cmdDate.Height - .Height) / 2)
            .Top = Y1 - 1
            .Left = cmdDate.Right + 2
        End With
        SetToolTip(lblDate, "現在表示中の日記の日付です（クリックで日付選択）")

        With picDateFrame
            .Visible = True
            .Top = Btm
            .Left = txtMgl

            .BorderStyle = BorderStyle.FixedSingle
            .Width = lblDate.Right + 4
            .Height = cmdDate.Height
            ' The frame's bottom and right edges become the anchors: the title label and box align
            ' to Btm, and the title starts after Lft.
            Btm = .Bottom
            Lft = .Right
        End With

        ' The calendar stays hidden until cmdDate toggles it, and it opens just under the date
        ' frame.
        With mclDiary
            .Visible = False
            .Width = 100
            .Height = 100
            ' Mono sizes a day cell to the font's line spacing and draws no day name or number taller than
            ' the cell, as every one is in the IPA font "ＭＳ ゴシック" maps to (ascent + descent above spacing).
            .Font = New Font(If(Type.GetType("Mono.Runtime") Is Nothing, "ＭＳ ゴシック", "DejaVu Sans"), 20, FontStyle.Bold)
            .ShowToday = True
            .ShowTodayCircle = False
            ' The earliest date is built as a "y/m/d" string and parsed by CDate. The display
            ' start date is used only when FstYear is zero.
            If HhaInf.FstYear = 0 Then
                .MinDate = CDate(Format(HhaInf.DspYear1, "") & "/" & Format(HhaInf.DspMonth1, "") & "/" & Format(HhaInf.DspDay1, ""))
            Else
                .MinDate = CDate(Format(HhaInf.FstYear, "") & "/" & Format(HhaInf.FstMonth, "") & "/" & Format(HhaInf.FstDay, ""))
            End If
            ' The latest selectable date is December 31 of the largest of the current year,
            ' LstYear and DspYear2.
            Dim toY As Short = CShort(Today.Year)
            If toY < HhaInf.LstYear Then toY = HhaInf.LstYear
            If toY < HhaInf.DspYear2 Then toY = HhaInf.DspYear2
            .MaxDate = CDate(Format(toY, "") & "/12/31")

            .Top = picDateFrame.Bottom + 1
            .Left = picDateFrame.Left
            ' Only one day can be selected, so SelectionStart is the chosen date that
            ' cmdDate_Click reads.
            .MaxSelectionCount = 1
        End With


        With lblTitle
            .AutoSize = True
            .Text = "タイトル"
            .Left = Lft + tx
            ' The label's bottom sits 3 pixels above the date frame's bottom line.
            .Top = Btm - .Height - 3
            Lft = .Right
        End With

        With txtTitle
            ' Pads the title by 30% of ty above and below. For example, ty = 12 gives Y1 = 4 and a
            ' height of 20.
            Y1 = CInt(ty * 0.3)

            .SendToBack()
            .AutoSize = False

            .BorderStyle = BorderStyle.FixedSingle
            .TextAlign = HorizontalAlignment.Left
            .Height = ty + (Y1 * 2)
            .Width = tx * 20
            .Left = Lft + 2
            ' The box's bottom lines up with the bottom of the date frame.
            .Top = Btm - .Height
            TextBoxPadding(txtTitle, Y1, Y1)
        End With
        SetInBoxHandler(txtTitle, False, True, False)
        SetToolTip(txtTitle, "日記のタイトルを入力（ここをクリックすると入力可能になります）")

        With rtfData
            .LanguageOption = RichTextBoxLanguageOptions.UIFonts
            .Top = Btm + 2
            .Left = txtMgl
            Lft = .Left + .Width
            .ScrollBars = RichTextBoxScrollBars.Both
            .WordWrap = False
            ' Reserves the bottom margin, status bar, window frame and title bar, so ResizeSet can
            ' take the body height straight from the form height.
            BottomSpace = CShort(txtMgr + SbarHeight + WinFrameWidth + WinTitleHeight)
        End With
        SetInBoxHandler(rtfData, False, True, False)
        SetToolTip(rtfData, "日記の内容を自由に入力してください（ここをクリックすると入力可能になります）")

        ' Either the bare help button or the help frame holding it is placed at the left margin,
        ' depending on which one OnePtHelpSet made visible.
        OnePtHelpSet(1)
        If OnePtHelpF = 0 Then
            cmdHelp.Left = txtMgl
        Else
            picHelpFrame.Left = txtMgl
        End If
        SetToolTip(cmdHelp, "日記に関する説明画面を表示")

        ' BtnSet must size picMenu before ResizeSet right-aligns it, and the buttons must exist
        ' before SetCtrlColor colours them.
        BtnSet()
        SetCtrlColor()
        ResizeSet()
        Exit Sub

    End Sub
    Private Sub SetToolTip(ByVal ct As Control, ByVal msg As String)
        ToolTip1.SetToolTip(ct, msg)
    End Sub
    ''' <summary>
    ''' The body width is the form width less twice the left margin and both frame edges. With width
    ''' 810, left 20 and WinFrameWidth 8, it is 810 - 40 - 16 = 754. The help control and the button
    ''' panel sit 1 pixel below the body, with the panel's right edge on the body's right edge.
    ''' </summary>
    Sub ResizeSet()
        With rtfData
            .Width = Me.Width - .Left * 2 - WinFrameWidth * 2
            .Height = Me.Height - .Top - BottomSpace
        End With
        If OnePtHelpF = 0 Then
            With cmdHelp
                .Top = rtfData.Bottom + 1
            End With
        Else
            With picHelpFrame
                .Top = rtfData.Bottom + 1
            End With
        End If

        With picMenu
            .top = rtfData.Bottom + 1
            .Left = rtfData.Right - .Width
        End With
    End Sub
    ''' <summary>
    ''' With OnePtHelpF = 0 only the help button is placed on the form. Otherwise a frame holds the
    ''' button and a two-line hint beside it. The hint is as wide as the text plus two character
    ''' widths plus tgw, so a 400-pixel text with W2 = 12 gives 424, or 429 when IoDspSize is
    ''' negative.
    ''' </summary>
    Private Sub OnePtHelpSet(ByVal picInt As Short)
        Dim nm0 As String, Img As Image, W1 As Integer = BsBtnWidth, H1 As Integer = BsBtnHeight
        Dim M1 As Integer, W2 As Integer, H2 As Integer

        If FkeySelF = 0 Then
            Img = My.Resources.Help
        Else
            Img = My.Resources.F1
        End If
        nm0 = "説明"
        SetWtopButton(cmdHelp, Img, nm0, FkeySelF, 0, 1)

        If OnePtHelpF = 0 Then
            picHelpFrame.Visible = False
            lblOnePtHelp.Visible = False

            With cmdHelp
                .Parent = Me
                .Width = W1
                .Height = H1
            End With
        Else
            With lblOnePtHelp
                Dim txw As Integer, tgw As Integer
                .Visible = True
                .Parent = picHelpFrame

                ' H2 and W2 are the height and width of one full-width character in the hint's
                ' font. The label height is H2 * 2 because the hint has two lines.
                GetStringSize(lblOnePtHelp, "漢", .Font.Name, .Font.Size, H2, W2, FontStyle.Regular)
                If IT.IoDspSize >= 0 Then
                    .Padding = New Padding(0, 2, 0, 0)
                    tgw = 0
                Else
                    .Padding = New Padding(0, 0, 0, 0)
                    tgw = 5
                End If

                .Text = " [日付]を選択すると、該当データがあれば、読み込んで表示します" & vbCrLf _
                            & " 内容(とタイトル)を入力・訂正後[登録]ボタンで終了します"

                GetStringSize(lblOnePtHelp, .Text, .Font.Name, .Font.Size, M1, txw, FontStyle.Regular)
                .Width = txw + W2 * 2 + tgw
                .Height = H2 * 2

                .Top = 1
                .Left = W1
            End With
            With cmdHelp
                .Parent = picHelpFrame
                .Top = 0
                .Left = 0
                .Width = W1
                ' The button is at least as tall as the two-line hint plus 2, and never shorter
                ' than the standard button height.
                .Height = IsMax(lblOnePtHelp.Height + 2, H1)
            End With
            With picHelpFrame
                .Visible = True
                .BorderStyle = BorderStyle.None
                .Width = lblOnePtHelp.Right + 1
                .Height = cmdHelp.Height
            End With
        End If
    End Sub
    ''' <summary>
    ''' Places Register, Delete and Cancel left to right inside picMenu with 1-pixel gaps, then fits
    ''' picMenu around them. With BsBtnWidth 80 the lefts are 0, 81 and 162, and the panel is 242
    ''' wide.
    ''' </summary>
    Private Sub BtnSet()
        Dim nm0 As String, Img As Image
        Dim Lft, Btm As Short

        Lft = 0
        Btm = 0
        If FkeySelF = 0 Then
            Img = My.Resources.Play2
        Else
            Img = My.Resources.F12
        End If
        nm0 = "登録"
        SetWtopButton(cmdReg, Img, nm0, FkeySelF, 0, 1)
        With cmdReg
            .Parent = picMenu
            .Height = BsBtnHeight
            .Width = BsBtnWidth
            .Top = Btm
            .Left = Lft
            Lft = .Left + .Width + 1
        End With
        SetToolTip(cmdReg, "入力した内容を登録して終了します")

        If FkeySelF = 0 Then
            Img = My.Resources.DeleteTable
        Else
            Img = My.Resources.F4
        End If
        nm0 = "削除"
        SetWtopButton(cmdDel, Img, nm0, FkeySelF, 0, 1)
        With cmdDel
            .Parent = picMenu
            .Height = BsBtnHeight
            .Width = BsBtnWidth
            .Top = Btm
            .Left = Lft
            Lft = .Left + .Width + 1
        End With
        SetToolTip(cmdDel, "現在の日付の日記を削除します")

        If FkeySelF = 0 Then
            Img = My.Resources.Close
        Else
            Img = My.Resources.ESC
        End If
        nm0 = "中止"
        SetWtopButton(cmdCancel, Img, nm0, FkeySelF, 0, 1)
        With cmdCancel
            .Parent = picMenu
            .Height = BsBtnHeight
            .Width = BsBtnWidth
            .Top = Btm
            .Left = Lft
            Lft = .Left + .Width
            Btm = .Top + .Height
        End With
        SetToolTip(cmdCancel, "入力した内容をキャンセルして（登録せずに）終了します")

        With picMenu
            .BorderStyle = BorderStyle.None
            .Width = Lft
            .Height = Btm
        End With

    End Sub
    'ツールバータイトル
    Private Sub ToolBarSet()
        ' Buttons are created only when the strip has fewer than MaxTlbBtn items, so a repeated
        ' FormSet reuses them. Their texts and images are reassigned on every call.
        tlsSel.Visible = False
        Dim ctn As Integer
        With tlsSel
            .Stretch = False
            .Visible = True

            If .Items.Count < MaxTlbBtn Then
                .ShowItemToolTips = True
                .ImageScalingSize = New Size(16, 16)
                .AutoSize = False
                .Height = 20
                ReDim TlbBtn(MaxTlbBtn - 1)
                For ctn = 0 To MaxTlbBtn - 1
                    TlbBtn(ctn) = New System.Windows.Forms.ToolStripButton
                    With TlbBtn(ctn)
                        ' Tag holds the DrTlb index that tlbBtn_Click converts back to choose the
                        ' action.
                        .Tag = ctn
                        ' Removing the handler before adding it keeps the click from being wired
                        ' twice.
                        RemoveHandler .Click, AddressOf tlbBtn_Click
                        AddHandler .Click, AddressOf tlbBtn_Click
                        .AutoSize = True
                        .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                        .TextImageRelation = TextImageRelation.ImageBeforeText
                        .Margin = New Padding(0, 0, 3, 0)
                        .Alignment = ToolStripItemAlignment.Left
                    End With
                Next
                .Items.AddRange(TlbBtn)
            End If
        End With

        'ツールバー設定
        TlbBtn(DrTlb.FontNm).Text = "ﾌｫﾝﾄ"
        TlbBtn(DrTlb.FontNm).ToolTipText = "文字ﾌｫﾝﾄを変更します"

        TlbBtn(DrTlb.ColorNm).Text = "色"
        TlbBtn(DrTlb.ColorNm).ToolTipText = "文字色を変更します"

        TlbBtn(DrTlb.CutNm).Text = "切り取り"
        TlbBtn(DrTlb.CutNm).ToolTipText = "文字列を切り取ります"

        TlbBtn(DrTlb.CopyNm).Text = "ｺﾋﾟｰ"
        TlbBtn(DrTlb.CopyNm).ToolTipText = "文字列をコピーします"

        TlbBtn(DrTlb.PasteNm).Text = "貼り付け"
        TlbBtn(DrTlb.PasteNm).ToolTipText = "文字列を貼り付けます"

        TlbBtn(DrTlb.UndoNm).Text = "元に戻す"
        TlbBtn(DrTlb.UndoNm).ToolTipText = "直前の処理を元に戻します"

        TlbBtn(DrTlb.RedoNm).Text = "やり直し"
        TlbBtn(DrTlb.RedoNm).ToolTipText = "戻した処理をやり直します"
        ' ctn runs from 1 to MaxTlbBtn, so ctn - 1 covers indices 0 to 6.
        For ctn = 1 To MaxTlbBtn + 1 - 1
            With TlbBtn(ctn - 1)
                Select Case ctn - 1
                    Case DrTlb.FontNm
                        .Image = My.Resources.Font
                    Case DrTlb.ColorNm
                        .Image = My.Resources.Color_font
                    Case DrTlb.CutNm
                        .Image = My.Resources.Cut
                    Case DrTlb.CopyNm
                        .Image = My.Resources.Copy
                    Case DrTlb.PasteNm
                        .Image = My.Resources.Paste
                    Case DrTlb.UndoNm
                        .Image = My.Resources.Edit_Undo
                    Case DrTlb.RedoNm
                        .Image = My.Resources.Edit_Redo
                End Select
            End With
        Next

    End Sub

    ''' <summary>
    ''' Coming back from help, the flag is only cleared and focus is left alone. This also ends the
    ''' wait loop in cmdHelp_Click. Otherwise KeyPreview lets the form's KeyDown see function keys
    ''' first, and focus returns to the title or the body.
    ''' </summary>
    Private Sub frmDiary_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        If HelpFocusOnFlag = True Then
            HelpFocusOnFlag = False
        Else
            KeyPreview = True

            If TitleFocusF Then 'タイトルにフォーカスがあった
                txtTitle.Focus()
            Else
                rtfData.Focus()
            End If

        End If
    End Sub

    ''' <summary>
    ''' A hidden form closes without interference. A user close (the title-bar button or Alt+F4) is
    ''' cancelled and goes through the Cancel logic, which may prompt and then hide. Other close
    ''' reasons pass.
    ''' </summary>
    Private Sub frmDiary_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Me.Visible = False Then
        ElseIf e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            cmdCancel_Click(cmdCancel, New System.EventArgs())
        End If
    End Sub

    ''' <summary>
    ''' Alt+F4 with help open closes only the help. When FkeySelF = 0, every key from F2 to F12 is
    ''' ignored, but Escape and F1 still work. F3 and F5 to F11 are never mapped.
    ''' </summary>
    Private Sub frmDiary_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim KeyCd As Short = e.KeyCode
        If (e.Alt) And KeyCd = Keys.F4 Then
            If SubHelpOnF Then
                e.Handled = True
                CloseHhelp()
                SubHelpOnF = False
            End If
            Exit Sub
        Else
            If IT.FkeySelF = 0 Then '非表示
                Select Case KeyCd
                    Case Keys.F2 To Keys.F12
                        Exit Sub
                End Select
            End If
            Select Case KeyCd
                Case Keys.Escape
                    FkeyToButton(cmdCancel, e)
                Case Keys.F1
                    CloseHhelp()
                    FkeyToButton(cmdHelp, e)
                Case Keys.F2
                    FkeyToButton(cmdDate, e)
                Case Keys.F4
                    FkeyToButton(cmdDel, e)
                Case Keys.F12
                    FkeyToButton(cmdReg, e)
            End Select
        End If
    End Sub


    ''' <summary>
    ''' While the calendar is open, Cancel or Escape only closes it and resets its selection to the
    ''' date shown in lblDate. With unsaved changes, a prompt result of 1 keeps the form open;
    ''' otherwise -1 is returned and the form hides.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        With mclDiary
            If .Visible Then
                .Visible = False
                .SetDate(CDate(DateConv(DateConvWide(Me.lblDate.Text, 1, True), "/")))
                rtfData.Focus()
                Exit Sub
            End If
        End With


        If DiaryChngF Then
            If frmMSG.MsgYesNo("変更内容をすべてキャンセルして作業を終了してもよいですか？", "登録変更キャンセルの確認", Me, 0, 0, 0) = 1 Then
                rtfData.Focus()
                Exit Sub
            End If
        End If

        DiaryRetSel = -1
        If SubHelpOnF Then CloseHhelp()

        Me.Hide()
    End Sub

    ''' <summary>
    ''' Register asks for no confirmation; the caller sees 0 in DiaryRetSel.
    ''' </summary>
    Private Sub cmdReg_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdReg.Click
        DiaryRetSel = 0
        If SubHelpOnF Then CloseHhelp()
        Me.Hide()
    End Sub

    ''' <summary>
    ''' The prompt opens with focus on the NO button. As in Cancel, a result of 1 leaves the form
    ''' open.
    ''' </summary>
    Private Sub cmdDel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDel.Click
        frmMSG.MsgFocusNm = 2 'フォーカスをＮＯのボタンにセットする
        If frmMSG.MsgYesNo("この日付のダイアリーをすべて削除してもよいですか？", "削除の確認", Me, 0, 0, 0) = 1 Then
            rtfData.Focus()
            Exit Sub
        End If
        DiaryRetSel = 1
        If SubHelpOnF Then CloseHhelp()
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Opens help at context 1100. Unless HelpNonFocusF is set, it pumps messages until
    ''' HelpFocusOnFlag is cleared, which frmDiary_Activated does when the form regains focus.
    ''' </summary>
    Private Sub cmdHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        Beep()
        SubHelpOnF = True
        ShowHhelpCT(Me.Handle.ToInt32, SubHelpFile, 1100)
        If HelpNonFocusF = False Then
            Do While HelpFocusOnFlag
                Application.DoEvents()
            Loop
        End If
        rtfData.Focus()
    End Sub

    ''' <summary>
    ''' Skipped during FormSet's sizing, while hidden and while minimized. In the normal state each
    ''' side is clamped to the range 300 to the maximum before ResizeSet lays the controls out
    ''' again.
    ''' </summary>
    Private Sub frmDiary_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        If fResizeF Then Exit Sub
        With Me
            If .Visible = False Or Me.WindowState = FormWindowState.Minimized Then Exit Sub
            If Me.WindowState = FormWindowState.Normal Then
                If Me.Width > MaxFormWidth Then Me.Width = CInt(MaxFormWidth)
                If Me.Width < 300 Then Me.Width = 300
                If Me.Height > MaxFormHeight Then Me.Height = CInt(MaxFormHeight)
                If Me.Height < 300 Then Me.Height = 300
            End If
            Call ResizeSet()
        End With
    End Sub

    ''' <summary>
    ''' The toolbar acts only on rtfData, so it is enabled while the body has focus and disabled in
    ''' the title box.
    ''' </summary>
    Private Sub rtfData_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles rtfData.Enter
        tlsSel.Enabled = True
    End Sub

    ''' <summary>
    ''' Insert toggles the shared Key205.InsMode and is swallowed, so the box never sees it.
    ''' </summary>
    Private Sub rtfData_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles rtfData.KeyDown
        Dim KeyCd As Short = e.KeyCode
        Select Case KeyCd
            Case Keys.Insert
                Key205.InsMode = Not (Key205.InsMode)
                e.Handled = True
        End Select
    End Sub

    ''' <summary>
    ''' Fires for text set from code as well as typed text, so any change marks the entry as
    ''' modified.
    ''' </summary>
    Private Sub rtfData_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rtfData.TextChanged
        DiaryChngF = True
    End Sub

    ''' <summary>
    ''' The button toggles the calendar. On closing, the chosen day is compared with lblDate as
    ''' yyyyMMdd strings, and the same day does nothing. With unsaved changes, a prompt result of 0
    ''' saves through DiaryOff, and a DiaryOff result of -1 aborts the switch. Otherwise the changes
    ''' are dropped. DiaryOn then loads the new date, and when it returns True, Cancel is clicked.
    ''' </summary>
    Private Sub cmdDate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDate.Click
        Dim Dt1 As String, Dt2 As String
        Dim C1 As Short
        With mclDiary
            .Visible = Not (.Visible)
            If .Visible Then 'カレンダー表示
                ' Lets the calendar paint before it takes focus.
                Application.DoEvents()

                .Focus()
            Else

                Dt1 = DateConvWide(Me.lblDate.Text, 1, True)
                Dt2 = Format(.SelectionStart, "yyyyMMdd")

                If Dt1 = Dt2 Then Exit Sub
                If DiaryChngF Then
                    frmMSG.MsgFocusNm = 1 'フォーカスをＹＥＳのボタンにセットする
                    If frmMSG.MsgYesNo("この日付の変更内容を保存しますか？", "保存の確認", Me, 0, 0, 0) = 0 Then
                        C1 = DiaryOff()
                        If C1 = -1 Then
                            Exit Sub
                        End If
                    End If
                    DiaryChngF = False
                End If
                If DiaryOn(Dt2) Then
                    '日付変更の為、初期からのやり直し
                    cmdCancel.PerformClick()
                End If
            End If
        End With
    End Sub

    Private Sub lblDate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblDate.Click
        cmdDate.PerformClick()
    End Sub

    ''' <summary>
    ''' Only F1 and F2 are mapped here. F2 closes the calendar through cmdDate and applies the
    ''' selected day.
    ''' </summary>
    Private Sub mclDiary_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles mclDiary.KeyDown
        Dim KeyCd As Short = e.KeyCode
        If (e.Alt) And KeyCd = Keys.F4 Then
            If SubHelpOnF Then
                e.Handled = True
                CloseHhelp()
                SubHelpOnF = False
            End If
            Exit Sub
        Else
            If IT.FkeySelF = 0 Then
                Select Case KeyCd
                    Case Keys.F2 To Keys.F12
                        Exit Sub
                End Select
            End If

            Select Case KeyCd
                Case Keys.F1
                    CloseHhelp()
                    FkeyToButton(cmdHelp, e)
                Case Keys.F2
                    FkeyToButton(cmdDate, e)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Choosing a day goes through the same path as closing the calendar with the date button, so
    ''' the new date loads at once.
    ''' </summary>
    Private Sub mclDiary_DateSelected(ByVal sender As Object, ByVal e As System.Windows.Forms.DateRangeEventArgs) Handles mclDiary.DateSelected
        Me.cmdDate.PerformClick()
    End Sub

    ''' <summary>
    ''' The font dialog starts from the current selection's font. A colour counts as a change only
    ''' if it differs. Cut, paste, undo and redo change the text, which sets DiaryChngF through
    ''' TextChanged. Focus always returns to the body.
    ''' </summary>
    Private Sub tlbBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim num As Short = CShort(sender.tag)
        Select Case num
            Case DrTlb.FontNm
                With rtfData
                    FontDialog1.Font = .SelectionFont
                    If FontDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        .SelectionFont = FontDialog1.Font
                        DiaryChngF = True
                    End If
                End With
            Case DrTlb.colorNm
                With rtfData
                    ColorDialog1.Color = .SelectionColor
                    If ColorDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        If .SelectionColor <> ColorDialog1.Color Then
                            .SelectionColor = ColorDialog1.Color
                            DiaryChngF = True
                        End If
                    End If
                End With
            Case DrTlb.cutNm
                EditCut(rtfData, 1)
            Case DrTlb.copyNm
                EditCopy(rtfData, 1)
            Case DrTlb.pasteNm
                EditPaste(rtfData, 1)
            Case DrTlb.undoNm
                EditUndo(rtfData)
            Case DrTlb.redoNm
                EditRedo(rtfData)
        End Select
        rtfData.Focus()
    End Sub

    ''' <summary>
    ''' Handles Alt+F4 and Insert like the body, but this box has no function-key mapping of its
    ''' own.
    ''' </summary>
    Private Sub txtTitle_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtTitle.KeyDown
        Dim KeyCd As Short = e.KeyCode
        If (e.Alt) And KeyCd = Keys.F4 Then
            If SubHelpOnF Then
                e.Handled = True
                CloseHhelp()
                SubHelpOnF = False
            End If
            Exit Sub
        End If
        Select Case KeyCd
            Case Keys.Insert
                Key205.InsMode = Not (Key205.InsMode)
                e.Handled = True
        End Select

    End Sub

    ''' <summary>
    ''' Asc of the Enter character is 13, which equals Keys.Enter. So Enter is swallowed here and
    ''' moves focus to the body instead of reaching the title box.
    ''' </summary>
    Private Sub txtTitle_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtTitle.KeyPress
        Dim Code As Short = CShort(Asc(e.KeyChar))
        Select Case Code
            Case Keys.Enter
                e.Handled = True
                rtfData.Focus()
        End Select
    End Sub

    Private Sub txtTitle_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTitle.Enter
        tlsSel.Enabled = False
    End Sub

    Private Sub txtTitle_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTitle.TextChanged
        DiaryChngF = True
    End Sub
End Class
