<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmINI
#Region "Windows フォーム デザイナーで生成されたコードソース"

	'フォームをコンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
	<System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As ComponentModel.IContainer
    Public ToolTip1 As ToolTip
    Public WithEvents cmdList As Button
    Public WithEvents cmdCancel As Button
    Public WithEvents cmdOK As Button
    Public cdlFILEOpen As OpenFileDialog
    Public cdlFILESave As SaveFileDialog
    Public cdlFILEFont As FontDialog
    Public cdlFILEColor As ColorDialog
    Public cdlFILEPrint As PrintDialog
    Public WithEvents lblMsg As Label
    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdHelp = New System.Windows.Forms.Button()
        Me.cdlFILEOpen = New System.Windows.Forms.OpenFileDialog()
        Me.cdlFILESave = New System.Windows.Forms.SaveFileDialog()
        Me.cdlFILEFont = New System.Windows.Forms.FontDialog()
        Me.cdlFILEColor = New System.Windows.Forms.ColorDialog()
        Me.cdlFILEPrint = New System.Windows.Forms.PrintDialog()
        Me.cmdList = New System.Windows.Forms.Button()
        Me.lblMsg = New System.Windows.Forms.Label()
        Me.lblOnePtHelp = New System.Windows.Forms.Label()
        Me.picHelpFrame = New System.Windows.Forms.PictureBox()
        CType(Me.picHelpFrame, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 10.5!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(171, 280)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(113, 29)
        Me.cmdCancel.TabIndex = 5
        Me.cmdCancel.Text = "中　止"
        Me.ToolTip1.SetToolTip(Me.cmdCancel, "作業を中止します（処理はｷｬﾝｾﾙされます）")
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 10.5!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(35, 280)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(121, 29)
        Me.cmdOK.TabIndex = 3
        Me.cmdOK.Text = "登　録"
        Me.ToolTip1.SetToolTip(Me.cmdOK, "このボタンで作業を終了します")
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'cmdHelp
        '
        Me.cmdHelp.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmdHelp.Location = New System.Drawing.Point(99, 168)
        Me.cmdHelp.Name = "cmdHelp"
        Me.cmdHelp.Size = New System.Drawing.Size(57, 42)
        Me.cmdHelp.TabIndex = 4
        Me.cmdHelp.Text = "説　明"
        Me.ToolTip1.SetToolTip(Me.cmdHelp, "説明画面を表示します")
        Me.cmdHelp.UseVisualStyleBackColor = False
        '
        'cmdList
        '
        Me.cmdList.BackColor = System.Drawing.SystemColors.Control
        Me.cmdList.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdList.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdList.Location = New System.Drawing.Point(239, 38)
        Me.cmdList.Name = "cmdList"
        Me.cmdList.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdList.Size = New System.Drawing.Size(81, 25)
        Me.cmdList.TabIndex = 6
        Me.cmdList.Text = "パス名"
        Me.cmdList.UseVisualStyleBackColor = False
        Me.cmdList.Visible = False
        '
        'lblMsg
        '
        Me.lblMsg.AutoSize = True
        Me.lblMsg.BackColor = System.Drawing.Color.Transparent
        Me.lblMsg.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblMsg.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblMsg.ForeColor = System.Drawing.SystemColors.Highlight
        Me.lblMsg.Location = New System.Drawing.Point(62, 38)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblMsg.Size = New System.Drawing.Size(72, 16)
        Me.lblMsg.TabIndex = 2
        Me.lblMsg.Text = "作業指示"
        '
        'lblOnePtHelp
        '
        Me.lblOnePtHelp.BackColor = System.Drawing.Color.White
        Me.lblOnePtHelp.Location = New System.Drawing.Point(162, 168)
        Me.lblOnePtHelp.Name = "lblOnePtHelp"
        Me.lblOnePtHelp.Size = New System.Drawing.Size(103, 33)
        Me.lblOnePtHelp.TabIndex = 9
        '
        'picHelpFrame
        '
        Me.picHelpFrame.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picHelpFrame.Location = New System.Drawing.Point(87, 159)
        Me.picHelpFrame.Name = "picHelpFrame"
        Me.picHelpFrame.Size = New System.Drawing.Size(185, 53)
        Me.picHelpFrame.TabIndex = 7
        Me.picHelpFrame.TabStop = False
        '
        'frmINI
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(380, 370)
        Me.Controls.Add(Me.lblOnePtHelp)
        Me.Controls.Add(Me.cmdHelp)
        Me.Controls.Add(Me.cmdList)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.lblMsg)
        Me.Controls.Add(Me.picHelpFrame)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Location = New System.Drawing.Point(162, 126)
        Me.Name = "frmINI"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Form1"
        CType(Me.picHelpFrame, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
	Friend WithEvents cmdHelp As System.Windows.Forms.Button
    Friend WithEvents lblOnePtHelp As System.Windows.Forms.Label
    Friend WithEvents picHelpFrame As System.Windows.Forms.PictureBox
#End Region 
End Class
