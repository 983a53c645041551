Imports System.IO
Imports vMixCodecLibraryNet

''' <summary>
''' One file of the list: read once when it is added, then converted to a ProRes MOV on a worker thread.
''' </summary>
Public Class ConvertTask
    Public Event ProgressChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    Private m_Filename As String
    Private m_Duration As TimeSpan
    Private m_Information As String
    Private m_Progress As String
    Private m_Invalid As Boolean = False
    Private m_Encoder As VCProResEncoder
    Private ReadOnly m_Lock As New Object()

    ''' <summary>
    ''' A file that cannot be read is kept as invalid, with the reason in Information.
    ''' </summary>
    Public Sub New(ByVal filename As String)
        m_Filename = filename

        Try
            Dim media As New VCMediaFile(filename)

            m_Duration = media.Duration
            m_Information = String.Format("{0}: {1} {2}x{3} {4:0.##} fps", media.FormatName, media.VideoCodec, media.Width, media.Height, media.FrameRate)
            If media.AudioCodec <> "" Then
                m_Information += String.Format(", {0} {1} Hz {2} ch", media.AudioCodec, media.SampleRate, media.Channels)
            End If
            m_Progress = "等待"
        Catch ex As Exception
            m_Invalid = True
            m_Information = ex.Message
            m_Progress = "无效文件"
        End Try
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return Path.GetFileName(m_Filename)
        End Get
    End Property

    Public ReadOnly Property Filename As String
        Get
            Return m_Filename
        End Get
    End Property

    Public ReadOnly Property Duration As TimeSpan
        Get
            Return m_Duration
        End Get
    End Property

    Public ReadOnly Property Information As String
        Get
            Return m_Information
        End Get
    End Property

    Public ReadOnly Property Progress As String
        Get
            Return m_Progress
        End Get
    End Property

    Public ReadOnly Property IsInvalid As Boolean
        Get
            Return m_Invalid
        End Get
    End Property

    ''' <summary>
    ''' Writes [name].mov into outputFolder, or beside the source when it is empty. Blocks until done or
    ''' cancelled; errors end up in Progress.
    ''' </summary>
    Public Sub Convert(ByVal profile As VCProResProfile, ByVal outputFolder As String)
        Dim encoder As New VCProResEncoder()
        AddHandler encoder.ProgressChanged, Sub(sender, fraction) SetProgress(CInt(Math.Floor(fraction * 100)).ToString() & "%")

        SyncLock m_Lock
            m_Encoder = encoder
        End SyncLock

        Dim folder As String = outputFolder
        If String.IsNullOrEmpty(folder) Then folder = Path.GetDirectoryName(m_Filename)
        Dim destination As String = Path.Combine(folder, Path.GetFileNameWithoutExtension(m_Filename) & ".mov")

        Try
            SetProgress("0%")

            If encoder.Encode(m_Filename, m_Duration, destination, profile) Then
                SetProgress("完成")
            Else
                ' A cancelled file is incomplete.
                File.Delete(destination)
                SetProgress("已取消")
            End If
        Catch ex As Exception
            SetProgress("错误: " & ex.Message)
        Finally
            SyncLock m_Lock
                m_Encoder = Nothing
            End SyncLock
        End Try
    End Sub

    ''' <summary>
    ''' Stops a running Convert; does nothing when none runs.
    ''' </summary>
    Public Sub Cancel()
        SyncLock m_Lock
            If m_Encoder IsNot Nothing Then m_Encoder.Cancel()
        End SyncLock
    End Sub

    Private Sub SetProgress(ByVal text As String)
        If text = m_Progress Then Exit Sub

        m_Progress = text
        RaiseEvent ProgressChanged(Me, EventArgs.Empty)
    End Sub
End Class
