' Handles editing and navigation for the main form's journal grid Dgrid: sorting rows by date,
' jumping to a date, moving the cursor with keys, committing an edited cell, and keeping rows tied
' to the two linked item names in step with the AccLink buffer. A key press flows through
' EditTextBox, which calls GetEdData to validate and store the edit (CheckInData, CnvInData), then
' LinkEdData and AccLinkDelAndNew to update the link buffer, and finally NextCellPos to pick the
' next cell. The methods share form state: NowInCol/NowInRow name the cell being edited, NowDtQ
' counts data rows, DataPosF marks new-line entry when its absolute value is 2, and InBoxOnlyF,
' AccLinkOnFlag, InOutRowF and AccInf steer the branches. GetEdData must run before the cursor
' moves, because it reads and writes the cell at NowInCol/NowInRow. The grid's GetDataX/GetDataY
' turn grid positions into data column and row numbers, and GetColNm/GetRowNm turn them back.
Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form


    '+--------------------------------------------------------------------------------------------------+
    '|								日付による並び替え                                                  |
    '+--------------------------------------------------------------------------------------------------+
    Private Sub IoSort()

        ' MsgRet 0 is the only value that leads to sorting. When the rows are already in order it
        ' is forced to 1, so the message is shown and nothing else happens.
        Dim MsgRet As Short

        If PreSortF = False Then
            MsgRet = 1
            frmMSG.MsgOK("並び替えは完了しています。", "並び替え", Me, 0, 0)
        Else
            MsgRet = frmMSG.MsgYesNo("日付順に並び替えをします。" & vbCrLf & _
                                        "よろしいですか？", "並び替え", Me, 0, 0, 0)
        End If

        If MsgRet = 0 Then
            ' Sorts the first NowDtQ rows. Clearing PreSortF makes the next call only report that
            ' sorting is done, and InDtChngF marks the data as changed.
            InDtSort2(Dgrid, NowDtQ)
            PreSortF = False
            InDtChngF = True
            FocusCtrl = Dgrid
            FocusCtrl.Visible = True
            FocusCtrl.Focus()
        End If


    End Sub


    '+------------------------------------------------------------------+
    '|        行の移動                                                   |
    '+------------------------------------------------------------------+
    Private Sub LineMove(ByVal year As Short, ByVal Month As Short, ByVal day As Short)


        ' Finds the row for the given date and makes it current. When PreSortF is False the rows
        ' are taken as sorted, so the search stops at the first row dated after the target and
        ' steps back one row. When they are unsorted only an exact match stops it, and otherwise
        ' the last row is used.
        Dim CK_COL, ck_row As Integer
        Dim i As Integer
        Dim f1, f2, f3 As Boolean

        With Dgrid
            CK_COL = .GetColNm(1)

            For i = 1 To NowDtQ

                ck_row = .GetRowNm(i)

                ' The grid stores the year as an offset from 2000, so a cell holding 24 matches
                ' year 2024.
                If (Val(.Item(CK_COL, ck_row).Value) + 2000) = year Then
                    If Val(.Item(CK_COL + 1, ck_row).Value) = Month Then
                        If Val(.Item(CK_COL + 2, ck_row).Value) = day Then
                            Exit For
                        ElseIf PreSortF = False Then
                            ' Example with sorted rows 2024/3/1, 2024/3/5 and 2024/4/2 and a
                            ' target of 2024/3/10: rows 1 and 2 have earlier days, row 3 has a
                            ' later month, so i becomes 3 - 1 = 2 and row 2 is selected.
                            f1 = Val(.Item(CK_COL + 2, ck_row).Value) > day
                            If f1 = True Then
                                i = i - 1
                                Exit For
                            End If
                        End If
                    Else

                        If PreSortF = False Then
                            f2 = Val(.Item(CK_COL + 1, ck_row).Value) > Month
                            If f2 = True Then
                                i = i - 1
                                Exit For
                            End If
                        End If
                    End If
                Else
                    If PreSortF = False Then
                        f3 = (Val(.Item(CK_COL, ck_row).Value) + 2000) > year
                        If f3 = True Then
                            i = i - 1
                            Exit For
                        End If
                    End If
                End If
            Next i

            ' If the loop runs out, i is NowDtQ + 1. If the first row is already later, i is 0.
            ' Both are clamped into 1..NowDtQ before GetRowNm is called.
            If i > NowDtQ Then
                i = NowDtQ
            ElseIf i < 1 Then
                i = 1
            End If

            ck_row = .GetRowNm(i)
            ' The cursor lands on data column 3 of the found row, and that row is scrolled to the
            ' top.
            .CurrentCell = .Item(.GetColNm(3), ck_row)
            .FirstDisplayedScrollingRowIndex = ck_row

        End With


    End Sub

    '+------------------------------------------------------------------+
    '|        前行の店舗が口座連動か？			            		    |
    '+------------------------------------------------------------------+
    Private Function CheckShopSkip() As Short

        ' Applies CheckShopSkip2 to the grid's current cell.
        CheckShopSkip = CheckShopSkip2(Dgrid.CurrentCell.ColumnIndex, Dgrid.CurrentCell.RowIndex)

    End Function

    ''' <summary>
    ''' Returns 1 only when account linking is on, the given grid column is data column 6 (which
    ''' receives the account display name on linked rows), and the row holds one of the two linked
    ''' item names. NextCellPos uses this to step over that cell.
    ''' </summary>
    Private Function CheckShopSkip2(ByVal col As Integer, ByVal row As Integer) As Short

        Dim WorkI As Short

        CheckShopSkip2 = 0
        If AccLinkOnFlag = True Then

            With Dgrid
                If .GetDataX(col) = 6 Then
                    WorkI = CheckAccRow(row)
                    If WorkI <> 0 Then
                        CheckShopSkip2 = 1
                    End If
                End If
            End With
        End If

    End Function

    '+------------------------------------------------------------------+
    '|        共通費計算行か？			                    		    |
    '|        Grid = 1-6    Return 0-2    0:L計算行以外 1=AccLink1 2=2       |
    '+------------------------------------------------------------------+
    Public Function CheckAccRow(ByVal row As Short) As Short

        Dim WorkS As String

        With Dgrid
            ' Compares the right-trimmed text of data column 4 exactly. Leading spaces or any
            ' other difference give 0.
            WorkS = RTrim(.Item(.GetColNm(4), row).Value)
            If WorkS = ItemNameAcc(0) Then
                CheckAccRow = 1
            ElseIf WorkS = ItemNameAcc(1) Then
                CheckAccRow = 2
            Else
                CheckAccRow = 0
            End If
        End With


    End Function
    '+------------------------------------------------------------------+
    '|            Next Cell Position Set Up                             |
    '|                   Col = 10〜17                                  |
    '+------------------------------------------------------------------+
    Private Function NextCellPos(ByRef Col As Integer, ByRef Row As Integer, ByVal KeyCode As Short, Optional ByVal Shift As Short = 0) As Short


        ' Works on copies and writes them back to the ByRef Col/Row at the end, even when it
        ' returns 1. A return of 1 tells the caller to go to the new-entry line instead of the
        ' computed cell.
        Dim temp_col As Integer = Col
        Dim temp_row As Integer = Row

        NextCellPos = 0

        With Dgrid

            Dim StartCol As Integer
            Dim DataRow As Integer

            StartCol = .GetDataX(temp_col)
            DataRow = .GetDataY(temp_row)

            Select Case KeyCode
                Case Keys.Enter, Keys.Right, Keys.Left
                    ' Forward move unless Shift is 1 or the key is Left. ColMax is the last data
                    ' column the cursor may reach on this row. In box-only mode, data column 7 is
                    ' a stop when it holds a nonzero value and passable when it is zero.
                    If Shift <> 1 And KeyCode <> Keys.Left Then
                        Dim ColMax As Integer
                        If InBoxOnlyF = True Then
                            If StartCol = 7 Then

                                If Val(.CurrentCell.Value) = 0 Then

                                    ColMax = 8

                                Else

                                    ColMax = 7

                                End If
                            Else

                                ' Example: in box-only mode with the cursor on data column 7
                                ' holding a nonzero amount, ColMax is 7, so 7 < 7 fails and the
                                ' cursor wraps to data column 3 of the next row.
                                ColMax = 8

                            End If

                        Else
                            ColMax = 9
                        End If

                        If StartCol < ColMax Then
                            temp_col = temp_col + 1
                            ' After stepping right, the account-name cell of a linked row is
                            ' jumped over, and in box-only mode data column 7 is also skipped when
                            ' InOutRowF is 1.
                            If CheckShopSkip2(temp_col, temp_row) = 1 Then
                                temp_col = temp_col + 1
                            End If
                            If InBoxOnlyF = True Then
                                If .GetDataX(temp_col) = 7 Then
                                    If InOutRowF = 1 Then
                                        temp_col = temp_col + 1
                                    End If
                                End If
                            End If


                        ElseIf InBoxOnlyF = True Then
                            If temp_row < (.RowCount - 1) Then
                                temp_row = temp_row + 1
                                DataRow = .GetDataY(temp_row)
                                ' Wrapping onto a row past the last data row while in new-line
                                ' entry returns 1 instead of placing the cursor there.
                                If DataRow > NowDtQ And Math.Abs(DataPosF) = 2 Then
                                    NextCellPos = 1
                                Else
                                    temp_col = .GetColNm(3)
                                End If
                            End If
                        End If

                    ElseIf Col > .FixedColCount Then
                        temp_col = temp_col - 1

                        If CheckShopSkip2(temp_col, temp_row) = 1 Then
                            temp_col = temp_col - 1
                        End If
                    ElseIf InBoxOnlyF = True Then


                        If temp_row > 0 Then
                            temp_row = temp_row - 1
                            temp_col = .GetColNm(1)
                        End If
                    End If
                Case Keys.Up
                    If temp_row > 0 Then    '０行目もヘッダーは含まれない
                        temp_row = temp_row - 1    '0行目もヘッダーは含まれない
                    End If

                Case Keys.Down
                    ' Stops one row short of RowCount - 1 because the grid's final row is the
                    ' new-row placeholder. Pressing Down on the last real row asks the caller for
                    ' the new-entry line.
                    If temp_row < (.RowCount - 2) Then '最終行は"*"
                        temp_row = temp_row + 1
                    ElseIf InBoxOnlyF = True Then
                        NextCellPos = 1
                    Else
                        NextCellPos = 1
                    End If
                Case Keys.PageUp
                    temp_row = .GetRowNm(1)
                Case Keys.PageDown
                    ' During new-line entry, PageDown (and End with Shift 2) return 1 rather than
                    ' moving. Otherwise they go to the last data row.
                    If Math.Abs(DataPosF) = 2 Then
                        NextCellPos = 1
                    Else
                        temp_row = .GetRowNm(NowDtQ)
                    End If
                Case Keys.Home
                    temp_col = .GetColNm(1)
                    If Shift = 2 Then
                        temp_row = .GetRowNm(1)   '0行目
                    End If
                Case Keys.End
                    temp_col = .GetColNm(9)
                    If Shift = 2 Then
                        If Math.Abs(DataPosF) = 2 Then
                            NextCellPos = 1
                        Else
                            temp_row = .GetRowNm(NowDtQ)
                        End If
                    End If

            End Select

        End With

        Col = temp_col
        Row = temp_row

    End Function

    '+------------------------------------------------------------------+
    '    Enter Key Process
    '			TbSelF	true = Table Selected    false = Data Edit
    '
    '   RetF    0=Retern    -1=Err Retn     -2=Cansel
    '+------------------------------------------------------------------+
    Private Sub EditTextBox(ByRef Grid As DataGrid205.DataGrid205, ByRef Ed As Object, ByVal KeyCode As Short, ByVal Shift As Short)
        Dim InOutNmF As Integer    '入出金名を入れる行
        Dim temp_col, temp_row As Integer
        Dim WorkS As Short


        With Grid

            Select Case KeyCode
                Case Keys.Escape
                    ' Escape discards the edit. In new-line entry the new line is reset, otherwise
                    ' the current line is restored from its saved data.
                    If Math.Abs(DataPosF) = 2 Then
                        RetNewLine(Grid)
                    Else
                        RetNowLine(Grid)
                    End If
                    Exit Sub

                ' Only Enter, Up and Down commit an edit. All other keys return without touching
                ' the cell.
                Case Keys.Enter, Keys.Up, Keys.Down
                Case Else
                    Exit Sub
            End Select
            ' The cursor moves only when GetEdData returns 0. On a rejection or cancel the cell
            ' and mode are left as GetEdData set them.
            WorkS = GetEdData()
            If WorkS = 0 Then
                temp_col = .CurrentCell.ColumnIndex
                temp_row = .CurrentCell.RowIndex
                If NextCellPos(temp_col, temp_row, KeyCode, Shift) = 0 Then
                    ' NonScrlF is True only while CurrentCell is being assigned here.
                    NonScrlF = True
                    .CurrentCell = .Item(temp_col, temp_row)
                    NonScrlF = False
                Else
                    RetNewLine(Grid)
                End If
                CsrPosCheck()

                ' After the move, a cursor within the stored data rows switches to selection mode,
                ' and one below them switches to input mode.
                If temp_row <= Grid.GetRowNm(NowDtQ) Then
                    InModeToSelMode()
                Else
                    SelModeToInMode()
                End If
            End If
        End With

    End Sub

    '+------------------------------------------------------------------+
    '|            Get Grid Data                                         |
    '|                   Col = 10〜17                                  |
    '+------------------------------------------------------------------+
    Private Function GetEdData() As Short

        ' Commits the cell at NowInCol/NowInRow. The value comes from a table pick when TbSelF is
        ' True, and from txtEdit otherwise. Returns CheckInData's code: 0 means stored, 1 means
        ' rejected, 2 means the text box was reloaded from the cell, and -1 means the line was
        ' rolled back. The early exits return -1, or -2 when RegEndF is set.
        Dim KpDt As String
        Dim WorkS As String
        Dim WorkI As Short
        Dim EdBox As TextBox
        Dim RetF As Short
        Dim col As Short
        Dim SelKpF As Boolean
        Dim KptDataCol As Short
        Dim ChngAcc As Short
        Dim AccNm As Short
        Dim IoColA As Short
        Dim IoColB As Short
        Dim ChngFlag As Short
        Dim WorkSt2 As String
        Dim Grid As DataGrid205.DataGrid205
        Dim TbF As Boolean

        KpDt = ""
        RetF = 0


        Grid = Dgrid
        With Grid
            EdBox = txtEdit
            TbF = TbSelF
            If TbF = True Then
                col = .GetDataX(NowInCol)
                ' TableDsp fills KpDt with the chosen table entry for the current data column.
                TableDsp(Grid, KpDt, col, 1)
                If IT.MxItSelF = 1 Then
                    ' With the matrix option on and nothing chosen for data column 4, frmTblMx
                    ' picks the item and a breakdown together. The breakdown waits in MxBrkDn for
                    ' the second loop pass, and SelKpF remembers that it is pending.
                    If col = 4 And RTrim(KpDt) = "" Then
                        SelKpF = True
                        AllTbBoxOff()          '全てのテーブルボックスをＯＦＦ
                        ' The starting direction is InOutRowF, or InOutBoxF when InOutRowF is
                        ' negative. It becomes the row's direction only if the pick succeeds.
                        KptDataCol = InOutRowF
                        If KptDataCol < 0 Then
                            KptDataCol = InOutBoxF
                        End If
                        RetF = frmTblMx.GetTblMX(KptDataCol, KpDt, MxBrkDn)
                        If RetF <> 0 Then
                            SelKpF = False
                        Else
                            InOutRowF = KptDataCol
                        End If
                    End If
                End If

                If col = 4 Then
                    ' Choosing either linked item name requires an account. The loop repeats the
                    ' account choice until CheckAccNm accepts one or the user cancels.
                    If RTrim(KpDt) = ItemNameAcc(0) Or _
                       RTrim(KpDt) = ItemNameAcc(1) Then
                        If AccLinkOnFlag = True Then
                            Do
                                WorkSt2 = RTrim(.Item(.GetColNm(6), NowInRow).Value)
                                'まず表示データ選択
                                If CheckAccRow(NowInRow) <> 0 Then
                                    ' For a row that is already linked, the account currently
                                    ' shown in data column 6 is preselected through AccInf.LastNm.
                                    WorkI = AccNameSrch(GetAccName(WorkSt2), AccInf)
                                    If WorkI >= 0 Then
                                        WorkI = GetAccDspNm(AccInf, WorkI)
                                        If WorkI >= 0 Then AccInf.LastNm = WorkI
                                    End If
                                End If

                                WorkI = AccNameSel(AccInf)
                                If WorkI < 0 Then
                                    If RegEndF = True Then
                                        GetEdData = -2
                                    Else
                                        SelModeToInMode()
                                        GetEdData = -1
                                    End If

                                    Exit Function
                                End If

                                ' When CheckAccNm returns False the choice is kept. Index 0 is the
                                ' cash entry, and index n maps to AccInf.AccName(n - 1).
                                If CheckAccNm(WorkI, Grid) = False Then
                                    If WorkI = 0 Then
                                        WorkS = "現金"
                                    Else
                                        WorkS = AccInf.AccName(WorkI - 1)
                                    End If
                                    WorkS = GetAccDspName(WorkS)

                                    If WorkSt2 <> WorkS Then
                                        If CheckAccRow(NowInRow) <> 0 Then
                                            ' ChngAcc is set only when an already linked row
                                            ' changes its account. LinkEdData then rebuilds the
                                            ' link entry for that row.
                                            ChngAcc = 1
                                        End If
                                        .Item(.GetColNm(6), NowInRow).Value = WorkS

                                    End If
                                    Exit Do
                                End If

                                ' With a single account, a refused choice would be offered again
                                ' with nothing else to pick, so the edit is abandoned.
                                If AccInf.AccQ = 1 Then
                                    SelModeToInMode()
                                    GetEdData = -1
                                    Exit Function
                                End If

                            Loop

                            '--- 入出金額は０でなければならない
                            IoColA = .GetColNm(8)    '摘要col +1
                            IoColB = .GetColNm(7)    '入金col +0
                            ChngFlag = 0

                            ' Moves the amount into the column that matches the direction.
                            ' Example: with InOutRowF 0 and 5,000 in data column 8, data column 7
                            ' becomes 5,000, column 8 becomes the formatted zero, and SetBlnc
                            ' recomputes the balance from this row.
                            If InOutRowF = 0 And _
                                Val(.Item(IoColA, NowInRow).Value) <> 0 Then
                                .Item(IoColB, NowInRow).Value = .Item(IoColA, NowInRow).Value
                                .Item(IoColA, NowInRow).Value = CnvMoney("0", 0)
                                ChngFlag = 1
                            ElseIf InOutRowF = 1 And _
                                Val(.Item(IoColB, NowInRow).Value) <> 0 Then
                                .Item(IoColA, NowInRow).Value = .Item(IoColB, NowInRow).Value
                                .Item(IoColB, NowInRow).Value = CnvMoney("0", 0)
                                ChngFlag = 1
                            End If
                            If ChngFlag <> 0 Then
                                SetBlnc(Grid, NowInRow)
                                InDtChngF = True
                            End If

                        Else
                            MsgBox("「口座連動なし」の設定時にはこの項目は選択できません。")
                            SelModeToInMode()
                            GetEdData = -1
                            Exit Function
                        End If
                    End If
                End If

            Else
                KpDt = EdBox.Text
            End If

            Do

                ' WorkS keeps the cell's value from before the edit, so a failed link update can
                ' restore it.
                WorkS = .Item(NowInCol, NowInRow).Value
                RetF = CheckInData(KpDt, NowInCol, NowInRow)
                If TbF = False Then
                    ' In text mode, code 2 replaces the typed text with the cell's own value in
                    ' display form (CnvInData mode 1). Any other code writes the possibly adjusted
                    ' KpDt back to the box.
                    If RetF <> 2 Then
                        EdBox.Text = KpDt
                    Else
                        WorkS = .Item(NowInCol, NowInRow).Value


                        EdBox.Text = CnvInData(NowInCol, WorkS, 1)
                        KpDt = EdBox.Text
                    End If
                Else
                    AllTbBoxOff()          '全てのテーブルボックスをＯＦＦ
                End If
                If RetF = 0 Then
                    '入力終了
                    .Item(NowInCol, NowInRow).Value = CnvInData(NowInCol, KpDt, 0)
                    If AccLinkOnFlag = True Then

                        Application.DoEvents()
                        ' DoEvents lets pending window messages run before the link buffer is
                        ' updated.
                        WorkI = LinkEdData(Grid, WorkS, ChngAcc)

                        ' A failed link update puts back the old value and turns the result into a
                        ' rejection.
                        If WorkI <> 0 Then
                            .Item(NowInCol, NowInRow).Value = WorkS
                            EdBox.Text = CnvInData(NowInCol, WorkS, 1)
                            RetF = 1
                        End If
                    End If
                End If
                If RetF = -1 Then
                    '取り消し

                    If Math.Abs(DataPosF) = 2 Then
                        RetNewLine(Grid)
                    Else
                        RetNowLine(Grid)
                    End If
                    Exit Do

                ElseIf RetF = 0 Then
                    ' Second pass for a matrix pick: the cursor advances one column and the
                    ' pending breakdown is validated and stored there, and the pick's direction is
                    ' kept in NewLineInOutF.
                    If SelKpF = True Then
                        NowInCol = NowInCol + 1

                        Grid.CurrentCell = Grid.Item(NowInCol, NowInRow)

                        col = col + 1
                        KpDt = MxBrkDn
                        SelKpF = False
                        NewLineInOutF = KptDataCol
                    Else
                        Exit Do
                    End If
                ElseIf RetF = 1 Then
                    ' In text mode a rejected entry beeps, reselects the cell, writes the box text
                    ' into it, and returns to input mode for correction.
                    If TbF = False Then
                        Beep()

                        .CurrentCell = .Item(NowInCol, NowInRow)


                        .Item(NowInCol, NowInRow).Value = EdBox.Text

                        SelModeToInMode()
                    End If
                    Exit Do
                Else
                    Exit Do
                End If
            Loop


        End With

        GetEdData = RetF
    End Function
    '+------------------------------------------------------------------+
    '|            共通費線・書き込みデータとのリンク処理               |
    '+------------------------------------------------------------------+
    Private Function AccLinkPrePrcs(ByRef Grid As DataGrid205.DataGrid205) As Short

        ' Runs the account selection and amount direction steps on their own for the row at
        ' NowInRow. Returns 0 when done, -1 on cancel, on a refused single account or when linking
        ' is off, and -2 on cancel when RegEndF is set.
        Dim WorkS As String
        Dim WorkS2 As String
        Dim WorkI As Short
        Dim WkCol As Short
        Dim IoColA, IoColB As Short
        Dim ChngFlag As Short

        If AccLinkOnFlag = True Then

            With Grid
                Do
                    WorkS2 = RTrim(.Item(.GetColNm(6), NowInRow).Value)        '摘要

                    'まず表示データ選択
                    If CheckAccRow(NowInRow) <> 0 Then

                        ' For a linked row, the account now in data column 6 is preselected.
                        WorkI = AccNameSrch(GetAccName(WorkS2), AccInf)        '口座名検索
                        If WorkI >= 0 Then
                            WorkI = GetAccDspNm(AccInf, WorkI)
                            If WorkI >= 0 Then
                                AccInf.LastNm = WorkI
                            End If
                        End If
                    End If

                    WorkI = AccNameSel(AccInf)        '口座名選択

                    If WorkI < 0 Then 'キャンセル
                        If RegEndF = True Then
                            AccLinkPrePrcs = -2
                        Else
                            SelModeToInMode()
                            AccLinkPrePrcs = -1
                        End If

                        Exit Function
                    End If

                    ' Same acceptance rule as in GetEdData: a False result from CheckAccNm keeps
                    ' the choice, and index 0 is the cash entry.
                    If CheckAccNm(WorkI, Grid) = False Then
                        If WorkI = 0 Then      '口座選択可
                            WorkS = "現金"
                        Else
                            WorkS = AccInf.AccName(WorkI - 1)
                        End If
                        WorkS = GetAccDspName(WorkS)

                        If WorkS2 <> WorkS Then
                            If CheckAccRow(NowInRow) <> 0 Then
                                WkCol = 1
                            End If
                            Grid.Item(Grid.GetColNm(6), NowInRow).Value = WorkS

                        End If
                        Exit Do
                    End If

                    If AccInf.AccQ = 1 Then
                        SelModeToInMode()
                        AccLinkPrePrcs = -1
                        Exit Function
                    End If
                Loop

                '--- 入出金額は０でなければならない
                IoColA = .GetColNm(8)    '摘要col +1
                IoColB = .GetColNm(7)    '入金col +0
                ChngFlag = 0

                ' A linked row keeps its amount only in the column that matches InOutRowF. The
                ' balance is recomputed only when something moved.
                If InOutRowF = 0 And _
                    Val(.Item(IoColA, NowInRow).Value) <> 0 Then
                    .Item(IoColB, NowInRow).Value = .Item(IoColA, NowInRow).Value
                    .Item(IoColA, NowInRow).Value = CnvMoney("0", 0)
                    ChngFlag = 1
                ElseIf InOutRowF = 1 And _
                        Val(.Item(IoColB, NowInRow).Value) <> 0 Then
                    .Item(IoColA, NowInRow).Value = .Item(IoColB, NowInRow).Value
                    .Item(IoColB, NowInRow).Value = CnvMoney("0", 0)
                    ChngFlag = 1
                End If
                If ChngFlag <> 0 Then
                    SetBlnc(Grid, NowInRow)
                    InDtChngF = True
                End If

            End With    'Grid

            AccLinkPrePrcs = 0
        Else
            MsgBox("「口座連動なし」の設定時にはこの項目は選択できません。")
            SelModeToInMode()
            AccLinkPrePrcs = -1
        End If

    End Function

    '+------------------------------------------------------------------+
    '   メモリ上の修正データがあれば書き込み( acc_link )
    '
    '+------------------------------------------------------------------+
    Private Function LinkEdData(ByRef Grid As DataGrid205.DataGrid205, ByVal KpDt As String, ByVal ShopChngF As Short) As Short

        ' Updates the link buffer after an edited value has been stored. KpDt is the cell's
        ' previous value and ShopChngF is nonzero when the account changed. Returns -1 if the
        ' rebuild fails; otherwise the return value is left at the default 0.
        Dim LinkNm As Short
        Dim RetF As Short
        Dim col As Integer

        col = Grid.GetDataX(NowInCol)

        '共通費計算行から変更した場合にそれを保留する
        LinkNm = AccLinkCheck(CShort(NowInRow))
        If LinkNm > 0 Then
            Dim WorkFlag As Short
            WorkFlag = AccLink.TempFlag(LinkNm - 1)

            If CheckAccRow(NowInRow) > 0 Then

                If RTrim(Grid.Item(NowInCol, NowInRow).Value) <> RTrim(KpDt) Then
                    ' A changed value in data columns below 4 goes through AccLinkDelAndNew. Other
                    ' columns only refresh the pending new data, moving flag 0 or 3 to 2.
                    If col < 4 Then
                        RetF = AccLinkDelAndNew(Grid, LinkNm)
                        If RetF <> 0 Then
                            LinkEdData = -1
                            Exit Function
                        End If
                    Else
                        GetAccLinkData(AccLink.TempDataNew(LinkNm - 1), NowInRow)
                        '口座連動解除から新規に書き込みを行った場合にフラグの立て方の不具合修正
                        If WorkFlag = 0 Or _
                           WorkFlag = 3 Then
                            AccLink.TempFlag(LinkNm - 1) = 2
                        End If
                    End If
                Else
                    ' With the value unchanged, only an account change forces the entry to be
                    ' rebuilt.
                    If ShopChngF <> 0 Then
                        RetF = AccLinkDelAndNew(Grid, LinkNm)
                        If RetF <> 0 Then
                            LinkEdData = -1
                            Exit Function
                        End If
                        InDtChngF = True
                    End If
                End If
            Else

                ' The item in data column 4 was changed away from a linked name. Flag 1 becomes -1
                ' and flag 0 or 2 becomes 3; entries already at -1 or 3 are left alone.
                If col = 4 Then

                    If WorkFlag <> -1 And _
                       WorkFlag <> 3 Then

                        If WorkFlag = 1 Then

                            AccLink.TempFlag(LinkNm - 1) = -1
                            ' The offsets reach the grid columns 7 and 2 to the right of the
                            ' current one, which is data column 4 in this branch.
                            Grid.Item(NowInCol - 4 + 11, NowInRow).Value = "0"
                        Else
                            AccLink.TempFlag(LinkNm - 1) = 3
                        End If
                        Grid.Item(NowInCol - 4 + 6, NowInRow).Value = ""

                    End If
                End If
            End If

        Else
            ' A row with no link entry that now holds a linked item name is registered with
            ' AccLinkSet.
            If CheckAccRow(NowInRow) <> 0 Then

                '共通費計算行からの移動
                AccLinkSet(NowInRow, 1)
            End If
        End If


    End Function
    '----------------------------------------------------------------------------------------
    '
    '----------------------------------------------------------------------------------------
    Private Function AccLinkDelAndNew(ByRef Grid As DataGrid205.DataGrid205, ByVal LinkNm As Short) As Short

        ' Rebuilds the link entry for NowInRow from the account name in data column 6, which is
        ' also kept in the form-level AccName. Returns -1 for an unknown name or when CheckAccNm
        ' is nonzero, and 0 otherwise.
        Dim WorkI As Short
        Dim WorkS As String

        With Grid
            AccName = .Item(.GetColNm(6), NowInRow).Value    '口座名
        End With

        WorkI = AccNameSrch(GetAccName(AccName), AccInf)
        If WorkI < 0 Then
            MsgBox("口座名が異常です")
            AccLinkDelAndNew = -1
            Exit Function
        End If

        If CheckAccNm(WorkI, Grid) <> 0 Then
            AccLinkDelAndNew = -1
            Exit Function
        End If

        '全体を更新し新規データ作成
        If AccLink.TempFlag(LinkNm - 1) = 1 Then
            GetAccLinkData(AccLink.TempDataNew(LinkNm - 1), NowInRow)
        Else

            AccLink.TempFlag(LinkNm - 1) = 3
            AccLinkSet(NowInRow, 1)    '削除
        End If
        AccLinkDelAndNew = 0
    End Function

    '+------------------------------------------------------------------+
    '|        入出金データの読み替え確認                                |
    '+------------------------------------------------------------------+
    Private Function SelReRead(ByVal flag As Short) As Short

        ' Asks before reloading deposit data. Flag 1 uses the second display date with the word
        ' for after, and any other flag uses the first date with the word for before. Returns 0 on
        ' OK and -1 on Cancel.
        Dim WorkS As String
        Dim WorkS2 As String

        If flag = 1 Then
            ' The date is built as year plus two-digit month and day, so 2024, 3, 5 gives 20240305
            ' before DateConv formats it.
            WorkS = DateConv(Format(HhaInf.DspYear2) & Format(HhaInf.DspMonth2, "00") & Format(HhaInf.DspDay2, "00"), "/")
            WorkS2 = "後"

        Else
            WorkS = DateConv(Format(HhaInf.DspYear1) & Format(HhaInf.DspMonth1, "00") & Format(HhaInf.DspDay1, "00"), "/")
            WorkS2 = "前"
        End If
        WorkS2 = WorkS & "より" & WorkS2 & "のデータを読み込みます。"

        If MsgBox(WorkS2, MsgBoxStyle.OkCancel, "入出金データの読み替え") = MsgBoxResult.Ok Then
            SelReRead = 0
        Else
            SelReRead = -1
        End If

    End Function

    Private Sub Dgrid_CellPainting(ByVal sender As Object, ByVal e As DataGridViewCellPaintingEventArgs) Handles Dgrid.CellPainting
        ' Once the flag is set, every paint event returns at once until other code clears it.
        If NoGridCpFlag = True Then Exit Sub

        '----- エラーによる表示消えの処理
        If e.ColumnIndex = NowCellCol And e.RowIndex = NowCellRow Then
            NoGridCpFlag = True
            NowCellLeft = e.CellBounds.X
            NowCellTop = e.CellBounds.Y

            e.Handled = True    '表示しない

        End If
    End Sub

    Private Sub Dgrid_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Dgrid.Enter

        KpFocus(sender)

    End Sub

    Private Sub Dgrid_CellClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles Dgrid.CellClick

        Dim WorkS As Short

        ' A click on a fixed column of a data row moves the current cell to the next column. A
        ' click on the column header row (index -1) does not.
        If e.RowIndex >= 0 AndAlso e.ColumnIndex <= sender.FixedColCount - 1 Then
            sender.CurrentCell = sender.Item(e.ColumnIndex + 1, e.RowIndex)
        End If

        ' CellDoubleClick returns at once while this flag is set, for example if it runs during
        ' the DoEvents that GetEdData can reach.
        NoClickFlag = True

        ' In box-only mode the pending edit is committed before the cursor position is checked.
        If InBoxOnlyF = True Then    ''２重のFocus攻撃より新規で問題が出る場合があるため
            GetEdData()
        End If
        WorkS = CsrPosCheck()

        If WorkS = 0 Then
            ' Per CheckNewLine: 1 means input mode, or a new-line reset when the cursor is on data
            ' column 9; 2 means a new-line reset; any other value means selection mode.
            WorkS = CheckNewLine(e.RowIndex)
            If WorkS = 1 Then
                If Dgrid.CurrentCell.ColumnIndex = Dgrid.GetColNm(9) Then
                    RetNewLine(Dgrid)
                Else
                    SelModeToInMode()
                End If
            ElseIf WorkS = 2 Then
                RetNewLine(Dgrid)

            Else
                InModeToSelMode()
            End If
        End If
        NoClickFlag = False

    End Sub

    Private Sub Dgrid_CellDoubleClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles Dgrid.CellDoubleClick

        ' Ignored while CellClick is still running. Otherwise it commits any box-only edit and
        ' always enters input mode.
        If NoClickFlag = True Then Exit Sub
        If InBoxOnlyF = True Then    ''２重のFocus攻撃より新規で問題が出る場合があるため
            GetEdData()
        End If
        CsrPosCheck()

        SelModeToInMode()

    End Sub

End Class
