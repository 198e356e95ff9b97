' Builds the main form's status bar, tool and menu button strips and account selector, and handles
' the buttons and the combo boxes used to edit grid cells. A menu button calls InDataRegEnd and
' stops on a nonzero result. Otherwise it sets MenuSel, disables every button except itself and
' hands control to WorkSelPrcs. Tool button 0 moves from the edit box back to the grid, and tool
' button 1 runs the LineEdit submenu loop. FocusStat keeps one saved focus target in KpFocusCtrl:
' flag 0 or 1 saves it and flag 2 restores it, so saves and restores must pair up. The combo
' handlers share KeyIdx, which PreviewKeyDown sets, and each keeps its own static re-entry flag.
Option Strict Off
Option Explicit On

Partial Friend Class frmMain
	Inherits System.Windows.Forms.Form
	
	'共通変数定義====================================
	
	Private Const CollblAccName0 As Integer = &H306030
	''' <summary>
	''' OLE colour values for lblAccName; AccSelSet picks the first when AccNm is 0 and the second
	''' for any other account.
	''' </summary>
	Private Const CollblAccName1 As Integer = &H200050
	
    ''' <summary>
    ''' Fills stsDate with six TssDate labels that alternate caption and value. Even indexes are
    ''' captions with adjusted borders and the normal status font. Odd indexes are bold, flat and
    ''' start blank, so other code can write dates into them.
    ''' </summary>
    Private Sub StatusBarSet()
        Dim i As Integer
        Dim fnt, fnt2 As Font
        Dim BSide1, BSide2 As System.Windows.Forms.Border3DSide
        Dim BStyle1, BStyle2 As System.Windows.Forms.Border3DStyle
        Dim bakCol As Color
        Dim ForeCol As Color
        Dim ForeCol2 As Color
        Dim tmpBase As frmMain
        Dim addFlag As Boolean
        Dim HelpStr As String

        tmpBase = Me
        'StatusBarのフォント設定
        fnt = Font205.FontSSp
        ' Bold value font: the typeface name comes from FontMp and the point size from FontS.
        fnt2 = New Font(Font205.FontMp.Name, Font205.FontS.Size, FontStyle.Bold)
        BStyle1 = Border3DStyle.Adjust
        BStyle2 = Border3DStyle.Flat
        BSide1 = Border3DSide.Right
        BSide2 = Border3DSide.Right
        bakCol = ColorTranslator.FromOle(Color205.SbrBack)
        ForeCol = ColorTranslator.FromOle(Color205.ButtonFore)
        ForeCol2 = ColorTranslator.FromOle(Color205.Msg2)
        ' New label objects are created only while the strip holds fewer than six items; later
        ' calls restyle the existing TssDate entries.
        addFlag = (tmpBase.stsDate.Items.Count < 6)
        For i = 0 To 5
            If addFlag Then TssDate(i) = New System.Windows.Forms.ToolStripStatusLabel

            With TssDate(i)
                ' Even index means caption label, odd index means the value label that follows it.
                If i Mod 2 = 0 Then
                    .BorderStyle = BStyle1
                    .BorderSides = BSide1
                    .Font = fnt
                    .ForeColor = ForeCol
                Else
                    .BorderStyle = BStyle2
                    .BorderSides = BSide2
                    .Font = fnt2
                    .ForeColor = ForeCol2
                End If
                .BackColor = bakCol

                .Text = ""
                .AutoSize = True
                ' The Tag keeps the array index, so a label can be matched to its TssDate slot.
                .Tag = i

                ' Only captions 0, 2 and 4 get text; values 1, 3 and 5 stay empty.
                Select Case i
                    Case 0
                        .Text = "登録データ"
                    Case 2
                        .Text = "表示データ"
                    Case 4
                        .Text = "本日"
                    Case Else
                        .Text = ""
                End Select

            End With
        Next
        With tmpBase.stsDate
            .AutoSize = False
            .BackColor = bakCol
            .Dock = DockStyle.Bottom
            ' AutoSize is off, so the strip height is fixed at SbarHeight.
            .Height = SbarHeight
            .Items.AddRange(TssDate)
        End With
        HelpStr = "[登録データ]は登録済全データの開始～最終日付、" _
                    & "[表示データ]は現在読込済データの開始～最終日付"
        ' The tooltip goes on the whole strip, not on each label, so hovering anywhere explains
        ' both date ranges.
        SetToolTip(tmpBase.stsDate, HelpStr)
        tmpBase = Nothing
    End Sub

    Public Sub MenuOn()
        MainMenuStrip.Visible = True
    End Sub

    Public Sub MenuOff()
        MainMenuStrip.Visible = False
    End Sub

    ''' <summary>
    ''' A negative Index applies OnFlag to both tool buttons, 0 or 1 applies it to that button only,
    ''' and any other value changes nothing.
    ''' </summary>
    Public Sub ToolBtnOnOff(ByVal OnFlag As Boolean, ByVal Index As Short)
        Dim i As Short

        For i = 0 To 1

            If Index < 0 Or Index = i Then cmdTool(i).Enabled = OnFlag

        Next

    End Sub

    ''' <summary>
    ''' Same rule as ToolBtnOnOff over the five menu buttons: a negative Index means all of them, 0
    ''' to 4 means one.
    ''' </summary>
    Public Sub MenuBtnOnOff(ByVal OnFlag As Boolean, ByVal Index As Short)
        Dim i As Short

        For i = 0 To 4

            If Index < 0 Or Index = i Then cmdMenu(i).Enabled = OnFlag

        Next

    End Sub

    ''' <summary>
    ''' Lays out the two tool buttons side by side at 1.1 and 0.9 of a base width, so together they
    ''' are twice the base. picTool is then sized to end exactly at the second button.
    ''' </summary>
    Private Sub ToolBtnSet(ByVal BtnInt As Integer)
        'ｵﾌﾟｼｮﾝ釦設定
        Dim i As Short
        Dim Wd As Short
        Dim wk As Single

        ' 1.2 * btnWd is a Double rounded into a Short; for btnWd = 50, Wd = 60, so the buttons
        ' are 66 and 54 wide.
        Wd = 1.2 * btnWd
        For i = 0 To 1

            If i = 0 Then
                wk = 1.1
            Else
                wk = 0.9
            End If

            With cmdTool(i)  '上限釦の処理
                .Top = 0
                .Width = Wd * wk
                ' The second button starts BtnInt pixels after the first one's right edge.
                If i = 0 Then .Left = 0 Else .Left = cmdTool(i - 1).Right + BtnInt
                .Height = btnHt
            End With
        Next

        With picTool
            .BorderStyle = BorderStyle.None
            .Width = cmdTool(1).Right
            .Height = btnHt
            .BringToFront()
        End With

    End Sub

    ''' <summary>
    ''' BtnInt is overwritten with 2, so the gap is always 2 whatever the caller passes. With btnWd
    ''' = 50 the lefts are 0, 52, 104, 156 and 208, and picMENU becomes 258 wide.
    ''' </summary>
    Private Sub MenuBtnSet(ByVal BtnInt As Integer)


        Dim i As Short
        Dim Wd As Short

        Wd = btnWd * 1
        BtnInt = 2

        For i = 0 To 4

            With cmdMenu(i)  '上限釦の処理
                .Top = 0
                .Width = Wd
                .Left = i * Wd + i * BtnInt
                .Height = btnHt
            End With
        Next

        With picMENU
            .BorderStyle = BorderStyle.None
            .Width = cmdMenu(4).Right
            .Height = btnHt
            .BringToFront()
        End With
    End Sub

    ''' <summary>
    ''' Gives cmdDiary only the common button size; its position is not touched here.
    ''' </summary>
    Private Sub DiaryBtnSet(ByVal BtnInt As Integer)

        With cmdDiary
            .Width = btnWd
            .Height = btnHt
        End With

    End Sub

    ''' <summary>
    ''' Puts the account button at the panel's top-left, then places lblAccName to its right,
    ''' vertically centred. The panel is widened to end 4 pixels past the label.
    ''' </summary>
    Private Sub AccSelSet(ByVal Picint As Integer)
        Dim i As Short

        picAccSel2.Visible = False
        With cmdAccSel
            .Width = btnWd
            .Height = btnHt
            ' The -1 offsets pull the button one pixel outward, and the label's Top below applies
            ' the same -1 to stay aligned.
            .Top = -1
            .Left = -1
        End With

        With lblAccName
            .AutoSize = True
            .Text = AccName
            ' The division gives a Double rounded into a Short; button 30 high and label 15 high
            ' gives 7.5, which rounds to 8, so the label Top becomes 7.
            i = (cmdAccSel.Height - .Height) / 2
            .Top = i - 1
            .Left = cmdAccSel.Right + 2
            If AccNm = 0 Then
                SetColorFromOle(lblAccName, CollblAccName0, -2)
            Else
                SetColorFromOle(lblAccName, CollblAccName1, -2)
            End If
            Call SetToolTip(lblAccName, "現在選択されている口座名（[口座]ボタンで切替）")

        End With

        With picAccSel
            .BorderStyle = BorderStyle.None
            .BorderStyle = BorderStyle.FixedSingle
            .Height = cmdAccSel.Height
            .Width = lblAccName.Right + 4

        End With


    End Sub

    Private Sub DateOn()
    End Sub

    ''' <summary>
    ''' Shared target for Tab in cboITEM and for clicks on lstITEM, which call it directly with
    ''' cmdITEM as sender.
    ''' </summary>
    Private Sub cmdITEM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdITEM.Click
        TableDsp(Dgrid, "", 4, 2)
    End Sub

    ''' <summary>
    ''' Simple style keeps the list part always shown with no drop-down. ImeMode NoControl leaves
    ''' the input method state as the user set it.
    ''' </summary>
    Private Sub BoxSet()
        'ｺﾝﾎﾞと､ﾘｽﾄﾎﾞｯｸｽの設定
        Dim StColl As ComboBoxStyle
        StColl = ComboBoxStyle.Simple
        cboITEM(0).DropDownStyle = StColl
        cboITEM(1).DropDownStyle = StColl
        cboBrkDn.DropDownStyle = StColl
        cboShop.DropDownStyle = StColl
        cboITEM(0).ImeMode = System.Windows.Forms.ImeMode.NoControl
        cboITEM(1).ImeMode = System.Windows.Forms.ImeMode.NoControl
        cboBrkDn.ImeMode = System.Windows.Forms.ImeMode.NoControl
        cboShop.ImeMode = System.Windows.Forms.ImeMode.NoControl
    End Sub

    ''' <summary>
    ''' Hides every combo and list editor and clears ItemInF and TbSelF; cboITEM_KeyDown acts on Tab
    ''' only while ItemInF is set.
    ''' </summary>
    Private Sub AllTbBoxOff()

        cboITEM(0).Visible = False
        cboITEM(1).Visible = False
        lstITEM(0).Visible = False
        lstITEM(1).Visible = False

        cboBrkDn.Visible = False
        cboShop.Visible = False

        cmdITEM.Visible = False
        ItemInF = False
        TbSelF = False
    End Sub

    ''' <summary>
    ''' Records the control that FocusStat saves into KpFocusCtrl and later brings back.
    ''' </summary>
    Private Sub KpFocus(ByVal c As Control)

        FocusCtrl = c

    End Sub

    ''' <summary>
    ''' Overlays txtEdit on the grid's current cell, one pixel smaller than the cell each way. It
    ''' records the cell in NowInRow and NowInCol and shows the one-point help for the cell's data
    ''' coordinates.
    ''' </summary>
    Private Sub EditBoxOn()
        'ＥＤＩＴ　ＢＯＸの位置補正
        Dim tmpTB As TextBox = txtEdit
        Dim x2 As Integer           'ｾﾙ位置
        Dim y2 As Integer
        Dim w As Integer            'TextBoxサイズ
        Dim h As Integer

        With Dgrid
            h = .CurrentRow.Height - 1
            w = .Columns(.CurrentCell.ColumnIndex).Width - 1
            Call GetCellPos(.CurrentCell.ColumnIndex, .CurrentCell.RowIndex, x2, y2)
            .Focus()
            With tmpTB
                .Top = y2                      '単体位置調整
                .Left = x2
                .Width = w
                .Height = h
                .Visible = True
                .Multiline = False
                TextBoxPadding(tmpTB, 4, 0)
                ' Pumps messages until the text box reports itself visible and enabled, so the
                ' Focus call below lands on it.
                Do
                    System.Windows.Forms.Application.DoEvents()
                Loop Until .Visible And .Enabled
                .Focus()
            End With
            NowInRow = .CurrentCell.RowIndex
            NowInCol = .CurrentCell.ColumnIndex

            ' GetDataX and GetDataY turn grid row and column into data positions before the help
            ' lookup.
            Call OnePtHelp(.GetDataX(NowInCol), .GetDataY(NowInRow))

            ' The saved focus target is the grid, not the text box, so FocusStat(2) later returns
            ' to the grid.
            Call KpFocus(Dgrid)
            ' ===== セル選択色モード設定 =====
            '
            .DefaultCellStyle.SelectionBackColor = ColorTranslator.FromOle(Color205.GridSelBack)
            '

        End With
        tmpTB = Nothing
    End Sub

    ''' <summary>
    ''' Fills the row after the last data row: the first three data columns are copied from the row
    ''' above and the next eight are cleared. The cursor then goes to the third copied column, and
    ''' the keys switch to input mode.
    ''' </summary>
    Public Sub RetNewLine(ByRef Grid As DataGrid205.DataGrid205)
        Dim i As Short
        Dim TopCol As Short
        Dim TopRow As Short
        '前の行の値を引き継いだ新行挿入

        If NowDtQ = 0 Then Exit Sub
        With Grid
            TopCol = .GetColNm(1)

            TopRow = .GetRowNm(NowDtQ + 1)
            ' By GetGridDate's layout these three columns are year, month and day, so the new line
            ' starts on the previous line's date.
            For i = 0 To 2
                .Item(TopCol + i, TopRow).Value = .Item(TopCol + i, TopRow - 1).Value
            Next

            For i = 3 To 10
                .Item(TopCol + i, TopRow).Value = ""
            Next

            ' Moves from the first data column to the third, the day column.
            TopCol = TopCol + 2
            ' NonScrlF is True only while CurrentCell changes, so code that reads it sees that
            ' this move was made here.
            NonScrlF = True

            .CurrentCell = .Item(TopCol, TopRow)
            NonScrlF = False
            ' =====キーモード[INMODE]へ変更=====
            '                   セル選択色も自動で通常色に変わる
            Call SelModeToInMode()
            '
        End With

    End Sub

    ''' <summary>
    ''' Returns to the fourth data column of the current row and switches from input mode to
    ''' selection mode.
    ''' </summary>
    Public Sub RetNowLine(ByRef Grid As DataGrid205.DataGrid205)

        With Grid
            .CurrentCell = .Item(.GetColNm(3), .CurrentCell.RowIndex)
        End With
        ' =====キーモード[SELMODE]へ変更=====
        '                   セル選択色も自動で選択色に変わる
        Call InModeToSelMode()
        '

    End Sub

    ''' <summary>
    ''' The Tag gives the button index 0 to 4, and the Select uses idx + 1. Button 2 checks pending
    ''' input with InDataRegEnd(1) and the others with InDataRegEnd(2); button 5 also runs
    ''' DinEndPrcs(0) when that check returns 0. A nonzero result from either aborts before MenuSel
    ''' changes.
    ''' </summary>
    Private Sub cmdMenu_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim idx As Short
        Dim lngTmp As Integer

        ' Tag is read late-bound, which Option Strict Off allows.
        idx = CShort(eventSender.tag)

        Select Case idx + 1
            Case 5
                lngTmp = InDataRegEnd(2)
                If lngTmp = 0 Then
                    lngTmp = DinEndPrcs(0)
                End If
                If lngTmp Then Exit Sub
                'システムを終了します・・・・

                MenuSel = 2000
            Case 1 'チェックフラグ消去
                lngTmp = InDataRegEnd(2)
                If lngTmp Then Exit Sub
                MenuSel = 3100
            Case 2
                lngTmp = InDataRegEnd(1)
                If lngTmp Then Exit Sub
                MenuSel = 1700
            Case 3
                '一覧表
                lngTmp = InDataRegEnd(2)

                If lngTmp Then Exit Sub
                'データ処理'=======================================
                FocusStat(1)
                lngTmp = SelectRegData()
                Select Case lngTmp

                    Case 1, 2, 3, 4
                        ' SelectRegData results 1 to 4 map to 4100 to 4400; a result of 3 gives
                        ' 4000 + 300 = 4300.
                        MenuSel = CShort(4000 + (lngTmp * 100))

                    Case 5
                        MenuSel = 4600

                    Case Else
                        ' Pairs with FocusStat(1) above, bringing focus back when the selection
                        ' dialog returns nothing usable.
                        FocusStat(2)
                        Exit Sub
                End Select

            Case 4
                lngTmp = InDataRegEnd(2)
                If lngTmp Then Exit Sub
                FocusStat(1)
                lngTmp = SelectUtility()
                Select Case lngTmp

                    Case 1
                        MenuSel = 1200
                        'ユーティリティー処理へ'===================================
                    Case 2
                        MenuSel = 1300
                        'ユーティリティー処理へ'===================================
                    Case 3
                        MenuSel = 1400
                        'ユーティリティー処理へ'===================================
                    Case 4
                        MenuSel = 1500
                        'ユーティリティー処理へ'===================================
                    Case Else
                        FocusStat(2)
                        Exit Sub
                End Select

        End Select


        ' Every tool and menu button is disabled and only the clicked menu button is re-enabled
        ' before WorkSelPrcs runs.
        Call ToolBtnOnOff(False, -1)
        Call MenuBtnOnOff(False, -1)

        Call MenuBtnOnOff(True, idx)

        Call WorkSelPrcs() '動作選択

    End Sub

    Private Sub cmdMenu_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim Index As Short = CShort(eventSender.tag)
    End Sub

    Private Sub cmdTool_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim idx As Short = CShort(eventSender.tag)
        'ツ－ル実行ボタンが押された時

        Select Case idx

            ' Acts only while the edit box is open. A DataPosF of 2 or -2 adds a new line, and any
            ' other value goes back to the current line. The beep sounds either way.
            Case 0
                If InBoxOnlyF Then
                    If Math.Abs(DataPosF) = 2 Then
                        Call RetNewLine(Dgrid)
                    Else
                        Call RetNowLine(Dgrid)
                    End If
                End If
                Beep()

            Case 1
                Call cmdToolEdit()

        End Select

    End Sub

    ''' <summary>
    ''' While LineEdit runs, all menu buttons and tool button 0 are disabled and tool button 1 stays
    ''' enabled; afterwards they are all switched back on.
    ''' </summary>
    Private Sub cmdToolEdit()
        'ツ- ル実行ボタンの内の[編集]が選択されたときの処理

        Call MenuBtnOnOff(False, -1)
        Call ToolBtnOnOff(False, 0)
        Call LineEdit()
        Call ToolBtnOnOff(True, 0)
        Call MenuBtnOnOff(True, -1)
        '
    End Sub

    Private Sub cmdTool_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim Index As Short = CShort(eventSender.tag)
    End Sub

    '=================================================
    Private Sub LineEdit()
        ' = ドット行移動命令に対応したGRIDのライン編集 =
        '=================================================
        '入力,編集中において、ドット行移動命令のあった場合に行う
        '処理内容の種類
        '
        Static SelPos As Short
        ' SelPos is Static, so the submenu reopens on the item chosen last time, even across
        ' calls.
        Dim RetVal As Short
        Dim Sel As Short
        Dim SelMenu(4) As String

        SelMenu(0) = "入出金データを日付順に並び替える"
        SelMenu(1) = "現在行を削除する"
        SelMenu(2) = "現在行の前に１行挿入する"
        SelMenu(3) = "希望する日付の入力位置へ移動する"
        SelMenu(4) = "入出金データを強制保存する"

        ' Pending edit-box input is taken in first; a nonzero GetEdData result aborts before the
        ' menu opens.
        If InBoxOnlyF Then
            RetVal = GetEdData()
            If RetVal Then Exit Sub
        End If
        '編集操作選択
        FocusStat(1)
        frmSelect.CancelBtnText = ""

nextEd:
        ' The first showing has no cancel caption; later loops set it to 戻る. A negative result
        ' means cancel, which restores focus and leaves.
        Sel = frmSelect.SubMenu("     「 編集 」の 作業選択", SelPos, 5, SelMenu, DataGridViewContentAlignment.MiddleCenter)
        If Sel < 0 Then
            FocusStat(2)
            GoTo RtnEd
        Else
            SelPos = Sel
        End If

        ' The Case values 1 to 5 follow the order of SelMenu entries 0 to 4. Sort, delete and save
        ' loop back to the menu, while insert and move leave it.
        Select Case Sel

            Case 1
                IoSort()                  '//前ソートをかける
            Case 2
                IoDelete()                '//削除
            Case 3
                IoInsert()                '//挿入
                GoTo RtnEd
            Case 4
                IoMove()                  '//移動
                FocusStat(2)
                GoTo RtnEd
            Case 5
                'GRIDの登録====================================
                FocusStat(1)
                ' The save happens only when SortCheck returns 0, meaning no sort was pending or
                ' the user agreed to it.
                RetVal = SortCheck()
                If RetVal = 0 Then
                    RetVal = HhaNowSave(1) '// 再表示しないのは0
                End If
                Beep()
            Case Else
                Call frmMSG.MsgOK("「" & SelMenu(Sel) & "」機能は現在使用できません。", "     「 編集 」の 作業選択", Me, 0, 0)
        End Select
        ' Saves the current focus target again without RetNowLine before the menu reappears.
        FocusStat(0)
        frmSelect.CancelBtnText = "戻る"
        GoTo nextEd
RtnEd:
    End Sub

    Private Sub tlbBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)


    End Sub
    Private Sub ComboKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Dim KeyCode As Short = e.KeyCode

        ' The modifier bits of KeyData sit above the low 16 bits; Shift+Ctrl gives &H30000 \
        ' &H10000 = 3, so Shift ends up as a 1/2/4 mask.
        Dim Shift As Short = e.KeyData \ &H10000
        ' ------------------------------------------------
        Select Case KeyCode
            ' Enter and Escape are consumed here and passed to EditTextBox to finish or cancel the
            ' grid edit.
            Case System.Windows.Forms.Keys.Enter, System.Windows.Forms.Keys.Escape
                e.Handled = True
                EditTextBox(Dgrid, sender, KeyCode, Shift)

            Case System.Windows.Forms.Keys.Down
                ' Down on the last item wraps to the first, and Up on the first wraps to the last.
                ' Handled is set only at the wrap, so other moves keep the default behaviour.
                ' KeyIdx is the item the key found: under Mono the selection has moved already.
                If KeyIdx = sender.items.count - 1 Then
                    sender.selectedindex = 0
                    e.Handled = True
                End If

            Case System.Windows.Forms.Keys.Up
                If KeyIdx = 0 Then
                    sender.selectedindex = sender.items.count - 1
                    e.Handled = True
                End If

            ' Every other key goes to InBox_KeyDown, the same handler the edit box uses.
            Case Else
                InBox_KeyDown(sender, e)

        End Select

    End Sub
    ' Mono's ComboBox moves the selection in its own KeyDown handler, before ComboKeyDown runs.
    Private KeyIdx As Integer
    Private Sub Combo_PreviewKeyDown(ByVal sender As Object, ByVal e As PreviewKeyDownEventArgs) Handles cboITEM_0.PreviewKeyDown, cboITEM_1.PreviewKeyDown, cboBrkDn.PreviewKeyDown, cboShop.PreviewKeyDown
        ' Captures the selection before KeyDown runs, so the wrap tests in ComboKeyDown see the
        ' index the key started from.
        KeyIdx = sender.SelectedIndex
    End Sub
    ''' <summary>
    ''' The Static sw flag drops nested calls while one is running. Tab goes to cmdITEM_Click only
    ''' when ItemInF is set and is ignored otherwise; other keys go to ComboKeyDown.
    ''' </summary>
    Private Sub cboITEM_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Static sw As Boolean = False
        Dim KeyCode As Short
        Dim Shift As Short

        If sw Then Exit Sub 'リエントあり
        sw = True
        KeyCode = e.KeyCode
        Shift = e.KeyData \ &H10000

        Select Case KeyCode

            Case System.Windows.Forms.Keys.Tab
                If ItemInF Then
                    e.Handled = True
                    Call cmdITEM_Click(cmdITEM, New System.EventArgs())
                End If

            Case Else
                ComboKeyDown(sender, e)
                '
        End Select
        sw = False
    End Sub

    Private Sub cboITEM_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

        'テキスト中のカーソノレ移動の為
        InBox_KeyPress(sender, e)

    End Sub


    Private Sub cboITEM_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs)
        If e.KeyCode = Keys.Tab Then
            ' Marks Tab as an input key so it reaches cboITEM_KeyDown instead of moving focus to
            ' the next control.
            e.IsInputKey = True
        End If
    End Sub

    Private Sub cboITEM_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The Tag holds the cboITEM array index, so the matching combo becomes the focus target.
        Dim idx As Short = sender.Tag
        'ｺﾝﾄﾛｰﾙフォーカスの設定
        Call KpFocus(cboITEM(idx))

    End Sub

    Private Sub cboITEM_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' A mouse click is handled as Enter, which commits the clicked item through ComboKeyDown.
        Call cboITEM_KeyDown(sender, New KeyEventArgs(Keys.Enter))
    End Sub

    Private Sub lstITEM_MouseClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        '   リストボックス「ITEM」を編集する
        Dim idx As Short = sender.tag
        ' The clicked index is read before cmdITEM_Click runs, then copied into the matching combo
        ' before Enter is simulated on it.
        Dim tmp As Short = sender.SelectedIndex

        Call cmdITEM_Click(cmdITEM, New System.EventArgs())
        cboITEM(idx).SelectedIndex = tmp
        Call cboITEM_KeyDown(cboITEM(idx), New KeyEventArgs(Keys.Enter))

    End Sub

    Private Sub cboBrkDn_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboBrkDn.Enter
    End Sub

    Private Sub cboBrkDn_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cboBrkDn.KeyPress
        'テキスト中のカーソノレ移動の為
        InBox_KeyPress(sender, e)

    End Sub

    Private Sub cboBrkDn_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cboBrkDn.MouseClick
        ' Same as cboITEM: a click counts as Enter.
        Call cboBrkDn_KeyDown(cboBrkDn, New KeyEventArgs(Keys.Enter))
    End Sub

    Private Sub cboBrkDn_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboBrkDn.GotFocus
        'ｺﾝﾄﾛｰﾙフォーカスの設定
        Call KpFocus(cboBrkDn)
    End Sub

    Private Sub cboBrkDn_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cboBrkDn.KeyDown


        ' Static re-entry flag: a KeyDown that arrives while one is already being handled is
        ' dropped.
        Static sw As Boolean = False

        If sw Then Exit Sub
        sw = True

        ComboKeyDown(sender, e)

        sw = False


    End Sub

    '=========================================================
    Private Sub cboShop_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cboShop.MouseClick
        ' A click on cboShop counts as Enter.
        Call cboShop_KeyDown(cboShop, New KeyEventArgs(Keys.Enter))

    End Sub
    Private Sub cboShop_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboShop.GotFocus

        'ｺﾝﾄﾛｰﾙフォーカスの設定
        Call KpFocus(cboShop)

    End Sub

    Private Sub cboShop_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cboShop.KeyDown

        ' Static re-entry flag, as in cboBrkDn_KeyDown.
        Static sw As Boolean = False

        If sw Then Exit Sub
        sw = True

        ComboKeyDown(sender, e)

        sw = False


    End Sub

    Private Sub cboShop_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cboShop.KeyPress
        'テキスト中のカーソノレ移動の為
        InBox_KeyPress(sender, e)
    End Sub


    ''' <summary>
    ''' Returns 0 when no sort is pending or the sort was done; a sort sets InDtChngF and clears
    ''' PreSortF. A nonzero MsgYesNo answer is returned as is, and PreSortF is left set.
    ''' </summary>
    Private Function SortCheck() As Short
        ' 前処理[ソート]があったらさせる
        'システムフラグヲｾｯﾄしてGridデータの確認処理

        Dim LngTmp As Short
        '==============================================
        '   GridデータのSortの確認
        '==============================================
        If PreSortF Then
            LngTmp = frmMSG.MsgYesNo("まず入出力ﾃﾞｰﾀを日付順に並び替えます。" & vbNewLine _
                                & "よろしいですか？", "前処理", Me, 0, 0, 0)
            If LngTmp Then GoTo RtnCheck
            ' Sorts only the rows up to NowDtQ, the count of data rows.
            InDtSort2(Dgrid, NowDtQ)
            InDtChngF = True
            PreSortF = False

        End If
RtnCheck:
        SortCheck = LngTmp
    End Function

    '＝＝＝ＷＯＲＫが切り替わった時、新らしいマスターを取得 ＝＝＝
    Public Function ReReadIoData(ByVal flag As Short, ByVal year As Short, ByVal Month As Short) As Short
        '機能：別のデータを読込む。
        Dim lbgBak As System.Drawing.Color
        Dim txbBak As System.Drawing.Color
        Dim ret As Short
        Dim lngTmp As Boolean
        Dim cleaMsg As String
        Dim cleaDsp As String
        With txtEdit
            ' Flag 0 with the displayed year and month means saving the current data, otherwise
            ' another month is loaded; the wording is used in both the prompt and the wait
            ' message.
            If flag = 0 _
            And year = HhaInf.DspYear2 _
            And Month = HhaInf.DspMonth2 Then
                cleaDsp = "強制書込み"
            Else
                cleaDsp = "別データ読込み"
            End If
            '
            cleaMsg = "入力済みﾃﾞｰﾀを日付順に並べ替えてから" _
                        & cleaDsp & "します。" & vbNewLine _
                        & "よろしいですか？"
            'GRIDセルカーソルを隠す
            With Dgrid
                ' With flag 1 the selection and edit-box colours are saved and set to white so the
                ' cursor is hidden; every exit below puts them back.
                If flag = 1 Then
                    lbgBak = .DefaultCellStyle.SelectionBackColor
                    txbBak = txtEdit.BackColor
                    .DefaultCellStyle.SelectionBackColor = Color.White
                    txtEdit.BackColor = Color.White
                    System.Windows.Forms.Application.DoEvents()


                End If
                If PreSortF Then
                    ret = frmMSG.MsgYesNo(cleaMsg, "並べ替え確認", Me, 0, 0, 0)
                    ' A nonzero answer skips ChangeHha, and the function returns -1.
                    If ret Then
                        If flag = 1 Then
                            .DefaultCellStyle.SelectionBackColor = lbgBak
                            txtEdit.BackColor = txbBak
                        End If
                        GoTo RtnReWrite
                    End If
                    InDtSort2(Dgrid, NowDtQ)
                    System.Windows.Forms.Application.DoEvents()

                    InDtChngF = True
                    PreSortF = False
                End If

                Call frmMSG.MsgOn(vbNewLine & "しばらくお待ちください。", cleaDsp & "中...")

                ' The previous NonScrlF is saved and restored after ChangeHha, so a caller that
                ' already set it keeps its value.
                lngTmp = NonScrlF
                NonScrlF = True

                ret = ChangeHha(flag, year, Month)

                .Refresh()
                System.Windows.Forms.Application.DoEvents()

                NonScrlF = lngTmp
                'セルカーソル表示を戻す
                Call frmMSG.MsgOff()
                If flag = 1 Then
                    .DefaultCellStyle.SelectionBackColor = lbgBak
                    txtEdit.BackColor = txbBak
                End If
            End With
        End With
RtnReWrite:
        ' Any nonzero result, from the prompt or from ChangeHha, becomes -1; otherwise 0.
        If ret Then Return (-1)
        Return (0)
    End Function

    '＝＝＝フォーカス位置を設定する

    Private Sub FocusStat(ByVal flag As Short)

        'フォーカス位置の保持
        'Flag=0で程度以上でない時読出し
        'flag=1 則処理の時ｾｰﾌﾞする
        'flag=2で復活する
        If flag = 1 Then
            System.Windows.Forms.Application.DoEvents()

            ' Before saving, flag 1 moves an open edit box back to its grid line, so the saved
            ' focus is not a text box about to close.
            If InBoxOnlyF Then
                Call RetNowLine(Dgrid)
            End If
            System.Windows.Forms.Application.DoEvents()
        End If


        ' There is only one saved slot, so a second save before a restore overwrites the first.
        If flag < 2 Then
            KpFocusCtrl = FocusCtrl
        Else '復活
            FocusCtrl = KpFocusCtrl
            ' The restored control is made visible first, because Focus has no effect on a hidden
            ' control.
            FocusCtrl.Visible = True
            FocusCtrl.Focus()

        End If

    End Sub
    ''' <summary>
    ''' Builds a yyyymmdd number from the row's first three data columns, with the year stored as an
    ''' offset from 2000; values 24, 3, 5 give 20240305, which orders dates numerically.
    ''' </summary>
    Private Function GetGridDate(ByVal row As Short) As Integer
        Dim ret, d, m, y As Integer
        Dim GridColumn As Short
        With Dgrid
            GridColumn = .GetColNm(1)
            y = CInt(.Item(GridColumn, row).Value) + 2000
            m = .Item(GridColumn + 1, row).Value
            d = .Item(GridColumn + 2, row).Value
        End With
        ret = y * 10000 + m * 100 + d
        Return (ret)
    End Function

End Class
