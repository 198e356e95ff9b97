' Tests the start-up files without a user. Each test first resets the program's shared state with
' mdlMain.InitialVarSet and works in a new temporary folder, which its Finally block deletes. The
' tests copy the shipped tables or write new files there, read them back through the mdlTbl,
' mdlIni, mdlAcc and mdlPsn routines, and compare fields. The options test queues its dialog
' answers with Answer and OnForm from UserCheckTests before InitRgst opens frmINI, because a timer
' acts on the form while it is shown.
Imports System.IO
Imports System.Linq
Imports QuataNo
Imports QuataNo.Tests.UserCheckTests

''' <summary>Start-up without a person: the shipped initial tables, the settings file, the account and user lists,
''' and the options dialog (mdlIni.MxInit2).</summary>
Public Class StartTests

    Private Shared Function NewRoot() As String
        ' The "N" format gives 32 hex digits with no hyphens, so each call gets its own folder.
        Dim root = Path.Combine(Path.GetTempPath(), "QuataNoStart" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(root)
        Return root
    End Function

    ''' <summary>QuataNo in the repository (the test runs from tests/QuataNo.Tests/bin/…).</summary>
    Private Shared Function AppDir() As String
        ' Starts at the test binaries and walks up one parent at a time until a folder holds
        ' QuataNo.sln; if none does, d becomes Nothing and the next FullName throws.
        Dim d = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until File.Exists(Path.Combine(d.FullName, "QuataNo.sln"))
            d = d.Parent
        Loop
        Return Path.Combine(d.FullName, "QuataNo")
    End Function

    <Fact> Public Sub ShippedTablesGiveTheirItemsAndEmptyTablesGetOneDefaultEntry()
        mdlMain.InitialVarSet()
        Dim root = NewRoot()
        Try
            ' Copies every shipped table, so the reads and write-backs below touch only the
            ' copies.
            For Each f In Directory.GetFiles(Path.Combine(AppDir(), "TbInit"))
                File.Copy(f, Path.Combine(root, Path.GetFileName(f)))
            Next
            ' Index 0 is the income side and 1 the expense side, with 100 slots each; ID holds
            ' 1-based positions into nam, hence the "- 1" below.
            Dim RegQ(1) As Short, ID(1, 99) As Short, nam(1, 99) As String
            mdlMain.ItemDtQ(0) = mdlMain.ItemInDtQ : mdlMain.ItemDtQ(1) = mdlMain.ItemOutDtQ     ' as AccPrcs does
            Assert.Equal(0S, mdlTbl.MxItemRead(Path.Combine(root, "TBITEM.hhv"), RegQ, ID, nam))
            ' The shipped item table holds 5 income items and 14 expense items.
            Assert.Equal({5S, 14S}, RegQ)
            ' ID(0, 4) is the fifth and last income entry, since RegQ(0) is 5; ID(1, 13) is the
            ' fourteenth and last expense entry.
            Assert.Equal({"給料", "その他収入", "食費", "その他支出"}, {nam(0, ID(0, 0) - 1), nam(0, ID(0, 4) - 1), nam(1, ID(1, 0) - 1), nam(1, ID(1, 13) - 1)})

            ' The empty breakdown and shop files are read as 200 default lists of "その他" and written out in full
            ' (into the program's own BrkDnDt, whose lists InitialVarSet allocates).
            Dim BD = mdlMain.BrkDnDt, SP(199) As mdlMain.ShopType
            ' Each shop record is initialised before ShopAllRead fills it.
            For i = 0 To 199 : SP(i).Initialize() : Next
            Assert.Equal(0S, mdlTbl.BrkDnAllRead(Path.Combine(root, "TBBRKDN.hhv"), BD))
            Assert.Equal(0S, mdlTbl.ShopAllRead(Path.Combine(root, "TBSHOP.hhv"), SP))
            Assert.Equal({"1", "その他", "1", "その他"}, {CStr(BD(150).RegQ), RTrim(BD(150).nam(0)), CStr(SP(0).RegQ), RTrim(SP(0).nam(0))})
            ' 200 records of Len(BD(0)) bytes each shows that all 200 default lists were written
            ' back, not just the one checked above.
            Assert.Equal(200L * Len(BD(0)), New FileInfo(Path.Combine(root, "TBBRKDN.hhv")).Length)

            ' The bank set is the same tables under .tbv, which TableInitPrcs renames to .hhv.
            Assert.Equal(File.ReadAllBytes(Path.Combine(AppDir(), "TbInit", "TBITEM.hhv")),
                         File.ReadAllBytes(Path.Combine(AppDir(), "TbBankInit", "TBITEM.tbv")))
        Finally
            Directory.Delete(root, True)
        End Try
    End Sub

    <Fact> Public Sub SettingsWrittenAreReadBackAndAMissingOrShortFileIsTold()
        mdlMain.InitialVarSet()
        Dim root = NewRoot()
        Try
            ' This local named file hides the System.IO.File type for the rest of the Try block.
            Dim file = Path.Combine(root, "INIT.hhv")
            Dim IT As New mdlIni.InitStrct, back As New mdlIni.InitStrct
            IT.Initialize() : back.Initialize()
            Assert.Equal(1S, mdlIni.InitRead(file, back))        ' none yet: defaults
            mdlIni.InitDefault(IT)
            ' Indices far from 0, such as (19), (11) and (1, 100), check that whole arrays survive
            ' the round trip, not just their first elements.
            IT.FstMonthQ = 3 : IT.PrUsrName = "山田　花子" : IT.PrHhaTitleAcc(19) = "みずほ銀行"
            IT.IoItWidth(11) = 123 : IT.MxItWidth(1, 100) = 45 : IT.FormHeight(19) = 480
            Assert.Equal(0S, mdlIni.InitWrite(file, IT))
            Assert.Equal(0S, mdlIni.InitRead(file, back))
            ' PrHhaTitle is never set on IT, so "家計簿" is the value that InitDefault gave it.
            Assert.Equal({"3", "山田　花子", "みずほ銀行", "123", "45", "480", "家計簿"},
                         {CStr(back.FstMonthQ), back.PrUsrName, RTrim(back.PrHhaTitleAcc(19)), CStr(back.IoItWidth(11)),
                          CStr(back.MxItWidth(1, 100)), CStr(back.FormHeight(19)), back.PrHhaTitle})

            ' Replaces the settings with a single short CSV record.
            BaseLib205.CsvWrite(file, {"a", "b", "c"}, "INIT", 3)
            Assert.Equal(-1S, mdlIni.InitRead(file, back))        ' fewer than 10 records
        Finally
            Directory.Delete(root, True)
        End Try
    End Sub

    <Fact> Public Sub AccountAndUserListsKeepJapaneseNames()
        mdlMain.InitialVarSet()
        Dim root = NewRoot()
        Try
            Dim AI As New mdlMain.AccInfStrct, AB As New mdlMain.AccInfStrct
            AI.Initialize()
            AI.AccQ = 2 : AI.AccNm = 1 : AI.LastNm = 2
            ' Ids run from 1 to MaxAccQ, so AccId(19) reading back as 20 shows the whole id array
            ' is stored, not only the first AccQ entries.
            For i = 0 To mdlMain.MaxAccQ - 1 : AI.AccName(i) = "" : AI.AccId(i) = CShort(i + 1) : Next
            AI.AccName(0) = "ゆうちょ銀行" : AI.AccName(1) = "クレジットカード"
            mdlAcc.AccWrite(Path.Combine(root, "ACCOUNT.hhv"), AI)
            mdlAcc.AccRead(Path.Combine(root, "ACCOUNT.hhv"), AB)
            Assert.Equal({"2", "1", "2", "ゆうちょ銀行", "クレジットカード", "20"},
                         {CStr(AB.AccQ), CStr(AB.AccNm), CStr(AB.LastNm), RTrim(AB.AccName(0)), RTrim(AB.AccName(1)), CStr(AB.AccId(19))})

            Dim PI As New mdlPsn.PsnInfStrct, PB As New mdlPsn.PsnInfStrct
            PI.Initialize()
            PI.PsnQ = 2 : PI.PsnNm = 2
            ' Every name and password slot gets "" before the two real users, so no slot is left
            ' unset when the list is written.
            For i = 0 To mdlPsn.MaxPsnQ - 1 : PI.PsnName(i) = "" : PI.PsnPw(i) = "" : Next
            PI.PsnName(0) = "山田太郎" : PI.PsnName(1) = "花子" : PI.PsnPw(1) = "ひみつ"
            mdlPsn.PsnInfWrite(Path.Combine(root, "PsnInf.hhv"), PI)
            mdlPsn.PsnInfRead(Path.Combine(root, "PsnInf.hhv"), PB)
            Assert.Equal({"2", "2", "山田太郎", "花子", "ひみつ"},
                         {CStr(PB.PsnQ), CStr(PB.PsnNm), RTrim(PB.PsnName(0)), RTrim(PB.PsnName(1)), RTrim(PB.PsnPw(1))})
        Finally
            Directory.Delete(root, True)
        End Try
    End Sub

    <Fact> Public Sub OptionsDialogHasARowPerSettingOnTwoPagesAndSavesWhatIsSet()
        mdlMain.InitialVarSet()
        mdlMain.InitialFontSet(0)
        Global.QuataNo.My.MonoModalFix.Start()
        Dim root = NewRoot()
        ' These are declared outside the lambda, which fills them while the form is open; they are
        ' checked only after InitRgst returns.
        Dim pages, rows As Integer
        Try
            Dim file = Path.Combine(root, "INIT.hhv")
            Dim IT As New mdlIni.InitStrct
            IT.Initialize()
            ' Months per block (the combo that starts at "２") to 3, entries per block (4 digits) to 800, 登録.
            Answer(OnForm(Of frmINI)(Sub(f)
                                         pages = f.tabIni.TabCount
                                         ' An index counts as a row when it has a checkbox or a
                                         ' label; the test expects 18 rows.
                                         rows = Enumerable.Range(0, f.ChkData.Length).Count(
                                             Function(i) f.ChkData(i) IsNot Nothing OrElse f.lblData(i) IsNot Nothing)
                                         ' The second item of the combo that starts at full-width
                                         ' "２" is the 3 later read back as FstMonthQ.
                                         f.cboData.First(Function(c) c IsNot Nothing AndAlso CStr(c.Items(0)) = "２").SelectedIndex = 1
                                         f.txtData.First(Function(t) t IsNot Nothing AndAlso t.Mask = "9999").Text = "800"
                                         f.cmdOK.PerformClick()
                                     End Sub, "オプション設定"))
            ' InitRgst shows frmINI modally; the queued timer step fills it in and presses OK, and
            ' then the dialog returns 0.
            Assert.Equal(0S, mdlIni.InitRgst(file, IT))
            Assert.Equal({2, 18}, {pages, rows})

            Dim back As New mdlIni.InitStrct
            back.Initialize()
            Assert.Equal(0S, mdlIni.InitRead(file, back))
            ' TaxRatio is not touched by the test, so 5 is the value the dialog saved unchanged.
            Assert.Equal({"3", "800", "5"}, {CStr(back.FstMonthQ), CStr(back.MaxOnDataQ), CStr(back.TaxRatio)})
        Finally
            Directory.Delete(root, True)
        End Try
    End Sub
End Class
