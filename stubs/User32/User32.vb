' Stand-in for the Windows user32 caret calls (HideCaret, ShowCaret): there is no user32 here, so the caret
' of a text box is hidden and shown through Mono's Windows Forms back end (XplatUI.CaretVisible).
Imports System.Reflection

Class User32
    Private Shared ReadOnly m_CaretVisible As MethodInfo = GetType(Control).Assembly.GetType("System.Windows.Forms.XplatUI")?.GetMethod("CaretVisible", BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic)

    ''' <summary>
    ''' Hides the caret of the window. False when there is no such window or no caret back end.
    ''' </summary>
    Public Shared Function HideCaret(hWnd As IntPtr) As Boolean
        Return SetCaretVisible(hWnd, False)
    End Function

    Public Shared Function ShowCaret(hWnd As IntPtr) As Boolean
        Return SetCaretVisible(hWnd, True)
    End Function

    ''' <summary>
    ''' Mono's text box shows its caret again after raising GotFocus, where callers hide it, so the
    ''' change is made once the window's pending messages are handled.
    ''' </summary>
    Private Shared Function SetCaretVisible(hWnd As IntPtr, visible As Boolean) As Boolean
        Dim c As Control = Control.FromHandle(hWnd)
        If m_CaretVisible Is Nothing OrElse c Is Nothing Then Return False
        c.BeginInvoke(Sub() m_CaretVisible.Invoke(Nothing, New Object() {hWnd, visible}))
        Return True
    End Function
End Class
