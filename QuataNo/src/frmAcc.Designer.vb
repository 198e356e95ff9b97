<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAcc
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
        Me.picHelpFrame = New System.Windows.Forms.Panel()
        Me.cmdHelp = New System.Windows.Forms.Button()
        Me.lblOnePtHelp = New System.Windows.Forms.Label()
        Me.picMain = New System.Windows.Forms.Panel()
        Me.fraAcc = New System.Windows.Forms.GroupBox()
        Me.txtAcc = New System.Windows.Forms.TextBox()
        Me.lstAcc = New System.Windows.Forms.ListBox()
        Me.picTool = New System.Windows.Forms.Panel()
        Me.picMENU = New System.Windows.Forms.Panel()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.stsAccQ = New System.Windows.Forms.StatusStrip()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.picHelpFrame.SuspendLayout()
        Me.picMain.SuspendLayout()
        Me.fraAcc.SuspendLayout()
        Me.picMENU.SuspendLayout()
        Me.SuspendLayout()
        '
        'picHelpFrame
        '
        Me.picHelpFrame.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picHelpFrame.Controls.Add(Me.cmdHelp)
        Me.picHelpFrame.Controls.Add(Me.lblOnePtHelp)
        Me.picHelpFrame.Location = New System.Drawing.Point(12, 12)
        Me.picHelpFrame.Name = "picHelpFrame"
        Me.picHelpFrame.Size = New System.Drawing.Size(197, 43)
        Me.picHelpFrame.TabIndex = 65
        '
        'cmdHelp
        '
        Me.cmdHelp.Location = New System.Drawing.Point(139, 6)
        Me.cmdHelp.Name = "cmdHelp"
        Me.cmdHelp.Size = New System.Drawing.Size(50, 30)
        Me.cmdHelp.TabIndex = 2
        Me.cmdHelp.Text = "Button1"
        Me.cmdHelp.UseVisualStyleBackColor = True
        '
        'lblOnePtHelp
        '
        Me.lblOnePtHelp.Location = New System.Drawing.Point(6, 12)
        Me.lblOnePtHelp.Name = "lblOnePtHelp"
        Me.lblOnePtHelp.Size = New System.Drawing.Size(71, 12)
        Me.lblOnePtHelp.TabIndex = 0
        Me.lblOnePtHelp.Text = "lblOnePtHelp"
        '
        'picMain
        '
        Me.picMain.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picMain.Controls.Add(Me.fraAcc)
        Me.picMain.Location = New System.Drawing.Point(12, 70)
        Me.picMain.Name = "picMain"
        Me.picMain.Size = New System.Drawing.Size(236, 332)
        Me.picMain.TabIndex = 66
        '
        'fraAcc
        '
        Me.fraAcc.Controls.Add(Me.txtAcc)
        Me.fraAcc.Controls.Add(Me.lstAcc)
        Me.fraAcc.Location = New System.Drawing.Point(16, 10)
        Me.fraAcc.Name = "fraAcc"
        Me.fraAcc.Size = New System.Drawing.Size(192, 307)
        Me.fraAcc.TabIndex = 2
        Me.fraAcc.TabStop = False
        Me.fraAcc.Text = "口座名"
        '
        'txtAcc
        '
        Me.txtAcc.Location = New System.Drawing.Point(15, 266)
        Me.txtAcc.Name = "txtAcc"
        Me.txtAcc.Size = New System.Drawing.Size(159, 19)
        Me.txtAcc.TabIndex = 3
        '
        'lstAcc
        '
        Me.lstAcc.FormattingEnabled = True
        Me.lstAcc.ItemHeight = 12
        Me.lstAcc.Location = New System.Drawing.Point(0, 58)
        Me.lstAcc.Name = "lstAcc"
        Me.lstAcc.Size = New System.Drawing.Size(161, 184)
        Me.lstAcc.TabIndex = 2
        '
        'picTool
        '
        Me.picTool.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picTool.Location = New System.Drawing.Point(254, 70)
        Me.picTool.Name = "picTool"
        Me.picTool.Size = New System.Drawing.Size(57, 234)
        Me.picTool.TabIndex = 67
        '
        'picMENU
        '
        Me.picMENU.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picMENU.Controls.Add(Me.cmdCancel)
        Me.picMENU.Controls.Add(Me.cmdOK)
        Me.picMENU.Location = New System.Drawing.Point(254, 321)
        Me.picMENU.Name = "picMENU"
        Me.picMENU.Size = New System.Drawing.Size(63, 81)
        Me.picMENU.TabIndex = 68
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(3, 43)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(54, 29)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "Button2"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(3, 7)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(54, 30)
        Me.cmdOK.TabIndex = 0
        Me.cmdOK.Text = "Button1"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'stsAccQ
        '
        Me.stsAccQ.Location = New System.Drawing.Point(0, 421)
        Me.stsAccQ.Name = "stsAccQ"
        Me.stsAccQ.Size = New System.Drawing.Size(336, 22)
        Me.stsAccQ.TabIndex = 69
        Me.stsAccQ.Text = "StatusStrip1"
        '
        'frmAcc
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(336, 443)
        Me.Controls.Add(Me.stsAccQ)
        Me.Controls.Add(Me.picMENU)
        Me.Controls.Add(Me.picTool)
        Me.Controls.Add(Me.picMain)
        Me.Controls.Add(Me.picHelpFrame)
        Me.Name = "frmAcc"
        Me.Text = "Hha_Accfrm"
        Me.picHelpFrame.ResumeLayout(False)
        Me.picMain.ResumeLayout(False)
        Me.fraAcc.ResumeLayout(False)
        Me.fraAcc.PerformLayout()
        Me.picMENU.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents picHelpFrame As System.Windows.Forms.Panel
    Friend WithEvents cmdHelp As System.Windows.Forms.Button
    Friend WithEvents lblOnePtHelp As System.Windows.Forms.Label
    Friend WithEvents picMain As System.Windows.Forms.Panel
    Friend WithEvents fraAcc As System.Windows.Forms.GroupBox
    Friend WithEvents txtAcc As System.Windows.Forms.TextBox
    Friend WithEvents lstAcc As System.Windows.Forms.ListBox
    Friend WithEvents picTool As System.Windows.Forms.Panel
    Friend WithEvents picMENU As System.Windows.Forms.Panel
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents stsAccQ As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
