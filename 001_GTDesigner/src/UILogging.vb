Imports System.IO
Imports System.Text
Imports GraphicsEngine

''' <summary>
''' Keeps every message in memory for ToString and also appends it to a daily log file.
''' </summary>
Public Class UILogging
    Inherits GraphicsEngine.GraphicsBase
    Implements GraphicsEngine.IGraphicsLogWriter

    Private m_Log As New System.Text.StringBuilder
    Private m_LogDispatcher As GraphicsDispatcher
    Private m_LogPath As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal) + "\vMixStorage\logs"

    Public Sub New()
        m_LogDispatcher = New GraphicsDispatcher

        'Create the log folder
        If Directory.Exists(m_LogPath) = False Then
            Directory.CreateDirectory(m_LogPath)
        End If
    End Sub

    ''' <summary>
    ''' Writes a message to the log
    ''' </summary>
    ''' <param name="s"></param>
    ''' <param name="message"></param>
    Public Sub Write(ByVal s As GraphicsLoggingSeverity, ByVal message As String) Implements GraphicsEngine.IGraphicsLogWriter.Write
        ' The timestamp is taken when the message is written. The file date is taken later,
        ' when the dispatcher runs, so a message near midnight can end up in the next day's
        ' file.
        Dim cMessage As String = Now.ToString + " [" + s.ToString + "] " + message
        m_Log.AppendLine(cMessage)

        'Invoke the log writer on a seperate thread
        m_LogDispatcher.BeginInvoke(Sub() WriteLogFile(cMessage))
    End Sub

    ''' <summary>
    ''' Appends a message to the daily log file
    ''' </summary>
    Private Sub WriteLogFile(ByVal message As String)
        Try
            ' Any failure to write the file is ignored. The message still stays in the
            ' in-memory log.
            Dim path As String = m_LogPath + "\graphics-" + Now.ToString("yyyyMMdd") + ".log"
            My.Computer.FileSystem.WriteAllText(path, message + vbCrLf, True)
        Catch ex As Exception
        End Try
    End Sub


    Public Overrides Function ToString() As String
        Return m_Log.ToString
    End Function

    Protected Overrides Sub DisposeInternal()
        ' Disposes the dispatcher before the base cleanup runs.
        If m_LogDispatcher IsNot Nothing Then m_LogDispatcher.Dispose()
        MyBase.DisposeInternal()
    End Sub
End Class
