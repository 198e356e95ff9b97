Imports System.IO
Imports QuataNo
Imports QuataNo.Tests.UserCheckTests

''' <summary>Register: accounts (mdlAcc.AccRgst with frmAcc), users (mdlPsn.PsnInfRgst with frmPsn) and the
''' options' two number fields (mdlIni.InitRgst, CheckIniData2).</summary>
Public Class JobRegisterTests

    ''' <summary>A step on frmAcc, once its list holds n names: act, then (later, as it waits for input) press tool button b.</summary>
    Private Shared Function Acc(n As Integer, act As Action(Of frmAcc), Optional b As Integer = -1) As Func(Of Form, Boolean)
        Return Function(f)
                   Dim a = TryCast(f, frmAcc)
                   If a Is Nothing OrElse a.lstAcc.Items.Count <> n OrElse a.txtAcc.Visible Then Return False
                   act(a)
                   If b >= 0 Then a.BeginInvoke(Sub() a.cmdTool(b).PerformClick())
                   Return True
               End Function
    End Function

    ''' <summary>A step typing into frmAcc's waiting text box and pressing Enter.</summary>
    Private Shared Function AccText(text As String) As Func(Of Form, Boolean)
        Return Function(f)
                   Dim a = TryCast(f, frmAcc)
                   If a Is Nothing OrElse Not a.txtAcc.Visible Then Return False
                   a.txtAcc.Text = text
                   Press(a.txtAcc, Keys.Enter)
                   Return True
               End Function
    End Function

    <Fact> Public Sub AccountsAddedRenamedAndDeletedAreSavedAndTheDeletedFolderGoes()
        NewRoot()
        Try
            With AccInf
                .AccQ = 3 : .LastNm = 1
                For i = 0 To 19
                    .AccId(i) = CShort(i + 1) : .AccName(i) = If(i < 3, "銀行" & "ABC"(i), "")
                Next
            End With
            For i = 1 To 3
                Directory.CreateDirectory(DataPath & "Acc" & i)
                File.WriteAllText(DataPath & "Acc" & i & "\Io2024.usr", "x")
            Next
            Dim said As New List(Of String)
            ' 追加 郵便局, 変更 銀行A → みずほ, 削除 銀行B, each confirmed, then 登録.
            Answer(Acc(3, AddressOf Activated, 0), AccText("郵便局"), Box(DialogResult.Yes, said),
                   Acc(4, Sub(a) a.lstAcc.SelectedIndex = 0, 1), AccText("みずほ"), Box(DialogResult.Yes, said),
                   Acc(4, Sub(a) a.lstAcc.SelectedIndex = 1, 2), Box(DialogResult.Yes, said),
                   Acc(3, Sub(a) a.cmdOK.PerformClick()))
            mdlAcc.AccRgst(AccFile, AccInf)
            Assert.Equal({"このデータを[口座名]に追加してもよいですか？", "[口座名]の「銀行A」をこの名称に変更してもよいですか？",
                          "「銀行B」を[口座名]から削除してもよいですか？"}, said)
            Dim back As New AccInfStrct
            back.Initialize()
            mdlAcc.AccRead(AccFile, back)
            Assert.Equal({"3", "1", "3", "4"}, {CStr(back.AccQ), CStr(back.AccId(0)), CStr(back.AccId(1)), CStr(back.AccId(2))})
            Assert.Equal({"みずほ", "", "銀行C", "郵便局"}, Enumerable.Range(0, 4).Select(Function(i) RTrim(back.AccName(i))))
            Assert.Equal({True, False, True}, {Directory.Exists(DataPath & "Acc1"), Directory.Exists(DataPath & "Acc2"), Directory.Exists(DataPath & "Acc3")})
        Finally
            DropRoot()
        End Try
    End Sub

    <Fact> Public Sub DeletingEveryAccountRemovesTheirFolders()
        NewRoot()
        Try
            With AccInf
                .AccQ = 1 : .LastNm = 1
                For i = 0 To 19
                    .AccId(i) = CShort(i + 1) : .AccName(i) = If(i = 0, "銀行A", "")
                Next
            End With
            Directory.CreateDirectory(DataPath & "Acc1")
            ' 削除 銀行A, confirmed: the last one gone, the dialog closes as on 登録; a new account 1 starts empty.
            Answer(Acc(1, Sub(a) a.lstAcc.SelectedIndex = 0, 2), Box(DialogResult.Yes))
            mdlAcc.AccRgst(AccFile, AccInf)
            Assert.Equal(0S, AccInf.AccQ)
            Assert.False(Directory.Exists(DataPath & "Acc1"))
        Finally
            DropRoot()
        End Try
    End Sub

    ''' <summary>A step filling frmPsn's name and password and pressing 登録.</summary>
    Private Shared Function Psn(name As String, pw As String) As Func(Of Form, Boolean)
        Return OnForm(Of frmPsn)(Sub(f)
                                     f.txtPsnName.Text = name : f.txtPW.Text = pw
                                     f.cmdReg.PerformClick()
                                 End Sub)
    End Function

    ''' <summary>A step typing the password asked by frmMSG (PsWdIn2X keeps the keys pressed), or 中止 for Nothing.</summary>
    Private Shared Function Pw(text As String) As Func(Of Form, Boolean)
        Return OnForm(Of frmMSG)(Sub(f)
                                     For Each c In If(text, "")
                                         GetType(Control).GetMethod("OnKeyPress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                                             Invoke(f.txtData, {New KeyPressEventArgs(c)})
                                     Next
                                     ClickMsg(f, If(text Is Nothing, 1, 0))
                                 End Sub)
    End Function

    <Fact> Public Sub UserIsRegisteredAndAddedAfterTheNameAndPasswordChecks()
        NewRoot()
        Try
            Dim file = Root & "PsnInf.hhv"
            Dim PI As New mdlPsn.PsnInfStrct
            mdlPsn.PsnInfRead(file, PI)         ' none yet: one blank user
            ' The current user: name and password, the password typed again.
            Answer(Psn("山田花子", "abc"), Pw("abc"))
            mdlPsn.PsnInfRgst(file, PI, 1)
            ' A new user: the same name, a blank one, a password not confirmed; then a good one.
            Dim said As New List(Of String)
            Answer(Psn("山田花子", ""), Msg(0, said), Psn(" ", ""), Msg(0, said), Psn("山田太郎", "x"), Pw(Nothing), Msg(0, said),
                   Psn("山田太郎", ""))
            mdlPsn.PsnInfRgst(file, PI, 2)
            Assert.Equal({"同じ名称がすでに登録されています。", "名称を入れてください。(スペースは不可)", "パスワードが異常です。再設定してください。"}, said)
            Dim back As New mdlPsn.PsnInfStrct
            mdlPsn.PsnInfRead(file, back)
            Assert.Equal({"2", "山田花子", "abc", "山田太郎", ""},
                         {CStr(back.PsnQ), RTrim(back.PsnName(0)), RTrim(back.PsnPw(0)), RTrim(back.PsnName(1)), RTrim(back.PsnPw(1))})
        Finally
            DropRoot()
        End Try
    End Sub

    <Fact> Public Sub OptionsRefuseABlockSizeOrTaxRateOutOfRange()
        NewRoot()
        Try
            Dim box = Function(f As frmINI, mask As String) f.txtData.First(Function(t) t IsNot Nothing AndAlso t.Mask = mask)
            Dim said As New List(Of String)
            Answer(OnForm(Of frmINI)(Sub(f)
                                         box(f, "9999").Text = "99"
                                         f.BeginInvoke(Sub() f.cmdOK.PerformClick())
                                     End Sub), Msg(0, said),
                   OnForm(Of frmINI)(Sub(f)
                                         box(f, "9999").Text = "1500" : box(f, "99").Text = "31"
                                         f.BeginInvoke(Sub() f.cmdOK.PerformClick())
                                     End Sub), Msg(0, said),
                   OnForm(Of frmINI)(Sub(f)
                                         box(f, "99").Text = "30"
                                         f.cmdOK.PerformClick()
                                     End Sub))
            Assert.Equal(0S, mdlIni.InitRgst(InitFile, IT))
            Assert.Equal({"[１ﾌﾞﾛｯｸあたりの最大入力可能数 (100～1500)] の入力内容が異常です。", "[消費税の税率設定 　( ％ )] の入力内容が異常です。"}, said)
            Dim back As New mdlIni.InitStrct
            back.Initialize()
            mdlIni.InitRead(InitFile, back)
            Assert.Equal({1500S, 30S}, {back.MaxOnDataQ, back.TaxRatio})
        Finally
            DropRoot()
        End Try
    End Sub
End Class
