' Stand-in for the Windows user32 caret calls (HideCaret, ShowCaret): there is no user32 here, so the caret
' of a text box is hidden and shown through Mono's Windows Forms back end (XplatUI.CaretVisible).
Imports System.Reflection

Class User32
    Private Shared ReadOnly m_CaretVisible As MethodInfo = GetType(Control).Assembly.GetType("System.Windows.Forms.XplatUI")?.GetMethod("CaretVisible", BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic)

    ''' <summary>
    ''' Hides the caret of the window. False when there is no window or no caret back end.
    ''' </summary>
    Public Shared Function HideCaret(hWnd As IntPtr) As Boolean
        Return SetCaretVisible(hWnd, False)
    End Function

    Public Shared Function ShowCaret(hWnd As IntPtr) As Boolean
        Return SetCaretVisible(hWnd, True)
    End Function

    Private Shared Function SetCaretVisible(hWnd As IntPtr, visible As Boolean) As Boolean
        If m_CaretVisible Is Nothing OrElse hWnd = IntPtr.Zero Then Return False
        m_CaretVisible.Invoke(Nothing, New Object() {hWnd, visible})
        Return True
    End Function
End Class
