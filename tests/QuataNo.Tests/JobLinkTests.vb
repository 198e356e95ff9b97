Imports System.IO
Imports QuataNo
Imports QuataNo.Tests.UserCheckTests

''' <summary>Transfers between accounts: the link items, mdlAcc.AccLinkPrcs/AccLinkWrite/AccLinkModify.</summary>
Public Class JobLinkTests

    ''' <summary>Cash (10,000) on the grid and one account みずほ銀行 (50,000), both from 2024/1/1, linking on.</summary>
    Private Shared Function CashAndBank() As HhaInfStrct
        NewRoot()
        AccInf.AccQ = 1 : AccInf.AccName(0) = "みずほ銀行" : AccInf.AccId(0) = 1
        ReDim AccLink.HhaInf(MaxAccQ)
        For i = 0 To MaxAccQ : AccLink.HhaInf(i).Initialize() : Next
        mdlAcc.ClearLinkData()
        AccLink.HhaInf(1) = Store(DataPath & "Acc1\", E(2024, 1, 1, "初期残高", 0, 0, 50000))
        HhaInf = Store(DataAccPath, E(2024, 1, 1, "初期残高", 0, 0, 10000))
        AccLink.HhaInf(0) = HhaInf
        AccLinkOnFlag = mdlMain.GetAccLinkOn()
        Grid(E(2024, 1, 1, "初期残高", 0, 0, 10000))
        mdlMain.CheckTableItemAcc(QuataNo.My.MyProject.Forms.frmMain, ItemRegQ, ItemId, ItemDt)   ' as AccPrcs: adds the two link items
        Return AccLink.HhaInf(1)
    End Function

    ''' <summary>The 編集 list on data row r: the steps, then 強制保存 (HhaNowSave) and 中止.</summary>
    Private Shared Sub EditAndSave(r As Integer, ParamArray steps As Func(Of Form, Boolean)())
        Dim fm = QuataNo.My.MyProject.Forms.frmMain
        fm.CellMove(fm.Dgrid, fm.Dgrid.GetColNm(mdlIndt.DayNm), fm.Dgrid.GetRowNm(r))
        Answer(steps.Concat({Pick(5), Pick(0)}).ToArray())
        fm.cmdTool(1).PerformClick()
    End Sub

    <Fact> Public Sub TransferIsMirroredInTheOtherAccountAndRemovedWithIt()
        Try
            CashAndBank()
            ' On the new line: day, the item {口座へ出金} (the only account is taken as the other side), breakdown, amount.
            For Each t In {"5", "{口座へ出金}", "", "10000"}
                Type(t)
            Next
            Assert.Equal({"{みずほ銀行}", "10,000", "0"}, {Cell(2, mdlIndt.ShopNm), Cell(2, mdlIndt.OutMoneyNm), Cell(2, mdlIndt.BlncNm)})
            EditAndSave(2)
            Dim bank = Stored(AccLink.HhaInf(1))
            Assert.Equal(2, bank.Length)
            Assert.Equal({"5", "{口座より入金}", "{現金}", "10000", "60000"},
                         {CStr(bank(1).day), RTrim(bank(1).Item), RTrim(bank(1).ShopName), CStr(bank(1).InMoney), CStr(bank(1).Blnc)})
            ' Deleting the transfer and saving removes the mirror.
            EditAndSave(2, Pick(2), Msg(0))
            Assert.Equal(1, Stored(AccLink.HhaInf(1)).Length)
        Finally
            DropRoot()
        End Try
    End Sub

    Private Shared Function Leg(d As Short, shop As String, outM As Integer) As AccTempStrct
        Return New AccTempStrct With {.year = 24, .Month = 1, .day = d, .BrkDn = "", .ShopName = shop, .OutMoney = outM}
    End Function

    ''' <summary>Queues one link change of the given kind (1 new, 2 changed, 3 removed) for AccLinkPrcs.</summary>
    Private Shared Sub Queue(flag As Short, old As AccTempStrct, nw As AccTempStrct)
        With AccLink
            .TempQ = 1 : .TempFlag = {flag} : .TempDataOld = {old} : .TempDataNew = {nw}
        End With
    End Sub

    <Fact> Public Sub ChangedTransferMovesTheMirrorsAmountAndLaterBalancesAndBadLinksAreTold()
        Try
            CashAndBank()
            AccLink.HhaInf(1) = Store(DataPath & "Acc1\", E(2024, 1, 1, "初期残高", 0, 0, 50000),
                                      New HhaStrct With {.year = 2024, .Month = 1, .day = 5, .Item = "{口座より入金}", .BrkDn = "", .ShopName = "{現金}", .InMoney = 10000, .Blnc = 60000},
                                      E(2024, 1, 9, "食費", 0, 1000, 59000))
            Queue(2, Leg(5, "{みずほ銀行}", 10000), Leg(5, "{みずほ銀行}", 12000))
            Assert.Equal(0S, mdlAcc.AccLinkPrcs(0, Nothing))
            Dim bank = Stored(AccLink.HhaInf(1))
            Assert.Equal({12000, 62000, 61000}, {bank(1).InMoney, bank(1).Blnc, bank(2).Blnc})

            ' An account not registered, and a removal whose mirror is not there: the same message.
            Dim said As New List(Of String)
            Answer(Box(DialogResult.OK, said), Box(DialogResult.OK, said))
            Queue(1, Nothing, Leg(7, "{無い銀行}", 500))
            Assert.Equal(-1S, mdlAcc.AccLinkPrcs(0, Nothing))
            Queue(3, Leg(5, "{みずほ銀行}", 999), Nothing)
            Assert.Equal(-1S, mdlAcc.AccLinkPrcs(0, Nothing))
            Assert.Equal(2, said.Count)
            Assert.All(said, Sub(m) Assert.StartsWith("口座連動書換え処理に失敗しました", m))
            Assert.Equal(3, Stored(AccLink.HhaInf(1)).Length)
        Finally
            DropRoot()
        End Try
    End Sub
End Class
