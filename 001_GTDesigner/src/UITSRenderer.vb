' Replaces the professional toolstrip renderer's look: no toolstrip border is drawn, and button
' backgrounds are painted by hand, using the theme's Light color when a button is checked or
' hovered and black otherwise.
Imports System.Drawing
Imports System.Windows.Forms

Public Class UITSRenderer
    Inherits ToolStripProfessionalRenderer

    ''' <summary>
    ''' An empty override draws no border at all.
    ''' </summary>
    Protected Overrides Sub OnRenderToolStripBorder(ByVal e As System.Windows.Forms.ToolStripRenderEventArgs)

    End Sub
    Protected Overrides Sub OnRenderButtonBackground(ByVal e As ToolStripItemRenderEventArgs)
        If e.Item IsNot Nothing Then
            Dim b As ToolStripButton = e.Item
            ' Item painting is local to the item, so the fill starts at the origin and covers the
            ' whole button.
            Dim bg As Rectangle = New Rectangle(Point.Empty, b.Size)

            If b.Checked Or b.Selected Then
                Using br As New SolidBrush(GraphicsUI.ThemeManager.Theme.Light)
                    e.Graphics.FillRectangle(br, bg)
                End Using
            Else
                e.Graphics.FillRectangle(Brushes.Black, bg)
            End If

        End If
    End Sub
End Class
