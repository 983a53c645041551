' Stand-in for the graphics engine (GraphicsEngine): the undo history of a root composition. A change set holds
' snapshots taken when each change was recorded (a property, the whole object, its place, an object's
' animations); undoing or redoing swaps each snapshot with the current state, so the same set serves both ways.
Imports System.Xml

Namespace GraphicsEngine

    Public Enum GraphicsEditorChangeType
        Properties
        [Property]
        Remove
        Add
        ZIndex
        Order
        Delete
        RemoveStyle
    End Enum

    Public Enum GraphicsEditorChangeStoryboardType
        Add
        Delete
        Modified
    End Enum

    Friend MustInherit Class GraphicsEditorChange
        ''' <summary>Exchanges the recorded state with the current one.</summary>
        Friend MustOverride Sub Swap()

        Friend Overridable Sub Undo()
            Swap()
        End Sub

        Friend Overridable Sub Redo()
            Swap()
        End Sub
    End Class

    ''' <summary>One property (by its owner and name) and its recorded value.</summary>
    Friend Class GraphicsPropertyChange
        Inherits GraphicsEditorChange

        Private ReadOnly m_Owner As GraphicsPropertyObject
        Private ReadOnly m_Name As String
        Private m_Value As Object

        Friend Sub New(ByVal p As GraphicsProperty)
            m_Owner = p.Owner
            m_Name = p.Name
            m_Value = GraphicsPropertyObject.CopyValue(p.StaticValue)
        End Sub

        Friend Overrides Sub Swap()
            Dim cur As Object = m_Owner.GetValue(m_Name)
            Dim now As Object = GraphicsPropertyObject.CopyValue(cur)
            If TypeOf cur Is GraphicsPropertyObject AndAlso m_Value IsNot Nothing AndAlso cur.GetType() Is m_Value.GetType() Then
                DirectCast(cur, GraphicsPropertyObject).FromXML(DirectCast(m_Value, GraphicsPropertyObject).ToXML(New XmlDocument, GraphicsXMLFlags.Children))
            ElseIf TypeOf cur Is GraphicsPropertiesList Then
                Dim list = DirectCast(cur, GraphicsPropertiesList)
                list.Clear()
                For Each item In DirectCast(m_Value, GraphicsPropertiesList)
                    list.Add(GraphicsPropertyObject.CopyValue(item))
                Next
            Else
                m_Owner.SetValue(m_Name, m_Value)
            End If
            m_Value = now
        End Sub
    End Class

    ''' <summary>All properties of an object (not the objects inside a layer).</summary>
    Friend Class GraphicsSnapshotChange
        Inherits GraphicsEditorChange

        Private ReadOnly m_Object As GraphicsObject
        Private m_Xml As XmlNode

        Friend Sub New(ByVal o As GraphicsObject)
            m_Object = o
            m_Xml = o.ToXML(New XmlDocument, GraphicsXMLFlags.None)
        End Sub

        Friend Overrides Sub Swap()
            Dim now As XmlNode = m_Object.ToXML(New XmlDocument, GraphicsXMLFlags.None)
            m_Object.FromXML(m_Xml)
            m_Xml = now
        End Sub
    End Class

    ''' <summary>
    ''' An object added to (or taken from) a composition at an index; when put back it gets the properties it
    ''' had when this was recorded.
    ''' </summary>
    Friend Class GraphicsStructureChange
        Inherits GraphicsEditorChange

        Private ReadOnly m_Object As GraphicsObject
        Private ReadOnly m_Composition As GraphicsCompositionRenderBase
        Private ReadOnly m_Index As Integer
        Private ReadOnly m_Added As Boolean
        Private ReadOnly m_Xml As XmlNode

        Friend Sub New(ByVal o As GraphicsObject, ByVal added As Boolean)
            m_Object = o
            m_Composition = o.OwnerComposition
            m_Index = o.ZIndex
            m_Added = added
            m_Xml = o.ToXML(New XmlDocument, GraphicsXMLFlags.None)
        End Sub

        Private Sub Apply(ByVal present As Boolean)
            If m_Composition Is Nothing Then Exit Sub
            If present Then
                m_Object.FromXML(m_Xml)
                m_Composition.Insert(m_Object, m_Index)
            ElseIf m_Object.OwnerComposition IsNot Nothing Then
                m_Object.OwnerComposition.RemoveObject(m_Object)
            End If
        End Sub

        Friend Overrides Sub Swap()
        End Sub

        Friend Overrides Sub Undo()
            Apply(Not m_Added)
        End Sub

        Friend Overrides Sub Redo()
            Apply(m_Added)
        End Sub
    End Class

    ''' <summary>An object's place in its composition.</summary>
    Friend Class GraphicsOrderChange
        Inherits GraphicsEditorChange

        Private ReadOnly m_Object As GraphicsObject
        Private m_Index As Integer

        Friend Sub New(ByVal o As GraphicsObject)
            m_Object = o
            m_Index = o.ZIndex
        End Sub

        Friend Overrides Sub Swap()
            Dim now As Integer = m_Object.ZIndex
            m_Object.ZIndex = m_Index
            m_Index = now
        End Sub
    End Class

    ''' <summary>The animations of one object in one storyboard.</summary>
    Friend Class GraphicsStoryboardChange
        Inherits GraphicsEditorChange

        Private ReadOnly m_Root As GraphicsComposition
        Private ReadOnly m_Event As GraphicsEventItem
        Private ReadOnly m_ObjectName As String
        Private m_Builders As GraphicsAnimationBuilder()

        Friend Sub New(ByVal root As GraphicsComposition, ByVal objectName As String, ByVal evt As GraphicsEventItem)
            m_Root = root
            m_ObjectName = objectName
            m_Event = New GraphicsEventItem(evt.EventType, evt.DataName)
            m_Builders = Copy(root.GetStoryboard(m_Event).GetAnimationBuildersForObject(objectName))
        End Sub

        Private Shared Function Copy(ByVal builders() As GraphicsAnimationBuilder) As GraphicsAnimationBuilder()
            Return Array.ConvertAll(builders, Function(b) DirectCast(b.Clone(), GraphicsAnimationBuilder))
        End Function

        Friend Overrides Sub Swap()
            Dim sb As GraphicsStoryboard = m_Root.GetStoryboard(m_Event)
            Dim current() As GraphicsAnimationBuilder = sb.GetAnimationBuildersForObject(m_ObjectName)
            For Each b In current
                sb.Animations.Remove(b)
            Next
            sb.Animations.AddRange(m_Builders)
            m_Builders = current
        End Sub
    End Class

    ''' <summary>One undo step: the changes recorded between Begin and Commit.</summary>
    Public Class GraphicsEditorChangeSet
        Friend ReadOnly Changes As New List(Of GraphicsEditorChange)
        Private ReadOnly m_Description As String

        Friend Sub New(ByVal description As String)
            m_Description = description
        End Sub

        Public Function GetFriendlyName() As String
            Return m_Description
        End Function

        Public Overrides Function ToString() As String
            Return m_Description
        End Function
    End Class

    Public Class GraphicsEditorUndo
        Private ReadOnly m_Composition As GraphicsComposition
        Private ReadOnly m_Done As List(Of GraphicsEditorChangeSet)
        Private ReadOnly m_Undone As List(Of GraphicsEditorChangeSet)
        Private m_Pending As GraphicsEditorChangeSet
        Private m_Checkpoints As Integer

        Friend Sub New(ByVal root As GraphicsComposition)
            Me.New(root, New List(Of GraphicsEditorChangeSet), New List(Of GraphicsEditorChangeSet))
        End Sub

        Private Sub New(ByVal root As GraphicsComposition, ByVal done As List(Of GraphicsEditorChangeSet), ByVal undone As List(Of GraphicsEditorChangeSet))
            m_Composition = root
            m_Done = done
            m_Undone = undone
        End Sub

        ''' <summary>Changes since the document was last saved (commits, undos and redos).</summary>
        Public ReadOnly Property CheckpointCount As Integer
            Get
                Return m_Checkpoints
            End Get
        End Property

        Friend Sub ResetCheckpoints()
            m_Checkpoints = 0
        End Sub

        Public Sub Begin(ByVal description As String)
            m_Pending = New GraphicsEditorChangeSet(description)
        End Sub

        Private Sub Record(ByVal c As GraphicsEditorChange)
            If m_Pending Is Nothing Then m_Pending = New GraphicsEditorChangeSet("")
            m_Pending.Changes.Add(c)
        End Sub

        ''' <summary>Records a property of o by name or dotted path; unknown properties record nothing.</summary>
        Public Sub Add(ByVal o As GraphicsObject, ByVal propertyName As String)
            If o Is Nothing Then Exit Sub
            Dim p As GraphicsProperty = o.GetProperty(propertyName)
            If p IsNot Nothing Then Record(New GraphicsPropertyChange(p))
        End Sub

        ''' <summary>Records o before (Remove, Delete, order, properties) or after (Add) the change.</summary>
        Public Sub Add(ByVal o As GraphicsObject, ByVal t As GraphicsEditorChangeType)
            If o Is Nothing Then Exit Sub
            Select Case t
                Case GraphicsEditorChangeType.Add
                    Record(New GraphicsStructureChange(o, True))
                Case GraphicsEditorChangeType.Remove, GraphicsEditorChangeType.Delete
                    Record(New GraphicsStructureChange(o, False))
                Case GraphicsEditorChangeType.ZIndex, GraphicsEditorChangeType.Order
                    Record(New GraphicsOrderChange(o))
                Case Else
                    Record(New GraphicsSnapshotChange(o))
            End Select
        End Sub

        ''' <summary>Records the animations an object has in one event's storyboard.</summary>
        Public Sub Add(ByVal root As GraphicsComposition, ByVal objectName As String, ByVal evt As GraphicsEventItem, ByVal index As Integer, ByVal t As GraphicsEditorChangeStoryboardType)
            If root Is Nothing OrElse evt Is Nothing Then Exit Sub
            Record(New GraphicsStoryboardChange(root, objectName, evt))
        End Sub

        ''' <summary>Closes the open step; a call with nothing recorded does nothing.</summary>
        Public Sub Commit(ByVal checkpoint As Boolean)
            Dim s = m_Pending
            m_Pending = Nothing
            If s Is Nothing OrElse s.Changes.Count = 0 Then Exit Sub
            m_Done.Add(s)
            m_Undone.Clear()
            m_Checkpoints += 1
            Dim ui = m_Composition.UserInterface
            If ui IsNot Nothing Then ui.RaiseUndoUpdated()
        End Sub

        Public Function CanUndo() As Boolean
            Return m_Done.Count > 0
        End Function

        Public Function CanRedo() As Boolean
            Return m_Undone.Count > 0
        End Function

        Public Sub Undo()
            If m_Done.Count > 0 Then Undo(m_Done(m_Done.Count - 1))
        End Sub

        ''' <summary>Undoes the steps back to and including s.</summary>
        Public Sub Undo(ByVal s As GraphicsEditorChangeSet)
            Move(m_Done, m_Undone, s, True)
        End Sub

        Public Sub Redo()
            If m_Undone.Count > 0 Then Redo(m_Undone(m_Undone.Count - 1))
        End Sub

        ''' <summary>Redoes the undone steps up to and including s.</summary>
        Public Sub Redo(ByVal s As GraphicsEditorChangeSet)
            Move(m_Undone, m_Done, s, False)
        End Sub

        ''' <summary>Takes the steps from the top of one stack down to and including s, undoes or redoes each, and puts it on the other.</summary>
        Private Sub Move(ByVal source As List(Of GraphicsEditorChangeSet), ByVal target As List(Of GraphicsEditorChangeSet), ByVal s As GraphicsEditorChangeSet, ByVal undo As Boolean)
            If Not source.Contains(s) Then Exit Sub
            Apply(Sub()
                      Dim last As GraphicsEditorChangeSet
                      Do
                          last = source(source.Count - 1)
                          source.RemoveAt(source.Count - 1)
                          For i As Integer = 0 To last.Changes.Count - 1
                              If undo Then last.Changes(last.Changes.Count - 1 - i).Undo() Else last.Changes(i).Redo()
                          Next
                          target.Add(last)
                      Loop Until last Is s
                  End Sub)
        End Sub

        Private Sub Apply(ByVal work As Action)
            m_Pending = Nothing
            m_Composition.BeginLoading()
            Try
                work()
            Finally
                m_Composition.EndLoading()
            End Try
            m_Checkpoints += 1
            Dim ui = m_Composition.UserInterface
            If ui IsNot Nothing Then ui.RaiseUndoApplied()
        End Sub

        ''' <summary>The redo steps seen as a history of their own (for listing them).</summary>
        Public Function GetRedo() As GraphicsEditorUndo
            Return New GraphicsEditorUndo(m_Composition, m_Undone, m_Done)
        End Function

        ''' <summary>The steps, oldest first.</summary>
        Public Function GetItems() As GraphicsEditorChangeSet()
            Return m_Done.ToArray()
        End Function
    End Class

    ''' <summary>Records the whole of an object when made and commits the step when disposed.</summary>
    Public Class GraphicsEditorUndoMonitor
        Inherits GraphicsBase

        Private ReadOnly m_Undo As GraphicsEditorUndo

        Public Sub New(ByVal undo As GraphicsEditorUndo, ByVal description As String, ByVal o As GraphicsObject, ByVal xml As Boolean)
            If undo Is Nothing OrElse o Is Nothing Then Exit Sub
            m_Undo = undo
            undo.Begin(description)
            undo.Add(o, GraphicsEditorChangeType.Properties)
        End Sub

        Protected Overrides Sub DisposeInternal()
            If m_Undo IsNot Nothing Then m_Undo.Commit(False)
        End Sub
    End Class

End Namespace
