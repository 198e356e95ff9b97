' Partial class for the main Windows Forms window, holding its designer layout and its shared
' state fields. The constructor must call InitializeComponent first, because every designer
' control stays Nothing until then. InitializeComponent builds the controls, suspends layout, sets
' sizes and positions, nests the controls in their containers, and then resumes layout. The fields
' declared here are flags, positions, control arrays and style structures. Dispose releases the
' component container before the base form.
Imports BaseLib205
Imports BaseLib205.FileIO205
Imports BaseLib205.MiscSubs205
Imports DataGrid205


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Both margins are Short, so any value written to them must fit in 16 bits.
    ''' </summary>
    Private gbTopMgn As Short
    Private gbLeftMgn As Short
    'ITEM 量項目 コンボボックス＆ダブルリスト
    Friend cboITEM(1) As ComboBox
    ''' <summary>
    ''' A VB bound of 1 gives two elements, index 0 and 1.
    ''' </summary>
    Friend lstITEM(1) As ListBox
    Private BtnSetFlag As Boolean
    '上メニュー ボタンのライン本数
    Const cmdMenuBtnQ As Integer = 5
    ''' <summary>
    ''' Without a size this array stays Nothing until it is ReDim'd, so indexing it earlier throws.
    ''' </summary>
    Friend cmdMenu() As Button
    'ToolBox ボタン
    Const cmdToolBtnQ As Integer = 2
    ''' <summary>
    ''' Like cmdMenu, this has no size and stays Nothing until it is ReDim'd.
    ''' </summary>
    Friend cmdTool() As Button
    '画面下の日付ボックス枠の数
    Public Const TssDateQ As Integer = 6
    ''' <summary>
    ''' The bound is TssDateQ - 1, which gives exactly TssDateQ labels, indexed 0 to 5.
    ''' </summary>
    Public TssDate(TssDateQ - 1) As ToolStripStatusLabel
    Private GridBottomSpace As Short
    'HZF,NLF:FontGrid005追加
    Private NewLineInOutF As Short
    Public MenuSel As Short
    ''' <summary>
    ''' Because this is typed Object, any value stored here is boxed, and its real type is known
    ''' only at run time.
    ''' </summary>
    Public MinWidth As Object

    Private fResizeF As Short
    Public FocusF As Short
    ''' <summary>
    ''' One As clause applies to both names, so btnWd and btnHt are both Integer.
    ''' </summary>
    Private btnWd, btnHt As Integer
    ' DBGrid表示色（通常、削除済み）
    Dim TbSelF As Boolean
    ''' <summary>
    ''' At class level, Dim declares a Private field.
    ''' </summary>
    Dim ItemInF As Boolean
    Dim RegEndF As Boolean
    Public InOutRowF As Short
    Public PreSortF As Boolean
    Private InOutBoxF As Short
    '出力内訳
    Private MxBrkDn As String
    Private FocusCtrl As Control
    Private KpFocusCtrl As Control
    Public NonScrlF As Boolean
    Private NowInRow As Integer
    Private NowInCol As Integer
    Public MenuQ As Short
    Private MenuName() As String
    Private Font205 As FontStrct
    Private Color205 As ColorStrct
    ' FlatComboBoxコントロールのItemHeightプロパティを設定する定数
    Const CB_SETITEMHEIGHT As Integer = &H153&

    ''' <summary>
    ''' Only integer arguments are passed, so choosing the ANSI entry point does not change how a
    ''' message such as CB_SETITEMHEIGHT is handled.
    ''' </summary>
    Private Declare Function SendMessage Lib "user32.dll" Alias "SendMessageA" _
     (ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As Integer, _
     ByVal lParam As Integer) As Integer


    ''' <summary>
    ''' This flag starts True, while the other Boolean flags start False.
    ''' </summary>
    Private NoGridCpFlag As Boolean = True
    Private NowCellLeft As Integer
    Private NowCellTop As Integer
    ''' <summary>
    ''' NowCellRow and NowCellCol are Short, but NowInRow and NowInCol are Integer, so copying one
    ''' pair into the other may need a range check.
    ''' </summary>
    Private NowCellCol As Short
    Private NowCellRow As Short
    Private NoClickFlag As Boolean = False
    Private GridInitFlag As Boolean = False


    ''' <summary>
    ''' Every designer control is Nothing until InitializeComponent returns, so nothing may touch
    ''' them before this call.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The base Dispose runs in Finally, so the form still releases its handle even if
        ' disposing the components throws.
        Try
            ' Child components are released only on an explicit Dispose call. On the finalizer
            ' path, disposing is False and other managed objects are left alone.
            If disposing AndAlso components IsNot Nothing Then
                ' ToolTip1 was created with this container, so disposing the container also
                ' disposes the tooltip.
                components.Dispose()
            End If
        Finally
            ' The base form also disposes the child controls in its Controls collection.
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
        Me.tlsSel = New System.Windows.Forms.ToolStrip()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Dgrid = New DataGrid205.DataGrid205()
        Me.cboITEM_0 = New System.Windows.Forms.ComboBox()
        Me.cboITEM_1 = New System.Windows.Forms.ComboBox()
        Me.lstITEM_0 = New System.Windows.Forms.ListBox()
        Me.lstITEM_1 = New System.Windows.Forms.ListBox()
        Me.cboBrkDn = New System.Windows.Forms.ComboBox()
        Me.cboShop = New System.Windows.Forms.ComboBox()
        Me.picGrid = New System.Windows.Forms.Panel()
        Me.txtEdit = New System.Windows.Forms.TextBox()
        Me.picMENU = New System.Windows.Forms.Panel()
        Me.picTool = New System.Windows.Forms.Panel()
        Me.cmdITEM = New System.Windows.Forms.Button()
        Me.picHelpFrame = New System.Windows.Forms.Panel()
        Me.cmdSubHelp = New System.Windows.Forms.Button()
        Me.lblOnePtHelp = New System.Windows.Forms.Label()
        Me.picAccSel = New System.Windows.Forms.Panel()
        Me.lblAccName = New System.Windows.Forms.Label()
        Me.cmdAccSel = New System.Windows.Forms.Button()
        Me.stsDate = New System.Windows.Forms.StatusStrip()
        Me.cmdDiary = New System.Windows.Forms.Button()
        Me.picAccSel2 = New System.Windows.Forms.GroupBox()
        CType(Me.Dgrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.picGrid.SuspendLayout()
        Me.picHelpFrame.SuspendLayout()
        Me.picAccSel.SuspendLayout()
        Me.SuspendLayout()
        '
        'tlsSel
        '
        Me.tlsSel.Location = New System.Drawing.Point(0, 0)
        Me.tlsSel.Name = "tlsSel"
        Me.tlsSel.Size = New System.Drawing.Size(541, 25)
        Me.tlsSel.TabIndex = 48
        Me.tlsSel.Text = "ToolStrip1"
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 5000
        Me.ToolTip1.InitialDelay = 50
        Me.ToolTip1.ReshowDelay = 100
        Me.ToolTip1.ShowAlways = True
        Me.ToolTip1.UseFading = False
        '
        'Dgrid
        '
        Me.Dgrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.Dgrid.EditBackColor = System.Drawing.Color.White
        Me.Dgrid.FixedColCount = 0
        Me.Dgrid.InitializingFlag = False
        Me.Dgrid.Location = New System.Drawing.Point(12, 8)
        Me.Dgrid.Name = "Dgrid"
        Me.Dgrid.RowTemplate.Height = 21
        Me.Dgrid.SelModeFlag = False
        Me.Dgrid.SendTabFlag = True
        Me.Dgrid.Size = New System.Drawing.Size(150, 84)
        Me.Dgrid.TabIndex = 49
        '
        'cboITEM_0
        '
        Me.cboITEM_0.DropDownStyle = System.Windows.Forms.ComboBoxStyle.Simple
        Me.cboITEM_0.FormattingEnabled = True
        Me.cboITEM_0.IntegralHeight = False
        Me.cboITEM_0.Location = New System.Drawing.Point(343, 243)
        Me.cboITEM_0.Name = "cboITEM_0"
        Me.cboITEM_0.Size = New System.Drawing.Size(52, 20)
        Me.cboITEM_0.TabIndex = 50
        '
        'cboITEM_1
        '
        Me.cboITEM_1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.Simple
        Me.cboITEM_1.FormattingEnabled = True
        Me.cboITEM_1.Location = New System.Drawing.Point(343, 278)
        Me.cboITEM_1.Name = "cboITEM_1"
        Me.cboITEM_1.Size = New System.Drawing.Size(52, 20)
        Me.cboITEM_1.TabIndex = 51
        '
        'lstITEM_0
        '
        Me.lstITEM_0.FormattingEnabled = True
        Me.lstITEM_0.ItemHeight = 12
        Me.lstITEM_0.Location = New System.Drawing.Point(451, 245)
        Me.lstITEM_0.Name = "lstITEM_0"
        Me.lstITEM_0.Size = New System.Drawing.Size(54, 16)
        Me.lstITEM_0.TabIndex = 52
        '
        'lstITEM_1
        '
        Me.lstITEM_1.FormattingEnabled = True
        Me.lstITEM_1.ItemHeight = 12
        Me.lstITEM_1.Location = New System.Drawing.Point(453, 279)
        Me.lstITEM_1.Name = "lstITEM_1"
        Me.lstITEM_1.Size = New System.Drawing.Size(51, 16)
        Me.lstITEM_1.TabIndex = 53
        '
        'cboBrkDn
        '
        Me.cboBrkDn.FormattingEnabled = True
        Me.cboBrkDn.Location = New System.Drawing.Point(355, 316)
        Me.cboBrkDn.Name = "cboBrkDn"
        Me.cboBrkDn.Size = New System.Drawing.Size(68, 20)
        Me.cboBrkDn.TabIndex = 54
        '
        'cboShop
        '
        Me.cboShop.FormattingEnabled = True
        Me.cboShop.Location = New System.Drawing.Point(354, 346)
        Me.cboShop.Name = "cboShop"
        Me.cboShop.Size = New System.Drawing.Size(70, 20)
        Me.cboShop.TabIndex = 55
        '
        'picGrid
        '
        Me.picGrid.Controls.Add(Me.txtEdit)
        Me.picGrid.Controls.Add(Me.Dgrid)
        Me.picGrid.Location = New System.Drawing.Point(103, 155)
        Me.picGrid.Name = "picGrid"
        Me.picGrid.Size = New System.Drawing.Size(181, 108)
        Me.picGrid.TabIndex = 56
        '
        'txtEdit
        '
        Me.txtEdit.Location = New System.Drawing.Point(47, 45)
        Me.txtEdit.Name = "txtEdit"
        Me.txtEdit.Size = New System.Drawing.Size(38, 19)
        Me.txtEdit.TabIndex = 50
        '
        'picMENU
        '
        Me.picMENU.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picMENU.Location = New System.Drawing.Point(86, 287)
        Me.picMENU.Name = "picMENU"
        Me.picMENU.Size = New System.Drawing.Size(238, 49)
        Me.picMENU.TabIndex = 60
        '
        'picTool
        '
        Me.picTool.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picTool.Location = New System.Drawing.Point(296, 72)
        Me.picTool.Name = "picTool"
        Me.picTool.Size = New System.Drawing.Size(162, 41)
        Me.picTool.TabIndex = 61
        '
        'cmdITEM
        '
        Me.cmdITEM.Location = New System.Drawing.Point(400, 237)
        Me.cmdITEM.Name = "cmdITEM"
        Me.cmdITEM.Size = New System.Drawing.Size(35, 79)
        Me.cmdITEM.TabIndex = 62
        Me.cmdITEM.Text = "Button1"
        Me.cmdITEM.UseVisualStyleBackColor = True
        '
        'picHelpFrame
        '
        Me.picHelpFrame.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picHelpFrame.Controls.Add(Me.cmdSubHelp)
        Me.picHelpFrame.Controls.Add(Me.lblOnePtHelp)
        Me.picHelpFrame.Location = New System.Drawing.Point(61, 71)
        Me.picHelpFrame.Name = "picHelpFrame"
        Me.picHelpFrame.Size = New System.Drawing.Size(197, 43)
        Me.picHelpFrame.TabIndex = 63
        '
        'cmdSubHelp
        '
        Me.cmdSubHelp.Location = New System.Drawing.Point(139, 6)
        Me.cmdSubHelp.Name = "cmdSubHelp"
        Me.cmdSubHelp.Size = New System.Drawing.Size(50, 30)
        Me.cmdSubHelp.TabIndex = 2
        Me.cmdSubHelp.Text = "Button1"
        Me.cmdSubHelp.UseVisualStyleBackColor = True
        '
        'lblOnePtHelp
        '
        Me.lblOnePtHelp.Location = New System.Drawing.Point(6, 12)
        Me.lblOnePtHelp.Name = "lblOnePtHelp"
        Me.lblOnePtHelp.Size = New System.Drawing.Size(71, 12)
        Me.lblOnePtHelp.TabIndex = 0
        Me.lblOnePtHelp.Text = "lblOnePtHelp"
        '
        'picAccSel
        '
        Me.picAccSel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picAccSel.Controls.Add(Me.lblAccName)
        Me.picAccSel.Controls.Add(Me.cmdAccSel)
        Me.picAccSel.Location = New System.Drawing.Point(46, 377)
        Me.picAccSel.Name = "picAccSel"
        Me.picAccSel.Size = New System.Drawing.Size(93, 39)
        Me.picAccSel.TabIndex = 64
        '
        'lblAccName
        '
        Me.lblAccName.AutoSize = True
        Me.lblAccName.Location = New System.Drawing.Point(55, 6)
        Me.lblAccName.Name = "lblAccName"
        Me.lblAccName.Size = New System.Drawing.Size(38, 12)
        Me.lblAccName.TabIndex = 1
        Me.lblAccName.Text = "Label1"
        Me.lblAccName.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdAccSel
        '
        Me.cmdAccSel.Location = New System.Drawing.Point(11, 8)
        Me.cmdAccSel.Name = "cmdAccSel"
        Me.cmdAccSel.Size = New System.Drawing.Size(44, 28)
        Me.cmdAccSel.TabIndex = 0
        Me.cmdAccSel.Text = "Button1"
        Me.cmdAccSel.UseVisualStyleBackColor = True
        '
        'stsDate
        '
        Me.stsDate.Location = New System.Drawing.Point(0, 435)
        Me.stsDate.Name = "stsDate"
        Me.stsDate.Size = New System.Drawing.Size(541, 22)
        Me.stsDate.TabIndex = 65
        Me.stsDate.Text = "StatusStrip1"
        '
        'cmdDiary
        '
        Me.cmdDiary.Location = New System.Drawing.Point(12, 378)
        Me.cmdDiary.Name = "cmdDiary"
        Me.cmdDiary.Size = New System.Drawing.Size(34, 36)
        Me.cmdDiary.TabIndex = 66
        Me.cmdDiary.Text = "ﾀﾞｲｱﾘｰ"
        Me.cmdDiary.UseVisualStyleBackColor = True
        '
        'picAccSel2
        '
        Me.picAccSel2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.picAccSel2.Location = New System.Drawing.Point(172, 368)
        Me.picAccSel2.Name = "picAccSel2"
        Me.picAccSel2.Size = New System.Drawing.Size(111, 47)
        Me.picAccSel2.TabIndex = 67
        Me.picAccSel2.TabStop = False
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(541, 457)
        Me.Controls.Add(Me.picAccSel2)
        Me.Controls.Add(Me.cmdDiary)
        Me.Controls.Add(Me.stsDate)
        Me.Controls.Add(Me.picAccSel)
        Me.Controls.Add(Me.lstITEM_1)
        Me.Controls.Add(Me.lstITEM_0)
        Me.Controls.Add(Me.cboShop)
        Me.Controls.Add(Me.cboBrkDn)
        Me.Controls.Add(Me.cboITEM_1)
        Me.Controls.Add(Me.cboITEM_0)
        Me.Controls.Add(Me.picHelpFrame)
        Me.Controls.Add(Me.cmdITEM)
        Me.Controls.Add(Me.picTool)
        Me.Controls.Add(Me.picMENU)
        Me.Controls.Add(Me.picGrid)
        Me.Controls.Add(Me.tlsSel)
        Me.Name = "frmMain"
        Me.Text = "Form1"
        CType(Me.Dgrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.picGrid.ResumeLayout(False)
        Me.picGrid.PerformLayout()
        Me.picHelpFrame.ResumeLayout(False)
        Me.picAccSel.ResumeLayout(False)
        Me.picAccSel.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    ''' <summary>
    ''' Reassigning a WithEvents field moves its Handles bindings to the new instance.
    ''' </summary>
    Friend WithEvents tlsSel As System.Windows.Forms.ToolStrip
    ''' <summary>
    ''' ToolTip1 is Public, while the other designer controls are Friend.
    ''' </summary>
    Public WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    ''' <summary>
    ''' Its property setup sits between ISupportInitialize BeginInit and EndInit, so the grid
    ''' applies those settings as one batch.
    ''' </summary>
    Friend WithEvents Dgrid As DataGrid205.DataGrid205
    ''' <summary>
    ''' Both item combo boxes use the Simple style, which shows the list all the time instead of a
    ''' drop-down.
    ''' </summary>
    Friend WithEvents cboITEM_0 As System.Windows.Forms.ComboBox
    Friend WithEvents cboITEM_1 As System.Windows.Forms.ComboBox
    Friend WithEvents lstITEM_0 As System.Windows.Forms.ListBox
    Friend WithEvents lstITEM_1 As System.Windows.Forms.ListBox
    Friend WithEvents cboBrkDn As System.Windows.Forms.ComboBox
    Friend WithEvents cboShop As System.Windows.Forms.ComboBox
    ''' <summary>
    ''' Dgrid and txtEdit are children of this panel, so their Location values are relative to it.
    ''' </summary>
    Friend WithEvents picGrid As System.Windows.Forms.Panel
    Friend WithEvents picMENU As System.Windows.Forms.Panel
    Friend WithEvents picTool As System.Windows.Forms.Panel
    Friend WithEvents cmdITEM As System.Windows.Forms.Button
    Friend WithEvents picHelpFrame As System.Windows.Forms.Panel
    Friend WithEvents cmdSubHelp As System.Windows.Forms.Button
    Friend WithEvents lblOnePtHelp As System.Windows.Forms.Label
    ''' <summary>
    ''' Its TabIndex of 50 matches cboITEM_0, but the two are in different containers, so tab order
    ''' does not clash.
    ''' </summary>
    Friend WithEvents txtEdit As System.Windows.Forms.TextBox
    ''' <summary>
    ''' The parent of lblAccName and cmdAccSel.
    ''' </summary>
    Friend WithEvents picAccSel As System.Windows.Forms.Panel
    Friend WithEvents cmdAccSel As System.Windows.Forms.Button
    Friend WithEvents lblAccName As System.Windows.Forms.Label
    Friend WithEvents stsDate As System.Windows.Forms.StatusStrip
    Friend WithEvents cmdDiary As System.Windows.Forms.Button
    ''' <summary>
    ''' Unlike picAccSel, this is a GroupBox. It has no child controls and is left out of tab order.
    ''' </summary>
    Friend WithEvents picAccSel2 As System.Windows.Forms.GroupBox

End Class
