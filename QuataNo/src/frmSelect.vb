' Shows a modal pick list. A caller passes a title, an array of item names and a starting item to
' one of the SubMenu functions. The function lays out the grid and buttons through SelInit, then
' blocks in ShowDialog. OK, Return or a click on the grid hides the form with SelCancelF left
' False, while Cancel, Esc or the close box leave it True. The function then returns -1 for a
' cancel, or the value Dgrid.GetDataY gives for the current row. Fonts and colours come from
' SetFont and SetColor when called first, otherwise from shared defaults; a nonzero help ID adds a
' help button and F1 support.
Option Strict Off
Option Explicit On
Friend Class frmSelect
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Set True before every ShowDialog, so any close other than cmdOk_Click (Cancel, Esc, the
    ''' window close box) counts as a cancel.
    ''' </summary>
    Dim SelCancelF As Boolean '取消時=True
    ''' <summary>
    ''' Set on each call by the SubMenu functions; zero hides the help button and disables F1 and
    ''' the Alt+F4 help handling.
    ''' </summary>
    Dim HelpIdNm As Short '0=該当なし、1以上=Help ID
    ''' <summary>
    ''' Becomes True once help is opened, so OK, Cancel and Alt+F4 close the help window first.
    ''' </summary>
    Dim SubHelpOnF As Boolean = False 'サブヘルプ
    ''' <summary>
    ''' SubMenuH fills this with SubHelpFile only while it is still empty, so a caller may set its
    ''' own file beforehand.
    ''' </summary>
    Public HelpFileName As String = ""    'サブHelpファイル名
    Public SelMenuMsg As String = ""  '設定時は、作業指示に替えてこのメッセージを表示
    Public CancelBtnText As String = "" '中止ボタンのテキストを設定する

    ''' <summary>
    ''' These stay uninitialised unless SetFont or SetColor is called; SetCtrlFont and SetCtrlColor
    ''' then fall back to shared defaults.
    ''' </summary>
    Dim Font205 As FontStrct            'Font情報
    Dim Color205 As ColorStrct          '表示色設定

    '返値
    '   0..       選択ナンバー（１〜の通常値）
    '  <0(-1)     取消(Esc,Windows)


    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        If SubHelpOnF Then CloseHhelp()
        SelCancelF = True
        Me.Close()
    End Sub

    Private Sub cmdHelp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdHelp.Click
        Beep()
        ' Help is marked open before it is shown, tied to this form's window handle with the
        ' current file name and ID.
        SubHelpOnF = True
        ShowHhelpCT((Me.Handle.ToInt32), HelpFileName, HelpIdNm)
        ' Unless help is set not to take focus, messages are pumped until HelpFocusOnFlag is
        ' cleared elsewhere; focus then returns to the grid.
        If HelpNonFocusF = False Then
            Do While HelpFocusOnFlag
                System.Windows.Forms.Application.DoEvents()
            Loop
        End If
        Me.Dgrid.Focus()
    End Sub

    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        If SubHelpOnF Then CloseHhelp()
        SelCancelF = False
        ' Hides rather than closes, so SelCancelF stays False and the calling SubMenu function can
        ' still read the grid's current row after ShowDialog returns.
        Me.Hide()
    End Sub

    Private Sub frmSelect_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        ' KeyPreview lets frmSelect_KeyDown see Return, F1 and Alt+F4 before the grid handles
        ' them.
        Me.KeyPreview = True
        Me.Dgrid.Focus()
    End Sub

    Private Sub frmSelect_KeyDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        Select Case KeyCode
            Case System.Windows.Forms.Keys.Return
                ' Marked handled so the grid does not also act on Return; the choice is accepted
                ' through the OK button.
                eventArgs.Handled = True
                cmdOK.PerformClick()
                Exit Sub
            Case Else
        End Select
        ' The remaining keys concern help only, so a menu without a help ID ignores them.
        If HelpIdNm = 0 Then Exit Sub
        ' KeyCode 115 is F4: while help is open, Alt+F4 closes just the help and the menu stays
        ' up; otherwise the key passes on.
        If (eventArgs.Alt) And (KeyCode = 115) Then
            If SubHelpOnF Then
                eventArgs.Handled = True
                CloseHhelp()
                SubHelpOnF = False
                Exit Sub
            End If
        End If
        '
        Select Case KeyCode
            Case System.Windows.Forms.Keys.F1
                eventArgs.Handled = True
                cmdHelp_Click(cmdHelp, New System.EventArgs())
            Case Else
        End Select

    End Sub
    '***********************************************************
    '   選択メニューパッドを表示する
    '***********************************************************
    '---Appication---Initial Form
    Public Sub SetFont(ByVal FT As FontStrct)
        Font205 = FT
    End Sub
    Public Sub SetColor(ByVal CS As ColorStrct)
        Color205 = CS
    End Sub
    ''' <summary>
    ''' Plain menu with no help button, centred on frmMain; Align sets the item alignment.
    ''' </summary>
    Public Function SubMenu(ByRef ttl As String, ByRef LstNm As Short, ByRef SelQ As Short, ByRef Sel() As String, Optional ByVal Align As DataGridViewContentAlignment = DataGridViewContentAlignment.MiddleCenter) As Short
        'LstNm(Select No.)
        HelpIdNm = 0
        SelInit(ttl, LstNm, SelQ, Sel, Align)
        ' Reset after SelInit so that an OK from an earlier call cannot carry into this one.
        SelCancelF = True
        CenterForm2(Me, frmMain)
        Beep()
        Me.ShowDialog()
        Beep()
        If SelCancelF Then
            SubMenu = -1
            GoTo Eof
        End If
        ' Row indexes are zero-based: starting with LstNm 3 and pressing OK at once reads row 2.
        SubMenu = CShort(Dgrid.GetDataY(Dgrid.CurrentCell.RowIndex))
Eof:
        Me.Close()
        System.Windows.Forms.Application.DoEvents()
    End Function
    ''' <summary>
    ''' Same flow as SubMenu, with the help button enabled for help ID Hid; items always use the
    ''' default centred alignment.
    ''' </summary>
    Public Function SubMenuH(ByRef ttl As String, ByRef LstNm As Short, ByRef SelQ As Short, ByRef Sel() As String, ByRef Hid As Short) As Short
        HelpIdNm = Hid
        If HelpFileName = "" Then HelpFileName = SubHelpFile
        SelInit(ttl, LstNm, SelQ, Sel)
        SelCancelF = True
        CenterForm2(Me, frmMain)
        Beep()
        Me.ShowDialog()
        Beep()
        If SelCancelF Then
            SubMenuH = -1
            GoTo Eof
        End If
        SubMenuH = CShort(Dgrid.GetDataY(Dgrid.CurrentCell.RowIndex))
Eof:
        Me.Close()
        System.Windows.Forms.Application.DoEvents()
    End Function
    ''' <summary>
    ''' Same flow as SubMenu, but the form's top-left corner is placed at x, y instead of being
    ''' centred on frmMain.
    ''' </summary>
    Public Function SubMenuPos(ByRef ttl As String, ByRef LstNm As Short, ByRef SelQ As Short, _
                               ByRef Sel() As String, ByRef x As Integer, ByRef y As Integer) As Short
        'LstNm(Select No.)
        HelpIdNm = 0
        SelInit(ttl, LstNm, SelQ, Sel)
        SelCancelF = True
        Me.Top = y
        Me.Left = x
        Beep()
        Me.ShowDialog()
        Beep()
        If SelCancelF Then
            SubMenuPos = -1
            GoTo Eof
        End If
        SubMenuPos = CShort(Dgrid.GetDataY(Dgrid.CurrentCell.RowIndex))
Eof:
        Me.Close()
        System.Windows.Forms.Application.DoEvents()
    End Function
    '*********************************************************************
    '   選択 SubのInitial
    ' Input:    ttl     :  タイトル
    '           LstNm(in,out): 最後に選択された番号
    '           SelQ    :  選択項目数
    '           Sel()   :  番号に対応する選択項目の名前
    ' Output:   LstNm   :   最後の選択番号
    '*********************************************************************
    Private Sub SelInit(ByRef ttl As String, ByRef LstNm As Object, ByRef SelQ As Short, ByRef Sel() As String, Optional ByVal Align As DataGridViewContentAlignment = DataGridViewContentAlignment.MiddleCenter)
        ' Sizes everything from measured text. The grid width comes from the widest item, the form
        ' width from the widest of labels, grid and button row, and the form height from the
        ' button row.
        Dim i As Short
        Dim CmdWidth As Integer = BsBtnHeight
        Dim btnI As System.Drawing.Image
        Dim BtnVl As String
        Dim SpaceW As Integer
        Dim Top, ChkWdt1, ChkWdt, VMrgn As Integer
        Dim BtnWidth As Integer = BsBtnWidth

        SetCtrlFont()
        Dim FrameB, StrH, StrW As Integer
        ' The height and width of one "A" serve as the unit for the margins and gaps below.
        GetStringSize(Me, "A", Me.Font.Name, Me.Font.Size, StrH, StrW, System.Drawing.FontStyle.Regular)
        If SelMenuMsg = "" Then
            lblMsgHelp.Text = "クリックするか、↓↑で選択して[実行]"
        Else
            lblMsgHelp.Text = SelMenuMsg
        End If
        ChkWdt = lblMsg.Width
        If lblMsgHelp.Width > ChkWdt Then ChkWdt = lblMsgHelp.Width
        lblMsgHelp.Top = 13
        lblMsg.Visible = False 'Label for Classition
        '****メニュー選択の選択項目表示の作成
        Dgrid.InitialSet(1, SelQ, 0, True)
        Dgrid.ColumnHeadersVisible = False

        ' The small font is set before measuring, so the item widths match what the grid draws.
        Dgrid.FontSet(Font205.FontS, Nothing, Nothing)
        Dim wd(Dgrid.ColumnCount - 1) As Integer
        Dim Hd(Dgrid.ColumnCount - 1) As String
        Dim Aln(Dgrid.ColumnCount - 1) As DataGridViewContentAlignment
        Dim StrH2, StrW2, MaxWd As Integer
        MaxWd = 0
        For i = 1 To SelQ
            ' MaxWd keeps the widest item text.
            GetStringSize(Dgrid, Sel(i - 1), Dgrid.Font.Name, Dgrid.Font.Size, StrH2, StrW2, System.Drawing.FontStyle.Regular)
            If StrW2 > MaxWd Then
                MaxWd = StrW2
            End If
        Next
        ' For example, a widest item of 120 and StrW 8 give a column width of
        ' GetOffsetCellWidth(120) plus 40.
        wd(0) = Dgrid.GetOffsetCellWidth(MaxWd) + StrW * 5
        Aln(0) = Align
        ' Each row is 1.5 character heights tall; StrH 12 gives 18.
        Dgrid.SizeSet(wd, CInt(StrH * 1.5), SelQ, -1, -1, -1)
        ' Column headers are hidden, so their height is taken off the grid.
        Dgrid.Height = Dgrid.Height - Dgrid.ColumnHeadersHeight + 1 '1はガイドライン
        Dgrid.AlignSet(Aln, DataGridViewContentAlignment.NotSet)
        ' The grid sits below the help label with a gap of half a row.
        Dgrid.Top = CInt(lblMsgHelp.Top + lblMsgHelp.Height + (Dgrid.Rows(0).Height / 2))
        If Dgrid.Width > ChkWdt Then ChkWdt = Dgrid.Width
        Dgrid.SetData(Nothing, Sel)
        ' Out-of-range start items are clamped: with SelQ 5, a LstNm of 0 selects row 0 and a
        ' LstNm of 9 selects row 4.
        If LstNm < 1 Then LstNm = 1
        If LstNm > SelQ Then LstNm = SelQ
        Dgrid.CurrentCell = Dgrid.Item(0, CInt(LstNm - 1))
        ' Esc triggers cmdCancel and Enter triggers cmdOK through the form's standard button
        ' mapping.
        Me.CancelButton = CType(cmdCancel, System.Windows.Forms.IButtonControl)
        Me.AcceptButton = CType(cmdOK, System.Windows.Forms.IButtonControl)
        '****ボタンの横幅を求める。
        If HelpIdNm <> 0 Then
            ' With help, three buttons sit 1 apart; without, two sit 3 apart. A BtnWidth of 80
            ' gives a row of 242 or 163.
            SpaceW = 1
            ChkWdt1 = BtnWidth * 3 + SpaceW * 2
        Else
            SpaceW = 3
            ChkWdt1 = BtnWidth * 2 + SpaceW
        End If
        ' ChkWdt is now the widest of both labels, the grid and the button row.
        If ChkWdt1 > ChkWdt Then ChkWdt = ChkWdt1
        VMrgn = StrW * 2 '実行OKボタンの上下のマージン

        ' The form width is the content width plus two-character margins each side plus both
        ' window frames.
        Me.Width = ChkWdt + VMrgn * 2 + WinFrameWidth * 2
        CenteringCtrl(lblMsg, 0)
        CenteringCtrl(lblMsgHelp, 0)
        CenteringCtrl(Dgrid, 0)
        '****ボタンの位置を決める。
        Top = Dgrid.Top + Dgrid.Height + StrH
        ' cmdOK is placed using the whole button-row width ChkWdt1; the other buttons follow to
        ' its right from its Left, one character height below the grid.
        CenteringCtrl(cmdOK, ChkWdt1)
        ' An FkeySelF of 0 picks the plain action icons; any other value picks key-cap images
        ' (Enter, ESC, F1).
        If FkeySelF = 0 Then
            btnI = My.Resources.Play2
        Else
            btnI = My.Resources.Enter
        End If
        BtnVl = "実行"
        Call SetWtopButton(cmdOK, btnI, BtnVl, FkeySelF, 0, 1)
        Call SetDefaultButton(cmdOK, 2, -2, -2)
        cmdOK.Height = CmdWidth
        cmdOK.Width = BtnWidth
        cmdOK.Visible = True
        cmdOK.Top = Top
        If FkeySelF = 0 Then '
            btnI = My.Resources.Close2
        Else
            btnI = My.Resources.ESC
        End If
        BtnVl = "中止"
        Call SetWtopButton(cmdCancel, btnI, BtnVl, FkeySelF, 0, 1)
        cmdCancel.Visible = True
        Call SetDefaultButton(cmdCancel, 2, -2, -2)
        cmdCancel.Height = CmdWidth
        cmdCancel.Width = BtnWidth
        cmdCancel.Top = Top
        ' A caller-supplied CancelBtnText replaces the default caption after the button is set up.
        If CancelBtnText <> "" Then '中止ボタンの文字列が空ホワイトでなければ、書き換え
            cmdCancel.Text = CancelBtnText
        End If
        If HelpIdNm <> 0 Then
            If FkeySelF = 0 Then '0
                btnI = My.Resources.Help
            Else
                btnI = My.Resources.F1
            End If
            BtnVl = "説明"
            Call SetWtopButton(cmdHelp, btnI, BtnVl, FkeySelF, 0, 1)
            cmdHelp.Visible = True
            cmdHelp.Height = CmdWidth
            cmdHelp.Width = BtnWidth
            cmdHelp.Top = Top
            ' With help, the order is OK, Help, Cancel.
            cmdHelp.Left = cmdOK.Left + cmdOK.Width + SpaceW
            cmdCancel.Left = cmdHelp.Left + cmdHelp.Width + SpaceW
        Else
            cmdHelp.Visible = False
            cmdCancel.Left = cmdOK.Left + cmdOK.Width + SpaceW
        End If

        Call SetCtrlColor()
        Me.Text = ttl
        Dim FrameH, FrameW As Integer
        GetWinSize(FrameH, FrameW, FrameB)
        ' The form height runs to the bottom of the buttons, plus one character height and the
        ' title and border sizes from GetWinSize.
        Me.Height = Top + CmdWidth + StrH + FrameH + FrameB * 2
    End Sub
    '======フォントの設定
    Private Sub SetCtrlFont()
        '---FontInitial
        If Font205.InitializedFlag = False Then
            ' A font set from SetFont wins; otherwise the shared default is copied, and it is
            ' initialised if it is still unset.
            Font205 = Font205Default
        End If
        If Font205.InitializedFlag = False Then
            Call Font205.Initialize()
        End If
        Me.Font = Font205.FontM
        lblMsg.Font = Font205.FontMp
        lblMsgHelp.Font = Font205.FontSSp
        cmdCancel.Font = Font205.FontS
        cmdHelp.Font = Font205.FontS
        cmdOK.Font = Font205.FontS
    End Sub
    Private Sub SetCtrlColor()
        ' The same fallback as SetCtrlFont: colours from SetColor, else the shared default, else a
        ' fresh Initialize.
        If Color205.InitializedFlag = False Then
            Color205 = Color205Default
        End If
        If Color205.InitializedFlag = False Then
            Color205.Initialize()
        End If
        SetColorFromOle(Me, -2, Color205.LightBack)
        Dgrid.ColorSet(Color205.GridFore, Color205.GridBack, Color205.GridHdFore, Color205.GridHdBack, _
                       Color205.GridEditBack, _
                       -2, -2, Color205.GridSelFore, Color205.GridSelBack)

        If BtnBackColorFlag = 1 Then
            ' BtnBorderColOfst is shared, so it is changed only while these three buttons are
            ' coloured and then restored.
            Dim DarkColOfst As Integer = BtnBorderColOfst
            BtnBorderColOfst = &H505050
            SetBtnTPColor(cmdOK, Color205, -2, -2, 1)
            SetBtnTPColor(cmdCancel, Color205, -2, -2, 1)
            SetBtnTPColor(cmdHelp, Color205, -2, -2, 1)
            BtnBorderColOfst = DarkColOfst
        Else
            SetColorFromOle(cmdOK, Color205.ButtonFore, Color205.ButtonBack)
            SetColorFromOle(cmdCancel, Color205.ButtonFore, Color205.ButtonBack)
            SetColorFromOle(cmdHelp, Color205.ButtonFore, Color205.ButtonBack)
        End If
        SetColorFromOle(lblMsg, Color205.ButtonFore, -2)
        SetColorFromOle(lblMsgHelp, Color205.ButtonFore, -2)
    End Sub
    Private Sub Dgrid_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Dgrid.Click
        ' A single click on a row accepts it at once, just as OK does.
        cmdOK.PerformClick()
    End Sub
    Private Sub Dgrid_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Dgrid.DoubleClick
    End Sub
End Class
