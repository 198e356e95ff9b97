' Tests deleting a user on real folders under a temporary data root. The first test creates Data1
' to Data3, each holding a file that contains its user's name, and points the shared RootDataPath,
' BkUpDelPath and PsnInf at them. It then drives frmPsn and frmMSG with a queued list of steps.
' The assertions check that the saved list, the renumbered folders and DataDel show user 2 removed
' and user 3 moved into its place. The second test checks that Alt+F4 on the list leaves no user
' selected.
Imports System.IO
Imports System.Reflection
Imports QuataNo
Imports QuataNo.Tests.UserCheckTests

''' <summary>Deleting a user (mdlPsn.PsnInfSlct, PsnInfDelete) on the users' folders under the data root.</summary>
Public Class UserDeleteTests

    <Fact> Public Sub DeletingUser2KeepsItsDataInDataDelAndMovesUser3Down()
        mdlMain.InitialVarSet()
        mdlMain.InitialFontSet(0)
        ' The root folder is not created here; CreateDirectory below creates it along with Data1
        ' to Data3.
        Dim root = Path.Combine(Path.GetTempPath(), "QuataNoUsr" & Guid.NewGuid().ToString("N"))
        Dim PI As New mdlPsn.PsnInfStrct
        PI.Initialize()
        PI.PsnQ = 3 : PI.PsnNm = 1
        For i = 1 To mdlPsn.MaxPsnQ
            PI.PsnName(i - 1) = If(i <= 3, "U" & i, "") : PI.PsnPw(i - 1) = ""
            If i <= 3 Then
                Directory.CreateDirectory(Path.Combine(root, "Data" & i, "Acc0"))
                ' Each file's text names its owner, so the asserts can tell which folder's data
                ' ended up where.
                File.WriteAllText(Path.Combine(root, "Data" & i, "Acc0", "Io2026.usr"), "U" & i)
            End If
        Next
        RootDataPath = root
        ' This must be set before PsnInfSlct runs; the asserts show it resolves to DataDel under
        ' root.
        BkUpDelPath = BaseLib205.LinkPathFile(root, BkUpDelPathX)
        PsnInf = PI
        Dim psnFile = BaseLib205.LinkPathFile(root, "PsnInf.hhv")
        Try
            ' The list: user 2, 削除; the warning: はい; the delete form: Ctrl+Delete; the list again: 中止.
            Answer(OnForm(Of frmPsn)(Sub(f)
                                         ' Index 1 is the second list entry, U2.
                                         f.lstPsnName.SelectedIndex = 1
                                         f.cmdDel.PerformClick()
                                     End Sub),
                   OnForm(Of frmMSG)(Sub(f) ClickMsg(f, 0)),
                   OnForm(Of frmPsn)(Sub(f) GetType(Form).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).
                                         Invoke(f, {New KeyEventArgs(Keys.Control Or Keys.Delete)}), "「U2」の削除"),
                   OnForm(Of frmPsn)(Sub(f) f.cmdCancel.PerformClick(), "ひとりで家計簿v"))
            ' PsnInfSlct returns -1 because the last step cancels the list.
            Assert.Equal(-1S, mdlPsn.PsnInfSlct(psnFile, PI))

            Dim saved As New mdlPsn.PsnInfStrct
            mdlPsn.PsnInfRead(psnFile, saved)
            ' With U2 gone, U3 moves up to the second slot and the count drops to 2.
            Assert.Equal({"2", "U1", "U3"}, {CStr(saved.PsnQ), RTrim(saved.PsnName(0)), RTrim(saved.PsnName(1))})
            Assert.Equal("U3", File.ReadAllText(Path.Combine(root, "Data2", "Acc0", "Io2026.usr")))
            Assert.Equal("U2", File.ReadAllText(Path.Combine(root, "DataDel", "Acc0", "Io2026.usr")))
            ' After its data moves into Data2, no Data3 folder is left.
            Assert.False(Directory.Exists(Path.Combine(root, "Data3")))
        Finally
            Directory.Delete(root, True)
        End Try
    End Sub

    <Fact> Public Sub AltF4OnTheUserListCancelsAndDeletesNothing()
        mdlMain.InitialVarSet()
        mdlMain.InitialFontSet(0)
        PsnInf = New mdlPsn.PsnInfStrct
        PsnInf.Initialize()
        PsnInf.PsnQ = 2
        Dim f As New frmPsn
        Try
            f.SetPsnForm(1)
            f.Show()
            ' OnKeyDown is protected on Form, so reflection calls it to pass Alt+F4 as the key
            ' data.
            GetType(Form).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {New KeyEventArgs(Keys.Alt Or Keys.F4)})
            ' A PsnWorkNm of -1 means no user was chosen.
            Assert.Equal(-1S, PsnWorkNm)
        Finally
            ' Disposing in Finally closes the shown form even when the assertion fails.
            f.Dispose()
        End Try
    End Sub
End Class
