' A Label styled as a fixed-size caption bar with bold white text, centred on the menu colour.
Imports GraphicsUI

Public Class UIHeader
    Inherits System.Windows.Forms.Label

    Public Sub New()
        Me.BackColor = UITheme.MenuColor
        Me.ForeColor = Color.White
        Me.Font = New Font(Font, FontStyle.Bold)
        Me.AutoSize = False
        Me.TextAlign = ContentAlignment.MiddleCenter
    End Sub
End Class
