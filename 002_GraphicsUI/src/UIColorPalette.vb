
''' <summary>
''' A grid of colour swatches filled row by row. A click by the user selects a swatch and raises
''' ColorChanged; setting SelectedColor from code only moves the highlight.
''' </summary>
Public Class UIColorPalette
    Inherits Control

    Public Event ColorChanged(ByVal sender As Object, ByVal e As EventArgs)
    ''' <summary>
    ''' Rows of swatches, filled in order. Clear always leaves one empty row, so AddColor and
    ''' RowCount always have a last row to use, even before any colour is added.
    ''' </summary>
    Private m_Rows As New List(Of List(Of Color))
    Private m_SelectedColor As Color = Color.Empty
    Private Const SwatchSize As Integer = 18

    Public Sub New()
        MyBase.SetStyle(ControlStyles.DoubleBuffer Or ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint, True)
        Clear()
    End Sub

    Public Property SelectedColor As Color
        Get
            Return m_SelectedColor
        End Get
        Set(ByVal value As Color)
            m_SelectedColor = value
            Invalidate()
        End Set
    End Property

    ''' <summary>The number of colours in the current (last) row.</summary>
    Public ReadOnly Property RowCount As Integer
        Get
            ' Right after AddNewRow this is 0 until a colour is added to the new row.
            Return m_Rows(m_Rows.Count - 1).Count
        End Get
    End Property

    Public Sub Clear()
        m_Rows.Clear()
        m_Rows.Add(New List(Of Color))
        Invalidate()
    End Sub

    Public Sub AddColor(ByVal c As Color)
        m_Rows(m_Rows.Count - 1).Add(c)
        Invalidate()
    End Sub

    Public Sub AddNewRow()
        ' No repaint is needed here: an empty row draws nothing, and the next AddColor
        ' invalidates.
        m_Rows.Add(New List(Of Color))
    End Sub

    Protected Overrides Sub OnMouseClick(ByVal e As MouseEventArgs)
        MyBase.OnMouseClick(e)
        ' Cells are SwatchSize apart, so a click at (40, 20) gives row 1, column 2. The 2-pixel
        ' gap after each swatch counts as part of that swatch's cell.
        Dim row As Integer = e.Y \ SwatchSize
        Dim col As Integer = e.X \ SwatchSize
        ' A click right of a short row or below the last row hits no swatch and is ignored.
        If row < m_Rows.Count AndAlso col < m_Rows(row).Count Then
            SelectedColor = m_Rows(row)(col)
            RaiseEvent ColorChanged(Me, EventArgs.Empty)
        End If
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim selected As Rectangle = Rectangle.Empty
        For y As Integer = 0 To m_Rows.Count - 1
            For x As Integer = 0 To m_Rows(y).Count - 1
                Dim r As New Rectangle(x * SwatchSize, y * SwatchSize, SwatchSize - 2, SwatchSize - 2)
                Using b As New SolidBrush(m_Rows(y)(x))
                    e.Graphics.FillRectangle(b, r)
                End Using
                ' Swatches are matched by ARGB value, so if a colour appears twice, the last one
                ' drawn gets the frame. Color.Empty also has ARGB 0 (like transparent black), so
                ' the IsEmpty check keeps an unset selection from framing such a swatch.
                If m_Rows(y)(x).ToArgb = m_SelectedColor.ToArgb AndAlso Not m_SelectedColor.IsEmpty Then selected = r
            Next
        Next
        If Not selected.IsEmpty Then
            ' The white frame with a black one 1 pixel inside stays visible on both light and dark
            ' swatches.
            e.Graphics.DrawRectangle(Pens.White, selected)
            selected.Inflate(-1, -1)
            e.Graphics.DrawRectangle(Pens.Black, selected)
        End If
    End Sub
End Class
