
''' <summary>
''' A compact colour swatch. A click opens frmColorDialog; each colour applied there (Apply or OK)
''' becomes Color and raises ColorChanged. Setting Color from code raises nothing.
''' </summary>
Public Class UIColorPicker
    Inherits Control

    Public Event ColorChanged(ByVal sender As Object, ByVal e As EventArgs)
    Private m_Color As Color = Color.White
    ''' <summary>
    ''' Kept between paints and replaced only when the control's size changes.
    ''' </summary>
    Private m_Preview As Bitmap

    Public Sub New()
        MyBase.SetStyle(ControlStyles.DoubleBuffer Or ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.ResizeRedraw, True)
        ApplyVisible = True
    End Sub

    Public Property ApplyVisible As Boolean
    ''' <summary>
    ''' Given to the dialog on each click and read back after it closes, whatever the result, so the
    ''' list carries over from one opening to the next.
    ''' </summary>
    Public Property RecentColors As Color()

    Public Property Color As Color
        Get
            Return m_Color
        End Get
        Set(ByVal value As Color)
            m_Color = value
            Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnClick(ByVal e As EventArgs)
        MyBase.OnClick(e)
        Using dlg As New frmColorDialog
            dlg.ApplyVisible = ApplyVisible
            dlg.RecentColors = RecentColors
            dlg.SelectedColor = m_Color
            ' ColorApplied can fire several times while the dialog is open; each time Color is
            ' updated and ColorChanged is raised.
            AddHandler dlg.ColorApplied, AddressOf Dialog_ColorApplied
            dlg.ShowDialog(Me.FindForm)
            RecentColors = dlg.RecentColors
        End Using
    End Sub

    Private Sub Dialog_ColorApplied(ByVal sender As Object, ByVal e As EventArgs)
        ' The sender is cast to frmColorDialog, so this relies on the dialog raising ColorApplied
        ' with itself as sender.
        Color = CType(sender, frmColorDialog).SelectedColor
        RaiseEvent ColorChanged(Me, EventArgs.Empty)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        ' A Bitmap cannot be created with a zero width or height, so a collapsed control paints
        ' nothing.
        If Width < 1 OrElse Height < 1 Then Exit Sub
        If m_Preview Is Nothing OrElse m_Preview.Size <> Size Then m_Preview = New Bitmap(Width, Height)
        UIColorHelper.CreateColorPreview(m_Color, m_Preview)
        e.Graphics.DrawImage(m_Preview, 0, 0)
        e.Graphics.DrawRectangle(Pens.Gray, 0, 0, Width - 1, Height - 1)
    End Sub
End Class
