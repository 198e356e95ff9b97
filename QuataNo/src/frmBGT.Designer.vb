<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBGT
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

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.picHelpFrame = New System.Windows.Forms.Panel()
        Me.cmdHelp = New System.Windows.Forms.Button()
        Me.lblOnePtHelp = New System.Windows.Forms.Label()
        Me.picTool = New System.Windows.Forms.Panel()
        Me.lblDataMsg = New System.Windows.Forms.Label()
        Me.Dgrid = New DataGrid205.DataGrid205()
        Me.DgridT = New DataGrid205.DataGrid205()
        Me.picMENU = New System.Windows.Forms.Panel()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.stsItemQ = New System.Windows.Forms.StatusStrip()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.picHelpFrame.SuspendLayout()
        Me.picTool.SuspendLayout()
        CType(Me.Dgrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DgridT, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.picHelpFrame.TabIndex = 66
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
        Me.picTool.Controls.Add(Me.lblDataMsg)
        Me.picTool.Location = New System.Drawing.Point(12, 61)
        Me.picTool.Name = "picTool"
        Me.picTool.Size = New System.Drawing.Size(267, 44)
        Me.picTool.TabIndex = 68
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
        'Dgrid
        '
        Me.Dgrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.Dgrid.EditBackColor = System.Drawing.Color.White
        Me.Dgrid.FixedColCount = 0
        Me.Dgrid.InitializingFlag = False
        Me.Dgrid.Location = New System.Drawing.Point(15, 114)
        Me.Dgrid.Name = "Dgrid"
        Me.Dgrid.RowTemplate.Height = 21
        Me.Dgrid.SelModeFlag = False
        Me.Dgrid.SendTabFlag = True
        Me.Dgrid.Size = New System.Drawing.Size(260, 98)
        Me.Dgrid.TabIndex = 69
        '
        'DgridT
        '
        Me.DgridT.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DgridT.EditBackColor = System.Drawing.Color.White
        Me.DgridT.FixedColCount = 0
        Me.DgridT.InitializingFlag = False
        Me.DgridT.Location = New System.Drawing.Point(16, 220)
        Me.DgridT.Name = "DgridT"
        Me.DgridT.RowTemplate.Height = 21
        Me.DgridT.SelModeFlag = False
        Me.DgridT.SendTabFlag = True
        Me.DgridT.Size = New System.Drawing.Size(258, 25)
        Me.DgridT.TabIndex = 70
        '
        'picMENU
        '
        Me.picMENU.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picMENU.Controls.Add(Me.cmdCancel)
        Me.picMENU.Controls.Add(Me.cmdOK)
        Me.picMENU.Location = New System.Drawing.Point(155, 251)
        Me.picMENU.Name = "picMENU"
        Me.picMENU.Size = New System.Drawing.Size(120, 44)
        Me.picMENU.TabIndex = 71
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
        Me.stsItemQ.Location = New System.Drawing.Point(0, 331)
        Me.stsItemQ.Name = "stsItemQ"
        Me.stsItemQ.Size = New System.Drawing.Size(293, 22)
        Me.stsItemQ.TabIndex = 72
        Me.stsItemQ.Text = "StatusStrip1"
        '
        'frmBGT
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(293, 353)
        Me.Controls.Add(Me.stsItemQ)
        Me.Controls.Add(Me.picMENU)
        Me.Controls.Add(Me.DgridT)
        Me.Controls.Add(Me.Dgrid)
        Me.Controls.Add(Me.picTool)
        Me.Controls.Add(Me.picHelpFrame)
        Me.Name = "frmBGT"
        Me.Text = "HhaBgtfrm"
        Me.picHelpFrame.ResumeLayout(False)
        Me.picTool.ResumeLayout(False)
        Me.picTool.PerformLayout()
        CType(Me.Dgrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DgridT, System.ComponentModel.ISupportInitialize).EndInit()
        Me.picMENU.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents picHelpFrame As System.Windows.Forms.Panel
    Friend WithEvents cmdHelp As System.Windows.Forms.Button
    Friend WithEvents lblOnePtHelp As System.Windows.Forms.Label
    Friend WithEvents picTool As System.Windows.Forms.Panel
    Friend WithEvents lblDataMsg As System.Windows.Forms.Label
    Friend WithEvents Dgrid As DataGrid205.DataGrid205
    Friend WithEvents DgridT As DataGrid205.DataGrid205
    Friend WithEvents picMENU As System.Windows.Forms.Panel
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents stsItemQ As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
