' Stand-in for the graphics engine (GraphicsEngine): compositions. The root composition is a document of a
' format's size holding layers; each layer holds its own composition of objects. The root keeps the device, the
' undo history and the storyboards (animation partial), raises Changed when something should be redrawn and
' reports added or removed objects to the device's user interface.
Imports System.Xml
Imports GraphicsEngine.GraphicsSerialization

Namespace GraphicsEngine

    Public Class GraphicsCompositionBase
        Inherits GraphicsBase

        Friend m_OwnerObject As GraphicsObject

        ''' <summary>The layer that holds this composition; Nothing for the root.</summary>
        Public Function GetOwner() As GraphicsObject
            Return m_OwnerObject
        End Function

        Public Function GetRootComposition() As GraphicsComposition
            Dim c As GraphicsCompositionBase = Me
            While c.m_OwnerObject IsNot Nothing AndAlso c.m_OwnerObject.OwnerComposition IsNot Nothing
                c = c.m_OwnerObject.OwnerComposition
            End While
            Return TryCast(c, GraphicsComposition)
        End Function
    End Class

    Partial Public Class GraphicsCompositionRenderBase
        Inherits GraphicsCompositionBase

        Friend ReadOnly m_Objects As New List(Of GraphicsObject)
        Friend m_Size As GraphicsSize
        Private m_Editor As GraphicsEditor

        ''' <summary>The objects in drawing order (index 0 first).</summary>
        Public ReadOnly Property Objects As GraphicsObject()
            Get
                Return m_Objects.ToArray()
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return m_Objects.Count
            End Get
        End Property

        Public ReadOnly Property Editor As GraphicsEditor
            Get
                If m_Editor Is Nothing Then m_Editor = New GraphicsEditor(Me)
                Return m_Editor
            End Get
        End Property

        ''' <summary>The drawing area: the document size for the root, the layer's size inside a layer.</summary>
        Public ReadOnly Property Size As GraphicsSize
            Get
                If m_OwnerObject IsNot Nothing Then Return New GraphicsSize(CInt(m_OwnerObject.Width), CInt(m_OwnerObject.Height))
                Return m_Size
            End Get
        End Property

        Friend Function IndexOf(ByVal o As GraphicsObject) As Integer
            Return m_Objects.IndexOf(o)
        End Function

        ''' <summary>The topmost visible object under v (in this composition's coordinates), or Nothing.</summary>
        Public Function HitTest(ByVal v As GraphicsVector2) As GraphicsObject
            For i As Integer = m_Objects.Count - 1 To 0 Step -1
                Dim o As GraphicsObject = m_Objects(i)
                If o.Visible AndAlso o.GetBounds().Contains(v) Then Return o
            Next
            Return Nothing
        End Function

        ''' <summary>Adds o on top.</summary>
        Friend Sub Add(ByVal o As GraphicsObject)
            Insert(o, m_Objects.Count)
        End Sub

        ''' <summary>Adds o at index (clamped); a missing or taken name gets a free one.</summary>
        Friend Sub Insert(ByVal o As GraphicsObject, ByVal index As Integer)
            If o.OwnerComposition IsNot Nothing AndAlso o.OwnerComposition.m_Objects.Contains(o) Then o.OwnerComposition.RemoveObject(o)
            index = Math.Max(0, Math.Min(index, m_Objects.Count))
            o.SetOwner(Me)
            Dim root = GetRootComposition()
            If root IsNot Nothing Then root.AssignNames(o)
            m_Objects.Insert(index, o)
            OnStructureChanged()
        End Sub

        ''' <summary>Takes o out; gives the index it had (-1 when it was not here).</summary>
        Friend Function RemoveObject(ByVal o As GraphicsObject) As Integer
            Dim i As Integer = m_Objects.IndexOf(o)
            If i < 0 Then Return -1
            If m_Editor IsNot Nothing Then m_Editor.UnselectObject(o)
            m_Objects.RemoveAt(i)
            OnStructureChanged()
            Return i
        End Function

        Friend Sub Clear()
            For Each o In m_Objects.ToArray()
                RemoveObject(o)
            Next
        End Sub

        Friend Sub MoveToIndex(ByVal o As GraphicsObject, ByVal index As Integer)
            Dim i As Integer = m_Objects.IndexOf(o)
            If i < 0 Then Exit Sub
            index = Math.Max(0, Math.Min(index, m_Objects.Count - 1))
            If i = index Then Exit Sub
            m_Objects.RemoveAt(i)
            m_Objects.Insert(index, o)
            OnStructureChanged()
        End Sub

        ''' <summary>Moves o into dst at index; gives the object now in dst (the same one here).</summary>
        Public Function MoveTo(ByVal o As GraphicsObject, ByVal dst As GraphicsCompositionRenderBase, ByVal index As Integer) As GraphicsObject
            RemoveObject(o)
            dst.Insert(o, index)
            Return o
        End Function

        Friend Sub OnObjectChanged(ByVal o As GraphicsObject)
            Dim root = GetRootComposition()
            If root IsNot Nothing Then root.RaiseChanged()
        End Sub

        Friend Sub OnStructureChanged()
            Dim root = GetRootComposition()
            If root IsNot Nothing Then root.StructureChanged()
        End Sub
    End Class

    Partial Public Class GraphicsComposition
        Inherits GraphicsCompositionRenderBase

        Private m_Device As GraphicsDevice
        Private m_Undo As GraphicsEditorUndo
        Private m_Loading As Integer

        ''' <summary>Something in the composition changed and should be drawn again.</summary>
        Public Event Changed(ByVal sender As Object, ByVal e As EventArgs)

        Public Sub New(ByVal device As GraphicsDevice, ByVal doc As GraphicsDocumentXML)
            m_Device = device
            m_Size = doc.Size
            m_Loading += 1
            Try
                Load(doc.Root)
                If LayerCount = 0 Then AddLayer()
            Finally
                m_Loading -= 1
            End Try
        End Sub

        ''' <summary>The composition inside a layer.</summary>
        Friend Sub New(ByVal owner As LayerObject)
            m_OwnerObject = owner
        End Sub

        Public ReadOnly Property Device As GraphicsDevice
            Get
                Dim root = GetRootComposition()
                If root Is Nothing OrElse root Is Me Then Return m_Device
                Return root.Device
            End Get
        End Property

        ''' <summary>The undo history, kept by the root composition.</summary>
        Public ReadOnly Property Undo As GraphicsEditorUndo
            Get
                Dim root = GetRootComposition()
                If root IsNot Nothing AndAlso root IsNot Me Then Return root.Undo
                If m_Undo Is Nothing Then m_Undo = New GraphicsEditorUndo(Me)
                Return m_Undo
            End Get
        End Property

        Friend ReadOnly Property UserInterface As GraphicsUserInterface
            Get
                Dim d = Device
                If d Is Nothing Then Return Nothing
                Return d.GetUserInterface()
            End Get
        End Property

        Friend Sub RaiseChanged()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Friend Sub StructureChanged()
            RaiseChanged()
            If m_Loading = 0 AndAlso UserInterface IsNot Nothing Then UserInterface.RaiseObjectsChanged()
        End Sub

        ''' <summary>While loading or undoing, added and removed objects are not reported one by one.</summary>
        Friend Sub BeginLoading()
            m_Loading += 1
        End Sub

        Friend Sub EndLoading()
            m_Loading -= 1
        End Sub

        ''' <summary>A new layer the size of the composition, on top.</summary>
        Public Function AddLayer() As LayerObject
            Dim l As New LayerObject(Me)
            l.Dimensions = New GraphicsVector(Size.Width, Size.Height, 0)
            Add(l)
            Return l
        End Function

        Public ReadOnly Property LayerCount As Integer
            Get
                Return m_Objects.FindAll(Function(o) TypeOf o Is LayerObject).Count
            End Get
        End Property

        ''' <summary>Takes o out of the composition that holds it; notify reports it to the user interface.</summary>
        Public Sub Remove(ByVal o As GraphicsObject, ByVal dispose As Boolean, ByVal notify As Boolean)
            Dim c As GraphicsCompositionRenderBase = If(o.OwnerComposition, Me)
            If Not notify Then BeginLoading()
            Try
                c.RemoveObject(o)
            Finally
                If Not notify Then EndLoading()
            End Try
            If dispose Then o.Dispose()
        End Sub

        ''' <summary>Every object at every depth, layers first then their objects.</summary>
        Public Function GetAllObjects() As GraphicsObject()
            Dim all As New List(Of GraphicsObject)
            AddAll(Me, all)
            Return all.ToArray()
        End Function

        Private Shared Sub AddAll(ByVal c As GraphicsCompositionRenderBase, ByVal all As List(Of GraphicsObject))
            For Each o In c.m_Objects
                all.Add(o)
                If TypeOf o Is LayerObject Then AddAll(DirectCast(o, LayerObject).Composition, all)
            Next
        End Sub

        ''' <summary>Gives o (and the objects inside it) a free name where it has none or one already taken.</summary>
        Friend Sub AssignNames(ByVal o As GraphicsObject)
            Dim taken As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For Each x In GetAllObjects()
                taken.Add(x.Name)
            Next
            Dim incoming As New List(Of GraphicsObject) From {o}
            If TypeOf o Is LayerObject Then incoming.AddRange(DirectCast(o, LayerObject).Composition.GetAllObjects())
            For Each x In incoming
                If String.IsNullOrEmpty(x.Name) OrElse taken.Contains(x.Name) Then
                    Dim baseName As String = GraphicsTypes.GraphicsTypeRegistry.GetTypeName(x.GetType())
                    Dim i As Integer = 1
                    While taken.Contains(baseName & i)
                        i += 1
                    End While
                    x.Name = baseName & i
                End If
                taken.Add(x.Name)
            Next
        End Sub

        ''' <summary>Points references to an object (mask, bounding box, animations) at its new name.</summary>
        Public Sub UpdateReferences(ByVal oldName As String, ByVal newName As String)
            For Each o In GetAllObjects()
                If o.Mask.Object = oldName Then o.Mask.Object = newName
                If o.Bounding IsNot Nothing AndAlso o.Bounding.Object = oldName Then o.Bounding.Object = newName
            Next
            UpdateAnimationReferences(oldName, newName)
        End Sub

        ''' <summary>Scales every object's place and size (and text) to a new document size.</summary>
        Public Sub Resize(ByVal newSize As GraphicsSize)
            Dim sx As Single = newSize.Width / CSng(Math.Max(1, m_Size.Width))
            Dim sy As Single = newSize.Height / CSng(Math.Max(1, m_Size.Height))
            For Each o In GetAllObjects()
                Dim v = o.Location
                o.Location = New GraphicsVector(v.X * sx, v.Y * sy, v.Z)
                Dim d = o.Dimensions
                o.Dimensions = New GraphicsVector(d.X * sx, d.Y * sy, d.Z)
                If TypeOf o Is TextObjectBase Then DirectCast(o, TextObjectBase).FontSize *= sy
            Next
            m_Size = newSize
            RaiseChanged()
        End Sub

        Private Sub Load(ByVal root As XmlElement)
            Dim objs = TryCast(root("Objects"), XmlElement)
            If objs IsNot Nothing Then
                For Each n As XmlNode In objs.ChildNodes
                    If TypeOf n Is XmlElement Then Add(DirectCast(GraphicsXMLSerializer.Create(DirectCast(n, XmlElement)), GraphicsObject))
                Next
            End If
            ReadStoryboards(root)
        End Sub

        Public Function ToDocument() As GraphicsDocumentXML
            Dim doc As New GraphicsDocument(m_Size.Width, m_Size.Height)
            WriteTo(doc)
            Return doc
        End Function

        ''' <summary>The document for a .gtzip file; its thumbnail is set by the caller.</summary>
        Public Function ToZip(ByVal includeResources As Boolean) As GraphicsDocumentZip
            Dim doc As New GraphicsDocumentZip(m_Size.Width, m_Size.Height)
            doc.IncludeResources = includeResources
            WriteTo(doc)
            Return doc
        End Function

        Private Sub WriteTo(ByVal doc As GraphicsDocumentXML)
            Dim objs As XmlElement = doc.Xml.CreateElement("Objects")
            For Each o In m_Objects
                objs.AppendChild(o.ToXML(doc.Xml, GraphicsXMLFlags.Children))
            Next
            doc.Root.AppendChild(objs)
            WriteStoryboards(doc.Root)
        End Sub

        Protected Overrides Sub DisposeInternal()
            If m_OwnerObject Is Nothing Then EndStoryboard(True)
            For Each o In m_Objects
                o.Dispose()
            Next
        End Sub
    End Class

End Namespace
