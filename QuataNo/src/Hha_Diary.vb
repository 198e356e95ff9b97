''' <summary>
''' Stores one diary entry per date in a yearly random-access file of fixed 32767-byte records, with
''' a separate yearly index file that maps dates to record numbers, and drives the frmDiary dialog
''' for viewing, saving and deleting entries. DiaryPrcs loads an entry through DiaryOn and
''' GetDiaryData and shows it with DiaryDisp. After the dialog closes, it saves through DiaryOff and
''' PutDiaryData or deletes through DeleteDiaryData. The routines share the Diary record, the index
''' state DrID and DrBfr, and the flags DiaryChngF and DiaryRetSel, so a save or delete works on the
''' index that the last load or save read in. Under Mono, MonoRtf rewrites the note's RTF on its way
''' into and out of the record.
''' </summary>
Module Hha_Diary
#Region "Ver1.0.5.0"
    ''' <summary>
    ''' Index header for the year last loaded. It is refilled by InitDiary and IdRead on each load
    ''' and on each save without a record number, and read as is by DiaryRegDate and
    ''' DeleteDiaryData.
    ''' </summary>
    Public DrID As IdStrct
    ''' <summary>
    ''' Index buffer paired with DrID; DeleteDiaryData returns -1 while it is Nothing.
    ''' </summary>
    Public DrBfr() As Byte
    ''' <summary>
    ''' The field lengths add up to 8+100+40+1024+31595 = 32767, the record length DiaryFileLen, so
    ''' one structure fills one random-access record.
    ''' </summary>
    Public Structure DiaryStrct
        ' YMD        日付                                          文字型  ８   項目番号：０
        ' Dummy1
        <VBFixedString(8)> Public YMD As String          '   8
        <VBFixedString(100)> Public Dummy1 As String

        ' Title      見出し
        <VBFixedString(40)> Public Title As String     '  40   項目番号：１

        <VBFixedString(1024)> Public Dummy2 As String
        <VBFixedString(31595)> Public Note As String
    End Structure
#End Region
    Public DiaryDispName As String = "日記"
    ''' <summary>
    ''' YMD value written into a deleted record, so the slot stays in the file but no longer carries
    ''' a date.
    ''' </summary>
    Private DelMarkDate As String = "99999999"
    ''' <summary>
    ''' Record length for every open of a data file; record counts are the file length divided by
    ''' it.
    ''' </summary>
    Public Const DiaryFileLen As Integer = 32767
#Region "Ver1.0.5.0"
    ''' <summary>
    ''' These lengths match the VBFixedString sizes in DiaryStrct, and SetDiarySize cuts each field
    ''' to them.
    ''' </summary>
    Public Const DrDateLen As Integer = 8
    Public Const DrDummy1Len As Integer = 100
    Public Const DrTitleLen As Integer = 40
    Public Const DrDummy2Len As Integer = 1024
    Public Const DrNoteLen As Integer = 31595
#End Region
    Public Diary As DiaryStrct
    ''' <summary>
    ''' Cleared after a load and at the start of a save, and set again by DiaryPrcs when a save is
    ''' rejected, so the next DiaryOff tries once more.
    ''' </summary>
    Public DiaryChngF As Boolean
    ''' <summary>
    ''' Reset to -1 before each dialog; DiaryPrcs reads 0 as save, 1 as delete and -1 as leave.
    ''' </summary>
    Public DiaryRetSel As Short

    ''' <summary>
    ''' True when the displayed entry has a blank title and note.
    ''' </summary>
    Public DrNewDataF As Boolean = False

    Public Sub DiaryPrcs(ByVal DrDate As String)
#Region "Ver1.0.5.0"
        ' A six-character date is taken as yyMMdd and widened to yyyyMMdd, as the other
        ' date-taking routines here also do.
        If DrDate.Length = 6 Then DrDate = "20" & DrDate
#End Region
        Dim frmDR As frmDiary = frmDiary
        Dim RetryF As Boolean = False
        With frmDR
            Do
                ' On a retry the form keeps the user's unsaved edits, so it is neither reset nor
                ' reloaded.
                If Not RetryF Then
                    .FormSet()
                    ' DiaryOn returns -1 only when the load fails and the user declines to go on.
                    If DiaryOn(DrDate) < 0 Then frmDR.Close() : frmDR = Nothing : Exit Sub
                End If
                RetryF = False
                ' A maximized form is shown and hidden once, so ResizeSet can lay out the controls
                ' at full size before ShowDialog.
                If .WindowState = FormWindowState.Maximized Then
                    .Show()
                    .ResizeSet()
                    .Visible = False
                End If
                Beep()
                DiaryRetSel = -1
                .txtTitle.Focus()
                frmDR.ShowDialog()
                Beep()
                ' Position and size go into slot 3 of IT only from the normal state, so a
                ' maximized size is not kept as the restore size.
                If .WindowState = FormWindowState.Normal Then
                    IT.FormPosX(3) = frmDR.Left
                    IT.FormPosY(3) = frmDR.Top
                    IT.FormWidth(3) = frmDR.Width
                    IT.FormHeight(3) = frmDR.Height
                End If
                IT.WstatDiary = .WindowState
                ' Any value other than 0, 1 and -1 repeats the loop with RetryF false, reloading
                ' the same date.
                Select Case DiaryRetSel
                    Case 0
                        ' DiaryOff gives -2 when the note is too long or the user chooses to retry
                        ' a failed write. The dialog then reopens without reloading, and
                        ' DiaryChngF is set so the next close saves again.
                        If DiaryOff() <> -2 Then Exit Do
                        RetryF = True
                        DiaryChngF = True
                    Case 1
                        ' Deletes the loaded record's date using the index GetDiaryData read in,
                        ' then loads the date IncDate gives for -1.
                        DrDate = Diary.YMD
                        DeleteDiaryData(DrDate)
#Region "Ver1.0.5.0"
                        DrDate = IncDate(DrDate, -1)
#End Region
                    Case -1
                        GoTo Exi_DiaryProc
                End Select
            Loop
Exi_DiaryProc:
            .Close()
        End With
        frmDR = Nothing
    End Sub

    ''' <summary>
    ''' Returns -1 only when the read fails and the user answers No; after Yes, the blank entry
    ''' GetDiaryData left in Diary is shown.
    ''' </summary>
    Public Function DiaryOn(ByVal DrDate As String) As Short
        Dim RetStat As Short
        RetStat = GetDiaryData(DrDate)
        If RetStat < 0 Then
            If MsgBox(DiaryDispName & "読込に失敗しました。 処理を続けますか？", MsgBoxStyle.YesNo) = _
                MsgBoxResult.No Then Return -1
        End If
        DiaryDisp()
        DiaryChngF = False
        Return 0
    End Function

    ''' <summary>
    ''' Saves the form into Diary and the data file when DiaryChngF is set. Returns 0 when nothing
    ''' changed or the save worked, -1 when a failed write should end the dialog, and -2 when the
    ''' dialog should stay open.
    ''' </summary>
    Public Function DiaryOff() As Short
        ' Edits go into a copy, so Diary stays as loaded if the note proves too long.
        Dim wDiary As DiaryStrct = Diary
        Dim frmDR As frmDiary = frmDiary
        With frmDR
            If DiaryChngF Then
                DiaryChngF = False
#Region "Ver1.0.5.0"
                wDiary.YMD = DateConvWide(.lblDate.Text, 1, True)
#End Region
                wDiary.Title = .txtTitle.Text
                Dim Nt As String = MonoRtf(.rtfData.Rtf, .rtfData.Text)
                ' The limit applies to the RTF string, not the visible text, because the whole RTF
                ' goes into the 31595-character Note.
                If Nt.Length > DrNoteLen Then
                    MsgBox(DiaryDispName & "の内容が最大容量をオーバーしています。 修正してください。")
                    Return -2
                End If
                wDiary.Note = Nt
                Diary = wDiary
                ' A result of 1 from PutDiaryData means the date was newly put in the index, so it
                ' is bolded on the calendar.
                Select Case PutDiaryData(Diary.YMD)
                    Case Is < 0
                        If MsgBox(DiaryDispName & "書込に失敗しました。 処理を続けますか？", MsgBoxStyle.YesNo) = _
                            MsgBoxResult.No Then Return -1
                        Return -2
                    Case 1
                        frmDiary.mclDiary.AddBoldedDate(DateConv(Diary.YMD, "-"))   ' ４字年入力
                End Select
            End If
        End With
        frmDR = Nothing
        Return 0
    End Function

    Public Sub DiaryDisp()
        Dim wDate As String
        Dim wDispDate As String

        wDate = Diary.YMD
#Region "Ver1.0.5.0"
        wDispDate = DateConv(wDate, "/")
        Dim wJapa As String = DateConvWide(wDate, 0, False)
#End Region
        Dim frmDR As frmDiary = frmDiary
        With frmDR
#Region "Ver1.0.5.0"
            .lblDate.Text = wJapa
#End Region
            .mclDiary.SetDate(wDispDate)
            .txtTitle.Text = Diary.Title
            .rtfData.Rtf = MonoRtf(Diary.Note)
            ' Both fields blank means an empty entry, so the title gets focus. Otherwise the caret
            ' goes after the note's last character.
            If RTrim(.txtTitle.Text) = "" And RTrim(.rtfData.Text) = "" Then
                .txtTitle.Focus()
                .TitleFocusF = True
                DrNewDataF = True
            Else
                With .rtfData
                    .SelectionStart = .TextLength
                    .Focus()
                End With
                .TitleFocusF = False
                DrNewDataF = False
            End If
            ' The first six characters of yyyyMMdd give the yyyyMM month whose entries
            ' DiaryRegDate bolds.
            DiaryRegDate(Left(wDate, 6))
        End With
        frmDR = Nothing
    End Sub
    ''' <summary>
    ''' Mono's RichTextBox writes a character from U+0080 as \' and its code in 2 to 4 hex digits but reads only 2; it
    ''' also reads a closing \par as one more line and the record's padding after } as text. Under Mono, 登録 stores
    ''' the escapes as \uN? (read by Mono and .NET alike), Txt (the box's text) telling their lengths; reading a stored
    ''' note takes a 4-digit one as one character and drops the closing \par and the padding.
    ''' </summary>
    Private Function MonoRtf(ByVal Rtf As String, Optional ByVal Txt As String = Nothing) As String
        ' Off Mono the string passes through unchanged.
        If Type.GetType("Mono.Runtime") Is Nothing Then Return Rtf
        ' Non-ASCII characters of the box text, in order; the n-th hex escape in the RTF takes the
        ' n-th of them.
        Dim Wide As New Queue(Of Char)(If(Txt, "").Where(Function(c) AscW(c) > 127))
        Rtf = Text.RegularExpressions.Regex.Replace(Rtf, "\\\\|\\'[0-9A-F]{2,4}", Function(m)
                  Dim Hx As String = Mid(m.Value, 3)
                  ' An escaped backslash is kept whole so its second backslash cannot start a
                  ' match. With no box text left, a 2- or 3-digit escape stays as it is.
                  If m.Value = "\\" Or (Wide.Count = 0 And Hx.Length < 4) Then Return m.Value
                  Dim Cd As Integer = If(Wide.Count > 0, AscW(Wide.Dequeue()), CInt("&H" & Hx))
                  Return "\u" & (Cd - If(Cd > &H7FFF, &H10000, 0)) & "?" & Mid(Hx, Hex(Cd).Length + 1)
              End Function)
        ' A missing Txt marks the reading direction, the only one that trims the tail.
        Return If(Txt Is Nothing, Text.RegularExpressions.Regex.Replace(Rtf, "(\\par\s*)?}\s*$", "}"), Rtf)
    End Function
#Region "Ver1.0.6d2"
    ''' <summary>
    ''' Bolds each day of the yyyyMM month that IdSrch finds in the loaded index. It tries days 01
    ''' to 31 and stops once regQ days are found; when regQ is below 1 it bolds nothing.
    ''' </summary>
    Private Sub DiaryRegDate(ByVal DrDate As String)
        Dim DrCnt As Integer
        Dim wDate As String
        Dim SrchPnt As Integer
        Dim SrchRec As Integer
        Dim RegQ As Integer
        RegQ = DrID.regQ
        If RegQ < 1 Then Exit Sub
        With frmDiary.mclDiary
            For i As Integer = 1 To 31
                wDate = DrDate & Format(i, "00")
                If IdSrch(DrID, DrBfr, wDate, 0, SrchPnt, SrchRec) = 0 Then
                    .AddBoldedDate(DateConv(wDate, "-"))    '   ４字年入力
                    DrCnt += 1
                    If DrCnt >= RegQ Then Exit For
                End If
            Next
        End With
    End Sub
    ''' <summary>
    ''' Empties an index header, sets the given index file name and shrinks the buffer to one
    ''' element, ready for IdRead. Callers pass the module's DrID and DrBfr.
    ''' </summary>
    Public Sub InitDiary(ByRef DrID As IdStrct, ByRef DrBfr() As Byte, Optional ByVal FileName As String = "")

        DrID.flnam = FileName
        DrID.NamLen = 8
        DrID.IdLen = 10
        DrID.dtQ = 0
        DrID.regQ = 0
        DrID.maxq = 366
        ReDim DrBfr(0)
    End Sub
    ''' <summary>
    ''' Cuts each field to its length with LeftAsc and returns 1 if any field was too long,
    ''' otherwise 0.
    ''' </summary>
    Private Function SetDiarySize(ByRef DR As DiaryStrct) As Short
        Dim RetStat As Short = 0
        With DR
#Region "Ver1.0.5.0"
            RetStat = RetStat Or SetDiarySizeSub(.YMD, DrDateLen)
            RetStat = RetStat Or SetDiarySizeSub(.Dummy1, DrDummy1Len)
            RetStat = RetStat Or SetDiarySizeSub(.Title, DrTitleLen)
            RetStat = RetStat Or SetDiarySizeSub(.Dummy2, DrDummy2Len)
            RetStat = RetStat Or SetDiarySizeSub(.Note, DrNoteLen)
#End Region
        End With
        Return RetStat
    End Function
    Private Function SetDiarySizeSub(ByRef a As String, ByRef aLen As Integer) As Short
        Dim RetStat As Short = 0
        If Len(a) > aLen Then RetStat = 1
        a = LeftAsc(a, aLen)
        Return RetStat
    End Function
    ''' <summary>
    ''' Both names carry the four-digit year, so all dates of a year share one data file and one
    ''' index file. A six-character date gets 20 before its first two characters.
    ''' </summary>
    Private Sub GetFileName(ByVal DrDate As String, ByRef FileName As String, ByRef IdFileName As String)
        Dim YY As String
#Region "Ver1.0.5.0"
        If DrDate.Length = 6 Then
            YY = "20" & Left$(DrDate, 2)
        Else
            YY = Left$(DrDate, 4)
        End If
#End Region
        FileName = DataPath & DrHd & YY & ".hhv"
        IdFileName = DataPath & DrIdHd & YY & ".hhv"
    End Sub
    ''' <summary>
    ''' Puts DrDate's stored entry, or a blank one for that date, into Diary. Returns 0, or -1 when
    ''' reading a stored record fails.
    ''' </summary>
    Public Function GetDiaryData(ByVal DrDate As String) As Short
#Region "Ver1.0.5.0"
        If DrDate.Length = 6 Then DrDate = "20" & DrDate
#End Region
        Dim FileName As String = ""
        Dim SrchPnt As Integer
        Dim SrchRec As Integer
        Dim RetStat As Short
        Dim IdFileName As String = ""
        GetFileName(DrDate, FileName, IdFileName)
        Dim wDiary As DiaryStrct = Diary
        ' The index is reread from disk on every load, replacing DrID and DrBfr.
        InitDiary(DrID, DrBfr, IdFileName)
        Dim Q As Integer = IdRead(DrID, DrBfr)
        ' A 0 from IdSrch leads to reading record SrchRec; any other result gives a blank entry.
        Select Case IdSrch(DrID, DrBfr, DrDate, 0, SrchPnt, SrchRec)
            Case 0
                GetNewDiaryData(wDiary, DrDate)
                If DiaryRead(FileName, SrchRec, wDiary) <> 0 Then
                    RetStat = -1
                    GetNewDiaryData(wDiary, DrDate)
                End If
            Case Else
                GetNewDiaryData(wDiary, DrDate)
        End Select
        Diary = wDiary
        Return RetStat
    End Function
    ''' <summary>
    ''' Writes Diary under DrDate. With no rec, the index is reread and IdSrch supplies the record
    ''' number, and its result becomes the return value.
    ''' </summary>
    Public Function PutDiaryData(ByVal DrDate As String, Optional ByVal rec As Integer = -1) As Short
        Dim FileName As String = ""
        Dim SrchPnt As Integer
        Dim RetStat As Short
        Dim IdFileName As String = ""
        GetFileName(DrDate, FileName, IdFileName)
        Dim wDiary As DiaryStrct = Diary
#Region "Ver1.0.5.0"
        If DrDate.Length = 6 Then DrDate = "20" & DrDate
#End Region
        wDiary.YMD = DrDate
        ' With a record number given, the record is written there. The index is extended only when
        ' DrBfr is Nothing, appending at slot dtQ+1 and returning 1; otherwise the DiaryWrite
        ' result is returned.
        If rec > 0 Then
            RetStat = DiaryWrite(FileName, rec, wDiary)
            If RetStat >= 0 And IsNothing(DrBfr) Then
                RetStat = 1
                SrchPnt = DrID.dtQ + 1
            Else
                GoTo Exi_PutDiaryData
            End If
        Else
            InitDiary(DrID, DrBfr, IdFileName)
            IdRead(DrID, DrBfr)
            RetStat = IdSrch(DrID, DrBfr, DrDate, 0, SrchPnt, rec)
            If DiaryWrite(FileName, rec, wDiary) < 0 Then
                RetStat = -1
                GoTo Exi_PutDiaryData
            End If
        End If

        ' Rewriting a date IdSrch reported with 0 leaves the index file untouched.
        If RetStat <> 0 Then      '   見つからない場合とコピー
            IdStore(DrID, DrBfr, SrchPnt, DrDate, rec)
            DrID.dtQ = IsMax(DrID.dtQ, SrchPnt)
            DrID.regQ = IsMax(DrID.regQ, SrchPnt)
            Call IdWrite(DrID, DrBfr)
        End If
Exi_PutDiaryData:
        Return RetStat
    End Function
    ''' <summary>
    ''' Checks that the file exists and that rec lies between 1 and the count of whole records. A
    ''' 65534-byte file holds 65534 \ 32767 = 2 records, so rec 3 gets -1.
    ''' </summary>
    Public Function DiaryReadCheck(ByVal file As String, ByVal rec As Short, ByRef DR As DiaryStrct) As Short
        Dim RetStat As Short
        Dim FLen As Integer
        Dim BigMsg As String
        Dim DiaryFile As String

        DiaryFile = "ダイアリーファイル読込エラー ( " & file & " )"
        Dim FI As New IO.FileInfo(file)

        If FI.Exists = False Then
            BigMsg = "ダイアリーデータがありません。作業を中止します。"
            MsgBox(BigMsg, MsgBoxStyle.Exclamation, DiaryFile)
            Return -1
        End If

        FLen = (FI.Length \ DiaryFileLen)
        If rec > FLen Or rec < 1 Then
            BigMsg = "レコードNo.が異常です。作業を中止します。"
            MsgBox(BigMsg, MsgBoxStyle.Exclamation, DiaryFile)
            Return -1
        End If

        RetStat = DiaryRead(file, rec, DR)
        Return RetStat
    End Function

    ''' <summary>
    ''' Removes DrDate from the index and marks its record deleted, returning 0 or -1. Without
    ''' IdFlag it relies on DrID and DrBfr as last loaded, which must belong to DrDate's year.
    ''' </summary>
    Private Function DeleteDiaryData(ByVal DrDate As String, Optional ByVal IdFlag As Boolean = False) As Short
        Dim FileName As String = ""
        Dim SrchPnt As Integer
        Dim SrchRec As Integer
#Region "Ver1.0.5.0"
        If DrDate.Length = 6 Then DrDate = "20" & DrDate
#End Region
        Dim IdFileName As String = ""
        GetFileName(DrDate, FileName, IdFileName)
        Dim Q As Integer
        If IdFlag Then
            InitDiary(DrID, DrBfr, IdFileName)
            Q = IdRead(DrID, DrBfr)
        End If
        If DrID.regQ < 1 Then
            Return -1
        End If
        If IsNothing(DrBfr) Then
            Return -1
        End If
        Try
            Select Case IdSrch(DrID, DrBfr, DrDate, 0, SrchPnt, SrchRec)
                Case 0
                    IdDel(DrID, DrBfr, SrchPnt)
                    ' The index is written before the record, so a failed record write returns -1
                    ' with the date already gone from the index.
                    IdWrite(DrID, DrBfr)
                    ' This changes Diary itself, not a copy.
                    Diary.YMD = DelMarkDate
                    If DiaryWrite(FileName, SrchRec, Diary) = 0 Then
                        frmDiary.mclDiary.RemoveBoldedDate(DateConv(DrDate, "-"))   ' ４字年入力
                        Return 0
                    Else
                        Return -1
                    End If
                Case Else
                    Return -1
            End Select
        Catch ex As Exception
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' A missing file counts as success.
    ''' </summary>
    Public Function DeleteDiaryFile(ByVal FileName As String) As Short
        Try
            Dim f As New IO.FileInfo(FileName)
            If f.Exists Then
                f.Delete()
            End If
            Return 0
        Catch ex As Exception
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Writes DR at 1-based record Rec of a file with 32767-byte records; a record past the end
    ''' lengthens the file. Any exception gives -1.
    ''' </summary>
    Public Function DiaryWrite(ByVal FileName As String, ByVal Rec As Integer, ByVal DR As DiaryStrct) As Short
        Dim FileNo As Integer

        FileNo = FreeFile()
        Try
            FileOpen(FileNo, FileName, OpenMode.Random, , , DiaryFileLen)
            FilePut(FileNo, DR, Rec)
            FileClose(FileNo)
            Return 0
        Catch ex As Exception
            FileClose(FileNo)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Returns 0 after a full read. Returns 1 when FileCheck is true or Len(DR) is below
    ''' DiaryFileLen. Returns -1 with a message when Rec is out of range or reading throws.
    ''' </summary>
    Public Function DiaryRead(ByVal FileName As String, ByVal Rec As Integer, ByRef DR As DiaryStrct) As Short

        Dim FileNo As Integer

        Dim RetStat As Short
        Dim FLen As Integer
        Dim BigMsg As String
        Dim JoinChr As String

        JoinChr = DiaryDispName & "データ読込 ( " & FileName & " )"
        BigMsg = "ファイル読み込み処理に失敗しました。 作業を中止します。"
        FileNo = FreeFile()
        Try
            If FileCheck(FileName) Then Return 1
            FileOpen(FileNo, FileName, OpenMode.Random, , , DiaryFileLen)
            FLen = CInt(LOF(FileNo) \ DiaryFileLen)
            If Rec > FLen Or Rec < 1 Then
                FileClose(FileNo)
                RetStat = MsgBox(BigMsg, MsgBoxStyle.Exclamation, JoinChr)
                Return -1
            End If
            FileGet(FileNo, DR, Rec)
            FileClose(FileNo)
            If Len(DR) < DiaryFileLen Then Return 1
            Return 0
        Catch ex As Exception
            FileClose(FileNo)
            RetStat = MsgBox(BigMsg, MsgBoxStyle.Exclamation, JoinChr)
            Return -1
        End Try


    End Function

    ''' <summary>
    ''' Blanks every text field of DR; an empty argYMD takes today's date as yyyyMMdd.
    ''' </summary>
    Public Sub GetNewDiaryData(ByRef DR As DiaryStrct, Optional ByVal argYMD As String = "")
        With DR
            If argYMD = "" Then
                .YMD = Format$(Today, "yyyyMMdd")
            Else
#Region "Ver1.0.5.0"
                If argYMD.Length = 6 Then
                    argYMD = "20" & argYMD
                End If
#End Region
                .YMD = argYMD

            End If
            .Dummy1 = ""
            .Title = ""
            .Dummy2 = ""
            .Note = ""
        End With
    End Sub

    ''' <summary>
    ''' Measures a blank DiaryStrct by writing it in binary mode to DiaryTemp in the current
    ''' directory and reading the file length. The scratch file is removed before and after, and an
    ''' exception gives -1 with a message.
    ''' </summary>
    Public Function GetDiaryFileLen() As Integer
        Dim DR As DiaryStrct
        Dim FLen As Integer
        Dim FileNo As Integer
        Dim RetStat As Short
        Dim ErrMsg As String

        DR = Nothing
        Call DeleteDiaryFile("DiaryTemp")
        Try
            Call GetNewDiaryData(DR)
            FileNo = FreeFile()
            FileOpen(FileNo, "DiaryTemp", OpenMode.Binary, , , -1)
            FilePut(FileNo, DR, 1)
            FileClose(FileNo)
            FLen = FileLen("DiaryTemp")
            Call DeleteDiaryFile("DiaryTemp")
            GetDiaryFileLen = FLen
        Catch ex As Exception
            FileClose(FileNo)
            Call DeleteDiaryFile("DiaryTemp")
            ErrMsg = "フォーマットファイルの設定が異常です。作業を中止します。"
            RetStat = MsgBox(ErrMsg, MsgBoxStyle.Exclamation, _
                             "フォーマットファイル設定")
            GetDiaryFileLen = -1
        End Try
    End Function
    Public Function ListRgst(ByRef ttl As String, ByRef LstNm As Short, ByRef data(,) As String, ByRef DataQ As Short, ByRef MaxDataQ As Short, ByRef ItemQ As Short, ByRef ItSpc() As Short, ByRef ItName() As String, ByRef Smode As Short) As Short

    End Function

#End Region
End Module
