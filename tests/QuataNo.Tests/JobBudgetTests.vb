' Tests the budget job end to end. Each BgtRgst call is steered by answers queued with Answer
' before it runs: Din for the year and month prompt, OnForm for each showing of frmBGT, Msg and
' Box for message boxes. The Box entries also collect each message's text. BgtWrite and BgtRead
' are also called directly on the shared ItemBgt array, indexed as (month 0 to 11, kind 0 or 1,
' item 0 to 99). Each test starts from NewRoot and calls DropRoot in Finally, so budget files
' never carry over between tests.
Imports System.IO
Imports QuataNo
Imports QuataNo.Tests.UserCheckTests

''' <summary>The budget: mdlBGT.BgtRgst with frmBGT, BgtWrite/BgtRead, the copy from last December, CheckBgtTotal.</summary>
Public Class JobBudgetTests

    ''' <summary>Types text into the amount of row r of frmBGT and presses Enter (the grid's check runs), later, from the message loop.</summary>
    Private Shared Sub Amount(f As frmBGT, r As Integer, text As String)
        f.BeginInvoke(Sub()
                          With f.Dgrid
                              ' Coordinates are data coordinates: GetRowNm(1) is grid row 0 and
                              ' GetColNm skips the fixed column, so r counts from 1.
                              .CurrentCell = .Item(.GetColNm(1), .GetRowNm(r))
                              .BeginEdit(True)
                              .EditingControl.Text = text
                              ' ProcessDialogKey is not public, hence the reflection; when the
                              ' check rejects the amount it shows a message box, which the next
                              ' queued Box consumes.
                              GetType(DataGrid205.DataGrid205).GetMethod("ProcessDialogKey", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                                  Invoke(f.Dgrid, {Keys.Enter})
                              .EndEdit()
                          End With
                      End Sub)
    End Sub

    <Fact> Public Sub AmountWithPlusIsBudgetedForTheRestOfTheYear()
        NewRoot()
        Try
            Grid(E(2024, 4, 1, "初期残高", 0, 0, 10000))
            ' 2025/10, the expense list: 5000+ for 食費, 登録, then 中止 at the month prompt.
            Answer(Din("2025", "10"),
                   OnForm(Of frmBGT)(Sub(f)
                                         Activated(f)
                                         Amount(f, 1, "5000+")
                                     End Sub),
                   OnForm(Of frmBGT)(Sub(f) f.BeginInvoke(Sub() f.cmdOK.PerformClick())),
                   Din())
            ' Only registration happens here, because the trailing Din() stops the month prompt
            ' that follows.
            Assert.Equal(0S, mdlBGT.BgtRgst(ItemRegQ, ItemId, ItemDt))
            Dim lines = File.ReadAllLines(BgtHd & "2025.usr")
            Assert.Equal(24, lines.Length)
            Assert.Equal({"-1", "5000", "5000", "5000"}, {lines(17).Split(","c)(0), lines(19).Split(","c)(0), lines(21).Split(","c)(0), lines(23).Split(","c)(0)})
            ' The 100 fields match items 0 to 99 of ItemBgt's last bound.
            Assert.Equal(100, lines(19).Split(","c).Length)
        Finally
            DropRoot()
        End Try
    End Sub

    <Fact> Public Sub BadAmountsAndTotalsAreRefused()
        NewRoot()
        Try
            Grid(E(2024, 4, 1, "初期残高", 0, 0, 10000))
            Dim said As New List(Of String)
            Answer(Din("2025", "1"),
                   OnForm(Of frmBGT)(Sub(f)
                                         Activated(f)
                                         Amount(f, 1, "12a")
                                     End Sub),
                   Box(DialogResult.OK, said),
                   OnForm(Of frmBGT)(Sub(f) Amount(f, 1, "1000000000")),
                   Box(DialogResult.OK, said),
                   OnForm(Of frmBGT)(Sub(f)
                                         Amount(f, 1, "999999999")
                                         Amount(f, 2, "1")
                                     End Sub),
                   Box(DialogResult.OK, said),
                   OnForm(Of frmBGT)(Sub(f) f.BeginInvoke(Sub() f.cmdCancel.PerformClick())),
                   Msg(0),
                   Din())
            Assert.Equal(0S, mdlBGT.BgtRgst(ItemRegQ, ItemId, ItemDt))
            ' One message each, in order: "12a" is not a number, 1000000000 is over 999999999, and
            ' 999999999 plus 1 takes the total past the same limit.
            Assert.Equal({"金額を入力してください", "0～999999999の金額を入力してください", "合計額は 0～999999999の範囲になければなりません。"}, said)
            ' cmdCancel, confirmed by Msg(0), leaves without writing.
            Assert.False(File.Exists(BgtHd & "2025.usr"))      ' cancelled
        Finally
            DropRoot()
        End Try
    End Sub

    <Fact> Public Sub TotalOnReopenIsTheSumOfTheShownAmounts()
        NewRoot()
        Try
            Grid(E(2024, 4, 1, "初期残高", 0, 0, 10000))
            ReDim ItemBgt(11, 1, 99)
            ItemBgt(10, 1, 0) = 3000 : ItemBgt(10, 1, 1) = 500 : ItemBgt(10, 1, 2) = 1000     ' 2025/11: 食費 住居費 光熱費
            mdlBGT.BgtWrite(2025)
            Dim totals As New List(Of String)
            ' Clearing the default instance makes frmBGT be built again, so its first activation
            ' runs as it does after start-up.
            QuataNo.My.MyProject.Forms.frmBGT = Nothing     ' opened for the first time, as after the start
            ' 2025/11 reopened, 住居費 cleared, 登録, then 中止 at the month prompt.
            Answer(Din("2025", "11"),
                   OnForm(Of frmBGT)(Sub(f)
                                         Activated(f)
                                         totals.Add(CStr(f.Dgrid.CurrentCell.ColumnIndex))      ' typing starts in the first amount
                                         totals.Add(CStr(f.DgridT(1, 0).Value))
                                         Amount(f, 2, "")
                                     End Sub),
                   OnForm(Of frmBGT)(Sub(f)
                                         totals.Add(CStr(f.DgridT(1, 0).Value))
                                         f.BeginInvoke(Sub() f.cmdOK.PerformClick())
                                     End Sub),
                   Din())
            Assert.Equal(0S, mdlBGT.BgtRgst(ItemRegQ, ItemId, ItemDt))
            ' Column 1 is the first amount column. The first total is 3000 + 500 + 1000 = 4,500,
            ' and clearing 住居費's 500 leaves 4,000.
            Assert.Equal({"1", "4,500", "4,000"}, totals.Select(Function(x) Trim(x)))
        Finally
            DropRoot()
        End Try
    End Sub

    <Fact> Public Sub YearIsWrittenAndReadAndANewYearStartsFromLastDecember()
        NewRoot()
        Try
            ReDim ItemBgt(11, 1, 99)
            ' Values at both corners of the array, plus a -1, check that the bounds and negative
            ' values survive the round trip.
            ItemBgt(0, 0, 0) = 300000 : ItemBgt(11, 1, 99) = 12345 : ItemBgt(11, 0, 1) = -1
            Assert.Equal(0S, mdlBGT.BgtWrite(2024))
            ReDim ItemBgt(11, 1, 99)
            Assert.Equal(0S, mdlBGT.BgtRead(2024))
            Assert.Equal({300000, 12345, -1}, {ItemBgt(0, 0, 0), ItemBgt(11, 1, 99), ItemBgt(11, 0, 1)})
            ' No 2025 file: every month of 2025 takes December 2024; no 2023 nor 2022 file: all -1.
            Assert.Equal(0S, mdlBGT.BgtRead(2025))
            ' December 2024's 12345 at item 99 shows in months 0 and 6. Item (11,0,0) was never
            ' set, so it reads 0, and the -1 at (11,0,1) carries to (3,0,1).
            Assert.Equal({12345, 12345, 0, -1}, {ItemBgt(0, 1, 99), ItemBgt(6, 1, 99), ItemBgt(6, 0, 0), ItemBgt(3, 0, 1)})
            Assert.Equal(0S, mdlBGT.BgtRead(2023))
            ' With no earlier December to copy from, every value is -1.
            Assert.Equal({-1, -1}, {ItemBgt(0, 0, 0), ItemBgt(11, 1, 99)})
        Finally
            DropRoot()
        End Try
    End Sub

    <Fact> Public Sub BrokenBudgetIsReplacedByItsBackupOnYes()
        NewRoot()
        Try
            ReDim ItemBgt(11, 1, 99)
            ItemBgt(11, 1, 5) = 700
            mdlBGT.BgtWrite(2024)
            File.Copy(BgtHd & "2024.usr", BkUpAccPath & "Bgt2024.usr")
            ' Reading 2025 takes its start from the 2024 file, so corrupting that file triggers
            ' the restore prompt.
            File.WriteAllText(BgtHd & "2024.usr", "x,y" & vbCrLf)
            Dim said As New List(Of String)
            Answer(Msg(1, said), Msg(0))
            ' Msg(1) answers いいえ, so the damaged file stays and the read fails.
            Assert.Equal(-1S, mdlBGT.BgtRead(2025))     ' いいえ
            Assert.StartsWith("予算データが異常です。前回登録時のデータに戻します。", said(0))
            Assert.Equal(0S, mdlBGT.BgtRead(2025))      ' はい: the backup is copied back
            Assert.Equal(File.ReadAllBytes(BkUpAccPath & "Bgt2024.usr"), File.ReadAllBytes(BgtHd & "2024.usr"))
            ' The 700 stored at December 2024 (11,1,5) appears at January 2025 (0,1,5).
            Assert.Equal(700, ItemBgt(0, 1, 5))     ' and read: 2025 starts from its December
        Finally
            DropRoot()
        End Try
    End Sub
End Class
