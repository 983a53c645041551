''' <summary>
''' Splash form that drives startup. Load runs GTMain.Preload, and Shown passes the main form to
''' GTMain.Startup and then hides itself. Any startup failure is shown and the process ends.
''' </summary>
Public NotInheritable Class frmSplash

    Private Sub frmSplash_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        GTMain.Preload()

        Version.Text = My.Application.Info.Version.ToString
    End Sub

    Private Sub frmSplash_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Try
            Application.DoEvents()

            GTMain.Startup(frmmain)

            Hide()
        Catch ex As Exception
            UIHelper.ShowError(ex, "启动画面")
            End
        End Try

    End Sub
End Class
