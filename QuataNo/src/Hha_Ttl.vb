''' <summary>
''' Builds and shows a seven-day totals view of income and expense records ending on a chosen date,
''' together with a week total, a total for the monthly closing period and the budget. DspTotal asks
''' for the end date and calls TotalOn, which reads the records and accumulates them into a
''' line-by-column Integer table. TotalOn then defines the layout in MX through MxDefineTotal,
''' formats the three grids of frmTotal through TotalGridSet and fills them through SetTotalMxData.
''' The shared MX layout and the stored end date let TotalChange and SetTermEnd re-run TotalOn, and
''' TotalPrint reads the grid text back, so a successful TotalOn must come first. SetTotalGridColor
''' must supply the header and closing-day colours before the grids are coloured.
''' </summary>
Module Hha_Ttl

    ''' <summary>
    ''' The header background and foreground colours and the closing-day header colour are variables
    ''' set by SetTotalGridColor; the other colours are fixed OLE colour values converted with
    ''' ColorTranslator.FromOle.
    ''' </summary>
    Private ColUpTitle As Integer
    Private ColUpTitleFore As Integer
    Private Const ColLeftTitle As Integer = &HEBFFEB
    Private Const ColLeftTitleFore As Integer = &H444D47
    Private ColTermDay As Integer
    Private Const ColAltntRow As Integer = &HFFFFF0
    Private Const ColWeekTtl As Integer = &HFFF0F0
    Private Const ColMonthTtl As Integer = &HE0FFF0
    Private Const ColBgt As Integer = &HFFF0E0

    Private Const ColSumLine1 As Integer = &HE8FFFF
    Private Const ColSumLine2 As Integer = &HEBFFEB
    Private Const ColSumLine3 As Integer = &HFFDDBB
    Private Const ColSumLineFore3 As Integer = &H303000

    Private Const ColSelBack As Integer = &HEEEEEE
    Public TotalEndF As Boolean
    Public TotalCancelF As Boolean
    ''' <summary>
    ''' Layout of the totals table: DataQ lines split into three sections by SumLine, ItemQ value
    ''' columns named in ItName after the ItNameTitle name column, and LineName giving each line's
    ''' label.
    ''' </summary>
    Public Structure MxStrct
        Public FileName As String
        Public DataName As String
        Public MaxDataQ As Short
        Public SumLine() As Short
        Public DataQ As Short
        Public DspLinQ As Short
        Public ItemQ As Short
        Public ItSpc() As Short
        Public ItName() As String
        Public ItNameTitle As String
        Public LineName() As String
        Public MainKey As Short
        Public SortF As Short
        Public DelChr As String
        Public Sub Initialize()
            ' Gives SumLine its two elements, which must exist before MxDefineTotal writes
            ' SumLine(0) and SumLine(1).
            ReDim SumLine(1)
        End Sub
    End Structure
    ''' <summary>
    ''' Current table layout, written by MxDefineTotal on each rebuild and read by the grid setup,
    ''' grid filling and printing routines.
    ''' </summary>
    Private MX As MxStrct
    ''' <summary>
    ''' End date of the last requested view; TotalChange moves it and SetTermEnd rebuilds from it.
    ''' TotalOn receives these by reference and may pull them inside the recorded data range.
    ''' </summary>
    Private LastTotalYear As Short
    Private LastTotalMonth As Short
    Private LastTotalDay As Short
    Public Const TtlGridCellLmg As Short = 1

    Public Const TotalMenuQ As Integer = 4
    ''' <summary>
    ''' Asks for the last date, builds the view with full initialisation and shows frmTotal modally,
    ''' then stores the form's normal-state bounds and window state in IT slot 2.
    ''' </summary>
    Public Sub DspTotal()
        Dim i As Short
        With MX
            .Initialize()
        End With

        Dim Edt, Prg As String
        Dim DtOut As String = ""
        Edt = Format(Today, "yyyy-MM-dd")
        Prg = "集計表示する最後の日付を入力してください。"
        ' A nonzero return means the date dialog did not supply a date, so nothing is built.
        If frmDIN.DateInYMD(Prg, Edt, DtOut) <> 0 Then Exit Sub
        ' DtOut is read by position as yyyy-MM-dd: characters 1 to 4 give the year, 6 and 7 the
        ' month, the last two the day.
        LastTotalYear = Val(Left(DtOut, 4))
        LastTotalMonth = Val(Mid(DtOut, 6, 2))
        LastTotalDay = Val(Right(DtOut, 2))

        System.Windows.Forms.Application.DoEvents()
        ' The budget for the chosen year is read first and TotalOn runs only if that read returns
        ' 0; either failure returns before the main form is hidden.
        i = BgtRead(LastTotalYear)
        If i = 0 Then
            i = TotalOn(LastTotalYear, LastTotalMonth, LastTotalDay, 1)
        End If
        If i <> 0 Then Exit Sub
        CloseHhelp()
        frmMain.Hide()
        With frmTotal
            Beep()
            ' A maximized form is shown once, resized with ResizeSet(2) and hidden again before
            ' ShowDialog.
            If .WindowState = System.Windows.Forms.FormWindowState.Maximized Then
                .Show()
                .ResizeSet(2)
                .Visible = False
            End If
            frmTotal.ShowDialog()
            Beep()
            ' Bounds are stored only in the Normal state, so a maximized or minimized exit keeps
            ' the previously saved size.
            If .WindowState = System.Windows.Forms.FormWindowState.Normal Then
                IT.FormPosX(2) = frmTotal.Left
                IT.FormPosY(2) = frmTotal.Top
                IT.FormWidth(2) = frmTotal.Width
                IT.FormHeight(2) = frmTotal.Height
            End If

            IT.WstatTotal = frmTotal.WindowState
            .Close()
        End With
    End Sub
    ''' <summary>
    ''' Stores the three OLE colours that TotalGridSet and TotalOn read when colouring headers.
    ''' </summary>
    Public Sub SetTotalGridColor(ByVal UpTitleBack As Integer, ByVal UpTitleFore As Integer, ByVal TermDay As Integer)
        ColUpTitle = UpTitleBack
        ColUpTitleFore = UpTitleFore
        ColTermDay = TermDay
    End Sub
    ''' <summary>
    ''' Sets up the three grids in turn: grid 0 holds the income lines, grid 1 the expense lines and
    ''' grid 2 the three total lines, each sized from the section boundaries in MX. With InitFlag 1
    ''' the grids are re-created, labelled and coloured; with InitFlag 0 only the header colours of
    ''' grid 0 are reset.
    ''' </summary>
    Public Sub TotalGridSet(ByRef Grid() As DataGrid205.DataGrid205, ByVal InitFlag As Short)
        ' Remembers the column count of the previous call; when MX.ItemQ differs, for example when
        ' the window shrinks below seven days near the start of the data, InitFlag is forced to 1
        ' so the columns are re-created.
        Static ItemQP As Short
        Dim SelQ As Short
        If MX.ItemQ <> ItemQP Then
            ItemQP = MX.ItemQ
            InitFlag = 1
        End If
        Dim PLnum, MxIdx As Short
        Dim BackCol As Integer
        PLnum = 1
        Do While PLnum <= 3
            With Grid(PLnum - 1)
                ' SelQ is the section's line count and MxIdx the visible row count passed to
                ' SizeSet: IsMin of the count and 7 for income, IsMin of the count and 20 for
                ' expense, and the full count for the totals.
                Select Case PLnum - 1
                    Case 0
                        SelQ = MX.SumLine(0)
                        MxIdx = IsMin(SelQ, 7)
                    Case 1
                        SelQ = MX.SumLine(1) - MX.SumLine(0)
                        MxIdx = IsMin(SelQ, 20)
                    Case 2
                        SelQ = MX.DataQ - MX.SumLine(1)
                        MxIdx = SelQ
                End Select

                If InitFlag = 1 Then
                    .InitialSet(MX.ItemQ, SelQ, 1, False)
                End If
                frmTotal.SetGridFont(Grid(PLnum - 1))
                .AllowUserToResizeColumns = False

                Dim ColWidth(.ColumnCount - 1) As Integer
                Dim ColTitle(.ColumnCount - 1) As String
                Dim ColAlign(.ColumnCount - 1) As System.Windows.Forms.DataGridViewContentAlignment

                Dim Lnum1 As Short
                Dim Lname As String
                Dim Lheight, Lwidth As Single
                ' Column 0 width comes from the measured title text, every other column from the
                ' width of eleven '9' characters, matching the 11-character right-aligned amounts
                ' SetTotalMxData writes; each is widened by 20 percent.
                For Lnum1 = 0 To .ColumnCount - 1
                    If Lnum1 = 0 Then
                        Lname = MX.ItNameTitle
                        GetStringSize(Grid(PLnum - 1), Lname, .Font.Name, .Font.Size, Lheight, _
                            Lwidth, Drawing.FontStyle.Regular)
                    Else
                        GetStringSize(Grid(PLnum - 1), New String("9"c, 11), .Font.Name, .DefaultCellStyle.Font.Size, Lheight, Lwidth, Drawing.FontStyle.Regular)
                        Lname = MX.ItName(Lnum1 - 1)
                    End If
                    ColWidth(Lnum1) = Lwidth * 1.2
                    ColTitle(Lnum1) = Lname
                    ColAlign(Lnum1) = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
                Next

                If InitFlag = 1 Then
                    ' Row height is 1.5 times the height measured in the last pass of the loop
                    ' above, which is a value column's.
                    .SizeSet(ColWidth, Lheight * 1.5, MxIdx, -1, -1, -1)
                End If
                Dim Row As Integer

                ' Only grid 0 shows column headers; the lower grids hide them and lose one row of
                ' height so the three stack as one table, and grid 2, sized to show all its rows,
                ' gets no scroll bars.
                If PLnum = 1 Then
                    .HdTitleSet(ColTitle)
                Else
                    .ColumnHeadersVisible = False
                    .Height = .Height - .Rows(0).Height
                    If PLnum = 3 Then
                        .ScrollBars = ScrollBars.None
                    End If
                End If
                Dim OrgBack As System.Drawing.Color

                ' Resets the headers from column 1 on to column 0's colour, clearing any
                ' closing-day highlight before TotalOn recolours it. Exit Sub leaves the whole
                ' method here, so with InitFlag 0 grids 1 and 2 are not visited.
                If InitFlag = 0 Then
                    OrgBack = .Columns(0).HeaderCell.Style.BackColor
                    For Lnum1 = 1 To .ColumnCount - 1
                        .Columns(Lnum1).HeaderCell.Style.BackColor = OrgBack
                    Next
                    Exit Sub
                End If

                ' AddQ is the index in MX.LineName of the section's first line, so grid row n
                ' shows line AddQ+n-1.
                Dim AddQ As Short
                If PLnum = 1 Then
                    AddQ = 0
                ElseIf PLnum = 2 Then
                    AddQ = MX.SumLine(0)
                Else
                    AddQ = MX.SumLine(1)
                End If

                For Lnum1 = 1 To .DataCount
                    ' Line names get a leading space and are read-only; value cells change only
                    ' from code because EditMode is EditProgrammatically.
                    .Item(0, .GetRowNm(Lnum1)).Value = Space(1) & MX.LineName(Lnum1 + AddQ - 1)
                    .Item(0, .GetRowNm(Lnum1)).ReadOnly = True
                Next
                .EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
                .MultiSelect = False
                .AlignSet(ColAlign, System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter)

                If PLnum < 3 Then
                    If PLnum = 1 Then
                        BackCol = ColSumLine1
                    Else
                        BackCol = ColLeftTitle
                    End If

                    .ColorSet(0, RGB(255, 255, 255), ColUpTitleFore, _
                    ColUpTitle, , ColLeftTitleFore, BackCol)
                    .AlternatingRowsDefaultCellStyle.BackColor = _
                            System.Drawing.ColorTranslator.FromOle(ColAltntRow)

                    ' From the second data row on, every other row gets the section's name-cell
                    ' colour and fixed colours in the last three columns, the week, period and
                    ' budget columns. The date cells of the second data row alone are set to the
                    ' alternating-row colour.
                    For Row = .GetRowNm(2) To .RowCount - 1 Step 2
                        .Rows(Row).Cells(0).Style.BackColor = System.Drawing.ColorTranslator.FromOle(BackCol)
                        If Row = .GetRowNm(2) Then
                            For Lnum1 = 1 To .ColumnCount - 4
                                .Rows(Row).Cells(Lnum1).Style.BackColor = _
                                        System.Drawing.ColorTranslator.FromOle(ColAltntRow)
                            Next
                        End If
                        .Rows(Row).Cells(.ColumnCount - 3).Style.BackColor = _
                        System.Drawing.ColorTranslator.FromOle(ColWeekTtl)
                        .Rows(Row).Cells(.ColumnCount - 2).Style.BackColor = _
                        System.Drawing.ColorTranslator.FromOle(ColMonthTtl)
                        .Rows(Row).Cells(.ColumnCount - 1).Style.BackColor = _
                                System.Drawing.ColorTranslator.FromOle(ColBgt)
                    Next
                Else
                    ' The totals grid colours its three rows individually: income total, expense
                    ' total and balance.
                    .Rows(0).DefaultCellStyle.BackColor = System.Drawing.ColorTranslator.FromOle(ColSumLine1)
                    .Rows(1).DefaultCellStyle.BackColor = System.Drawing.ColorTranslator.FromOle(ColLeftTitle)
                    .Rows(2).DefaultCellStyle.BackColor = System.Drawing.ColorTranslator.FromOle(ColSumLine3)
                    .DefaultCellStyle.ForeColor = System.Drawing.ColorTranslator.FromOle(ColSumLineFore3)
                End If
                ' No cell is current after setup, and selection shows black text on light grey.
                .CurrentCell = Nothing
                With .DefaultCellStyle
                    .SelectionForeColor = Color.Black
                    .SelectionBackColor = System.Drawing.ColorTranslator.FromOle(ColSelBack)
                End With

            End With
            PLnum = PLnum + 1
        Loop

    End Sub
    ''' <summary>
    ''' Writes the accumulated amounts and the budgets into the three grids. Total is indexed by
    ''' line and column, with the day columns first and then the week and period totals; SumMonth
    ''' selects the budget month.
    ''' </summary>
    Private Sub SetTotalMxData(ByVal Total(,) As Integer, ByVal SumMonth As Short)
        Static TotalDay(2) As Short
        Dim BMoneyTB As String
        Dim Gmoney As Long
        Dim AddQ As Short
        Dim LnumS, ItemQ As Short
        Dim MxColNum, MxRowNum, Lnum, ItemNum As Short
        ' AddQ and ItemQ give each section's first line and line count, matching the split used in
        ' TotalGridSet.
        For LnumS = 1 To 3
            With frmTotal.TtlGrid(LnumS - 1)
                If LnumS = 1 Then
                    AddQ = 0
                    ItemQ = MX.SumLine(0)
                ElseIf LnumS = 2 Then
                    AddQ = MX.SumLine(0)
                    ItemQ = MX.SumLine(1) - MX.SumLine(0)
                Else
                    AddQ = MX.SumLine(1)
                    ItemQ = MX.DataQ - MX.SumLine(1)
                End If
                .RowsDefaultCellStyle.ForeColor = System.Drawing.Color.Black
                For Lnum = 1 To ItemQ
                    MxRowNum = .GetRowNm(Lnum)
                    For ItemNum = 1 To MX.ItemQ - 1
                        MxColNum = .GetColNm(ItemNum)
                        ' Each amount gets thousands separators and is right-aligned to 11
                        ' characters; a zero is written as 0.
                        BMoneyTB = RightAsc(Format(Total(Lnum + AddQ - 1, ItemNum - 1), "#,0"), 11)
                        .Item(MxColNum, MxRowNum).Value = BMoneyTB
                        .Item(MxColNum, MxRowNum).Style.ForeColor = System.Drawing.Color.Black
                    Next
                    MxColNum = .GetColNm(MX.ItemQ)
                    ' Budgets are filled only in the income and expense grids and not on their
                    ' last line, the unknown-item line; the totals grid gets blanks and the
                    ' unknown line's budget cell keeps its previous content.
                    If LnumS < 3 And Lnum < ItemQ Then
                        ' Lines beyond ItemDtQ for the section stay blank; otherwise ItemId maps
                        ' the line to its budget index, and a negative budget also shows blank.
                        If Lnum > ItemDtQ(LnumS - 1) Or Lnum < 1 Then
                            .Item(MxColNum, MxRowNum).Value = ""
                        Else
                            Gmoney = ItemBgt(SumMonth - 1, LnumS - 1, _
                            ItemId(LnumS - 1, Lnum - 1) - 1)
                            If Gmoney < 0 Then
                                .Item(MxColNum, MxRowNum).Value = ""
                            Else
                                .Item(MxColNum, MxRowNum).Value = _
                                RightAsc(Format(Gmoney, "#,0"), 11)
                                ' A budget below the period-total column (index MX.ItemQ-2 of
                                ' Total) is highlighted: income lines in a fixed OLE colour,
                                ' expense lines in red. Example: a period total of 12,000 against
                                ' a budget of 10,000 turns an expense line's budget red.
                                If Gmoney < Total(Lnum + AddQ - 1, MX.ItemQ - 1 - 1) Then
                                    If LnumS = 1 Then
                                        .Item(MxColNum, MxRowNum).Style.ForeColor = _
                                        System.Drawing.ColorTranslator.FromOle(&H60A000)
                                    Else
                                        .Item(MxColNum, MxRowNum).Style.ForeColor = System.Drawing.Color.Red
                                    End If
                                End If
                            End If
                        End If

                    ElseIf LnumS = 3 Then
                        .Item(MxColNum, MxRowNum).Value = ""
                    End If
                Next
                TotalDay(LnumS - 1) = MX.ItemQ
            End With
        Next
    End Sub
    Private Sub MxSort(ByVal Grid As Windows.Forms.Control, ByVal DataQ As Integer, ByVal k As Integer, _
                       ByVal tp As Integer)

    End Sub

    Private Sub GetSortMode(ByVal optBtn As Object, ByVal Smode As Integer)
    End Sub

    ''' <summary>
    ''' Fills MX from TotalOn's results. allDayQ is the column count, the day columns plus week
    ''' total, period total and budget: with 7 days ItemQ is 10, ItName(0) to ItName(6) are dates
    ''' from FstDay, 7 is the week total, 8 the period total and 9 the budget. AllItemQ is the line
    ''' count, ItemQ holds the two section boundaries, and ItemLen is not read.
    ''' </summary>
    Private Sub MxDefineTotal(ByVal allDayQ As Short, ByVal AllItemQ As Short, _
    ByVal ItemQ() As Short, ByVal ItemLen As Short, ByVal ItemName() As String, ByVal FstDay As Integer)
        Dim ColF As Short
        With MX
            .DataQ = AllItemQ
            .SumLine(0) = ItemQ(0)
            .SumLine(1) = ItemQ(1)
            .DspLinQ = 28

            .ItemQ = allDayQ
            ReDim .ItName(.ItemQ - 1)
            ReDim .LineName(.DataQ - 1)

            .ItNameTitle = "　項 目 名 　"
            For ColF = 1 To .ItemQ - 3
                ' FstDay is treated as an OLE Automation date serial; each header is that day plus
                ' the column offset, formatted as month/day with the abbreviated weekday.
                .ItName(ColF - 1) = Format(Date.FromOADate(FstDay + ColF - 1), "MM/dd(ddd)")
            Next
            .ItName(.ItemQ - 2 - 1) = "  週 合 計 "
            .ItName(.ItemQ - 1 - 1) = "  月 合 計 "
            .ItName(.ItemQ - 1) = "  予 算 額 "
            For ColF = 1 To .DataQ
                .LineName(ColF - 1) = ItemName(ColF - 1)
            Next
        End With

    End Sub
    ''' <summary>
    ''' Computes the view ending on the given date and redraws frmTotal, returning 0 on success and
    ''' -1 otherwise. The window is at most seven days, clamped to the recorded data range, and the
    ''' period total covers the closing period containing the end date. A nonzero InitFlag reloads
    ''' the data range and item names and rebuilds the grids fully; 0 reuses the saved names and
    ''' only refreshes them.
    ''' </summary>
    Public Function TotalOn(ByRef Year2 As Short, ByRef Month2 As Short, ByRef Day2 As Short, _
    ByVal InitFlag As Short) As Short
        Const MaxTotalD As Short = 7
        Dim Hha() As HhaStrct = Nothing
        Dim DayNum, ItemIdx, OutFlg As Short
        Dim Money As Integer
        Dim FstMdt As String
        Dim BfDay, RdDay, DayMax As Short
        Dim LstDateSN As Integer
        Static TtlStdNum As Long

        Dim Year1, Month1, Day1 As Short
        Dim TermEndDay As Short
        Dim StartMonth As Short
        Dim StartDay As Short
        Dim StartYear As Short
        Dim MonthMax, YearMax As Short
        Dim DayRead As Integer
        Dim LinNumO As Short
        ' Statics kept between calls: the data-range copy used for reading and the line names and
        ' section boundaries built from the two item combo boxes, so a call with InitFlag 0
        ' depends on an earlier call with a nonzero InitFlag.
        Static TtlHhaInf As HhaInfStrct
        Const ItemQ As Short = 3
        Static AllItem As Short
        Static ItemQP(1) As Short
        Static TtlItName() As String
        Dim FstDateSN As Integer
        Dim RdDayQ As Short
        Dim ErrFlg As Short
        Dim Result As Short
        Dim BtnItem, BtnItemI As System.Windows.Forms.ComboBox
        Dim idx As Short

        RdDayQ = MaxTotalD
        ' An end date after the last recorded date is moved back to it; the start is then found by
        ' AddSubDay with -6, RdDayQ-1 days back.
        If CmpYrMtDy(Year2, Month2, Day2, _
        HhaInf.LstYear, HhaInf.LstMonth, HhaInf.LstDay) = 1 Then

            Year2 = HhaInf.LstYear
            Month2 = HhaInf.LstMonth
            Day2 = HhaInf.LstDay
        End If
        Year1 = Year2
        Month1 = Month2
        Day1 = Day2
        AddSubDay(Year1, Month1, Day1, -1 * RdDayQ + 1)
        ' A start before the first recorded date is moved forward to it, and the end is raised to
        ' the start if it now falls earlier.
        If CmpYrMtDy(Year1, Month1, Day1, _
        HhaInf.FstYear, HhaInf.FstMonth, HhaInf.FstDay) = -1 Then

            Year1 = HhaInf.FstYear
            Month1 = HhaInf.FstMonth
            Day1 = HhaInf.FstDay
            If CmpYrMtDy(Year1, Month1, Day1, Year2, Month2, Day2) = 1 Then
                Year2 = Year1
                Month2 = Month1
                Day2 = Day1
            End If
        End If
        TermEndDay = IT.TermEndDay
        ' Closing days outside 1 to 31 are treated as 31, month end.
        If TermEndDay < 1 Or TermEndDay > 31 Then
            TermEndDay = 31
        End If
        ' StartYear/StartMonth/StartDay is the closing date of the period containing the end date:
        ' the closing day of the end date's month, or of the next month when the end day is past
        ' it. Example: closing day 25 and an end date of March 28 give a closing date of April 25.
        StartYear = Year2
        StartMonth = Month2
        StartDay = TermEndDay
        If Day2 > TermEndDay Then
            StartMonth = StartMonth + 1
            If StartMonth > 12 Then
                StartYear = StartYear + 1
                StartMonth = 1
            End If
        End If
        ' MonthMax holds a year and YearMax a month; with DayMax they form the period's first day,
        ' the day after the previous closing. In the example this is March 26; with closing day
        ' 31, DayMax wraps to 1 and the period starts on the 1st of the end date's month.
        MonthMax = StartYear
        YearMax = StartMonth - 1
        DayMax = StartDay + 1
        If DayMax > 31 Then
            DayMax = 1
            YearMax = YearMax + 1
        End If

        ' A month of 0 after the subtraction becomes December of the previous year.
        If YearMax < 1 Then
            YearMax = 12
            MonthMax = MonthMax - 1
        End If
        If InitFlag <> 0 Then
            TtlHhaInf = HhaInf
            TtlStdNum = 0
        End If

        ' Reading starts at the earlier of the period's first month and the window's first month,
        ' so records for both the window and the whole period are loaded.
        If CmpYrMt(MonthMax, YearMax, _
            Year1, Month1) < 0 Then
            TtlHhaInf.NowYear = MonthMax
            TtlHhaInf.NowMonth = YearMax
        Else
            TtlHhaInf.NowYear = Year1
            TtlHhaInf.NowMonth = Month1
        End If
        ' NowMonthQ counts months from the read start to the later of the closing month and the
        ' end month, as a difference of year*100+month values plus one.
        If CmpYrMt(StartYear, StartMonth, _
            Year2, Month2) < 0 Then
            TtlHhaInf.NowMonthQ = Year2 * 100 + Month2 - _
                (TtlHhaInf.NowYear * 100 + TtlHhaInf.NowMonth) + 1
        Else
            TtlHhaInf.NowMonthQ = StartYear * 100 + StartMonth - _
                (TtlHhaInf.NowYear * 100 + TtlHhaInf.NowMonth) + 1
        End If
        ' The read start is not allowed before the first recorded month.
        If TtlHhaInf.NowYear * 100 + TtlHhaInf.NowMonth < _
            HhaInf.FstYear * 100 + HhaInf.FstMonth Then

            TtlHhaInf.NowYear = HhaInf.FstYear
            TtlHhaInf.NowMonth = HhaInf.FstMonth
        End If

        ' A result of 1 returns -1 with no message; a negative result reports a read failure, and
        ' no records read reports that no data matches.
        Result = HhaRead(TtlHhaInf, RdDay, Hha, 1)
        If Result = 1 Then Return -1
        If Result < 0 Or RdDay < 1 Then
            If Result < 0 Then ErrFlg = 1 Else ErrFlg = 2
        Else

            BtnItem = frmMain.cboITEM(0)
            BtnItemI = frmMain.cboITEM(1)
            ' Line names are built only on initial calls. Income items fill indexes 0 to
            ' ItemQP(0)-2 from combo entries 1 on, index ItemQP(0)-1 is the unknown income item,
            ' expense items follow likewise up to ItemQP(1)-1, and the last three lines are the
            ' income total, expense total and balance. Entry 0 of each combo is not copied.
            If InitFlag <> 0 Then
                ItemQP(0) = BtnItem.Items.Count
                ItemQP(1) = ItemQP(0) + BtnItemI.Items.Count
                AllItem = ItemQP(1) + ItemQ
                ReDim TtlItName(AllItem - 1)
                For idx = 1 To BtnItem.Items.Count - 1
                    TtlItName(idx - 1) = BtnItem.Items(idx)
                Next

                TtlItName(BtnItem.Items.Count - 1) = "(不明)"
                TtlItName(AllItem - 2 - 1) = "(入金合計)"

                For idx = 1 To BtnItemI.Items.Count - 1
                    TtlItName(idx - 1 + ItemQP(0)) = BtnItemI.Items(idx)
                Next

                TtlItName(ItemQP(0) + BtnItemI.Items.Count - 1) = "(不明)"
                TtlItName(AllItem - 1 - 1) = "(出金合計)"
                TtlItName(AllItem - 1) = "(差引残高)"

            End If

            ' One row per line and ten columns: day columns 0 to RdDayQ-1, the week total at
            ' RdDayQ and the period total at RdDayQ+1.
            Dim Total(AllItem - 1, 9) As Integer

            FstMdt = Format(Year1, "0000") & "/" & Format(Month1, "00") _
                & "/" & Format(Day1, "00")
            ' Start and end become day serials; their difference plus one is the window length,
            ' capped at seven.
            FstDateSN = BaseLib205.DateConvToSN(FstMdt)
            FstMdt = Format(Year2, "0000") & "/" & Format(Month2, "00") _
            & "/" & Format(Day2, "00")
            LstDateSN = BaseLib205.DateConvToSN(FstMdt)
            RdDayQ = LstDateSN - FstDateSN + 1

            If RdDayQ > MaxTotalD Then RdDayQ = MaxTotalD

            If RdDayQ < 1 Then
                ErrFlg = 2
            Else
                Dim OutMoney As Integer
                Dim AccDayFlag As Boolean = False
                Dim LoopCount As Short = 0
                Dim BfDayP As Short = 0
                ' Walks the records once in read order. The balance line is filled per day: a day
                ' with records gets the balance of its last record, a day without records carries
                ' the previous balance held in OutMoney. Before the first in-window record,
                ' OutMoney is that record's balance with its own movement undone (Blnc + OutMoney
                ' - InMoney), the balance at the window start.
                While True
                    LoopCount = LoopCount + 1
                    ' After the last record, the days from DayNum+1 to the window end get the last
                    ' known balance.
                    If LoopCount > RdDay Then
                        If DayNum >= RdDayQ Then Exit While
                        If DayNum < 0 Then DayNum = 0
                        For BfDay = DayNum + 1 To RdDayQ
                            Total(AllItem - 1, BfDay - 1) = OutMoney
                        Next
                        Exit While
                    End If
                    DayRead = GetDateSN(Hha(LoopCount - 1))
                    DayNum = DayRead - FstDateSN + 1
                    ' A record past the window fills the rest of the balance line; once the period
                    ' total has been gathered nothing more needs reading.
                    If DayNum > RdDayQ Then
                        If RdDayQ > BfDayP Then

                            If BfDayP = 0 Then OutMoney = _
                                Hha(LoopCount - 1).Blnc + Hha(LoopCount - 1).OutMoney _
                            - Hha(LoopCount - 1).InMoney

                            For BfDay = BfDayP + 1 To RdDayQ

                                Total(AllItem - 1, BfDay - 1) = OutMoney

                            Next
                        End If
                        If AccDayFlag = True Then
                            Exit While
                        End If

                    End If
                    ' The period total is gathered once: at the first record, in read order, dated
                    ' inside the period, an inner scan adds it and each following record while
                    ' they stay in the period to the period column of its item line and of the
                    ' income or expense total line. Until such a record appears, each record is
                    ' tested again.
                    If AccDayFlag = False Then
                        Dim tLoopCount As Short = LoopCount
                        While CheckMtTotalDay(Hha(tLoopCount - 1), _
                        MonthMax, YearMax, DayMax, _
                        StartYear, StartMonth, StartDay) > 0

                            AccDayFlag = True
                            ItemIdx = GetTotalMoney(Hha(tLoopCount - 1), _
                            BtnItem, BtnItemI, Money, OutFlg)
                            Total(ItemIdx - 1, RdDayQ + 2 - 1) = _
                                Total(ItemIdx - 1, RdDayQ + 2 - 1) + Money
                            LinNumO = AllItem - 2 + OutFlg
                            Total(LinNumO - 1, RdDayQ + 2 - 1) = _
                            Total(LinNumO - 1, RdDayQ + 2 - 1) + Money
                            tLoopCount = tLoopCount + 1
                            If tLoopCount > RdDay Then
                                Exit While
                            End If

                        End While
                        If AccDayFlag = True Then
                            ' tLoopCount is one past the last scanned record in 1-based terms, so
                            ' tLoopCount-2 is that record's 0-based index and its balance becomes
                            ' the period balance.
                            Total(AllItem - 1, RdDayQ + 2 - 1) = _
                                Hha(tLoopCount - 1 - 1).Blnc
                        End If

                    End If

                    If DayNum > RdDayQ Then
                        Exit While
                    End If
                    ' Records before the window (DayNum 0 or less) only take part in the period
                    ' scan.
                    If DayNum > 0 Then
                        ' Days skipped since the previous record get the carried balance. Example:
                        ' records on days 2 and 5 fill day 1 with the opening balance and days 3
                        ' and 4 with day 2's balance.
                        If DayNum > BfDayP + 1 Then
                            If BfDayP = 0 Then OutMoney = _
                            Hha(LoopCount - 1).Blnc + Hha(LoopCount - 1).OutMoney _
                            - Hha(LoopCount - 1).InMoney
                            For BfDay = BfDayP + 1 To DayNum - 1

                                Total(AllItem - 1, BfDay - 1) = OutMoney

                            Next
                        End If

                        ' ItemIdx is the 1-based item line and OutFlg is 0 for income and 1 for
                        ' expense, so LinNumO picks the income total line (AllItem-2, 1-based) or
                        ' the expense total line (AllItem-1, 1-based).
                        ItemIdx = GetTotalMoney(Hha(LoopCount - 1), BtnItem, _
                                                BtnItemI, Money, OutFlg)
                        Total(ItemIdx - 1, DayNum - 1) = Total(ItemIdx - 1, DayNum - 1) + Money
                        LinNumO = AllItem - 2 + OutFlg
                        Total(LinNumO - 1, DayNum - 1) = Total(LinNumO - 1, DayNum - 1) + Money
                        Total(LinNumO - 1, RdDayQ + 1 - 1) = Total(LinNumO - 1, RdDayQ + 1 - 1) + Money
                        Total(AllItem - 1, DayNum - 1) = Hha(LoopCount - 1).Blnc
                        BfDayP = DayNum

                        OutMoney = Total(AllItem - 1, DayNum - 1)

                        Total(ItemIdx - 1, RdDayQ + 1 - 1) = Total(ItemIdx - 1, RdDayQ + 1 - 1) + Money
                    End If
                End While
                ' The week balance is the last day's balance, and when no record fell in the
                ' period the period balance is the same.
                Total(AllItem - 1, RdDayQ + 1 - 1) = Total(AllItem - 1, RdDayQ - 1)
                If AccDayFlag = False Then Total(AllItem - 1, RdDayQ + 2 - 1) = Total(AllItem - 1, RdDayQ - 1)

                ' The budget is read for the closing year, whose months SetTotalMxData indexes
                ' with StartMonth.
                Result = BgtRead(StartYear)

                ' Columns are the days plus week, period and budget; 20 goes to ItemLen, which
                ' MxDefineTotal does not read.
                MxDefineTotal(RdDayQ + 3, AllItem, ItemQP, 20, TtlItName, FstDateSN)
                ' An initial build goes through frmTotal.FormSet; a refresh resets grid 0's header
                ' colours and resizes the form.
                If InitFlag = 1 Then
                    frmTotal.FormSet()
                Else
                    TotalGridSet(frmTotal.TtlGrid, 0)
                    frmTotal.ResizeSet(2)
                End If

                TotalStatOn(TtlHhaInf, FstDateSN, LstDateSN, StartMonth, TermEndDay)

                SetTotalMxData(Total, StartMonth)
                Dim SunDay, SunOfs, DayVal As Short
                SunDay = 0
                SunOfs = 0

                ' Finds the day column that is the closing day. With closing day 31 the month end
                ' is where the day number drops, or, on the last column, where the following day's
                ' number is smaller; otherwise it is the column whose day equals the closing day.
                ' Example: days 29, 30, 1 give SunDay 2. With no match SunDay stays 0 and no
                ' column is highlighted.
                Dim ColorNum As Integer
                For DayNum = 1 To RdDayQ
                    DayVal = CInt(Right(DateConvFromSN(FstDateSN + DayNum - 1), 2))
                    If TermEndDay = 31 Then
                        If DayVal < SunOfs Then
                            SunDay = DayNum - 1
                            Exit For
                        ElseIf DayNum = RdDayQ Then
                            SunOfs = DayVal
                            If CInt(Right(DateConvFromSN(FstDateSN + DayNum), 2)) < SunOfs Then
                                SunDay = DayNum
                                Exit For
                            End If
                        End If
                    End If
                    SunOfs = DayVal
                    If SunOfs = TermEndDay Then
                        SunDay = DayNum
                        Exit For
                    End If
                Next
                ' Only the day column headers of grid 0 are recoloured: the closing day in the
                ' closing-day colour, the others in the header colour.
                For DayNum = 1 To RdDayQ
                    If DayNum = SunDay Then
                        ColorNum = ColTermDay
                    Else
                        ColorNum = ColUpTitle
                    End If
                    With frmTotal.TtlGrid(0)
                        .Columns(.GetColNm(DayNum)).HeaderCell.Style.BackColor = System.Drawing.ColorTranslator.FromOle(ColorNum)
                    End With
                Next
                BtnItem = Nothing
                BtnItemI = Nothing
                Return 0
            End If
        End If
        BtnItem = Nothing
        BtnItemI = Nothing
        Dim Msg As String
        ' ErrFlg 2 means nothing to total; 1 means a read failure.
        If ErrFlg = 2 Then
            Msg = "該当する集計データがありません。"
        Else
            Msg = "集計データ読込みに失敗しました。"
        End If
        ErrDisp("集計データ処理", Msg)
        Return -1
    End Function
    ''' <summary>
    ''' Returns 1 when the record's date lies between the two dates, both inclusive, and 0
    ''' otherwise.
    ''' </summary>
    Private Function CheckMtTotalDay(ByVal TtlHha As HhaStrct, ByVal FstYear As Short, _
                                    ByVal FstMonth As Short, ByVal FstDay As Short, _
                                    ByVal LstYear As Short, ByVal LstMonth As Short, ByVal LstDay As Short) As Short
        If CmpYrMtDy(TtlHha.year, TtlHha.Month, TtlHha.day, _
                          FstYear, FstMonth, FstDay) < 0 Then
            Return 0
        End If
        If CmpYrMtDy(TtlHha.year, TtlHha.Month, TtlHha.day, _
                          LstYear, LstMonth, LstDay) > 0 Then
            Return 0
        End If
        Return 1
    End Function
    ''' <summary>
    ''' Writes the view's labels: the period-total and budget captions with the closing month number
    ''' in row 0 of grid 0's last two columns, the full recorded date range in TssDate(1), the
    ''' window's first and last dates in TssDate(3), and the closing day in TssDate(5).
    ''' </summary>
    Private Sub TotalStatOn(ByVal TtlInf As HhaInfStrct, ByVal FstDay As Integer, _
                            ByVal LstDay As Integer, ByVal tMonth As Short, ByVal LmtDay As Short)

        Dim YearMk, MonthMk, DayMK As String
        With frmTotal
            YearMk = "年"
            MonthMk = "月"
            DayMK = "日"
            Dim DateS As String = ""

            Dim Email As String = StrConv(Format(tMonth, ""), VbStrConv.Wide) & "月"
            ' The caption uses the plain month number, replacing the full-width form built on the
            ' previous line.
            Email = Format(tMonth, "") & "月"
            With .TtlGrid(0)
                .Item(.ColumnCount - 2, 0).Value = Email & "締合計"

                .Item(.ColumnCount - 1, 0).Value = Email & "予算 "
            End With
            DateS = TtlInf.FstYear & YearMk & Format(TtlInf.FstMonth, "00") & MonthMk & Format(TtlInf.FstDay, "00") & DayMK & "～" & _
        TtlInf.LstYear & YearMk & Format(TtlInf.LstMonth, "00") & MonthMk & Format(TtlInf.LstDay, "00") & DayMK
            .TssDate(1).Text = DateS

            ' FstDay and LstDay are day serials read as OLE Automation dates.
            DateS = Format(Date.FromOADate(FstDay), "yyyy年 MM月 dd日") & "～" & _
                        Format(Date.FromOADate(LstDay), "yyyy年 MM月 dd日")
            .TssDate(3).Text = DateS
            ' A closing day of 31 or out of range shows as month end; others show as full-width
            ' digits.
            If LmtDay > 30 Or LmtDay < 1 Then
                DateS = "末"
            Else
                DateS = StrConv(Format(LmtDay, ""), VbStrConv.Wide)
            End If
            .TssDate(5).Text = DateS & "日締"
        End With
    End Sub
    ''' <summary>
    ''' Classifies a record and returns its 1-based line index in Total. A positive InMoney counts
    ''' as income at its item's index in TBLin; any other record counts as expense with OutMoney, at
    ''' its TBLout index offset by the income count. An item not found (SrchTable below 1) maps to
    ''' the combo's count, the unknown-item line. Example: with 8 income and 12 expense entries, an
    ''' unlisted expense item returns 20.
    ''' </summary>
    Private Function GetTotalMoney(ByVal tHha As HhaStrct, ByVal TBLin As System.Windows.Forms.ComboBox, _
    ByVal TBLout As System.Windows.Forms.ComboBox, ByRef Money As Integer, _
    ByRef InOutF As Short) As Short
        If tHha.InMoney > 0 Then
            InOutF = 0
            GetTotalMoney = SrchTable(TBLin, tHha.Item)
            If GetTotalMoney < 1 Then GetTotalMoney = TBLin.Items.Count
            Money = tHha.InMoney

        Else
            InOutF = 1
            GetTotalMoney = SrchTable(TBLout, tHha.Item)
            If GetTotalMoney < 1 Then GetTotalMoney = TBLout.Items.Count
            GetTotalMoney = GetTotalMoney + TBLin.Items.Count
            Money = tHha.OutMoney
        End If
    End Function
    ''' <summary>
    ''' Moves the stored end date by flag days and refreshes without full initialisation; if the
    ''' refresh fails the date is moved back by the same amount and a beep sounds.
    ''' </summary>
    Public Sub TotalChange(ByVal flag As Short)
        Dim Result As Short
        AddSubDay(LastTotalYear, LastTotalMonth, LastTotalDay, flag)
        Result = TotalOn(LastTotalYear, LastTotalMonth, LastTotalDay, 0)
        If Result <> 0 Then
            AddSubDay(LastTotalYear, LastTotalMonth, LastTotalDay, -1 * flag)
            Beep()
        End If
    End Sub
    ''' <summary>
    ''' Prints the table as shown, paged to fit the paper. The grid texts are copied into StrMx,
    ''' each page is laid out in FmDv as text fields plus ruled lines and sent through DrvPrint, and
    ''' pages continue until every line is printed.
    ''' </summary>
    Public Sub TotalPrint(ByRef PrTitle As String, ByRef PrUsrName As String, _
                          ByRef PPsize As Short, ByRef PrBaseX As Short, ByRef PrBaseY As Short, _
                          ByVal MaxRowQA4 As Short, ByVal MaxRowQB5 As Short)
        Dim ColF, ColT As Short
        Dim WidthTtl As Short
        Dim i, LineNum As Short

        Dim WidthMM, LengMM As Single
        Dim PrDraw() As Short
        Dim Lname() As String
        Dim FldText() As String
        Dim ColName As String
        Dim FontName As String
        Dim FontSize As Integer
        Dim FontHeight As Single
        Dim FontWidth As Single
        Dim RowMx As Integer
        Dim ResultNm As Short
        Dim PrBaseWk, PrLengWk As Integer
        Dim ud As String
        Dim LnumP As Short
        Dim ColQ As Short
        Dim ColQP As Integer
        Dim TtlGrid(2) As DataGrid205.DataGrid205
        Dim DataQ As Short = MX.DataQ

        ' ColQ is the name column plus the MX.ItemQ value columns.
        ColQ = MX.ItemQ + 1
        ReDim Lname(ColQ - 1)
        Dim LineStart As Short
        Dim BakF As Boolean
        Dim StrVal, Msg As String
        Dim BaseX As Integer
        Dim PaperSel As Short
        Dim StrMx(DataQ - 1, ColQ - 1) As String
        Msg = "[ 印刷開始 ] ボタンで印刷を開始します。"
        ResultNm = PrDataIn("集計データの印刷", Msg, "", "", "", "", PrTitle, _
                            PrUsrName, PPsize, PrBaseX, PrBaseY)
        If ResultNm <> 0 Then
            Exit Sub
        End If
        With frmTotal
            frmTotal.Cursor = System.Windows.Forms.Cursors.WaitCursor
            ReDim PrDraw(ColQ - 1)
            WidthTtl = 0
            ' Print column widths are in character units: the header text length, plus 2 for the
            ' name column; WidthTtl is their sum.
            For LineNum = 0 To ColQ - 1
                If LineNum = 0 Then
                    Lname(LineNum) = MX.ItNameTitle
                Else
                    Lname(LineNum) = MX.ItName(LineNum - 1)
                End If
                PrDraw(LineNum) = LenAsc(Lname(LineNum))
                If LineNum = 0 Then
                    PrDraw(LineNum) = PrDraw(LineNum) + 2
                End If
                WidthTtl = WidthTtl + PrDraw(LineNum)
            Next
            FontName = "ＭＳ 明朝"
            ' A paper size of 13 uses 182 by 257 mm and font size 8; any other value is set to 9
            ' with 210 by 297 mm and font size 9.
            If PPsize = 13 Then
                WidthMM = 182
                LengMM = 257
                FontSize = 8
            Else
                PPsize = 9
                WidthMM = 210
                LengMM = 297
                FontSize = 9
            End If

            Dim TtlFont As System.Drawing.Font
            TtlFont = SetNewFont(FontName, FontSize)
            PaperSel = IT.PrSheet
            Dim PrNew As DrvPrStrct = Nothing
            DrvPrDefault(PrNew)
            GetStringSize(frmTotal, "5", TtlFont.Name, TtlFont.Size, FontHeight, FontWidth, TtlFont.Style)

            ' The base offsets are given in characters and turned into pixels with the measured
            ' width and height of one digit.
            BaseX = PrBaseX * FontWidth
            Dim BaseY As Integer = PrBaseY * FontHeight
            Dim k As Short
            ' Copies every cell of the three grids into StrMx, placing each section at its
            ' starting line so StrMx lines match MX.LineName.
            For k = 0 To 2
                TtlGrid(k) = frmTotal.TtlGrid(k)
                Dim MxLine As Short
                If k = 0 Then
                    LineStart = 0
                    MxLine = MX.SumLine(0)
                ElseIf k = 1 Then
                    LineStart = MX.SumLine(0)
                    MxLine = MX.SumLine(1) - MX.SumLine(0)
                Else
                    LineStart = MX.SumLine(1)
                    MxLine = MX.DataQ - MX.SumLine(1)
                End If
                With TtlGrid(k)
                    For i = 1 To MxLine
                        RowMx = .GetRowNm(i)
                        For ColF = 0 To MX.ItemQ
                            ColT = .GetColNm(ColF)
                            StrMx(LineStart + i - 1, ColF) = .Item(ColT, RowMx).Value
                        Next
                    Next
                End With
            Next

            ColName = .TssDate(3).Text

            Dim FmDv As FmDvStrct = Nothing
            GetFmNewDt(FmDv)

            FmDv.Drct = 0
            FmDv.PPtype = PPsize
            FmDv.PPx = WidthMM
            FmDv.PPy = LengMM

            Dim Fdraw As System.Drawing.Graphics = frmTotal.CreateGraphics()
            Dim LineRest As Short = DataQ
            LineNum = 0
            LnumP = 0
            i = 0
            ' RowHeight is the extra pixel spacing between lines; TotalRowHeight is the gap after
            ' each column, 4 pixels or 1 on the smaller paper.
            Dim RowHeight As Single = 2
            Dim TotalRowHeight As Single = 4
            If PPsize = 13 Then
                TotalRowHeight = 1
            End If
            ' BottomPage is how many lines fit the page height, each line being the font height
            ' plus RowHeight.
            Dim BottomPage As Integer = BaseLib205.MMToPixel_Y(FmDv.PPy, Fdraw) / (FontHeight + RowHeight)
            Dim PrFld As DrvPrStrct = Nothing
            Dim FildSts As DspFldStrct = Nothing

            DrvPrDefault(PrFld)

            PrFld.FldType = 2
            PreViewF = True
            ud = ""

            ResultNm = DrvPrintField(Fdraw, PrFld, ud, 0.0!, 0.0!, FildSts)
            PreViewF = False
            PrFld = Nothing
            FildSts = Nothing
            Do
                Dim LineY, LineX As Integer
                LineY = BaseY
                LineX = BaseX

                Dim Tmp As Integer
                ' Tmp is the page's row count: the lines that fit less twice the top offset and
                ' four more, capped by the lines left, plus one for the title row.
                Tmp = IsMin(BottomPage - PrBaseY * 2 - 3 - 1, LineRest)
                Tmp = Tmp + 1
                ColQP = ColQ
                Dim AllFldQ As Integer
                ' Fields per page: one text per cell, three more, ColQ-1 column rules, Tmp-1 row
                ' rules and one frame, each starting as a default field.
                AllFldQ = CInt(ColQ * Tmp + 3 + ColQ - 1 + Tmp - 1 + 1)
                FmDv.fldQ = AllFldQ
                ReDim FmDv.FldDt(FmDv.fldQ - 1)
                For k = 0 To FmDv.fldQ - 1
                    FmDv.FldDt(k) = PrNew
                Next
                ReDim FldText(FmDv.fldQ - 1)

                i = 1
                LnumP = LnumP + 1
                ResultNm = SetPrintTitle(Fdraw, FmDv, i, FldText, LineX, LineY, _
                                         WidthTtl, FontHeight, PrTitle, PrUsrName, ColName, LnumP, TtlFont)
                If ResultNm <> 0 Then
                    BakF = True
                    Exit Do
                End If
                Dim LineXk As Integer = BaseX
                Dim LineWk As Integer = LineY
                Dim LineLeng, LineW As Integer
                ' The frame spans the summed column widths plus one gap per column, and the page's
                ' rows times the line height.
                LineW = (WidthTtl * FontWidth + ColQP * TotalRowHeight)
                LineLeng = Tmp * FontHeight + Tmp * RowHeight

                i = i + 1
                With FmDv.FldDt(i - 1)
                    .FldType = 2
                    .x = BaseLib205.PixelToMM_X(LineXk, Fdraw)
                    .y = BaseLib205.PixelToMM_Y(LineWk, Fdraw)
                    .ImgWidth = BaseLib205.PixelToMM_X(LineW * 10, Fdraw)
                    .ImgHeight = BaseLib205.PixelToMM_Y(LineLeng * 10, Fdraw)
                    .LineWidth = 3
                End With

                LineY = LineY + RowHeight / 2
                Dim LineKey As Short
                ' Row 1 prints the column titles; later rows advance LineNum, which counts data
                ' lines across pages.
                For LineKey = 1 To Tmp
                    If LineKey > 1 Then
                        LineNum = LineNum + 1
                    End If
                    LineX = BaseX
                    For ColF = 1 To ColQP
                        If LineKey = 1 Then
                            StrVal = Lname(ColF - 1)
                        Else
                            StrVal = StrMx(LineNum - 1, ColF - 1)
                        End If
                        ' Titles and line names are left-aligned to the column width; amounts are
                        ' trimmed, zeros blanked and the rest right-aligned.
                        If LineKey = 1 Or ColF = 1 Then
                            StrVal = LeftAsc(StrVal, PrDraw(ColF - 1))
                        Else
                            StrVal = LTrim(StrVal)
                            If StrVal = "0" Then
                                StrVal = ""
                            Else
                                ' In the budget column the budget text and the preceding
                                ' period-total text are passed through Format and Val and
                                ' compared; a smaller budget gets an asterisk.
                                If ColF = ColQP And Not StrVal = "" Then
                                    Msg = Format(StrVal, "General Number")
                                    ud = Format(LTrim(StrMx(LineNum - 1, ColF - 2)), "General Number")
                                    If Val(Msg) < Val(ud) Then
                                        StrVal = "*" & StrVal
                                    End If

                                End If
                                StrVal = RightAsc(StrVal, PrDraw(ColF - 1))
                            End If
                        End If
                        i = i + 1
                        FldText(i - 1) = StrVal
                        Call SetFmFont(FmDv.FldDt(i - 1), TtlFont)
                        With FmDv.FldDt(i - 1)
                            .x = BaseLib205.PixelToMM_X(LineX, Fdraw)
                            .y = BaseLib205.PixelToMM_Y(LineY, Fdraw)
                        End With
                        LineX = LineX + (FontWidth * PrDraw(ColF - 1) + TotalRowHeight)
                        ' Column rules are added once per page, from the title row, spanning the
                        ' frame height; they are heavy after the name column and after the last
                        ' day column, before the week total.
                        If LineKey = 1 And ColF < ColQP Then
                            i = i + 1
                            With FmDv.FldDt(i - 1)
                                .FldType = 2

                                PrBaseWk = LineX
                                .x = PixelToMM_X(PrBaseWk, Fdraw)
                                .y = BaseLib205.PixelToMM_Y(LineWk, Fdraw)
                                .ImgWidth = 0
                                .ImgHeight = BaseLib205.PixelToMM_Y(LineLeng * 10, Fdraw)
                                Select Case ColF
                                    Case 1, ColQP - 3
                                        .LineWidth = 3
                                    Case Else
                                        .LineWidth = 0
                                End Select
                                If ColF = 1 Then .LineWidth = 3
                            End With
                        End If
                    Next
                    LineY = LineY + (FontHeight + RowHeight)
                    ' A row rule follows every row but the page's last; it is heavy under the
                    ' title row, after the last income and last expense lines, and before the
                    ' final line.
                    If LineKey < Tmp Then
                        i = i + 1
                        With FmDv.FldDt(i - 1)
                            .FldType = 2
                            .x = PixelToMM_X(LineXk, Fdraw)
                            PrLengWk = LineY - RowHeight / 2
                            .y = PixelToMM_Y(PrLengWk, Fdraw)
                            .ImgWidth = BaseLib205.PixelToMM_X(LineW * 10, Fdraw)
                            .ImgHeight = 0

                            If LineKey = 1 Then
                                .LineWidth = 3
                            Else
                                Select Case LineNum
                                    Case MX.SumLine(0), MX.SumLine(1)
                                        .LineWidth = 3
                                    Case DataQ - 1
                                        .LineWidth = 3
                                    Case Else
                                        .LineWidth = 0
                                End Select
                            End If

                        End With
                    End If
                Next
                ' A failing print stops the paging and suppresses the completion message.
                ResultNm = DrvPrint(FmDv, FldText, PaperSel, PrBaseX, PrBaseY, 0)
                If ResultNm <> 0 Then
                    BakF = True
                    Exit Do
                End If
                ' LineRest counts the data lines not yet printed.
                LineRest = DataQ - LineNum

            Loop While LineRest > 0
            Fdraw.Dispose()
            frmTotal.Cursor = System.Windows.Forms.Cursors.Default
            If Not BakF Then
                Msg = (ColName & "  印刷完了しました。")
                frmMSG.MsgOK(Msg, "集計データの印刷", frmTotal)
            End If
            PrNew = Nothing
            FmDv = Nothing

        End With

    End Sub

    ''' <summary>
    ''' Asks for the closing day in the range 1 to 31; a changed value is saved through InitWrite
    ''' and the view is rebuilt from the stored end date with full initialisation.
    ''' </summary>
    Public Sub SetTermEnd()
        Dim Result As Short
        Dim Day, Msg As String
        Day = Format(IT.TermEndDay, "")
        Day = LeftAsc(Day, 2)
        Msg = "月集計の締め日を入力してください。" & vbNewLine & "(月末締めの場合は31を入れます。)"
        Result = frmMSG.Input205(Day, Msg, "締め日の設定", frmTotal, 0, 0, "01,31")
        If Result <> 0 Then Exit Sub
        If CInt(Day) <> IT.TermEndDay Then
            IT.TermEndDay = CInt(Day)
            Result = InitWrite(InitFile, IT)
            Result = TotalOn(LastTotalYear, LastTotalMonth, LastTotalDay, 1)
        End If
    End Sub
    Private Function PrStartSel(ByVal PrTitle As String, ByVal PrUsrName As String, _
                    ByVal PPsize As Integer, ByVal PrBaseX As Integer, ByVal PrBaseY As Integer) _
                    As Integer

    End Function

End Module
