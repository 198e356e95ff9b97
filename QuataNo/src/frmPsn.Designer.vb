<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPsn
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
        Me.lblMsg = New System.Windows.Forms.Label()
        Me.picHelpFrame = New System.Windows.Forms.PictureBox()
        Me.cmdHelp = New System.Windows.Forms.Button()
        Me.lblOnePtHelp = New System.Windows.Forms.Label()
        Me.lstPsnName = New System.Windows.Forms.ListBox()
        Me.fraPsn = New System.Windows.Forms.Panel()
        Me.txtPW = New System.Windows.Forms.TextBox()
        Me.txtPsnName = New System.Windows.Forms.TextBox()
        Me.lblPW = New System.Windows.Forms.Label()
        Me.lblPsnName = New System.Windows.Forms.Label()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.cmdAdd = New System.Windows.Forms.Button()
        Me.cmdDel = New System.Windows.Forms.Button()
        Me.cmdReg = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.fraBTN = New System.Windows.Forms.Panel()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.picHelpFrame, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraPsn.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblMsg
        '
        Me.lblMsg.AutoSize = True
        Me.lblMsg.Location = New System.Drawing.Point(25, 22)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(38, 12)
        Me.lblMsg.TabIndex = 0
        Me.lblMsg.Text = "lblMsg"
        '
        'picHelpFrame
        '
        Me.picHelpFrame.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picHelpFrame.Location = New System.Drawing.Point(23, 49)
        Me.picHelpFrame.Name = "picHelpFrame"
        Me.picHelpFrame.Size = New System.Drawing.Size(185, 53)
        Me.picHelpFrame.TabIndex = 1
        Me.picHelpFrame.TabStop = False
        '
        'cmdHelp
        '
        Me.cmdHelp.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.cmdHelp.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdHelp.Image = Global.QuataNo.My.Resources.Resources.F1
        Me.cmdHelp.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdHelp.Location = New System.Drawing.Point(27, 58)
        Me.cmdHelp.Name = "cmdHelp"
        Me.cmdHelp.Size = New System.Drawing.Size(45, 37)
        Me.cmdHelp.TabIndex = 2
        Me.cmdHelp.Text = "説明"
        Me.cmdHelp.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdHelp.UseVisualStyleBackColor = True
        '
        'lblOnePtHelp
        '
        Me.lblOnePtHelp.BackColor = System.Drawing.Color.White
        Me.lblOnePtHelp.Location = New System.Drawing.Point(94, 58)
        Me.lblOnePtHelp.Name = "lblOnePtHelp"
        Me.lblOnePtHelp.Size = New System.Drawing.Size(103, 33)
        Me.lblOnePtHelp.TabIndex = 3
        '
        'lstPsnName
        '
        Me.lstPsnName.FormattingEnabled = True
        Me.lstPsnName.ItemHeight = 12
        Me.lstPsnName.Location = New System.Drawing.Point(25, 107)
        Me.lstPsnName.Name = "lstPsnName"
        Me.lstPsnName.Size = New System.Drawing.Size(182, 28)
        Me.lstPsnName.TabIndex = 4
        '
        'fraPsn
        '
        Me.fraPsn.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.fraPsn.Controls.Add(Me.txtPW)
        Me.fraPsn.Controls.Add(Me.txtPsnName)
        Me.fraPsn.Controls.Add(Me.lblPW)
        Me.fraPsn.Controls.Add(Me.lblPsnName)
        Me.fraPsn.Location = New System.Drawing.Point(27, 149)
        Me.fraPsn.Name = "fraPsn"
        Me.fraPsn.Size = New System.Drawing.Size(190, 67)
        Me.fraPsn.TabIndex = 5
        '
        'txtPW
        '
        Me.txtPW.Location = New System.Drawing.Point(77, 38)
        Me.txtPW.Name = "txtPW"
        Me.txtPW.Size = New System.Drawing.Size(98, 19)
        Me.txtPW.TabIndex = 3
        '
        'txtPsnName
        '
        Me.txtPsnName.Location = New System.Drawing.Point(78, 14)
        Me.txtPsnName.Name = "txtPsnName"
        Me.txtPsnName.Size = New System.Drawing.Size(97, 19)
        Me.txtPsnName.TabIndex = 2
        '
        'lblPW
        '
        Me.lblPW.AutoSize = True
        Me.lblPW.Location = New System.Drawing.Point(14, 37)
        Me.lblPW.Name = "lblPW"
        Me.lblPW.Size = New System.Drawing.Size(58, 12)
        Me.lblPW.TabIndex = 1
        Me.lblPW.Text = "パスワード："
        '
        'lblPsnName
        '
        Me.lblPsnName.AutoSize = True
        Me.lblPsnName.Location = New System.Drawing.Point(14, 15)
        Me.lblPsnName.Name = "lblPsnName"
        Me.lblPsnName.Size = New System.Drawing.Size(53, 12)
        Me.lblPsnName.TabIndex = 0
        Me.lblPsnName.Text = "ユーザ名："
        '
        'cmdOk
        '
        Me.cmdOk.Font = New System.Drawing.Font("MS UI Gothic", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmdOk.Image = Global.QuataNo.My.Resources.Resources.Enter
        Me.cmdOk.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdOk.Location = New System.Drawing.Point(26, 233)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(39, 32)
        Me.cmdOk.TabIndex = 6
        Me.cmdOk.Text = "確定"
        Me.cmdOk.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'cmdAdd
        '
        Me.cmdAdd.Font = New System.Drawing.Font("MS UI Gothic", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmdAdd.Image = Global.QuataNo.My.Resources.Resources.F2
        Me.cmdAdd.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdAdd.Location = New System.Drawing.Point(70, 234)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(39, 32)
        Me.cmdAdd.TabIndex = 7
        Me.cmdAdd.Text = "追加"
        Me.cmdAdd.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdAdd.UseVisualStyleBackColor = True
        '
        'cmdDel
        '
        Me.cmdDel.Font = New System.Drawing.Font("MS UI Gothic", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmdDel.Image = Global.QuataNo.My.Resources.Resources.F4
        Me.cmdDel.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdDel.Location = New System.Drawing.Point(114, 234)
        Me.cmdDel.Name = "cmdDel"
        Me.cmdDel.Size = New System.Drawing.Size(39, 32)
        Me.cmdDel.TabIndex = 8
        Me.cmdDel.Text = "削除"
        Me.cmdDel.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdDel.UseVisualStyleBackColor = True
        '
        'cmdReg
        '
        Me.cmdReg.Font = New System.Drawing.Font("MS UI Gothic", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmdReg.Image = Global.QuataNo.My.Resources.Resources.F12
        Me.cmdReg.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdReg.Location = New System.Drawing.Point(158, 234)
        Me.cmdReg.Name = "cmdReg"
        Me.cmdReg.Size = New System.Drawing.Size(39, 32)
        Me.cmdReg.TabIndex = 9
        Me.cmdReg.Text = "登録"
        Me.cmdReg.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdReg.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Font = New System.Drawing.Font("MS UI Gothic", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmdCancel.Image = Global.QuataNo.My.Resources.Resources.ESC
        Me.cmdCancel.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdCancel.Location = New System.Drawing.Point(202, 235)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(39, 32)
        Me.cmdCancel.TabIndex = 10
        Me.cmdCancel.Text = "中止"
        Me.cmdCancel.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'fraBTN
        '
        Me.fraBTN.Location = New System.Drawing.Point(24, 267)
        Me.fraBTN.Name = "fraBTN"
        Me.fraBTN.Size = New System.Drawing.Size(231, 43)
        Me.fraBTN.TabIndex = 11
        '
        'frmPsn
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(284, 309)
        Me.Controls.Add(Me.fraBTN)
        Me.Controls.Add(Me.lblOnePtHelp)
        Me.Controls.Add(Me.cmdHelp)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdReg)
        Me.Controls.Add(Me.cmdDel)
        Me.Controls.Add(Me.cmdAdd)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.fraPsn)
        Me.Controls.Add(Me.lstPsnName)
        Me.Controls.Add(Me.picHelpFrame)
        Me.Controls.Add(Me.lblMsg)
        Me.Name = "frmPsn"
        Me.Text = "Hha_Psnfrm"
        CType(Me.picHelpFrame, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraPsn.ResumeLayout(False)
        Me.fraPsn.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Friend WithEvents picHelpFrame As System.Windows.Forms.PictureBox
    Friend WithEvents cmdHelp As System.Windows.Forms.Button
    Friend WithEvents lblOnePtHelp As System.Windows.Forms.Label
    Friend WithEvents lstPsnName As System.Windows.Forms.ListBox
    Friend WithEvents fraPsn As System.Windows.Forms.Panel
    Friend WithEvents txtPW As System.Windows.Forms.TextBox
    Friend WithEvents txtPsnName As System.Windows.Forms.TextBox
    Friend WithEvents lblPW As System.Windows.Forms.Label
    Friend WithEvents lblPsnName As System.Windows.Forms.Label
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents cmdDel As System.Windows.Forms.Button
    Friend WithEvents cmdReg As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents fraBTN As System.Windows.Forms.Panel
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
