''' <summary>
''' Read-only view of the program's log; the caller fills txtLog before showing it.
''' </summary>
Public Class frmLog

    Private Sub frmLog_Load(sender As Object, e As EventArgs) Handles Me.Load
        GraphicsUI.ThemeManager.SetupForm(Me)
    End Sub

End Class
