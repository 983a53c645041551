' Bootstraps and tears down the designer's shared graphics objects. Preload, called when the
' splash screen loads, loads the SlimDX assembly and every DLL from an x64 or x86 subfolder, then
' hooks assembly resolution and both unhandled-exception events. Startup upgrades settings, checks
' the license, installs the logger, creates the D2D factory, registers bitmap resources, builds
' the UI device and the preview on it, then shows the main form. The shared fields live for the
' whole process and are exposed read-only. Shutdown disposes them in roughly the reverse order.
Imports System.Runtime.CompilerServices
Imports GraphicsEngine

Friend Class GTMain

    Private Shared m_SlimDX As System.Reflection.Assembly
    Private Shared m_Licensing As GraphicsLicensing
    Private Shared m_Log As UILogging
    Private Shared m_Factory As GraphicsFactory
    Private Shared m_UIDevice As GraphicsDevice
    Private Shared m_Preview As GraphicsPreview
    Private Shared m_Form As frmmain

    ''' <summary>
    ''' SetDllDirectory adds the folder to the native DLL search path, and then each file ending in
    ''' ".dll" (matched in any case) is loaded up front, so later loads that depend on these modules
    ''' can find them.
    ''' </summary>
    Private Shared Sub _PreLoadDLLs(szPath As String)
        Kernel32.SetDllDirectory(szPath)

        For Each file In System.IO.Directory.GetFiles(szPath)
            If IO.Path.GetFileName(file).ToLower.EndsWith(".dll") Then
                Kernel32.LoadLibrary(file)
            End If
        Next
    End Sub

    Public Shared ReadOnly Property Log As UILogging
        Get
            Return m_Log
        End Get
    End Property

    Public Shared ReadOnly Property Preview As GraphicsPreview
        Get
            Return m_Preview
        End Get
    End Property

    Public Shared ReadOnly Property Licensing As GraphicsLicensing
        Get
            Return m_Licensing
        End Get
    End Property

    Public Shared ReadOnly Property UIDevice As GraphicsDevice
        Get
            Return m_UIDevice
        End Get
    End Property

    Public Shared ReadOnly Property Factory As GraphicsFactory
        Get
            Return m_Factory
        End Get
    End Property

    ''' <summary>
    ''' A requested name starting with "SlimDX" includes the full display name with version, and any
    ''' such request gets the preloaded assembly. Other requests return Nothing, so the normal load
    ''' failure goes on.
    ''' </summary>
    Private Shared Function _AssemblyResolve(sender As Object, e As ResolveEventArgs) As System.Reflection.Assembly
        If e.Name.StartsWith("SlimDX") Then
            Return m_SlimDX
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' The folder is chosen by pointer size: in a 64-bit process IntPtr.Size is 8, giving the
    ''' application folder plus "\x64". Anything else gets "\x86".
    ''' </summary>
    Private Shared Function _GetAssemblyPath() As String
        Dim szPath = My.Application.Info.DirectoryPath
        If IntPtr.Size = 8 Then
            szPath &= "\x64"
        Else
            szPath &= "\x86"
        End If
        Return szPath
    End Function

    Public Shared Sub Preload()
        _PreLoadSlimDX()

        ' This handler is registered only after _PreLoadSlimDX has set m_SlimDX, so it never hands
        ' back an unloaded Nothing for SlimDX requests.
        AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf _AssemblyResolve

        AddHandler Application.ThreadException, AddressOf _ThreadException
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf _UnhandledException
    End Sub

    Private Shared Sub _PreLoadSlimDX()
        Dim szPath = _GetAssemblyPath()

        m_SlimDX = System.Reflection.Assembly.LoadFrom(szPath + "\SlimDX.lib")

        _PreLoadDLLs(szPath)
    End Sub

    Private Shared Sub _UnhandledException(sender As Object, e As UnhandledExceptionEventArgs)
        ' The handler shows only exception objects; any other thrown object is ignored.
        If TypeOf e.ExceptionObject Is Exception Then
            UIHelper.ShowError(e.ExceptionObject, "未处理")
        End If
    End Sub

    Private Shared Sub _ThreadException(ByVal sender As Object, ByVal e As System.Threading.ThreadExceptionEventArgs)

        ' Errors raised off the UI thread are marshalled to the main form. Before Startup sets
        ' m_Form, they are only logged.
        If e.Exception IsNot Nothing Then

            If m_Form IsNot Nothing Then
                If m_Form.InvokeRequired Then
                    m_Form.BeginInvoke(Sub() UIHelper.ShowError(e.Exception, "UnhandledThread"))
                Else
                    UIHelper.ShowError(e.Exception, "UnhandledThread")
                End If
            Else
                GraphicsLogging.WriteError(e.Exception, "UnhandledThread")
            End If

        End If

    End Sub

    Public Shared Sub Startup(ByVal frm As frmmain)

        ' Upgrade user settings if required
        If Not My.Settings.Upgraded Then
            My.Settings.Upgrade()
            My.Settings.Upgraded = True
            My.Settings.Save()
        End If

        m_Form = frm

        m_Licensing = New GraphicsLicensing()

        ' An exception here stops Startup before any graphics object exists. The splash screen
        ' catches it, shows it and ends the process.
        If Not m_Licensing.Enabled Then
            Throw New GraphicsException("未找到授权，请确认 calneRel 已正确安装并注册后重试。")
        End If

        m_Log = New UILogging

        ' The writer is set before the factory and device are created, so messages logged during
        ' their creation reach m_Log.
        GraphicsLogging.Writer = m_Log
        ' AddResources and CreateUIDevice both use m_Factory, so the factory must be created
        ' first.
        m_Factory = New D2DEngine.D2DFactory(New GraphicsRational(30, 1))

        AddResources()
        CreateUIDevice()

        m_Preview = New GraphicsPreview(m_UIDevice)

        frm.Startup()

        frm.Show()

    End Sub

    Public Shared Sub AddResources()
        AddResource("rotate16", My.Resources.rotate16)
        AddResource("rotate32", My.Resources.rotate32)
    End Sub

    ''' <summary>
    ''' The bitmap is encoded as PNG into a memory stream, which the factory device's bitmap cache
    ''' stores under the given key.
    ''' </summary>
    Private Shared Sub AddResource(szName As String, b As Bitmap)
        Dim ms = New IO.MemoryStream()
        b.Save(ms, System.Drawing.Imaging.ImageFormat.Png)

        m_Factory.Device.BitmapCache.AddResource(szName, ms)
    End Sub

    ''' <summary>
    ''' The preview is disposed before the device it was built on, and the device before its
    ''' factory. This expects Startup to have completed.
    ''' </summary>
    Public Shared Sub Shutdown()
        m_Preview.Dispose()
        DisposeUIDevice()
        m_Factory.Dispose()
        frmSplash.Close()

        ' The writer is detached before m_Log is disposed, so no later log call reaches a disposed
        ' logger.
        GraphicsLogging.Writer = Nothing

        If m_Log IsNot Nothing Then
            m_Log.Dispose()
            m_Log = Nothing
        End If
    End Sub

    Private Shared Sub CreateUIDevice()

        ' The device is created through the graphics dispatcher. Startup reads m_UIDevice right
        ' afterwards, so it relies on Invoke finishing before it returns.
        GraphicsDispatcher.Current.Invoke(Sub()
                                              m_UIDevice = m_Factory.CreateDevice
                                          End Sub)

    End Sub

    Private Shared Sub DisposeUIDevice()

        GraphicsDispatcher.Current.Invoke(Sub()
                                              m_UIDevice.Dispose()
                                              m_UIDevice = Nothing
                                          End Sub)

    End Sub

    Public Shared Sub BrowseURL(ByVal url As String)
        Try
            ' With UseShellExecute the shell opens the URL with its default handler. Any failure
            ' is logged and not rethrown.
            Dim pi As New Process
            With pi.StartInfo
                .FileName = url
                .UseShellExecute = True
            End With
            pi.Start()
        Catch ex As Exception
            GraphicsLogging.WriteError(ex, "BrowseURL")
        End Try
    End Sub
End Class
