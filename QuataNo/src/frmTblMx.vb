' Shows a modal picker with two matrix grids, one for each ioSel value (0 or 1), and returns the
' chosen item and breakdown to the caller. In each grid, a row is an item and the cells to its
' right are that item's breakdown names. GetTblMX is the entry point: it stores the requested side
' and calls FormSet to build and lay out the form, with FormInit running on the first call. It
' then shows that side's grid, restores the last cursor cell from shared arrays and blocks in
' ShowDialog. OK, cancel and cell clicks end the dialog by setting RetFlag and hiding or closing
' the form; GetTblMX then reads the current cell, stores window geometry and column widths into
' IT, and returns RetFlag.
Imports BaseLib205

Friend Class frmTblMx

    ''' <summary>
    ''' Set False at the start of FormSet and True at its end. Besides deciding whether FormInit
    ''' runs, it makes the cell enter and click handlers ignore events raised while the grids are
    ''' being built.
    ''' </summary>
    Private InitializedFlag As Boolean = False

    ''' <summary>
    ''' One grid per side, indexed by ioSel; created in FormInit and filled by GridSet.
    ''' </summary>
    Private Grid() As DataGrid205.DataGrid205
    Private Const GridQ As Short = 2

    Private cmdTool() As Button
    Private Const cmdToolBtnQ As Short = 1

    ''' <summary>
    ''' Dialog result read by GetTblMX: 0 after OK. It stays -1 after cancel or any other way of
    ''' closing the window, because GetTblMX sets it to -1 before showing.
    ''' </summary>
    Private RetFlag As Short
    ''' <summary>
    ''' Side shown and returned, 0 or 1; cmdTool_Click wraps it from 1 back to 0.
    ''' </summary>
    Private ioSel As Short

    ''' <summary>
    ''' Nonzero while FormSet sets the window size and position, so frmTblMx_Resize does not clamp
    ''' or lay out in the middle of that setup.
    ''' </summary>
    Private fResizeF As Short
    ''' <summary>
    ''' Pixels kept free under picGrid for the status bar and window frame; computed in FormSet and
    ''' used by GridReSet.
    ''' </summary>
    Private GridBottomSpace As Short

    ''' <summary>
    ''' Four status labels, indices 0 to 3 to match TssItemQ: even ones hold captions, odd ones hold
    ''' the counts written by itemRegQon.
    ''' </summary>
    Private TssItemRegQ(3) As ToolStripStatusLabel
    Private Const TssItemQ As Integer = 4

    ''' <summary>
    ''' OLE color values converted with ColorTranslator.FromOle; ChangeIO paints picTool with the
    ''' first for side 0 and the second for side 1.
    ''' </summary>
    Private Const ColTbList As Integer = &HE8FFFF
    Private Const ColTbList2 As Integer = &HEBFFEB

    ''' <summary>
    ''' True while the help window opened by cmdHelp_Click counts as open, so OK, cancel and Alt+F4
    ''' close it first.
    ''' </summary>
    Private SubHelpOnF As Boolean = False
    '---------------------------------------------------------------------------------------
    '
    '汎用マトリックス表示
    '---------------------------------------------------------------------------------------
    Private Shared KpCol(GridQ - 1) As Integer
    ''' <summary>
    ''' KpCol and KpRow are Shared, so the last confirmed column and row of each grid survive across
    ''' instances of this form and are restored by the next GetTblMX call.
    ''' </summary>
    Private Shared KpRow(GridQ - 1) As Integer


    ''' <summary>
    ''' Set through SetFont and SetColor before GetTblMX; if left uninitialized, SetCtrlFont and
    ''' SetCtrlColor fall back to the default structures.
    ''' </summary>
    Private Font205 As FontStrct
    Private Color205 As ColorStrct

    Public Sub SetFont(ByVal FT As FontStrct)
        Font205 = FT
    End Sub
    Public Sub SetColor(ByVal CS As ColorStrct)
        Color205 = CS
    End Sub

    ''' <summary>
    ''' The ByRef parameters carry results back. IoFlag gives the side to show first and returns the
    ''' side confirmed. retItem and retBrkDn change only when OK ended the dialog.
    ''' </summary>
    Public Function GetTblMX(ByRef IoFlag As Short, ByRef retItem As String, ByRef retBrkDn As String) As Short
        Dim index As Short
        Dim i As Integer
        Dim FrmChange As Boolean

        '
        ioSel = IoFlag
        '
        FormSet()
        '
        ChangeIO()

        'カーソル位置復旧
        RetFlag = -1
        ' Positions saved by an earlier call may not fit the grids built now. Each is passed
        ' through BetweenMaxMin with the grid's count and GetColNm(1) or GetRowNm(1) before it
        ' becomes the CurrentCell, because Item with an index that does not exist throws.
        For index = 0 To GridQ - 1
            With Grid(index)
                KpCol(index) = BetweenMaxMin(KpCol(index), .ColumnCount, .GetColNm(1))
                KpRow(index) = BetweenMaxMin(KpRow(index), .RowCount, .GetRowNm(1))
                .CurrentCell = .Item(KpCol(index), KpRow(index))
            End With
        Next

        '
        ' Loop until modal Form is unloaded
        Me.ShowDialog()
        ' ShowDialog returns when OK hides the form or cancel closes it; after Hide, the grids
        ' still hold the selection that is read here.
        If RetFlag = 0 Then
            With Grid(ioSel)
                ' GetDataY turns the grid row into a 1-based data row, and ItemId maps that to a
                ' 1-based item id used in ItemDt. For example, GetDataY giving 3 and ItemId(ioSel,
                ' 2) being 7 reads ItemDt(ioSel, 6).
                retItem = RTrim(ItemDt(ioSel, ItemId(ioSel, .GetDataY(.CurrentCell.RowIndex) - 1) - 1))
                ' The breakdown is the text of whichever cell is current, so it follows the column
                ' the user confirmed.
                retBrkDn = RTrim(CStr(.Item(.CurrentCell.ColumnIndex, .CurrentCell.RowIndex).Value))
                IoFlag = ioSel
                ' Saved only on OK, so a cancelled call keeps the earlier cursor for next time.
                KpCol(ioSel) = .CurrentCell.ColumnIndex
                KpRow(ioSel) = .CurrentCell.RowIndex
            End With
        End If

        ' Geometry is stored only in the normal window state, so a maximized or minimized size is
        ' never remembered; FormSet reads these values back.
        If Me.WindowState = FormWindowState.Normal Then
            IT.FormPosX(1) = Me.Left
            IT.FormPosY(1) = Me.Top
            IT.FormWidth(1) = Me.Width
            IT.FormHeight(1) = Me.Height
        End If

        ' Column widths are copied into IT.MxItWidth only while IT.MxItWidthInitF is 0; once any
        ' width differs from the stored one, InitWrite saves IT to InitFile.
        FrmChange = False
        '項目行幅未設定なら保存
        If IT.MxItWidthInitF = 0 Then
            For index = 0 To GridQ - 1
                With Grid(index)
                    For i = 0 To .ColumnCount - 1
                        If .Columns(i).Width <> IT.MxItWidth(index, i) Then
                            IT.MxItWidth(index, i) = .Columns(i).Width
                            FrmChange = True
                        End If
                    Next
                End With
                If FrmChange Then
                    Call InitWrite(InitFile, IT)
                End If
            Next
        End If


        ' The help window is closed before the form itself.
        CloseHhelp()

        ' Close here also covers the OK path, where the form was only hidden.
        Me.Close()
        GetTblMX = RetFlag

    End Function
    ''' <summary>
    ''' Shows only the grid for ioSel and recolors and relabels picTool to match; both grids live in
    ''' picGrid, so hiding one makes room for the other.
    ''' </summary>
    Private Sub ChangeIO()

        If ioSel = 0 Then
            picTool.BackColor = System.Drawing.ColorTranslator.FromOle(ColTbList)
            lblDataMsg.Text = "入金"
            Grid(0).Visible = True
            Grid(1).Visible = False
        Else
            picTool.BackColor = System.Drawing.ColorTranslator.FromOle(ColTbList2)
            lblDataMsg.Text = "出金"
            Grid(1).Visible = True
            Grid(0).Visible = False
        End If

        ' Focus is moved only when the grid is actually visible.
        If Grid(ioSel).Visible Then Grid(ioSel).Focus()

    End Sub
    '---------------------------------------------------------------------------------------
    '   Procedure : SetCtrlFont
    '   DateTime  : 05/12/09 10:08
    '   Purpose   :フォーム・コントロールのフォントを設定する
    '   Relation  :
    '    表\B_TblBtn.bas
    '    frmTblButton.frm
    '    表\B_T_CN.bas
    '    frmTblColorName.frm
    '    HHA_DATA\HHA_MAIN.bas
    '    frmWTop.frm
    '    commandフォルダー\Hha_SetUp.bas
    '    frmSetUpFont.frm
    '---------------------------------------------------------------------------------------
    Private Sub SetCtrlFont()
        ' A caller that never used SetFont gets Font205Default; if that is also uninitialized,
        ' Initialize is called on the copy.
        With Me
            If Font205.InitializedFlag = False Then Font205 = Font205Default
            If Font205.InitializedFlag = False Then Font205.Initialize()

            .Font = Font205.FontM
            lblOnePtHelp.Font = Font205.FontSSp
            cmdHelp.Font = Font205.FontSSp
            cmdOK.Font = Font205.FontSSp
            cmdCancel.Font = Font205.FontSSp

            ' cmdTool is 0-based, so the 1-based loop subtracts one.
            For i As Short = 1 To cmdToolBtnQ
                cmdTool(i - 1).Font = Font205.FontSSS
            Next i
        End With
    End Sub
    '
    Public Sub SetGridFont(ByRef Grid As DataGrid205.DataGrid205)
        ' The same FontS is passed for all three font arguments of the grid.
        Grid.FontSet(Font205.FontS, Font205.FontS, Font205.FontS)
    End Sub
    '---------------------------------------------------------------------------------------
    '   Procedure : SetCtrlColor
    '   DateTime  : 05/12/13 18:08
    '   Purpose   :コントロールの色設定
    '   Relation  :
    '    commandフォルダー\Hha_SetUp.bas
    '    frmSetUpFont.frm
    '    commandフォルダー\Hha_SetUp.bas
    '    frmSetupColor.frm
    '---------------------------------------------------------------------------------------
    '
    Private Sub SetCtrlColor()
        ' Colors use the same two-step fallback as SetCtrlFont: default structure first, then
        ' Initialize.
        Dim i As Short, q As Short
        Dim TPBtnSave As Integer
        '
        If Color205.InitializedFlag = False Then Color205 = Color205Default
        If Color205.InitializedFlag = False Then Color205.Initialize()
        '
        ' Body
        SetColorFromOle(Me, -2, Color205.LightBack)
        '
        For i = 1 To GridQ
            With Color205
                Grid(i - 1).ColorSet(.GridFore, .GridBack, .GridHdFore, .GridHdBack, .GridEditBack, -2, -2, .GridSelFore, .GridSelBack)
            End With
            With Grid(i - 1)
                .AlternatingRowsDefaultCellStyle.BackColor = System.Drawing.ColorTranslator.FromOle(&HF8F8F8)
                For q = 1 To .DataCount
                    ' Each data row's first cell, the item-name column, gets the header back color
                    ' so the names read like row headers; q - 1 is used directly as the grid row
                    ' index.
                    Grid(i - 1)(0, q - 1).Style.BackColor = System.Drawing.ColorTranslator.FromOle(Color205.GridHdBack)

                Next
            End With
        Next
        '
        ' Help Lbl
        SetColorFromOle(lblOnePtHelp, Color205.HelpFore, Color205.HelpBack)
        ' Help Frame
        SetColorFromOle(picHelpFrame, -2, Color205.HelpFrame)

        ' Button
        If BtnBackColorFlag = 1 Then
            ' BtnBorderColOfst is not a member of this form, so its value is saved, replaced only
            ' for these buttons and restored after the last SetBtnTPColor; without the restore,
            ' later button drawing elsewhere would keep this offset.
            TPBtnSave = BtnBorderColOfst
            BtnBorderColOfst = &H505050
            SetBtnTPColor(cmdHelp, Color205, -2, -2, 1)
            SetBtnTPColor(cmdOK, Color205, -2, -2, 1)
            SetBtnTPColor(cmdCancel, Color205, -2, -2, 1)
            '
            For i = 0 To cmdToolBtnQ - 1
                SetBtnTPColor(cmdTool(i), Color205, -2, -2, 1)
            Next i
            '
            BtnBorderColOfst = TPBtnSave
        Else
            ' Help Button
            SetColorFromOle(cmdHelp, Color205.HelpBtnFore, Color205.HelpBtnBack)
            ' OK
            SetColorFromOle(cmdOK, Color205.ButtonFore, Color205.ButtonBack)
            ' Cancel
            SetColorFromOle(cmdCancel, Color205.ButtonFore, Color205.ButtonBack)
            For i = 0 To cmdToolBtnQ - 1
                SetColorFromOle(cmdTool(i), Color205.ButtonFore, Color205.ButtonBack)
            Next i
        End If
        ' Transparent so the form's back color shows around the OK and cancel buttons.
        picMENU.BackColor = Color.Transparent

    End Sub

    '---------------------------------------------------------------------------------------
    '   Procedure : SetGridTitleColor
    '   DateTime  : 04/06/22 14:53
    '   Relation  :
    '    B_T&Common\code.bas
    '    GridStockTable.frm
    '    B_T&Common\code.bas
    '    GridListCommon.frm
    '    B_T&Common\code.bas
    '    GridCode.frm
    '---------------------------------------------------------------------------------------
    '
    Public Sub SetGridTitleColor()

    End Sub
    '---------------------------------------------------------------------------------------
    '   Procedure : FormInit
    '   DateTime  : 04/05/20 12:31
    '   Relation  :
    '    B_T&Common\code.bas
    '    GridStockTable.frm
    '    B_T&Common\code.bas
    '    GridListCommon.frm
    '    B_T&Common\code.bas
    '    GridCode.frm
    '    frmTblMx.frm
    '---------------------------------------------------------------------------------------
    '
    Public Sub FormInit()
        ' Creates the controls made in code: GridQ grids and cmdToolBtnQ tool buttons, each tagged
        ' with its index so the shared handlers can tell them apart.
        Dim i As Short
        Dim wm As Image     'Windozeマーク
        Dim msg As String
        '   Grid
        ReDim Grid(GridQ - 1)

        For i = 0 To GridQ - 1
            Grid(i) = New DataGrid205.DataGrid205
            With Grid(i)
                ' Removing before adding keeps each handler attached at most once per event.
                RemoveHandler .CellEnter, AddressOf Me.Grid_CellEnter
                AddHandler .CellEnter, AddressOf Me.Grid_CellEnter
                RemoveHandler .CellLeave, AddressOf Me.Grid_CellLeave
                AddHandler .CellLeave, AddressOf Me.Grid_CellLeave
                RemoveHandler .CellClick, AddressOf Me.Grid_CellClick
                AddHandler .CellClick, AddressOf Me.Grid_CellClick
                .Tag = i
            End With
        Next
        ' Grids are added to the form first; GridSet later moves each into picGrid by setting
        ' Parent.
        Me.Controls.AddRange(Grid)
        '
        ' ToolBtns
        ReDim cmdTool(cmdToolBtnQ - 1)
        For i = 0 To cmdToolBtnQ - 1
            cmdTool(i) = New Button
            With cmdTool(i)
                RemoveHandler .Click, AddressOf Me.cmdTool_Click
                AddHandler .Click, AddressOf Me.cmdTool_Click
                .Tag = i
                .Parent = picTool

                ' Every tool button gets the same caption; the image depends on the index and on
                ' whether FkeySelF is 0.
                msg = "入出金" & vbCrLf & "切" & ChrW(&H3000) & "替"

                If FkeySelF = 0 Then
                    Select Case i
                        Case 0
                            wm = My.Resources.Refresh
                    End Select
                Else
                    Select Case i
                        Case 0
                            wm = My.Resources.TAB
                    End Select
                End If

                ' wm is set only for index 0, the only index while cmdToolBtnQ is 1.
                Call SetWtopButton(cmdTool(i), wm, msg, FkeySelF, 0, 1)
                Call SetToolTip(cmdTool(i), "入金／出金 を切り替えます")
            End With
        Next
        picTool.Visible = True
        ' Clearing picTool removes every child, including lblDataMsg; ToolBtnSet puts the label
        ' back by setting its Parent, so it must run after this.
        picTool.Controls.Clear()
        picTool.Controls.AddRange(cmdTool)
        '
    End Sub
    Private Sub SetToolTip(ByVal ct As Control, ByVal msg As String)
        ToolTip1.SetToolTip(ct, msg)
    End Sub

    '---------------------------------------------------------------------------------------
    '   Procedure : FormSet
    '   DateTime  : 04/10/09 18:33
    '   Relation  :
    '    frmTblMx.frm
    '---------------------------------------------------------------------------------------
    '
    Public Sub FormSet()
        Dim btnW As Short, btnH As Short, spc As Short
        Dim pic As Integer

        ' FormInit runs only while InitializedFlag is False, which is the first FormSet on this
        ' instance. The flag is then held False until the end so grid events raised during layout
        ' are ignored.
        If InitializedFlag = False Then FormInit()
        InitializedFlag = False

        ' フォーム表示の設定
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Icon = MainIcon

        ' Set the Font for Label/TextBox/CommandButton
        SetCtrlFont()

        ' Initialize BaseSize
        Dim h As Integer, w As Integer
        Dim t As Integer
        Dim l As Integer
        '
        Call GetStringSize(Me, "A", Me.Font.Name, Me.Font.Size, h, w, FontStyle.Regular)

        ' h and w are the height and width of "A" in the form font: half the height becomes the
        ' top margin and spacing, and one width becomes the left margin. The Double result is
        ' rounded to even on assignment, so h = 13 gives 6.5 and then 6.
        pic = h * 1 / 2
        l = w * 1
        spc = pic

        ' Blocks frmTblMx_Resize while the size and position below are applied.
        fResizeF = 1
        WindowState = FormWindowState.Normal

        '------  Form  -------------
        ' Form Position & Size
        If WindowState = FormWindowState.Normal Then
            ' Set Form-Postion on Display
            If IT.FormWidth(1) > MaxFormWidth Or IT.FormWidth(1) < 300 Then
                ' A stored width outside 300 to MaxFormWidth falls back to 810, and a stored
                ' height outside 300 to MaxFormHeight falls back to 635.
                IT.FormWidth(1) = 810
            End If
            If IT.FormHeight(1) > MaxFormHeight Or IT.FormHeight(1) < 300 Then
                IT.FormHeight(1) = 635
            End If
            Me.Width = IT.FormWidth(1)
            ' The stored position is used when X is above minus half the form width and Y is above
            ' -10. Otherwise the form is centered horizontally and placed 100 pixels above
            ' vertical center: a 1920x1080 screen and an 810x635 form give Left 555 and Top 445 \
            ' 2 - 100 = 122.
            Me.Height = IT.FormHeight(1)
            '初期値なら中央表示
            If IT.FormPosX(1) > Me.Width * -1 / 2 And IT.FormPosY(1) > -10 Then
                '何かある
                Me.Left = IT.FormPosX(1)
                Me.Top = IT.FormPosY(1)
            Else
                Me.Left = (Screen.PrimaryScreen.Bounds.Width - Me.Width) \ 2
                Me.Top = (Screen.PrimaryScreen.Bounds.Height - Me.Height) \ 2 - 100
            End If
        End If
        ' The builders below size the controls before SetCtrlColor colors them, and the tool bar
        ' and help need their sizes before the positioning that follows.
        fResizeF = 0
        '-------  get MainBtnSize----------
        btnW = BsBtnWidth
        btnH = BsBtnHeight
        '-------  Grid   --------------  --------------
        Call GridSet(Grid, Font205)

        ' Set the Label of OnePointHelp
        Call OnePtHelpSet(1)
        ' Set The Tool
        Call ToolBtnSet(2, 1)
        ' Set The MainBtn
        Call MenuBtnSet(2)

        ' Set The Color
        Call SetCtrlColor()

        '-------- Tool and Help ------ -------
        t = pic
        ' picTool sits at (l, pic); t then moves 2 pixels below it, which becomes picGrid's top.
        With picTool
            .Top = t
            .Left = l
            t = t + .Height + 2

            .Visible = True
        End With
        '---- Help
        If IT.OnePtHelpF = 0 Then
            ' Whichever OnePtHelpSet built, the bare help button or the whole help frame, is
            ' bottom-aligned with picTool and placed 2 pixels to its right.
            With cmdHelp
                .Top = t - .Height - 2
                .Left = picTool.Right + 2
            End With
        Else
            With picHelpFrame
                .Top = t - .Height - 2
                .Left = picTool.Right + 2
            End With
        End If
        '--------- ------ ------ -----
        With picGrid
            .Top = t
            .Left = l
            '------   ----
            GridBottomSpace = (spc + SbarHeight) + WinFrameWidth
            ' Space under the grid is spacing plus status bar height plus frame width plus title
            ' height.
            GridBottomSpace = GridBottomSpace + WinTitleHeight
            '  はずすとうまくない場合アリ
        End With
        ' Initialize OtherXY
        Call ResizeSet(2)

        Call StatusBarSet()

        ' Only from here on do cell enter and click events reach the grid handlers.
        InitializedFlag = True

    End Sub
    '
    Private Sub ResizeSet(ByVal BtnInt As Short)

        ' GridReSet runs first because picMENU is placed from picGrid's new Top and Right:
        ' right-aligned, and its own height plus BtnInt above the grid.
        Call GridReSet(0)
        '---- Menu 
        With picMENU
            .Top = picGrid.Top - .Height - BtnInt
            .Left = picGrid.Right - .Width
        End With

    End Sub
    Private Sub GridReSet(ByVal Picint As Integer)
        With picGrid
            ' Width loses the left margin on both sides and both frame borders: a Width of 810,
            ' Left of 8 and frame of 4 give 786. Height runs down to GridBottomSpace.
            .Width = Me.Width - .Left * 2 - WinFrameWidth * 2
            .Height = Me.Height - .Top - GridBottomSpace
        End With
        ' Only the grid for ioSel is resized, which is why switching sides calls ResizeSet again.
        With Grid(ioSel)
            .Width = picGrid.Width
            .Height = picGrid.Height
        End With

    End Sub
    '---------------------------------------------------------------------------------------
    '   Procedure : GridSet
    '   DateTime  : 04/10/08 10:11
    '   Relation  :
    '    frmTblMx.frm
    '---------------------------------------------------------------------------------------
    '
    Public Sub GridSet(ByRef Grid() As DataGrid205.DataGrid205, ByVal Font205 As FontStrct)
        ' Fills both grids from the item and breakdown tables: one row per registered item, column
        ' 0 for the item name, and breakdown names after it. The number of breakdown columns is
        ' the largest breakdown count of any item on that side.
        Dim i As Short
        Dim j As Integer
        Dim PgCt As Integer '
        Dim AreaSize As Integer
        ' Holds each item row's breakdown count, with room for 100 rows.
        Dim WorkCW(99) As Integer

        Dim pcolQ As Integer   '最大項目数
        Dim ColNm() As String
        Dim ColSize() As Integer
        Dim rowHead(,) As String
        Dim TText As String

        Dim Alignment() As DataGridViewContentAlignment


        Const rowH As Integer = 20      '行高さ 20 dot
        Dim XSize As Integer, YSize As Integer

        Dim align As Integer
        Dim FontRate As Double
        Dim AutoSizeF As Boolean


        Dim rowhd As Integer, colhd As Integer
        Dim fixcol As Integer
        Dim fixrow As Integer
        Dim itgRow As Integer   '内訳開始行
        Dim fontWork As Font
        Dim X As Integer, Y As Integer


        AutoSizeF = False
        fontWork = Font205.FontM

        For i = 1 To GridQ
            With Grid(i - 1)
                ' The second grid reads BrkDnDt after an offset of ItemDtQ(0); the first uses
                ' offset 0.
                If i - 1 = 0 Then fixcol = 0 Else fixcol = ItemDtQ(0)
                '   項目名最長
                pcolQ = 0
                For fixrow = 1 To ItemRegQ(i - 1)
                    rowhd = ItemId(i - 1, fixrow - 1)
                    ' For example, item id 3 on the second side with ItemDtQ(0) = 10 reads
                    ' BrkDnDt(12).
                    WorkCW(fixrow - 1) = BrkDnDt(rowhd + fixcol - 1).RegQ
                    pcolQ = IsMax(pcolQ, WorkCW(fixrow - 1))
                Next fixrow
                ' InitialSet gets the widest breakdown count and the item count.
                .InitialSet(pcolQ, ItemRegQ(i - 1), 1, True)
                Grid(i - 1).Parent = picGrid

                .FontSet(fontWork, fontWork, Nothing)
                ' 
                GetStringSize(Grid(i - 1), "A", .Font.Name, .Font.Size, YSize, XSize, FontStyle.Regular)

                '   row set
                rowhd = YSize * 1.4
                '
                .AllowUserToResizeColumns = True
                '------------------------
                AutoSizeF = False
                ' Widths are computed instead of restored when IT.MxItWidthInitF is positive or
                ' any stored width for columns 0 to pcolQ is below 2.
                If IT.MxItWidthInitF > 0 Then
                    AutoSizeF = True
                Else
                    For j = 0 To pcolQ
                        If IT.MxItWidth(i - 1, j) < 2 Then
                            AutoSizeF = True
                            Exit For
                        End If
                    Next
                End If
                ReDim ColNm(.ColumnCount - 1)
                ReDim ColSize(.ColumnCount - 1)
                ReDim Alignment(.ColumnCount - 1)
                '
                For j = 0 To .ColumnCount - 1
                    '---------------------- ベタ
                    If AutoSizeF Then
                        If j = 0 Then
                            ' With XSize 8, the name column is 160 wide and the others are 96.
                            ColSize(j) = XSize * 20
                        Else
                            ColSize(j) = XSize * 12
                        End If
                    Else
                        ColSize(j) = IT.MxItWidth(i - 1, j)
                    End If

                    If j = 0 Then
                        ColNm(j) = "項目名"
                    Else
                        ' Format(j, "") makes the header the column number as text.
                        ColNm(j) = Format(j, "")
                    End If
                    Alignment(j) = DataGridViewContentAlignment.MiddleLeft

                Next j
                ' rowhd here is 1.4 times the text height (14 gives 19.6, stored as 20). It is
                ' reused as an item id in the loop below, after SizeSet has consumed it.
                .SizeSet(ColSize, rowhd, rowH, -1, -1, -1)
                '
                ReDim rowHead(pcolQ, ItemRegQ(i - 1) + 1)
                ' rowHead is indexed by breakdown first and item row second; entries past an
                ' item's own breakdown count stay Nothing.
                .HdTitleSet(ColNm, Nothing, Nothing)
                '
                For j = 1 To .DataCount
                    rowhd = ItemId(i - 1, j - 1)
                    ' The name gets a leading space, and its cell is read-only.
                    .Item(0, .GetRowNm(j)).Value = " " & RTrim(ItemDt(i - 1, rowhd - 1))
                    .Item(0, .GetRowNm(j)).ReadOnly = True
                    For X = 1 To WorkCW(j - 1)
                        With BrkDnDt(rowhd + fixcol - 1)
                            ' ID holds 1-based positions into nam, so breakdown X of this item is
                            ' nam(ID(X - 1) - 1).
                            rowHead(X - 1, j - 1) = RTrim(.nam(.ID(X - 1) - 1))
                        End With
                    Next X
                Next j
                .MultiSelect = False

                .AlignSet(Alignment, DataGridViewContentAlignment.MiddleCenter)
                ' The matrix is loaded only after columns, sizes, headers and alignment are set.
                .SetData(rowHead, Nothing)

            End With

        Next i

    End Sub
    '---------------------------------------------------------------------------------------
    '   Procedure : MenuBtnSet
    '   DateTime  : 04/05/19 15:31
    '   Relation  :
    '    表\GridListCommon.frm
    '    表\GridStockTable.frm
    '    表\GridCode.frm
    '    frmTblMx.frm
    '---------------------------------------------------------------------------------------
    '
    Private Sub MenuBtnSet(ByVal BtnInt As Short)
        ' OK and cancel share the base button size and sit side by side in picMENU. Cancel starts
        ' wd + BtnInt from the left, so wd 60 and BtnInt 2 give Left 62 and a 122-wide panel.
        Dim size As Short, wm As Image
        Dim msg As String, wd As Short
        '
        '-------  picMENU   --------------
        With Me
            wd = BsBtnWidth
            size = BsBtnHeight

            ' [OK]
            If FkeySelF = 0 Then
                wm = My.Resources.Play2
            Else
                wm = My.Resources.Enter
            End If
            msg = "確定"
            Call SetWtopButton(cmdOK, wm, msg, FkeySelF, 0, 1)
            With cmdOK
                .Height = size
                .Width = wd
                .Top = 0
                .Left = 0
            End With
            SetToolTip(cmdOK, "選択を確定します")


            ' [キャンセル]
            If FkeySelF = 0 Then
                wm = My.Resources.Close
            Else
                wm = My.Resources.ESC
            End If
            msg = "中止"
            Call SetWtopButton(cmdCancel, wm, msg, FkeySelF, 0, 1)
            With cmdCancel
                .Height = size
                .Width = wd
                .Top = 0
                .Left = wd + BtnInt
            End With
            SetToolTip(cmdCancel, "作業をキャンセルします")

            ' [picMENU]
            With picMENU
                .BorderStyle = BorderStyle.None
                .Width = wd * 2 + BtnInt    ' 3 ＝[大コマンドボタン]の幅 * 2 + ボタン間隔
                .Height = size              ' 1 ＝[大コマンドボタン]の高さ
            End With
        End With

    End Sub
    '---------------------------------------------------------------------------------------
    '   Procedure : ToolBtnSet
    '   DateTime  : 04/05/19 15:48
    '   Relation  :
    '    表\B_CodeEditor.bas
    '    GridStockTable.frm
    '    frmTblMx.frm
    '---------------------------------------------------------------------------------------
    '
    Private Sub ToolBtnSet(ByVal BtnInt As Short, Optional ByVal PicInt As Short = 1)
        Dim MID As Short, hd As Short
        Dim wd As Short
        Dim tp As Short, BackColor As Integer
        '
        MID = BsBtnWidth
        ' Height is 1.3 times the base button height, and width ends as 1.2 times the base width
        ' because Width is set and then scaled: a 60x40 base gives 72x52.
        hd = BsBtnHeight * 1.3     '縦1.3倍
        wd = CDbl(MID) * 2.3

        '------  picTool  -------------
        For i As Short = 0 To cmdToolBtnQ - 1
            With cmdTool(i)
                .Width = MID
                .Height = hd
                .Top = -1
                .Width = .Width * 1.2
                .Left = -1
            End With
        Next
        With lblDataMsg
            .Parent = picTool
            .AutoSize = True
            .Text = "入金"
            ' The text is set first so the AutoSize height is known, then the label is centered in
            ' hd and moved up one pixel: hd 52 and height 15 give 18.5, rounded to 18, so Top is
            ' 17.
            tp = (hd - .Height) / 2
            .Top = tp - 1
            .Left = cmdTool(0).Right + 2
        End With
        '
        With picTool
            .BorderStyle = BorderStyle.FixedSingle
            ' picTool ends 4 pixels past the label, so its width follows the label text at this
            ' point; ChangeIO later changes the text without resizing picTool.
            .Width = lblDataMsg.Right + 4
            .Height = hd
        End With
    End Sub
    '
    '---------------------------------------------------------------------------------------
    '   Procedure : StatusBarSet
    '   DateTime  : 05/01/07 12:32
    '   Purpose   :ListView用ステータスバー
    '   Relation  :
    '    表\B_Scan.bas
    '    SCANFORM\SCAN.bas
    '    frmMsg.frm
    '---------------------------------------------------------------------------------------
    '
    Private Sub StatusBarSet()

        Dim myFont As Drawing.Font, msgFont As Drawing.Font
        Dim msgBack As Integer

        Dim i As Integer
        Dim myColor As Color
        Dim myr As Color
        Dim bcr As Color

        '   Body
        myFont = Font205.FontSp
        ' The labels and the bold font are created only while the strip holds fewer than TssItemQ
        ' items, so later calls only refresh the counts; msgFont is used only inside that same
        ' condition.
        If Me.stsItemQ.Items.Count < TssItemQ Then msgFont = New Font(Font205.FontMp.Name, Font205.FontMp.Size, Drawing.FontStyle.Bold)

        myColor = System.Drawing.ColorTranslator.FromOle(Color205.SbrBack)
        myr = System.Drawing.ColorTranslator.FromOle(Color205.ButtonFore)
        bcr = System.Drawing.ColorTranslator.FromOle(Color205.Msg2)
        '
        With Me
            If .stsItemQ.Items.Count < TssItemQ Then
                For i = 0 To TssItemQ - 1
                    .TssItemRegQ(i) = New ToolStripStatusLabel
                    With .TssItemRegQ(i)
                        ' Even labels are captions in FontSp with ButtonFore; odd labels are
                        ' values in the bold font with Msg2.
                        If i Mod 2 = 0 Then
                            .BorderStyle = System.Windows.Forms.Border3DStyle.Adjust
                            .BorderSides = ToolStripStatusLabelBorderSides.Right
                            .Font = myFont
                            .ForeColor = myr
                        Else
                            .BorderStyle = System.Windows.Forms.Border3DStyle.Flat
                            .BorderSides = ToolStripStatusLabelBorderSides.Right
                            .Font = msgFont
                            .ForeColor = bcr
                        End If
                        .BackColor = myColor
                        .AutoSize = True
                        .Tag = i
                        If i = 0 Then
                            .Text = "入金項目数"
                        ElseIf i = 2 Then
                            .Text = "出金項目数"
                        Else
                            .Text = ""
                        End If
                    End With
                Next
                With .stsItemQ
                    .AutoSize = False
                    .BackColor = myColor
                    .Dock = DockStyle.Bottom
                    .Height = SbarHeight
                    ' Adding the array in index order keeps the strip as caption, value, caption,
                    ' value.
                    .Items.AddRange(TssItemRegQ)
                End With

            End If

            '   Set DispData
            Call itemRegQon(TssItemRegQ)
        End With

    End Sub
    '
    Public Sub itemRegQon(ByVal lblRegQ() As ToolStripStatusLabel)
        ' Label 1 gets the first side's item count and label 3 the second side's, as full-width
        ' digits: 12 becomes "１２".
        lblRegQ(1).Text = StrConv(Format(ItemRegQ(0), ""), VbStrConv.Wide)
        lblRegQ(3).Text = StrConv(Format(ItemRegQ(1), ""), VbStrConv.Wide)
    End Sub
    '---------------------------------------------------------------------------------------
    '   Procedure : OnePtHelpSet
    '   DateTime  : 05/08/06 18:33
    '   Purpose   :説明フレームの再設定
    '   Relation  :
    '    HHA_MAIN\HHA_SETUP.bas
    '    common\CommonSetup.bas
    '    表\B_T_IO.bas
    '    ScreenForm2\SCAN-IO.bas
    '    表\SHM_HKY.bas
    '    入出金\表\frmTrHakNew.frm
    '---------------------------------------------------------------------------------------
    '
    Private Sub OnePtHelpSet(ByVal picInt As Short)

        Dim msg As String       ' メッセージ
        Dim size As System.Drawing.Image ' Bitmap Size
        Dim TmpSize As Size, TmpSize2 As Size
        Dim DflTop As Integer
        Dim DflTop2 As Integer      ' ヘルプの文字のダミーTOP（上下センタリング用）
        Dim wd As Integer, hd As Integer
        Dim tmp As Integer  ' ヘルプの文字のダミーＴＯＰ
        Dim sbw As Integer  ' 縦スクロールバーの幅

        ' hd and wd start as the base button size, but in the help-label branch they are
        ' overwritten with the measured size of one full-width character.
        wd = BsBtnWidth
        hd = BsBtnHeight
        '-----------  ヘルプボタン  ----------
        If FkeySelF = 0 Then
            size = My.Resources.Help
        Else
            size = My.Resources.F1
        End If
        msg = "説明"
        Call SetWtopButton(cmdHelp, size, msg, FkeySelF, 0, 1)
        '------------  ヘルプラベル  ----------
        If IT.OnePtHelpF Then
            With lblOnePtHelp
                .Visible = True
                .Parent = picHelpFrame
                ' 1 空白
                GetStringSize(lblOnePtHelp, "漢", .Font.Name, .Font.Size, hd, wd, FontStyle.Regular)
                ' 
                If IT.IoDspSize >= 0 Then
                    ' A non-negative IT.IoDspSize adds 2 pixels of top padding and no extra width;
                    ' a negative value gives no padding and 5 extra pixels.
                    .Padding = New System.Windows.Forms.Padding(0, 2, 0, 0)
                    sbw = 0
                Else
                    .Padding = New System.Windows.Forms.Padding(0, 0, 0, 0)
                    sbw = 5
                End If

                .Text = " [内訳名]を選択して、[確定]ボタンを押して下さい" & vbCrLf & _
                        " [項目名]は自動入力されます(入力なしは[ESC])"
                ' GetStringSize writes the height and then the width, so tmp gets the text height
                ' and DflTop2 the text width.
                GetStringSize(lblOnePtHelp, .Text, .Font.Name, .Font.Size, tmp, DflTop2, FontStyle.Regular)
                ' Text 400 wide with a character width of 14 and sbw 0 gives 428.
                .Width = DflTop2 + wd * 2 + sbw     ' maxwidth + 左空白 + 右空白 + スクロールバー
                .Height = hd * 2
                .Top = 1
                ' The label starts BsBtnWidth from the frame's left, just right of cmdHelp, which
                ' sits at Left 0 with that same width.
                .Left = BsBtnWidth
            End With

            With cmdHelp
                .Parent = picHelpFrame
                .Top = 0
                .Width = BsBtnWidth
                .Left = 0
                ' The button is at least the base height and grows to the label height plus 2; the
                ' frame takes the same height.
                .Height = IsMax(lblOnePtHelp.Height + 2, BsBtnHeight)
            End With
            With picHelpFrame
                .Visible = True
                .BorderStyle = BorderStyle.None
                .Width = lblOnePtHelp.Right + 1
                .Height = cmdHelp.Height
            End With
        Else
            ' Without one-point help, the button goes back onto the form, and FormSet positions it
            ' there.
            picHelpFrame.Visible = False
            lblOnePtHelp.Visible = False
            With cmdHelp
                .Parent = Me
                .Width = BsBtnWidth
                .Height = BsBtnHeight
            End With
        End If
        SetToolTip(cmdHelp, "マトリクス選択に関する説明画面を表示します")

    End Sub
    '---------------------------------------------------------------------------------------
    '   Procedure : cmdTool_Click
    '   DateTime  : 08/11/05 12:03
    '---------------------------------------------------------------------------------------
    Private Sub cmdTool_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        ' The Tag set in FormInit is the button index, read late-bound from the sender.
        Dim Index As Short = eventSender.tag

        Select Case Index
            Case 0
                '一覧切替ボタン
                ioSel = ioSel + 1
                ' Flips ioSel between 0 and 1.
                If ioSel > 1 Then ioSel = 0
                Call ChangeIO()
                ' Sizes the grid just shown, which GridReSet skipped while it was hidden.
                Call ResizeSet(2)

        End Select
    End Sub

    Private Sub frmTblMx_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Resize

        ' Ignored while FormSet applies geometry.
        If fResizeF Then Exit Sub
        With Me
            If .WindowState = FormWindowState.Normal And .Visible Then
                ' Size is clamped to 300 up to MaxFormWidth or MaxFormHeight; changing it here
                ' raises Resize again, and that nested call finds the size in range and only lays
                ' out.
                If .Width > MaxFormWidth Then .Width = MaxFormWidth
                If .Width < 300 Then .Width = 300

                If .Height > MaxFormHeight Then .Height = MaxFormHeight
                If .Height < 300 Then .Height = 300
                ResizeSet(2)
            End If
        End With

    End Sub

    Private Sub frmTblMx_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        'アクティブ化（フォーカスをグリッドへ)

        If HelpFocusOnFlag Then
            ' After help, the flag is cleared and focus is left alone once; clearing it also ends
            ' the wait loop in cmdHelp_Click.
            HelpFocusOnFlag = False
            Exit Sub
        End If


        ' KeyPreview lets KeyDown see keys before the focused grid, so Enter, Escape, Tab and F1
        ' work from inside it.
        Me.KeyPreview = True    '子コントロールではキートラップ不要

        With Grid(ioSel)
            .Focus()
        End With


    End Sub

    Private Sub frmTblMx_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim index As Short

        '    .Alt + Fkey    部課選択
        index = CInt(e.KeyCode)
        ' Alt+F4 with help open closes the help, marks the key handled and clears SubHelpOnF; with
        ' no help open, nothing is done here.
        If e.Alt And index = Keys.F4 Then
            If SubHelpOnF Then
                e.Handled = True
                CloseHhelp()
                SubHelpOnF = False
                Exit Sub
            End If
        Else
            ' Other keys are routed through FkeyToButton: Escape to cancel, F1 to help after
            ' closing any open help, Enter to OK, and Tab to the first tool button.
            Select Case index
                Case Keys.Escape
                    Call FkeyToButton(cmdCancel, e)

                Case Keys.F1
                    CloseHhelp()
                    Call FkeyToButton(cmdHelp, e)

                Case Keys.Enter
                    Call FkeyToButton(cmdOK, e)

                Case Keys.Tab
                    Call FkeyToButton(cmdTool(0), e)
            End Select
        End If

    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        If SubHelpOnF Then
            CloseHhelp()
        End If
        ' Hide, not Close, ends ShowDialog while keeping the grid state for GetTblMX, which then
        ' closes the form itself.
        RetFlag = 0
        Me.Hide()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        If SubHelpOnF Then
            CloseHhelp()
        End If
        ' Close also ends ShowDialog, and GetTblMX skips reading the selection because RetFlag is
        ' -1.
        RetFlag = -1
        Me.Close()
    End Sub

    Private Sub Grid_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        ' Ignored until FormSet finishes; after that, the grid's own cellEnter205 is called
        ' late-bound on sender.
        If Not (InitializedFlag) Then Exit Sub
        sender.cellEnter205(e)
    End Sub

    Private Sub Grid_CellLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        sender.cellLeave205(e)
    End Sub

    Private Sub Grid_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        If Not (InitializedFlag) Then Exit Sub
        ' Clicks in fixed columns or the header row, RowIndex -1, are ignored; any other click
        ' confirms at once through OK.
        If e.ColumnIndex <= sender.fixedcolcount - 1 Or _
            e.RowIndex < 0 Then Exit Sub

        cmdOK.PerformClick()
    End Sub

    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        '----------------------------
        'HTMLヘルプ：一覧 	F1	
        '----------------------------
        Beep()
        ' Marks help as open for OK, cancel and Alt+F4.
        SubHelpOnF = True
        ShowHhelpCT(Me.Handle.ToInt32, SubHelpFile, 106)
        ' When HelpNonFocusF is False, messages are pumped with DoEvents while HelpFocusOnFlag
        ' stays True; frmTblMx_Activated clears it, which ends the loop.
        If HelpNonFocusF = False Then
            'フォーカス移行待ち
            Do While HelpFocusOnFlag
                Application.DoEvents()
            Loop
        End If
        ' Focus goes back to the grid that is shown.
        Grid(ioSel).Focus()
    End Sub
End Class
