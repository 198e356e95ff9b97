<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMSG
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents optSET As System.Windows.Forms.RadioButton
    Public WithEvents lstData As System.Windows.Forms.ListBox
    Public WithEvents txtData As System.Windows.Forms.TextBox
    Public WithEvents lblMsg As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMSG))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.optSET = New System.Windows.Forms.RadioButton()
        Me.lstData = New System.Windows.Forms.ListBox()
        Me.txtData = New System.Windows.Forms.TextBox()
        Me.lblMsg = New System.Windows.Forms.Label()
        Me.ImgIcon = New System.Windows.Forms.ImageList(Me.components)
        Me.picImage = New System.Windows.Forms.PictureBox()
        CType(Me.picImage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'optSET
        '
        Me.optSET.BackColor = System.Drawing.SystemColors.Control
        Me.optSET.Cursor = System.Windows.Forms.Cursors.Default
        Me.optSET.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optSET.Location = New System.Drawing.Point(34, 108)
        Me.optSET.Name = "optSET"
        Me.optSET.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optSET.Size = New System.Drawing.Size(77, 25)
        Me.optSET.TabIndex = 5
        Me.optSET.TabStop = True
        Me.optSET.Text = "optSET"
        Me.optSET.UseVisualStyleBackColor = False
        Me.optSET.Visible = False
        '
        'lstData
        '
        Me.lstData.BackColor = System.Drawing.SystemColors.Window
        Me.lstData.Cursor = System.Windows.Forms.Cursors.Default
        Me.lstData.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lstData.ItemHeight = 12
        Me.lstData.Location = New System.Drawing.Point(31, 72)
        Me.lstData.Name = "lstData"
        Me.lstData.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lstData.Size = New System.Drawing.Size(137, 28)
        Me.lstData.TabIndex = 2
        '
        'txtData
        '
        Me.txtData.AcceptsReturn = True
        Me.txtData.BackColor = System.Drawing.SystemColors.Window
        Me.txtData.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtData.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtData.Location = New System.Drawing.Point(31, 47)
        Me.txtData.MaxLength = 0
        Me.txtData.Name = "txtData"
        Me.txtData.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtData.Size = New System.Drawing.Size(153, 19)
        Me.txtData.TabIndex = 1
        Me.txtData.Text = "Text1"
        Me.txtData.Visible = False
        '
        'lblMsg
        '
        Me.lblMsg.AutoSize = True
        Me.lblMsg.BackColor = System.Drawing.Color.Transparent
        Me.lblMsg.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblMsg.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblMsg.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.lblMsg.Location = New System.Drawing.Point(56, 16)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblMsg.Size = New System.Drawing.Size(55, 16)
        Me.lblMsg.TabIndex = 0
        Me.lblMsg.Text = "lblMSG"
        '
        'ImgIcon
        '
        Me.ImgIcon.ImageStream = CType(resources.GetObject("ImgIcon.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImgIcon.TransparentColor = System.Drawing.Color.Transparent
        Me.ImgIcon.Images.SetKeyName(0, "205markS2.gif")
        Me.ImgIcon.Images.SetKeyName(1, "LP205.ico")
        '
        'picImage
        '
        Me.picImage.Location = New System.Drawing.Point(12, 10)
        Me.picImage.Name = "picImage"
        Me.picImage.Size = New System.Drawing.Size(28, 31)
        Me.picImage.TabIndex = 6
        Me.picImage.TabStop = False
        '
        'frmMSG
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(214, 145)
        Me.ControlBox = False
        Me.Controls.Add(Me.picImage)
        Me.Controls.Add(Me.optSET)
        Me.Controls.Add(Me.lstData)
        Me.Controls.Add(Me.txtData)
        Me.Controls.Add(Me.lblMsg)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(104, 110)
        Me.Name = "frmMSG"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        CType(Me.picImage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ImgIcon As System.Windows.Forms.ImageList
    Friend WithEvents picImage As System.Windows.Forms.PictureBox
#End Region
End Class
