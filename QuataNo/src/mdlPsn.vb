''' <summary>
''' Keeps a table of up to nine user names and passwords as one fixed-size record in a random-access
''' file, and drives the dialogs that register, edit, select and delete users. PsnInfRead loads the
''' record or builds a one-user default. PsnInfSlct shows the user list and hands off to PsnInfRgst
''' for adding and PsnInfDelete for removal, and PsnInfWrite saves the changes these paths make. The
''' dialogs report the pressed action through the shared PsnWorkNm, which is preset before each
''' ShowDialog. User numbers (PsnNm, PsnQ) are 1-based over 0-based arrays, and each user's data
''' folder is derived from that number, so a deletion shifts both entries and folders.
''' </summary>
Module mdlPsn

    ''' <summary>
    ''' PsnQ is the count of registered users and PsnNm the 1-based number of the current user; the
    ''' fixed array and string attributes give the structure a fixed length, which Len(PI), FileGet
    ''' and FilePut rely on to treat it as one record.
    ''' </summary>
    Public Structure PsnInfStrct
        Public PsnQ As Short
        Public PsnNm As Short
        <VBFixedArray(MaxPsnQ - 1), VBFixedString(PsnNameLen)> Public PsnName() As String
        <VBFixedArray(MaxPsnQ - 1), VBFixedString(PsnPwLen)> Public PsnPw() As String
        ''' <summary>
        ''' Arrays start as Nothing in a new structure, so this must run before any slot is indexed.
        ''' </summary>
        Sub Initialize()
            ReDim PsnName(MaxPsnQ - 1)
            ReDim PsnPw(MaxPsnQ - 1)
        End Sub
    End Structure

    Public Const PsnNameDsp As String = "ユーザ名"

    ''' <summary>
    ''' These sizes set the record length, so changing them makes previously written files no longer
    ''' match the layout.
    ''' </summary>
    Public Const MaxPsnQ As Short = 9
    Public Const PsnNameLen As Short = 20
    Public Const PsnPwLen As Short = 20

    Private Const PwErTimes As Short = 10  'パスワード入力許容最大回数

    ''' <summary>
    ''' Read after every frmPsn ShowDialog to learn the chosen action; callers set it to a sentinel
    ''' first, so a dialog that does not set it counts as cancel or no action.
    ''' </summary>
    Public PsnWorkNm As Short

    ' 作業内容選択メニュー定数
    Public Const PsnRegNm As Short = 1
    Public Const PsnOkNm As Short = 2
    Public Const PsnAddNm As Short = 3
    Public Const PsnDelNm As Short = 4
    Public Const PsnCnclNm As Short = -1
    ' 作業種選択メニュー定数
    Public Const PsnDelStartNm As Short = 10

    ' ユーザ名登録・訂正モード定数
    Private Const NowMode As Short = 1
    ''' <summary>
    ''' PsnRegModeSel compares the menu result with NewMode to detect the add choice, and PsnInfRgst
    ''' uses the same values to choose between editing and appending.
    ''' </summary>
    Private Const NewMode As Short = 2

    ' ユーザ名登録モード選択
    Public Function PsnRegModeSel(ByVal PI As mdlPsn.PsnInfStrct) As Integer
        Dim selectA(1) As String
        Dim i As Short
        Dim Msg As String

        ' The first menu label depends only on whether slot 1 holds a name, offering registration
        ' when it is blank and correction otherwise.
        If RtrimNull(PI.PsnName(0)) = "" Then
            selectA(0) = "現在の" & PsnNameDsp & "とパスワードを登録する"
        Else
            selectA(0) = "現在の" & PsnNameDsp & "とパスワードを訂正する"
        End If

        selectA(1) = "新規に" & PsnNameDsp & "とパスワードを追加する"
Start1:
        ' Negative results mean cancel and return -1; rejected choices show a message and jump
        ' back here, so the menu repeats until a valid choice or cancel.
        i = frmSelect.SubMenu(PsnNameDsp & "の登録の作業選択", PsnRegNm, NewMode, selectA, DataGridViewContentAlignment.MiddleCenter)

        If i < 0 Then  ' 取消し?
            Return -1 ' < 0 : cancel
        End If
        ' Adding is refused while the first user is unregistered or the table already holds
        ' MaxPsnQ users.
        If i = NewMode And RtrimNull(PI.PsnName(0)) = "" Then
            Msg = "現在の" & PsnNameDsp & "が未登録です。" & vbCrLf & "先に現在の" & PsnNameDsp & "を登録してください。"
            MsgBox(Msg, MsgBoxStyle.Critical)
        ElseIf i = NewMode And PI.PsnQ >= MaxPsnQ Then
            Msg = PsnNameDsp & "はこれ以上登録できません。" & vbCrLf & _
                           "（ 登録最大数＝" & StrConv(Format(MaxPsnQ, ""), VbStrConv.Wide, 0) & " ）"
            MsgBox(Msg, MsgBoxStyle.Critical)
        Else
            Return i
        End If
        GoTo Start1
    End Function

    ''' <summary>
    ''' In NowMode the entry at PsnNm is edited in place; in NewMode the entry is appended at PsnQ +
    ''' 1. Capacity is not checked here, so callers check it before choosing NewMode.
    ''' </summary>
    Public Sub PsnInfRgst(ByVal file As String, ByRef PI As mdlPsn.PsnInfStrct, _
                          ByVal PsnMode As Short)
        Dim i As Short
        Dim Msg() As Object
        Dim PsnFrm As frmPsn
        Dim j As Short
        Dim Name As String
        Dim NewName As String
        Dim Pw As String
        Dim NewPw As String
        Dim Mode1 As String

        Name = ""
        Pw = ""
        NewName = ""
        NewPw = ""
        ' Indexes 1 to 3 match the error codes the input loop puts in i; index 0 is not used.
        ReDim Msg(3)
        Msg(1) = "名称を入れてください。(スペースは不可)"
        Msg(2) = "同じ名称がすでに登録されています。"
        Msg(3) = "パスワードが異常です。再設定してください。"

        PsnFrm = New frmPsn

        ' フォーム初期化
        With PsnFrm
            .SetPsnForm(0, -1)
            If PsnMode = NowMode Then
                ' PsnNm must be at least 1 here, since it is used as PsnNm - 1.
                Name = RtrimNull(PI.PsnName(PI.PsnNm - 1))
                Pw = RtrimNull(PI.PsnPw(PI.PsnNm - 1))
                If Name = "" Then
                    Mode1 = "現在の" & PsnNameDsp & "の登録"
                Else
                    Mode1 = "現在の" & PsnNameDsp & "の訂正"
                End If
            Else
                Name = ""
                Pw = ""
                Mode1 = "新規" & PsnNameDsp & "の登録"
            End If
            .txtPsnName.Text = Name
            .txtPW.Text = Pw
            .Text = Mode1
            .Icon = MainIcon
            ' The dialog repeats until the input passes all checks; PsnWorkNm is reset to cancel
            ' before each showing, so closing the form leaves the loop and nothing is saved.
            Do
                Application.DoEvents()
                PsnWorkNm = PsnCnclNm
                .ShowDialog()
                If PsnWorkNm = PsnCnclNm Then
                    Exit Do
                End If
                NewName = RTrim(.txtPsnName.Text)
                NewPw = RTrim(.txtPW.Text)
                i = 0
                If NewName = "" Then
                    i = 1
                Else
                    ' The duplicate search is skipped when the name is unchanged, so editing only
                    ' the password does not match the user's own entry; changing to a name held by
                    ' another slot sets error 2.
                    If NewName <> Name Then
                        For j = 1 To PI.PsnQ
                            If RtrimNull(PI.PsnName(j - 1)) = NewName Then
                                i = 2
                                Exit For
                            End If
                        Next
                    End If
                    If i = 0 Then
                        ' An empty or unchanged password needs no check; otherwise the new
                        ' password goes to PsWdIn2X with PwErTimes, and a nonzero result is error
                        ' 3.
                        If Not (NewPw = "" Or NewPw = Pw) Then
                            If frmMSG.PsWdIn2X(NewPw, PwErTimes) <> 0 Then
                                i = 3
                            End If
                        End If
                    End If
                End If
                If i <> 0 Then
                    Call frmMSG.MsgOK(Msg(i), Mode1, frmMSG, 0, 0)
                End If
            Loop While i <> 0

            ' Only PsnRegNm commits. For an append PsnQ is raised first and then used as the
            ' 1-based slot, e.g. PsnQ 2 becomes 3 and the data lands in index 2.
            Select Case PsnWorkNm
                Case PsnRegNm
                    If PsnMode = NowMode Then
                        PI.PsnName(PI.PsnNm - 1) = NewName
                        PI.PsnPw(PI.PsnNm - 1) = NewPw
                    Else
                        PI.PsnQ = PI.PsnQ + 1
                        PI.PsnName(PI.PsnQ - 1) = NewName
                        PI.PsnPw(PI.PsnQ - 1) = NewPw
                    End If
                    Call PsnInfWrite(file, PI)
            End Select

            ' 終了処理
            .Close()
        End With
        PsnFrm = Nothing

    End Sub

    ''' <summary>
    ''' Returns the 1-based number of the chosen user, or a negative value on cancel or a failed
    ''' password; adding or deleting a user rebuilds the list and shows it again.
    ''' </summary>
    Public Function PsnInfSlct(ByVal file As String, ByRef PI As mdlPsn.PsnInfStrct) As Short
        Dim EndFlag As Boolean
        Dim ReturnNm As Short
        Dim DelRtn As Short
        Dim RtnWk As Boolean
        Dim PsnFrm As New frmPsn
        Dim i As Short
        Dim Wd As String

        EndFlag = False
        ' ユーザー数が１つの時は、パスワードチェックする
        If PI.PsnQ < 2 Then
            RtnWk = False
            Wd = RtrimNull(PI.PsnPw(0))
            If Wd <> "" Then
                If frmMSG.PsWdIn2X(Wd, PwErTimes) <> 0 Then
                    Return -1 '<0 : cancel
                End If
            End If
            PI.PsnNm = 1
            Return 1
        End If

        Beep()
        Dim Nmi As Short
        Dim Msg2 As String
        With PsnFrm
            ' The outer loop rebuilds and repositions the list on each pass, so additions and
            ' deletions appear; the inner loop reshows the dialog after a failed password.
            Do
                ' フォーム初期化
                .SetPsnForm(1, -1)

                .lstPsnName.Items.Clear()
                For i = 0 To PI.PsnQ - 1
                    .lstPsnName.Items.Add(RtrimNull(PI.PsnName(i)))
                Next
                ' Preselects the current user, so PsnNm must be a valid 1-based number.
                .lstPsnName.SelectedIndex = PI.PsnNm - 1
                .Text = "ひとりで家計簿v"

                ' While the splash is visible the form is placed below centre, e.g. screen height
                ' 1080 and form height 400 give (1080 - 400) \ 2 + 400 / 5 * 2 = 340 + 160 = 500.
                If frmSplash.Visible Then
                    '' スプラッシュ画面が消されていないとき
                    PsnFrm.Left = (Screen.PrimaryScreen.Bounds.Width - PsnFrm.Width) \ 2
                    PsnFrm.Top = (Screen.PrimaryScreen.Bounds.Height - PsnFrm.Height) \ 2 _
                                + PsnFrm.Height / 5 * 2
                Else
                    Call CenterForm(PsnFrm)
                End If

                Application.DoEvents()
                Do
                    PsnWorkNm = PsnCnclNm
                    .lstPsnName.Focus()
                    .ShowDialog()
                    Select Case PsnWorkNm
                        Case PsnCnclNm
                            ReturnNm = PsnCnclNm
                            EndFlag = True
                            GoTo RtnPsnInfSlct
                        Case PsnOkNm
                            Nmi = CShort(.lstPsnName.SelectedIndex + 1)
                            Wd = RtrimNull(PI.PsnPw(Nmi - 1))
                            RtnWk = False
                            If Wd <> "" Then
                                If frmMSG.PsWdIn2X(Wd, PwErTimes) <> 0 Then
                                    RtnWk = True
                                End If
                            End If
                            ' After a passed check the file is rewritten only when the current
                            ' user actually changed.
                            If Not RtnWk Then
                                If PI.PsnNm <> Nmi Then
                                    PI.PsnNm = Nmi
                                    Call PsnInfWrite(file, PI)
                                End If
                                ReturnNm = Nmi
                                EndFlag = True
                                GoTo RtnPsnInfSlct
                            End If
                        ' After a registration control jumps to the end of the outer loop, which
                        ' rebuilds the list with the new user instead of returning.
                        Case PsnAddNm
                            .Hide()
                            If PsnInf.PsnQ >= MaxPsnQ Then
                                Msg2 = PsnNameDsp & "はこれ以上登録できません。" & vbCrLf & _
                                "（ 登録最大数＝" & StrConv(Format(MaxPsnQ, ""), VbStrConv.Wide, 0) & " ）"
                                MsgBox(Msg2, MsgBoxStyle.Critical)
                            Else
                                Call PsnInfRgst(file, PI, NewMode)
                                GoTo RtnPsnInfSlct
                            End If
                        ' A number outside 1 to PsnQ ends the pass without deleting. After a
                        ' successful delete the table is saved, and if one user remains, selection
                        ' ends with user 1 without another password prompt.
                        Case PsnDelNm
                            Nmi = CShort(.lstPsnName.SelectedIndex + 1)
                            .Hide()
                            If Nmi < 1 Or Nmi > PI.PsnQ Then
                                GoTo RtnPsnInfSlct
                            End If
                            DelRtn = PsnInfDelete(Nmi, PI)
                            If DelRtn <> 0 Then
                                GoTo RtnPsnInfSlct
                            Else
                                Call PsnInfWrite(file, PI)
                                If PI.PsnQ < 2 Then
                                    PI.PsnNm = 1
                                    ReturnNm = 1
                                    EndFlag = True
                                    GoTo RtnPsnInfSlct
                                End If
                                GoTo RtnPsnInfSlct
                            End If
                    End Select

                Loop
RtnPsnInfSlct:
            Loop While Not EndFlag
        End With

        ' 終了処理
        PsnFrm.Close()
        PsnFrm = Nothing
        Return ReturnNm
    End Function

    ''' <summary>
    ''' Returns 0 on success and -1 on cancel or failure. Password, yes/no confirmation and a second
    ''' dialog must all pass before any folder is touched.
    ''' </summary>
    Private Function PsnInfDelete(ByVal DelNm As Short, ByRef PI As mdlPsn.PsnInfStrct) As Integer
        Dim DelName As String
        Dim SrcDirName As String
        Dim DstDirName As String
        Dim Msg1 As String
        Dim i As Integer
        Dim ErFlag As Boolean
        Dim DelFrm As New frmPsn
        Dim j As Integer

        DelName = "「" & RtrimNull(PI.PsnName(DelNm - 1)) & "」"
        Dim Wd As String
        Wd = RtrimNull(PI.PsnPw(DelNm - 1))
        If Wd <> "" Then
            If frmMSG.PsWdIn2X(Wd, PwErTimes) <> 0 Then
                Return -1 ' < 0 : cancel
            End If
        End If
        Msg1 = PsnNameDsp & DelName & "を削除すると、" & vbCrLf & DelName & _
                "で登録した、すべての入出金データも削除され、" & vbCrLf & _
                "再び回復することはできなくなります。　よろしいですか？"
        ' A nonzero MsgYesNo result is handled as the cancel answer.
        i = frmMSG.MsgYesNo(Msg1, PsnNameDsp & "の削除", frmMSG, 0, 0, 0)
        If i <> 0 Then
            Return -1 ' i <> 0 : cancel
        End If
        With DelFrm
            .SetPsnForm(2, -1)
            .Text = DelName & "の削除"
            Call CenterForm(DelFrm)
            Application.DoEvents()
            ' Preset to 0 so only the value PsnDelStartNm (10) set by the dialog lets deletion
            ' start.
            PsnWorkNm = 0
            Call .ShowDialog()
            .Hide()
        End With
        If PsnWorkNm <> PsnDelStartNm Then
            Return -1 ' <> 10 : cancel
        End If

        ErFlag = False
        On Error GoTo ErrDelete
        ' The backup folder is emptied and recreated, then the deleted user's folder is copied
        ' into it before anything is shifted.
        i = DataFldrClear(BkUpDelPath)
        If i <> 0 Then
            ErFlag = True
            GoTo ExitDelete
        End If
        SrcDirName = BaseLib205.LinkPathFile(RootDataPath, GetDataPath(DelNm))
        i = CopySub("*.*", SrcDirName, BkUpDelPath, 1, "")
        If i <> 0 Then
            ErFlag = True
            GoTo ExitDelete
        End If

        ' Each later user moves down one number, e.g. PsnQ 4 and DelNm 2 run j = 2 and 3: slot 2
        ' takes slot 3's name, password and folder, then slot 3 takes slot 4's. Each target folder
        ' is cleared before the copy.
        For j = DelNm To PI.PsnQ - 1
            PI.PsnName(j - 1) = PI.PsnName(j - 1 + 1)
            PI.PsnPw(j - 1) = PI.PsnPw(j - 1 + 1)
            SrcDirName = BaseLib205.LinkPathFile(RootDataPath, GetDataPath(CShort(j)))
            DstDirName = BaseLib205.LinkPathFile(RootDataPath, GetDataPath(CShort(j + 1)))
            i = DataFldrClear(SrcDirName)
            If i <> 0 Then
                ErFlag = True
                GoTo ExitDelete
            End If
            i = CopySub("*.*", DstDirName, SrcDirName, 1, "")
            If i <> 0 Then
                ErFlag = True
                GoTo ExitDelete
            End If
        Next

        ' The now-duplicate last slot is blanked and its folder removed entirely, since AllFlag 1
        ' skips recreation; then PsnQ drops and PsnNm is clamped, e.g. PsnNm 4 with PsnQ now 3
        ' becomes 3.
        Call ClearPsnInf(PI.PsnQ, PI)
        SrcDirName = BaseLib205.LinkPathFile(RootDataPath, GetDataPath(PI.PsnQ))
        i = DataFldrClear(SrcDirName, 1)
        If i <> 0 Then
            ErFlag = True
            GoTo ExitDelete
        End If
        PI.PsnQ = PI.PsnQ - 1
        If PI.PsnNm > PI.PsnQ Then
            PI.PsnNm = PI.PsnQ
        End If
' Shared exit for success and for helper failures, which have already shown their own message.
ExitDelete:
        DelFrm = Nothing
        If ErFlag Then
            Return -1
        Else
            Return 0
        End If
        Exit Function

        ' データフォルダー削除エラー処理
ErrDelete:
        Msg1 = DelName & "の削除処理に失敗しました。" & vbCrLf & "( " & Err.Description & " )"
        MsgBox(Msg1, MsgBoxStyle.Critical, PsnNameDsp & "の削除")
        DelFrm = Nothing
        Return -1
    End Function

    ' データフォルダを指定した場所だけにコピー
    Private Function DataFldrCopy(ByVal SrcDir As String, ByVal DstDir As String) As Integer
    End Function

    ' データフォルダ－クリア処理　( 0=OK , -1=NG )
    Private Function DataFldrClear(ByVal FldrName As String, Optional ByVal AllFlag As Short = 0) As Short
        Dim Msg As String

        Try
            If Not IO.Directory.Exists(FldrName) Then
                ' 既にフォルダが存在しないとき
                Return 0
            End If
            DeleteDirectoryAll(FldrName)
            If AllFlag <> 0 Then
                Return 0
            End If
            IO.Directory.CreateDirectory(FldrName)
            Return 0
        Catch er As Exception
            Msg = FldrName & "の個別削除処理に失敗しました。" & vbCrLf & "( " & er.Message & " )"
            MsgBox(Msg, MsgBoxStyle.Critical, PsnNameDsp & "の削除")
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Loads record 1 of a random-access file whose record length is Len(PI). A missing file, or
    ''' any read error after its message, falls back to the one-user default.
    ''' </summary>
    Public Sub PsnInfRead(ByVal file As String, ByRef PI As PsnInfStrct)
        Dim ff As Integer

        Try
            Dim fi As System.IO.FileInfo = New System.IO.FileInfo(file)
            If fi.Exists Then
                ff = FreeFile()
                FileOpen(ff, file, OpenMode.Random, , , Len(PI))
                FileGet(ff, PI, 1)
                FileClose(ff)
            Else
                CreatePsnInf(PI)
            End If
        Catch ex As Exception
            FileClose(ff)
            MsgBox("ユーザ名情報読込みに失敗しました。")
            CreatePsnInf(PI)
        End Try
    End Sub

    ''' <summary>
    ''' Overwrites record 1 with the whole structure. Errors are only shown in a message, so the
    ''' caller cannot tell the write failed.
    ''' </summary>
    Public Sub PsnInfWrite(ByVal file As String, ByVal PI As PsnInfStrct)
        Dim ff As Integer

        Try
            ff = FreeFile()
            FileOpen(ff, file, OpenMode.Random, , , Len(PI))
            FilePut(ff, PI, 1)
            FileClose(ff)
        Catch ex As Exception
            FileClose(ff)
            MsgBox("ユーザ名情報書込みに失敗しました。")
        End Try

    End Sub

    ''' <summary>
    ''' Builds the default table: one user who is current, with every slot filled with spaces to the
    ''' fixed widths of the record layout.
    ''' </summary>
    Private Sub CreatePsnInf(ByRef PI As PsnInfStrct)
        Dim i As Integer

        PI.PsnQ = 1
        PI.PsnNm = 1
        ReDim PI.PsnName(MaxPsnQ - 1)
        ReDim PI.PsnPw(MaxPsnQ - 1)
        For i = 1 To MaxPsnQ
            Call ClearPsnInf(i, PI)
        Next
    End Sub

    ''' <summary>
    ''' nm is a 1-based user number; the slot is reset to spaces rather than an empty string so it
    ''' keeps its fixed width.
    ''' </summary>
    Private Sub ClearPsnInf(ByVal nm As Integer, ByRef PI As PsnInfStrct)
        PI.PsnName(nm - 1) = New String(" "c, PsnNameLen)
        PI.PsnPw(nm - 1) = New String(" "c, PsnPwLen)
    End Sub

End Module
