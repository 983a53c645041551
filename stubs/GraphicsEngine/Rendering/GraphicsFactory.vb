' Stand-in for the graphics engine (GraphicsEngine): factory, device, bitmap cache, windows, render target and
' the instance that shows a document. The instance draws its composition with GDI+ onto the window's control:
' the document fitted into the largest 16:9 box of the control, zoomed and panned, over a grid, with the safe
' areas (when asked) and the selection on top.
Imports System.Drawing.Imaging

Namespace GraphicsEngine

    ''' <summary>Named pictures the engine draws with (e.g. the rotate handles).</summary>
    Public Class GraphicsBitmapCache
        Inherits GraphicsBase

        Private ReadOnly m_Images As New Dictionary(Of String, Image)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>Reads an encoded picture from data, from its start.</summary>
        Public Sub AddResource(ByVal name As String, ByVal data As IO.Stream)
            If data.CanSeek Then data.Position = 0
            Using img As Image = Image.FromStream(data)
                m_Images(name) = New Bitmap(img)
            End Using
        End Sub

        Protected Overrides Sub DisposeInternal()
            For Each img In m_Images.Values
                img.Dispose()
            Next
            m_Images.Clear()
        End Sub
    End Class

    Public Class GraphicsDevice
        Inherits GraphicsBase

        Private ReadOnly m_Factory As GraphicsFactory
        Private ReadOnly m_BitmapCache As New GraphicsBitmapCache

        Friend Sub New(ByVal factory As GraphicsFactory)
            m_Factory = factory
        End Sub

        Public ReadOnly Property BitmapCache As GraphicsBitmapCache
            Get
                Return m_BitmapCache
            End Get
        End Property

        ''' <summary>The user interface events; every device of a factory gives the same one.</summary>
        Public Function GetUserInterface() As GraphicsUserInterface
            Return m_Factory.UserInterface
        End Function

        Protected Overrides Sub DisposeInternal()
            m_BitmapCache.Dispose()
        End Sub
    End Class

    Public Class GraphicsFactory
        Inherits GraphicsBase

        Private ReadOnly m_UserInterface As New GraphicsUserInterface
        Private ReadOnly m_Renderer As New GraphicsRenderer
        Private ReadOnly m_Device As GraphicsDevice

        Protected Sub New(ByVal frameRate As GraphicsRational)
            m_Device = New GraphicsDevice(Me)
        End Sub

        Public ReadOnly Property Device As GraphicsDevice
            Get
                Return m_Device
            End Get
        End Property

        Public ReadOnly Property Renderer As GraphicsRenderer
            Get
                Return m_Renderer
            End Get
        End Property

        Friend ReadOnly Property UserInterface As GraphicsUserInterface
            Get
                Return m_UserInterface
            End Get
        End Property

        Public Function CreateDevice() As GraphicsDevice
            Return New GraphicsDevice(Me)
        End Function

        Public Function CreateInstance(ByVal doc As GraphicsDocumentXML) As GraphicsInstance
            Return New GraphicsInstance(Me, doc)
        End Function

        ''' <summary>Reads a .gtxml or .gtzip file.</summary>
        Public Function OpenDocument(ByVal path As String) As GraphicsDocument
            Return GraphicsDocumentXML.Load(path)
        End Function

        Public Function OpenInstance(ByVal path As String) As GraphicsInstance
            Return CreateInstance(OpenDocument(path))
        End Function

        Protected Overrides Sub DisposeInternal()
            m_Device.Dispose()
        End Sub
    End Class

    ''' <summary>A factory with no window of its own, for working on documents off screen.</summary>
    Public Class DummyFactory
        Inherits GraphicsFactory

        Public Sub New()
            MyBase.New(New GraphicsRational(30, 1))
        End Sub
    End Class

    ''' <summary>Where an instance shows its frames.</summary>
    Public MustInherit Class GraphicsWindow
        Inherits GraphicsBase

        ''' <summary>Shows a document frame at the given pan and zoom.</summary>
        Friend MustOverride Sub Present(ByVal frame As Bitmap, ByVal panZoom As GraphicsVector)

        ''' <summary>Asks for the frame to be drawn again soon.</summary>
        Friend MustOverride Sub RequestRedraw()
    End Class

    ''' <summary>Pixels of a given size.</summary>
    Public Class GraphicsSurface
        Inherits GraphicsBase

        Public Sub New(ByVal size As GraphicsSize)
            Me.Size = size
            Bitmap = New Bitmap(Math.Max(1, size.Width), Math.Max(1, size.Height), PixelFormat.Format32bppArgb)
        End Sub

        Public ReadOnly Property Size As GraphicsSize
        Public ReadOnly Property Bitmap As Bitmap

        Protected Overrides Sub DisposeInternal()
            Bitmap.Dispose()
        End Sub
    End Class

    Public Class GraphicsRenderTarget
        Friend Sub New(ByVal size As GraphicsSize)
            Surface = New GraphicsSurface(size)
            PanZoom = New GraphicsVector(0, 0, 1)
        End Sub

        ''' <summary>The document-sized frame.</summary>
        Public Property Surface As GraphicsSurface

        ''' <summary>X, Y: pan in document pixels; Z: zoom, 1 = the document fits.</summary>
        Public Property PanZoom As GraphicsVector
    End Class

    ''' <summary>A document opened for showing and editing.</summary>
    Public Class GraphicsInstance
        Inherits GraphicsBase

        Private ReadOnly m_Factory As GraphicsFactory
        Private m_Document As GraphicsDocumentXML
        Private ReadOnly m_Composition As GraphicsComposition
        Private ReadOnly m_Target As GraphicsRenderTarget
        Private m_Window As GraphicsWindow
        Private m_Announced As Boolean
        Private m_GridVisible As Boolean
        Private m_SafeAreasVisible As Boolean

        Friend Sub New(ByVal factory As GraphicsFactory, ByVal doc As GraphicsDocumentXML)
            m_Factory = factory
            m_Document = doc
            m_Composition = New GraphicsComposition(factory.Device, doc)
            m_Target = New GraphicsRenderTarget(m_Composition.Size)
            AddHandler m_Composition.Changed, AddressOf Composition_Changed
        End Sub

        Public ReadOnly Property Factory As GraphicsFactory
            Get
                Return m_Factory
            End Get
        End Property

        Public ReadOnly Property Document As GraphicsDocumentXML
            Get
                Return m_Document
            End Get
        End Property

        Public ReadOnly Property Composition As GraphicsComposition
            Get
                Return m_Composition
            End Get
        End Property

        Public ReadOnly Property Target As GraphicsRenderTarget
            Get
                Return m_Target
            End Get
        End Property

        ''' <summary>The document size in pixels.</summary>
        Public ReadOnly Property Size As GraphicsSize
            Get
                Return m_Composition.Size
            End Get
        End Property

        Public Property GridVisible As Boolean
            Get
                Return m_GridVisible
            End Get
            Set(ByVal value As Boolean)
                m_GridVisible = value
                Composition_Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property SafeAreasVisible As Boolean
            Get
                Return m_SafeAreasVisible
            End Get
            Set(ByVal value As Boolean)
                m_SafeAreasVisible = value
                Composition_Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Public Sub SetWindowDestination(ByVal w As GraphicsWindow)
            m_Window = w
        End Sub

        Public Sub SetPanZoom(ByVal v As GraphicsVector)
            m_Target.PanZoom = v
            Composition_Changed(Me, EventArgs.Empty)
        End Sub

        Private Sub Composition_Changed(ByVal sender As Object, ByVal e As EventArgs)
            If m_Window IsNot Nothing Then m_Window.RequestRedraw()
        End Sub

        ''' <summary>
        ''' Draws the document and shows it in the window. The first drawing also reports the document's
        ''' objects to the user interface (ObjectsChanged), as a newly shown document.
        ''' </summary>
        Public Sub Invalidate()
            If IsDisposed Then Exit Sub
            Dim s As GraphicsSize = Size
            If m_Target.Surface.Size.Width <> s.Width OrElse m_Target.Surface.Size.Height <> s.Height Then
                m_Target.Surface.Dispose()
                m_Target.Surface = New GraphicsSurface(s)
            End If
            Using g As Graphics = Graphics.FromImage(m_Target.Surface.Bitmap)
                GraphicsRenderer.DrawDocument(g, m_Composition, s.Width, s.Height, Color.Black)
                DrawOverlays(g, s)
            End Using
            If m_Window IsNot Nothing Then
                m_Window.Present(m_Target.Surface.Bitmap, m_Target.PanZoom)
                m_Factory.Renderer.FrameRendered()
            End If
            If Not m_Announced Then
                m_Announced = True
                m_Factory.UserInterface.RaiseObjectsChanged()
            End If
        End Sub

        Private Sub DrawOverlays(ByVal g As Graphics, ByVal s As GraphicsSize)
            If m_GridVisible Then
                Using p As New Pen(Color.FromArgb(60, 255, 255, 255))
                    For i As Integer = 1 To 9
                        g.DrawLine(p, s.Width * i / 10.0F, 0, s.Width * i / 10.0F, s.Height)
                        g.DrawLine(p, 0, s.Height * i / 10.0F, s.Width, s.Height * i / 10.0F)
                    Next
                End Using
            End If
            If m_SafeAreasVisible Then
                Using p As New Pen(Color.FromArgb(180, 255, 255, 0))
                    g.DrawRectangle(p, s.Width * 0.05F, s.Height * 0.05F, s.Width * 0.9F, s.Height * 0.9F)
                    g.DrawRectangle(p, s.Width * 0.1F, s.Height * 0.1F, s.Width * 0.8F, s.Height * 0.8F)
                End Using
            End If
            ' The objects selected in the layers, each in a dashed box.
            Using p As New Pen(Color.DeepSkyBlue, 3) With {.DashStyle = Drawing2D.DashStyle.Dash}
                For Each l In m_Composition.Objects.OfType(Of LayerObject)()
                    Dim lb = l.GetBounds()
                    For Each o In l.Composition.Editor.SelectedObjects
                        Dim b = o.GetBounds()
                        g.DrawRectangle(p, lb.X + b.X, lb.Y + b.Y, b.Width, b.Height)
                    Next
                Next
            End Using
        End Sub

        ''' <summary>Writes the document (transparent where nothing is drawn) as a PNG file.</summary>
        Public Sub SaveSnapshot(ByVal path As String)
            Using bmp As Bitmap = GraphicsRenderer.RenderDocument(m_Composition, Size.Width, Size.Height, Color.Transparent)
                bmp.Save(path, ImageFormat.Png)
            End Using
        End Sub

        ''' <summary>The document scaled to size; background draws it over black, else transparent.</summary>
        Public Function CreateThumbnail(ByVal size As GraphicsSize, ByVal background As Boolean) As Bitmap
            Return GraphicsRenderer.RenderDocument(m_Composition, size.Width, size.Height, If(background, Color.Black, Color.Transparent))
        End Function

        ''' <summary>The document now saved: it becomes this instance's document with no unsaved changes.</summary>
        Public Sub UpdateDocument(ByVal doc As GraphicsDocumentXML)
            m_Document = doc
            m_Composition.Undo.ResetCheckpoints()
        End Sub

        Protected Overrides Sub DisposeInternal()
            RemoveHandler m_Composition.Changed, AddressOf Composition_Changed
            m_Composition.Dispose()
            m_Target.Surface.Dispose()
        End Sub
    End Class

End Namespace
