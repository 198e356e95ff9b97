''' <summary>Keys and the 編集 menu on the main entry grid, as Mono delivers them.</summary>
Public Class EntryKeyTests
    Private Shared Function Fm() As frmMain
        Return QuataNo.My.MyProject.Forms.frmMain
    End Function

    ''' <summary>Opening balance 10,000 on 2024/4/10, an expense of 1,000 on 4/15; the new line's day box is open.</summary>
    Private Shared Sub TwoRows()
        NewRoot()
        Grid(E(2024, 4, 10, "初期残高", 0, 0, 10000), E(2024, 4, 15, "食費", 0, 1000, 9000))
    End Sub

    <Fact> Public Sub KeyTypedOnASelectedCellStartsNoCellEditor()
        TwoRows()
        Try
            Dim g = Fm.Dgrid
            Fm.CellMove(g, g.GetColNm(mdlIndt.OutMoneyNm), g.GetRowNm(2))
            ' A digit reaching the grid as a window message (Mono starts its own cell editor here).
            Dim m = Message.Create(g.Handle, &H100, New IntPtr(Keys.D2), IntPtr.Zero)
            GetType(Control).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(g, {m})
            Assert.False(g.IsCurrentCellInEditMode)
        Finally
            DropRoot()
        End Try
    End Sub

    <Fact> Public Sub UpAndDownMoveOneItemAndWrap()
        TwoRows()
        Try
            Type("16")
            Dim box = Fm.cboITEM(1), n = box.Items.Count, got As New List(Of Integer)
            For Each k In {Keys.Down, Keys.Down, Keys.Down, Keys.Down, Keys.Up, Keys.Up}
                ' As a key arrives: PreviewKeyDown, then KeyDown.
                GetType(Control).GetMethod("OnPreviewKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(box, {New PreviewKeyDownEventArgs(k)})
                Press(box, k)
                got.Add(box.SelectedIndex)
            Next
            Assert.Equal(4, n)      ' (入力なし) 食費 住居費 光熱費
            Assert.Equal({1, 2, 3, 0, 3, 2}, got)
        Finally
            DropRoot()
        End Try
    End Sub

    <Fact> Public Sub EditMenuCutTextIsPastedInTheNextBox()
        TwoRows()
        Try
            ' As MenuLoop starts the session: the menu, and the grid's keys on.
            Const Priv = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
            If Fm.Menu Is Nothing Then GetType(frmMain).GetMethod("MenuInit", Priv).Invoke(Fm, Nothing)
            GetType(frmMain).GetField("GridInitFlag", Priv).SetValue(Fm, True)
            Dim edit = Fm.Menu.MenuItems(1)
            Fm.txtEdit.SelectAll()
            edit.MenuItems(0).PerformClick()        ' 切り取り: the new line's day
            Assert.Equal("", Fm.txtEdit.Text)
            Fm.ActiveControl.Text = "16"            ' typed on in the focused box
            Press(Fm.ActiveControl, Keys.Enter)
            For Each t In {"食費", "", ""}          ' item, breakdown, shop
                Type(t)
            Next
            edit.MenuItems(2).PerformClick()        ' 貼り付け into the expense's box
            Assert.Equal({"15", CStr(Fm.Dgrid.GetColNm(mdlIndt.OutMoneyNm))}, {Trim(Fm.txtEdit.Text), CStr(Fm.Dgrid.CurrentCell.ColumnIndex)})
        Finally
            DropRoot()
        End Try
    End Sub
End Class
