' Stores graphics settings as child elements of one graphics root in an XML file under the common
' application data folder. The constructor loads the file if it exists and makes sure the root
' exists, so every getter and setter can use it directly. Single values are stored as element
' text, and arrays as repeated item children. The recent-files list is one such array, kept
' most-recent-first. Changes stay in memory until Save writes the whole document back.
Imports System.Xml

Public Class GraphicsSettings
    Dim m_Path As String
    Dim m_XML As XmlDocument
    Dim m_Root As XmlNode
    Public Sub New()
        m_Path = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\calneRel\graphics.xml"
        m_XML = New XmlDocument
        If System.IO.File.Exists(m_Path) Then
            Try
                ' A load error is logged and swallowed, and the root lookup below then falls back
                ' to a fresh in-memory root.
                m_XML.Load(m_Path)
            Catch ex As Exception
                GraphicsEngine.GraphicsLogging.WriteError(ex, "GraphicsSettingsLoadXML")
            End Try
        End If
        m_Root = m_XML.SelectSingleNode("graphics")
        If m_Root Is Nothing Then
            m_Root = m_XML.CreateElement("graphics")
            m_XML.AppendChild(m_Root)
        End If
    End Sub

    Public Function GetString(ByVal name As String, ByVal defaultValue As String) As String
        ' The name is evaluated as an XPath relative to the root, so it must be a plain element
        ' name; a missing element returns the default.
        Dim e As XmlNode = m_Root.SelectSingleNode(name)
        If e IsNot Nothing Then
            Return e.InnerText
        Else
            Return defaultValue
        End If
    End Function

    Public Sub SetString(ByVal name As String, ByVal value As String)
        Dim e As XmlNode = m_Root.SelectSingleNode(name)
        If e Is Nothing Then
            e = m_XML.CreateElement(name)
            m_Root.AppendChild(e)
        End If
        e.InnerText = value
    End Sub

    Public Function GetStringArray(ByVal name As String) As String()
        Dim l As New List(Of String)
        Dim e As XmlNode = m_Root.SelectSingleNode(name)
        If e IsNot Nothing Then
            For Each a As XmlNode In e.SelectNodes("item")
                l.Add(a.InnerText)
            Next
        End If
        Return l.ToArray
    End Function
    Public Sub SetStringArray(ByVal name As String, ByVal values As String())
        Dim e As XmlNode = m_Root.SelectSingleNode(name)
        If e Is Nothing Then
            e = m_XML.CreateElement(name)
            m_Root.AppendChild(e)
        End If
        ' Clearing InnerXml drops the old item children so the element holds exactly the new
        ' values; Nothing leaves it empty.
        e.InnerXml = ""
        If values IsNot Nothing Then
            For Each s As String In values
                Dim i As XmlNode = m_XML.CreateElement("item")
                i.InnerText = s
                e.AppendChild(i)
            Next
        End If
    End Sub

    Public Function GetRecent() As String()
        Return GetStringArray("Recent")
    End Function

    Public Sub AddRecent(ByVal szFilename As String)
        Dim l As New List(Of String)
        l.AddRange(GetRecent())
        ' Removing then inserting at index 0 moves an existing entry to the front, e.g. [a.txt,
        ' B.txt] plus b.TXT gives [b.TXT, a.txt].
        RemoveCaseInsensitive(l, szFilename)
        l.Insert(0, szFilename)
        SetStringArray("Recent", l.ToArray)
    End Sub
    Public Sub RemoveRecent(ByVal szFilename As String)
        Dim l As New List(Of String)
        l.AddRange(GetRecent())
        RemoveCaseInsensitive(l, szFilename)
        SetStringArray("Recent", l.ToArray)
    End Sub
    Private Sub RemoveCaseInsensitive(ByVal l As List(Of String), ByVal szFilename As String)
        If l IsNot Nothing Then
            ' Walking backwards keeps RemoveAt from shifting entries not yet visited, so every
            ' match is removed; null entries are skipped, and szFilename must not be Nothing.
            For i As Integer = l.Count - 1 To 0 Step -1
                Dim str As String = l(i)
                If str IsNot Nothing AndAlso str.ToLower = szFilename.ToLower Then
                    l.RemoveAt(i)
                End If
            Next
        End If
    End Sub
    Public Sub SetRecent(ByVal s As String())
        SetStringArray("Recent", s)
    End Sub
    Public Sub ClearRecent()
        SetStringArray("Recent", New String() {})
    End Sub

    Public Sub Save()
        ' Creating the folder first lets the first save succeed when the folder does not exist
        ' yet.
        System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(m_Path))
        m_XML.Save(m_Path)
    End Sub
End Class
