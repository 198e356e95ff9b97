Imports System.IO
Imports QuataNo
Imports QuataNo.Tests.UserCheckTests

''' <summary>Item, breakdown and shop tables: TblAdd, TblLearn, ListAdd/ListChng/ListDel/ListMove,
''' MxItemWrite/Read, BrkDnAllWrite/Read, ShopAllWrite/Read.</summary>
Public Class JobTableTests

    Private Shared Function Names(io As Integer) As String()
        Return Enumerable.Range(0, ItemRegQ(io)).Select(Function(i) RTrim(ItemDt(io, ItemId(io, i) - 1))).ToArray()
    End Function

    <Fact> Public Sub ItemTypedInTheGridIsRegisteredOnYes()
        NewRoot()
        Try
            Grid(E(2024, 4, 1, "初期残高", 0, 0, 10000))
            Dim said As New List(Of String)
            Answer(Msg(0, said))
            Type("5")
            Type("交際費")
            Assert.Equal("[交際費]を出金項目名に登録しますか？", said.Single())
            Dim RegQ(1) As Short, ID(1, 99) As Short, nam(1, 99) As String
            Assert.Equal(0S, mdlTbl.MxItemRead(TbItemFile, RegQ, ID, nam))
            Assert.Equal({4S, "交際費"}, {RegQ(1), nam(1, ID(1, 3) - 1)})
        Finally
            DropRoot()
        End Try
    End Sub

    <Fact> Public Sub TableDialogAddsAnItemAndSavesIt()
        NewRoot()
        Try
            Grid(E(2024, 4, 1, "初期残高", 0, 0, 10000))
            Dim said As New List(Of String)
            ' Activated (no window manager here raises it) opens the out items; 追加 waits for the name:
            ' the name + Enter, the MsgBox はい, then 登録.
            Answer(OnForm(Of frmTBL)(Sub(f)
                                         Activated(f)
                                         f.BeginInvoke(Sub() f.cmdTool(0).PerformClick())
                                     End Sub),
                   Function(f)
                       Dim t = TryCast(f, frmTBL)
                       If t Is Nothing OrElse Not t.txtITEM.Visible Then Return False
                       t.txtITEM.Text = "交際費"
                       Press(t.txtITEM, Keys.Enter)
                       Return True
                   End Function,
                   Box(DialogResult.Yes, said),
                   OnForm(Of frmTBL)(Sub(f) f.cmdOK.PerformClick()))
            mdlMain.TblRgst(ItemRegQ, ItemId, ItemDt)
            Assert.Equal("このデータを[出金項目名]に追加してもよいですか？", said.Single())
            Dim RegQ(1) As Short, ID(1, 99) As Short, nam(1, 99) As String
            Assert.Equal(0S, mdlTbl.MxItemRead(TbItemFile, RegQ, ID, nam))
            Assert.Equal({4S, "交際費"}, {RegQ(1), nam(1, ID(1, 3) - 1)})
            Assert.Contains("交際費", QuataNo.My.MyProject.Forms.frmMain.cboITEM(1).Items.Cast(Of String))
        Finally
            DropRoot()
        End Try
    End Sub

    <Fact> Public Sub ListEditsKeepTheIdsAPermutationAndSurviveTheFile()
        NewRoot()
        Try
            Grid(E(2024, 4, 1, "初期残高", 0, 0, 10000))
            Dim box As New ListBox, nm As Short = 1
            box.Items.AddRange(Names(1))
            BrkDnDt(101).RegQ = 2 : BrkDnDt(101).nam(1) = "家賃"        ' 住居費 (slot 2) has a breakdown
            box.SelectedIndex = 1
            mdlMain.ListDel(box, "0", "1", nm)
            ' The freed slot 2 goes just past the count, its breakdowns are reset, and the next add reuses it.
            Assert.Equal({1S, 3S, 2S}, {ItemId(1, 0), ItemId(1, 1), ItemId(1, 2)})
            Assert.Equal({"1", "その他", "1"}, {CStr(BrkDnDt(101).RegQ), RTrim(BrkDnDt(101).nam(0)), CStr(nm)})
            mdlMain.ListAdd(box, 0, 1, nm, "通信費")
            Assert.Equal({"食費", "光熱費", "通信費"}, Names(1))
            Assert.Equal("通信費", ItemDt(1, 1))
            Assert.Equal(1S, mdlMain.ListMove(box, 0, 1, nm, 0))      ' up
            Assert.Equal({"食費", "通信費", "光熱費"}, Names(1))
            box.SelectedIndex = 0
            Assert.Equal(0S, mdlMain.ListMove(box, 0, 1, nm, 0))      ' already first
            mdlMain.ListChng(box, 0, 1, nm, "外食費")
            Assert.Equal({"外食費", "通信費", "光熱費"}, Names(1))
            ' Breakdowns of 外食費 (slot 1, table 101): add one, move it up, delete the other.
            Dim bd As New ListBox
            nm = 0
            bd.Items.Add("その他")
            mdlMain.ListAdd(bd, 1, 1, nm, "弁当")
            mdlMain.ListMove(bd, 1, 1, nm, 0)
            bd.SelectedIndex = 1
            mdlMain.ListDel(bd, "1", "1", nm)
            Assert.Equal({"1", "弁当"}, {CStr(BrkDnDt(100).RegQ), RTrim(BrkDnDt(100).nam(BrkDnDt(100).ID(0) - 1))})
            ' A breakdown typed in the grid (TblAdd) takes the freed slot, not 弁当's.
            mdlMain.TblAdd(1, 101, "定食")
            Assert.Equal({"弁当", "定食"}, {RTrim(BrkDnDt(100).nam(BrkDnDt(100).ID(0) - 1)), RTrim(BrkDnDt(100).nam(BrkDnDt(100).ID(1) - 1))})

            ' The item file keeps the order (402 lines); a file of another length or none is refused.
            Assert.Equal(0S, mdlTbl.MxItemWrite(TbItemFile, ItemRegQ, ItemId, ItemDt))
            Assert.Equal(402, File.ReadAllLines(TbItemFile).Length)
            Dim RegQ(1) As Short, ID(1, 99) As Short, nam(1, 99) As String
            Assert.Equal(0S, mdlTbl.MxItemRead(TbItemFile, RegQ, ID, nam))
            Assert.Equal({"外食費", "通信費", "光熱費"}, Enumerable.Range(0, RegQ(1)).Select(Function(i) nam(1, ID(1, i) - 1)))
            File.WriteAllLines(TbItemFile, File.ReadAllLines(TbItemFile).Take(401))
            Assert.Equal(-1S, mdlTbl.MxItemRead(TbItemFile, RegQ, ID, nam))
            Assert.Equal(-1S, mdlTbl.MxItemRead(TbItemFile & "x", RegQ, ID, nam))
        Finally
            DropRoot()
        End Try
    End Sub

    <Fact> Public Sub BreakdownAndShopFilesHoldFullWidthNamesAndGrowTo200Records()
        NewRoot()
        Try
            Dim BD(199) As BrkDnType, SP(199) As ShopType, BD2(199) As BrkDnType, SP2(199) As ShopType
            For i = 0 To 199
                BD(i).Initialize() : SP(i).Initialize() : BD2(i).Initialize() : SP2(i).Initialize()
                mdlTbl.GetNewBrkDn(BD(i)) : mdlTbl.GetNewShop(SP(i))
            Next
            BD(7).RegQ = 2 : BD(7).nam(1) = New String("家"c, 20)      ' 40 bytes
            SP(199).RegQ = 2 : SP(199).nam(1) = New String("店"c, 15)  ' 30 bytes
            Assert.Equal(0S, mdlTbl.BrkDnAllWrite(TbBrkDnFile, BD))
            Assert.Equal(0S, mdlTbl.ShopAllWrite(TbShopFile, SP))
            Assert.Equal(0S, mdlTbl.BrkDnAllRead(TbBrkDnFile, BD2))
            Assert.Equal(0S, mdlTbl.ShopAllRead(TbShopFile, SP2))
            Assert.Equal({"2", New String("家"c, 20), "2", New String("店"c, 15)},
                         {CStr(BD2(7).RegQ), RTrim(BD2(7).nam(1)), CStr(SP2(199).RegQ), RTrim(SP2(199).nam(1))})

            ' One record rewritten alone; a short file is filled up to 200 records; a missing one is made (1).
            BD(7).nam(1) = "外食"
            Assert.Equal(0S, mdlTbl.BrkDnWrite(TbBrkDnFile, 8, BD))
            Dim rec = Len(BD(0))
            Dim bytes = File.ReadAllBytes(TbBrkDnFile)
            File.WriteAllBytes(TbBrkDnFile, bytes.Take(rec * 10).ToArray())
            Assert.Equal(0S, mdlTbl.BrkDnAllRead(TbBrkDnFile, BD2))
            Assert.Equal("外食", RTrim(BD2(7).nam(1)))
            Assert.Equal(200L * rec, New FileInfo(TbBrkDnFile).Length)
            File.Delete(TbShopFile)
            Assert.Equal(1S, mdlTbl.ShopAllRead(TbShopFile, SP2))
            Assert.Equal({"1", "その他"}, {CStr(SP2(199).RegQ), RTrim(SP2(199).nam(0))})
            Assert.Equal(200L * Len(SP(0)), New FileInfo(TbShopFile).Length)
        Finally
            DropRoot()
        End Try
    End Sub

    <Fact> Public Sub AddedNamesAreWrittenAndUsedNamesMoveToTheFront()
        NewRoot()
        Try
            Grid(E(2024, 4, 1, "初期残高", 0, 0, 10000))
            mdlTbl.BrkDnAllWrite(TbBrkDnFile, BrkDnDt)
            mdlTbl.ShopAllWrite(TbShopFile, Shops())
            Assert.Equal(0S, mdlMain.TblAdd(0, 1, "交際費"))
            Assert.Equal(0S, mdlMain.TblAdd(1, 101, "外食"))
            Assert.Equal(0S, mdlMain.TblAdd(2, 101, "駅前食堂"))
            Assert.Equal(0S, mdlMain.TblLearn(0, 1, "光熱費"))
            Assert.Equal(0S, mdlMain.TblLearn(1, 101, "外食"))
            Assert.Equal({"光熱費", "食費", "住居費", "交際費"}, Names(1))
            Assert.Equal(NoDtIn & ",光熱費,食費", String.Join(",", QuataNo.My.MyProject.Forms.frmMain.cboITEM(1).Items.Cast(Of String).Take(3)))
            Assert.Equal({0S, -1S}, {mdlMain.TblLearn(0, 1, "光熱費"), mdlMain.TblLearn(2, 101, "無い店")})    ' first already; unknown

            Dim RegQ(1) As Short, ID(1, 99) As Short, nam(1, 99) As String, BD(199) As BrkDnType, SP(199) As ShopType
            For i = 0 To 199 : BD(i).Initialize() : SP(i).Initialize() : Next
            mdlTbl.MxItemRead(TbItemFile, RegQ, ID, nam)
            mdlTbl.BrkDnAllRead(TbBrkDnFile, BD)
            mdlTbl.ShopAllRead(TbShopFile, SP)
            Assert.Equal({"光熱費", "交際費"}, {nam(1, ID(1, 0) - 1), nam(1, ID(1, 3) - 1)})
            Assert.Equal({"外食", "その他"}, {RTrim(BD(100).nam(BD(100).ID(0) - 1)), RTrim(BD(100).nam(BD(100).ID(1) - 1))})
            Assert.Equal({"2", "駅前食堂"}, {CStr(SP(100).RegQ), RTrim(SP(100).nam(1))})
        Finally
            DropRoot()
        End Try
    End Sub
End Class
