' Manages up to 20 named accounts and moves linked transfer entries between them. The name table
' (count, display-order ids, names indexed by id, last chosen position) is kept as record 1 of a
' random-access file through AccRead, AccWrite and AccRgst, which also deletes the data folders of
' removed accounts. The selection and search helpers turn a display position or a "{name}" shop
' field into an account id, with 0 standing for cash. AccLinkPrcs sorts the pending temp entries
' by account and date into AccLink, and AccLinkWrite replays them month by month into each target
' account's data through AccLinkModify. AccLink is cleared afterwards.
Option Strict Off
Option Explicit On
Module mdlAcc
    '/**********************************************************
    '*      名称：AccRgst
    '*      機能：口座名称登録のリストボックスと対応配列の設定
    '*      引数：In file ; ファイル名
    '*            In/Out AI ; 口座名称情報
    '*      戻値：なし
    '***********************************************************/
    Public Sub AccRgst(ByVal file As String, ByRef AI As AccInfStrct)
        Dim i, Acd, AccCd, NewQ As Short, s As String
        Dim ChangFlag As Short
        With frmAcc
            ' AccIdNm is a shared snapshot of the id order, 21 slots with only 0..19 used. The ids
            ' are read back from it after the dialog, so the list rows and this array must stay
            ' aligned by position.
            AccIdNm = New Short(20) {}
            For i = 1 To 20
                AccIdNm(i - 1) = AI.AccId(i - 1)
            Next
            With .lstAcc
                .Items.clear()
                i = 1
                ' AccId lists ids in display order, and AccName is indexed by id minus 1. With
                ' AccId(0)=3, the first row shows AccName(2).
                Do While i <= AI.AccQ
                    AccCd = AI.AccId(i - 1)
                    s = RtrimNull(AI.AccName(AccCd - 1))
                    .Items.add(s)
                    i = i + 1
                Loop
                ' LastNm is a 1-based display position, so a stored 0 only occurs when AccQ is 0
                ' and the selection is skipped.
                If AI.AccQ > 0 Then
                    .SelectedIndex = AI.LastNm - 1
                End If
            End With
            ' The flags are reset before FormSet and ShowDialog so that ChangFlag afterwards
            ' reflects only this session. Nothing is written unless it ends above 0.
            .ChangFlag = 0
            .NewAddFlag = True
            .FormSet()
            .ShowDialog()
            ChangFlag = .ChangFlag
            NewQ = CShort(.lstAcc.Items.Count)
            If ChangFlag > 0 Then
                AI.AccQ = NewQ
                ' With no rows left, every folder in the snapshot is deleted and the table is
                ' rebuilt as empty with identity ids.
                If AI.AccQ = 0 Then
                    '全て削除した場合
                    For i = 1 To 20
                        Call DelAccFldr(AccIdNm(i - 1))
                    Next
                    Call CreateAccInf(AI)
                Else
                    ' LastNm is passed through IsMin with the new count and then raised to at
                    ' least 1, so it stays a valid row number.
                    AI.LastNm = IsMin(AI.LastNm, AI.AccQ)
                    If AI.LastNm < 1 Then AI.LastNm = 1
                    i = 1
                    ' The first AccQ slots take their ids from the snapshot and their names from
                    ' the list rows, trimmed on the right.
                    Do While i <= AI.AccQ
                        Acd = AccIdNm(i - 1)
                        AI.AccId(i - 1) = Acd
                        AI.AccName(Acd - 1) = RTrim(CType(.lstAcc.Items(i - 1), String))
                        i = i + 1
                    Loop
                    ' Slots after the new count keep their ids but get blank 24-character names,
                    ' and their folders are removed. With 5 accounts reduced to 3, slots 4 and 5
                    ' are cleared.
                    i = AI.AccQ + 1
                    Do While i <= 20
                        Acd = AccIdNm(i - 1)
                        AI.AccId(i - 1) = Acd
                        AI.AccName(Acd - 1) = Space(24)
                        Call DelAccFldr(Acd)
                        i = i + 1
                    Loop
                End If
                ' The file is rewritten only on the changed path. A failure shows a message inside
                ' AccWrite but does not reach the caller.
                Call AccWrite(file, AI)
            End If
            .Close()
        End With
    End Sub

    '/**********************************************************
    '*      名称：DelAccFldr
    '*      機能：口座名称に対するデータフォルダの消去
    '*      引数：In nm ; 口座名称番号(1 ～ AccId(a - 1)
    '*      戻値：0=正常終了
    '*           -1=異常終了
    '***********************************************************/
    Private Function DelAccFldr(ByVal nm As Short) As Short
        Dim FN As String

        ' The folder is DataPath plus "Acc" and the formatted id, with a trailing separator.
        ' AllFlag 1 means delete without recreating.
        FN = DataPath & "Acc" & Format(nm, "") & "\"
        DelAccFldr = DataFldrClearAcc(FN, 1)

    End Function

    '/**********************************************************
    '*      名称：DataFldrClearAcc
    '*      機能：データフォルダの消去とフォルダの再作成
    '*      引数：In FldrName ; フォルダフルパス名
    '*            In AllFlag ; 0=消去後にフォルダ再作成
    '*                       : 1=消去のみ
    '*      戻値：0=正常終了
    '*           -1=異常終了
    '***********************************************************/
    Private Function DataFldrClearAcc(ByVal FldrName As String, ByVal AllFlag As Short) As Short
        Try
            '一旦データフォルダを消去してから
            If System.IO.Directory.Exists(FldrName) = False Then Return 0
            Call DeleteDirectoryAll(FldrName)
            '必要に応じてデータフォルダを再作成する。
            If AllFlag = 0 Then
                System.IO.Directory.CreateDirectory(FldrName)
            End If
            Return 0
        Catch ex As Exception
            Dim s As String = FldrName & "の削除処理に失敗しました。" & vbCrLf & "( " & ex.Message & " )"
            MsgBox(s, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "口座名の削除")
            Return -1
        End Try
    End Function

    '/**********************************************************
    '*      名称：AccNameSel
    '*      機能：リストボックスの選択および口座Noの抽出
    '*      引数：In/Out AI ; 口座連動名称情報
    '*      戻値：-1        ; 選択なし(No Selection)
    '*            0         ; 現金   (No Selection)
    '*            1 以上    ; 登録大コード
    '***********************************************************/
    Public Function AccNameSel(ByRef AI As AccInfStrct) As Short
        Dim i, Acnm, Acd, s As Short
        Dim retv As String
        Dim EnaMsg(), msg As String
        Dim ctr As Short

        With AI
            ' With no accounts the user is told to register one, and -1 is returned.
            If .AccQ < 1 Then
                retv = "口座名を登録してください。"
                frmMSG.MsgOK(retv, "口座名選択", frmMSG, 0, 0)
                Return -1
            End If
            ' With one account no menu is shown. From cash the only target is that account (and
            ' LastNm becomes 1). From the account itself the only target is cash (0).
            If .AccQ = 1 Then
                If AccNm = 0 Then
                    .LastNm = 1
                    Return .AccId(0)
                End If
                Return 0
            End If
            'リストボックスを作成する
            ctr = .AccQ + 1
            ReDim EnaMsg(ctr - 1)
            EnaMsg(0) = "現金"
            For i = 1 To ctr - 1
                Acd = .AccId(i - 1)
                EnaMsg(i) = RtrimNull(.AccName(Acd - 1))
            Next
            ' The preselected row is LastNm+1 when the current account is cash, otherwise 1.
            If AccNm = 0 Then
                Acd = .LastNm + 1
            Else
                Acd = 1
            End If
            msg = "口座名を選択してください。"
        End With
        s = frmSelect.SubMenu(msg, Acd, ctr, EnaMsg, DataGridViewContentAlignment.MiddleCenter)
        If s < 0 Then Return -1
        ' SubMenu's result is treated as 1-based here, so s-1 is the display position, with 0
        ' meaning cash. For s=3, LastNm becomes 2 and AccId(1) is returned.
        Acnm = s - 1
        With AI
            If Acnm <> 0 Then
                .LastNm = Acnm
                Acnm = .AccId(Acnm - 1)
            End If
        End With
        Return Acnm

    End Function
    ''' <summary>
    ''' A variant that takes AI by value and never updates LastNm. With no accounts it returns 0
    ''' (cash) without showing a menu.
    ''' </summary>
    Public Function AccNameSel2(ByVal AI As AccInfStrct, ByVal msg As String) As Short
        Dim s As Short
        With AI
            If .AccQ < 1 Then Return 0
            Dim ctr As Short = .AccQ + 1
            Dim EnaMsg() As String = New String(ctr - 1) {}
            EnaMsg(0) = "現金"
            For i As Short = 1 To ctr - 1
                Dim Acd As Short = .AccId(i - 1)
                EnaMsg(i) = RtrimNull(.AccName(Acd - 1))
            Next
            Dim Sel As Short = 1
            s = frmSelect.SubMenu(msg, Sel, ctr, EnaMsg, DataGridViewContentAlignment.MiddleCenter)
            If s < 0 Then Return -1
            ' Row 1 is cash. Any other row s maps to AccId(s-2).
            If s = 1 Then Return 0
            Sel = s - 1
            Return .AccId(Sel - 1)
        End With
    End Function

    '/**********************************************************
    '*      名称：AccNameSrch
    '*      機能：口座連動名称の検索
    '*      引数：In AccName ; 検索したい口座名
    '*            In AI ; 口座連動名称情報
    '*      戻値：0        ; 現金
    '*            1 以上   ; 登録Code
    '*            -1        ; 検索失敗(見つからず)
    '***********************************************************/
    Public Function AccNameSrch(ByVal AccName As String, ByVal AI As AccInfStrct) As Short
        Dim i, ctr, nm As Short
        With AI
            ctr = .AccQ
            ' The empty-table check comes before the cash check, so "現金" also returns -1 when no
            ' account is registered.
            If ctr < 1 Then Return (-1)
            Dim s As String = RTrim(AccName)
            If s = "現金" Then Return 0
            ' The search runs in display order, so with duplicate names the earliest listed
            ' account's id wins.
            For i = 1 To ctr
                nm = .AccId(i - 1)
                If RtrimNull(.AccName(nm - 1)) = s Then
                    nm = .AccId(i - 1)
                    Exit For
                End If
            Next
            ' The loop runs past ctr only when no name matched.
            If i > ctr Then Return -1
        End With
        Return nm
    End Function

    '/**********************************************************
    '*      名称：GetAccDspNm
    '*      機能：表示順番号の抽出
    '*      引数：In AI ; 口座連動名称情報
    '*            In RegNm ; 登録順番号
    '*      戻値：表示順番号
    '*         : -1 属する口座が見つからず
    '***********************************************************/
    Public Function GetAccDspNm(ByVal AI As AccInfStrct, ByVal RegNm As Short) As Short
        ' Id 0 (cash) maps to position 0. Any other id gets its 1-based display position, or -1 if
        ' it is not in the first AccQ slots.
        If RegNm = 0 Then Return 0
        Dim i As Short
        For i = 1 To AI.AccQ
            If RegNm = AI.AccId(i - 1) Then Exit For
        Next
        If i > AI.AccQ Then Return -1
        Return i
    End Function

    '/**********************************************************
    '*      名称：AccRead
    '*      機能：AccInf】のファイルを読込む
    '*      引数：In file ; ファイル名
    '*            Out AI ; 口座連動名称情報
    '*      戻値：なし
    '*      読込みに失敗した時は口座名件数 = 0 として
    '*      AI情報を返す。
    '***********************************************************/
    Public Sub AccRead(ByVal file As String, ByRef AI As AccInfStrct)
        Dim fno As Integer
        Try
            Dim F As New System.IO.FileInfo(file)
            If F.Exists = True Then
                fno = FreeFile()
                ' The whole structure is one fixed-length record sized by Len(AI) and read as
                ' record 1, so file and structure layout must match.
                FileOpen(fno, file, OpenMode.Random, , , Len(AI))
                FileGet(fno, AI, 1)
                FileClose(fno)
            Else
                Call CreateAccInf(AI)
            End If
            Exit Sub
        Catch ex As Exception
            ' On any read failure the file is closed and AI is reset to an empty table, so callers
            ' always get a usable structure.
            FileClose(fno)
            MsgBox("口座名情報読込みに失敗しました。")
            Call CreateAccInf(AI)
        End Try

    End Sub

    '/**********************************************************
    '*      名称：AccWrite
    '*      機能：口座名情報の書込み
    '*      引数：口座名情報を書込むファイル名
    '*            口座名情報
    '*      戻値：なし
    '***********************************************************/
    Public Sub AccWrite(ByVal file As String, ByVal AI As AccInfStrct)
        Dim fno As Integer
        Try

            fno = FreeFile()
            FileOpen(fno, file, OpenMode.Random, , , Len(AI))
            ' Overwrites record 1 with the whole structure, the same layout AccRead expects.
            FilePut(fno, AI, 1)
            FileClose(fno)
            Exit Sub
        Catch ex As Exception
            FileClose(fno)
            MsgBox("口座名情報書込みに失敗しました。")
        End Try

    End Sub

    '/**********************************************************
    '*      名称：CreateAccInf
    '*      機能：口座名情報の初期化
    '*      引数：Out AI ; 口座名情報
    '*      戻値：なし
    '***********************************************************/
    Private Sub CreateAccInf(ByRef AI As AccInfStrct)
        Dim i As Short
        ' An empty table has AccQ, AccNm and LastNm at 0, blank 24-character names, and
        ' AccId(i-1)=i, so each slot starts with its own id.
        AI.AccQ = 0
        AI.AccNm = 0
        AI.LastNm = 0
        For i = 1 To 20
            AI.AccName(i - 1) = Space(24)
            AI.AccId(i - 1) = i
        Next
    End Sub

    '/**********************************************************
    '*      名称：ClearLinkData
    '*      機能：口座連動データのクリア
    '***********************************************************/
    Public Sub ClearLinkData()
        Dim i As Short
        With AccLink
            'Temporary
            .TempQ = 0
            ReDim .TempFlag(0)
            ReDim .TempDataOld(0)
            ReDim .TempDataNew(0)
            'LinkData
            ReDim .LinkQ(20)
            For i = 0 To 20
                .LinkQ(i) = 0
            Next
            ReDim .LinkDate(20, 0)
            ReDim .LinkFlag(20, 0)
            ReDim .LinkDataOld(20, 0)
            ReDim .LinkDataNew(20, 0)
        End With
    End Sub

    '/**********************************************************
    '*      名称：AccLinkPrcs
    '*      機能：口座連動データの処理
    '*      引数：In/Out HHA ; 入出金データ
    '***********************************************************/
    Public Function AccLinkPrcs(ByVal IoDtQ As Integer, ByRef HHA() As HhaStrct) As Short
        Dim i, j, pos, ToRtn, LinkQDim As Short

        ' With no pending temp entries nothing is touched, not even the HHA link flags.
        If AccLink.TempQ < 1 Then Return 0
        Dim RtnCd As Short = 0
        Dim LinkCnt As Short = 0
        LinkQDim = 0
        For i = 1 To AccLink.TempQ
            Dim flag As Short = AccLink.TempFlag(i - 1)
            Dim NoProcess As Boolean = False
            ' Flag 1 uses only the new data, flag 3 only the old, and flag 2 both. An entry is
            ' skipped when a side it needs has zero in and out amounts.
            If flag < 1 Then
                NoProcess = True
            ElseIf flag < 3 And AccLink.TempDataNew(i - 1).InMoney = 0 And AccLink.TempDataNew(i - 1).OutMoney = 0 Then
                NoProcess = True
            ElseIf flag > 1 And AccLink.TempDataOld(i - 1).InMoney = 0 And AccLink.TempDataOld(i - 1).OutMoney = 0 Then
                NoProcess = True
            End If
            If NoProcess <> True Then
                Dim AccName As String
                ' The target account comes from the braces-wrapped shop field of whichever side
                ' the flag uses.
                If flag = 1 Then
                    AccName = GetAccName(AccLink.TempDataNew(i - 1).ShopName)
                Else
                    AccName = GetAccName(AccLink.TempDataOld(i - 1).ShopName)
                End If
                Dim AccNmPntr As Short = AccNameSrch(AccName, AccInf)
                ' An unknown name, or a link back to the current account, marks the run as failed.
                ' Other entries are still processed.
                If AccNmPntr < 0 Or AccNmPntr = AccNm Then
                    RtnCd = -1
                    Continue For
                End If
                LinkCnt += 1
                Dim LinkQ As Short = AccLink.LinkQ(AccNmPntr)
                Dim ldte As Integer
                If flag = 1 Then
                    With AccLink.TempDataNew(i - 1)
                        ' Dates pack as year*10000+month*100+day, with year counted from 2000 (two
                        ' digits). Year 5, month 3, day 9 gives 50309.
                        ldte = .year * 10000 + .Month * 100 + .day
                    End With
                Else
                    With AccLink.TempDataOld(i - 1)
                        ldte = .year * 10000 + .Month * 100 + .day
                    End With
                End If
                If LinkQ = 0 Then
                    pos = 1
                Else
                    ' The new entry goes before the first stored entry with a later date, so equal
                    ' dates keep arrival order. If none is later, j ends at LinkQ+1 and the entry
                    ' is appended.
                    For j = 1 To LinkQ
                        If ldte < AccLink.LinkDate(AccNmPntr, j - 1) Then Exit For
                    Next
                    pos = j
                End If
                LinkQ += 1
                AccLink.LinkQ(AccNmPntr) = LinkQ
                ' ReDim Preserve can only grow the last dimension. That is why the account index
                ' is first, and why every account's row is widened to the longest list.
                If LinkQDim < LinkQ Then
                    LinkQDim = LinkQ
                    ReDim Preserve AccLink.LinkDate(20, LinkQDim - 1)
                    ReDim Preserve AccLink.LinkFlag(20, LinkQDim - 1)
                    ReDim Preserve AccLink.LinkDataOld(20, LinkQDim - 1)
                    ReDim Preserve AccLink.LinkDataNew(20, LinkQDim - 1)
                End If
                ' Entries from pos onward shift right by one to open the slot, keeping each
                ' account's list in ascending date order.
                For j = LinkQ To pos + 1 Step -1
                    AccLink.LinkDate(AccNmPntr, j - 1) = AccLink.LinkDate(AccNmPntr, j - 2)
                    AccLink.LinkFlag(AccNmPntr, j - 1) = AccLink.LinkFlag(AccNmPntr, j - 2)
                    AccLink.LinkDataOld(AccNmPntr, j - 1) = AccLink.LinkDataOld(AccNmPntr, j - 2)
                    AccLink.LinkDataNew(AccNmPntr, j - 1) = AccLink.LinkDataNew(AccNmPntr, j - 2)
                Next
                AccLink.LinkDate(AccNmPntr, pos - 1) = ldte
                AccLink.LinkFlag(AccNmPntr, pos - 1) = flag
                AccLink.LinkDataOld(AccNmPntr, pos - 1) = AccLink.TempDataOld(i - 1)
                AccLink.LinkDataNew(AccNmPntr, pos - 1) = AccLink.TempDataNew(i - 1)
            End If
        Next
        ' Files are rewritten only when at least one entry was queued. A write failure is merged
        ' into the same -1 result.
        If LinkCnt > 0 Then
            ToRtn = AccLinkWrite()
            If ToRtn <> 0 Then RtnCd = -1
        End If
        '書換え失敗時...入出金データのどこに登録されているか確認可能
        If RtnCd <> 0 Then
            MsgBox("口座連動書換え処理に失敗しました" & vbCrLf & _
                     "入出金データの該当する部分を確認してください。", _
                     MsgBoxStyle.OkOnly, "口座連動書換え")
        End If
        ' The pending data and every row's link marker are cleared whether or not the rewrite
        ' succeeded, so a failed link is not retried.
        Call ClearLinkData()
        For i = 1 To IoDtQ
            frmMain.AccLinkClear(i)
            'データから登録している口座名前を消す
            HHA(i - 1).AccLink = 0
        Next
        Return (RtnCd)

    End Function

    '/**********************************************************
    '*      名称：AccLinkWrite
    '*      機能：口座データの編集、仮残編集など
    '*      戻値：0=正常終了
    '*           -1=異常終了
    '***********************************************************/
    Private Function AccLinkWrite() As Short
        Dim AccPos, AccSts As Short
        Dim HHA() As HhaStrct
        Dim StHI As HhaInfStrct

        Dim HLstQ As Short
        Dim RtnErr As Boolean
        Dim i, k As Short
        Dim ToDtPos As Short

        Dim ldte As Integer
        Dim ym As Short
        Dim ToRtn As Short

        RtnErr = False

        HLstQ = AccInf.AccQ
        'AccInfの今回選択口座名数は0<= <=20
        'AccId()の数はiを使うのではないので AccInfからのINDEXにする
        For i = 0 To HLstQ
            '0 ならば 現金：　0以上ならばAccIdを使用
            If i = 0 Then
                AccPos = 0
            Else
                ' The loop covers cash (i=0) and then each registered account by id in display
                ' order.
                AccPos = AccInf.AccId(i - 1)
            End If
            If AccLink.LinkQ(AccPos) > 0 Then
                ' Per-account file state is taken from AccLink and stored back only after a
                ' successful write.
                StHI = AccLink.HhaInf(AccPos)
                '前回読込みデータPOINTをクリアする
                ToDtPos = 0
                ' The entries are date-sorted, so the first one picks the starting month and later
                ' ones only move forward.
                For k = 1 To AccLink.LinkQ(AccPos)
                    If StHI.AllDataQ < 1 Then
                        RtnErr = True
                        Exit For
                    End If
                    ldte = AccLink.LinkDate(AccPos, k - 1)
                    ' Dropping the day gives a year-month value. For 50309 this is 503, compared
                    ' against (FstYear-2000)*100+FstMonth.
                    ym = AccLink.LinkDate(AccPos, k - 1) \ 100
                    If k = 1 Then
                        '入出金データは年月順にソートされる必要
                        If ym < (StHI.FstYear - 2000) * 100 + StHI.FstMonth Then
                            '前回に編集してる年月日は確認なし　間違いの可能性
                            RtnErr = True
                            Exit For
                        End If
                        ' A month after the account's last stored month sets NowYear and NowMonth
                        ' to 0 before reading. Otherwise 503 becomes year 2005, month 3.
                        If ym > (StHI.LstYear - 2000) * 100 + StHI.LstMonth Then
                            StHI.NowYear = 0
                            StHI.NowMonth = 0
                        Else
                            StHI.NowYear = ym \ 100 + 2000
                            StHI.NowMonth = ym Mod 100
                        End If
                        StHI.NowMonthQ = FstNowMonthQ
                        ToRtn = HhaRead(StHI, AccSts, HHA, 1)
                        If ToRtn <> 0 Then
                            RtnErr = True
                            Exit For
                        End If
                        ToDtPos = GetDataPos(StHI)
                    Else
                        If Math.Abs(ToDtPos) < 2 Then
                            ' When a later entry falls in a month after the last loaded record,
                            ' the loaded month is written out and that entry's month is read in.
                            If ldte \ 100 > (HHA(AccSts - 1).year - 2000) * 100 + HHA(AccSts - 1).Month Then
                                ToRtn = HhaWrite(StHI, AccSts, HHA)
                                If ToRtn <> 0 Then RtnErr = True
                                StHI.NowYear = ldte \ 10000 + 2000
                                StHI.NowMonth = (ldte \ 100) Mod 100
                                StHI.NowMonthQ = FstNowMonthQ
                                ToRtn = HhaRead(StHI, AccSts, HHA, 1)
                                If ToRtn <> 0 Then
                                    RtnErr = True
                                    Exit For
                                End If
                                ToDtPos = GetDataPos(StHI)
                            End If
                        End If
                    End If
                    ' An insertion needs one more slot. ReDim to upper bound AccSts gives AccSts+1
                    ' elements.
                    If AccLink.LinkFlag(AccPos, k - 1) = 1 Then
                        ReDim Preserve HHA(AccSts)
                    End If
                    ' AccSts is passed by reference, so the record count is kept current for the
                    ' next entry and for HhaWrite.
                    ToRtn = AccLinkModify(AccSts, HHA, AccLink.LinkDate(AccPos, k - 1), _
                                          AccLink.LinkFlag(AccPos, k - 1), _
                                          AccLink.LinkDataOld(AccPos, k - 1), _
                                          AccLink.LinkDataNew(AccPos, k - 1))
                    If ToRtn <> 0 Then
                        RtnErr = True
                        Exit For
                    End If
                Next
                ' The loaded month is written, and the state stored, only when GetDataPos gave a
                ' nonzero position and the last modify succeeded.
                If ToDtPos <> 0 Then
                    If ToRtn = 0 Then
                        ToRtn = HhaWrite(StHI, AccSts, HHA)
                        If ToRtn <> 0 Then RtnErr = True
                        AccLink.HhaInf(AccPos) = StHI
                    End If
                End If
            End If
        Next
        If RtnErr Then Return -1
        Return 0
    End Function

    '/**********************************************************
    '*      名称：AccLinkModify
    '*      機能：口座連動付替処理
    '*      引数：In/Out DataQ ; 今回の入出金データ件数
    '*            In AccHHA() ; 口座]の入出金データ
    '*               Ldate      ; ]データの年月日
    '*               flag       ; 区分 1=入 2=入->出 3=出
    '*               OldData    ; 旧データ
    '*               NewData    ; 新データ
    '*      戻値：0    = 正常終了
    '*            0以外 = 異常終了
    '***********************************************************/
    Private Function AccLinkModify(ByRef DataQ As Short, ByRef AccHHA() As HhaStrct, ByVal Ldate As Integer, _
                      ByVal flag As Short, ByVal OldData As AccTempStrct, ByVal NewData As AccTempStrct) As Short
        Dim i, pos As Short
        Dim ldte, Blnc As Integer
        pos = 0

        'データ位置を求める
        For i = 1 To DataQ
            ' Record dates use the same packed form as Ldate, with 2000 subtracted from the stored
            ' four-digit year.
            With AccHHA(i - 1)
                ldte = (.year - 2000) * 10000 + .Month * 100 + .day
                If Ldate = ldte Then            '等しいとき
                    If flag > 1 Then        '入付替と出付替
                        If RtrimNull(.BrkDn) = RtrimNull(OldData.BrkDn) Then        '内容も等しいとき
                            If AccNameSrch(GetAccName(.ShopName), AccInf) = AccNm Then  '口座名が等しい
                                ' A record for flag 2 or 3 matches only if it has the same date
                                ' and breakdown, shows the current account as its counterpart, and
                                ' has its in and out amounts swapped against the old data.
                                If (.InMoney = OldData.OutMoney) And (.OutMoney = OldData.InMoney) Then
                                    pos = i
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                ElseIf Ldate < ldte Then    '小さいとき
                    ' Passing the date looks for the first later record. For an insertion that is
                    ' the slot. For flags 2 and 3 it means no match exists.
                    If flag = 1 Then    '入金追加の時のみ
                        pos = i
                        Exit For
                    Else
                        Exit For
                    End If
                End If
            End With
        Next
        ' An insertion with no later record appends after the last one.
        If flag = 1 And i > DataQ Then pos = DataQ + 1
        '該当するデータが見つからない時...データの付け違い(or 不足)
        If pos = 0 Then
            Return -1
        End If
        '残金残高を求める
        If pos > 1 Then
            Blnc = AccHHA(pos - 1 - 1).Blnc
        Else
            With AccHHA(pos - 1)
                Blnc = .Blnc - .InMoney + .OutMoney
            End With
        End If
        Select Case flag
            Case 1, 2
                ' Flag 1 shifts records up one to make room. Flag 2 overwrites the matched record
                ' in place.
                If flag = 1 Then
                    DataQ = DataQ + 1
                    For i = DataQ To pos + 1 Step -1
                        AccHHA(i - 1) = AccHHA(i - 1 - 1)
                    Next
                End If
                With AccHHA(pos - 1)
                    .year = NewData.year + 2000
                    .Month = NewData.Month
                    .day = NewData.day
                    .BrkDn = NewData.BrkDn
                    ' The counterpart is written as "{現金}" or "{name of the current account}", so
                    ' GetAccName and AccNameSrch can find it later.
                    If AccNm = 0 Then
                        '現金を登録する
                        .ShopName = GetAccDspName("現金")
                    Else
                        .ShopName = GetAccDspName(AccInf.AccName(AccNm - 1))
                    End If
                    '入出金が入替わる
                    .InMoney = NewData.OutMoney
                    ' In and out are swapped because money leaving the current account arrives in
                    ' the target, and the other way round.
                    .OutMoney = NewData.InMoney
                    If .InMoney = 0 Then
                        .Item = ItemNameAcc(1)      '出金(別口座に移転)
                    Else
                        .Item = ItemNameAcc(0)      '移転入金(別口座から移転)
                    End If
                End With
                '残金残高を操る
                For i = pos To DataQ
                    With AccHHA(i - 1)
                        .Blnc = Blnc + .InMoney - .OutMoney
                        'さっき操ったデータの残金残高を得る
                        Blnc = .Blnc
                    End With
                Next
            Case 3
                ' Deletion copies each later record down one slot and recomputes its balance, then
                ' the count drops by one.
                For i = pos To DataQ - 1
                    AccHHA(i - 1) = AccHHA(i + 1 - 1)
                    With AccHHA(i - 1)
                        .Blnc = Blnc + .InMoney - .OutMoney
                        Blnc = .Blnc
                    End With
                Next
                DataQ = DataQ - 1
        End Select
        Return 0
    End Function

    '/**********************************************************
    '*      名称：GetAccLinkData
    '*      機能：入力データを取得するためのサブルーチン
    '*      引数：Out T ; データの入力元
    '*            In row ; 入出金リスト表示行
    '*      戻値なし
    '***********************************************************/
    Public Sub GetAccLinkData(ByRef T As AccTempStrct, ByVal row As Short)
        Dim ColYmd As Short
        With frmMain.Dgrid
            ' GetColNm(1) gives the year column, with month and day in the next two columns.
            ' Columns 5 to 8 give breakdown, shop, in and out.
            ColYmd = .GetColNm(1)
            T.year = Val(.Item(ColYmd, row).Value)
            T.Month = Val(.Item(ColYmd + 1, row).Value)
            T.day = Val(.Item(ColYmd + 2, row).Value)
            T.BrkDn = .Item(.GetColNm(5), row).Value
            T.ShopName = .Item(.GetColNm(6), row).Value
            ' Money cells go through CnvMoney with mode 1 before Val turns them into numbers.
            T.InMoney = Val(CnvMoney(.Item(.GetColNm(7), row).Value, 1))
            T.OutMoney = Val(CnvMoney(.Item(.GetColNm(8), row).Value, 1))
        End With
    End Sub
    Public Sub GetAccLinkData2(ByVal T As AccTempStrct, ByVal HHA As HhaStrct)
    End Sub

    '/**********************************************************
    '*      名称：GetAccDspName
    '*      機能：口座コードから表示用の口座名を作成する
    '*      引数：In Acc ; 口座名(コード)
    '*      戻値：作成された口座名(24)  ...  "{xxxxxxxxxxxxxxxxxxxxxxxx}"
    '***********************************************************/
    Public Function GetAccDspName(ByVal Acc As String) As String
        Dim s As String
        ' "Bank" becomes "{Bank}", the form that GetAccName reverses.
        s = "{" & RtrimNull(Acc) & "}"
        Return (s)
    End Function

    '/**********************************************************
    '*      名称：GetAccName
    '*      機能：口座名表示から実際の口座名を返す
    '*      引数：In AccDsp ; 口座名(24)   ...   "{xxxxxxxxxxxxxxxxxxxxxxxx}"
    '*      戻値：実際の口座名
    '***********************************************************/
    Public Function GetAccName(ByVal AccDsp As String) As String
        Dim s As String
        Dim ll As Short = CShort(Len(RtrimNull(AccDsp)))
        ' Text without an opening and a closing brace yields an empty name, so AccNameSrch will
        ' not find a plain shop name.
        If Left(RtrimNull(AccDsp), 1) <> "{" Then
            GetAccName = ""
            Exit Function
        End If
        If Right(RtrimNull(AccDsp), 1) <> "}" Then
            GetAccName = ""
            Exit Function
        End If
        ' Both braces are stripped. "{Bank}" has length 6, so Mid from 2 for 4 characters gives
        ' "Bank".
        s = Mid(RtrimNull(AccDsp), 2, ll - 2)
        GetAccName = s
    End Function


End Module
