' Keeps an index of registered names in a file of fixed-length slots, held in memory as one byte
' array Bfr of 1-based slots of IdLen bytes each. Each slot holds the name in its first NamLen
' bytes and one or two 2-byte record numbers at its end, which point into a separate data file.
' Live entries fill slots 1 to regQ. Slots regQ+1 to dtQ are deleted slots: their first byte is
' IdDelMark and GetNewRec reuses their record numbers. IdRead loads the array, the search, store,
' delete, sort and list routines change it in memory, and IdWrite writes it back whole.
Option Strict Off
Option Explicit On

Module mdlID

    ''' <summary>
    ''' Written over the first byte of a slot to mark it deleted; IdRead finds the live count by it.
    ''' </summary>
    Private Const IdDelMark As Short = &H7FS    'デリートマーク

    ''' <summary>
    ''' flnam is the index file path, maxq the most live entries allowed, dtQ the slots in the file,
    ''' regQ the live entries, IdLen the bytes per slot, and NamLen the name bytes at the start of
    ''' each slot.
    ''' </summary>
    Structure IdStrct
        Dim flnam As String
        Dim maxq As Short
        Dim dtQ As Short
        Dim regQ As Short
        Dim IdLen As Short
        Dim NamLen As Short
    End Structure
    '******************************************************************************
    '*      登録ナンバーデータ読み込み関数
    '*      INPUT :
    '*      OUTPUT:　dtQ,regQ,
    '******************************************************************************
    Public Function IdRead(ByRef ID As IdStrct, ByRef Bfr() As Byte) As Short
        Dim idq As Short
        Dim ifn, i As Short
        Dim recleng As Integer
        Dim tmpFlnam As String
        Dim data() As Byte = Nothing
        Dim size As Short

        recleng = ID.IdLen
        tmpFlnam = ID.flnam

        ' A missing file gives an empty index: both counts are zero and Bfr is set to Nothing
        ' below.
        If Dir(tmpFlnam) = "" Then
            ID.dtQ = 0
            ID.regQ = 0
        Else
            ifn = FreeFile()
            FileOpen(ifn, tmpFlnam, OpenMode.Binary)
            size = CShort(LOF(ifn) / recleng)
            ReDim Bfr(size * recleng - 1)
            FileGet(ifn, Bfr)
            FileClose(ifn)
            ID.dtQ = size
            ' Scans from the last slot down and stops at the first slot not marked deleted. For
            ' example, 5 slots with slots 4 and 5 marked give regQ = 3; if every slot is marked,
            ' the loop leaves i = 0.
            For i = size To 1 Step -1
                If (Bfr(CInt((i - 1) * recleng))) <> IdDelMark Then Exit For
            Next
            idq = i
            ID.regQ = idq
        End If

        If ID.dtQ = 0 Then
            Bfr = Nothing
        End If
        IdRead = ID.regQ
    End Function
    ''' <summary>
    ''' Reads as IdRead does, but through a buffer data that is one element longer, copying its
    ''' elements from index 1 onward into Bfr, then writes Bfr back to the file.
    ''' </summary>
    Public Function IdReadReWrite(ByRef ID As IdStrct, ByRef Bfr() As Byte) As Short
        Dim idq As Short
        Dim ifn, i As Short
        Dim recleng As Integer
        Dim tmpFlnam As String
        Dim data() As Byte = Nothing
        Dim size As Short

        recleng = ID.IdLen
        tmpFlnam = ID.flnam

        If Dir(tmpFlnam) = "" Then
            ID.dtQ = 0
            ID.regQ = 0
            Stop
        Else
            ifn = FreeFile()
            FileOpen(ifn, tmpFlnam, OpenMode.Binary)
            size = CShort(LOF(ifn) / recleng)
            ReDim Bfr(size * recleng - 1)
            ReDim data(size * recleng)
            FileGet(ifn, data)
            FileClose(ifn)
            For i = 1 To size * recleng
                Bfr(i - 1) = data(i)
            Next
            ID.dtQ = size
            For i = size To 1 Step -1
                If (Bfr(CInt((i - 1) * recleng))) <> IdDelMark Then Exit For
            Next
            idq = i
            ID.regQ = idq
        End If
        If IdWrite(ID, Bfr) Then Stop

        If ID.dtQ = 0 Then
            Bfr = Nothing
        End If
        IdReadReWrite = ID.regQ
    End Function
    '******************************************************************************
    '*      登録ナンバーデータ書き込み関数
    '*      INPUT :
    '*      OUTPUT:
    '******************************************************************************
    Public Function IdWrite(ByRef ID As IdStrct, ByRef Bfr() As Byte) As Short
        Dim ifn As Short
        Dim tmpFlnam As String
        ' With no slots nothing is written and 0 is returned; otherwise the whole array is written
        ' from the start of the file and False (0) is returned.
        If ID.dtQ = 0 Then
            Exit Function
        End If
        ifn = FreeFile()
        tmpFlnam = ID.flnam

        FileOpen(ifn, tmpFlnam, OpenMode.Binary)
        FilePut(ifn, Bfr)
        FileClose(ifn)
        IdWrite = False
    End Function
    '******************************************************************************
    '*      登録ナンバーから対応データナンバーを検索する関数
    '*      INPUT :
    '*      OUTPUT:
    '******************************************************************************
    Public Function GetRecnm(ByRef ID As IdStrct, ByRef Bfr() As Byte, ByRef idnm As Short) As Short
        Dim recno As Short
        Dim qq As Integer
        Dim i As Integer
        Dim cvs(2) As Byte

        ' Accepts any slot up to dtQ, including deleted ones, which is how GetNewRec reads a free
        ' slot's record number.
        If (idnm < 1 Or idnm > ID.dtQ) Then
            GetRecnm = 0
            Exit Function
        End If

        ' qq is the offset just past slot idnm, so the two bytes before it are the slot's last
        ' two; for example, IdLen 20 and idnm 3 read Bfr(58) and Bfr(59).
        qq = CInt(idnm) * ID.IdLen
        cvs(1) = Bfr(qq - 2)
        cvs(2) = Bfr(qq - 1)
        i = recno
        ' The bytes go in cvs(1) and cvs(2), the same positions IdMake fills from CnvMki.
        CnvCvi(i, cvs)
        recno = i
        GetRecnm = recno
    End Function
    Public Function GetRecnm2(ByRef ID As IdStrct, ByRef Bfr() As Byte, ByRef idnm As Short) As Short
        Dim recno As Short
        Dim qq As Integer
        Dim i As Integer
        Dim cvs(2) As Byte

        ' Accepts only live slots and reads the key 4 and 3 bytes before the slot end, where
        ' IdMake2 stores rec1.
        If (idnm < 1 Or idnm > ID.regQ) Then
            GetRecnm2 = 0
            Exit Function
        End If

        qq = CInt(idnm) * ID.IdLen
        cvs(1) = Bfr(qq - 4)
        cvs(2) = Bfr(qq - 3)
        i = recno
        CnvCvi(i, cvs)
        recno = i
        GetRecnm2 = recno
    End Function
    '******************************************************************************
    '*      新規登録なら、新規データ登録位置を返す
    '*      INPUT :
    '*      OUTPUT:
    '******************************************************************************
    Public Function GetNewRec(ByRef ID As IdStrct, ByRef Bfr() As Byte) As Short
        ' Returns 0 when regQ has reached maxq. When no deleted slot remains it appends slot
        ' dtQ+1; otherwise it reuses the record number held in the first deleted slot, regQ+1.
        If ID.regQ >= ID.maxq Then
            GetNewRec = 0
            Exit Function
        ElseIf ID.regQ >= ID.dtQ Then
            GetNewRec = ID.dtQ + 1
        Else
            GetNewRec = GetRecnm(ID, Bfr, ID.regQ + 1)
        End If
    End Function
    '******************************************************************************
    '*      登録データ削除実行関数
    '*      INPUT :
    '*      OUTPUT:
    '******************************************************************************
    Public Sub RegDataDel(ByRef dtFile As String, ByRef ID As IdStrct, ByRef Bfr() As Byte, ByRef nm As Short)
        ' Removing the last live entry deletes both the data file and the index file, instead of
        ' keeping a file of deleted slots.
        If ID.regQ < 2 Then
            FileClear(dtFile, ID, Bfr)
            Exit Sub
        End If
        IdDel(ID, Bfr, nm)
        Call IdWrite(ID, Bfr)
    End Sub
    '******************************************************************************
    '*      登録ナンバー削除関数
    '*      INPUT :
    '*      OUTPUT:
    '******************************************************************************
    Public Sub IdDel(ByRef ID As IdStrct, ByRef Bfr() As Byte, ByRef nm As Short)
        ' Marks slot nm, moves it to the end of the live region and shrinks regQ, so it becomes
        ' the first free slot. For example, with regQ 4 and nm 2, old slots 3 and 4 shift to 2 and
        ' 3, the marked slot lands in 4, and regQ becomes 3.
        Bfr(CInt((nm - 1) * ID.IdLen)) = IdDelMark
        IdMove(ID, Bfr, nm, ID.regQ)
        ID.regQ = ID.regQ - 1
    End Sub
    '******************************************************************************
    '*      登録ナンバー移動関数
    '*      INPUT : IntNm1 from
    '             : IntNm2 to
    '*      OUTPUT:
    '******************************************************************************
    Public Sub IdMove(ByRef ID As IdStrct, ByRef Bfr() As Byte, ByRef IntNm1 As Short, ByRef IntNm2 As Short)

        Dim i As Integer
        Dim ct As Integer
        Dim k As Integer

        Dim iLen As Integer

        ' Moves one slot from IntNm1 to IntNm2 (both 1-based) and shifts the slots in between one
        ' place toward the gap.
        iLen = ID.IdLen

        Dim tmps(iLen - 1) As Byte
        If (IntNm1 = IntNm2) Then Exit Sub

        ' The moving slot is copied out first because the shifts below overwrite its bytes.
        For i = 0 To iLen - 1
            tmps(i) = Bfr(CInt((IntNm1 - 1) * iLen + i))
        Next i

        ' Moving toward the end copies forward and moving toward the start copies backward, so no
        ' slot is overwritten before it is read. For example, moving 4 to 2 copies slot 3 to 4,
        ' then slot 2 to 3, then puts the saved slot in 2.
        If (IntNm1 < IntNm2) Then
            For ct = IntNm1 To IntNm2 - 1
                For i = 0 To iLen - 1
                    Bfr(CInt((ct - 1) * iLen + i)) = Bfr(CInt(ct * iLen + i))
                Next
            Next ct
        Else
            For ct = IntNm1 - 1 To IntNm2 Step -1
                For i = 0 To iLen - 1
                    Bfr(CInt(ct * iLen + i)) = Bfr(CInt((ct - 1) * iLen + i))
                Next
            Next ct
        End If

        For i = 0 To iLen - 1
            Bfr(CInt((IntNm2 - 1) * iLen + i)) = tmps(i)
        Next i

    End Sub
    '******************************************************************************
    '*      登録ナンバーソート関数
    '*      INPUT :
    '*      OUTPUT:
    '******************************************************************************
    Public Sub IdSort(ByRef ID As IdStrct, ByRef Bfr() As Byte, ByRef mode As Short)
        Dim i As Short
        Dim srch_i As Short
        Dim i0 As Short
        Dim i1 As Short
        Dim chksgn As Short
        Dim chksgn1 As Short

        Dim idLen As Integer
        Dim srctxt, srctxt1 As String
        idLen = ID.IdLen
        ' A mode below 1 leaves the order unchanged, mode 2 sorts names descending, and any other
        ' mode sorts ascending; only live slots 1 to regQ take part.
        If (mode < 1) Then Exit Sub
        Do
            chksgn1 = 0
            ' For each slot from the end, steps back past the earlier slots that are out of order
            ' with it and moves it in front of them; passes repeat until one pass makes no move.
            For i1 = ID.regQ To 2 Step -1

                srctxt = ConvToUnicode(MidByte(Bfr, idLen * (i1 - 1) + 1, ID.NamLen))
                i0 = 0
                srch_i = i1 - 1
                While (srch_i > 0)
                    srctxt1 = ConvToUnicode(MidByte(Bfr, idLen * (srch_i - 1) + 1, ID.NamLen))

                    If (mode = 2) Then
                        If (srctxt1 >= srctxt) Then
                            Exit While
                        End If
                    Else
                        If (srctxt1 <= srctxt) Then
                            Exit While
                        End If
                    End If
                    i0 = i0 + 1
                    srch_i = srch_i - 1
                End While
                If (i0 <> 0) Then
                    IdMove(ID, Bfr, i1, srch_i + 1)
                    chksgn1 = 1
                End If
            Next i1
        Loop While (chksgn1 <> 0)

    End Sub
    Public Function IdSrch(ByRef ID As IdStrct, ByRef Bfr() As Byte, ByRef srch As String, ByRef flg As Short, ByRef idnm As Short, ByRef rec As Short) As Short
        Dim BytesrchWk As Byte

        Dim i As Short
        Dim srch_i As Short
        Dim idnm_wk As Short
        Dim i0 As Short
        Dim i1 As Short
        Dim chksgn As Short

        Dim srctxt1 As String


        Dim idLen As Integer
        Dim homembytef As Boolean

        idLen = ID.IdLen

        ' Search bytes are compared against the start of each live slot, so only their own length
        ' counts: "AB" matches a name "ABC".
        Dim BytesrchTmp() As Byte = ConvToByte(srch)
        chksgn = 0
        srch_i = ID.regQ

        If srch_i < 1 Then
            idnm_wk = 1
            chksgn = 1
        ElseIf flg = 0 Then
            For idnm_wk = 1 To srch_i
                For i = LBound(BytesrchTmp) To UBound(BytesrchTmp)
                    BytesrchWk = Bfr(CInt((idnm_wk - 1) * idLen + i))
                    ' A space in the search text also matches a zero byte, the padding IdMake
                    ' leaves after a short name.
                    If (BytesrchTmp(i) <> BytesrchWk) AndAlso Not (BytesrchTmp(i) = &H20 And BytesrchWk = 0) Then Exit For
                Next i
                ' Completing the byte loop leaves i above UBound, which means every search byte
                ' matched.
                If (i > UBound(BytesrchTmp)) Then Exit For
            Next idnm_wk
            ' When nothing matches, idnm becomes regQ+1 and rec becomes the slot that GetNewRec
            ' gives.
            If idnm_wk > srch_i Then
                chksgn = 1
                idnm_wk = srch_i + 1
            End If

        End If

        idnm = idnm_wk
        ' A result of 1 means no match (or an empty index) and rec is where a new entry would go;
        ' 0 means idnm is the matching slot and rec its record number.
        If (chksgn) Then
            rec = GetNewRec(ID, Bfr)
        Else
            rec = GetRecnm(ID, Bfr, idnm)

        End If
        IdSrch = chksgn
    End Function

    Public Sub FileClear(ByRef file As String, ByRef ID As IdStrct, ByRef Bfr() As Byte)
        ' Errors are ignored so a missing file does not stop the counts from being reset.
        On Error Resume Next
        Kill(file)
        Kill(ID.flnam)
        ID.dtQ = 0
        ID.regQ = 0
        Bfr = Nothing
    End Sub
    '******************************************************************************
    '*      登録ナンバー格納関数
    '*      INPUT :
    '*      OUTPUT:
    '******************************************************************************
    Public Sub IdStore(ByRef ID As IdStrct, ByRef Bfr() As Byte, ByRef idnm As Short, ByRef nam As String, ByRef rec As Short)
        Dim size As Integer
        Dim idLen As Integer
        Dim tmpsBfr() As Byte

        Dim i As Integer
        Dim move As Integer

        idLen = ID.IdLen
        ' move is the byte offset just past slot idnm. A slot beyond dtQ grows the array with
        ' Preserve; for example, IdLen 20 and idnm 6 grow it to 120 bytes and the slot fills bytes
        ' 100 to 119. dtQ and regQ are left unchanged.
        move = CInt(idnm) * ID.IdLen
        If idnm > ID.dtQ Then
            ReDim Preserve Bfr(move - 1)
        End If
        tmpsBfr = IdMake(ID, nam, rec)
        move = move - idLen
        For i = 0 To idLen - 1
            Bfr(CInt(move + i)) = tmpsBfr(i)
        Next
    End Sub
    '******************************************************************************
    '*      登録ナンバー格納関数（第２キー付）
    '*      INPUT : int idnm 登録ナンバー
    '*　            char *nam 登録名称
    '*　            int rec1 第１キー
    '*　            int rec2 第２キー
    '*      OUTPUT:
    '******************************************************************************
    Public Sub IdStore2(ByRef ID As IdStrct, ByRef Bfr() As Byte, ByRef idnm As Short, ByRef nam As String, ByRef rec1 As Short, ByRef rec2 As Short)
        Dim size As Integer
        Dim idLen As Integer
        Dim tmpsBfr() As Byte

        Dim i As Integer
        Dim move As Integer

        idLen = ID.IdLen
        ' Works as IdStore does, but the slot carries the two keys that IdMake2 builds.
        move = idnm * idLen
        If idnm > ID.dtQ Then
            ReDim Preserve Bfr(move - 1)
        End If
        tmpsBfr = IdMake2(ID, nam, rec1, rec2)

        move = move - idLen
        For i = 0 To idLen - 1
            Bfr(CInt(move + i)) = tmpsBfr(i)
        Next
    End Sub
    Private Function IdMake(ByRef ID As IdStrct, ByRef nam As String, ByRef rec As Short) As Byte()
        Dim i As Integer
        Dim cvs(2) As Byte
        Dim tmds() As Byte

        Dim cvtmp As Integer

        cvtmp = rec
        CnvMki(cvtmp, cvs)
        rec = cvtmp
        ' The name is cut to NamLen by LeftAsc, turned into bytes, and zero-padded to IdLen by
        ' ReDim Preserve. The record number from CnvMki goes in the last two bytes, where GetRecnm
        ' reads it.
        Dim tmpstr As String = LeftAsc(nam, ID.NamLen)
        tmds = ConvToByte(tmpstr)
        ReDim Preserve tmds(ID.IdLen - 1)
        tmds(ID.IdLen - 2) = cvs(1)
        tmds(ID.IdLen - 1) = cvs(2)
        IdMake = tmds
    End Function
    Private Function IdMake2(ByRef ID As IdStrct, ByRef nam As String, ByRef rec1 As Short, ByRef rec2 As Short) As Byte()
        Dim i As Integer
        Dim cvs(2) As Byte
        Dim tmds() As Byte

        Dim cvtmp As Integer
        Dim tmpstr As String = LeftAsc(nam, ID.NamLen)
        tmds = ConvToByte(tmpstr)
        ReDim Preserve tmds(ID.IdLen - 1)

        cvtmp = rec1
        CnvMki(cvtmp, cvs)
        rec1 = cvtmp
        ' rec1 fills the bytes 4 and 3 before the slot end, which GetRecnm2 reads; rec2 fills the
        ' last two, which GetRecnm reads.
        tmds(ID.IdLen - 4) = cvs(1)
        tmds(ID.IdLen - 3) = cvs(2)
        cvtmp = rec2
        CnvMki(cvtmp, cvs)
        rec2 = cvtmp
        tmds(ID.IdLen - 2) = cvs(1)
        tmds(ID.IdLen - 1) = cvs(2)
        IdMake2 = tmds
    End Function

    Public Function IdList(ByRef ID As IdStrct, ByRef Bfr() As Byte, ByRef ttl As String, ByRef LstNm As Short, ByRef Smode As Short) As Short
        'OutPut:INT rtCode
        Dim ret As Short
        Dim i As Short
        Dim lp As Integer
        Dim idLen As Integer
        '-------------------------------------------------------------------
        Dim slist(,) As String
        Dim pos, size1(0) As Short
        Dim columns() As String

        ' An empty index returns 2 without showing the list.
        If ID.regQ = 0 Then
            IdList = 2
            Exit Function
        End If

        idLen = ID.IdLen

        ReDim slist(0, ID.regQ - 1)
        pos = 1
        For i = 1 To ID.regQ
            ' Builds one column, one row per live slot, from each slot's name bytes.
            slist(0, i - 1) = ConvToUnicode(MidByte(Bfr, idLen * (i - 1) + 1, ID.NamLen))
        Next i
        size1(0) = ID.NamLen
        ReDim columns(0)
        columns(0) = "   登    録    名   "
        ' A header shorter than NamLen+2 bytes is padded with spaces and cut to that length; for
        ' example, NamLen 20 gives 22 bytes.
        If ConvToByte(columns(0)).Length < size1(0) + 2 Then
            columns(0) = LeftAsc(columns(0) + Space(CInt(size1(0))), CInt(size1(0) + 2))
        End If
        ret = Hha_Diary.ListRgst(ttl, LstNm, slist, ID.regQ, ID.maxq, pos, size1, columns, Smode)
        ' When ListRgst returns code 4, slot LstNm is moved to pos as read after the call, and
        ' LstNm reports the new slot.
        If ret = 4 Then
            IdMove(ID, Bfr, LstNm, pos)
            LstNm = pos
        End If
        IdList = ret
    End Function

    '******************************************************************************
    '*      End Of PGM
    '******************************************************************************
End Module
