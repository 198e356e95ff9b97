<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDiary
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.lblOnePtHelp = New System.Windows.Forms.Label()
        Me.cmdHelp = New System.Windows.Forms.Button()
        Me.picHelpFrame = New System.Windows.Forms.PictureBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdReg = New System.Windows.Forms.Button()
        Me.cmdDel = New System.Windows.Forms.Button()
        Me.rtfData = New System.Windows.Forms.RichTextBox()
        Me.picMenu = New System.Windows.Forms.Panel()
        Me.cmdDate = New System.Windows.Forms.Button()
        Me.mclDiary = New System.Windows.Forms.MonthCalendar()
        Me.lblDate = New System.Windows.Forms.Label()
        Me.FontDialog1 = New System.Windows.Forms.FontDialog()
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog()
        Me.tlsSel = New System.Windows.Forms.ToolStrip()
        Me.txtTitle = New System.Windows.Forms.TextBox()
        Me.picDateFrame = New System.Windows.Forms.Panel()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.picHelpFrame, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.picMenu.SuspendLayout()
        Me.picDateFrame.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblOnePtHelp
        '
        Me.lblOnePtHelp.BackColor = System.Drawing.Color.White
        Me.lblOnePtHelp.Location = New System.Drawing.Point(286, 40)
        Me.lblOnePtHelp.Name = "lblOnePtHelp"
        Me.lblOnePtHelp.Size = New System.Drawing.Size(52, 33)
        Me.lblOnePtHelp.TabIndex = 9
        '
        'cmdHelp
        '
        Me.cmdHelp.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.cmdHelp.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdHelp.Image = My.Resources.Resources.F1
        Me.cmdHelp.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdHelp.Location = New System.Drawing.Point(221, 40)
        Me.cmdHelp.Name = "cmdHelp"
        Me.cmdHelp.Size = New System.Drawing.Size(52, 37)
        Me.cmdHelp.TabIndex = 8
        Me.cmdHelp.Text = "説明"
        Me.cmdHelp.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdHelp.UseVisualStyleBackColor = True
        '
        'picHelpFrame
        '
        Me.picHelpFrame.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picHelpFrame.Location = New System.Drawing.Point(215, 33)
        Me.picHelpFrame.Name = "picHelpFrame"
        Me.picHelpFrame.Size = New System.Drawing.Size(133, 53)
        Me.picHelpFrame.TabIndex = 7
        Me.picHelpFrame.TabStop = False
        '
        'cmdCancel
        '
        Me.cmdCancel.Font = New System.Drawing.Font("MS UI Gothic", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmdCancel.Image = My.Resources.Resources.ESC
        Me.cmdCancel.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdCancel.Location = New System.Drawing.Point(92, 3)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(39, 32)
        Me.cmdCancel.TabIndex = 16
        Me.cmdCancel.Text = "中止"
        Me.cmdCancel.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdReg
        '
        Me.cmdReg.Font = New System.Drawing.Font("MS UI Gothic", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmdReg.Image = My.Resources.Resources.F12
        Me.cmdReg.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdReg.Location = New System.Drawing.Point(49, 3)
        Me.cmdReg.Name = "cmdReg"
        Me.cmdReg.Size = New System.Drawing.Size(39, 32)
        Me.cmdReg.TabIndex = 15
        Me.cmdReg.Text = "登録"
        Me.cmdReg.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdReg.UseVisualStyleBackColor = True
        '
        'cmdDel
        '
        Me.cmdDel.Font = New System.Drawing.Font("MS UI Gothic", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmdDel.Image = My.Resources.Resources.F4
        Me.cmdDel.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdDel.Location = New System.Drawing.Point(4, 3)
        Me.cmdDel.Name = "cmdDel"
        Me.cmdDel.Size = New System.Drawing.Size(39, 32)
        Me.cmdDel.TabIndex = 14
        Me.cmdDel.Text = "削除"
        Me.cmdDel.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdDel.UseVisualStyleBackColor = True
        '
        'rtfData
        '
        Me.rtfData.Location = New System.Drawing.Point(10, 121)
        Me.rtfData.Name = "rtfData"
        Me.rtfData.Size = New System.Drawing.Size(328, 97)
        Me.rtfData.TabIndex = 17
        Me.rtfData.Text = ""
        '
        'picMenu
        '
        Me.picMenu.Controls.Add(Me.cmdDel)
        Me.picMenu.Controls.Add(Me.cmdReg)
        Me.picMenu.Controls.Add(Me.cmdCancel)
        Me.picMenu.Location = New System.Drawing.Point(217, 300)
        Me.picMenu.Name = "picMenu"
        Me.picMenu.Size = New System.Drawing.Size(134, 37)
        Me.picMenu.TabIndex = 18
        '
        'cmdDate
        '
        Me.cmdDate.Location = New System.Drawing.Point(3, 3)
        Me.cmdDate.Name = "cmdDate"
        Me.cmdDate.Size = New System.Drawing.Size(62, 25)
        Me.cmdDate.TabIndex = 20
        Me.cmdDate.Text = "日付"
        Me.cmdDate.UseVisualStyleBackColor = True
        '
        'mclDiary
        '
        Me.mclDiary.Location = New System.Drawing.Point(10, 121)
        Me.mclDiary.Name = "mclDiary"
        Me.mclDiary.TabIndex = 21
        '
        'lblDate
        '
        Me.lblDate.AutoSize = True
        Me.lblDate.Location = New System.Drawing.Point(71, 16)
        Me.lblDate.Name = "lblDate"
        Me.lblDate.Size = New System.Drawing.Size(38, 12)
        Me.lblDate.TabIndex = 22
        Me.lblDate.Text = "Label1"
        '
        'tlsSel
        '
        Me.tlsSel.Location = New System.Drawing.Point(0, 0)
        Me.tlsSel.Name = "tlsSel"
        Me.tlsSel.Size = New System.Drawing.Size(363, 25)
        Me.tlsSel.TabIndex = 25
        Me.tlsSel.Text = "ToolStrip1"
        '
        'txtTitle
        '
        Me.txtTitle.Location = New System.Drawing.Point(99, 96)
        Me.txtTitle.Name = "txtTitle"
        Me.txtTitle.Size = New System.Drawing.Size(239, 19)
        Me.txtTitle.TabIndex = 26
        '
        'picDateFrame
        '
        Me.picDateFrame.Controls.Add(Me.cmdDate)
        Me.picDateFrame.Controls.Add(Me.lblDate)
        Me.picDateFrame.Location = New System.Drawing.Point(12, 33)
        Me.picDateFrame.Name = "picDateFrame"
        Me.picDateFrame.Size = New System.Drawing.Size(124, 48)
        Me.picDateFrame.TabIndex = 27
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Location = New System.Drawing.Point(39, 99)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(38, 12)
        Me.lblTitle.TabIndex = 28
        Me.lblTitle.Text = "Label1"
        '
        'frmDiary
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(363, 349)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.picDateFrame)
        Me.Controls.Add(Me.txtTitle)
        Me.Controls.Add(Me.tlsSel)
        Me.Controls.Add(Me.mclDiary)
        Me.Controls.Add(Me.picMenu)
        Me.Controls.Add(Me.rtfData)
        Me.Controls.Add(Me.lblOnePtHelp)
        Me.Controls.Add(Me.cmdHelp)
        Me.Controls.Add(Me.picHelpFrame)
        Me.Name = "frmDiary"
        Me.Text = "Form1Hha_Diaryfrm2"
        CType(Me.picHelpFrame, System.ComponentModel.ISupportInitialize).EndInit()
        Me.picMenu.ResumeLayout(False)
        Me.picDateFrame.ResumeLayout(False)
        Me.picDateFrame.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblOnePtHelp As System.Windows.Forms.Label
    Friend WithEvents cmdHelp As System.Windows.Forms.Button
    Friend WithEvents picHelpFrame As System.Windows.Forms.PictureBox
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdReg As System.Windows.Forms.Button
    Friend WithEvents cmdDel As System.Windows.Forms.Button
    Friend WithEvents rtfData As System.Windows.Forms.RichTextBox
    Friend WithEvents picMenu As System.Windows.Forms.Panel
    Friend WithEvents cmdDate As System.Windows.Forms.Button
    Friend WithEvents mclDiary As System.Windows.Forms.MonthCalendar
    Friend WithEvents lblDate As System.Windows.Forms.Label
    Friend WithEvents FontDialog1 As System.Windows.Forms.FontDialog
    Friend WithEvents ColorDialog1 As System.Windows.Forms.ColorDialog
    Friend WithEvents tlsSel As System.Windows.Forms.ToolStrip
    Friend WithEvents txtTitle As System.Windows.Forms.TextBox
    Friend WithEvents picDateFrame As System.Windows.Forms.Panel
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
