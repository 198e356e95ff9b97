' Reads and writes the application's lookup tables: an item-name text file holding two
' registration counts plus IDs and names for two groups, and random-access files of 200
' fixed-length shop-type and breakdown records. Read functions fill arrays the caller allocates,
' and some substitute default records when a file is missing or short. Write functions store a
' whole table or one record. The Old variants use record types whose defaults fill 50 entries
' instead of 100, and they never write to disk. Results are 0 for success, 1 when defaults were
' created, and -1 when any exception is caught.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports System.IO
Module mdlTbl

    '------------------------------------------------------------------------------------------------
    '   ユーザ項目の読み込み
    '------------------------------------------------------------------------------------------------
    Public Function MxItemRead(ByVal FileName As String, _
                               ByRef RegQ As Short(), _
                               ByRef ID(,) As Short, _
                               ByRef data(,) As String) As Short
        Dim work(-1) As String
        Dim fno As Integer
        Dim nm As Short
        Dim I, k, RecNo As Short

        fno = FreeFile()
        Try
            If Dir(FileName) = "" Then                                                  '存在しないならば
                MxItemRead = -1
                Exit Function
            End If

            ' The file is read line by line into work, which TextRead sizes. 402 equals 2 + 2 ×
            ' 200, which matches the layout MxItemWrite produces when the two group counts in
            ' ItemDtQ total 200.
            nm = TextRead(FileName, work, "項目名ファイル", 1)
            If nm <> 402 Then
                Throw New Exception("項目名ファイルの内容が異常です")
            End If

            RecNo = 0
            ' With Option Strict Off, each text line is converted implicitly to Short. A
            ' non-numeric line throws, and the Catch turns that into -1.
            RegQ(0) = work(RecNo)
            RecNo = RecNo + 1
            RegQ(1) = work(RecNo)

            For k = 0 To (1)
                For I = 1 To ItemDtQ(k)
                    RecNo = RecNo + 1
                    ID(k, I - 1) = work(RecNo)
                Next
            Next k

            For k = 0 To (1)
                For I = 1 To ItemDtQ(k)
                    RecNo = RecNo + 1
                    data(k, I - 1) = work(RecNo)
                Next
            Next k

            MxItemRead = 0
        Catch ex As Exception
            MxItemRead = -1
        End Try

    End Function

    Public Function MxItemReadOld(ByVal FileName As String, _
                                  ByVal ItemDtQold() As Short, _
                                  ByRef RegQ As Short(), _
                                  ByRef ID(,) As Short, _
                                  ByRef data(,) As String)
        Dim work(-1) As String
        Dim fno As Integer
        Dim nm As Short
        Dim I, k, RecNo As Short
        Dim Max As Short

        fno = FreeFile()
        ' Max is the total entry count of the older layout. It is used to check the line count, 2
        ' + 2 × Max, so files written with different group sizes can still be loaded.
        Max = ItemDtQold(0) + ItemDtQold(1)
        Try
            If Dir(FileName) = "" Then                                                  '存在しないならば
                MxItemReadOld = -1
                Exit Function
            End If

            nm = TextRead(FileName, work, "項目名ファイル", 1)
            If nm <> (2 + Max * 2) Then
                Throw New Exception("項目名ファイルの内容が異常です")
            End If

            RecNo = 0
            RegQ(0) = work(RecNo)
            RecNo = RecNo + 1
            RegQ(1) = work(RecNo)

            For k = 0 To (1)
                For I = 1 To ItemDtQold(k)
                    RecNo = RecNo + 1
                    ID(k, I - 1) = work(RecNo)
                Next
            Next k

            For k = 0 To (1)
                For I = 1 To ItemDtQold(k)
                    RecNo = RecNo + 1
                    data(k, I - 1) = work(RecNo)
                Next
            Next k

            MxItemReadOld = 0
        Catch ex As Exception
            MxItemReadOld = -1
        End Try

    End Function

    Public Function MxItemWrite(ByVal FileName As String, _
                                ByVal RegQ As Short(), _
                                ByVal ID(,) As Short, _
                                ByVal data(,) As String) As Short
        ' There is one slot per count, ID and name, for 2 + 2N lines, where N is ItemDtQ(0) +
        ' ItemDtQ(1). The declared upper bound leaves one extra slot at the end.
        Dim work(1 + 1 + (ItemDtQ(0) + ItemDtQ(1)) * 2) As String
        Dim I, k, RecNo As Short

        Try
            RecNo = 0
            work(RecNo) = RegQ(0)
            RecNo = RecNo + 1
            work(RecNo) = RegQ(1)

            For k = 0 To 1
                For I = 1 To ItemDtQ(k)
                    RecNo = RecNo + 1
                    ' Short IDs are stored as strings through implicit conversion, mirroring the
                    ' conversion MxItemRead does in reverse.
                    work(RecNo) = ID(k, I - 1)
                Next
            Next k

            For k = 0 To 1
                For I = 1 To ItemDtQ(k)
                    RecNo = RecNo + 1
                    work(RecNo) = data(k, I - 1)
                Next
            Next k

            ' RecNo + 1 is the number of lines actually filled. For counts 3 and 2 that is 12.
            TextWrite(FileName, work, "項目名ファイル", RecNo + 1, False)

            MxItemWrite = 0
        Catch ex As Exception
            MxItemWrite = -1
        End Try

    End Function

    '---------------------------------------------------------------------------------------------------------
    '   業態　取得
    '--------------------------------------------------------------------------------------------------------
    Public Function ShopAllRead(ByVal FileName As String, _
                                ByRef SP() As ShopType) As Short
        Dim fno As Integer = FreeFile()
        Dim RecordNo As Short
        Dim wFileLen As Integer
        Try
            Dim pFile As New System.IO.FileInfo(FileName)
            If pFile.Exists = True Then
                fno = FreeFile()
                ' The record length is the size of one ShopType. Record numbers in FileGet and
                ' FilePut are 1-based, while SP is 0-based, hence RecordNo - 1 throughout.
                FileOpen(fno, FileName, OpenMode.Random, , , Len(SP(0)))
                ' This is the whole-record count. CInt rounds, so a trailing partial record can be
                ' counted as present.
                wFileLen = CInt(pFile.Length / Len(SP(0)))
                ' SP must hold at least 200 elements. Existing records are loaded. Records past
                ' the end of the file get defaults and are written back, so a file with 150
                ' records is extended to 200 and still returns 0.
                For RecordNo = 1 To 200
                    If RecordNo > wFileLen Then
                        GetNewShop(SP(RecordNo - 1))
                        FilePut(fno, SP(RecordNo - 1), RecordNo)
                    Else
                        FileGet(fno, SP(RecordNo - 1), RecordNo)
                    End If
                Next
                FileClose(fno)
                ShopAllRead = 0
            Else
                ' The missing file is created and filled with 200 default records. The return
                ' value of 1 tells the caller the data is new.
                FileOpen(fno, FileName, OpenMode.Random, , , Len(SP(0)))

                For RecordNo = 1 To 200
                    GetNewShop(SP(RecordNo - 1))
                    FilePut(fno, SP(RecordNo - 1), RecordNo)
                Next
                FileClose(fno)
                ShopAllRead = 1
            End If
        Catch ex As Exception
            ' The file number is closed on any failure, so an exception part-way through does not
            ' leave the handle open.
            FileClose(fno)
            ShopAllRead = -1
        End Try

    End Function

    Public Function ShopAllReadOld(ByVal FileName As String, _
                                    ByRef SP() As ShopTypeOld) As Short
        Dim fno As Integer = FreeFile()
        Dim wFileLen As Integer
        Dim I As Short

        ' The record count comes from the caller's array bound rather than the fixed 200. This
        ' lets the older layout be loaded into an array of any size.
        Dim Max As Short = UBound(SP) + 1

        Try
            Dim pFile As New System.IO.FileInfo(FileName)
            If pFile.Exists = True Then
                fno = FreeFile()
                FileOpen(fno, FileName, OpenMode.Random, , , Len(SP(0)))
                wFileLen = CInt(pFile.Length / Len(SP(0)))
                For I = 1 To Max
                    ' Short or missing files get default records only in memory. Unlike
                    ' ShopAllRead, nothing is written back and no file is created.
                    If I > wFileLen Then
                        GetNewShopOld(SP(I - 1))
                    Else
                        FileGet(fno, SP(I - 1), I)
                    End If
                Next
                FileClose(fno)
                ShopAllReadOld = 0
            Else
                For I = 1 To Max
                    GetNewShopOld(SP(I - 1))
                Next
                ShopAllReadOld = 1
            End If
        Catch ex As Exception
            FileClose(fno)
            ShopAllReadOld = -1
        End Try

    End Function

    Public Function ShopAllWrite(ByVal FileName As String, _
                                    ByVal sp() As ShopType) As Short
        Dim fno As Integer = FreeFile()
        Dim RecordNo As Short


        Try
            ' The table is overwritten record by record, from 1 to 200. sp must contain at least
            ' 200 elements.
            FileOpen(fno, FileName, OpenMode.Random, , , Len(sp(0)))
            For RecordNo = 1 To 200
                FilePut(fno, sp(RecordNo - 1), RecordNo)
            Next
            FileClose(fno)
            ShopAllWrite = 0
        Catch ex As Exception
            FileClose(fno)
            ShopAllWrite = -1
        End Try
    End Function

    '---------------------------------------------------------------------------------------------------------
    '   業態　書き込み（一レコード）
    '--------------------------------------------------------------------------------------------------------
    Public Function ShopWrite(ByVal FileName As String, _
                              ByVal nm As Short, _
                              ByVal sp() As ShopType) As Short
        Dim fno As Integer = FreeFile()

        Try
            ' nm is the 1-based record number. Only that record in the file changes, and the
            ' others keep their stored contents. nm below 1 or beyond sp's bound throws and
            ' returns -1.
            FileOpen(fno, FileName, OpenMode.Random, , , Len(sp(0)))
            FilePut(fno, sp(nm - 1), nm)
            FileClose(fno)
            Return 0
        Catch ex As Exception
            FileClose(fno)
            Return -1
        End Try
    End Function

    '-----------------------------------------------------------------
    '   費目種類読込み
    '-----------------------------------------------------------------
    Public Function BrkDnAllRead(ByVal FileName As String, _
                                 ByRef BD() As BrkDnType) As Short
        Dim fno As Integer = FreeFile()
        Dim RecordNo As Short
        Dim wFileLen As Integer

        Try
            Dim pFile As New System.IO.FileInfo(FileName)
            If pFile.Exists = True Then
                fno = FreeFile()
                FileOpen(fno, FileName, OpenMode.Random, , , Len(BD(0)))
                ' Same record counting as ShopAllRead, using the BrkDnType record length.
                wFileLen = CInt(pFile.Length / Len(BD(0)))
                ' Same extend-to-200 behaviour as ShopAllRead. Missing trailing records are
                ' defaulted and appended to the file.
                For RecordNo = 1 To 200
                    If RecordNo > wFileLen Then
                        GetNewBrkDn(BD(RecordNo - 1))
                        FilePut(fno, BD(RecordNo - 1), RecordNo)
                    Else
                        FileGet(fno, BD(RecordNo - 1), RecordNo)
                    End If
                Next
                FileClose(fno)
                BrkDnAllRead = 0
            Else
                ' A missing file is created with 200 default breakdown records, and the function
                ' returns 1.
                FileOpen(fno, FileName, OpenMode.Random, , , Len(BD(0)))

                For RecordNo = 1 To 200
                    GetNewBrkDn(BD(RecordNo - 1))
                    FilePut(fno, BD(RecordNo - 1), RecordNo)
                Next
                FileClose(fno)
                BrkDnAllRead = 1
            End If
        Catch ex As Exception
            FileClose(fno)
            Return -1
        End Try
    End Function

    Public Function BrkDnAllReadOld(ByVal FileName As String, _
                                    ByRef BD() As BrkDnTypeOld) As Short
        Dim fno As Integer = FreeFile()
        Dim wFileLen As Integer
        Dim I As Short

        ' As in ShopAllReadOld, the caller's array decides how many records are read. Defaults are
        ' applied in memory only.
        Dim Max As Short = UBound(BD) + 1

        Try
            Dim pFile As New System.IO.FileInfo(FileName)
            If pFile.Exists = True Then
                fno = FreeFile()
                FileOpen(fno, FileName, OpenMode.Random, , , Len(BD(0)))
                wFileLen = CInt(pFile.Length / Len(BD(0)))
                For I = 1 To Max
                    If I > wFileLen Then
                        GetNewBrkDnOld(BD(I - 1))
                    Else
                        FileGet(fno, BD(I - 1), I)
                    End If
                Next
                FileClose(fno)
                BrkDnAllReadOld = 0
            Else
                For I = 1 To Max
                    GetNewBrkDnOld(BD(I - 1))
                Next
                BrkDnAllReadOld = 1
            End If
        Catch ex As Exception
            FileClose(fno)
            BrkDnAllReadOld = -1
        End Try

    End Function
    '-----------------------------------------------------------------
    '   費目種類書込み
    '-----------------------------------------------------------------
    Public Function BrkDnAllWrite(ByVal FileName As String, _
                                  ByVal BD() As BrkDnType) As Short
        Dim fno As Integer = FreeFile()
        Dim RecordNo As Short

        Try
            ' The full 200-record breakdown table is rewritten. Each record goes to position
            ' RecordNo, taken from element RecordNo - 1.
            FileOpen(fno, FileName, OpenMode.Random, , , Len(BD(0)))
            For RecordNo = 1 To 200
                FilePut(fno, BD(RecordNo - 1), RecordNo)
            Next
            FileClose(fno)
            Return 0
        Catch ex As Exception
            FileClose(fno)
            Return -1
        End Try
    End Function

    Public Function BrkDnWrite(ByVal FileName As String, _
                               ByVal nm As Short, _
                               ByVal BD() As BrkDnType) As Short
        Dim fno As Integer = FreeFile()

        Try
            ' Writes only record nm, taken from BD(nm - 1), leaving the rest of the file
            ' untouched.
            FileOpen(fno, FileName, OpenMode.Random, , , Len(BD(0)))
            FilePut(fno, BD(nm - 1), nm)
            FileClose(fno)
            Return 0
        Catch ex As Exception
            FileClose(fno)
            Return -1
        End Try
    End Function

    '-----------------------------------------------------------------
    '   費目種類　新規作成
    '-----------------------------------------------------------------
    Public Sub GetNewBrkDn(ByRef BD As BrkDnType)
        Dim RecordNo As Short
        ' Entries are numbered 1 to 100, and every name is set to 40 spaces. The name width here
        ' (40) differs from shop names (30).
        For RecordNo = 1 To 100
            BD.ID(RecordNo - 1) = RecordNo
            BD.nam(RecordNo - 1) = Space(40)
        Next
        ' RegQ = 1 marks one entry as registered, the first one, named "その他", so a new record
        ' starts with a single usable category.
        BD.RegQ = 1
        BD.nam(0) = "その他"
    End Sub


    '-----------------------------------------------------------------
    '   店舗名　新規作成
    '-----------------------------------------------------------------
    Public Sub GetNewShop(ByRef sp As ShopType)
        Dim RecordNo As Short
        ' Shop entries are numbered 1 to 100 with 30-space names. Only the first entry gets a real
        ' name, and RegQ counts it as the one registered entry.
        For RecordNo = 1 To 100
            sp.ID(RecordNo - 1) = RecordNo
            sp.nam(RecordNo - 1) = Space(30)
        Next
        sp.RegQ = 1
        sp.nam(0) = "その他"
    End Sub

    '-----------------------------------------------------------------
    '   費目種類　新規作成(バージョンアップ対応）
    '-----------------------------------------------------------------
    Public Sub GetNewBrkDnOld(ByRef BD As BrkDnTypeOld)
        Dim RecordNo As Short
        ' The older breakdown record is filled for 50 entries instead of 100. Otherwise the
        ' defaults match GetNewBrkDn.
        For RecordNo = 1 To 50
            BD.ID(RecordNo - 1) = RecordNo
            BD.nam(RecordNo - 1) = Space(40)
        Next
        BD.RegQ = 1
        BD.nam(0) = "その他"
    End Sub


    '-----------------------------------------------------------------
    '   店舗名　新規作成 (バージョンアップ対応)
    '-----------------------------------------------------------------
    Public Sub GetNewShopOld(ByRef SP As ShopTypeOld)
        Dim RecordNo As Short
        ' The older shop record is filled for 50 entries, with the same ID numbering, 30-space
        ' names and single "その他" entry as GetNewShop.
        For RecordNo = 1 To 50
            SP.ID(RecordNo - 1) = RecordNo
            SP.nam(RecordNo - 1) = Space(30)
        Next
        SP.RegQ = 1
        SP.nam(0) = "その他"
    End Sub

End Module
