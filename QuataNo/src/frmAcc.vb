' Runs a dialog where the user keeps an ordered list of account names in a ListBox: adding,
' renaming, deleting and moving names up or down, with at most 20 names. FormSet must be called
' first. It builds the five tool buttons, applies fonts, lays out every control from a measured
' character size, sets colors and builds the status bar that shows the name count. Adding and
' renaming go through GetText, which shows the hidden text box and spins on DoEvents until a key,
' click or close handler changes TextWaitFlag. Deletes and moves are mirrored in the shared
' AccIdNm array so it stays in list order; ChangFlag tells the caller what happened, and both OK
' and Cancel only hide the form.
Option Explicit On
Friend Class frmAcc
    Inherits System.Windows.Forms.Form
    '********************************************
    '* 口座名の登録                             *
    '* Hha205                                   *
    '* frmAcc.frm                    2011.04.01 *
    '********************************************
    '******************************
    '*      外部制御用プロパティー
    '******************************
    Private SubHelpOnF As Boolean               'ページヘルプ表示ＯＫ／ＮＧフラグ
    ''' <summary>
    ''' Shared state for the text-entry wait. GetText sets it to 1 and loops until another handler
    ''' changes it. 0 means Enter or OK accepted the input, -1 means the entry was abandoned (Esc in
    ''' the box, a list click, Cancel), and -2 means the window's close box was used. Any nonzero
    ''' value when cmdTool_Click, cmdCancel_Click or cmdOK_Click starts means an entry is still
    ''' pending.
    ''' </summary>
    Private TextWaitFlag As Short               'テキスト入力待ちフラグ
    ''' <summary>
    ''' Read by the caller after the form hides. It is 1 after any successful add, change, delete or
    ''' move. It is -1 when the user confirmed discarding those changes on Cancel, and 0 when Cancel
    ''' found nothing changed or the list was empty. The OK path leaves it as it is.
    ''' </summary>
    Public ChangFlag As Short                   '外部変数値変更フラグ
    ''' <summary>
    ''' Created in FormInit. Element i carries Tag i, and cmdTool_Click turns Tag+1 into one of the
    ''' command numbers below, so the array order must match AddNm to DownNm.
    ''' </summary>
    Friend cmdTool() As Button                  'コントロール配列宣言
    Private Const cmdToolBtnQ As Short = 5      '画面ボタンの数

    ''' <summary>
    ''' Command numbers are 1-based button positions. They are compared with Tag+1 in cmdTool_Click,
    ''' passed to ToolBtnOnOff to pick the one button left enabled, and passed to GetText and
    ''' WorkYesNo to choose prompts and confirmation text.
    ''' </summary>
    Private Const AddNm As Short = 1            '追加動作コマンドナンバー
    Private Const ChngNm As Short = 2           '変更動作コマンドナンバー
    Private Const DelNm As Short = 3            '削除動作コマンドナンバー
    Private Const UpNm As Short = 4             '上へ移動動作コマンドナンバー
    Private Const DownNm As Short = 5           '下へ移動動作コマンドナンバー

    Private Const TssAccQ As Integer = 2                                    'ステータスストリップコントロール数
    ''' <summary>
    ''' Index 0 holds the fixed caption and index 1 the name count, which AccRegQon writes.
    ''' </summary>
    Private TssAccRegQ(TssAccQ - 1) As ToolStripStatusLabel              'ステータスストリップコントロール配列

    'フォント関連変数群
    Private Font205 As FontStrct                                            'フォント構造体
    ''' <summary>
    ''' Both structures may arrive uninitialized. SetCtrlFont and SetCtrlColor fill in the shared
    ''' defaults only when the caller did not supply an initialized structure through SetFont or
    ''' SetColor.
    ''' </summary>
    Private Color205 As ColorStrct                                          '色構造体

    '外部引渡し変数
    Public NewAddFlag As Boolean     'タブ初期表示データ追加フラグ
    '******************************
    '*      フォント設定
    '******************************
    Public Sub SetFont(ByVal FT As FontStrct)
        ' Only stored here. It takes effect when FormSet runs SetCtrlFont, so it must be called
        ' before FormSet.
        Font205 = FT                 'フォント構造体を受け取り
    End Sub
    '******************************
    '*      文字色・背景色設定
    '******************************
    Public Sub SetColor(ByVal CS As ColorStrct)
        ' Only stored here. It takes effect when FormSet runs SetCtrlColor, so it must be called
        ' before FormSet.
        Color205 = CS                 'フォント構造体を受け取り
    End Sub
    '******************************
    '*      フォント設定(内部処理)
    '******************************
    Private Sub SetCtrlFont()
        With Me
            ' A structure not supplied through SetFont is replaced by the shared default. If that
            ' default is itself uninitialized, the second check calls Initialize on the local copy
            ' before any of its fonts are read.
            If Font205.InitializedFlag = False Then
                Font205 = Font205Default        'デフォルト値設定
            End If

            If Font205.InitializedFlag = False Then     'フォントが未設定なら、デフォルトを設定する
                Font205.Initialize()                    '初期化
            End If
            .Font = Font205.FontM

            'その他のラベルの文字
            lblOnePtHelp.Font = Font205.FontSSp         'ワンポイント・ヘルプ

            ' The list and the entry box share the form's main font. FormSet measures this same
            ' font to size the layout, so the two stay in proportion.
            lstAcc.Font = .Font                         '一覧
            txtAcc.Font = .Font                         '入力ボックス


            fraAcc.Font = Font205.FontS                     '名称

            cmdHelp.Font = Font205.FontSS                   'ヘルプボタン文字
            cmdOK.Font = Font205.FontSS                     '登録ボタン文字
            cmdCancel.Font = Font205.FontSS                 '中止ボタン文字

            Dim I As Short
            ' cmdTool must already exist here, which FormSet ensures by calling FormInit before
            ' this method.
            For I = 1 To cmdToolBtnQ
                cmdTool(I - 1).Font = Font205.FontSS            'ツールボタン文字
            Next I
        End With
    End Sub

    '******************************
    '*      文字色・背景色設定(内部処理)
    '******************************
    Private Sub SetCtrlColor()


        ' Same two-step fallback as the fonts: first the shared default, then Initialize if that
        ' default is still uninitialized.
        If Color205.InitializedFlag = False Then
            Color205 = Color205Default      'デフォルト値設定
        End If

        If Color205.InitializedFlag = False Then        '色が未設定なら、デフォルトを設定する
            Color205.Initialize()                       '初期化
        End If

        Dim I As Short

        '各コントロールの色設定
        SetColorFromOle(Me, -2, Color205.LightBack)                 '初期値

        SetColorFromOle(lblOnePtHelp, Color205.HelpFore, Color205.HelpBack)           '一行説明
        SetColorFromOle(picHelpFrame, -2, Color205.HelpFrame)            '一行説明フレーム

        SetColorFromOle(lstAcc, -2, Color205.WhiteBack)
        SetBoxSelColor(lstAcc, -2, Color205.GridSelBack)

        '集計期間フレームの背景色
        SetColorFromOle(fraAcc, Color205.ButtonFore, Color205.DarkBack)

        ' picMain copies the frame's background, which SetColorFromOle has just set, so this
        ' assignment must follow that call.
        picMain.BackColor = fraAcc.BackColor

        ' In monotone mode the shared global BtnBorderColOfst is swapped for a fixed value while
        ' the buttons are painted, then put back. Other forms that read the global therefore keep
        ' their own value.
        If BtnBackColorFlag = 1 Then                    'モノトーン？
            Dim bcolor As Integer
            bcolor = BtnBorderColOfst           '凹凸色変数を保存
            BtnBorderColOfst = 5263440          '凹凸色変数を薄い色に変更
            'TAB型ボタンのモノトーン化
            SetBtnTPColor(cmdHelp, Color205, -2, -2, 1)
            SetBtnTPColor(cmdOK, Color205, -2, -2, 1)
            SetBtnTPColor(cmdCancel, Color205, -2, -2, 1)
            ' Indices 0 to 4 cover the five tool buttons counted by cmdToolBtnQ.
            For I = 0 To 4
                SetBtnTPColor(cmdTool(I), Color205, -2, -2, 1)
            Next I
            BtnBorderColOfst = bcolor           '凹凸色変数を戻す

        Else
            SetColorFromOle(cmdHelp, Color205.HelpBtnFore, Color205.HelpBtnBack)
            SetColorFromOle(cmdOK, Color205.ButtonFore, Color205.ButtonBack)
            SetColorFromOle(cmdCancel, Color205.ButtonFore, Color205.ButtonBack)
            For I = 0 To 4
                SetColorFromOle(cmdTool(I), Color205.ButtonFore, Color205.ButtonBack)
            Next I
        End If
        ' The two button containers are made transparent so the form background shows around the
        ' buttons.
        picTool.BackColor = Color.Transparent
        picMENU.BackColor = Color.Transparent

    End Sub
    '******************************
    '*      フォーム１システム初期化
    '******************************
    Public Sub FormInit()
        Dim Msg As String
        Dim I As Short                  'ループカウンタ
        Dim ImgF As Image
        Dim PcWFName As String


        Msg = ""
        ImgF = Nothing
        PcWFName = ""
        '******************************
        '*      画面ツールボタンの設定
        '******************************
        ReDim cmdTool(cmdToolBtnQ - 1)              'ボタン配列のサイズを決定する
        For I = 0 To cmdToolBtnQ - 1
            cmdTool(I) = New Button       'ボタンオブジェクト新規作成
            With cmdTool(I)
                ' Removing the handler before adding it keeps a single subscription per button
                ' object. Tag holds the 0-based index that cmdTool_Click reads back.
                RemoveHandler .Click, AddressOf Me.cmdTool_Click
                AddHandler .Click, AddressOf Me.cmdTool_Click   'cmdTool_Clickイベントの追加
                .Tag = I                    'ボタン配列の値Tagに
                .Parent = picTool           'ボタンの親コントロールをフレームにする
                ' FkeySelF = 0 selects pictorial icons. Any other value shows function-key images
                ' for add, change and delete and text-only arrows for the two move buttons,
                ' matching the F2–F4 and PageUp/PageDown keys handled in frmAcc_KeyDown.
                If FkeySelF = 0 Then
                    Select Case I
                    Case 0
                        ImgF = My.Resources.AddTable       '追加
                        Msg = "追加"
                    Case 1
                        ImgF = My.Resources.Table       '変更
                        Msg = "変更"
                    Case 2
                        ImgF = My.Resources.DeleteTable       '削除
                        Msg = "削除"
                    Case 3
                        ImgF = My.Resources.FillUp        '↑
                        Msg = "移動"
                    Case 4
                        ImgF = My.Resources.FillDown        '↓
                        Msg = "移動"
                    End Select
                Else
                    Select Case I
                    Case 0
                        ImgF = My.Resources.F2       '追加
                        Msg = "追加"
                    Case 1
                        ImgF = My.Resources.F3       '変更
                        Msg = "変更"
                    Case 2
                        ImgF = My.Resources.F4       '削除
                        Msg = "削除"
                    Case 3
                        ImgF = Nothing
                        Msg = "↑移動"
                    Case 4
                        ImgF = Nothing
                        Msg = "↓移動"
                    End Select
                End If

                Call SetWtopButton(cmdTool(I), ImgF, Msg, FkeySelF, 0, 1)  'ボタンプロパティー設定

                Select Case I
                Case 0
                    PcWFName = "名称を追加"
                Case 1
                    PcWFName = "選択されている名称を変更"
                Case 2
                    PcWFName = "選択されている名称を削除"
                Case 3
                    PcWFName = "選択されている名称を上へ移動"
                Case 4
                    PcWFName = "選択されている名称を下へ移動"
                End Select
                Call SetToolTip(cmdTool(I), PcWFName)            'ツールチップスト設定
            End With
        Next I

        picTool.Visible = True                       'フレームを見える様にする
        ' Clearing first removes any buttons left from an earlier FormInit call before the fresh
        ' set is added.
        picTool.Controls.Clear()
        picTool.Controls.AddRange(cmdTool)              'cmdToolの物を移動する
        'VB6ではcmdTool_ClickのIndexの値をコントロールArrayから取ってたため
        'Arrayを使わないVB2008では追加する必要有り
        With lstAcc
            ' The list's KeyDown handler is detached before being attached, so repeated FormSet
            ' calls do not stack another subscription from this line. The Tag written below is the
            ' loop counter's value after the loop ends, which is cmdToolBtnQ (5).
            RemoveHandler .KeyDown, AddressOf Me.lstAcc_KeyDown
            AddHandler .KeyDown, AddressOf Me.lstAcc_KeyDown    'keyDownの追加
            .Tag = I                                    'タグに値を代入（セミコロンの右は配列の何番目かを示す数字）
        End With
    End Sub
    '      ******************************
    '      *      ToolTip設定(内部処理)
    '      ******************************
    Private Sub SetToolTip(ByVal ct As Control, ByVal msg As String)
        ' Every tooltip on this form goes through the single ToolTip1 component.
        ToolTip1.SetToolTip(ct, msg)           '入力した説明をセット
    End Sub
    '******************************
    '*      フォーム表示システム
    '******************************
    Public Sub FormSet()
        'フォームの初期化ルーチンを呼ぶ
        Call FormInit()

        ' Order matters in FormSet. FormInit creates cmdTool, which SetCtrlFont and SetCtrlColor
        ' index. SetCtrlFont must run before the "A" is measured and before OnePtHelpSet measures
        ' the help label font.
        Me.Icon = MainIcon                 'アイコン

        'フォントの設定（実行時）
        Call SetCtrlFont()

        '各種幅・高さを得る
        Dim FontHeight As Integer
        Dim FontWidth As Integer
        ' FontHeight and FontWidth receive the pixel size of one "A" in the main font. Every
        ' margin and the list size below are multiples of them, so the whole layout grows with the
        ' chosen font.
        Call GetStringSize(Me, "A", Me.Font.Name, Me.Font.Size, FontHeight, FontWidth, FontStyle.Regular)

        '******************************
        '*      描画位置とサイズの設定
        '******************************
        Dim FormTopMgn As Integer           'フォーム上部の余白
        Dim FormLeftMgn As Integer          'フォーム左部の余白
        Dim BtnWidth As Short               '画面ボタンの幅
        Dim BtnHeight As Short              '画面ボタンの高さ
        Dim FrameTopMgn As Integer          '機能ボタン枠上の余白
        Dim FrameLeftMgn As Integer         '機能ボタン枠左の余白
        Dim Work2 As Integer

        ' Margins scale with the measured "A". Example with FontWidth 7 and FontHeight 12:
        ' FormTopMgn 12, FormLeftMgn 21, FrameTopMgn 14, FrameLeftMgn 28.
        FormTopMgn = FontHeight * 1
        FormLeftMgn = FontWidth * 3
        BtnWidth = BsBtnWidth                                   '機能ボタンの幅（初期値設定）
        BtnHeight = BsBtnHeight                                 '機能ボタンの高さ（初期値設定）
        FrameTopMgn = FontWidth * 2
        FrameLeftMgn = FrameTopMgn * 2
        ' Work2 starts as a zero gap between the list and the text box, then is reused below as
        ' the frame offset inside picMain.
        Work2 = 0                                  '機能ボタン間隔

        '******************************
        '*      うら書きボタン
        '******************************
        With lstAcc
            ' With the same example the list is 210 by 180, at Left 14 and Top 28.
            .Width = FontWidth * 30
            .Height = FontHeight * 15
            .Top = FrameLeftMgn
            .Left = FrameTopMgn
        End With

        With txtAcc
            .Width = lstAcc.Width
            ' The entry box sits directly under the list with the same width. With the example
            ' sizes its requested height is CInt(12 × 1.7) = 20 and its Top is 28 + 180 + 0 = 208.
            ' It is hidden later in FormSet and only shown by GetText.
            .Height = CInt(FontHeight * 1.7)
            .Top = lstAcc.Top + lstAcc.Height + Work2
            .Left = lstAcc.Left
        End With

        With fraAcc
            Work2 = CInt(FontWidth * 0.6)
            ' Equal margins on both sides: 210 + 2 × 14 = 238.
            .Width = lstAcc.Width + lstAcc.Left * 2
            ' The frame reaches the box bottom plus one margin: 208 + 20 + 14 = 242 in the
            ' example.
            .Height = txtAcc.Bottom + FrameTopMgn
            ' Example: Work2 = CInt(7 × 0.6) = 4, so Top = CInt(2.8) = 3.
            .Top = CInt(Work2 * 0.7)
            .Left = Work2
        End With

        With picMain
            .BorderStyle = BorderStyle.FixedSingle
            ' picMain wraps the frame with Work2 on each side plus 2 for its single border. In the
            ' example that is 238 + 8 + 2 = 248 wide and 242 + 8 + 2 = 252 high.
            .Width = fraAcc.Width + Work2 * 2 + 2
            .Height = fraAcc.Height + Work2 * 2 + 2
        End With

        '******************************
        '*      ボタン類作成
        '******************************
        '画面構成の決定
        Call OnePtHelpSet(1)                                    'ワンポイント・ヘルプ
        ' Both button columns use a 2-pixel gap between stacked buttons. They must be built before
        ' SetCtrlColor paints them and before the placement code below reads picTool and picMENU
        ' sizes.
        Call ToolBtnSet(2)                                      '機能ボタン作成  0:追加・1:変更・3:削除
        Call MenuBtnSet(2)                                      'メニューボタン

        Call SetCtrlColor()

        '描画位置とサイズの調整
        Dim I As Integer
        I = FormTopMgn

        With cmdHelp
            ' Only one of the help button or the help frame is placed on the form. With one-point
            ' help off, the button sits directly on the form. With it on, the button lives inside
            ' picHelpFrame (see OnePtHelpSet) and the frame is placed instead.
            If OnePtHelpF = 0 Then
                .Top = I                    'ヘルプボタンはフォームに対して決定
                .Left = FormLeftMgn
                I = I + .Height + 2     '次の開始位置
            End If
        End With

        With picHelpFrame
            If OnePtHelpF <> 0 Then
                .Top = I                    'ヘルプフレームはフォームに対して決定
                .Left = FormLeftMgn
                I = I + .Height + 2     '次の開始位置
            End If
        End With


        ' Leaves an extra 5 pixels between the help row and the main frame.
        I = I + 5

        picMain.Top = I                 '更新枠
        picMain.Left = FormLeftMgn
        I = I + picMain.Height + 2

        ' The entry box stays hidden until GetText shows it for an add or change.
        txtAcc.Visible = False

        ' The tool column starts level with picMain's top, 2 pixels to its right. picMENU shares
        ' that column and is placed so its bottom lines up with picMain's bottom.
        With picTool
            .Top = picMain.Top
            .Left = picMain.Right + 2
            .Visible = True
        End With
        '各ボタンを枠の中に作る
        'フレーム間の移動は左上の座標が基点


        With picMENU
            .Top = picMain.Bottom - .Height
            .Left = picTool.Left
        End With

        '******************************
        '*      下部ボタンとパネルの配置
        '******************************


        '******************************
        '*      ステータスバー
        '******************************
        Call StatusBarSet()

        '******************************
        '*      フォーム描画
        '******************************
        Me.Text = "口座名の登録"

        '画面の大きさとセンタリング
        If Me.WindowState = FormWindowState.Normal Then
            ' The window height is the cursor plus a bottom margin equal to the top margin. The
            ' status bar, title bar and frame thicknesses from shared globals are then added.
            Me.Height = I + FormTopMgn

            'ステータスバー入りの高さ
            Me.Height = CInt(Me.Height + SbarHeight + WinTitleHeight + WinFrameWidth)

            ' The width counts picMain and the button column, a margin on each side, and both
            ' window frame edges.
            Me.Width = CInt(picMain.Width + picMENU.Width + FormLeftMgn * 2 + WinFrameWidth * 2)

            ' The window is centered on the primary screen horizontally and sits 100 pixels above
            ' center vertically. This sizing and centering happens only in the Normal window
            ' state.
            Me.Left = (System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width - Me.Width) \ 2
            Me.Top = (System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height - Me.Height) \ 2 - 100
        End If

    End Sub
    '******************************
    '*      ステータスバー設定と表示
    '******************************
    Private Sub StatusBarSet()
        Dim I As Integer

        With Me
            Dim SbrUpperBack As Color           '上部のステータス色
            Dim SbrCallBack As Color            '上部のステータス色
            Dim SbrCallFore As Color            '上部のステータス色
            Dim FontSbr As Font                 '右側ステータス用フォント
            Dim FontSbr2 As Font                 '左側ステータス用フォント
            Dim SbrBorderStyle As Border3DStyle    'ステータスラベルスタイル
            Dim SbrBorderStyle2 As Border3DStyle    'ステータスラベルスタイル
            Dim SbrBorderSides As Border3DSide    'ステータスラベルスタイル
            Dim SbrBorderSides2 As Border3DSide    'ステータスラベルスタイル
            SbrBorderStyle = Border3DStyle.Adjust
            SbrBorderStyle2 = Border3DStyle.Flat
            SbrBorderSides = Border3DSide.Right
            SbrBorderSides2 = Border3DSide.Right

            ' Color205 holds OLE color values, converted here once for the labels and the strip.
            SbrUpperBack = ColorTranslator.FromOle(Color205.SbrBack)
            SbrCallFore = ColorTranslator.FromOle(Color205.ButtonFore)
            SbrCallBack = ColorTranslator.FromOle(Color205.Msg2)

            FontSbr = Font205.FontSp
            ' The bold font is created only when the labels are about to be built, because only
            ' the odd-indexed label uses it.
            If stsAccQ.Items.Count < TssAccQ Then FontSbr2 = New Font(Font205.FontMp.Name, Font205.FontMp.Size, FontStyle.Bold)
            With Me
                'ステータスストリップコントロールのフォント/背景色/文字色設定
                'まずはTssAccQステータスストリップコントロール / TssAccRegQ文字列ラベル件数分
                If .stsAccQ.Items.Count < TssAccQ Then                   ' Ｑステータスストリップコントロール未設定なら設定する
                    'ステータスストリップコントロールとそれに属する文字列ラベルの作成
                    For I = 0 To TssAccQ - 1
                        .TssAccRegQ(I) = New ToolStripStatusLabel      'ステータスストリップ文字列ラベルオブジェクト新規作成

                        With .TssAccRegQ(I)
                            ' Even-indexed labels (the caption) get the status font, an Adjust
                            ' border and the ButtonFore color. Odd-indexed labels (the count) get
                            ' a flat border, the bold main font and the Msg2 color.
                            If I Mod 2 = 0 Then
                                .BorderStyle = SbrBorderStyle           '内側に凹んで見える
                                .BorderSides = SbrBorderSides
                                .Font = FontSbr                         'フォント
                                .ForeColor = SbrCallFore
                            Else

                                .BorderStyle = SbrBorderStyle2           '内側に凹んで見える
                                .BorderSides = SbrBorderSides2

                                .Font = FontSbr2                        'フォント
                                .ForeColor = SbrCallBack
                            End If
                            .BackColor = SbrUpperBack
                            .AutoSize = True
                            .Tag = I
                            If I = 0 Then
                                .Text = "登録済数"
                            Else
                                .Text = ""
                            End If
                        End With
                    Next I
                    'ステータスストリップコントロールの設定とコントロールに属する文字列ラベルの追加

                    With .stsAccQ              'ステータスストリップコントロール
                        ' AutoSize is turned off so the strip keeps the SbarHeight that FormSet
                        ' also adds to the window height.
                        .AutoSize = False
                        .BackColor = SbrUpperBack
                        .Dock = DockStyle.Bottom
                        .Height = SbarHeight
                        .Items.AddRange(TssAccRegQ)     '直下にラベル配列をコピー
                    End With
                End If
                ' Runs on every call, so the count is refreshed even when the labels already
                ' existed.
                Call AccRegQon(.TssAccRegQ)                     '中はラベルのテキスト値設定と表示
            End With
        End With
    End Sub
    '******************************
    '*      Todataラベルの値設定
    '******************************
    Public Sub AccRegQon(ByVal lblRegQ() As ToolStripStatusLabel)
        ' Writes only label 1. The item count is formatted and converted to full-width digits, so
        ' 12 names show as "１２". cmdTool_Click calls this again after every add and delete.
        lblRegQ(1).Text = StrConv(Format(lstAcc.Items.Count, ""), VbStrConv.Wide, 0)
    End Sub
    '******************************
    '*      一行説明の設定
    '*      引数     I型  ：画面番号
    '*      外部変数 Read ：なし
    '*               Write：画面個別変数
    '******************************
    Private Sub OnePtHelpSet(ByVal picInt As Short)       'picOnePointHelp 初期設定
        Dim Msg As String


        Dim I As Integer
        Dim Dmy As Integer      'ダミー
        Dim PadW As Integer     '余白幅
        Dim OnePtHeight As Integer

        Dim BtnH As Integer, BtnW As Integer
        Dim FrmW As Integer

        Dim ImgF As Image

        BtnW = BsBtnWidth                           '機能ボタンの幅（初期値設定）
        BtnH = BsBtnHeight                          '機能ボタンの高さ（初期値設定）

        '------------------------------------------
        '以下ヘルプボタン（標準）設定
        If FkeySelF = 0 Then
            ImgF = My.Resources.Help       'ヘルプ
        Else
            ImgF = My.Resources.F1       'ヘルプ
        End If
        Msg = "説明"

        Call SetWtopButton(cmdHelp, ImgF, Msg, FkeySelF, 0, 1)

        '------------------------------------------
        '以下ワンポイントヘルプロジック
        With lblOnePtHelp
            If OnePtHelpF <> 0 Then      '一行説明フレームを表示するなら
                .Visible = True
                .Parent = picHelpFrame       '所属を一行説明フレームに
                ' Measures one "漢" in the label font. Its height sets the label to exactly two
                ' text lines, and its width is added as padding on both ends.
                Call GetStringSize(lblOnePtHelp, "漢", .Font.Name, .Font.Size, OnePtHeight, FrmW, FontStyle.Regular)
                ' IT.IoDspSize chooses between a 2-pixel top padding with no extra width, or no
                ' padding and 5 extra pixels of width.
                If IT.IoDspSize >= 0 Then
                    .Padding = New Padding(0, 2, 0, 0)
                    PadW = 0
                Else
                    .Padding = New Padding(0, 0, 0, 0)
                    PadW = 5
                End If
                ' GetText saves this two-line text before showing its own prompt and restores it
                ' afterwards.
                .Text = " 該当する口座名を選択し、作業ボタンを押す" & vbCrLf & " 口座名はマウスのクリックか↑↓ｷｰで選択"
                Call GetStringSize(lblOnePtHelp, .Text, .Font.Name, .Font.Size, Dmy, I, FontStyle.Regular)
                ' Width is the measured text width plus two "漢" widths plus PadW. For example, a
                ' 300-wide text, a 14-wide character and PadW 5 give 333.
                lblOnePtHelp.Width = I + FrmW * 2 + PadW
                lblOnePtHelp.Height = OnePtHeight * 2
                .Top = 1
                ' The label starts BtnW from the frame's left edge, leaving room for the help
                ' button placed at 0,0 in the same frame.
                .Left = BtnW
            End If
        End With
        '------------------------------------------

        '機能ボタンとヘルプラベルの大きさ調節
        With cmdHelp
            If OnePtHelpF <> 0 Then     '（ヘルプフレームを表示する場合）
                .Parent = picHelpFrame       '所属を一行説明フレームに
                .Top = 0
                .Left = 0
                .Width = BtnW                     '幅
                ' The button height is IsMax of the label height plus 2 and the base button
                ' height, and the frame then takes the button's height.
                .Height = IsMax(lblOnePtHelp.Height + 2, BtnH)                   '高さ
            End If
        End With
        '----------------------------------------------------
        If OnePtHelpF <> 0 Then     '（ヘルプフレームを表示する場合）
            With picHelpFrame
                .Visible = True
                .BorderStyle = BorderStyle.None
                ' The frame ends one pixel past the label's right edge, so the button and label
                ' fit side by side with no border.
                .Width = lblOnePtHelp.Right + 1                   '幅
                .Height = cmdHelp.Height                   '高さ
            End With
        Else                        '（ヘルプフレームを表示しない場合）
            ' With the strip off, the button is moved back onto the form at base size, and FormSet
            ' then positions it.
            picHelpFrame.Visible = False
            lblOnePtHelp.Visible = False
            With cmdHelp
                .Parent = Me
                .Width = BtnW                     '幅
                .Height = BtnH                   '高さ
            End With
        End If
        Call SetToolTip(cmdHelp, "登録に関する説明画面を表示します")     'ツールチップストの設定
    End Sub

    '******************************
    '*      終了ボタン設定と表示      ＯＫ　キャンセル
    '*      引数     BtnInt 画面ボタン上下隙間
    '*      戻り値
    '*      外部変数 Read  ：bs_pixelsMain   フォームカレントピクセル0=twips 3=pixels
    '*               Write ：なし
    '******************************
    Private Sub MenuBtnSet(ByVal BtnInt As Short)
        Dim ImgF As Image
        Dim MsgF As String
        Dim cmdBtnW As Short, cmdBtnH As Short

        With Me
            ' OK sits at the top of picMENU and Cancel sits BtnInt pixels below it, and picMENU is
            ' sized to hold exactly the two. With a 40-high button and BtnInt 2, Cancel's top is
            ' 42 and the frame is 82 high.
            cmdBtnW = CType(BsBtnWidth, Short)                                    '機能ボタンの幅（初期値設定）
            cmdBtnH = CType(BsBtnHeight, Short)                                  '機能ボタンの高さ（初期値設定）

            '------------------------------------------
            '以下ＯＫボタン（標準）設定
            If FkeySelF = 0 Then
                ImgF = My.Resources.Play2
            Else
                ImgF = My.Resources.F12
            End If
            MsgF = "登録"

            Call SetWtopButton(cmdOK, ImgF, MsgF, FkeySelF, 0, 1)

            With cmdOK
                .Height = cmdBtnH
                .Width = cmdBtnW
                .Top = 0
                .Left = 0
            End With

            Call SetToolTip(cmdOK, "登録して終了します")     'ツールチップストの設定

            '------------------------------------------
            '以下キャンセルボタン（標準）設定
            If FkeySelF = 0 Then
                ImgF = My.Resources.Close
            Else
                ImgF = My.Resources.ESC
            End If
            MsgF = "中止"

            Call SetWtopButton(cmdCancel, ImgF, MsgF, FkeySelF, 0, 1)

            With cmdCancel
                .Height = cmdBtnH
                .Width = cmdBtnW
                .Top = cmdBtnH + BtnInt
                .Left = 0
            End With

            Call SetToolTip(cmdCancel, "作業をキャンセルします")     'ツールチップストの設定

            With picMENU
                .BorderStyle = BorderStyle.None
                .Width = cmdBtnW                  '幅
                .Height = cmdBtnH * 2 + BtnInt   '高さ
            End With
        End With
    End Sub

    '******************************
    '*      TOOL BOX 設定と表示
    '*      引数    -BtnInt
    '*      戻り値
    '*      外部変数 Read  :
    '*               Write :cmdTool
    '******************************
    Private Sub ToolBtnSet(ByVal BtnInt As Short)

        Dim cmdBtnW As Short, cmdBtnH As Short
        cmdBtnW = CType(BsBtnWidth, Short)                                    '機能ボタン列設定幅（初期値設定）
        cmdBtnH = CType(BsBtnHeight, Short)                                   '機能ボタン列の高さ（初期値設定）
        'ボタン軍の設定
        Dim I As Short
        For I = 0 To cmdToolBtnQ - 1
            With cmdTool(I)
                ' Buttons are stacked with BtnInt pixels between them. With a 40-high button and
                ' BtnInt 2 the tops are 0, 42, 84, 126 and 168.
                .Top = I * cmdBtnH + I * BtnInt
                .Width = cmdBtnW
                .Left = 0
                .Height = cmdBtnH
            End With
        Next I
        '領域枠の設定
        With picTool
            .BorderStyle = BorderStyle.None                               '開発時はFixedSingleで枠線表示
            .Width = cmdBtnW
            ' In that example the container ends at 168 + 40 = 208.
            .Height = cmdTool(cmdToolBtnQ - 1).Bottom           '一番下のボタンの下（底）をフレーム下部とする
        End With
    End Sub
    '******************************
    '*  コマンドボタン位置移動段階処理
    '******************************
    Private Sub cmdTool_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        ' Tag holds the 0-based index assigned in FormInit, so Index + 1 is compared with the
        ' command numbers AddNm to DownNm.
        Dim Index As Short = eventSender.tag
        Dim LBox As ListBox
        Dim RetC As Short
        Dim ret As String

        LBox = lstAcc                               'データ一覧

        ' GetText's DoEvents loop lets clicks through, so a click arriving while text entry is
        ' pending does not start a second command. It returns focus to the entry box, or clears
        ' the flag if the box is hidden.
        If TextWaitFlag <> 0 Then
            If txtAcc.Visible Then
                Call FocusTextBox()
            Else
                TextWaitFlag = 0
            End If
            Exit Sub
        End If

        Select Case Index + 1
            '------ 追加
            Case AddNm
                ' At 20 names MaxCheck shows its own message and returns -1, so nothing further
                ' happens.
                If MaxCheck(LBox) = 0 Then               'LBoxの項目数が指定数未満なら

                    ' Only the active button stays enabled while input is awaited. All five are
                    ' re-enabled afterwards, whatever the outcome.
                    Call ToolBtnOnOff(Index + 1)                'Activeの移動ボタンのみボタンオン

                    RetC = GetText(Index + 1, LBox, ret)        '入力値伺い

                    Call ToolBtnOnAll()                         'すべての移動ボタンを　オン

                    ' -2 comes from closing the window during entry and is turned into the full
                    ' Cancel flow. -1 (abandoned, unchanged, blank or not confirmed) falls through
                    ' with no change.
                    If RetC = -2 Then                           '* Esc 入力なし中止ボタンのクリックと同じ処理
                        Call cmdCancel_Click(cmdCancel, New System.EventArgs())
                        Exit Sub
                    ElseIf RetC = 0 Then                        '* 入力値ありＯＫ！追加して
                        With LBox
                            ' The new name is appended and becomes the selection. AccIdNm is not
                            ' touched here.
                            .Items.Add(ret)                         '追加データをすることになった内容を追加
                            If .Items.Count = 1 Then                '初めての追加
                                .SelectedIndex = 0                       '選択位置を定める（０から開始）
                            Else
                                .SelectedIndex = .Items.Count - 1   '選択位置を定める（０から開始）
                            End If
                        End With                                    'リストボックスの変更
                        ChangFlag = 1                               '外部変数値に変更があったことを知らせるフラグセット

                        'ステータスコントロールにデータ数を表示
                        Call AccRegQon(TssAccRegQ)
                    End If
                End If

                '------ 変更
            Case ChngNm
                Call ToolBtnOnOff(Index + 1)                '現在アクティブのボタン以外をdisableにする
                RetC = GetText(Index + 1, LBox, ret)        '入力値伺い
                Call ToolBtnOnAll()                         'ボタン状態を全てOnにする
                If RetC = -2 Then                           '* Esc 入力なし中止ボタンのクリックと同じ処理
                    Call cmdCancel_Click(cmdCancel, New System.EventArgs())
                    Exit Sub
                ElseIf RetC = 0 Then                        '* 入力値ありＯＫ！更新して 中止は何もしない
                    ' Overwrites the selected entry in place, so its position and its AccIdNm slot
                    ' stay as they were.
                    LBox.Items(LBox.SelectedIndex) = ret        'selectedIndexで変更した内容を代入
                    ChangFlag = 1                               '外部変数値に変更があったことを知らせるフラグセット
                End If

                '------ 削除
            Case DelNm
                '確認画面

                If WorkYesNo(Index + 1, LBox.Text) = 0 Then
                    ' WorkYesNo returns 0 only for a Yes. ListDel then removes the selected name
                    ' and reorders AccIdNm to match, and the status count is refreshed.
                    ListDel(LBox)                               '現在選択位置のデータを削除
                    ChangFlag = 1                               '外部変数値に変更があったことを知らせるフラグセット
                    'ステータスコントロールにデータ数を表示
                    Call AccRegQon(TssAccRegQ)
                End If
                '------ 上へ移動。ただしすでに先頭に有る時は移動しない
            Case UpNm, DownNm
                Dim UdInt As Short
                ' Index + 1 = 4 is UpNm, which AccListMove reads as direction 0; DownNm gives
                ' direction 1. ChangFlag is set only when a swap actually happened.
                If Index + 1 = 4 Then
                    UdInt = 0
                Else
                    UdInt = 1
                End If
                RetC = AccListMove(LBox, UdInt)

                If RetC <> 0 Then ChangFlag = 1         '移動が有ったかの判定

        End Select

        ' Focus goes back to the list after every command so arrow keys keep selecting names.
        If LBox.Visible Then LBox.Focus()   '項目一覧にフォーカスを戻す

        LBox = Nothing

        ' When the list ends up empty, for example after the last name is deleted or the first add
        ' is abandoned, the form closes through the OK path and ChangFlag keeps its value.
        If lstAcc.Items.Count < 1 Then
            Call cmdOK_Click(cmdOK, New System.EventArgs())
        End If
    End Sub

    '******************************
    '*      機能ボタン単体選択された際の残りボタンONOFF切り替え
    '*      引数    I型  : nm
    '*      戻り値    なし
    '*      外部変数  Read    cmdTool
    '*                Write   cmdTool
    '******************************
    Private Sub ToolBtnOnOff(ByVal nm As Integer)      'コマンドツールボタン位置移動段階処理段階処理
        Dim I As Short
        ' nm is 1-based, matching the command numbers. For example, nm 2 leaves only the change
        ' button (index 1) enabled. frmAcc_Activated passes 1 so an empty list allows only adding.
        For I = 1 To cmdToolBtnQ
            If I = nm Then
                cmdTool(I - 1).Enabled = True
            Else
                cmdTool(I - 1).Enabled = False
            End If
        Next
    End Sub
    '******************************
    '*      機能ボタン全てtrue
    '*  
    '******************************
    Private Sub ToolBtnOnAll()      'コマンドツールボタン位置移動段階処理段階処理
        Dim I As Short

        ' Undoes ToolBtnOnOff after an add or change finishes.
        For I = 1 To cmdToolBtnQ
            cmdTool(I - 1).Enabled = True
        Next
    End Sub

    '******************************
    '*      選択データの削除
    '******************************
    Public Sub ListDel(ByRef box As ListBox)
        Dim TopI As Short
        Dim I As Short, Cnt As Short, index As Short

        With box
            Cnt = CType(.Items.Count, Short)
            index = CType(.SelectedIndex, Short)
            ' RemoveAt uses the 0-based selected index. The new selection is IsMin of that index
            ' and the new last index, so the selection stays within the shortened list.
            .Items.RemoveAt(index)  '今のカレントを削除する（以降のアイテムは詰められる）
            .SelectedIndex = IsMin(index, .Items.Count - 1)

        End With
        'テキストボックスのデータも併せる
        index = index + 1       'データ実数に戻す
        TopI = AccIdNm(index - 1)
        For I = index To Cnt - 1
            AccIdNm(I - 1) = AccIdNm(I + 1 - 1)
        Next I
        AccIdNm(Cnt - 1) = TopI

    End Sub

    '******************************
    '*      選択データを上または下に移動
    '*      引数　y  : LBox   リストボックス
    '          I型 : UpDownFlag 0:上へ 1 下へ
    '*      戻り値  I型 フラグ 0動作なし 1記録変数更新
    '******************************
    Private Function AccListMove(ByRef box As ListBox, ByVal UdFlag As Short) As Short
        Dim RetC As Short, I As Short, Bpos As Short, Apos As Short, Bcnt As Short, BTmp As String
        Dim TmpI As Short

        With box
            ' Bpos is the selected 0-based index and Apos its neighbor in the chosen direction.
            ' Moving up from row 0 or down from the last row beeps and returns 0 without changing
            ' anything.
            Bcnt = CType(box.Items.Count, Short)
            Bpos = CType(.SelectedIndex, Short)
            BTmp = CStr(.Items(Bpos))

            If UdFlag = 0 Then  '上へ
                Apos = Bpos - 1
                If Bpos = 0 Then RetC = -1      '上へ移動出来ない
            Else                '下へ
                Apos = Bpos + 1
                If Bpos = Bcnt - 1 Then RetC = -1      '下へ移動出来ない
            End If

            If RetC <> 0 Then               '移動出来ない場合
                Beep()
                AccListMove = 0
                Exit Function
            End If

            ' The two list items are swapped and the selection follows the moved name. For
            ' example, moving row 2 up swaps rows 2 and 1 and selects row 1.
            .Items(Bpos) = .Items(Apos)
            .Items(Apos) = BTmp
            .SelectedIndex = Apos
            ' Converting to 1-based and back only serves the AccIdNm indexing. The net effect is
            ' swapping AccIdNm(Bpos) and AccIdNm(Apos) at the original 0-based positions, just as
            ' the list rows were swapped.
            Bpos = Bpos + 1     '数字に直す
            Apos = Apos + 1     '数字に直す
            'リストボックスの表示位置をテキストボックスの位置に変更
            TmpI = AccIdNm(Bpos - 1)
            AccIdNm(Bpos - 1) = AccIdNm(Apos - 1)
            AccIdNm(Apos - 1) = TmpI

        End With

        AccListMove = 1
    End Function


    '******************************
    '*      登録データの追加可能上限の確認
    '*      引数　    I型::ctlCount  件数
    '*      戻り値    I型 -1 ＮＧ 0 ＯＫ
    '*      マジックナンバー 20 (↓同名のデータを追加！ほか同じ数字を入れる)
    '******************************
    Private Function MaxCheck(ByVal box As ListBox) As Short
        ' The limit of 20 is local to this check. Adding is refused once the list already holds 20
        ' items.
        Const TBlMax As Short = 20
        Dim Msg As String

        If box.Items.Count >= TBlMax Then     'アイテム数がＯＫか？
            Msg = "これ以上登録できません。" _
                & "(最大" & Format(TBlMax, "") & "ﾃﾞｰﾀ)" & vbCrLf _
                & "不要なデータを削除してください。"
            frmMSG.MsgOK(Msg, "登録データの追加", Me, 0, 0)
            MaxCheck = -1
            Exit Function
        End If
        MaxCheck = 0
    End Function

    '******************************
    '*      新規追加データ処理用テキストボックス表示
    '*      引数
    '*      nm   I型  動作ナンバー
    '*      LBox O型   ::対象リストボックス
    '*      text O型   ::追加・変更文字列
    '*      関数戻り値
    '*           I型  0 ＯーKK
    '*               -1 Enter入力なし中止
    '*      ＥＳＣ中断  -2 カスタマイズ画面のための中止
    '******************************
    Private Function GetText(ByVal nm As Short, ByRef Lbox As ListBox, ByRef text As String) As Short

        Dim AlphaMsg As String, ChngMsg As String, OldText As String
        Dim RetC As Short
        With txtAcc                         '登録文字入力テキストエリア

            ' The current help text is saved so it can be restored after the prompt, whatever the
            ' outcome.
            AlphaMsg = lblOnePtHelp.Text
            ChngMsg = "して[Enter]を押す。" & vbCrLf & "(中止なら[ESC])"

            ' Adding starts from an empty box. Changing starts from the selected name, so an
            ' unchanged entry can be detected afterwards.
            If nm = AddNm Then
                .Text = ""
                ChngMsg = "登録に追加する名称を入力" & ChngMsg
            Else
                .Text = CStr(Lbox.Text)
                ChngMsg = "名称を変更" & ChngMsg
            End If

            lblOnePtHelp.Text = ChngMsg          'ヘルプメッセージ変更

            'テキストボックスの表示 & フォーカスセット
            .Visible = True
            .Focus()
            OldText = .Text
            TextWaitFlag = 1
            ' Blocks here while staying responsive. txtBox_KeyDown (Enter 0, Esc -1), tBoxCheck
            ' (-1), cmdCancel_Click (-1), cmdOK_Click (0) or frmAcc_FormClosing (-2) move the flag
            ' off 1.
            Do While TextWaitFlag = 1
                System.Windows.Forms.Application.DoEvents()
            Loop
            'TextWait値 -1 Enter入力　 -2 Escキー入力
            '値が変わる場所 txtBox_KeyDown

            If TextWaitFlag = -2 Then        '･** Esc キー押下
                TextWaitFlag = 0
                RetC = -2                          '中止
            Else
                ' Trailing spaces are dropped before comparing. Editing "Savings" to "Savings  "
                ' trims back to "Savings", equals OldText and returns -1, and so does an empty
                ' box.
                .Text = RTrim(.Text)
                ' An abandon (-1), an unchanged text or an empty text returns -1 without asking
                ' for confirmation.
                If TextWaitFlag = -1 Or OldText = .Text Or Len(.Text) < 1 Then   '･**Enter入力なし
                    TextWaitFlag = 0
                    RetC = -1                  '中止
                Else                            '･Enter入力あり
                    ' For a change, OldText is the previous name quoted in the confirmation. For
                    ' an add it is empty and not shown. Only a Yes returns 0 and hands the trimmed
                    ' text back.
                    If WorkYesNo(nm, OldText) <> 0 Then     '動作確認
                        RetC = -1
                    Else
                        text = CType(.Text, String)
                        RetC = 0
                    End If
                End If
            End If

            'テキストボックスの非表示 
            .Visible = False

        End With
        lblOnePtHelp.Text = AlphaMsg      'ヘルプメッセージをもとにもどす
        GetText = RetC
    End Function

    '******************************
    '*      追加・更新・削除YESNO
    '*      引数  nm : 動作フラグ  追加・変更・削除いずれか
    '              I型：Lbox  リストボックス
    '          関数戻り値: I型 YesNoフラグ
    '                      ０:Yes 1:No 
    '                       //外部変数初期設定値から引用
    '******************************
    Private Function WorkYesNo(ByVal nm As Short, ByVal SelText As String) As Short
        Dim ButtonType As MsgBoxStyle    'ボタンタイプ
        Dim ChngMsg As String               'Enter入力後のメッセージ
        Dim AlertTitle As String            '表示題名
        Dim Msg As String
        Dim Msg1 As String

        Msg1 = "[口座名]"                                   '表示文字列

        ' The command number chooses the title and wording, and SelText is quoted only for change
        ' and delete. Any other number returns -1 without showing a box.
        Select Case nm
            Case AddNm
                AlertTitle = "追加の確認"
                ChngMsg = "このデータを" & Msg1 & "に追加してもよいですか？"
            Case ChngNm
                AlertTitle = "変更の確認"
                ChngMsg = Msg1 & "の「" & SelText & "」をこの名称に変更してもよいですか？"
            Case DelNm
                AlertTitle = "削除の確認"
                ChngMsg = "「" & SelText & "」を" & Msg1 & "から削除してもよいですか？"
            Case Else
                WorkYesNo = -1
                Exit Function
        End Select

        ButtonType = MsgBoxStyle.YesNo Or MsgBoxStyle.Question
        Beep()
        ' A Yes returns 0. No, or closing the box, returns -1.
        If MsgBox(ChngMsg, ButtonType, AlertTitle) = MsgBoxResult.Yes Then '*ＯＫなら追加後に終了
            WorkYesNo = 0
        Else
            WorkYesNo = -1
        End If
    End Function
    '******************************
    '*      フォームにフォーカスが入る時に常に発生する
    '******************************
    Private Sub frmAcc_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        '----------------------------------------------
        'ヘルプ画面がチラとでも出ていたら以下何もしない
        If HelpFocusOnFlag = True Then
            HelpFocusOnFlag = False
            Exit Sub
        End If

        ' KeyPreview lets frmAcc_KeyDown see function keys before the focused control handles
        ' them.
        Me.KeyPreview = True

        ' On an empty list only the add button is enabled and focused, because change, delete and
        ' move need a selected name.
        If lstAcc.Items.Count = 0 Then
            Call ToolBtnOnOff(1)
            cmdTool(0).Focus()
        Else
            lstAcc.Focus()              '一覧にフォーカスを移す（何もしないと最も上の記録もれのcmdがアクティブ）
        End If
    End Sub
    '******************************
    '*     フォームの閉じるボタンを押した時
    '******************************
    Private Sub frmAcc_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        ' Nothing is done when the form is not visible.
        If Me.Visible = False Then Exit Sub

        ' A user close is always cancelled, so the form is only ever hidden. During text entry the
        ' flag becomes -2, which makes GetText return -2 and cmdTool_Click run the Cancel flow.
        ' Otherwise the Cancel flow runs at once. Assigning -1 to Cancel sets it to True.
        Select Case e.CloseReason
            Case windows.forms.closereason.usercLosing
                If TextWaitFlag <> 0 Then
                    TextWaitFlag = -2         'Esc キー入力
                    e.Cancel = -1
                Else
                    e.Cancel = -1
                    cmdCancel_Click(cmdCancel, New System.EventArgs())
                End If
        End Select
    End Sub
    '******************************
    '*      キーＵＰサブルーチン
    '*      引数  KeyCode   値は押されたキー
    '*           Shift 値は押されたキーの数を表します
    '******************************
    Private Sub frmAcc_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim KeyCode As Short = CType(e.KeyCode, Short)       '追加分
        Dim I As Short       'ループカウント

        '------------------------------------
        'ページヘルプ表試中にページヘルプOnOFF機能'Shift + F1" Evnt を殺す
        If e.Alt And KeyCode = System.Windows.Forms.keys.f4 Then
            If SubHelpOnF Then
                e.Handled = True            '' KeyUpイベントサブルーチンを引き継がない
                Call CloseHhelp()
                SubHelpOnF = False
            End If
            Exit Sub
        End If

        ' With FkeySelF = 0, F1 to F11 are ignored entirely. F12, Esc, PageUp and PageDown still
        ' work in that mode.
        Select Case FkeySelF        '.keyCode入力値を押し下げたファンクションキャラクタ

            Case 0                  'F1,F2-F12 入力以外は標準のTab ＋ Enter

                Select Case KeyCode                 '検討中
                    Case System.Windows.Forms.Keys.F1 To System.Windows.Forms.Keys.F11   'F1~F11
                        Exit Sub

                End Select
        End Select

        Select Case KeyCode
            Case System.Windows.Forms.Keys.Escape           'Esc  キャンセルボタン
                Call CloseHhelp()
                Call FkeyToButton(cmdCancel, e)
            Case System.Windows.Forms.Keys.F1           'F1    ヘルプボタン
                Call CloseHhelp()
                Call FkeyToButton(cmdHelp, e)
            ' F2, F3, F4, PageUp and PageDown map to tool button indices 0 to 4, so each key acts
            ' through FkeyToButton on the matching button.
            Case System.Windows.Forms.Keys.F2 To System.Windows.Forms.Keys.F4, _
                System.Windows.Forms.Keys.PageUp, System.Windows.Forms.Keys.PageDown
                '機能ボタンとファンクションキーの相対付け
                Select Case KeyCode
                    Case System.Windows.Forms.Keys.F2           '追加ボタン
                        I = 0
                    Case System.Windows.Forms.Keys.F3           '変更ボタン
                        I = 1
                    Case System.Windows.Forms.Keys.F4           '削除ボタン
                        I = 2
                    Case System.Windows.Forms.Keys.PageUp           '↑移動ボタン
                        I = 3
                    Case System.Windows.Forms.Keys.PageDown           '↓移動ボタン
                        I = 4
                End Select
                Call CloseHhelp()
                KeyCode = 0                 '機能キーの下げる回数を０にする
                Call FkeyToButton(cmdTool(I), e)
            Case System.Windows.Forms.Keys.F12          'F12   ＯＫボタン
                Call CloseHhelp()
                Call FkeyToButton(cmdOK, e)

            Case System.Windows.Forms.Keys.Tab      'TABは何もしない
            ' Any other key sends focus back to the entry box while text entry is pending,
            ' otherwise to the list, so typing and arrow keys reach the right control.
            Case Else
                On Error Resume Next
                If TextWaitFlag <> 0 Then
                    Call FocusTextBox()
                Else
                    Call FocusListBox()
                End If                    '検討中 
        End Select
        Exit Sub
    End Sub
    '******************************
    '*      フォームリサイズ
    '******************************
    Private Sub Form_Resize()

    End Sub

    '******************************
    '*      項目領域クリック
    '******************************

    Private Sub lstAcc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstAcc.Click

        ' Clicking the list during text entry abandons it, and GetText then returns -1.
        Call tBoxCheck()      'テキストボックスチェック

    End Sub
    '******************************
    '*     Escキー検出
    '******************************

    Private Sub lstAcc_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lstAcc.KeyDown
        Dim KeyCode As Short = CType(e.KeyCode, Short)

        ' Esc on the list runs the full Cancel flow and is marked handled.
        Select Case KeyCode
            Case System.Windows.Forms.Keys.Escape
                e.Handled = True
                Call cmdCancel_Click(cmdCancel, New System.EventArgs())
        End Select
    End Sub
    '******************************
    '*      キャンセルボタン
    '******************************
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' An empty list hides the form at once and reports no change, ignoring any pending entry.
        If lstAcc.Items.Count = 0 Then
            TextWaitFlag = 0
            ChangFlag = 0
            GoTo HideFrm
        End If

        ' During text entry, Cancel only abandons the entry (-1) and leaves the form open.
        If TextWaitFlag <> 0 Then
            If txtAcc.Visible Then
                TextWaitFlag = -1           'Enter入力なし中止
            Else
                TextWaitFlag = 0
            End If
            Exit Sub
        End If

        ' frmMSG.MsgYesNo returning 1 keeps the dialog open with focus on the list. Any other
        ' answer sets ChangFlag to -1 so the caller knows changes were discarded.
        If ChangFlag Then
            If frmMSG.MsgYesNo("登録の変更をすべてキャンセルして作業を終了してもよいですか？", "登録変更キャンセルの確認", Me, 0, 0, 0) = 1 Then
                Call FocusListBox()
                Exit Sub
            Else
                ChangFlag = -1
            End If
        Else
            ChangFlag = 0
        End If

HideFrm:
        ' Every path that reaches here hides the form rather than closing it.
        If SubHelpOnF Then Call CloseHhelp()          'サブフォームヘルプ画面が有れば消す
        Me.Hide()

    End Sub
    '******************************
    '*      登録ボタン
    '******************************
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' During entry, OK sets the flag to 0, which GetText treats like Enter and accepts the
        ' typed text. The form stays open.
        If TextWaitFlag <> 0 Then
            TextWaitFlag = 0
            Exit Sub
        End If

        ' ChangFlag keeps whatever the commands set, which the caller reads as the result.
        If SubHelpOnF Then Call CloseHhelp()          'サブフォームヘルプ画面が有れば消す
        Me.Hide()
    End Sub
    '******************************
    '*      ヘルプボタン
    '******************************
    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelp.Click

        Beep()                              'ビープ音発生
        ' SubHelpOnF records that help is open so Cancel, OK and Alt+F4 can close it.
        SubHelpOnF = True
        Call ShowHhelpCT(Me.Handle.ToInt32, SubHelpFile, 1010)
        ' Unless HelpNonFocusF is set, the method waits with DoEvents while HelpFocusOnFlag is
        ' set. Focus then goes back to the entry box or the list, depending on whether text entry
        ' is pending.
        If HelpNonFocusF = False Then
            Do While HelpFocusOnFlag <> False
                Application.DoEvents()         'CPUを開放する        
            Loop
        End If
        If TextWaitFlag <> 0 Then
            Call FocusTextBox()
        Else
            Call FocusListBox()
        End If
    End Sub
    '******************************
    '*      開始テキストボックスGotFcous
    '******************************

    Private Sub txtAcc_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAcc.Enter

        ' Entering the box runs the shared InBox_Enter handling.
        Call InBox_Enter(sender, e)

    End Sub
    '******************************
    '*      テキストボックスキーダウン
    '******************************
    Private Sub txtBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtAcc.KeyDown
        Dim KeyCode As Short = CType(e.KeyCode, Short)
        ' Integer division of KeyData by &H10000 leaves the modifier bits: Shift gives 1, Control
        ' 2 and Alt 4. Shift+A (&H10041) gives 1.
        Dim Shift As Short = CType(e.KeyData \ &H10000, Short)
        Dim KeyType As Short = 2

        '********************************************
        'TextBox個別処理
        Select Case KeyCode
            ' Enter ends GetText's wait with 0 (accept) and Esc with -1 (abandon). Every key is
            ' then also passed to KeySet205 as key type 2.
            Case System.Windows.Forms.Keys.Enter
                TextWaitFlag = 0
                e.Handled = True                        'ビープを止める
            Case System.Windows.Forms.Keys.Escape
                TextWaitFlag = -1
                e.Handled = True                        'ビープを止める
        End Select
        KeySet205(KeyType, KeyCode, Shift)

    End Sub
    '******************************
    '*      テキストボックスキーアップ
    '******************************
    Private Sub txtBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtAcc.KeyPress
        Dim KeyAscii As Short = CType(Asc(e.KeyChar), Short)
        Dim SelectLength As Short = CType(sender.selectionLength(), Short)
        Dim KeyType As Short = 1

        ' KeySet205 receives the character code and the current selection length as key type 1.
        ' Whatever SelectLength holds afterwards is written back to the box.
        KeySet205(KeyType, KeyAscii, SelectLength)
        sender.SelectionLength = SelectLength

    End Sub
    '******************************
    '*      一覧にフォーカス
    '******************************
    Public Sub FocusListBox()
        lstAcc.Focus()
    End Sub
    '******************************
    '*      テキストボックスにフォーカス
    '******************************
    Public Sub FocusTextBox()
        txtAcc.Focus()
    End Sub
    '******************************
    '*      データテキストボックスの表示中ならテキスト入力モードを殺す
    '*          外部変数      Read   tBoxWaitF
    '*                       Write   tBoxWaitF
    '******************************
    Private Sub tBoxCheck()
        ' Only a pending entry is changed, to -1. A flag of 0 stays 0.
        If TextWaitFlag Then TextWaitFlag = -1
    End Sub

End Class
