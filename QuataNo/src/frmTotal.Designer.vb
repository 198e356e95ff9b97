<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmTotal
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
        Me.picTool = New System.Windows.Forms.Panel()
        Me.picMENU = New System.Windows.Forms.Panel()
        Me.cmdEND = New System.Windows.Forms.Button()
        Me.cmdPR = New System.Windows.Forms.Button()
        Me.cmdSET = New System.Windows.Forms.Button()
        Me.stsDate = New System.Windows.Forms.StatusStrip()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.picHelpFrame.SuspendLayout()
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
        Me.picHelpFrame.Size = New System.Drawing.Size(158, 43)
        Me.picHelpFrame.TabIndex = 67
        '
        'cmdHelp
        '
        Me.cmdHelp.Location = New System.Drawing.Point(83, 6)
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
        Me.picTool.Location = New System.Drawing.Point(185, 14)
        Me.picTool.Name = "picTool"
        Me.picTool.Size = New System.Drawing.Size(206, 41)
        Me.picTool.TabIndex = 68
        '
        'picMENU
        '
        Me.picMENU.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picMENU.Controls.Add(Me.cmdEND)
        Me.picMENU.Controls.Add(Me.cmdPR)
        Me.picMENU.Controls.Add(Me.cmdSET)
        Me.picMENU.Location = New System.Drawing.Point(195, 157)
        Me.picMENU.Name = "picMENU"
        Me.picMENU.Size = New System.Drawing.Size(196, 44)
        Me.picMENU.TabIndex = 72
        '
        'cmdEND
        '
        Me.cmdEND.Location = New System.Drawing.Point(122, 8)
        Me.cmdEND.Name = "cmdEND"
        Me.cmdEND.Size = New System.Drawing.Size(54, 29)
        Me.cmdEND.TabIndex = 2
        Me.cmdEND.Text = "Button2"
        Me.cmdEND.UseVisualStyleBackColor = True
        '
        'cmdPR
        '
        Me.cmdPR.Location = New System.Drawing.Point(61, 8)
        Me.cmdPR.Name = "cmdPR"
        Me.cmdPR.Size = New System.Drawing.Size(54, 29)
        Me.cmdPR.TabIndex = 1
        Me.cmdPR.Text = "Button2"
        Me.cmdPR.UseVisualStyleBackColor = True
        '
        'cmdSET
        '
        Me.cmdSET.Location = New System.Drawing.Point(3, 7)
        Me.cmdSET.Name = "cmdSET"
        Me.cmdSET.Size = New System.Drawing.Size(54, 30)
        Me.cmdSET.TabIndex = 0
        Me.cmdSET.Text = "Button1"
        Me.cmdSET.UseVisualStyleBackColor = True
        '
        'stsDate
        '
        Me.stsDate.Location = New System.Drawing.Point(0, 241)
        Me.stsDate.Name = "stsDate"
        Me.stsDate.Size = New System.Drawing.Size(433, 22)
        Me.stsDate.TabIndex = 73
        Me.stsDate.Text = "StatusStrip1"
        '
        'frmTotal
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(433, 263)
        Me.Controls.Add(Me.stsDate)
        Me.Controls.Add(Me.picMENU)
        Me.Controls.Add(Me.picTool)
        Me.Controls.Add(Me.picHelpFrame)
        Me.Name = "frmTotal"
        Me.Text = "Hha_Ttlfrm"
        Me.picHelpFrame.ResumeLayout(False)
        Me.picMENU.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents picHelpFrame As System.Windows.Forms.Panel
    Friend WithEvents cmdHelp As System.Windows.Forms.Button
    Friend WithEvents lblOnePtHelp As System.Windows.Forms.Label
    Friend WithEvents picTool As System.Windows.Forms.Panel
    Friend WithEvents picMENU As System.Windows.Forms.Panel
    Friend WithEvents cmdEND As System.Windows.Forms.Button
    Friend WithEvents cmdPR As System.Windows.Forms.Button
    Friend WithEvents cmdSET As System.Windows.Forms.Button
    Friend WithEvents stsDate As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
