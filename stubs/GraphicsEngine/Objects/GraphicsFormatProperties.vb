' Stand-in for the graphics engine (GraphicsEngine): the format properties of objects - location, size, anchor,
' rotation (Transform), geometry, bounding box, compositing mode and data flags - with their enums and the
' anchor conversions; also the objects with format groups of their own (ticker, image).
Imports GraphicsEngine.GraphicsTypes

Namespace GraphicsEngine

    Public Enum GraphicsAnchor
        TopLeft
        TopCenter
        TopRight
        CenterLeft
        Center
        CenterRight
        BottomLeft
        BottomCenter
        BottomRight
    End Enum

    Public Enum GraphicsGeometryType
        Flat
        Cuboid
    End Enum

    Public Enum GraphicsCompositingMode
        Normal
        Additive
        Multiply
        Screen
    End Enum

    <Flags>
    Public Enum GraphicsDataFlags
        None = 0
        Hidden = 1
        NoEvents = 2
        Visible = 4
    End Enum

    Public Enum GraphicsTickerType
        Crawl
        Roll
    End Enum

    Public Enum GraphicsTickerDirection
        Left
        Right
        Up
        Down
    End Enum

    Public Enum GraphicsBitmapSizeMode
        Clipped
        Stretch
        Uniform
        UniformToFill
    End Enum

    ''' <summary>Rotation in radians about each axis.</summary>
    <GraphicsTypeName("Transform")>
    Public Class GraphicsTransform
        Inherits GraphicsPropertyObject

        Public Sub New()
            AddProperty("Rotate", New GraphicsVector(0, 0, 0))
        End Sub

        Public Property Rotate As GraphicsVector
            Get
                Return GetValue("Rotate")
            End Get
            Set(ByVal value As GraphicsVector)
                SetValue("Rotate", value)
            End Set
        End Property
    End Class

    <GraphicsTypeName("Geometry")>
    Public Class GraphicsGeometry
        Inherits GraphicsPropertyObject

        Public Sub New()
            AddProperty("Type", GraphicsGeometryType.Flat)
        End Sub

        Public Property Type As GraphicsGeometryType
            Get
                Return GetValue("Type")
            End Get
            Set(ByVal value As GraphicsGeometryType)
                SetValue("Type", value)
            End Set
        End Property
    End Class

    ''' <summary>Sizes an object after another one (Object, by name) plus Padding on each edge.</summary>
    <GraphicsTypeName("Bounding")>
    Public Class GraphicsBounding
        Inherits GraphicsPropertyObject

        Public Sub New()
            AddProperty("Object", "")
            AddProperty("Padding", New GraphicsRange(0, 0, 0, 0))
        End Sub

        Public Property [Object] As String
            Get
                Return GetValue("Object")
            End Get
            Set(ByVal value As String)
                SetValue("Object", value)
            End Set
        End Property

        Public Property Padding As GraphicsRange
            Get
                Return GetValue("Padding")
            End Get
            Set(ByVal value As GraphicsRange)
                SetValue("Padding", value)
            End Set
        End Property
    End Class

    Partial Public MustInherit Class GraphicsObject

        Private Sub AddFormatProperties()
            AddProperty("Location", New GraphicsVector(0, 0, 0))
            AddProperty("Dimensions", New GraphicsVector(100, 100, 0))
            AddProperty("Anchor", GraphicsAnchor.TopLeft)
            AddProperty("Transform", New GraphicsTransform(), "变换")
            AddProperty("Geometry", New GraphicsGeometry())
            AddProperty("CompositingMode", GraphicsCompositingMode.Normal)
            AddProperty("DataFlags", GraphicsDataFlags.None)
            If Not TypeOf Me Is LayerObject Then AddProperty("Bounding", New GraphicsBounding())
        End Sub

        Public Property Location As GraphicsVector
            Get
                Return GetValue("Location")
            End Get
            Set(ByVal value As GraphicsVector)
                SetValue("Location", value)
            End Set
        End Property

        Public Property Dimensions As GraphicsVector
            Get
                Return GetValue("Dimensions")
            End Get
            Set(ByVal value As GraphicsVector)
                SetValue("Dimensions", value)
            End Set
        End Property

        Public Property X As Single
            Get
                Return Location.X
            End Get
            Set(ByVal value As Single)
                Dim v = Location
                v.X = value
                Location = v
            End Set
        End Property

        Public Property Y As Single
            Get
                Return Location.Y
            End Get
            Set(ByVal value As Single)
                Dim v = Location
                v.Y = value
                Location = v
            End Set
        End Property

        Public Property Width As Single
            Get
                Return Dimensions.X
            End Get
            Set(ByVal value As Single)
                Dim v = Dimensions
                v.X = value
                Dimensions = v
            End Set
        End Property

        Public Property Height As Single
            Get
                Return Dimensions.Y
            End Get
            Set(ByVal value As Single)
                Dim v = Dimensions
                v.Y = value
                Dimensions = v
            End Set
        End Property

        Public Property Anchor As GraphicsAnchor
            Get
                Return GetValue("Anchor")
            End Get
            Set(ByVal value As GraphicsAnchor)
                SetValue("Anchor", value)
            End Set
        End Property

        Public ReadOnly Property Transform As GraphicsTransform
            Get
                Return GetValue("Transform")
            End Get
        End Property

        Public ReadOnly Property Geometry As GraphicsGeometry
            Get
                Return GetValue("Geometry")
            End Get
        End Property

        ''' <summary>The bounding settings; Nothing for layers.</summary>
        Public ReadOnly Property Bounding As GraphicsBounding
            Get
                If Not HasProperty("Bounding") Then Return Nothing
                Return GetValue("Bounding")
            End Get
        End Property

        Public Property CompositingMode As GraphicsCompositingMode
            Get
                Return GetValue("CompositingMode")
            End Get
            Set(ByVal value As GraphicsCompositingMode)
                SetValue("CompositingMode", value)
            End Set
        End Property

        Public Property DataFlags As GraphicsDataFlags
            Get
                Return GetValue("DataFlags")
            End Get
            Set(ByVal value As GraphicsDataFlags)
                SetValue("DataFlags", value)
            End Set
        End Property

        ''' <summary>Where the anchor sits across the object: 0, 0.5 or 1 of its width and height.</summary>
        Private Shared Function AnchorFraction(ByVal a As GraphicsAnchor) As GraphicsVector2
            Dim i As Integer = CInt(a)
            Return New GraphicsVector2((i Mod 3) / 2.0F, (i \ 3) / 2.0F)
        End Function

        ''' <summary>A location given at anchor a becomes the top-left corner.</summary>
        Public Shared Sub ConvertToAnchored(ByRef v As GraphicsVector, ByVal dims As GraphicsVector, ByVal a As GraphicsAnchor)
            Dim f = AnchorFraction(a)
            v.X -= dims.X * f.X
            v.Y -= dims.Y * f.Y
        End Sub

        ''' <summary>A top-left corner becomes the location at anchor a.</summary>
        Public Shared Sub ConvertFromAnchored(ByRef v As GraphicsVector, ByVal dims As GraphicsVector, ByVal a As GraphicsAnchor)
            Dim f = AnchorFraction(a)
            v.X += dims.X * f.X
            v.Y += dims.Y * f.Y
        End Sub

        ''' <summary>The object's rectangle in its owner's coordinates.</summary>
        Public Function GetBounds() As GraphicsRectangleF
            Dim v = Location
            Dim d = Dimensions
            ConvertToAnchored(v, d, Anchor)
            Return New GraphicsRectangleF(v.X, v.Y, d.X, d.Y)
        End Function

        ''' <summary>Moves and sizes the object to the rectangle, keeping its anchor.</summary>
        Public Sub SetBounds(ByVal r As GraphicsRectangleF)
            Dim d As New GraphicsVector(r.Width, r.Height, Dimensions.Z)
            Dim v As New GraphicsVector(r.X, r.Y, Location.Z)
            ConvertFromAnchored(v, d, Anchor)
            Dimensions = d
            Location = v
        End Sub
    End Class

    ''' <summary>Text that scrolls through its box; "Type", "Direction" and "速度" name its ticker settings.</summary>
    <GraphicsTypeName("Ticker", "滚动字幕")>
    Public Class TickerObject
        Inherits TextObjectBase

        Public Sub New()
            AddTickerProperties()
        End Sub

        Public Sub New(ByVal composition As GraphicsCompositionBase)
            MyBase.New(composition)
            AddTickerProperties()
        End Sub

        Private Sub AddTickerProperties()
            AddProperty("TickerType", GraphicsTickerType.Crawl, "Type")
            AddProperty("TickerDirection", GraphicsTickerDirection.Left, "Direction")
            AddProperty("TickerSpeed", 1.0F, "速度", "Speed")
            WordWrapping = GraphicsWordWrapping.NoWrap
        End Sub

        Public Property TickerType As GraphicsTickerType
            Get
                Return GetValue("TickerType")
            End Get
            Set(ByVal value As GraphicsTickerType)
                SetValue("TickerType", value)
            End Set
        End Property

        Public Property TickerDirection As GraphicsTickerDirection
            Get
                Return GetValue("TickerDirection")
            End Get
            Set(ByVal value As GraphicsTickerDirection)
                SetValue("TickerDirection", value)
            End Set
        End Property

        Public Property TickerSpeed As Single
            Get
                Return GetValue("TickerSpeed")
            End Get
            Set(ByVal value As Single)
                SetValue("TickerSpeed", value)
            End Set
        End Property
    End Class

    ''' <summary>A picture from a file (Bitmap.Source) fitted into the object by SizeMode.</summary>
    <GraphicsTypeName("Image", "图片")>
    Public Class ImageObject
        Inherits GraphicsObject

        Public Sub New()
            AddImageProperties()
        End Sub

        Public Sub New(ByVal composition As GraphicsCompositionBase)
            MyBase.New(composition)
            AddImageProperties()
        End Sub

        Private Sub AddImageProperties()
            AddProperty("Bitmap", New GraphicsBitmap())
            AddProperty("SizeMode", GraphicsBitmapSizeMode.Stretch)
        End Sub

        Public ReadOnly Property Bitmap As GraphicsBitmap
            Get
                Return GetValue("Bitmap")
            End Get
        End Property

        Public Property SizeMode As GraphicsBitmapSizeMode
            Get
                Return GetValue("SizeMode")
            End Get
            Set(ByVal value As GraphicsBitmapSizeMode)
                SetValue("SizeMode", value)
            End Set
        End Property
    End Class

End Namespace
