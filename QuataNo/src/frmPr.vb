' Shows a modal print-settings dialog that gathers date fields built at run time, a title, a user
' name, two print-position offsets and an A4 or B5 paper choice. PrSetDataIn is the entry point:
' it calls SetPrTitleDate to build and fill the controls, places the form, and runs ShowDialog. OK
' and Cancel only set CancelF and hide the form. After the dialog returns, PrSetDataIn copies the
' values back into the caller's arrays, or writes nothing on cancel. Fonts and colours come from
' SetFont and SetColor when these are called first, and from the defaults otherwise.
Option Strict Off
Option Explicit On
Imports QuataNo.BaseLib205
Imports System.Drawing.Printing
Friend Class frmPr
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' True while the help window opened by cmdHelp_Click is up, so that Cancel, OK and Alt+F4
    ''' close it first.
    ''' </summary>
    Private SubHelpOnF As Boolean = False

    ''' <summary>
    ''' These two arrays always have the same length, one label per date box. They are rebuilt on
    ''' each PrSetDataIn call and are Nothing when no date boxes are asked for.
    ''' </summary>
    Friend lblDATA() As System.Windows.Forms.Label
    Friend txtDATA() As System.Windows.Forms.TextBox
    Private DinQ As Integer
    Private Const MaxDinQ = 3
    Private Const MaxDinQ2 = 2
    ''' <summary>
    ''' Stays True unless OK is pressed; PrSetDataIn reads it after ShowDialog to choose between
    ''' returning 0 and -1.
    ''' </summary>
    Private CancelF As Boolean
    ''' <summary>
    ''' Chooses the focus target for FocusSetSub; it is set from FsetNm and reset to 0 after help
    ''' closes.
    ''' </summary>
    Private FocusNm As Short = 0

    ''' <summary>
    ''' An uninitialized font or colour set is replaced by the default in SetCtrlFont and
    ''' SetCtrlColor.
    ''' </summary>
    Private Font205 As FontStrct
    Private Color205 As ColorStrct
    Public Sub SetFont(ByVal FT As FontStrct)
        Font205 = FT
    End Sub

    Public Sub SetColor(ByVal CS As ColorStrct)
        Color205 = CS
    End Sub
    ''' <summary>
    ''' Cases 1 and 2 need the date boxes to exist; case 0 falls back to the title box when there
    ''' are none.
    ''' </summary>
    Private Sub FocusSetSub(ByVal Nm As Short)
        Select Case Nm
            Case 0
                If IsNothing(txtDATA) Then
                    txtTitle.Focus()
                Else
                    txtDATA(0).Focus()
                End If
            Case 1
                txtDATA(0).Focus()
            Case 2
                ' This local count hides the DinQ field. With 5 boxes, (5 + 1) \ 2 = 3, so focus
                ' goes to txtDATA(3), the fourth box.
                Dim DinQ As Short = txtDATA.GetUpperBound(0) + 1
                txtDATA(((DinQ + 1) \ 2) + 1 - 1).Focus()
            Case 3
                txtTitle.Focus()
            Case 4
                txtUsr.Focus()
        End Select
        If Nm = 0 Then
            If IsNothing(txtDATA) Then
                txtTitle.Focus()
            Else
                txtDATA(0).Focus()
            End If
        End If
    End Sub

    Private Sub frmPr_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        If HelpFocusOnFlag = True Then
            HelpFocusOnFlag = False
            Exit Sub    'ヘルプ画面表示のためフォーカスのセットはしない
        End If

        ' KeyPreview lets the form's KeyDown see keys before the focused box does, which the F1,
        ' F11, F12 and Esc shortcuts depend on.
        Me.KeyPreview = True
        FocusSetSub(FocusNm)
    End Sub

    Private Sub frmPr_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Select Case e.CloseReason
            Case CloseReason.UserClosing    'コントロールメニュー[閉じる]による終了
                e.Cancel = True     'フォームを閉じない
                ' Mono raises this also when ShowDialog ends after the OK/cancel Hide; only a visible form is the user's close.
                If Me.Visible Then cmdCancel_Click(cmdCancel, New System.EventArgs())  'キャンセルの処理
        End Select
    End Sub

    Private Sub frmPr_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim KeyCode As Int16 = e.KeyCode

        ' Alt+F4 is consumed here only while help is open, and then it closes the help rather than
        ' the form. Otherwise the close request reaches FormClosing, which cancels it.
        If e.Alt = True And KeyCode = &H73 Then 'Alt+F4
            If SubHelpOnF = True Then
                e.Handled = True
                CloseHhelp()
                SubHelpOnF = False
                Exit Sub
            End If
        Else
            ' When IT.FkeySelF is 0, F2 to F12 are ignored, so F11 and F12 do nothing; Esc and F1
            ' still work.
            If IT.FkeySelF = 0 Then
                Select Case KeyCode
                    Case System.Windows.Forms.Keys.F2 To System.Windows.Forms.Keys.F12
                        Exit Sub
                End Select
            End If

            Select Case KeyCode
                Case &H1B   'KeyCode = System.Windows.Forms.Keys.Escape
                    e.Handled = True
                    cmdCancel_Click(cmdCancel, New System.EventArgs())
                Case &H70   'KeyCode = System.Windows.Forms.Keys.F1
                    e.Handled = True
                    cmdHelp_Click(cmdHelp, New System.EventArgs())
                Case &H7A   'KeyCode = System.Windows.Forms.Keys.F11
                    e.Handled = True
                    cmdPrinter_Click(cmdPrinter, New System.EventArgs())
                Case &H7B   'KeyCode = System.Windows.Forms.Keys.F12
                    e.Handled = True
                    cmdOk_Click(cmdOK, New System.EventArgs())
                Case Else
                    Me.Focus()
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Hiding instead of closing ends ShowDialog while keeping the controls readable. PrSetDataIn
    ''' then reads them and closes the form.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        CancelF = True
        If SubHelpOnF = True Then
            CloseHhelp()
        End If
        Me.Hide()
    End Sub

    Private Sub cmdOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        CancelF = False
        If SubHelpOnF = True Then
            CloseHhelp()
        End If
        Me.Hide()
    End Sub

    Private Sub cmdPrinter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrinter.Click
        mdlMain.PrinterSetCDL()

        ' Keeps the paper option in step with the printer's default page: B5 checks the B5 option,
        ' and any other paper kind checks A4.
        If pdcPrinter.DefaultPageSettings.PaperSize.Kind = Drawing.Printing.PaperKind.B5 Then
            optPPsizeB5.Checked = True
        Else
            optPPsizeA4.Checked = True
        End If
        Me.Focus()
    End Sub

    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        Beep()
        SubHelpOnF = True
        ' Unless HelpNonFocusF is set, the loop below pumps messages until HelpFocusOnFlag is
        ' cleared, and focus then returns to the first field.
        ShowHhelpCT(Me.Handle.ToInt32, SubHelpFile, 600)

        If HelpNonFocusF = False Then
            While HelpFocusOnFlag = True
                System.Windows.Forms.Application.DoEvents()
            End While
        End If

        FocusNm = 0
        FocusSetSub(FocusNm)
    End Sub

    Public Function PrSetDataIn(ByVal DinQ As Short, ByVal Dnam() As String, ByRef dt() As String, _
    ByVal DinQ2 As Short, ByVal Dnam2() As String, ByRef dt2() As String, ByRef OptNm As Short, _
    ByVal msg As String, ByVal ttl As String, ByVal x As Short, ByVal y As Short, ByVal ColQ As Short, Optional ByVal FsetNm As Short = 0) As Short
        ' These statics keep the last dialog position across every call; both are 0 before the
        ' first dialog closes.
        Static ol_X As Short
        Static ol_Y As Short

        '   データセット
        SetPrTitleDate(DinQ, Dnam, dt, DinQ2, Dnam2, dt2, OptNm, msg, ttl, ColQ)

        '------- メイン処理 --------
        CancelF = True

        ' If x and y are both 0, the form is centred on frmMain. A positive x places it at (x, y).
        ' Any other pair, such as x = -1, reuses the last position.
        If x = 0 And y = 0 Then
            CenterForm2(Me, frmMain)
        Else
            If x > 0 Then
                Me.Left = x
                Me.Top = y
            Else
                Me.Left = ol_X
                Me.Top = ol_Y
            End If
        End If
        ' Row starts get SelectionStart 3: the first box, and box ColQ when a second row exists.
        If DinQ > 0 Then txtDATA(0).SelectionStart = 3
        If DinQ > ColQ Then txtDATA(ColQ).SelectionStart = 3

        FocusNm = FsetNm
        System.Windows.Forms.Application.DoEvents()     'ボタンDownイベントを処理するため

        Me.ShowDialog()

        ' The position is saved even on cancel, so the next call with a negative x reopens the
        ' dialog where it was left.
        ol_X = Me.Left
        ol_Y = Me.Top

        ' On cancel, dt, dt2 and OptNm stay exactly as the caller passed them.
        If CancelF = True Then
            Me.Close()
            Return -1
        End If


        ' dt must hold at least DinQ items, and dt2 at least 4.
        Dim i As Short
        For i = 1 To DinQ
            dt(i - 1) = txtDATA(i - 1).Text
        Next

        dt2(0) = txtTitle.Text
        dt2(1) = txtUsr.Text

        dt2(2) = txtPosLeft.Text    '印字位置
        dt2(3) = txtPosTop.Text

        ' This mirrors SetPrTitleDate, where OptNm 1 selects B5 and any other value selects A4.
        If optPPsizeB5.Checked = True Then
            OptNm = 1
        Else
            OptNm = 0
        End If

        Me.Close()
        Return 0
    End Function

    Private Sub SetToolTip(ByVal ct As System.Windows.Forms.Control, ByVal msg As String)
        ToolTip1.SetToolTip(ct, msg)
    End Sub

    Private Sub SetCtrlFont()
        ' If the stored font set is uninitialized, the default set is tried, and it is initialized
        ' if it is still unset.
        If Font205.InitializedFlag = False Then Font205 = Font205Default
        If Font205.InitializedFlag = False Then Font205.Initialize()

        Me.Font = Font205.FontM
        lblMsg.Font = Font205.FontSp
        cmdCancel.Font = Font205.FontSS
        cmdPrinter.Font = Font205.FontSS
        cmdOK.Font = Font205.FontSS
        cmdHelp.Font = Font205.FontSS

        Dim FontL As System.Drawing.Font
        FontL = Font205.FontS
        lblTitle.Font = FontL
        lblUsr.Font = FontL
        lblPPsize.Font = FontL
        lblPos.Font = FontL
        Label1.Font = FontL
        Label2.Font = FontL
        Label3.Font = FontL
        Label4.Font = FontL

        FontL = Font205.FontM
        txtTitle.Font = FontL
        txtUsr.Font = FontL
        txtPosLeft.Font = FontL
        txtPosTop.Font = FontL
    End Sub

    Private Sub SetCtrlColor(ByVal DinQ As Short)
        Dim i As Short
        Dim LightBack As Integer
        Dim BtnShadeCol As Integer


        If Color205.InitializedFlag = False Then Color205 = Color205Default
        If Color205.InitializedFlag = False Then Color205.Initialize()

        LightBack = Color205.LightBack
        SetColorFromOle(Me, -2, LightBack)
        SetColorFromOle(optPPsizeA4, -2, LightBack)
        SetColorFromOle(optPPsizeB5, -2, LightBack)

        LightBack = Color205.LightBack

        ' This needs the date controls built first, which is why SetPrTitleDate calls this method
        ' last.
        For i = 1 To DinQ
            SetColorFromOle(lblDATA(i - 1), Color205.Msg2, LightBack)
            SetColorFromOle(txtDATA(i - 1), Color205.Msg1, -2)
        Next i

        If BtnBackColorFlag = 1 Then
            ' BtnBorderColOfst is overwritten only while the four buttons are coloured, and its
            ' earlier value is then restored.
            BtnShadeCol = BtnBorderColOfst
            BtnBorderColOfst = 5263440
            SetBtnTPColor(cmdHelp, Color205, -2, -2, 1)
            SetBtnTPColor(cmdPrinter, Color205, -2, -2, 1)
            SetBtnTPColor(cmdOK, Color205, -2, -2, 1)
            SetBtnTPColor(cmdCancel, Color205, -2, -2, 1)
            BtnBorderColOfst = BtnShadeCol
        Else
            SetColorFromOle(cmdHelp, Color205.HelpBtnFore, Color205.HelpBtnBack)
            SetColorFromOle(cmdPrinter, Color205.ButtonFore, Color205.ButtonBack)
            SetColorFromOle(cmdOK, Color205.ButtonFore, Color205.ButtonBack)
            SetColorFromOle(cmdCancel, Color205.ButtonFore, Color205.ButtonBack)
        End If

        SetColorFromOle(lblMsg, Color205.Msg1, -2)
    End Sub


    ''' <summary>
    ''' Builds DinQ date boxes (ColQ to a row, each followed by its label Dnam(i)) above the settings
    ''' frame, none when DinQ = 0, and fills the title, user, paper and offset controls from
    ''' Dnam2, dt2 and OptNm.
    ''' </summary>
    Private Sub SetPrTitleDate(ByVal DinQ As Short, ByVal Dnam() As String, ByRef dt() As String, ByVal DinQ2 As Short, ByVal Dnam2() As String, ByRef dt2() As String, ByRef OptNm As Short, ByVal msg As String, ByVal ttl As String, ByVal ColQ As Short)
        Dim i As Short
        Dim x, y, w, h As Integer

        Me.Text = ttl
        lblMsg.Text = msg
        SetCtrlFont()

        ' 前回の日付入力欄を消す
        If Not IsNothing(txtDATA) Then
            ' The previous call's date controls are removed and disposed, so repeated dialogs do
            ' not pile up controls on the form.
            For i = 1 To txtDATA.Length
                Me.Controls.Remove(txtDATA(i - 1)) : txtDATA(i - 1).Dispose()
                Me.Controls.Remove(lblDATA(i - 1)) : lblDATA(i - 1).Dispose()
            Next i
        End If
        txtDATA = Nothing : lblDATA = Nothing
        Me.DinQ = DinQ

        ' 日付入力欄  [yyyy]年[mm]月[dd]日　から
        y = lblMsg.Top + lblMsg.Height + 12
        ' With 6 boxes and ColQ 3, boxes 1 and 4 start rows at fraSet.Left + 20, and the second
        ' row sits one box height plus 8 lower.
        If DinQ > 0 Then
            ReDim txtDATA(DinQ - 1), lblDATA(DinQ - 1)
            ' A ColQ below 1 puts every date box on a single row.
            If ColQ < 1 Then ColQ = DinQ
            ' w is the width of one "0" in the form font and sizes each box.
            GetStringSize(Me, "0", Me.Font.Name, Me.Font.Size, h, w)
            For i = 1 To DinQ
                If (i - 1) Mod ColQ = 0 Then
                    If i > 1 Then y = y + txtDATA(0).Height + 8
                    x = fraSet.Left + 20
                End If
                txtDATA(i - 1) = New System.Windows.Forms.TextBox
                With txtDATA(i - 1)
                    .Text = dt(i - 1)
                    ' MaxLength is the initial text length, but at least 2. A 4-character value
                    ' gives MaxLength 4 and a width of 5w + 8.
                    .MaxLength = IsMax(Len(dt(i - 1)), 2)
                    .Width = (.MaxLength + 1) * w + 8
                    .TextAlign = HorizontalAlignment.Right
                    .Location = New Point(x, y)
                    ' Date boxes take tab stops 0 to DinQ-1, and the settings frame follows them
                    ' with TabIndex DinQ.
                    .TabIndex = i - 1
                    x = .Right + 2
                End With
                lblDATA(i - 1) = New System.Windows.Forms.Label
                With lblDATA(i - 1)
                    .AutoSize = True
                    .Text = Dnam(i - 1)
                    .Location = New Point(x, y + 4)
                    x = x + .PreferredWidth + 6
                End With
                Me.Controls.Add(txtDATA(i - 1))
                Me.Controls.Add(lblDATA(i - 1))
                SetToolTip(txtDATA(i - 1), "印刷する期間の日付")
            Next i
            ' y moves below the last row with a gap of 12, and the settings frame is placed there.
            y = y + txtDATA(0).Height + 12
        End If

        ' 設定
        fraSet.Top = y
        fraSet.TabIndex = DinQ
        lblTitle.Text = Dnam2(0) : lblUsr.Text = Dnam2(1)
        txtTitle.Text = dt2(0) : txtUsr.Text = dt2(1)
        txtPosLeft.Text = dt2(2) : txtPosTop.Text = dt2(3)
        If OptNm = 1 Then
            optPPsizeB5.Checked = True
        Else
            optPPsizeA4.Checked = True
        End If
        SetToolTip(txtTitle, "印刷する表題")
        SetToolTip(txtUsr, "印刷するユーザ名")
        SetToolTip(txtPosLeft, "印字を始める位置を左から桁数で補正します(0～30)")
        SetToolTip(txtPosTop, "印字を始める位置を上から行数で補正します(0～30)")
        SetToolTip(cmdPrinter, "プリンタの設定 [F11]")
        SetToolTip(cmdOK, "印刷を開始します [F12]")
        SetToolTip(cmdCancel, "印刷を中止します [Esc]")
        SetToolTip(cmdHelp, "説明 [F1]")

        ' ボタンとフォームの大きさ
        y = fraSet.Bottom + 9
        cmdHelp.Top = y : cmdPrinter.Top = y : cmdOK.Top = y : cmdCancel.Top = y
        ' The width fits the wider of the frame and the message plus 28, and the height ends 16
        ' below the buttons.
        Me.ClientSize = New Size(IsMax(fraSet.Right + 28, lblMsg.Right + 28), cmdOK.Bottom + 16)

        SetCtrlColor(DinQ)
    End Sub
End Class
