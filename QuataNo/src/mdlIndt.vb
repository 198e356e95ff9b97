''' <summary>
''' Keeps a household ledger of dated income and expense rows. It lays out the main form's grid,
''' moves rows between the grid and the HHA array, validates each edited cell, keeps running
''' balances, and stores rows in one binary file per year with a per-year table of month slots. A
''' session runs InDtFormSet to define and build the grid and InDataStart to load the current block.
''' It then calls CheckInData for each cell edit, and InDataEnd, HhaNowSave or ChangeHha pull rows
''' back with GetAllInData and persist them through HhaWrite. Reads go through HhaRead, which loads
''' NowMonthQ months from the block start and puts the last earlier row first as a carry-over. The
''' shared state is NowDtQ (rows in use), HHA, HhaInf (file layout, first and last dates, current
''' block) and InDtChngF, which marks unsaved grid edits.
''' </summary>
Module mdlIndt
    ''' <summary>
    ''' Column definition for the grid, filled by InDtDefine. The per-column arrays are indexed by
    ''' data column: index 0 is the row-number column and 1 to 9 are the ledger items.
    ''' </summary>
    Public Structure DtInStrct              ' データ用 構造体
        Dim DataName As String              ' 入出金ファイル名
        Dim MaxDataQ As Short               ' 入力データの最大数
        Dim DataQ As Short                  ' 入力データ数
        Dim DspLinQ As Short                ' 1画面に表示する行数
        Dim ItemQ As Short                  ' 項目数
        Dim ItSpc() As Short                ' Dataグリッドの列幅
        Dim ItName() As String              ' 項目名
        Dim LineName() As String            ' 行名
        Dim ItKflg() As Short               ' データの文字属性 1:漢字 2:英数 3:数字
        Dim ItCheck(,) As String            ' データチェック  0:min 1:max
        Dim MainKey As Short                ' 重複キーの項目
        Dim SortF As Short                  ' ソート項目
        Dim DelChr As String                ' 結合時に除去する文字
        Dim SortKey1 As Short               ' 操作の種類コード
        Dim SortKey2 As Short               ' 操作の種類コード
    End Structure   ' データ用構造体

    ''' <summary>
    ''' Single column definition read by InDtInit, Check1 and the message titles. InDtFormSet must
    ''' fill it through InDtDefine before the grid is built.
    ''' </summary>
    Private MX As DtInStrct                 ' データ用 構造体
    ' 前処理の最終データ(入金金額・作業金額・・)
    Private BaseDate As String
    Private BaseBlnc As Integer
    Dim Font205 As FontStrct                ' フォント
    Dim Color205 As ColorStrct              ' 色
    Public InDtChngF As Boolean             ' True:データ変更中 False:変更なし
    Public InBoxOnlyF As Boolean            ' 行選択カーソル使用フラグ
    ' シンプル入力用 更新コントロール
    Public DataPosF As Short                ' データの位置 +:過去のデータ -:未来
    Public Const DspLinQ As Short = 20      ' 1画面に表示する行数
    Public IndtNm As Short                  ' データ入力のパラメータ

   ' 定数
    Public Const HhaItemQ As Short = 9  ' 項目数(シンプル入力用)
    '     　　    項目名          列番号 内部フラグ
    Public Const YearNm As Short = 1     '  年                1
    ''' <summary>
    ''' Data column numbers. Check1 and CnvInData switch on them, and SetInData and GetInData write
    ''' and read grid columns 1 to 11 in this same order.
    ''' </summary>
    Public Const MonthNm As Short = 2    '  月                2
    Public Const DayNm As Short = 3      '  日                3
    Public Const ItemNm As Short = 4     '  項  目            4
    Public Const BrkDnNm As Short = 5    '  内訳・備考        5
    Public Const ShopNm As Short = 6     '  店名・相手先      6
    Public Const InMoneyNm As Short = 7  '  入  金            7
    Public Const OutMoneyNm As Short = 8 '  出  金            8
    Public Const BlncNm As Short = 9     '  残  高            9
    ''' <summary>
    ''' AccFlagNm and AccLinkNm number the two link columns, 10 and 11. The binary record does not
    ''' hold these values, so HhaBinaryRead sets both to 0.
    ''' </summary>
    Public Const AccFlagNm As Short = 10
    Public Const AccLinkNm As Short = 11

    ''' <summary>
    ''' InDtInit passes MX.ItemQ + NvColQ (9 + 2 = 11) as the column count to the grid's InitialSet
    ''' and MatrixSet.
    ''' </summary>
    Public Const NvColQ As Short = 2

    ' DtLocate の機能コード ToGridからToEditへ
    Public Const ToGrid As Short = 0
    Public Const ToEdit As Short = 1
    ' FindMxDate の機能コード
    Public Const ToMoney As Short = 0
    Public Const FromMoney As Short = 1
    Public Const ToMoney0 As Short = 2
    Public Const MoneySp As Short = 9

    '           現在の日付                MsgBoxの選択肢 YES/NO 
    ' InData Start 入出金開始          1. データを入力する   YES / NO
    '         処理中止                    NO　
    ' InData 次行に移動                2.  次行へ移動   　　復帰 / Tab-key
    '  現在日付で登録ｂ開始            1. データを入力する   YES / NO
    '  修正行以降再計算      　　      1. 修正行以降の再計算 YES / NO 

    ' 「残高調整 計算後の残高」 [ＯＫ]   金額入力
    ' 「残高変更するか」はｿﾌﾄ内部で        [取消]     書込み中止 BlncCancel
    ' 調整行を入力してから、修正行以降再計算

    Private Const CRtoXY As Short = 0     ' 引数フラグ
    Private Const XYtoCR As Short = 1
    ''' <summary>
    ''' Spare rows past MX.MaxDataQ. The grid gets MaxDataQ + 5 rows, InDtDefine labels the extra
    ''' five '*', and ChangeHha and InDtRestart clear up to the row count plus this many rows.
    ''' </summary>
    Private Const DummyDataQ As Short = 5   ' ダミーの行数

    ''' <summary>
    ''' Check1 returns these codes. CheckInData uses 1, 2, 3, 4 and 6 as indexes into its message
    ''' table, and handles OverErr before that lookup.
    ''' </summary>
    Private Const InDtErr As Short = 1      ' データ入力ｴﾗｰ
    Private Const DateErr As Short = 2      ' 日付異常
    Private Const DateOldErr As Short = 3   ' 日付異常 入力前の日付 
    Private Const MoneyErr As Short = 4     ' 金額入力異常
    Private Const OverErr As Short = 5      ' 読込みデータ数オーバー
    Private Const DemoDateErr As Short = 6  ' 試用日数をオーバー
    ''' <summary>
    ''' Shared cancel result. InDataStart returns it when the user backs out of a prompt, and
    ''' CheckInData and Check1 return it to stop the current edit.
    ''' </summary>
    Private Const BlncCancel As Short = -1  ' 残高調整中止

    ''' <summary>
    ''' Separators placed between year, month and day in the status-bar texts built by RegDateOn and
    ''' DspDateOn.
    ''' </summary>
    Private Const DateDlmtY = "．"
    Private Const DateDlmtM = "．"
    Private Const DateDlmtD = " "

    ''' <summary>
    ''' Stores the font for the next SetCtrlFont call; nothing is redrawn here.
    ''' </summary>
    Public Sub SetFont(FT As FontStrct)        ' コントロールのフォント設定
        Font205 = FT
    End Sub

    ''' <summary>
    ''' Stores the colors for the next SetCtrlColor call; nothing is repainted here.
    ''' </summary>
    Public Sub SetColor(CS As ColorStrct)     ' コントロールの色設定
        Color205 = CS
    End Sub
    ''' <summary>
    ''' Loads HHA into the grid and opens it for editing. It returns 0, or BlncCancel when the user
    ''' cancels the start date or opening balance of an empty ledger. With no data it builds a
    ''' single opening-balance row from those two answers and sets InDtChngF, so that row is saved
    ''' even though nothing was typed into the grid.
    ''' </summary>
    Public Function InDataStart(ByRef HhaInf As HhaInfStrct) As Short
        ' 入出金の入力制御開始ルーチン
        ' [登録]から入る。

        Dim BaseMoney As Integer            ' 初期金額
        Dim dt As String = ""
        Dim pst As Short

        Dim cN As Short
        Dim Win As frmMain                  ' メイン入力フォーム
        Dim Grid As DataGrid205.DataGrid205 ' データグリッド

        InDtChngF = False

        ' BaseDate is taken from HhaInf's first date, so Check1 refuses entries dated before the
        ' first stored row.
        If NowDtQ <> 0 Then           ' データあり
            BaseDate = Format(HhaInf.FstYear, "0000") & Format(HhaInf.FstMonth, "00") _
                & Format(HhaInf.FstDay, "00")
        Else
            Beep()
            With frmDIN
                pst = .DateInYMD("開始する日付を入力してください。",
                         Format(Today(), "yyyy/MM/dd"), dt)
            End With

            ' The balance prompt runs only if the date was accepted. Either cancellation returns
            ' before HHA or NowDtQ is touched.
            If pst = 0 Then pst = MoneyIn("最初の残高を入力してください。", 0, BaseMoney)
            If pst <> 0 Then Return (BlncCancel)

            InDtChngF = True
            ReDim HHA(0)
            HhaClr(HHA(0))

            With HHA(0)
                ' The slicing expects dt in the same yyyy/MM/dd form as the default passed to
                ' DateInYMD, so characters 1–4, 6–7 and 9–10 hold the three parts.
                .Year = Microsoft.VisualBasic.Left(dt, 4)
                .Month = Mid(dt, 6, 2)
                .Day = Microsoft.VisualBasic.Right(dt, 2)
                .Item = "初期残高"
                .BrkDn = ""
                .ShopName = ""
                .Blnc = BaseMoney
            End With
            NowDtQ = 1
            BaseDate = DateConv(dt, "")
            BaseBlnc = BaseMoney
        End If


        RegDateOn()
        DspDateSet(HHA(0).Year, HHA(0).Month, HHA(0).Day, _
                   HHA(NowDtQ - 1).Year, HHA(NowDtQ - 1).Month, HHA(NowDtQ - 1).Day)

        DspDateOn()

        Win = frmMain
        Grid = Win.Dgrid
        MX.DataQ = NowDtQ
        InBoxOnlyF = True
        With Grid
            ' The grid is hidden while every row is filled, so it is not repainted cell by cell.
            .Visible = False

            For cN = 1 To NowDtQ
                SetInData(cN, HHA(cN - 1))
            Next
            ' NonScrlF is raised only while the first displayed row is set to the last data row.
            ' It is cleared after DoEvents has let the resulting scroll events run.
            Win.NonScrlF = True       ' 自動スクロールのフラグ
            .FirstDisplayedScrollingRowIndex = .GetRowNm(NowDtQ)

            Application.DoEvents()
            Win.NonScrlF = False       ' 自動スクロールのフラグ
            .Visible = True
            Win.RetNewLine(Grid)

            Application.DoEvents()

            Win.ToolBtnOnOff(True, -1)
            Win.MenuBtnOnOff(True, -1)
            Beep()
        End With  ' Grid

        Return (0)
    End Function

    ''' <summary>
    ''' Ends an editing session: it stores changed column widths, then writes the grid back if it
    ''' was edited. It returns -1 when the menu choice is -1 or HhaWrite fails, otherwise 0.
    ''' </summary>
    Public Function InDataEnd(ByRef HhaInf As HhaInfStrct) As Short
        ' 入出金の入力制御終了ルーチン

        Dim pst As Short
        Dim cN As Integer
        Dim n As Short, m As Short
        Beep()

        ' Widths are stored only when IoItWidthInitF is 0. pst marks that at least one of grid
        ' columns 0–9 differs, so InitWrite runs once rather than once per column.
        If IT.IoItWidthInitF = 0 Then
            With frmMain.Dgrid
                For cN = 0 To 9
                    If .Columns(cN).Width <> IT.IoItWidth(cN) Then
                        IT.IoItWidth(cN) = .Columns(cN).Width
                        pst = 1
                    End If
                Next cN
            End With
            If pst <> 0 Then
                InitWrite(InitFile, IT)
            End If
        End If

        If frmMain.MenuSel = -1 Then
            Return (-1)                     ' データは書込んでいない。
        End If

        If NowDtQ > 0 And InDtChngF = True Then
            n = NowDtQ
            ' The wait message is shown only above 300 rows. n is taken before GetAllInData can
            ' shrink NowDtQ, so MsgOff always pairs with MsgOn.
            If n > 300 Then
                frmMSG.MsgOn("データ書込中、しばらくお待ち下さい", MX.DataName)
            End If

            GetAllInData(NowDtQ, HHA)

            ' GetAllInData drops trailing rows without amounts, which turns a ledger holding only
            ' its opening-balance row into 0 rows. Forcing 1 keeps that row; HhaWrite returns at
            ' once without writing when given fewer than one row.
            If NowDtQ = 0 Then NowDtQ = 1
            m = HhaWrite(HhaInf, NowDtQ, HHA)

            If n > 300 Then
                frmMSG.MsgOff()
            End If

            If m <> 0 Then
                Return (-1)
            End If                      ' データは書込んでいない。
            InDtChngF = False

            ' The link copy of HhaInf is refreshed only after a successful write. AccLinkPrcs then
            ' runs only when AccLinkOnFlag is set.
            AccLink.HhaInf(AccNm) = HhaInf
            If AccLinkOnFlag Then m = AccLinkPrcs(NowDtQ, HHA)
        End If

        Return (0)
    End Function
    ''' <summary>
    ''' Falls back to Font205Default and then to Initialize when no font was set through SetFont.
    ''' The grid gets FontSp, and every edit box, combo box and list box takes the grid's font, so
    ''' text edited in place matches the cells.
    ''' </summary>
    Private Sub SetCtrlFont()          ' コントロールのフォント設定
        Dim Win As frmMain
        Dim F205 As Font                ' フォントデータ 

        Win = frmMain

        If Font205.InitializedFlag = False Then Font205 = Font205Default
        If Font205.InitializedFlag = False Then Font205.Initialize()

        Win.Font = Font205.FontM

        Win.Dgrid.Font = Font205.FontSp

        ' 入力コントロールは全てDataGrid205と同じにする。
        F205 = Win.Dgrid.Font
        Win.txtEdit.Font = F205

        Win.cboITEM(0).Font = F205
        Win.cboITEM(1).Font = F205
        Win.cboBrkDn.Font = F205
        Win.cboShop.Font = F205

        Win.lstITEM(0).Font = F205
        Win.lstITEM(1).Font = F205

        Win.cmdITEM.Font = Font205.FontSp

    End Sub
    ''' <summary>
    ''' Uses the same fallback order as SetCtrlFont. The edit box takes the grid's foreground and
    ''' edit background, so it matches the cell it covers.
    ''' </summary>
    Private Sub SetCtrlColor() ' コントロールの色設定
        Dim Win As frmMain
        ' 変化すべき色 id = -2  

        If Color205.InitializedFlag = False Then Color205 = Color205Default

        Win = frmMain

        If Color205.InitializedFlag = False Then Color205.Initialize()

        SetColorFromOle(Win, -2, Color205.LightBack)
        With Win.Dgrid
            .ColorSet(Color205.GridFore, Color205.GridBack, _
                      Color205.GridHdFore, Color205.GridHdBack, Color205.GridEditBack, _
                      -2, -2, Color205.GridSelFore, Color205.GridSelBack)

            ' 入力コントロールは全てDataGrid205と同じにする。
            SetColorFromOle(Win.txtEdit, Color205.GridFore, Color205.GridEditBack)
        End With
    End Sub

    ''' <summary>
    ''' MX must be defined before InDtInit, which reads its item names, widths and row labels while
    ''' building the grid.
    ''' </summary>
    Public Sub InDtFormSet(ByVal MaxDataQ As Short)

        ' データ定義
        InDtDefine(MX, MaxDataQ)
        InDtInit()                              ' ﾌｫｰﾑ初期化
    End Sub

    ''' <summary>
    ''' Builds the grid from MX: 11 columns and MX.MaxDataQ + DummyDataQ rows, with header titles,
    ''' row labels, alignments and widths. The in-place edit box stays hidden until a cell is
    ''' entered. Row and header heights derive from the measured height th of the letter A in the
    ''' form font.
    ''' </summary>
    Private Sub InDtInit()                          ' ﾌｫｰﾑ初期化

        Dim th As Integer, tw As Integer            ' フォントのサイズ設定用
        Dim Dsh(5) As Button            ' ダミーのボタン
        Dim ColSize() As Integer       ' 列の幅
        Dim ColName() As String        ' 列の名前
        Dim ColAlgn() As _
               System.Windows.Forms.DataGridViewContentAlignment   ' 列の配置
        Dim col As Short, row As Short          ' 行列番号
        Dim Win As frmMain
        Dim Dg As DataGrid205.DataGrid205
        Dim FitF As Boolean

        Win = frmMain
        Dg = Win.Dgrid
        Win.Dgrid.Visible = False           ' 表示を消す 操作時に時間の掛かる部分

        SetCtrlFont()                                        ' 文字サイズの取得 
        ' th and tw receive the measured height and width of one 'A'; only th feeds the row and
        ' header heights.
        GetStringSize(Win, "A", Win.Font.Name, Win.Font.Size, th, tw, FontStyle.Regular)

        ' Dgridの入力定型行数等を設定する。 

        If InBoxOnlyF = True Then
            ' FitF is passed to MatrixSet. InDtDefine sets InBoxOnlyF to True, and InDtFormSet
            ' always runs InDtDefine before this, so FitF is True on that path.
            FitF = True
        Else
            FitF = False
        End If

        With Dg
            .RowCount = 1
            .InitialSet(MX.ItemQ + NvColQ, MX.MaxDataQ + DummyDataQ, 1, False)
            .EditMode = DataGridViewEditMode.EditProgrammatically
            .MultiSelect = False      ' マルチセレクト

            .MatrixSet(MX.ItemQ + NvColQ, MX.MaxDataQ + DummyDataQ, 1, 4, FitF)
            .FontSet(.Font, .Font, Nothing) '  セルのフォント設定
            .AllowUserToResizeColumns = True

            ' 表示する年月日項目の項目幅の初期長をテストしてから初期値を設定する。
            Dim w1 As Integer, h1 As Integer
            Dim FitNm As Boolean

            ' Header-text widths are measured when IoItWidthInitF is above 0 or any stored width
            ' of columns 0–9 is below 2. One bad stored width therefore remeasures every column;
            ' otherwise the stored widths are reused.
            FitNm = False
            If IT.IoItWidthInitF > 0 Then
                FitNm = True
            Else
                For col = 0 To 9
                    If IT.IoItWidth(col) < 2 Then
                        FitNm = True
                        Exit For
                    End If
                Next
            End If

            ReDim ColSize(.ColumnCount - 1), ColName(.ColumnCount - 1), _
                  ColAlgn(.ColumnCount - 1)

            For col = 0 To .ColumnCount - 1 - 2          ' 最後の2列は列幅 0
                If FitNm Then
                    GetStringSize(Dg, MX.ItName(col), _
                         .Font.Name, .Font.Size, h1, w1, FontStyle.Regular)
                    ' Adds 5 to the width that GetOffsetCellWidth derives from the measured header
                    ' text width w1.
                    ColSize(col) = .GetOffsetCellWidth(w1) + 5      ' spaces of cell
                Else
                    ColSize(col) = IT.IoItWidth(col)
                End If

                ColName(col) = MX.ItName(col)

                ' Fixed columns and the date columns 1–3 are centered; columns from 4 on are
                ' left-aligned.
                If col < .FixedColCount Then
                    ColAlgn(col) = _
                                DataGridViewContentAlignment.MiddleCenter
                ElseIf col > 3 Then
                    ColAlgn(col) = _
                                DataGridViewContentAlignment.MiddleLeft    ' 日付以外
                Else
                    ColAlgn(col) = _
                                DataGridViewContentAlignment.MiddleCenter    ' 日付
                End If

            Next col

            ' 最後の2列は列幅 0
            ColSize(.ColumnCount - 2) = 0
            ColSize(.ColumnCount - 1) = 0

            ' Both trailing columns are hidden as well as given zero width. The following SizeSet
            ' uses th × 1.3 for rows and th × 1.5 for the header, so th = 12 gives CInt(15.6) = 16
            ' and 18.
            .Columns(.ColumnCount - 2).Visible = False
            .Columns(.ColumnCount - 1).Visible = False

            ' 列の巾と行の高さの表示
            .SizeSet(ColSize, CInt(th * 1.3), MX.DspLinQ, CInt(th * 1.5), -1, -1)

            .HdTitleSet(ColName, Nothing, Nothing)                    ' 列見出しを表示する。

            ' Column 0 of every grid row shows MX.LineName: the numbers 1 to MaxDataQ, then '*' on
            ' the spare rows.
            For row = 0 To .DataCount - 1
                .Item(0, row).Value = MX.LineName(row)

            Next row

            .AlignSet(ColAlgn, DataGridViewContentAlignment.MiddleCenter)

            .SelectionMode = DataGridViewSelectionMode.CellSelect ' セル選択

            .Visible = True

        End With ' Dg terminal

        ' 入力可の時のBOXの大きさを変える。
        Dim EditMargin As Padding

        EditMargin = New Padding(1, 5, 1, 1)       ' 1.5行

        With Win.txtEdit
            SetDefaultTextBox(Win.txtEdit, 0, 0, -2, -2)
            .BorderStyle = BorderStyle.None     ' 周りの境界線なし

            .Visible = False                        ' 入力中のコントロール 行、列の位置で表示オン

        End With

        SetCtrlColor()             ' コントロールで色を変える場合    

    End Sub

    ''' <summary>
    ''' Stretches the grid to the form width less its left offset on both sides, and to the form
    ''' height less its top offset and BtmInt. Because BtmInt is subtracted, a negative value adds
    ''' height.
    ''' </summary>
    Private Sub SetMainGridSize(ByRef Grid As DataGrid205.DataGrid205, ByRef Pform As Form, Optional ByVal BtmInt As Short = -1000)
        With Grid
            .Width = Pform.Width - .Left * 2
            .Height = Pform.Height - .Top - BtmInt
        End With
    End Sub

    ''' <summary>
    ''' Writes one record into the grid row of data row nm (1-based). The year goes in as its last
    ''' two digits, month and day through RightAsc, text fields right-trimmed. Amounts go through
    ''' CnvMoney, so zero income or expense shows blank while a zero balance shows 0. GetInData
    ''' reverses each step.
    ''' </summary>
    Private Sub SetInData(ByVal nm As Short, ByRef HHA As HhaStrct)     ' メインメニューのグリット
        Dim Dg As DataGrid205.DataGrid205

        Dg = frmMain.Dgrid
        Dim row As Short

        With Dg
            row = .GetRowNm(nm)   ' データ行のグリッド行番号
            ' Year Mod 100 keeps two digits, so a year ending in 07 shows '07'. GetInData adds
            ' 2000 back, so only years 2000–2099 survive the round trip.
            .Item(1, row).Value = Format(HHA.Year Mod 100, "00")
            .Item(2, row).Value = _
                    RightAsc(Format(HHA.Month, ""), 2)
            .Item(3, row).Value = RightAsc(Format(HHA.Day, ""), 2)
            .Item(4, row).Value = RTrim(HHA.Item)
            .Item(5, row).Value = RTrim(HHA.BrkDn)
            .Item(6, row).Value = RTrim(HHA.ShopName)
            .Item(7, row).Value = CnvMoney(Format(HHA.InMoney, ""), 0)
            .Item(8, row).Value = CnvMoney(Format(HHA.OutMoney, ""), 0)
            .Item(9, row).Value = CnvMoney(Format(HHA.Blnc, ""), 2)
            .Item(10, row).Value = Format(HHA.AccFlag, "")
            .Item(11, row).Value = Format(HHA.AccLink, "")
        End With '  Dgrid(cN)

    End Sub

    ''' <summary>
    ''' Rebuilds a record from the grid row of data row nm. Val turns empty cells into 0, so a blank
    ''' year comes back as 2000. Amounts pass through CnvMoney flag 1 before Val, so the grouped
    ''' display text becomes a plain number.
    ''' </summary>
    Private Sub GetInData(ByVal nm As Short, ByRef HHA As HhaStrct)     ' メインメニューのグリット
        Dim Dg As DataGrid205.DataGrid205

        Dg = frmMain.Dgrid
        Dim row As Short
        Dim col As Short

        With Dg
            col = .GetColNm(1)
            row = .GetRowNm(nm)   ' データ行のグリッド行番号

            HHA.Year = Val(.Item(1, row).Value) + 2000
            HHA.Month = Val(.Item(2, row).Value)
            HHA.Day = Val(.Item(3, row).Value)
            HHA.Item = CStr(.Item(4, row).Value)
            HHA.BrkDn = CStr(.Item(5, row).Value)
            HHA.ShopName = CStr(.Item(6, row).Value)
            HHA.InMoney = Val(CnvMoney(CStr(.Item(7, row).Value), 1))
            HHA.OutMoney = Val(CnvMoney(CStr(.Item(8, row).Value), 1))
            HHA.Blnc = Val(CnvMoney(CStr(.Item(9, row).Value), 1))
            HHA.AccFlag = Val(.Item(10, row).Value)
            HHA.AccLink = Val(.Item(11, row).Value)
        End With '  Dgrid(cN)

    End Sub

    ''' <summary>
    ''' Copies data rows 1 to DataQ from the grid into a freshly sized HHA. It then lowers DataQ to
    ''' the last row with a nonzero income or expense; the array keeps its original length.
    ''' </summary>
    Private Sub GetAllInData(ByRef DataQ As Short, ByRef HHA() As HhaStrct)     ' メインメニューのグリット

        ReDim HHA(DataQ - 1)
        ' 全データを収納配列に複写
        Dim wrk As Short
        For wrk = 1 To DataQ
            GetInData(wrk, HHA(wrk - 1))
        Next

        Dim n As Short, m As Short      ' データの終わり行番号
        ' Example: DataQ 5 where rows 4 and 5 have no amounts gives DataQ 3. If no row has an
        ' amount, for instance a lone opening-balance row, DataQ becomes 0.
        n = 0
        For m = DataQ To 1 Step -1
            If HHA(m - 1).InMoney > 0 Or HHA(m - 1).OutMoney > 0 Then
                n = m
                Exit For
            End If
        Next
        DataQ = n
    End Sub

    ''' <summary>
    ''' Switches the grid to another block of NowMonthQ months, saving pending edits first. A save
    ''' failure returns -1 before anything moves. On a read failure HhaInf's block start is restored
    ''' and HhaRead's nonzero result is returned.
    ''' </summary>
    Public Function ChangeHha(ByVal flag As Short, ByVal year As Short, ByVal month As Short) As Short
        ' 別のブロックのデータに切替える  flag 1:次 -1:前 0:year/monthを含むブロック
        ' 戻り 0:正常 0以外:失敗
        Dim y As Short, m As Short
        Dim SvY As Short, SvM As Short
        Dim OldQ As Short
        Dim n As Integer
        Dim rtn As Short
        Dim Grid As DataGrid205.DataGrid205 = frmMain.Dgrid

        ' 変更中のデータを書込む
        If InDtChngF = True Then
            GetAllInData(NowDtQ, HHA)
            If NowDtQ = 0 Then NowDtQ = 1
            If HhaWrite(HhaInf, NowDtQ, HHA) <> 0 Then Return (-1)
            InDtChngF = False
            AccLink.HhaInf(AccNm) = HhaInf
            If AccLinkOnFlag Then AccLinkPrcs(NowDtQ, HHA)
        End If

        ' SvY and SvM keep the current block start so it can be put back if the read fails.
        SvY = HhaInf.NowYear : SvM = HhaInf.NowMonth
        y = SvY : m = SvM
        Select Case flag
            Case 1
                AddSubMonth(y, m, HhaInf.NowMonthQ)
            Case -1
                AddSubMonth(y, m, -HhaInf.NowMonthQ)
            Case Else
                ' 今のブロックから月数単位で数えたブロック
                n = (year * 12 + month) - (y * 12 + m)
                ' Aligns to whole blocks counted from the current start. Example with NowMonthQ 3,
                ' a block starting at month 4 and a target of month 2 of the next year: n = 10,
                ' Floor(10 / 3) × 3 = 9, so the block starts at month 1 of that year. A target of
                ' month 2 of the same year gives n = -2, Floor → -1, so the start moves back 3
                ' months.
                AddSubMonth(y, m, CShort(Math.Floor(n / HhaInf.NowMonthQ) * HhaInf.NowMonthQ))
        End Select
        ' 最終月に届くブロックは最新のブロック
        Dim ly As Short = y, lm As Short = m
        AddSubMonth(ly, lm, HhaInf.NowMonthQ - 1)
        ' A block whose last month reaches the ledger's last month is stored as 0/0. GetBlockStart
        ' resolves 0/0 to the newest block ending on that month, so stepping forward near the end
        ' lands on a full latest block.
        If CmpYrMt(ly, lm, HhaInf.LstYear, HhaInf.LstMonth) >= 0 Then y = 0 : m = 0
        HhaInf.NowYear = y : HhaInf.NowMonth = m

        OldQ = NowDtQ
        rtn = HhaRead(HhaInf, NowDtQ, HHA, 0)
        ' Result 1 (too many rows) has already shown HhaReadOverErr inside HhaRead, so the
        ' read-failure message is shown only for negative results.
        If rtn <> 0 Then
            HhaInf.NowYear = SvY : HhaInf.NowMonth = SvM
            If rtn < 0 Then
                frmMSG.MsgOK("入出金ﾃﾞｰﾀの読込みに失敗しました。", "入出金データの読込み", frmMain, 0, 0)
            End If
            Return (rtn)
        End If
        InDtChngF = False
        AccLink.HhaInf(AccNm) = HhaInf

        ' グリッドを入れ替える
        ClearInData(NowDtQ + 1, OldQ + DummyDataQ)
        MX.DataQ = NowDtQ
        For n = 1 To NowDtQ
            SetInData(n, HHA(n - 1))
        Next
        DspDateSet(HHA(0).year, HHA(0).Month, HHA(0).day, _
                   HHA(NowDtQ - 1).year, HHA(NowDtQ - 1).Month, HHA(NowDtQ - 1).day)
        DspDateOn()
        RegDateOn()

        With Grid
            ' 次のブロックは先頭、前のブロックは最後、年月指定はその月の行を表示する
            Select Case flag
                Case 1
                    n = 1
                Case -1
                    ' The previous block opens at its end. The first shown row is chosen so the
                    ' last data rows fill the visible area, but it is never before row 1; 100 rows
                    ' with 20 visible gives row 82.
                    n = IsMax(1, NowDtQ - .DisplayedRowCount(False) + 2)
                Case Else
                    ' Finds the first row in or after the target month. When none is found before
                    ' the last row, the For ends with n = NowDtQ.
                    For n = 1 To NowDtQ - 1
                        If CmpYrMt(HHA(n - 1).year, HHA(n - 1).Month, year, month) >= 0 Then Exit For
                    Next
            End Select
            .FirstDisplayedScrollingRowIndex = .GetRowNm(n)
        End With
        Return (0)
    End Function

    ''' <summary>
    ''' Blanks grid columns 1–11 for data rows nm1 through nm2. The upper end is capped at the
    ''' grid's DataCount, so rows past the grid are never addressed.
    ''' </summary>
    Private Sub ClearInData(ByVal nm1 As Short, ByVal nm2 As Short)
        ' グリッドのデータ行 nm1～nm2 を消す
        Dim Dg As DataGrid205.DataGrid205 = frmMain.Dgrid
        With Dg
            For nm As Integer = nm1 To IsMin(nm2, .DataCount)
                For col As Short = 1 To 11
                    .Item(col, .GetRowNm(nm)).Value = ""
                Next
            Next
        End With
    End Sub

    ''' <summary>
    ''' Rebuilds the whole ledger from a new start date. Rows before that date are replaced by one
    ''' opening-balance row, every year file and info file is deleted, the rows are written back as
    ''' a first write, and HhaReadInit reloads the grid. A failed read or a canceled prompt returns
    ''' 0 with nothing changed.
    ''' </summary>
    Public Function InDtRestart(ByRef HhaInf As HhaInfStrct) As Short
        ' 開始日付の変更  新しい開始日付より前のデータを削除し、初期残高の行を付け直す
        ' 戻り 0:正常(中止も) 0以外:異常
        Dim WInf As HhaInfStrct
        Dim W() As HhaStrct = Nothing
        Dim WQ As Short
        Dim dt As String = ""
        Dim pst As Short
        Dim BaseMoney As Integer
        Dim NewY As Short, NewM As Short, NewD As Short
        Dim lst As New List(Of HhaStrct)
        Dim w0 As HhaStrct = Nothing
        Dim i As Integer

        If HhaInf.AllDataQ < 1 Then Return (0)

        ' 全データを読込む
        WInf = HhaInf
        ' One block spanning the first to the last month, read with flag 1, loads every row
        ' without the row limit. Because the block starts at the first month, HhaRead adds no
        ' carry-over row, so W(0) is the first stored row.
        WInf.NowYear = HhaInf.FstYear : WInf.NowMonth = HhaInf.FstMonth
        WInf.NowMonthQ = (HhaInf.LstYear * 12 + HhaInf.LstMonth) - (HhaInf.FstYear * 12 + HhaInf.FstMonth) + 1
        If HhaRead(WInf, WQ, W, 1) <> 0 Then
            frmMSG.MsgOK("入出金ﾃﾞｰﾀの読込みに失敗しました。", "入出金データの読込み", frmMain, 0, 0)
            Return (0)
        End If

        Beep()
        pst = frmDIN.DateInYMD("開始する日付を入力してください。", _
                 Format(HhaInf.FstYear, "0000") & "/" & Format(HhaInf.FstMonth, "00") & "/" & Format(HhaInf.FstDay, "00"), dt)
        If pst <> 0 Then Return (0)
        NewY = Val(Microsoft.VisualBasic.Left(dt, 4))
        NewM = Val(Mid(dt, 6, 2))
        NewD = Val(Microsoft.VisualBasic.Right(dt, 2))

        ' 初期値は新しい開始日付の前日までの残高
        BaseMoney = W(0).Blnc
        For i = 0 To WQ - 1
            If CmpYrMtDy(W(i).year, W(i).Month, W(i).day, NewY, NewM, NewD) >= 0 Then Exit For
            BaseMoney = W(i).Blnc
        Next
        If MoneyIn("最初の残高を入力してください。", BaseMoney, BaseMoney) <> 0 Then Return (0)

        ' 初期残高の行と開始日付以後のデータ(前の初期残高の行は除く)
        HhaClr(w0)
        w0.year = NewY : w0.Month = NewM : w0.day = NewD
        w0.Item = "初期残高"
        w0.Blnc = BaseMoney
        lst.Add(w0)
        For i = 0 To WQ - 1
            ' The old opening row is recognised as row 0 with neither income nor expense and is
            ' skipped. Other rows are kept only when dated on or after the new start.
            If i = 0 And W(0).InMoney = 0 And W(0).OutMoney = 0 Then Continue For
            If CmpYrMtDy(W(i).year, W(i).Month, W(i).day, NewY, NewM, NewD) >= 0 Then lst.Add(W(i))
        Next

        ' ファイルを作り直す
        For i = HhaInf.FstYear To HhaInf.LstYear
            If FileCheck(GetIoFileName(i, HhaInf)) = 0 Then Kill(GetIoFileName(i, HhaInf))
            dt = HhaInf.InfHead & Format(i, "0000") & HhaInf.InfPrim
            If FileCheck(dt) = 0 Then Kill(dt)
        Next
        ' AllDataQ 0 makes HhaWrite clear the month tables and take the first and last dates from
        ' W(0), the new opening row.
        HhaInf.AllDataQ = 0
        W = lst.ToArray()
        If HhaWrite(HhaInf, W.Length, W) <> 0 Then Return (-1)
        AccLink.HhaInf(AccNm) = HhaInf

        ' HhaReadInit と同じ状態にする
        ClearInData(1, NowDtQ + DummyDataQ)
        Return (HhaReadInit())
    End Function

    ''' <summary>
    ''' Validates the text dt entered in grid cell col,row and decides what the editor does next.
    ''' The results are 0 (move on), 1 (re-enter after an error message), 2 (re-enter after another
    ''' block was loaded) and BlncCancel (stop). A retry, a reload or a changed cell value sets
    ''' InDtChngF.
    ''' </summary>
    Public Function CheckInData(ByRef dt As String, ByVal col As Integer, _
                                ByVal row As Integer) As Short
        '-1:入力中止 0:次行へ移動　1:同じ入力する。
        Dim Dg As DataGrid205.DataGrid205 = frmMain.Dgrid
        Dim ReReadF As Short        ' 別年月のデータを読みなおす。
        Dim ErNm As Short
        Dim ColNm As Short, RowNm As Short

        ' errm(5) stays empty because OverErr returns before the lookup. The trial-mode text uses
        ' 20, the same day limit that Check1 applies.
        Dim errm(6) As String
        errm(1) = "入力内容が異常です。"
        errm(2) = "日付が異常です。"
        errm(3) = "データ登録の開始日付より前の日付は入力できません。"
        errm(4) = "金額が異常です。( 金額の範囲は 0～" & ConvGenToCur(New String("9", 9), 0) & " )"
        errm(6) = "試用モードでは" & Format(CShort(20), "") & "日までしか入力できません。"

        Dim cmd(1) As String
        Dim rtn As Short

        cmd(0) = "再 入 力"
        cmd(1) = "入力中止"

        With Dg
            ColNm = .GetDataX(col)
            RowNm = .GetDataY(row)
        End With

        ' Only existing rows and the one row right after them (NowDtQ + 1) may be edited; a cell
        ' lower down is refused without a message.
        If RowNm > NowDtQ + 1 Then       ' 主キー不十分行は入力不可
            Return (BlncCancel)
        End If

        ErNm = Check1(Dg, dt, col, row, ReReadF)      ' データのチェックする。
        If ErNm = BlncCancel Then
            Return (BlncCancel)         ' 残高調整の中止 すべての処理を中止する。
        ElseIf ErNm = OverErr Then
            HhaReadOverErr()            ' 読み込み最大数オーバー
            ' After the row-limit message, a date cell (data column 3 or lower) lets the cursor
            ' move on; any other column stops the edit.
            If ColNm > 3 Then
                Return (BlncCancel)
            Else
                Return (0)
            End If
        ElseIf ErNm > 0 Then
            Beep()
            ' Button 2 is the cancel entry of cmd; any other answer returns 1 so the value is
            ' typed again.
            rtn = frmMSG.Msg205(2, cmd, errm(ErNm), MX.DataName, frmMain, 0, 0)
            If rtn = 2 Then Return (BlncCancel) '  読込みキャンセル
            InDtChngF = True
            Return (1)                       '  再入力キーを押した場合    
        ElseIf ReReadF <> 0 Then
            If ReReadF = -1 Then
                Return (BlncCancel)
            Else
                InDtChngF = True
                Return (2)
            End If
        ElseIf RTrim(CStr(Dg.Item(col, row).Value)) <> _
            RTrim(dt) Then
            ' The comparison uses the cell as Check1 left it. Only trimmed text that differs from
            ' the new value marks the data as changed.
            InDtChngF = True
        End If
        Return (0)

    End Function

    ''' <summary>
    ''' Checks and normalises dt for the cell's data column. It returns 0, an error code from the
    ''' constants above, or BlncCancel, and sets ReReadF to 1 when another block was loaded or -1
    ''' when the edit should stop. Amount and balance cells are written to the grid and balances
    ''' recomputed here. Unless ReReadF is 1, dt ends trimmed to MX.ItSpc(col) and copied into the
    ''' edit box.
    ''' </summary>
    Private Function Check1(ByRef Grid As DataGrid205.DataGrid205, ByRef dt As String, ByVal col As Integer, _
                      ByVal row As Integer, ByRef ReReadF As Short) As Short
        '-----戻り-----0;正常  -1；残高調整の中止
        '1:入力内容が異常です。 2:日付が異常です。 
        '   3:データ登録の開始日付より前の日付は入力できません。
        '   4:金額が異常です。 5:読み込み最大数をオーバー 6:試用モードの日付制限
        ' ReReadF 1 :別の年月のデータを読む。 -1:入力中止

        Static SaveYear As String           ' 入力前の年
        ' SaveYear is Static, so the year cell's value from the last year edit survives until a
        ' later month edit, which puts it back before a different block is loaded.
        Static SaveRow As Short

        Dim ErMsg As String
        Dim wrk As String
        Dim WorkCel As String
        Dim msgD(1) As String
        msgD(0) = "は　い"
        msgD(1) = "変更中止"
        Dim i1 As String

        Dim rtn As Short, I2 As Integer
        Dim ColNm As Short, RowNm As Short
        Dim DtPos As Short
        Dim nwY As Short, nwM As Short
        Dim wrk2 As Short

        Check1 = 0

        Dim tcolNm As Short
        Dim dtn As Integer, dtn2 As Integer
        Dim strY As String = Nothing
        Dim strM As String
        Dim strD As String

        With Grid
            ColNm = .GetDataX(col)
            RowNm = .GetDataY(row)

            ' Rows past IT.MaxOnDataQ return OverErr before dt is examined.
            If RowNm > IT.MaxOnDataQ Then         ' 最大ロック数内部格納数を越える場合
                Check1 = OverErr           ' 読み込み最大数オーバー
                Exit Function                    ' 終了関数
            End If

            Select Case ColNm
                Case YearNm, MonthNm, DayNm, InMoneyNm, OutMoneyNm, BlncNm
                    ' Date and amount columns are converted to narrow characters, so full-width
                    ' digits are read by Val and IsNumeric.
                    dt = StrConv(dt, VbStrConv.Narrow)
            End Select

            Select Case ColNm

                Case YearNm                         ' 年の指定
                    ' Years are two digits, 0 to 70, counted from 2000, and are checked against
                    ' the first four digits of BaseDate.
                    If Val(dt) < 0 Or Val(dt) > 70 Then
                        Check1 = 2
                    ElseIf Val(dt) + 2000 < Val(Microsoft.VisualBasic.Left(BaseDate, 4)) Then    ' 開始年の前
                        Check1 = 3
                    End If

                    ' The cell still holds the year shown before this edit, so that old value is
                    ' what is saved.
                    SaveYear = CStr(.Item(col, row).Value)

                Case MonthNm
                    If Val(dt) < 1 Or Val(dt) > 12 Then
                        Check1 = 2
                    Else
                        strY = CStr(.Item(col - 1, row).Value)
                        ' Year and month become a six-digit number, (year + 2000) × 100 + month,
                        ' which is compared with the first six digits of BaseDate.
                        If (Val(strY) + 2000) * 100 + Val(dt) < _
                            Val(Microsoft.VisualBasic.Left(BaseDate, 6)) Then  ' 年月日開始日付より前
                            Check1 = 3
                        End If
                    End If
                    If Check1 = 0 Then
                        DtPos = CheckReReadDate(CShort(Val(strY) + 2000), CShort(Val(dt))) ' 年月が範囲外
                        ' In the newest block (Abs(DataPosF) = 2), a month past the block end
                        ' counts as new entry and no block is reloaded. Up to two months after the
                        ' last shown date it proceeds silently; beyond that it asks, and No stops
                        ' the edit.
                        If DtPos = 1 And Math.Abs(DataPosF) = 2 Then      '未入力月
                            ReReadF = 0
                            nwY = HhaInf.DspYear2 : nwM = HhaInf.DspMonth2
                            AddSubMonth(nwY, nwM, 2)
                            If CmpYrMt(nwY, nwM, CShort(Val(strY) + 2000), CShort(Val(dt))) < 0 Then
                                rtn = frmMSG.MsgYesNo("この年月のデータを入力しますか？", MX.DataName, frmMain, 0, 0, 0)
                                If rtn <> 0 Then
                                    ReReadF = -1
                                End If
                            End If
                        ElseIf DtPos <> 0 Then
                            ' Any other month outside the loaded block asks first. On Yes, a month
                            ' before the block shows a second warning, then the block containing
                            ' that month is read.
                            rtn = frmMSG.MsgYesNo("この年月のデータを入力しますか？", MX.DataName, frmMain, 0, 0, 0)
                            If rtn <> 0 Then
                                ReReadF = -1
                            Else
                                ReReadF = 0
                                If DtPos < 0 Then
                                    ErMsg = "この年月のデータのブロックを読み込みます。" & vbCrLf _
                                        & "その位置で(訂正でなくて)新規入力する場合は" & vbCrLf _
                                        & "[編集]の[現在行の前に１行挿入する]を使ってデータ入力してください。" & vbCrLf _
                                        & vbCrLf & "処理を続けますか？"
                                    rtn = frmMSG.MsgYesNo(ErMsg, MX.DataName, frmMain, 0, 0, 0)
                                    If rtn <> 0 Then
                                        ReReadF = -1
                                    End If
                                End If
                                If ReReadF = 0 Then
                                    ' The year cell gets the value saved by the last year edit
                                    ' before ReReadIoData loads that year and month. Success asks
                                    ' for the entry again (ReReadF 1); failure stops it.
                                    .Item(col - 1, row).Value = SaveYear
                                    rtn = frmMain.ReReadIoData(0, CShort(Val(strY) + 2000), CShort(Val(dt)))           ' 該当年月のデータを読み込む。
                                    If rtn <> 0 Then
                                        ReReadF = -1                ' 入力中止 
                                    Else
                                        ReReadF = 1                 ' もう一度入力要求 
                                    End If
                                End If
                            End If
                        Else
                            ReReadF = 0
                        End If

                        ' Once month and day are known, the row's date as yyyymmdd is compared
                        ' with the rows above and below. A date earlier than the row above, or
                        ' later than the row below (checked only before the last data row), sets
                        ' frmMain.PreSortF. The check is skipped once PreSortF is set, and row 0
                        ' compares against 0.
                        If ReReadF = 0 AndAlso frmMain.PreSortF = False Then  ' 次と前の行が未完成
                            strD = CStr(.Item(col + 1, row).Value)      ' 日付日をみる。
                            If Val(strD) > 0 Then
                                strY = CStr(.Item(col - 1, row).Value)
                                strM = CStr(.Item(col, row).Value)
                                dtn = (Val(strY) + 2000) * 10000 + Val(strM) * 100 + CDbl(strD)
                                If row = 0 Then
                                    dtn2 = 0
                                Else
                                    WorkCel = CStr(.Item(col - 1, row - 1).Value)
                                    dtn2 = (Val(WorkCel) + 2000) * 10000 + Val(.Item(col, row - 1).Value) * 100 + Val(.Item(col + 1, row - 1).Value)
                                End If

                                If dtn < dtn2 Then      ' データ前行より小さければ並替が必要

                                    frmMain.PreSortF = True

                                ElseIf RowNm < NowDtQ Then         ' データの最後行でなければ
                                    ' さらに下の行
                                    WorkCel = CStr(.Item(col - 1, row + 1).Value)
                                    dtn2 = (Val(WorkCel) + 2000) * 10000 + Val(.Item(col, row + 1).Value) * 100 + Val(.Item(col + 1, row + 1).Value)
                                    If dtn > dtn2 Then      ' データ次行より大きければ並替が必要
                                        frmMain.PreSortF = True
                                    End If
                                End If
                            End If
                        End If
                    End If

                Case DayNm                          '
                    ' The trial limit is tested before the 1–31 range, so day 25 in trial mode
                    ' reports code 6, not a range error.
                    If DemoF = True And Val(dt) > 20 Then
                        Check1 = 6          '試用版の制限
                    ElseIf Val(dt) < 1 Or Val(dt) > 31 Then
                        ' An out-of-range day on a row past the data abandons the row (ReReadF -1)
                        ' instead of showing an error.
                        If RowNm > NowDtQ Then              ' 追加データの場合
                            ReReadF = -1
                        Else
                            Check1 = 2
                        End If
                    Else
                        strY = CStr(.Item(col - 2, row).Value)
                        strM = CStr(.Item(col - 1, row).Value)
                        dtn = (Val(strY) + 2000) * 10000 + Val(strM) * 100 + Val(dt)
                        wrk = DateConv(Format(dtn, "00000000"), "-")
                        If CheckDate(wrk) < 0 Then          ' 日付が異常
                            Check1 = 2
                        ElseIf dtn < Val(BaseDate) Then          ' 開始年月より前
                            Check1 = 3
                        Else
                            ' Only an existing row widens the shown date range here; the new-entry
                            ' row does so when its first amount is accepted.
                            If RowNm <= NowDtQ Then    ' 既存の日付であることが確認できる。               
                                DspDateReOn(Val(strY) + 2000, Val(strM), Val(dt))
                            End If
                            If frmMain.PreSortF = False Then  ' 次と前の行が未完成
                                If row = 0 Then
                                    dtn2 = 0
                                Else
                                    WorkCel = CStr(.Item(col - 2, row - 1).Value)
                                    dtn2 = (Val(WorkCel) + 2000) * 10000 + Val(.Item(col - 1, row - 1).Value) * 100 + Val(.Item(col, row - 1).Value)
                                End If
                                If dtn < dtn2 Then      ' データ前行より小さければ並替が必要
                                    frmMain.PreSortF = True
                                ElseIf RowNm < NowDtQ Then         ' データの最後行でなければ
                                    ' さらに下の行
                                    WorkCel = CStr(.Item(col - 2, row + 1).Value)
                                    dtn2 = (Val(WorkCel) + 2000) * 10000 + Val(.Item(col - 1, row + 1).Value) * 100 + Val(.Item(col, row + 1).Value)
                                    If dtn > dtn2 Then      ' データ次行より大きければ並替が必要
                                        frmMain.PreSortF = True
                                    End If
                                End If
                            End If

                        End If
                    End If

                Case InMoneyNm, OutMoneyNm
                    '     入金、出金の場合
                    Dim SetCalc As Boolean
                    SetCalc = False
                    ' CalcMoney evaluates expressions and the tax suffix. Its '-1' failure result
                    ' is caught by the range test below.
                    wrk = CalcMoney(dt)
                    If Trim(wrk) <> "" And IsNumeric(wrk) = False Then
                        Check1 = 4
                    ElseIf Val(wrk) < 0 Or Val(wrk) > Val(New String("9", 9)) Then
                        Check1 = 4             ' 入力金額範囲外
                    ElseIf Val(wrk) = 0 Then            'データ削除
                        If RowNm <> NowDtQ + 1 Then     ' 入力開始データでない場合
                            .Item(col, row).Value = CnvMoney(dt, 0)
                            SetBlnc(Grid, row)
                            SetCalc = True
                        End If

                    Else
                        dt = wrk           ' 計算式を計算結果に置き替える。
                        '-----------------新規データの入力の場合-----------------------
                        If RowNm = NowDtQ + 1 Then         ' 新規データの行
                            NowDtQ = NowDtQ + 1               ' データ数をふやす。

                            tcolNm = ColNm - 1
                            strY = CStr(.Item(col - tcolNm, row).Value)
                            strM = CStr(.Item(col - tcolNm + 1, row).Value)
                            strD = CStr(.Item(col - tcolNm + 2, row).Value)

                            DspDateReOn(Val(strY) + 2000, Val(strM), Val(strD))

                        End If
                        ' A row carries either income or expense. Entering one blanks the other,
                        ' which sits one column right for income and one column left for expense.
                        If ColNm = InMoneyNm Then ' 入金の時
                            wrk2 = 1
                        Else                        ' 出金の時
                            wrk2 = -1
                        End If

                        If Val(.Item(col + wrk2, row).Value) <> 0 Then ' 反対の入力があった場合
                            .Item(col + wrk2, row).Value = "" ' 入力は消す。

                        End If

                        .Item(col, row).Value = CnvMoney(dt, 0)
                        SetBlnc(Grid, row)

                        SetCalc = True
                    End If
                    If SetCalc = True Then Exit Select


                Case BlncNm                                             ' 残高
                    ' i1 is the balance currently shown, as a plain number, and I2 is the change.
                    ' Example: 10,000 shown and 12,500 typed gives I2 = 2,500.
                    i1 = CnvMoney(CStr(.Item(col, row).Value), 1)
                    I2 = CInt(Val(dt) - Val(i1))
                    ' 現在の入力にひきつづく残高を計算する。
                    If I2 <> 0 Then                       ' 変化がある場合
                        Beep()

                        rtn = frmMSG.Msg205(2, msgD, _
                           "残高を変更(残高調整)しますか？", MX.DataName, frmMain, 0, 0)
                        If rtn = 2 Then
                            Check1 = BlncCancel ' 変更中止
                        Else
                            ' 調整行の日付
                            strY = CStr(.Item(.GetColNm(1), row).Value)
                            strM = CStr(.Item(.GetColNm(2), row).Value)
                            strD = CStr(.Item(.GetColNm(3), row).Value)

                            ' データ行を一行挿入する。
                            If Math.Abs(DataPosF) = 2 Then    ' 未来のデータ
                                tcolNm = NowDtQ + 1
                            Else                                'ローカルデータ            
                                tcolNm = NowDtQ
                            End If
                            Call InsGridLine2(Grid, RowNm + 1, tcolNm)      '挿入処理

                            NowDtQ = NowDtQ + 1

                            .Item(col, row + 1).Value = CnvMoney(dt, 2)      ' 調整金額の書き込み

                            ' The inserted row has the edited row's date. It books the difference
                            ' as income when the balance went up and as expense when it went down,
                            ' so the running total reaches the typed balance. I2 = 2,500 books
                            ' 2,500 income; I2 = -800 books 800 expense.
                            If I2 > 0 Then           ' 増額の場合 入金
                                .Item(.GetColNm(7), row + 1).Value = _
                                    CnvMoney(Format(I2, ""), 0)
                                .Item(.GetColNm(4), row + 1).Value = "不明な入金"
                            Else
                                .Item(.GetColNm(8), row + 1).Value = CnvMoney(Format(I2 * -1, ""), 0)
                                .Item(.GetColNm(4), row + 1).Value = "不明な出金"
                            End If

                            .Item(.GetColNm(1), row + 1).Value = strY ' 年
                            .Item(.GetColNm(2), row + 1).Value = strM ' 月
                            .Item(.GetColNm(3), row + 1).Value = strD ' 日
                            .Item(.GetColNm(5), row + 1).Value = "残高調整"

                            ' Balances are recomputed from the edited row down, which includes the
                            ' new adjustment row.
                            SetBlnc(Grid, row)

                            ' dt gets the old balance back, so the edited row shows its unchanged
                            ' balance while the new row carries the adjustment.
                            dt = i1
                        End If

                    End If
            End Select
        End With '

        ' 特定行の最後の項目へかってに移行する。
        If ReReadF <> 1 Then    ' ユーザーへの再投入依頼
            ' With ReReadF 1 the grid now shows another block, so the edit box is left alone for
            ' the repeated entry.
            dt = LeftAsc(dt, MX.ItSpc(col))
            With frmMain
                .txtEdit.Text = dt
            End With
        End If

    End Function

    Private Sub AddHhaTemp(ByVal Grid As Control, ByVal GridNm As Short, ByVal x As Short)

    End Sub

    ''' <summary>
    ''' Places a year and month against the loaded block, which spans NowMonthQ months from
    ''' HhaInf.NowYear/NowMonth. It returns -1 before the block, 1 after its last month and 0
    ''' inside. A 3-month block starting at month 11 ends at month 1 of the next year.
    ''' </summary>
    Private Function CheckReReadDate(ByVal year As Short, ByVal Month As Short) As Short
        ' 再読み込み年月の確認 戻り：-1 読込み範囲より前
        '         0  再読み込み不要 1 読込み範囲より後

        If CmpYrMt(year, Month, HhaInf.NowYear, HhaInf.NowMonth) = -1 Then
            Return (-1)
        End If
        Dim nw_y As Short, nw_m As Short
        nw_y = HhaInf.NowYear : nw_m = HhaInf.NowMonth
        AddSubMonth(nw_y, nw_m, HhaInf.NowMonthQ - 1)

        If CmpYrMt(year, Month, nw_y, nw_m) = 1 Then
            Return (1)
        End If
        Return (0)
    End Function

    ''' <summary>
    ''' Maps the grid column to its data column and returns that column's character-type flag from
    ''' MX.ItKflg.
    ''' </summary>
    Public Function GetIMEdtin(ByVal col As Short, ByVal row As Short) As Short

        Dim Dg As DataGrid205.DataGrid205 = frmMain.Dgrid
        Return (MX.ItKflg(Dg.GetDataX(col)))

    End Function

    Private Function MxNm(ByVal col As Short, ByVal row As Short) As Integer
        Dim dt As Integer
        Return (dt)
    End Function

    Private Function ConvCX(ByVal nm As Short, ByVal flag As Short) As Short
        ' 表とデータの列数と行数の変換  nm : 入力データの列、行数,flag 0:col->x 1:x->col 
        Dim rt As Short


        Return (rt)

    End Function

    Private Function ConvRY(ByVal nm As Short, ByVal flag As Short) As Short
        ' 表とデータの列数と行数の変換  nm : 入力データの列、行数,flag 0:row->y 1:y->row
        Dim rt As Short


        Return (rt)

    End Function

    Private Sub MxSort(ByVal Grid As Control, ByVal DataQ As Short)

    End Sub

    ''' <summary>
    ''' Gives the day serial of the record's date through DateTime.ToOADate. The date has no time
    ''' part, so the value is a whole day count.
    ''' </summary>
    Private Function GetDateSN(ByVal HHA As HhaStrct) As Integer
        Dim Dt As DateTime
        Dim dateSN As Integer
        Dt = New DateTime(HHA.Year, HHA.Month, HHA.Day)
        dateSN = Dt.ToOADate
        Return (dateSN)
    End Function

    ''' <summary>
    ''' First record number of month Mt in a year file, 1-based, from the running totals of month
    ''' slot counts. Month 1 starts at 1 and month Mt after all slots of months 1 to Mt-1; with 500
    ''' slots per month, month 3 starts at record 1001.
    ''' </summary>
    Private Function GetStartRecNm(ByVal Mt As Short, ByVal RecSum() As Short) As Integer
        ' 前の月の最終年月データの回数
        If Mt = 1 Then Return (1)
        Return (RecSum(Mt - 2) + 1)
    End Function

    Private Sub HhaReadOverErr()
        MsgBox("入出金データの読込み最大数をオーバーしました。" & vbCrLf _
             & "[登録]の[ｵﾌﾟｼｮﾝ設定]で[1ﾌﾞﾛｯｸあたり読込み月数]か" & vbCrLf _
             & "[1ﾌﾞﾛｯｸあたりの最大入力可能数]を変更してください。", MsgBoxStyle.Critical, "データ読込みエラー")
    End Sub

    ''' <summary>
    ''' Fills a month's unused slots after its last row. Every slot from StartRec to LastRec - 1
    ''' gets a record with year 8888, and the month's final slot gets one with year 9999.
    ''' </summary>
    Private Sub ClearMonthLatter(ByVal StartRec As Integer, ByVal LastRec As Integer, ByVal flnm As Integer)
        ' 前年月日のデータと後年月日のデータの間を埋める。
        Dim wrk As HhaStrct
        Dim Max As HhaStrct
        wrk = New HhaStrct
        Max = New HhaStrct
        InitialHha(wrk)            ' 文字列の初期化
        InitialHha(Max)            ' 文字列の初期化
        wrk.Year = 8888
        Max.Year = 9999
        For w As Integer = StartRec To LastRec - 1
            HhaBinaryWrite(flnm, w, wrk)
        Next
        HhaBinaryWrite(flnm, LastRec, Max)
    End Sub

    ''' <summary>
    ''' Opens the year's data file under a new file number returned in flnm and returns its current
    ''' record count. When FileCheck gives a negative result it returns -1 and nothing is opened.
    ''' </summary>
    Private Function HhaWriteFileOpen(ByRef HhaInf As HhaInfStrct, ByVal year As Short, _
                                      ByVal RecLen As Short, ByRef flnm As Integer) As Integer
        ' 入出金情報ファイルの書込み用オープン
        ' 戻り値:レコード数　-1 失敗
        Dim FileNm As String                      ' 入出金情報のファイル名

        FileNm = GetIoFileName(year, HhaInf)                  ' 入出金情報のファイル名

        If FileCheck(FileNm) < 0 Then
            Return (-1)
        End If

        flnm = FreeFile()
        Return (HhaBinaryOpen(FileNm, flnm)) ' 入出金情報ファイル

    End Function

    ''' <summary>
    ''' Opens the file in binary mode under the given number and returns the count of whole 108-byte
    ''' records in it, 0 for a new file.
    ''' </summary>
    Public Function HhaBinaryOpen(ByVal FileName As String, ByVal flnm As Integer) As Integer
        Dim RecSum As Integer
        FileOpen(flnm, FileName, OpenMode.Binary)
        RecSum = CInt(LOF(flnm) \ 108)
        Return (RecSum)
    End Function

    ''' <summary>
    ''' Writes record rec at byte (rec - 1) × 108 + 1, so record 3 starts at byte 217. The date
    ''' parts come first, then the three text fields cut by LeftAsc to 20, 40 and 30, then income,
    ''' expense and balance. AccFlag and AccLink are not written.
    ''' </summary>
    Public Sub HhaBinaryWrite(ByVal flnm As Integer, ByVal rec As Integer, ByRef dt As HhaStrct)
        Dim cp As Integer

        cp = (rec - 1) * 108 + 1
        FilePut(flnm, dt.Year, cp)
        FilePut(flnm, dt.Month)
        FilePut(flnm, dt.Day)
        FilePut(flnm, LeftAsc(dt.Item, 20), , False)
        FilePut(flnm, LeftAsc(dt.BrkDn, 40), , False)
        FilePut(flnm, LeftAsc(dt.ShopName, 30), , False)
        FilePut(flnm, dt.InMoney)             ' 入金額
        FilePut(flnm, dt.OutMoney)             ' 出金額
        FilePut(flnm, dt.Blnc)             ' 残高
    End Sub

    ''' <summary>
    ''' Mirrors HhaBinaryWrite's layout. The text fields are read at explicit positions 20, 40 and
    ''' 30 apart, starting where the day field ends.
    ''' </summary>
    Public Sub HhaBinaryRead(ByVal flnm As Integer, ByVal rec As Integer, ByRef dt As HhaStrct)
        Dim cp As Integer

        cp = (rec - 1) * 108 + 1
        FileGet(flnm, dt.Year, cp)
        FileGet(flnm, dt.Month)
        FileGet(flnm, dt.Day)
        cp = Seek(flnm)
        dt.Item = New String(" ", 20)
        FileGet(flnm, dt.Item, cp, False)
        dt.Item = LeftAsc(dt.Item, 20)

        cp = cp + 20
        dt.BrkDn = New String(" ", 40)
        FileGet(flnm, dt.BrkDn, cp, False)
        dt.BrkDn = LeftAsc(dt.BrkDn, 40)
        cp = cp + 40
        dt.ShopName = New String(" ", 30)
        FileGet(flnm, dt.ShopName, cp, False)
        dt.ShopName = LeftAsc(dt.ShopName, 30)
        cp = cp + 30
        FileGet(flnm, dt.InMoney, cp)             ' 入金額
        FileGet(flnm, dt.OutMoney)             ' 出金額
        FileGet(flnm, dt.Blnc)             ' 残高

        dt.AccFlag = 0
        dt.AccLink = 0
    End Sub

    ''' <summary>
    ''' Loads the block named by HhaInf.NowYear/NowMonth for up to NowMonthQ months, stopping after
    ''' the last stored month. When the block starts after the first month, the last earlier row
    ''' goes first as carry-over, and HhaWrite later recognises it by its earlier month. Returns 0;
    ''' 1 when flag is 0 and the rows exceed IT.MaxOnDataQ; -1 on any exception.
    ''' </summary>
    Friend Function HhaRead(ByRef HhaInf As HhaInfStrct, ByRef DataQ As Short, ByRef HHA() As HhaStrct, ByVal flag As Short) As Short
        ' 入出金データの読込み  NowYear/NowMonth(0/0は最新)からNowMonthQヶ月分
        ' flag 0:メイン画面用(最大数チェック・DataPosF設定) 1:作業用
        ' 戻り 0:正常 1:読込み最大数オーバー -1:読込み失敗
        Dim lst As New List(Of HhaStrct)
        Dim y As Short, m As Short
        Dim w As HhaStrct = Nothing

        Try
            GetBlockStart(HhaInf, y, m)
            ' Writing the resolved start back turns 0/0 into a concrete month, which ChangeHha
            ' then steps from.
            HhaInf.NowYear = y : HhaInf.NowMonth = m

            ' 開始月より後のブロックは前のデータ(繰越残高)を1行目にする
            If CmpYrMt(y, m, HhaInf.FstYear, HhaInf.FstMonth) > 0 Then
                If HhaPrevRead(HhaInf, y, m, w) Then lst.Add(w)
            End If
            For n As Short = 1 To HhaInf.NowMonthQ
                If CmpYrMt(y, m, HhaInf.LstYear, HhaInf.LstMonth) > 0 Then Exit For
                HhaMonthRead(HhaInf, y, m, lst)
                AddSubMonth(y, m, 1)
            Next
            ' On the row-limit error and on exceptions, DataQ and HHA are left as they were.
            If flag = 0 And lst.Count > IT.MaxOnDataQ Then
                HhaReadOverErr()            ' 読み込み最大数オーバー
                Return (1)
            End If
            DataQ = lst.Count
        Catch ex As Exception
            Return (-1)
        End Try

        If DataQ > 0 Then
            HHA = lst.ToArray()
        Else
            ' An empty block still yields one cleared element so HHA(0) can be read, with DataQ 0.
            ReDim HHA(0)
            HhaClr(HHA(0))
        End If
        If flag = 0 Then DataPosF = GetDataPos(HhaInf)
        Return (0)
    End Function

    ''' <summary>
    ''' Merges the block's rows into the stored months, recomputes balances through the ledger's
    ''' end, and rewrites each affected year file and month table. Months covered by the block are
    ''' replaced by HHA's rows; earlier and later months are read from disk. A year is rebuilt with
    ''' larger month slots when a month would fill its slots or the file size disagrees with the
    ''' table. Returns 0, or -1 after showing a message.
    ''' </summary>
    Friend Function HhaWrite(ByRef HhaInf As HhaInfStrct, ByVal DataQ As Short, ByRef HHA() As HhaStrct) As Short
        ' 入出金データの書込み  ブロックの月を書き直し、後の月の残高を再計算する
        ' 戻り 0:正常 -1:失敗(メッセージ表示済み)
        Dim sY As Short, sM As Short        ' ブロックの開始
        Dim eY As Short, eM As Short        ' 書き直す最後の月
        Dim aY As Short, aM As Short        ' 処理する最初の月
        Dim zY As Short, zM As Short        ' 処理する最後の月(データの最終月)
        Dim y As Short, m As Short
        Dim i As Integer, k As Integer, MonQ As Integer
        Dim fst As Integer = 0              ' 書込む最初の行
        Dim bal As Integer
        Dim w As HhaStrct = Nothing
        Dim fn As Integer = 0

        If DataQ < 1 Then Return (0)
        Try
            ' An empty ledger starts fresh: the tables are cleared and the first and last dates
            ' are set from HHA(0).
            If HhaInf.AllDataQ < 1 Then     ' 最初の書込み
                Array.Clear(HhaInf.IoInf, 0, HhaInf.IoInf.Length)
                Array.Clear(HhaInf.DataQ, 0, HhaInf.DataQ.Length)
                HhaInf.FstYear = HHA(0).year : HhaInf.FstMonth = HHA(0).Month : HhaInf.FstDay = HHA(0).day
                HhaInf.LstYear = HhaInf.FstYear : HhaInf.LstMonth = HhaInf.FstMonth : HhaInf.LstDay = HhaInf.FstDay
                HhaInf.NowYear = 0 : HhaInf.NowMonth = 0
            End If
            GetBlockStart(HhaInf, sY, sM)
            HhaInf.NowYear = sY : HhaInf.NowMonth = sM

            ' 1行目が前のブロックのデータ(繰越残高)なら書込まない
            If CmpYrMt(HHA(0).year, HHA(0).Month, sY, sM) < 0 Then fst = 1
            eY = sY : eM = sM
            AddSubMonth(eY, eM, HhaInf.NowMonthQ - 1)
            aY = sY : aM = sM
            ' eY/eM is stretched to the latest month in the rows and aY/aM to the earliest, so
            ' rows typed outside the block still land in their own months.
            For i = fst To DataQ - 1
                With HHA(i)
                    If CmpYrMt(.year, .Month, eY, eM) > 0 Then eY = .year : eM = .Month
                    If CmpYrMt(.year, .Month, aY, aM) < 0 Then aY = .year : aM = .Month
                End With
            Next
            ' Rows dated before the first stored year throw, and the Catch turns that into the
            ' failure message.
            If aY < HhaInf.FstYear Then Throw New ArgumentException("開始年より前のデータ")
            zY = eY : zM = eM
            ' zY/zM, the last month processed, reaches at least the ledger's last month, so every
            ' later balance is recomputed.
            If CmpYrMt(HhaInf.LstYear, HhaInf.LstMonth, zY, zM) > 0 Then zY = HhaInf.LstYear : zM = HhaInf.LstMonth

            ' 月ごとのデータ  ブロック内は書込みデータ、その他は登録済みデータ
            MonQ = (zY * 12 + zM) - (aY * 12 + aM) + 1
            Dim Mon(MonQ - 1) As List(Of HhaStrct)
            Dim Dirty(MonQ - 1) As Boolean          ' 残高の変わった月
            y = aY : m = aM
            For k = 0 To MonQ - 1
                Mon(k) = New List(Of HhaStrct)
                ' Only months outside the block are loaded from disk; block months start empty and
                ' are filled from HHA alone.
                If CmpYrMt(y, m, sY, sM) < 0 Or CmpYrMt(y, m, eY, eM) > 0 Then
                    HhaMonthRead(HhaInf, y, m, Mon(k))
                End If
                AddSubMonth(y, m, 1)
            Next
            ' 日付順に入れる(同じ日付は元の順)
            For i = fst To DataQ - 1
                With HHA(i)
                    k = (.year * 12 + .Month) - (aY * 12 + aM)
                    Dim p As Integer = Mon(k).Count
                    Do While p > 0
                        If Mon(k)(p - 1).day <= .day Then Exit Do
                        p = p - 1
                    Loop
                    Mon(k).Insert(p, HHA(i))
                End With
            Next

            ' 残高の再計算  処理する最初の月の前のデータから
            Dim BlncF As Boolean = False
            ' The starting balance is the carry-over row when processing begins at the block
            ' start; otherwise it is the last stored row before the first processed month. With
            ' neither, the first row keeps its own balance, as an opening-balance row does.
            If fst = 1 And CmpYrMt(aY, aM, sY, sM) = 0 Then
                bal = HHA(0).Blnc : BlncF = True
            ElseIf HhaPrevRead(HhaInf, aY, aM, w) Then
                bal = w.Blnc : BlncF = True
            End If
            y = aY : m = aM
            For k = 0 To MonQ - 1
                For i = 0 To Mon(k).Count - 1
                    w = Mon(k)(i)
                    If BlncF Then                   ' 最初のデータ(初期残高)はそのまま
                        ' Income is added when above 0; otherwise the expense is subtracted, so
                        ' 5,000 with income 300 gives 5,300. Only changed balances mark their
                        ' month Dirty.
                        If w.InMoney > 0 Then
                            bal = bal + w.InMoney
                        Else
                            bal = bal - w.OutMoney
                        End If
                        If w.Blnc <> bal Then
                            w.Blnc = bal
                            Mon(k)(i) = w
                            Dirty(k) = True
                        End If
                    End If
                    bal = w.Blnc : BlncF = True
                Next
            Next

            ' 年ごとに書込む
            For y = aY To zY
                Dim yi As Integer = y - HhaInf.FstYear
                Dim FileNm As String = GetIoFileName(y, HhaInf)
                ' k0 is the Mon index of January of year y. It is negative when processing starts
                ' after January (start month 4 gives -3), and indexes outside 0 to MonQ - 1 are
                ' skipped.
                Dim k0 As Integer = (y * 12 + 1) - (aY * 12 + aM)  ' 1月の位置
                Dim Exist As Boolean = (FileCheck(FileNm) = 0)
                Dim Full As Boolean = Not Exist
                Dim Wq As Integer = 0
                Dim NewMax(11) As Short
                Dim Keep(11) As List(Of HhaStrct)
                Dim RecSum(11) As Short
                Dim n As Integer

                ' A year beyond the table's capacity throws and ends in the failure message.
                If yi > HhaInf.IoInf.GetUpperBound(0) Then Throw New ArgumentException("登録年数オーバー")
                ' A year with no file is created only if it has rows to write, with FstMaxRec
                ' slots in each of its 12 months.
                If Not Exist Then
                    For m = 1 To 12
                        k = k0 + m - 1
                        If k >= 0 And k < MonQ Then Wq = Wq + Mon(k).Count
                    Next
                    If Wq = 0 Then Continue For     ' データもファイルもない年
                    For m = 1 To 12
                        HhaInf.IoInf(yi, m - 1).MaxRec = FstMaxRec
                        HhaInf.IoInf(yi, m - 1).DataQ = 0
                    Next
                End If
                ' 月ごとのデータ  処理しない月は作り直す時だけ読む
                n = 0
                For m = 1 To 12
                    k = k0 + m - 1
                    If k >= 0 And k < MonQ Then Keep(m - 1) = Mon(k) Else Keep(m - 1) = Nothing
                    n = n + HhaInf.IoInf(yi, m - 1).MaxRec
                Next
                ' The file must hold exactly the table's total slot count; any mismatch forces a
                ' full rebuild of the year.
                If Exist AndAlso FileLen(FileNm) \ HhaRecLen <> n Then Full = True
                For m = 1 To 12
                    NewMax(m - 1) = HhaInf.IoInf(yi, m - 1).MaxRec
                    ' The test is >=, so a month never fills all of its slots and its last slot
                    ' stays free for ClearMonthLatter's year-9999 record.
                    If Keep(m - 1) IsNot Nothing AndAlso Keep(m - 1).Count >= NewMax(m - 1) Then Full = True
                Next
                If Full Then
                    For m = 1 To 12
                        If Keep(m - 1) Is Nothing Then
                            Keep(m - 1) = New List(Of HhaStrct)
                            HhaMonthRead(HhaInf, y, m, Keep(m - 1))
                        End If
                        ' 一杯になった月は最大数をふやす
                        If Keep(m - 1).Count >= NewMax(m - 1) Then
                            ' Rounds up to the next whole multiple of FstMaxRec that leaves room
                            ' to spare. With a step of 500, 500 rows get 1000 slots and 1,234 rows
                            ' get 1500.
                            NewMax(m - 1) = (Keep(m - 1).Count \ FstMaxRec + 1) * FstMaxRec
                        End If
                    Next
                    For m = 1 To 12
                        HhaInf.IoInf(yi, m - 1).MaxRec = NewMax(m - 1)
                    Next
                    ' ファイルは縮まないので作り直す
                    If Exist Then Kill(FileNm)
                End If
                If HhaWriteFileOpen(HhaInf, y, HhaRecLen, fn) < 0 Then Throw New System.IO.IOException(FileNm)

                ' Slot totals are recomputed after any growth, so records go to the new month
                ' positions.
                n = 0
                For m = 1 To 12
                    n = n + HhaInf.IoInf(yi, m - 1).MaxRec
                    RecSum(m - 1) = n
                Next
                For m = 1 To 12
                    Dim L As List(Of HhaStrct) = Nothing
                    ' In a rebuild every month is written in full. Otherwise months up to eY/eM
                    ' are written and their tail cleared, while later months are written only when
                    ' Dirty; their row count is unchanged, so their tail stays as it is.
                    Dim Whole As Boolean = Full
                    k = k0 + m - 1
                    If Full Then
                        L = Keep(m - 1)
                    ElseIf k >= 0 And k < MonQ Then
                        L = Mon(k)
                        Whole = (CmpYrMt(y, m, eY, eM) <= 0)
                        If Not Whole And Not Dirty(k) Then L = Nothing   ' 変更なし
                    End If
                    If L IsNot Nothing Then
                        Dim S As Integer = GetStartRecNm(m, RecSum)
                        For i = 0 To L.Count - 1
                            HhaBinaryWrite(fn, S + i, L(i))
                        Next
                        If Whole Then ClearMonthLatter(S + L.Count, RecSum(m - 1), fn)
                        HhaInf.IoInf(yi, m - 1).DataQ = L.Count
                    End If
                Next
                FileClose(fn)
                fn = 0
                ' The month table goes to its own file per year, addressed by the 1-based year
                ' number. A failure here returns -1 after the data file has already been written
                ' and closed.
                If HhaInfWrite(HhaInf, yi + 1) <> 0 Then Return (-1) ' メッセージ表示済み
            Next

            ' Recounts totals and first and last dates from the updated tables, covering years up
            ' to zY.
            HhaInfSet(HhaInf, zY)
        Catch ex As Exception
            If fn <> 0 Then FileClose(fn)
            MsgBox("入出金データの書込みに失敗しました。" & vbCrLf & ex.Message, MsgBoxStyle.Critical, "データ書込みエラー")
            Return (-1)
        End Try
        Return (0)
    End Function

    ''' <summary>
    ''' 0/0 means the newest block, which ends at the last stored month; last month 3 with NowMonthQ
    ''' 6 gives month 10 of the previous year. The result is then clamped between the first and last
    ''' stored months.
    ''' </summary>
    Private Sub GetBlockStart(ByRef HhaInf As HhaInfStrct, ByRef y As Short, ByRef m As Short)
        ' ブロックの開始年月  0/0 は最新のブロック。開始～最終年月の範囲に収める
        If HhaInf.NowYear = 0 Then
            y = HhaInf.LstYear : m = HhaInf.LstMonth
            AddSubMonth(y, m, -(HhaInf.NowMonthQ - 1))
        Else
            y = HhaInf.NowYear : m = HhaInf.NowMonth
        End If
        If CmpYrMt(y, m, HhaInf.FstYear, HhaInf.FstMonth) < 0 Then
            y = HhaInf.FstYear : m = HhaInf.FstMonth
        ElseIf CmpYrMt(y, m, HhaInf.LstYear, HhaInf.LstMonth) > 0 Then
            y = HhaInf.LstYear : m = HhaInf.LstMonth
        End If
    End Sub

    ''' <summary>
    ''' Appends one month's rows from the year file. Nothing is added for a year outside the table,
    ''' a month whose count is below 1, or a missing file. It reads from the month's first slot for
    ''' its DataQ records, capped at the file's record count, stops at a DlmtYear record and skips
    ''' DelYear records.
    ''' </summary>
    Private Sub HhaMonthRead(ByRef HhaInf As HhaInfStrct, ByVal year As Short, ByVal Month As Short, _
                             ByVal lst As List(Of HhaStrct))
        ' 1ヶ月分のデータを lst に追加する  ファイルのない年は0件
        Dim yi As Integer = year - HhaInf.FstYear
        Dim FileNm As String
        Dim RecSum(11) As Short
        Dim fn As Integer
        Dim w As HhaStrct = Nothing
        Dim n As Integer, S As Integer, E As Integer

        If yi < 0 Or yi > HhaInf.IoInf.GetUpperBound(0) Then Exit Sub
        If HhaInf.IoInf(yi, Month - 1).DataQ < 1 Then Exit Sub
        FileNm = GetIoFileName(year, HhaInf)
        If FileCheck(FileNm) <> 0 Then Exit Sub
        For m As Short = 1 To 12
            n = n + HhaInf.IoInf(yi, m - 1).MaxRec
            RecSum(m - 1) = n
        Next
        fn = FreeFile()
        Try
            n = HhaBinaryOpen(FileNm, fn)
            S = GetStartRecNm(Month, RecSum)
            ' Example: month 3 with 500 slots per month and DataQ 40 reads records 1001 to 1040.
            E = IsMin(S + HhaInf.IoInf(yi, Month - 1).DataQ - 1, n)
            For r As Integer = S To E
                HhaBinaryRead(fn, r, w)
                If w.year = DlmtYear Then Exit For
                If w.year <> DelYear Then lst.Add(w)
            Next
        Finally
            FileClose(fn)
        End Try
    End Sub

    ''' <summary>
    ''' Walks back month by month from the month before year/Month to the first stored month. It
    ''' returns the last row of the first month that has any; year and Month are ByVal, so the
    ''' caller's values stay.
    ''' </summary>
    Private Function HhaPrevRead(ByRef HhaInf As HhaInfStrct, ByVal year As Short, ByVal Month As Short, _
                                 ByRef dt As HhaStrct) As Boolean
        ' year/month より前の最後のデータ  なければ False
        Dim lst As New List(Of HhaStrct)
        AddSubMonth(year, Month, -1)
        Do While CmpYrMt(year, Month, HhaInf.FstYear, HhaInf.FstMonth) >= 0
            HhaMonthRead(HhaInf, year, Month, lst)
            If lst.Count > 0 Then
                dt = lst(lst.Count - 1)
                Return True
            End If
            AddSubMonth(year, Month, -1)
        Loop
        Return False
    End Function

    ''' <summary>
    ''' Recounts per-year and total rows from the month tables and finds the first and last months
    ''' with rows; with none it stops after zeroing the totals. Leading empty years have their files
    ''' deleted, and the tables shift down so index 0 is again the first year with data. First and
    ''' last days come from the first row of the first month and the last row of the last month. A
    ''' concrete block start before the new first month is moved up to it.
    ''' </summary>
    Private Sub HhaInfSet(ByRef HhaInf As HhaInfStrct, ByVal LstYear As Short)
        ' 登録数・最初と最後の年月日を月別情報から求め直す。前の空の年のファイルは削除する
        Dim yq As Integer = IsMax(HhaInf.LstYear, LstYear) - HhaInf.FstYear + 1
        Dim yi As Integer, m As Short
        Dim fy As Integer = -1, fm As Short, ly As Integer = -1, lm As Short
        Dim lst As New List(Of HhaStrct)

        HhaInf.AllDataQ = 0
        For yi = 0 To yq - 1
            HhaInf.DataQ(yi) = 0
            For m = 1 To 12
                If HhaInf.IoInf(yi, m - 1).DataQ > 0 Then
                    If fy < 0 Then fy = yi : fm = m
                    ly = yi : lm = m
                    HhaInf.DataQ(yi) = HhaInf.DataQ(yi) + HhaInf.IoInf(yi, m - 1).DataQ
                End If
            Next
            HhaInf.AllDataQ = HhaInf.AllDataQ + HhaInf.DataQ(yi)
        Next
        If fy < 0 Then Exit Sub
        If fy > 0 Then              ' 最初の年が空になった
            For yi = 0 To fy - 1
                Kill(GetIoFileName(HhaInf.FstYear + yi, HhaInf))
                Kill(HhaInf.InfHead & Format(HhaInf.FstYear + yi, "0000") & HhaInf.InfPrim)
            Next
            For yi = 0 To HhaInf.IoInf.GetUpperBound(0)
                For m = 1 To 12
                    If yi + fy <= HhaInf.IoInf.GetUpperBound(0) Then
                        ' Example: fy = 2 moves year index 2 to 0 and index 3 to 1; indexes with
                        ' no source get an empty entry.
                        HhaInf.IoInf(yi, m - 1) = HhaInf.IoInf(yi + fy, m - 1)
                    Else
                        HhaInf.IoInf(yi, m - 1) = New IoInfStrct
                    End If
                Next
                If yi + fy <= HhaInf.DataQ.GetUpperBound(0) Then
                    HhaInf.DataQ(yi) = HhaInf.DataQ(yi + fy)
                Else
                    HhaInf.DataQ(yi) = 0
                End If
            Next
            HhaInf.FstYear = HhaInf.FstYear + fy
            ly = ly - fy
        End If
        HhaInf.FstMonth = fm
        HhaInf.LstYear = HhaInf.FstYear + ly : HhaInf.LstMonth = lm
        HhaInf.YearQ = ly + 1
        HhaMonthRead(HhaInf, HhaInf.FstYear, fm, lst)
        If lst.Count > 0 Then HhaInf.FstDay = lst(0).day
        lst.Clear()
        HhaMonthRead(HhaInf, HhaInf.LstYear, lm, lst)
        If lst.Count > 0 Then HhaInf.LstDay = lst(lst.Count - 1).day
        If HhaInf.NowYear <> 0 And CmpYrMt(HhaInf.NowYear, HhaInf.NowMonth, HhaInf.FstYear, fm) < 0 Then
            HhaInf.NowYear = HhaInf.FstYear : HhaInf.NowMonth = fm
        End If
    End Sub

    Public Sub HhaConv(ByVal file As String, ByVal file2 As String)

    End Sub

    ''' <summary>
    ''' Data file name for a calendar year: IoHead, the four-digit year, then IoPrim.
    ''' </summary>
    Public Function GetIoFileName(ByVal year As Short, ByVal HhaInf As HhaInfStrct) As String

        GetIoFileName = HhaInf.IoHead & Format(year, "0000") & HhaInf.IoPrim

        Return (GetIoFileName)

    End Function

    ''' <summary>
    ''' Same name from a 1-based year number counted from FstYear, so YrNm 1 is FstYear itself.
    ''' </summary>
    Public Function GetIoFileName2(ByVal YrNm As Short, ByVal HhaInf As HhaInfStrct) As String

        GetIoFileName2 = HhaInf.IoHead & Format(HhaInf.FstYear - 1 + YrNm, "0000") _
                 & HhaInf.IoPrim

        Return (GetIoFileName2)

    End Function

    ''' <summary>
    ''' Rebuilds HhaInf from the info files on disk. The year range comes from their names, each
    ''' year's month table is loaded, totals and first and last months are summed, and two one-month
    ''' reads fetch the first and last days. With no usable year it resets to an empty ledger with
    ''' 500 slots per month in year index 0. Returns 0 or HhaRead's error, showing a message for
    ''' negative errors.
    ''' </summary>
    Public Function GetHhaInf(ByRef HhaInf As HhaInfStrct) As Short
        Dim n As Short
        Dim sf As String
        Dim rc As Short
        Dim rtn As Short

        Dim WHha() As HhaStrct = Nothing     ' 読込み用
        Dim DummyRow As Short
        Dim FstYear As Short = 9999
        Dim LstYear As Short = 0

        Dim YearNo As Short

        HhaInf.AllDataQ = 0
        HhaInf.YearQ = 0
        Dim FileNm As String

        ' 検索するデータ年のパスとファイル名
        sf = Dir(HhaInf.InfHead & "*" & HhaInf.InfPrim, _
                        vbNormal)
        ' データの存在するフォルダー             'ファイルがある場合
        While sf <> ""
            FileNm = ClearPrimName(sf)
            ' A name counts only if stripping and re-adding InfPrim reproduces it. Its year is the
            ' last four characters of the stripped name.
            If FileNm & HhaInf.InfPrim = sf Then
                YearNo = Val(Microsoft.VisualBasic.Mid(FileNm, Len(FileNm) - 4 + 1, 4))
                ' 最初と最後の年を捜す。
                FstYear = IsMin(FstYear, YearNo)
                LstYear = IsMax(LstYear, YearNo)
            End If
            sf = Dir()       ' もう１回 実行
        End While
        Dim o As Short = 0
        ' Years outside 2000–3000 mean no data. That includes finding no file at all, which leaves
        ' FstYear at 9999 and LstYear at 0.
        If FstYear > 3000 Or LstYear < 2000 Then
        Else
            HhaInf.FstYear = FstYear
            For cN As Short = FstYear To LstYear     ' データの存在する年を捜す。
                ' HhaInfRead takes a 1-based year number counted from HhaInf.FstYear, so that is
                ' set first.
                rc = HhaInfRead(HhaInf, cN - HhaInf.FstYear + 1)

                If rc = 0 Then
                    HhaInfSub(cN, o, HhaInf)
                End If
            Next
        End If

        rtn = 0
        If o > 0 Then
            ' 開始、終了、本日の日付を取得する。
            HhaInf.YearQ = HhaInf.LstYear - HhaInf.FstYear + 1
            ' A one-month block at the first month gets no carry-over row, so WHha(0) is the first
            ' stored row.
            HhaInf.NowYear = HhaInf.FstYear : HhaInf.NowMonth = HhaInf.FstMonth
            HhaInf.NowMonthQ = 1

            ' 開始日付の取得
            rc = HhaRead(HhaInf, DummyRow, WHha, 1)

            If rc <> 0 Then
                rtn = rc
            Else
                HhaInf.FstDay = WHha(0).Day
                ' 0/0 selects the newest block, whose carry-over row may come first, so the last
                ' day is taken from the final row.
                HhaInf.NowYear = 0 : HhaInf.NowMonth = 0

                HhaInf.NowMonthQ = 1
                ' 最後の日付の取得
                rc = HhaRead(HhaInf, DummyRow, WHha, 1)

                If rc <> 0 Then
                    rtn = rc
                Else
                    HhaInf.LstDay = WHha(DummyRow - 1).Day
                End If

            End If

            ' データの初期化をする。
        Else
            HhaInf.FstYear = 0 : HhaInf.FstMonth = 0 : HhaInf.FstDay = 0
            HhaInf.LstYear = 0 : HhaInf.LstMonth = 0 : HhaInf.LstDay = 0
            HhaInf.DspDay1 = 0 : HhaInf.DspDay2 = 0
            HhaInf.DspMonth1 = 0 : HhaInf.DspMonth2 = 0
            HhaInf.DspYear1 = 0 : HhaInf.DspYear2 = 0
            For n = 1 To 12
                HhaInf.IoInf(0, n - 1).MaxRec = 500
                HhaInf.IoInf(0, n - 1).DataQ = 0
            Next n
            HhaInf.DataQ(0) = 0   ' 入力データの総数
            HhaInf.YearQ = 0 ' データ年数

        End If

        If rtn < 0 Then
            frmMSG.MsgOK("入出金ﾃﾞｰﾀの読込みに失敗しました。", "入出金データの読込み", frmMain, 0, 0)
        End If

        Return (rtn)
    End Function

    ''' <summary>
    ''' Totals one year's month counts. FstMonth is taken only in the first year with rows (o = 0),
    ''' at its first nonempty month. LstYear/LstMonth move to every nonempty month, so the last call
    ''' leaves the latest. o counts years with rows.
    ''' </summary>
    Private Sub HhaInfSub(ByVal Year As Short, ByRef o As Short, ByRef HhaInf As HhaInfStrct)
        ' 1年分の登録数を集計し、最初と最後のデータのある月を求める
        Dim yi As Short = Year - HhaInf.FstYear
        Dim q As Short = 0

        For m As Short = 1 To 12
            If HhaInf.IoInf(yi, m - 1).DataQ > 0 Then
                If o = 0 And q = 0 Then HhaInf.FstMonth = m
                HhaInf.LstYear = Year : HhaInf.LstMonth = m
                q = q + HhaInf.IoInf(yi, m - 1).DataQ
            End If
        Next
        HhaInf.DataQ(yi) = q
        HhaInf.AllDataQ = HhaInf.AllDataQ + q
        If q > 0 Then o = o + 1
    End Sub

    Public Sub CreateHhaInf(ByRef HhaInf As HhaInfStrct)   ' 新規データ作成

    End Sub

    Private Function HhaAllRead(ByVal file As String, ByVal YrNm As Short, _
                                ByRef IoInf() As IoInfStrct) As Short
        ' 全入出金データの読込み、年月のフォルダーがあり且つ

    End Function

    ''' <summary>
    ''' Reads a year's month table (YrNm 1 = FstYear) from its info file as fixed-length records
    ''' sized like one table entry, as many as the file holds. Returns 0 when read, 1 when the file
    ''' is missing and -1 on an error.
    ''' </summary>
    Public Function HhaInfRead(ByRef HhaInf As HhaInfStrct, ByVal YrNm As Short) As Short

        Dim fn As Short                 ' ファイルナンバー
        Dim hln As Short                ' レコード長
        Dim IfName As String            ' 年単位のファイル名
        Dim recq As Short               ' 月の代表データがはいっている。レコード数
        Dim ExtF As Short       ' 0:読込み完了 1:存在なし -1:エラー
        Dim finfo As System.IO.FileInfo
        IfName = HhaInf.InfHead & Format((YrNm + HhaInf.FstYear) - 1, "0000") _
                 & HhaInf.InfPrim

        Try
            finfo = New System.IO.FileInfo(IfName)
            If finfo.Exists Then
                hln = Len(HhaInf.IoInf(YrNm - 1, 0))
                fn = FreeFile()

                FileOpen(fn, IfName, OpenMode.Random, , , hln)
                recq = CShort(LOF(fn) \ hln)            ' 月別データのrec数 計算
                For cN As Short = 1 To recq
                    FileGet(fn, HhaInf.IoInf(YrNm - 1, cN - 1), cN)
                Next
                FileClose(fn)
                ExtF = 0
            Else
                ExtF = 1
            End If
        Catch ex As Exception
            FileClose(fn)
            ExtF = -1
        End Try
        HhaInfRead = ExtF
    End Function

    ''' <summary>
    ''' Writes all 12 month entries of year number YrNm as fixed-length records. On an error it
    ''' closes the file, shows a message and returns -1.
    ''' </summary>
    Public Function HhaInfWrite(ByRef HhaInf As HhaInfStrct, ByVal YrNm As Short) As Short
        ' 戻り:0:正常終了　-1:異常終了
        Dim fn As Integer               ' ファイルナンバー
        Dim IfName As String            ' 年単位のファイル名
        Dim hln As Short                ' レコード長

        fn = FreeFile()

        IfName = HhaInf.InfHead & Format((YrNm + HhaInf.FstYear) - 1, "0000") _
                 & HhaInf.InfPrim
        hln = Len(HhaInf.IoInf(YrNm - 1, 0))
        Try
            FileOpen(fn, IfName, OpenMode.Random, , , hln)
            For n As Short = 1 To 12
                FilePut(fn, HhaInf.IoInf(YrNm - 1, n - 1), n)
            Next
            FileClose(fn)
            HhaInfWrite = 0
        Catch ex As Exception                 ' 何かエラーがあった場合
            FileClose(fn)
            Dim msg As String
            msg = "入出金情報ファイルの書込みに失敗しました。"
            MsgBox(msg, MsgBoxStyle.OkOnly, "入出金情報ファイルの書込み")
            HhaInfWrite = -1
        End Try
    End Function

    ''' <summary>
    ''' Fills the column definition: index 0 is the row-number column, and 1–9 are the ledger items
    ''' with display widths, titles, check ranges and character types. It also makes MaxDataQ + 5
    ''' row labels and sets InBoxOnlyF, which InDtInit turns into FitF.
    ''' </summary>
    Public Sub InDtDefine(ByRef MX As DtInStrct, ByVal MaxDataQ As Short) ' データ定義設定
        Dim rn As Short             ' 項目の数  

        ' シンプル入力専用
        InBoxOnlyF = True ' BoxOnly入力専用

        With MX
            .DataName = "家計簿"
            .MaxDataQ = MaxDataQ

            .DspLinQ = IT.IoDspLinQ
        End With

        Dim pr As Short, row As Short         ' 項目番号  行数

        rn = 10        '  配列の要素数
        MX.ItemQ = 9        ' 入力項目数

        ' データベースの構造 ****************************************************
        MX.MainKey = 1      ' 主項目のメンバー名
        MX.SortF = 0      ' ソート項目
        MX.DelChr = ""     ' 結合時に除去する文字
        ReDim MX.ItSpc(rn - 1) ' .Cells(番号):列の幅
        ReDim MX.ItName(rn - 1) ' .Cells(番号):セル内容の表示名
        ReDim MX.ItKflg(rn - 1) ' .Cells(番号):文字の属性　１：漢字　２：英数　３：数値
        ReDim MX.ItCheck(rn - 1, 1) ' .Cells(番号):入力範囲　０：最小値　１：最大値
        ReDim MX.LineName(MX.MaxDataQ + 5 - 1)

        ' 項目の指定 *************************************************************
        ' 項目番号の指定          項目名          列番号 内部フラグ
        '                            NOは位置
        MX.ItName(0) = "No."
        pr = 1 : MX.ItSpc(pr) = 2 : MX.ItName(pr) = " 年" : MX.ItCheck(pr, 0) = "0" : MX.ItCheck(pr, 1) = "99" : MX.ItKflg(pr) = 3 '  年                1
        pr = pr + 1 : MX.ItSpc(pr) = 2 : MX.ItName(pr) = " 月" : MX.ItCheck(pr, 0) = "0" : MX.ItCheck(pr, 1) = "12" : MX.ItKflg(pr) = 3 '  月                2
        pr = pr + 1 : MX.ItSpc(pr) = 2 : MX.ItName(pr) = " 日" : MX.ItCheck(pr, 0) = "0" : MX.ItCheck(pr, 1) = "31" : MX.ItKflg(pr) = 3 '  日                3
        pr = pr + 1 : MX.ItSpc(pr) = 20 : MX.ItName(pr) = " 　項　目　名      " : MX.ItCheck(pr, 0) = "" : MX.ItCheck(pr, 1) = "" : MX.ItKflg(pr) = 1 '  項  目            4
        pr = pr + 1 : MX.ItSpc(pr) = 40 : MX.ItName(pr) = "  内 訳・備 考       " : MX.ItCheck(pr, 0) = "" : MX.ItCheck(pr, 1) = "" : MX.ItKflg(pr) = 1 '  内訳・備考        5
        pr = pr + 1 : MX.ItSpc(pr) = 30 : MX.ItName(pr) = "  店名・相手先     " : MX.ItCheck(pr, 0) = "" : MX.ItCheck(pr, 1) = "" : MX.ItKflg(pr) = 1 '  店名・相手先      6
        pr = pr + 1 : MX.ItSpc(pr) = 10 : MX.ItName(pr) = "  入　金  " : MX.ItCheck(pr, 0) = "0" : MX.ItCheck(pr, 1) = "10000000" : MX.ItKflg(pr) = 3 '  入  金            7
        pr = pr + 1 : MX.ItSpc(pr) = 10 : MX.ItName(pr) = "  出　金  " : MX.ItCheck(pr, 0) = "0" : MX.ItCheck(pr, 1) = "10000000" : MX.ItKflg(pr) = 3 '  出  金            8
        pr = pr + 1 : MX.ItSpc(pr) = 10 : MX.ItName(pr) = "  残　高   " : MX.ItCheck(pr, 0) = "0" : MX.ItCheck(pr, 1) = "10000000" : MX.ItKflg(pr) = 3 '  残  高           9

        ' Rows past MaxDataQ are labelled '*', matching the five spare rows that InDtInit adds.
        For row = 1 To MX.MaxDataQ + 5
            If row > MX.MaxDataQ Then
                MX.LineName(row - 1) = "*"
            Else
                MX.LineName(row - 1) = CStr(row)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Converts between amounts and grid text. Flag 0 groups the digits and shows zero as blank;
    ''' flag 2 shows zero as 0; both pass the text through RightAsc with width 11, so 1234567
    ''' becomes 1,234,567. Other flags format with General Number and cut the result to 9 through
    ''' LeftAsc; callers pass that result to Val.
    ''' </summary>
    Public Function CnvMoney(ByVal dt As String, ByVal flag As Short) As String
        ' 金額の表示形式の変換
        ' flag : 0 画面表示用 (0は空白)
        '        2 画面表示用 (0も表示)
        '        その他 画面から数値文字列に変換する場合
        Dim LinQw As Short = 9
        Dim wrk As String
        Dim n As Integer

        If flag = 0 Then
            wrk = Format(Val(dt), "#,#")
            n = LinQw + 2
            CnvMoney = RightAsc(wrk, n)
        ElseIf flag = 2 Then
            wrk = Format(Val(dt), "#,0")
            n = LinQw + 2
            CnvMoney = RightAsc(wrk, n)
        Else                '' 画面から入る場合
            wrk = Format(dt, "General Number")
            n = LinQw
            CnvMoney = LeftAsc(wrk, n)
        End If

    End Function

    ''' <summary>
    ''' Asks for an amount, offering Min as the starting text and limiting input to 0–999,999,999
    ''' through Input205. mOut is set from the returned text either way. The result is Input205's
    ''' code, and callers treat any nonzero value as canceled.
    ''' </summary>
    Public Function MoneyIn(ByVal msg As String, ByVal Min As Integer, ByRef mOut As Integer) As Short
        Dim mInS As String
        Dim ipj As String
        Dim rtn As Short
        Dim maxM As String = New String("9", 9)
        mInS = Format(Min, "")
        ipj = LeftAsc(mInS, 9)
        rtn = frmMSG.Input205(ipj, msg, "金額入力", frmMain, 0, 0, "0," & maxM, 0)
        mOut = Val(ipj)
        MoneyIn = rtn
    End Function
    Private Sub HhaClr(ByRef HHA As HhaStrct)       ' 変数の初期化

        HHA.Year = 0
        HHA.Month = 0
        HHA.Day = 0

        HHA.Item = ""       ' 項目 
        HHA.BrkDn = ""   ' 内訳
        HHA.ShopName = ""   ' 店名
        HHA.InMoney = 0       ' 入金
        HHA.OutMoney = 0       ' 出金
        HHA.Blnc = 0        ' 残金

    End Sub

    ''' <summary>
    ''' Converts a cell's text for data column nm. Flag 0 gives the display form: a two-digit year,
    ''' right-aligned month and day, and amounts through CnvMoney 0 (or 2 for the balance). Any
    ''' other flag gives the raw form: trimmed text, amounts through CnvMoney 1. Text columns are
    ''' right-trimmed either way, and other columns return an empty string.
    ''' </summary>
    Public Function CnvInData(ByVal nm As Short, ByVal dtx As String, _
                     ByVal flag As Short) As String
        ' データの入る項目の場合  

        Dim dt As String = ""
        dtx = RTrim(dtx)
        Select Case nm
            Case YearNm                              ' 
                If flag = 0 Then
                    dt = Format(Val(dtx), "00")
                Else
                    dt = Trim(dtx)
                End If
            Case MonthNm, DayNm
                If flag = 0 Then
                    dt = RightAsc(Trim(dtx), 2)
                Else
                    dt = Trim(dtx)
                End If
            Case InMoneyNm, OutMoneyNm, BlncNm
                If flag = 0 Then
                    If nm = BlncNm Then
                        dt = CnvMoney(dtx, 2)
                    Else
                        dt = CnvMoney(dtx, 0)
                    End If
                Else
                    dt = CnvMoney(dtx, 1)
                End If

            Case ItemNm, BrkDnNm, ShopNm
                dt = RTrim(dtx)
        End Select

        Return (dt)

    End Function

    Public Function GetGridDt(ByVal Grid As DataGrid205.DataGrid205, ByVal col As Short, _
                              ByVal row As Short) As String

        Dim dtx As String
        dtx = CStr(Grid.Item(col, row).Value)
        Return (dtx)
    End Function

    ''' <summary>
    ''' Recomputes the balance column from grid row row down to the last data row. Callers pass the
    ''' first row that changed, because each balance depends only on the row above.
    ''' </summary>
    Public Sub SetBlnc(ByVal Grid As DataGrid205.DataGrid205, ByVal row As Short)
        ' 残高計算

        Dim Blnk As Integer, ColM1 As Integer, ColM2 As Short
        Dim ColN7 As Integer, ColN8 As Integer
        Dim RowNm As Short
        With Grid
            ColN7 = .GetColNm(7)
            ColN8 = .GetColNm(8)
            ColM2 = .GetColNm(9)
            If row < 1 Then row = 1
            Blnk = Val(CnvInData(9, CStr(.Item(ColM2, row - 1).Value), 1))

            ' The loop counts data rows, so it stops at NowDtQ and the spare rows below keep their
            ' cells.
            RowNm = .GetDataY(row)
            ' The starting balance is taken from the grid row above. When the first grid row is
            ' given, its own balance is kept as the starting point. Each row adds its income if
            ' that is above 0 and otherwise subtracts its expense. For example, 10,000 followed by
            ' an expense of 1,200 gives 8,800. If a row has both, its expense is ignored.
            Do While RowNm <= NowDtQ                  ' 
                ColM1 = Val(CnvInData(7, CStr(.Item(ColN7, row).Value), 1))
                If ColM1 > 0 Then         ' 入金

                    Blnk = Blnk + ColM1
                Else
                    ColM1 = Val(CnvInData(8, CStr(.Item(ColN8, row).Value), 1))
                    Blnk = Blnk - ColM1
                End If
                .Item(ColM2, row).Value = CnvMoney(Format(Blnk, ""), 2)
                RowNm = RowNm + 1
                row = row + 1
            Loop

        End With
    End Sub

    ''' <summary>
    ''' Recomputes balances for every data row from a given opening balance. Unlike SetBlnc, row 1's
    ''' balance also includes its own amounts: 1,000 with row 1 income 200 gives 1,200 on row 1.
    ''' </summary>
    Public Sub SetFirstBlnc(ByRef Grid As DataGrid205.DataGrid205, ByVal Blnc As Integer)
        ' 初期残高から残高を計算する。

        Dim colM1 As Integer, ColM2 As Short
        Dim ColN7 As Integer, ColN8 As Integer
        Dim row As Short, RowNm As Short
        With Grid
            RowNm = 1
            row = .GetRowNm(RowNm)

            ColM2 = .GetColNm(9)
            ColN7 = .GetColNm(7)
            ColN8 = .GetColNm(8)
            Do While RowNm <= NowDtQ
                colM1 = Val(CnvInData(7, CStr(.Item(ColN7, row).Value), 1))
                If colM1 > 0 Then         ' 入金
                    Blnc = Blnc + colM1
                Else
                    colM1 = Val(CnvInData(8, CStr(.Item(ColN8, row).Value), 1))
                    Blnc = Blnc - colM1
                End If
                .Item(ColM2, row).Value = CnvMoney(Format(Blnc, ""), 2)
                RowNm = RowNm + 1
                row = row + 1                              ' 入出金行の進行
            Loop   ' cN
        End With '  Dgrid(cN)

    End Sub
    ''' <summary>
    ''' Sorts the data rows by date, keeping the original order within a date, and writes them back
    ''' to the grid. Rows are first pulled into HHA, which trims trailing rows without amounts and
    ''' updates dtQ; with fewer than two rows it returns without change. Balances are then
    ''' recomputed from the second row, and the cursor goes back to its cell.
    ''' </summary>
    Public Sub InDtSort2(ByRef Dg As DataGrid205.DataGrid205, ByRef dtQ As Short)
        ' 行の並替
        Dim SingCN As Short     ' 一つの日付内にて最小番号
        Dim CurCol As Integer, CurRow As Integer
        Dim row As Short
        Dim clm As Integer, r2 As Integer

        Dim wrk2() As HhaStrct
        Dim dt As Integer
        Dim loc As Short
        Dim wQ As Short

        If 2 > dtQ Then Exit Sub
        frmMSG.MsgOn("登録データ並び替え中・・・　しばらくお待ちください。", "登録データ並び替え")

        CurCol = Dg.CurrentCell.ColumnIndex      ' ｶｰｿﾙの位置列番号
        CurRow = Dg.CurrentCell.RowIndex      ' ｶｰｿﾙの位置行番号

        wQ = dtQ
        Call GetAllInData(wQ, HHA)    'データを内部配列に移行する。
        If wQ < 2 Then
            frmMSG.MsgOff()
            Exit Sub
        End If
        dtQ = wQ
        ' データを順に最小値からピックアップする。
        ReDim wrk2(dtQ - 1)
        ' The first pass finds the earliest date and its first row; 30000000 and 300000000 both
        ' exceed any yyyymmdd value.
        dt = 30000000
        For row = 1 To dtQ
            With HHA(row - 1)
                clm = .Year * 10000 + .Month * 100 + .Day
            End With
            If clm < dt Then
                dt = clm
                SingCN = row
            End If
        Next

        loc = 1
        ' Each pass copies, in row order, every row from SingCN on whose date is r2, while finding
        ' the next larger date and its first row. Dates 5, 3, 5, 1 come out as 1, 3, then both 5s
        ' in their original order.
        Do
            r2 = dt
            dt = 300000000
            For row = 1 To dtQ

                With HHA(row - 1)      'row番号のデータと格納場所を比較する。
                    clm = .Year * 10000 + .Month * 100 + .Day
                End With
                If row >= SingCN Then
                    If clm = r2 Then   ' 同じ日付のデータを順に格納する。
                        wrk2(loc - 1) = HHA(row - 1)

                        loc = loc + 1
                        If loc > dtQ Then Exit Do
                    End If
                End If
                If clm > r2 And clm < dt Then
                    dt = clm
                    SingCN = row
                End If
            Next
        Loop While loc <= dtQ

        With Dg
            For row = 1 To dtQ
                Call SetInData(row, wrk2(row - 1))
            Next

            .CurrentCell = .Item(CurCol, CurRow)
            ' Row 1 keeps its balance as the start, so SetBlnc begins at the grid row of data row
            ' 2.
            Call SetBlnc(Dg, .GetRowNm(2))
        End With

        frmMSG.MsgOff()
    End Sub

    Public Sub SetRegNm(ByVal Grid As Control, ByVal row As Short)

    End Sub
    ''' <summary>
    ''' Evaluates an amount expression with CalcDecAll and returns it as text; empty input gives '0'
    ''' and any exception gives '-1'. A trailing % or * is removed and marks the amount for tax.
    ''' That amount is multiplied by 1 + TaxRatio / 100 and made whole according to IT.TaxCalcType:
    ''' 0 rounds down, 1 to nearest, 2 up.
    ''' </summary>
    Public Function CalcMoney(ByVal dt As String) As String
        '  計算式があった場合近似で計算する。
        '  消費税の内外判断を行う。
        Dim cDt As Decimal
        Dim p As Boolean
        Dim wrk As String
        Dim rt As Single

        Try
            wrk = Trim(dt)

            If Len(wrk) = 0 Then Return ("0")
            p = False
            rt = IT.TaxRatio / 100
            If InStr("%*", Microsoft.VisualBasic.Right(wrk, 1)) Then
                wrk = Microsoft.VisualBasic.Left(wrk, Len(wrk) - 1)
                p = True
            End If
            cDt = CalcDecAll(wrk, 30)
            ' ", (0～9), *,% 許可しないときエラーになる
            '  消費税であれば外税と内税を分けて行う。
            If p Then          ' 計算式
                Select Case IT.TaxCalcType
                    Case 0          ' 切り捨て
                        ' Example with TaxRatio 8: 999% gives 1,078.92, which becomes 1,078
                        ' rounding down and 1,079 rounding to nearest or up.
                        cDt = Microsoft.VisualBasic.Int(cDt * (1 + rt) + 0.0001)
                    Case 1          ' 四捨五入
                        cDt = Microsoft.VisualBasic.Int(cDt * (1 + rt) + 0.5001)

                    Case 2          ' 切り上げ
                        cDt = Microsoft.VisualBasic.Int(cDt * (1 + rt) + 0.9999)
                End Select
            End If
            Return (Format(cDt, ""))
        Catch ex As Exception
            Return (Format(-1, ""))
        End Try


    End Function
    ''' <summary>
    ''' Opens an empty grid row at data row nm by moving rows nm to dtQ one row down, last row first
    ''' so nothing is overwritten. It then blanks all 11 columns of row nm and raises dtQ for the
    ''' caller. Example: dtQ 5 and nm 3 move rows 5, 4 and 3 to 6, 5 and 4.
    ''' </summary>
    Public Sub InsGridLine2(ByRef Grid As DataGrid205.DataGrid205, ByVal nm As Short, ByRef dtQ As Short)
        ' 行の挿入

        Dim ColNm As Short
        Dim RowNm As Short
        Dim row As Integer, col As Short

        With Grid
            ColNm = .GetColNm(1)

            RowNm = .GetRowNm(dtQ)

            For row = dtQ To nm Step -1
                For col = 0 To 10
                    .Item(ColNm + col, RowNm + 1).Value = .Item(ColNm + col, RowNm).Value
                Next
                RowNm = RowNm - 1
            Next

            RowNm = .GetRowNm(nm)
            For col = 0 To 10
                .Item(ColNm + col, RowNm).Value = ""
            Next
        End With

        dtQ = dtQ + 1

    End Sub
    ''' <summary>
    ''' Like InsGridLine2, but it moves rows nm to dtQ + 1. It then blanks only the item, note,
    ''' shop, income and expense columns and the two link columns, so the new row keeps the date and
    ''' balance of the row that was there.
    ''' </summary>
    Public Sub InsGridLine(ByRef Grid As DataGrid205.DataGrid205, ByVal nm As Short, ByRef dtQ As Short)
        ' 行の挿入

        Dim ColNm As Short
        Dim RowNm As Short
        Dim row As Integer, col As Short

        With Grid
            ColNm = .GetColNm(1)

            For row = dtQ + 1 To nm Step -1
                RowNm = .GetRowNm(row)
                For col = 0 To 10
                    .Item(ColNm + col, RowNm).Value = .Item(ColNm + col, RowNm - 1).Value
                Next col
            Next row

            RowNm = .GetRowNm(nm)
            For col = 4 To 8            ' 入力項目部をクリアする。
                .Item(.GetColNm(col), RowNm).Value = ""
            Next
            For col = 1 To 2                ' 連携項目をクリアする。
                .Item(.GetColNm(9 + col), RowNm).Value = ""
            Next
        End With

        dtQ = dtQ + 1

    End Sub

    ''' <summary>
    ''' Removes data row nm by moving the rows below it up one and blanking the row after the new
    ''' end. In the newest block the row after the data moves too, keeping a started new-entry row.
    ''' When nm is within the data, dtQ and NowDtQ drop by one and balances are recomputed from row
    ''' nm down.
    ''' </summary>
    Public Sub DelGridLine(ByRef Grid As DataGrid205.DataGrid205, ByVal nm As Integer, ByRef dtQ As Integer)
        ' データ行の削除
        Dim ColNm As Integer, row As Integer, col As Integer, RowNm As Integer
        Dim LstRow As Integer
        With Grid
            ColNm = .GetColNm(1)

            LstRow = dtQ - 1

            If Math.Abs(DataPosF) = 2 Then LstRow = LstRow + 1

            For row = nm To LstRow
                RowNm = .GetRowNm(row)

                For col = 0 To 10
                    .Item(ColNm + col, RowNm).Value = .Item(ColNm + col, RowNm + 1).Value

                Next col
            Next row
            RowNm = .GetRowNm(LstRow + 1)     ' 最終行
            For col = 0 To 10
                .Item(ColNm + col, RowNm).Value = ""

            Next col

        End With

        If nm <= dtQ Then           ' データの削除等で最終行以前の行の日付等により残高の再計算
            dtQ = dtQ - 1           ' ローカル変数
            NowDtQ = dtQ
            With Grid
                RowNm = .GetRowNm(nm)
                SetBlnc(Grid, RowNm)
                '残高再計算
            End With


        End If
    End Sub

    ''' <summary>
    ''' Writes pending edits the same way as InDataEnd, forcing at least one row for the same
    ''' reason. For a flag other than 0, it shows a result message for WaitSub(1.5) whether or not
    ''' anything was written. It returns -1 only when HhaWrite fails.
    ''' </summary>
    Public Function HhaNowSave(ByVal flag As Short) As Short
        ' データ書込み 
        '      0     終了の時
        '      1     [保存]メニュー操作

        Dim sry As Short
        Dim tmp As Short
        Dim fg As Short
        Dim tit As String = Nothing
        If InDtChngF = True Then

            Call GetAllInData(NowDtQ, HHA)

            If NowDtQ = 0 Then NowDtQ = 1
            sry = HhaWrite(HhaInf, NowDtQ, HHA)
            If sry <> 0 Then
                Return (-1)
            Else
                tit = "完了しました。"
                fg = 0
                InDtChngF = False
                If AccLinkOnFlag = True Then
                    AccLink.HhaInf(AccNm) = HhaInf
                    tmp = AccLinkPrcs(NowDtQ, HHA)
                End If
            End If
        Else
            tit = "すでに最終データが書込まれています。"
            fg = 0
        End If
        If flag <> 0 And fg = 0 Then
            frmMSG.MsgOn(tit, "強制保存")
            Call WaitSub(1.5)              ' 転送時間を待つ

            frmMSG.MsgOff()
            Application.DoEvents()

        End If
        Return (0)
    End Function

    ''' <summary>
    ''' Adds AddSub months and carries into the year in either direction, for any size of step.
    ''' Month 11 + 3 gives month 2 of the next year, and month 2 - 5 gives month 9 of the previous
    ''' year.
    ''' </summary>
    Public Sub AddSubMonth(ByRef year As Short, ByRef Month As Short, ByVal AddSub As Short)
        ' 月の加減
        Month = Month + AddSub
        While Month > 12
            Month = Month - 12
            year = year + 1
        End While

        While Month < 1
            Month = Month + 12
            year = year - 1
        End While
    End Sub

    ''' <summary>
    ''' Shifts a date by AddSub days through DateConvToSN and DateConvFromSN, so month and year
    ''' boundaries are handled there. The result text is read as yyyyMMdd.
    ''' </summary>
    Public Sub AddSubDay(ByRef year As Short, ByRef Month As Short, ByRef day As Short, ByVal AddSub As Short)
        ' 日の加減
        Dim wrk As String
        Dim n As Integer

        n = DateConvToSN(Format(year, "") & Format(Month, "00") & Format(day, "00"))
        wrk = DateConvFromSN(n + AddSub, "")

        year = Val(Microsoft.VisualBasic.Left(wrk, 4))
        Month = Val(Mid(wrk, 5, 2))
        day = Val(Microsoft.VisualBasic.Right(wrk, 2))

    End Sub

    ''' <summary>
    ''' Returns -1, 0 or 1 as the first year-month is before, equal to or after the second, by
    ''' comparing year × 100 + month.
    ''' </summary>
    Public Function CmpYrMt(ByVal y1 As Short, ByVal M1 As Short, _
                      ByVal y2 As Short, ByVal M2 As Short) As Short
        ' 年月の前後のチェック 
        Dim SeqA As Integer, SeqB As Integer

        SeqA = y1 * 100 + M1
        SeqB = y2 * 100 + M2
        If SeqA < SeqB Then
            Return (-1)
        ElseIf SeqA > SeqB Then
            Return (1)
        End If
        Return (0)                'SeqA = SeqB
    End Function

    ''' <summary>
    ''' Gives the same three-way result for full dates, each folded into one integer as year × 1200
    ''' + month × 100 + day.
    ''' </summary>
    Public Function CmpYrMtDy(ByVal y1 As Short, ByVal M1 As Short, ByVal d1 As Short, _
                      ByVal y2 As Short, ByVal M2 As Short, ByVal d2 As Short) As Short
        ' 年月日の前後のチェック 
        Dim SeqA As Integer, SeqB As Integer

        SeqA = y1 * 1200 + M1 * 100 + d1      ' 年と月と日の整数にする。
        SeqB = y2 * 1200 + M2 * 100 + d2
        If SeqA < SeqB Then
            Return (-1)
        ElseIf SeqA > SeqB Then
            Return (1)
        End If
        Return (0)                'SeqA = SeqB
    End Function

    ''' <summary>
    ''' The sign tells whether the block starts after the first stored month (+) or at or before it
    ''' (-). The value doubles when the block's last month reaches the last stored month, so a block
    ''' covering the whole ledger gives -2.
    ''' </summary>
    Public Function GetDataPos(ByRef HhaInf As HhaInfStrct) As Short
        ' 現在のデータ位置
        Dim y As Short, M As Short
        Dim rtn As Short
        y = HhaInf.NowYear : M = HhaInf.NowMonth
        If CmpYrMt(y, M, HhaInf.FstYear, HhaInf.FstMonth) = 1 Then
            rtn = 1
        Else
            rtn = -1
        End If

        AddSubMonth(y, M, HhaInf.NowMonthQ - 1) ' データは最上行が最も古い。

        If CmpYrMt(y, M, HhaInf.LstYear, HhaInf.LstMonth) >= 0 Then
            rtn = rtn * 2
        End If
        Return (rtn)

    End Function

    ''' <summary>
    ''' Shows the stored first-to-last date range in status panel 1, or a no-data text when AllDataQ
    ''' is below 1, and today's date in panel 5.
    ''' </summary>
    Public Sub RegDateOn()
        ' 本体の登録開始最終日付表示 
        Dim tit As String
        Dim wrk As String

        If HhaInf.AllDataQ < 1 Then
            tit = " 登録済みデータ無し"
        Else
            tit = CStr(HhaInf.FstYear) & DateDlmtY _
                    & Format(HhaInf.FstMonth, "00") & DateDlmtM _
                    & Format(HhaInf.FstDay, "00") _
                    & " ～" & HhaInf.LstYear & DateDlmtY _
                    & Format(HhaInf.LstMonth, "00") & DateDlmtM _
                    & Format(HhaInf.LstDay, "00") & " "
        End If
        frmMain.TssDate(1).Text = tit

        wrk = Format(Today(), "yyyyMMdd")  ' 現在の日付表示

        frmMain.TssDate(5).Text = Microsoft.VisualBasic.Left(wrk, 4) & DateDlmtY _
             & Mid(wrk, 5, 2) & DateDlmtM _
             & Microsoft.VisualBasic.Right(wrk, 2) & " "

    End Sub

    ''' <summary>
    ''' Writes the shown first and last dates, the range the grid is showing, to status panel 3.
    ''' </summary>
    Public Sub DspDateOn()
        ' 表示位置の最初と最後の日付 
        With frmMain
            .TssDate(3).Text = CStr(HhaInf.DspYear1) & DateDlmtY & Format(HhaInf.DspMonth1, "00") & DateDlmtM _
                & Format(HhaInf.DspDay1, "00") _
                & " ～" & HhaInf.DspYear2 & DateDlmtY _
                & Format(HhaInf.DspMonth2, "00") & DateDlmtM _
                & Format(HhaInf.DspDay2, "00") & " "


        End With
    End Sub

    ''' <summary>
    ''' Widens the shown date range to include y/m/d and redraws only when it changed. A date before
    ''' the start moves the start; otherwise a date after the end moves the end.
    ''' </summary>
    Public Sub DspDateReOn(ByVal y As Short, ByVal m As Short, ByVal d As Short)
        ' 表示日付の再設定
        Dim rtn As Short
        Dim zan As Short

        zan = 0
        rtn = CmpYrMtDy(HhaInf.DspYear1, HhaInf.DspMonth1, HhaInf.DspDay1, y, m, d)

        If rtn = 1 Then                 ' 最初より小さい
            HhaInf.DspYear1 = y : HhaInf.DspMonth1 = m : HhaInf.DspDay1 = d
            zan = 1
        Else

            rtn = CmpYrMtDy(HhaInf.DspYear2, HhaInf.DspMonth2, HhaInf.DspDay2, y, m, d)
            If rtn = -1 Then                 ' 最後より大きい
                HhaInf.DspYear2 = y : HhaInf.DspMonth2 = m : HhaInf.DspDay2 = d
                zan = 1
            End If
        End If
        If zan <> 0 Then
            DspDateOn()
        End If
    End Sub

    ''' <summary>
    ''' Replaces the shown range without redrawing; InDataStart and ChangeHha call DspDateOn right
    ''' after it.
    ''' </summary>
    Public Sub DspDateSet(ByVal y1 As Short, ByVal M1 As Short, ByVal d1 As Short, _
                          ByVal y2 As Short, ByVal M2 As Short, ByVal d2 As Short)
        ' 日付の強制設定
        HhaInf.DspYear1 = y1 : HhaInf.DspMonth1 = M1 : HhaInf.DspDay1 = d1
        HhaInf.DspYear2 = y2 : HhaInf.DspMonth2 = M2 : HhaInf.DspDay2 = d2

    End Sub

    Public Class MyDataGrid : Inherits DataGrid
        ''' <summary>
        ''' Scrolls by passing the grid's own vertical-scroll handler a scroll event whose new value
        ''' is rowNum.
        ''' </summary>
        Public Sub SetTopRow(ByVal rowNum As Integer)
            Dim e As ScrollEventArgs = New _
                ScrollEventArgs(ScrollEventType.LargeIncrement, rowNum)

            GridVScrolled(Me, e)

        End Sub
    End Class

End Module
