' Builds the main form's button strips and side buttons, sets their fonts and colors, lays out the
' window, and routes submenu clicks. FormInit fills the cmdMenu, cmdTool, cboITEM and lstITEM
' arrays and wires their handlers. SetCtrlFont and SetCtrlColor index those arrays, and FormSet(0)
' calls both, so FormInit is run with BtnFlag true before them. FormSet sizes and places the
' window from IT's saved values, loads a background image and calls ResizeSet, which sizes picGrid
' through GridSet and places the strips around it. Submenu handlers turn the sender's Tag into a
' numeric code; most codes go through MenuSel to WorkSelPrcs.
Option Strict Off
Option Explicit On

Imports DataGrid205
Imports HhaEdit205
Imports System.Windows.Forms

Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' OLE color values for the backgrounds of lstITEM(0) and lstITEM(1); SetCtrlColor copies each
    ''' list's resulting BackColor to the matching cboITEM so every combo matches its list.
    ''' </summary>
    Private Const ColTbList As Integer = &HE8FFFF
    Private Const ColTbList2 As Integer = &HEBFFEB

    ''' <summary>
    ''' Tag index n becomes 2000+(n+1)*10, so Tag 0 gives 2010 (cut), Tag 4 gives 2050 and Tag 9
    ''' gives 2100. Tags that give 2040 or 2090 match no Case and only change focus state.
    ''' </summary>
    Private Sub SubMenu2Ary_Click(ByVal sender As Object, ByVal ea As System.EventArgs)

        Dim Gno As Short, MenuTag As Short
        ' sender is Object and Option Strict is Off, so Tag is read late bound and must hold a
        ' numeric value.
        MenuTag = (CShort(2000) + (sender.tag + 1) * 10)
        ' FocusStat(0) runs first for every code; the row operations switch to FocusStat(1) before
        ' they run.
        FocusStat(0)
        Select Case MenuTag
            Case 2010
                BaseLib205.EditCut(ActiveControl)
            Case 2020
                BaseLib205.EditCopy(ActiveControl)
            Case 2030
                BaseLib205.EditPaste(ActiveControl)
            Case 2050
                FocusStat(1)
                IoSort()
            Case 2060
                FocusStat(1)
                IoDelete()
            Case 2070
                FocusStat(1)
                IoInsert()
            Case 2080
                FocusStat(1)
                IoMove()
            Case 2100
                FocusStat(1)
                ' When InDataRegEnd(2) returns 0, HhaNowSave(1) is called as well; the beep sounds
                ' on either path.
                Gno = InDataRegEnd(2)
                If Gno = 0 Then Gno = mdlIndt.HhaNowSave(1)
                Beep()
        End Select
        ' Cut, copy and paste leave the focus in the edit box, for the keys and the next paste.
        If MenuTag > 2030 Then FocusStat(2)

    End Sub

    ''' <summary>
    ''' The result of InDataRegEnd(2) is replaced by SortCheck, so only SortCheck decides: any
    ''' nonzero result exits before MenuSel is changed. Tag 0 gives 3100 and Tag 2 gives 3300.
    ''' </summary>
    Private Sub SubMenu3Ary_Click(ByVal sender As System.Object, ByVal ea As System.EventArgs)

        Dim Gno As Short, MenuTag As Short
        Gno = InDataRegEnd(2)
        Gno = SortCheck()
        If Gno Then Exit Sub
        MenuTag = (CShort(3000) + (sender.tag + 1) * 100)
        MenuSel = MenuTag
        WorkSelPrcs()

    End Sub

    ''' <summary>
    ''' Same guard as the third submenu, with a 4000 base: Tag 1 gives 4200.
    ''' </summary>
    Private Sub SubMenu4Ary_Click(ByVal sender As System.Object, ByVal ea As System.EventArgs)

        Dim Gno As Short, MenuTag As Short
        Gno = InDataRegEnd(2)
        Gno = SortCheck()
        If Gno Then Exit Sub
        MenuTag = (CShort(4000) + (sender.tag + 1) * 100)
        MenuSel = MenuTag
        WorkSelPrcs()
    End Sub


    ''' <summary>
    ''' Unlike the third and fourth submenus, there is no InDataRegEnd or SortCheck step here; Tag 0
    ''' gives 5100.
    ''' </summary>
    Private Sub SubMenu5Ary_Click(ByVal sender As Object, ByVal ea As System.EventArgs)
        Dim MenuTag As Short
        MenuTag = (CShort(5000) + (sender.tag + 1) * 100)
        MenuSel = MenuTag
        WorkSelPrcs()

    End Sub


    ''' <summary>
    ''' With BtnFlag true, the menu and tool buttons are rebuilt; with it false, both panels are
    ''' only hidden. The help, diary, account and cmdITEM buttons and the combo and list handlers
    ''' are set up in both cases.
    ''' </summary>
    Public Sub FormInit(ByVal BtnFlag As Boolean, ByVal TlbFlag As Boolean)

        Dim i2 As Short, ptr As System.Drawing.Image, butp As String
        If BtnFlag Then
            ' The buttons of an earlier call are released (and so leave picMENU) before the new set.
            If cmdMenu IsNot Nothing Then
                For Each OldBtn As Button In cmdMenu
                    OldBtn.Dispose()
                Next
            End If
            ' Five buttons, indexes 0 to 4; SetCtrlFont and SetCtrlColor loop over this same
            ' range.
            ReDim cmdMenu(4)
            For i2 = 0 To 4
                cmdMenu(i2) = New System.Windows.Forms.Button
                With cmdMenu(i2)
                    ' Removing before adding keeps exactly one Click handler on the button; on a
                    ' new button the removal does nothing.
                    RemoveHandler .Click, AddressOf cmdMenu_Click
                    AddHandler .Click, AddressOf cmdMenu_Click
                    ' The index in Tag is how the shared cmdMenu_Click handler tells the buttons
                    ' apart.
                    .Tag = i2
                    .Parent = picMENU
                    ' FkeySelF 0 picks pictorial icons; any other value shows the F2 to F5 and F12
                    ' key images for the same five buttons.
                    If IT.FkeySelF = 0 Then
                        Select Case i2
                            Case 0 : ptr = My.Resources.CascadeWindows : butp = "集計"
                            Case 1 : ptr = My.Resources.Print : butp = "印刷"
                            Case 2 : ptr = My.Resources.Properties : butp = "登録"
                            Case 3 : ptr = My.Resources.Options : butp = "補助"
                            Case 4 : ptr = My.Resources.Close2 : butp = "終了"
                        End Select
                    Else
                        Select Case i2
                            Case 0 : ptr = My.Resources.F2 : butp = "集計"
                            Case 1 : ptr = My.Resources.F3 : butp = "印刷"
                            Case 2 : ptr = My.Resources.F4 : butp = "登録"
                            Case 3 : ptr = My.Resources.F5 : butp = "補助"
                            Case 4 : ptr = My.Resources.F12 : butp = "終了"
                        End Select
                    End If
                End With
                SetWtopButton(cmdMenu(i2), ptr, butp, IT.FkeySelF, , 1)
                Select Case i2
                    Case 0
                        SetToolTip(cmdMenu(i2), "集計データの表示・印刷")
                    Case 1
                        SetToolTip(cmdMenu(i2), "入出金データの印刷")
                    Case 2
                        SetToolTip(cmdMenu(i2), "各種データの登録・変更")
                    Case 3
                        SetToolTip(cmdMenu(i2), "データの保管その他の補助機能")
                    Case 4
                        SetToolTip(cmdMenu(i2), "「ひとりで家計簿」を終了します")
                End Select
            Next
            picMENU.Visible = True
            ' Clear and AddRange put the new set in array order.
            picMENU.Controls.Clear()
            picMENU.Controls.AddRange(cmdMenu)

            ' Two tool buttons built the same way, with their own shared handler and Tag index;
            ' ESC and F11 images replace the icons when FkeySelF is nonzero.
            ReDim cmdTool(1)
            For i2 = 0 To 1
                cmdTool(i2) = New System.Windows.Forms.Button
                With cmdTool(i2)
                    RemoveHandler .Click, AddressOf cmdTool_Click
                    AddHandler .Click, AddressOf cmdTool_Click
                    .Tag = i2
                    If IT.FkeySelF = 0 Then
                        Select Case i2
                            Case 0 : ptr = My.Resources.Refresh_Cancel : butp = "入力中止"
                            Case 1 : ptr = My.Resources.Windows : butp = "編集"
                        End Select
                    Else
                        Select Case i2
                            Case 0 : ptr = My.Resources.ESC : butp = "入力中止"
                            Case 1 : ptr = My.Resources.F11 : butp = "編集"
                        End Select
                    End If
                    .Parent = picTool
                End With
                SetWtopButton(cmdTool(i2), ptr, butp, IT.FkeySelF, , 1)
                Select Case i2
                    Case 0
                        SetToolTip(cmdTool(i2), "入力中の作業をキャンセルします")
                    Case 1
                        SetToolTip(cmdTool(i2), "行データの削除・移動・挿入等の処理選択")
                End Select
            Next
            picTool.Visible = True
            picTool.Controls.Clear()
            picTool.Controls.AddRange(cmdTool)
        Else
            ' The old buttons are kept, only hidden, so the arrays stay filled for the font and
            ' color code.
            picMENU.Visible = False
            picTool.Visible = False
        End If
        ' The help, diary and account buttons follow the same FkeySelF choice between an icon and
        ' an F-key image (F1, F9, F10).
        If IT.FkeySelF = 0 Then
            ptr = My.Resources.Help
        Else
            ptr = My.Resources.F1
        End If
        butp = "説明"

        SetWtopButton(cmdSubHelp, ptr, butp, IT.FkeySelF, , 1)
        SetToolTip(cmdSubHelp, "現在の作業に関する説明画面を表示します")

        If IT.FkeySelF = 0 Then
            ptr = My.Resources.Comment
        Else
            ptr = My.Resources.F9
        End If
        butp = "日記"

        SetWtopButton(cmdDiary, ptr, butp, IT.FkeySelF, , 1)
        SetToolTip(cmdDiary, "「日記」を呼び出します")

        If IT.FkeySelF = 0 Then
            ptr = My.Resources.Relationships
        Else
            ptr = My.Resources.F10
        End If
        butp = "口座"

        SetWtopButton(cmdAccSel, ptr, butp, IT.FkeySelF, , 1)
        SetToolTip(cmdAccSel, "口座を切替ます")

        With cmdITEM
            SetDefaultButton(cmdITEM)
            If IT.FkeySelF = 0 Then
                .Image = My.Resources.Refresh
            Else
                .Image = My.Resources.TAB
            End If
            .ImageAlign = ContentAlignment.TopCenter
            .TextAlign = ContentAlignment.BottomCenter
            .Cursor = Cursors.Hand
            SetToolTip(cmdITEM, "入金／出金 を切り替えます")
        End With

        ' The designer controls are put into arrays, with Tag holding the index, so one handler
        ' per event can serve both halves.
        cboITEM(0) = cboITEM_0
        cboITEM(1) = cboITEM_1
        For i2 = 0 To 1
            With cboITEM(i2)
                .Tag = i2
                ' Remove-then-add on these long-lived controls means repeated FormInit calls leave
                ' each handler attached once, not stacked.
                RemoveHandler .MouseClick, AddressOf cboITEM_MouseClick
                RemoveHandler .KeyDown, AddressOf cboITEM_KeyDown
                RemoveHandler .GotFocus, AddressOf cboITEM_GotFocus
                RemoveHandler .PreviewKeyDown, AddressOf cboITEM_PreviewKeyDown
                RemoveHandler .KeyPress, AddressOf cboITEM_KeyPress
                AddHandler .MouseClick, AddressOf cboITEM_MouseClick
                AddHandler .KeyDown, AddressOf cboITEM_KeyDown
                AddHandler .GotFocus, AddressOf cboITEM_GotFocus
                AddHandler .PreviewKeyDown, AddressOf cboITEM_PreviewKeyDown
                AddHandler .KeyPress, AddressOf cboITEM_KeyPress
            End With
        Next
        lstITEM(0) = lstITEM_0
        lstITEM(1) = lstITEM_1
        For i2 = 0 To 1
            With lstITEM(i2)
                .Tag = i2
                RemoveHandler .MouseClick, AddressOf lstITEM_MouseClick
                AddHandler .MouseClick, AddressOf lstITEM_MouseClick
            End With
        Next

        ' Records whether the button strips were built on this call.
        BtnSetFlag = BtnFlag

        ' Static in an instance method, so the icon is set at most once per form instance, however
        ' often FormInit runs.
        Static IconSetF As Boolean = False
        If IconSetF Then Exit Sub
        ' An error while assigning the icon is skipped, and IconSetF still becomes True, so no
        ' later call retries it.
        On Error Resume Next
        Icon = MainIcon
        IconSetF = True

    End Sub


    Private Sub SetToolTip(ByVal ct As System.Windows.Forms.Control, ByVal msg As String)
        ToolTip1.SetToolTip(ct, msg)
    End Sub

    Private Sub SetCtrlFont()
        Dim i As Short
        With Me
            ' Falls back to the default font set when the current one is not initialized, and
            ' initializes that if it is not ready either.
            If Not Font205.InitializedFlag Then Font205 = Font205Default
            If Not Font205.InitializedFlag Then Font205.initialize()
            .Font = Font205.FontM
            .lblOnePtHelp.Font = Font205.FontSSp
            .lblAccName.Font = Font205.FontSp
            cmdSubHelp.Font = Font205.FontSS
            cmdAccSel.Font = Font205.FontSS
            cmdDiary.Font = Font205.FontSS
            ' i runs 1 to 5 and indexes i-1, covering cmdMenu(0) to cmdMenu(4).
            For i = 1 To 5
                cmdMenu(i - 1).Font = Font205.FontSS
            Next
            For i = 1 To 2
                cmdTool(i - 1).Font = Font205.FontSS
            Next
            With Font205.FontSS
                ' Overrides the loop for the first tool button: same family and style, one size
                ' unit smaller, e.g. 9 becomes 8.
                cmdTool(0).Font = New Font(.FontFamily, .Size - 1, .Style)
            End With

            cmdITEM.Font = Font205.FontSSp
        End With

    End Sub

    Private Sub SetCtrlColor()
        Dim i As Short, tx As Integer, col As Integer
        If Not Color205.InitializedFlag Then Color205 = Color205Default
        Dim buttp As Integer, buttbrdr As Integer
        With Me
            If Not Color205.InitializedFlag Then Color205.Initialize()
            tx = Color205.LightBack
            ' BtnBackColorFlag 1 gives buttons the light form background; otherwise they use the
            ' button background color.
            If BtnBackColorFlag = 1 Then
                buttp = tx
            Else
                buttp = Color205.ButtonBack
            End If
            ' The border offset is reset at the end of this method, so the larger value applies
            ' only to the SetBtnBorder calls made here.
            If IT.BtnBackOffF = 1 Then
                BtnBorderColOfst = &H505050
            Else
                BtnBorderColOfst = &H222222
            End If
            SetColorFromOle(Me, , tx)
            SetColorFromOle(lblOnePtHelp, Color205.HelpFore, Color205.HelpBack)
            InitialSetButton(cmdSubHelp, Color205.ButtonFore, buttp, , Color205.ButtonMouseOver, Color205.ButtonMouseDown)
            SetBtnBorder(cmdSubHelp, , 1)
            ' Transparency is applied after InitialSetButton so it replaces the back color just
            ' assigned; the menu, tool and diary buttons repeat this.
            If IT.BtnBackOffF = 1 Then cmdSubHelp.BackColor = Color.Transparent
            SetColorFromOle(picHelpFrame, , Color205.HelpFrame)
            SetColorFromOle(lblAccName, Color205.HelpFore, buttp)
            lblAccName.BackColor = Color.Transparent
            SetColorFromOle(picAccSel, , Color205.DarkBack)
            ' With the light background flag, the account button gets SetBtnTPColor instead of the
            ' normal button setup.
            If BtnBackColorFlag = 1 Then
                SetBtnTPColor(cmdAccSel, Color205, , , 1)
            Else
                InitialSetButton(cmdAccSel, Color205.ButtonFore, buttp, , Color205.ButtonMouseOver, Color205.ButtonMouseDown)
                SetBtnBorder(cmdAccSel, , 1)
            End If

            SetColorFromOle(lstITEM(0), , ColTbList)
            SetColorFromOle(lstITEM(1), , ColTbList2)
            cboITEM(0).BackColor = lstITEM(0).BackColor
            cboITEM(1).BackColor = lstITEM(1).BackColor
            SetColorFromOle(cboBrkDn, , Color205.DarkBack)
            SetColorFromOle(cboShop, , Color205.DarkBack)

            SetBoxSelColor(cboITEM(0), , Color205.GridSelBack)

            SetBoxSelColor(cboITEM(1), , Color205.GridSelBack)
            SetBoxSelColor(cboBrkDn, , Color205.GridSelBack)
            SetBoxSelColor(cboShop, , Color205.GridSelBack)

            For i = 0 To 4
                InitialSetButton(cmdMenu(i), Color205.ButtonFore, buttp, , Color205.ButtonMouseOver, Color205.ButtonMouseDown)
                SetBtnBorder(cmdMenu(i), , 1)
                If IT.BtnBackOffF = 1 Then cmdMenu(i).BackColor = Color.Transparent
            Next
            For i = 0 To 1
                InitialSetButton(cmdTool(i), Color205.ButtonFore, buttp, , Color205.ButtonMouseOver, Color205.ButtonMouseDown)
                SetBtnBorder(cmdTool(i), , 1)
                If IT.BtnBackOffF = 1 Then cmdTool(i).BackColor = Color.Transparent

            Next
            ' cmdITEM always uses the button background, whatever BtnBackColorFlag says.
            SetColorFromOle(cmdITEM, Color205.ButtonFore, Color205.ButtonBack)
            SetBtnBorder(cmdITEM, , 1)
            InitialSetButton(cmdDiary, Color205.ButtonFore, buttp, , Color205.ButtonMouseOver, Color205.ButtonMouseDown)
            SetBtnBorder(cmdDiary, , 1)
            If IT.BtnBackOffF = 1 Then cmdDiary.BackColor = Color.Transparent

            picTool.BackColor = Color.Transparent
            picMENU.BackColor = Color.Transparent
            BtnBorderColOfst = &H222222
        End With
    End Sub

    ''' <summary>
    ''' flag 0 also builds boxes, fonts, button layouts and colors; any other value only redoes
    ''' window size, position, background and layout.
    ''' </summary>
    Public Sub FormSet(ByVal flag As Short)

        Dim sh As Integer, swd As Short, frmwd As Integer, frmht As Integer, i As Integer, w1 As Integer, h1 As Integer, mg As Integer
        Dim bgf As String

        btnWd = BsBtnWidth : btnHt = BsBtnHeight

        If flag = 0 Then
            AllTbBoxOff()
            BoxSet()
            SetCtrlFont()
            OnePtHelpSet(1)
            MenuBtnSet(2)
            ToolBtnSet(2)
            AccSelSet(1)
            DiaryBtnSet(2)
            SetCtrlColor()
        End If

        GetStringSize(Me, "A", Me.Font.Name, Me.Font.size, h1, w1)
        ' fResizeF is raised while size and position are assigned and lowered once they are done.
        fResizeF = 1

        WindowState = IT.Wstat
        ' A saved minimized state is restored as Normal, so the form never opens minimized.
        If WindowState = FormWindowState.Minimized Then WindowState = FormWindowState.Normal

        If WindowState = FormWindowState.Normal Then

            ' Saved sizes outside 300 to the maximum are replaced by 810 x 635, e.g. a width of
            ' 200 becomes 810. A maximized window skips this whole block.
            If IT.FormWidth(0) > MaxFormWidth Or IT.FormWidth(0) < 300 Then IT.FormWidth(0) = 810
            If IT.FormHeight(0) > MaxFormHeight Or IT.FormHeight(0) < 300 Then IT.FormHeight(0) = 635
            Width = IT.FormWidth(0)
            Height = IT.FormHeight(0)

            mg = -10

            ' The saved position is kept when X is more than minus half the width and Y is above
            ' -10; with width 810, X -400 is kept and X -500 is not. Otherwise the form is
            ' centered on the primary screen and raised 100.
            If (IT.FormPosX(0) > (Me.Width * -1) / 2 And IT.FormPosY(0) > mg) Then
                Left = IT.FormPosX(0)
                Top = IT.FormPosY(0)
            Else
                Me.Left = (Screen.PrimaryScreen.Bounds.Width - Me.Width) \ 2
                Me.Top = (Screen.PrimaryScreen.Bounds.Height - Me.Height) \ 2 - 100
            End If
        End If

        fResizeF = 0


        ' Tries the configured image, then the default file; if neither exists, the form has no
        ' background.
        If IT.FormBgImageF = 1 Then
            bgf = IT.FormBgImageFile
            If Not System.IO.File.Exists(bgf) Then
                bgf = DfltBgImageFile
            End If
            If Not System.IO.File.Exists(bgf) Then
                BackgroundImage = Nothing
            Else
                BackgroundImageLayout = ImageLayout.Tile
                Dim img As System.Drawing.Image
                img = System.Drawing.Image.FromFile(bgf)
                ' The old image is disposed only after the new one is assigned, so the form never
                ' holds a disposed image.
                Dim oldImg As System.Drawing.Image = BackgroundImage
                BackgroundImage = img
                If oldImg IsNot Nothing Then oldImg.Dispose()


            End If
        Else
            BackgroundImage = Nothing
        End If

        tlsSel.Visible = False

        sh = 20

        ' Both branches put cmdSubHelp at (20, 20) and move sh to 2 below it; with one-point help
        ' on, picHelpFrame also sits top-aligned to the right of the button.
        If IT.OnePtHelpF <> 1 Then
            With cmdSubHelp
                .Top = sh
                .Left = 20
                sh = sh + .Height + 2
            End With
        Else
            picHelpFrame.Left = 20 + btnWd
            With cmdSubHelp
                .Top = sh
                .Left = 20
                sh = sh + .Height + 2
            End With
            With picHelpFrame
                .Top = cmdSubHelp.Top
                .Left = cmdSubHelp.Right
            End With
        End If

        With picGrid
            .Top = sh
            .Left = 20
            ' Space kept under the grid: the menu strip, a 21 gap, the status bar, the frame, menu
            ' and title heights. GridSet subtracts this from the form height.
            GridBottomSpace = picMENU.Height + 21 + SbarHeight + WinFrameWidth
            GridBottomSpace = CShort(GridBottomSpace + WinMenuHeight + WinTitleHeight)
            ResizeSet()
            StatusBarSet()

        End With

    End Sub

    ''' <summary>
    ''' BtnInt is the gap between the grid and the strips. picTool sits above the grid's right end,
    ''' picMENU below it, picAccSel below its left end and cmdDiary right of picAccSel; e.g. grid
    ''' Top 60 and picTool Height 40 give picTool Top 18.
    ''' </summary>
    Private Sub ResizeSet(Optional ByVal BtnInt As Short = 2)

        GridSet(0)
        With picTool
            .Top = picGrid.Top - .Height - BtnInt
            .Left = picGrid.Right - .Width
        End With
        With picMENU
            .Top = picGrid.Bottom + BtnInt
            .Left = picGrid.Right - .Width
        End With
        With picAccSel
            .Top = picMENU.Top
            .Left = picGrid.Left
        End With
        With cmdDiary
            .Top = picMENU.Top
            .Left = picAccSel.Right + BtnInt
        End With

    End Sub

    ''' <summary>
    ''' The grid keeps its left margin on both sides and subtracts two frame widths, e.g. Width 810,
    ''' Left 20, frame 8 gives 810-40-16 = 754. Dgrid then fills the panel.
    ''' </summary>
    Private Sub GridSet(ByVal Picint As Integer)
        With picGrid
            .Width = Me.Width - .Left * 2 - WinFrameWidth * 2
            .Height = Me.Height - .Top - GridBottomSpace
        End With
        With Dgrid
            .Left = 0 : .Top = 0
            .Width = picGrid.Width : .Height = picGrid.Height
        End With
    End Sub

    ''' <summary>
    ''' With one-point help on, the label goes inside picHelpFrame beside cmdSubHelp; otherwise both
    ''' are hidden and the button takes the standard size.
    ''' </summary>
    Private Sub OnePtHelpSet(ByRef Picint As Integer)
        Dim h1 As Integer, w1 As Integer, padd As Integer
        If IT.OnePtHelpF = 1 Then
            With lblOnePtHelp
                ' 1 is converted to True here because Option Strict is Off.
                .Visible = 1
                .Parent = picHelpFrame
                ' A negative IoDspSize removes the top padding and adds 5 to the width instead.
                If IT.IoDspSize >= 0 Then
                    .Padding = New Padding(0, 2, 0, 0)
                    padd = 0
                Else
                    .Padding = New Padding(0, 0, 0, 0)
                    padd = 5
                End If
                GetStringSize(lblOnePtHelp, "漢", .Font.Name, .Font.Size, h1, w1)

                ' The label is sized to 41 wide-character widths and two lines, e.g. w1 12 and
                ' padd 5 give 497.
                .Width = w1 * 41 + padd
                .Height = h1 * 2
                .Top = 1
                .Left = 0
                SetToolTip(lblOnePtHelp, "[説明]ボタンをおせば、詳しい説明が表示されます")
            End With
            With cmdSubHelp
                .Parent = Me
                .Top = 0
                .Width = btnWd
                .Left = 0
                ' The button height comes from IsMax of the label height plus 2 and btnHt, and
                ' picHelpFrame copies this height so the two line up.
                .Height = IsMax(lblOnePtHelp.Height + 2, btnHt)
            End With

            With picHelpFrame
                .Visible = True
                .BorderStyle = BorderStyle.None
                .Width = lblOnePtHelp.Width + 1
                .Height = cmdSubHelp.Height
            End With

        Else
            picHelpFrame.Visible = False
            lblOnePtHelp.Visible = False
            With cmdSubHelp
                .Parent = Me
                .Width = btnWd
                .Height = btnHt
            End With
        End If
    End Sub

End Class
