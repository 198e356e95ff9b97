Public Class DataGrid205Tests

    <Fact> Public Sub MatrixAndSizeSetLayOutTheGrid()
        Dim g As New DataGrid205.DataGrid205
        g.InitialSet(3, 10, 1)
        ' 1 fixed + 3 items, 80 wide each; 8 of 10 rows shown so a scroll bar is allowed for.
        Assert.Equal({4, 10, 3, 10}, {g.ColumnCount, g.RowCount, g.ItemCount, g.DataCount})
        Assert.True(g.Columns(0).ReadOnly And g.Columns(0).Frozen)
        Assert.False(g.Columns(1).ReadOnly Or g.Columns(1).Frozen)
        Assert.Equal({30, 25, 232, 4 * 80 + 3 + 17}, {g.ColumnHeadersHeight, g.Rows(9).Height, g.Height, g.Width})
        Assert.False(g.RowHeadersVisible)
        Assert.Equal(DataGridViewEditMode.EditOnEnter, g.EditMode)

        ' The new-row line counts in RowCount only; all rows shown, so no scroll bar.
        g.MatrixSet(1, 3, 1, AllowUserAdd:=True)
        g.SizeSet({50, 60}, 20, 5, RowHdWidth:=40)
        Assert.Equal({4, 3}, {g.RowCount, g.DataCount})
        Assert.True(g.RowHeadersVisible)
        Assert.Equal({20, 20 + 20 * 5 + 2, 50 + 60 + 40 + 3}, {g.ColumnHeadersHeight, g.Height, g.Width})
    End Sub

    <Fact> Public Sub GetDataLeavesOutTrailingBlankRows()
        Dim g As New DataGrid205.DataGrid205
        g.MatrixSet(2, 5, 1)
        ' Data(item, row), from 0: row 5 is past the grid and dropped, row 4 holds a blank only; empty cells read as Nothing.
        Dim d(1, 5) As String
        d(0, 0) = "a" : d(1, 0) = "b" : d(0, 2) = "c" : d(1, 3) = "d" : d(0, 4) = " " : d(0, 5) = "x"
        g.SetData(d)
        g.SetData(DataS:={"e"})
        Assert.Null(g(0, 0).Value)

        Dim outD(,) As String = Nothing
        Assert.Equal(4, g.GetData(outD))
        Assert.Equal({1, 3}, {outD.GetUpperBound(0), outD.GetUpperBound(1)})
        Assert.Equal({"e", "b", Nothing, Nothing, "c", Nothing, Nothing, "d"},
                     {outD(0, 0), outD(1, 0), outD(0, 1), outD(1, 1), outD(0, 2), outD(1, 2), outD(0, 3), outD(1, 3)})

        ' The first item column alone ends at row 3.
        Dim outS() As String = Nothing
        Assert.Equal(3, g.GetDataS(outS))
        Assert.Equal({"e", Nothing, "c"}, outS)
    End Sub

    <Fact> Public Sub HdTitleSetNumbersOrTitlesTheRows()
        Dim g As New DataGrid205.DataGrid205
        g.MatrixSet(1, 12, 1)
        g.HdTitleSet({"No", "Item"}, Nothing, "4")
        Assert.Equal("Item", g.Columns(1).HeaderText)
        Assert.Equal({"   7", "  12"}, {g(0, 6).Value, g(0, 11).Value})
        g.HdTitleSet(RowNm:="04")
        Assert.Equal("0007", g(0, 6).Value)
        g.HdTitleSet(RowTitle:={"x", "y"})
        Assert.Equal({"x", "y", "0003"}, {g(0, 0).Value, g(0, 1).Value, g(0, 2).Value})
    End Sub

    <Fact> Public Sub CoordinateHelpersSkipFixedColumns()
        Dim g As New DataGrid205.DataGrid205
        g.FixedColCount = 2
        Assert.Equal({2, 1, 0, 1}, {g.GetColNm(1), g.GetDataX(2), g.GetRowNm(1), g.GetDataY(0)})
        Assert.Equal(118, g.GetOffsetCellWidth(100))
    End Sub

    <Fact> Public Sub CheckInDataAndKeyCheckCancelEditOrKey()
        Using f As New Form
            Dim g As New DataGrid205.DataGrid205
            f.Controls.Add(g)
            g.InitialSet(3, 5, 1)
            Dim seen As String = "", badKey As Keys = Keys.None
            AddHandler g.CheckInData, Sub(ByRef InData As String, DataX As Integer, DataY As Integer, ByRef Result As Integer)
                                          seen &= InData & "@" & DataX & "," & DataY & ";"
                                          If InData = "bad" Then Result = 1
                                      End Sub
            AddHandler g.KeyCheck, Sub(KeyCode As Keys, shift As Short, ColIndex As Integer, RowIndex As Integer, ByRef Result As Integer)
                                       seen &= KeyCode.ToString & shift & "@" & ColIndex & "," & RowIndex & ";"
                                       If KeyCode = badKey Then Result = 1
                                   End Sub
            f.Show()
            g.CurrentCell = g(2, 1)
            ' A rejected value cancels the edit and keeps the cursor on the cell.
            g.EditingControl.Text = "bad"
            Assert.True(PressKey(g, Keys.Tab))
            Assert.Equal("bad@2,2;", seen)
            Assert.False(g.IsCurrentCellInEditMode)
            Assert.Null(g(2, 1).Value)
            ' A rejected key is consumed before the value is checked.
            g.BeginEdit(True)
            g.EditingControl.Text = "ok"
            badKey = Keys.Tab
            seen = ""
            Assert.True(PressKey(g, Keys.Tab))
            Assert.Equal("ok@2,2;Tab0@2,1;", seen)
            Assert.Equal({2, 1}, {g.CurrentCell.ColumnIndex, g.CurrentCell.RowIndex})
            ' Accepted: the value is kept and Tab moves on.
            badKey = Keys.None
            Assert.True(PressKey(g, Keys.Tab))
            Assert.Equal({"ok", 3}, {g(2, 1).Value, g.CurrentCell.ColumnIndex})
            ' Enter from the last column wraps to the first item column of the next row.
            Assert.True(g.ProcessRightKey(Keys.Enter))
            Assert.Equal({1, 2}, {g.CurrentCell.ColumnIndex, g.CurrentCell.RowIndex})
        End Using
    End Sub

    ''' <summary>Sends a key down to the grid the way the message loop pre-processes it.</summary>
    Private Shared Function PressKey(ByVal c As Control, ByVal k As Keys) As Boolean
        Dim m As Message = Message.Create(c.Handle, &H100, New IntPtr(k), IntPtr.Zero)
        Return c.PreProcessMessage(m)
    End Function

    <Fact> Public Sub ColorSetDefaultsFollowTheGivenColours()
        Dim g As New DataGrid205.DataGrid205
        g.MatrixSet(2, 3, 1)
        Dim fore As Color = ColorTranslator.FromOle(&HFF), back As Color = ColorTranslator.FromOle(&HFFFF00)
        Dim hdFore As Color = ColorTranslator.FromOle(&HFF00), hdBack As Color = ColorTranslator.FromOle(&H808080)
        g.ColorSet(&HFF, &HFFFF00, &HFF00, &H808080)
        ' Edit mode: selection looks unselected, and row headers and fixed columns take the header colours.
        With g.DefaultCellStyle
            Assert.Equal({fore, back, fore, back, back}, {.ForeColor, .BackColor, .SelectionForeColor, .SelectionBackColor, g.EditBackColor})
        End With
        Assert.Equal({hdFore, hdBack, hdFore, hdBack}, {g.RowHeadersDefaultCellStyle.ForeColor, g.RowHeadersDefaultCellStyle.BackColor,
                                                       g.Columns(0).DefaultCellStyle.ForeColor, g.Columns(0).DefaultCellStyle.BackColor})
        ' Select mode highlights the selection background and leaves the selection fore colour.
        g.SelModeFlag = True
        g.ColorSet(0, &HFFFFFF, 0, &HFFFFFF)
        Assert.Equal({fore, ColorTranslator.FromOle(&H804000)}, {g.DefaultCellStyle.SelectionForeColor, g.DefaultCellStyle.SelectionBackColor})
    End Sub
End Class
