' Shows fonts from a GraphicsFontDisplayList as 30-pixel rows in a popup form, copying each
' visible row's surface into an off-screen bitmap that Paint draws. The caller must set
' m_FontRenderer and m_Callback before Load, which renders the list, sizes the page and scroll
' range, then draws. Keys, mouse movement and the scroll bar change the selection or top row and
' redraw through UpdateScroll. A click or Enter passes the chosen index to m_Callback and closes
' the form, while losing activation closes it without a callback.
Imports GraphicsEngine

Public Class frmFontSelector

    Friend m_FontRenderer As GraphicsFontDisplayList
    ''' <summary>
    ''' Index of the selected font in the list; Load turns -1 into 0.
    ''' </summary>
    Friend m_SelectedIndex As Integer = 0
    ''' <summary>
    ''' Receives the chosen index, boxed as Object.
    ''' </summary>
    Friend m_Callback As Threading.ParameterizedThreadStart

    Private m_Bitmap As Bitmap
    ''' <summary>
    ''' Number of visible rows, set in Load; GetIndex and UpdateScroll walk exactly this many rows.
    ''' </summary>
    Private m_FontsPerPage As Integer

    Public Sub New()
        Me.DoubleBuffered = True
        InitializeComponent()
    End Sub

    Private Sub frmFontSelector_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        If m_FontRenderer IsNot Nothing Then

            Dim count As Integer = m_FontRenderer.Count
            Dim fonts() As GraphicsEngine.GraphicsFontBase = m_FontRenderer.Fonts

            Dim newIndex As Integer = -1

            Dim scrollUp As Boolean = False

            If fonts IsNot Nothing Then

                ' Letter and digit key codes equal their uppercase characters, so pressing F
                ' matches names starting with "F" or "f".
                Dim keyChar As Char = Chr(e.KeyValue)
                If Char.IsLetterOrDigit(keyChar) Then
                    For i As Integer = 0 To count - 1
                        ' The first match wins; with no match newIndex stays -1 and nothing
                        ' changes.
                        If fonts(i).DisplayName.ToUpper.StartsWith(CStr(keyChar)) Then
                            newIndex = i
                            Exit For
                        End If
                    Next
                Else
                    If e.KeyCode = Keys.Down Then
                        ' At either end of the list newIndex stays -1, so the selection stops
                        ' there.
                        If m_SelectedIndex < count - 1 Then
                            newIndex = m_SelectedIndex + 1
                        End If
                    ElseIf e.KeyCode = Keys.Up Then
                        If m_SelectedIndex > 0 Then
                            newIndex = m_SelectedIndex - 1
                        End If
                        scrollUp = True
                    ElseIf e.KeyCode = Keys.Enter Then
                        m_Callback.Invoke(m_SelectedIndex)
                        Me.Close()
                    End If
                End If

                If newIndex >= 0 Then
                    m_SelectedIndex = newIndex
                    EnsureValueVisible(scrollUp)
                    UpdateScroll()
                End If
            End If
        End If

        ' Suppressing KeyPress keeps the key from reaching any other handler.
        e.Handled = True
        e.SuppressKeyPress = True
    End Sub

    Private Sub frmFontSelector_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        Dim index As Integer = GetIndex(e)
        If index >= 0 Then
            m_SelectedIndex = index
            m_Callback.Invoke(m_SelectedIndex)
            Me.Close()
        End If
    End Sub

    Private Sub frmFontSelector_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        Dim index As Integer = GetIndex(e)
        If index >= 0 Then
            UpdateScroll(index)
        End If
    End Sub

    ''' <summary>
    ''' Maps a mouse Y to a list index: row i covers Y values 30*i to 30*i+29, so Y=75 gives i=2 and
    ''' returns top+2; below the last row it returns -1.
    ''' </summary>
    Private Function GetIndex(ByVal e As System.Windows.Forms.MouseEventArgs) As Integer
        Dim top As Integer = vertScroll.Value
        For i As Integer = 0 To m_FontsPerPage - 1
            If CInt(i * 30.0F + 30.0F) > e.Y Then
                Return top + i
            End If
        Next
        Return -1
    End Function

    Private Sub frmFontSelector_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        Me.Close()
    End Sub

    Private Sub frmFontSelector_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Surfaces must be rendered before UpdateScroll asks for them.
        m_FontRenderer.EnsureRender()

        If m_SelectedIndex = -1 Then m_SelectedIndex = 0

        Dim sz As Size = New Size(Me.Width, Me.Height)

        ' Rows are 30 pixels tall, so a 600 pixel form shows 20 fonts, or as many as there are.
        m_FontsPerPage = Math.Min(sz.Height \ 30, m_FontRenderer.Count)
        m_Bitmap = New Bitmap(sz.Width, sz.Height)

        ' With 50 fonts and 20 per page the top row can go up to 30, which shows fonts 30 to 49.
        vertScroll.Maximum = m_FontRenderer.Count - m_FontsPerPage

        ScrollToValue()

        UpdateScroll()
    End Sub

    Private Sub ScrollToValue()
        ' Puts the selection on the top row, clamped: selection 45 with Maximum 30 gives top 30,
        ' so 45 sits in row 15.
        If m_SelectedIndex > vertScroll.Maximum Then
            vertScroll.Value = vertScroll.Maximum
        Else
            vertScroll.Value = m_SelectedIndex
        End If
    End Sub

    Private Sub EnsureValueVisible(ByVal scrollUp As Boolean)
        ' Keeps one row of margin: with top 10 and 20 rows, moving to 29 scrolls to 11; moving to
        ' 10 scrolls to 9; a selection off the page becomes the second row.
        Dim topIndex As Integer = vertScroll.Value

        If topIndex = m_SelectedIndex - (m_FontsPerPage - 1) Then
            topIndex += 1
        ElseIf topIndex = m_SelectedIndex Then
            topIndex -= 1
        ElseIf m_SelectedIndex >= topIndex + m_FontsPerPage Then
            topIndex = m_SelectedIndex - 1
        ElseIf m_SelectedIndex < topIndex Then
            topIndex = m_SelectedIndex - 1
        End If

        ' Setting Value raises ValueChanged, which redraws, so it is only set when it changes and
        ' after clamping.
        If topIndex <> vertScroll.Value Then
            If topIndex > vertScroll.Maximum Then topIndex = vertScroll.Maximum
            If topIndex < 0 Then topIndex = 0

            vertScroll.Value = topIndex
        End If
    End Sub

    Private Sub vertScroll_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles vertScroll.Scroll
        UpdateScroll()
    End Sub

    ''' <summary>
    ''' Redraws every visible row into m_Bitmap; the hovered row and the selected row use the
    ''' inverted surface, and the default -1 matches no row.
    ''' </summary>
    Private Sub UpdateScroll(Optional ByVal highlight As Integer = -1)
        If Not m_FontRenderer Is Nothing Then
            Dim curStart As Integer = vertScroll.Value

            For index As Integer = curStart To curStart + m_FontsPerPage - 1
                Dim sf As GraphicsSurface = Nothing
                If index = highlight Or index = m_SelectedIndex Then
                    sf = m_FontRenderer.GetSurfaceInverted(index)
                Else
                    sf = m_FontRenderer.GetSurface(index)
                End If

                Dim p As New Point(0, CInt((index - curStart) * 30.0F))

                ' A failing row is logged and the loop goes on with the next rows.
                Try
                    D2DEngine.GDIHelper.ToBitmap(sf, m_Bitmap, p)
                Catch ex As Exception
                    GraphicsLogging.WriteError(ex, "FontScroll")
                End Try
            Next
            ' Paint then copies the whole bitmap to the form.
            Invalidate()
        End If
    End Sub

    Private Sub vertScroll_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles vertScroll.ValueChanged
        UpdateScroll()
    End Sub

    Private Sub frmFontSelector_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        e.Graphics.DrawImage(m_Bitmap, Point.Empty)
    End Sub

    Private Sub frmFontSelector_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        m_Bitmap.Dispose()
    End Sub

    Private Sub frmFontSelector_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel
        ' Wheel input on the form is passed to the scroll bar, whose value change redraws the
        ' list.
        vertScroll.SendMouseWheel(e)
    End Sub

End Class
