<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPr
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
        Me.fraSet = New System.Windows.Forms.GroupBox()
        Me.txtPosTop = New System.Windows.Forms.TextBox()
        Me.txtPosLeft = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblPos = New System.Windows.Forms.Label()
        Me.optPPsizeB5 = New System.Windows.Forms.RadioButton()
        Me.optPPsizeA4 = New System.Windows.Forms.RadioButton()
        Me.lblPPsize = New System.Windows.Forms.Label()
        Me.txtUsr = New System.Windows.Forms.TextBox()
        Me.txtTitle = New System.Windows.Forms.TextBox()
        Me.lblUsr = New System.Windows.Forms.Label()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.lblMsg = New System.Windows.Forms.Label()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdHelp = New System.Windows.Forms.Button()
        Me.cmdPrinter = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.fraSet.SuspendLayout()
        Me.SuspendLayout()
        '
        'fraSet
        '
        Me.fraSet.Controls.Add(Me.txtPosTop)
        Me.fraSet.Controls.Add(Me.txtPosLeft)
        Me.fraSet.Controls.Add(Me.Label4)
        Me.fraSet.Controls.Add(Me.Label3)
        Me.fraSet.Controls.Add(Me.Label2)
        Me.fraSet.Controls.Add(Me.Label1)
        Me.fraSet.Controls.Add(Me.lblPos)
        Me.fraSet.Controls.Add(Me.optPPsizeB5)
        Me.fraSet.Controls.Add(Me.optPPsizeA4)
        Me.fraSet.Controls.Add(Me.lblPPsize)
        Me.fraSet.Controls.Add(Me.txtUsr)
        Me.fraSet.Controls.Add(Me.txtTitle)
        Me.fraSet.Controls.Add(Me.lblUsr)
        Me.fraSet.Controls.Add(Me.lblTitle)
        Me.fraSet.Font = New System.Drawing.Font("MS UI Gothic", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.fraSet.ForeColor = System.Drawing.Color.Maroon
        Me.fraSet.Location = New System.Drawing.Point(30, 79)
        Me.fraSet.Name = "fraSet"
        Me.fraSet.Size = New System.Drawing.Size(306, 185)
        Me.fraSet.TabIndex = 0
        Me.fraSet.TabStop = False
        Me.fraSet.Text = "設定"
        '
        'txtPosTop
        '
        Me.txtPosTop.Location = New System.Drawing.Point(244, 147)
        Me.txtPosTop.Name = "txtPosTop"
        Me.txtPosTop.Size = New System.Drawing.Size(23, 18)
        Me.txtPosTop.TabIndex = 8
        '
        'txtPosLeft
        '
        Me.txtPosLeft.Location = New System.Drawing.Point(147, 147)
        Me.txtPosLeft.Name = "txtPosLeft"
        Me.txtPosLeft.Size = New System.Drawing.Size(24, 18)
        Me.txtPosLeft.TabIndex = 7
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Label4.Location = New System.Drawing.Point(273, 150)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(16, 11)
        Me.Label4.TabIndex = 11
        Me.Label4.Text = "行"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Label3.Location = New System.Drawing.Point(205, 150)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(33, 11)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "上から"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Label2.Location = New System.Drawing.Point(177, 150)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(16, 11)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "桁"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Label1.Location = New System.Drawing.Point(108, 150)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(33, 11)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "左から"
        '
        'lblPos
        '
        Me.lblPos.AutoSize = True
        Me.lblPos.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblPos.Location = New System.Drawing.Point(16, 150)
        Me.lblPos.Name = "lblPos"
        Me.lblPos.Size = New System.Drawing.Size(93, 11)
        Me.lblPos.TabIndex = 7
        Me.lblPos.Text = "印字開始位置補正"
        '
        'optPPsizeB5
        '
        Me.optPPsizeB5.AutoSize = True
        Me.optPPsizeB5.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.optPPsizeB5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.optPPsizeB5.Location = New System.Drawing.Point(179, 110)
        Me.optPPsizeB5.Name = "optPPsizeB5"
        Me.optPPsizeB5.Size = New System.Drawing.Size(40, 17)
        Me.optPPsizeB5.TabIndex = 6
        Me.optPPsizeB5.TabStop = True
        Me.optPPsizeB5.Text = "B5"
        Me.optPPsizeB5.UseVisualStyleBackColor = True
        '
        'optPPsizeA4
        '
        Me.optPPsizeA4.AutoSize = True
        Me.optPPsizeA4.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.optPPsizeA4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.optPPsizeA4.Location = New System.Drawing.Point(94, 111)
        Me.optPPsizeA4.Name = "optPPsizeA4"
        Me.optPPsizeA4.Size = New System.Drawing.Size(40, 17)
        Me.optPPsizeA4.TabIndex = 5
        Me.optPPsizeA4.TabStop = True
        Me.optPPsizeA4.Text = "A4"
        Me.optPPsizeA4.UseVisualStyleBackColor = True
        '
        'lblPPsize
        '
        Me.lblPPsize.AutoSize = True
        Me.lblPPsize.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblPPsize.Location = New System.Drawing.Point(16, 116)
        Me.lblPPsize.Name = "lblPPsize"
        Me.lblPPsize.Size = New System.Drawing.Size(53, 11)
        Me.lblPPsize.TabIndex = 4
        Me.lblPPsize.Text = "用紙サイズ"
        '
        'txtUsr
        '
        Me.txtUsr.Location = New System.Drawing.Point(83, 65)
        Me.txtUsr.Name = "txtUsr"
        Me.txtUsr.Size = New System.Drawing.Size(162, 18)
        Me.txtUsr.TabIndex = 3
        '
        'txtTitle
        '
        Me.txtTitle.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtTitle.Location = New System.Drawing.Point(83, 28)
        Me.txtTitle.Name = "txtTitle"
        Me.txtTitle.Size = New System.Drawing.Size(162, 19)
        Me.txtTitle.TabIndex = 2
        '
        'lblUsr
        '
        Me.lblUsr.AutoSize = True
        Me.lblUsr.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblUsr.Location = New System.Drawing.Point(16, 68)
        Me.lblUsr.Name = "lblUsr"
        Me.lblUsr.Size = New System.Drawing.Size(43, 11)
        Me.lblUsr.TabIndex = 1
        Me.lblUsr.Text = "ユーザ名"
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblTitle.Location = New System.Drawing.Point(18, 31)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(49, 11)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "タイトル名"
        '
        'lblMsg
        '
        Me.lblMsg.AutoSize = True
        Me.lblMsg.Location = New System.Drawing.Point(36, 16)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(38, 12)
        Me.lblMsg.TabIndex = 1
        Me.lblMsg.Text = "Label5"
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(162, 273)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(61, 25)
        Me.cmdOK.TabIndex = 12
        Me.cmdOK.Text = "印刷"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(279, 273)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(57, 25)
        Me.cmdCancel.TabIndex = 14
        Me.cmdCancel.Text = "中止"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdHelp
        '
        Me.cmdHelp.Location = New System.Drawing.Point(30, 270)
        Me.cmdHelp.Name = "cmdHelp"
        Me.cmdHelp.Size = New System.Drawing.Size(50, 25)
        Me.cmdHelp.TabIndex = 15
        Me.cmdHelp.Text = "説明"
        Me.cmdHelp.UseVisualStyleBackColor = True
        '
        'cmdPrinter
        '
        Me.cmdPrinter.Location = New System.Drawing.Point(224, 273)
        Me.cmdPrinter.Name = "cmdPrinter"
        Me.cmdPrinter.Size = New System.Drawing.Size(54, 25)
        Me.cmdPrinter.TabIndex = 13
        Me.cmdPrinter.Text = "ﾌﾟﾘﾝﾀ"
        Me.cmdPrinter.UseVisualStyleBackColor = True
        '
        'ToolTip1
        '
        '
        'frmPr
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(364, 314)
        Me.Controls.Add(Me.cmdPrinter)
        Me.Controls.Add(Me.cmdHelp)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.lblMsg)
        Me.Controls.Add(Me.fraSet)
        Me.Name = "frmPr"
        Me.Text = "Hha_Prfrm"
        Me.fraSet.ResumeLayout(False)
        Me.fraSet.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents fraSet As System.Windows.Forms.GroupBox
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents txtUsr As System.Windows.Forms.TextBox
    Friend WithEvents txtTitle As System.Windows.Forms.TextBox
    Friend WithEvents lblUsr As System.Windows.Forms.Label
    Friend WithEvents lblPos As System.Windows.Forms.Label
    Friend WithEvents optPPsizeB5 As System.Windows.Forms.RadioButton
    Friend WithEvents optPPsizeA4 As System.Windows.Forms.RadioButton
    Friend WithEvents lblPPsize As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtPosTop As System.Windows.Forms.TextBox
    Friend WithEvents txtPosLeft As System.Windows.Forms.TextBox
    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdHelp As System.Windows.Forms.Button
    Friend WithEvents cmdPrinter As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
