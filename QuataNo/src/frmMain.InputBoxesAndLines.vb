' Lets the user edit the current grid cell in place and handles row insert, delete and date jump.
' SelModeToInMode opens an editor over the cell: txtEdit for most columns, or through TableDsp one
' of four combo boxes for data columns 4 to 6. InDataRegEnd commits txtEdit and returns to select
' mode, while TableDsp with ModeFlag 1 commits a combo. Form-level flags tie these calls together,
' such as InBoxOnlyF, ItemInF, TbSelF, NowInRow/NowInCol and NewLineInOutF, along with Static
' locals in TableDsp and GetCellPos that keep their values between calls. TableDsp mode 0 must run
' before mode 1 or a toggle call, since those act on the box and side it chose. Account-link
' changes go into the AccLink.Temp arrays, and each row's column 11 holds a 1-based index into
' them.
Option Strict Off
Option Explicit On

Imports System.Math
Imports Microsoft.VisualBasic.DateAndTime

Partial Friend Class frmMain

    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Commits a pending txtEdit value, then decides whether to leave input mode. Returns -1 when
    ''' the commit fails or the user must stay in input mode, and 0 otherwise. SortF = 2 makes a
    ''' failed SortCheck keep input mode.
    ''' </summary>
    Public Function InDataRegEnd(ByVal SortF As Short) As Short
        Dim ErrFlag, PreRet, NxtRet As Integer
        Dim dt As String
        Dim Grid As DataGrid205.DataGrid205
        Dim ColNow, RowNow, ColNm As Integer
        Dim i As Short

        Dim YNow As Integer

        ''フォーカス設定
        Call FocusStat(0)
        Grid = Dgrid

        ColNow = Grid.CurrentCell.ColumnIndex
        RowNow = Grid.CurrentCell.RowIndex

        ColNm = Grid.GetDataX(ColNow)

        dt = Grid(ColNow, RowNow).Value
        ' The box text, converted with CnvInData mode 0, is compared against the cell's raw text,
        ' so an unchanged value skips GetEdData. VB's And evaluates both sides, so CnvInData runs
        ' even when txtEdit is hidden.
        If (dt <> CnvInData(CShort(ColNm), txtEdit.Text, 0)) And txtEdit.Visible = True Then

            ' RegEndF is true only while GetEdData runs, so any code that reads it sees true only
            ' during this commit.
            RegEndF = True
            ErrFlag = GetEdData()
            RegEndF = False

            ' -2 rewrites the box from the cell's stored value (CnvInData mode 1) and carries on.
            ' 1 puts the current cell back on the cell being edited and returns -1. 0 marks the
            ' data as changed. Any other result returns -1 without moving.
            Select Case ErrFlag
                Case -2
                    txtEdit.Text = CnvInData(CShort(ColNm), dt, 1)

                Case 1
                    Grid.CurrentCell = Grid(NowInCol, NowInRow)
                    InDataRegEnd = -1
                    Exit Function

                Case 0
                    InDtChngF = True

                Case Else
                    InDataRegEnd = -1
                    Exit Function
            End Select
        End If

        ''現在行により前後行を参照よりデータをソートされているかの確認をして
        ''それによりIoSortフラグ設定
        YNow = Grid.GetDataY(RowNow)

        ' YNow is the data row number. Rows past NowDtQ are beyond the last data row and skip the
        ' order check.
        If YNow <= NowDtQ Then

            ' Data row 1 has no row above it, so it clears PreSortF. This is the only place in
            ' this method where PreSortF goes back to false.
            If YNow < 2 Then
                PreSortF = False

            Else

                If PreSortF = False Then

                    ' PreRet holds the current row's date and NxtRet the row above. For example,
                    ' 103 against 105 above gives 103 < 105, so the row is out of order.
                    PreRet = GetGridDate(CShort(RowNow))
                    NxtRet = GetGridDate(CShort(RowNow - 1))

                    If PreRet < NxtRet Then
                        PreSortF = True

                    ElseIf YNow < NowDtQ Then

                        ' Only a row that has another data row below it is also checked against
                        ' that row. A current date larger than the next one sets the flag too.
                        NxtRet = GetGridDate(CShort(RowNow + 1))
                        If PreRet > NxtRet Then
                            PreSortF = True
                        End If

                    End If
                End If
            End If
        End If
        Grid = Nothing

        ' Once PreSortF is set, SortCheck runs. A nonzero result keeps input mode only when SortF
        ' = 2; any other SortF still drops to select mode.
        If PreSortF = True Then

            i = SortCheck()

            If i <> 0 And SortF = 2 Then
                Call FocusStat(2)
                InDataRegEnd = -1
                Exit Function
            End If

            ''入力モード→セレクトモード
            InModeToSelMode()
        End If

        InDataRegEnd = 0

    End Function

    ''' <summary>
    ''' Returns to select mode: hides every table box and the text box, gives the grid focus, resets
    ''' the help line to (0, 0) and clears InBoxOnlyF.
    ''' </summary>
    Private Sub InModeToSelMode()

        Call AllTbBoxOff()

        txtEdit.Visible = False
        Dgrid.Focus()

        OnePtHelp(0, 0)
        InBoxOnlyF = False

    End Sub

    ''' <summary>
    ''' Opens the editor for the current cell. ColNm here is the grid's column index, and ItNm is
    ''' the data column from GetDataX, which picks the editor.
    ''' </summary>
    Private Sub SelModeToInMode()
        Dim hry As String
        Dim ColNm, ItNm, rc As Short
        Dim Grid As DataGrid205.DataGrid205

        Grid = Dgrid
        ColNm = CShort(Grid.CurrentCell.ColumnIndex)
        rc = CShort(Grid.CurrentCell.RowIndex)

        ItNm = CShort(Grid.GetDataX(CInt(ColNm)))

        Call AllTbBoxOff()

        ''口座連動するものはフラグ設定
        If AccLinkOnFlag = True Then
            If CheckAccRow(rc) <> 0 Then

                If AccLinkCheck(rc) = 0 Then
                    AccLinkSet(rc, 0)
                End If
            End If
        End If

        hry = CType(Grid(CInt(ColNm), CInt(rc)), DataGridViewCell).Value

        ' An empty cell sends the cursor to the new line through RetNewLine and exits before
        ' InBoxOnlyF is set.
        If IsNothing(hry) = True Then
            Call RetNewLine(Dgrid)
            Exit Sub
        Else

            ' Data columns 4, 5 and 6 are edited through a combo box, and every other column
            ' through txtEdit filled with the mode-1 conversion of the cell text.
            If ItNm = 4 Or ItNm = 5 Or ItNm = 6 Then
                Call TableDsp(Dgrid, hry, ItNm, 0)
                txtEdit.Visible = False
            Else
                txtEdit.ImeMode = GetIMEdtin(ColNm, CShort(rc))
                txtEdit.Text = CnvInData(ItNm, hry, 1)
                txtEdit.SelectAll()
                Call EditBoxOn()
            End If
        End If

        ' Pending messages from showing the editor are handled while InBoxOnlyF is still false.
        ' Handlers fired by them therefore still see select mode.
        System.Windows.Forms.Application.DoEvents()

        InBoxOnlyF = True

        Grid = Nothing
    End Sub

    ''' <summary>
    ''' Checks account SelNm as a link target for the row at NowInRow. It rejects the current
    ''' account AccNm, accounts with AllDataQ &lt; 1 or FstYear &lt; 2000, and accounts whose start
    ''' date is after the row's date. On rejection it shows the reason and returns -1; otherwise it
    ''' returns 0.
    ''' </summary>
    Private Function CheckAccNm(ByVal SelNm As Short, ByVal Grid As DataGrid205.DataGrid205) As Short

        Dim YmdNow, YmdFst As Integer
        Dim c As Short
        Dim StrY, StrM, StrD, StrMsg As String
        Dim RowNm As Integer


        StrMsg = ""
        c = 0

        If SelNm = AccNm Then
            StrMsg = "現在と同じ口座は選択できません。"
            c = -1


        Else

            With Grid
                ''ドリルスルー前データ
                RowNm = .GetColNm(1)
                StrY = CStr(.Item(RowNm, NowInRow).Value)
                StrM = CStr(.Item(RowNm + 1, NowInRow).Value)
                StrD = CStr(.Item(RowNm + 2, NowInRow).Value)
            End With

            ' The row's date is packed as YYMMDD. The grid's year column holds years past 2000,
            ' and the start year is reduced the same way below. For example, year 5, month 3, day
            ' 9 gives 50309, against FstYear 2005, month 4, day 1 giving 50401, so the choice is
            ' rejected.
            YmdNow = CInt(Val(StrY) * 10000 + Val(StrM) * 100 + Val(StrD))

            With AccLink.HhaInf(SelNm)
                If .AllDataQ < 1 Or .FstYear < 2000 Then
                    StrMsg = "選択した口座は、初期残高や開始日付が設定されてないため" & vbCrLf _
                                & "選択できません。"
                    c = -1

                Else
                    YmdFst = (.FstYear - 2000) * 10000 + .FstMonth * 100 + .FstDay

                    If YmdNow < YmdFst Then
                        StrMsg = "選択した口座の開始日付は、この行の日付より後のため" & vbCrLf _
                                & "選択できません。"
                        c = -1
                    End If
                End If
            End With
        End If

        ' c is only 0 or -1, and -1 counts as true here.
        If c Then
            Call MsgBox(StrMsg, vbOKOnly, "口座選択")
        End If

        CheckAccNm = c
    End Function

    ''' <summary>
    ''' ModeFlag 0 shows a combo for data column 4 (cboITEM by side), 5 (cboBrkDn) or any other
    ''' value (cboShop). ModeFlag 1 commits the shown box. Any other ModeFlag swaps the item box
    ''' between its two sides. The Static InOutF, NewLineF, BoxNm and ItemNow carry the choice made
    ''' by mode 0 into the later calls.
    ''' </summary>
    Private Sub TableDsp(ByRef Grid As DataGrid205.DataGrid205, ByRef dt As String, ByVal ItNm As Short, ByVal ModeFlag As Short)

        Static InOutF As Integer
        Static NewLineF As Integer
        Static BoxNm As Short
        Static ItemNow As Short

        Dim box As System.Windows.Forms.ComboBox
        Dim i, TblNo As Short
        Dim ColNm, RowNm As Short
        Dim TmpStr As String

        Dim nm As Short
        Dim HtChk As Boolean

        If ModeFlag = 0 Then

            ''入金/出金がノーマルコンボボックス表示
            ColNm = Grid.GetColNm(7)
            RowNm = Grid.CurrentCell.RowIndex

            If Val(Grid(ColNm, RowNm).Value) <> 0 Then
                InOutF = 0
                NewLineF = 0

            Else
                ColNm = Grid.GetColNm(8)

                If Val(Grid(ColNm, RowNm).Value) <> 0 Then
                    InOutF = 1
                    NewLineF = 0
                Else
                    NewLineF = 1
                End If
            End If

            ' For the item column, a new row defaults to side 1, and BoxNm 0 or 1 then picks
            ' cboITEM of that side.
            If ItNm = 4 Then
                ItemInF = True

                If NewLineF <> 0 Then
                    InOutF = 1
                End If

                BoxNm = InOutF

            Else

                ' For breakdown or shop on a new row, the side comes from NewLineInOutF, which the
                ' last item commit on a new row stored. A negative side gives ItemNow 0.
                If NewLineF <> 0 Then
                    InOutF = NewLineInOutF
                End If

                ColNm = Grid.GetColNm(4)
                ''店名や内訳・摘要
                TmpStr = Grid(ColNm, RowNm).Value

                If InOutF < 0 Then
                    ItemNow = 0
                Else
                    ' ItemNow is SrchItemDt's result for the row's item text (column 4) within
                    ' that side. The breakdown or shop box is then filled for that item.
                    ItemNow = SrchItemDt(TmpStr, InOutF)
                End If

                If ItNm = 5 Then
                    BoxNm = 2
                    Call TableSetBrkDn(cboBrkDn, ItemNow, 1)
                Else

                    BoxNm = 3
                    Call TableSetShop(cboShop, ItemNow, 1)
                End If

            End If

            ' box starts as Nothing and is set by reference. BoxNm 0 to 3 maps to cboITEM(0),
            ' cboITEM(1), cboBrkDn and cboShop.
            Call SetComboBox(box, BoxNm)
            Call SelBoxOn(box, Grid, dt)

            box.ImeMode = System.Windows.Forms.ImeMode.On

            ''項目指定の時はリスト表示判断
            If ItemInF = True Then
                Call ItemDspSub(Grid, box, InOutF)
                System.Windows.Forms.Application.DoEvents()
            End If

            ''コンボ選択あり
            TbSelF = True
            i = MenuSel

            box = Nothing
            Exit Sub
        End If

        ' Commit path. With no list entry selected, text that is not in the list and not blank can
        ' be registered in the table from GetTblInfo. The user is asked first, and a reply of 0
        ' adds it to both the combo and the table. Text already in the list counts as a hit.
        If ModeFlag = 1 Then
            ''項目'店名・相手先'''入力なし''と表示の時に未選択なら削除する！！！！！！！
            Call SetComboBox(box, BoxNm)
            TmpStr = ""
            HtChk = False

            If box.SelectedIndex = -1 Then
                If SrchTable(box, box.Text) < 0 Then
                    If RTrim(box.Text) <> "" Then
                        TblNo = GetTblInfo(InOutF, ItNm, ItemNow, nm, TmpStr)

                        If TblNo >= 0 Then
                            Dim StrQ As String
                            StrQ = "[" & RTrim(box.Text) & "]を" & TmpStr & "に登録しますか？"

                            i = frmMSG.MsgYesNo(StrQ, TmpStr, Me, 0, 0, 0)

                            If i = 0 Then
                                box.Items.Add(RTrim(box.Text))

                                i = TblAdd(TblNo, nm, box.Text)

                                Beep()
                                HtChk = True
                            End If
                        End If
                    End If
                Else
                    HtChk = True
                End If

                dt = box.Text
            Else
                dt = box.Items(box.SelectedIndex)
                HtChk = True
            End If

            ' The "no entry" placeholder is stored as an empty string and never counts as a hit,
            ' so it is never learned.
            If dt = "（入力なし）" Then
                dt = ""
                HtChk = False
            End If

            ' Learning needs a hit and a nonzero IT.TbLearnF. An empty TmpStr means GetTblInfo has
            ' not run in this call yet, so it runs now to set TblNo and nm.
            If HtChk And IT.TbLearnF <> 0 Then

                If TmpStr = "" Then
                    TblNo = GetTblInfo(InOutF, ItNm, ItemNow, nm, TmpStr)
                End If

                If TblNo >= 0 Then
                    Call TblLearn(TblNo, nm, dt)
                End If
            End If

            ' An item commit on a new row with a blank result sets InOutRowF to -1 and keeps the
            ' side in InOutBoxF. Otherwise the row's side is InOutF.
            If ItemInF = True And NewLineF = 1 And RTrim(dt) = "" Then
                InOutRowF = -1
                InOutBoxF = InOutF
            Else
                InOutRowF = InOutF
            End If

            ' Only item commits on a new row update NewLineInOutF, which the next breakdown or
            ' shop mode-0 call reads as its side. A -1 there makes ItemNow 0.
            If ItemInF = True And NewLineF <> 0 Then
                NewLineInOutF = InOutRowF
            End If

            ' ImeMode goes to Off first, then to NoControl, so the box leaves the IME off and then
            ' stops driving it.
            box.ImeMode = System.Windows.Forms.ImeMode.Off
            box.ImeMode = System.Windows.Forms.ImeMode.NoControl

            System.Windows.Forms.Application.DoEvents()
            cmdITEM.Visible = False

            lstITEM(0).Visible = False
            lstITEM(1).Visible = False

            ItemInF = False
            TbSelF = False

            box = Nothing
            Exit Sub
        End If

        ''項目の色でコンボボックスをスイッチする
        cmdITEM.Focus()

        ' Toggle path: the current box is hidden and the side flips between 0 and 1. The
        ' opposite-side list, shown by the last ItemDspSub, is hidden when IT.ItemWdspF is set.
        ' The new side's box then opens at the same place with dt.
        Call SetComboBox(box, BoxNm)
        box.Visible = False

        If InOutF <> 0 Then
            InOutF = 0
        Else
            InOutF = 1
        End If

        If IT.ItemWdspF Then
            lstITEM(InOutF).Visible = False
        End If

        ''項目の色でコンボボックスをスイッチする
        Call ItemDspSub(Grid, box, InOutF)
        BoxNm = InOutF

        Call SetComboBox(box, BoxNm)
        Call SelBoxOn(box, Grid, dt)

        box.ImeMode = System.Windows.Forms.ImeMode.On

        box = Nothing
    End Sub

    ''' <summary>
    ''' Returns the table number: 0 for item names (nm 0 for side 0 and 1 for any other side), 1 for
    ''' breakdowns, 2 for shops. Breakdown and shop return -1 when Brec, the item index, is 0; nm is
    ''' then left as it was. TblNam is the table title used in the registration prompt. ItemInF
    ''' takes priority over ItNm.
    ''' </summary>
    Private Function GetTblInfo(ByVal InOutF As Short, ByVal ItNm As Short, ByVal Brec As Short, _
                        ByRef nm As Short, ByRef TblNam As String) As Short

        If ItemInF = True Then

            If InOutF = 0 Then
                TblNam = "入金項目名"
                nm = 0
            Else
                TblNam = "出金項目名"
                nm = 1
            End If

            GetTblInfo = 0

        ElseIf ItNm = 5 Then
            TblNam = "内訳・備考"

            If Brec = 0 Then
                GetTblInfo = -1
            Else
                GetTblInfo = 1
                nm = Brec
            End If

        Else
            TblNam = "店名・相手先"

            If Brec = 0 Then
                GetTblInfo = -1
            Else
                GetTblInfo = 2
                nm = Brec
            End If
        End If

    End Function

    ''' <summary>
    ''' Any BoxFlag outside 0 to 3 leaves box as it was.
    ''' </summary>
    Private Sub SetComboBox(ByRef box As System.Windows.Forms.ComboBox, ByVal BoxFlag As Short)

        Select Case BoxFlag
            Case 0, 1
                box = cboITEM(BoxFlag)

            Case 2
                box = cboBrkDn

            Case 3
                box = cboShop

        End Select
    End Sub

    ''' <summary>
    ''' SelBoxOn and ItemDspSub use this height to split a box's total height into its edit part and
    ''' its list part.
    ''' </summary>
    Private Function GetComboTopHeight(ByVal box As System.Windows.Forms.ComboBox) As Integer

        Dim TopH As Integer
        Dim BoxStyle As System.Windows.Forms.ComboBoxStyle

        With box

            BoxStyle = .DropDownStyle

            ' DropDownStyleによってコンボボックスの上部の高さが異なってくるため一旦DropDownにする
            .DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown
            ' リストコントロールなしの高さを得る
            TopH = .Height
            ' DropDownStyleを戻す
            .DropDownStyle = BoxStyle
        End With

        GetComboTopHeight = TopH

    End Function

    ''' <summary>
    ''' A wParam of 0 sets the height of the list items, whereas -1 would set the edit field.
    ''' </summary>
    Private Sub SetItemHeight(ByVal box As System.Windows.Forms.ComboBox, ByVal ih As Integer)
        'コンボボックスのアイテムの高さを設定
        SendMessage(box.Handle, CB_SETITEMHEIGHT, 0, ih)
    End Sub

    Private Sub GetCellPos(ByVal col As Integer, ByVal row As Integer, ByRef x As Integer, ByRef y As Integer)
        ''現在のセル位置算定のxとy座標を求める
        Static SttLeft, SttTop As Integer
        Static SttFlag As Short = 0
        Dim va As Object

        Dim Grid As DataGrid205.DataGrid205

        Dim ix, iy, i As Integer

        Grid = Dgrid

        ' The first call measures the grid's on-screen origin and stores it in SttLeft and SttTop.
        ' Later calls rebuild the position from column widths and the row's shown place plus that
        ' stored offset, so the origin must not move between calls.
        If SttFlag = 0 Then

            NoGridCpFlag = False

            NowCellCol = CShort(col)
            NowCellRow = CShort(row)

            ' Writing a backtick and restoring the old value makes the cell change. After
            ' DoEvents, NowCellLeft and NowCellTop are read as its screen position.
            va = Grid(col, row).Value
            Grid(col, row).Value = "`"
            Grid(col, row).Value = va
            System.Windows.Forms.Application.DoEvents()

            x = NowCellLeft
            y = NowCellTop

            ix = 0

            For i = 0 To col - 1
                ix = ix + Grid.Columns(i).Width
            Next

            ' The stored left offset is the measured x minus the widths of the columns before it,
            ' plus the horizontal scroll. For example, x 250, widths 200 and scroll 30 give 80. A
            ' later call with scroll 60 then gives 200 - 60 + 80 = 220.
            SttLeft = x - ix + Grid.HorizontalScrollingOffset

            ' The row's place as shown: Mono stores FirstDisplayedScrollingRowIndex without scrolling.
            iy = Grid.GetCellDisplayRectangle(col, row, False).Y

            SttTop = y - iy

            SttFlag = 1

        Else

            x = 0

            For i = 0 To col - 1
                x = x + Grid.Columns(i).Width
            Next

            x = x - Grid.HorizontalScrollingOffset

            x = x + SttLeft

            ' The row's top as shown, below the headers, before SttTop (see above for Mono).
            y = Grid.GetCellDisplayRectangle(col, row, False).Y

            y = y + SttTop

        End If
        Grid = Nothing
    End Sub

    ''' <summary>
    ''' Places combo box over the current cell, with the cell's column width and a list part high
    ''' enough for brc rows. brc comes from IsMin of 7 and the item count. The grid is scrolled
    ''' first if the list would run past the form's bottom. On return, NowInRow/NowInCol name the
    ''' cell being edited.
    ''' </summary>
    Private Sub SelBoxOn(ByRef box As System.Windows.Forms.ComboBox, ByRef Grid As DataGrid205.DataGrid205, ByVal dt As String)
        Dim tp_h As Integer
        Dim item_x, item_y As Integer
        Dim width, LeftW As Integer

        Dim Row, Col, Shop As Integer

        Dim rx, ry, fx, fy As Integer
        Dim va As Object
        Dim brc As Integer
        Dim PrevTop As Integer

        Dim Grid2 As DataGrid205.DataGrid205

        LeftW = WinTitleHeight + WinMenuHeight + WinFrameWidth

        Try
            Grid2 = Grid

            brc = IsMin(7, box.Items.Count)

            tp_h = GetComboTopHeight(box)

            item_x = lstITEM(0).Height
            ' lstITEM(0) is briefly sized to brc row heights and then read back, so the list
            ' height is what the list box accepts. Its original height is restored afterward.
            lstITEM(0).Height = Grid2.CurrentRow.Height * brc
            item_y = lstITEM(0).Height + tp_h
            lstITEM(0).Height = item_x

            Col = Grid2.CurrentCell.ColumnIndex
            Row = Grid2.CurrentCell.RowIndex
            va = Grid2.Item(Col, Row).Value

            ''現在の列幅
            width = Grid2.Columns(Col).Width

Label:

            ''txtEditの左位置取得
            ''txtEditの上位置取得
            Call GetCellPos(Col, Row, rx, ry)

            fx = picGrid.Left + Grid.Left + rx
            fy = picGrid.Top + Grid2.Top + ry

            ' If the list would reach the form's bottom less the title, menu and frame sizes, the
            ' grid scrolls down one row and the position is recomputed. This stops once the
            ' current row is the top shown row or the scroll had no effect. NonScrlF is true only
            ' during the scroll.
            If fy + item_y >= Me.Height - LeftW - 0 Then

                If Grid2.FirstDisplayedScrollingRowIndex < Row Then

                    NonScrlF = True
                    ' 一行上にスクロールする
                    PrevTop = Grid2.FirstDisplayedScrollingRowIndex
                    Grid2.FirstDisplayedScrollingRowIndex = PrevTop + 1
                    NonScrlF = False

                    If Grid2.FirstDisplayedScrollingRowIndex <> PrevTop Then
                        GoTo Label
                    End If
                End If
            End If

            ' InDataRegEnd returns the current cell here after a failed commit, and CheckAccNm
            ' reads the row's date from NowInRow.
            NowInRow = Grid2.CurrentCell.RowIndex
            NowInCol = Grid2.CurrentCell.ColumnIndex

            Call OnePtHelp(Grid2.GetDataX(NowInCol), Grid2.GetDataY(NowInRow))

            Grid2 = Nothing

            With box

                .Top = fy
                .Left = fx
                .Width = width
                .Height = item_y
                .IntegralHeight = False

                ' A blank value selects entry 0, a value found in the list selects that entry, and
                ' any other value goes in as free text.
                If RTrim(dt) = "" Then
                    .SelectedIndex = 0
                Else

                    Shop = SrchTable(box, dt)

                    If Shop < 0 Then
                        .Text = dt
                    Else
                        .SelectedIndex = Shop
                    End If
                End If

                .BringToFront()
                .Visible = True
                .Focus()
            End With

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Puts cmdITEM just right of Mbox, level with its list part and as tall, and labels it with
    ''' the text for side InOutF. With IT.ItemWdspF set, it also shows the other side's list to the
    ''' button's right at the same size as the list part.
    ''' </summary>
    Private Sub ItemDspSub(ByRef Grid As DataGrid205.DataGrid205, ByVal Mbox As System.Windows.Forms.ComboBox, ByVal InOutF As Short)
        Dim lstPt As System.Windows.Forms.ListBox
        Dim item_x, item_y, item_w, item_h As Integer
        Dim lst(1) As String
        Dim tp_h As Integer
        lst(0) = "入金" + vbCrLf + "出金" + vbCrLf + "切替" + vbCrLf + vbCrLf + vbCrLf _
                    + vbCrLf + vbCrLf + " ←" + vbCrLf + "入金"
        lst(1) = "入金" + vbCrLf + "出金" + vbCrLf + "切替" + vbCrLf + vbCrLf + vbCrLf _
                    + vbCrLf + vbCrLf + " ←" + vbCrLf + "出金"

        With Grid
            tp_h = GetComboTopHeight(Mbox)

            item_h = Mbox.Height - tp_h
            item_w = Mbox.Width
            item_y = Mbox.Top + tp_h
            item_x = Mbox.Left + item_w

        End With

        cmdITEM.Text = lst(InOutF)
        cmdITEM.Top = item_y
        cmdITEM.Height = item_h
        cmdITEM.Left = item_x
        cmdITEM.Visible = True

        cmdITEM.BringToFront()

        If IT.ItemWdspF Then

            If InOutF <> 0 Then
                lstPt = lstITEM(0)
            Else
                lstPt = lstITEM(1)
            End If

            With lstPt
                .Top = item_y
                .Left = item_x + cmdITEM.Width
                .Width = item_w
                .Height = item_h
                .SelectedIndex = -1
                .Visible = True
                .BringToFront()
            End With
        End If

        lstPt = Nothing

    End Sub

    ''' <summary>
    ''' Reads the row's link column 11 as a number. 0 means no record, and any other value is the
    ''' 1-based index into the AccLink.Temp arrays.
    ''' </summary>
    Private Function AccLinkCheck(ByVal row As Short) As Short
        Dim Grid As DataGrid205.DataGrid205
        Dim base As Short

        Grid = Dgrid
        base = CShort(Grid.GetColNm(11))

        AccLinkCheck = CShort(CDbl(Val(Grid.Item(base, CInt(row)).Value)))

        Grid = Nothing
    End Function

    ''' <summary>
    ''' nm is a data row number and is mapped to the grid row by GetRowNm before its link index is
    ''' reset to "0".
    ''' </summary>
    Public Sub AccLinkClear(ByVal nm As Short)
        Dim Grid As DataGrid205.DataGrid205
        Dim base As Short
        Dim RowNm As Integer

        Grid = Dgrid
        base = CShort(Grid.GetColNm(11))
        RowNm = Grid.GetRowNm(nm)

        Grid(base, RowNm).Value = "0"

        Grid = Nothing
    End Sub

    ''' <summary>
    ''' Appends a link record. TempQ grows by one and the row's column 11 gets the new count as its
    ''' index. For example, TempQ 2 becomes 3, the cell shows "3" and the arrays span 0 to 2 with
    ''' the record at 2. Flag 0 snapshots the row into TempDataOld, flag 1 into TempDataNew, and any
    ''' other flag fills neither.
    ''' </summary>
    Private Sub AccLinkSet(ByVal row As Short, ByVal flag As Short)
        AccLink.TempQ = CShort(AccLink.TempQ + 1)

        Dgrid.Item(Dgrid.GetColNm(11), row).Value = Format(AccLink.TempQ)

        ReDim Preserve AccLink.TempFlag(AccLink.TempQ - 1), AccLink.TempDataOld(AccLink.TempQ - 1), _
                                    AccLink.TempDataNew(AccLink.TempQ - 1)

        AccLink.TempFlag(AccLink.TempQ - 1) = flag

        If flag = 0 Then
            GetAccLinkData(AccLink.TempDataOld(AccLink.TempQ - 1), row)

        ElseIf flag = 1 Then
            GetAccLinkData(AccLink.TempDataNew(AccLink.TempQ - 1), row)
        End If
    End Sub

    ''' <summary>
    ''' Moves the current cell and always leaves input mode, so no pending edit is committed here.
    ''' </summary>
    Public Sub CellMove(ByRef Grid As DataGrid205.DataGrid205, ByVal col As Integer, ByVal row As Integer)
        ''-------------------------------------------
        ''               場所変更
        ''-------------------------------------------

        Grid.CurrentCell = Grid.Item(col, row)

        Call InModeToSelMode()
    End Sub

    ''' <summary>
    ''' Does nothing at capacity (IT.MaxOnDataQ). On the row past the data with DataPosF ±2 it goes
    ''' to the new line. Otherwise it inserts at the current data row, marks the data changed and
    ''' opens the editor on the row.
    ''' </summary>
    Private Sub IoInsert()
        ''-------------------------------------------
        ''               行挿入
        ''-------------------------------------------

        Dim ynow As Integer
        Dim Grid As DataGrid205.DataGrid205

        If NowDtQ >= IT.MaxOnDataQ Then Exit Sub

        Grid = Dgrid

        ynow = Grid.GetDataY(Dgrid.CurrentCell.RowIndex)

        If Abs(DataPosF) = 2 And ynow > NowDtQ Then

            Call RetNewLine(Dgrid)
        Else

            Call InsGridLine(Dgrid, CShort(ynow), NowDtQ)
            InDtChngF = True

            Call RetNowLine(Dgrid)
            Call SelModeToInMode()
        End If

        Grid = Nothing

    End Sub

    Private Sub IoDelete()

        Dim ans, ret, ac As Short
        Dim ynm, row, col As Integer
        Dim Grid As DataGrid205.DataGrid205
        Dim Yy, Mm, Dd As Short

        Grid = Dgrid

        InBoxOnlyF = False

        With Grid

            .BackColor = ColorTranslator.FromOle(Color205.GridSelBack)

            ''行の取り出し
            ' ＩＢコントロールの行と異なる可能性があるため、コントロールの行を求めなおす
            row = .CurrentCell.RowIndex
            ynm = Grid.GetDataY(row)

            ''行番号台帳のみは削除不可!!!!!!!!
            If Abs(DataPosF) = 2 And ynm > NowDtQ Then

            Else

                ' The selection mode is switched to full-row only while the question is shown, so
                ' the whole row is highlighted, and is then restored. A nonzero reply means no,
                ' and the row stays.
                ac = .SelectionMode
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect
                .Rows(row).Selected = True
                ans = frmMSG.MsgYesNo("現在カーソルのある行を削除します。" & vbCrLf _
                         & "よろしいですか？", "行削除", Me, 0, 1, 0)
                .Rows(row).Selected = False
                .SelectionMode = CType(ac, DataGridViewSelectionMode)

                If ans Then

                    Call RetNowLine(Dgrid)

                    Exit Sub
                Else

                    InDtChngF = True

                End If
            End If

            If AccLinkOnFlag Then

                ret = AccLinkCheck(CShort(row))

                ' A record this session added with flag 1 becomes -1 and the row's index is
                ' cleared. Any other existing record becomes 3. An account row with no record gets
                ' a fresh flag-0 snapshot, which is then set to 3.
                If ret <> 0 Then

                    If AccLink.TempFlag(ret - 1) = 1 Then
                        ''一旦ここで追加したのなら即抹消
                        AccLink.TempFlag(ret - 1) = -1

                        ''消されたところのAccLinkを初期化
                        Grid.Item(Grid.GetColNm(11), row).Value = "0"
                    Else
                        AccLink.TempFlag(ret - 1) = 3
                    End If

                Else

                    If CheckAccRow(CShort(row)) <> 0 Then
                        Call AccLinkSet(CShort(row), 0)
                        AccLink.TempFlag(AccLink.TempQ - 1) = 3
                    End If
                End If
            End If

            Call DelGridLine(Dgrid, ynm, NowDtQ)

            ' When ynm now exceeds NowDtQ, the last data row was removed. The shown end date is
            ' then reset from the new last row, adding 2000 to its year.
            If ynm > NowDtQ Then

                row = .GetRowNm(NowDtQ)
                col = .GetColNm(1)

                Yy = CShort(CDbl(Val(.Item(col, row).Value)))
                Mm = CShort(CDbl(Val(.Item(col + 1, row).Value)))
                Dd = CShort(CDbl(Val(.Item(col + 2, row).Value)))

                HhaInf.DspYear2 = CShort(Yy + 2000)
                HhaInf.DspMonth2 = Mm
                HhaInf.DspDay2 = Dd

                DspDateOn()
            End If

            If Abs(DataPosF) = 2 And ynm > NowDtQ Then

                Call RetNewLine(Dgrid)
            Else

                Call CsrPosCheck()

                Call RetNowLine(Dgrid)
            End If

        End With

        Grid = Nothing
    End Sub

    ''' <summary>
    ''' Asks for a target date, defaulting to today, and a nonzero DateInYMD result cancels. The
    ''' answer is read as yyyy-MM-dd: year from the first 4 characters, month from characters 6 to
    ''' 7, day from the last 2.
    ''' </summary>
    Private Sub IoMove()
        'カーソルのある行を求め移動処理をする
        Dim distY, distM, distD As Short
        Dim distS, distE As String
        Dim ret As Short

        distS = ""
        distE = Format(Today, "yyyy-MM-dd")

        With frmDIN

            If .DateInYMD("移動先の日付を入力してください。", distE, distS) Then
                Exit Sub
            End If
        End With

        ''得られた入力日付を設定する
        distY = CShort(CDbl(Val(LeftAsc(distS, 4))))
        distM = CShort(CDbl(Val(Mid(distS, 6, 2))))
        distD = CShort(CDbl(Val(RightAsc(distS, 2))))

        ' CmpYrMtDy's -1 is taken as earlier and 1 as later. A date before the shown range is
        ' clamped to the start date, one after it to the last date, and the data is reread for
        ' that month. A nonzero ReReadIoData result stops the jump.
        If CmpYrMtDy(distY, distM, distD, _
                HhaInf.DspYear1, HhaInf.DspMonth1, HhaInf.DspDay1) = -1 Then
            ''入力日付が現在表示年月日以前だった時

            ''入力日付が開始年月日より前ならば開始年月日を適用
            If CmpYrMtDy(distY, distM, distD, _
                        HhaInf.FstYear, HhaInf.FstMonth, HhaInf.FstDay) = -1 Then

                distY = HhaInf.FstYear
                distM = HhaInf.FstMonth
                distD = HhaInf.FstDay
            End If

            ret = ReReadIoData(0, distY, distM)

            If ret Then
                Exit Sub
            End If

        ElseIf CmpYrMtDy(distY, distM, distD, _
                HhaInf.DspYear2, HhaInf.DspMonth2, HhaInf.DspDay2) = 1 Then
            ''入力日付が現在表示年月日より後だった時

            ''入力日付が最終
            If CmpYrMtDy(distY, distM, distD, _
                    HhaInf.LstYear, HhaInf.LstMonth, HhaInf.LstDay) = 1 Then

                distY = HhaInf.LstYear
                distM = HhaInf.LstMonth
                distD = HhaInf.LstDay
            End If

            ret = ReReadIoData(0, distY, distM)

            If ret Then
                Exit Sub
            End If

        End If

        ''指定日付の行を求める
        If CmpYrMtDy(distY, distM, distD, _
                HhaInf.LstYear, HhaInf.LstMonth, HhaInf.LstDay) >= 0 Then

            Call RetNewLine(Dgrid)
        Else

            LineMove(distY, distM, distD)
        End If

    End Sub

End Class
