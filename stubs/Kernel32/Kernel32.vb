' Stand-in for the Windows kernel32 calls the start makes (SetDllDirectory, LoadLibrary): there is
' no kernel32 here, so the search folder and the loaded libraries are kept in managed state.
Class Kernel32
    Private Shared m_DllDirectory As String
    Private Shared m_Loaded As New List(Of String)

    ''' <summary>
    ''' Sets the folder LoadLibrary searches for a bare file name. False if the folder is missing.
    ''' </summary>
    Public Shared Function SetDllDirectory(lpPathName As String) As Boolean
        If lpPathName IsNot Nothing AndAlso Not IO.Directory.Exists(lpPathName) Then Return False
        m_DllDirectory = lpPathName
        Return True
    End Function

    ''' <summary>
    ''' Returns a handle for the library file: the same handle each time the same file is loaded,
    ''' IntPtr.Zero when it is found neither as given nor in the folder set by SetDllDirectory.
    ''' </summary>
    Public Shared Function LoadLibrary(lpFileName As String) As IntPtr
        Dim path As String = lpFileName
        If Not IO.File.Exists(path) AndAlso m_DllDirectory IsNot Nothing Then path = IO.Path.Combine(m_DllDirectory, lpFileName)
        If Not IO.File.Exists(path) Then Return IntPtr.Zero
        path = IO.Path.GetFullPath(path)
        If Not m_Loaded.Contains(path) Then m_Loaded.Add(path)
        Return New IntPtr(m_Loaded.IndexOf(path) + 1)
    End Function
End Class
