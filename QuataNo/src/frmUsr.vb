' Shows a modal notice and returns the user's choice: 1 to start as a trial, -1 to stop.
' UserCheckPrcs sets the result to -1, sets the fonts, and measures one character to size every
' margin. It lays out the icon, the message and three buttons, colours them, then blocks in
' ShowDialog. The click handlers set UsrRtn before they hide or close the form, so the value
' returned is the last choice made. The help button opens a help window and waits on a flag that
' the Activated handler clears.
Option Strict Off
Option Explicit On
''' <summary>
''' Start-up notice (InitialPrcs) that this copy is not registered. The user starts the program as
''' a trial, where entries are limited to days 1 to 20 (mdlIndt.Check1), or stops it. There is no
''' key scheme, so the product mode (0) is never returned.
''' </summary>
Friend Class frmUsr
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Set to -1 before the form is shown, changed only by the Trial and Cancel handlers, and read
    ''' once ShowDialog returns.
    ''' </summary>
    Dim UsrRtn As Short                     '-1:中止  1:試用
    ''' <summary>
    ''' Set when help is opened and never cleared here, so after help has been shown once, Trial and
    ''' Cancel both call CloseHhelp.
    ''' </summary>
    Dim SubHelpOnF As Boolean = False       'True ならSubヘルプ画面表示中を示す.

    '****************************************************************
    '*      ユーザ登録チェック
    '*  戻り:  -1 = 中止(プログラム終了)   1 = 試用版として起動
    '*  LateDays : ユーザに使用してもらう期間 (UsrLateDays)  使用日数を記録するものが無いので使わない
    '****************************************************************
    Public Function UserCheckPrcs(ByVal LateDays As Short) As Short
        Dim BtnImage As System.Drawing.Image
        Dim StrH, StrW As Integer
        Dim SpaceW As Integer = 1
        Dim BtnWidth As Integer = BsBtnWidth
        Dim Top, GrpW As Integer

        ' Any other way out, such as the title-bar close or Esc through CancelButton, leaves -1,
        ' so the program stops.
        UsrRtn = -1                 ' 閉じるボタン・Esc は中止
        SetCtrlFont()
        ' StrH and StrW are the height and width of "A" in the form font; every margin and gap
        ' below is a multiple of them.
        GetStringSize(Me, "A", Me.Font.Name, Me.Font.Size, StrH, StrW, System.Drawing.FontStyle.Regular)

        lblMsg.Text = "このプログラムは登録されていません。" & vbCrLf & vbCrLf & _
            "試用版として起動すると、入出金データは各月の" & Format(CShort(20), "") & "日までしか入力できません。" & vbCrLf & _
            "［試用］で試用版として起動し、［中止］でプログラムを終了します。"

        If Not IsNothing(MainIconImage) Then
            picIcon.Image = MainIconImage
        End If
        With picIcon
            .Left = StrW * 2
            .Top = StrH
        End With
        With lblMsg
            .Left = picIcon.Right + StrW * 2
            .Top = picIcon.Top
        End With

        '****ボタン  試用 / 説明 / 中止
        If FkeySelF = 0 Then
            BtnImage = My.Resources.Play2
        Else
            BtnImage = My.Resources.Enter
        End If
        Call SetWtopButton(cmdTrial, BtnImage, "試用", FkeySelF, 0, 1)
        Call SetDefaultButton(cmdTrial, 2, -2, -2)
        If FkeySelF = 0 Then
            BtnImage = My.Resources.Help
        Else
            BtnImage = My.Resources.F1
        End If
        Call SetWtopButton(cmdHelp, BtnImage, "説明", FkeySelF, 0, 1)
        If FkeySelF = 0 Then
            BtnImage = My.Resources.Close2
        Else
            BtnImage = My.Resources.ESC
        End If
        Call SetWtopButton(cmdCancel, BtnImage, "中止", FkeySelF, 0, 1)

        ' The three buttons are centred as one group below the message.
        Top = IsMax(lblMsg.Bottom, picIcon.Bottom) + StrH * 2
        ' The group is three buttons and two gaps of SpaceW; for example, BtnWidth 80 gives 80*3 +
        ' 1*2 = 242.
        GrpW = BtnWidth * 3 + SpaceW * 2
        Me.ClientSize = New System.Drawing.Size(IsMax(lblMsg.Right, GrpW + StrW * 4) + StrW * 2, Top + BsBtnHeight + StrH)
        With cmdTrial
            .Width = BtnWidth : .Height = BsBtnHeight
            ' Half the spare width goes on the left; for example, a client width of 300 with GrpW
            ' 242 gives Left = 29.
            .Left = (Me.ClientSize.Width - GrpW) \ 2
            .Top = Top
        End With
        With cmdHelp
            .Width = BtnWidth : .Height = BsBtnHeight
            .Left = cmdTrial.Right + SpaceW
            .Top = Top
        End With
        With cmdCancel
            .Width = BtnWidth : .Height = BsBtnHeight
            .Left = cmdHelp.Right + SpaceW
            .Top = Top
        End With
        Me.AcceptButton = cmdTrial
        Me.CancelButton = cmdCancel

        SetCtrlColor()
        Me.Text = ProgramName & Version
        Me.Icon = MainIcon
        CenterForm(Me)
        ' Trial only hides the form, which ends the modal loop without closing it, so Close
        ' follows and DoEvents lets the pending messages run before the result is returned.
        Me.ShowDialog()
        Me.Close()
        System.Windows.Forms.Application.DoEvents()
        Return UsrRtn
    End Function

    '======フォントの設定
    Private Sub SetCtrlFont()
        If Font205Default.InitializedFlag = False Then
            Font205Default.Initialize()
        End If
        Me.Font = Font205Default.FontM
        lblMsg.Font = Font205Default.FontMp
        cmdTrial.Font = Font205Default.FontS
        cmdHelp.Font = Font205Default.FontS
        cmdCancel.Font = Font205Default.FontS
    End Sub

    Private Sub SetCtrlColor()
        If Color205Default.InitializedFlag = False Then
            Color205Default.Initialize()
        End If
        SetColorFromOle(Me, -2, Color205Default.LightBack)
        SetColorFromOle(lblMsg, Color205Default.Msg1, -2)
        If BtnBackColorFlag = 1 Then
            Dim DarkColOfst As Integer = BtnBorderColOfst
            ' The shared offset is changed only for these buttons and restored straight after.
            BtnBorderColOfst = &H505050
            SetBtnTPColor(cmdTrial, Color205Default, -2, -2, 1)
            SetBtnTPColor(cmdHelp, Color205Default, -2, -2, 1)
            SetBtnTPColor(cmdCancel, Color205Default, -2, -2, 1)
            BtnBorderColOfst = DarkColOfst
        Else
            SetColorFromOle(cmdTrial, Color205Default.ButtonFore, Color205Default.ButtonBack)
            SetColorFromOle(cmdHelp, Color205Default.ButtonFore, Color205Default.ButtonBack)
            SetColorFromOle(cmdCancel, Color205Default.ButtonFore, Color205Default.ButtonBack)
        End If
    End Sub

    Private Sub cmdTrial_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdTrial.Click
        ' Closes the help window, if it was opened, before the dialog goes away.
        If SubHelpOnF Then CloseHhelp()
        UsrRtn = 1                  '試用版として起動
        Me.Hide()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        If SubHelpOnF Then CloseHhelp()
        UsrRtn = -1                 '中止
        Me.Close()
    End Sub

    Private Sub cmdHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        Beep()
        SubHelpOnF = True
        ' The form's handle is passed as a 32-bit integer together with the help file and topic
        ' ID.
        Call ShowHhelpCT(Me.Handle.ToInt32, SubHelpFile, HelpID_USR)
        ' When HelpNonFocusF is set there is no wait, and focus goes straight back to Trial.
        If Not HelpNonFocusF Then
            ' Pumps messages until frmUsr_Activated clears the flag on return from the help window.
            Do While HelpFocusOnFlag
                System.Windows.Forms.Application.DoEvents()
            Loop
        End If
        cmdTrial.Focus()
    End Sub

    Private Sub frmUsr_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' Back from the help window only the flag is cleared, which ends the wait in cmdHelp_Click.
        If HelpFocusOnFlag Then
            HelpFocusOnFlag = False
            Exit Sub
        End If
        ' KeyPreview lets the form's KeyDown see F1 and Alt+F4 before the focused button does.
        Me.KeyPreview = True
        cmdTrial.Focus()
    End Sub

    Private Sub frmUsr_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' While help is showing, Alt+F4 goes to CloseHhelp and the handler returns without
        ' checking for F1.
        If e.Alt And e.KeyCode = Keys.F4 AndAlso SubHelpOnF Then
            e.Handled = True
            Call CloseHhelp()
            Exit Sub
        End If
        If e.KeyCode = Keys.F1 Then
            e.Handled = True
            ' F1 takes the same path as clicking 説明, including the wait for the help window.
            cmdHelp.PerformClick()
        End If
    End Sub
End Class
