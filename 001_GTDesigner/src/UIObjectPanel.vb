''' <summary>
''' Scrolling holder of the layer list. The list sizes its own height, and AutoScroll shows a
''' scrollbar when it grows past the panel; double buffering keeps the scroll from flickering.
''' </summary>
Public Class UIObjectPanel
    Inherits Panel

    Public Sub New()
        Me.DoubleBuffered = True
    End Sub
End Class
