Imports System.Drawing.Printing
Imports System.IO
Imports System.Text.RegularExpressions
Imports QuataNo
Imports QuataNo.BaseLib205

' Printing: frmPr (PrDataIn), PrintHhaData and the totals print through mdlDvPr to the stand-in
' PDF printer (stubs/cups-pdf-printer.sh), read back with pdftotext.
Public Class PrintTests

    Private Shared Inited As Boolean

    Private Shared Sub Init()
        If Inited Then Return
        mdlMain.InitialVarSet()
        mdlIni.InitDefault(mdlMain.IT)
        mdlMain.InitialControlSet(mdlMain.IT)
        Inited = True
    End Sub

    ' Runs act while a timer answers the dialogs: the first frmPr shown goes to onPr, a later one
    ' is cancelled; a shown frmMSG's text is kept and its button clicked. Returns the messages.
    Private Shared Function Drive(act As Action, onPr As Action(Of frmPr)) As List(Of String)
        Dim msgs As New List(Of String)
        Dim prQ As Integer = 0
        Using t As New Timer With {.Interval = 200}
            AddHandler t.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       If Not f.Visible Then Continue For
                                       If TypeOf f Is frmPr Then
                                           prQ += 1
                                           If prQ = 1 Then onPr(DirectCast(f, frmPr)) Else DirectCast(f, frmPr).cmdCancel.PerformClick()
                                           Return
                                       ElseIf TypeOf f Is frmMSG Then
                                           msgs.Add(DirectCast(f, frmMSG).lblMsg.Text)
                                           f.Controls.OfType(Of Button).First().PerformClick() : Return
                                       End If
                                   Next
                               End Sub
            t.Start()
            act()
        End Using
        Return msgs
    End Function

    ' The account of a temporary folder: the opening balance 50,000 on 2024/01/01, then n - 1
    ' entries (食費, 内訳i, 八百屋, out 1,000 + i), one every stepDays days.
    Private Shared Sub MakeAccount(n As Integer, Optional stepDays As Integer = 1)
        Init()
        Dim dir = Path.Combine(Path.GetTempPath(), "QuataNoPr" & Guid.NewGuid().ToString("N")) & "/"
        Directory.CreateDirectory(dir)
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

    ' Prints the entries as the menu does, answering the dialog with the dates (yyyy, mm, dd twice)
    ' and the paper; returns the messages and the text of each page printed.
    Private Shared Function PrintEntries(dates() As String, b5 As Boolean, ByRef msgs As List(Of String)) As List(Of String)
        Dim before = PdfFiles().Select(Function(f) f.Name).ToList()
        msgs = Drive(Sub() mdlMain.PrintMainData(0),
                     Sub(p)
                         For i = 0 To 5 : p.txtDATA(i).Text = dates(i) : Next
                         If b5 Then p.optPPsizeB5.Checked = True Else p.optPPsizeA4.Checked = True
                         p.cmdOK.PerformClick()
                     End Sub)
        ' The jobs are done when the queue is empty.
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
              Sub(p)
                  nodates = p.txtDATA Is Nothing
                  p.txtUsr.Text = "山田花子" : p.optPPsizeB5.Checked = True : p.txtPosLeft.Text = "40"
                  p.cmdOK.PerformClick()
              End Sub)
        Assert.True(nodates)
        Assert.Equal({0, 13, 30, 0}, {r, pp, x, y})
        Assert.Equal({"集計", "山田花子"}, {ttl, usr})
    End Sub

End Class
