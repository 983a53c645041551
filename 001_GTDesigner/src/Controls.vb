' Two WinForms controls for the designer: a focusable surface whose drawing is left to subscribers
' of its Rendered event, and a tab strip that lays its child controls out as pages. The tab strip
' paints a header band m_TabHeight pixels tall holding a menu button and then one tab per child,
' laying tabs out left to right. GetTab repeats that same walk, so clicks match what was drawn.
' Setting Selected shows the chosen child, sizes it to the area below the header, hides the other
' children and repaints.
Imports System.Windows.Forms
Imports GraphicsUI
Imports System.Drawing
Imports GraphicsEngine

Public Class UIRenderTarget
    Inherits Control


    ''' <summary>
    ''' Raised from OnPaint with the PaintEventArgs passed as plain EventArgs, so a handler must
    ''' cast it back to reach the Graphics.
    ''' </summary>
    Public Event Rendered(ByVal sender As Object, ByVal e As System.EventArgs)

    Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
        MyBase.OnGotFocus(e)

    End Sub

    Protected Overrides Sub OnLostFocus(ByVal e As System.EventArgs)
        MyBase.OnLostFocus(e)

    End Sub

    Public Sub New()
        ' AllPaintingInWmPaint makes the control skip the separate background-erase message;
        ' Selectable lets it take focus, which OnMouseDown relies on.
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        SetStyle(ControlStyles.Selectable, True)

    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Focus is taken before the base raises MouseDown, so MouseDown handlers already see this
        ' control focused.
        If CanFocus Then
            Focus()
        End If
        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' MyBase.OnPaint is not called, so the standard Paint event is not raised and only
        ' Rendered subscribers draw.
        RaiseEvent Rendered(Me, e)
    End Sub
End Class

Public Class UITabControl

    Inherits Control

    ''' <summary>
    ''' The child shown as the current page; every check against it compares references, not
    ''' equality.
    ''' </summary>
    Private m_Selected As Control

    ''' <summary>
    ''' Height of the header band, and also the top offset of the page area below it.
    ''' </summary>
    Private m_TabHeight As Integer = 30
    Private Const TEXT_PADDING As Integer = 12
    Private Const TAB_OFFSET As Integer = 4
    Private Const TAB_SPACING As Integer = 2
    ''' <summary>
    ''' X offset of the first tab, leaving room on the left for the menu button.
    ''' </summary>
    Private Const FILE_OFFSET As Integer = 60
    Private Const FILE_PADDING_X As Integer = 10
    Private Const FILE_PADDING_Y As Integer = 5

    Private m_FileMenu As ContextMenuStrip

    Public Property FileMenu As ContextMenuStrip
        Get
            Return m_FileMenu
        End Get
        Set(ByVal value As ContextMenuStrip)
            m_FileMenu = value
        End Set
    End Property

    Public Property Selected As Control
        Get

            Return m_Selected
        End Get
        Set(ByVal value As Control)
            ' The reference check skips relayout and repainting when the same child is assigned
            ' again.
            If Not [Object].ReferenceEquals(value, m_Selected) Then
                m_Selected = value
                UpdateSelected()
                Invalidate()
            End If

        End Set
    End Property

    Private Sub UpdateSelected()

        For Each ctrl As Control In Me.Controls
            If [Object].ReferenceEquals(ctrl, m_Selected) Then
                If ctrl.Visible = False Then
                    ctrl.Visible = True
                End If
                ' The page area is the client area minus the header. For example, a 400x300 client
                ' gives a page at Y 30 with height 270.
                Dim rcClient As Rectangle = ClientRectangle
                rcClient.Y = rcClient.Y + m_TabHeight
                rcClient.Height = rcClient.Height - m_TabHeight


                If ctrl.ClientRectangle <> rcClient Then
                    ctrl.SetBounds(rcClient.X, rcClient.Y, rcClient.Width, rcClient.Height)
                End If

            ElseIf ctrl.Visible Then
                ctrl.Visible = False
            End If
        Next

    End Sub

    ''' <summary>
    ''' With m_TabHeight at 30 this gives a 40x20 rectangle at (10,5). Painting and hit testing
    ''' share it, so the button is drawn where it is clicked.
    ''' </summary>
    Private Function GetFileRectangle() As Rectangle
        Dim rcClient As Rectangle = ClientRectangle
        Return New Rectangle(rcClient.X + FILE_PADDING_X, rcClient.Y + FILE_PADDING_Y, 40, m_TabHeight - FILE_PADDING_X)
    End Function

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        Dim iX As Integer = FILE_OFFSET
        Dim rcClient As Rectangle = ClientRectangle
        rcClient.Height = m_TabHeight

        Using br As New SolidBrush(GraphicsUI.UITheme.BackColor)
            e.Graphics.FillRectangle(br, rcClient)

            Dim rcFile As Rectangle = GetFileRectangle()
            Using fileBrush As New SolidBrush(GraphicsUI.UITheme.MenuColor)
                e.Graphics.FillRectangle(fileBrush, rcFile)
                Using ft As New Font(Me.Font, FontStyle.Bold)
                    TextRenderer.DrawText(e.Graphics, "文件", ft, rcFile, Color.White)
                End Using
            End Using

            ' Tabs follow Controls collection order, and each starts TAB_SPACING pixels past the
            ' previous tab's right edge. GetTab must step the same way or clicks land on the wrong
            ' tab.
            For i As Integer = 0 To Me.Controls.Count - 1
                Dim ctrl As Control = Me.Controls(i)
                Dim rcTab As Rectangle = GetTabRectangle(ctrl, iX)
                Dim flags As TextFormatFlags = TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter


                ' The selected tab gets a white fill with black text; the others get only white
                ' text over the theme background.
                If [Object].ReferenceEquals(ctrl, m_Selected) Then

                    e.Graphics.FillRectangle(Brushes.White, rcTab)

                    TextRenderer.DrawText(e.Graphics, ctrl.Text, Me.Font, rcTab, Color.Black, flags)
                Else
                    TextRenderer.DrawText(e.Graphics, ctrl.Text, Me.Font, rcTab, Color.White, flags)
                End If
                iX = rcTab.Right + TAB_SPACING

            Next
        End Using

    End Sub

    ''' <summary>
    ''' Returns Nothing when p falls on the menu button, on a gap between tabs or past the last tab.
    ''' </summary>
    Private Function GetTab(ByVal p As Point) As Control
        Dim iX As Integer = FILE_OFFSET
        For i As Integer = 0 To Controls.Count - 1
            Dim ctrl As Control = Controls(i)
            Dim rcTab As Rectangle = GetTabRectangle(ctrl, iX)
            If rcTab.Contains(p) Then
                Return ctrl
            Else
                iX = rcTab.Right + TAB_SPACING
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Width is the measured text plus TEXT_PADDING on both sides, so text 50 pixels wide gives a
    ''' 74-pixel tab; x is relative to the client's left edge.
    ''' </summary>
    Private Function GetTabRectangle(ByVal c As Control, ByVal x As Integer) As Rectangle
        Dim rcClient As Rectangle = ClientRectangle
        Dim sz As Size = TextRenderer.MeasureText(c.Text, Me.Font)
        Return New Rectangle(rcClient.X + x, rcClient.Y, sz.Width + TEXT_PADDING * 2, Me.m_TabHeight)

    End Function

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Tabs are tested first, and a tab hit exits before the menu button is checked.
        Dim ctrl As Control = GetTab(e.Location)
        If ctrl IsNot Nothing Then
            Selected = ctrl
            Exit Sub
        End If

        Dim rcFile As Rectangle = GetFileRectangle()
        If rcFile.Contains(e.Location) Then
            If m_FileMenu IsNot Nothing Then
                ' The menu opens just below the button: its top-left corner is converted to screen
                ' coordinates, then moved down by the button's height.
                Dim pt As Point = PointToScreen(rcFile.Location)
                pt.Y = pt.Y + rcFile.Height
                m_FileMenu.Show(pt)
            End If
        End If
    End Sub


End Class
