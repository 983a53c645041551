' Stand-in for the graphics engine (GraphicsEngine): the disposable base class, the engine exception and the
' dispatcher that runs work on its own thread.
Imports System.Threading

Namespace GraphicsEngine

    ''' <summary>Base of the engine's objects: Dispose runs DisposeInternal once.</summary>
    Public Class GraphicsBase
        Implements IDisposable

        Private m_Disposed As Boolean

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return m_Disposed
            End Get
        End Property

        Protected Overridable Sub DisposeInternal()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If m_Disposed Then Exit Sub
            m_Disposed = True
            DisposeInternal()
            GC.SuppressFinalize(Me)
        End Sub
    End Class

    Public Class GraphicsException
        Inherits Exception

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(ByVal message As String, ByVal inner As Exception)
            MyBase.New(message, inner)
        End Sub
    End Class

    ''' <summary>
    ''' A worker thread with a queue: BeginInvoke queues work, Invoke queues it and waits (run inline when
    ''' already on the worker thread). Current is the engine's shared dispatcher.
    ''' </summary>
    Public Class GraphicsDispatcher
        Inherits GraphicsBase

        Private Shared ReadOnly s_Current As New GraphicsDispatcher()
        Private ReadOnly m_Queue As New Queue(Of Action)
        Private ReadOnly m_Lock As New Object
        Private m_Thread As Thread
        Private m_Stopping As Boolean

        Public Shared ReadOnly Property Current As GraphicsDispatcher
            Get
                Return s_Current
            End Get
        End Property

        Private Sub EnsureThread()
            If m_Thread IsNot Nothing Then Exit Sub
            m_Thread = New Thread(AddressOf Run)
            m_Thread.IsBackground = True
            m_Thread.Name = "GraphicsDispatcher"
            m_Thread.Start()
        End Sub

        Private Sub Run()
            Do
                Dim a As Action = Nothing
                SyncLock m_Lock
                    While m_Queue.Count = 0 AndAlso Not m_Stopping
                        Monitor.Wait(m_Lock)
                    End While
                    If m_Queue.Count = 0 Then Exit Do
                    a = m_Queue.Dequeue()
                End SyncLock
                Try
                    a()
                Catch ex As Exception
                    GraphicsLogging.WriteError(ex, "GraphicsDispatcher")
                End Try
            Loop
        End Sub

        Public Sub BeginInvoke(ByVal a As Action)
            SyncLock m_Lock
                If m_Stopping Then Exit Sub
                EnsureThread()
                m_Queue.Enqueue(a)
                Monitor.PulseAll(m_Lock)
            End SyncLock
        End Sub

        Public Sub Invoke(ByVal a As Action)
            If Thread.CurrentThread Is m_Thread OrElse m_Stopping Then
                a()
                Exit Sub
            End If
            Dim failure As Exception = Nothing
            Using done As New ManualResetEvent(False)
                BeginInvoke(Sub()
                                Try
                                    a()
                                Catch ex As Exception
                                    failure = ex
                                Finally
                                    done.Set()
                                End Try
                            End Sub)
                done.WaitOne()
            End Using
            If failure IsNot Nothing Then Throw New GraphicsException(failure.Message, failure)
        End Sub

        Protected Overrides Sub DisposeInternal()
            SyncLock m_Lock
                m_Stopping = True
                Monitor.PulseAll(m_Lock)
            End SyncLock
        End Sub
    End Class

End Namespace
