' Stand-in for the codec library's loader (vMixCodecLibraryNet): the "libraries" are Debian's ffmpeg and ffprobe.
Imports System.IO

Namespace vMixCodecLibraryNet

    Public NotInheritable Class LibraryUtils
        ''' <summary>The folder that holds ffmpeg and ffprobe.</summary>
        Public Shared Property LibraryPath As String

        ''' <summary>Uses the program's folder when it holds ffmpeg, else the first folder on PATH that does.</summary>
        Public Shared Sub SetDefaultLibraryPath()
            LibraryPath = AppDomain.CurrentDomain.BaseDirectory
            If File.Exists(Path.Combine(LibraryPath, "ffmpeg")) Then Exit Sub

            For Each folder As String In (Environment.GetEnvironmentVariable("PATH") & "").Split(Path.PathSeparator)
                If folder <> "" AndAlso File.Exists(Path.Combine(folder, "ffmpeg")) Then
                    LibraryPath = folder
                    Exit Sub
                End If
            Next
        End Sub

        Friend Shared Function ToolPath(ByVal name As String) As String
            If String.IsNullOrEmpty(LibraryPath) Then SetDefaultLibraryPath()
            Return Path.Combine(LibraryPath, name)
        End Function

        ''' <summary>Runs a tool with stdout read by the caller and stderr collected; the caller waits for it.</summary>
        Friend Shared Function StartTool(ByVal name As String, ByVal arguments As String, ByVal errors As Text.StringBuilder) As Process
            Dim psi As New ProcessStartInfo(ToolPath(name), arguments)
            psi.UseShellExecute = False
            psi.CreateNoWindow = True
            psi.RedirectStandardOutput = True
            psi.RedirectStandardError = True

            Dim p As New Process()
            p.StartInfo = psi
            AddHandler p.ErrorDataReceived, Sub(s, e)
                                                If e.Data IsNot Nothing Then SyncLock errors : errors.AppendLine(e.Data) : End SyncLock
                                            End Sub
            p.Start()
            p.BeginErrorReadLine()
            Return p
        End Function

        Friend Shared Function Quote(ByVal s As String) As String
            Return """" & s.Replace("""", "\""") & """"
        End Function
    End Class

    Public NotInheritable Class vMixCodecLibrary
        ''' <summary>Checks that ffmpeg and ffprobe are there; throws when one is missing.</summary>
        Public Shared Sub LoadLibraries()
            For Each name As String In {"ffmpeg", "ffprobe"}
                If Not File.Exists(LibraryUtils.ToolPath(name)) Then
                    Throw New FileNotFoundException(name & " not found in " & LibraryUtils.LibraryPath, LibraryUtils.ToolPath(name))
                End If
            Next
        End Sub
    End Class

End Namespace
