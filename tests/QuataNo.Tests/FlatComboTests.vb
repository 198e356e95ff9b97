Public Class FlatComboTests

    <Fact> Public Sub PaintDrawsFlatBorderAndButtonInCurrentColours()
        Using f As New Form
            f.StartPosition = FormStartPosition.Manual
            f.Location = Point.Empty
            Dim c As New FlatCombo.FlatComboBox
            c.DropDownStyle = ComboBoxStyle.DropDownList
            c.Items.Add("Apple")
            c.SelectedIndex = 0
            c.SetBounds(10, 40, 120, 0, BoundsSpecified.Location Or BoundsSpecified.Width)
            Dim red As Color = Color.FromArgb(255, 0, 0), blue As Color = Color.FromArgb(0, 0, 255), lime As Color = Color.FromArgb(0, 255, 0)
            c.BackColor = lime
            c.ForeColor = Color.Magenta
            ' The text box takes the focus, so the list text is drawn without highlight.
            f.Controls.AddRange({New TextBox, c})
            f.Show()
            Capture(c)
            ' Border and button colours set after the first paint must show on the next one.
            c.BorderColor = red
            c.ButtonColor = blue
            c.ButtonForeColor = Color.Yellow
            Dim b As Bitmap = Capture(c)
            Dim w As Integer = b.Width, h As Integer = b.Height, bw As Integer = SystemInformation.VerticalScrollBarWidth + SystemInformation.Border3DSize.Width - 2
            Assert.Equal({red, red, red, lime, blue},
                         {Px(b, 0, 0), Px(b, w - bw - 1, h \ 2), Px(b, w - 1, h - 1), Px(b, 1, 1), Px(b, w - 3, 2)})
            ' The arrow's glyph in Marlett (fonts-wine, linked in by .ci/run), antialiased: yellowish pixels.
            Assert.True(Count(b, New Rectangle(w - bw, 1, bw - 1, h - 2), Color.Yellow, 128) > 0, "arrow")
            Assert.True(Count(b, New Rectangle(2, 2, w - bw - 4, h - 4), Color.Magenta) > 0, "text")
            ' With the focus the text area is highlighted.
            c.Focus()
            Assert.Equal(Color.FromArgb(SystemColors.Highlight.ToArgb()), Px(Capture(c), 3, h \ 2))
        End Using
    End Sub

    ''' <summary>Lets the form paint, then copies the control from the screen: the flat look is
    ''' painted on WM_PAINT, which DrawToBitmap does not send.</summary>
    Private Shared Function Capture(ByVal c As Control) As Bitmap
        For i As Integer = 1 To 10
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Next
        Dim b As New Bitmap(c.Width, c.Height)
        Using g As Graphics = Graphics.FromImage(b)
            g.CopyFromScreen(c.PointToScreen(Point.Empty), Point.Empty, c.Size)
        End Using
        Return b
    End Function

    Private Shared Function Px(ByVal b As Bitmap, ByVal x As Integer, ByVal y As Integer) As Color
        Return Color.FromArgb(b.GetPixel(x, y).ToArgb())
    End Function

    Private Shared Function Count(ByVal b As Bitmap, ByVal r As Rectangle, ByVal col As Color, Optional ByVal tolerance As Integer = 0) As Integer
        Dim n As Integer = 0
        For y As Integer = r.Top To r.Bottom - 1
            For x As Integer = r.Left To r.Right - 1
                Dim p As Color = b.GetPixel(x, y)
                If Math.Abs(CInt(p.R) - col.R) <= tolerance AndAlso Math.Abs(CInt(p.G) - col.G) <= tolerance AndAlso Math.Abs(CInt(p.B) - col.B) <= tolerance Then n += 1
            Next
        Next
        Return n
    End Function
End Class
