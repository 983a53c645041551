Imports System.Reflection
Imports System.Threading
Imports GraphicsEngine
Imports GTDesigner

' One main window is shared by every test, so tests must not run side by side.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Brings the main window up the way GTMain.Startup does after its licence check: log writer,
''' factory, resources, UI device, preview, frmmain.Startup and Show, with GTMain's shared fields
''' set as Startup sets them. The window lives on its own STA thread with a message loop; tests
''' reach it with MainForm and run code on that thread with Run.
''' </summary>
Public Module GTHarness

    Private m_Thread As Thread
    Private m_Form As frmmain
    Private m_Error As Exception
    Private ReadOnly m_Ready As New ManualResetEvent(False)

    ''' <summary>
    ''' The shown main window; the first call starts it, later calls return the same window.
    ''' </summary>
    Public Function MainForm() As frmmain
        SyncLock m_Ready
            If m_Thread Is Nothing Then
                m_Thread = New Thread(AddressOf UIThread)
                m_Thread.SetApartmentState(ApartmentState.STA)
                m_Thread.IsBackground = True
                m_Thread.Start()
            End If
        End SyncLock
        ' Load reports a failure in a message box and then ends, which would leave this waiting.
        If Not m_Ready.WaitOne(TimeSpan.FromMinutes(2)) Then Throw New TimeoutException("The main window did not show (is a message box open?).")
        If m_Error IsNot Nothing Then Throw New InvalidOperationException("The main window did not start.", m_Error)
        Return m_Form
    End Function

    ''' <summary>
    ''' Runs f on the window's thread and returns what it returns.
    ''' </summary>
    Public Function Run(Of T)(f As Func(Of T)) As T
        Return DirectCast(MainForm().Invoke(f), T)
    End Function

    Public Sub Run(a As Action)
        MainForm().Invoke(a)
    End Sub

    ''' <summary>
    ''' Reads a private field of the window, e.g. "m_Instance".
    ''' </summary>
    Public Function FormField(name As String) As Object
        Return GetType(frmmain).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(MainForm())
    End Function

    Private Sub UIThread()
        Try
            m_Form = Start()
        Catch ex As Exception
            m_Error = ex
        End Try
        m_Ready.Set()
        If m_Error Is Nothing Then
            AddHandler AppDomain.CurrentDomain.DomainUnload, AddressOf StopWindow
            Application.Run()
        End If
    End Sub

    ''' <summary>
    ''' Ends the window's message loop before the test domain unloads, so a paint still running then
    ''' doesn't fail the runner.
    ''' </summary>
    Private Sub StopWindow(sender As Object, e As EventArgs)
        Try
            m_Form.BeginInvoke(New Action(AddressOf Application.ExitThread))
            m_Thread.Join(5000)
        Catch
        End Try
    End Sub

    Private Sub SetShared(name As String, value As Object)
        GetType(GTMain).GetField(name, BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, value)
    End Sub

    ''' <summary>
    ''' GTMain.Startup from the licence check on, with the licence object it made.
    ''' </summary>
    Private Function Start() As frmmain
        Dim frm As New frmmain
        SetShared("m_Form", frm)
        SetShared("m_Licensing", New GraphicsLicensing())
        Dim log As New UILogging
        SetShared("m_Log", log)
        GraphicsLogging.Writer = log
        SetShared("m_Factory", New D2DEngine.D2DFactory(New GraphicsRational(30, 1)))
        GTMain.AddResources()
        GetType(GTMain).GetMethod("CreateUIDevice", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, Nothing)
        SetShared("m_Preview", New GraphicsPreview(GTMain.UIDevice))
        frm.Startup()
        frm.Show()
        Application.DoEvents()
        Return frm
    End Function

End Module
