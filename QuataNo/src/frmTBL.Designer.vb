<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTBL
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
        Me.picMain = New System.Windows.Forms.Panel()
        Me.fraShop = New System.Windows.Forms.GroupBox()
        Me.txtShop = New System.Windows.Forms.TextBox()
        Me.lstShop = New System.Windows.Forms.ListBox()
        Me.fraBrkDn = New System.Windows.Forms.GroupBox()
        Me.txtBrkDn = New System.Windows.Forms.TextBox()
        Me.lstBrkDn = New System.Windows.Forms.ListBox()
        Me.fraITEM = New System.Windows.Forms.GroupBox()
        Me.lblIO = New System.Windows.Forms.Label()
        Me.lstITEM_0 = New System.Windows.Forms.ListBox()
        Me.lstITEM_1 = New System.Windows.Forms.ListBox()
        Me.picIO = New System.Windows.Forms.Panel()
        Me.cmdIO = New System.Windows.Forms.Button()
        Me.txtITEM = New System.Windows.Forms.TextBox()
        Me.picHelpFrame = New System.Windows.Forms.Panel()
        Me.cmdHelp = New System.Windows.Forms.Button()
        Me.lblOnePtHelp = New System.Windows.Forms.Label()
        Me.picTool = New System.Windows.Forms.Panel()
        Me.picMENU = New System.Windows.Forms.Panel()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.stsItemQ = New System.Windows.Forms.StatusStrip()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.picMain.SuspendLayout()
        Me.fraShop.SuspendLayout()
        Me.fraBrkDn.SuspendLayout()
        Me.fraITEM.SuspendLayout()
        Me.picIO.SuspendLayout()
        Me.picHelpFrame.SuspendLayout()
        Me.picMENU.SuspendLayout()
        Me.SuspendLayout()
        '
        'picMain
        '
        Me.picMain.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picMain.Controls.Add(Me.fraShop)
        Me.picMain.Controls.Add(Me.fraBrkDn)
        Me.picMain.Controls.Add(Me.fraITEM)
        Me.picMain.Location = New System.Drawing.Point(27, 61)
        Me.picMain.Name = "picMain"
        Me.picMain.Size = New System.Drawing.Size(613, 332)
        Me.picMain.TabIndex = 0
        '
        'fraShop
        '
        Me.fraShop.Controls.Add(Me.txtShop)
        Me.fraShop.Controls.Add(Me.lstShop)
        Me.fraShop.Location = New System.Drawing.Point(407, 11)
        Me.fraShop.Name = "fraShop"
        Me.fraShop.Size = New System.Drawing.Size(189, 307)
        Me.fraShop.TabIndex = 2
        Me.fraShop.TabStop = False
        Me.fraShop.Text = "店名・相手先"
        '
        'txtShop
        '
        Me.txtShop.Location = New System.Drawing.Point(15, 264)
        Me.txtShop.Name = "txtShop"
        Me.txtShop.Size = New System.Drawing.Size(159, 19)
        Me.txtShop.TabIndex = 3
        '
        'lstShop
        '
        Me.lstShop.FormattingEnabled = True
        Me.lstShop.ItemHeight = 12
        Me.lstShop.Location = New System.Drawing.Point(14, 67)
        Me.lstShop.Name = "lstShop"
        Me.lstShop.Size = New System.Drawing.Size(161, 184)
        Me.lstShop.TabIndex = 2
        '
        'fraBrkDn
        '
        Me.fraBrkDn.Controls.Add(Me.txtBrkDn)
        Me.fraBrkDn.Controls.Add(Me.lstBrkDn)
        Me.fraBrkDn.Location = New System.Drawing.Point(206, 10)
        Me.fraBrkDn.Name = "fraBrkDn"
        Me.fraBrkDn.Size = New System.Drawing.Size(189, 307)
        Me.fraBrkDn.TabIndex = 1
        Me.fraBrkDn.TabStop = False
        Me.fraBrkDn.Text = "内訳・備考"
        '
        'txtBrkDn
        '
        Me.txtBrkDn.Location = New System.Drawing.Point(15, 266)
        Me.txtBrkDn.Name = "txtBrkDn"
        Me.txtBrkDn.Size = New System.Drawing.Size(159, 19)
        Me.txtBrkDn.TabIndex = 3
        '
        'lstBrkDn
        '
        Me.lstBrkDn.FormattingEnabled = True
        Me.lstBrkDn.ItemHeight = 12
        Me.lstBrkDn.Location = New System.Drawing.Point(14, 69)
        Me.lstBrkDn.Name = "lstBrkDn"
        Me.lstBrkDn.Size = New System.Drawing.Size(161, 184)
        Me.lstBrkDn.TabIndex = 2
        '
        'fraITEM
        '
        Me.fraITEM.Controls.Add(Me.lblIO)
        Me.fraITEM.Controls.Add(Me.lstITEM_0)
        Me.fraITEM.Controls.Add(Me.lstITEM_1)
        Me.fraITEM.Controls.Add(Me.picIO)
        Me.fraITEM.Controls.Add(Me.txtITEM)
        Me.fraITEM.Location = New System.Drawing.Point(7, 10)
        Me.fraITEM.Name = "fraITEM"
        Me.fraITEM.Size = New System.Drawing.Size(189, 307)
        Me.fraITEM.TabIndex = 0
        Me.fraITEM.TabStop = False
        Me.fraITEM.Text = "項目名"
        '
        'lblIO
        '
        Me.lblIO.AutoSize = True
        Me.lblIO.Location = New System.Drawing.Point(17, 33)
        Me.lblIO.Name = "lblIO"
        Me.lblIO.Size = New System.Drawing.Size(53, 12)
        Me.lblIO.TabIndex = 68
        Me.lblIO.Text = "入金項目"
        '
        'lstITEM_0
        '
        Me.lstITEM_0.FormattingEnabled = True
        Me.lstITEM_0.ItemHeight = 12
        Me.lstITEM_0.Location = New System.Drawing.Point(32, 63)
        Me.lstITEM_0.Name = "lstITEM_0"
        Me.lstITEM_0.Size = New System.Drawing.Size(161, 184)
        Me.lstITEM_0.TabIndex = 67
        '
        'lstITEM_1
        '
        Me.lstITEM_1.FormattingEnabled = True
        Me.lstITEM_1.ItemHeight = 12
        Me.lstITEM_1.Location = New System.Drawing.Point(15, 69)
        Me.lstITEM_1.Name = "lstITEM_1"
        Me.lstITEM_1.Size = New System.Drawing.Size(161, 184)
        Me.lstITEM_1.TabIndex = 66
        '
        'picIO
        '
        Me.picIO.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picIO.Controls.Add(Me.cmdIO)
        Me.picIO.Location = New System.Drawing.Point(81, 18)
        Me.picIO.Name = "picIO"
        Me.picIO.Size = New System.Drawing.Size(73, 39)
        Me.picIO.TabIndex = 65
        '
        'cmdIO
        '
        Me.cmdIO.Location = New System.Drawing.Point(11, 3)
        Me.cmdIO.Name = "cmdIO"
        Me.cmdIO.Size = New System.Drawing.Size(44, 33)
        Me.cmdIO.TabIndex = 0
        Me.cmdIO.Text = "Button1"
        Me.cmdIO.UseVisualStyleBackColor = True
        '
        'txtITEM
        '
        Me.txtITEM.Location = New System.Drawing.Point(15, 266)
        Me.txtITEM.Name = "txtITEM"
        Me.txtITEM.Size = New System.Drawing.Size(159, 19)
        Me.txtITEM.TabIndex = 1
        '
        'picHelpFrame
        '
        Me.picHelpFrame.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picHelpFrame.Controls.Add(Me.cmdHelp)
        Me.picHelpFrame.Controls.Add(Me.lblOnePtHelp)
        Me.picHelpFrame.Location = New System.Drawing.Point(27, 12)
        Me.picHelpFrame.Name = "picHelpFrame"
        Me.picHelpFrame.Size = New System.Drawing.Size(197, 43)
        Me.picHelpFrame.TabIndex = 64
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
        'picTool
        '
        Me.picTool.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picTool.Location = New System.Drawing.Point(27, 403)
        Me.picTool.Name = "picTool"
        Me.picTool.Size = New System.Drawing.Size(239, 41)
        Me.picTool.TabIndex = 66
        '
        'picMENU
        '
        Me.picMENU.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picMENU.Controls.Add(Me.cmdCancel)
        Me.picMENU.Controls.Add(Me.cmdOK)
        Me.picMENU.Location = New System.Drawing.Point(492, 403)
        Me.picMENU.Name = "picMENU"
        Me.picMENU.Size = New System.Drawing.Size(142, 41)
        Me.picMENU.TabIndex = 65
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(78, 8)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(54, 29)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "Button2"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(6, 7)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(60, 30)
        Me.cmdOK.TabIndex = 0
        Me.cmdOK.Text = "Button1"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'stsItemQ
        '
        Me.stsItemQ.Location = New System.Drawing.Point(0, 457)
        Me.stsItemQ.Name = "stsItemQ"
        Me.stsItemQ.Size = New System.Drawing.Size(719, 22)
        Me.stsItemQ.TabIndex = 67
        Me.stsItemQ.Text = "StatusStrip1"
        '
        'frmTBL
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(719, 479)
        Me.Controls.Add(Me.stsItemQ)
        Me.Controls.Add(Me.picTool)
        Me.Controls.Add(Me.picMENU)
        Me.Controls.Add(Me.picHelpFrame)
        Me.Controls.Add(Me.picMain)
        Me.Name = "frmTBL"
        Me.Text = "Hha_Tblfrm"
        Me.picMain.ResumeLayout(False)
        Me.fraShop.ResumeLayout(False)
        Me.fraShop.PerformLayout()
        Me.fraBrkDn.ResumeLayout(False)
        Me.fraBrkDn.PerformLayout()
        Me.fraITEM.ResumeLayout(False)
        Me.fraITEM.PerformLayout()
        Me.picIO.ResumeLayout(False)
        Me.picHelpFrame.ResumeLayout(False)
        Me.picMENU.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents picMain As System.Windows.Forms.Panel
    Friend WithEvents fraITEM As System.Windows.Forms.GroupBox
    Friend WithEvents fraShop As System.Windows.Forms.GroupBox
    Friend WithEvents fraBrkDn As System.Windows.Forms.GroupBox
    Friend WithEvents txtShop As System.Windows.Forms.TextBox
    Friend WithEvents lstShop As System.Windows.Forms.ListBox
    Friend WithEvents txtBrkDn As System.Windows.Forms.TextBox
    Friend WithEvents lstBrkDn As System.Windows.Forms.ListBox
    Friend WithEvents txtITEM As System.Windows.Forms.TextBox
    Friend WithEvents picHelpFrame As System.Windows.Forms.Panel
    Friend WithEvents cmdHelp As System.Windows.Forms.Button
    Friend WithEvents lblOnePtHelp As System.Windows.Forms.Label
    Friend WithEvents picTool As System.Windows.Forms.Panel
    Friend WithEvents picMENU As System.Windows.Forms.Panel
    Friend WithEvents picIO As System.Windows.Forms.Panel
    Friend WithEvents cmdIO As System.Windows.Forms.Button
    Friend WithEvents stsItemQ As System.Windows.Forms.StatusStrip
    Friend WithEvents lstITEM_0 As System.Windows.Forms.ListBox
    Friend WithEvents lstITEM_1 As System.Windows.Forms.ListBox
    Friend WithEvents lblIO As System.Windows.Forms.Label
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
