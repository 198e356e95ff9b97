Imports System.Drawing.Printing
Imports System.IO
Imports System.Text.RegularExpressions
Imports QuataNo
Imports QuataNo.BaseLib205

' Printing: frmPr (PrDataIn), PrintHhaData and the totals print through mdlDvPr to the stand-in
' PDF printer (stubs/cups-pdf-printer.sh), read back with pdftotext.
Public Class PrintTests
    Implements IDisposable

    Private Shared Inited As Boolean
    Private AccDir As String

    Private Shared Sub Init()
        If Inited Then Return
        mdlMain.InitialVarSet()
        mdlIni.InitDefault(mdlMain.IT)
        mdlMain.InitialControlSet(mdlMain.IT)
        QuataNo.My.MonoModalFix.Start()     ' as the program starts it with the main form
        Inited = True
    End Sub

    ' Runs act while a timer answers the shown dialogs that take input (enabled): the steps in
    ' order, then any frmMSG (its text kept, its button clicked) or a frmPr asked again
    ' (cancelled). Returns the messages.
    Private Shared Function Drive(act As Action, ParamArray steps As Func(Of Form, Boolean)()) As List(Of String)
        Dim msgs As New List(Of String)
        Dim n As Integer = 0
        Using t As New Timer With {.Interval = 200}
            AddHandler t.Tick, Sub()
                                   For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Visible And x.Enabled).ToList()
                                       If n < steps.Length AndAlso steps(n)(f) Then
                                           n += 1
                                       ElseIf TypeOf f Is frmMSG Then
                                           msgs.Add(DirectCast(f, frmMSG).lblMsg.Text)
                                           UserCheckTests.ClickMsg(DirectCast(f, frmMSG), 0)
                                       ElseIf TypeOf f Is frmPr Then
                                           DirectCast(f, frmPr).cmdCancel.PerformClick()
                                       Else
                                           Continue For
                                       End If
                                       Return
                                   Next
                               End Sub
            t.Start()
            act()
        End Using
        Return msgs
    End Function

    ' The account of a temporary folder: the opening balance 50,000 on 2024/01/01, then n - 1
    ' entries (食費, 内訳i, 八百屋, out 1,000 + i), one every stepDays days.
    Private Sub MakeAccount(n As Integer, Optional stepDays As Integer = 1)
        Init()
        Dim dir = Path.Combine(Path.GetTempPath(), "QuataNoPr" & Guid.NewGuid().ToString("N")) & "/"
        Directory.CreateDirectory(dir)
        AccDir = dir
        mdlMain.InitFile = dir & "INIT.hhv"
        Dim inf As New mdlMain.HhaInfStrct
        inf.Initialize()
        inf.IoHead = dir & "Io" : inf.IoPrim = mdlMain.IoPrim : inf.InfHead = dir & "Inf" : inf.InfPrim = mdlMain.IoPrim
        Dim h(n - 1) As mdlMain.HhaStrct
        Dim d = New Date(2024, 1, 1), bal = 50000
        For i = 0 To n - 1
            With h(i)
                .year = d.Year : .Month = d.Month : .day = d.Day
                If i = 0 Then
                    .Item = "初期残高" : .InMoney = bal
                Else
                    .Item = "食費" : .BrkDn = "内訳" & i : .ShopName = "八百屋" : .OutMoney = 1000 + i
                End If
                bal -= .OutMoney : .Blnc = bal
            End With
            d = d.AddDays(stepDays)
        Next
        Assert.Equal(0S, mdlIndt.HhaWrite(inf, CShort(n), h))
        Assert.Equal(0S, mdlIndt.GetHhaInf(inf))
        mdlMain.HhaInf = inf
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        FileSystem.FileClose()
        If AccDir IsNot Nothing Then Directory.Delete(AccDir, True)
    End Sub

    ' Prints the entries as the menu does, answering the dialog with the dates (yyyy, mm, dd twice)
    ' and the paper; returns the messages and the text of each page printed.
    Private Shared Function PrintEntries(dates() As String, b5 As Boolean, ByRef msgs As List(Of String)) As List(Of String)
        Dim before = PdfFiles().Select(Function(f) f.Name).ToList()
        msgs = Drive(Sub() mdlMain.PrintMainData(0),
                     UserCheckTests.OnForm(Of frmPr)(Sub(p)
                                                         For i = 0 To 5 : p.txtDATA(i).Text = dates(i) : Next
                                                         If b5 Then p.optPPsizeB5.Checked = True Else p.optPPsizeA4.Checked = True
                                                         p.cmdOK.PerformClick()
                                                     End Sub))
        Return Printed(before)
    End Function

    ' The text of each page printed since the files before were there, in job order. The jobs
    ' are done when the queue is empty.
    Private Shared Function Printed(before As List(Of String)) As List(Of String)
        For t = 1 To 150
            If Run("lpstat", "-o") = "" Then Exit For
            Threading.Thread.Sleep(200)
        Next
        Return PdfFiles().Where(Function(f) Not before.Contains(f.Name)).
            OrderBy(Function(f) CInt(Regex.Match(f.Name, "job_(\d+)").Groups(1).Value)).
            Select(Function(f) Run("pdftotext", "-layout """ & f.FullName & """ -")).ToList()
    End Function

    ' cups-pdf writes to ~/PDF of the user's passwd home, whatever HOME is.
    Private Shared Function PdfFiles() As FileInfo()
        Dim home = File.ReadAllLines("/etc/passwd").Select(Function(l) l.Split(":"c)).First(Function(f) f(0) = Environment.UserName)(5)
        Dim d As New DirectoryInfo(Path.Combine(home, "PDF"))
        Return If(d.Exists, d.GetFiles("*.pdf"), {})
    End Function

    Private Shared Function Run(cmd As String, args As String) As String
        Using p = Process.Start(New ProcessStartInfo(cmd, args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim txt = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return txt
        End Using
    End Function

    Private Shared Function DataLines(page As String) As String()
        Return page.Split({vbLf}, StringSplitOptions.None).Where(Function(l) Regex.IsMatch(l, "^\s*\d\d/\d\d/\d\d ")).Select(Function(l) l.Trim()).ToArray()
    End Function

    <Fact> Public Sub EntriesOfTheRangePrint55LinesOnA4And52OnB5()
        Assert.True(PrinterSettings.InstalledPrinters.Count > 0, "no printer: run stubs/cups-pdf-printer.sh")
        MakeAccount(60)
        mdlMain.PsnName = "山田花子"
        Dim msgs As List(Of String) = Nothing
        Dim a4 = PrintEntries({"2024", "01", "02", "2024", "02", "26"}, False, msgs)
        Assert.Equal({"2024年01月02日～2024年02月26日  印刷完了しました。"}, msgs)
        Assert.Equal(2, a4.Count)
        ' The title and, as no user name is set, the user; the range and the page number.
        Assert.Matches("家計簿\s+山田花子\s+2024年01月02日～2024年02月26日\s+001", a4(0))
        Assert.Matches("002", a4(1))
        Dim l1 = DataLines(a4(0)), l2 = DataLines(a4(1))
        Assert.Equal({55, 1}, {l1.Length, l2.Length})
        Assert.Matches("^24/01/02\s+食費\s+内訳1\s+八百屋\s+1,001\s+48,999$", l1(0))
        Assert.Matches("^24/02/25\s+食費", l1(54))
        Assert.Matches("^24/02/26\s+食費\s+内訳56\s+八百屋\s+1,056\s+", l2(0))
        Assert.Equal("山田花子", mdlMain.IT.PrUsrName)

        Dim b5 = PrintEntries({"2024", "01", "02", "2024", "02", "26"}, True, msgs)
        Assert.Equal({52, 4}, b5.Select(Function(p) DataLines(p).Length))
        Assert.Equal(13S, mdlMain.IT.PPsize)
    End Sub

    <Fact> Public Sub ARangeInsideTheDataWithoutEntriesPrintsNothing()
        ' Entries on 1/1, 1/21 and 2/10; 1/2 to 1/20 holds none.
        MakeAccount(3, 20)
        Dim msgs As List(Of String) = Nothing
        Assert.Empty(PrintEntries({"2024", "01", "02", "2024", "01", "20"}, False, msgs))
        Assert.Equal({"該当するデータがありません。"}, msgs)
    End Sub

    <Fact> Public Sub TotalsPrintTheItemsAndAmountsOfThePeriod()
        Assert.True(PrinterSettings.InstalledPrinters.Count > 0, "no printer: run stubs/cups-pdf-printer.sh")
        MakeAccount(20)
        mdlMain.PsnName = "山田花子" : mdlMain.IT.PrUsrName = ""
        Dim fm = QuataNo.My.MyProject.Forms.frmMain
        If fm.cboITEM(0) Is Nothing Then fm.FormInit(True, False)
        For k As Short = 0 To 1
            For i = 0 To 99
                ItemId(k, i) = CShort(i + 1) : ItemDt(k, i) = ""
            Next
            ItemDt(k, 0) = If(k = 0, "給料", "食費") : ItemRegQ(k) = 1
            mdlMain.TableSetItem(fm.cboITEM(k), ItemRegQ(k), ItemId, ItemDt, k, 1)
        Next
        BgtHd = AccDir & "Bgt"
        Dim before = PdfFiles().Select(Function(f) f.Name).ToList()
        Dim msgs = Drive(Sub() Hha_Ttl.DspTotal(),
                         UserCheckTests.OnForm(Of frmDIN)(Sub(f)
                                                              f.txtDATA(0).Text = "2024" : f.txtDATA(1).Text = "01" : f.txtDATA(2).Text = "20"
                                                              f.cmdOkBtn.PerformClick()
                                                          End Sub),
                         UserCheckTests.OnForm(Of frmTotal)(Sub(f) f.BeginInvoke(New Action(AddressOf f.cmdPR.PerformClick))),
                         UserCheckTests.OnForm(Of frmPr)(Sub(f)
                                                             f.txtTitle.Text = "集計テスト" : f.optPPsizeA4.Checked = True
                                                             f.cmdOK.PerformClick()
                                                         End Sub),
                         UserCheckTests.OnForm(Of frmTotal)(Sub(f) f.cmdEND.PerformClick()))
        Dim pages = Printed(before)
        Assert.Equal({"2024年 01月 14日～2024年 01月 20日  印刷完了しました。"}, msgs)
        Assert.Equal(1, pages.Count)
        ' The week to the 20th: the days, 食費 of each day, the week's and the month's totals.
        Assert.Matches("集計テスト\s+山田花子\s+2024年 01月 14日～2024年 01月 20日\s+001", pages(0))
        Assert.Matches("01/14\(日\)\s+01/15\(月\).+01/20\(土\)\s+週 合 計\s+月 合 計", pages(0))
        Assert.Matches("\n食費\s+1,013\s+1,014\s+1,015\s+1,016\s+1,017\s+1,018\s+1,019\s+7,112\s+19,190\n", pages(0))
    End Sub

    <Fact> Public Sub PixelAndMillimetreFollowTheDpi()
        Using b As New Bitmap(1, 1)
            b.SetResolution(300, 150)
            Using g = Graphics.FromImage(b)
                Assert.Equal(25.4, PixelToMM_X(300, g), 3)
                Assert.Equal(25.4, PixelToMM_Y(150, g), 3)
                Assert.Equal(1753.9, MMToPixel_Y(297, g), 1)
            End Using
        End Using
    End Sub

    <Fact> Public Sub TotalsDialogHasNoDatesAndClampsTheOffsets()
        Init()
        Dim ttl = "集計", usr = "", pp As Short = 9, x As Short = 5, y As Short = 0, r As Integer = -9
        Dim nodates As Boolean
        Drive(Sub() r = mdlMain.PrDataIn("集計データの印刷", "msg", "", "", "", "", ttl, usr, pp, x, y),
              UserCheckTests.OnForm(Of frmPr)(Sub(p)
                                                  nodates = p.txtDATA Is Nothing
                                                  p.txtUsr.Text = "山田花子" : p.optPPsizeB5.Checked = True : p.txtPosLeft.Text = "40"
                                                  p.cmdOK.PerformClick()
                                              End Sub))
        Assert.True(nodates)
        Assert.Equal({0, 13, 30, 0}, {r, pp, x, y})
        Assert.Equal({"集計", "山田花子"}, {ttl, usr})
    End Sub

End Class
