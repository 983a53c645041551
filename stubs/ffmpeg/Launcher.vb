' Stand-in for the bundled streaming\ffmpeg.exe: turns the Windows path separators in its arguments round and hands them on to Debian's ffmpeg.
Module Launcher

    Function Main(ByVal args As String()) As Integer
        Dim arguments_ As New List(Of String)
        For Each arg_ As String In args
            arguments_.Add("""" & arg_.Replace("\", "/").Replace("""", "\""") & """")
        Next
        Dim startInfo_ As New ProcessStartInfo("/usr/bin/ffmpeg", String.Join(" ", arguments_))
        startInfo_.UseShellExecute = False
        Using ffmpeg_ As Process = Process.Start(startInfo_)
            ffmpeg_.WaitForExit()
            Return ffmpeg_.ExitCode
        End Using
    End Function

End Module
