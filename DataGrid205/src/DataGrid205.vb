' Turns a DataGridView into a fixed-layout entry grid: its leading columns are frozen, read-only
' labels, and the cells after them are addressed by 1-based data coordinates. InitialSet calls
' MatrixSet first, then SizeSet, AlignSet and FontSet, because each of these walks the columns
' MatrixSet created. HdTitleSet, ColorSet and SetData then fill titles, colors and values, and
' GetData/GetDataS read the values back. ProcessDataGridViewKey raises KeyCheck and CheckInData
' for navigation keys, while ProcessDialogKey raises only CheckInData for Tab and Enter; either
' one swallows the key when a handler reports non-zero. In edit mode Enter goes to
' ProcessRightKey, which uses GetNextCell to move to the next editable cell. CellEnter205 and
' CellLeave205 paint and restore the edit background, and they do nothing while InitializingFlag
' is set.
Imports System.Windows.Forms
Imports System.Drawing
Public Class DataGrid205
    Public Sub New()
        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
    End Sub

    'メンバー変数定義
    '初期化フラグ
    Private IniFlag As Boolean = False
    '縦バーが固定で非スクロールする数
    Private FixedColQ As Integer = 0
    '編集モード時の、データ・モード色
    Private EdBackColor As Color = Color.White
    '選択モードフラグ
    Private SelModeF As Boolean = False
    'データ外タブでフォーカス排出するフラグ
    Private SendTabF As Boolean = True

#Region " 初期化関連"
    '   InitializingFlag 初期化フラグ
    '   FixedColCount   縦バーが固定で非スクロールする数
    '   EditBackColor   編集モード時の、データ・モード色
    '   SelModeFlag     選択モードフラグ
    '   SendTabFlag     データ外タブでフォーカス排出するフラグ

    Public Property InitializingFlag() As Boolean
        Get
            ' While this is True, CellEnter205 and CellLeave205 return at once; MatrixSet and
            ' SizeSet set it around their row, column and size changes and clear it at the end.
            Return IniFlag
        End Get
        Set(ByVal Value As Boolean)
            IniFlag = Value
        End Set
    End Property
    ''' <summary>
    ''' Counts the leading columns that MatrixSet makes read-only and frozen; every conversion
    ''' between data and grid coordinates adds or subtracts it.
    ''' </summary>
    Public Property FixedColCount() As Integer
        Get
            Return FixedColQ
        End Get
        Set(ByVal Value As Integer)
            ' A negative value is ignored and the previous count stays in force.
            If Value >= 0 Then
                FixedColQ = Value
            End If
        End Set
    End Property
    Public Property EditBackColor() As Color
        Get
            Return EdBackColor
        End Get
        Set(ByVal Value As Color)
            If Not IsNothing(Value) Then
                EdBackColor = Value
            End If
        End Set
    End Property
    '項目数(横数)
    Public ReadOnly Property ItemCount() As Integer
        Get
            ' The columns that hold data; e.g. 4 columns with 1 fixed gives 3 items.
            Return ColumnCount - FixedColCount
        End Get
    End Property
    'データ数(縦数)
    Public ReadOnly Property DataCount() As Integer
        Get
            ' The new-row placeholder is left out, so with AllowUserToAddRows MatrixSet's RowCount
            ' of DataQ+1 still yields DataQ here.
            If AllowUserToAddRows = True Then
                Return RowCount - 1
            Else
                Return RowCount
            End If
        End Get
    End Property
    ''' <summary>
    ''' In select mode CheckCellValue does nothing, Enter keeps its base handling, ColorSet picks
    ''' other selection defaults, and InitialSet makes editing programmatic only.
    ''' </summary>
    Public Property SelModeFlag() As Boolean
        Get
            Return SelModeF
        End Get
        Set(ByVal Value As Boolean)
            SelModeF = Value
        End Set
    End Property
    ''' <summary>
    ''' Decides what Enter does past the last cell: True makes GetNextCell return -1, so
    ''' ProcessRightKey sends a Tab; False makes it return 1, and the cursor stays where it is.
    ''' </summary>
    Public Property SendTabFlag() As Boolean
        Get
            Return SendTabF
        End Get
        Set(ByVal Value As Boolean)
            SendTabF = Value
        End Set
    End Property

#End Region

#Region " CheckInDataイベント入力値チェック"

    '返り値：０＝正解、１＝エラー
    Public Event CheckInData(ByRef InData As String, ByVal DataX As Integer, ByVal DataY As Integer, ByRef Result As Integer)
    ''' <summary>
    ''' Returns the handler's result, and any non-zero value counts as an error and cancels the
    ''' edit. EditedFormattedValue is the text being typed, before it is committed. In select mode
    ''' no event is raised and 0 is returned. When CurrentCell is Nothing, 0 is returned.
    ''' </summary>
    Private Function CheckCellValue() As Integer
        Dim CellValue As String         'EditedFormattedValue
        Dim DataX, DataY As Integer
        Dim Res As Integer = 0          'Event CheckInData仮返り値：０＝正解、１＝エラー

        '選択モード時は何もしない
        If SelModeF Then
            Return (0)
        End If
        If CurrentCell Is Nothing Then
            Return (0)
        End If

        '入力値チェック
        CellValue = CStr(CurrentCell.EditedFormattedValue)
        '座標
        DataX = GetDataX(CurrentCell.ColumnIndex)
        ' Handlers get data coordinates, not grid indices; e.g. with FixedColCount 1 the cell at
        ' column 1, row 0 is reported as DataX 1, DataY 1.
        DataY = GetDataY(CurrentCell.RowIndex)
        'イベント
        RaiseEvent CheckInData(CellValue, DataX, DataY, Res)
        ' Any non-zero result counts as True here; CancelEdit throws away the typed text, and the
        ' calling key handlers then swallow the key so the cursor does not move.
        If Res Then
            CancelEdit()
        End If
        Return (Res)
    End Function

    ''' <summary>
    ''' KeyCheckイベント
    ''' KeyCodeと修飾キーのフラグを返す
    ''' </summary>
    ''' <param name="shift">1:Shift, 2:Ctrl, 4:Alt</param>
    ''' <param name="Result">0;正常, 非0:異常</param>
    Public Event KeyCheck(ByVal KeyCode As System.Windows.Forms.Keys, ByVal shift As Short, ByVal ColIndex As Integer, ByVal RowIndex As Integer, ByRef Result As Integer)
    ''' <summary>
    ''' Unlike CheckInData, the KeyCheck event gets the 0-based grid column and row of the current
    ''' cell; with no current cell, no event is raised and 0 is returned.
    ''' </summary>
    Private Function CheckInKey(ByVal KeyCode As System.Windows.Forms.Keys, ByVal shift As Short) As Integer
        '単一キー・特殊キー押下時のチェックイベントを呼び出し
        '引数の（キーコード+ShiftKeyの状態）を返すイベント
        'Shift=(Keys ¥ 65536) and 1->Shift, and 2->Ctrl, and 4->Alt
        Dim ColIndex As Integer             'ColIndex(横)
        Dim RowIndex As Integer             'RowIndex(縦)
        Dim Res As Integer = 0              'Event KeyCheck仮返り値：０＝正解、非０＝エラー
        If CurrentCell Is Nothing Then
            Return (0)
        End If
        '編集中のセル座標を求める
        ColIndex = CurrentCell.ColumnIndex
        RowIndex = CurrentCell.RowIndex
        'イベント
        RaiseEvent KeyCheck(KeyCode, shift, ColIndex, RowIndex, Res)
        Return (Res)
    End Function

#End Region

#Region " キー入力処理"

    ''' <summary>
    ''' Catches Tab and Enter so the cell value can be checked before the cursor leaves.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Dim KeyVal As Integer
        Dim KeyCh As Integer            '入力値チェック結果 0:正常
        ' Masking with &HFFFF drops the modifier bits, so Shift+Tab and Ctrl+Enter also match the
        ' Tab and Enter cases below.
        KeyVal = keyData And &HFFFF% 'key word
        ' Process  Tab/Enter-Key Only
        Select Case KeyVal
            Case Keys.Tab, Keys.Enter   'KeyDown, ProcessDialogKey
                '入力値チェック
                KeyCh = CheckCellValue()
                ' Returning True marks the key as handled, so a rejected value keeps the cursor in
                ' the same cell.
                If KeyCh Then
                    Return (True)
                End If
        End Select
        ' In edit mode Enter acts like a move to the next cell rather than the grid's default
        ' Enter handling; in select mode it falls through to the base class.
        If (keyData And Keys.KeyCode) = Keys.Enter Then 'KeyDown, ProcessDialogKey
            If Not (SelModeFlag) Then
                '編集モードのエンター処理
                Return (ProcessRightKey(keyData))
            End If
        End If

        'エンターの時も呼ばれデフォルトの処理がされてしまうので、エンターを編集モード時、右に移動した場合はTrueを返し処理を行わない
        'Enter右キーは編集モードのとき
        '選択モード、項目固定カーソルの時はデフォルトの処理　EnterキーでOK押下動作

        'デフォルト処理
        Return (MyBase.ProcessDialogKey(keyData))

    End Function

    ''' <summary>
    ''' Gets navigation keys; the KeyCheck event runs first, then the value check, and either one
    ''' can swallow the key.
    ''' </summary>
    Protected Overrides Function ProcessDataGridViewKey(ByVal e As System.Windows.Forms.KeyEventArgs) As Boolean
        Dim KeyCh As Integer                'KeyCheck結果 0:正常
        Dim KeySh As Short                  'ShiftKey状態

        ' Process  Tab/Enter-Key Only
        Select Case e.KeyCode
            Case Keys.Tab, Keys.Enter, Keys.PageUp, Keys.PageDown, Keys.End, Keys.Home, Keys.Left, Keys.Up, Keys.Right, Keys.Down
                '単一キー・特殊キー押下時のチェックイベントを呼び出し
                'KeyCheck 呼び出し
                'e.KeyData => (Keys << Shift) and modifierKey
                'e.KeyData And &HFFFF% -> かなキー付きキーコード
                'Shift=(e.KeyData ¥ 65536) and 1->Shift, and 2->Ctrl, and 4->Alt
                KeySh = CShort(e.KeyData \ &H10000)
                ' The shift argument is KeyData integer-divided by &H10000: Shift+Tab is &H10009,
                ' which gives 1, and Ctrl+Shift together give 3.
                KeyCh = CheckInKey(e.KeyCode, KeySh)
                If KeyCh Then
                    Return (True)
                End If
                '入力値チェック
                KeyCh = CheckCellValue()
                ' CheckInData is raised only after KeyCheck accepted the key, so one rejection is
                ' enough to cancel the move.
                If KeyCh Then
                    Return (True)
                End If
        End Select

        ' Enter is handled here as well as in ProcessDialogKey, so it acts the same whichever path
        ' the key comes through.
        If e.KeyCode = Keys.Enter Then
            If Not (SelModeFlag) Then
                '編集モードのエンター処理
                '呼ばれるタイミングが遅れているのでキーデータで判断
                Return (ProcessRightKey(e.KeyData))
            End If
        End If

        'エンター右は編集モードのとき
        '選択モード、項目固定カーソルの時はデフォルト処理ーEnterキーでOK押下動作

        'デフォルト処理
        Return (MyBase.ProcessDataGridViewKey(e))

    End Function

    ''' <summary>
    ''' Enter moves to the next editable cell and is always reported as handled, even when the
    ''' cursor cannot move; other keys go to the base right-arrow handling.
    ''' </summary>
    Public Function ProcessRightKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Dim CellNext As Integer
        Dim ColIndex As Integer         'ColIndex(横)
        Dim RowIndex As Integer         'RowIndex(縦)

        If (keyData And Keys.KeyCode) = Keys.Enter Then
            If CurrentCell Is Nothing Then
                Return (True)
            End If
            '編集中のセル座標を求める
            ColIndex = CurrentCell.ColumnIndex
            RowIndex = CurrentCell.RowIndex
            'データセットしないと同じ所に止まる
            CellNext = GetNextCell(ColIndex, RowIndex)
            ' GetNextCell has changed ColIndex and RowIndex by reference; the cursor moves only
            ' when they are assigned to CurrentCell.
            Select Case CellNext
                Case 0
                    ' 0 means the indices now point at the next cell that is not read-only.
                    CurrentCell = Rows(RowIndex).Cells(ColIndex)
                Case 1
                    'End of Cell Data
                Case -1
                    'End of Data Area
                    CurrentCell = Rows(RowIndex).Cells(ColIndex)
                    ' The Tab is queued and handled after this method returns; it starts from the
                    ' cell assigned above, and so it passes through the key checks again.
                    SendKeys.Send("{Tab}")
            End Select
            ' Returning True stops the base class from also acting on Enter.
            Return (True)
        End If

        'デフォルト処理
        Return (MyBase.ProcessRightKey(keyData))

    End Function

    ''' <summary>
    ''' Walks left to right and then down, skipping read-only cells; e.g. with 4 columns, 1 fixed
    ''' and 2 rows, starting at column 3 of row 0 it returns 0 with column 1 of row 1.
    ''' </summary>
    Private Function GetNextCell(ByRef ColIndex As Integer, ByRef RowIndex As Integer) As Integer
        'Purpose:Get Next IN Cell Index
        'Input:  DataGrid205 Control object
        '        ColIndex, RowIndex
        'Return: 0:read Cell ColIndex,RowIndex=Next In Cell Index
        '        1:read Cell ColIndex,RowIndex=Current In Cell Index (EndOfCell)
        '       -1:No Next Cell
        '
        With Me
            Do
                ' At the last column it wraps to the first data column of the next row, because
                ' columns before FixedColCount are read-only; the new-row placeholder counts as a
                ' row here.
                If ColIndex = .ColumnCount - 1 Then
                    If RowIndex + 1 <= .RowCount - 1 Then
                        RowIndex += 1
                        ColIndex = FixedColCount
                    Else
                        'End of Cell Data
                        If .SendTabFlag Then
                            'Send Tab to Next Focus Object
                            Return (-1)
                        Else
                            Return (1)
                        End If
                    End If
                Else
                    ' The loop condition checks the cell it lands on, so read-only cells are
                    ' passed over one after another.
                    ColIndex += 1
                End If
            Loop While .Item(ColIndex, RowIndex).ReadOnly
            ' The end cases return earlier with the indices left on the last cell visited.
            Return (0)
        End With
    End Function

#End Region

#Region " 初期化と設定"


    '   「基本的な初期化」
    '   項目数
    '   データ数
    '   項目数(横数)   ＝列数
    '   データ数(縦数) ＝行数
    '   項目幅    ＝列幅
    '   行高さ    ＝行高さ
    '   項目見出し ＝列見出し
    '   固定表示列数　先頭表示列数
    '   表示行数　移動制限範囲行数


    '   「サイズ設定」

    '   項目幅    ＝列幅
    '   行高さ    ＝行高さ
    '   項目数(横数)   ＝列数
    '   データ数(縦数) ＝行数
    '   表示データ数（行数）
    '   ColumnHeadersHeight
    '   表示行数　移動制限範囲行数
    '   列見出し高さ  
    '   行見出し幅    
    '   コントロール幅 Width or Widthの絶対値 If Width<=0

#Region "   「基本的な初期化」"
    '   「基本的な初期化」
    '   設定プロパティ
    '   Matrix    ItemQ,DataQ,FixedColCount,RowHdWidth,AllowUserAdd
    '   Size      ColWidth(),RowHeight,DspDataQ,ColHdHeight,RowHdWidth,GridWidth
    '   Align     ColAlign(),ColHdAlign
    '   HdTitle   ColTitle(),RowTitle(),RowNm,
    '   Color     ForeColor,BackColor,ColHdForeColor,ColHdBackColor,EditBackcolor,RowHdForeColor,RowHdBackcolor,SelForeColor,SelBackColor
    '   Font      DataFont,HdFont=Nothing,FixedFont=Nothing
    '   Data      Data Or DataS
    '   ColNm     DataX
    '   RowNm     DataY
    '   OffsetCellWidth  CellWidth

    Public Sub InitialSet(ByVal ItemQ As Integer, ByVal DataQ As Integer, ByVal FixedColCount As Integer, Optional ByVal SelModeF As Boolean = False)
        ' InitialSet builds a whole grid with defaults: ItemQ data columns after FixedColCount
        ' label columns and DataQ data rows.
        Dim ColQ As Integer
        Dim ColWidth() As Integer
        Dim ColMess() As String
        Dim ColAlign() As DataGridViewContentAlignment
        Dim i As Integer
        Dim DataFont As System.Drawing.Font

        ' All the per-column arrays cover both the fixed and the data columns.
        ColQ = ItemQ + FixedColCount
        ReDim ColWidth(ColQ - 1)
        ReDim ColMess(ColQ - 1)
        ReDim ColAlign(ColQ - 1)

        'Default
        For i = 0 To ColQ - 1
            ' Every column gets width 80 and centered alignment.
            ColWidth(i) = 80
            ColMess(i) = ""
            ColAlign(i) = DataGridViewContentAlignment.MiddleCenter
        Next

        With Me

            ' MatrixSet must come first, because SizeSet, AlignSet and FontSet index columns up to
            ' ColumnCount.
            .MatrixSet(ItemQ, DataQ, FixedColCount)
            ' Row height 25, 8 visible rows and header height 30, so Height = 30 + 25*8 + 2 = 232;
            ' row headers stay hidden because RowHdWidth keeps its default -1.
            .SizeSet(ColWidth, 25, 8, 30)
            .AlignSet(ColAlign, DataGridViewContentAlignment.MiddleCenter)
            'Non MS Gothic Case Use Font Definition
            DataFont = New System.Drawing.Font("ＭＳ ゴシック", 12)
            ' The same font goes to the headers and the fixed columns, since HdFont and FixedFont
            ' are omitted.
            .FontSet(DataFont)

            .CellBorderStyle = DataGridViewCellBorderStyle.Single
            .ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single
            .RowHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single

            For i = 0 To ColQ - 1
                ' Programmatic sort mode stops a header click from re-sorting the rows.
                .Columns(i).SortMode = DataGridViewColumnSortMode.Programmatic
            Next

            .SelModeFlag = SelModeF
            ' Select mode allows editing only from code; otherwise editing begins as soon as a
            ' cell is entered.
            If .SelModeFlag Then
                .EditMode = DataGridViewEditMode.EditProgrammatically
            Else
                .EditMode = DataGridViewEditMode.EditOnEnter
            End If

            ' Visual styles are turned off so that the header colors set by ColorSet actually
            ' appear.
            .EnableHeadersVisualStyles = False

            .AllowUserToResizeColumns = True
            .AllowUserToResizeRows = False

        End With

    End Sub

    Public Sub MatrixSet(ByVal ItemQ As Integer, ByVal DataQ As Integer, ByVal FixedColCount As Integer, Optional ByVal RowHdWidth As Integer = 4, Optional ByVal AllowUserAdd As Boolean = False)
        Dim i As Integer
        With Me

            ' Setting RowCount and ColumnCount moves the current cell, so the enter and leave
            ' handlers are muted until the layout is done.
            .InitializingFlag = True

            .RowCount = 2  '一度データを入れないとデータオフセットが変なので0以外を代入
            .AllowUserToAddRows = AllowUserAdd '行数 ->データカウントなし

            ' The extra row is the new-row placeholder, which DataCount leaves out.
            If .AllowUserToAddRows = True Then
                .RowCount = DataQ + 1 '行数
            Else
                .RowCount = DataQ '行数
            End If
            .ColumnCount = ItemQ + FixedColCount '項目数

            .FixedColCount = FixedColCount
            ' The columns are made read-only so that GetNextCell skips them, and frozen so they
            ' stay visible during horizontal scrolling.
            For i = 0 To .FixedColCount - 1      '先頭項目を固定・読取専用

                .Columns(i).ReadOnly = True
                .Columns(i).Frozen = True

            Next

            .InitializingFlag = False

        End With
    End Sub

    ''' <summary>
    ''' ColWidth needs at least ColumnCount entries. The height is derived from the row height and
    ''' the visible row count, and the width from the column widths unless GridWidth is 0 or more.
    ''' </summary>
    Public Sub SizeSet(ByVal ColWidth() As Integer, ByVal RowHeight As Integer, ByVal DspDataQ As Integer, Optional ByVal ColHdHeight As Integer = -1, Optional ByVal RowHdWidth As Integer = -1, Optional ByVal GridWidth As Integer = -1)
        Dim Width1 As Integer, i As Integer, GridHeight As Integer, ColPitch As Integer, RowDspQ As Integer

        With Me

            .InitializingFlag = True

            .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
            '項目幅基本設定
            For i = 0 To .ColumnCount - 1
                ' The width is raised to the column's minimum, but Width1 adds the requested
                ' value, so the control width follows what the caller asked for.
                .Columns(i).Width = Math.Max(ColWidth(i), .Columns(i).MinimumWidth) '項目幅 (Mono: 最小幅未満は例外)
                Width1 = Width1 + ColWidth(i) '項目幅合計
            Next
            '行見出し表示有無
            If RowHdWidth < 4 Then '行見出し非表示設定
                ' A RowHdWidth below 4, including the default -1, hides the row headers and adds
                ' nothing to the width.
                .RowHeadersVisible = False
            Else
                .RowHeadersVisible = True
                .RowHeadersWidth = RowHdWidth '行見出し幅
                Width1 = Width1 + .RowHeadersWidth '行見出し幅
            End If
            '行高さ設定
            For i = 0 To .RowCount - 1
                .Rows(i).Height = RowHeight '行高さ
            Next
            '列見出し高さ設定
            If ColHdHeight < 0 Then
                '見出し行有り
                .ColumnHeadersHeight = RowHeight '列見出しセル高さ
            Else
                '見出し行無し
                .ColumnHeadersHeight = ColHdHeight '列見出しセル高さ
            End If
            'Dataセル 高さ設定
            '可変表示
            'Header Height + OffsetLine Count*(Cell+BorderLine)
            GridHeight = .ColumnHeadersHeight + RowHeight * DspDataQ
            ' The extra 2 covers the frame lines above and below the cells.
            .Height = GridHeight + 2
            'Dataセル・見出し・フレーム外側 幅設定
            'Full Width
            If GridWidth < 0 Then
                ' ColPitch adds border pixels to the summed column widths; e.g. 4 columns of 80
                ' give 320 + 3 = 323 with single borders.
                If .CellBorderStyle = DataGridViewCellBorderStyle.Raised Then
                    ColPitch = 2 'Cell 3D Effect Border & Frame 2Line Right Side
                Else
                    ColPitch = 3 'Cell Border & Frame 2Line + 1Line Right Side
                End If
                .Width = Width1 + ColPitch
                'Vertical Scrollbar Width(17)
                RowDspQ = .RowCount
                If .AllowUserToAddRows = False Then RowDspQ = RowDspQ - 1
                ' When fewer rows are shown than exist, 17 pixels are added for the vertical
                ' scrollbar; e.g. 10 rows shown 8 at a time make 323 into 340.
                If DspDataQ < .RowCount Then .Width = .Width + 17 'Vertical ScrollBar
            Else
                ' A GridWidth of 0 or more replaces the computed width unchanged.
                .Width = GridWidth
            End If

            .InitializingFlag = False

        End With

    End Sub

    ''' <summary>
    ''' ColAlign needs an entry for every column, fixed ones included; the header alignment changes
    ''' only when one is given.
    ''' </summary>
    Public Sub AlignSet(ByVal ColAlign() As DataGridViewContentAlignment, Optional ByVal ColHdAlign As System.Windows.Forms.DataGridViewContentAlignment = System.Windows.Forms.DataGridViewContentAlignment.NotSet)
        Dim i As Integer
        With Me
            For i = 0 To .ColumnCount - 1
                '項目配置設定
                .Columns(i).DefaultCellStyle.Alignment = ColAlign(i)
            Next
            '列見出し配置設定
            If Not (ColHdAlign = DataGridViewContentAlignment.NotSet) Then _
                    .ColumnHeadersDefaultCellStyle.Alignment = ColHdAlign
        End With
    End Sub

    ''' <summary>
    ''' Column titles need at least ColumnCount entries. RowTitle is written into column 0 and is
    ''' cut at RowCount; RowNm is used only when RowTitle is omitted.
    ''' </summary>
    Public Sub HdTitleSet(Optional ByVal ColTitle() As String = Nothing, Optional ByVal RowTitle() As String = Nothing, Optional ByVal RowNm As String = Nothing)
        Dim i As Integer, Q As Integer, UBnd As Integer, str As String, n As Short, ZeroZ As Boolean
        With Me
            '列タイトル（列見出し）設定
            If Not (IsNothing(ColTitle)) Then
                For i = 0 To .ColumnCount - 1
                    .Columns(i).HeaderText() = ColTitle(i) '列タイトル設定
                Next
                .Invalidate()       ' Mono does not repaint a header after HeaderText changes
            End If
            If Not (IsNothing(RowTitle)) Then
                '行タイトル（行見出し）
                UBnd = UBound(RowTitle)
                If UBnd > .RowCount - 1 Then UBnd = .RowCount - 1
                For Q = 0 To UBnd
                    ' Row titles go into the first column, which is the fixed label column when
                    ' FixedColCount is at least 1.
                    .Item(0, Q).Value = RowTitle(Q)
                Next
            Else
                If Not (IsNothing(RowNm)) Then
                    '行ナンバー桁数設定
                    '"001"="0001"=4,"1"=" 1"="  1"=3
                    ZeroZ = False
                    ' The numeric value of RowNm is the field width; "4" gives "   1" for the
                    ' first row, "04" gives "0001", and a value of 0 or less writes nothing.
                    n = CShort(Val(RowNm))
                    If n > 0 Then
                        If Strings.Left(RowNm, 1) = "0" Then ZeroZ = True
                        For Q = 0 To .RowCount - 1
                            If ZeroZ = True Then
                                str = Format(Q + 1, New String("0"c, n))
                            Else
                                str = Strings.Right(New String(" "c, n) & Format(Q + 1), n)
                            End If
                            .Item(0, Q).Value = str
                        Next
                    End If
                End If
            End If
        End With
    End Sub

    '  「基本的な初期化」
    '         行タイトル設定 Matrix

    Public Sub ColorSet(ByVal ForeColor As Integer, ByVal BackColor As Integer, ByVal ColHdForeColor As Integer, ByVal ColHdBackColor As Integer, Optional ByVal EditBackcolor As Integer = -2, Optional ByVal RowHdForeColor As Integer = -2, Optional ByVal RowHdBackcolor As Integer = -2, Optional ByVal SelForeColor As Integer = -2, Optional ByVal SelBackColor As Integer = -2)
        '色設定
        '  各プロパティに設定されるColorは次の通りです。

        'ForeColor            文字色（通常時）= 前景色（通常時）  
        'SelectionForeColor   選択時文字色    = 前景色（選択時)
        'BackColor            背景色(通常時)  = 背景色（通常時）
        'SelectionBackColor   選択時背景色　　= 背景色（選択時）

        Dim i As Short
        ' Colors are OLE color integers, and -2 for an optional argument means "derive a default".
        Dim ColorRowHd As Color, ColorRowHdBack As Color

        'Cell基本色設定

        With Me

            '基本色
            With .DefaultCellStyle
                ' ForeColor and BackColor are set before the selection defaults below, which copy
                ' them.
                .ForeColor = ColorTranslator.FromOle(ForeColor)
                .BackColor = ColorTranslator.FromOle(BackColor)
                If SelForeColor = -2 Then
                    ' In edit mode the selection color equals the normal color, so a selected cell
                    ' does not look different; in select mode the default is left unchanged.
                    If Not Me.SelModeFlag Then .SelectionForeColor = .ForeColor
                Else
                    .SelectionForeColor = ColorTranslator.FromOle(SelForeColor)
                End If
                If SelBackColor = -2 Then
                    If Not Me.SelModeFlag Then
                        .SelectionBackColor = .BackColor
                    Else
                        ' In select mode the selection background falls back to a fixed color, so
                        ' the selected row stays visible.
                        .SelectionBackColor = ColorTranslator.FromOle(&H804000)
                    End If
                Else
                    .SelectionBackColor = ColorTranslator.FromOle(SelBackColor)
                End If
            End With
            '列見出し色設定
            With .ColumnHeadersDefaultCellStyle
                .ForeColor = ColorTranslator.FromOle(ColHdForeColor)
                .BackColor = ColorTranslator.FromOle(ColHdBackColor)
            End With

            'テキストボックス色取得
            'Column(X).Style.BackColor=...で設定するとテキストボックスのフォーカス時色設定になる
            If EditBackcolor = -2 Then
                ' By default the edit background matches the normal background, so CellEnter205
                ' causes no visible change.
                .EditBackColor = .DefaultCellStyle.BackColor
            Else
                .EditBackColor = ColorTranslator.FromOle(EditBackcolor)
            End If

            '行見出し色 初期状態default列見出し色と同じ
            If RowHdForeColor = -2 Then
                ' The row header colors default to the column header colors.
                ColorRowHd = ColorTranslator.FromOle(ColHdForeColor)
            Else
                ColorRowHd = ColorTranslator.FromOle(RowHdForeColor)
            End If
            If RowHdBackcolor = -2 Then
                ColorRowHdBack = ColorTranslator.FromOle(ColHdBackColor)
            Else
                ColorRowHdBack = ColorTranslator.FromOle(RowHdBackcolor)
            End If
            With .RowHeadersDefaultCellStyle
                .ForeColor = ColorRowHd
                .BackColor = ColorRowHdBack
            End With
            ' The fixed label columns take the row header colors, so they look like headers.
            For i = 1 To .FixedColCount
                With .Columns(i - 1).DefaultCellStyle
                    .ForeColor = ColorRowHd
                    .BackColor = ColorRowHdBack
                End With
            Next

        End With
    End Sub

    ''' <summary>
    ''' Must run after MatrixSet, since the fixed-column loop uses FixedColCount; an omitted header
    ''' or fixed font falls back to DataFont.
    ''' </summary>
    Public Sub FontSet(ByVal DataFont As System.Drawing.Font, Optional ByVal HdFont As System.Drawing.Font = Nothing, Optional ByVal FixedFont As System.Drawing.Font = Nothing)
        Dim i As Short
        With Me
        '書体・文字サイズ
        .DefaultCellStyle.Font = DataFont '書体・文字サイズ
        If IsNothing(HdFont) Then
            .ColumnHeadersDefaultCellStyle.Font = DataFont    '書体・文字サイズ
        Else
            .ColumnHeadersDefaultCellStyle.Font = HdFont    '書体・文字サイズ
        End If

        'カーソル固定列（固定項目）の書体・文字サイズ
        For i = 1 To .FixedColCount
            If IsNothing(FixedFont) Then
                .Columns(i - 1).DefaultCellStyle.Font = DataFont    '書体・文字サイズ
            Else
                .Columns(i - 1).DefaultCellStyle.Font = FixedFont    '書体・文字サイズ
            End If
        Next
        End With
    End Sub

    ''' <summary>
    ''' Data is indexed (item, row) from 0 and is shifted right past the fixed columns; its first
    ''' dimension needs ItemCount entries, and rows past RowCount are dropped. DataS fills only the
    ''' first data column and is used only when Data is omitted.
    ''' </summary>
    Public Sub SetData(Optional ByVal Data(,) As String = Nothing, Optional ByVal DataS() As String = Nothing)
        Dim Q As Integer, UBnd As Integer, x As Integer
        With Me
            If Not (IsNothing(Data)) Then
                UBnd = UBound(Data, 2)
                If UBnd > .RowCount - 1 Then UBnd = .RowCount - 1
                For Q = 0 To UBnd
                    For x = .FixedColCount To .ColumnCount - 1
                        .Item(x, Q).Value = Data(x - .FixedColCount, Q)
                    Next
                Next
            Else
                If Not (IsNothing(DataS)) Then
                    UBnd = UBound(DataS)
                    If UBnd > .RowCount - 1 Then UBnd = .RowCount - 1
                    For Q = 0 To UBnd
                        .Item(.FixedColCount, Q).Value = DataS(Q)
                    Next
                End If
            End If
        End With
    End Sub

    Public Function GetData(ByRef Data(,) As String) As Integer
        Dim i As Integer, Q As Integer, LastRow As Integer = 0, LastRowS As Boolean = False
        Dim rtn As Integer
        Try
            With Me
            ' Scans upward from the last data row so that trailing blank rows are left out, while
            ' blank rows between filled ones are kept.
            For Q = .DataCount To 1 Step -1
                If LastRowS = False Then
                    For i = 1 To .ItemCount
                        If RTrim(CStr(.Item(.GetColNm(i), .GetRowNm(Q)).Value)) <> "" Then
                            LastRowS = True
                            LastRow = Q
                            ' The array is sized once, at the lowest row with any non-blank item;
                            ' e.g. if rows 1 and 3 of 5 hold text, Data becomes (ItemCount-1, 2)
                            ' and 3 is returned.
                            ReDim Data(.ItemCount - 1, LastRow - 1)
                            Exit For
                        End If
                    Next
                End If
                ' From that row upward every row is copied, including blank ones.
                If LastRowS = True Then
                    For i = 1 To .ItemCount
                        Data(i - 1, Q - 1) = CStr(.Item(.GetColNm(i), .GetRowNm(Q)).Value)
                    Next
                End If
            Next
            ' 0 means all rows were blank, and Data is then left as it was.
            rtn = LastRow
            End With
        Catch
            ' Any exception during the read gives -1.
            rtn = -1
        End Try
        Return rtn
    End Function

    ''' <summary>
    ''' Same scan as GetData, but only over the first data column.
    ''' </summary>
    Public Function GetDataS(ByRef Data() As String) As Integer
        Dim Q As Integer, LastRow As Integer = 0, LastRowZ As Boolean = False
        Dim ColNm As Integer, rtn As Integer
        Try
            With Me
            ColNm = .GetColNm(1)
            For Q = .DataCount To 1 Step -1
                If LastRowZ = False Then
                    If RTrim(CStr(.Item(ColNm, .GetRowNm(Q)).Value)) <> "" Then
                        LastRowZ = True
                        LastRow = Q
                        ReDim Data(LastRow - 1)
                    End If
                End If
                If LastRowZ = True Then
                    Data(Q - 1) = CStr(.Item(ColNm, .GetRowNm(Q)).Value)
                End If
            Next
            rtn = LastRow
            End With
        Catch
            rtn = -1
        End Try
        Return rtn
    End Function

#End Region

    ''' <summary>
    ''' Data column 1 maps to grid column FixedColCount; e.g. with 2 fixed columns, DataX 1 is
    ''' column 2.
    ''' </summary>
    Public Function GetColNm(ByVal DataX As Integer) As Integer
        GetColNm = DataX + FixedColCount - 1
    End Function

    Public Function GetRowNm(ByVal DataY As Integer) As Integer
        GetRowNm = DataY - 1
    End Function

    ''' <summary>
    ''' The inverse of GetColNm; a fixed column gives a value of 0 or less.
    ''' </summary>
    Public Function GetDataX(ByVal ColNm As Integer) As Integer
        GetDataX = ColNm - FixedColCount + 1
    End Function

    Public Function GetDataY(ByVal RowNm As Integer) As Integer
        GetDataY = RowNm + 1
    End Function

    ''' <summary>
    ''' Scales the width by 1.1 and adds 8 plus the left padding; e.g. 100 with no padding gives
    ''' 118.
    ''' </summary>
    Public Function GetOffsetCellWidth(ByVal CellWidth As Integer) As Integer
        With Me
        Return CInt(CellWidth * 1.1 + 8 + .DefaultCellStyle.Padding.Left)
        End With
    End Function

    ''' <summary>
    ''' Entering a fixed column queues a Right key, which moves the cursor on into the data area;
    ''' entering a data cell gives it the edit background.
    ''' </summary>
    Public Sub CellEnter205(ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        If InitializingFlag Then Exit Sub
        If e.ColumnIndex < FixedColCount Then
            SendKeys.Send("{Right}")
        Else
            With Me.Item(e.ColumnIndex, e.RowIndex)
            .Style.BackColor = EditBackColor
            End With
        End If
    End Sub

    ''' <summary>
    ''' Leaving a data cell runs the value check. Resetting the color to Color.Empty lets the cell
    ''' fall back to the column and default styles.
    ''' </summary>
    Public Sub CellLeave205(ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        Dim Res As Integer

        If InitializingFlag Then Exit Sub

        If e.ColumnIndex >= FixedColCount Then
            Res = CheckCellValue()          '入力値チェック
            With Me.Item(e.ColumnIndex, e.RowIndex)
            .Style.BackColor = Color.Empty
            End With
        End If
    End Sub

#End Region
End Class
