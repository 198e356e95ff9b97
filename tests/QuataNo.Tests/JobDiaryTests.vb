Imports System.IO
Imports QuataNo
Imports QuataNo.Tests.UserCheckTests

''' <summary>The diary: Hha_Diary.DiaryPrcs with frmDiary, PutDiaryData/GetDiaryData/DeleteDiaryData and the
''' mdlID index (DrIdYYYY.hhv).</summary>
Public Class JobDiaryTests

    ''' <summary>A fresh data root and an account that starts on 2023/1/1 (the calendar's first day).</summary>
    Private Shared Sub Setup()
        NewRoot()
        Directory.CreateDirectory(DataPath)
        HhaInf.FstYear = 2023 : HhaInf.FstMonth = 1 : HhaInf.FstDay = 1
    End Sub

    ''' <summary>Writes a title for a day straight through PutDiaryData, as frmDiary's 登録 leaves it in Diary.</summary>
    Private Shared Function Put(ymd As String, title As String) As Short
        Hha_Diary.GetNewDiaryData(Diary, ymd)
        Diary.Title = title
        Return Hha_Diary.PutDiaryData(ymd)
    End Function

    <Fact> Public Sub DayIsWrittenReadBackAndDeleted()
        Setup()
        Try
            ' 2024/3/15: a title and a note of Japanese and English on two lines, 登録.
            Const Note As String = "卵と牛乳" & vbLf & "milk 2本"
            Answer(OnForm(Of frmDiary)(Sub(f)
                                           f.txtTitle.Text = "買い物"
                                           f.rtfData.Text = Note
                                           f.cmdReg.PerformClick()
                                       End Sub))
            Hha_Diary.DiaryPrcs("240315")
            Assert.True(File.Exists(DataPath & "Dr2024.hhv") And File.Exists(DataPath & "DrId2024.hhv"))
            ' Reopened, the day shows them as written; 削除, はい: the day before opens, 中止.
            Dim read As String() = Nothing, shown As String = ""
            Answer(OnForm(Of frmDiary)(Sub(f)
                                           read = {f.lblDate.Text, RTrim(f.txtTitle.Text), f.rtfData.Text}
                                           f.BeginInvoke(Sub() f.cmdDel.PerformClick())
                                       End Sub),
                   Msg(0),
                   OnForm(Of frmDiary)(Sub(f)
                                           shown = f.lblDate.Text
                                           f.cmdCancel.PerformClick()
                                       End Sub))
            Hha_Diary.DiaryPrcs("20240315")
            Assert.Equal({"2024年03月15日", "買い物", Note}, read)
            Assert.Equal("2024年03月14日", shown)
            Hha_Diary.GetDiaryData("20240315")
            Assert.Equal({"", "0"}, {RTrim(Diary.Title), CStr(DrID.regQ)})
        Finally
            DropRoot()
        End Try
    End Sub

    <Fact> Public Sub NoteStoredAsTheBoxsOwnRtfReadsBack()
        Setup()
        Try
            ' A note stored as the box's own RTF (as 登録 kept it before), then the day opened.
            Const Note As String = "卵と牛乳" & vbLf & "milk 2本"
            Hha_Diary.GetNewDiaryData(Diary, "20240315")
            Diary.Note = New RichTextBox With {.Text = Note}.Rtf
            Hha_Diary.PutDiaryData("20240315")
            Dim read As String = ""
            Answer(OnForm(Of frmDiary)(Sub(f)
                                           read = f.rtfData.Text
                                           f.cmdCancel.PerformClick()
                                       End Sub))
            Hha_Diary.DiaryPrcs("20240315")
            Assert.Equal(Note, read)
        Finally
            DropRoot()
        End Try
    End Sub

    <Fact> Public Sub IndexFindsEachDayAndReusesAFreedRecord()
        Setup()
        Try
            Assert.Equal({1S, 1S, 1S, 0S}, {Put("20240320", "A"), Put("20240310", "B"), Put("20231231", "C"), Put("20240310", "B2")})
            Assert.Equal(2L * DiaryFileLen, New FileInfo(DataPath & "Dr2024.hhv").Length)
            Assert.True(File.Exists(DataPath & "Dr2023.hhv"))
            ' Deleting 3/20 (record 1) frees its record for the next new day.
            Answer(OnForm(Of frmDiary)(Sub(f) f.BeginInvoke(Sub() f.cmdDel.PerformClick())), Msg(0),
                   OnForm(Of frmDiary)(Sub(f) f.cmdCancel.PerformClick()))
            Hha_Diary.DiaryPrcs("20240320")
            Assert.Equal(1S, Put("20240401", "D"))
            Assert.Equal(2L * DiaryFileLen, New FileInfo(DataPath & "Dr2024.hhv").Length)
            Dim titles As New List(Of String)
            For Each d In {"20240401", "20240310", "20240320", "20231231"}
                Hha_Diary.GetDiaryData(d)
                titles.Add(RTrim(Diary.Title))
            Next
            Assert.Equal({"D", "B2", "", "C"}, titles)
        Finally
            DropRoot()
        End Try
    End Sub

    <Fact> Public Sub OverlongNoteIsRefused()
        Setup()
        Try
            Dim said As New List(Of String)
            Dim kept As Integer
            ' The dialog opens again with the note still in it, to be shortened; 中止 then asks, はい.
            Answer(OnForm(Of frmDiary)(Sub(f)
                                           f.rtfData.Text = New String("家"c, 5400)     ' 8 RTF characters each (\uN?)
                                           f.cmdReg.PerformClick()
                                       End Sub),
                   Box(DialogResult.OK, said),
                   OnForm(Of frmDiary)(Sub(f)
                                           kept = f.rtfData.Text.Length
                                           f.BeginInvoke(Sub() f.cmdCancel.PerformClick())
                                       End Sub),
                   Msg(0))
            Hha_Diary.DiaryPrcs("20240315")
            Assert.Equal("日記の内容が最大容量をオーバーしています。 修正してください。", said.Single())
            Assert.Equal(5400, kept)
            Assert.False(File.Exists(DataPath & "Dr2024.hhv"))
        Finally
            DropRoot()
        End Try
    End Sub
End Class
