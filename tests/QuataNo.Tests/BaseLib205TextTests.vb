' Exercises the Shift_JIS string, file, date, amount and path routines, first through program jobs
' (account records, the settings file, the item table) and then through the library rules those
' jobs rest on. Each test instance gets its own temporary folder, created in the constructor and
' deleted with all its contents by Dispose. Files are read back through the same module's reader,
' or directly with code page 932 when raw lines or bytes matter.
Imports System.IO
Imports QuataNo
Imports QuataNo.BaseLib205

' BaseLib205 FileIO205: Shift_JIS strings, CSV/text files, dates, amounts, paths.
Public Class BaseLib205TextTests
    Implements IDisposable

    Private ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "blib2_" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Code page 932 is Shift_JIS, the encoding the files under test are checked against when read
    ''' directly.
    ''' </summary>
    Private ReadOnly SJis As Text.Encoding = Text.Encoding.GetEncoding(932)

    Public Sub New()
        Directory.CreateDirectory(Root)
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Root, True)
    End Sub

    ' --- jobs through the program's own code ---

    <Fact> Public Sub AccountRecordsKeepTheir108BytesWithKanjiAtAFieldEnd()
        Dim ci = Threading.Thread.CurrentThread.CurrentCulture
        ' The ja-JP culture is set only for this record round trip and is put back in Finally.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("ja-JP")
        Try
            Dim f As String = Path.Combine(Root, "Io2024.usr")
            Dim h As New mdlMain.HhaStrct With {.year = 2024, .Month = 2, .day = 29,
                .Item = New String("A"c, 17) & "食費", .BrkDn = "外食", .ShopName = "店", .OutMoney = 1234, .Blnc = -5}
            ' VB file numbers belong to the assembly that opened them, so QuataNo opens it. The number is
            ' one FreeFile never reaches in a test run; the file stays open until the process ends.
            Const fno As Integer = 250
            Assert.Equal(0, mdlIndt.HhaBinaryOpen(f, fno))
            ' Records go in at positions 1 and 2, so the file ends up holding exactly two records.
            mdlIndt.HhaBinaryWrite(fno, 1, h)
            mdlIndt.HhaBinaryWrite(fno, 2, h)
            Dim r As New mdlMain.HhaStrct
            mdlIndt.HhaBinaryRead(fno, 2, r)
            ' The kanji that would straddle byte 20 is dropped, not split.
            Assert.Equal(New String("A"c, 17) & "食 ", r.Item)
            Assert.Equal("外食", RTrim(r.BrkDn))
            Assert.Equal({2024, 2, 29, 1234, -5}, {CInt(r.year), r.Month, r.day, r.OutMoney, r.Blnc})
            ' Two records of 108 bytes each make 216 bytes.
            Assert.Equal(216L, New FileInfo(f).Length)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = ci
        End Try
    End Sub

    <Fact> Public Sub SettingsFileRoundTripsThroughCsv()
        Dim f As String = Path.Combine(Root, "INIT.hhv")
        Dim it As New mdlIni.InitStrct
        it.Initialize()
        it.nam = "山田"
        ' The title holds a comma and doubled quotes, so the CSV writer must quote and escape it
        ' for it to come back whole.
        it.PrHhaTitle = "家計簿, ""特別"""
        it.PrUsrName = ""
        it.FormBgImageFile = "C:\画像\BG_壁紙.gif"
        it.TaxRatio = 10
        Assert.Equal(0, mdlIni.InitWrite(f, it))

        Dim back As New mdlIni.InitStrct
        back.Initialize()
        Assert.Equal(0, mdlIni.InitRead(f, back))
        Assert.Equal({"山田", "家計簿, ""特別""", "", "C:\画像\BG_壁紙.gif"},
                     {back.nam, back.PrHhaTitle, back.PrUsrName, back.FormBgImageFile})
        Assert.Equal(10, back.TaxRatio)
        ' Fields are written in quotes, so the raw Shift_JIS text begins with the quoted name.
        Assert.StartsWith("""山田""", File.ReadAllText(f, SJis))

        ' No file: InitRead asks for defaults.
        Assert.Equal(1, mdlIni.InitRead(Path.Combine(Root, "none.hhv"), back))
    End Sub

    <Fact> Public Sub ItemTableRoundTripsItsEmptyLinesAndJapaneseNames()
        Dim f As String = Path.Combine(Root, "TBITEM.hhv")
        ' The shared counts mark all 100 rows of both tables as in use, so every row, empty names
        ' included, is written.
        mdlMain.ItemDtQ(0) = 100 : mdlMain.ItemDtQ(1) = 100
        Dim id(1, 99) As Short, nm(1, 99) As String
        For i = 0 To 99
            id(0, i) = CShort(100 - i) : id(1, i) = CShort(i + 1)
        Next
        nm(0, 0) = "給料" : nm(1, 99) = "食費"
        Assert.Equal(0, mdlTbl.MxItemWrite(f, {1S, 2S}, id, nm))
        ' Only two names are set, yet empty names still take their lines, which is why the count
        ' does not depend on how many names are filled.
        Assert.Equal(402, File.ReadAllLines(f, SJis).Length)

        Dim q(1) As Short, id2(1, 99) As Short, nm2(1, 99) As String
        Assert.Equal(0, mdlTbl.MxItemRead(f, q, id2, nm2))
        Assert.Equal({1S, 2S}, q)
        Assert.Equal({100S, 1S, 100S}, {id2(0, 0), id2(0, 99), id2(1, 99)})
        Assert.Equal({"給料", "", "食費"}, {nm2(0, 0), nm2(0, 1), nm2(1, 99)})
    End Sub

    <Fact> Public Sub DaysStepOverLeapDaysAndSerialsMatchGetDateSN()
        Dim y As Short = 2024, m As Short = 2, d As Short = 28
        ' 2024 is a leap year, so February 28 steps to the 29th, while 2023 goes on to March 1.
        mdlIndt.AddSubDay(y, m, d, 1)
        Assert.Equal({2024S, 2S, 29S}, {y, m, d})
        y = 2023 : m = 2 : d = 28
        mdlIndt.AddSubDay(y, m, d, 1)
        Assert.Equal({2023S, 3S, 1S}, {y, m, d})
        y = 2024 : m = 1 : d = 1
        mdlIndt.AddSubDay(y, m, d, -1)
        Assert.Equal({2023S, 12S, 31S}, {y, m, d})

        Dim h As New mdlMain.HhaStrct With {.year = 2024, .Month = 2, .day = 29}
        ' The record's serial date and the string conversion agree, with or without separators.
        Assert.Equal(mdlMain.GetDateSN(h), DateConvToSN("2024/02/29"))
        Assert.Equal(DateConvToSN("20240229"), DateConvToSN("2024/02/29"))
        Assert.Equal("2000/01/01", DateConvFromSN(36526))
        Assert.Equal("20240229", IncDate("20240301", -1))
        ' February 29 does not exist in 2023, so the conversion throws instead of rolling the date
        ' over.
        Assert.Throws(Of ArgumentException)(Function() DateConvToSN("2023/02/29"))
    End Sub

    <Fact> Public Sub AmountsTypedAsExpressionsAreEvaluatedOrRejected()
        ' Commas and spaces are allowed: 1000 + (200 × 3) / 4 = 1000 + 150 = 1150.
        Assert.Equal("1150", mdlIndt.CalcMoney(" 1,000+(200*3)/4 "))
        ' A malformed expression or a division by zero both give "-1" instead of an exception.
        Assert.Equal("-1", mdlIndt.CalcMoney("1+*2"))
        Assert.Equal("-1", mdlIndt.CalcMoney("10/0"))
        Assert.Equal(-20D, CalcDecAll("-(2+3)*4", 30))
        Assert.Equal(2.5D, CalcDecAll("5/2", 30))
        For Each bad In {"(1+2", "1+2)", "abc", "1..2", ""}
            ' CalcDecAll throws on unbalanced brackets, letters, a double dot or an empty string.
            Assert.ThrowsAny(Of Exception)(Function() CalcDecAll(bad, 30))
        Next
    End Sub

    <Fact> Public Sub TableFileCheckTellsExistingMissingAndFolder()
        Dim newF = Path.Combine(Root, "TBITEM.hhv"), oldF = Path.Combine(Root, "TBITEM.hha")
        Assert.Equal(2S, mdlSub.CheckTblFile(newF, oldF))   ' neither: nothing to convert
        File.WriteAllText(oldF, "x")
        Assert.Equal(1S, mdlSub.CheckTblFile(newF, oldF))   ' only old: convert
        File.WriteAllText(newF, "x")
        Assert.Equal(0S, mdlSub.CheckTblFile(newF, oldF))   ' both
        ' FileCheck gives 0 for an existing file, 1 for a missing one and -1 for a folder or an
        ' empty path.
        Assert.Equal({0S, 1S, -1S, -1S}, {FileCheck(newF), FileCheck(newF & "x"), FileCheck(Root), FileCheck("")})
    End Sub

    ' --- rules the jobs rest on ---

    <Fact> Public Sub ShiftJisCutsAndPadsToExactBytes()
        ' The 4-byte cut would split 漢 across bytes 4 and 5, so it stops after "ABC" and pads with
        ' a space.
        Assert.Equal("ABC ", LeftAsc("ABC漢字", 4))
        Assert.Equal("漢字 ", LeftAsc("漢字", 5))
        Assert.Equal("  ", LeftAsc(Nothing, 2))
        Assert.Equal(" 3", RightAsc("3", 2))
        ' The last three bytes of "A漢字" start inside 漢, so that half is dropped and a space takes
        ' its place.
        Assert.Equal(" 字", RightAsc("A漢字", 3))
        Assert.Equal({7, 4, 0}, {LenAsc("ABC漢字"), LenAsc(LeftAsc("漢字", 4)), LenAsc(Nothing)})

        Dim b = ConvToByte("ab漢字")
        Assert.Equal(6, b.Length)
        ' MidByte counts from 1, so bytes 3 and 4 are 漢; a length past the end simply stops at the
        ' last byte.
        Assert.Equal("漢", ConvToUnicode(MidByte(b, 3, 2)))
        Assert.Equal("字", ConvToUnicode(MidByte(b, 5, 9)))

        ' Everything from the first NUL is cut and trailing spaces go; Nothing gives an empty
        ' string.
        Assert.Equal({"名前", "", "x"}, {RtrimNull("名前  " & ChrW(0) & "zz"), RtrimNull(Nothing), RtrimNull("x   ")})

        Dim cvs(2) As Byte, v As Integer
        CnvMki(300, cvs)
        ' 300 is 1 × 256 + 44, stored low byte first in elements 1 and 2, with element 0 left at
        ' 0.
        Assert.Equal(New Byte() {0, 44, 1}, cvs)
        CnvCvi(v, cvs)
        Assert.Equal(300, v)
    End Sub

    <Fact> Public Sub CsvAndTextKeepEmptyCommasQuotesAndJapanese()
        Dim f = Path.Combine(Root, "PsnName.hhv")
        Dim d() As String = {"", "a,b", "say ""hi""", "日本語", Nothing}
        Assert.Equal(5, CsvWrite(f, d, "t", 5))
        Dim r() As String = Nothing
        Assert.Equal(5, CsvRead(f, r, "t", 0))
        ' Nothing is written as an empty field and reads back as "".
        Assert.Equal({"", "a,b", "say ""hi""", "日本語", ""}, r)
        ' A missing file reads as zero items.
        Assert.Equal(0, CsvRead(Path.Combine(Root, "none.csv"), r, "t", 0))

        ' The array has one spare element; only DataQ lines are written.
        Dim t = Path.Combine(Root, "t.txt")
        Assert.Equal(4, TextWrite(t, {"1", "", "漢字", "", "spare"}, "t", 4))
        Assert.Equal(4, TextRead(t, r, "t", 1))
        Assert.Equal({"1", "", "漢字", ""}, r)
    End Sub

    <Fact> Public Sub DatesAreCheckedAndConverted()
        ' Forms built by frmDIN (2-digit year as 00yy), mdlIndt (yyyy-MM-dd) and PrDataIn (yy/MM/dd).
        Assert.Equal({-1S, 0S, 0S, -1S, -1S, 0S, -1S, -1S, -1S},
                     {CheckDate("0093/02/30"), CheckDate("0096/02/29"), CheckDate("2024-02-29"), CheckDate("2023-02-29"),
                      CheckDate("2024-02-30"), CheckDate("24/03/05"), CheckDate("2024-13-01"), CheckDate("2024/00/10"), CheckDate("")})
        Assert.Equal({"20240305", "2024-03-05", "2024/03/05"},
                     {DateConv("2024/03/05", ""), DateConv("20240305", "-"), DateConv("2024-03-05", "/")})
        Assert.Equal("2024年03月05日", DateConvWide("20240305", 0, False))
        Assert.Equal("20240305", DateConvWide("2024年03月05日", 1, True))
        ' 2100 is divisible by 100 but not by 400, so its February has 28 days.
        Assert.Equal({29S, 28S, 31S}, {GetLastDay(2024, 2), GetLastDay(2100, 2), GetLastDay(2024, 12)})
    End Sub

    <Fact> Public Sub AmountsAndClampsForTheBudgetGrid()
        ' Width 0 adds commas without padding; width 16 right-aligns to 16 characters, and the
        ' trailing "+" is dropped.
        Assert.Equal({"999,999,999", "", "           1,200"}, {ConvGenToCur("999999999", 0), ConvGenToCur("", 16), ConvGenToCur("1200+", 16)})
        Assert.Equal({"1200", "-1", ""}, {ConvCurToGen("   1,200+", 9), ConvCurToGen("-1", 9), ConvCurToGen(Nothing, 0)})
        ' The value is clamped between the maximum (second argument) and the minimum (third).
        Assert.Equal({12, 2, 5}, {BetweenMaxMin(20, 12, 2), BetweenMaxMin(-1, 12, 2), BetweenMaxMin(5, 12, 2)})
        Assert.Equal({3, 1}, {IsMax(1, 3), IsMin(1, 3)})
    End Sub

    <Fact> Public Sub PathsJoinWithOneMarkAndSplit()
        ' Exactly one backslash is kept at the join, and an empty folder gives the file name
        ' alone.
        Assert.Equal({"a\b\", "a\b", "/root\205\Q", "b"},
                     {LinkPathFile("a", "b\"), LinkPathFile("a\", "\b"), LinkPathFile("/root", "205\Q"), LinkPathFile("", "b")})
        Assert.Equal({"x\", "x\", "x/"}, {SetPathMark("x"), SetPathMark("x\"), SetPathMark("x/")})
        Dim p As String = Nothing, n As String = Nothing
        GetPathFile("c:\d.x\TBITEM.hhv", p, n)
        Assert.Equal({"c:\d.x\", "TBITEM.hhv"}, {p, n})
        ' Only the last extension of the file name part is removed, so the dot in the folder d.x
        ' is never taken for one.
        Assert.Equal({"c:\d.x\TBITEM", "c:\d.x\TB", "a.b"}, {ClearPrimName("c:\d.x\TBITEM.hhv"), ClearPrimName("c:\d.x\TB"), ClearPrimName("a.b.usr")})

        ' Deletes reach read-only files, and a missing folder is no error.
        Dim dirA = Path.Combine(Root, "A"), sub1 = Path.Combine(dirA, "S")
        Directory.CreateDirectory(sub1)
        File.WriteAllText(Path.Combine(dirA, "f"), "x")
        File.WriteAllText(Path.Combine(sub1, "g"), "x")
        File.SetAttributes(Path.Combine(sub1, "g"), FileAttributes.ReadOnly)
        DeleteFileAll(dirA)
        ' DeleteFileAll empties the top folder only; the read-only file in the subfolder stays
        ' until DeleteDirectoryAll removes the whole tree.
        Assert.Equal({0, 1}, {Directory.GetFiles(dirA).Length, Directory.GetFiles(sub1).Length})
        DeleteDirectoryAll(dirA)
        Assert.False(Directory.Exists(dirA))
        ' Both deletes are repeated on the removed folder to show that a missing folder raises no
        ' error.
        DeleteFileAll(dirA)
        DeleteDirectoryAll(dirA)
    End Sub
End Class
