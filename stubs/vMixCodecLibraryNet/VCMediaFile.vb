' Stand-in for the codec library's file reader (vMixCodecLibraryNet): ffprobe reads the format, duration and streams.
Imports System.Globalization
Imports System.IO

Namespace vMixCodecLibraryNet

    Public Class VCMediaFile
        Public ReadOnly Property FormatName As String
        Public ReadOnly Property Duration As TimeSpan
        Public ReadOnly Property VideoCodec As String
        Public ReadOnly Property Width As Integer
        Public ReadOnly Property Height As Integer
        Public ReadOnly Property FrameRate As Double
        ''' <summary>Empty when the file has no audio.</summary>
        Public ReadOnly Property AudioCodec As String = ""
        Public ReadOnly Property SampleRate As Integer
        Public ReadOnly Property Channels As Integer

        ''' <summary>Throws IOException with ffprobe's message when the file cannot be read or has no video.</summary>
        Public Sub New(ByVal filename As String)
            Dim errors As New Text.StringBuilder()
            Dim lines As New List(Of String)()

            Using p As Process = LibraryUtils.StartTool("ffprobe", "-v error -show_entries format=format_name,duration:stream=codec_type,codec_name,width,height,r_frame_rate,sample_rate,channels -of compact " & LibraryUtils.Quote(filename), errors)
                Dim line As String = p.StandardOutput.ReadLine()
                While line IsNot Nothing
                    lines.Add(line)
                    line = p.StandardOutput.ReadLine()
                End While
                p.WaitForExit()
                If p.ExitCode <> 0 Then Throw New IOException(LastLine(errors, "ffprobe failed").Replace(filename & ": ", ""))
            End Using

            For Each line As String In lines
                Dim values As New Dictionary(Of String, String)()
                For Each pair As String In line.Split("|"c)
                    Dim i As Integer = pair.IndexOf("="c)
                    If i > 0 Then values(pair.Substring(0, i)) = pair.Substring(i + 1)
                Next

                If line.StartsWith("format|") Then
                    FormatName = Value(values, "format_name")
                    Duration = TimeSpan.FromSeconds(Number(Value(values, "duration")))
                ElseIf Value(values, "codec_type") = "video" AndAlso VideoCodec Is Nothing Then
                    VideoCodec = Value(values, "codec_name")
                    Width = CInt(Number(Value(values, "width")))
                    Height = CInt(Number(Value(values, "height")))
                    Dim rate() As String = Value(values, "r_frame_rate").Split("/"c)
                    If rate.Length = 2 AndAlso Number(rate(1)) <> 0 Then FrameRate = Number(rate(0)) / Number(rate(1))
                ElseIf Value(values, "codec_type") = "audio" AndAlso AudioCodec = "" Then
                    AudioCodec = Value(values, "codec_name")
                    SampleRate = CInt(Number(Value(values, "sample_rate")))
                    Channels = CInt(Number(Value(values, "channels")))
                End If
            Next

            If VideoCodec Is Nothing Then Throw New IOException("No video stream in " & Path.GetFileName(filename))
        End Sub

        Private Shared Function Value(ByVal values As Dictionary(Of String, String), ByVal key As String) As String
            Dim s As String = Nothing
            If values.TryGetValue(key, s) Then Return s
            Return ""
        End Function

        Private Shared Function Number(ByVal s As String) As Double
            Dim d As Double
            Double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, d)
            Return d
        End Function

        Friend Shared Function LastLine(ByVal errors As Text.StringBuilder, ByVal fallback As String) As String
            Dim all() As String
            SyncLock errors : all = errors.ToString().Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries) : End SyncLock
            If all.Length = 0 Then Return fallback
            Return all(all.Length - 1)
        End Function
    End Class

End Namespace
