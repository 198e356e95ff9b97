' A budget-entry dialog for one month's income or expense amounts, edited in grid Dgrid with a
' running total shown in grid DgridT. SetFont and SetColor store style settings, and FormSet then
' uses them to build the tool buttons once through FormInit. FormSet also sizes the help area,
' tool strip, grids and menu, and stacks them from top to bottom. Cell events turn amounts into
' plain digits for editing and back to display form, check each entry, and recompute the total.
' Every command button, and the keys mapped to them, sets module-level flags (BgtCancelF,
' BgtMonthF, BgtIoChngF) and hides the form instead of closing it. TitleOn relies on the button
' positions that FormSet sets, so it must run after FormSet.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Imports System.Threading

Friend Class frmBGT
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' True only while the sub-help window opened by cmdHelp_Click is up. Cancel, OK and Alt+F4
    ''' check it so they close that window first.
    ''' </summary>
    Dim SubHelpOnF As Boolean = False           'サブヘルプ画面表示フラグ
    ''' <summary>
    ''' Stays False until FormSet finishes its layout. Every cell handler exits at once while it is
    ''' False, so values set during setup are neither converted nor counted in the total. It also
    ''' makes FormInit run only on the first FormSet.
    ''' </summary>
    Dim InitializedFlag As Boolean = False
    Dim TextWaitFlag As Short                   '表示遅延タイマー用フラグ
    ''' <summary>
    ''' Filled by FormInit. The array index doubles as the button's Tag: 0 switches income/expense,
    ''' 1 goes to the previous month and 2 to the next.
    ''' </summary>
    Friend cmdTool() As Button                  'ツールボタン
    ''' <summary>
    ''' Also used as the slot count in the right-alignment formula of ToolBtnSet.
    ''' </summary>
    Const cmdToolBtnQ As Short = 3              '標準ツール画面ボタン数

    Const BtnSelNm As Short = 1                 '班選択ボタン
    Const BtnBackNm As Short = 2                '一つ前ボタン
    Const BtnNextNm As Short = 3                '一つ次ボタン

    Const TssItemQ As Integer = 4
    ''' <summary>
    ''' Four status-strip labels. Even indices hold captions and odd indices hold the counts that
    ''' itemRegQon writes.
    ''' </summary>
    Dim TssItemRegQ(TssItemQ - 1) As ToolStripStatusLabel   '登録数
    '
    Const ColTbList As Integer = &HE8FFFF      '出金時のツール枠背景色
    Const ColTbList2 As Integer = &HEBFFEB     '入金時のツール枠背景色

    ''' <summary>
    ''' An uninitialized value is replaced by Font205Default in SetCtrlFont, and Initialize runs if
    ''' that default is not initialized either.
    ''' </summary>
    Private Font205 As FontStrct                '標準フォント情報

    Private Color205 As ColorStrct              '標準色設定

    ''' <summary>
    ''' Only has an effect when called before FormSet, because the font is read only inside
    ''' SetCtrlFont.
    ''' </summary>
    Public Sub SetFont(ByVal FT As FontStrct)
        Font205 = FT
    End Sub

    Public Sub SetColor(ByVal CS As ColorStrct)
        Color205 = CS
    End Sub

    ''' <summary>
    ''' Needs cmdTool to exist already, so it can only run after FormInit. FormSet keeps that order.
    ''' </summary>
    Private Sub SetCtrlFont()
        With Me
            If Font205.InitializedFlag = False Then Font205 = Font205Default

            If Font205.InitializedFlag = False Then Font205.Initialize()

            .Font = Font205.FontM
            lblOnePtHelp.Font = Font205.FontSSp
            Dim FntB As Font = Font205.FontSSp
            cmdHelp.Font = FntB
            cmdOK.Font = FntB
            cmdCancel.Font = FntB
            FntB = Font205.FontSS
            Dim I As Short
            For I = 1 To cmdToolBtnQ
                cmdTool(I - 1).Font = FntB
            Next
            ' This overrides the loop for button 0 with a smaller font, because its caption spans
            ' two lines.
            cmdTool(0).Font = Font205.FontSSS
            lblDataMsg.Font = Font205.FontS
        End With
    End Sub

    Private Sub SetCtrlColor()
        ' Same fallback chain as the font: a stored default first, then Initialize if that is
        ' still uninitialized.
        If Color205.InitializedFlag = False Then Color205 = Color205Default

        If Color205.InitializedFlag = False Then Color205.Initialize()
        SetColorFromOle(Me, -2, Color205.LightBack)       '淡背景

        Dgrid.ColorSet(Color205.GridFore, Color205.GridBack, Color205.GridHdFore, Color205.GridHdBack, Color205.GridEditBack, -2, -2, Color205.GridSelFore, Color205.GridSelBack)
        DgridT.ColorSet(Color205.GridFore, Color205.GridBack, Color205.GridHdFore, Color205.GridHdBack, -2, -2, -2, -2, -2)

        SetColorFromOle(lblOnePtHelp, Color205.HelpFore, Color205.HelpBack)
        SetColorFromOle(picHelpFrame, -2, Color205.HelpFrame)
        If BtnBackColorFlag = 1 Then
            'ボタンのデフォールトカラーを設定
            Dim S As Integer = BtnBorderColOfst
            BtnBorderColOfst = &H505050
            SetBtnTPColor(cmdHelp, Color205, -2, -2, 1)
            SetBtnTPColor(cmdOK, Color205, -2, -2, 1)
            SetBtnTPColor(cmdCancel, Color205, -2, -2, 1)
            Dim I As Short
            For I = 0 To cmdToolBtnQ - 1
                SetBtnTPColor(cmdTool(I), Color205, -2, -2, 1)
            Next
            BtnBorderColOfst = S
        Else
            SetColorFromOle(cmdHelp, Color205.HelpBtnFore, Color205.HelpBtnBack)
            SetColorFromOle(cmdOK, Color205.ButtonFore, Color205.ButtonBack)
            SetColorFromOle(cmdCancel, Color205.ButtonFore, Color205.ButtonBack)
            Dim I As Short
            For I = 0 To cmdToolBtnQ - 1
                SetColorFromOle(cmdTool(I), Color205.ButtonFore, Color205.ButtonBack)
            Next
        End If
        picTool.BackColor = Color.Transparent               'ｶｽﾀﾑﾎﾞｯｸｽ初期色
    End Sub

    ''' <summary>
    ''' Creates the three tool buttons, gives each a picture, caption and tooltip, and then replaces
    ''' everything inside picTool with them. The picture set depends on FkeySelF: icons when it is
    ''' 0, function-key images otherwise.
    ''' </summary>
    Sub FormInit()                      'フォームを使用する前の初期化
        Dim Pct As Image
        Dim Ttl As String
        ReDim cmdTool(cmdToolBtnQ - 1)
        Dim I As Short
        For I = 0 To cmdToolBtnQ - 1
            cmdTool(I) = New Button
            With cmdTool(I)
                ' The handler is removed before it is added, so it is attached only once.
                RemoveHandler .Click, AddressOf cmdTool_Click
                AddHandler .Click, AddressOf cmdTool_Click
                ' cmdTool_Click uses this Tag to decide which command the button runs.
                .Tag = I
                .Parent = picTool
                If FkeySelF = 0 Then
                    Select Case I                   'ﾌｧﾝｸｼｮﾝｷｰ依存ﾙｰﾁﾝ
                        Case 0                      'FKEY処理
                            Pct = My.Resources.Refresh
                            Ttl = "入出金" & vbCrLf & "切　替"
                        Case 1
                            Pct = My.Resources.GoToPrevious
                            Ttl = "前月"
                        Case 2
                            Pct = My.Resources.GoToNext
                            Ttl = "次月"
                    End Select
                    SetWtopButton(cmdTool(I), Pct, Ttl, FkeySelF, 0, 1)
                Else
                    Select Case I                   'ﾌｧﾝｸｼｮﾝｷｰ依存ﾙｰﾁﾝ
                        Case 0                      'FKEY処理
                            Pct = My.Resources.TAB
                            Ttl = "入出金" & vbCrLf & "切　替"
                        Case 1
                            Pct = My.Resources.F2
                            Ttl = "≪前月"
                        Case 2
                            Pct = My.Resources.F3
                            Ttl = "次月≫"
                    End Select
                    ' In function-key mode only button 0 keeps the FkeySelF style argument.
                    ' Buttons 1 and 2 are passed 2 instead.
                    If I = 0 Then
                        SetWtopButton(cmdTool(I), Pct, Ttl, FkeySelF, 0, 1)
                    Else
                        SetWtopButton(cmdTool(I), Pct, Ttl, 2, 0, 1)
                    End If
                End If
            End With
            Dim Tl As String = ""
            Select Case I
                Case 0
                    Tl = "入金／出金 を切り替え"
                Case 1
                    Tl = "1か月前のデータを表示"
                Case 2
                    Tl = "1か月後のデータを表示"
            End Select
            SetToolTip((cmdTool(I)), Tl)
        Next I
        With picTool
            .Visible = True
            ' Clear also takes lblDataMsg out of picTool. ToolBtnSet, which FormSet calls later,
            ' puts it back.
            .Controls.Clear()
            .Controls.AddRange(cmdTool)
        End With
    End Sub
    Private Sub SetToolTip(ByVal ct As Control, ByVal msg As String)
        ToolTip1.SetToolTip(ct, msg)
    End Sub

    ''' <summary>
    ''' Lays out the form in a fixed order. ToolBtnSet and the picMENU placement read Dgrid's size,
    ''' so BgtGridSet must come first, and SetCtrlColor needs the buttons that FormInit creates.
    ''' </summary>
    Sub FormSet()                       'フォームのサイズ設定他
        If InitializedFlag = False Then FormInit()
        ' The flag is cleared so the cell events ignore the start-cell changes that layout causes.
        ' It is set again at the end of this method.
        InitializedFlag = False
        ' Mono moves the current cell to the first cell when the grid first gets its binding context
        ' and its window: both are made here, before the start cell is set.
        Dim GridBinding As BindingContext = Dgrid.BindingContext, GridHandle As IntPtr = Dgrid.Handle
        Me.Icon = MainIcon
        SetCtrlFont()
        Dim strHeight As Integer, strWidth As Integer
        GetStringSize(Me, "A", Me.Font.Name, Me.Font.Size, strHeight, strWidth, FontStyle.Regular)
        ' The measured "A" sets the margins: one character height at the top and three character
        ' widths at each side.
        Dim HelpMargin As Integer = strHeight * 1
        Dim ButtonMargin As Integer = strWidth * 3
        Dim ButtonWidth As Short = BsBtnWidth
        Dim ButtonHeight As Short = BsBtnHeight
        BgtGridSet(Dgrid, DgridT, Font205)
        OnePtHelpSet(1)                         'ヘルプ表示モード
        ToolBtnSet((2), 1)
        MenuBtnSet((2))
        SetCtrlColor()                          'フォーム色操作

        ' A running top edge: each visible block is placed at STop, and then STop moves down by
        ' that block's height plus 2. For example, with strHeight 15 and a 30-high help frame,
        ' picTool starts at 15 + 30 + 2 = 47.
        Dim [STop] As Integer = HelpMargin
        Dim SLeft As Integer = ButtonMargin
        With cmdHelp
            ' Only one of cmdHelp and picHelpFrame is stacked, depending on OnePtHelpF. In
            ' help-frame mode the button sits inside the frame.
            If OnePtHelpF = 0 Then
                'ボタンのみの場合
                .Top = [STop]
                .Left = SLeft
                [STop] = [STop] + .Height + 2
            End If
        End With
        With picHelpFrame
            If OnePtHelpF <> 0 Then
                '1ポイントヘルプの場合
                .Top = [STop]
                .Left = SLeft
                [STop] = [STop] + .Height + 2
            End If
        End With
        With picTool
            .Top = [STop]
            .Left = SLeft
            [STop] = [STop] + .Height + 2
            .Visible = True
        End With
        With Dgrid
            .Top = [STop]
            .Left = SLeft
            [STop] = [STop] + .Height + 2
        End With
        With DgridT
            .Top = [STop]
            .Left = SLeft
            [STop] = [STop] + .Height + 2
        End With
        With picMENU
            .Top = [STop]
            ' Right-aligns the OK/Cancel pair with the grid's right edge.
            .Left = Dgrid.Right - .Width
            [STop] = [STop] + .Height + 2
        End With
        StatusBarSet()                          '160307
        Me.Text = "予算表の登録"
        If Me.WindowState = FormWindowState.Normal Then
            ' The form height is the last block's bottom plus one character height, before the
            ' status bar and window chrome are added.
            Me.Height = [STop] + strHeight
            Me.Height = Me.Height + SbarHeight + WinTitleHeight + WinFrameWidth '多少大きいほうが良い 161108
            ' The width is the grid plus three character widths of margin on each side, e.g. 260 + 2 ×
            ' 21 when strWidth is 7, plus the frames.
            Me.Width = Dgrid.Width + ButtonMargin * 2 + WinFrameWidth * 2 '多少大きいほうが良い
            CenterForm2(Me, frmMain)
        End If
        InitializedFlag = True
        With Me.Dgrid
            ' The starting cell is painted in the edit colour, so it looks like it is being edited
            ' when the form first appears.
            .CurrentCell.Style.BackColor = .EditBackColor
        End With
    End Sub

    'ステイタスバーの設定
    Private Sub StatusBarSet()
        Dim Fnt As Font = Font205.FontSp
        Dim FntI As Font = Nothing '160311
        With Me
            If .stsItemQ.Items.Count < TssItemQ Then
                FntI = New Font(Font205.FontMp.Name, Font205.FontMp.Size, FontStyle.Bold) '160311
                Dim I As Integer
                For I = 0 To TssItemQ - 1
                    TssItemRegQ(I) = New ToolStripStatusLabel
                    With TssItemRegQ(I)
                        Dim Fb As Border3DSide
                        Dim Bf As Border3DSide
                        Dim BC As Color = ColorTranslator.FromOle(Color205.SbrBack)
                        Dim FC As Color = ColorTranslator.FromOle(Color205.ButtonFore)
                        Dim NC As Color = ColorTranslator.FromOle(Color205.Msg2)

                        ' Even labels are plain captions. Odd labels hold the counts and use the
                        ' bold font and the Msg2 colour.
                        If I Mod 2 = 0 Then
                            .BorderStyle = Border3DStyle.Adjust
                            Fb = Border3DSide.Right
                            .BorderSides = Fb
                            .Font = Fnt
                            .ForeColor = FC
                        Else
                            .BorderStyle = Border3DStyle.Flat
                            Bf = Border3DSide.Right
                            .BorderSides = Bf
                            .Font = FntI
                            .ForeColor = NC
                        End If
                        .BackColor = BC
                        .AutoSize = True
                        .Tag = I
                        Select Case I
                            Case 0
                                .Text = "入金項目数"
                            Case 2
                                .Text = "出金項目数"
                            Case Else
                                .Text = ""
                        End Select
                    End With
                Next
                With .stsItemQ
                    .AutoSize = False
                    .BackColor = ColorTranslator.FromOle(Color205.SbrBack)
                    .Dock = DockStyle.Bottom
                    .Height = SbarHeight
                    .Items.AddRange(TssItemRegQ)
                End With
            End If
            itemRegQon(TssItemRegQ)
        End With
    End Sub
    ''' <summary>
    ''' Writes ItemRegQ(0) into label 1 and ItemRegQ(1) into label 3 as full-width digits. For
    ''' example, 12 is shown as "１２".
    ''' </summary>
    Sub itemRegQon(ByVal lblRegQ() As ToolStripStatusLabel) '登録項目数のステイタスバー表示
        lblRegQ(1).Text = StrConv(Format(ItemRegQ(0), ""), VbStrConv.Wide)
        lblRegQ(3).Text = StrConv(Format(ItemRegQ(1), ""), VbStrConv.Wide)
    End Sub

    ''' <summary>
    ''' With OnePtHelpF 0 the help button stands alone on the form. Otherwise the button goes into
    ''' picHelpFrame, with the three-line quick-help label to its right.
    ''' </summary>
    Private Sub OnePtHelpSet(ByVal picInt As Short)        'ｸｲｯｸ入力ヘルプ
        Dim ButtonWidth As Integer = BsBtnWidth
        Dim ButtonHeight As Integer = BsBtnHeight

        'Ｆ１ヘルプボタンセット
        Dim Pct As Image
        Dim Ttl As String
        Dim CmNum As Integer
        Dim strWidth As Integer
        Dim strHeight As Integer
        Dim TextHeight As Integer
        Dim TextPadding As Integer
        If FkeySelF = 0 Then
            Pct = My.Resources.Help
        Else
            Pct = My.Resources.F1
        End If
        Ttl = "説明"
        SetWtopButton(cmdHelp, Pct, Ttl, FkeySelF, 0, 1)
        If OnePtHelpF = 0 Then
            picHelpFrame.Visible = False
            lblOnePtHelp.Visible = False
            With cmdHelp
                .Parent = Me
                .Width = ButtonWidth
                .Height = ButtonHeight
            End With
        Else
            With lblOnePtHelp
                .Visible = True
                .Parent = picHelpFrame
                ' The size of one "漢" gives the character height and width used to size the
                ' three-line label.
                GetStringSize(lblOnePtHelp, "漢", .Font.Name, .Font.Size, strHeight, strWidth, FontStyle.Regular)        'この処理は必要、Fontの設定だけでは足りない
                With IT
                    ' A non-negative IoDspSize gives the label 2 pixels of top padding and no
                    ' extra width. Any other value gives no padding and 5 extra pixels of width.
                    If .IoDspSize >= 0 Then
                        lblOnePtHelp.Padding = New Padding(0, 2, 0, 0)
                        TextPadding = 0
                    Else
                        lblOnePtHelp.Padding = New Padding(0, 0, 0, 0)
                        TextPadding = 5
                    End If
                End With
                .Text = " 予算額を入力・訂正して、[登録]ボタンを押して下さい" & vbCrLf & _
                       " 予算の設定が不要な項目は、スペースにします" & vbCrLf & _
                       " 金額の最後に＋を付けると以降の月にｺﾋﾟｰされます"

                GetStringSize(lblOnePtHelp, .Text, .Font.Name, .Font.Size, TextHeight, CmNum, FontStyle.Regular)
                ' For example, text 300 wide, strWidth 14 and TextPadding 5 make a width of 300 +
                ' 28 + 5 = 333. The height is three character lines.
                .Width = CmNum + strWidth * 2 + TextPadding
                .Height = strHeight * 3
                .Top = 1
                .Left = ButtonWidth
            End With
            With cmdHelp
                .Parent = picHelpFrame
                .Top = 0
                .Left = 0
                .Width = ButtonWidth
                ' The button is made at least as tall as the label plus 2, so the frame fits both.
                .Height = IsMax(lblOnePtHelp.Height + 2, ButtonHeight)
            End With
            With picHelpFrame
                .Visible = True
                .BorderStyle = BorderStyle.None
                .Width = lblOnePtHelp.Right + 1
                .Height = cmdHelp.Height
            End With
        End If
        SetToolTip(cmdHelp, "予算に関する説明画面を表示します")
    End Sub
    ''' <summary>
    ''' Puts OK at the left of picMENU and Cancel BtnInt pixels to its right. For example, width 80
    ''' and BtnInt 2 place Cancel at 82 and make the frame 162 wide.
    ''' </summary>
    Private Sub MenuBtnSet(ByVal BtnInt As Short)
        Dim ButtonWidth As Short = BsBtnWidth
        Dim ButtonHeight As Short = BsBtnHeight
        With Me
            Dim Pct As Image
            Dim Ttl As String
            If FkeySelF = 0 Then
                Pct = My.Resources.Play2
            Else
                Pct = My.Resources.F12
            End If
            Ttl = "登録"
            SetWtopButton(cmdOK, Pct, Ttl, FkeySelF, 0, 1)
            With cmdOK
                .Height = ButtonHeight
                .Width = ButtonWidth
                .Top = 0
                .Left = 0
            End With
            SetToolTip(cmdOK, "登録して終了します")
            If FkeySelF = 0 Then
                Pct = My.Resources.Close
            Else
                Pct = My.Resources.ESC
            End If
            Ttl = "中止"
            SetWtopButton(cmdCancel, Pct, Ttl, FkeySelF, 0, 1)
            With cmdCancel
                .Height = ButtonHeight
                .Width = ButtonWidth
                .Top = 0
                .Left = ButtonWidth + BtnInt
            End With
            SetToolTip(cmdCancel, "この月の登録をキャンセルして終了します")

            With picMENU
                .BorderStyle = BorderStyle.None
                .Width = ButtonWidth * 2 + BtnInt
                .Height = ButtonHeight
            End With
        End With
    End Sub

    ''' <summary>
    ''' Button 0 sits at the left edge, 1.25 times wider. The others are right-aligned to the grid
    ''' width. Heights are scaled by 1.3 or 1.5, and the results are rounded back to Short.
    ''' </summary>
    Private Sub ToolBtnSet(ByVal BtnInt As Short, ByVal PicInt As Short)             'BtnIntはボタン間隔 PicIntは枠とボタンの間隔
        Dim LW As Short = Dgrid.Width
        Dim ButtonWidth As Short = BsBtnWidth
        Dim ButtonHeight As Short = BsBtnHeight
        If FkeySelF = 0 Then
            ButtonHeight = ButtonHeight * 1.3
        Else
            ButtonHeight = ButtonHeight * 1.5
        End If
        '右詰め配置
        Dim I As Short
        For I = 0 To cmdToolBtnQ - 1
            With cmdTool(I)
                .Width = ButtonWidth
                .Height = ButtonHeight
                .Top = PicInt
                If I = 0 Then
                    .Width = .Width * 1.25
                    .Left = PicInt
                Else
                    ' For example, LW 500, ButtonWidth 80, BtnInt 2 and PicInt 1 give a left of
                    ' 500-160-2-3 = 335 for button 1 and 500-80-0-3 = 417 for button 2, leaving a
                    ' 2-pixel gap between them.
                    .Left = LW - ButtonWidth * (cmdToolBtnQ - I) - BtnInt * (cmdToolBtnQ - I - 1) - PicInt * 3
                End If
            End With
        Next
        With picTool
            .BorderStyle = BorderStyle.FixedSingle
            .Width = LW
            ' The frame is four PicInt taller than the buttons, which sit PicInt from its top.
            .Height = ButtonHeight + PicInt * 4
        End With
        With lblDataMsg
            .Parent = picTool
            .AutoSize = True
        End With
    End Sub

    ''' <summary>
    ''' Centers the title vertically in picTool and horizontally in the gap between button 0 and
    ''' button 1, then colours the frame by IoMode.
    ''' </summary>
    Sub TitleOn(ByVal Title As String, ByVal IoMode As Short) 'IoMode 0:出金２Pink 1:入金２Blue
        With lblDataMsg
            .Text = Title
            Dim Width As Integer
            Dim Height As Integer
            GetStringSize(lblDataMsg, .Text, .Font.Name, .Font.Size, Height, Width, FontStyle.Regular) '縦横をいれかえる
            .Top = (picTool.Height - Height) / 2
            ' For example, button 0 right 101, button 1 left 335 and text width 100 give 101 +
            ' (234 - 100) / 2 + 2 = 170.
            .Left = cmdTool(0).Right + ((cmdTool(1).Left - cmdTool(0).Right) - Width) / 2 + 2
        End With
        With picTool
            If IoMode = 0 Then
                SetColorFromOle(picTool, -2, ColTbList)
            Else
                SetColorFromOle(picTool, -2, ColTbList2)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Also reached from Tab in the grid and from the F2/F3/Tab key mapping. Each path records the
    ''' command and clears BgtCancelF, and then the form is hidden rather than closed.
    ''' </summary>
    Private Sub cmdTool_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Select Case eventSender.tag
            Case 0                  '入出金切替ｺﾏﾝﾄﾞ
                BgtIoChngF = True
            Case 1                  '前月ｺﾏﾝﾄﾞ
                BgtMonthF = -1
            Case 2                  '次月ｺﾏﾝﾄﾞ
                BgtMonthF = 1
        End Select
        BgtCancelF = False
        Me.Hide()
    End Sub
    Private Function MaxCheck(ByVal box As ListBox) As Short
    End Function

    ''' <summary>
    ''' Skips one activation right after the help window returns focus. Otherwise it puts DgridT on
    ''' its total cell and starts editing in Dgrid.
    ''' </summary>
    Private Sub frmBGT_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        If HelpFocusOnFlag = True Then
            HelpFocusOnFlag = False
            Exit Sub
        End If
        Me.KeyPreview = True
        With Me
            DgridT.CurrentCell = DgridT(1, 0)
            Dgrid.Focus()
            Dgrid.BeginEdit(True)
        End With
    End Sub

    ''' <summary>
    ''' A close by the user while the form is visible is cancelled and sent through cmdCancel_Click,
    ''' so the change confirmation still applies and the form is only hidden. Closes for other
    ''' reasons, or while the form is hidden, go ahead.
    ''' </summary>
    Private Sub frmBGT_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Me.Visible = False Then
            Exit Sub
        Else 'Visible = True
            Dim UnloadMode As System.Windows.Forms.CloseReason = e.CloseReason
            If UnloadMode = System.Windows.Forms.CloseReason.UserClosing Then   'コントロールメニュー、タスク　バーから等　
                e.Cancel = True
                cmdCancel_Click(cmdCancel, New EventArgs())
                Exit Sub
            End If
        End If
    End Sub
    ''' <summary>
    ''' Relies on KeyPreview, which Activated turns on. Alt+F4 with sub-help open closes only the
    ''' help window. Any other Alt+F4 falls through to FormClosing.
    ''' </summary>
    Private Sub frmBGT_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim KeyCode As Short = e.KeyCode
        If e.Alt = True And KeyCode = System.Windows.Forms.Keys.F4 Then   'txtGrid　アルトキー=262144 フォーカスはイベント外
            If SubHelpOnF = True Then
                e.Handled = True
                CloseHhelp()
                SubHelpOnF = False
                Exit Sub
            End If
        Else
            ' When FkeySelF is 0, F2 to F12 are left alone here. Escape, F1 and Tab are still
            ' mapped below.
            Select Case mdlMain.IT.FkeySelF
                Case 0                          'FKEY処理
                    Select Case KeyCode
                        Case System.Windows.Forms.Keys.F2 To System.Windows.Forms.Keys.F12 'ボタンコマンドにまかせる
                            Exit Sub
                    End Select
            End Select

            Select Case KeyCode
                Case System.Windows.Forms.Keys.Escape
                    FkeyToButton(cmdCancel, e)       '登録中止
                Case System.Windows.Forms.Keys.F1
                    CloseHhelp()
                    FkeyToButton(cmdHelp, e)         'ヘルプ
                Case System.Windows.Forms.Keys.F2, System.Windows.Forms.Keys.F3
                    Dim idx As Short
                    Select Case KeyCode
                        Case System.Windows.Forms.Keys.F2
                            idx = 1
                        Case System.Windows.Forms.Keys.F3
                            idx = 2
                    End Select
                    FkeyToButton(cmdTool(idx), e)
                Case System.Windows.Forms.Keys.F12
                    FkeyToButton(cmdOK, e)           '登録して終了
                Case System.Windows.Forms.Keys.Tab
                    FkeyToButton(cmdTool(0), e)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' When data has changed and MsgYesNo returns 1, the form stays open with focus back on the
    ''' grid. Otherwise BgtCancelF is set and the form is hidden.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        If BgtDtChangeF = True Then
            '完全に終了するのかの確認メッセージ出力
            If frmMSG.MsgYesNo("この年度の登録の変更をすべてキャンセルして作業を終了してもよいですか？", "登録変更キャンセルの確認", Me, 0, 0, 0) = 1 Then
                Dgrid.Focus()
                Exit Sub
            End If
        End If
        BgtCancelF = True
        If SubHelpOnF = True Then CloseHhelp()
        Me.Hide()
    End Sub
    ''' <summary>
    ''' Leaves BgtMonthF and BgtIoChngF untouched, so only the cancel flag tells the outcome apart
    ''' from a month or income/expense switch.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        BgtCancelF = False
        If SubHelpOnF = True Then CloseHhelp()
        Me.Hide()
    End Sub
    ''' <summary>
    ''' Unless HelpNonFocusF is set, messages are pumped until HelpFocusOnFlag clears. Activated
    ''' then skips its refocus once.
    ''' </summary>
    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        Beep()
        Const TimeOut As Long = 400
        SubHelpOnF = True
        ShowHhelpCT(Me.Handle.ToInt32, SubHelpFile, TimeOut)
        If HelpNonFocusF = True Then
        Else
            Do While HelpFocusOnFlag = True
                System.Windows.Forms.Application.DoEvents()
            Loop
        End If
        Dgrid.Focus()
    End Sub

    ''' <summary>
    ''' Set after the first text editing control gets its handlers, so later EditingControlShowing
    ''' events add nothing more.
    ''' </summary>
    Dim txtGridEhOnFlag As Boolean = False
    Const CopyMark As String = "+"
    Private Sub Dgrid_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles Dgrid.EditingControlShowing
        Select Case True
            Case txtGridEhOnFlag = True
                Exit Sub
            Case TypeOf e.Control Is System.Windows.Forms.DataGridViewTextBoxEditingControl
                Dim txtGrid As DataGridViewTextBoxEditingControl = e.Control
                SetInBoxHandler(txtGrid, True, True, False)
                RemoveHandler txtGrid.PreviewKeyDown, AddressOf DgridED_PreviewKeyDown
                AddHandler txtGrid.PreviewKeyDown, AddressOf DgridED_PreviewKeyDown
                txtGridEhOnFlag = True
            Case Else
        End Select
    End Sub
    ''' <summary>
    ''' A click on a fixed heading column moves the current cell one column right in the same row.
    ''' For example, with one fixed column, a click on column 0 selects column 1.
    ''' </summary>
    Private Sub Dgrid_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Dgrid.CellClick
        If e.ColumnIndex <= sender.FixedColCount - 1 Then           '見出し列をクリックした場合、クリックを第一項目に補正
            With Me.Dgrid
                .CurrentCell = .Item(e.ColumnIndex + 1, e.RowIndex)
            End With
        End If
    End Sub

    ''' <summary>
    ''' Turns the displayed amount into plain digits for editing and keeps a trailing "+" copy mark.
    ''' CellValidated reverses this when the cell is committed.
    ''' </summary>
    Private Sub Dgrid_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Dgrid.CellEnter
        If InitializedFlag = False Then Exit Sub
        With sender
            If e.ColumnIndex <= sender.FixedColCount - 1 Then Exit Sub
            Dim strAdd As String = ""
            Dim ItemCd As String = .currentcell.value
            If RightAsc(ItemCd, 1) = "+" Then strAdd = "+"
            .CurrentCell.Value = ConvCurToGen(ItemCd, 9) & strAdd '0C現時点での明細データの保持はない-------------
            .cellEnter205(e)
        End With
        With sender
            ' A non-zero Key205.Type starts editing without selecting the text and moves the caret
            ' to the start with Home.
            If BaseLib205.Key205.Type <> 0 Then
                .BeginEdit(False)                    'GridCellHdにいるとき、クリックされると有効でない
                SendKeys.Send("{Home}")
            End If
        End With
    End Sub

    ''' <summary>
    ''' Sends SetBgtTotal the difference between the column's new sum and the total in DgridT(1,0).
    ''' For example, with rows 100, 200 and 300, a total of 600 and 250 typed over 200, the
    ''' difference is 250 - 600 + 100 + 300 = 50.
    ''' </summary>
    Private Sub Dgrid_CellLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Dgrid.CellLeave
        If InitializedFlag = False Then Exit Sub
        With sender
            If e.ColumnIndex <= sender.FixedColCount - 1 Then Exit Sub
            .cellleave205(e)
            ' The total is summed again from the shown amounts, the cell left as typed: Mono commits
            ' an edit before CellLeave, so typed minus stored would be 0 there.
            Dim NewBgt As Integer = Val(ConvCurToGen(.CurrentCell.editedformattedvalue, 0)) - Val(ConvCurToGen(DgridT(1, 0).Value, 0))
            Dim R As Integer
            For R = 0 To .RowCount - 1
                If R <> e.RowIndex Then NewBgt += Val(ConvCurToGen(.Item(e.ColumnIndex, R).Value, 0))
            Next
            ' No call is made when the sum is unchanged.
            If NewBgt <> 0 Then SetBgtTotal(DgridT, NewBgt)
        End With
    End Sub

    ''' <summary>
    ''' Turns the plain digits back into the display format, width 16, and puts back a trailing "+".
    ''' </summary>
    Private Sub Dgrid_CellValidated(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Dgrid.CellValidated
        If InitializedFlag = False Then Exit Sub
        If e.ColumnIndex <= sender.FixedColCount - 1 Then Exit Sub          '見出し列は更新しない
        With sender
            Dim strAdd As String = ""
            Dim ItemCd As String = RTrim(.currentcell.value)
            If RightAsc(ItemCd, 1) = "+" Then strAdd = "+"
            .CurrentCell.Value = ConvGenToCur(ItemCd, 16) & strAdd  '0C現時点での明細データの保持はない-------------
        End With
    End Sub
    'Dgridの編集完了時の処理
    Private Sub Dgrid_CheckInData(ByRef InData As String, ByVal DataX As Integer, ByVal DataY As Integer, ByRef Result As Integer) Handles Dgrid.CheckInData
        If InitializedFlag = False Then Exit Sub
        If RTrim(InData) <> "" And Not IsNumeric(InData) Then
            MsgBox("金額を入力してください")
            Result = 1
            Exit Sub
        ElseIf Val(InData) > 999999999 Or Val(InData) < 0 Then
            MsgBox("0～" & Format(999999999, "") & "の金額を入力してください")
            Result = 1
            Exit Sub
        End If
        Dim BefBgt As String = RTrim(ConvCurToGen(Dgrid.CurrentCell.Value, 0))
        ' An unchanged value returns before BgtDtChangeF is set, so Cancel does not ask for
        ' confirmation just because a cell was entered and left.
        If BefBgt = RTrim(InData) Then Exit Sub '訂正なし

        ' The change passed to CheckBgtTotal. For example, 200 before and 250 typed give 50. A
        ' negative result from CheckBgtTotal rejects the entry.
        Dim NewBgt As Integer = Val(InData) - Val(BefBgt)
        If CheckBgtTotal(DgridT, NewBgt) < 0 Then
            MsgBox("合計額は 0～" & Format(999999999, "") & "の範囲になければなりません。")
            Result = 1
            Exit Sub
        End If
        ' Makes cmdCancel_Click ask before dropping the changes.
        BgtDtChangeF = True
    End Sub

    ''' <summary>
    ''' Tab, in the grid or in its editing control, runs the income/expense switch instead of moving
    ''' between cells.
    ''' </summary>
    Private Sub Dgrid_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles Dgrid.PreviewKeyDown
        If e.KeyCode = Keys.Tab Then cmdTool_Click(cmdTool(0), New EventArgs)
    End Sub

    Private Sub DgridED_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs)
        If e.KeyCode = Keys.Tab Then cmdTool_Click(cmdTool(0), New EventArgs)
    End Sub

    ''' <summary>
    ''' With flag True it saves the grid's selection colour, applies BackColor and selects the cell.
    ''' With flag False it deselects the cell and restores the saved colour. Calls must alternate,
    ''' because a second True in a row overwrites the saved colour.
    ''' </summary>
    Private Sub SetCellBackColor(ByVal Grid As DataGrid205.DataGrid205, ByVal ColumnIndex As Integer, ByVal RowIndex As Integer, ByVal BackColor As Color, ByVal flag As Boolean)
        Static BefSelBackColor As Color = Nothing

        With Grid
            If flag Then
                BefSelBackColor = .DefaultCellStyle.SelectionBackColor
                .DefaultCellStyle.SelectionBackColor = BackColor                'メニュー・前月・次月の設定が、初期化されない場合があるため全てに設定
                .Item(ColumnIndex, RowIndex).Selected = True
            Else
                .Item(ColumnIndex, RowIndex).Selected = False
                If IsNothing(BefSelBackColor) Then
                    .DefaultCellStyle.SelectionBackColor = Color.Empty
                Else
                    .DefaultCellStyle.SelectionBackColor = BefSelBackColor
                End If
            End If
        End With
    End Sub
End Class
