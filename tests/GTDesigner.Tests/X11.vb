Imports System.Runtime.InteropServices

''' <summary>
''' The X11 calls the start test needs to watch another process's windows on the display named
''' by DISPLAY: the shown top-level windows (title and size), and closing one as a window
''' manager would (WM_DELETE_WINDOW).
''' </summary>
Friend Module X11

    Friend Structure TopWindow
        Public Id As IntPtr
        Public Title As String
        Public Size As Size
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Private Structure XWindowAttributes
        Public x, y, width, height, border_width, depth As Integer
        Public visual, root As IntPtr
        Public [class], bit_gravity, win_gravity, backing_store As Integer
        Public backing_planes, backing_pixel As IntPtr
        Public save_under As Integer
        Public colormap As IntPtr
        Public map_installed, map_state As Integer
        Public all_event_masks, your_event_mask, do_not_propagate_mask As IntPtr
        Public override_redirect As Integer
        Public screen As IntPtr
    End Structure

    ' An XClientMessageEvent, padded to the size of the XEvent union.
    <StructLayout(LayoutKind.Sequential, Size:=192)>
    Private Structure XClientMessageEvent
        Public type As Integer
        Public serial As IntPtr
        Public send_event As Integer
        Public display, window, message_type As IntPtr
        Public format As Integer
        Public l0, l1, l2, l3, l4 As IntPtr
    End Structure

    Private Const LibX11 As String = "libX11.so.6"
    <DllImport(LibX11)> Private Function XOpenDisplay(name As IntPtr) As IntPtr
    End Function
    <DllImport(LibX11)> Private Function XCloseDisplay(d As IntPtr) As Integer
    End Function
    <DllImport(LibX11)> Private Function XDefaultRootWindow(d As IntPtr) As IntPtr
    End Function
    <DllImport(LibX11)> Private Function XQueryTree(d As IntPtr, w As IntPtr, ByRef root As IntPtr, ByRef parent As IntPtr, ByRef children As IntPtr, ByRef count As Integer) As Integer
    End Function
    <DllImport(LibX11)> Private Function XGetWindowAttributes(d As IntPtr, w As IntPtr, ByRef a As XWindowAttributes) As Integer
    End Function
    <DllImport(LibX11)> Private Function XFetchName(d As IntPtr, w As IntPtr, ByRef name As IntPtr) As Integer
    End Function
    <DllImport(LibX11)> Private Function XFree(p As IntPtr) As Integer
    End Function
    <DllImport(LibX11)> Private Function XInternAtom(d As IntPtr, name As String, onlyIfExists As Boolean) As IntPtr
    End Function
    <DllImport(LibX11)> Private Function XSendEvent(d As IntPtr, w As IntPtr, propagate As Boolean, mask As IntPtr, ByRef e As XClientMessageEvent) As Integer
    End Function
    <DllImport(LibX11)> Private Function XFlush(d As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' The top-level windows now shown (mapped).
    ''' </summary>
    Friend Function ShownWindows() As List(Of TopWindow)
        Dim res As New List(Of TopWindow)
        Dim d = XOpenDisplay(IntPtr.Zero)
        Try
            Dim root, parent, children As IntPtr, n As Integer
            XQueryTree(d, XDefaultRootWindow(d), root, parent, children, n)
            For i = 0 To n - 1
                Dim w = Marshal.ReadIntPtr(children, i * IntPtr.Size)
                Dim a As XWindowAttributes
                Dim name As IntPtr
                If XGetWindowAttributes(d, w, a) <> 0 AndAlso a.map_state = 2 Then
                    XFetchName(d, w, name)
                    res.Add(New TopWindow With {.Id = w, .Title = If(name = IntPtr.Zero, "", Marshal.PtrToStringAnsi(name)), .Size = New Size(a.width, a.height)})
                    If name <> IntPtr.Zero Then XFree(name)
                End If
            Next
            If children <> IntPtr.Zero Then XFree(children)
        Finally
            XCloseDisplay(d)
        End Try
        Return res
    End Function

    ''' <summary>
    ''' Waits up to timeoutSeconds for a shown window that matches, and returns it.
    ''' </summary>
    Friend Function WaitForWindow(match As Func(Of TopWindow, Boolean), timeoutSeconds As Integer) As TopWindow?
        Dim sw = Stopwatch.StartNew()
        Do
            For Each w In ShownWindows()
                If match(w) Then Return w
            Next
            Threading.Thread.Sleep(200)
        Loop While sw.Elapsed.TotalSeconds < timeoutSeconds
        Return Nothing
    End Function

    ''' <summary>
    ''' Asks the window to close, as a window manager's close button does.
    ''' </summary>
    Friend Sub CloseWindow(w As IntPtr)
        Dim d = XOpenDisplay(IntPtr.Zero)
        Try
            Dim e As New XClientMessageEvent With {.type = 33, .send_event = 1, .display = d, .window = w, .format = 32}
            e.message_type = XInternAtom(d, "WM_PROTOCOLS", False)
            e.l0 = XInternAtom(d, "WM_DELETE_WINDOW", False)
            XSendEvent(d, w, False, IntPtr.Zero, e)
            XFlush(d)
        Finally
            XCloseDisplay(d)
        End Try
    End Sub

End Module
