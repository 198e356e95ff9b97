<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTblMx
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

    'メモ: 以下のプロシージャは、Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.picTool = New System.Windows.Forms.Panel()
        Me.lblDataMsg = New System.Windows.Forms.Label()
        Me.picHelpFrame = New System.Windows.Forms.Panel()
        Me.cmdHelp = New System.Windows.Forms.Button()
        Me.lblOnePtHelp = New System.Windows.Forms.Label()
        Me.picMENU = New System.Windows.Forms.Panel()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.stsItemQ = New System.Windows.Forms.StatusStrip()
        Me.picGrid = New System.Windows.Forms.Panel()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.picTool.SuspendLayout()
        Me.picHelpFrame.SuspendLayout()
        Me.picMENU.SuspendLayout()
        Me.SuspendLayout()
        '
        'picTool
        '
        Me.picTool.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picTool.Controls.Add(Me.lblDataMsg)
        Me.picTool.Location = New System.Drawing.Point(5, 12)
        Me.picTool.Name = "picTool"
        Me.picTool.Size = New System.Drawing.Size(102, 44)
        Me.picTool.TabIndex = 69
        '
        'lblDataMsg
        '
        Me.lblDataMsg.AutoSize = True
        Me.lblDataMsg.Location = New System.Drawing.Point(46, 15)
        Me.lblDataMsg.Name = "lblDataMsg"
        Me.lblDataMsg.Size = New System.Drawing.Size(38, 12)
        Me.lblDataMsg.TabIndex = 0
        Me.lblDataMsg.Text = "Label1"
        '
        'picHelpFrame
        '
        Me.picHelpFrame.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picHelpFrame.Controls.Add(Me.cmdHelp)
        Me.picHelpFrame.Controls.Add(Me.lblOnePtHelp)
        Me.picHelpFrame.Location = New System.Drawing.Point(113, 13)
        Me.picHelpFrame.Name = "picHelpFrame"
        Me.picHelpFrame.Size = New System.Drawing.Size(159, 43)
        Me.picHelpFrame.TabIndex = 70
        '
        'cmdHelp
        '
        Me.cmdHelp.Location = New System.Drawing.Point(97, 6)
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
        'picMENU
        '
        Me.picMENU.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picMENU.Controls.Add(Me.cmdCancel)
        Me.picMENU.Controls.Add(Me.cmdOK)
        Me.picMENU.Location = New System.Drawing.Point(278, 12)
        Me.picMENU.Name = "picMENU"
        Me.picMENU.Size = New System.Drawing.Size(120, 44)
        Me.picMENU.TabIndex = 72
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(61, 8)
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
        'stsItemQ
        '
        Me.stsItemQ.Location = New System.Drawing.Point(0, 217)
        Me.stsItemQ.Name = "stsItemQ"
        Me.stsItemQ.Size = New System.Drawing.Size(422, 22)
        Me.stsItemQ.TabIndex = 73
        Me.stsItemQ.Text = "StatusStrip1"
        '
        'picGrid
        '
        Me.picGrid.Location = New System.Drawing.Point(12, 73)
        Me.picGrid.Name = "picGrid"
        Me.picGrid.Size = New System.Drawing.Size(181, 108)
        Me.picGrid.TabIndex = 74
        '
        'frmTblMx
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(422, 239)
        Me.Controls.Add(Me.picGrid)
        Me.Controls.Add(Me.stsItemQ)
        Me.Controls.Add(Me.picMENU)
        Me.Controls.Add(Me.picHelpFrame)
        Me.Controls.Add(Me.picTool)
        Me.Name = "frmTblMx"
        Me.Text = "Hha_TblMxfrm"
        Me.picTool.ResumeLayout(False)
        Me.picTool.PerformLayout()
        Me.picHelpFrame.ResumeLayout(False)
        Me.picMENU.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents picTool As System.Windows.Forms.Panel
    Friend WithEvents lblDataMsg As System.Windows.Forms.Label
    Friend WithEvents picHelpFrame As System.Windows.Forms.Panel
    Friend WithEvents cmdHelp As System.Windows.Forms.Button
    Friend WithEvents lblOnePtHelp As System.Windows.Forms.Label
    Friend WithEvents picMENU As System.Windows.Forms.Panel
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents stsItemQ As System.Windows.Forms.StatusStrip
    Friend WithEvents picGrid As System.Windows.Forms.Panel
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
