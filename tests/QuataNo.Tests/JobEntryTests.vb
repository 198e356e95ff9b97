Imports System.IO
Imports QuataNo
Imports QuataNo.Tests.UserCheckTests

''' <summary>Shared set-up for the Job*Tests: a temporary data root and the main entry grid.</summary>
Friend Module Job
    Friend Root As String
    Private Culture As Globalization.CultureInfo

    ''' <summary>A fresh data root: user 1, cash account Acc0 with its BU folder; the program's file names point there.</summary>
    Friend Sub NewRoot()
        ' The VB runtime's file I/O takes the culture's ANSI code page: ja-JP gives Shift_JIS, as under LANG=ja_JP.UTF-8.
        Culture = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("ja-JP")
        AccInf = New AccInfStrct : AccLinkOnFlag = False      ' no accounts
        mdlMain.InitialVarSet()
        mdlIni.InitDefault(IT)
        mdlMain.InitialControlSet(IT)
        mdlMain.ITset()
        QuataNo.My.MonoModalFix.Start()     ' as the program starts it with the main form
        Root = Path.Combine(Path.GetTempPath(), "QuataNoJob" & Guid.NewGuid().ToString("N")) & "\"
        RootDataPath = Root
        DataPath = Root & "Data1\"
        AccNm = 0
        DataAccPath = DataPath & "Acc0\"
        BkUpAccPath = DataAccPath & "BU\"
        Directory.CreateDirectory(BkUpAccPath)
        InitFile = DataPath & "INIT.hhv" : AccFile = DataPath & "ACCOUNT.hhv"
        TbItemFile = DataAccPath & "TBITEM.hhv" : TbBrkDnFile = DataAccPath & "TBBRKDN.hhv" : TbShopFile = DataAccPath & "TBSHOP.hhv"
        HhaIoHd = DataAccPath & "Io" : HhaInfHd = DataAccPath & "Inf" : BgtHd = DataAccPath & "Bgt"
        ItemDtQ(0) = ItemInDtQ : ItemDtQ(1) = ItemOutDtQ
        ItemNameAcc = {"{口座より入金}", "{口座へ出金}"}     ' as AccPrcs sets them
    End Sub

    Friend Sub DropRoot()
        FileSystem.FileClose()
        QuataNo.My.MyProject.Forms.frmMain.Hide()
        Try : Directory.Delete(Root, True) : Catch : End Try
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    ''' <summary>Item tables: in items 給料 賞与, out items 食費 住居費 光熱費 (ids in order); every breakdown and shop list その他.</summary>
    Private Sub Items()
        For k = 0 To 1
            For i = 0 To 99
                ItemId(k, i) = CShort(i + 1) : ItemDt(k, i) = ""
            Next
        Next
        ItemDt(0, 0) = "給料" : ItemDt(0, 1) = "賞与" : ItemRegQ(0) = 2
        ItemDt(1, 0) = "食費" : ItemDt(1, 1) = "住居費" : ItemDt(1, 2) = "光熱費" : ItemRegQ(1) = 3
        For k = 0 To AllItemDtQ - 1
            mdlTbl.GetNewBrkDn(BrkDnDt(k)) : mdlTbl.GetNewShop(Shops(k))
        Next
        For k As Short = 0 To 1     ' the entry lists, as AccPrcs fills them
            mdlMain.TableSetItem(QuataNo.My.MyProject.Forms.frmMain.cboITEM(k), ItemRegQ(k), ItemId, ItemDt, k, 1)
        Next
    End Sub

    ''' <summary>mdlMain's private shop tables (ShopDt).</summary>
    Friend Function Shops() As ShopType()
        Return CType(GetType(mdlMain).GetField("ShopDt", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing), ShopType())
    End Function

    Friend Function E(y As Short, m As Short, d As Short, item As String, inM As Integer, outM As Integer, Optional blnc As Integer = 0) As HhaStrct
        Return New HhaStrct With {.year = y, .Month = m, .day = d, .Item = item, .BrkDn = "", .ShopName = "", .InMoney = inM, .OutMoney = outM, .Blnc = blnc}
    End Function

    ''' <summary>Stores the entries in the account folder dir (HhaWrite) and returns its header read back (GetHhaInf).</summary>
    Friend Function Store(dir As String, ParamArray rows As HhaStrct()) As HhaInfStrct
        Dim inf As New HhaInfStrct
        inf.Initialize()
        inf.IoHead = dir & "Io" : inf.IoPrim = IoPrim : inf.InfHead = dir & "Inf" : inf.InfPrim = IoPrim
        Directory.CreateDirectory(dir)
        Assert.Equal(0S, mdlIndt.HhaWrite(inf, CShort(rows.Length), rows))
        Assert.Equal(0S, mdlIndt.GetHhaInf(inf))
        Return inf
    End Function

    ''' <summary>The entries stored in an account from 2024/1 on (HhaRead).</summary>
    Friend Function Stored(inf As HhaInfStrct) As HhaStrct()
        Dim h() As HhaStrct = Nothing, n As Short
        inf.NowYear = 2024 : inf.NowMonth = 1 : inf.NowMonthQ = 12
        Assert.Equal(0S, mdlIndt.HhaRead(inf, n, h, 1))
        ReDim Preserve h(n - 1)
        Return h
    End Function

    ''' <summary>The main window's entry grid opened on these entries (InDataStart), view at the newest data.</summary>
    Friend Sub Grid(ParamArray rows As HhaStrct())
        Dim fm = QuataNo.My.MyProject.Forms.frmMain
        Static ready As Boolean
        If Not ready Then
            If fm.cmdMenu Is Nothing Then fm.FormInit(True, False)
            ' Shown without its Load starting the whole session (MainLoop): Load's static flag says it ran.
            GetType(frmMain).GetFields(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                First(Function(x) x.Name.EndsWith("$LoadF")).SetValue(fm, True)
        End If
        fm.Dgrid.CurrentCell = Nothing
        mdlIndt.InDtFormSet(100)
        fm.FormSet(If(ready, 1S, 0S))
        ready = True
        fm.Show()
        Items()
        HHA = rows
        NowDtQ = CShort(rows.Length)
        DataPosF = 2
        fm.PreSortF = False
        With HhaInf
            .FstYear = rows(0).year : .FstMonth = rows(0).Month : .FstDay = rows(0).day
        End With
        Assert.Equal(0S, mdlIndt.InDataStart(HhaInf))
    End Sub

    ''' <summary>Grid text at data row r, item column c (mdlIndt.YearNm..BlncNm).</summary>
    Friend Function Cell(r As Integer, c As Short) As String
        Dim g = QuataNo.My.MyProject.Forms.frmMain.Dgrid
        Return Trim(CStr(g.Item(g.GetColNm(c), g.GetRowNm(r)).Value))
    End Function

    ''' <summary>Types dt into data row r, item column c through the grid's check (CheckInData).</summary>
    Friend Function Put(r As Integer, c As Short, dt As String) As Short
        Dim g = QuataNo.My.MyProject.Forms.frmMain.Dgrid
        Return mdlIndt.CheckInData(dt, g.GetColNm(c), g.GetRowNm(r))
    End Function

    ''' <summary>Types text into the open input box of the grid (edit box or list) and presses Enter.</summary>
    Friend Sub Type(text As String)
        Dim fm = QuataNo.My.MyProject.Forms.frmMain
        Dim box As Control = {fm.txtEdit, fm.cboITEM(0), fm.cboITEM(1), fm.cboBrkDn, fm.cboShop}.First(Function(c) c.Visible)
        If TypeOf box Is ComboBox Then CType(box, ComboBox).SelectedIndex = CType(box, ComboBox).FindStringExact(text)
        box.Text = text
        Press(box, Keys.Enter)
    End Sub

    ''' <summary>Raises c's KeyDown for the key k.</summary>
    Friend Sub Press(c As Control, k As Keys)
        GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, {New KeyEventArgs(k)})
    End Sub

    ''' <summary>Raises f's Activated, as a window manager would on showing it (Xvfb has none).</summary>
    Friend Sub Activated(f As Form)
        GetType(Form).GetMethod("OnActivated", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {EventArgs.Empty})
    End Sub

    ''' <summary>A step choosing row n of the frmSelect list (0 = 中止).</summary>
    Friend Function Pick(n As Integer) As Func(Of Form, Boolean)
        Return OnForm(Of frmSelect)(Sub(f)
                                        If n = 0 Then f.cmdCancel.PerformClick() : Return
                                        f.Dgrid.CurrentCell = f.Dgrid.Item(f.Dgrid.CurrentCell.ColumnIndex, f.Dgrid.GetRowNm(n))
                                        f.cmdOK.PerformClick()
                                    End Sub)
    End Function

    ''' <summary>A step filling frmDIN's boxes and pressing OK, or 中止 when given none.</summary>
    Friend Function Din(ParamArray values As String()) As Func(Of Form, Boolean)
        Return OnForm(Of frmDIN)(Sub(f)
                                     If values.Length = 0 Then f.cmdCancelBtn.PerformClick() : Return
                                     For i = 0 To values.Length - 1
                                         f.txtDATA(i).Text = values(i)
                                     Next
                                     f.cmdOkBtn.PerformClick()
                                 End Sub)
    End Function

    ''' <summary>A step choosing the folder path in the folder dialog (Mono's CommonDialog form) and pressing OK.</summary>
    Friend Function Folder(path As String) As Func(Of Form, Boolean)
        Return Function(f)
                   If f.GetType().Name <> "DialogForm" Then Return False
                   CType(f.GetType().GetField("owner", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f), FolderBrowserDialog).SelectedPath = path
                   f.DialogResult = DialogResult.OK
                   Return True
               End Function
    End Function

    ''' <summary>A step answering the VB MsgBox (Mono's MessageBoxForm) with r; its text goes to said.</summary>
    Friend Function Box(r As DialogResult, Optional said As List(Of String) = Nothing) As Func(Of Form, Boolean)
        Return Function(f)
                   If f.GetType().Name <> "MessageBoxForm" Then Return False
                   If said IsNot Nothing Then said.Add(CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)))
                   f.DialogResult = r      ' as its button does
                   Return True
               End Function
    End Function

    ''' <summary>A step answering frmMSG with button i; its text goes to said.</summary>
    Friend Function Msg(i As Integer, Optional said As List(Of String) = Nothing) As Func(Of Form, Boolean)
        Return OnForm(Of frmMSG)(Sub(f)
                                     If said IsNot Nothing Then said.Add(f.lblMsg.Text)
                                     ClickMsg(f, i)
                                 End Sub)
    End Function
End Module

''' <summary>The entry grid: mdlIndt.CheckInData/Check1, InDtSort2, InsGridLine, DelGridLine.</summary>
Public Class JobEntryTests
    Private Const Y As Short = mdlIndt.YearNm, M As Short = mdlIndt.MonthNm, D As Short = mdlIndt.DayNm,
        Itm As Short = mdlIndt.ItemNm, Inc As Short = mdlIndt.InMoneyNm, Out As Short = mdlIndt.OutMoneyNm, Bal As Short = mdlIndt.BlncNm

    ''' <summary>Opening balance 10,000 on 2024/4/10, then an expense of 1,000 on 4/15.</summary>
    Private Shared Sub TwoRows()
        NewRoot()
        Grid(E(2024, 4, 10, "初期残高", 0, 0, 10000), E(2024, 4, 15, "食費", 0, 1000, 9000))
    End Sub

    ''' <summary>The 編集 button's list (LineEdit) on data row r, answered by the steps.</summary>
    Private Shared Sub EditMenu(r As Integer, ParamArray steps As Func(Of Form, Boolean)())
        Dim fm = QuataNo.My.MyProject.Forms.frmMain
        fm.CellMove(fm.Dgrid, fm.Dgrid.GetColNm(D), fm.Dgrid.GetRowNm(r))
        Answer(steps)
        fm.cmdTool(1).PerformClick()
    End Sub

    <Fact> Public Sub NewEntryBecomesDataWithItsBalance()
        NewRoot()
        Try
            Grid(E(2024, 4, 1, "初期残高", 0, 0, 10000))
            ' On the open new line: day, item, breakdown, shop, then the expense (the out side's item skips 入金).
            For Each t In {"5", "食費", "", "", "1200"}
                Type(t)
            Next
            Assert.Equal(2S, NowDtQ)
            Assert.Equal({"5", "食費", "1,200", "8,800"}, {Cell(2, D), Cell(2, Itm), Cell(2, Out), Cell(2, Bal)})
            Assert.Equal("24", Cell(3, Y))      ' the next new line copies the date
        Finally
            DropRoot()
        End Try
    End Sub

    <Fact> Public Sub BadDatesAndDatesBeforeTheStartAreRefused()
        TwoRows()
        Try
            Dim said As New List(Of String)
            Answer(Msg(0, said), Msg(0, said), Msg(0, said), Msg(0, said), Msg(0, said), Msg(1, said))
            Assert.Equal({1S, 1S, 1S, 1S, 1S, -1S},
                         {Put(2, Y, "71"), Put(2, M, "13"), Put(2, D, "31"), Put(2, Y, "23"), Put(2, M, "3"), Put(2, D, "9")})
            Assert.Equal({"日付が異常です。", "日付が異常です。", "日付が異常です。", "データ登録の開始日付より前の日付は入力できません。",
                          "データ登録の開始日付より前の日付は入力できません。", "データ登録の開始日付より前の日付は入力できません。"}, said)
            ' A bad day on the new line just stops the input; a good one passes.
            Assert.Equal({-1S, 0S, 0S}, {Put(3, D, "0"), Put(3, D, "30"), Put(2, D, "10")})
        Finally
            DropRoot()
        End Try
    End Sub

    <Fact> Public Sub AmountsTakeExpressionsTaxAndTheRange()
        TwoRows()
        Try
            Dim said As New List(Of String)
            Answer(Msg(0, said), Msg(0, said))
            Assert.Equal({1S, 1S}, {Put(2, Out, "1000000000"), Put(2, Out, "12a")})
            Assert.Equal("金額が異常です。( 金額の範囲は 0～999,999,999 )", said(0))
            Assert.Equal(0S, Put(2, Out, "1200+300"))
            Assert.Equal({"1,500", "8,500"}, {Cell(2, Out), Cell(2, Bal)})
            ' A trailing % or * adds IT.TaxRatio, rounded by IT.TaxCalcType (切り捨て/四捨五入/切り上げ).
            IT.TaxRatio = 10
            Dim got As New List(Of String)
            For Each c In {New With {.t = 0S, .a = "1005%"}, New With {.t = 1S, .a = "1005*"}, New With {.t = 2S, .a = "1001*"}}
                IT.TaxCalcType = c.t
                Put(2, Out, c.a)
                got.Add(Cell(2, Out))
            Next
            Assert.Equal({"1,105", "1,106", "1,102"}, got)
            ' Income replaces the expense; 0 clears it again.
            Put(2, Inc, "500")
            Assert.Equal({"500", "", "10,500"}, {Cell(2, Inc), Cell(2, Out), Cell(2, Bal)})
            Put(2, Inc, "0")
            Assert.Equal({"", "10,000"}, {Cell(2, Inc), Cell(2, Bal)})
        Finally
            DropRoot()
        End Try
    End Sub

    <Fact> Public Sub ChangedBalanceInsertsAnAdjustmentRow()
        TwoRows()
        Try
            Answer(Msg(1), Msg(0))
            Assert.Equal(-1S, Put(2, Bal, "8500"))       ' 変更中止
            Assert.Equal(2S, NowDtQ)
            Assert.Equal(0S, Put(2, Bal, "8500"))        ' はい
            Assert.Equal(3S, NowDtQ)
            Assert.Equal({"15", "不明な出金", "残高調整", "500", "9,000", "8,500"},
                         {Cell(3, D), Cell(3, Itm), Cell(3, mdlIndt.BrkDnNm), Cell(3, Out), Cell(2, Bal), Cell(3, Bal)})
        Finally
            DropRoot()
        End Try
    End Sub

    <Fact> Public Sub SortKeepsSameDayOrderAndRecomputesBalances()
        NewRoot()
        Try
            Grid(E(2024, 4, 10, "初期残高", 0, 0, 10000), E(2024, 4, 20, "食費", 0, 100), E(2024, 4, 15, "住居費", 0, 200), E(2024, 4, 15, "給料", 50, 0))
            QuataNo.My.MyProject.Forms.frmMain.PreSortF = True
            EditMenu(2, Pick(1), Msg(0), Pick(0))
            Assert.Equal({"15", "15", "20"}, {Cell(2, D), Cell(3, D), Cell(4, D)})
            Assert.Equal({"住居費", "給料"}, {Cell(2, Itm), Cell(3, Itm)})
            Assert.Equal({"9,800", "9,850", "9,750"}, {Cell(2, Bal), Cell(3, Bal), Cell(4, Bal)})
            Assert.False(QuataNo.My.MyProject.Forms.frmMain.PreSortF)
        Finally
            DropRoot()
        End Try
    End Sub

    <Fact> Public Sub DayMovedPastTheRowBelowIsSortedOnYes()
        NewRoot()
        Try
            Grid(E(2024, 4, 10, "初期残高", 0, 0, 10000), E(2024, 4, 15, "食費", 0, 100), E(2024, 4, 20, "住居費", 0, 200))
            Dim fm = QuataNo.My.MyProject.Forms.frmMain
            fm.Dgrid.Item(fm.Dgrid.GetColNm(D), fm.Dgrid.GetRowNm(2)).Value = "25"
            fm.CellMove(fm.Dgrid, fm.Dgrid.GetColNm(D), fm.Dgrid.GetRowNm(2))
            Answer(Msg(0))      ' 並び替えます, はい
            Assert.Equal(0S, fm.InDataRegEnd(1))
            Assert.Equal({"住居費", "食費"}, {Cell(2, Itm), Cell(3, Itm)})
        Finally
            DropRoot()
        End Try
    End Sub

    <Fact> Public Sub SavingWithOnlyTheOpeningBalanceKeepsIt()
        NewRoot()
        Try
            HhaInf = Store(DataAccPath, E(2024, 4, 1, "初期残高", 0, 0, 10000))
            Grid(E(2024, 4, 1, "初期残高", 0, 0, 12000))
            InDtChngF = True        ' as after 初期残高 変更
            Assert.Equal(0S, mdlIndt.HhaNowSave(0))
            Assert.Equal(12000, Stored(HhaInf).Single().Blnc)
        Finally
            DropRoot()
        End Try
    End Sub

    <Fact> Public Sub ClickOnTheFixedColumnsHeaderIsNoCellClick()
        TwoRows()
        Try
            Dim fm = QuataNo.My.MyProject.Forms.frmMain
            GetType(frmMain).GetMethod("Dgrid_CellClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                Invoke(fm, {fm.Dgrid, New DataGridViewCellEventArgs(0, -1)})
            Assert.False(fm.txtEdit.Visible)
        Finally
            DropRoot()
        End Try
    End Sub

    <Fact> Public Sub DeleteAsksThenRecomputesTheBalances()
        NewRoot()
        Try
            Grid(E(2024, 4, 10, "初期残高", 0, 0, 10000), E(2024, 4, 15, "食費", 0, 1000), E(2024, 4, 16, "給料", 300, 0))
            EditMenu(2, Pick(2), Msg(1), Pick(2), Msg(0), Pick(0))     ' いいえ keeps it, はい deletes
            Assert.Equal(2S, NowDtQ)
            Assert.Equal({"給料", "10,300"}, {Cell(2, Itm), Cell(2, Bal)})
        Finally
            DropRoot()
        End Try
    End Sub

    <Fact> Public Sub InsertedRowKeepsTheDateAndBalanceAbove()
        TwoRows()
        Try
            EditMenu(2, Pick(3))
            Assert.Equal(3S, NowDtQ)
            Assert.Equal({"10", "", "10,000"}, {Cell(2, D), Cell(2, Itm), Cell(2, Bal)})
            Assert.Equal({"食費", "9,000"}, {Cell(3, Itm), Cell(3, Bal)})
        Finally
            DropRoot()
        End Try
    End Sub

    <Fact> Public Sub WindowWidenedAndSavedAtExitOpensWiderWithItsEntries()
        TwoRows()
        Dim fm = QuataNo.My.MyProject.Forms.frmMain
        Try
            ' Widened by the user and saved at exit (SaveFormInfo, INIT file); the next start reads it and sets the form up (MenuLoop(0)).
            fm.SetBounds(0, 0, 1100, 800)
            GetType(frmMain).GetMethod("SaveFormInfo", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(fm, Nothing)
            Assert.Equal(0S, mdlIni.InitWrite(InitFile, IT))
            fm.Hide() : fm.SetBounds(0, 0, DftFormWidth, DftFormHeight)
            Assert.Equal(0S, mdlIni.InitRead(InitFile, IT))
            mdlIndt.InDtFormSet(IT.MaxOnDataQ)
            fm.MainFormOn(True)
            Assert.Equal(0S, mdlIndt.InDataStart(HhaInf))
            Assert.Equal({1100, 800}, {fm.Width, fm.Height})
            Assert.Equal({"食費", "1,000", "9,000"}, {Cell(2, Itm), Cell(2, Out), Cell(2, Bal)})
        Finally
            DropRoot()
        End Try
    End Sub

    <Fact> Public Sub EditBoxOpensOverTheRowJumpedTo()
        NewRoot()
        Dim fm = QuataNo.My.MyProject.Forms.frmMain
        Try
            Dim rows As New List(Of HhaStrct) From {E(2024, 3, 1, "初期残高", 0, 0, 100000)}
            For m As Short = 3 To 4
                For d As Short = 1 To 20
                    rows.Add(E(2024, m, d, "食費", 0, 100, 100000 - 100 * rows.Count))
                Next
            Next
            Grid(rows.ToArray())
            With HhaInf     ' the loaded range, as HhaReadInit gives it
                .LstYear = 2024 : .LstMonth = 4 : .LstDay = 20
                .DspYear1 = 2024 : .DspMonth1 = 3 : .DspDay1 = 1 : .DspYear2 = 2024 : .DspMonth2 = 4 : .DspDay2 = 20
            End With
            ' 移動 to 3/5 from the newest rows, then Enter opens the edit box on that row.
            EditMenu(NowDtQ, Pick(4), Din("2024", "3", "5"))
            Assert.Equal(fm.Dgrid.GetRowNm(6), fm.Dgrid.CurrentCell.RowIndex)
            GetType(frmMain).GetField("GridInitFlag", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(fm, True)   ' as MenuLoop sets it
            GetType(DataGrid205.DataGrid205).GetMethod("ProcessDataGridViewKey", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(fm.Dgrid, {New KeyEventArgs(Keys.Enter)})
            Dim box As Control = {fm.txtEdit, fm.cboITEM(0), fm.cboITEM(1), fm.cboBrkDn, fm.cboShop}.First(Function(x) x.Visible)
            Dim c = fm.Dgrid.PointToClient(box.Parent.PointToScreen(New Point(box.Left + 2, box.Top + 5)))
            Assert.Equal(fm.Dgrid.CurrentCell.RowIndex, fm.Dgrid.HitTest(c.X, c.Y).RowIndex)
        Finally
            DropRoot()
        End Try
    End Sub
End Class
