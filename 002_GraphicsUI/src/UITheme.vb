' Fixed palette of shared colours. The fields are public and writable, so any code can change them
' for all readers at run time.
Imports System.Drawing
Public Class UITheme

    Public Shared BackColor As Color = Color.FromArgb(25, 71, 138)
    Public Shared ButtonHighlight As Color = Color.FromArgb(213, 225, 242)
    Public Shared WindowColor As Color = Color.White
    Public Shared RibbonWindowColor As Color = Color.FromArgb(250, 250, 250)
    Public Shared MenuColor As Color = Color.FromArgb(63, 104, 182)
    Public Shared PlayColor As Color = Color.DarkGreen
    Public Shared StopColor As Color = Color.DarkRed

End Class
