' Stand-in for the graphics engine (GraphicsEngine): the property bag every engine object is built on. An object
' keeps each property it is given by name and gives it back; typed properties are thin wrappers over the bag, so
' GetProperty("Location") and .Location share one value. Cloning, undo snapshots, styles and documents all go
' through the generic XML of the bag (GraphicsSerialization).
Imports System.Xml
Imports System.Collections.ObjectModel
Imports GraphicsEngine.GraphicsSerialization
Imports GraphicsEngine.GraphicsTypes

Namespace GraphicsEngine

    Public Enum GraphicsXMLFlags
        None = 0
        ''' <summary>Only style properties: content (name, text, bitmap) is left out.</summary>
        Styles = 1
        ''' <summary>Also the objects inside layers (documents, clipboard, clones).</summary>
        Children = 2
    End Enum

    Public Class GraphicsXMLAttribute
        Public Sub New(ByVal typeName As String)
            Me.TypeName = typeName
        End Sub

        Public ReadOnly Property TypeName As String
    End Class

    ''' <summary>One named property of a property bag.</summary>
    Public Class GraphicsProperty
        Private ReadOnly m_Owner As GraphicsPropertyObject
        Private ReadOnly m_Default As Object

        Friend Sub New(ByVal owner As GraphicsPropertyObject, ByVal name As String, ByVal defaultValue As Object, ByVal isContent As Boolean)
            m_Owner = owner
            Me.Name = name
            Me.IsContent = isContent
            If defaultValue IsNot Nothing Then PropertyType = defaultValue.GetType() Else PropertyType = GetType(String)
            ' Objects and lists get a fresh instance as their default; plain values keep the value given.
            If Not IsComposite Then m_Default = defaultValue
        End Sub

        Friend ReadOnly Property IsComposite As Boolean
            Get
                Return GetType(GraphicsPropertyObject).IsAssignableFrom(PropertyType) OrElse GetType(GraphicsPropertiesList).IsAssignableFrom(PropertyType)
            End Get
        End Property

        Public ReadOnly Property Name As String
        Public ReadOnly Property PropertyType As Type
        Public ReadOnly Property IsContent As Boolean

        Public ReadOnly Property Owner As GraphicsPropertyObject
            Get
                Return m_Owner
            End Get
        End Property

        Public ReadOnly Property DefaultValue As Object
            Get
                If IsComposite Then Return Activator.CreateInstance(PropertyType, True)
                Return m_Default
            End Get
        End Property

        Public Property StaticValue As Object
            Get
                Return m_Owner.GetValue(Name)
            End Get
            Set(ByVal value As Object)
                m_Owner.SetValue(Name, value)
            End Set
        End Property

        ''' <summary>The value now in effect; without a running animation it is the static value.</summary>
        Public Property Value As Object
            Get
                Return StaticValue
            End Get
            Set(ByVal value As Object)
                StaticValue = value
            End Set
        End Property
    End Class

    ''' <summary>A list property (effects, gradient stops, text decorations); edits reach the owner.</summary>
    Public Class GraphicsPropertiesList
        Inherits Collection(Of Object)

        Private ReadOnly m_SyncRoot As New Object
        Friend Owner As GraphicsPropertyObject

        Public ReadOnly Property SyncRoot As Object
            Get
                Return m_SyncRoot
            End Get
        End Property

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As Object)
            MyBase.InsertItem(index, item)
            Adopt(item)
        End Sub

        Protected Overrides Sub SetItem(ByVal index As Integer, ByVal item As Object)
            MyBase.SetItem(index, item)
            Adopt(item)
        End Sub

        Protected Overrides Sub RemoveItem(ByVal index As Integer)
            MyBase.RemoveItem(index)
            Changed()
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            Changed()
        End Sub

        Private Sub Adopt(ByVal item As Object)
            Dim bag = TryCast(item, GraphicsPropertyObject)
            If bag IsNot Nothing Then bag.Parent = Owner
            Changed()
        End Sub

        Private Sub Changed()
            If Owner IsNot Nothing Then Owner.OnChanged("")
        End Sub
    End Class

    ''' <summary>The property bag: named properties with defaults, values, aliases and change notification.</summary>
    Public Class GraphicsPropertyObject
        Inherits GraphicsBase

        Private ReadOnly m_Properties As New List(Of GraphicsProperty)
        Private ReadOnly m_Lookup As New Dictionary(Of String, GraphicsProperty)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly m_Values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Private m_Parent As GraphicsPropertyObject

        ''' <summary>The bag that holds this one as a property value or list item.</summary>
        Public Property Parent As GraphicsPropertyObject
            Get
                Return m_Parent
            End Get
            Friend Set(ByVal value As GraphicsPropertyObject)
                m_Parent = value
            End Set
        End Property

        Protected Function AddProperty(ByVal name As String, ByVal defaultValue As Object, ByVal ParamArray aliases() As String) As GraphicsProperty
            Return AddPropertyCore(name, defaultValue, False, aliases)
        End Function

        ''' <summary>A property that is content (name, text, bitmap source) rather than style.</summary>
        Protected Function AddContentProperty(ByVal name As String, ByVal defaultValue As Object) As GraphicsProperty
            Return AddPropertyCore(name, defaultValue, True, New String() {})
        End Function

        Private Function AddPropertyCore(ByVal name As String, ByVal defaultValue As Object, ByVal isContent As Boolean, ByVal aliases() As String) As GraphicsProperty
            Dim p As New GraphicsProperty(Me, name, defaultValue, isContent)
            m_Properties.Add(p)
            m_Lookup(name) = p
            For Each a As String In aliases
                m_Lookup(a) = p
            Next
            Store(name, defaultValue)
            Return p
        End Function

        Public ReadOnly Property Properties As GraphicsProperty()
            Get
                Return m_Properties.ToArray()
            End Get
        End Property

        Public Function HasProperty(ByVal name As String) As Boolean
            Return m_Lookup.ContainsKey(name)
        End Function

        ''' <summary>A property by name, alias or dotted path ("Transform.Rotate"); Nothing when there is none.</summary>
        Public Function GetProperty(ByVal path As String) As GraphicsProperty
            If String.IsNullOrEmpty(path) Then Return Nothing
            Dim dot As Integer = path.IndexOf("."c)
            Dim p As GraphicsProperty = Nothing
            If dot < 0 Then
                m_Lookup.TryGetValue(path, p)
                Return p
            End If
            If Not m_Lookup.TryGetValue(path.Substring(0, dot), p) Then Return Nothing
            Dim inner = TryCast(GetValue(p.Name), GraphicsPropertyObject)
            If inner Is Nothing Then Return Nothing
            Return inner.GetProperty(path.Substring(dot + 1))
        End Function

        Public Function GetValue(ByVal name As String) As Object
            Dim p As GraphicsProperty = Nothing
            If Not m_Lookup.TryGetValue(name, p) Then Throw New GraphicsException("Unknown property " & name)
            Return m_Values(p.Name)
        End Function

        Public Sub SetValue(ByVal name As String, ByVal value As Object)
            Dim p As GraphicsProperty = Nothing
            If Not m_Lookup.TryGetValue(name, p) Then Throw New GraphicsException("Unknown property " & name)
            value = ConvertValue(value, p.PropertyType)
            Dim old As Object = m_Values(p.Name)
            If old IsNot Nothing AndAlso value IsNot Nothing AndAlso old.GetType().IsValueType AndAlso old.Equals(value) Then Exit Sub
            If old IsNot Nothing AndAlso TypeOf old Is String AndAlso Object.Equals(old, value) Then Exit Sub
            Store(p.Name, value)
            OnChanged(p.Name)
        End Sub

        Private Sub Store(ByVal name As String, ByVal value As Object)
            m_Values(name) = value
            Dim bag = TryCast(value, GraphicsPropertyObject)
            If bag IsNot Nothing Then bag.Parent = Me
            Dim list = TryCast(value, GraphicsPropertiesList)
            If list IsNot Nothing Then
                list.Owner = Me
                For Each item In list
                    If TypeOf item Is GraphicsPropertyObject Then DirectCast(item, GraphicsPropertyObject).Parent = Me
                Next
            End If
        End Sub

        ''' <summary>Called after a property (or something inside it) changed; passed up to the owner.</summary>
        Protected Friend Overridable Sub OnChanged(ByVal name As String)
            If m_Parent IsNot Nothing Then m_Parent.OnChanged(name)
        End Sub

        Friend Shared Function ConvertValue(ByVal value As Object, ByVal t As Type) As Object
            If value Is Nothing Then
                If t.IsValueType Then Return Activator.CreateInstance(t)
                Return Nothing
            End If
            If t.IsInstanceOfType(value) Then Return value
            If t.IsEnum Then
                If TypeOf value Is String Then Return [Enum].Parse(t, CStr(value), True)
                Return [Enum].ToObject(t, Convert.ToInt64(value))
            End If
            Return Convert.ChangeType(value, t, Globalization.CultureInfo.InvariantCulture)
        End Function

        ''' <summary>A copy that shares nothing mutable with the original.</summary>
        Public Shared Function CopyValue(ByVal value As Object) As Object
            Dim bag = TryCast(value, GraphicsPropertyObject)
            If bag IsNot Nothing Then Return bag.Clone()
            Dim list = TryCast(value, GraphicsPropertiesList)
            If list IsNot Nothing Then
                Dim copy As New GraphicsPropertiesList
                For Each item In list
                    copy.Add(CopyValue(item))
                Next
                Return copy
            End If
            Return value
        End Function

        Public Overridable ReadOnly Property XMLAttribute As GraphicsXMLAttribute
            Get
                Return New GraphicsXMLAttribute(GraphicsTypeRegistry.GetTypeName(Me.GetType()))
            End Get
        End Property

        Public Overridable Function ToXML(ByVal doc As XmlDocument, ByVal flags As GraphicsXMLFlags) As XmlNode
            Return GraphicsXMLSerializer.Write(Me, doc, flags)
        End Function

        ''' <summary>Applies the properties found in node, except those in ignores (which may hold Nothing).</summary>
        Public Overridable Sub FromXML(ByVal node As XmlNode, ByVal ignores() As GraphicsProperty, ByVal typeName As String)
            GraphicsXMLSerializer.Read(Me, DirectCast(node, XmlElement), ignores)
        End Sub

        Public Sub FromXML(ByVal node As XmlNode)
            FromXML(node, Nothing, Nothing)
        End Sub

        ''' <summary>Extra XML beyond the properties (children of layers); written after them.</summary>
        Protected Friend Overridable Sub WriteExtraXML(ByVal element As XmlElement, ByVal flags As GraphicsXMLFlags)
        End Sub

        Protected Friend Overridable Sub ReadExtraXML(ByVal element As XmlElement)
        End Sub

        Public Overridable Function Clone() As Object
            Dim doc As New XmlDocument
            Return GraphicsXMLSerializer.Create(DirectCast(ToXML(doc, GraphicsXMLFlags.Children), XmlElement))
        End Function
    End Class

End Namespace

Namespace GraphicsEngine.GraphicsTypes

    ''' <summary>Names a property-bag class in documents (first name) and what else creates it (aliases).</summary>
    <AttributeUsage(AttributeTargets.Class, Inherited:=False)>
    Public Class GraphicsTypeNameAttribute
        Inherits Attribute

        Public Sub New(ByVal ParamArray names() As String)
            Me.Names = names
        End Sub

        Public ReadOnly Property Names As String()
    End Class

    ''' <summary>Type names of the engine's property-bag classes, both ways.</summary>
    Public NotInheritable Class GraphicsTypeRegistry
        Private Shared s_ByName As Dictionary(Of String, Type)
        Private Shared ReadOnly s_NameOf As New Dictionary(Of Type, String)
        Private Shared ReadOnly s_Lock As New Object

        Private Shared Sub EnsureLoaded()
            SyncLock s_Lock
                If s_ByName IsNot Nothing Then Exit Sub
                Dim byName As New Dictionary(Of String, Type)(StringComparer.OrdinalIgnoreCase)
                For Each t As Type In GetType(GraphicsPropertyObject).Assembly.GetTypes()
                    If Not GetType(GraphicsPropertyObject).IsAssignableFrom(t) OrElse t.IsAbstract Then Continue For
                    Dim a = DirectCast(Attribute.GetCustomAttribute(t, GetType(GraphicsTypeNameAttribute), False), GraphicsTypeNameAttribute)
                    Dim names() As String = If(a IsNot Nothing, a.Names, New String() {t.Name})
                    s_NameOf(t) = names(0)
                    For Each n As String In names
                        byName(n) = t
                    Next
                Next
                s_ByName = byName
            End SyncLock
        End Sub

        Public Shared Function GetTypeName(ByVal t As Type) As String
            EnsureLoaded()
            Dim n As String = Nothing
            If s_NameOf.TryGetValue(t, n) Then Return n
            Return t.Name
        End Function

        ''' <summary>The class registered under a name or alias; Nothing when none is.</summary>
        Public Shared Function FindType(ByVal name As String) As Type
            EnsureLoaded()
            Dim t As Type = Nothing
            If name IsNot Nothing Then s_ByName.TryGetValue(name, t)
            Return t
        End Function

        Public Shared Function Create(ByVal name As String) As GraphicsPropertyObject
            Dim t As Type = FindType(name)
            If t Is Nothing Then Throw New GraphicsException("Unknown type " & name)
            Return DirectCast(Activator.CreateInstance(t, True), GraphicsPropertyObject)
        End Function
    End Class

End Namespace
