' Shows a totals window with three stacked grids, a four-button toolbar that steps the shown date
' back or forward, a help button or help panel, and Closing-day, Print and Back buttons above a
' status bar. FormSet is the entry point: the first call builds the grids and toolbar buttons
' through FormInit, and every call then applies fonts, restores the saved size and position, lays
' out the buttons, applies colours, sets up the grids, sizes everything through ResizeSet and
' builds the status bar once. Font205 and Color205 come from SetFont and SetColor before FormSet,
' or from the defaults. Resize events rerun ResizeSet unless fResizeF is set. Keys and the
' window's close box go to the same click handlers, and closing only hides the form.
Option Strict Off
Option Explicit On
''' <summary>
''' The back button and the user's close both hide the form rather than dispose it, so the controls
''' built here survive between showings, and a later FormSet skips FormInit.
''' </summary>
Friend Class frmTotal
    '*********************************************************************************
    '　処理名　：集計表示Form
    '
    '　機能　　：フォームの初期設定
    '　　　　　：金種別集計
    '
    '　注意　　：
    '　備考　　：
    '
    '　作成日　：2013/02/26
    '*********************************************************************************
    Private InitializedFlag As Boolean = False

    Private TextWaitFlag As Short
    ''' <summary>
    ''' Height in pixels kept free below the grids for the menu buttons, status bar, frame and title
    ''' bar; FormSet computes it and ResizeSet subtracts it from the form height.
    ''' </summary>
    Private GridBottomSpace As Short
    ''' <summary>
    ''' Nonzero while FormSet changes the window state, size and position, so the Resize handler
    ''' returns at once instead of laying out controls mid-setup.
    ''' </summary>
    Private fResizeF As Short

    '外部宣言
    Private Const TtlGridQ As Short = 3
    ''' <summary>
    ''' Three grids created in FormInit with Tag set to their index and stacked top to bottom by
    ''' ResizeSet.
    ''' </summary>
    Friend TtlGrid() As DataGrid205.DataGrid205
    ''' <summary>
    ''' The four toolbar buttons; each Tag holds its zero-based index, which cmdTool_Click maps back
    ''' to a day offset.
    ''' </summary>
    Friend cmdTool() As Button
    Const cmdToolBtnQ As Short = 4
    ''' <summary>
    ''' These numbers are one-based, so every array index and Tag comparison uses the constant minus
    ''' one; index 2 is wired to a one-day step and index 3 to a seven-day step.
    ''' </summary>
    Const BtnBackWeekNm As Short = 1
    Const BtnBackDateNm As Short = 2
    Const BtnNextWeekNm As Short = 3
    Const BtnNextDateNm As Short = 4

    ''' <summary>
    ''' Six status-bar labels: the even indices hold captions and the odd ones start empty.
    ''' </summary>
    Public Const TssDateQ As Integer = 6
    Public TssDate(TssDateQ - 1) As ToolStripStatusLabel

    Private SubHelpOnF As Boolean = False
    '***************************************************************************************
    Dim Font205 As FontStrct
    Dim Color205 As ColorStrct

    ''' <summary>
    ''' The stored font takes effect on the next FormSet, which calls SetCtrlFont and StatusBarSet.
    ''' </summary>
    Public Sub SetFont(ByVal FT As FontStrct)
        Font205 = FT
    End Sub

    Public Sub SetColor(ByVal CS As ColorStrct)
        Color205 = CS
    End Sub


    Private Sub SetCtrlFont()
        '******************************************************************
        '   Purpose:    コントロールにフォント設定を行う
        '   Inputs:     Font205
        '   Outputs:    
        '   Rtn:        
        '   Commnets:   Color205 構造体はBaseLib205に定義されています
        '******************************************************************
        With Me

            ' Fallback in two steps: copy the default set, and if that is still uninitialised,
            ' initialise the copy itself.
            If Not Font205.InitializedFlag Then Font205 = Font205Default
            If Not Font205.InitializedFlag Then Font205.Initialize()
            .Font = Font205.FontM
            lblOnePtHelp.Font = Font205.FontSSp
            cmdHelp.Font = Font205.FontSSp
            cmdSET.Font = Font205.FontSSp
            cmdPR.Font = Font205.FontSSp
            cmdEND.Font = Font205.FontSSp

            Dim wN As Short
            ' The loop counts 1 to 4 and indexes with wN - 1, so it covers cmdTool(0) to
            ' cmdTool(3).
            For wN = 1 To cmdToolBtnQ
                cmdTool(wN - 1).Font = Font205.FontSSp
            Next
        End With
    End Sub

    ''' <summary>
    ''' Passes the small font for all three font arguments of the grid. No caller of this method is
    ''' shown in this class.
    ''' </summary>
    Public Sub SetGridFont(ByRef Grid As DataGrid205.DataGrid205)

        Grid.FontSet(Font205.FontS, Font205.FontS, Font205.FontS)
    End Sub

    Private Sub SetCtrlColor()
        '******************************************************************
        '   Purpose:    コントロールに色設定を行う
        '   Inputs:     LightBack  フォームの全体背景
        '               ExtrBack   全項目共通の背景色
        '               ExtrFore   全項目共通の文字色
        '   Outputs:    
        '   Rtn:        
        '   Commnets:   
        '******************************************************************
        Dim Lb As Integer
        Dim K As Integer

        ' Same two-step fallback as for the fonts.
        If Not Color205.InitializedFlag Then Color205 = Color205Default
        If Not Color205.InitializedFlag Then Color205.Initialize()
        Lb = Color205.LightBack

        K = Color205.LightBack
        SetColorFromOle(Me, -2, K)

        SetColorFromOle(lblOnePtHelp, Color205.HelpFore, Color205.HelpBack)
        SetColorFromOle(picHelpFrame, -2, Color205.HelpFrame)

        ' Grid colours come from the shared extra background and foreground colours plus the
        ' closing-day background.
        SetTotalGridColor(Color205.ExtrBack, Color205.ExtrFore, Color205.TermDayBack)

        ' With BtnBackColorFlag set to 1, the buttons are painted through SetBtnTPColor while the
        ' global BtnBorderColOfst is briefly replaced. The old value is restored afterwards, so
        ' only these calls see the override.
        If BtnBackColorFlag = 1 Then
            Dim wBorderColOfst As Integer
            wBorderColOfst = BtnBorderColOfst
            BtnBorderColOfst = 5263440
            SetBtnTPColor(cmdHelp, Color205, -2, -2, 1)
            SetBtnTPColor(cmdSET, Color205, -2, -2, 1)
            SetBtnTPColor(cmdPR, Color205, -2, -2, 1)
            SetBtnTPColor(cmdEND, Color205, -2, -2, 1)
            Dim wNA As Short
            For wNA = 0 To cmdToolBtnQ - 1
                SetBtnTPColor(cmdTool(wNA), Color205, -2, -2, 1)
            Next
            BtnBorderColOfst = wBorderColOfst
        Else
            ' In the plain-colour style, the help button uses its own help colours and the other
            ' seven buttons share the general button colours.
            SetColorFromOle(cmdHelp, Color205.HelpBtnFore, Color205.HelpBtnBack)

            SetColorFromOle(cmdSET, Color205.ButtonFore, Color205.ButtonBack)
            SetColorFromOle(cmdPR, Color205.ButtonFore, Color205.ButtonBack)
            SetColorFromOle(cmdEND, Color205.ButtonFore, Color205.ButtonBack)
            Dim wNA As Short
            For wNA = 0 To cmdToolBtnQ - 1
                SetColorFromOle(cmdTool(wNA), Color205.ButtonFore, Color205.ButtonBack)
            Next

        End If
        ' Transparent so that the form background shows between the toolbar buttons.
        picTool.BackColor = Color.Transparent
    End Sub


    Public Sub SetGridTitleColor()
    End Sub

    Public Sub FormInit()
        '******************************************************************
        '   Purpose:    フォームの初期設定
        '   Inputs:     
        '   Outputs:    
        '   Rtn:        
        '   Commnets:   
        '******************************************************************
        Dim wImg As Bitmap
        Dim wMsg As String
        Dim wNX As Short
        wMsg = ""

        ' Builds the three grids and adds them to the form's own controls. The toolbar buttons are
        ' parented to picTool instead.
        ReDim TtlGrid(TtlGridQ - 1)
        For wNX = 0 To TtlGridQ - 1
            TtlGrid(wNX) = New DataGrid205.DataGrid205
            With TtlGrid(wNX)
                .Tag = wNX
            End With
        Next wNX
        Me.Controls.AddRange(TtlGrid)
        ReDim cmdTool(cmdToolBtnQ - 1)
        For wNX = 0 To cmdToolBtnQ - 1
            cmdTool(wNX) = New Button
            With cmdTool(wNX)
                ' Removing the handler before adding it keeps each button at a single Click
                ' subscription.
                RemoveHandler .Click, AddressOf cmdTool_Click
                AddHandler .Click, AddressOf cmdTool_Click
                .Tag = wNX

                .Parent = picTool
                ' With IT.FkeySelF at 0, the buttons show icons with plain labels. Otherwise they
                ' show the F2 to F5 key images with arrow-marked labels, which matches the order
                ' in which frmTotal_KeyDown maps F2 to F5 onto indices 0 to 3.
                If IT.FkeySelF = 0 Then
                    Select Case wNX
                        Case BtnBackWeekNm - 1
                            wImg = My.Resources.DoubleLeftArrow
                            wMsg = "前週"
                        Case BtnBackDateNm - 1
                            wImg = My.Resources.GoToPrevious
                            wMsg = "前日"
                        Case BtnNextWeekNm - 1
                            wImg = My.Resources.GoToNext
                            wMsg = "次日"
                        Case BtnNextDateNm - 1
                            wImg = My.Resources.DoubleRightArrow
                            wMsg = "次週"
                    End Select
                    SetWtopButton(cmdTool(wNX), wImg, wMsg, 0, 0, 1)

                Else
                    Select Case wNX
                        Case BtnBackWeekNm - 1
                            wImg = My.Resources.F2
                            wMsg = "≪前週"
                        Case BtnBackDateNm - 1
                            wImg = My.Resources.F3
                            wMsg = "＜前日"
                        Case BtnNextWeekNm - 1
                            wImg = My.Resources.F4
                            wMsg = "次日＞"
                        Case BtnNextDateNm - 1
                            wImg = My.Resources.F5
                            wMsg = "次週≫"
                    End Select
                    SetWtopButton(cmdTool(wNX), wImg, wMsg, 2, 0, 1)
                End If
                ' Tooltips do not depend on FkeySelF; the same four descriptions are used for both
                ' button styles.
                Select Case wNX
                    Case BtnBackWeekNm - 1
                        wMsg = "１週間前のデータを表示"
                    Case BtnBackDateNm - 1
                        wMsg = "１日前のデータを表示"
                    Case BtnNextWeekNm - 1
                        wMsg = "１日後のデータを表示"
                    Case BtnNextDateNm - 1
                        wMsg = "１週間後のデータを表示"
                End Select
                SetToolTip(cmdTool(wNX), wMsg)
            End With
        Next wNX
        '（ここで部品追加とイベントデリゲートを追加）
        picTool.Controls.Clear()
        ' Clearing and re-adding puts picTool's children in exactly the cmdTool array order.
        picTool.Controls.AddRange(cmdTool)
    End Sub
    Private Sub SetToolTip(ByVal ct As Control, ByVal msg As String)
        ToolTip1.SetToolTip(ct, msg)
    End Sub
    Public Sub FormSet()
        With Me
            '********************************************************************************
            ' 初期設定
            '********************************************************************************
            If Not InitializedFlag Then
                FormInit()
            End If

            ' Stays False until the end of setup; the True at the end is what makes later calls
            ' skip FormInit.
            InitializedFlag = False
            SetCtrlFont()
            Dim fh, fw As Integer
            ' Measures one "A" in the form font. The character height lh becomes the top margin
            ' and three character widths lw become the left margin; for example, a 12-by-7 glyph
            ' gives lh = 12 and lw = 21.
            GetStringSize(Me, "A", .Font.Name, .Font.Size, fh, fw, FontStyle.Regular)
            Dim lh As Integer = fh * 1
            Dim lw As Integer = fw * 3
            .Text = "集計表示"
            fResizeF = 1
            ' Restores the saved window state for this form, but never opens it minimised.
            .WindowState = IT.WstatTotal
            If .WindowState = FormWindowState.Minimized Then
                .WindowState = FormWindowState.Normal
            End If
            If .WindowState = FormWindowState.Normal Then
                ' Slot 2 of the saved size arrays is used here. A width outside 300 to
                ' MaxFormWidth resets to 810, and a height outside 300 to MaxFormHeight resets to
                ' 635.
                If IT.FormWidth(2) > MaxFormWidth Or IT.FormWidth(2) < 300 Then
                    IT.FormWidth(2) = 810
                End If
                If IT.FormHeight(2) > MaxFormHeight Or IT.FormHeight(2) < 300 Then
                    IT.FormHeight(2) = 635
                End If
                .Width = IT.FormWidth(2)
                .Height = IT.FormHeight(2)
                ' The saved position is used only when X exceeds minus half the width and Y
                ' exceeds -10. Otherwise the form is centred horizontally and raised 100 pixels
                ' above centre; for example, width 810 on a 1920-wide screen gives Left = 555.
                If IT.FormPosX(2) > -.Width / 2 And IT.FormPosY(2) > -10 Then
                    .Left = IT.FormPosX(2)
                    .Top = IT.FormPosY(2)
                Else
                    With Me
                        .Left = (Screen.PrimaryScreen.Bounds.Width - .Width) \ 2
                        .Top = (Screen.PrimaryScreen.Bounds.Height - .Height) \ 2 - 100
                    End With

                End If
            End If
            fResizeF = 0
            .Icon = MainIcon
            Dim BtnDesignW, BtnDesignH As Short
            BtnDesignW = BsBtnWidth
            BtnDesignH = BsBtnHeight
            ' The help area, toolbar and menu buttons must be sized before the layout below, which
            ' reads the heights of cmdHelp or picHelpFrame and of picTool.
            OnePtHelpSet(1)
            ToolBtnSet(2, 1)
            MenuBtnSet(2, 1)

            SetCtrlColor()
            TotalGridSet(TtlGrid, 1)
            Dim wPos As Integer
            wPos = lh
            ' wPos starts one line height down and moves past whichever help control is visible
            ' plus 2 pixels; the first grid starts there.
            If OnePtHelpF = 0 Then
                With cmdHelp
                    .Top = wPos
                    .Left = lw
                    wPos = wPos + .Height + 2
                End With
            Else
                With picHelpFrame
                    .Top = wPos
                    .Left = lw
                    wPos = wPos + .Height + 2
                End With
            End If
            With picTool
                ' Places the toolbar bottom 2 pixels above the first grid, in the same band as the
                ' help control; ResizeSet then aligns it to the right.
                .Top = wPos - .Height - 2
            End With
            With TtlGrid(0)
                .Top = wPos
            End With
            Dim wN As Short
            For wN = 0 To TtlGridQ - 1
                With TtlGrid(wN)
                    .Left = lw

                End With
            Next wN
            ' Space kept below the last grid: one line height, one button height, the status bar,
            ' the window frame and the title bar.
            GridBottomSpace = lh + BtnDesignH + SbarHeight + WinFrameWidth + WinTitleHeight
            ResizeSet()
            StatusBarSet()
            InitializedFlag = True
        End With


    End Sub
    ''' <summary>
    ''' BtnInt is the vertical gap between the last grid and the menu buttons.
    ''' </summary>
    Sub ResizeSet(Optional ByVal BtnInt As Short = 2)
        '******************************************************************
        '   Purpose:    本体部品のResize及び再配置
        '   Inputs:     空間確保Int: 
        '   Outputs:    
        '   Rtn:        
        '   Commnets:   
        '******************************************************************
        Dim GbotW As Integer
        ' Height shared by the three grids: the form height minus the first grid's top and the
        ' reserved bottom space.
        GbotW = Me.Height - TtlGrid(0).Top - GridBottomSpace
        Dim wNX As Short
        ' Grids are processed in the order 0, 1, 2, so each Top can use the Bottom of the grid
        ' above plus a 5-pixel gap. Grid 2's height is never changed here, so grid 1 takes what is
        ' left. For example, GbotW = 450 with grid 2 at 100 gives grid 0 = 150 and grid 1 = 200.
        For wNX = 1 To TtlGridQ

            With TtlGrid(wNX - 1)
                ' The width fills the form with the same left margin on both sides plus the frame
                ' on each side.
                .Width = Me.Width - .Left * 2 - WinFrameWidth * 2
                Select Case wNX - 1
                    Case 0
                        ' "/" yields a Double, which is rounded to a whole number when assigned
                        ' because Option Strict is off.
                        .Height = GbotW / 3
                    Case 1
                        .Top = TtlGrid(0).Bottom + 5
                        .Height = GbotW - TtlGrid(0).Height - TtlGrid(2).Height
                    Case 2
                        .Top = TtlGrid(1).Bottom + 5
                End Select
            End With
        Next wNX
        With picTool
            ' Right-aligns the toolbar with the first grid's right edge, and picMENU below is
            ' right-aligned with the last grid.
            .Left = TtlGrid(0).Right - .Width
        End With
        With picMENU
            .Top = TtlGrid(2).Bottom + BtnInt
            .Left = TtlGrid(2).Right - .Width
        End With

    End Sub
    ''' <summary>
    ''' Fills stsDate only when it has fewer than six items, so repeated FormSet calls do not add
    ''' the labels twice.
    ''' </summary>
    Private Sub StatusBarSet()
        Dim stsiX As Integer
        Dim wF1 As Font = Font205.FontSp
        Dim wF2 As Font
        Dim wBack As Color
        Dim wFor2, wFor1 As Color
        Dim wB3D, wB3Ds As Border3DStyle
        Dim wLB, wLBs As Border3DSide

        wB3D = Border3DStyle.Adjust
        wB3Ds = Border3DStyle.Flat
        wLB = Border3DSide.Right
        wLBs = Border3DSide.Right
        wBack = ColorTranslator.FromOle(Color205.SbrBack)
        wFor2 = ColorTranslator.FromOle(Color205.ButtonFore)
        wFor1 = ColorTranslator.FromOle(Color205.Msg2)
        With Me
            If .stsDate.Items.Count < TssDateQ Then
                wF2 = New Font(Font205.FontMp.Name, Font205.FontMp.Size, FontStyle.Bold)
                Dim tss As ToolStripStatusLabel

                For stsiX = 0 To TssDateQ - 1
                    .TssDate(stsiX) = New ToolStripStatusLabel
                    tss = .TssDate(stsiX)
                    ' Even labels are captions with an adjusted border, the small font and the
                    ' button text colour. Odd labels show values with a flat border, a bold medium
                    ' font and the Msg2 colour.
                    If stsiX Mod 2 = 0 Then
                        tss.BorderStyle = wB3D
                        tss.BorderSides = wLB
                        tss.Font = wF1
                        tss.ForeColor = wFor2
                    Else
                        tss.BorderStyle = wB3Ds
                        tss.BorderSides = wLBs
                        tss.Font = wF2
                        tss.ForeColor = wFor1
                    End If
                    tss.BackColor = wBack
                    tss.AutoSize = True
                    tss.Tag = stsiX

                    ' The captions are Registered data, Displayed data and Closing day, at indices
                    ' 0, 2 and 4; each one is followed by its empty value label.
                    Select Case stsiX
                        Case 0
                            tss.Text = "登録データ"
                        Case 2
                            tss.Text = "表示データ"
                        Case 4
                            tss.Text = "締日"
                        Case Else
                            tss.Text = ""
                    End Select

                Next
                With .stsDate
                    .AutoSize = False
                    .BackColor = wBack
                    .Dock = DockStyle.Bottom
                    .Height = SbarHeight
                    ' Added in array order, so the status bar alternates caption and value from
                    ' left to right.
                    .Items.AddRange(TssDate)
                End With
            End If
        End With

    End Sub

    Private Sub OnePtHelpSet(ByVal picInt As Short)
        With Me
            Dim wHigh, wWidth As Integer
            Dim lng1, lng2 As Integer
            Dim BtnDesignW, BtnDesignH As Integer
            BtnDesignW = BsBtnWidth
            BtnDesignH = BsBtnHeight

            Dim wImg As Bitmap
            Dim wMsg As String
            ' The help image depends on FkeySelF, and FkeySelF is also passed to SetWtopButton as
            ' its fourth argument.
            If IT.FkeySelF = 0 Then
                wImg = My.Resources.Help
            Else
                wImg = My.Resources.F1
            End If
            wMsg = "説明"


            SetWtopButton(cmdHelp, wImg, wMsg, IT.FkeySelF, 0, 1)

            Dim LL As Integer
            ' With the one-point help on, the label and the help button both move into
            ' picHelpFrame, with the button at the left and the label starting right after it.
            If OnePtHelpF Then
                With lblOnePtHelp
                    .Visible = True
                    .Parent = picHelpFrame
                    ' One full-width character gives the line height and character width that size
                    ' the label below.
                    GetStringSize(lblOnePtHelp, "漢", .Font.Name, .Font.Size, wHigh, wWidth, FontStyle.Regular)

                    ' A non-negative IoDspSize adds 2 pixels of top padding and no extra width. A
                    ' negative one removes the padding and adds 5 pixels of width.
                    If IT.IoDspSize >= 0 Then .Padding = New Padding(0, 2, 0, 0) : LL = 0 Else .Padding = New Padding(0, 0, 0, 0) : LL = 5
                    .Text = " [予算額]は、該当月の合計額が予算を超えた場合に" & vbCrLf & _
                            " [入金]は緑色で、 [出金]は赤色で表示されます"
                    GetStringSize(lblOnePtHelp, .Text, .Font.Name, .Font.Size, lng1, lng2, FontStyle.Regular)
                    ' Label width is the measured two-line text width plus two full-width
                    ' characters plus LL, and its height is exactly two lines.
                    .Width = lng2 + (wWidth * 2) + LL
                    .Height = wHigh * 2
                    .Top = 1
                    .Left = BtnDesignW
                End With
                With cmdHelp
                    .Parent = picHelpFrame
                    .Top = 0
                    .Width = BtnDesignW
                    .Left = 0
                    ' The button is at least the design height, and grows to the label height plus
                    ' 2 if that is taller; the frame then takes the button's height.
                    .Height = IsMax(lblOnePtHelp.Height + 2, BtnDesignH)
                End With
                With picHelpFrame
                    .Visible = True
                    .BorderStyle = BorderStyle.None
                    .Width = lblOnePtHelp.Right + 1
                    .Height = cmdHelp.Height
                End With
            Else
                ' Without the one-point help, the frame and label are hidden and the help button
                ' goes back onto the form at design size.
                picHelpFrame.Visible = False
                lblOnePtHelp.Visible = False

                With cmdHelp
                    .Parent = Me
                    .Width = BtnDesignW
                    .Height = BtnDesignH
                End With

            End If
            SetToolTip(cmdHelp, "集計に関する説明画面を表示します")
        End With

    End Sub
    ''' <summary>
    ''' Lays out cmdSET, cmdPR and cmdEND left to right in picMENU, with mL tracking the next left
    ''' edge. For example, width 80, BtnInt 2 and PicInt 1 give lefts 0, 82 and 164, and a panel
    ''' width of 245.
    ''' </summary>
    Private Sub MenuBtnSet(ByVal BtnInt As Short, ByVal PicInt As Short)
        With Me
            Dim mL, BtnDesignW, BtnDesignH As Short
            mL = 0
            BtnDesignW = BsBtnWidth
            BtnDesignH = BsBtnHeight

            Dim wImg As Bitmap
            Dim wMsg As String
            If IT.FkeySelF = 0 Then
                wImg = My.Resources.MonthlyView
            Else
                wImg = My.Resources.F11
            End If
            wMsg = "締日"
            SetWtopButton(cmdSET, wImg, wMsg, IT.FkeySelF, 0, 1)

            With .cmdSET
                .Height = BtnDesignH
                .Width = BtnDesignW
                .Top = PicInt
                .Left = mL
                mL = mL + .Width + BtnInt
            End With
            SetToolTip(cmdSET, "集計するための締め日を設定します")

            '  印刷
            If IT.FkeySelF = 0 Then
                wImg = My.Resources.Print
            Else
                wImg = My.Resources.F12
            End If
            wMsg = "印刷"
            SetWtopButton(cmdPR, wImg, wMsg, IT.FkeySelF, 0, 1)

            With .cmdPR
                .Height = BtnDesignH
                .Width = BtnDesignW
                .Top = PicInt
                .Left = mL
                mL = mL + .Width + BtnInt
            End With
            SetToolTip(cmdPR, "集計データの印刷")

            ' 終了
            If IT.FkeySelF = 0 Then
                wImg = My.Resources.Close2
            Else
                wImg = My.Resources.ESC
            End If
            wMsg = "戻る"
            SetWtopButton(cmdEND, wImg, wMsg, IT.FkeySelF, 0, 1)

            With .cmdEND
                .Height = BtnDesignH
                .Width = BtnDesignW
                .Top = PicInt
                .Left = mL
                ' After the last button, PicInt rather than BtnInt is added, and that sets the
                ' right margin of picMENU.
                mL = mL + .Width + PicInt
            End With
            SetToolTip(cmdEND, "集計処理を終了します")

            With .picMENU
                .BorderStyle = BorderStyle.None
                .Width = mL
                ' The panel is the button height plus PicInt above and below.
                .Height = BtnDesignH + PicInt * 2
            End With
        End With
    End Sub
    ''' <summary>
    ''' Places the four toolbar buttons left to right starting at PicInt. picTool's width stops at
    ''' the last button's right edge; for example, PicInt 1, width 80 and BtnInt 2 give lefts 1, 83,
    ''' 165 and 247, and a width of 327.
    ''' </summary>
    Private Sub ToolBtnSet(ByVal BtnInt As Short, ByVal PicInt As Short)
        '*******************************************************************************
        '   ボタンの配置
        '*******************************************************************************
        With Me
            Dim mL, BtnDesignW, BtnDesignH As Short
            mL = PicInt
            BtnDesignW = BsBtnWidth
            BtnDesignH = BsBtnHeight
            ' When FkeySelF is 1, the buttons are one and a half times taller, rounded on
            ' assignment to a Short.
            If FkeySelF = 1 Then
                BtnDesignH = BtnDesignH * 1.5
            End If
            Dim wNX As Short
            For wNX = 0 To cmdToolBtnQ - 1
                With cmdTool(wNX)
                    .Width = BtnDesignW
                    .Height = BtnDesignH
                    .Top = 0
                    .Left = mL
                    mL = mL + .Width + BtnInt
                End With
            Next wNX
            With .picTool
                .BorderStyle = BorderStyle.None
                .Width = mL - BtnInt
                .Height = BtnDesignH
            End With
        End With
    End Sub

    Private Sub cmdTool_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        ' The Tag is read late-bound, which Option Strict Off allows. Indices 0 to 3 give day
        ' offsets of -7, -1, +1 and +7 to TotalChange.
        Select Case CShort(eventSender.tag)
            Case BtnBackWeekNm - 1
                TotalChange(-7)
            Case BtnBackDateNm - 1
                TotalChange(-1)
            Case BtnNextWeekNm - 1
                TotalChange(1)
            Case BtnNextDateNm - 1
                TotalChange(7)
        End Select
    End Sub
    Private Sub frmTotal_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Skipped during FormSet, while hidden, and while minimised. In the Normal state, the size
        ' is clamped to between 300 and the Max values before the relayout; a maximised window is
        ' not clamped.
        If fResizeF Then Exit Sub
        With Me
            If Not .Visible _
            Or .WindowState = FormWindowState.Minimized Then Exit Sub
            If .WindowState = FormWindowState.Normal _
            Then
                If .Width > MaxFormWidth Then
                    .Width = MaxFormWidth
                End If
                If .Width < 300 Then
                    .Width = 300
                End If

                If .Height > MaxFormHeight Then
                    .Height = MaxFormHeight
                End If
                If .Height < 300 Then
                    .Height = 300
                End If
            End If
            ResizeSet()
        End With
    End Sub

    Private Sub frmTotal_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' KeyPreview lets frmTotal_KeyDown see keys before the focused control, and the Back
        ' button takes the initial focus.
        KeyPreview = True
        cmdEND.Focus()
    End Sub
    Private Sub frmTotal_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' A user close is cancelled and treated as the Back button, so the form is only hidden.
        ' Other close reasons go through unchanged.
        Select Case e.CloseReason
            Case CloseReason.UserClosing
                e.Cancel = True
                cmdEND_Click(cmdEND, New System.EventArgs())  'When the user clicks the window's close button
            Case Else
        End Select
    End Sub
    Private Sub frmTotal_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim wKey As Short
        wKey = e.KeyCode
        ' Alt+F4 never reaches the key table below. If help is open, it closes only the help and
        ' marks the key handled. Otherwise the key is left to the normal close, which FormClosing
        ' turns into a hide.
        If e.Alt And wKey = System.Windows.Forms.Keys.F4 Then
            If SubHelpOnF Then e.Handled = True : CloseHhelp() : SubHelpOnF = False
            Exit Sub
        End If
        ' Without function-key mode, F2 to F12 are ignored, so only Esc and F1 remain active.
        If IT.FkeySelF = 0 Then
            Select Case wKey
                Case System.Windows.Forms.Keys.F2 To System.Windows.Forms.Keys.F12   ' F2キーが押されていた時
                    Exit Sub
            End Select

        End If
        Select Case wKey
            Case System.Windows.Forms.Keys.Escape  ' ESCキーが押されていた時
                e.Handled = True
                cmdEND_Click(cmdEND, New System.EventArgs()) ' フォームを閉じる

            Case System.Windows.Forms.Keys.F1   ' F1キーが押されていた時
                e.Handled = True
                cmdHelp_Click(cmdHelp, New System.EventArgs())

            Case System.Windows.Forms.Keys.F2 To System.Windows.Forms.Keys.F5
                Dim wNo As Short
                ' F2 to F5 are consecutive key codes, so the offset from F2 is the button index.
                ' For example, F4 gives 2, which reaches cmdTool(2) and TotalChange(1), a one-day
                ' step forward.
                wNo = wKey - System.Windows.Forms.Keys.F2

                e.Handled = True
                cmdTool_Click(cmdTool(wNo), New System.EventArgs())

            Case System.Windows.Forms.Keys.F11 ' F11キーが押されていた時
                e.Handled = True
                cmdSET_Click(cmdSET, New System.EventArgs())
            Case System.Windows.Forms.Keys.F12  ' F12キーが押されていた時
                e.Handled = True
                cmdPR_Click(cmdPR, New System.EventArgs())
            Case Else
        End Select
    End Sub
    Private Sub Form_Resize()
    End Sub

    Private Sub cmdPR_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPR.Click
        PrintTotalData()

    End Sub

    Private Sub cmdSET_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSET.Click
        SetTermEnd()
    End Sub

    Private Sub cmdEND_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEND.Click
        ' Closes any open help window first, then hides the form so it can be shown again without
        ' being rebuilt.
        If SubHelpOnF Then CloseHhelp()
        Me.Hide()

    End Sub

    Private Sub cmdHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        Beep()
        ' Marks help as open so that Back, Esc and Alt+F4 know to close it.
        SubHelpOnF = True
        ShowHhelpCT(Me.Handle.ToInt32(), SubHelpFile, 200)
        ' Unless HelpNonFocusF is set, events are pumped while HelpFocusOnFlag stays set, and then
        ' focus returns to this form.
        If Not HelpNonFocusF Then
            While HelpFocusOnFlag
                'wait until the help window is closed
                Application.DoEvents()
            End While
        End If
        Me.Focus()
    End Sub
End Class
