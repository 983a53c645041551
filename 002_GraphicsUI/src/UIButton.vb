''' <summary>
''' Draws a flat button with its own border and white text in place of most of the base appearance.
''' Setting BackColor derives the border, hover and pressed colours from it, while FlatStyle and
''' ForeColor ignore writes. OnPaint lets the base class draw the background and image with Text
''' hidden through m_Painting, then draws a one-pixel border and the text itself. The text is split
''' into two lines when ExtraText is set. Values and StateCommon hand out lightweight wrappers that
''' forward to this button.
''' </summary>
Public Class UIButton
    Inherits Button

    ''' <summary>
    ''' True only while the base OnPaint runs, so the Text getter returns an empty string and the
    ''' base class draws no text of its own.
    ''' </summary>
    Dim m_Painting As Boolean = False
    Protected m_Multiplier As Single = 1.5
    Protected m_BorderColor As Color
    Public Sub New()
        MyBase.FlatStyle = Windows.Forms.FlatStyle.Flat
        MyBase.ForeColor = Color.White
        Me.FlatAppearance.BorderSize = 0
        SetColor(Color.FromArgb(64, 75, 86))
    End Sub

    Protected Overridable Sub SetColor(ByVal c As Color)
        MyBase.BackColor = c
        ' The border, hover and pressed colours are the base colour times m_Multiplier, clamped,
        ' so the default (64, 75, 86) gives (96, 112, 129).
        m_BorderColor = UIFramework.Brighten(c, m_Multiplier)
        Me.FlatAppearance.MouseOverBackColor = UIFramework.Brighten(c, m_Multiplier)
        Me.FlatAppearance.MouseDownBackColor = UIFramework.Brighten(c, m_Multiplier)
    End Sub

    ''' <summary>
    ''' Shadowed with an ignored setter so the style set in the constructor stays Flat.
    ''' </summary>
    Public Shadows Property FlatStyle As FlatStyle
        Get
            Return MyBase.FlatStyle
        End Get
        Set(value As FlatStyle)
            'nop
        End Set
    End Property

    Public Overrides Property BackColor As System.Drawing.Color
        Get
            Return MyBase.BackColor
        End Get
        Set(value As System.Drawing.Color)
            SetColor(value)
        End Set
    End Property
    Public Overrides Property ForeColor As System.Drawing.Color
        Get
            Return MyBase.ForeColor
        End Get
        Set(value As System.Drawing.Color)
            'nop
        End Set
    End Property

    Public Property PaletteMode As Integer
        Get
            Return 0
        End Get
        Set(value As Integer)
            'nop
        End Set
    End Property

    ''' <summary>
    ''' Each read builds a new stateless wrapper, and writes through it go straight to this button.
    ''' </summary>
    Public ReadOnly Property Values As UIButtonValues
        Get
            Return New UIButtonValues(Me)
        End Get
    End Property
    Public ReadOnly Property StateCommon As UIButtonState
        Get
            Return New UIButtonState(Me)
        End Get
    End Property

    Protected Overrides Sub OnPaint(ByVal pevent As System.Windows.Forms.PaintEventArgs)
        DrawBorderAndBackground(pevent)
        If Not String.IsNullOrEmpty(m_ExtraText) Then
            Dim c As Rectangle = ClientRectangle
            ' A 40-pixel-high button gives a top half of height 20 for Text and a bottom half
            ' starting at Y 20 for ExtraText.
            c.Height /= 2
            DrawText(pevent.Graphics, c)
            c.Y += c.Height
            Using lower As New Font(FontFamily.GenericSansSerif, 8.25, FontStyle.Regular)
                DrawText(pevent.Graphics, c, lower, m_ExtraText, True, TextAlign)
            End Using
        Else
            DrawText(pevent.Graphics, ClientRectangle)
        End If
    End Sub

    Protected Sub DrawBorderAndBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)
        m_Painting = True
        MyBase.OnPaint(pevent)
        m_Painting = False
        Using p As New Pen(m_BorderColor)
            Dim r As Rectangle = ClientRectangle
            ' Shrinking by one keeps the right and bottom edges of the outline inside the client
            ' area, since DrawRectangle covers width plus one pixels.
            r.Width -= 1
            r.Height -= 1
            pevent.Graphics.DrawRectangle(p, r)
        End Using
    End Sub

    Protected Overridable Sub DrawText(ByVal g As Graphics, ByVal c As Rectangle)
        DrawText(g, c, Font, Text, True, TextAlign)
    End Sub
    Protected Sub DrawText(ByVal g As Graphics, ByVal c As Rectangle, ByVal f As Font, ByVal value As String, ByVal clearType As Boolean, ByVal align As ContentAlignment)
        If clearType Then
            g.TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit
        Else
            g.TextRenderingHint = Drawing.Text.TextRenderingHint.SingleBitPerPixelGridFit
        End If
        ' Compatible rendering uses GDI+ DrawString with a StringFormat; otherwise GDI
        ' TextRenderer is used, and only that path shifts the text 32 pixels right when an Image
        ' is set.
        If UseCompatibleTextRendering Then
            Using sf As New StringFormat()
                ' Maps the ContentAlignment to horizontal and then vertical alignment: anything
                ' not centre or left is treated as right, and anything not middle or bottom as
                ' top.
                Select Case align
                    Case ContentAlignment.BottomCenter, ContentAlignment.MiddleCenter, ContentAlignment.TopCenter
                        sf.Alignment = StringAlignment.Center
                    Case ContentAlignment.BottomLeft, ContentAlignment.MiddleLeft, ContentAlignment.TopLeft
                        sf.Alignment = StringAlignment.Near
                    Case Else ' right
                        sf.Alignment = StringAlignment.Far
                End Select
                Select Case align
                    Case ContentAlignment.MiddleCenter, ContentAlignment.MiddleLeft, ContentAlignment.MiddleRight
                        sf.LineAlignment = StringAlignment.Center
                    Case ContentAlignment.BottomCenter, ContentAlignment.BottomLeft, ContentAlignment.BottomRight
                        sf.LineAlignment = StringAlignment.Far
                    Case Else
                        sf.LineAlignment = StringAlignment.Near
                End Select
                g.DrawString(value, f, Brushes.White, New RectangleF(c.X, c.Y, c.Width, c.Height), sf)
            End Using
        Else
            Dim tf As TextFormatFlags
            Select Case align
                Case ContentAlignment.TopCenter, ContentAlignment.MiddleCenter, ContentAlignment.BottomCenter
                    tf = tf Or TextFormatFlags.HorizontalCenter
                Case ContentAlignment.TopLeft, ContentAlignment.MiddleLeft, ContentAlignment.BottomLeft
                    tf = tf Or TextFormatFlags.Default ' makes left alignment
                Case Else
                    tf = tf Or TextFormatFlags.Right
            End Select
            Select Case align
                Case ContentAlignment.MiddleLeft, ContentAlignment.MiddleCenter, ContentAlignment.MiddleRight
                    tf = tf Or TextFormatFlags.VerticalCenter
                Case ContentAlignment.BottomLeft, ContentAlignment.BottomCenter, ContentAlignment.BottomRight
                    tf = tf Or TextFormatFlags.Bottom
                Case Else
                    tf = tf Or TextFormatFlags.Default
            End Select
            If Image IsNot Nothing Then
                '32 pixels to left
                c.X += 32
                c.Width -= 32
            End If
            TextRenderer.DrawText(g, value, f, c, Color.White, tf)
        End If
    End Sub

    Public Overrides Property Text As String
        Get
            If m_Painting Then
                Return ""
            Else
                Return MyBase.Text
            End If
        End Get
        Set(value As String)
            MyBase.Text = value
        End Set
    End Property

    Dim m_ExtraText As String
    Public Property ExtraText As String
        Get
            Return m_ExtraText
        End Get
        Set(value As String)
            m_ExtraText = value
            ' Invalidate forces a repaint so the second line appears or disappears at once.
            Invalidate()
        End Set
    End Property

End Class
