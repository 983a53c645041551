' A vertical scroll bar that cannot take focus, and that other controls can pass mouse-wheel
' events into.
Imports System.Windows.Forms

Public Class UIVScrollBar
Inherits VScrollBar
    
    Public Sub New()     
        Me.SetStyle(ControlStyles.Selectable, False)             
    End Sub
        
    Public Sub SendMouseWheel(ByVal e As MouseEventArgs)         
        MyBase.OnMouseWheel(e)
    End Sub
End Class
