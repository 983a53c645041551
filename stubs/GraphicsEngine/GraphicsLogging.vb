' Stand-in for the graphics engine's logging (GraphicsEngine): every line goes to the Writer the program sets.
Namespace GraphicsEngine

    Public Enum GraphicsLoggingSeverity
        Information
        Warning
        [Error]
    End Enum

    Public Interface IGraphicsLogWriter
        Sub Write(ByVal s As GraphicsLoggingSeverity, ByVal message As String)
    End Interface

    Public NotInheritable Class GraphicsLogging
        Public Shared Property Writer As IGraphicsLogWriter

        Public Shared Sub Write(ByVal s As GraphicsLoggingSeverity, ByVal message As String)
            Dim w As IGraphicsLogWriter = Writer
            If w Is Nothing Then Exit Sub
            Try
                w.Write(s, message)
            Catch
            End Try
        End Sub

        Public Shared Sub WriteError(ByVal ex As Exception, ByVal source As String)
            Write(GraphicsLoggingSeverity.Error, source & ": " & If(ex Is Nothing, "", ex.ToString()))
        End Sub
    End Class

End Namespace
