Imports System.IO
Imports System.Linq
Imports QuataNo
Imports QuataNo.Tests.UserCheckTests

''' <summary>An account's entries on disk (mdlIndt.HhaRead, HhaWrite, GetHhaInf/HhaInfSub, ChangeHha, InDtRestart):
''' Io{yyyy}.usr in twelve month blocks, Inf{yyyy}.usr with the month counts.</summary>
Public Class AccountDataTests
    Implements IDisposable

    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "QuataNoAcc" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(Dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        QuataNo.My.MyProject.Forms.frmMain.NonScrlF = False
        Directory.Delete(Dir, True)
    End Sub

    Private Function NewInf() As HhaInfStrct
        Dim h As New HhaInfStrct
        h.Initialize()
        h.IoHead = Path.Combine(Dir, "Io") : h.IoPrim = ".usr"
        h.InfHead = Path.Combine(Dir, "Inf") : h.InfPrim = ".usr"
        h.NowMonthQ = 1
        Return h
    End Function

    ''' <summary>The account as the program finds it at start-up (GetHhaInf).</summary>
    Private Function Load() As HhaInfStrct
        Dim h = NewInf()
        Assert.Equal(0S, GetHhaInf(h))
        Return h
    End Function

    ''' <summary>Every record, through one HhaRead over all months.</summary>
    Private Function ReadAll(ByVal h As HhaInfStrct) As HhaStrct()
        Dim a() As HhaStrct = Nothing, q As Short
        h.NowYear = h.FstYear : h.NowMonth = h.FstMonth
        h.NowMonthQ = (h.LstYear * 12 + h.LstMonth) - (h.FstYear * 12 + h.FstMonth) + 1
        Assert.Equal(0S, HhaRead(h, q, a, 1))
        Return a.Take(q).ToArray()
    End Function

    Private Shared Function R(ByVal ymd As String, ByVal item As String, ByVal inM As Integer, ByVal outM As Integer,
                              ByVal bal As Integer, Optional ByVal brk As String = "", Optional ByVal shop As String = "") As HhaStrct
        Dim d = Date.Parse(ymd)
        Return New HhaStrct With {.year = d.Year, .Month = d.Month, .day = d.Day, .Item = item, .BrkDn = brk,
                                  .ShopName = shop, .InMoney = inM, .OutMoney = outM, .Blnc = bal}
    End Function

    Private Shared Function Show(ByVal a As IEnumerable(Of HhaStrct)) As String()
        Return a.Select(Function(x) $"{x.year}/{x.Month}/{x.day} {RTrim(x.Item)}|{RTrim(x.BrkDn)}|{RTrim(x.ShopName)} {x.InMoney} {x.OutMoney} {x.Blnc}").ToArray()
    End Function

    ''' <summary>November 2023 to February 2024, opening balance 10,000.</summary>
    Private Shared Function Sample() As HhaStrct()
        Return {R("2023-11-20", "初期残高", 0, 0, 10000),
                R("2023-11-25", "食費", 0, 500, 9500, "昼食・おにぎり", "コンビニ東店"),
                R("2023-12-10", "日用品", 0, 1500, 8000, "洗剤", "ドラッグ山田"),
                R("2023-12-31", "給料", 200000, 0, 208000, "１２月分", "株式会社ＡＢＣ"),
                R("2024-01-01", "交際費", 0, 10000, 198000, "お年玉"),
                R("2024-02-03", "食費", 0, 3000, 195000, "豆まき", "八百屋")}
    End Function

    Private Sub WriteSample()
        Dim h = NewInf(), s = Sample()
        Assert.Equal(0S, HhaWrite(h, s.Length, s))
    End Sub

    <Fact> Public Sub JapaneseEntriesRoundTripAcrossMonthAndYearAndTheNewestBlockCarriesTheBalance()
        Dim h = NewInf(), s = Sample()
        ' The very first write creates the files and sets the account's range.
        Assert.Equal(0S, HhaWrite(h, s.Length, s))
        Assert.Equal({2023, 11, 20, 2024, 2, 3, 6, 2}, {h.FstYear, h.FstMonth, h.FstDay, h.LstYear, h.LstMonth, h.LstDay, h.AllDataQ, h.YearQ}.Select(Function(x) CInt(x)))
        Assert.Equal(12 * 500 * 108L, New FileInfo(Path.Combine(Dir, "Io2023.usr")).Length)

        Dim g = Load()
        Assert.Equal({2023, 11, 20, 2024, 2, 3, 6, 2}, {g.FstYear, g.FstMonth, g.FstDay, g.LstYear, g.LstMonth, g.LstDay, g.AllDataQ, g.YearQ}.Select(Function(x) CInt(x)))
        Assert.Equal(Show(s), Show(ReadAll(g)))

        ' 0/0 is the newest block; its row 1 is the last record before it, and the block start is written back.
        Dim a() As HhaStrct = Nothing, q As Short
        g.NowYear = 0 : g.NowMonth = 0 : g.NowMonthQ = 2
        Assert.Equal(0S, HhaRead(g, q, a, 1))
        Assert.Equal({2024, 1}, {CInt(g.NowYear), CInt(g.NowMonth)})
        Assert.Equal(Show(s.Skip(3)), Show(a.Take(q)))
        ' For the grid (flag 0) a block above MaxOnDataQ rows is refused with HhaReadOverErr's message.
        Dim saved = IT.MaxOnDataQ
        IT.MaxOnDataQ = 2
        Answer(Function(f)
                   If f.Text <> "データ読込みエラー" Then Return False
                   f.Close()
                   Return True
               End Function)
        Try
            Assert.Equal(1S, HhaRead(g, q, a, 0))
        Finally
            IT.MaxOnDataQ = saved
        End Try
    End Sub

    <Fact> Public Sub DeletedRowLeavesTheDiskAndLaterMonthsFollowAnEditedAmount()
        WriteSample()
        Dim h = Load(), a() As HhaStrct = Nothing, q As Short
        h.NowYear = 2023 : h.NowMonth = 12 : h.NowMonthQ = 1
        Assert.Equal(0S, HhaRead(h, q, a, 1))
        Assert.Equal(Show(Sample().Skip(1).Take(3)), Show(a.Take(q)))
        ' December: the 洗剤 row deleted, the salary lowered to 150,000.
        Dim b = {a(0), a(2)}
        b(1).InMoney = 150000 : b(1).Blnc = 159500
        Assert.Equal(0S, HhaWrite(h, 2, b))

        Dim s = Sample()
        Assert.Equal(Show({s(0), s(1), R("2023-12-31", "給料", 150000, 0, 159500, "１２月分", "株式会社ＡＢＣ"),
                           R("2024-01-01", "交際費", 0, 10000, 149500, "お年玉"),
                           R("2024-02-03", "食費", 0, 3000, 146500, "豆まき", "八百屋")}), Show(ReadAll(Load())))
        Assert.Equal(5S, h.AllDataQ)
    End Sub

    <Fact> Public Sub FullMonthGrowsAndKeepsTheOtherMonths()
        WriteSample()
        Dim h = Load(), a() As HhaStrct = Nothing, q As Short
        h.NowYear = 2024 : h.NowMonth = 1 : h.NowMonthQ = 1
        Assert.Equal(0S, HhaRead(h, q, a, 1))
        ' January gets 500 entries: one more than its 500-record block holds besides the 9999 end mark.
        Dim b = a.Take(q).Concat(Enumerable.Range(1, 499).Select(Function(i) R("2024-01-20", "雑費", 0, 1, 198000 - i))).ToArray()
        Assert.Equal(0S, HhaWrite(h, b.Length, b))
        Dim g = Load()
        Assert.Equal(1000S, g.IoInf(1, 0).MaxRec)
        Assert.Equal((1000 + 11 * 500) * 108L, New FileInfo(Path.Combine(Dir, "Io2024.usr")).Length)
        Dim all = ReadAll(g)
        Assert.Equal(505, all.Length)
        Assert.Equal(Show({R("2024-02-03", "食費", 0, 3000, 194501, "豆まき", "八百屋")}), Show({all.Last()}))
    End Sub

    Private Function Grid() As DataGrid205.DataGrid205
        mdlMain.InitialVarSet()
        mdlMain.InitialControlSet(mdlMain.IT)
        Dim fm = QuataNo.My.MyProject.Forms.frmMain
        fm.FormInit(True, False)
        IT.MaxOnDataQ = 100
        ' The grid's scroll events held off, as ReReadIoData holds them around ChangeHha.
        fm.NonScrlF = True
        mdlIndt.InDtFormSet(100)
        fm.FormSet(0)
        ReDim AccLink.HhaInf(MaxAccQ)
        AccNm = 0 : AccLinkOnFlag = False
        HhaInf = Load()
        FstNowMonthQ = 1
        Assert.Equal(0S, HhaReadInit())
        ' The grid is filled through ChangeHha's reload of the newest block (InDataStart wants the form on screen).
        Assert.Equal(0S, ChangeHha(0, HhaInf.LstYear, HhaInf.LstMonth))
        Return fm.Dgrid
    End Function

    Private Shared Function Cell(ByVal g As DataGrid205.DataGrid205, ByVal nm As Integer, ByVal col As Short) As String
        Return Trim(CStr(g.Item(g.GetColNm(col), g.GetRowNm(nm)).Value))
    End Function

    <Fact> Public Sub ChangeHhaSavesTheEditAndMovesToEarlierLaterAndDatedBlocks()
        WriteSample()
        Dim g = Grid()
        ' The newest block, February, under January's last record.
        Assert.Equal({"2", "2", "交際費", "豆まき", ""}, {CStr(NowDtQ), CStr(DataPosF), Cell(g, 1, ItemNm), Cell(g, 2, BrkDnNm), Cell(g, 3, ItemNm)})

        Assert.Equal(0S, ChangeHha(-1, 0, 0))
        Assert.Equal({"2", "1", "給料", "交際費", "", "2024/1/1"}, {CStr(NowDtQ), CStr(DataPosF), Cell(g, 1, ItemNm), Cell(g, 2, ItemNm), Cell(g, 3, ItemNm),
                     $"{HhaInf.DspYear2}/{HhaInf.DspMonth2}/{HhaInf.DspDay2}"})
        ' The New Year gift becomes 20,000 in the grid; moving on saves it first.
        g.Item(g.GetColNm(OutMoneyNm), g.GetRowNm(2)).Value = CnvMoney("20000", 0)
        SetBlnc(g, g.GetRowNm(2))
        InDtChngF = True
        Assert.Equal(0S, ChangeHha(1, 0, 0))
        Assert.Equal({"2", "2", "188,000", "185,000"}, {CStr(NowDtQ), CStr(DataPosF), Cell(g, 1, BlncNm), Cell(g, 2, BlncNm)})
        Assert.False(InDtChngF)

        Assert.Equal(0S, ChangeHha(0, 2023, 11))
        Assert.Equal({"2", "-1", "初期残高", "コンビニ東店"}, {CStr(NowDtQ), CStr(DataPosF), Cell(g, 1, ItemNm), Cell(g, 2, ShopNm)})
        Assert.Equal("185000", CStr(ReadAll(Load()).Last().Blnc))
    End Sub

    <Fact> Public Sub InDtRestartDropsTheEarlierRecordsAndACancelChangesNothing()
        WriteSample()
        Grid()
        Answer(OnForm(Of frmDIN)(Sub(f) f.cmdCancelBtn.PerformClick()))
        Assert.Equal(0S, InDtRestart(HhaInf))
        Assert.Equal(6S, HhaInf.AllDataQ)

        ' A new start on 2024-01-01 with 100,000: all of 2023 leaves, and the opening row comes first.
        Answer(OnForm(Of frmDIN)(Sub(f)
                                     f.txtDATA(0).Text = "2024" : f.txtDATA(1).Text = "01" : f.txtDATA(2).Text = "01"
                                     f.cmdOkBtn.PerformClick()
                                 End Sub),
               OnForm(Of frmMSG)(Sub(f)
                                     f.txtData.Text = "100000"
                                     ClickMsg(f, 0)
                                 End Sub))
        Assert.Equal(0S, InDtRestart(HhaInf))
        Dim s = Sample()
        Dim want = Show({R("2024-01-01", "初期残高", 0, 0, 100000), R("2024-01-01", "交際費", 0, 10000, 90000, "お年玉"),
                         R("2024-02-03", "食費", 0, 3000, 87000, "豆まき", "八百屋")})
        Assert.Equal(want, Show(ReadAll(Load())))
        Assert.False(File.Exists(Path.Combine(Dir, "Io2023.usr")) OrElse File.Exists(Path.Combine(Dir, "Inf2023.usr")))
        ' As HhaReadInit leaves it: the newest block of one month, under January's last record.
        Assert.Equal({"2024", "1", "1", "2", "2"}, {CStr(HhaInf.FstYear), CStr(HhaInf.FstMonth), CStr(HhaInf.FstDay), CStr(NowDtQ), CStr(DataPosF)})
        Assert.Equal(want.Skip(1), Show(HHA.Take(NowDtQ)))
    End Sub
End Class
