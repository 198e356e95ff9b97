' Builds old-format item, breakdown, shop and budget files in the cash account folder, runs the
' program's converters on them, and checks the Ver.5 files they produce. OldTables writes the old
' tables, and Conv passes their three paths to ConvTblData, so each table test runs NewRoot, then
' OldTables, then Conv, then reads the results back with mdlTbl. Every test ends with DropRoot,
' which also restores the culture NewRoot changed.
Imports System.IO
Imports QuataNo
Imports QuataNo.Tests.UserCheckTests

''' <summary>Import from the old version: mdlSub.ConvTblData and ConvBgtData on old-format files made here
''' (items 20 in / 50 out, 70 breakdown and shop records of 50 names, budgets of 20 + 50 items).</summary>
Public Class JobImportTests

    ''' <summary>Old tables in the cash folder: in items 給料 賞与, out items 食費 住居費; a breakdown for 給料
    ''' (record 1) and 食費 (record 21), a shop for 食費.</summary>
    Private Shared Sub OldTables(Optional withShops As Boolean = True)
        ' Ids restart at 1 for the out side, so the old file lists 1..20 and then 1..50.
        Dim ids = Enumerable.Range(1, 20).Concat(Enumerable.Range(1, 50)).Select(Function(i) CStr(i))
        Dim names = {"給料", "賞与"}.Concat(Enumerable.Repeat("", 18)).Concat({"食費", "住居費"}).Concat(Enumerable.Repeat("", 48))
        ' Layout is the two registered counts, then the 70 ids, then the 70 names, written in code
        ' page 932 to match the Shift_JIS reading NewRoot's ja-JP culture gives the runtime's file
        ' I/O.
        File.WriteAllLines(DataAccPath & "TBITEM.hha", {"2", "2"}.Concat(ids).Concat(names), Text.Encoding.GetEncoding(932))
        Dim bd(69) As BrkDnTypeOld, sp(69) As ShopTypeOld
        For i = 0 To 69
            ' Initialize sizes the structure's fixed arrays before GetNewBrkDnOld and
            ' GetNewShopOld fill in each record's defaults.
            bd(i).Initialize() : sp(i).Initialize()
            mdlTbl.GetNewBrkDnOld(bd(i)) : mdlTbl.GetNewShopOld(sp(i))
        Next
        ' Index 0 is record 1 (給料) and index 20 is record 21 (食費), the first out item.
        bd(0).RegQ = 2 : bd(0).nam(1) = "ボーナス" : bd(20).RegQ = 2 : bd(20).nam(1) = "外食"
        sp(20).RegQ = 2 : sp(20).nam(1) = "八百屋"
        ' The record length comes from Len of the structure, so FilePut with the 1-based number i
        ' + 1 puts each record in its own slot.
        FileOpen(1, DataAccPath & "TBBRKDN.hha", OpenMode.Random, , , Len(bd(0)))
        For i = 0 To 69 : FilePut(1, bd(i), i + 1) : Next
        FileClose(1)
        ' Passing withShops = False leaves TBSHOP.hha missing, so the converter has to ask whether
        ' to continue.
        If Not withShops Then Return
        FileOpen(1, DataAccPath & "TBSHOP.hha", OpenMode.Random, , , Len(sp(0)))
        For i = 0 To 69 : FilePut(1, sp(i), i + 1) : Next
        FileClose(1)
    End Sub

    Private Shared Function Conv() As Short
        Return mdlSub.ConvTblData(DataAccPath & "TBITEM.hha", DataAccPath & "TBBRKDN.hha", DataAccPath & "TBSHOP.hha")
    End Function

    <Fact> Public Sub OldTablesBecomeVer5TablesWithOutItemsFrom101()
        NewRoot()
        Try
            OldTables()
            Assert.Equal(0S, Conv())
            Assert.Empty(Directory.GetFiles(DataAccPath, "*.hha"))
            Dim RegQ(1) As Short, ID(1, 99) As Short, nam(1, 99) As String
            Assert.Equal(0S, mdlTbl.MxItemRead(TbItemFile, RegQ, ID, nam))
            ' Names are looked up through their ids. ID(0, 20) = 21 and ID(1, 50) = 51 show that
            ' the empty slots take ids after the old ones.
            Assert.Equal({"給料", "賞与", "食費", "住居費", "21", "51"}, {nam(0, ID(0, 0) - 1), nam(0, ID(0, 1) - 1), nam(1, ID(1, 0) - 1), nam(1, ID(1, 1) - 1), CStr(ID(0, 20)), CStr(ID(1, 50))})
            ' Old breakdown/shop records 1-20 are the in items' (tables 1-20), 21-70 the out items' (tables 101-150).
            Dim BD(199) As BrkDnType, SP(199) As ShopType
            For i = 0 To 199 : BD(i).Initialize() : SP(i).Initialize() : Next
            mdlTbl.BrkDnAllRead(TbBrkDnFile, BD)
            mdlTbl.ShopAllRead(TbShopFile, SP)
            ' Old record 21 ends up in table 101, so BD(100) holds 外食. Tables that were unused
            ' keep RegQ 1.
            Assert.Equal({"ボーナス", "外食", "八百屋", "1", "1"}, {RTrim(BD(0).nam(1)), RTrim(BD(100).nam(1)), RTrim(SP(100).nam(1)), CStr(BD(20).RegQ), CStr(SP(150).RegQ)})
        Finally
            DropRoot()
        End Try
    End Sub

    <Fact> Public Sub MissingOrAlreadyConvertedTablesAreAskedAbout()
        NewRoot()
        Try
            Dim said As New List(Of String)
            ' No item table: told, nothing done.
            Answer(Box(DialogResult.OK, said))
            Assert.Equal(-1S, Conv())
            ' No shop table: 続けますか → いいえ, then はい (default shops).
            OldTables(False)
            ' The first Conv call takes いいえ and stops. The second call gets the two はい steps and
            ' falls back to default shops.
            Answer(Msg(1, said), Msg(0), Msg(0))
            Assert.Equal(-1S, Conv())
            Assert.True(File.Exists(DataAccPath & "TBITEM.hha"))
            Assert.Equal(0S, Conv())
            Dim SP(199) As ShopType
            For i = 0 To 199 : SP(i).Initialize() : Next
            Assert.Equal(0S, mdlTbl.ShopAllRead(TbShopFile, SP))
            Assert.Equal("その他", RTrim(SP(100).nam(0)))
            ' Ver.5 tables already there: 上書き? いいえ keeps the old file.
            OldTables()
            Answer(Msg(1, said))
            Assert.Equal(-1S, Conv())
            Assert.True(File.Exists(DataAccPath & "TBITEM.hha"))
            Assert.Equal({"テーブルデータの変換" & vbCrLf & "該当するテーブルデータ(" & DataAccPath & "TBITEM.hha)がありません",
                          "該当するテーブルデータ(" & DataAccPath & "TBSHOP.hha)がありません" & vbCrLf & "処理を続けますか？",
                          "すでにVer.5用データが存在します。上書きしてよいですか？" & vbCrLf & "(" & DataAccPath & "TBITEM.hhv)"}, said)
        Finally
            DropRoot()
        End Try
    End Sub

    <Fact> Public Sub OldBudgetsAreWidenedTo100ItemsAndTheNewOnesHaveNone()
        NewRoot()
        Try
            ' 12 months of 20 in and 50 out amounts.
            Dim old = Enumerable.Range(1, 12).SelectMany(Function(m) {String.Join(",", Enumerable.Repeat(CStr(m * 100), 20)), String.Join(",", Enumerable.Repeat(CStr(m), 50))})
            File.WriteAllLines(DataAccPath & "Bgt2009.usr", old)
            ' ConvBgtData is private, so it is called through reflection.
            Dim conv = GetType(mdlSub).GetMethod("ConvBgtData", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
            Assert.Equal(0S, conv.Invoke(Nothing, {DataAccPath}))
            Dim lines = File.ReadAllLines(DataAccPath & "Bgt2009.usr")
            Assert.Equal(24, lines.Length)
            Dim dec = lines(22).Split(","c), decOut = lines(23).Split(","c)
            Assert.Equal({"100", "1200", "-1", "12", "-1"}, {CStr(dec.Length), dec(19), dec(20), decOut(49), decOut(50)})
        Finally
            DropRoot()
        End Try
    End Sub
End Class
