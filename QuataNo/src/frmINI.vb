' A modal dialog that reports whether the user confirmed it. MxRgst shows it and reads CancelFlag,
' which only the OK path clears, after CheckIniDataAll lets it through. Escape, F1, F12 and
' PageUp/PageDown are routed to the button handlers or to ChangeIniTabPage, and SubHelpOnF records
' whether help was opened from here.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Friend Class frmINI
	Inherits System.Windows.Forms.Form

    Private SubHelpOnF As Boolean = False

    Dim CDLf As Short 

    Dim CancelFlag As Boolean = False
    Public FirstCtrl As Control
    Public NoHelpFlag As Boolean = False

    Friend ChkData() As CheckBox
    Friend lblData() As Label
    Friend txtData() As MaskedTextBox
    Friend cboData() As ComboBox
    Friend cmdData() As Button
    Friend tabIni As TabControl
    Friend tpgIni() As TabPage

    ''' <summary>
    ''' ShowDialog blocks until the form is hidden or closed, and presetting CancelFlag makes every
    ''' exit except OK return -1.
    ''' </summary>
    Public Function MxRgst() As Short
        CancelFlag = True
        ShowDialog()
        If CancelFlag = True Then
            MxRgst = -1
        Else
            MxRgst = 0
        End If
    End Function


    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As EventArgs) Handles cmdOK.Click
        ' A True result keeps the dialog open with CancelFlag still set.
        If CheckIniDataAll() Then Exit Sub
        ' ﾍﾙﾌﾟを閉じる
        CloseHhelp()
        SubHelpOnF = False
        CancelFlag = False
        ' Hiding ends ShowDialog in MxRgst without disposing the form.
        Me.Hide()
    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As EventArgs) Handles cmdCancel.Click
        ' ﾍﾙﾌﾟを閉じる
        CloseHhelp()
        CancelFlag = True
        Me.Close()
    End Sub

	Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        If NoHelpFlag = True Then Exit Sub

		Beep()
        SubHelpOnF = True
        ShowHhelpCT(MyBase.Handle.ToInt32, SubHelpFile, 500)

        ' Pump messages until HelpFocusOnFlag is cleared, which frmINI_Activated does when this
        ' form is activated again.
        If HelpNonFocusF = False Then
			Do While HelpFocusOnFlag = True
				System.Windows.Forms.Application.DoEvents()
			Loop 
		End If 
        If Not IsNothing(FirstCtrl) Then FirstCtrl.Focus()
	End Sub
	
    Private Sub frmINI_Activated(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles Me.Activated
        ' Activation on return from help only clears the flag, so FirstCtrl is not refocused
        ' twice.
        If HelpFocusOnFlag = True Then
            HelpFocusOnFlag = False
        Else
            ' KeyPreview lets frmINI_KeyDown see keys before the focused control.
            KeyPreview = True
            If Not IsNothing(FirstCtrl) Then FirstCtrl.Focus()
        End If
    End Sub

	Private Sub frmINI_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
		Dim KeyCode As Short = e.KeyCode

        ' While help is open, Alt+F4 closes help instead of this form.
        If (e.Alt And KeyCode = System.Windows.Forms.Keys.F4) Then
			If SubHelpOnF = True Then
				e.Handled = True
				CloseHhelp()
				SubHelpOnF = False
			End If
			Exit Sub
		End If

        ' With FkeySelF at 0, F2 through F12 are ignored, so F12 cannot confirm.
        If FkeySelF = 0 Then
            Select Case KeyCode
                Case System.Windows.Forms.Keys.F2 To System.Windows.Forms.Keys.F12
                    Exit Sub
            End Select
        End If

        Select Case KeyCode
            Case System.Windows.Forms.Keys.Escape
                e.Handled = True
                cmdCancel_Click(cmdCancel, New System.EventArgs())
            Case System.Windows.Forms.Keys.F1
                e.Handled = True
                cmdHelp_Click(cmdHelp, New System.EventArgs())
            Case System.Windows.Forms.Keys.F12
                If F12Flag = True Then
                    e.Handled = True
                    cmdOk_Click(cmdOK, New System.EventArgs())
                End If
            Case System.Windows.Forms.Keys.PageUp, System.Windows.Forms.Keys.PageDown
                Dim dir As Short
                ' PageUp gives -1 and PageDown 1, the step passed to ChangeIniTabPage.
                If KeyCode = System.Windows.Forms.Keys.PageUp Then
                    dir = -1
                Else
                    dir = 1
                End If
                ChangeIniTabPage(dir)

        End Select
	End Sub

	Private Sub cmdList_Click(ByVal eventSender As System.Object, ByVal eventArgs As EventArgs) Handles cmdList.Click
	End Sub
	
End Class
