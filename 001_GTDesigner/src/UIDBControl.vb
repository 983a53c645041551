''' <summary>
''' Control that draws double-buffered and does all painting within WM_PAINT, reducing flicker.
''' </summary>
Public Class UIDBControl
    Inherits Control
    Public Sub New()
        DoubleBuffered = True
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
    End Sub
End Class
