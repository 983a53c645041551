' Stand-in for the graphics engine (GraphicsEngine): documents and their files (.gtxml is the XML, .gtzip a zip of
' that XML, a thumbnail and the pictures it uses), the document formats with their sizes, degree/radian helpers and
' the PSD import (its size from the header, its composite picture from ImageMagick's convert, on one layer).
Imports System.Xml
Imports System.IO.Compression
Imports System.Drawing.Imaging

Namespace GraphicsEngine

    ''' <summary>Document formats; each has its own size (GraphicsHelper.GetSizeFromFormat).</summary>
    Public Enum GraphicsFormat
        HD1080 = 0
        HD720
        UHD2160
        PAL
        NTSC
        Square1080
        Vertical1080
    End Enum

    Public NotInheritable Class GraphicsHelper
        Public Shared Function GetSizeFromFormat(ByVal f As GraphicsFormat) As GraphicsSize
            Select Case f
                Case GraphicsFormat.HD720 : Return New GraphicsSize(1280, 720)
                Case GraphicsFormat.UHD2160 : Return New GraphicsSize(3840, 2160)
                Case GraphicsFormat.PAL : Return New GraphicsSize(720, 576)
                Case GraphicsFormat.NTSC : Return New GraphicsSize(720, 480)
                Case GraphicsFormat.Square1080 : Return New GraphicsSize(1080, 1080)
                Case GraphicsFormat.Vertical1080 : Return New GraphicsSize(1080, 1920)
                Case Else : Return New GraphicsSize(1920, 1080)
            End Select
        End Function

        ''' <summary>The format of that size, or the one nearest in size.</summary>
        Public Shared Function GetFormatFromSize(ByVal width As Integer, ByVal height As Integer) As GraphicsFormat
            Dim best As GraphicsFormat = GraphicsFormat.HD1080
            Dim bestDistance As Double = Double.MaxValue
            For Each f As GraphicsFormat In [Enum].GetValues(GetType(GraphicsFormat))
                Dim s = GetSizeFromFormat(f)
                Dim d As Double = Math.Abs(s.Width - width) + Math.Abs(s.Height - height)
                If d < bestDistance Then
                    best = f
                    bestDistance = d
                End If
            Next
            Return best
        End Function

        Public Shared Function DegreesToRadians(ByVal degrees As Single) As Single
            Return CSng(degrees * Math.PI / 180)
        End Function

        Public Shared Function RadiansToDegrees(ByVal radians As Single) As Single
            Return CSng(radians * 180 / Math.PI)
        End Function
    End Class

    ''' <summary>A document as XML: &lt;GTDocument Width Height Format&gt; with Objects and Storyboards.</summary>
    Public Class GraphicsDocumentXML
        Inherits GraphicsBase

        Public Const RootElement As String = "GTDocument"
        Protected Friend Const ZipEntry As String = "document.gtxml"
        Protected Friend Const ThumbnailEntry As String = "thumbnail.png"
        Private ReadOnly m_Xml As XmlDocument

        Protected Sub New(ByVal xml As XmlDocument)
            m_Xml = xml
        End Sub

        Protected Sub New(ByVal width As Integer, ByVal height As Integer)
            m_Xml = New XmlDocument
            Dim root As XmlElement = m_Xml.CreateElement(RootElement)
            root.SetAttribute("Width", width.ToString(Globalization.CultureInfo.InvariantCulture))
            root.SetAttribute("Height", height.ToString(Globalization.CultureInfo.InvariantCulture))
            root.SetAttribute("Format", GraphicsHelper.GetFormatFromSize(width, height).ToString())
            m_Xml.AppendChild(root)
        End Sub

        Public ReadOnly Property Xml As XmlDocument
            Get
                Return m_Xml
            End Get
        End Property

        Public ReadOnly Property Root As XmlElement
            Get
                Return m_Xml.DocumentElement
            End Get
        End Property

        Public ReadOnly Property Size As GraphicsSize
            Get
                Dim w, h As Integer
                Integer.TryParse(Root.GetAttribute("Width"), w)
                Integer.TryParse(Root.GetAttribute("Height"), h)
                If w <= 0 OrElse h <= 0 Then Return GraphicsHelper.GetSizeFromFormat(Format)
                Return New GraphicsSize(w, h)
            End Get
        End Property

        Public ReadOnly Property Format As GraphicsFormat
            Get
                Dim f As GraphicsFormat
                If [Enum].TryParse(Root.GetAttribute("Format"), f) Then Return f
                Dim w, h As Integer
                Integer.TryParse(Root.GetAttribute("Width"), w)
                Integer.TryParse(Root.GetAttribute("Height"), h)
                Return GraphicsHelper.GetFormatFromSize(w, h)
            End Get
        End Property

        ''' <summary>Writes the XML to the file.</summary>
        Public Overridable Sub Save(ByVal path As String)
            m_Xml.Save(path)
        End Sub

        ''' <summary>Reads a .gtxml file, or a .gtzip file (told by its zip signature).</summary>
        Public Shared Function Load(ByVal path As String) As GraphicsDocument
            Dim xml As New XmlDocument
            Using fs As New IO.FileStream(path, IO.FileMode.Open, IO.FileAccess.Read)
                Dim sig(1) As Byte
                Dim isZip As Boolean = fs.Read(sig, 0, 2) = 2 AndAlso sig(0) = AscW("P"c) AndAlso sig(1) = AscW("K"c)
                fs.Position = 0
                If isZip Then
                    Using zip As New ZipArchive(fs, ZipArchiveMode.Read)
                        Dim entry = zip.GetEntry(ZipEntry)
                        If entry Is Nothing Then Throw New GraphicsException("No " & ZipEntry & " in " & path)
                        Using s = entry.Open()
                            xml.Load(s)
                        End Using
                        ' A picture no longer at its saved path is taken from the copy in the zip.
                        Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "gtzip-" & Guid.NewGuid().ToString("N"))
                        For Each src As XmlNode In xml.SelectNodes("//Source")
                            If src.InnerText = "" OrElse IO.File.Exists(src.InnerText) Then Continue For
                            Dim res = zip.GetEntry("resources/" & IO.Path.GetFileName(src.InnerText))
                            If res Is Nothing Then Continue For
                            IO.Directory.CreateDirectory(dir)
                            src.InnerText = IO.Path.Combine(dir, res.Name)
                            If Not IO.File.Exists(src.InnerText) Then res.ExtractToFile(src.InnerText)
                        Next
                    End Using
                Else
                    xml.Load(fs)
                End If
            End Using
            If xml.DocumentElement Is Nothing OrElse xml.DocumentElement.Name <> RootElement Then Throw New GraphicsException("Not a graphics document: " & path)
            Return New GraphicsDocument(xml)
        End Function
    End Class

    Public Class GraphicsDocument
        Inherits GraphicsDocumentXML

        ''' <summary>An empty document of that size.</summary>
        Public Sub New(ByVal width As Integer, ByVal height As Integer)
            MyBase.New(width, height)
        End Sub

        Friend Sub New(ByVal xml As XmlDocument)
            MyBase.New(xml)
        End Sub
    End Class

    ''' <summary>A document saved as a zip holding the XML and a PNG thumbnail.</summary>
    Public Class GraphicsDocumentZip
        Inherits GraphicsDocumentXML

        Public Sub New(ByVal width As Integer, ByVal height As Integer)
            MyBase.New(width, height)
        End Sub

        Public Property Thumbnail As Image

        ''' <summary>Whether the pictures the document uses are stored in the zip as well.</summary>
        Public Property IncludeResources As Boolean

        Public Overrides Sub Save(ByVal path As String)
            Using fs As New IO.FileStream(path, IO.FileMode.Create, IO.FileAccess.Write)
                Using zip As New ZipArchive(fs, ZipArchiveMode.Create)
                    Using s = zip.CreateEntry(ZipEntry).Open()
                        Xml.Save(s)
                    End Using
                    If Thumbnail IsNot Nothing Then
                        Using s = zip.CreateEntry(ThumbnailEntry).Open()
                            Using ms As New IO.MemoryStream
                                Thumbnail.Save(ms, ImageFormat.Png)
                                ms.WriteTo(s)
                            End Using
                        End Using
                    End If
                    If IncludeResources Then
                        ' A zip being written cannot be searched, so the names stored are kept aside.
                        Dim stored As New HashSet(Of String)
                        For Each src As XmlNode In Xml.SelectNodes("//Source")
                            Dim name As String = "resources/" & IO.Path.GetFileName(src.InnerText)
                            If src.InnerText <> "" AndAlso IO.File.Exists(src.InnerText) AndAlso stored.Add(name) Then zip.CreateEntryFromFile(src.InnerText, name)
                        Next
                    End If
                End Using
            End Using
        End Sub
    End Class

    ''' <summary>Turns a Photoshop file into a graphics document: its composite picture on one layer.</summary>
    Public NotInheritable Class PSDImport
        ''' <summary>Converts psdPath and gives the path of the .gtxml file written beside a PNG of it.</summary>
        Public Shared Function Import(ByVal psdPath As String) As String
            ' The header: "8BPS", version, 6 reserved bytes, channels, then height and width (big-endian).
            Dim head(21) As Byte
            Using fs As New IO.FileStream(psdPath, IO.FileMode.Open, IO.FileAccess.Read)
                If fs.Read(head, 0, 22) < 22 OrElse Text.Encoding.ASCII.GetString(head, 0, 4) <> "8BPS" Then Throw New GraphicsException("Not a Photoshop file: " & psdPath)
            End Using
            Dim h As Integer = CInt(head(14)) << 24 Or CInt(head(15)) << 16 Or CInt(head(16)) << 8 Or head(17)
            Dim w As Integer = CInt(head(18)) << 24 Or CInt(head(19)) << 16 Or CInt(head(20)) << 8 Or head(21)
            Dim baseName As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetFileNameWithoutExtension(psdPath) & "-" & Guid.NewGuid().ToString("N").Substring(0, 8))
            Dim png As String = baseName & ".png"
            Dim psi As New ProcessStartInfo("convert", """" & psdPath & "[0]"" """ & png & """")
            psi.UseShellExecute = False
            psi.CreateNoWindow = True
            Try
                Using p As Process = Process.Start(psi)
                    p.WaitForExit()
                End Using
            Catch ex As Exception
                Throw New GraphicsException("PSD import needs ImageMagick (convert): " & ex.Message, ex)
            End Try
            If Not IO.File.Exists(png) Then Throw New GraphicsException("Could not read " & psdPath)
            Using comp As New GraphicsComposition(Nothing, New GraphicsDocument(w, h))
                Dim layer = DirectCast(comp.Objects(0), LayerObject)
                Dim pic As New ImageObject(layer.Composition)
                pic.Name = IO.Path.GetFileNameWithoutExtension(psdPath)
                pic.Bitmap.Source = png
                pic.Dimensions = New GraphicsVector(w, h, 0)
                layer.Composition.Add(pic)
                comp.ToDocument().Save(baseName & ".gtxml")
            End Using
            Return baseName & ".gtxml"
        End Function
    End Class

End Namespace
