Imports GraphicsUI

Public Class GraphicsSettingsTests

    <Fact>
    Public Sub SavedValuesListsAndRecentFilesAreReadBackByANewInstance()
        Dim s As New GraphicsSettings
        ' m_Path is private. It is read so the real settings file can be backed up here and
        ' restored in Finally.
        Dim path As String = CStr(GetType(GraphicsSettings).GetField("m_Path", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(s))
        Dim backup As String = If(IO.File.Exists(path), IO.File.ReadAllText(path), Nothing)
        Dim folderExisted As Boolean = IO.Directory.Exists(IO.Path.GetDirectoryName(path))
        Try
            s.SetString("Theme", "Charcoal7")
            s.SetStringArray("Folders", {"a", "b"})
            s.ClearRecent()
            s.AddRecent("C:\one.gtzip")
            s.AddRecent("C:\two.gtzip")
            ' The same path in other letter case replaces the first entry and moves to the front.
            ' The list therefore reads newest first with two entries.
            s.AddRecent("c:\ONE.gtzip")
            s.Save()
            Dim again As New GraphicsSettings
            Assert.Equal("Charcoal7", again.GetString("Theme", ""))
            ' A missing key returns the default that was passed in.
            Assert.Equal("x", again.GetString("Missing", "x"))
            Assert.Equal({"a", "b"}, again.GetStringArray("Folders"))
            Assert.Equal({"c:\ONE.gtzip", "C:\two.gtzip"}, again.GetRecent())
        Finally
            If backup Is Nothing Then IO.File.Delete(path) Else IO.File.WriteAllText(path, backup)
            ' Removes the folder only when Save created it.
            If Not folderExisted Then IO.Directory.Delete(IO.Path.GetDirectoryName(path))
        End Try
    End Sub
End Class
