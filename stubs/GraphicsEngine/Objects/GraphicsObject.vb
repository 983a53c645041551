' Stand-in for the graphics engine (GraphicsEngine): the drawable object base and the layer object. An object
' keeps its properties in its property bag; its place (ZIndex) is its index in the composition that owns it.
' The format, effect and arrange members of GraphicsObject are in their own files (Partial).
Imports System.Xml
Imports GraphicsEngine.GraphicsSerialization
Imports GraphicsEngine.GraphicsTypes

Namespace GraphicsEngine

    Partial Public MustInherit Class GraphicsObject
        Inherits GraphicsPropertyObject

        Private m_Owner As GraphicsCompositionRenderBase

        Protected Sub New()
            AddContentProperty("Name", "")
            AddProperty("Visible", True)
            AddProperty("Locked", False)
            AddFormatProperties()
            AddEffectProperties()
        End Sub

        ''' <summary>An object made for a composition; it joins the composition's objects only when added.</summary>
        Protected Sub New(ByVal composition As GraphicsCompositionBase)
            Me.New()
            m_Owner = TryCast(composition, GraphicsCompositionRenderBase)
        End Sub

        Public Property Name As String
            Get
                Return GetValue("Name")
            End Get
            Set(ByVal value As String)
                SetValue("Name", value)
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return GetValue("Visible")
            End Get
            Set(ByVal value As Boolean)
                SetValue("Visible", value)
            End Set
        End Property

        Public Property Locked As Boolean
            Get
                Return GetValue("Locked")
            End Get
            Set(ByVal value As Boolean)
                SetValue("Locked", value)
            End Set
        End Property

        Public ReadOnly Property OwnerComposition As GraphicsCompositionRenderBase
            Get
                Return m_Owner
            End Get
        End Property

        Friend Sub SetOwner(ByVal c As GraphicsCompositionRenderBase)
            m_Owner = c
        End Sub

        ''' <summary>The index in the owning composition (0 is drawn first); setting it moves the object.</summary>
        Public Property ZIndex As Integer
            Get
                If m_Owner Is Nothing Then Return 0
                Return m_Owner.IndexOf(Me)
            End Get
            Set(ByVal value As Integer)
                If m_Owner IsNot Nothing Then m_Owner.MoveToIndex(Me, value)
            End Set
        End Property

        Protected Friend Overrides Sub OnChanged(ByVal name As String)
            MyBase.OnChanged(name)
            If m_Owner IsNot Nothing Then m_Owner.OnObjectChanged(Me)
        End Sub

        ''' <summary>Turns a point in the owner's coordinates into this object's own; False when hidden.</summary>
        Public Function ConvertPoint(ByRef p As GraphicsVector2) As Boolean
            Dim r As GraphicsRectangleF = GetBounds()
            p.X -= r.X
            p.Y -= r.Y
            Return Visible
        End Function

        ''' <summary>The object drawn alone at its own size, as a PNG stream.</summary>
        Public Function RenderToStream() As IO.Stream
            Return GraphicsRenderer.RenderObjectToStream(Me, 0, 0)
        End Function
    End Class

    ''' <summary>A layer: an object that holds its own composition of objects.</summary>
    <GraphicsTypeName("Layer")>
    Partial Public Class LayerObject
        Inherits GraphicsObject

        Private ReadOnly m_Composition As GraphicsComposition

        Public Sub New()
            m_Composition = New GraphicsComposition(Me)
        End Sub

        Public Sub New(ByVal composition As GraphicsCompositionBase)
            MyBase.New(composition)
            m_Composition = New GraphicsComposition(Me)
        End Sub

        Public ReadOnly Property Composition As GraphicsComposition
            Get
                Return m_Composition
            End Get
        End Property

        Protected Friend Overrides Sub WriteExtraXML(ByVal element As XmlElement, ByVal flags As GraphicsXMLFlags)
            If (flags And GraphicsXMLFlags.Children) = 0 Then Exit Sub
            Dim objs As XmlElement = element.OwnerDocument.CreateElement("Objects")
            For Each o As GraphicsObject In m_Composition.Objects
                objs.AppendChild(o.ToXML(element.OwnerDocument, flags))
            Next
            element.AppendChild(objs)
        End Sub

        Protected Friend Overrides Sub ReadExtraXML(ByVal element As XmlElement)
            Dim objs = TryCast(element("Objects"), XmlElement)
            If objs Is Nothing Then Exit Sub
            m_Composition.Clear()
            For Each n As XmlNode In objs.ChildNodes
                If TypeOf n Is XmlElement Then m_Composition.Add(DirectCast(GraphicsXMLSerializer.Create(DirectCast(n, XmlElement)), GraphicsObject))
            Next
        End Sub
    End Class

End Namespace
