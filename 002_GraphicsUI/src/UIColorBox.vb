' Draws a hue/saturation picker: a 360x255 bitmap built once through HSVA.ToColor, stretched over
' the control, with a crosshair at the current colour. A click, or a move with the left button
' held, maps the mouse point back to a bitmap pixel. That pixel becomes the colour, keeping the
' current alpha, and ColorChanged is raised. Setting Color from code only repaints.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Windows.Forms

Public Class UIColorBox
    Inherits Control
    Private m_Colors As Bitmap
    Public Event ColorChanged(ByVal sender As Object, ByVal e As EventArgs)
    Protected Sub OnColorChanged()
        RaiseEvent ColorChanged(Me, EventArgs.Empty)
    End Sub
    Private m_Color As Color

    ''' <summary>
    ''' Hue runs along X at one column per degree, and saturation runs down Y.
    ''' </summary>
    Private m_BitmapSize As New Size(360, 255)

    Public Sub New()
        ' Double buffering with all painting done in OnPaint avoids flicker when the crosshair
        ' moves.
        MyBase.SetStyle(ControlStyles.DoubleBuffer Or ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint, True)
        Call SetupBitmap()
    End Sub

    Public Property Color() As Color
        Get
            Return m_Color
        End Get
        Set(ByVal value As Color)
            ' Repaints only on a real change; setting the colour from code never raises
            ' ColorChanged.
            If m_Color <> value Then
                m_Color = value
                Invalidate()
            End If
        End Set
    End Property

    Protected Overrides Sub OnMouseClick(ByVal e As MouseEventArgs)
        Call SetMouseColor(e)
    End Sub

    ''' <summary>
    ''' The point is scaled from control size to bitmap size. For example, a click at (90,50) on a
    ''' 180x100 control gives (180, 127.5), so pixel (180,127) is read: hue 180 with saturation
    ''' 127/255.
    ''' </summary>
    Private Sub SetMouseColor(ByVal e As MouseEventArgs)
        Dim sz As Size = Size
        Dim pos As New PointF(CSng(e.X), CSng(e.Y))
        pos.X = pos.X / sz.Width
        pos.Y = pos.Y / sz.Height
        pos.X = pos.X * m_BitmapSize.Width
        pos.Y = pos.Y * m_BitmapSize.Height
        ' The clamp is needed because X equal to Width would index column 360. Dragging can also
        ' report points outside the control. The pixel taken is the one the point lies in.
        If pos.X >= m_BitmapSize.Width Then pos.X = m_BitmapSize.Width - 1
        If pos.Y >= m_BitmapSize.Height Then pos.Y = m_BitmapSize.Height - 1
        If pos.X < 0 Then pos.X = 0
        If pos.Y < 0 Then pos.Y = 0
        Dim col As Color = m_Colors.GetPixel(CInt(Math.Floor(pos.X)), CInt(Math.Floor(pos.Y)))
        ' The bitmap is fully opaque, so the alpha of the existing colour is carried over.
        col = Color.FromArgb(CInt(m_Color.A), CInt(col.R), CInt(col.G), CInt(col.B))
        Me.Color = col
        ' This is raised even when the picked pixel equals the current colour.
        OnColorChanged()
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Call SetMouseColor(e)
        End If
    End Sub

    Private Sub SetupBitmap()
        Dim sz As Size = m_BitmapSize

        Dim b As Bitmap = New Bitmap(sz.Width, sz.Height)

        For x As Integer = 0 To sz.Width - 1
            Dim col As New HSVA
            col.A = 1
            col.H = x
            col.V = 1
            For y As Integer = 0 To sz.Height - 1
                ' Rows 0..254 give saturation from 0 up to 254/255 at full value, so every pixel
                ' is the brightest form of its hue.
                col.S = CSng(y / 255)
                Dim c As Color = col.ToColor
                b.SetPixel(x, y, c)
            Next
        Next

        m_Colors = b
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim sz As Size = Size

        e.Graphics.DrawImage(m_Colors, New Rectangle(Point.Empty, sz))

        Dim pos As PointF = PointF.Empty
        ' The crosshair uses only hue and saturation, so value is not shown. Pure red (H 0, S 1)
        ' on a 180x100 control lands at (0,100), and grays land at the top-left because GetHue and
        ' S are both 0.
        Dim hsv As HSVA = HSVA.FromColor(m_Color)
        pos.X = hsv.H / 360
        pos.Y = hsv.S
        pos.X = pos.X * sz.Width
        pos.Y = pos.Y * sz.Height

        Dim p1 As New Point(CInt(pos.X), CInt(pos.Y))
        Dim p2 As New Point(CInt(pos.X), CInt(pos.Y))
        p1.X = p1.X - 5
        p2.X = p2.X + 5
        e.Graphics.DrawLine(Pens.Black, p1, p2)

        p1 = New Point(CInt(pos.X), CInt(pos.Y))
        p2 = New Point(CInt(pos.X), CInt(pos.Y))
        p1.Y = p1.Y - 5
        p2.Y = p2.Y + 5
        e.Graphics.DrawLine(Pens.Black, p1, p2)
    End Sub
End Class
