' Runs a modal dialog in which the user edits three name lists: item names (one list for income
' and one for expense, only one shown at a time), breakdown/remarks names and shop/partner names.
' TableRegst lays out the form through FormSet and shows it with ShowDialog. Once cmdOK_Click or
' cmdCancel_Click hides the form, TableRegst hands back per-list change flags and an end status.
' Tool buttons and function keys go through cmdTool_Click, which reads a name with GetText,
' confirms with WorkYesNo and then edits the active list. BoxFlag (which list is active), KpItemIO
' and KpItemNm (which item list and entry are selected) and TextWaitFlag (state of a pending name
' entry) are shared across the handlers, and FormInit must run before TableRegst because FormSet
' and its helpers use the buttons and the lstITEM array that FormInit fills.
Imports BaseLib205
Imports DataGrid205

Friend Class frmTBL

    ''' <summary>
    ''' Which list is active: 0 the visible item list, 1 lstBrkDn, 2 lstShop. It is set only by
    ''' lstItemOnOff, lstBrkDnOnOff and lstShopOnOff when they switch a list on, and it picks the
    ''' list, text box, limit and messages for every edit.
    ''' </summary>
    Private BoxFlag As Short
    ''' <summary>
    ''' Index into lstITEM of the item list currently shown, 0 for income and 1 for expense as IOon
    ''' labels them. It changes in lstITEM_Click (also reached from cmdIO_Click) and is set to 0 in
    ''' frmTBL_Activated before the toggle there.
    ''' </summary>
    Private KpItemIO As Short
    ''' <summary>
    ''' Selected index in lstITEM(KpItemIO). lstITEM_Click compares against it to skip repeated
    ''' clicks, and it is passed to GetItemRegNm and to the list-editing routines.
    ''' </summary>
    Private KpItemNm As Short

    ''' <summary>
    ''' Handshake for GetText's wait loop: 1 while a name is being typed, 0 when accepted (Enter or
    ''' cmdOK_Click), -1 when abandoned (Esc in the text box, cmdCancel_Click or tBoxCheck), and -2
    ''' when the window is closed during entry, which makes cmdTool_Click cancel the whole dialog.
    ''' Any nonzero value tells the handlers an entry is pending.
    ''' </summary>
    Private TextWaitFlag As Short
    ''' <summary>
    ''' One change flag per list, indexed like BoxFlag. A flag is set to 1 after a successful add,
    ''' change, delete or move; TableRegst copies the flags out, and cmdOK_Click and cmdCancel_Click
    ''' test them to choose RgstEndFlag.
    ''' </summary>
    Private ChangFlag(2) As Short
    ''' <summary>
    ''' Result of TableRegst: 1 when closed with the register button after changes, 0 when closed
    ''' with nothing changed, and -1 when the user confirmed discarding changes.
    ''' </summary>
    Private RgstEndFlag As Short
    ''' <summary>
    ''' Becomes True when cmdHelp_Click opens the help window; OK, Cancel and Alt+F4 check it to
    ''' close that window first.
    ''' </summary>
    Private SubHelpOnF As Boolean = False

    ''' <summary>
    ''' Two overlapping item lists (income and expense) that FormInit fills from lstITEM_0 and
    ''' lstITEM_1; cmdIO_Click keeps only one visible. Each Tag holds the list's index, so the
    ''' shared handlers know which list fired.
    ''' </summary>
    Friend lstITEM(1) As ListBox
    ''' <summary>
    ''' Five tool buttons created in FormInit. Each Tag is the button's index, and index + 1 gives
    ''' the action number that cmdTool_Click handles.
    ''' </summary>
    Friend cmdTool() As Button

    Private Const ColMain As Integer = -2   ' -2=色を変更しない
    Private Const cmdToolBtnQ As Short = 5
    ''' <summary>
    ''' AddNm to DownNm run from 1 to 5, one more than the Tag of the matching tool button;
    ''' cmdTool_Click computes the same number as Tag + 1.
    ''' </summary>
    Private Const AddNm As Short = 1
    Private Const ChngNm As Short = 2
    Private Const DelNm As Short = 3
    Private Const UpNm As Short = 4
    Private Const DownNm As Short = 5
    Private Const TssItemQ As Integer = 4
    ''' <summary>
    ''' Four status bar labels built once by StatusBarSet. Even slots carry captions for the income
    ''' and expense counts; odd slots start empty and are handed to ItemRegQon.
    ''' </summary>
    Private TssItemRegQ(TssItemQ - 1) As ToolStripStatusLabel

    ''' <summary>
    ''' Background of lstITEM(0) when active. ColTbList2 plays the same role for lstITEM(1), and
    ''' ColTbList3 for the breakdown and shop lists. lstItemOnOff reapplies the first two when an
    ''' item list is switched back on.
    ''' </summary>
    Private Const ColTbList As Integer = &HE8FFFFL
    Private Const ColTbList2 As Integer = &HEBFFEBL
    Private Const ColTbList3 As Integer = &HFFFFFFL

    ''' <summary>
    ''' When True the shop list cannot be entered: the right arrow in lstBrkDn, a mouse press on
    ''' lstShop and a click on fraShop all return at once.
    ''' </summary>
    Public ItemLinkDtF As Boolean

    Dim Font205 As FontStrct
    Dim Color205 As ColorStrct

    ''' <summary>
    ''' Stores the font set for SetCtrlFont, which replaces it with the default set if its
    ''' InitializedFlag is still 0.
    ''' </summary>
    Public Sub SetFont(ByVal FT As FontStrct)
        Font205 = FT
    End Sub

    ''' <summary>
    ''' Stores the colour set for SetCtrlColor, which falls back to the default set in the same way.
    ''' </summary>
    Public Sub SetColor(ByVal CS As ColorStrct)
        Color205 = CS
    End Sub

    ''' <summary>
    ''' Resets the change flags and end status, lays out the form, then blocks in ShowDialog until
    ''' cmdOK_Click or cmdCancel_Click hides it. The caller's flag array receives ChangFlag(0) to
    ''' ChangFlag(2), so it needs at least three elements. The Me.Close afterwards passes through
    ''' frmTBL_FormClosing uncancelled because the form is no longer visible.
    ''' </summary>
    Public Function TableRegst(ByVal flag() As Short) As Short

        Dim i As Short

        For i = 0 To 2
            ChangFlag(i) = 0
        Next i
        RgstEndFlag = 0

        'ウィンドウサイズを設定
        Call FormSet()


        ' ShowDialog returns when the form is hidden, and both button handlers end with Me.Hide.
        Me.ShowDialog()

        For i = 0 To 2
            flag(i) = ChangFlag(i)
        Next i

        TableRegst = RgstEndFlag
        Me.Close()

    End Function

    ''' <summary>
    ''' Applies the chosen font set: the medium font to the form, lists and text boxes, a small one
    ''' to the frames, a smaller one to the buttons and lblIO, and a separate one to the help label.
    ''' It needs cmdTool and lstITEM to have been filled by FormInit.
    ''' </summary>
    Private Sub SetCtrlFont()

        Dim i As Short
        Dim fnt As Font

        With Me

            ' If the stored set was never initialized, the default set is copied in; if that one
            ' is also uninitialized, it is initialized in place before any font is read.
            If Font205.InitializedFlag = 0 Then Font205 = Font205Default
            If Font205.InitializedFlag = 0 Then Font205.Initialize()

            .Font = Font205.FontM

            lblOnePtHelp.Font = Font205.FontSSp

            fnt = .Font
            lstITEM(0).Font = fnt
            lstITEM(1).Font = fnt
            lstBrkDn.Font = fnt
            lstShop.Font = fnt

            txtITEM.Font = fnt
            txtBrkDn.Font = fnt
            txtShop.Font = fnt

            fnt = Font205.FontS
            fraITEM.Font = fnt
            fraBrkDn.Font = fnt
            fraShop.Font = fnt

            fnt = Font205.FontSS
            cmdHelp.Font = fnt
            cmdIO.Font = fnt
            cmdOK.Font = fnt
            cmdCancel.Font = fnt

            For i = 1 To cmdToolBtnQ
                cmdTool(i - 1).Font = Font205.FontSS
            Next i

            lblIO.Font = fnt

        End With

    End Sub

    ''' <summary>
    ''' Colours the form, help area, lists and frames from Color205, falling back to the default set
    ''' as SetCtrlFont does. It then styles the buttons one of two ways depending on
    ''' BtnBackColorFlag.
    ''' </summary>
    Private Sub SetCtrlColor()

        Dim i As Short

        If Color205.InitializedFlag = 0 Then Color205 = Color205Default
        If Color205.InitializedFlag = 0 Then Color205.Initialize()

        SetColorFromOle(Me, ColMain, Color205.LightBack)

        SetColorFromOle(lblOnePtHelp, Color205.HelpFore, Color205.HelpBack)
        SetColorFromOle(picHelpFrame, ColMain, Color205.HelpFrame)

        SetColorFromOle(lstITEM(0), ColMain, ColTbList)
        SetColorFromOle(lstITEM(1), ColMain, ColTbList2)
        SetColorFromOle(lstBrkDn, ColMain, ColTbList3)
        SetColorFromOle(lstShop, ColMain, ColTbList3)

        SetBoxSelColor(lstITEM(0), ColMain, Color205.GridSelBack)
        SetBoxSelColor(lstITEM(1), ColMain, Color205.GridSelBack)
        SetBoxSelColor(lstBrkDn, ColMain, Color205.GridSelBack)
        SetBoxSelColor(lstShop, ColMain, Color205.GridSelBack)

        SetColorFromOle(fraITEM, Color205.ButtonFore, Color205.DarkBack)
        SetColorFromOle(fraBrkDn, Color205.ButtonFore, Color205.DarkBack)
        SetColorFromOle(fraShop, Color205.ButtonFore, Color205.DarkBack)
        ' picMain takes the frame colour, so the space between the three frames matches them.
        picMain.BackColor = fraITEM.BackColor

        If BtnBackColorFlag = 1 Then
            ' BtnBorderColOfst is shared state. It is set to &H505050 only for these calls and
            ' restored afterwards, so other callers keep their own offset.
            Dim preColOfft As Integer = BtnBorderColOfst
            BtnBorderColOfst = &H505050
            SetBtnTPColor(cmdHelp, Color205, ColMain, ColMain, 1)
            ' cmdIO is coloured from the frame background rather than ColMain, with a second
            ' colour &H101010 lower; for example, &HC0C0C0 gives &HB0B0B0.
            Dim col As Integer = ColorTranslator.ToOle(fraITEM.BackColor)
            SetBtnTPColor(cmdIO, Color205, col, col - &H101010, 1)
            SetBtnTPColor(cmdOK, Color205, ColMain, ColMain, 1)
            SetBtnTPColor(cmdCancel, Color205, ColMain, ColMain, 1)
            For i = 0 To cmdToolBtnQ - 1
                SetBtnTPColor(cmdTool(i), Color205, ColMain, ColMain, 1)
            Next i
            BtnBorderColOfst = preColOfft
        Else
            SetColorFromOle(cmdHelp, Color205.HelpBtnFore, Color205.HelpBtnBack)
            InitialSetButton(cmdIO, Color205.ButtonFore, Color205.ButtonBack, CType(-1, FlatStyle), &HFFFFFF, ColMain, CType(-1, ContentAlignment), CType(-1, ContentAlignment))
            SetColorFromOle(cmdOK, Color205.ButtonFore, Color205.ButtonBack)
            SetColorFromOle(cmdCancel, Color205.ButtonFore, Color205.ButtonBack)
            For i = 0 To cmdToolBtnQ - 1
                SetColorFromOle(cmdTool(i), Color205.ButtonFore, Color205.ButtonBack)
            Next i
        End If

        ' The three button panels are made transparent so the parent's colour shows around their
        ' buttons.
        picTool.BackColor = Color.Transparent
        picMENU.BackColor = Color.Transparent
        picIO.BackColor = Color.Transparent

    End Sub

    ''' <summary>
    ''' Creates the five tool buttons, each with an image, caption and tooltip, and wires the click,
    ''' key and preview-key handlers of the two item lists. Images and captions depend on FkeySelF:
    ''' when it is nonzero, function-key images are shown and the move buttons carry arrows in the
    ''' caption instead of an image.
    ''' </summary>
    Public Sub FormInit()

        Dim img As Image
        Dim bText As String, tip As String = ""
        Dim i As Short

        ReDim cmdTool(cmdToolBtnQ - 1)

        For i = 0 To cmdToolBtnQ - 1
            cmdTool(i) = New Button
            With cmdTool(i)
                ' Removing the handler before adding it keeps it from being attached twice if
                ' FormInit runs again. This matters most for the two item lists, which are the
                ' same controls on every call.
                RemoveHandler .Click, AddressOf cmdTool_Click
                AddHandler .Click, AddressOf cmdTool_Click
                ' cmdTool_Click reads this index back to decide the action.
                .Tag = i
                .Parent = picTool
                If FkeySelF = 0 Then
                    Select Case i
                        Case 0
                            img = My.Resources.AddTable
                            bText = "追加"
                        Case 1
                            img = My.Resources.Table
                            bText = "変更"
                        Case 2
                            img = My.Resources.DeleteTable
                            bText = "削除"
                        Case 3
                            img = My.Resources.FillUp
                            bText = "移動"
                        Case 4
                            img = My.Resources.FillDown
                            bText = "移動"
                    End Select
                Else
                    Select Case i
                        Case 0
                            img = My.Resources.F2
                            bText = "追加"
                        Case 1
                            img = My.Resources.F3
                            bText = "変更"
                        Case 2
                            img = My.Resources.F4
                            bText = "削除"
                        Case 3
                            img = Nothing
                            bText = "↑移動"
                        Case 4
                            img = Nothing
                            bText = "↓移動"
                    End Select
                End If
                Call SetWtopButton(cmdTool(i), img, bText, FkeySelF, 0, 1)
                Select Case i
                    Case 0
                        tip = "名称を追加"
                    Case 1
                        tip = "選択されている名称を変更"
                    Case 2
                        tip = "選択されている名称を削除"
                    Case 3
                        tip = "選択されている名称を上へ移動"
                    Case 4
                        tip = "選択されている名称を下へ移動"
                End Select
                Call SetToolTip(cmdTool(i), tip)
            End With
        Next i

        ' Clearing first drops any buttons from an earlier FormInit call before the new array is
        ' added.
        picTool.Controls.Clear()
        picTool.Controls.AddRange(cmdTool)

        lstITEM(0) = lstITEM_0
        lstITEM(1) = lstITEM_1

        For i = 0 To 1
            With lstITEM(i)
                RemoveHandler .Click, AddressOf lstITEM_Click
                AddHandler .Click, AddressOf lstITEM_Click
                RemoveHandler .KeyDown, AddressOf lstITEM_KeyDown
                AddHandler .KeyDown, AddressOf lstITEM_KeyDown
                RemoveHandler .PreviewKeyDown, AddressOf lstITEM_PreviewKeyDown
                AddHandler .PreviewKeyDown, AddressOf lstITEM_PreviewKeyDown
                .Tag = i
            End With
        Next i

    End Sub

    Private Sub SetToolTip(ByVal ct As Control, ByVal msg As String)

        ToolTip1.SetToolTip(ct, msg)

    End Sub

    ''' <summary>
    ''' Sizes and places everything from the measured width and height of "A" in the form font, so
    ''' the layout scales with the chosen font. With Fwidth 8 and Fheight 16: StepY 24, VoffSet 12,
    ''' lists 200 by 256 at top 56, text boxes at 312 and 27 high, frames 224 by 351, brdY 5, frame
    ''' lefts 4, 233 and 462, and picMain 693 by 363. The button panels, help area, status bar and
    ''' colours are set up along the way, and the window size follows from the final MakeTop.
    ''' </summary>
    Public Sub FormSet()

        Dim i As Short
        Dim StepY As Integer
        Dim FmWidth As Short
        Dim FmHeight As Short
        Dim Fwidth As Integer, Fheight As Integer
        Dim VoffSet As Integer
        Dim fraOffsetWidth As Integer
        Dim fraBoxOffsetHeight As Integer
        Dim MakeTop As Integer
        Dim brdY As Integer
        Dim fheadHight As Integer

        Me.Icon = MainIcon

        Call SetCtrlFont()

        Call GetStringSize(Me, "A", Me.Font.Name, Me.Font.Size, Fheight, Fwidth, FontStyle.Regular)

        fheadHight = Fheight * 1

        StepY = Fwidth * 3

        FmWidth = BsBtnWidth
        FmHeight = BsBtnHeight

        VoffSet = CInt(Fwidth * 1.5)
        fraOffsetWidth = CInt(Fheight * 3.5)

        fraBoxOffsetHeight = 0

        ' Both item lists share one position. Only one is visible at a time, so they occupy the
        ' same slot in fraITEM.
        For i = 0 To 1
            With lstITEM(i)
                .Width = Fwidth * 25
                .Height = Fheight * 16
                .Top = fraOffsetWidth
                .Left = VoffSet
                .Tag = i
            End With
        Next i

        With txtITEM
            .Width = lstITEM(0).Width
            .Height = CInt(Fheight * 1.7)
            ' Because fraBoxOffsetHeight is 0, each entry box sits directly under its list; it
            ' stays hidden until GetText shows it.
            .Top = lstITEM(0).Top + lstITEM(0).Height + fraBoxOffsetHeight
            .Left = lstITEM(0).Left
            .Visible = False
        End With
        Call SetInBoxHandler(txtITEM, False, True, True)

        With lstBrkDn
            .Width = Fwidth * 25
            .Height = Fheight * 16
            .Top = fraOffsetWidth
            .Left = VoffSet
        End With

        With txtBrkDn
            .Width = lstBrkDn.Width
            .Height = CInt(Fheight * 1.7)
            .Top = lstBrkDn.Top + lstBrkDn.Height + fraBoxOffsetHeight
            .Left = lstBrkDn.Left
            .Visible = False
        End With
        Call SetInBoxHandler(txtBrkDn, False, True, True)

        With lstShop
            .Width = Fwidth * 25
            .Height = Fheight * 16
            .Top = fraOffsetWidth
            .Left = VoffSet
        End With

        With txtShop
            .Width = lstShop.Width
            .Height = CInt(Fheight * 1.7)
            .Top = lstShop.Top + lstShop.Height + fraBoxOffsetHeight
            .Left = lstShop.Left
            .Visible = False
        End With
        Call SetInBoxHandler(txtShop, False, True, True)

        brdY = CInt(Fwidth * 0.6)
        With fraITEM
            ' Each frame is its list plus the list's left margin on both sides. The frames are
            ' laid side by side with a gap of brdY.
            .Width = lstITEM(0).Width + lstITEM(0).Left * 2
            .Height = txtITEM.Top + txtITEM.Height + VoffSet
            .Top = CInt(brdY * 0.7)
            .Left = CInt(brdY * 0.9)
        End With

        With fraBrkDn
            .Width = lstBrkDn.Width + lstBrkDn.Left * 2
            .Height = txtBrkDn.Top + txtBrkDn.Height + VoffSet
            .Top = CInt(brdY * 0.7)
            .Left = fraITEM.Left + fraITEM.Width + brdY
        End With

        With fraShop
            .Width = lstShop.Width + lstShop.Left * 2
            .Height = txtShop.Top + txtShop.Height + VoffSet
            .Top = CInt(brdY * 0.7)
            .Left = fraBrkDn.Left + fraBrkDn.Width + brdY
        End With

        With picMain
            .Width = fraShop.Left + fraShop.Width + 2 + brdY
            .Height = fraITEM.Height + 2 + brdY * 2
        End With

        ' Selecting index 0 expects each item list to hold at least one entry, since a ListBox
        ' rejects index 0 when it is empty. WorkYesNo refuses to delete the last entry of a list.
        For i = 0 To 1
            lstITEM(i).SelectedIndex = 0
        Next i

        '1PhelpSet
        Call OnePtHelpSet(1)
        'IO切替
        Call IOBtnSet(1, CShort(Fwidth), CShort(Fheight))
        'メニューボタン配置
        Call ToolBtnSet(2)
        Call MenuBtnSet(2)

        Call SetCtrlColor()

        ' MakeTop stacks the rows downward starting one font height from the top: help area,
        ' picMain, then the tool panel. A 2-pixel gap follows the first two rows.
        MakeTop = fheadHight

        If OnePtHelpF = 0 Then
            With cmdHelp
                .Top = MakeTop
                .Left = StepY
                MakeTop = MakeTop + .Height + 2
            End With
        Else
            With picHelpFrame
                .Top = MakeTop
                .Left = StepY
                MakeTop = MakeTop + .Height + 2
            End With
        End If

        picMain.Top = MakeTop
        picMain.Left = StepY
        MakeTop = MakeTop + picMain.Height + 2

        With picTool
            .Top = MakeTop
            .Left = StepY
            .Visible = True
            MakeTop = MakeTop + .Height
        End With

        With picMENU
            ' Stepping back by picMENU's height puts the OK/Cancel panel on the same row as the
            ' tool panel, since both are one button high. The panel is right-aligned to picMain.
            MakeTop = MakeTop - picMENU.Height
            .Top = MakeTop
            .Left = picMain.Right - .Width
            MakeTop = MakeTop + .Height
        End With

        Call StatusBarSet()

        Me.Text = "項目名・内訳名・店名の登録"

        ' Size and position are set only in the normal window state. The window is centred
        ' horizontally on the primary screen and raised 100 pixels above the vertical centre.
        If WindowState = FormWindowState.Normal Then
            Height = MakeTop + fheadHight
            Height = Height + SbarHeight + WinTitleHeight + WinFrameWidth

            Width = picMain.Width + StepY * 2 + WinFrameWidth * 2

            Left = (Screen.PrimaryScreen.Bounds.Width - Width) \ 2
            Top = (Screen.PrimaryScreen.Bounds.Height - Height) \ 2 - 100
        End If

    End Sub

    ''' <summary>
    ''' Builds the four status labels and adds them to stsItemQ only while the bar holds fewer than
    ''' four items, so repeated FormSet calls add no duplicates. ItemRegQon is called every time.
    ''' Even-indexed labels use the regular font and button colour; odd-indexed ones use a bold copy
    ''' of FontMp and the Msg2 colour.
    ''' </summary>
    Private Sub StatusBarSet()

        Dim WsCurrentQ As Integer
        Dim sItem As ToolStripStatusLabel
        Dim fntRegNm As Font
        Dim fntReg As Font
        Dim sBarColor As Color
        Dim regFontColor As Color
        Dim regnmFontColor As Color
        Dim border3DstyleReg As Border3DStyle
        Dim border3DstyleRegNm As Border3DStyle
        Dim border3DsideReg As Border3DSide
        Dim border3DsideRegNm As Border3DSide

        fntReg = Font205.FontSp
        ' The bold font is created under the same condition as the labels, which are the only code
        ' that uses it.
        If stsItemQ.Items.Count < TssItemQ Then fntRegNm = New Font(Font205.FontMp.Name, Font205.FontMp.Size, FontStyle.Bold)

        border3DstyleReg = Border3DStyle.Adjust
        border3DstyleRegNm = Border3DStyle.Flat

        border3DsideReg = Border3DSide.Right
        border3DsideRegNm = Border3DSide.Right

        sBarColor = ColorTranslator.FromOle(Color205.SbrBack)
        regFontColor = ColorTranslator.FromOle(Color205.ButtonFore)
        regnmFontColor = ColorTranslator.FromOle(Color205.Msg2)

        With Me
            If .stsItemQ.Items.Count < TssItemQ Then

                For WsCurrentQ = 0 To TssItemQ - 1

                    .TssItemRegQ(WsCurrentQ) = New ToolStripStatusLabel

                    sItem = .TssItemRegQ(WsCurrentQ)

                    If WsCurrentQ Mod 2 = 0 Then    'Reg Cap
                        sItem.BorderStyle = border3DstyleReg
                        sItem.BorderSides = border3DsideReg
                        sItem.Font = fntReg
                        sItem.ForeColor = regFontColor
                    Else    'Reg Nm
                        sItem.BorderStyle = border3DstyleRegNm
                        sItem.BorderSides = border3DsideRegNm
                        sItem.Font = fntRegNm
                        sItem.ForeColor = regnmFontColor
                    End If


                    sItem.BackColor = sBarColor
                    sItem.AutoSize = True
                    sItem.Tag = WsCurrentQ

                    Select Case WsCurrentQ
                        Case 0
                            sItem.Text = "入金項目 登録数"
                        Case 2
                            sItem.Text = "出金項目 登録数"
                        Case Else
                            sItem.Text = "" ' ベベル表示用
                    End Select

                Next WsCurrentQ

                With .stsItemQ
                    .AutoSize = False : .BackColor = sBarColor
                    .Dock = DockStyle.Bottom : .Height = SbarHeight
                    .Items.AddRange(TssItemRegQ)
                End With

            End If

            Call ItemRegQon(.TssItemRegQ)

        End With

    End Sub

    ''' <summary>
    ''' Sets up the help button. When OnePtHelpF is nonzero, the help label is moved into
    ''' picHelpFrame to the right of cmdHelp and sized to its text. Otherwise the frame and label
    ''' are hidden, and cmdHelp returns to the form at the base button size.
    ''' </summary>
    Private Sub OnePtHelpSet(ByVal picInt As Short)

        Dim img As Image
        Dim bText As String

        Dim HtextWidth As Integer
        Dim HfontHeight As Integer
        Dim HfontWidth As Integer
        Dim HelpHeight As Integer
        Dim HelpWidth As Integer
        Dim Poffset As Integer
        Dim HpaddingTop As Integer

        HelpWidth = BsBtnWidth
        HelpHeight = BsBtnHeight

        If FkeySelF = 0 Then
            img = My.Resources.Help
            bText = "説明"
        Else
            img = My.Resources.F1
            bText = "説明"
        End If

        With cmdHelp
            Call SetWtopButton(cmdHelp, img, bText, FkeySelF, 0, 1)
        End With

        If OnePtHelpF <> 0 Then

            With lblOnePtHelp
                .Visible = True : .Parent = picHelpFrame

                ' The height and width of one full-width character set the label's height (two
                ' lines) and its side margins.
                Call GetStringSize(lblOnePtHelp, "漢", .Font.Name, .Font.Size, HfontHeight, HfontWidth, FontStyle.Regular)
                ' The sign of IoDspSize chooses between a 2-pixel top padding and 5 extra pixels
                ' of label width.
                If IT.IoDspSize >= 0 Then   '入力DBの出力表示文字数
                    .Padding = New Padding(0, 2, 0, 0)
                    HpaddingTop = 0
                Else
                    .Padding = New Padding(0, 0, 0, 0)
                    HpaddingTop = 5
                End If

                .Text = " 該当するデータを選択してから作業ボタンを押してください" & vbCrLf & " データの選択はマウスでクリックするか[→][←][↑][↓]ｷｰを使います"
                Call GetStringSize(lblOnePtHelp, .Text, .Font.Name, .Font.Size, Poffset, HtextWidth, FontStyle.Regular)
                ' For example, a text 400 wide and a glyph 12 wide with HpaddingTop 5 give a width
                ' of 400 + 24 + 5 = 429.
                .Width = HtextWidth + HfontWidth * 2 + HpaddingTop
                .Height = HfontHeight * 2
                .Top = 1
                .Left = HelpWidth
            End With
            With cmdHelp
                .Parent = picHelpFrame  '親Control変更
                .Top = 0
                .Width = HelpWidth
                .Left = 0
                ' cmdHelp is at least the base button height and grows with the label.
                ' picHelpFrame then matches its height and ends one pixel past the label.
                .Height = IsMax(lblOnePtHelp.Height + 2, HelpHeight)
            End With
            With picHelpFrame
                .Visible = True
                .BorderStyle = BorderStyle.None
                .Width = lblOnePtHelp.Right + 1
                .Height = cmdHelp.Height
            End With
        Else
            picHelpFrame.Visible = False
            With lblOnePtHelp
                .Visible = False
            End With
            With cmdHelp
                .Parent = Me  '親Control変更
                .Width = HelpWidth
                .Height = HelpHeight
            End With
        End If

        Call SetToolTip(cmdHelp, "登録に関する説明画面を表示します")

    End Sub

    ''' <summary>
    ''' Builds the income/expense toggle button at 1.3 times the base button width and 1.5 times its
    ''' height; a 60 by 40 base gives 78 by 60. Its panel's right edge lines up with
    ''' lstITEM(0).Right. lblIO is placed two font heights down, one character right of the list's
    ''' left edge.
    ''' </summary>
    Private Sub IOBtnSet(ByVal Picint As Short, ByVal Fwidth As Short, ByVal Fheight As Short)

        Dim img As Image
        Dim bText As String

        Dim ListHeight As Short
        Dim FlistWidth As Short

        FlistWidth = CShort(BsBtnWidth * 1.3)
        ListHeight = CShort(BsBtnHeight * 1.5)

        If FkeySelF = 0 Then
            img = My.Resources.Refresh
            bText = "入出金" & vbCrLf & "切　替"
        Else
            img = My.Resources.TAB
            bText = "入出金" & vbCrLf & "切　替"
        End If

        With cmdIO
            Call SetWtopButton(cmdIO, img, bText, FkeySelF, 0, 1)
        End With
        With cmdIO
            .Height = ListHeight
            .Width = FlistWidth
            .Top = 0
            .Left = 0
        End With

        Call SetToolTip(cmdIO, "入金／出金 を切り替えます")

        With picIO
            .BorderStyle = BorderStyle.None
            .Height = cmdIO.Height
            .Width = cmdIO.Width
            .Top = CInt(Fheight * 0.8)
            .Left = lstITEM(0).Right - .Width
        End With

        With lblIO
            .AutoSize = True
            .Top = Fheight * 2
            .Left = lstITEM(0).Left + Fwidth
        End With

    End Sub

    ''' <summary>
    ''' Places the register and cancel buttons side by side in picMENU, BtnInt pixels apart, and
    ''' sizes the panel to hold both. With a base width of 60 and BtnInt 2, cmdCancel starts at 62
    ''' and picMENU is 122 wide.
    ''' </summary>
    Private Sub MenuBtnSet(ByVal BtnInt As Short)

        Dim img As Image
        Dim bText As String

        Dim BtnWidth As Short
        Dim BtnHeight As Short

        With Me

            BtnWidth = BsBtnWidth
            BtnHeight = BsBtnHeight

            If FkeySelF = 0 Then
                img = My.Resources.Play2
                bText = "登録"
            Else
                img = My.Resources.F12
                bText = "登録"
            End If

            With cmdOK
                Call SetWtopButton(cmdOK, img, bText, FkeySelF, 0, 1)
            End With

            With cmdOK
                .Height = BtnHeight
                .Width = BtnWidth
                .Top = 0
                .Left = 0
            End With
            Call SetToolTip(cmdOK, "データを登録して終了します")

            If FkeySelF = 0 Then
                img = My.Resources.Close
                bText = "中止"
            Else
                img = My.Resources.ESC
                bText = "中止"
            End If
            With cmdCancel
                Call SetWtopButton(cmdCancel, img, bText, FkeySelF, 0, 1)
            End With

            With cmdCancel
                .Height = BtnHeight
                .Width = BtnWidth
                .Top = 0
                .Left = CShort(BtnWidth + BtnInt)
            End With
            Call SetToolTip(cmdCancel, "作業をキャンセルします")

            With picMENU
                .BorderStyle = BorderStyle.None
                .Width = BtnWidth * 2 + BtnInt
                .Height = BtnHeight
            End With

        End With

    End Sub

    ''' <summary>
    ''' Lines the five tool buttons up from the left with BtnInt pixels between them and sizes
    ''' picTool to end at the last button. With width 60 and BtnInt 2, the lefts are 0, 62, 124, 186
    ''' and 248, and picTool is 308 wide.
    ''' </summary>
    Private Sub ToolBtnSet(ByVal BtnInt As Short)

        Dim BtnWidth As Short
        Dim BtnHeight As Short
        Dim i As Short

        BtnWidth = BsBtnWidth
        BtnHeight = BsBtnHeight

        For i = 0 To cmdToolBtnQ - 1
            With cmdTool(i)
                .Top = 0
                .Width = BtnWidth
                .Left = i * BtnWidth + i * BtnInt
                .Height = BtnHeight
            End With
        Next i

        With picTool
            .BorderStyle = BorderStyle.None
            .Width = cmdTool(cmdToolBtnQ - 1).Right
            .Height = BtnHeight
        End With

    End Sub

    ''' <summary>
    ''' Carries out a tool action on the active list; Tag + 1 selects add, change, delete, move up
    ''' or move down. Add and change read a name with GetText, and delete asks WorkYesNo. The list
    ''' itself is edited by ListAdd, ListChng, ListDel or ListMove, and each success sets that
    ''' list's change flag.
    ''' </summary>
    Private Sub cmdTool_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

        Dim Index As Short
        Dim actNm As Short
        Dim Lbox As ListBox
        Dim rtn As Short
        Dim addText As String

        Index = eventSender.tag

        ' While a name entry is pending, no other action starts, since it would begin a second
        ' GetText wait loop; focus simply returns to the text box.
        If TextWaitFlag <> 0 Then
            Call FocusTextBox()
            Exit Sub
        End If

        If BoxFlag = 0 Then
            Lbox = lstITEM(KpItemIO)
        ElseIf BoxFlag = 1 Then
            Lbox = lstBrkDn
        Else
            Lbox = lstShop
        End If

        actNm = Index + 1

        Select Case actNm
            Case 1  '追加
                ' Adding is refused once the list is at its limit; MaxCheck shows the message.
                If MaxCheck(Lbox) = 0 Then

                    rtn = GetText(actNm, Lbox, addText)
                    ' -2 means the window was being closed during entry, so the whole dialog goes
                    ' through the cancel path.
                    If rtn = -2 Then 'esc
                        cmdCancel_Click(cmdCancel, New System.EventArgs())
                        Exit Sub
                    ElseIf rtn = 0 Then
                        Call ListAdd(Lbox, BoxFlag, KpItemIO, KpItemNm, addText)
                        ChangFlag(BoxFlag) = 1
                        ' Add and delete change the entry count, so the status labels are
                        ' refreshed; change and move leave the count as it is.
                        Call ItemRegQon(TssItemRegQ)
                    End If
                End If
            Case 2  '変更
                rtn = GetText(actNm, Lbox, addText)
                If rtn = -2 Then 'esc
                    cmdCancel_Click(cmdCancel, New System.EventArgs())
                    Exit Sub
                ElseIf rtn = 0 Then
                    Call ListChng(Lbox, BoxFlag, KpItemIO, KpItemNm, addText)
                    ChangFlag(BoxFlag) = 1
                End If
            Case 3  '削除
                rtn = WorkYesNo(actNm, Lbox.Text)
                If rtn = 0 Then
                    Call ListDel(Lbox, CStr(BoxFlag), CStr(KpItemIO), KpItemNm)
                    ChangFlag(BoxFlag) = 1
                    Call ItemRegQon(TssItemRegQ)
                End If
            Case 4, 5   '↑ ,↓'移動
                Dim updown As Short
                If actNm = 4 Then
                    updown = 0
                Else
                    updown = 1
                End If
                rtn = ListMove(Lbox, BoxFlag, KpItemIO, KpItemNm, updown)
                ' Only a nonzero result from ListMove counts as a change.
                If rtn <> 0 Then ChangFlag(BoxFlag) = 1
        End Select

        ' Focus goes back to the active list so keyboard navigation continues; a hidden list is
        ' not focused.
        If Lbox.Visible = True Then Lbox.Focus()
        Lbox = Nothing

    End Sub

    ''' <summary>
    ''' Returns -1 and warns when the active list already holds its maximum, otherwise 0. The item
    ''' lists take their limit from ItemDtQ for the current income/expense side. The other two lists
    ''' stop at 100, so a 100th entry is accepted and a 101st refused.
    ''' </summary>
    Private Function MaxCheck(ByVal box As ListBox) As Short

        Dim MaxLine As Short
        Dim msg, title As String

        If BoxFlag = 0 Then
            MaxLine = ItemDtQ(KpItemIO)
        ElseIf BoxFlag = 1 Then
            MaxLine = 100
        Else
            MaxLine = 100
        End If

        '項目名登録MAX
        If box.Items.Count >= MaxLine Then
            msg = "これ以上登録できません。(最大" & Format(MaxLine) & "ﾃﾞｰﾀ)" & vbCrLf & "不要なデータを削除してください。"
            title = "登録データの追加"
            frmMSG.MsgOK(msg, title, Me, 0, 0)
            MaxCheck = -1
            Exit Function
        End If
        MaxCheck = 0

    End Function

    ''' <summary>
    ''' Shows the active list's text box, waits for the user to finish, and returns 0 with the new
    ''' name in text, -1 for no change or a declined confirmation, or -2 when the window was being
    ''' closed. The wait is a DoEvents loop that ends only when another handler moves TextWaitFlag
    ''' off 1. Meanwhile the help label shows an instruction, and it is restored at the end.
    ''' </summary>
    Private Function GetText(ByVal nm As Short, ByRef Lbox As ListBox, ByRef text As String) As Short

        Dim hlpmsg As String = lblOnePtHelp.Text
        Dim msg As String = "して[Enter]を押してください。" & vbCrLf & "(中止なら[ESC])"
        Dim tmp As String
        Dim Tx As TextBox

        ' The two names in ItemNameAcc cannot be renamed, and trailing spaces are ignored in the
        ' comparison. Returning -1 here skips the text box entirely.
        If BoxFlag = 0 And nm = 2 Then  '項目名 かつ 変更
            If RTrim(Lbox.Text) = ItemNameAcc(0) Or RTrim(Lbox.Text) = ItemNameAcc(1) Then
                MsgBox("この項目名は変更できません。")
                Return -1
            End If
        End If

        If BoxFlag = 0 Then
            Tx = txtITEM
        ElseIf BoxFlag = 1 Then
            Tx = txtBrkDn
        Else
            Tx = txtShop
        End If

        With Tx

            If nm = 1 Then  '追加
                .Text = ""  '空にする
                msg = "登録に追加する名称を入力" & msg
            Else
                .Text = Lbox.Text
                msg = "名称を変更" & msg
            End If

            lblOnePtHelp.Text = msg
            .Visible = True : .Focus()

            ' tmp keeps the starting text: empty for an add, the current name for a change. It
            ' lets an unchanged entry be detected and lets WorkYesNo quote the old name.
            tmp = .Text

            TextWaitFlag = 1 '代入待ちフラグON
            Do
                Application.DoEvents()
            Loop While TextWaitFlag = 1

            ' -2 is cleared here because cmdTool_Click then calls cmdCancel_Click, which would
            ' otherwise treat the entry as still pending and only abandon it.
            If TextWaitFlag = -2 Then 'esc or右ボタン
                TextWaitFlag = 0
                GetText = -2
            Else
                .Text = RTrim(.Text)  'Trim forList

                ' Nothing is applied when the entry was abandoned, left as it started, or empty
                ' after trimming. For example, adding "ABC  " stores "ABC", while pressing Enter
                ' on an empty add box returns -1.
                If TextWaitFlag = -1 Or tmp = .Text Or Len(.Text) < 1 Then  '変更なし
                    TextWaitFlag = 0
                    GetText = -1
                Else

                    Dim rtn As Short
                    rtn = WorkYesNo(nm, tmp)

                    ' In this declined case TextWaitFlag is already 0, set by Enter or OK.
                    If rtn <> 0 Then    '「いいえ」
                        GetText = -1
                    Else
                        text = .Text
                        GetText = 0
                    End If

                End If

            End If

            .Visible = False 'ダブルエスケープで次の作業へ行ってしまうので
        End With
        lblOnePtHelp.Text = hlpmsg

    End Function

    ''' <summary>
    ''' Builds a confirmation for add (1), change (2) or delete (3) that names the active list, then
    ''' beeps and asks Yes/No. Only Yes returns 0; anything else returns -1. Renaming an item name
    ''' adds a warning about its linked breakdown and shop entries.
    ''' </summary>
    Private Function WorkYesNo(ByVal nm As Short, ByVal SelText As String) As Short

        Dim SecondMsg As String
        Dim title As String
        Dim Msg1 As String

        If BoxFlag = 0 Then
            If KpItemIO = 0 Then
                Msg1 = "[入金項目名]"
            Else
                Msg1 = "[出金項目名]"
            End If
        ElseIf BoxFlag = 1 Then
            Msg1 = "[内訳・備考]"
        Else
            Msg1 = "[店名・相手先]"
        End If

        Select Case nm
            Case 1  '追加
                title = "追加の確認"
                SecondMsg = "このデータを" & Msg1 & "に追加してもよいですか？"
            Case 2  '変更
                title = "変更の確認"
                SecondMsg = Msg1 & "の「" & SelText & "」をこの名称に変更してもよいですか？"
                If BoxFlag = 0 Then
                    SecondMsg = SecondMsg & vbCrLf & vbCrLf & _
                                "[項目名]には関連した[内訳・備考][店名・相手先]が登録されています。" & vbCrLf & _
                                "種類の違う[項目名]に変更すると、[内訳・備考][店名・相手先]が関連しなくなりますので" & vbCrLf & _
                                "注意してください。 "
                End If
            Case 3  '削除
                ' A list's last remaining entry is not deleted; the refusal is shown without the
                ' Yes/No prompt.
                If (BoxFlag = 0 And lstITEM(KpItemIO).Items.Count = 1) Or _
                   (BoxFlag = 1 And lstBrkDn.Items.Count = 1) Or _
                   (BoxFlag = 2 And lstShop.Items.Count = 1) Then
                    SecondMsg = "登録データを全部削除することはできません。"
                    MsgBox(SecondMsg, MsgBoxStyle.Critical, "削除")
                    Return -1
                End If
                SecondMsg = "「" & SelText & "」を" & Msg1 & "から削除してもよいですか？"
                title = "削除の確認"
            Case Else
                Return (-1)
        End Select

        Beep()
        If MsgBox(SecondMsg, MsgBoxStyle.Question + MsgBoxStyle.YesNo, title) = vbYes Then
            Return (0)
        Else
            Return (-1)
        End If

    End Function

    Private Sub Form_QueryUnload(ByVal Cancel As Integer, ByVal UnloadMode As Integer)
        If UnloadMode = 0 Then
            If TextWaitFlag <> 0 Then
                TextWaitFlag = -2  'esc
                Cancel = True
                Exit Sub
            End If
            Cancel = True
            cmdCancel_Click(cmdCancel, New System.EventArgs())
        End If
    End Sub

    ''' <summary>
    ''' The static flag survives between calls, so the body runs on the first activation only. When
    ''' HelpFocusOnFlag is set, the flag is cleared and the rest is skipped. KeyPreview lets
    ''' frmTBL_KeyDown see keys before the focused control.
    ''' </summary>
    Private Sub frmTBL_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Static OnceF As Boolean = False '2回呼ばれる
        Dim tID As Short

        If OnceF = True Then
            Exit Sub
        Else
            OnceF = True
        End If

        If HelpFocusOnFlag = True Then
            HelpFocusOnFlag = False
            Exit Sub
        End If

        Me.KeyPreview = True

        KpItemIO = 0 '入金

        ' Because KpItemIO is set to 0 first, cmdIO_Click toggles to lstITEM(1). Its call to
        ' lstITEM_Click leaves KpItemIO at 1 and loads the linked breakdown and shop lists.
        Call cmdIO_Click(cmdIO, New System.EventArgs())

        KpItemNm = lstITEM(KpItemIO).SelectedIndex                 '選択された"Item"を前データCapture

        tID = GetItemRegNm(CShort(KpItemIO), KpItemNm)

        TableSetBrkDn(lstBrkDn, tID, 0)
        TableSetShop(lstShop, tID, 0)

        'listbox useEnable off
        Call lstItemOnOff(KpItemIO, 1)
        ' The item list starts active; the other two are shown in their frame colour with no
        ' selection.
        Call lstBrkDnOnOff(0)
        Call lstShopOnOff(0)

    End Sub

    ''' <summary>
    ''' Ignores closing once the form is hidden, so the Close in TableRegst goes through. A user
    ''' close is always cancelled. During name entry it sets -2 so that GetText ends and the dialog
    ''' cancels. Otherwise it goes to cmdCancel_Click, which may hide the form or keep it open.
    ''' </summary>
    Private Sub frmTBL_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If Not Me.Visible Then
            Exit Sub
        End If
        Dim UnloadMode As CloseReason = e.CloseReason
        If UnloadMode = CloseReason.UserClosing Then
            If TextWaitFlag <> 0 Then
                TextWaitFlag = -2 'esc
                e.Cancel = True
                Exit Sub
            End If
            e.Cancel = True
            cmdCancel_Click(cmdCancel, New System.EventArgs())
        End If
    End Sub

    ''' <summary>
    ''' Form-level shortcuts: Esc cancels, F1 opens help, F2 to F4 and PageUp/PageDown trigger the
    ''' five tool buttons, and F12 registers. Any other key except Tab returns focus to the pending
    ''' text box or the active list.
    ''' </summary>
    Private Sub frmTBL_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode

        ' With help open, Alt+F4 is handled here and closes only the help window. Otherwise the
        ' key passes on, and the close reaches frmTBL_FormClosing.
        If eventArgs.Alt = True And KeyCode = 115 Then  'Alt + F4
            If SubHelpOnF = True Then
                eventArgs.Handled = True
                CloseHhelp()
                SubHelpOnF = False
            End If
            Exit Sub
        End If

        ' With FkeySelF 0, F2 to F12 do nothing here, but F1, Esc and PageUp/PageDown still act.
        If IT.FkeySelF = 0 Then
            Select Case KeyCode
                Case 113 To 123
                    Exit Sub
            End Select
        End If

        Select Case KeyCode
            Case 27    'Esc
                eventArgs.Handled = True
                CloseHhelp()
                cmdCancel_Click(cmdCancel, New System.EventArgs())
            Case 112    'HELP
                eventArgs.Handled = True
                CloseHhelp()
                cmdHelp_Click(cmdHelp, New System.EventArgs())
            ' F2, F3 and F4 map to buttons 0 to 2 (add, change, delete), and PageUp and PageDown
            ' map to 3 and 4 (move up, move down).
            Case 113 To 115, 33, 34     '追加変更削除 移動[↑↓]
                Dim Nm As Short
                Select Case KeyCode
                    Case 113 : Nm = 0
                    Case 114 : Nm = 1
                    Case 115 : Nm = 2
                    Case 33 : Nm = 3
                    Case 34 : Nm = 4
                End Select
                eventArgs.Handled = True
                CloseHhelp()
                KeyCode = 0 'Refresh
                Call cmdTool_Click(cmdTool(Nm), New System.EventArgs())
            Case 123    'F12
                eventArgs.Handled = True
                CloseHhelp()
                cmdOK_Click(cmdOK, New System.EventArgs())
            ' Tab gets no action here; in an item list, lstITEM_KeyDown turns it into an
            ' income/expense switch.
            Case 9
            Case Else
                On Error Resume Next
                If TextWaitFlag <> 0 Then
                    Call FocusTextBox()
                Else
                    Call FocusListBox()
                End If
        End Select

    End Sub

    Private Sub Form_Resize()

    End Sub

    ''' <summary>
    ''' Handles a new selection in an item list, from the mouse or the arrow keys. It records the
    ''' chosen list and entry, abandons any pending entry, and reloads lstBrkDn and lstShop for the
    ''' value GetItemRegNm returns for that item. It makes the item list active again if another
    ''' list was active. A repeat click on the same entry of the same list returns at once.
    ''' </summary>
    Private Sub lstITEM_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Index As Short = sender.tag

        If Index = KpItemIO And lstITEM(Index).SelectedIndex = KpItemNm Then Exit Sub

        KpItemIO = Index                                    '前データCapture入金or出金
        KpItemNm = lstITEM(Index).SelectedIndex                 '選択された"Item"を前データCapture

        Call tBoxCheck()

        Dim tID As Short
        tID = GetItemRegNm(CShort(KpItemIO), KpItemNm)
        TableSetBrkDn(lstBrkDn, tID, 0)
        TableSetShop(lstShop, tID, 0)

        'listbox列選択にFocus
        If BoxFlag <> 0 Then
            'listbox useEnable/off
            Call lstItemOnOff(Index, 1)
            Call lstBrkDnOnOff(0)
            Call lstShopOnOff(0)
        End If
    End Sub

    ''' <summary>
    ''' Tab switches income/expense, Right moves into lstBrkDn at its first entry, and Esc cancels
    ''' the dialog. Up and Down are applied by hand and then routed through lstITEM_Click so the
    ''' linked lists follow. Up at index 0 and Down at the last index do nothing.
    ''' </summary>
    Private Sub lstITEM_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs)
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Index As Short

        Index = eventSender.tag

        Select Case KeyCode
            Case 9 '[Tab]
                eventArgs.Handled = True
                cmdIO_Click(cmdIO, New System.EventArgs())
            Case 39 '[→]
                eventArgs.Handled = True
                Call lstItemOnOff(Index, 0)
                Call lstBrkDnOnOff(1)
                lstBrkDn.SelectedIndex = 0
            Case 27 'ESC
                eventArgs.Handled = True
                cmdCancel_Click(cmdCancel, New System.EventArgs())
            Case 38, 40 '[↑]or[↓]
                Dim i As Short
                eventArgs.Handled = True
                If KeyCode = 38 Then
                    If eventSender.selectedindex <= 0 Then Exit Sub
                    i = -1
                Else
                    If eventSender.selectedindex >= eventSender.items.count - 1 Then Exit Sub
                    i = 1
                End If
                eventSender.selectedindex = eventSender.selectedindex + i
                lstITEM_Click(eventSender, eventArgs)
        End Select
    End Sub

    ''' <summary>
    ''' Marking every key as an input key lets Tab and the arrows reach lstITEM_KeyDown instead of
    ''' being used for focus movement.
    ''' </summary>
    Private Sub lstITEM_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs)
        e.IsInputKey = True
    End Sub

    Private Sub lstITEM_Scroll(ByVal Index As Integer)

    End Sub

    ''' <summary>
    ''' Right moves on to lstShop at its first entry unless ItemLinkDtF is set, Left returns to the
    ''' item list, and Esc cancels the dialog.
    ''' </summary>
    Private Sub lstBrkDn_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles lstBrkDn.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode

        Select Case KeyCode
            Case 39 '[→]
                eventArgs.Handled = True
                If ItemLinkDtF = True Then Exit Sub
                Call lstBrkDnOnOff(0)
                Call lstShopOnOff(1)
                lstShop.SelectedIndex = 0
            Case 37 '[←]
                eventArgs.Handled = True
                Call lstBrkDnOnOff(0)
                Call lstItemOnOff(KpItemIO, 1)
            Case 27
                eventArgs.Handled = True
                cmdCancel_Click(cmdCancel, New System.EventArgs())
        End Select
    End Sub

    ''' <summary>
    ''' A press on an inactive lstBrkDn abandons any pending entry and activates the list. It
    ''' selects entry 0 only if nothing is selected at that point.
    ''' </summary>
    Private Sub lstBrkDn_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lstBrkDn.MouseDown
        Call tBoxCheck()
        If BoxFlag <> 1 Then
            Call lstBrkDnOnOff(1)
            Call lstShopOnOff(0)
            Call lstItemOnOff(KpItemIO, 0)
            If lstBrkDn.SelectedIndex < 0 Then
                lstBrkDn.SelectedIndex = 0
            End If
        End If

    End Sub

    Private Sub lstBrkDn_Scroll()

    End Sub

    ''' <summary>
    ''' Right wraps round to the item list, Left goes back to lstBrkDn at its first entry, and Esc
    ''' cancels the dialog.
    ''' </summary>
    Private Sub lstShop_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles lstShop.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode

        Select Case KeyCode
            Case 39 '[→]
                eventArgs.Handled = True
                Call lstShopOnOff(0)
                Call lstItemOnOff(KpItemIO, 1)
            Case 37 '[←]
                eventArgs.Handled = True
                Call lstShopOnOff(0)
                Call lstBrkDnOnOff(1)
                lstBrkDn.SelectedIndex = 0
            Case 27
                eventArgs.Handled = True
                cmdCancel_Click(cmdCancel, New System.EventArgs())
        End Select
    End Sub

    ''' <summary>
    ''' Same as the lstBrkDn press, for the shop list, and blocked entirely while ItemLinkDtF is
    ''' set.
    ''' </summary>
    Private Sub lstShop_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lstShop.MouseDown
        If ItemLinkDtF = True Then Exit Sub
        Call tBoxCheck()
        If BoxFlag <> 2 Then
            Call lstShopOnOff(1)
            Call lstBrkDnOnOff(0)
            Call lstItemOnOff(KpItemIO, 0)
            If lstShop.SelectedIndex < 0 Then
                lstShop.SelectedIndex = 0
            End If
        End If
    End Sub

    Private Sub lstShop_Scroll()

    End Sub

    ''' <summary>
    ''' Clicking a frame activates its list. Unlike the mouse-down handlers, fraBrkDn_Click and
    ''' fraShop_Click always select entry 0.
    ''' </summary>
    Private Sub fraITEM_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles fraITEM.Click
        Call tBoxCheck()
        If BoxFlag <> 0 Then
            Call lstItemOnOff(KpItemIO, 1)
            Call lstBrkDnOnOff(0)
            Call lstShopOnOff(0)
        End If
    End Sub

    Private Sub fraBrkDn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles fraBrkDn.Click
        Call tBoxCheck()
        If BoxFlag <> 1 Then
            Call lstBrkDnOnOff(1)
            Call lstShopOnOff(0)
            Call lstItemOnOff(KpItemIO, 0)
            lstBrkDn.SelectedIndex = 0
        End If
    End Sub

    Private Sub fraShop_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles fraShop.Click
        If ItemLinkDtF = True Then Exit Sub
        Call tBoxCheck()
        If BoxFlag <> 2 Then
            Call lstShopOnOff(1)
            Call lstBrkDnOnOff(0)
            Call lstItemOnOff(KpItemIO, 0)
            lstShop.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' During name entry this only abandons the entry. Otherwise, with unsaved changes, it asks
    ''' before discarding: a result of 1 from MsgYesNo keeps the dialog open, and going ahead sets
    ''' RgstEndFlag to -1. With no changes the result is 0. Hiding the form ends ShowDialog in
    ''' TableRegst.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        If TextWaitFlag <> 0 Then
            TextWaitFlag = -1 '右ボタン
            Exit Sub
        End If

        ' The flags are Short; Or combines them, and any nonzero result counts as a change.
        If ChangFlag(0) Or ChangFlag(1) Or ChangFlag(2) Then
            If frmMSG.MsgYesNo("登録の変更をすべてキャンセルして作業を終了してもよいですか？", "登録変更キャンセルの確認", Me, 0, 0, 0) = 1 Then
                Call FocusListBox()
                Exit Sub
            End If
            RgstEndFlag = -1
        Else
            RgstEndFlag = 0
        End If

        If SubHelpOnF = True Then Call CloseHhelp()

        Me.Hide()
    End Sub

    ''' <summary>
    ''' During name entry, a press here accepts the typed name just as Enter does. Otherwise the
    ''' result is 1 if any list changed, else 0, and hiding ends ShowDialog.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        If TextWaitFlag <> 0 Then
            TextWaitFlag = 0
            Exit Sub
        End If

        If ChangFlag(0) Or ChangFlag(1) Or ChangFlag(2) Then
            RgstEndFlag = 1
        Else
            RgstEndFlag = 0
        End If

        If SubHelpOnF = True Then Call CloseHhelp()

        Me.Hide()
    End Sub

    ''' <summary>
    ''' Opens the help window for this form. Unless HelpNonFocusF is set, it pumps events while
    ''' HelpFocusOnFlag stays true, then hands focus back to the pending text box or the active
    ''' list.
    ''' </summary>
    Private Sub cmdHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdHelp.Click

        Beep()
        SubHelpOnF = True

        Call ShowHhelpCT(Me.Handle.ToInt32(), SubHelpFile, 300)

        If Not HelpNonFocusF Then
            While HelpFocusOnFlag   '非同期で呼ばれる([F1]が同時ｷｰ)
                Application.DoEvents()
            End While
        End If

        If TextWaitFlag <> 0 Then
            Call FocusTextBox()
        Else
            Call FocusListBox()
        End If

    End Sub

    ''' <summary>
    ''' Switches between the two item lists. A pending entry is abandoned first, the shown list is
    ''' hidden, and the other is shown and labelled. lstITEM_Click with that list records it as
    ''' KpItemIO and reloads the linked lists, and the item list then becomes the active one.
    ''' </summary>
    Private Sub cmdIO_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdIO.Click
        Dim tIO As Short
        Call tBoxCheck()
        '項目名を変える時、最初に前Tableを非表示にする
        lstITEM(KpItemIO).Visible = False
        If KpItemIO = 0 Then
            tIO = 1
        Else
            tIO = 0
        End If
        lstITEM(tIO).Visible = True
        Call IOon(tIO)

        Call lstITEM_Click(lstITEM(tIO), New System.EventArgs())
        Call lstItemOnOff(tIO, 1)
        Call lstBrkDnOnOff(0)
        Call lstShopOnOff(0)
    End Sub

    ''' <summary>
    ''' lblIO gets a different foreground colour and caption per side: income for 0, expense for
    ''' anything else.
    ''' </summary>
    Private Sub IOon(ByVal io As Short)
        If io = 0 Then
            SetColorFromOle(lblIO, &H800080, ColMain)
            lblIO.Text = "入金項目"
        Else
            SetColorFromOle(lblIO, &HA00000, ColMain)
            lblIO.Text = "出金項目"
        End If
    End Sub

    ''' <summary>
    ''' Nonzero OnOff makes the item list active: it gets its own background colour from
    ''' SetCtrlColor, focus if visible, and BoxFlag 0. Zero only paints it with fraITEM's colour.
    ''' Unlike lstBrkDnOnOff and lstShopOnOff, the selection is kept, so KpItemNm still matches it.
    ''' </summary>
    Private Sub lstItemOnOff(ByVal Index As Integer, ByVal OnOff As Integer)
        If OnOff <> 0 Then
            Dim col As Long
            If Index = 0 Then col = ColTbList Else col = ColTbList2
            SetColorFromOle(lstITEM(Index), ColMain, col)
            If lstITEM(Index).Visible = True Then lstITEM(Index).Focus()
            BoxFlag = 0
        Else
            lstITEM(Index).BackColor = fraITEM.BackColor
        End If
    End Sub

    'Listbox useEnable/off
    Private Sub lstBrkDnOnOff(ByVal OnOff As Integer)
        ' Off paints the list in its frame colour and clears the selection; on makes it white,
        ' focuses it and sets BoxFlag to 1.
        If OnOff = 0 Then
            lstBrkDn.BackColor = fraBrkDn.BackColor
            lstBrkDn.SelectedIndex = -1
        Else
            lstBrkDn.BackColor = Color.White
            lstBrkDn.Focus()
            BoxFlag = 1
        End If
    End Sub

    Private Sub lstShopOnOff(ByVal OnOff As Integer)
        ' Same scheme for lstShop, with BoxFlag 2.
        If OnOff = 0 Then
            lstShop.BackColor = fraShop.BackColor
            lstShop.SelectedIndex = -1
        Else
            lstShop.BackColor = Color.White
            lstShop.Focus()
            BoxFlag = 2
        End If
    End Sub

    'textBoxの文字入力操作
    Private Sub txtBox_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtShop.KeyDown, txtITEM.KeyDown, txtBrkDn.KeyDown
        ' Enter in any of the three entry boxes ends GetText's wait with acceptance (0), and Esc
        ' with abandonment (-1). Shift is the modifier part of KeyData: Shift+A is &H10041, and
        ' integer division by &H10000 gives 1; Ctrl adds 2 and Alt 4. Every key is also passed on
        ' to KeySet205.
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = CShort(eventArgs.KeyData \ &H10000)

        If KeyCode = 13 Then '[Enter]
            TextWaitFlag = 0 'Enter =ok
            eventArgs.Handled = True
        ElseIf KeyCode = 27 Then '[Esc] =cancel
            TextWaitFlag = -1
            eventArgs.Handled = True
        End If

        Call KeySet205(2, KeyCode, Shift)

    End Sub

    ''' <summary>
    ''' Focuses the list that BoxFlag marks as active; for 0 this is the item list named by
    ''' KpItemIO.
    ''' </summary>
    Public Sub FocusListBox()
        If BoxFlag = 0 Then
            lstITEM(KpItemIO).Focus()
        ElseIf BoxFlag = 1 Then
            lstBrkDn.Focus()
        Else
            lstShop.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Focuses the entry box that belongs to the active list, as used while GetText waits.
    ''' </summary>
    Public Sub FocusTextBox()

        If BoxFlag = 0 Then
            txtITEM.Focus()
        ElseIf BoxFlag = 1 Then
            txtBrkDn.Focus()
        Else
            txtShop.Focus()
        End If

    End Sub

    ''' <summary>
    ''' Any click or switch that calls this while a name is being typed abandons that entry (-1), so
    ''' GetText returns without a change.
    ''' </summary>
    Private Sub tBoxCheck()
        If TextWaitFlag <> 0 Then TextWaitFlag = -1
    End Sub
End Class
