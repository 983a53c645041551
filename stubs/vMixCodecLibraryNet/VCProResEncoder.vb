' Stand-in for the codec library's ProRes encoder (vMixCodecLibraryNet): ffmpeg (prores_ks, PCM audio) writes the QuickTime file.
Imports System.Globalization

Namespace vMixCodecLibraryNet

    Public Class VCProResEncoder
        ''' <summary>Raised on the encoding thread with the part done, 0 to 1.</summary>
        Public Event ProgressChanged(ByVal sender As Object, ByVal fraction As Double)

        Private m_Process As Process
        Private m_Cancelled As Boolean

        ''' <summary>
        ''' Encodes source into destination (overwritten). Returns False when Cancel stopped it; throws with
        ''' ffmpeg's message when it fails. duration is used only to work out the progress.
        ''' </summary>
        Public Function Encode(ByVal source As String, ByVal duration As TimeSpan, ByVal destination As String, ByVal profile As VCProResProfile) As Boolean
            Dim pixelFormat As String = If(profile >= VCProResProfile.prores4444, "yuva444p10le", "yuv422p10le")
            Dim arguments As String = "-nostdin -y -v error -i " & LibraryUtils.Quote(source) &
                " -c:v prores_ks -profile:v " & CInt(profile).ToString() & " -pix_fmt " & pixelFormat &
                " -c:a pcm_s16le -f mov -progress pipe:1 -nostats " & LibraryUtils.Quote(destination)
            Dim errors As New Text.StringBuilder()

            SyncLock Me
                If m_Cancelled Then Return False
                m_Process = LibraryUtils.StartTool("ffmpeg", arguments, errors)
            End SyncLock

            Try
                Dim line As String = m_Process.StandardOutput.ReadLine()
                While line IsNot Nothing
                    If line.StartsWith("out_time_us=") AndAlso duration.Ticks > 0 Then
                        Dim us As Long
                        If Long.TryParse(line.Substring(12), NumberStyles.Integer, CultureInfo.InvariantCulture, us) Then
                            RaiseEvent ProgressChanged(Me, Math.Max(0, Math.Min(1, us * 10 / duration.Ticks)))
                        End If
                    ElseIf line = "progress=end" Then
                        RaiseEvent ProgressChanged(Me, 1)
                    End If
                    line = m_Process.StandardOutput.ReadLine()
                End While
                m_Process.WaitForExit()

                If m_Cancelled Then Return False
                If m_Process.ExitCode <> 0 Then Throw New InvalidOperationException(VCMediaFile.LastLine(errors, "ffmpeg failed"))
                Return True
            Finally
                SyncLock Me
                    m_Process.Dispose()
                    m_Process = Nothing
                End SyncLock
            End Try
        End Function

        ''' <summary>Stops a running Encode, or the next one; safe from any thread.</summary>
        Public Sub Cancel()
            SyncLock Me
                m_Cancelled = True
                If m_Process IsNot Nothing Then
                    Try
                        m_Process.Kill()
                    Catch ex As InvalidOperationException
                        ' It had already ended.
                    End Try
                End If
            End SyncLock
        End Sub
    End Class

End Namespace
