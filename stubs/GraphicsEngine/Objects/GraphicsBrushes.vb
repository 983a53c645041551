' Stand-in for the graphics engine (GraphicsEngine): brushes (colour, gradient, bitmap), strokes and the shape
' objects that carry them (rectangle, ellipse, triangles, QR code).
Imports GraphicsEngine.GraphicsTypes

Namespace GraphicsEngine

    Public Enum GraphicsBrushType
        None = 0
        Color = 1
        LinearGradient = 2
        RadialGradient = 3
        Bitmap = 4
    End Enum

    ''' <summary>The gradient kinds; their values equal the gradient members of GraphicsBrushType.</summary>
    Public Enum GraphicsGradientType
        LinearGradient = GraphicsBrushType.LinearGradient
        RadialGradient = GraphicsBrushType.RadialGradient
    End Enum

    Public Enum GraphicsWrap
        Clamp
        Repeat
        Mirror
        Repeat_Mirror
    End Enum

    Public Enum GraphicsSizeMode
        Clipped
        Stretch
        Uniform
        UniformToFill
    End Enum

    Public Enum GraphicsDashStyle
        Solid
        Dash
        Dot
        DashDot
        DashDotDot
    End Enum

    Public Enum GraphicsCornerStyle
        Square
        Round
    End Enum

    <GraphicsTypeName("GradientStop")>
    Public Class GraphicsGradientStop
        Inherits GraphicsPropertyObject

        Public Sub New()
            AddProperty("Position", 0.0F)
            AddProperty("Color", ColorF.White)
        End Sub

        Public Property Position As Single
            Get
                Return GetValue("Position")
            End Get
            Set(ByVal value As Single)
                SetValue("Position", value)
            End Set
        End Property

        Public Property Color As ColorF
            Get
                Return GetValue("Color")
            End Get
            Set(ByVal value As ColorF)
                SetValue("Color", value)
            End Set
        End Property
    End Class

    ''' <summary>A bitmap taken from a file; the image is loaded when first drawn.</summary>
    <GraphicsTypeName("BitmapSource")>
    Public Class GraphicsBitmap
        Inherits GraphicsPropertyObject

        Private m_Image As Image
        Private m_ImageSource As String

        Public Sub New()
            AddContentProperty("Source", "")
        End Sub

        Public Property Source As String
            Get
                Return GetValue("Source")
            End Get
            Set(ByVal value As String)
                SetValue("Source", value)
            End Set
        End Property

        ''' <summary>The loaded image, or Nothing when there is no source or it cannot be read.</summary>
        Public Function GetImage() As Image
            Dim src As String = Source
            If src <> m_ImageSource Then
                If m_Image IsNot Nothing Then m_Image.Dispose()
                m_Image = Nothing
                m_ImageSource = src
                If Not String.IsNullOrEmpty(src) AndAlso IO.File.Exists(src) Then
                    Try
                        Using fs As New IO.FileStream(src, IO.FileMode.Open, IO.FileAccess.Read)
                            Using img As Image = Image.FromStream(fs)
                                m_Image = New Bitmap(img)
                            End Using
                        End Using
                    Catch ex As Exception
                        GraphicsLogging.WriteError(ex, "Bitmap " & src)
                    End Try
                End If
            End If
            Return m_Image
        End Function

        Protected Overrides Sub DisposeInternal()
            If m_Image IsNot Nothing Then m_Image.Dispose()
            m_Image = Nothing
        End Sub
    End Class

    <GraphicsTypeName("Brush")>
    Public Class GraphicsBrush
        Inherits GraphicsPropertyObject

        Public Sub New()
            Me.New(GraphicsBrushType.Color, ColorF.White)
        End Sub

        Public Sub New(ByVal type As GraphicsBrushType, ByVal color As ColorF)
            AddProperty("Type", type)
            AddProperty("Color", color)
            AddProperty("WrapX", GraphicsWrap.Clamp)
            AddProperty("WrapY", GraphicsWrap.Clamp)
            AddProperty("Stops", New GraphicsPropertiesList())
            AddProperty("GradientAngle", 0.0F)
            AddProperty("Bitmap", New GraphicsBitmap())
            AddProperty("BitmapSizeMode", GraphicsSizeMode.Stretch)
            AddProperty("BitmapScale", New GraphicsVector2(1, 1))
        End Sub

        Public Property Type As GraphicsBrushType
            Get
                Return GetValue("Type")
            End Get
            Set(ByVal value As GraphicsBrushType)
                SetValue("Type", value)
            End Set
        End Property

        Public Property Color As ColorF
            Get
                Return GetValue("Color")
            End Get
            Set(ByVal value As ColorF)
                SetValue("Color", value)
            End Set
        End Property

        Public Property WrapX As GraphicsWrap
            Get
                Return GetValue("WrapX")
            End Get
            Set(ByVal value As GraphicsWrap)
                SetValue("WrapX", value)
            End Set
        End Property

        Public Property WrapY As GraphicsWrap
            Get
                Return GetValue("WrapY")
            End Get
            Set(ByVal value As GraphicsWrap)
                SetValue("WrapY", value)
            End Set
        End Property

        ''' <summary>The gradient stops (GraphicsGradientStop), edited in place.</summary>
        Public ReadOnly Property Stops As GraphicsPropertiesList
            Get
                Return GetValue("Stops")
            End Get
        End Property

        ''' <summary>The gradient direction in degrees.</summary>
        Public Property GradientAngle As Single
            Get
                Return GetValue("GradientAngle")
            End Get
            Set(ByVal value As Single)
                SetValue("GradientAngle", value)
            End Set
        End Property

        Public ReadOnly Property Bitmap As GraphicsBitmap
            Get
                Return GetValue("Bitmap")
            End Get
        End Property

        Public Property BitmapSizeMode As GraphicsSizeMode
            Get
                Return GetValue("BitmapSizeMode")
            End Get
            Set(ByVal value As GraphicsSizeMode)
                SetValue("BitmapSizeMode", value)
            End Set
        End Property

        Public Property BitmapScale As GraphicsVector2
            Get
                Return GetValue("BitmapScale")
            End Get
            Set(ByVal value As GraphicsVector2)
                SetValue("BitmapScale", value)
            End Set
        End Property

        ''' <summary>The composition of the object this brush belongs to.</summary>
        Public ReadOnly Property Composition As GraphicsCompositionRenderBase
            Get
                Dim p As GraphicsPropertyObject = Parent
                While p IsNot Nothing AndAlso Not TypeOf p Is GraphicsObject
                    p = p.Parent
                End While
                If p Is Nothing Then Return Nothing
                Return DirectCast(p, GraphicsObject).OwnerComposition
            End Get
        End Property

        ''' <summary>Gives an empty gradient two stops: the brush colour at 0 and black at 1.</summary>
        Public Sub CreateDefaultStops()
            If Stops.Count > 0 Then Exit Sub
            Dim a As New GraphicsGradientStop
            a.Position = 0
            a.Color = Color
            Dim b As New GraphicsGradientStop
            b.Position = 1
            b.Color = ColorF.Black
            Stops.Add(a)
            Stops.Add(b)
        End Sub
    End Class

    <GraphicsTypeName("StrokeStyle")>
    Public Class GraphicsStrokeStyle
        Inherits GraphicsPropertyObject

        Public Sub New()
            AddProperty("DashStyle", GraphicsDashStyle.Solid)
        End Sub

        Public Property DashStyle As GraphicsDashStyle
            Get
                Return GetValue("DashStyle")
            End Get
            Set(ByVal value As GraphicsDashStyle)
                SetValue("DashStyle", value)
            End Set
        End Property
    End Class

    ''' <summary>An object with a fill brush.</summary>
    Public MustInherit Class BrushObjectBase
        Inherits GraphicsObject

        Protected Sub New()
            AddProperty("Fill", New GraphicsBrush())
        End Sub

        Protected Sub New(ByVal composition As GraphicsCompositionBase)
            MyBase.New(composition)
            AddProperty("Fill", New GraphicsBrush())
        End Sub

        Public ReadOnly Property Fill As GraphicsBrush
            Get
                Return GetValue("Fill")
            End Get
        End Property
    End Class

    ''' <summary>An object with a fill and an outline (stroke).</summary>
    Public MustInherit Class StrokeObjectBase
        Inherits BrushObjectBase

        Protected Sub New()
            AddStrokeProperties()
        End Sub

        Protected Sub New(ByVal composition As GraphicsCompositionBase)
            MyBase.New(composition)
            AddStrokeProperties()
        End Sub

        Private Sub AddStrokeProperties()
            AddProperty("StrokeBrush", New GraphicsBrush(GraphicsBrushType.Color, ColorF.Black))
            AddProperty("StrokeThickness", 0.0F)
            AddProperty("StrokeStyle", New GraphicsStrokeStyle())
        End Sub

        Public ReadOnly Property StrokeBrush As GraphicsBrush
            Get
                Return GetValue("StrokeBrush")
            End Get
        End Property

        Public Property StrokeThickness As Single
            Get
                Return GetValue("StrokeThickness")
            End Get
            Set(ByVal value As Single)
                SetValue("StrokeThickness", value)
            End Set
        End Property

        Public ReadOnly Property StrokeStyle As GraphicsStrokeStyle
            Get
                Return GetValue("StrokeStyle")
            End Get
        End Property
    End Class

    ''' <summary>A shape with rounded corners; Radius holds both corner radii.</summary>
    Public MustInherit Class RadiusObjectBase
        Inherits StrokeObjectBase

        Protected Sub New()
            AddProperty("Radius", GraphicsVector2.Zero)
        End Sub

        Protected Sub New(ByVal composition As GraphicsCompositionBase)
            MyBase.New(composition)
            AddProperty("Radius", GraphicsVector2.Zero)
        End Sub

        Public Property Radius As GraphicsVector2
            Get
                Return GetValue("Radius")
            End Get
            Set(ByVal value As GraphicsVector2)
                SetValue("Radius", value)
            End Set
        End Property

        Public Property RadiusX As Single
            Get
                Return Radius.X
            End Get
            Set(ByVal value As Single)
                Radius = New GraphicsVector2(value, Radius.Y)
            End Set
        End Property

        Public Property RadiusY As Single
            Get
                Return Radius.Y
            End Get
            Set(ByVal value As Single)
                Radius = New GraphicsVector2(Radius.X, value)
            End Set
        End Property
    End Class

    <GraphicsTypeName("Rectangle", "矩形")>
    Public Class RectangleObject
        Inherits RadiusObjectBase

        Public Sub New()
            AddProperty("CornerStyle", GraphicsCornerStyle.Round)
        End Sub

        Public Sub New(ByVal composition As GraphicsCompositionBase)
            MyBase.New(composition)
            AddProperty("CornerStyle", GraphicsCornerStyle.Round)
        End Sub

        Public Property CornerStyle As GraphicsCornerStyle
            Get
                Return GetValue("CornerStyle")
            End Get
            Set(ByVal value As GraphicsCornerStyle)
                SetValue("CornerStyle", value)
            End Set
        End Property
    End Class

    <GraphicsTypeName("Ellipse", "椭圆")>
    Public Class EllipseObject
        Inherits StrokeObjectBase
    End Class

    <GraphicsTypeName("Triangle", "三角形")>
    Public Class TriangleObject
        Inherits StrokeObjectBase
    End Class

    <GraphicsTypeName("RightTriangle", "直角三角形")>
    Public Class RightTriangleObject
        Inherits StrokeObjectBase
    End Class

    ''' <summary>A QR code of Text, drawn in the fill colour.</summary>
    <GraphicsTypeName("QRCode", "二维码")>
    Public Class QRObject
        Inherits BrushObjectBase

        Public Sub New()
            AddContentProperty("Text", "QR")
        End Sub

        Public Sub New(ByVal composition As GraphicsCompositionBase)
            MyBase.New(composition)
            AddContentProperty("Text", "QR")
        End Sub

        Public Property Text As String
            Get
                Return GetValue("Text")
            End Get
            Set(ByVal value As String)
                SetValue("Text", value)
            End Set
        End Property
    End Class

End Namespace
