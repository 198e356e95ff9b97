Imports System.IO
Imports QuataNo
Imports QuataNo.Tests.UserCheckTests

''' <summary>Back up and restore: mdlSub.AllFileCopy of each kind to a folder and back.</summary>
Public Class JobBackupTests

    ''' <summary>User 1's folder: INIT, ACCOUNT, and cash with a table, two years of entries and a BU copy; a
    ''' folder bk for the copies; the user 山田.</summary>
    Private Shared Function Setup() As String
        NewRoot()
        mdlIni.InitWrite(InitFile, IT)
        File.WriteAllText(AccFile, "a")
        For Each f In {"TBITEM.hhv", "Io2023.usr", "Inf2023.usr", "Io2024.usr", "Inf2024.usr", "BU\TBITEM.hhv"}
            File.WriteAllText(DataAccPath & f, "old " & f)
        Next
        Dim bk = Root & "bk\"
        Directory.CreateDirectory(bk)
        Return bk
    End Function

    <Fact> Public Sub AllDataIsSavedWithTheAccountFoldersAndTheUsersName()
        Dim bk = Setup()
        Try
            Dim said As New List(Of String)
            Answer(Folder(bk), Msg(0, said))
            Assert.Equal(0S, mdlSub.AllFileCopy(1, 1, "全データ", "山田"))
            Assert.Equal("データの保管を開始します。" & vbCrLf & "( 全データ を " & bk & " へ )", said(0))
            Assert.Equal({"old Io2024.usr", "old TBITEM.hhv"}, {File.ReadAllText(bk & "Acc0\Io2024.usr"), File.ReadAllText(bk & "Acc0\TBITEM.hhv")})
            Assert.True(File.Exists(bk & "INIT.hhv"))
            Assert.False(Directory.Exists(bk & "Acc0\BU"))      ' one level of account folders
            Assert.Equal("""山田""", File.ReadAllLines(bk & "PsnName.hhv", Text.Encoding.GetEncoding(932))(0))
        Finally
            DropRoot()
        End Try
    End Sub

    <Fact> Public Sub OneYearOfAnAccountIsRestoredAfterTheUserNameWarning()
        Dim bk = Setup()
        Try
            For Each f In {"Io2023.usr", "Inf2023.usr", "Io2024.usr", "Inf2024.usr"}
                Directory.CreateDirectory(bk & "Acc0")
                File.WriteAllText(bk & "Acc0\" & f, "new " & f)
            Next
            File.WriteAllText(bk & "PsnName.hhv", "佐藤" & vbCrLf, Text.Encoding.GetEncoding(932))
            Dim said As New List(Of String)
            ' Cash is the only account (no list); the folder; the year 2024; Ｏ Ｋ; the other user's name: Ｏ Ｋ.
            Answer(Folder(bk),
                   OnForm(Of frmSelect)(Sub(f)
                                            Dim r = Enumerable.Range(0, f.Dgrid.RowCount).First(Function(i) CStr(f.Dgrid.Item(0, i).Value).Contains("２０２４"))
                                            f.Dgrid.CurrentCell = f.Dgrid.Item(0, r)
                                            f.cmdOK.PerformClick()
                                        End Sub),
                   Msg(0), Msg(0, said))
            Assert.Equal(0S, mdlSub.AllFileCopy(2, 4, "入出金データ", "山田"))
            Assert.StartsWith("復帰元のユーザ名(佐藤)が、" & vbCrLf & "現在のユーザ名(山田)と違います。", said(0))
            Assert.Equal({"new Io2024.usr", "new Inf2024.usr", "old Io2023.usr"},
                         {File.ReadAllText(DataAccPath & "Io2024.usr"), File.ReadAllText(DataAccPath & "Inf2024.usr"), File.ReadAllText(DataAccPath & "Io2023.usr")})
            ' The folder chosen is kept in the settings.
            Dim back As New mdlIni.InitStrct
            back.Initialize()
            mdlIni.InitRead(InitFile, back)
            Assert.Equal(bk, back.BackUpPath)
        Finally
            DropRoot()
        End Try
    End Sub

    <Fact> Public Sub KindsCopyTheirOwnFilesAndACancelCopiesNothing()
        Dim bk = Setup()
        Try
            IT.BackUpPath = bk
            Dim said As New List(Of String)
            Answer(Folder(bk), Msg(0), Folder(bk), Msg(0), Folder(bk), Msg(1), Box(DialogResult.OK, said))
            Assert.Equal(0S, mdlSub.AllFileCopy(1, 5, "項目名・内訳名・店名", "山田"))      ' the account's tables
            Assert.Equal({"old TBITEM.hhv", "False"}, {File.ReadAllText(bk & "Acc0\TBITEM.hhv"), File.Exists(bk & "Acc0\Io2024.usr").ToString})
            Assert.Equal(0S, mdlSub.AllFileCopy(1, 2, "口座名・オプション設定・日記", "山田"))   ' the user's .hhv files
            Assert.True(File.Exists(bk & "INIT.hhv") And File.Exists(bk & "ACCOUNT.hhv"))
            Assert.Equal(-1S, mdlSub.AllFileCopy(1, 1, "全データ", "山田"))      ' 中 止
            Assert.Equal("データの保管を中止します。" & vbCrLf & "(処理のキャンセル)", said.Single())
            Assert.False(File.Exists(bk & "Acc0\Io2024.usr"))
        Finally
            DropRoot()
        End Try
    End Sub
End Class
