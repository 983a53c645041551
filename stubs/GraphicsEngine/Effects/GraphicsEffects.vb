' Stand-in for the graphics engine (GraphicsEngine, GraphicsEngine.GraphicsEffects): object effects (skew,
' shadow, reflection, flips), opacity, mask and crop, the preview that renders gallery thumbnails, and the plain
' GDI+ drawing of the effects (shadow colour at its offset, grown by its blur, mirrored reflection, flips and skew, the
' mask object's box as a clip; no feather).
Imports System.Drawing.Drawing2D
Imports GraphicsEngine.GraphicsTypes

Namespace GraphicsEngine

    Public Enum GraphicsEffectType
        Skew
        Reflection
        Shadow
        FlipVertical
        FlipHorizontal
    End Enum

    Public Enum GraphicsEffectMode
        Highlighted
        Unhighlighted
        Solid
    End Enum

    ''' <summary>The settings of an effect as one value (presets, galleries).</summary>
    Public Structure GraphicsEffectProperties
        Public Type As GraphicsEffectType
        Public Mode As GraphicsEffectMode
        ''' <summary>Reflection height as a share of the object (0..1).</summary>
        Public Depth As Single
        Public Offset As GraphicsVector2
        Public BlurAmount As Single
        Public Color As ColorF
        ''' <summary>Skew angles in degrees.</summary>
        Public Angle As GraphicsVector2

        Public Shared ReadOnly Property Defaults As GraphicsEffectProperties
            Get
                Dim p As New GraphicsEffectProperties
                p.Mode = GraphicsEffectMode.Unhighlighted
                p.Depth = 0.5F
                p.Color = ColorF.Black
                Return p
            End Get
        End Property
    End Structure

    <GraphicsTypeName("Effect")>
    Public Class GraphicsEffect
        Inherits GraphicsPropertyObject

        Public Sub New()
            Dim d = GraphicsEffectProperties.Defaults
            AddProperty("Type", d.Type)
            AddProperty("Mode", d.Mode)
            AddProperty("Angle", d.Angle)
            AddProperty("Depth", d.Depth)
            AddProperty("Offset", d.Offset)
            AddProperty("BlurAmount", d.BlurAmount)
            AddProperty("Color", d.Color)
        End Sub

        Public Sub New(ByVal composition As GraphicsCompositionBase)
            Me.New()
        End Sub

        Public Property Type As GraphicsEffectType
            Get
                Return GetValue("Type")
            End Get
            Set(ByVal value As GraphicsEffectType)
                SetValue("Type", value)
            End Set
        End Property

        Public Property Mode As GraphicsEffectMode
            Get
                Return GetValue("Mode")
            End Get
            Set(ByVal value As GraphicsEffectMode)
                SetValue("Mode", value)
            End Set
        End Property

        Public Property Angle As GraphicsVector2
            Get
                Return GetValue("Angle")
            End Get
            Set(ByVal value As GraphicsVector2)
                SetValue("Angle", value)
            End Set
        End Property

        Public Property Depth As Single
            Get
                Return GetValue("Depth")
            End Get
            Set(ByVal value As Single)
                SetValue("Depth", value)
            End Set
        End Property

        Public Property Offset As GraphicsVector2
            Get
                Return GetValue("Offset")
            End Get
            Set(ByVal value As GraphicsVector2)
                SetValue("Offset", value)
            End Set
        End Property

        Public Property BlurAmount As Single
            Get
                Return GetValue("BlurAmount")
            End Get
            Set(ByVal value As Single)
                SetValue("BlurAmount", value)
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

        Public Function ToProperties() As GraphicsEffectProperties
            Dim p As New GraphicsEffectProperties
            p.Type = Type
            p.Mode = Mode
            p.Angle = Angle
            p.Depth = Depth
            p.Offset = Offset
            p.BlurAmount = BlurAmount
            p.Color = Color
            Return p
        End Function

        Public Sub FromProperties(ByVal p As GraphicsEffectProperties)
            Type = p.Type
            Mode = p.Mode
            Angle = p.Angle
            Depth = p.Depth
            Offset = p.Offset
            BlurAmount = p.BlurAmount
            Color = p.Color
        End Sub
    End Class

    ''' <summary>The visible part of an object: Range as shares of its size (X0..X1, Y0..Y1), Feather in pixels.</summary>
    <GraphicsTypeName("Crop")>
    Public Class GraphicsCrop
        Inherits GraphicsPropertyObject

        Public Sub New()
            AddProperty("Range", New GraphicsRange(0, 1, 0, 1))
            AddProperty("Feather", New GraphicsRange(0, 0, 0, 0))
        End Sub

        Public Property Range As GraphicsRange
            Get
                Return GetValue("Range")
            End Get
            Set(ByVal value As GraphicsRange)
                SetValue("Range", value)
            End Set
        End Property

        Public Property Feather As GraphicsRange
            Get
                Return GetValue("Feather")
            End Get
            Set(ByVal value As GraphicsRange)
                SetValue("Feather", value)
            End Set
        End Property
    End Class

    ''' <summary>Another object (by name) whose shape masks this one.</summary>
    <GraphicsTypeName("Mask")>
    Public Class GraphicsMask
        Inherits GraphicsPropertyObject

        Public Sub New()
            AddContentProperty("Object", "")
        End Sub

        Public Property [Object] As String
            Get
                Return GetValue("Object")
            End Get
            Set(ByVal value As String)
                SetValue("Object", value)
            End Set
        End Property
    End Class

    Partial Public MustInherit Class GraphicsObject

        Private Sub AddEffectProperties()
            AddProperty("Opacity", 1.0F)
            AddProperty("Effects", New GraphicsPropertiesList())
            AddProperty("Mask", New GraphicsMask())
            AddProperty("Crop", New GraphicsCrop())
        End Sub

        ''' <summary>0 (invisible) .. 1 (opaque).</summary>
        Public Property Opacity As Single
            Get
                Return GetValue("Opacity")
            End Get
            Set(ByVal value As Single)
                SetValue("Opacity", value)
            End Set
        End Property

        ''' <summary>The effects (GraphicsEffect), drawn in list order.</summary>
        Public ReadOnly Property Effects As GraphicsPropertiesList
            Get
                Return GetValue("Effects")
            End Get
        End Property

        Public ReadOnly Property Mask As GraphicsMask
            Get
                Return GetValue("Mask")
            End Get
        End Property

        Public ReadOnly Property Crop As GraphicsCrop
            Get
                Return GetValue("Crop")
            End Get
        End Property
    End Class

    ''' <summary>Renders single objects into small images for galleries.</summary>
    Public Class GraphicsPreview
        Inherits GraphicsBase

        Public Const ThumbnailSize As Integer = 128
        Private ReadOnly m_Composition As GraphicsComposition

        Public Sub New(ByVal device As GraphicsDevice)
            m_Composition = New GraphicsComposition(device, New GraphicsDocument(ThumbnailSize, ThumbnailSize))
        End Sub

        ''' <summary>The composition preview objects are made for.</summary>
        Public ReadOnly Property Composition As GraphicsComposition
            Get
                Return m_Composition
            End Get
        End Property

        ''' <summary>The object centred on a 128x128 transparent image, as a PNG stream.</summary>
        Public Function GetThumbnail(ByVal o As GraphicsObject) As IO.Stream
            Return GraphicsRenderer.RenderObjectToStream(o, ThumbnailSize, ThumbnailSize)
        End Function

        Protected Overrides Sub DisposeInternal()
            m_Composition.Dispose()
        End Sub
    End Class

End Namespace

Namespace GraphicsEngine.GraphicsEffects

    ''' <summary>Draws an object's effects around the drawing of the object itself.</summary>
    Public NotInheritable Class GraphicsEffectRenderer

        Private Shared Function EffectsOf(ByVal o As GraphicsObject) As GraphicsEffect()
            Dim l As New List(Of GraphicsEffect)
            For Each e In o.Effects
                If TypeOf e Is GraphicsEffect Then l.Add(DirectCast(e, GraphicsEffect))
            Next
            Return l.ToArray()
        End Function

        ''' <summary>
        ''' Narrows the clip to r as drawn now. It is worked out in device space, box first: under Mono (libgdiplus) a shaped
        ''' clip made over an area past about two megapixels (a whole HD layer) shuts out everything.
        ''' </summary>
        Public Shared Sub ClipTo(ByVal g As Graphics, ByVal r As RectangleF)
            Dim t As Matrix = g.Transform
            Dim pts() As PointF = {r.Location, New PointF(r.Right, r.Y), New PointF(r.Right, r.Bottom), New PointF(r.X, r.Bottom)}
            t.TransformPoints(pts)
            g.ResetTransform()
            Using p As New GraphicsPath, clip As Region = g.Clip
                p.AddPolygon(pts)
                clip.Intersect(p.GetBounds())
                If t.Elements(1) <> 0 OrElse t.Elements(2) <> 0 Then clip.Intersect(p)
                g.Clip = clip
            End Using
            g.Transform = t
        End Sub

        ''' <summary>Shows the object only where its mask object (by name, beside it) lies.</summary>
        Public Shared Sub ClipToMask(ByVal g As Graphics, ByVal o As GraphicsObject)
            If String.IsNullOrEmpty(o.Mask.Object) OrElse o.OwnerComposition Is Nothing Then Exit Sub
            Dim m As GraphicsObject = Array.Find(o.OwnerComposition.Objects, Function(x) String.Equals(x.Name, o.Mask.Object, StringComparison.OrdinalIgnoreCase))
            If m IsNot Nothing Then ClipTo(g, m.GetBounds().ToRectangleF())
        End Sub

        ''' <summary>Skews the drawing about the centre of r (set whole: libgdiplus loses the clip under MultiplyTransform).</summary>
        Public Shared Sub ApplyTransform(ByVal g As Graphics, ByVal o As GraphicsObject, ByVal r As RectangleF)
            For Each e In EffectsOf(o)
                If e.Type <> GraphicsEffectType.Skew Then Continue For
                Dim t As Matrix = g.Transform
                t.Translate(r.X + r.Width / 2, r.Y + r.Height / 2)
                t.Shear(CSng(Math.Tan(e.Angle.X * Math.PI / 180)), CSng(Math.Tan(e.Angle.Y * Math.PI / 180)))
                t.Translate(-(r.X + r.Width / 2), -(r.Y + r.Height / 2))
                g.Transform = t
            Next
        End Sub

        ''' <summary>
        ''' What draw draws over area, as a picture at the drawing's scale, mirrored by flip. Mirroring is done on the pixels:
        ''' under libgdiplus a mirroring transform loses the clip and nothing shows.
        ''' </summary>
        Private Shared Function Picture(ByVal g As Graphics, ByVal area As RectangleF, ByVal flip As RotateFlipType, ByVal draw As Action(Of Graphics)) As Bitmap
            Dim m() As Single = g.Transform.Elements
            Dim k As Double = Math.Sqrt(Math.Abs(m(0) * m(3) - m(1) * m(2)))
            Dim bmp As New Bitmap(Math.Max(1, CInt(Math.Ceiling(area.Width * k))), Math.Max(1, CInt(Math.Ceiling(area.Height * k))), Imaging.PixelFormat.Format32bppArgb)
            Using pg As Graphics = Graphics.FromImage(bmp)
                pg.SmoothingMode = g.SmoothingMode
                pg.TextRenderingHint = g.TextRenderingHint
                pg.ScaleTransform(bmp.Width / area.Width, bmp.Height / area.Height)
                pg.TranslateTransform(-area.X, -area.Y)
                draw(pg)
            End Using
            bmp.RotateFlip(flip)
            Return bmp
        End Function

        ''' <summary>The object itself (draw), flipped about the centre of r by its flip effects.</summary>
        Public Shared Sub DrawFlipped(ByVal g As Graphics, ByVal o As GraphicsObject, ByVal r As RectangleF, ByVal draw As Action(Of Graphics))
            Dim h As Boolean = EffectsOf(o).Any(Function(e) e.Type = GraphicsEffectType.FlipHorizontal)
            Dim v As Boolean = EffectsOf(o).Any(Function(e) e.Type = GraphicsEffectType.FlipVertical)
            If Not h AndAlso Not v Then
                draw(g)
                Exit Sub
            End If
            ' Room for a stroke, which lies half outside the shape.
            Dim pad As Single = 1 + If(TypeOf o Is StrokeObjectBase, DirectCast(o, StrokeObjectBase).StrokeThickness, 0)
            Dim area As RectangleF = RectangleF.Inflate(r, pad, pad)
            Using bmp As Bitmap = Picture(g, area, If(h, If(v, RotateFlipType.RotateNoneFlipXY, RotateFlipType.RotateNoneFlipX), RotateFlipType.RotateNoneFlipY), draw)
                g.DrawImage(bmp, area)
            End Using
        End Sub

        ''' <summary>Each shadow: the object drawn in the shadow colour at the shadow offset.</summary>
        Public Shared Sub DrawShadows(ByVal g As Graphics, ByVal o As GraphicsObject, ByVal r As RectangleF, ByVal draw As Action(Of Graphics, Single, Nullable(Of Color)))
            For Each e In EffectsOf(o)
                If e.Type <> GraphicsEffectType.Shadow Then Continue For
                Dim state = g.Save()
                g.TranslateTransform(e.Offset.X, e.Offset.Y)
                ' No blur: the shadow is grown by its blur amount on every side instead (glows show so too).
                If e.BlurAmount > 0 Then
                    g.TranslateTransform(r.X + r.Width / 2, r.Y + r.Height / 2)
                    g.ScaleTransform((r.Width + 2 * e.BlurAmount) / r.Width, (r.Height + 2 * e.BlurAmount) / r.Height)
                    g.TranslateTransform(-(r.X + r.Width / 2), -(r.Y + r.Height / 2))
                End If
                draw(g, 1, GraphicsRenderer.ToColor(e.Color, 1))
                g.Restore(state)
            Next
        End Sub

        ''' <summary>Each reflection: the object mirrored below itself, faint, Depth of its height deep.</summary>
        Public Shared Sub DrawReflections(ByVal g As Graphics, ByVal o As GraphicsObject, ByVal r As RectangleF, ByVal draw As Action(Of Graphics, Single, Nullable(Of Color)))
            For Each e In EffectsOf(o)
                If e.Type <> GraphicsEffectType.Reflection OrElse e.Depth <= 0 Then Continue For
                Dim d As Single = Math.Min(1, e.Depth)
                Using bmp As Bitmap = Picture(g, r, RotateFlipType.RotateNoneFlipY, Sub(pg) draw(pg, 0.35F, Nothing))
                    g.DrawImage(bmp, New RectangleF(r.X, r.Bottom, r.Width, r.Height * d), New RectangleF(0, 0, bmp.Width, bmp.Height * d), GraphicsUnit.Pixel)
                End Using
            Next
        End Sub
    End Class

End Namespace
