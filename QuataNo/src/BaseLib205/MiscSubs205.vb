' WinForms helpers for colouring, setting up buttons and text boxes, placing forms, handling keys
' and running edit commands. Colours arrive as OLE values, and -2 leaves that colour unchanged.
' SetBoxSelColor turns a ListBox or ComboBox to owner draw and records its selection colours in
' BoxSelColors. SelBox_DrawItem paints with those colours, SelBox_FontChanged keeps the item
' height matched to the font, and SelBox_Disposed drops the entry. SetInBoxHandler attaches the
' input handlers; the key handlers pass keys through KeySet205, which acts only when Key205.Type
' is 1. The edit commands first find the control that holds the text through EditTarget.
Namespace BaseLib205

    ' フォーム・ボタン・キー入力・編集コマンド
    ' 色の引数はすべて OLE(BGR) 値。-2 = その色は変更しない
    Public Module MiscSubs205

        ''' <summary>
        ''' Any other value, negative ones included, goes to ColorTranslator.FromOle.
        ''' </summary>
        Private Const NoColor As Integer = -2

        ' リスト・コンボの選択項目色(オーナードロー用)
        Private Class SelColorSet
            ''' <summary>
            ''' The defaults are the system highlight colours, so a call that sets only one colour
            ''' leaves the other at the system value.
            ''' </summary>
            Public Fore As Color = SystemColors.HighlightText
            Public Back As Color = SystemColors.Highlight
        End Class
        ''' <summary>
        ''' Keyed by the control itself. An entry is added at the same time its handlers are
        ''' attached, so later SetBoxSelColor calls only update the colours.
        ''' </summary>
        Private BoxSelColors As New Dictionary(Of Control, SelColorSet)

        '******************************
        '*      色の設定
        '******************************
        ' 前景色・背景色を OLE 値で設定(-2 はそのまま)
        Public Sub SetColorFromOle(ByVal Ctrl As Control, Optional ByVal ForeOle As Integer = -2, Optional ByVal BackOle As Integer = -2)
            With Ctrl
                If ForeOle <> NoColor Then .ForeColor = ColorTranslator.FromOle(ForeOle)
                If BackOle <> NoColor Then .BackColor = ColorTranslator.FromOle(BackOle)
            End With
        End Sub

        ' ListBox/ComboBox の選択項目の色(オーナードローで描く)
        Public Sub SetBoxSelColor(ByVal Box As Control, Optional ByVal ForeOle As Integer = -2, Optional ByVal BackOle As Integer = -2)
            Dim SC As SelColorSet = Nothing
            If Not BoxSelColors.TryGetValue(Box, SC) Then
                SC = New SelColorSet
                BoxSelColors.Add(Box, SC)
                AddHandler Box.Disposed, AddressOf SelBox_Disposed
                AddHandler Box.FontChanged, AddressOf SelBox_FontChanged
                If TypeOf Box Is ListBox Then
                    AddHandler CType(Box, ListBox).DrawItem, AddressOf SelBox_DrawItem
                ElseIf TypeOf Box Is ComboBox Then
                    AddHandler CType(Box, ComboBox).DrawItem, AddressOf SelBox_DrawItem
                End If
            End If
            If ForeOle <> NoColor Then SC.Fore = ColorTranslator.FromOle(ForeOle)
            If BackOle <> NoColor Then SC.Back = ColorTranslator.FromOle(BackOle)

            If TypeOf Box Is ListBox Then
                ' DrawMode is set on every call. OwnerDrawFixed makes DrawItem fire for each item
                ' at one shared height.
                CType(Box, ListBox).DrawMode = DrawMode.OwnerDrawFixed
            ElseIf TypeOf Box Is ComboBox Then
                CType(Box, ComboBox).DrawMode = DrawMode.OwnerDrawFixed
            End If
            ' Called directly so ItemHeight matches the current font now, not only after the next
            ' font change.
            SelBox_FontChanged(Box, EventArgs.Empty)
            Box.Invalidate()
        End Sub

        ' オーナードローの項目の高さはフォントに合わせる
        Private Sub SelBox_FontChanged(ByVal sender As Object, ByVal e As EventArgs)
            If TypeOf sender Is ListBox Then
                With CType(sender, ListBox)
                    ' Owner-drawn items otherwise keep their old height when the font grows.
                    .ItemHeight = .Font.Height
                End With
            ElseIf TypeOf sender Is ComboBox Then
                With CType(sender, ComboBox)
                    .ItemHeight = .Font.Height
                End With
            End If
        End Sub

        Private Sub SelBox_Disposed(ByVal sender As Object, ByVal e As EventArgs)
            ' The entry is dropped so the dictionary does not keep the disposed control.
            BoxSelColors.Remove(CType(sender, Control))
        End Sub

        Private Sub SelBox_DrawItem(ByVal sender As Object, ByVal e As DrawItemEventArgs)
            ' ListControl is the common base of ListBox and ComboBox.
            Dim Box As ListControl = CType(sender, ListControl)
            Dim SC As SelColorSet = Nothing
            Dim Fore As Color = Box.ForeColor
            Dim Back As Color = Box.BackColor

            ' Index -1 has no item to read, for example the edit area of an empty combo, so only
            ' the background is drawn.
            If e.Index < 0 Then
                e.DrawBackground()
                Exit Sub
            End If
            ' Stored colours replace the box colours only for a selected item of a registered box.
            If (e.State And DrawItemState.Selected) = DrawItemState.Selected AndAlso BoxSelColors.TryGetValue(Box, SC) Then
                Fore = SC.Fore
                Back = SC.Back
            End If
            Using Br As New SolidBrush(Back)
                e.Graphics.FillRectangle(Br, e.Bounds)
            End Using
            Dim Text As String
            If TypeOf Box Is ListBox Then
                ' GetItemText applies the same display rules as default drawing.
                Text = Box.GetItemText(CType(Box, ListBox).Items(e.Index))
            Else
                Text = Box.GetItemText(CType(Box, ComboBox).Items(e.Index))
            End If
            ' NoPrefix prints "&" literally instead of treating it as a mnemonic.
            TextRenderer.DrawText(e.Graphics, Text, e.Font, e.Bounds, Fore, _
                                  TextFormatFlags.Left Or TextFormatFlags.VerticalCenter Or TextFormatFlags.NoPrefix)
        End Sub

        ' OLE 色の各成分から Ofst の各成分を引く(0 で止める)
        Private Function OleOffset(ByVal Ole As Integer, ByVal Ofst As Integer) As Integer
            Dim i As Integer, c As Integer, r As Integer = 0
            For i = 0 To 2
                ' Each of the three low bytes is reduced separately and floored at 0, and the high
                ' byte is dropped. &HC0C0C0 minus &H202020 gives &HA0A0A0, while a byte of &H10
                ' minus &H20 becomes 0, so nothing borrows from the next component.
                c = ((Ole >> (i * 8)) And &HFF) - ((Ofst >> (i * 8)) And &HFF)
                If c < 0 Then c = 0
                r = r Or (c << (i * 8))
            Next
            Return r
        End Function

        '******************************
        '*      ボタンの設定
        '******************************
        ' 画像を上、文字を下にしたボタン(FkeySel:0=アイコン画像, 1,2=ファンクションキー画像)
        ' p5,p6 は呼び出し側の既定値(0,1)のみ
        Public Sub SetWtopButton(ByVal Btn As Button, ByVal Img As Image, ByVal Text As String, ByVal FkeySel As Short, Optional ByVal p5 As Short = 0, Optional ByVal p6 As Short = 1)
            ' Uses the image layout of ImgF 2; the block below switches to centred text when there
            ' is no image.
            SetDefaultButton(Btn, 2)
            With Btn
                .Image = Img
                .Text = Text
                If Img Is Nothing Then
                    .TextAlign = ContentAlignment.MiddleCenter
                Else
                    .ImageAlign = ContentAlignment.TopCenter
                    .TextAlign = ContentAlignment.BottomCenter
                End If
            End With
        End Sub

        ' ボタンの標準設定(ImgF:0=文字だけ, 2=画像付き(画像は呼び出し側で設定))
        Public Sub SetDefaultButton(ByVal Btn As Button, Optional ByVal ImgF As Short = 0, Optional ByVal ForeOle As Integer = -2, Optional ByVal BackOle As Integer = -2)
            With Btn
                .FlatStyle = ButtonStyle
                .Cursor = BtnCursorType
                ' UseVisualStyleBackColor is False so a set BackColor is actually painted.
                .UseVisualStyleBackColor = False
                If ImgF = 0 Then
                    .TextAlign = ContentAlignment.MiddleCenter
                Else
                    .ImageAlign = ContentAlignment.TopCenter
                    .TextAlign = ContentAlignment.BottomCenter
                End If
            End With
            ' Colours are applied last, and -2 keeps the current one.
            SetColorFromOle(Btn, ForeOle, BackOle)
        End Sub

        ' モノトーン(TAB型)ボタンの色設定
        ' Col1=背景色(-2 は CS.LightBack), Col2=マウスオーバー・押下色(-2 は CS の値)
        ' 縁の色は背景色から BtnBorderColOfst を引いた色。Flag は呼び出し側の既定値(1)のみ
        Public Sub SetBtnTPColor(ByVal Btn As Button, ByVal CS As ColorStrct, Optional ByVal Col1 As Integer = -2, Optional ByVal Col2 As Integer = -2, Optional ByVal Flag As Short = 1)
            Dim Back As Integer = CS.LightBack
            If Col1 <> NoColor Then Back = Col1
            With Btn
                .FlatStyle = FlatStyle.Flat
                .UseVisualStyleBackColor = False
                .ForeColor = ColorTranslator.FromOle(CS.ButtonFore)
                .BackColor = ColorTranslator.FromOle(Back)
                With .FlatAppearance
                    .BorderSize = 1
                    ' The border comes from the final Back, so it is always the face colour
                    ' reduced by BtnBorderColOfst.
                    .BorderColor = ColorTranslator.FromOle(OleOffset(Back, BtnBorderColOfst))
                    ' One Col2 serves both hover and pressed; otherwise CS supplies each
                    ' separately.
                    If Col2 <> NoColor Then
                        .MouseOverBackColor = ColorTranslator.FromOle(Col2)
                        .MouseDownBackColor = ColorTranslator.FromOle(Col2)
                    Else
                        .MouseOverBackColor = ColorTranslator.FromOle(CS.ButtonMouseOver)
                        .MouseDownBackColor = ColorTranslator.FromOle(CS.ButtonMouseDown)
                    End If
                End With
            End With
        End Sub

        ' ボタンの縁の色(-2 は背景色から BtnBorderColOfst を引いた色)。Flag は既定値(1)のみ
        Public Sub SetBtnBorder(ByVal Btn As Button, Optional ByVal BorderOle As Integer = -2, Optional ByVal Flag As Short = 1)
            Dim Col As Integer = BorderOle
            ' The colour is derived from the button's current BackColor, so set the background
            ' before calling this.
            If Col = NoColor Then Col = OleOffset(ColorTranslator.ToOle(Btn.BackColor), BtnBorderColOfst)
            With Btn.FlatAppearance
                .BorderSize = 1
                .BorderColor = ColorTranslator.FromOle(Col)
            End With
        End Sub

        ' ボタンの初期設定(Style -1 は ButtonStyle, 配置 -1 はそのまま)
        Public Sub InitialSetButton(ByVal Btn As Button, ByVal ForeOle As Integer, ByVal BackOle As Integer, Optional ByVal Style As FlatStyle = -1, Optional ByVal OverOle As Integer = -2, Optional ByVal DownOle As Integer = -2, Optional ByVal ImgAlign As ContentAlignment = -1, Optional ByVal TxtAlign As ContentAlignment = -1)
            With Btn
                ' -1 is not a FlatStyle member and is used here only as a marker; ImgAlign and
                ' TxtAlign use -1 the same way.
                If Style = -1 Then
                    .FlatStyle = ButtonStyle
                Else
                    .FlatStyle = Style
                End If
                .Cursor = BtnCursorType
                .UseVisualStyleBackColor = False
                ' ForeOle and BackOle must be given, but -2 still skips that colour.
                SetColorFromOle(Btn, ForeOle, BackOle)
                If OverOle <> NoColor Then .FlatAppearance.MouseOverBackColor = ColorTranslator.FromOle(OverOle)
                If DownOle <> NoColor Then .FlatAppearance.MouseDownBackColor = ColorTranslator.FromOle(DownOle)
                If ImgAlign <> -1 Then .ImageAlign = ImgAlign
                If TxtAlign <> -1 Then .TextAlign = TxtAlign
            End With
        End Sub

        '******************************
        '*      テキストボックスの設定
        '******************************
        ' テキストボックスの標準設定(p2,p3 は呼び出し側の既定値(0,0)のみ。位置は変えない)
        Public Sub SetDefaultTextBox(ByVal Box As TextBox, ByVal p2 As Integer, ByVal p3 As Integer, ByVal ForeOle As Integer, ByVal BackOle As Integer)
            ' Location and size are left untouched.
            Box.BorderStyle = TextBoxStyle
            SetColorFromOle(Box, ForeOle, BackOle)
        End Sub

        ' 文字の上下に余白を入れる
        ' Windows では EM_SETRECT(user32) で書式矩形を狭めるが、その API は Mono にはない。
        ' Mono の 1 行 TextBox は AutoSize=False でも高さをフォントに合わせた高さに戻し、
        ' 文字をその中に上下ほぼ均等に描くので、余白を入れた時とほぼ同じ見た目になる(近似)。
        ' 複数行の TextBox は呼ばれないので扱わない
        Public Sub TextBoxPadding(ByVal Box As TextBox, ByVal TopPad As Integer, ByVal BottomPad As Integer)
        End Sub

        '******************************
        '*      文字列の大きさ
        '******************************
        ' 文字列の表示サイズ(ピクセル)。5番目=高さ, 6番目=幅。GDI+ の余白を含まない
        Public Sub GetStringSize(ByVal Ctrl As Control, ByVal Text As String, ByVal FontName As String, ByVal FontSize As Single, ByRef Height As Integer, ByRef Width As Integer, Optional ByVal Style As FontStyle = FontStyle.Regular)
            ' Works on a copy of the typographic format, so GDI+'s usual extra padding is not
            ' measured. MeasureTrailingSpaces makes "ab  " wider than "ab".
            Dim SF As StringFormat = CType(StringFormat.GenericTypographic.Clone(), StringFormat)
            SF.FormatFlags = SF.FormatFlags Or StringFormatFlags.MeasureTrailingSpaces
            ' Ctrl only supplies the Graphics, and so the display resolution, for the measurement.
            Using F As New Font(FontName, FontSize, Style), G As Graphics = Ctrl.CreateGraphics()
                Dim Sz As SizeF = G.MeasureString(Text, F, New PointF(0, 0), SF)
                ' Rounding up ensures the text fits: 12.1 becomes 13.
                Height = CInt(Math.Ceiling(Sz.Height))
                Width = CInt(Math.Ceiling(Sz.Width))
            End Using
            SF.Dispose()
        End Sub

        '******************************
        '*      位置合わせ
        '******************************
        ' フォームを画面の中央に置く
        Public Sub CenterForm(ByVal Frm As Form)
            ' WorkingArea excludes the taskbar. A form 800 wide on a work area 1920 wide starting
            ' at 0 gets Left 560.
            Dim Area As Rectangle = Screen.FromRectangle(Frm.Bounds).WorkingArea
            With Frm
                ' Manual keeps Show from moving the form again.
                .StartPosition = FormStartPosition.Manual
                .Left = Area.Left + (Area.Width - .Width) \ 2
                .Top = Area.Top + (Area.Height - .Height) \ 2
            End With
        End Sub

        ' フォームを親フォームの中央に置く
        Public Sub CenterForm2(ByVal Frm As Form, ByVal Parent As Form)
            With Frm
                .StartPosition = FormStartPosition.Manual
                ' Uses the parent's outer bounds without clamping, so a larger child can extend
                ' off the screen.
                .Left = Parent.Left + (Parent.Width - .Width) \ 2
                .Top = Parent.Top + (Parent.Height - .Height) \ 2
            End With
        End Sub

        ' コントロールを親の横中央に置く(GroupWidth<>0 はその幅の並びを中央に)
        Public Sub CenteringCtrl(ByVal Ctrl As Control, ByVal GroupWidth As Integer)
            Dim W As Integer = GroupWidth
            If W = 0 Then W = Ctrl.Width
            ' Only Ctrl moves; other members of a group are placed by the caller. A client width
            ' of 600 with GroupWidth 300 gives Left 150.
            Ctrl.Left = (Ctrl.Parent.ClientSize.Width - W) \ 2
        End Sub

        ' Win32 GetSystemMetrics の代わり(4=タイトル高, 15=メニュー高, 33=枠の高さ)
        Public Function GetSystemMetrics(ByVal nIndex As Integer) As Integer
            Select Case nIndex
                Case 4
                    Return SystemInformation.CaptionHeight
                Case 15
                    Return SystemInformation.MenuHeight
                Case 33
                    Return SystemInformation.FrameBorderSize.Height
                ' Any other index gives 0 instead of an error.
                Case Else
                    Return 0
            End Select
        End Function

        '******************************
        '*      キー入力
        '******************************
        ' 入力ボックスに共通のイベント処理を付ける
        Public Sub SetInBoxHandler(ByVal Box As Control, ByVal EnterF As Boolean, ByVal KeyPressF As Boolean, ByVal KeyDownF As Boolean)
            With Box
                ' 二重に付かないよう、外してから付ける
                RemoveHandler .Enter, AddressOf InBox_Enter
                RemoveHandler .KeyPress, AddressOf InBox_KeyPress
                RemoveHandler .KeyDown, AddressOf InBox_KeyDown
                ' A False flag leaves that handler detached, so calling again with False removes
                ' it.
                If EnterF Then AddHandler .Enter, AddressOf InBox_Enter
                If KeyPressF Then AddHandler .KeyPress, AddressOf InBox_KeyPress
                If KeyDownF Then AddHandler .KeyDown, AddressOf InBox_KeyDown
            End With
        End Sub

        ' フォーカスを得たとき: DOSﾀｲﾌﾟは先頭にカーソル、それ以外は全選択
        Public Sub InBox_Enter(ByVal sender As Object, ByVal e As EventArgs)
            ' Selection properties are set late-bound on sender, because TextBoxBase and ComboBox
            ' share no base type that declares them.
            Dim Len1 As Integer
            If TypeOf sender Is TextBoxBase Then
                Len1 = CType(sender, TextBoxBase).TextLength
            ElseIf TypeOf sender Is ComboBox Then
                Len1 = CType(sender, ComboBox).Text.Length
            Else
                Exit Sub
            End If
            ' DOS type puts the caret at the start. Otherwise the whole text is selected so that
            ' typing replaces it.
            If Key205.Type = 1 Then
                sender.SelectionLength = 0
                sender.SelectionStart = 0
            Else
                sender.SelectionStart = 0
                sender.SelectionLength = Len1
            End If
        End Sub

        ' 文字入力: 上書きモードの処理
        Public Sub InBox_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
            If TypeOf sender Is ComboBox Then
                ' A DropDownList has no editable text.
                If CType(sender, ComboBox).DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList Then Exit Sub
            ElseIf Not TypeOf sender Is TextBoxBase Then
                Exit Sub
            End If
            ' Asc gives the code in the current ANSI code page; KeySet205 also treats negative
            ' codes as typed characters.
            Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
            Dim SelLen As Short = CShort(sender.SelectionLength)
            Dim OldLen As Short = SelLen

            ' In overwrite mode with nothing selected, typing "A" (65) comes back as SelLen 1,
            ' selecting the next character so the keystroke replaces it.
            KeySet205(1, KeyAscii, SelLen)
            ' 0 discards the keystroke.
            If KeyAscii = 0 Then
                e.Handled = True
            ElseIf SelLen <> OldLen Then
                sender.SelectionLength = SelLen
            End If
        End Sub

        ' キー押し下げ: Insert(DOSﾀｲﾌﾟ), [Enter]での項目移動(DOSﾀｲﾌﾟ)
        Public Sub InBox_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            Dim KeyCode As Short = CShort(e.KeyCode)
            ' The modifier bits of KeyData, &H10000, &H20000 and &H40000, become 1, 2 and 4 and
            ' add up, so Ctrl+Shift gives 3.
            Dim Shift As Short = CShort(e.KeyData \ &H10000)

            KeySet205(2, KeyCode, Shift)
            ' 0 means KeySet205 consumed the key, as with the Insert toggle.
            If KeyCode = 0 Then
                e.Handled = True
                Exit Sub
            End If
            ' In DOS type, a plain Enter not already handled moves to the next tab stop and wraps
            ' around. SuppressKeyPress keeps the Enter from reaching the control as a character.
            If Key205.Type = 1 AndAlso e.KeyCode = Keys.Enter AndAlso Shift = 0 AndAlso Not e.Handled Then
                Dim Ctrl As Control = CType(sender, Control)
                If Ctrl.FindForm() IsNot Nothing Then
                    Ctrl.FindForm().SelectNextControl(Ctrl, True, True, True, True)
                End If
                e.SuppressKeyPress = True
            End If
        End Sub

        ' キー入力の共通処理
        ' KeyType 1 (KeyPress): KeyCode=KeyAscii(0 で入力を捨てる), ShiftOrSel=選択長(戻り値を選択長に)
        ' KeyType 2 (KeyDown) : KeyCode=KeyCode(0 で処理済み), ShiftOrSel=Shift(1)/Ctrl(2)/Alt(4)
        Public Sub KeySet205(ByVal KeyType As Short, ByRef KeyCode As Short, ByRef ShiftOrSel As Short)
            If Key205.Type <> 1 Then Exit Sub                   'DOSﾀｲﾌﾟのみ
            Select Case KeyType
                Case 1
                    ' 上書きモード: 次の1文字を選択して、入力で置き換える
                    If Not Key205.InsMode AndAlso ShiftOrSel = 0 AndAlso (KeyCode >= 32 Or KeyCode < 0) AndAlso KeyCode <> 127 Then
                        ShiftOrSel = 1
                    End If
                Case 2
                    ' Insert で挿入／上書きの切り替え
                    If KeyCode = Keys.Insert AndAlso ShiftOrSel = 0 Then
                        Key205.InsMode = Not Key205.InsMode
                        KeyCode = 0
                    End If
            End Select
        End Sub

        ' ファンクションキー等をボタンのクリックにする(キーの振り分けは呼び出し側)
        Public Sub FkeyToButton(ByVal Btn As Button, ByVal e As KeyEventArgs)
            ' The key is swallowed even when the button is hidden or disabled.
            e.Handled = True
            e.SuppressKeyPress = True
            With Btn
                If .Visible And .Enabled Then
                    ' Focus moves to the button before the click is raised, as with a mouse click.
                    .Focus()
                    .PerformClick()
                End If
            End With
        End Sub

        '******************************
        '*      編集コマンド
        '******************************
        ' 編集の対象: コンテナは中のアクティブなコントロール、グリッドは編集中のコントロール
        Private Function EditTarget(ByVal Ctrl As Control) As Control
            ' Descends through nested containers to the innermost active control, and stops at a
            ' container with none.
            Do While TypeOf Ctrl Is ContainerControl
                If CType(Ctrl, ContainerControl).ActiveControl Is Nothing Then Exit Do
                Ctrl = CType(Ctrl, ContainerControl).ActiveControl
            Loop
            If TypeOf Ctrl Is DataGridView Then
                ' EditingControl is Nothing when no cell is being edited; the type checks in the
                ' callers then fail, and the command does nothing.
                Ctrl = CType(Ctrl, DataGridView).EditingControl
            End If
            Return Ctrl
        End Function

        ' 編集できるコンボボックスか
        Private Function EditCombo(ByVal Ctrl As Control) As ComboBox
            If TypeOf Ctrl Is ComboBox Then
                ' A DropDownList is excluded because its text cannot be edited.
                If CType(Ctrl, ComboBox).DropDownStyle <> System.Windows.Forms.ComboBoxStyle.DropDownList Then Return CType(Ctrl, ComboBox)
            End If
            Return Nothing
        End Function

        ' 切り取り(Mode は RichTextBox の時 1。書式ごと扱うのは RichTextBox 自身)
        Public Sub EditCut(ByVal Ctrl As Control, Optional ByVal Mode As Short = 0)
            Ctrl = EditTarget(Ctrl)
            If TypeOf Ctrl Is TextBoxBase Then
                ' TextBoxBase covers TextBox, RichTextBox and MaskedTextBox, plus grid text
                ' editors, which derive from TextBox.
                CType(Ctrl, TextBoxBase).Cut()
            ElseIf EditCombo(Ctrl) IsNot Nothing Then
                With EditCombo(Ctrl)
                    ' ComboBox has no Cut method, so the clipboard and SelectedText are used
                    ' directly. An empty selection is skipped.
                    If .SelectionLength > 0 Then
                        Clipboard.SetText(.SelectedText)
                        .SelectedText = ""
                    End If
                End With
            End If
        End Sub

        ' コピー
        Public Sub EditCopy(ByVal Ctrl As Control, Optional ByVal Mode As Short = 0)
            Ctrl = EditTarget(Ctrl)
            If TypeOf Ctrl Is TextBoxBase Then
                CType(Ctrl, TextBoxBase).Copy()
            ElseIf EditCombo(Ctrl) IsNot Nothing Then
                With EditCombo(Ctrl)
                    If .SelectionLength > 0 Then Clipboard.SetText(.SelectedText)
                End With
            End If
        End Sub

        ' 貼り付け
        Public Sub EditPaste(ByVal Ctrl As Control, Optional ByVal Mode As Short = 0)
            Ctrl = EditTarget(Ctrl)
            If TypeOf Ctrl Is TextBoxBase Then
                CType(Ctrl, TextBoxBase).Paste()
            ElseIf EditCombo(Ctrl) IsNot Nothing Then
                ' Setting SelectedText replaces the selection, or inserts at the caret when
                ' nothing is selected.
                If Clipboard.ContainsText() Then EditCombo(Ctrl).SelectedText = Clipboard.GetText()
            End If
        End Sub

        ' 元に戻す
        Public Sub EditUndo(ByVal Ctrl As Control)
            Ctrl = EditTarget(Ctrl)
            If TypeOf Ctrl Is TextBoxBase Then
                With CType(Ctrl, TextBoxBase)
                    ' CanUndo avoids an Undo with nothing recorded.
                    If .CanUndo Then .Undo()
                End With
            End If
        End Sub

        ' やり直し(RichTextBox のみ)
        Public Sub EditRedo(ByVal Ctrl As Control)
            Ctrl = EditTarget(Ctrl)
            ' Of these controls, only RichTextBox has Redo.
            If TypeOf Ctrl Is RichTextBox Then
                With CType(Ctrl, RichTextBox)
                    If .CanRedo Then .Redo()
                End With
            End If
        End Sub
    End Module

End Namespace
