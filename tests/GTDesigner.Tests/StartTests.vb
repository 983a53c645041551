Imports System.IO

Public Class StartTests

    ''' <summary>
    ''' The program as a user starts it: the splash shows, then the licence message over it;
    ''' once the message is closed the program ends without showing its main window.
    ''' </summary>
    <Fact>
    Public Sub StartShowsSplashThenLicenceMessageThenEnds()
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "GTDesigner.exe") & """")
        psi.UseShellExecute = False
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        ' Windows already on the display (another test's) are not the program's.
        Dim before = X11.ShownWindows().Select(Function(w) w.Id).ToList()
        Using p = Process.Start(psi)
            Try
                Dim splash = X11.WaitForWindow(Function(w) Not before.Contains(w.Id) AndAlso w.Size = New Size(480, 270), 60)
                Assert.True(splash.HasValue, "the splash did not show")
                Dim box = X11.WaitForWindow(Function(w) Not before.Contains(w.Id) AndAlso w.Id <> splash.Value.Id, 60)
                Assert.True(box.HasValue, "no message showed")
                X11.CloseWindow(box.Value.Id)
                Assert.True(p.WaitForExit(30000), "the program did not end")
            Finally
                If Not p.HasExited Then p.Kill()
            End Try
        End Using
    End Sub

End Class
