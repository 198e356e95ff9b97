' Copies, saves, restores and imports the household-account data folders, and converts older table
' and budget files to the current layout. AllFileCopy drives saving and restoring. It asks for the
' data kind, an account, a year (through SelCopyFile and GetFileList) and a folder, then copies
' with CopySub and records the backup folder and the user name. ConvToV5 imports older data: it
' saves the current data folder with BackUpFolder, copies each account folder, then runs
' ConvBgtData and ConvTblData. When the copy or conversion steps fail it calls RestoreFolder.
' BackUpFolder and RestoreFolder share the BackUpFldr folder, so a backup must come before any
' restore, and a restore deletes the backup.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System
Imports System.IO
Imports Microsoft.Win32
Imports System.Runtime.InteropServices


Module mdlSub
    ''' <summary>
    ''' Count of the name-selector constants that follow, which take the values 0 to 2.
    ''' </summary>
    Public Const SetNameQ As Short = 3

    Public Const SetAllPrQNm As Short = 0 'ｵｰﾙﾃﾞｰﾀのﾌﾟﾗｲﾏﾘー外部名をセット
    Public Const SetXofNm As Short = 1     'Ｘの外部名をセット
    Public Const SetYofNm As Short = 2     'Ｙの外部名をセット

    ''' <summary>
    ''' Scratch folder shared by BackUpFolder and RestoreFolder. The path is built from RootDataPath
    ''' once, when the module is first used, so a later change of RootDataPath does not move it.
    ''' </summary>
    Private BackUpFldr As String = RootDataPath & "\_BUP_"

    ''' <summary>
    ''' Lists the files in pt named Hd, then anything, then PM. It lets the user pick one year or
    ''' all years and returns the choice through Tdate. It returns the file count, or -1 when the
    ''' menu is cancelled. A count below 1 from GetFileList (none found, or -1 for a folder error)
    ''' is returned as is after a message. Tdate is "*" for all years, or otherwise the four
    ''' characters that follow Hd in the file name.
    ''' </summary>
    Public Function SelCopyFile(ByVal pt As String, ByVal Hd As String, ByVal PM As String, _
                                ByRef Tdate As String) As Short

        Dim FL() As String
        Dim FL2() As String
        Dim ItemNm As Short
        Dim HdLen As Short
        Dim sbuf As String
        Dim I As Short
        Dim DtSrchNm As String
        Dim Fldr As String

        Fldr = BaseLib205.SetPathMark(pt)

        ' For example, Hd "Inf" and PM ".usr" give the pattern Inf*.usr, and HdLen 3 makes the
        ' year text characters 4 to 7 of each name.
        DtSrchNm = Hd & "*" & PM
        HdLen = CShort(Len(Hd))
        ' GetFileList also filters on PM, keeping only names whose ending rebuilds exactly with
        ' it.
        ItemNm = GetFileList(Fldr, DtSrchNm, FL, PM)

        If ItemNm < 1 Then
            MsgBox("該当ファイルがありません。" & vbNewLine & "作業を終了します。", _
                   MsgBoxStyle.Exclamation)
            SelCopyFile = ItemNm
            Exit Function
        End If

        ReDim FL2(ItemNm)
        FL2(0) = "   全年度の入出金データ   "
        For I = 1 To ItemNm
            sbuf = Mid(FL(I - 1), HdLen + 1, 4)
            FL2(I) = "   " & StrConv(sbuf, VbStrConv.Wide) & "年の入出金データ   "
            FL(I - 1) = sbuf
        Next

        ' With a single file there is nothing to choose, so its year is returned without showing
        ' the menu and without an all-years option.
        If ItemNm = 1 Then
            Tdate = FL(0)
            SelCopyFile = ItemNm
            Exit Function
        End If

        Dim RetNm As Short
        ' The menu is 1-based: 1 means all years, and choice N maps to FL(N-2). For example, with
        ' three files, choice 3 gives FL(1), the second file's year.
        RetNm = frmSelect.SubMenu("入出金データの年度を選択して下さい。", 1, ItemNm + 1, FL2, DataGridViewContentAlignment.MiddleCenter)
        If RetNm < 1 Then
            SelCopyFile = -1
            Exit Function
        End If
        If RetNm = 1 Then
            Tdate = "*"
            SelCopyFile = ItemNm
            Exit Function
        End If
        Tdate = FL(RetNm - 1 - 1)
        SelCopyFile = ItemNm
    End Function

    ''' <summary>
    ''' Fills FileName with the non-empty files in Fldr that match SrchName and returns how many
    ''' there are, or -1 on failure. It first switches the current directory to Fldr, because the
    ''' Dir and FileLen calls here take bare names. FileName is left untouched when nothing matches,
    ''' so callers must check the count before reading it.
    ''' </summary>
    Public Function GetFileList(ByVal Fldr As String, ByVal SrchName As String, _
                         ByRef FileName() As String, Optional ByVal Prim As String = "") As Short
        Dim ItemNm As Short
        Dim sbuf As String
        Dim OldFldr As String
        Dim Recode As String

        OldFldr = My.Computer.FileSystem.CurrentDirectory
        Try
            ' If Fldr cannot be entered, the current directory is reset and -1 is returned before
            ' any search.
            My.Computer.FileSystem.CurrentDirectory = Fldr
        Catch ex As Exception
            My.Computer.FileSystem.CurrentDirectory = OldFldr
            GetFileList = -1
            Exit Function
        End Try

        Try
            ItemNm = 0
            Recode = Dir(SrchName, FileAttribute.Normal)
            Do While Recode <> ""
                Dim PrimOK As Boolean = False
                ' When Prim is given, a name passes only if its stem from ClearPrimName plus Prim
                ' rebuilds it exactly. Any other name sets PrimOK and is skipped.
                If Prim <> "" Then
                    sbuf = BaseLib205.ClearPrimName(Recode)
                    If sbuf & Prim <> Recode Then
                        PrimOK = True
                    End If
                End If
                If PrimOK = False Then
                    ' Zero-length files are left out of both the list and the count.
                    If FileLen(Recode) > 0 Then
                        ItemNm = ItemNm + 1
                        ReDim Preserve FileName(ItemNm - 1)
                        FileName(ItemNm - 1) = Recode
                    End If
                End If
                Recode = Dir()
            Loop

            ' The previous current directory is put back here, before the count is returned.
            My.Computer.FileSystem.CurrentDirectory = OldFldr
            GetFileList = ItemNm
        Catch ex As Exception
            GetFileList = -1
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Copies Spath &amp; Fnam into Dpath with the scripting FileSystemObject, creating Dpath
    ''' first. The False argument refuses to overwrite an existing file; that refusal raises an
    ''' error and sets -1. Spath must already end with a separator because the name is appended
    ''' directly.
    ''' </summary>
    Public Function CopySubNew(ByVal Fnam As String, ByVal Spath As String, _
                      ByVal Dpath As String, ByVal FldrCopyF As Integer) As Integer

        Dim FSO As Object = CreateObject("Scripting.FileSystemObject")

        If Directory.Exists(Dpath) = False Then
            Directory.CreateDirectory(Dpath)
        End If

        Try
            FSO.CopyFile(Spath & Fnam, Dpath, False)
        Catch ex As Exception
            CopySubNew = -1
            Stop
        End Try

    End Function
    ''' <summary>
    ''' Copies files from SpathArg to DpathArg and returns 0, or -1 if any listing or copy step
    ''' throws. Fnam is either a single file name or a pattern that starts or ends with "*". When
    ''' DstPrim is set, each top-level file is renamed to its ClearPrimName stem plus DstPrim.
    ''' FldrCopyF = 1 with Fnam exactly "*.*" also copies the files of each immediate subfolder, one
    ''' level deep. FileCopy overwrites existing destination files.
    ''' </summary>
    Public Function CopySub(ByVal Fnam As String, ByVal SpathArg As String, _
                      ByVal DpathArg As String, ByVal FldrCopyF As Short, _
                      Optional ByVal DstPrim As String = "") As Short


        Dim Tname As String
        Dim ItemNm As Short
        Dim FileList() As String
        Dim DstName As String
        Dim I As Short
        Dim J As Short
        Dim FldrNm As Short
        Dim FldrList() As String
        Dim Spath As String

        ' A DstPrim given without a dot, e.g. "hhv", becomes ".hhv" so it can be appended straight
        ' to a stem.
        If CStr(DstPrim) <> "" And Microsoft.VisualBasic.Left(DstPrim, 1) <> "." Then
            DstPrim = "." & DstPrim
        End If
        ' Both paths get a trailing separator from SetPathMark because file and folder names are
        ' concatenated onto them below.
        Spath = BaseLib205.SetPathMark(SpathArg)
        Dim Dpath As String = BaseLib205.SetPathMark(DpathArg)

        If Directory.Exists(Dpath) = False Then
            Directory.CreateDirectory(Dpath)
        End If

        ' Both lists start empty so the ReDim Preserve growth below begins at index 0.
        Erase FileList
        Erase FldrList

        Try
            If Microsoft.VisualBasic.Left(Fnam, 1) = "*" Or Microsoft.VisualBasic.Right(Fnam, 1) = "*" Then

                If Fnam = "*.*" And FldrCopyF = 1 Then
                    'フォルダのﾘｽﾄ作成
                    FldrNm = 0
                    ' Dir with the Directory attribute also returns plain files, so each hit is
                    ' checked with GetAttr, and the "." and ".." entries are dropped.
                    Tname = Dir(Spath & Fnam, FileAttribute.Directory)
                    Do While Tname <> ""
                        If Tname <> "." And Tname <> ".." Then
                            If (GetAttr(Spath & Tname) And FileAttribute.Directory) = FileAttribute.Directory Then
                                FldrNm = FldrNm + 1
                                ReDim Preserve FldrList(FldrNm - 1)
                                ' Folder names keep a trailing backslash so they can sit between
                                ' Spath and a file name.
                                FldrList(FldrNm - 1) = Tname & "\"
                            End If
                        End If
                        Tname = Dir()
                    Loop

                    ' Files in subfolders are copied under their own names, without DstPrim, and
                    ' deeper levels are not visited.
                    For I = 1 To FldrNm
                        'フォルダ内のファイルリストの作成
                        Tname = Dir(Spath & FldrList(I - 1) & Fnam, _
                                    FileAttribute.Normal)
                        ' FileList and ItemNm are reused for each subfolder and again for the
                        ' top-level pass below, so each pass replaces the previous list.
                        ItemNm = 0
                        Do While Tname <> ""
                            ItemNm = ItemNm + 1
                            ReDim Preserve FileList(ItemNm - 1)
                            FileList(ItemNm - 1) = Tname
                            Tname = Dir()
                        Loop

                        If Directory.Exists(Dpath & FldrList(I - 1)) = False Then
                            Directory.CreateDirectory(Dpath & FldrList(I - 1))
                        End If

                        For J = 1 To ItemNm
                            FileCopy(Spath & FldrList(I - 1) & FileList(J - 1), _
                                     Dpath & FldrList(I - 1) & FileList(J - 1))
                        Next
                    Next
                End If

                ' For a wildcard, the top-level files are copied whether or not subfolders were
                ' handled.
                Tname = Dir(Spath & Fnam, FileAttribute.Normal)
                ItemNm = 0
                Do While Tname <> ""
                    ItemNm = ItemNm + 1
                    ReDim Preserve FileList(ItemNm - 1)
                    FileList(ItemNm - 1) = Tname
                    Tname = Dir()
                Loop

            Else
                ' A name without a wildcard is copied as a single file without checking that it
                ' exists. A missing file makes FileCopy throw, and the result is then -1.
                ItemNm = 1
                ReDim FileList(0)
                FileList(0) = Fnam
            End If

            For I = 1 To ItemNm
                Dim CopyF As Boolean = True
                If CopyF = True Then
                    If DstPrim <> "" Then
                        DstName = BaseLib205.ClearPrimName(FileList(I - 1)) & DstPrim
                    Else
                        DstName = FileList(I - 1)
                    End If
                    FileCopy(Spath & FileList(I - 1), Dpath & DstName)
                End If
            Next

            CopySub = 0
        Catch ex As Exception
            CopySub = -1
        End Try
    End Function

    ''' <summary>
    ''' Recursively copies every file and subfolder of stSourcePath into stDestPath. A destination
    ''' folder that has to be created gets the source folder's attributes and forces bOverwrite on
    ''' for its whole subtree, since nothing there can be overwritten. With bOverwrite False, only
    ''' files missing at the destination are copied. Exceptions are not caught here; DataPathAllCopy
    ''' catches them.
    ''' </summary>
    Public Sub AllFldrCopy(ByVal stSourcePath As String, ByVal stDestPath As String, Optional ByVal bOverwrite As Boolean = True)
        If Not System.IO.Directory.Exists(stDestPath) Then
            System.IO.Directory.CreateDirectory(stDestPath)
            System.IO.File.SetAttributes(stDestPath, System.IO.File.GetAttributes(stSourcePath))
            bOverwrite = True
        End If
        If bOverwrite Then
            '## 上書き有りの場合は全てコピーする ##
            For Each f As String In System.IO.Directory.GetFiles(stSourcePath)
                Dim stTo As String = System.IO.Path.Combine(stDestPath, System.IO.Path.GetFileName(f))
                System.IO.File.Copy(f, stTo, True)
            Next
        Else
            '## 上書き無しの場合は存在しないファイルしかコピーしない ##
            For Each f As String In System.IO.Directory.GetFiles(stSourcePath)
                Dim stTo As String = System.IO.Path.Combine(stDestPath, System.IO.Path.GetFileName(f))
                If Not System.IO.File.Exists(stTo) Then
                    System.IO.File.Copy(f, stTo, False)
                End If
            Next
        End If
        For Each d As String In System.IO.Directory.GetDirectories(stSourcePath)
            Dim stTo As String = System.IO.Path.Combine(stDestPath, System.IO.Path.GetFileName(d))
            ' The current bOverwrite, possibly forced to True above, is passed down to each
            ' subfolder.
            Call AllFldrCopy(d, stTo, bOverwrite)
        Next
    End Sub


    ''' <summary>
    ''' Shows a five-row menu of data kinds, worded for saving when CopyType is 1 and for restoring
    ''' otherwise. It returns 0, or -1 when cancelled. DataType receives the 1-based row, which
    ''' AllFileCopy uses directly: 1 is all data, 2 is settings, and 3 to 5 are per-account kinds.
    ''' DataTypeName is the row text with trailing blanks removed.
    ''' </summary>
    Public Function SelectCopyData(ByVal CopyType As Short, ByRef DataType As Short, _
                                   ByRef DataTypeName As String) As Short

        Dim RetNm As Short
        Dim DataTypeW(4) As String
        Dim NmItems As Short
        Dim LenW As Short
        Dim CP As String

        If CopyType = 1 Then
            CP = "保管"
        Else
            CP = "復帰"
        End If

        ' LenW is the display width of the blank template; it pads the first row to the width of
        ' the others.
        LenW = BaseLib205.LenAsc("                            ")
        ' NmItems starts at -1 and is increased before each row, so the rows fill indexes 0 to 4.
        NmItems = -1
        NmItems = NmItems + 1
        ' The first row shows the current user name from PsnName when there is one.
        If PsnName = "" Then
            DataTypeW(NmItems) = BaseLib205.LeftAsc("全 データ", LenW)
        Else
            DataTypeW(NmItems) = BaseLib205.LeftAsc("全データ (" & PsnName & ")", LenW)
        End If
        NmItems = NmItems + 1
        DataTypeW(NmItems) = "口座名・オプション設定・日記"
        NmItems = NmItems + 1
        DataTypeW(NmItems) = "口座別　全データ            "
        NmItems = NmItems + 1
        DataTypeW(NmItems) = "口座別　入出金データ        "
        NmItems = NmItems + 1
        DataTypeW(NmItems) = "口座別　項目名・内訳名・店名"

        RetNm = frmSelect.SubMenuH(CP & "するデータを選択してください。", 1, 5, DataTypeW, 810)
        If RetNm < 1 Then
            SelectCopyData = -1
            Exit Function
        End If
        DataType = RetNm
        DataTypeName = RTrim(DataTypeW(DataType - 1))
        SelectCopyData = 0
    End Function

    ''' <summary>
    ''' Saves (CopyType 1) or restores (CopyType 2) the data chosen by DataType and returns 0, or -1
    ''' on cancel or error. Each cancel or failed check jumps to Error_Exit1, which shows the
    ''' reason; exceptions during copying are reported in the Catch. Files go from Spath to CpPath2.
    ''' For a save that is the live data folder to the chosen backup folder; for a restore it is the
    ''' reverse. The PsnName parameter hides any module-level name spelled the same.
    ''' </summary>
    Public Function AllFileCopy(ByVal CopyType As Short, ByVal DataType As Short, _
                ByVal DtMsg As String, ByVal PsnName As String) As Short
        'CopyType 1:保管　2:復帰
        Dim CpPath As String = ""     'ｺﾋﾟｰ先のﾊﾟｽ
        Dim MsgFldr As String       'MsgBox用
        Dim CpPath2 As String = ""  'ｺﾋﾟｰ先のパス
        Dim Spath As String = ""    'ｺﾋﾟｰもとのﾊﾟｽ
        Dim UpdateF As Integer
        Dim CopyFolder() As String 'ｺﾋﾟｰする相手のフォルダ
        Dim CopyFileType() As String
        Dim BackUpPath As String    'IT.BackUpPath
        Dim FilSpec As String       'ファイル指定
        Dim SelAccFldr As String
        Dim BfRetNm As Short
        Dim Msg As String
        Dim Msg2 As String
        Dim MsgOverWrite As String
        Dim SrcPsnPath As String = ""
        Dim DesPsnPath As String
        Dim DesPsnName As String
        Dim DesPsnName2 As String
        Dim SelAccNo As Short
        Dim MsgJob As String
        Dim CopyNm As String
        Dim I As Short

        '保管または、バックアップする相手(復帰元)のフォルダ
        BackUpPath = BaseLib205.RtrimNull(IT.BackUpPath)

        If CopyType = 1 Then
            MsgJob = "各データの保管"
            CopyNm = "保管"
        Else
            MsgJob = "保管データの復帰"
            CopyNm = "復帰"
        End If
        Msg2 = "データの" & CopyNm & "を中止します。"

        ' Kinds 3 to 5 work on one account. Its number picks the AccN subfolder, and account 0 is
        ' labelled as cash further down.
        If DataType >= 3 Then
            Msg = CopyNm & "ﾃﾞｰﾀの口座名を選択してください。"
            SelAccNo = mdlAcc.AccNameSel2(mdlMain.AccInf, Msg)
            If SelAccNo < 0 Then
                AllFileCopy = -1
                Exit Function
            End If
            SelAccFldr = "Acc" & Format(SelAccNo, "") & "\"
        Else
            SelAccFldr = ""
        End If

        'ｶﾚﾝﾄ　BackUp Path Make
        Dim CurrentPath As String = DataPath
        Dim AccFolder As String = CurrentPath & SelAccFldr

        ' For a restore, the source folder is asked for first, starting from the stored backup
        ' path or RootDataPath. This order is needed because kind 4 must list the years found in
        ' that source.
        If CopyType = 2 Then
            CpPath = CurrentPath
            CpPath2 = AccFolder
            '復帰元のフォルダ名を取得　 (何もなければRoot)
            Msg = "保管データのあるフォルダ(ドライブ)を指定してください。"
            If RTrim(BackUpPath) = "" Then
                SrcPsnPath = RootDataPath
            Else
                SrcPsnPath = BackUpPath
            End If
            BfRetNm = BaseLib205.GetDirName2(frmMain, MsgJob, Msg, SrcPsnPath, 0)
            If BfRetNm <> 0 Then
                MsgFldr = "処理のキャンセル"
                GoTo Error_Exit1
            End If
            SrcPsnPath = BaseLib205.SetPathMark(RTrim(SrcPsnPath))
            BackUpPath = SrcPsnPath
            ' Spath becomes the source account folder, so SelCopyFile in kind 4 looks inside the
            ' backup rather than the live data.
            Spath = SrcPsnPath & SelAccFldr
        Else
            Spath = AccFolder
        End If

        ' UpdateF is the number of patterns in CopyFileType, and each pattern becomes one CopySub
        ' call.
        Select Case DataType
            Case 1
                UpdateF = 1
                ReDim CopyFileType(UpdateF - 1)
                CopyFileType(0) = "*.*"
            Case 2
                UpdateF = 1
                ReDim CopyFileType(UpdateF - 1)
                CopyFileType(0) = "*.hhv"
            Case 3
                UpdateF = 1
                ReDim CopyFileType(UpdateF - 1)
                CopyFileType(0) = "*.*"
            ' Kind 4 copies either one year's Inf and Io files or all .usr files. For example,
            ' year text Y gives the two patterns InfY.usr and IoY.usr.
            Case 4
                FilSpec = "Inf"

                Dim AcdYy As String = ""
                BfRetNm = SelCopyFile(Spath, FilSpec, ".usr", AcdYy)
                ' SelCopyFile returns -1 on cancel and 0 or less when no file exists; either ends
                ' the job.
                If BfRetNm < 1 Then
                    MsgFldr = "処理のキャンセル"
                    GoTo Error_Exit1
                End If
                If AcdYy = "*" Then
                    UpdateF = 1
                    ReDim CopyFileType(UpdateF - 1)
                    CopyFileType(0) = "*.usr"
                    DtMsg = DtMsg & "(全年度)"
                Else
                    UpdateF = 2
                    ReDim CopyFileType(UpdateF - 1)
                    CopyFileType(0) = FilSpec & AcdYy & ".usr"
                    CopyFileType(1) = "Io" & AcdYy & ".usr"
                    DtMsg = DtMsg & "(" & AcdYy & "年)"
                End If
            Case 5
                UpdateF = 1
                ReDim CopyFileType(UpdateF - 1)
                CopyFileType(0) = "*.hhv"
        End Select

        ' For a save, the destination is asked for only now, after kind 4's year choice, and Spath
        ' is reset to the live account folder.
        If CopyType = 1 Then

            SrcPsnPath = CurrentPath
            Spath = AccFolder
            '保管先のフォルダ名を取得　 (何もなければRoot）
            If RTrim(BackUpPath) = "" Then
                CpPath = RootDataPath
            Else
                CpPath = BackUpPath
            End If

            Msg = "保管先のフォルダ(ドライブ)を指定してください。"
            BfRetNm = BaseLib205.GetDirName2(frmMain, MsgJob, Msg, CpPath, 0)
            If BfRetNm <> 0 Then
                MsgFldr = "処理のキャンセル"
                GoTo Error_Exit1
            End If
            CpPath = BaseLib205.SetPathMark(RTrim(CpPath))
            ' BackUpPath keeps the folder just chosen so it can be stored in IT after a successful
            ' copy.
            BackUpPath = CpPath
            CpPath2 = CpPath & SelAccFldr
        End If

        ' CopyFolder is used here only as the two button captions of the confirmation dialogs.
        ReDim CopyFolder(1)
        If DataType >= 3 Then
            If SelAccNo = 0 Then
                DesPsnName = "現金"
            Else
                ' Account numbers index AccInf.AccName from 1, so account N uses AccName(N-1).
                DesPsnName = AccInf.AccName(SelAccNo - 1)
            End If
            DtMsg = mdlAcc.GetAccDspName(DesPsnName) & " " & DtMsg
        End If
        If CopyType = 1 Then
            Msg = "( " & DtMsg & " を " & CpPath & " へ )"
        Else
            Msg = "( " & SrcPsnPath & " の " & DtMsg & " をシステムへ )"
        End If
        Msg = "データの" & CopyNm & "を開始します。" & vbNewLine & Msg
        CopyFolder(0) = "Ｏ  Ｋ"
        CopyFolder(1) = "中  止"
        ' Any result other than 1 from Msg205 is treated as a cancel.
        BfRetNm = frmMSG.Msg205(2, CopyFolder, Msg, MsgJob, frmMain, 0, 0)
        If BfRetNm <> 1 Then
            MsgFldr = "処理のキャンセル"
            GoTo Error_Exit1
        End If

        If CopyType = 1 Then
            DesPsnPath = CpPath
            DesPsnName2 = "保管先"
            MsgOverWrite = "処理を続行すると保管先ﾃﾞｰﾀは書換えられます。"
        Else
            DesPsnPath = SrcPsnPath
            DesPsnName2 = "復帰元"
            MsgOverWrite = "処理を続行すると現在使用中のﾃﾞｰﾀは復帰元ﾃﾞｰﾀで書換えられます。"
        End If

        Dim GetPsnName As String = ""

        ' PsnName.hhv in the save or source folder is compared with the current user. A result of
        ' 1 means a different name is stored; -1 means none was read or no current user is set.
        BfRetNm = PsnNameCheck(DesPsnPath, PsnName, GetPsnName)
        If BfRetNm <> 0 Then
            Msg = ""
            If BfRetNm = 1 Then
                Msg = DesPsnName2 & "のユーザ名(" & GetPsnName & ")が、" & vbNewLine & "現在のユーザ名(" & PsnName & ")と違います。"
            ElseIf RTrim(PsnName) <> "" And CopyType = 2 And BfRetNm = -1 Then
                Msg = DesPsnName2 & "に、現在のユーザ名(" & PsnName & ")が登録されていません。"
            End If
            If Msg <> "" Then
                Msg = Msg & vbNewLine & MsgOverWrite & vbNewLine & "処理を続行してもよろしいですか？"
                If frmMSG.Msg205(2, CopyFolder, Msg, MsgJob, frmMSG, 0, 0) <> 1 Then
                    MsgFldr = "処理のキャンセル"
                    GoTo Error_Exit1
                End If
            End If
        End If


        Try
            ' DoEvents lets the confirmation dialog close and repaint before the progress message
            ' appears.
            System.Windows.Forms.Application.DoEvents()

            frmMSG.MsgOn("データの" & CopyNm & "中・・・・", MsgJob)

            Dim LpEnd As Short
            ' LpEnd 1 makes CopySub also copy one level of subfolders. Only the all-data kind uses
            ' it, since that kind copies from the top of the data path.
            If DataType = 1 Then
                LpEnd = 1
            Else
                LpEnd = 0
            End If

            For I = 1 To UpdateF
                BfRetNm = CopySub(CopyFileType(I - 1), Spath, CpPath2, LpEnd, "")
                If BfRetNm <> 0 Then
                    MsgFldr = "データコピー中のエラー"
                    frmMSG.MsgOff()
                    GoTo Error_Exit1
                End If
            Next

            ' When the chosen folder differs from the stored one, the init data is rewritten with
            ' the new BackUpPath. After restoring all data or settings, IT is first reloaded with
            ' InitRead. The values written back are then those just read plus the new path, not
            ' the ones held in memory before the restore.
            If BaseLib205.RtrimNull(IT.BackUpPath) <> BackUpPath Then
                If CopyType = 2 And DataType <= 2 Then

                    BfRetNm = InitRead(InitFile, IT)
                End If
                IT.BackUpPath = BackUpPath
                BfRetNm = InitWrite(InitFile, IT)
            End If

            ' Only a save stamps the destination with the current user name, which PsnNameCheck
            ' compares on later copies.
            If CopyType = 1 Then
                PsnNameWrite(CpPath, PsnName)
            End If

            frmMSG.MsgOff()
            AllFileCopy = 0
        Catch ex As Exception
            frmMSG.MsgOff()
            Msg = Msg2 & vbNewLine & "(" & ex.Message & ")"
            frmMSG.MsgOK(Msg, MsgJob, frmMSG, 0, 0)
            AllFileCopy = -1
        End Try
        Exit Function

' Reached by GoTo from the cancel and check paths above; shows Msg2 plus the reason held in
' MsgFldr.
Error_Exit1:
        Msg = Msg2
        If MsgFldr <> "" Then
            Msg = Msg & vbNewLine & "(" & MsgFldr & ")"
        End If
        MsgBox(Msg, , MsgJob)
        AllFileCopy = -1
    End Function

    ''' <summary>
    ''' Reads the first entry of PsnName.hhv in PtName and compares it with PsnName. It returns 0
    ''' when they are equal and 1 when a different name is stored, passing that name out in GetName.
    ''' It returns -1 when PsnName is blank or CsvRead returns no entries; in those cases GetName is
    ''' left unchanged.
    ''' </summary>
    Private Function PsnNameCheck(ByVal PtName As String, ByVal PsnName As String, ByRef GetName As String) As Short
        Const GetOK As Short = 0            'OK
        Const LoginExist As Short = 1       '異なる(使用者あり)
        Const LoginNothing As Short = -1    '不都合(使用者なし)

        Dim PsnFldr As String
        Dim PsnData() As String
        Dim DataNm As Short

        If RTrim(PsnName) = "" Then
            PsnNameCheck = LoginNothing
            Exit Function
        End If

        PsnFldr = BaseLib205.LinkPathFile(PtName, "PsnName.hhv")
        Erase PsnData

        DataNm = BaseLib205.CsvRead(PsnFldr, PsnData, "ファイル", 0)
        If DataNm > 0 Then
            GetName = PsnData(0)
            If PsnName = PsnData(0) Then
                PsnNameCheck = GetOK
            Else
                PsnNameCheck = LoginExist
            End If
        Else
            PsnNameCheck = LoginNothing
        End If

    End Function

    ''' <summary>
    ''' Writes PsnName as the only entry of PsnName.hhv in PtName, the file PsnNameCheck reads. The
    ''' CsvWrite result is not checked.
    ''' </summary>
    Private Sub PsnNameWrite(ByVal PtName, ByVal PsnName)
        Dim PsnFldr As String
        Dim PsnData() As String
        PsnFldr = BaseLib205.LinkPathFile(PtName, "PsnName.hhv")
        ReDim PsnData(0)
        PsnData(0) = PsnName

        BaseLib205.CsvWrite(PsnFldr, PsnData, "使用者名ファイル", 1, False)
    End Sub

    Public Function AllFileCopyLP(ByVal CopyType As Short, _
                ByVal DataType As Short) As Short
        'CopyType 1:保管　2:復帰
    End Function

    ''' <summary>
    ''' Checks NewFile and OldFile with FileCheck and maps the results to return codes. Any result
    ''' for NewFile other than 1 is returned unchanged. Otherwise OldFile is checked: a negative
    ''' result gives -1, a result of 1 gives 2, and any other result gives 1.
    ''' </summary>
    Public Function CheckTblFile(ByVal NewFile As String, ByVal OldFile As String) As Short
        '戻り
        '-1 エラー
        '1  旧ファイ無　新ファイル有
        '2  旧ファイル有
        '0  旧・新　両ファイル有

        Dim ChkRet As Short = BaseLib205.FileCheck(NewFile)

        If ChkRet <> 1 Then
            Return ChkRet
        End If

        ChkRet = BaseLib205.FileCheck(OldFile)
        If ChkRet < 0 Then
            Return -1
        End If
        If ChkRet = 1 Then
            Return 2
        Else
            Return 1
        End If

    End Function
    ''' <summary>
    ''' Converts the three old table files (item names, breakdowns, shops) into new .hhv files
    ''' beside them, deleting each old file after its new one is written. The first loop checks all
    ''' three and asks before overwriting or skipping, so no file changes until every check passes.
    ''' A missing item table stops the job. Returns 0, or -1 on cancel or on any read or write
    ''' error.
    ''' </summary>
    Public Function ConvTblData(ByVal ItemPath As String, _
                         ByVal BrkDnPath As String, ByVal ShopPath As String) As Short

        Dim ConvPath As String = ""
        Dim CpRet As Short
        Dim MsgError As String
        Dim MsgJob As String

        For I As Short = 1 To 3
            Select Case I
                Case 1
                    ConvPath = ItemPath
                Case 2
                    ConvPath = BrkDnPath
                Case 3
                    ConvPath = ShopPath
            End Select
            ' The new file name is the old one's ClearPrimName stem with .hhv.
            Dim ConvFile As String = BaseLib205.ClearPrimName(ConvPath) & ".hhv"
            CpRet = CheckTblFile(ConvFile, ConvPath)
            Select Case CpRet
                Case -1
                    ConvTblData = -1
                    Exit Function
                Case 0
                    MsgError = "すでにVer.5用データが存在します。上書きしてよいですか？" & vbNewLine & "(" & ConvFile & ")"
                    If frmMSG.MsgYesNo(MsgError, "テーブルデータの変換", Nothing, 0, 0, 0) <> 0 Then
                        ConvTblData = -1
                        Exit Function
                    End If
                Case 1
                    '新ファイル無し　→　コンバート
                Case 2
                    ' The item table is required; for the breakdown and shop tables the user may
                    ' go on without it.
                    If I = 1 Then
                        MsgJob = "テーブルデータの変換"
                        MsgError = "該当するテーブルデータ(" & ConvPath & ")がありません"
                        BaseLib205.ErrDisp(MsgJob, MsgError)
                        ConvTblData = -1
                        Exit Function
                    End If
                    MsgError = "該当するテーブルデータ(" & ConvPath & ")がありません" & vbNewLine & "処理を続けますか？"
                    If frmMSG.MsgYesNo(MsgError, "テーブルデータの変換", Nothing, 0, 0, 0) <> 0 Then
                        ConvTblData = -1
                        Exit Function
                    End If
            End Select
        Next

        '項目名
        '------
        ConvPath = ItemPath
        Dim ITAL_Conv As String = BaseLib205.ClearPrimName(ConvPath) & ".hhv"

        Dim ItemNmOLD(1) As Short 'OLD項目数
        Dim ItemRegsOLD(1) As Short 'OLD登録数
        Dim ItemIdOLD(1, 49) As Short 'OLD項目ID 
        Dim ItemDtOLD(1, 49) As String 'OLD項目名

        ' The old format holds 20 items in band 0 and 50 in band 1, and MxItemReadOld reads that
        ' many per band.
        ItemNmOLD(0) = 20
        ItemNmOLD(1) = 50

        CpRet = MxItemReadOld(ConvPath, ItemNmOLD, ItemRegsOLD, ItemIdOLD, ItemDtOLD)
        If CpRet < 0 Then
            MsgError = "旧「項目名」の読込みエラー"
            MsgJob = "テーブルデータの変換"
            BaseLib205.ErrDisp(MsgJob, MsgError)
            ConvTblData = -1
            Exit Function
        End If
        ' Results go into the shared ItemRegQ, ItemId and ItemDt arrays that MxItemWrite saves.
        ' Slots past the old count, up to ItemDtQ, get their 1-based position as ID and an empty
        ' name; for example, band 0 slot 21 gets ID 21.
        For I As Short = 0 To 1
            ItemRegQ(I) = ItemRegsOLD(I)
            For J As Short = 1 To ItemNmOLD(I)
                ItemId(I, J - 1) = ItemIdOLD(I, J - 1)
                ItemDt(I, J - 1) = ItemDtOLD(I, J - 1)
            Next
            For J As Short = ItemNmOLD(I) + 1 To ItemDtQ(I)
                ItemId(I, J - 1) = J
                ItemDt(I, J - 1) = ""
            Next
        Next
        CpRet = MxItemWrite(ITAL_Conv, ItemRegQ, ItemId, ItemDt)
        If CpRet <> 0 Then
            MsgJob = "テーブルデータの変換"
            MsgError = "新「項目名」の書込みエラー"
            BaseLib205.ErrDisp(MsgJob, MsgError)
            ConvTblData = -1
            Exit Function
        End If
        ' The old file is deleted only after the new one was written without error.
        IO.File.Delete(ConvPath)

        '内訳・備考
        '----------
        ConvPath = BrkDnPath
        Dim ITAL_BRKDN_Conv As String = BaseLib205.ClearPrimName(ConvPath) & ".hhv"

        ' The new layout has 200 blocks and the old one 70. Each block is initialized before
        ' reading so unused parts have defaults.
        Dim BrkDnAll(199) As BrkDnType
        Dim BrkDnAllOld(69) As BrkDnTypeOld
        Dim I_Band As Short

        '旧　内訳・備考ファイル読込み
        For I_Band = 1 To 200
            BrkDnAll(I_Band - 1).Initialize()
        Next
        For I_Band = 1 To 70
            BrkDnAllOld(I_Band - 1).Initialize()
        Next
        ' A result of 1 means the old file is missing and the user may continue; any other
        ' non-zero result stops the job.
        CpRet = BrkDnAllReadOld(ConvPath, BrkDnAllOld)

        If CpRet <> 0 Then
            If CpRet = 1 Then
                'ﾌｧｲﾙ無し
                MsgError = "内訳・備考ファイルがありません。" & vbNewLine & "処理を続けますか？"
                If frmMSG.MsgYesNo(MsgError, "テーブルデータの変換", Nothing, 0, 0, 0) <> 0 Then
                    ConvTblData = -1
                    Exit Function

                End If
            Else
                MsgError = "内訳・備考ファイルが異常です。"
                MsgJob = "テーブルデータの変換"
                BaseLib205.ErrDisp(MsgJob, MsgError)
                ConvTblData = -1
                Exit Function
            End If
        End If
        ' GetNewBrkDn is applied to all 200 new blocks before old data is copied in, so blocks
        ' without old data still get its values.
        For I_Band = 1 To 200
            GetNewBrkDn(BrkDnAll(I_Band - 1))
        Next

        ' Old blocks 1 to 20 go to new indexes 0 to 19, and old blocks 21 to 70 are shifted by 80
        ' to indexes 100 to 149. For example, old block 21 lands at index 100. Each block copies
        ' its RegQ and its 50 ID and name entries.
        If CpRet = 0 Then
        For I_B As Short = 1 To 70
            Dim I_Work As Short
            If I_B <= 20 Then
                I_Work = 0
            Else
                I_Work = 80
            End If
            BrkDnAll(I_B - 1 + I_Work).RegQ = BrkDnAllOld(I_B - 1).RegQ
            For I_Dt As Short = 1 To 50
                BrkDnAll(I_B - 1 + I_Work).ID(I_Dt - 1) = BrkDnAllOld(I_B - 1).ID(I_Dt - 1)
                BrkDnAll(I_B - 1 + I_Work).nam(I_Dt - 1) = BrkDnAllOld(I_B - 1).nam(I_Dt - 1)
            Next
        Next
        End If
        CpRet = BrkDnAllWrite(ITAL_BRKDN_Conv, BrkDnAll)
        If CpRet <> 0 Then
            MsgJob = "テーブルデータの変換"
            MsgError = "新「内訳・備考」の書込みエラー"
            BaseLib205.ErrDisp(MsgJob, MsgError)
            ConvTblData = -1
            Exit Function
        End If
        ' As with items, the old breakdown file is deleted after a good write; if it never
        ' existed, Delete does nothing.
        IO.File.Delete(ConvPath)

        '店名・相手先
        '-------------
        ConvPath = ShopPath
        Dim ITAL_SHOP_Conv As String = BaseLib205.ClearPrimName(ConvPath) & ".hhv"

        Dim ShopAll(199) As ShopType
        Dim ShopAllOld(69) As ShopTypeOld

        '旧　店名・相手先ファイル読込み
        For I_Band = 1 To 200
            ShopAll(I_Band - 1).Initialize()
        Next
        For I_Band = 1 To 70
            ShopAllOld(I_Band - 1).Initialize()
        Next
        ' ShopAllReadOld's result is handled with the same codes as the breakdown read: 1 for a
        ' missing file, other non-zero values stop the job.
        CpRet = ShopAllReadOld(ConvPath, ShopAllOld)
        If CpRet <> 0 Then
            If CpRet = 1 Then
                'ﾌｧｲﾙ無し
                MsgError = "店名・相手先ファイルがありません。" & vbNewLine & "処理を続けますか？"
                If frmMSG.MsgYesNo(MsgError, "テーブルデータの変換", Nothing, 0, 0, 0) <> 0 Then
                    ConvTblData = -1
                    Exit Function

                End If
            Else
                MsgError = "店名・相手先ファイルが異常です。"
                MsgJob = "テーブルデータの変換"
                BaseLib205.ErrDisp(MsgJob, MsgError)
                ConvTblData = -1
                Exit Function

            End If
        End If

        For I_Band = 1 To 200
            GetNewShop(ShopAll(I_Band - 1))
        Next
        ' Shop blocks use the same placement: old 1 to 20 go to indexes 0 to 19, and old 21 to 70
        ' go to indexes 100 to 149.
        For I_B As Short = 1 To 70
            Dim I_Work As Short
            If I_B <= 20 Then
                I_Work = 0
            Else
                I_Work = 80
            End If
            ShopAll(I_B - 1 + I_Work).RegQ = ShopAllOld(I_B - 1).RegQ
            For I_Dt As Short = 1 To 50
                ShopAll(I_B - 1 + I_Work).ID(I_Dt - 1) = ShopAllOld(I_B - 1).ID(I_Dt - 1)
                ShopAll(I_B - 1 + I_Work).nam(I_Dt - 1) = ShopAllOld(I_B - 1).nam(I_Dt - 1)
            Next
        Next
        CpRet = ShopAllWrite(ITAL_SHOP_Conv, ShopAll)
        If CpRet <> 0 Then
            MsgJob = "テーブルデータの変換"
            MsgError = "新「店名・相手先」の書込みエラー"
            BaseLib205.ErrDisp(MsgJob, MsgError)
            ConvTblData = -1
            Exit Function
        End If
        IO.File.Delete(ConvPath)

        ' All three new files have been written at this point.
        ConvTblData = 0
    End Function
    ''' <summary>
    ''' Replaces the contents of BackUpFldr with a copy of Fldr, covering its files and one level of
    ''' subfolders. Returns 0, or -1 after showing an error. Any earlier backup is deleted first, so
    ''' files from an older run cannot be restored.
    ''' </summary>
    Private Function BackUpFolder(ByVal Fldr As String) As Short
        If Directory.Exists(BackUpFldr) Then
            BaseLib205.DeleteDirectoryAll(BackUpFldr)
        End If

        Dim CopyRet As Short = CopySub("*.*", Fldr, BackUpFldr, 1, "")
        If CopyRet <> 0 Then
            Dim MsgError As String = "フォルダーのバックアップ(保存)"
            BaseLib205.ErrDisp(MsgError, BackUpFldr)
            Return -1
        End If
        Return 0
    End Function
    ''' <summary>
    ''' Deletes Fldr and rebuilds it from BackUpFldr, then deletes the backup, so it serves once per
    ''' BackUpFolder call. If the copy fails, the backup is kept and -1 is returned after an error
    ''' message.
    ''' </summary>
    Private Function RestoreFolder(ByVal Fldr As String) As Short
        If Directory.Exists(Fldr) Then
            BaseLib205.DeleteDirectoryAll(Fldr)
        End If
        Dim CopyRet As Short = CopySub("*.*", BackUpFldr, Fldr, 1, "")
        If CopyRet <> 0 Then
            Dim MsgError As String = "フォルダーのリストア(復帰)"
            BaseLib205.ErrDisp(MsgError, Fldr)
            Return -1
        End If
        BaseLib205.DeleteDirectoryAll(BackUpFldr)
        Return 0
    End Function

    ''' <summary>
    ''' Imports data from one of two older installation types by copying that installation's whole
    ''' folder tree into RootDataPath with AllFldrCopy, overwriting existing files. The user picks
    ''' the source type and confirms twice. The source is accepted only if its program file is found
    ''' in the fixed folder for that type. Returns 0 when done, or -1 on cancel, a bad folder or a
    ''' copy error.
    ''' </summary>
    Public Function DataPathAllCopy() As Integer
        Const SelMax As Short = 2
        Dim AppMsg As String
        Dim ImportTitle As String = "データのインポート"
        Dim SelType(SelMax - 1) As String

        SelType(0) = "ひとりで家計簿v(Ver.5.0.0.1または 5.0.0.2)"
        SelType(1) = "ひとりで家計簿v(Ver.5.0.0.3)"
        Dim FolderSrc As String
        Dim SrcNm As String
        Dim RetSel As Short

        With frmSelect
            .SelMenuMsg = "データのインポートをする元プログラムのﾊﾞｰｼﾞｮﾝを選択してください" & vbNewLine & _
                        "(クリックするか、↓↑で選択して[実行])"
            ' SubMenu is 1-based, so subtracting 1 makes RetSel an index into SelType and turns a
            ' cancel into a negative value.
            RetSel = .SubMenu(ImportTitle, 1, SelMax, SelType, DataGridViewContentAlignment.MiddleCenter) - 1
        End With

        If RetSel < 0 Then
            DataPathAllCopy = -1
            Exit Function
        End If

        Dim SrcName As String = SelType(RetSel)
        Dim DstVer As String = "5.1.0.1"
        Dim DstName As String = "ひとりで家計簿v(Ver." & DstVer & ")"
        AppMsg = SrcName & "用のデータを" & vbNewLine & DstName & _
                "で使えるように取込み(ｲﾝﾎﾟｰﾄ)します。" & vbNewLine & _
                "( " & DstName & "の入力中のデータは全て書き換えられます )" & _
                vbNewLine & vbNewLine & "よろしいですか？"
        frmMSG.MsgFocusNm = 2
        ' Any non-zero result from MsgYesNo is taken as a refusal.
        If frmMSG.MsgYesNo(AppMsg, ImportTitle, Nothing, 2, 0, 0) <> 0 Then
            DataPathAllCopy = -1
            Exit Function
        End If
        Dim FolderDst As String = BaseLib205.SetPathMark(RootDataPath)

        ' Each source type has its own fixed install folder; RetSel 1 is the second menu row.
        If RetSel = 1 Then
            FolderSrc = "c:\205\Quatano\"
            SrcNm = "quatano.exe"
        Else
            FolderSrc = "c:\Program Files\205\quatano\"
            SrcNm = "quatano.exe"
        End If

        If Dir(FolderSrc & SrcNm, FileAttribute.Normal) = "" Then
            MsgBox("フォルダの内容が異常です。処理を中止します。", , ImportTitle)
            DataPathAllCopy = -1
            Exit Function
        End If

        Dim ErrMsg As String = ""
        Dim CopyError As Boolean = False

        Try
            Beep()
            If MsgBox("データの取込み(ｲﾝﾎﾟｰﾄ)を開始します。", MsgBoxStyle.OkCancel) = MsgBoxResult.Cancel Then
                Return -1
            End If

            ' AllFldrCopy throws on the first failing file or folder, and the Catch turns that
            ' into the error message below.
            AllFldrCopy(FolderSrc, FolderDst, True)
        Catch ex As Exception
            CopyError = True
            ErrMsg = ex.Message
        End Try
        If CopyError Then
            ErrMsg = "家計簿ﾃﾞｰﾀの取込み処理に失敗しました。" & vbNewLine & "( " & ErrMsg & " )"
            MsgBox(ErrMsg, MsgBoxStyle.Critical, ImportTitle)
            Return -1
        Else
            AppMsg = "家計簿ﾃﾞｰﾀの取込み処理を完了しました。"
            MsgBox(AppMsg, , ImportTitle)
        End If

        Return 0
    End Function
    ''' <summary>
    ''' Imports data from older program types into the current user's data folder and returns 0, or
    ''' -1 on cancel or failure. The third menu row hands off to DataPathAllCopy. For the other two
    ''' rows, the user confirms and points to the old install folder. The multi-account type then
    ''' chooses the old user's DataN folder through GetOldPsnPath, and the single-account type uses
    ''' Data1. DataPath is backed up with BackUpFolder before anything is written, and failures in
    ''' the copy and conversion steps call RestoreFolder.
    ''' </summary>
    Public Function ConvToV5() As Short
        Const SelMax As Short = 2
        Dim AppMsg As String
        Dim ImportTitle As String = "データのインポート"
        ' SelType has SelMax + 1 entries, which is why the menu is shown with SelMax + 1 rows.
        Dim SelType(SelMax) As String


        SelType(0) = "ひとりで家計簿(通常ﾀｲﾌﾟ：Ver.4 以前)"
        SelType(1) = "ひとりで家計簿Sr(複数口座対応ﾀｲﾌﾟ)"
        SelType(2) = "ひとりで家計簿v(Ver.5.0.0.?)"
        Dim FolderSrc As String
        Dim SrcNm As String
        Dim SrcNm2 As String
        Dim SrcNmExt As String
        Dim RetCod As Short
        Dim RetSel As Short

        With frmSelect
            .SelMenuMsg = "データのインポートをする元プログラムを選択してください" & vbNewLine & _
                        "(クリックするか、↓↑で選択して[実行])"
            RetSel = .SubMenu(ImportTitle, 1, SelMax + 1, SelType, DataGridViewContentAlignment.MiddleCenter) - 1
        End With

        If RetSel < 0 Then
            ConvToV5 = -1
            Exit Function
        End If
        If RetSel = 2 Then
            ConvToV5 = DataPathAllCopy()
            Exit Function
        End If
        Dim SrcName As String = SelType(RetSel)
        Dim DstVer As String = Left("5.1.0.1", InStr("5.1.0.1", ".") - 1)
        Dim DstName As String = "ひとりで家計簿v(Ver." & DstVer & ")"
        Dim FolderDst As String = DataPath

        AppMsg = SrcName & "用のデータを" & vbNewLine & DstName & _
                "で使えるように変換･取込み(ｲﾝﾎﾟｰﾄ)します。" & vbNewLine & _
                "( " & DstName & "の(現在の使用者の)入力中のデータは書き換えられます )" & _
                vbNewLine & vbNewLine & "よろしいですか？"
        frmMSG.MsgFocusNm = 2
        If frmMSG.MsgYesNo(AppMsg, ImportTitle, Nothing, 2, 0, 0) <> 0 Then
            ConvToV5 = -1
            Exit Function
        End If

        If RetSel <> 0 Then
            FolderSrc = "c:\Program Files\hha205Sr\"
            SrcNm = "hha205Sr.exe"
        Else
            FolderSrc = "c:\Program Files\hha205\"
            SrcNm = "hha205.exe"
        End If
        AppMsg = SrcName & "のあるフォルダ(ドライブ)を指定してください。"
        ' If the program file is not in the expected folder, the folder dialog starts from a
        ' broader folder and the message says so.
        If Dir(FolderSrc & SrcNm, FileAttribute.Normal) <> "" Then
            AppMsg = AppMsg & vbNewLine & "（ 特別な場合以外はこのフォルダ名を変更する必要はありません ）"
        Else
            FolderSrc = "c:\Program Files"
            AppMsg = AppMsg & vbNewLine & "（ 通常のフォルダには見当たりません ）"
        End If
        RetCod = BaseLib205.GetDirName2(frmMain, ImportTitle, AppMsg, FolderSrc, 0)
        If RetCod <> 0 Then
            ConvToV5 = -1
            Exit Function
        End If
        FolderSrc = BaseLib205.SetPathMark(RTrim(FolderSrc))

        If RetSel <> 0 Then
            FolderSrc = GetOldPsnPath(FolderSrc)
            If FolderSrc = "" Then
                ConvToV5 = -1
                Exit Function
            End If
        Else
            ' The single-account type keeps its data in a Data1 subfolder, which is added here
            ' unless the user already chose it.
            If Right(FolderSrc, Len("Data1\")) <> "Data1\" Then
                FolderSrc = FolderSrc & "Data1\"
            End If
        End If

        Dim CopyError As Boolean = False
        Dim ErrMsg As String = ""

        Try
            Beep()
            If MsgBox("変換･取込み(ｲﾝﾎﾟｰﾄ)を開始します。", MsgBoxStyle.OkCancel) = MsgBoxResult.Cancel Then
                ConvToV5 = -1
                Exit Function
            End If

            ' The backup is taken after the last confirmation and before the init file is
            ' replaced, so every later write can be undone by RestoreFolder.
            If BackUpFolder(FolderDst) <> 0 Then
                ConvToV5 = -1
                Exit Function
            End If

            ' A fresh init file with default values replaces the current one in the data folder.
            Dim TmpInf As InitStrct
            TmpInf = New InitStrct()
            TmpInf.Initialize()
            InitDefault(TmpInf)

            InitWrite(BaseLib205.LinkPathFile(FolderDst, "INIT.hhv"), TmpInf)


            ' Only the multi-account type needs an ACCOUNT.hha file. It is copied with a .hhv
            ' extension, and its absence is treated as a failure.
            If RetSel <> 0 Then
                SrcNm2 = "ACCOUNT.hha"
                If IO.File.Exists(BaseLib205.LinkPathFile(FolderSrc, SrcNm2)) Then
                    RetCod = CopySub(SrcNm2, FolderSrc, FolderDst, 0, ".hhv")
                    If RetCod < 0 Then
                        RestoreFolder(FolderDst)
                        CopyError = True
                        ErrMsg = "口座情報データのコピーに失敗"
                        Exit Try
                    End If
                Else
                    RestoreFolder(FolderDst)
                    CopyError = True
                    ErrMsg = "口座情報ファイルが見つかりません"
                    Exit Try
                End If
            End If

            Try
                Dim DataDir() As String
                Dim AccDir As String
                Dim SrcDir As String
                ' Multi-account sources have one Acc* folder per account. The single-account
                ' source is treated as one account whose data goes to Acc0.
                If RetSel <> 0 Then
                    DataDir = Directory.GetDirectories(FolderSrc, "Acc*", SearchOption.TopDirectoryOnly)
                Else
                    ReDim DataDir(0)
                    DataDir(0) = "Acc0"
                End If

                For I As Integer = 1 To DataDir.Length
                    If RetSel <> 0 Then
                        SrcDir = DataDir(I - 1)
                    Else
                        SrcDir = FolderSrc
                    End If
                    ' The destination folder takes the last part of the source folder name, e.g.
                    ' Acc3 stays Acc3, and its files are cleared before copying.
                    AccDir = FolderDst & Path.GetFileName(DataDir(I - 1))
                    BaseLib205.DeleteFileAll(AccDir)

                    Dim HhaSrcName As String
                    HhaSrcName = "*.hha"
                    RetCod = CopySub(HhaSrcName, SrcDir, AccDir, 0, "")
                    ' After the .hha copy, the copied INIT.hha is removed from the account folder,
                    ' and the .usr files are copied under their own names.
                    If RetCod = 0 Then
                        If IO.File.Exists(BaseLib205.LinkPathFile(AccDir, "INIT.hha")) Then
                            IO.File.Delete(BaseLib205.LinkPathFile(AccDir, "INIT.hha"))
                        End If
                        SrcNmExt = "*.usr"
                        RetCod = CopySub(SrcNmExt, SrcDir, AccDir, 0, ".usr")
                    End If
                    If RetCod <> 0 Then
                        RestoreFolder(FolderDst)
                        CopyError = True
                        ErrMsg = DstName & "用ﾃﾞｰﾀﾌｫﾙﾀﾞへｺﾋﾟｰ中のｴﾗｰ"
                        Exit Try
                    End If

                    ' If the user declines to pass over a budget failure, the import ends with the
                    ' folder restored and without the failure message below.
                    If ConvBgtData(AccDir) <> 0 Then
                        RestoreFolder(FolderDst)
                        ConvToV5 = -1
                        Exit Function
                    End If
                    Dim MyItem As String
                    Dim MyBrkDn As String
                    Dim MyShop As String
                    Dim PathName As String
                    ' Each table name comes from TbItemFile, TbBrkDnFile or TbShopFile with its
                    ' extension changed to .hha and its folder replaced by this account folder.
                    ' ConvTblData therefore converts the copies just made.
                    BaseLib205.GetPathFile(TbItemFile, PathName, MyItem)
                    MyItem = BaseLib205.ClearPrimName(MyItem) & ".hha"
                    MyItem = BaseLib205.LinkPathFile(AccDir, MyItem)

                    BaseLib205.GetPathFile(TbBrkDnFile, PathName, MyBrkDn)
                    MyBrkDn = BaseLib205.ClearPrimName(MyBrkDn) & ".hha"
                    MyBrkDn = BaseLib205.LinkPathFile(AccDir, MyBrkDn)

                    BaseLib205.GetPathFile(TbShopFile, PathName, MyShop)
                    MyShop = BaseLib205.ClearPrimName(MyShop) & ".hha"
                    MyShop = BaseLib205.LinkPathFile(AccDir, MyShop)

                    If ConvTblData(MyItem, MyBrkDn, MyShop) <> 0 Then
                        RestoreFolder(FolderDst)
                        ConvToV5 = -1
                        Exit Function
                    End If
                Next
                ' The backup is removed only after every account folder has been copied and
                ' converted.
                BaseLib205.DeleteDirectoryAll(BackUpFldr)
            Catch ex As Exception
                RestoreFolder(FolderDst)
                CopyError = True
                ErrMsg = ex.Message
            End Try
        Catch ex As Exception
            ErrMsg = ex.Message
            CopyError = True
        End Try

        If CopyError Then
            ErrMsg = "ひとりで家計簿ﾃﾞｰﾀの変換･取込み処理に失敗しました。" & vbNewLine & "( " & ErrMsg & " )"
            MsgBox(ErrMsg, MsgBoxStyle.Critical, ImportTitle)
            ConvToV5 = -1
            Exit Function
        Else
            AppMsg = "ひとりで家計簿ﾃﾞｰﾀの変換･取込み処理を完了しました。"
            MsgBox(AppMsg, , ImportTitle)
        End If

        ConvToV5 = 0
    End Function
    ''' <summary>
    ''' Reads the old user list from the old system folder, using the file name of
    ''' mdlMain.PsnInfFile with a .hha extension, and lets the user choose. It returns that user's
    ''' folder; for example, choice 2 gives SyspathOld &amp; "Data2\". It returns an empty string on
    ''' cancel or password failure. SyspathOld must end with a separator.
    ''' </summary>
    Private Function GetOldPsnPath(ByVal SyspathOld As String) As String
        Dim PsnInfNm As String
        Dim PathName As String
        Dim PsnInfFile As String
        Dim PsnInfStr As PsnInfStrct
        Dim LoginNm_Old As Short

        BaseLib205.GetPathFile(mdlMain.PsnInfFile, PathName, PsnInfNm)
        PsnInfFile = BaseLib205.ClearPrimName(PsnInfNm) & ".hha"
        PsnInfFile = BaseLib205.LinkPathFile(SyspathOld, PsnInfFile)
        PsnInfStr = New PsnInfStrct()
        mdlPsn.PsnInfRead(PsnInfFile, PsnInfStr)

        LoginNm_Old = PsnInfSlctImport(PsnInfStr)
        If LoginNm_Old < 1 Then
            Return ""
        End If
        Return SyspathOld & "Data" & Format(LoginNm_Old, "") & "\"
    End Function

    ''' <summary>
    ''' Lets the user pick one of the old users and returns the 1-based choice, or -1 on cancel.
    ''' With fewer than 2 users no list is shown: the first user's password, if any, is asked,
    ''' PI.PsnNm is set to 1, and 1 is returned. Otherwise the frmPsn dialog is shown in a loop
    ''' until the user cancels or picks a user whose password check passes.
    ''' </summary>
    Private Function PsnInfSlctImport(ByRef PI As PsnInfStrct) As Short

        Dim PsnInfForm As New frmPsn
        Dim I As Short
        Dim PsnPw As String
        Dim PwErr As Boolean
        Dim ReturnF As Boolean

        If PI.PsnQ < 2 Then
            ' The form was created above but is not needed in this branch, so it is disposed at
            ' once.
            PsnInfForm.Dispose()
            PwErr = False
            PsnPw = BaseLib205.RtrimNull(PI.PsnPw(0))
            If PsnPw <> "" Then
                If frmMSG.PsWdIn2X(PsnPw, 10) <> 0 Then
                    PsnInfSlctImport = -1
                    Exit Function
                End If
            End If
            PI.PsnNm = 1
            PsnInfSlctImport = 1
            Exit Function
        End If

        Beep()

        '使用者選択
        With PsnInfForm
            .SetPsnForm(3, PI.PsnQ)

            .lstPsnName.Items.Clear()
            For I = 0 To PI.PsnQ - 1
                .lstPsnName.Items.Add(BaseLib205.RtrimNull(PI.PsnName(I)))
            Next
            .lstPsnName.SelectedIndex = 0
            .Text = "ひとりで家計簿v"
            BaseLib205.CenterForm(PsnInfForm)

            System.Windows.Forms.Application.DoEvents()
            Do
                ' The dialog sets PsnWorkNm, so it is reset to -1 first and an unchanged value is
                ' handled as cancel. Values other than -1 and 2 show the dialog again.
                PsnWorkNm = -1

                .lstPsnName.Focus()
                PsnInfForm.ShowDialog()

                Select Case PsnWorkNm
                    Case -1 'cancel
                        PsnInfSlctImport = -1
                        ReturnF = True
                        Exit Do
                    Case 2 'OK
                        I = .lstPsnName.SelectedIndex + 1
                        PsnPw = BaseLib205.RtrimNull(PI.PsnPw(I - 1))
                        PwErr = False
                        If PsnPw <> "" Then
                            ' A failed password check leaves PwErr set, so the loop shows the list
                            ' again.
                            If frmMSG.PsWdIn2X(PsnPw, 10) <> 0 Then
                                PwErr = True
                            End If
                        End If
                        If PwErr = False Then
                            PsnInfSlctImport = I
                            Exit Do
                        End If
                End Select
            Loop
        End With

        PsnInfForm.Close()
        PsnInfForm.Dispose()

    End Function

    ''' <summary>
    ''' Rewrites each Bgt*.usr file in Dpath in place, from the old budget layout to the new one.
    ''' Each file's 12 tables are read with the old item counts, 20 and 50 per band. They are copied
    ''' into the shared ItemBgt array, with the unused slots up to ItemDtQ set to -1, and written
    ''' back with BgtWrite. On any error the user is asked whether to go on: 0 is returned when they
    ''' agree and -1 otherwise.
    ''' </summary>
    Private Function ConvBgtData(ByVal Dpath As String) As Short
        Const BgtTblMax As Short = 12

        Dim RetCod As Short
        Dim BudgetTbl(,,) As Integer

        Dim TblNum As Short
        Dim ErrFlag As Boolean
        Dim MsgError As String
        Dim I As Short


        ' BudgetTbl is 12 tables by 2 bands by 50 items, large enough for the larger old band.
        ReDim BudgetTbl(BgtTblMax - 1, 1, 49)

        Dim ItemNmL(1) As Short
        ItemNmL(0) = 20
        ItemNmL(1) = 50
        ErrFlag = False

        Try
            Dim FileName() As String
            Dim Filecnt As Integer

            FileName = Directory.GetFiles(Dpath, "Bgt*.usr", SearchOption.TopDirectoryOnly)
            For Filecnt = 1 To FileName.Length
                RetCod = BgtReadOld(FileName(Filecnt - 1), ItemNmL, BudgetTbl)
                If RetCod <> 0 Then
                    ErrFlag = True
                    Exit Try
                End If

                For TblNum = 1 To BgtTblMax
                    Dim NmBand As Short

                    For NmBand = 0 To 1
                        For I = 1 To ItemNmL(NmBand)
                            ItemBgt(TblNum - 1, NmBand, I - 1) = BudgetTbl(TblNum - 1, NmBand, I - 1)
                        Next
                        For I = ItemNmL(NmBand) + 1 To ItemDtQ(NmBand)
                            ItemBgt(TblNum - 1, NmBand, I - 1) = -1
                        Next
                    Next
                Next
                ' The converted data replaces the old file under the same name.
                RetCod = BgtWrite(0, True, FileName(Filecnt - 1))
                If RetCod <> 0 Then
                    ErrFlag = True
                    Exit Try
                End If
            Next
        Catch ex As Exception
            ErrFlag = True
        End Try
        ' A failure stops at that file, so choosing to go on leaves it and any later files
        ' unconverted.
        If ErrFlag Then
            MsgError = "予算データの変換に失敗しました。" & vbNewLine & "処理を続けますか？"
            If frmMSG.MsgYesNo(MsgError, "予算データ変換", Nothing, 0, 0, 0) = 0 Then
                Return 0
            Else
                Return -1
            End If
        End If
        Return 0
    End Function
End Module
