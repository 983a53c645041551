' Stand-in for the graphics engine's fonts (GraphicsEngine): a font keeps what it is given; the display
' fonts are the installed font families.
Imports System.Drawing.Text

Namespace GraphicsEngine

    ''' <summary>
    ''' Fonts hold whatever values they are given, starting as Arial, size 12, normal weight and
    ''' stretch, and a decoration never set reads as false. The display font list is built from the
    ''' installed font families, each name once and at normal stretch. A display name adds the
    ''' stretch to the family name unless the stretch is normal; lookup by display name ignores case
    ''' and gives Nothing when none matches.
    ''' </summary>
    Public Enum GraphicsFontStyle
        Regular
        Oblique
        Italic
    End Enum

    Public Enum GraphicsFontWeight
        Thin = 100
        ExtraLight = 200
        Light = 300
        Normal = 400
        Medium = 500
        SemiBold = 600
        Bold = 700
        ExtraBold = 800
        Black = 900
    End Enum

    Public Enum GraphicsFontStretch
        Condensed = 3
        Normal = 5
        Expanded = 7
    End Enum

    Public Enum GraphicsTextDecorationLocation
        Underline
        Strikethrough
    End Enum

    Public Interface IGraphicsFont
        Property Name As String
        Property Stretch As GraphicsFontStretch
        Property Size As Single
        Property Style As GraphicsFontStyle
        Property Weight As GraphicsFontWeight
        Property LineSpacing As Single
        Property Decorations(ByVal location As GraphicsTextDecorationLocation) As Boolean
        Function GetDisplayFonts() As GraphicsFontBase()
    End Interface

    ''' <summary>A font family at one stretch, as the font lists show it.</summary>
    Public Class GraphicsFontBase
        Implements IGraphicsFont

        Private m_Decorations As New Dictionary(Of GraphicsTextDecorationLocation, Boolean)

        Public Sub New()
            Name = "Arial"
            Stretch = GraphicsFontStretch.Normal
            Size = 12
            Weight = GraphicsFontWeight.Normal
        End Sub

        Public Sub New(ByVal familyName As String, ByVal stretch As GraphicsFontStretch)
            Me.New()
            Name = familyName
            Me.Stretch = stretch
        End Sub

        Public Property Name As String Implements IGraphicsFont.Name
        Public Property Stretch As GraphicsFontStretch Implements IGraphicsFont.Stretch
        Public Property Size As Single Implements IGraphicsFont.Size
        Public Property Style As GraphicsFontStyle Implements IGraphicsFont.Style
        Public Property Weight As GraphicsFontWeight Implements IGraphicsFont.Weight
        Public Property LineSpacing As Single Implements IGraphicsFont.LineSpacing

        Public Property Decorations(ByVal location As GraphicsTextDecorationLocation) As Boolean Implements IGraphicsFont.Decorations
            Get
                Dim v As Boolean
                Return m_Decorations.TryGetValue(location, v) AndAlso v
            End Get
            Set(ByVal value As Boolean)
                m_Decorations(location) = value
            End Set
        End Property

        Public ReadOnly Property FamilyName As String
            Get
                Return Name
            End Get
        End Property

        Public ReadOnly Property DisplayName As String
            Get
                Return GetDisplayName(Name, Stretch)
            End Get
        End Property

        Public Function GetDisplayFonts() As GraphicsFontBase() Implements IGraphicsFont.GetDisplayFonts
            Return GetInstalledFonts()
        End Function

        Public Shared Function GetInstalledFonts() As GraphicsFontBase()
            Dim ret As New List(Of GraphicsFontBase)
            Using fonts As New InstalledFontCollection
                For Each name As String In fonts.Families.Select(Function(f) f.Name).Distinct()
                    ret.Add(New GraphicsFontBase(name, GraphicsFontStretch.Normal))
                Next
            End Using
            Return ret.ToArray
        End Function

        Public Shared Function GetDisplayName(ByVal familyName As String, ByVal stretch As GraphicsFontStretch) As String
            If stretch = GraphicsFontStretch.Normal Then Return familyName
            Return familyName & " " & stretch.ToString
        End Function

        Public Shared Function GetFontByDisplayName(ByVal displayName As String, ByVal fonts As GraphicsFontBase()) As GraphicsFontBase
            If fonts Is Nothing Then Return Nothing
            For Each f As GraphicsFontBase In fonts
                If String.Equals(f.DisplayName, displayName, StringComparison.OrdinalIgnoreCase) Then Return f
            Next
            Return Nothing
        End Function
    End Class

End Namespace
