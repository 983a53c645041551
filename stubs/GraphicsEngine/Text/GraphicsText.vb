' Stand-in for the graphics engine (GraphicsEngine): text objects (text block, 3D text), their font and layout
' properties and decorations, and the font display list whose rows show each installed font in its own face.
Imports GraphicsEngine.GraphicsTypes

Namespace GraphicsEngine

    Public Enum GraphicsTextAlign
        Left
        Center
        Right
        Justify
    End Enum

    Public Enum GraphicsVerticalAlign
        Top
        Center
        Bottom
    End Enum

    Public Enum GraphicsWordWrapping
        Wrap
        NoWrap
    End Enum

    Public Enum GraphicsReadingDirection
        FlowDirectionLeftToRight
        FlowDirectionRightToLeft
    End Enum

    <Flags>
    Public Enum GraphicsTextEffect
        None = 0
        UpperCase = 1
    End Enum

    Public Enum GraphicsAutoSize
        None
        Shrink
        Fit
    End Enum

    <GraphicsTypeName("TextDecoration")>
    Public Class GraphicsTextDecoration
        Inherits GraphicsPropertyObject

        Public Sub New()
            AddProperty("Location", GraphicsTextDecorationLocation.Underline)
        End Sub

        Public Property Location As GraphicsTextDecorationLocation
            Get
                Return GetValue("Location")
            End Get
            Set(ByVal value As GraphicsTextDecorationLocation)
                SetValue("Location", value)
            End Set
        End Property
    End Class

    ''' <summary>An object that draws Text in its fill brush.</summary>
    Public MustInherit Class TextObjectBase
        Inherits StrokeObjectBase

        Protected Sub New()
            AddTextProperties()
        End Sub

        Protected Sub New(ByVal composition As GraphicsCompositionBase)
            MyBase.New(composition)
            AddTextProperties()
        End Sub

        Private Sub AddTextProperties()
            AddContentProperty("Text", "Text")
            AddProperty("FontFamily", "Arial")
            AddProperty("FontStretch", GraphicsFontStretch.Normal)
            AddProperty("FontSize", 48.0F)
            AddProperty("FontStyle", GraphicsFontStyle.Regular)
            AddProperty("FontWeight", GraphicsFontWeight.Normal)
            AddProperty("TextAlign", GraphicsTextAlign.Left)
            AddProperty("VerticalAlign", GraphicsVerticalAlign.Top)
            AddProperty("WordWrapping", GraphicsWordWrapping.Wrap)
            AddProperty("ReadingDirection", GraphicsReadingDirection.FlowDirectionLeftToRight)
            AddProperty("TextEffect", GraphicsTextEffect.None)
            AddProperty("TextDecorations", New GraphicsPropertiesList())
            AddProperty("LineSpacing", 0.0F)
        End Sub

        Public Property Text As String
            Get
                Return GetValue("Text")
            End Get
            Set(ByVal value As String)
                SetValue("Text", value)
            End Set
        End Property

        Public Property FontFamily As String
            Get
                Return GetValue("FontFamily")
            End Get
            Set(ByVal value As String)
                SetValue("FontFamily", value)
            End Set
        End Property

        Public Property FontStretch As GraphicsFontStretch
            Get
                Return GetValue("FontStretch")
            End Get
            Set(ByVal value As GraphicsFontStretch)
                SetValue("FontStretch", value)
            End Set
        End Property

        Public Property FontSize As Single
            Get
                Return GetValue("FontSize")
            End Get
            Set(ByVal value As Single)
                SetValue("FontSize", value)
            End Set
        End Property

        Public Property FontStyle As GraphicsFontStyle
            Get
                Return GetValue("FontStyle")
            End Get
            Set(ByVal value As GraphicsFontStyle)
                SetValue("FontStyle", value)
            End Set
        End Property

        Public Property FontWeight As GraphicsFontWeight
            Get
                Return GetValue("FontWeight")
            End Get
            Set(ByVal value As GraphicsFontWeight)
                SetValue("FontWeight", value)
            End Set
        End Property

        Public Property TextAlign As GraphicsTextAlign
            Get
                Return GetValue("TextAlign")
            End Get
            Set(ByVal value As GraphicsTextAlign)
                SetValue("TextAlign", value)
            End Set
        End Property

        Public Property VerticalAlign As GraphicsVerticalAlign
            Get
                Return GetValue("VerticalAlign")
            End Get
            Set(ByVal value As GraphicsVerticalAlign)
                SetValue("VerticalAlign", value)
            End Set
        End Property

        Public Property WordWrapping As GraphicsWordWrapping
            Get
                Return GetValue("WordWrapping")
            End Get
            Set(ByVal value As GraphicsWordWrapping)
                SetValue("WordWrapping", value)
            End Set
        End Property

        Public Property ReadingDirection As GraphicsReadingDirection
            Get
                Return GetValue("ReadingDirection")
            End Get
            Set(ByVal value As GraphicsReadingDirection)
                SetValue("ReadingDirection", value)
            End Set
        End Property

        Public Property TextEffect As GraphicsTextEffect
            Get
                Return GetValue("TextEffect")
            End Get
            Set(ByVal value As GraphicsTextEffect)
                SetValue("TextEffect", value)
            End Set
        End Property

        ''' <summary>The decorations (GraphicsTextDecoration), edited in place.</summary>
        Public ReadOnly Property TextDecorations As GraphicsPropertiesList
            Get
                Return GetValue("TextDecorations")
            End Get
        End Property

        ''' <summary>Line spacing as a share of the font's own (1 = 100 %); 0 keeps the font's.</summary>
        Public Property LineSpacing As Single
            Get
                Return GetValue("LineSpacing")
            End Get
            Set(ByVal value As Single)
                SetValue("LineSpacing", value)
            End Set
        End Property

        Public Function HasDecoration(ByVal location As GraphicsTextDecorationLocation) As Boolean
            For Each d In TextDecorations
                If TypeOf d Is GraphicsTextDecoration AndAlso DirectCast(d, GraphicsTextDecoration).Location = location Then Return True
            Next
            Return False
        End Function

        ''' <summary>The text as drawn (upper-cased when the effect asks for it).</summary>
        Public Function GetDisplayText() As String
            Dim s As String = If(Text, "")
            If (TextEffect And GraphicsTextEffect.UpperCase) <> 0 Then s = s.ToUpper()
            Return s
        End Function
    End Class

    <GraphicsTypeName("TextBlock", "Text", "文本")>
    Public Class TextObject
        Inherits TextObjectBase

        Public Sub New()
            AddProperty("AutoSize", GraphicsAutoSize.None)
        End Sub

        Public Sub New(ByVal composition As GraphicsCompositionBase)
            MyBase.New(composition)
            AddProperty("AutoSize", GraphicsAutoSize.None)
        End Sub

        Public Property AutoSize As GraphicsAutoSize
            Get
                Return GetValue("AutoSize")
            End Get
            Set(ByVal value As GraphicsAutoSize)
                SetValue("AutoSize", value)
            End Set
        End Property
    End Class

    <GraphicsTypeName("Text3D", "3D文本")>
    Public Class Text3DObject
        Inherits TextObjectBase

        Public Sub New()
        End Sub

        Public Sub New(ByVal composition As GraphicsCompositionBase)
            MyBase.New(composition)
        End Sub
    End Class

    ''' <summary>
    ''' The installed fonts with a pre-drawn row for each (its name in its own face, 30 pixels high), normal and
    ''' highlighted, for the font pickers.
    ''' </summary>
    Public Class GraphicsFontDisplayList
        Inherits GraphicsBase

        Public Const RowHeight As Integer = 30
        Private ReadOnly m_Size As GraphicsSize
        Private ReadOnly m_Fonts As GraphicsFontBase()
        Private ReadOnly m_Surfaces As New Dictionary(Of Integer, GraphicsSurface)

        Public Sub New(ByVal device As GraphicsDevice, ByVal size As GraphicsSize)
            m_Size = size
            Dim fonts As New List(Of GraphicsFontBase)(GraphicsFontBase.GetInstalledFonts())
            fonts.Sort(Function(a, b) String.Compare(a.DisplayName, b.DisplayName, StringComparison.CurrentCultureIgnoreCase))
            m_Fonts = fonts.ToArray()
        End Sub

        Public ReadOnly Property Fonts As GraphicsFontBase()
            Get
                Return m_Fonts
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return m_Fonts.Length
            End Get
        End Property

        ''' <summary>Draws the rows of the first page ahead of showing them; the rest are drawn on demand.</summary>
        Public Sub EnsureRender()
            For i As Integer = 0 To Math.Min(Count, m_Size.Height \ RowHeight) - 1
                GetSurface(i)
                GetSurfaceInverted(i)
            Next
        End Sub

        Public Function GetSurface(ByVal index As Integer) As GraphicsSurface
            Return GetRow(index, False)
        End Function

        Public Function GetSurfaceInverted(ByVal index As Integer) As GraphicsSurface
            Return GetRow(index, True)
        End Function

        ''' <summary>A row; an index past the end gives an empty row.</summary>
        Private Function GetRow(ByVal index As Integer, ByVal inverted As Boolean) As GraphicsSurface
            Dim key As Integer = index * 2 + If(inverted, 1, 0)
            Dim s As GraphicsSurface = Nothing
            If m_Surfaces.TryGetValue(key, s) Then Return s
            s = New GraphicsSurface(New GraphicsSize(Math.Max(1, m_Size.Width), RowHeight))
            Using g As Graphics = Graphics.FromImage(s.Bitmap)
                g.Clear(If(inverted, Color.White, Color.Black))
                If index >= 0 AndAlso index < Count Then
                    Dim f As GraphicsFontBase = m_Fonts(index)
                    Dim fnt As Font
                    Try
                        fnt = New Font(f.FamilyName, 14, FontStyle.Regular, GraphicsUnit.Pixel)
                    Catch
                        fnt = New Font(FontFamily.GenericSansSerif, 14, FontStyle.Regular, GraphicsUnit.Pixel)
                    End Try
                    Using fnt
                        Using b As New SolidBrush(If(inverted, Color.Black, Color.White))
                            g.DrawString(f.DisplayName, fnt, b, 6, (RowHeight - fnt.Height) / 2.0F)
                        End Using
                    End Using
                End If
            End Using
            m_Surfaces(key) = s
            Return s
        End Function

        Protected Overrides Sub DisposeInternal()
            For Each s As GraphicsSurface In m_Surfaces.Values
                s.Dispose()
            Next
            m_Surfaces.Clear()
        End Sub
    End Class

End Namespace
