Option Strict On
Imports System.ComponentModel
Public Class FlatComboBox

    Public Sub New()
        MyBase.New()

        InitializeComponent()
    End Sub

    Private Const WM_PAINT As Int32 = &HF
    Private m_BackColor As Color = SystemColors.Window
    Private m_BorderColor As Color = SystemColors.ControlDark
    Private m_ButtonColor As Color = SystemColors.Control
    Private m_ButtonForeColor As Color = SystemColors.ControlText
    ''' <summary>
    ''' This brush must exist before InitializeComponent runs, because the BackColor setter disposes
    ''' the old brush before replacing it.
    ''' </summary>
    Private brBackground As SolidBrush = New SolidBrush(MyBase.BackColor)
    Private brButton As SolidBrush = New SolidBrush(m_ButtonColor)
    Private brButtonText As SolidBrush = New SolidBrush(m_ButtonForeColor)
    Private brText As SolidBrush = New SolidBrush(SystemColors.WindowText)
    Private pnBorder As Pen = New Pen(m_BorderColor)
    Private fntArrow As Font = New Font("Marlett", 8)

    Public Overrides Property BackColor() As Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal Value As Color)
            'Set the value of the brBackground Brush that we use to fill the background rectangle
            'with our new selected back color.  Then re-draw the control to reflect the changes.
            brBackground.Dispose()
            brBackground = New SolidBrush(Value)
            MyBase.BackColor = Value
        End Set
    End Property

    Public Overrides Property ForeColor() As Color
        Get
            Return MyBase.ForeColor
        End Get
        Set(ByVal Value As Color)
            'Set the value of the brText Brush that we use to draw the text shown in the
            'DropDownList style when the combobox is not focused with our new
            'selected fore color.  Then re-draw the control to reflect the changes.
            brText.Dispose()
            brText = New SolidBrush(Value)
            MyBase.ForeColor = Value
        End Set
    End Property

    <Browsable(True), Category("Appearance")> Public Property BorderColor() As Color
        Get
            Return m_BorderColor
        End Get
        Set(ByVal Value As Color)
            'Set the value of the pnBorder Pen that we use to draw the border rectangle
            'with our new selected border color.  Then re-draw the control to reflect the changes.
            m_BorderColor = Value
            pnBorder.Dispose()
            pnBorder = New Pen(m_BorderColor)
            Invalidate()
        End Set
    End Property

    <Browsable(True), Category("Appearance")> Public Property ButtonColor() As Color
        Get
            Return m_ButtonColor
        End Get
        Set(ByVal Value As Color)
            'Set the value of the brButton Brush that we use to fill the button rectangle
            'with our new selected button color.  Then re-draw the control to reflect the changes.
            m_ButtonColor = Value
            brButton.Dispose()
            brButton = New SolidBrush(m_ButtonColor)
            Invalidate()
        End Set
    End Property

    <Browsable(True), Category("Appearance")> Public Property ButtonForeColor() As Color
        Get
            Return m_ButtonForeColor
        End Get
        Set(ByVal Value As Color)
            'Set the value of the brButtonText Brush that we use to draw the arrow
            'with our new selected button fore color.  Then re-draw the control to reflect the changes.
            m_ButtonForeColor = Value
            brButtonText.Dispose()
            brButtonText = New SolidBrush(m_ButtonForeColor)
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' The base call runs first so the stock combo box paints, then the flat look is drawn over it;
    ''' drawing before the call would be painted over.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As Message)
        'Call the original WndProc() function
        MyBase.WndProc(m)

        'After the original painting, draw our own flat look over the control.
        If m.Msg = WM_PAINT Then

            ' Painting here happens outside OnPaint, so there is no PaintEventArgs and a Graphics
            ' is created and disposed at the end.
            Dim g As Graphics = CreateGraphics()
            ' For example, a scroll bar width of 17 and a 3D border width of 2 give a 17-pixel
            ' button.
            Dim sngButtonWidth As Short = CShort((SystemInformation.VerticalScrollBarWidth + SystemInformation.Border3DSize.Width) - 2)
            ' One pixel is taken off the width and height because DrawRectangle draws one pixel
            ' past them; without it the right and bottom border lines would fall outside the
            ' client area.
            Dim rf As RectangleF = New RectangleF(ClientRectangle.Left, ClientRectangle.Top, ClientRectangle.Width - (sngButtonWidth + 1), ClientRectangle.Height - 1)
            ' The button starts exactly where the text area ends, so both rectangles share one
            ' border line.
            Dim rfButton As RectangleF = New RectangleF(rf.Left + rf.Width, rf.Top, sngButtonWidth, rf.Height)

            g.FillRectangle(brBackground, rf)
            g.FillRectangle(brButton, rfButton)
            g.DrawRectangle(pnBorder, Rectangle.Ceiling(rf))
            g.DrawRectangle(pnBorder, Rectangle.Ceiling(rfButton))

            'If the combobox style is DropDownList then draw the selected item in the area
            'of the combobox inside the border
            If Me.DropDownStyle = ComboBoxStyle.DropDownList Then
                Dim sf As StringFormat = New StringFormat
                ' The text is inset by the 3D border size on each side; a 100-pixel area with a
                ' 2-pixel border leaves 96 pixels.
                Dim rtxt As RectangleF = New RectangleF(rf.Left + SystemInformation.Border3DSize.Width, rf.Top + SystemInformation.Border3DSize.Height, rf.Width - (SystemInformation.Border3DSize.Width * 2), rf.Height - (SystemInformation.Border3DSize.Height * 2))

                sf.Alignment = StringAlignment.Near
                sf.LineAlignment = StringAlignment.Center

                'Basically the combobox style has input focus and is not dropped down, 
                'so highlight the selected item like the normal combobox/listbox does
                If Me.Focused = True And Me.DroppedDown = False Then
                    ' These brushes are made on each paint and disposed below, since they follow
                    ' the current system colors.
                    Dim brFocus As SolidBrush = New SolidBrush(SystemColors.Highlight)
                    Dim brFocusText As SolidBrush = New SolidBrush(SystemColors.HighlightText)

                    g.FillRectangle(brFocus, rtxt)
                    g.DrawString(Me.Text, Me.Font, brFocusText, rtxt, sf)

                    brFocusText.Dispose()
                    brFocus.Dispose()
                Else
                    'Seeing as we are not in focus then just draw the selected item normally
                    g.DrawString(Me.Text, Me.Font, brText, rtxt, sf)
                End If
                sf.Dispose()
            End If

            'Draw the arrow character in the center of the button
            Dim sfButton As StringFormat = New StringFormat
            sfButton.Alignment = StringAlignment.Center
            sfButton.LineAlignment = StringAlignment.Center
            ' The glyph drawn depends on fntArrow, so changing that font changes what "6" shows.
            g.DrawString("6", fntArrow, brButtonText, rfButton, sfButton)
            sfButton.Dispose()

            g.Dispose()
        End If
    End Sub
End Class
