' Holds the program's shared display settings: a font set, a colour set and the key input mode,
' each in a structure, plus module-level flags, styles and window metrics. A structure left at its
' default value has InitializedFlag False and empty members, and only its Initialize fills them
' with the standard values and sets the flag. frmDiary uses this: when its own copy is
' uninitialized it takes Font205Default or Color205Default, and calls Initialize if that default
' is still unset. All colours are stored as OLE integers, so consumers convert them with
' ColorTranslator.FromOle.
Namespace BaseLib205

    ' フォントセット(表示サイズ別)
    Public Structure FontStrct
        ''' <summary>
        ''' False in a new or default structure; Initialize sets it True only after every font has
        ''' been created.
        ''' </summary>
        Public InitializedFlag As Boolean
        Public FontLL As Font
        Public FontL As Font
        Public FontM As Font
        Public FontS As Font
        Public FontSS As Font
        Public FontSSS As Font
        ' プロポーショナル
        Public FontLLp As Font
        Public FontLp As Font
        Public FontMp As Font
        Public FontSp As Font
        Public FontSSp As Font
        Public FontSSSp As Font

        ' 標準サイズ(表示サイズ 0)で初期化
        Public Sub Initialize()
            ' The fixed-pitch and proportional sets use the same six point sizes, so each plain
            ' font has a proportional partner of equal size.
            Dim G As String = "ＭＳ ゴシック"
            Dim P As String = "ＭＳ Ｐゴシック"

            ' The sizes go from 15 points for LL down to 7 for SSS, each step one or more points
            ' smaller.
            FontLL = New Font(G, 15) : FontL = New Font(G, 12) : FontM = New Font(G, 10)
            FontS = New Font(G, 9) : FontSS = New Font(G, 8) : FontSSS = New Font(G, 7)
            FontLLp = New Font(P, 15) : FontLp = New Font(P, 12) : FontMp = New Font(P, 10)
            FontSp = New Font(P, 9) : FontSSp = New Font(P, 8) : FontSSSp = New Font(P, 7)
            InitializedFlag = True
        End Sub
    End Structure

    ' カラーセット(OLE(BGR)値)
    Public Structure ColorStrct
        ''' <summary>
        ''' False until Initialize has run, so a caller can tell an empty colour set from a filled
        ''' one.
        ''' </summary>
        Public InitializedFlag As Boolean
        Public WhiteBack As Integer
        Public LightBack As Integer
        Public DarkBack As Integer
        Public ButtonBack As Integer
        Public ButtonFore As Integer
        Public ButtonMouseOver As Integer
        Public ButtonMouseDown As Integer
        Public ExtrBack As Integer
        Public ExtrFore As Integer
        Public ExtrMsg As Integer
        Public SbrBack As Integer
        Public SbrFore As Integer
        Public HelpBack As Integer
        Public HelpFore As Integer
        Public HelpBtnBack As Integer
        Public HelpBtnFore As Integer
        Public HelpFrame As Integer
        Public TermDayBack As Integer
        Public Msg1 As Integer
        Public Msg2 As Integer
        Public GridFore As Integer
        Public GridBack As Integer
        Public GridHdFore As Integer
        Public GridHdBack As Integer
        Public GridEditBack As Integer
        Public GridSelFore As Integer
        Public GridSelBack As Integer
        Public GridRowHdFore As Integer
        Public GridRowHdBack As Integer

        ' ノーマル(基本色 0)で初期化
        Public Sub Initialize()
            ' OLE values read as &HBBGGRR: for example, ExtrBack &H773300 is blue &H77, green &H33
            ' and red 0.
            WhiteBack = &HFFFFFF : LightBack = &HF8FFFF : DarkBack = &HEEEEE8
            ButtonBack = &HE0D8C8 : ButtonFore = &H333333
            ' These copy fields set on the line above, so the assignment order matters. Moving
            ' them earlier would copy 0.
            ButtonMouseOver = LightBack : ButtonMouseDown = DarkBack
            ExtrBack = &H773300 : ExtrFore = &HFFFFFF : ExtrMsg = &HA0
            SbrBack = &HDDDDDD : SbrFore = 0
            HelpBack = &HF8FFFF : HelpFore = &H806060 : HelpBtnBack = &HCCD8BB
            HelpBtnFore = &H2200 : HelpFrame = &HDDE8DD
            TermDayBack = &H880088
            Msg1 = &H101010 : Msg2 = ButtonFore
            GridFore = 0 : GridBack = WhiteBack
            GridHdFore = ButtonFore : GridHdBack = DarkBack
            GridRowHdFore = GridHdFore : GridRowHdBack = GridHdBack
            GridEditBack = &H88FFFF
            ' Selected grid cells reuse ExtrBack, which must already be set when this line runs.
            GridSelFore = &HFFFFFF : GridSelBack = ExtrBack
            InitializedFlag = True
        End Sub
    End Structure

    ' キー入力モード
    Public Structure KeyStrct
        Public Type As Short        ' 0=Windows, 1=DOSﾀｲﾌﾟ
        Public InsMode As Boolean   ' 挿入モード
        Public WinMoveFlag As Short
    End Structure

    ''' <summary>
    ''' Public module members are reachable unqualified wherever the namespace is imported, so every
    ''' form shares one copy of these settings.
    ''' </summary>
    Public Module Module1
        Public Font205Default As FontStrct
        Public Color205Default As ColorStrct
        Public Key205 As KeyStrct

        Public FkeySelF As Short           ' 1=ボタン選択にFキー使用
        Public OnePtHelpF As Short         ' ワンポイントヘルプ表示
        Public F12Flag As Boolean          ' F12=確定
        Public BtnBackColorFlag As Short   ' 1=モノトーンボタン
        ''' <summary>
        ''' frmDiary sets this to another value while it colours its monotone buttons, then restores
        ''' the saved value.
        ''' </summary>
        Public BtnBorderColOfst As Integer = &H222222 ' 凹凸色オフセット
        Public BtnCursorType As Cursor = Cursors.Hand

        Public ButtonStyle As FlatStyle = FlatStyle.Flat
        Public CheckBoxStyle As FlatStyle = FlatStyle.Flat
        Public ComboBoxStyle As FlatStyle = FlatStyle.Popup
        Public TextBoxStyle As BorderStyle = BorderStyle.FixedSingle

        Public WinTitleHeight As Integer
        Public WinMenuHeight As Integer
        Public WinFrameWidth As Integer
    End Module

End Namespace
