''' <summary>
''' Edits a list of gradient stops, each a position from 0 to 1 with a colour, shown as markers
''' along a horizontal track. The constructor seeds a white stop at 0 and a black stop at 1. These
''' stay first and last in the list and are the end stops, which can be selected but never dragged
''' or removed. A mouse press selects the stop under the pointer and grabs it if it is not an end
''' stop. Each move turns the horizontal pixel change into a position change, clamps it and raises
''' ItemChanged, and releasing the button ends the drag. Hit testing and painting share
''' GetItemRectangle, so a marker is clicked where it is drawn, and every selection change raises
''' SelectedItemChanged.
''' </summary>
Public Class UIGradientSlider
    Inherits Control

    Private m_Ranges As List(Of UIGradientItem)
    ''' <summary>
    ''' Width in pixels of every stop marker, used for both hit testing and drawing.
    ''' </summary>
    Private Const RANGE_WIDTH As Integer = 8
    ''' <summary>
    ''' Holds the grabbed stop from mouse down until mouse up; while it is set, further presses are
    ''' ignored.
    ''' </summary>
    Private m_Drag As UIGradientItem = Nothing
    ''' <summary>
    ''' Last pointer location seen during a drag, so each move applies only the change since the
    ''' previous event.
    ''' </summary>
    Private m_DragLast As Point = Point.Empty
    Private m_Selected As UIGradientItem = Nothing

    Public Event ItemChanged(ByVal sender As Object, ByVal e As UIGradientEventArgs)
    Public Event SelectedItemChanged(ByVal sender As Object, ByVal e As EventArgs)

    Protected Sub OnSelectedItemChanged()
        RaiseEvent SelectedItemChanged(Me, EventArgs.Empty)
    End Sub

    Protected Sub OnItemChanged(ByVal i As UIGradientItem)
        RaiseEvent ItemChanged(Me, New UIGradientEventArgs(i))
    End Sub

    Public Sub New()
        m_Ranges = New List(Of UIGradientItem)
        m_Ranges.Add(New UIGradientItem(0, System.Drawing.Color.White))
        m_Ranges.Add(New UIGradientItem(1, System.Drawing.Color.Black))
        m_Selected = m_Ranges(0)
    End Sub

    Public Sub Add(ByVal i As UIGradientItem)
        ' Inserting at index 1 keeps the two seeded stops at the ends of the list, so they remain
        ' the protected end stops; the list is not sorted by position.
        m_Ranges.Insert(1, i)
        m_Selected = i
        OnSelectedItemChanged()
        Invalidate()
    End Sub

    Public ReadOnly Property SelectedItem() As UIGradientItem
        Get
            Return m_Selected
        End Get
    End Property

    Default Public ReadOnly Property IsFirstOrLast(ByVal i As UIGradientItem) As Boolean
        Get
            ' Ends are decided by list slot and reference, not by Position, so an interior stop
            ' dragged to 0 or 1 is still removable.
            If ReferenceEquals(i, m_Ranges(0)) Or ReferenceEquals(i, m_Ranges(m_Ranges.Count - 1)) Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public Sub Remove(ByVal i As UIGradientItem)
        ' End stops are ignored. Removing the selected stop selects the first stop.
        If IsFirstOrLast(i) = True Then Return
        m_Ranges.Remove(i)
        If m_Selected Is i Then
            m_Selected = m_Ranges(0)
            OnSelectedItemChanged()
        End If
        Invalidate()
    End Sub

    Public ReadOnly Property Items() As UIGradientItem()
        Get
            Return m_Ranges.ToArray
        End Get
    End Property

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(e)

        If m_Drag IsNot Nothing Then Return
        For iC As Integer = 0 To m_Ranges.Count - 1
            Dim cItem As UIGradientItem = m_Ranges(iC)
            If GetItemRectangle(cItem).Contains(e.Location) Then

                ' When an end stop is hit, the loop carries on, so a later stop whose marker
                ' covers the same point takes the selection and the drag.
                If IsFirstOrLast(cItem) = False Then
                    m_Drag = cItem
                    m_DragLast = e.Location
                End If
                m_Selected = cItem
                OnSelectedItemChanged()
                Invalidate()
                ' A stop taken for dragging stays the selected one.
                If m_Drag IsNot Nothing Then Exit For
            End If
        Next
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseMove(e)
        If m_Drag IsNot Nothing Then
            Dim iDiffX As Integer = e.X - m_DragLast.X
            m_DragLast = e.Location
            If iDiffX = 0 Then Return

            Dim rect As Rectangle = GetDragRectangle()
            ' Scales pixels to the 0–1 range over the track width; with a width of 200, a 10-pixel
            ' move adds 0.05, so a stop at 0.98 becomes 1.03 and is clamped to 1.
            Dim delta As Single = iDiffX * (1 / rect.Width)
            Dim fNew As Single = m_Drag.Position + delta
            If fNew > 1.0F Then fNew = 1.0F
            If fNew < 0.0F Then fNew = 0.0F
            m_Drag.Position = fNew
            Invalidate()
            OnItemChanged(m_Drag)
        End If
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseUp(e)
        m_Drag = Nothing
    End Sub

    ''' <summary>
    ''' Track starts 2 pixels in and is 12 narrower than the client so a marker at position 1 still
    ''' fits; a client width of 212 gives X 2 and width 200, and a stop at 1 starts at 202 and ends
    ''' at 210.
    ''' </summary>
    Private Function GetDragRectangle() As Rectangle
        Dim rect As Rectangle = ClientRectangle
        rect.X += 2
        rect.Width -= 12
        Return rect
    End Function

    Private Function GetItemRectangle(ByVal i As UIGradientItem) As Rectangle
        Dim rect As Rectangle = GetDragRectangle()
        Dim fX As Single = (i.Position * rect.Width)
        ' With width 200, a stop at 0.5 starts at X 102; the marker is inset 2 pixels from the top
        ' and is 5 pixels shorter than the client.
        Return New Rectangle(rect.X + fX, 2, RANGE_WIDTH, rect.Height - 5)
    End Function

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim rect As Rectangle = GetDragRectangle()
        ' Places a 2-pixel-high grey track just above the vertical middle of the control.
        rect.Y = rect.Bottom - (rect.Height / 2) - 1
        rect.Height = 2
        e.Graphics.FillRectangle(Brushes.DarkGray, rect)

        ' End stops are painted first, so interior stops draw over them where markers overlap.
        DrawItem(e, m_Ranges(0))
        DrawItem(e, m_Ranges(m_Ranges.Count - 1))
        For iC As Integer = 1 To m_Ranges.Count - 2
            DrawItem(e, m_Ranges(iC))
        Next
    End Sub

    Private Sub DrawItem(ByVal e As System.Windows.Forms.PaintEventArgs, ByVal i As UIGradientItem)
        Dim rect As Rectangle = GetItemRectangle(i)

        Using b As New SolidBrush(i.Color)
            e.Graphics.FillRectangle(b, rect)
        End Using
        e.Graphics.DrawRectangle(Pens.White, rect)

        If ReferenceEquals(m_Selected, i) Then
            ' The selected marker gets an orange outline grown 1 pixel left and up and 3 pixels
            ' wider and taller, framing the white border.
            rect.X = rect.X - 1
            rect.Y = rect.Y - 1
            rect.Width += 3
            rect.Height += 3
            Using p As New Pen(Brushes.Orange, 2)
                e.Graphics.DrawRectangle(p, rect)
            End Using
        End If
    End Sub
End Class

Public Class UIGradientItem
    Public Position As Single
    Public Color As Color

    Public Sub New(ByVal p As Single, ByVal c As Color)
        ' Clamping happens only here; Position is a public field, and the drag path clamps its own
        ' writes.
        If p < 0.0F Then p = 0
        If p > 1 Then p = 1
        Position = p
        Color = c
    End Sub
End Class

Public Class UIGradientEventArgs
    Inherits EventArgs
    Public ReadOnly Item As UIGradientItem

    Public Sub New(ByVal itm As UIGradientItem)
        Item = itm
    End Sub
End Class
