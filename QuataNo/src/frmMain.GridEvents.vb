' Keeps the grid's cursor and scroll position inside the loaded data rows and switches between
' selecting cells and typing into the txtEdit box. When the view or cursor goes past the first or
' last loaded row, it calls ReReadIoData with -1 or 1 to load more rows, or beeps and puts the
' cursor back. NowDtQ is the data number of the last filled row, and DataPosF tells whether more
' rows can be read. NonScrlF and bb stop the scroll handler and CsrPosCheck from running again
' inside themselves while they move the cell. Navigation keys go through Dgrid_KeyCheck, then
' NextCellPos, then CsrPosCheck, and keys typed in the box go through txtEdit_KeyDown to
' EditTextBox.
Option Strict Off
Option Explicit On

Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

    Private Sub Dgrid_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles Dgrid.Scroll
        Dim w, RowNum As Short
        Dim r, DtSaveMin, FrstRow, LastRow As Integer
        Dim c As Integer

        ' Paging is for the vertical bar: Mono also raises Scroll for the horizontal one on resize.
        If NonScrlF Or Dgrid.InitializingFlag Or e.ScrollOrientation = ScrollOrientation.HorizontalScroll Then Exit Sub

        '*** データ授受 ***
        If InBoxOnlyF Then
            ' GetEdData returns 1 to keep the user in the box, so the cursor goes back to
            ' NowInCol/NowInRow. Any other non-zero value cancels the scroll, and only 0 commits
            ' the edit and leaves input mode.
            w = GetEdData()
            If w = 1 Then
                Dgrid.CurrentCell = Dgrid.Item(NowInCol, NowInRow)
                Exit Sub
            ElseIf w <> 0 Then
                Exit Sub
            Else
                InModeToSelMode()
            End If
        End If

        '*** 二重呼びの防止対策 ***
        NonScrlF = True

        ' Every branch below sets CurrentCell or FirstDisplayedScrollingRowIndex, and either one
        ' can raise Scroll again; NonScrlF makes that nested call return at once.
        With Dgrid
            '*** 初期処理 ***
            RowNum = .DisplayedRowCount(False) '表示行数
            r = .CurrentCell.RowIndex  'カレントセルの行位置をrに設定
            c = .CurrentCell.ColumnIndex  'カレントセルの列位置をcに設定
            FrstRow = .FirstDisplayedScrollingRowIndex
            ' This is the current row's 1-based place in the visible window, for example r=15 and
            ' FrstRow=10 give 6. Below 1 means the cursor is above the view, and above RowNum
            ' means it is below the view.
            LastRow = r - FrstRow + 1 '一番下の行Index

            '*** データ行位置による処理の切り分け ***
            If .GetDataY(FrstRow) > NowDtQ Then
                '*** ☆未来の場合の処理 ***
                .FirstDisplayedScrollingRowIndex = .GetRowNm(NowDtQ)

                ' FirstDisplayedScrollingRowIndex is read again because the grid may not have
                ' scrolled exactly to the requested row. DoEvents then lets the scroll repaint
                ' before the cursor moves.
                FrstRow = .FirstDisplayedScrollingRowIndex  '再チェック
                Application.DoEvents()

                If Math.Abs(DataPosF) = 2 Then
                    '*** Ｇｒｉｄの先頭行が今日の翌日の場合 ***
                    .CurrentCell = .Item(c, FrstRow)
                    ' If the first data column of that row holds no number, the row is still
                    ' empty, so a new line is started there.
                    If Val(.Item(.GetColNm(1), FrstRow).Value) = 0 Then RetNewLine(Dgrid)
                Else
                    '*** それ以外の場合 ***
                    w = SelReRead(1) ' 再読込要求受け付け
                    ' A read is attempted only when SelReRead accepts it. A refusal is turned into
                    ' -1 so it follows the same beep path as a failed read.
                    If w = 0 Then
                        w = ReReadIoData(1, 0, 0)
                    Else
                        w = -1
                    End If

                    If w <> 0 Then
                        .CurrentCell = .Item(c, FrstRow)
                        Beep()
                    Else
                        ' A successful read replaces the rows in the grid, so the top row is read
                        ' again before the cursor is placed one row below it.
                        FrstRow = .FirstDisplayedScrollingRowIndex  '再チェック
                        .CurrentCell = .Item(c, FrstRow + 1)
                    End If
                End If

            ' Data number 1 is the opening-balance row and 0 is above the data. Scrolling up to
            ' either asks for earlier records. The two branches below run the same steps, and the
            ' condition only sets which comment applies.
            ElseIf .GetDataY(FrstRow) < 2 Then
                '*** ☆過去の場合の処理 ***
                If .GetDataY(FrstRow) = 1 And r = FrstRow + 1 Then
                    '*** 気を利かせてｶﾚﾝﾄｾﾙを移動させる場合 ***
                    If DataPosF < 0 Then
                        'ﾃﾞｰﾀのあるのはＨＨＡ[0]だけの場合
                        .CurrentCell = .Item(c, FrstRow + 1)
                    Else
                        w = SelReRead(-1) ' 再読込要求受け付け
                        If w = 0 Then
                            w = ReReadIoData(-1, 0, 0)
                        Else
                            w = -1
                        End If

                        If w <> 0 Then
                            .CurrentCell = .Item(c, FrstRow + 1)
                            Beep()
                        Else
                            FrstRow = .FirstDisplayedScrollingRowIndex  '再チェック
                            .CurrentCell = .Item(c, FrstRow + 1)
                        End If
                    End If

                Else
                    '*** ｶﾚﾝﾄｾﾙを移動させない場合 ***
                    If DataPosF < 0 Then
                        'ﾃﾞｰﾀのあるのはＨＨＡ[0]だけの場合
                        .CurrentCell = .Item(c, FrstRow + 1)
                    Else
                        w = SelReRead(-1) ' 再読込要求受け付け
                        If w = 0 Then
                            w = ReReadIoData(-1, 0, 0)
                        Else
                            w = -1
                        End If

                        If w <> 0 Then
                            .CurrentCell = .Item(c, FrstRow + 1)
                            Beep()
                        Else
                            FrstRow = .FirstDisplayedScrollingRowIndex  '再チェック
                            .CurrentCell = .Item(c, FrstRow + 1)
                        End If
                    End If
                End If

            ElseIf LastRow > RowNum Then
                '*** 再計算で下にスクロールバーが表示される場合 ***
                .CurrentCell = .Item(c, FrstRow)

            ElseIf LastRow < 1 Then
                '*** カレント行が一番上にある場合 ***
                DtSaveMin = IsMin(FrstRow + RowNum - 1, .GetRowNm(NowDtQ))
                ' When the cursor has scrolled above the view, IsMin chooses between the last
                ' visible row and NowDtQ's row, so the cursor comes back into view.
                .CurrentCell = .Item(c, DtSaveMin)

            End If

        End With

        '*** 二重呼びの防止対策 ***
        NonScrlF = False

    End Sub

    ''' <summary>
    ''' Compares the row with the grid row of data number NowDtQ+1, the first empty row. For
    ''' example, if that row is 20, then row 20 returns 1, row 25 returns 2 and row 5 returns 0.
    ''' </summary>
    Private Function CheckNewLine(ByVal RowIndex As Integer) As Short
        '----------------------------------------------------------------------------
        '   機能　　：　入力位置が新行か調べる
        '
        '   返送値　：  0   = 過去　
        '               1   = 今日の次の行
        '               2   = それ以降(未来）
        '----------------------------------------------------------------------------
        Dim R As Integer

        R = Dgrid.GetRowNm(NowDtQ + 1)
        If RowIndex = R Then
            Return 1
        ElseIf RowIndex > R Then
            Return 2
        Else
            Return 0
        End If

    End Function

    Private Sub Dgrid_CellBeginEdit(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs) Handles Dgrid.CellBeginEdit
        ' Mono starts the grid's own cell editor on a typed key whatever the edit mode: the edit box takes the keys.
        e.Cancel = (Dgrid.EditMode = DataGridViewEditMode.EditProgrammatically)
    End Sub

    Private Sub Dgrid_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Dgrid.KeyPress
        Dim KeyAsc As Short

        ' Printable characters (code 32 and up) switch the grid to input mode, and then the same
        ' character is sent again as a key stroke so it reaches the edit box. Control characters
        ' are ignored here.
        If CheckShopSkip() Then Exit Sub

        KeyAsc = Asc(e.KeyChar)
        Select Case KeyAsc
            Case Is >= 32
                SelModeToInMode()
                ' SendKeys treats these characters as modifiers or grouping, so each one is
                ' wrapped in braces to be typed as a literal.
                If "+^%~(){}[]".IndexOf(e.KeyChar) >= 0 Then
                    My.Computer.Keyboard.SendKeys("{" & e.KeyChar & "}")
                Else
                    My.Computer.Keyboard.SendKeys(e.KeyChar)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Result is set to 1 for every key this handler takes. Keys not listed leave Result unchanged.
    ''' Nothing runs until GridInitFlag is set.
    ''' </summary>
    Private Sub Dgrid_KeyCheck(ByVal KeyCode As System.Windows.Forms.Keys, ByVal shift As Short, ByVal ColIndex As Integer, ByVal RowIndex As Integer, ByRef Result As Integer) Handles Dgrid.KeyCheck
        Dim W As Short

        If GridInitFlag = False Then Exit Sub

        With Dgrid
            Select Case KeyCode
                Case Keys.PageUp, Keys.PageDown, Keys.End, Keys.Home, _
                     Keys.Left, Keys.Up, Keys.Right, Keys.Down

                    Result = 1
                    ' If NextCellPos returns 0, the cursor moves to ColIndex/RowIndex as
                    ' NextCellPos leaves them. A non-zero return means the move ran past the data,
                    ' so a new line is opened instead.
                    If NextCellPos(ColIndex, RowIndex, KeyCode, shift) = 0 Then
                        .CurrentCell = .Item(ColIndex, RowIndex)
                        Application.DoEvents()
                    Else
                        RetNewLine(Dgrid)
                        CsrPosCheck()
                        Exit Select
                    End If

                    CsrPosCheck()
                    ' Rows up to NowDtQ already hold data, so arriving on one of them returns to
                    ' selection mode.
                    If .CurrentCell.RowIndex <= .GetRowNm(NowDtQ) Then InModeToSelMode()

                    '*** Ｒｅｔｕｒｎ　Ｋｅｙ ***
                Case Keys.Enter 'Return
                    Result = 1
                    ' Enter on the first empty row or any row below it opens a new line, and on an
                    ' existing row it starts editing that row. Both column cases call RetNewLine.
                    W = CheckNewLine(RowIndex)
                    If W = 1 Then
                        '*** 今日のデータをセット ***
                        If .CurrentCell.ColumnIndex = .GetColNm(9) Then
                            '支払い処理の場合
                            RetNewLine(Dgrid)
                        Else
                            RetNewLine(Dgrid)
                        End If

                    ElseIf W = 2 Then
                        '*** 今日以降は一発で新行 ***
                        RetNewLine(Dgrid)
                    Else
                        SelModeToInMode()
                    End If

            End Select
        End With
    End Sub

    ''' <summary>
    ''' This guard is set while CsrPosCheck runs, because moving CurrentCell inside it can lead back
    ''' into it. With NowDtQ = 0 there is no data yet, so nothing is checked and 0 is returned.
    ''' </summary>
    Private bb As Boolean
    ''' <summary>
    ''' Returns 1 when it had to move the cursor or beep, otherwise 0.
    ''' </summary>
    Private Function CsrPosCheck() As Short
        Dim BaseLib As Short
        Dim WkStr As String
        Dim result As Short
        Dim DateX, DataY As Integer
        Dim DataXNo, DataYNo As Short
        Dim d As DataGrid205.DataGrid205
        Dim e As TextBox

        If bb Then Exit Function
        If NowDtQ = 0 Then Exit Function
        bb = True

        d = Dgrid
        e = txtEdit
        result = 0
        With d
            DateX = .CurrentCell.ColumnIndex
            DataY = .CurrentCell.RowIndex
            DataXNo = .GetDataX(DateX)
            DataYNo = .GetDataY(DataY)

            ' Data columns go up to 9, so a cursor further right is moved one column left.
            If DataXNo > 9 Then
                .CurrentCell = .Item(DateX - 1, DataY)
                result = 1

            ElseIf DataYNo = 1 Then
                '*** 初期データの入力 ***
                If DataPosF < 0 Then
                    '初期残高の変更
                    If DataXNo = 9 AndAlso frmMSG.MsgYesNo("初期残高を変更してもよろしいですか ?", "初期残高 変更", Me, 0, 0, 0) = 0 Then
                        ' The input box starts with the current opening balance, cut to 9
                        ' characters by LeftAsc. The new balance is stored only if both dialogs
                        ' return 0.
                        WkStr = LeftAsc(Format(HHA(0).Blnc), 9)

                        If frmMSG.Input205(WkStr, "初期残高を変更してください。", "初期残高 変更", _
                                           Me, 0, 0, "0", 0) = 0 Then
                            FocusStat(0)
                            SetFirstBlnc(d, Val(WkStr))
                            ' The grid data is marked as changed. FocusStat(0) and FocusStat(2)
                            ' surround the update the same way they surround the help window.
                            InDtChngF = True
                            Application.DoEvents()
                            FocusStat(2)
                        End If
                    End If
                    ' Whether the balance was changed or not, the cursor leaves the
                    ' opening-balance row and moves one row down.
                    Beep()
                    .CurrentCell = .Item(DateX, DataY + 1)
                    result = 1

                Else
                    '*** ☆過去のモノを見ようとした時の処理 ***
                    BaseLib = ReReadIoData(-1, 0, 0)
                    If BaseLib <> 0 Then
                        Beep()
                        .CurrentCell = .Item(DateX, DataY + 1)
                        result = 1
                    End If
                End If

            ElseIf DataYNo > NowDtQ Then
                '*** ☆将来の入力の場合の処理 ***
                If Math.Abs(DataPosF) = 2 Then
                    ' Only the first empty row (NowDtQ+1) can take input. Further down, RetNewLine
                    ' pulls the cursor back to that row and the code beeps.
                    If DataYNo > NowDtQ + 1 Then
                        RetNewLine(d)
                        Beep()
                        Application.DoEvents()
                        result = 1
                    End If

                Else
                    ' If no later records can be read, the cursor goes back to the last filled
                    ' row.
                    BaseLib = ReReadIoData(1, 0, 0)
                    If BaseLib <> 0 Then
                        DataY = .GetRowNm(NowDtQ)
                        .CurrentCell = .Item(DateX, DataY)
                        Beep()
                        result = 1
                    End If
                End If

            End If
        End With

        bb = False
        CsrPosCheck = result
    End Function

    Private Sub txtEdit_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEdit.Enter
        InBox_Enter(sender, e)
    End Sub

    Private Sub txtEdit_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtEdit.KeyPress
        InBox_KeyPress(sender, e)
    End Sub

    Private Sub txtEdit_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtEdit.KeyDown
        Dim KeyCode, shift As Short

        KeyCode = e.KeyCode
        ' The modifier flags sit above bit 16 of KeyData, so this gives Shift=1, Ctrl=2 and Alt=4.
        ' For example, Shift+Tab (&H10009) gives 1.
        shift = CShort((e.KeyData \ &H10000))

        If Key205.Type = 1 AndAlso KeyCode = Keys.Insert Then
            Key205.InsMode = Not Key205.InsMode : Exit Sub
        End If

        '*** 左キー、右キーとカーソル位置の状況の対応 ***
        If KeyCode = Keys.Left And txtEdit.SelectionStart = 0 Then
            KeyCode = Keys.Enter : shift = 1
        End If
        If KeyCode = Keys.Right And txtEdit.SelectionStart + 1 > Len(txtEdit.Text) Then
            KeyCode = 13
        End If


        '*** カーソル上下キーをInBoxとして処理しない ***
        Select Case KeyCode
            ' These keys are marked handled so the TextBox does not act on them itself.
            ' EditTextBox still gets them after this.
            Case Keys.Down, Keys.Up
                e.Handled = True
            Case Keys.Return, Keys.Escape
                e.Handled = True
        End Select

        '*** EditMode中のテキストボックス制御 ***
        EditTextBox(Dgrid, txtEdit, KeyCode, shift)
    End Sub

    Private Sub cmdAccSel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAccSel.Click
        Dim bt As Short

        ' A non-zero value from InDataRegEnd(2) means the pending input was not closed, so the
        ' account selection does not open.
        bt = InDataRegEnd(2)
        If bt <> 0 Then Exit Sub

        MenuSel = 1900 '科目コードの選択
        WorkSelPrcs()
    End Sub

    Private Sub cmdSubHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSubHelp.Click
        Dim w As Short
        Dim c As Short

        FocusStat(0)

        ' The help topic depends on the context: 100 when not typing in the box, otherwise 101 to
        ' 105 by data column (1 to 3, 4, 5, 6, anything else).
        If InBoxOnlyF = False Then
            w = 100
        Else
            c = Dgrid.GetDataX(Dgrid.CurrentCell.ColumnIndex)

            Select Case c
                Case 1 To 3
                    w = 101
                Case 4
                    w = 102
                Case 5
                    w = 103
                Case 6
                    w = 104
                Case Else
                    w = 105
            End Select
        End If
        Beep()
        ShowHhelpCT(Me.Handle.ToInt32, SubHelpFile, w)
        If HelpNonFocusF = False Then
            ' Unless HelpNonFocusF is set, the form keeps handling messages and waits until
            ' HelpFocusOnFlag is cleared.
            Do While HelpFocusOnFlag = True
                Application.DoEvents()
            Loop
        End If
        FocusStat(2)
    End Sub

    Private Sub cmdDiary_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDiary.Click
        Dim sd As String
        Dim r, c As Integer

        If InDataRegEnd(2) Then Exit Sub

        With Dgrid
            c = .GetColNm(1)
            r = .CurrentCell.RowIndex

            ' If the row under the cursor is empty in the first data column, today's date is used.
            ' Otherwise a yyyyMMdd string is built from the three columns starting at GetColNm(1),
            ' padding each value to two digits (9 becomes "09") after "20".
            If IsNothing(.Item(c, r + 1).Value) Then

                sd = Format(Today, "yyyyMMdd")
            Else
                sd = "20" & _
                     Format(Val(.Item(c, r).Value), "00") & _
                     Format(Val(.Item(c + 1, r).Value), "00") & _
                     Format(Val(.Item(c + 2, r).Value), "00")
            End If
        End With

        Hha_Diary.DiaryPrcs(sd)
        Dgrid.Focus()
    End Sub

    Private Sub lblAccName_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblAccName.Click
        Call cmdAccSel.PerformClick()
    End Sub

    Private Sub Dgrid_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Dgrid.CellEnter

    End Sub

    Private Sub Dgrid_CellLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Dgrid.CellLeave

    End Sub

    Private Sub Dgrid_CheckInData(ByRef InData As String, ByVal DataX As Integer, ByVal DataY As Integer, ByRef Result As Integer) Handles Dgrid.CheckInData

    End Sub


End Class
