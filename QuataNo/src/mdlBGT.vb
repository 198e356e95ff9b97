' Runs the monthly budget entry for income and expense items and stores each year's budget in its
' own file. BgtRgst asks for a year and month, loads that year with BgtRead, and fills the
' module-wide data array from ItemBgt. It then shows frmBGT, whose grids BgtGridSet builds from MX
' and data. After each dialog it copies edits back into ItemBgt, and it may flip between income
' and expense or move the month, saving and reloading when the year changes. BgtWrite writes the
' year file, and SetBgtTotal and CheckBgtTotal keep and limit the running total shown under the
' grid.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports DataGrid205

''' <summary>
''' MX, data and BgtTotal are module-wide: BgtRgst fills them, and BgtGridSet and SetBgtTotal read
''' them while frmBGT is open, so MxDefine and the data load must run before the form is shown.
''' </summary>
Module mdlBGT

    '-------------------------------------------------------------------------------
    '　機能：%MX処理用構造体定義
    '　引数：
    '　戻値：
    '-------------------------------------------------------------------------------
    Structure MxStrct
        Dim FileName As String   'ファイル名
        Dim DataName As String   '表題名
        Dim MaxDataQ As Short      '最大行数
        Dim DataQ As Short         '入力行数
        Dim DspLinQ As Short       '要素数
        Dim ItemQ As Short         'データ要素数
        ''' <summary>
        ''' Sized to ItemQ entries by MxDefine; index 0 is the item-name column and index 1 is the
        ''' amount column.
        ''' </summary>
        Dim ItSpc() As Short     '各要素のデータ桁数
        Dim ItName() As String    '項目名
        Dim LineName() As String  '項目名
        Dim ItKflg() As Short    'キーフラグ
        ''' <summary>
        ''' MxDefine sizes this as (ItemQ-1, 1) and fills only row 1, the amount column.
        ''' </summary>
        Dim ItCheck(,) As String '変換テーブル
        Dim MainKey As Short      '主キー番号
        Dim SortF As Short         'ソートフラグ
        Dim DelChr As String     '不要文字
        Dim SortKey1 As Short      '第１キー (0:ナシ、1～30:キー番号 32000:最終行)
        Dim SortKey2 As Short      '第２キー (0:ナシ、1～30:キー番号)
    End Structure


#Region "システム定数定義"
    ''' <summary>
    ''' Direction codes passed to ConvCX; GetIME uses CRtoXY.
    ''' </summary>
    Private Const CRtoXY As Short = 0   ' RowColから列、行データを変換する
    Private Const XYtoCR As Short = 1   ' 列、行データからRowColを変換する

    ''' <summary>
    ''' MxDefine fills this, and BgtRgst clears both sort keys on each call.
    ''' </summary>
    Dim MX As MxStrct   '%MX処理用構造体変数宣言
#End Region
#Region "システム変数定義"
    ''' <summary>
    ''' Indexed (column, row). BgtRgst allocates a single column 0 holding the formatted amount of
    ''' each item row.
    ''' </summary>
    Dim data(,) As String '入力データ節
    Dim MxType As Short   'MXタイプ('1:働き者データ　2:募集条件データ)
#End Region
#Region "モジュール変数定義"
    Dim InItemQ As Short  '受け払い区分(0:入金 1:出金)
    Dim OutItemQ As Short '出力項目数
    Public BgtCancelF As Boolean   '予算入力キャンセルフラグ
    ''' <summary>
    ''' BgtRgst sets this to 0 at the start of each call.
    ''' </summary>
    Public BgtWorkF As Integer     '予算データ作成フラグ (-1:中止 0:通常 1:作成)
    Public BgtBoxOnlyF As Boolean  '項目名ボックスのコピー(フォームクラス変数と同じ)
    ''' <summary>
    ''' BgtRgst clears BgtIoChngF and BgtMonthF before each dialog and acts on them after it closes:
    ''' the first switches income/expense and the second is added to the month.
    ''' </summary>
    Public BgtIoChngF As Boolean   '入力月選択時の入出金切替
    Public BgtMonthF As Integer    '入力月選択年月変動数
    Public BgtDtChangeF As Boolean '予算データ変更フラグ
    ''' <summary>
    ''' Sum of the positive amounts shown for the current month and category; rebuilt before each
    ''' dialog and adjusted by SetBgtTotal.
    ''' </summary>
    Dim BgtTotal As Integer  '予算管理用金額
    Public Const BgtGridCellLmg As Short = 5 'グリッドセルの余裕幅
#End Region

    '-------------------------------------------------------------------------------
    '　機能：予算登録処理
    '　引数　：ItemRegQ()  - 入力
    '　　　　　ItemId()    - 入力
    '　　　　　ItemDt$()   - 入力
    '　戻り値：0 正常終了　-1 異常終了
    '-------------------------------------------------------------------------------
    Public Function BgtRgst(ByVal ItemRegQ() As Short, ByVal ItemId(,) As Short, _
                            ByVal ItemDt(,) As String) As Short
        ' Returns the last exerr: 0 when the user cancels the year-month prompt, the BgtRead code
        ' if loading fails, or -1 if the final save fails.
        Dim i, inp As Short
        Dim inputok As Boolean
        Dim num$, yymm$
        Dim yyyymm As String = ""
        Dim item$
        Dim yy As Short
        Dim mm As Short
        Dim inmm As Boolean, ioFlag As Short
        Dim flag As Integer
        Dim dtq As Integer
        Dim result As Short
        Dim exerr As Short
        Dim tmpdt(1) As String
        Dim f As frmBGT
        Dim grid As DataGrid205.DataGrid205
        Dim curItemF As Short
        tmpdt(0) = "（入金）"
        tmpdt(1) = "（出金）"
        f = frmBGT
        grid = frmBGT.Dgrid
        BgtWorkF = 0
        MX.SortKey1 = 0
        MX.SortKey2 = 0

        ' Both categories need at least one registered item. ItemRegQ(0) is income and ItemRegQ(1)
        ' is expense, and neither may exceed 100, the LineName size set by MxDefine.
        If ItemRegQ(0) < 1 Or ItemRegQ(1) < 1 Then
            Call MsgBox("項目名データがありません。項目名を登録してください。")
            BgtRgst = -1
            Return BgtRgst
        End If
        '項目定義のセット
        MxDefine(100)

        '入力年月コメントセット
        yymm = VB.Format(Now, "yyyy/MM") '入力年月
        ' The first screen shown is the expense list; index 1 selects the expense row of ItemId,
        ' ItemDt and ItemBgt.
        curItemF = 1 'カレント項目 0：入金 1：出金
        inputok = True
        Do
            ' A nonzero result means the prompt was cancelled, which is the normal way out of the
            ' outer Do loop.
            result = frmDIN.DateInYM("予算登録する年月を入力してください。", yymm, yyyymm)
            If result <> 0 Then
                exerr = 0
                GoTo ProcEnd
            End If
            ' The reply is split by position: its first four characters give the year and its last
            ' two give the month.
            yy = Val(Left(yyyymm, 4))
            mm = Val(Right(yyyymm, 2))

            '予算データの読込
            exerr = BgtRead(yy) '予算金読込
            If exerr <> 0 Then GoTo ProcEnd
            BgtDtChangeF = False

            '２重LOOP
            Do
                '表示月の項目名、予算額のセット
                BgtIoChngF = False
                BgtMonthF = 0
                MX.DataQ = ItemRegQ(curItemF) '項目数
                ' One column, one row per registered item of the current category.
                ReDim data(0, MX.DataQ - 1)
                BgtTotal = 0
                For i = 1 To MX.DataQ '行数分ループ
                    ' ItemId gives each row's 1-based item number, which is used minus one to
                    ' index the item-name and budget tables.
                    inp = ItemId(curItemF, i - 1)
                    MX.LineName(i - 1) = " " & ItemDt(curItemF, inp - 1) '項目名
                    num = Format(ItemBgt(mm - 1, curItemF, inp - 1), "") '予算額
                    ' Zero and the -1 "no budget" marker both show as blank, and Val("") adds
                    ' nothing to the total.
                    If Val(num) <= 0 Then
                        num = ""
                    End If
                    data(0, i - 1) = ConvGenToCur(num, 16)
                    BgtTotal = BgtTotal + Val(num)
                Next i
                ' Title digits are converted to full-width before "年" and "月分" are appended.
                item = VB.StrConv(Format(yy, ""), VbStrConv.Wide, 0) & "年" & VB.StrConv(Format(mm, ""), VbStrConv.Wide, 0) & "月分"

                '予算登録グリッドのフォーム設定
                f.FormSet()
                f.TitleOn(item & tmpdt(curItemF), curItemF)
                Beep()
                inputok = False
                ' Preset to True, so the dialog counts as cancelled unless it clears this flag
                ' before closing.
                BgtCancelF = True
                Call f.ShowDialog()
                ' Cancelling leaves the inner loop without copying the grid back. The save below
                ' is also skipped, even if an earlier screen in this loop set BgtDtChangeF.
                If BgtCancelF = True Then Exit Do
                If BgtDtChangeF = True Then
                    'インストアンスのデータ取り込み
                    dtq = frmBGT.Dgrid.GetData(data)
                    ' A negative count is reported and then treated as zero rows, so every item of
                    ' this screen falls into the empty branch below.
                    If dtq < 0 Then
                        Call ErrDisp("予算データ登録", "入力データの取り込みエラー")
                        Call Beep()
                        dtq = 0
                    End If
                    'データを取り込む
                    For i = 1 To MX.DataQ
                        If i > dtq Then   'NULL？
                            num = ""
                            inmm = False
                        Else
                            num = RTrim(data(0, i - 1))
                            ' A trailing "+" marks the amount to be repeated in the later months.
                            ' For example, "5000+" entered in month 10 is stored for months 10, 11
                            ' and 12.
                            If Right(num, 1) = "+" Then   '継続データ有り
                                num = Left(num, VB.Len(num) - 1)
                                inmm = True
                            Else
                                inmm = False
                            End If
                        End If
                        ' Empty cells are stored through the "-1" string, which the loading code
                        ' above shows as blank.
                        If num = "" Then num = "-1"
                        inp = ItemId(curItemF, i - 1)
                        flag = Val(ConvCurToGen(num, 9))
                        ItemBgt(mm - 1, curItemF, inp - 1) = flag
                        '予算額の継続が設定されている場合、継続月数分、同じ予算額を設定
                        If inmm = True Then
                            ' Repeats only up to month 12 of the current year; it never carries
                            ' into the next year's file.
                            For ioFlag = mm + 1 To 12
                                ItemBgt(ioFlag - 1, curItemF, inp - 1) = flag
                            Next
                        End If
                    Next i
                End If
                If BgtIoChngF = True Then
                    ' Toggles 1 to 0 and 0 to 1.
                    curItemF = curItemF + 1
                    If curItemF > 1 Then curItemF = 0
                End If
                If BgtMonthF <> 0 Then
                    mm = mm + BgtMonthF
                    ' Crossing a year boundary: the year in memory is saved first, because BgtRead
                    ' then replaces ItemBgt. For example, mm 12 with BgtMonthF 1 gives 13, so yy
                    ' is written, becomes yy+1, mm becomes 1, and the new year is read.
                    If mm > 12 Or mm < 1 Then
                        'データ更新時更に更新されている場合は更新処理を行う
                        If BgtDtChangeF = True Then
                            result = BgtWrite(yy)
                            If result <> 0 Then Exit Do
                        End If
                        If mm > 12 Then
                            yy = yy + 1
                            mm = 1
                        Else
                            yy = yy - 1
                            mm = 12
                        End If
                        'データ更新時予算データの読込
                        result = BgtRead(yy) '予算金読込
                        BgtDtChangeF = False
                        If result <> 0 Then Exit Do
                    End If
                End If
            Loop While BgtIoChngF = True Or BgtMonthF <> 0

            '更新フラグがセットされている場合更新処理を行う。
            If BgtCancelF = False And BgtDtChangeF = True Then
                '予算データをファイルに書き込む
                Call frmMSG.MsgOn("データ処理中、しばらくお待ち下さい", MX.DataName)
                exerr = BgtWrite(yy)
                Call frmMSG.MsgOff()
                If exerr <> 0 Then
                    exerr = -1
                    GoTo ProcEnd
                End If
            End If
            ' The next prompt defaults to the month just entered, and from now on its cancel
            ' button reads "戻る".
            yymm = yyyymm
            frmDIN.CancelBtnText = "戻る"
        Loop While (True)
' All exits meet here. f is the default frmBGT instance, so it is closed before the result is
' returned.
ProcEnd:
        Call Beep()
        Call f.Close()
        f = Nothing
        BgtRgst = exerr
        Return BgtRgst
    End Function
    '-------------------------------------------------------------------------------
    '　機能：予算管理一覧表用グリッドセット
    '　引数　：GRID   - 入力
    '　戻り値：なし
    '-------------------------------------------------------------------------------
    Public Sub BgtGridSet(ByRef Grid As DataGrid205.DataGrid205, _
                          ByRef GridT As DataGrid205.DataGrid205, _
                          ByVal Font205 As FontStrct)
        ' Builds the edit grid from MX and data, then builds a one-row totals grid with the same
        ' column widths.
        Dim LinLen() As Integer, alg() As DataGridViewContentAlignment, ttl() As String
        Dim l As Integer, Lht As Integer, i As Integer, j As Integer
        Dim sx As Integer

        With Grid
            Call .InitialSet(0, 0, 1, False)
            ' The grid is initialised with zero sizes first, then with ItemQ-1 and DataQ taken
            ' from MX.
            Call .InitialSet(MX.ItemQ - 1, MX.DataQ, 1, False)
            'フォントのセット
            Call .FontSet(Font205.FontM, Font205.FontM, Nothing)

            ReDim ttl(.ColumnCount - 1) : ReDim alg(.ColumnCount - 1)
            ReDim LinLen(.ColumnCount - 1)

            'カラムセット
            For i = 0 To .ColumnCount - 1
                ttl(i) = MX.ItName(i)
                alg(i) = DataGridViewContentAlignment.MiddleLeft
            Next i
            'グリッドサイズのセット
            Call GetStringSize(Grid, "A", Grid.Font.Name, Grid.Font.Size, l, sx, FontStyle.Regular)
            ' Row height is 1.4 times the character height. For example, l = 12 gives 16.8, stored
            ' in the Integer as 17.
            Lht = l * 1.4
            ' The name column is 30 character widths and the amount column 20. The same LinLen is
            ' reused for GridT so the totals line up.
            LinLen(0) = sx * 30
            LinLen(1) = sx * 20
            ' MX.DspLinQ, 15 from MxDefine, sets the visible row count.
            Call .SizeSet(LinLen, Lht, MX.DspLinQ, -1, -1, -1)

            'ヘッダタイトルのセットと整列
            Call .HdTitleSet(ttl, Nothing, Nothing)
            '行見出しのセット
            For j = 1 To .DataCount
                ' Column 0 shows each item name, indented with four spaces; GetRowNm maps the
                ' 1-based data row to the grid row.
                .Item(0, .GetRowNm(j)).Value = Space(4) & MX.LineName(j - 1)
            Next j
            .MultiSelect = False
            Call .AlignSet(alg, DataGridViewContentAlignment.MiddleCenter) '整列
            Call .SetData(data, Nothing)
            ' Editing starts on the first amount cell.
            .CurrentCell = .Item(1, .GetRowNm(1))  '編集開始位置
        End With
        With GridT
            Call .InitialSet(1, 1, 1, False)
            Call .FontSet(Font205.FontM, Font205.FontM, Nothing)
            Call .SizeSet(LinLen, Lht, 1, -1, -1, -1)
            .ColumnHeadersVisible = False
            .Item(0, 0).Value = "合    計"
            ' The totals grid has its column headers hidden, and its height is reduced by one row
            ' height.
            GridT.Height -= GridT.Rows(0).Height
            alg(0) = DataGridViewContentAlignment.MiddleCenter
            alg(1) = DataGridViewContentAlignment.MiddleLeft
            Call .AlignSet(alg, DataGridViewContentAlignment.NotSet) '整列
            ' The total cell is display-only; SetBgtTotal updates it.
            .Item(.GetColNm(1), .GetRowNm(1)).ReadOnly = True
            ' PM 0 shows the BgtTotal that BgtRgst summed for this screen.
            Call SetBgtTotal(GridT, 0)
        End With
    End Sub

    '------------------------------------------------------------------------------------
    '　機能：データマトリクスの初期化
    '　引数：DataMsg$ - 入力
    '　　　：IoMode  - 入力
    '　戻値：なし
    '------------------------------------------------------------------------------------
    Private Sub MxInit(ByVal DataMsg As String, ByVal IoMode As Integer)
    End Sub
    '------------------------------------------------------------------------------------
    '　機能：ＢＧ色のセット
    '　引数：なし
    '　戻値：なし
    '------------------------------------------------------------------------------------
    Public Sub BgtBGon()
    End Sub

    '-------------------------------------------------------------------------------
    '　機能：グリッドへのデータセット処理
    '　引数　：GRID   - 入力
    '　戻り値：なし
    '-------------------------------------------------------------------------------
    Private Sub SetMxData(ByRef Grid As DataGrid205.DataGrid205)
    End Sub
    '-------------------------------------------------------------------------------
    '　機能：グリッドの合計金額の変更
    '　引数　：GRID   - 入力
    '　　　　　PM     - 入力 0:FORMSET　-1:引き　1:足す
    '　戻り値：なし
    '-------------------------------------------------------------------------------
    Public Sub SetBgtTotal(ByRef Grid As DataGrid205.DataGrid205, ByVal PM As Integer)
        ' PM is added to the total as an amount, then the total cell is rewritten in the same
        ' format as the amount cells.
        BgtTotal = BgtTotal + PM
        With Grid
            .Item(.GetColNm(1), .GetRowNm(1)).Value = ConvGenToCur(Format(BgtTotal, ""), 16)
        End With
    End Sub

    '-------------------------------------------------------------------------------
    '　機能：合計金額のチェック
    '　引数　：GRID   - 入力
    '　　　　　PM     - 入力 0:通常入力　-1:引き　1:足す
    '　戻り値：なし
    '-------------------------------------------------------------------------------
    Public Function CheckBgtTotal(ByRef Grid As DataGrid205.DataGrid205, ByVal PM As Integer) As Short
        '金額
        If BgtTotal + PM > 999999999 Or BgtTotal + PM < 0 Then
            ' The running total must stay within 0 to 999,999,999. For example, a total of
            ' 999,999,000 with PM 1,500 gives 1,000,000,500 and returns -1. CheckBgtTotal only
            ' checks and does not change BgtTotal.
            CheckBgtTotal = -1
        Else
            CheckBgtTotal = 0
        End If
    End Function
    '---------------------------------------------------------------------------------
    '　機能：グリッド入力された掛け金データをＭＸデータに取り込む
    '　引数：なし
    '　戻値：なし
    '---------------------------------------------------------------------------------
    Private Sub GetMxData()
    End Sub
    '--------------------------------------------------------------------------------------
    '　機能：dataの内容をチェックする
    '　引数：dt$  - 入力
    '  戻り値：None
    '--------------------------------------------------------------------------------------
    Public Function CheckMxData(ByVal dt As String, ByVal col As Integer, ByVal row As Integer) As Integer
    End Function

    '--------------------------------------------------------------------------------------
    '　機能： IME ON/OFFのセッティング (全てはON/OFF後の状態)
    '　引数： col,row    - 入力   グリッドのカラム、ロウ番号
    '  戻り値：なし
    '--------------------------------------------------------------------------------------
    Public Function GetIME(ByVal col As Integer, ByVal row As Integer) As Integer
        ' Maps the grid column through ConvCX and returns that item's key flag from MX.ItKflg; the
        ' row is not used.
        GetIME = MX.ItKflg(ConvCX(col, CRtoXY))
    End Function

    '-------------------------------------------------------------------------------
    '　機能：改行処理
    '　引数　：GRID   - 入力
    '　戻り値：なし
    '-------------------------------------------------------------------------------
    Public Sub CheckNewLine(ByVal Grid As System.Windows.Forms.Control)
    End Sub

    '--------------------------------------------------------------------------------------
    '　機能：新しいデータを追加する
    '　引数：なし
    '　戻り値：なし
    '--------------------------------------------------------------------------------------
    Private Sub AddNewData(ByVal dtNm As Integer)
        Dim i As Integer

        ' Grows the row count by one before reallocating data, then fills row dtNm with blanks
        ' sized by ItSpc for each item column.
        MX.DataQ = MX.DataQ + 1 'MX.DataQを＋１
        ReDim Preserve data(MX.ItemQ, MX.DataQ) '配列データを＋１
        For i = 1 To MX.ItemQ  '項目配列に初期値Spaceをセット
            data(i, dtNm) = Space(MX.ItSpc(i))
        Next
    End Sub

    '--------------------------------------------------------------------------------------
    '　機能：定義も項目数から総データ数を求め、表示する
    '　引数：なし
    '　戻り値：なし
    '--------------------------------------------------------------------------------------
    Private Sub DspDataQ()
    End Sub

    '------------------------------------------------------------------------------------
    '　機能：グリッドの座標からデータ配列の位置を求める
    '　引数：col,row    - 入力   列、行番号
    '　戻り値：変換データ
    '------------------------------------------------------------------------------------
    Private Function MxNm(ByVal col As Integer, ByVal row As Integer) As Long
    End Function

    '------------------------------------------------------------------------------------
    '　機能：座標変換
    '　引数：nm   - 入力　変換前の値  flag    - 入力　変換方向(0:物理セル->MX位置 1:MX位置->行、列 2:物理セル->MX項目位置)
    '　戻り値：変換データ
    '------------------------------------------------------------------------------------
    Private Function ConvCX(ByVal nm As Integer, ByVal flag As Integer) As Integer
    End Function
    Private Function ConvRY(ByVal nm As Integer, ByVal flag As Integer) As Integer
    End Function


    '------------------------------------------------------------------------------------
    '　機能：グリッドのソート
    '　引数：Grid      - 入力　グリッド名
    '　　　：DataQ     - 入力　最終データ番号
    '　戻り値：なし
    '------------------------------------------------------------------------------------
    Private Sub MxSort(ByVal Grid As Control, ByVal DataQ As Integer)
    End Sub

    '-------------------------------------------------------------------------------
    '　機能：予算金額をファイルから読み出す
    '　引数：なし
    '　戻値：０　正常終了　異常終了
    '--------------------------------------------------------------------------------
    Public Function BgtRead(ByVal year As Short) As Short
        ' Returns 0 after loading a file, a carry-over or the all -1 default. It returns -1 if the
        ' user refuses recovery or the backup copy fails.
        Dim w As String
        Dim bgtcurzako As Integer
        Dim bkname As String
        Dim fname As String
        Dim fno As Integer
        Dim i, k As Short
        Dim exerr As Short
        Dim bgtzako(1, 99) As Integer '予算作成時移動額データ
        Try
            ' Starts from zeros for 12 months × 2 categories × 100 items, so values missing from a
            ' short file stay 0.
            ReDim ItemBgt(11, 1, 99) '予算データ作成

            fno = FreeFile()
            ' The file name is BgtHd plus the year padded to four digits plus ".usr"; for example,
            ' year 5 gives BgtHd & "0005.usr".
            fname = BgtHd & Format(year, "0000") & ".usr"
            If Dir(fname, vbNormal) <> "" Then
                'ファイルのオープン
                FileOpen(fno, fname, OpenMode.Input)
                ' Per month, the file holds ItemDtQ(0) income values followed by ItemDtQ(1)
                ' expense values, read in that order.
                For i = 1 To 12  'ファイルから予算データを読み出し
                    For k = 0 To ItemDtQ(0) - 1
                        If EOF(fno) = False Then
                            Input(fno, w)
                            ItemBgt(i - 1, 0, k) = Val(w)
                        End If
                    Next k
                    For k = 0 To ItemDtQ(1) - 1
                        If EOF(fno) = False Then
                            Input(fno, w)
                            ItemBgt(i - 1, 1, k) = Val(w)
                        End If
                    Next k
                Next i
                'ファイルのクローズ
                FileClose(fno)
            Else
                '当該年の予算ファイルがない場合、前年再後月の繰り越し額を読み出す
                fname = BgtHd & Format(year - 1, "0000") & ".usr"
                'ファイルのチェック
                If Dir(fname, vbNormal) <> "" Then
                    'ファイルのオープン
                    FileOpen(fno, fname, OpenMode.Input)
                    For i = 1 To 12  'ファイルから予算データを読み出し
                        For k = 0 To ItemDtQ(0) - 1
                            If EOF(fno) = False Then
                                Input(fno, bgtcurzako)
                                If i = 12 Then
                                    bgtzako(0, k) = bgtcurzako
                                End If
                            End If
                        Next k
                        For k = 0 To ItemDtQ(1) - 1
                            If EOF(fno) = False Then
                                Input(fno, bgtcurzako)
                                If i = 12 Then
                                    bgtzako(1, k) = bgtcurzako
                                End If
                            End If
                        Next k
                    Next i
                    'ファイルのクローズ
                    FileClose(fno)
                    '前年度12月の繰り越し額で初期化
                    For i = 1 To 12
                        For k = 0 To ItemDtQ(0) - 1
                            ItemBgt(i - 1, 0, k) = bgtzako(0, k)
                        Next k
                        For k = 0 To ItemDtQ(1) - 1
                            ItemBgt(i - 1, 1, k) = bgtzako(1, k)
                        Next k
                    Next i
                Else
                    '初期化も出来ない場合(-1にする)
                    For i = 1 To 12
                        For k = 0 To ItemDtQ(0) - 1
                            ItemBgt(i - 1, 0, k) = -1
                        Next k
                        For k = 0 To ItemDtQ(1) - 1
                            ItemBgt(i - 1, 1, k) = -1
                        Next k
                    Next i
                End If
            End If
            BgtRead = 0
        Catch ex As Exception
            '予算データが異常の場合バックアップの予算データにリカバーする。
            FileClose(fno)
            Dim msg As String = "予算データが異常です。前回登録時のデータに戻します。" & vbCrLf & _
                                "(直前の登録部分は削除されます)　　よろしいですか？"
            ' Any answer other than 0 leaves the data untouched and returns -1.
            If frmMSG.MsgYesNo(msg, "予算データ異常", frmMSG, 0, 0, 0) <> 0 Then
                BgtRead = -1
                Exit Function
            End If
            Call GetPathFile(fname, bkname, w)  'バックアップファイル名を取り出す
            ' Copies the same file name from BkUpAccPath into DataAccPath; a nonzero result stops
            ' recovery.
            exerr = CopySub(w, BkUpAccPath, DataAccPath, 1, "")
            If exerr <> 0 Then
                BgtRead = -1
                Exit Function
            End If
            ' Retries the whole read. Each new failure asks the user again, so the recursion ends
            ' on success, refusal or a failed copy.
            Return BgtRead(year)
        End Try
    End Function

    ''' <summary>
    ''' Reads a budget file in the same layout into the caller's ItemBgtOld array, using the counts
    ''' in ItemDtQold. Returns 0 on success, 1 if the file is absent and -1 on error.
    ''' </summary>
    Public Function BgtReadOld(ByVal FileName As String, ByVal ItemDtQold() As Short, ByVal ItemBgtOld(,,) As Integer) As Short
        Dim w As String
        Dim fno As Integer
        Dim i, k As Short
        Try
            fno = FreeFile()
            If Dir(FileName, vbNormal) <> "" Then
                ' This also resets the module-wide ItemBgt to zeros, even though the values are
                ' read into ItemBgtOld.
                ReDim ItemBgt(11, 1, 99) '予算データ作成
                'ファイルのオープン
                FileOpen(fno, FileName, OpenMode.Input)
                For i = 1 To 12  'ファイルから予算データを読み出し
                    For k = 0 To ItemDtQold(0) - 1
                        If EOF(fno) = False Then
                            Input(fno, w)
                            ' Arrays are reference types, so this element write is seen by the
                            ' caller even though the array was passed ByVal.
                            ItemBgtOld(i - 1, 0, k) = Val(w)
                        End If
                    Next k
                    For k = 0 To ItemDtQold(1) - 1
                        If EOF(fno) = False Then
                            Input(fno, w)
                            ItemBgtOld(i - 1, 1, k) = Val(w)
                        End If
                    Next k
                Next i
                'ファイルのクローズ
                FileClose(fno)
            Else
                Return 1
            End If
            BgtReadOld = 0
        Catch ex As Exception
            FileClose(fno)
            Return -1
        End Try
    End Function

    '-------------------------------------------------------------------------------
    '　機能：予算額をファイルに書き込む
    '　引数：year       -  入力  更新年
    '　戻値：０　正常終了　異常終了
    '  複数ファイル書込みの場合pathを記述する。－中間決算訂正用－
    '--------------------------------------------------------------------------------
    Public Function BgtWrite(ByVal year As Short, Optional ByVal NoMsgF As Boolean = False, Optional ByVal path As String = "") As Short
        Dim bgtdata As Integer
        Dim fname As String
        Dim fno As Integer
        Dim i, k As Short
        Try
            If path = "" Then
                ' Without a path, BgtRead's naming is used; a given path writes that file instead.
                fname = BgtHd & Format(year, "0000") & ".usr"
            Else
                fname = path
            End If
            fno = FreeFile()
            'ファイルのオープン
            FileOpen(fno, fname, OpenMode.Output)
            'ファイルに予算データを書き込み
            For i = 1 To 12
                For k = 1 To ItemDtQ(0)
                    bgtdata = ItemBgt(i - 1, 0, k - 1)
                    ' Each category of each month becomes one line: comma-separated values, with
                    ' the last one ending the line. A category with zero items writes no line.
                    If k < ItemDtQ(0) Then
                        Write(fno, bgtdata)
                    Else
                        WriteLine(fno, bgtdata)
                    End If
                Next k
                For k = 1 To ItemDtQ(1)
                    bgtdata = ItemBgt(i - 1, 1, k - 1)
                    If k < ItemDtQ(1) Then
                        Write(fno, bgtdata)
                    Else
                        WriteLine(fno, bgtdata)
                    End If
                Next k
            Next i
            'ファイルのクローズ
            FileClose(fno)

            BgtWrite = 0
        Catch ex As Exception
            FileClose(fno)
            ' NoMsgF suppresses only the message; -1 is returned either way.
            If NoMsgF = False Then
                Call MsgBox("予算データ書き込みに失敗しました。", vbCritical)
            End If
            BgtWrite = -1
        End Try
    End Function
    '------------------------------------------------------------------------------------
    '　機能：データをファイルに書き込む
    '　引数：FileName$  - 入力　複数ファイル書込み用に使用
    '　　　：ItemQ      - 入力　項目数
    '　　　：DataQ      - 入力　最終データ数
    '　　　：data$()    - 入力　フレックスグリッドの内容
    '　戻り値：なし
    '------------------------------------------------------------------------------------
    Public Function MxWrite(ByVal FileName As String, ByVal ItemQ As Integer, _
                             ByVal DataQ As Integer, ByVal data() As String) As Integer
    End Function

    '------------------------------------------------------------------------------------
    '　機能：保護モードの選択
    '　引数：なし
    '　戻値：変換結果(0:OK -1:ERR)
    '------------------------------------------------------------------------------------
    Private Function SelectItemMode() As Integer
    End Function

    ''' <summary>
    ''' Defines the two-column budget layout: an item name 20 wide and an amount 8 wide, with up to
    ''' MaxDataQ rows.
    ''' </summary>
    Private Sub MxDefine(ByVal MaxDataQ As Short)
        Dim i As Integer
        ' BgtRgst calls this with 100, matching the 100 item slots per category that BgtRead
        ' allocates in ItemBgt.
        BgtBoxOnlyF = True
        MX.DataName = "予算表"
        MX.MaxDataQ = MaxDataQ                'データ件数(100件)
        MX.DspLinQ = 15                         '表示行数
        '第１項目
        MX.ItemQ = 2                 'データ要素数(2項目)
        MX.MainKey = 1         '主キー番号
        MX.SortF = 0           'ソートフラグ(0)
        MX.DelChr = ""         '不要文字
        '項目名配列のサイズセット
        ReDim MX.ItSpc(MX.ItemQ - 1)
        ReDim MX.ItName(MX.ItemQ - 1)
        ReDim MX.ItKflg(MX.ItemQ - 1)
        ReDim MX.ItCheck(MX.ItemQ - 1, 1)
        ' LineName holds one entry per possible row, so a category may list at most MaxDataQ
        ' items.
        ReDim MX.LineName(MX.MaxDataQ - 1)
        '記号項目
        i = 0
        MX.ItSpc(i) = 20 : MX.ItName(i) = "項  目  名"
        MX.ItSpc(i + 1) = 8 : MX.ItName(i + 1) = "予  算  額"
        ' Only the amount column gets check-table values.
        MX.ItCheck(i + 1, 0) = "0" : MX.ItCheck(i + 1, 1) = ""

    End Sub
End Module
