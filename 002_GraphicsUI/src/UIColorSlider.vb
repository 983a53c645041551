
''' <summary>
''' A labelled horizontal slider from 0 to Maximum. Only a drag or click by the user raises
''' ValueChanged; setting Value from code does not.
''' </summary>
Public Class UIColorSlider
    Inherits Control

    Public Event ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
    Private m_Label As String = ""
    ''' <summary>
    ''' Kept at 1 or more by the setter, so SetMouseValue and OnPaint can divide by it.
    ''' </summary>
    Private m_Maximum As Integer = 100
    Private m_Value As Integer = 0
    Private Const LabelWidth As Integer = 16
    Private Const NumberWidth As Integer = 32

    Public Sub New()
        MyBase.SetStyle(ControlStyles.DoubleBuffer Or ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.ResizeRedraw, True)
        MyBase.ForeColor = Color.White
    End Sub

    Public Property Label As String
        Get
            Return m_Label
        End Get
        Set(ByVal value As String)
            m_Label = value
            Invalidate()
        End Set
    End Property

    Public Property Maximum As Integer
        Get
            Return m_Maximum
        End Get
        Set(ByVal value As Integer)
            m_Maximum = Math.Max(1, value)
            ' Lowering Maximum pulls Value down to it without raising ValueChanged.
            If m_Value > m_Maximum Then m_Value = m_Maximum
            Invalidate()
        End Set
    End Property

    Public Property Value As Integer
        Get
            Return m_Value
        End Get
        Set(ByVal value As Integer)
            ' Clamped to 0..Maximum: with Maximum 100, setting 150 gives 100 and setting -5 gives
            ' 0.
            m_Value = Math.Max(0, Math.Min(m_Maximum, value))
            Invalidate()
        End Set
    End Property

    Private ReadOnly Property TrackBounds As Rectangle
        Get
            ' The track sits between the 16-pixel label column and the 32-pixel number column. It
            ' is 8 pixels high and centred vertically. With Width 248, the track starts at X 16
            ' and is 200 wide. Its width is at least 1, so SetMouseValue never divides by zero.
            Return New Rectangle(LabelWidth, Height \ 2 - 4, Math.Max(1, Width - LabelWidth - NumberWidth), 8)
        End Get
    End Property

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        If e.Button = MouseButtons.Left Then SetMouseValue(e.X)
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        ' Moving with the left button held drags the value. The same mapping is used as for a
        ' click.
        If e.Button = MouseButtons.Left Then SetMouseValue(e.X)
    End Sub

    Private Sub SetMouseValue(ByVal x As Integer)
        Dim r As Rectangle = TrackBounds
        ' Maps the pointer's offset along the track to 0..Maximum. With the track at X 16, width
        ' 200 and Maximum 100, x = 116 gives 50. Points left or right of the track are clamped to
        ' 0 or Maximum.
        Dim v As Integer = CInt(Math.Round((x - r.X) / CDbl(r.Width) * m_Maximum))
        v = Math.Max(0, Math.Min(m_Maximum, v))
        ' ValueChanged is raised only on a real change, so moving within one step raises nothing.
        If v <> m_Value Then
            Value = v
            RaiseEvent ValueChanged(Me, EventArgs.Empty)
        End If
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim g As Graphics = e.Graphics
        Dim r As Rectangle = TrackBounds
        Using b As New SolidBrush(ForeColor)
            g.DrawString(m_Label, Font, b, 0, (Height - Font.Height) \ 2)
            g.DrawString(m_Value.ToString, Font, b, r.Right + 4, (Height - Font.Height) \ 2)
        End Using
        g.FillRectangle(Brushes.DimGray, r)
        ' Filled part of the track. With width 200, Value 50 and Maximum 100, w is 100.
        Dim w As Integer = CInt(r.Width * m_Value / m_Maximum)
        g.FillRectangle(Brushes.Silver, r.X, r.Y, w, r.Height)
        ' The thumb is 4 pixels wide, centred on the end of the fill, and reaches 4 pixels above
        ' and below the track.
        g.FillRectangle(Brushes.White, r.X + w - 2, r.Y - 4, 4, r.Height + 8)
    End Sub
End Class
