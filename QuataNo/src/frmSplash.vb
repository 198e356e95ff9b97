' Builds and shows a splash window that displays the program name, version and provider. SplashOn
' fills the labels, applies the shared colour and font defaults, places each control from fixed
' offsets, and then sizes the form to fit them. A nonzero flag shows the form modally with its
' button visible; clicking the button runs cmdOk_Click, which closes the form through SplashOff.
' Otherwise the form is shown modeless with no button, and the caller must call SplashOff to close
' it.
Option Strict Off
Option Explicit On
Friend Class frmSplash
	Inherits System.Windows.Forms.Form
	Sub SplashOn(ByRef SysNam As String, ByRef PrgNam As String, ByRef Ver As String, ByRef Provider As String, ByRef flag As Short)

		Dim BtnImage As System.Drawing.Image
		Dim BtnText As String
		Dim BtnCount As Short
        Dim lblProgramName(1) As Label
        Dim lblVersion(1) As Label
        Dim lblProvider(1) As Label
		Dim idx As Short
		Dim lftmax As Short
		Dim topmax As Short
		Dim BackColor As Integer
		Dim fontL As System.Drawing.Font
		Dim fontSp As System.Drawing.Font
		Dim fontM As System.Drawing.Font
		Dim btnCol As Integer
		
		' Each pair of designer labels is gathered into a two-element array so one index (idx) can
		' select which copy gets filled and shown.
		lblProgramName(0) = _lblProgramName_0
		lblProgramName(1) = _lblProgramName_1
		lblVersion(0) = _lblVersion_0
        lblVersion(1) = _lblVersion_1
        lblProvider(0) = _lblProvider_0
        lblProvider(1) = _lblProvider_1

		' Only the button image depends on FkeySelF; the text and the other arguments are the same
		' in both branches.
		If FkeySelF = 0 Then
			BtnImage = My.Resources.Close2
			BtnText = "戻る"
            SetWtopButton(cmdOK, BtnImage, BtnText, FkeySelF, 0, 1)
		Else
			BtnImage = My.Resources.Enter
			BtnText = "戻る"
            SetWtopButton(cmdOK, BtnImage, BtnText, FkeySelF, 0, 1)
		End If		

		' The shared colour and font sets are initialized on first use, so the values read from
		' them below are ready.
		If Color205Default.InitializedFlag = False Then
			Color205Default.Initialize()
		End If
		BackColor = Color205Default.LightBack

        SetColorFromOle(picBG, -2, BackColor)
        With picIcon
            .BorderStyle = System.Windows.Forms.BorderStyle.None
        End With
        SetColorFromOle(picIcon, -2, BackColor)
        SetColorFromOle(lblProgramName(1), Color205Default.Msg2, -2)
        SetColorFromOle(lblVersion(1), Color205Default.Msg2, -2)
        SetColorFromOle(lblProvider(1), Color205Default.Msg1, -2)

		SetDefaultButton(cmdOK, 2, Color205Default.ButtonFore, Color205Default.ButtonBack)
		' BtnBorderColOfst is shared state. It is saved and then restored so that the temporary
		' &H505050 value applies only while this button is coloured.
		If BtnBackColorFlag = 1 Then
			btnCol = BtnBorderColOfst
			BtnBorderColOfst = &H505050
			SetBtnTPColor(cmdOK, Color205Default, -2, -2, 1)
			BtnBorderColOfst = btnCol
		Else
			SetColorFromOle(cmdOK, Color205Default.ButtonFore, Color205Default.ButtonBack)
		End If

        ' Only the index 1 copies are visible. The hidden index 0 labels still sit on the form.
        lblProgramName(1).Visible = True       '陰影
        lblProgramName(0).Visible = False       '陰影
        lblVersion(0).Visible = False       '陰影
        lblProvider(0).Visible = False       '陰影

		If Font205Default.InitializedFlag = False Then
			Font205Default.Initialize()
		End If

		fontL = New System.Drawing.Font(Font205Default.FontL, System.Drawing.FontStyle.Bold)

		fontM = New System.Drawing.Font(Font205Default.FontM, System.Drawing.FontStyle.Regular)

		fontSp = New System.Drawing.Font(Font205Default.FontSp, System.Drawing.FontStyle.Italic)

        If Not IsNothing(MainIconImage) Then
            picIcon.Image = MainIconImage
        End If
        If Not IsNothing(MainTitleImage) Then
            picTitle.Image = MainTitleImage
        End If

		idx = 1 'No2（見やすい方)

        With lblProgramName(idx)
            .Text = PrgNam
            .Font = fontL
            .AutoSize = True
        End With
        With lblVersion(idx)
            .Text = Ver
            .Font = fontM
            .AutoSize = True
        End With
        With lblProvider(idx)
            .Text = Provider
            .Font = fontSp
            .AutoSize = True
        End With

		' lftmax and topmax track the right and bottom edges of the last control placed. For
		' example, a 32-wide icon at left 50 sets lftmax to 82, so the title starts at 102.
		topmax = 30
		lftmax = 50

        With picIcon
            .Left = lftmax
            .Top = topmax
            lftmax = .Left + .Width
        End With
        With picTitle
            .Left = lftmax + 20
            .Top = topmax + 5
            topmax = .Top + .Height
        End With
        With lblProgramName(1)
            .Left = picIcon.Left
            .Top = topmax + 20
            lftmax = .Left + .Width
            topmax = .Top + .Height
        End With
        ' The version label's bottom lines up with the program name's bottom, just to its right.
        With lblVersion(1)
            .Left = lftmax
            .Top = topmax - .Height
            lftmax = .Left + .Width
        End With
        ' The button sits 20 to the right of the version label, with its bottom on the same line.
        With cmdOK
            .Height = 25
            .Width = 50
            .Left = lftmax + 20
            .Top = topmax - .Height
        End With


        ' For example, if cmdOK.Right is 400, the width is 50*2+400-20 = 480. The provider label
        ' is then centred on that width.
        Me.Width = picIcon.Left * 2 + cmdOK.Right - 20  'VB scale
        With lblProvider(1)
            .Left = CInt((Me.Width - .Width) / 2 - 6)  'VB scale
            .Top = CInt(topmax + 20)
            topmax = .Top + .Height
        End With

        Me.Height = topmax + 30 + 6  'VB scale

        ' The background picture covers the form, 6 smaller in each direction.
        With picBG
            .Width = Me.Width - 6  'VB scale
            .Height = Me.Height - 6  'VB scale
            .Left = 0
            .Top = 0
        End With

		' ShowDialog blocks until the form closes. In the modeless branch, Refresh paints the form
		' immediately because the caller keeps running.
		If flag Then
			CenterForm2(Me, frmMain)
			cmdOK.Visible = True
			Me.ShowDialog()
		Else
			CenterForm((Me))
			cmdOK.Visible = False
			Me.Show()
			Me.Refresh()
		End If
	End Sub
   Sub SplashOff()
		Me.Close()
	End Sub

    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        SplashOff()
    End Sub
End Class
