' Exercises the shared form helpers on real WinForms controls and checks what they leave behind:
' colours given as OLE BGR integers, button setup, owner-drawn list selection, string measuring,
' the DOS-type key mode and the edit commands. Protected event methods are reached through the
' KeyBox subclass or by reflection, so the handlers the library hooks run without user input.
' Tests that change the shared Key205 or BtnBorderColOfst save them first and restore them in a
' Finally block, because later tests read the same values. Forms are shown before focus-dependent
' calls, since focus and the active control need a visible form.
Imports System.Reflection
Imports QuataNo.BaseLib205

''' <summary>BaseLib205 form, button, colour, key and edit helpers (MiscSubs205).</summary>
Public Class BaseLib205FormTests

    ''' <summary>A text box whose events the test can raise.</summary>
    Private Class KeyBox : Inherits TextBox
        ''' <summary>
        ''' Raises the protected OnKeyDown and returns the event args, so the test can read the
        ''' Handled and SuppressKeyPress values the library handlers set.
        ''' </summary>
        Public Function Down(ByVal k As Keys) As KeyEventArgs
            Dim e As New KeyEventArgs(k)
            OnKeyDown(e)
            Return e
        End Function
        ''' <summary>
        ''' Same as Down for key presses, letting the overwrite-mode selection be checked after a
        ''' printable character arrives.
        ''' </summary>
        Public Function Press(ByVal c As Char) As KeyPressEventArgs
            Dim e As New KeyPressEventArgs(c)
            OnKeyPress(e)
            Return e
        End Function
        Public Sub Entered()
            OnEnter(EventArgs.Empty)
        End Sub
    End Class

    <Fact> Public Sub OleColoursAreBgrAndMinusTwoLeavesTheColour()
        Dim l As New Label With {.ForeColor = Color.Green}
        ' &HFF0000 is BGR, so its high byte is blue; the -2 fore colour leaves the label's green
        ' untouched.
        SetColorFromOle(l, -2, &HFF0000)
        Assert.Equal({Color.Green.ToArgb(), Color.Blue.ToArgb()}, {l.ForeColor.ToArgb(), l.BackColor.ToArgb()})

        ' -1 style means ButtonStyle, -1 alignments and -2 colours are kept.
        Dim b As New Button With {.ImageAlign = ContentAlignment.TopCenter, .BackColor = Color.Green, .FlatStyle = FlatStyle.System}
        b.FlatAppearance.MouseDownBackColor = Color.Green
        ' &HFF in the low byte is red in BGR order, and the two -2 arguments keep the green
        ' already set on the back and the mouse-down colour.
        InitialSetButton(b, &HFF, -2, CType(-1, FlatStyle), &HFFFFFF, -2, CType(-1, ContentAlignment), ContentAlignment.BottomCenter)
        Assert.Equal(ButtonStyle, b.FlatStyle)
        Assert.Equal({Color.Red.ToArgb(), Color.Green.ToArgb(), Color.White.ToArgb(), Color.Green.ToArgb()},
                     {b.ForeColor.ToArgb(), b.BackColor.ToArgb(), b.FlatAppearance.MouseOverBackColor.ToArgb(), b.FlatAppearance.MouseDownBackColor.ToArgb()})
        Assert.Equal({ContentAlignment.TopCenter, ContentAlignment.BottomCenter}, {b.ImageAlign, b.TextAlign})

        ' The default text box keeps its place and colours, and takes the library border.
        Dim t As New TextBox With {.Left = 78, .Top = 14, .BackColor = Color.Green, .BorderStyle = BorderStyle.None}
        ' The two zero offsets and the -2 colours keep the box at 78,14 with its green back; only
        ' the border style is replaced.
        SetDefaultTextBox(t, 0, 0, -2, -2)
        Assert.Equal({78, 14, Color.Green.ToArgb()}, {t.Left, t.Top, t.BackColor.ToArgb()})
        Assert.Equal(TextBoxStyle, t.BorderStyle)
    End Sub

    <Fact> Public Sub ButtonBorderIsTheBackDarkenedByTheSharedOffset()
        Dim cs As ColorStrct
        cs.Initialize()
        ' BtnBorderColOfst is shared by every button helper, so it is restored in Finally even if
        ' an assertion fails.
        Dim saved As Integer = BtnBorderColOfst
        Try
            Dim b As New Button
            ' Monotone buttons take the light back; the border is each channel less the offset.
            SetBtnTPColor(b, cs)
            Assert.Equal({cs.LightBack, &HD6DDDD, cs.ButtonMouseOver}, {ColorTranslator.ToOle(b.BackColor),
                         ColorTranslator.ToOle(b.FlatAppearance.BorderColor), ColorTranslator.ToOle(b.FlatAppearance.MouseOverBackColor)})
            ' The larger offset the forms set for a while gives a darker border; channels stop at 0.
            BtnBorderColOfst = &H505050
            SetBtnTPColor(b, cs, &H603030, &H502020)
            ' The border takes &H50 from each channel of &H603030: &H60 becomes &H10, and each
            ' &H30 would go below zero, so it stops at 0, giving &H100000.
            Assert.Equal({&H603030, &H100000, &H502020}, {ColorTranslator.ToOle(b.BackColor),
                         ColorTranslator.ToOle(b.FlatAppearance.BorderColor), ColorTranslator.ToOle(b.FlatAppearance.MouseDownBackColor)})
            ' SetBtnBorder derives from the back colour set before it, unless given a colour.
            b.BackColor = ColorTranslator.FromOle(&HE0D8C8)
            SetBtnBorder(b, , 1)
            ' With no colour given, the border is the back &HE0D8C8 less &H50 per channel: E0
            ' gives 90, D8 gives 88 and C8 gives 78.
            Assert.Equal(&H908878, ColorTranslator.ToOle(b.FlatAppearance.BorderColor))
            SetBtnBorder(b, &H123456, 1)
            Assert.Equal(&H123456, ColorTranslator.ToOle(b.FlatAppearance.BorderColor))
        Finally
            BtnBorderColOfst = saved
        End Try
    End Sub

    <Fact> Public Sub SelectedListItemIsDrawnInTheSelectionColours()
        For Each box As ListControl In New ListControl() {New ListBox, New ComboBox}
            Dim items As IList = If(TypeOf box Is ListBox, CType(CType(box, ListBox).Items, IList), CType(box, ComboBox).Items)
            items.Add("食費") : items.Add("住居費")
            box.BackColor = Color.White
            ' The selected row is painted with &H773300, which read as BGR is red 00, green 33 and
            ' blue 77, as the pixel check below expects.
            SetBoxSelColor(box, -2, &H773300)
            ' The item height follows the font, also when the font changes afterwards.
            box.Font = New Font("ＭＳ ゴシック", 15)
            ' ListControl has no ItemHeight member, so it is read by reflection; ListBox and
            ' ComboBox each declare one.
            Dim ih As Integer = CInt(box.GetType().GetProperty("ItemHeight").GetValue(box, Nothing))
            Assert.Equal(box.Font.Height, ih)
            Using bmp As New Bitmap(100, 2 * ih), g As Graphics = Graphics.FromImage(bmp)
                ' OnDrawItem is protected, so it is invoked by reflection to paint row 0 as
                ' selected and row 1 as unselected into the bitmap.
                Dim draw As MethodInfo = box.GetType().GetMethod("OnDrawItem", BindingFlags.Instance Or BindingFlags.NonPublic)
                draw.Invoke(box, {New DrawItemEventArgs(g, box.Font, New Rectangle(0, 0, 100, ih), 0, DrawItemState.Selected)})
                draw.Invoke(box, {New DrawItemEventArgs(g, box.Font, New Rectangle(0, ih, 100, ih), 1, DrawItemState.None)})
                ' Pixels at x 98 sit near the right edge, clear of the item text, so they show
                ' only the back colour of each row.
                Assert.Equal({Color.FromArgb(0, &H33, &H77).ToArgb(), Color.White.ToArgb()},
                             {bmp.GetPixel(98, 1).ToArgb(), bmp.GetPixel(98, ih + 1).ToArgb()})
            End Using
        Next
    End Sub

    <Fact> Public Sub GetStringSizeGivesHeightThenWidthGrowingWithTheFont()
        Using f As New Form
            Dim h As Integer, w As Integer, hk As Integer, wk As Integer, h1 As Integer, w1 As Integer, h2 As Integer, w2 As Integer, hb As Integer, wb As Integer
            ' Results come back through the last two ByRef arguments, height first and then width.
            GetStringSize(f, "A", "ＭＳ ゴシック", 9, h, w)
            GetStringSize(f, "漢", "ＭＳ ゴシック", 9, hk, wk)
            GetStringSize(f, "AB", "ＭＳ ゴシック", 9, h1, w1)
            GetStringSize(f, "AB" & vbCrLf & "AB", "ＭＳ ゴシック", 9, h2, w2)
            GetStringSize(f, "A", "ＭＳ ゴシック", 15, hb, wb, FontStyle.Bold)
            ' A half-width "A" is taller than wide and narrower than a kanji; tight sizes, no GDI+ padding.
            Assert.True(h > w And wk > w, h & "x" & w & " " & wk)
            Using ft As New Font("ＭＳ ゴシック", 9)
                Assert.InRange(h, ft.Height - 1, ft.Height + 1)
            End Using
            ' Two lines are twice as high as one and as wide.
            Assert.InRange(h2, 2 * h1 - 1, 2 * h1 + 1)
            ' The line break adds height but no width, since both lines are "AB".
            Assert.Equal(w1, w2)
            Assert.True(hb > h And wb > w)
        End Using
    End Sub

    <Fact> Public Sub KeySet205OverwritesOnlyInDosTypeAndInsertToggles()
        ' Key205 is a shared structure; it is copied here and put back in Finally, so the key type
        ' and insert mode set below stay inside this test.
        Dim saved As KeyStrct = Key205
        Try
            Dim k As Short, s As Short
            Key205.Type = 0 : Key205.InsMode = False
            k = AscW("x"c) : s = 0
            ' With key type 0, a printable key leaves the flag at 0, so nothing is selected for
            ' overwriting.
            KeySet205(1, k, s)
            Assert.Equal(0S, s)
            ' DOS type: a printable key (also a DBCS code) selects the next character to replace.
            Key205.Type = 1
            For Each code As Short In New Short() {AscW("x"c), -30017S}
                k = code : s = 0
                ' -30017 is passed as the example double-byte code; like "x", it comes back
                ' unchanged with the flag set to 1.
                KeySet205(1, k, s)
                Assert.Equal({code, 1S}, {k, s})
            Next
            k = 8 : s = 0
            ' Backspace (8) is not printable, so the flag stays 0 even in DOS type.
            KeySet205(1, k, s)
            Assert.Equal(0S, s)
            ' Insert switches to insert mode and is used up; Shift+Insert is not.
            k = Keys.Insert : s = 1
            KeySet205(2, k, s)
            Assert.False(Key205.InsMode)
            k = Keys.Insert : s = 0
            ' Without Shift, Insert switches InsMode on and clears the key to 0, so it is not
            ' passed on.
            KeySet205(2, k, s)
            Assert.True(Key205.InsMode)
            Assert.Equal(0S, k)
            k = AscW("x"c) : s = 0
            ' In insert mode, a printable key no longer selects a character to replace.
            KeySet205(1, k, s)
            Assert.Equal(0S, s)
        Finally
            Key205 = saved
        End Try
    End Sub

    <Fact> Public Sub InputBoxHandlersFollowTheKeyType()
        Dim saved As KeyStrct = Key205
        Try
            Using f As New Form
                Dim t1 As New KeyBox With {.Text = "ABC"}, t2 As New KeyBox
                f.Controls.AddRange({t1, t2})
                f.Show()
                ' Hooked twice, the handlers still run once.
                SetInBoxHandler(t1, True, True, True)
                ' Hooking the same box a second time must not add the handlers again; the one-run
                ' results below depend on that.
                SetInBoxHandler(t1, True, True, True)

                Key205.Type = 0
                t1.Entered()
                ' Key type 0 selects all three characters on entry, and Insert is not handled.
                Assert.Equal({0, 3}, {t1.SelectionStart, t1.SelectionLength})
                Assert.False(t1.Down(Keys.Insert).Handled)

                Key205.Type = 1 : Key205.InsMode = False
                ' In DOS type the caret goes to the start with nothing selected, and the typed "x"
                ' then selects the one character it will overwrite.
                t1.Entered()
                Assert.Equal({0, 0}, {t1.SelectionStart, t1.SelectionLength})
                t1.Press("x"c)
                Assert.Equal(1, t1.SelectionLength)
                Assert.True(t1.Down(Keys.Insert).Handled)
                Assert.True(Key205.InsMode)
                ' [Enter] moves to the next field.
                t1.Focus()
                Dim e As KeyEventArgs = t1.Down(Keys.Enter)
                ' DoEvents runs the pending window messages, so the focus move started by Enter is
                ' finished before t2 is checked.
                Application.DoEvents()
                Assert.True(e.SuppressKeyPress)
                Assert.True(t2.Focused)
            End Using
        Finally
            Key205 = saved
        End Try
    End Sub

    <Fact> Public Sub FkeyToButtonClicksOnlyAUsableButton()
        Using f As New Form
            Dim ok As New Button, off As New Button With {.Enabled = False}
            Dim clicks As String = ""
            AddHandler ok.Click, Sub() clicks &= "ok"
            AddHandler off.Click, Sub() clicks &= "off"
            f.Controls.AddRange({ok, off})
            f.Show()
            Dim e1 As New KeyEventArgs(Keys.F12), e2 As New KeyEventArgs(Keys.F2)
            ' F12 clicks the enabled button, while F2 on the disabled button clicks nothing.
            FkeyToButton(ok, e1)
            FkeyToButton(off, e2)
            ' The key goes no further either way.
            Assert.Equal("ok", clicks)
            Assert.True(e1.SuppressKeyPress And e2.SuppressKeyPress)
        End Using
    End Sub

    <Fact> Public Sub EditCommandsActOnTheActiveTextControl()
        Using f As New Form
            Dim t As New TextBox With {.Text = "Hello"}
            Dim c As New ComboBox With {.Top = 30}
            Dim r As New RichTextBox With {.Top = 60}
            Dim g As New DataGridView With {.Top = 160, .ColumnCount = 1}
            f.Controls.AddRange({t, c, r, g})
            f.Show()
            t.Focus() : t.Select(0, 4)
            ' "Hell" (the first four characters) is cut to the clipboard, leaving "o".
            EditCut(f)
            Assert.Equal("o", t.Text)
            c.Focus()
            EditPaste(f)
            ' The paste goes to the combo box because it now has focus, not to the form's first
            ' text box.
            Assert.Equal("Hell", c.Text)
            c.Select(1, 2)
            ' The copied "el" (two characters from index 1) replaces the clipboard and is what the
            ' grid cell receives below.
            EditCopy(f)
            ' The grid's editing control takes the paste.
            g.Focus() : g.CurrentCell = g(0, 0) : g.BeginEdit(True)
            ' Passing the grid rather than the form still reaches its editing control once a cell
            ' is in edit mode.
            EditPaste(g)
            Assert.Equal("el", g.EditingControl.Text)
            ' Undo and redo on the diary's rich text box.
            r.Focus()
            r.SelectedText = "abc"
            EditUndo(r)
            Assert.Equal("", r.Text)
            EditRedo(r)
            Assert.Equal("abc", r.Text)
        End Using
    End Sub

    <Fact> Public Sub CenteringPlacesFormsAndControls()
        Using p As New Form With {.StartPosition = FormStartPosition.Manual, .Bounds = New Rectangle(100, 100, 600, 400)},
              d As New Form With {.Size = New Size(200, 100)}
            CenterForm2(d, p)
            Assert.Equal(FormStartPosition.Manual, d.StartPosition)
            ' The dialog is centred on the parent's bounds: 100 + (600 − 200) / 2 = 300 and 100 +
            ' (400 − 100) / 2 = 250.
            Assert.Equal(New Point(300, 250), d.Location)
            ' Alone, or as the first of a row 150 wide.
            p.ClientSize = New Size(500, 300)
            Dim b As New Button With {.Width = 50}
            p.Controls.Add(b)
            ' A zero row width centres the control alone: (500 − 50) / 2 = 225.
            CenteringCtrl(b, 0)
            Assert.Equal(225, b.Left)
            ' With a row 150 wide, the control is the row's left end: (500 − 150) / 2 = 175.
            CenteringCtrl(b, 150)
            Assert.Equal(175, b.Left)
        End Using
    End Sub
End Class
