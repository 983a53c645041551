' Stand-in for the graphics engine (GraphicsEngine): the editor of a composition (selection, hit-testing, mouse
' moves, creating objects by tool name, nudging and deleting by key, typing into text, clipboard) and the user
' interface events it reports through (objects changed or edited, undo, confirmations, errors).
Imports System.Xml
Imports GraphicsEngine.GraphicsSerialization
Imports GraphicsEngine.GraphicsTypes

Namespace GraphicsEngine

    Public Enum GraphicsCommandKey
        None = 0
        Up
        Down
        Left
        Right
        Delete
    End Enum

    Public Class GraphicsUserInterfaceEventArgs
        Inherits EventArgs

        Public Sub New(ByVal message As String, ByVal source As String)
            Me.Message = message
            Me.Source = source
        End Sub

        Public ReadOnly Property Message As String
        Public ReadOnly Property Source As String
        Public Property Confirmed As Boolean
    End Class

    ''' <summary>The events of a factory's devices, raised on the thread that made the change.</summary>
    Public Class GraphicsUserInterface
        Private m_Updating As Integer
        Private m_ChangedWhileUpdating As Boolean

        Public Event UndoUpdated(ByVal sender As Object, ByVal e As EventArgs)
        Public Event UndoApplied(ByVal sender As Object, ByVal e As EventArgs)
        Public Event ObjectsChanged(ByVal sender As Object, ByVal e As EventArgs)
        Public Event ObjectsEdited(ByVal sender As Object, ByVal e As EventArgs)
        Public Event ShowConfirmation(ByVal sender As Object, ByVal e As GraphicsUserInterfaceEventArgs)
        Public Event ShowError(ByVal sender As Object, ByVal e As GraphicsUserInterfaceEventArgs)

        ''' <summary>Holds back ObjectsChanged until the matching EndObjectsUpdating.</summary>
        Public Sub BeginObjectsUpdating()
            m_Updating += 1
        End Sub

        Public Sub EndObjectsUpdating()
            m_Updating = Math.Max(0, m_Updating - 1)
            If m_Updating = 0 AndAlso m_ChangedWhileUpdating Then
                m_ChangedWhileUpdating = False
                RaiseObjectsChanged()
            End If
        End Sub

        Friend Sub RaiseObjectsChanged()
            If m_Updating > 0 Then
                m_ChangedWhileUpdating = True
            Else
                RaiseEvent ObjectsChanged(Me, EventArgs.Empty)
            End If
        End Sub

        Friend Sub RaiseObjectsEdited()
            RaiseEvent ObjectsEdited(Me, EventArgs.Empty)
        End Sub

        Friend Sub RaiseUndoUpdated()
            RaiseEvent UndoUpdated(Me, EventArgs.Empty)
        End Sub

        Friend Sub RaiseUndoApplied()
            RaiseEvent UndoApplied(Me, EventArgs.Empty)
        End Sub

        ''' <summary>Asks the user; True only when a handler confirmed.</summary>
        Friend Function Confirm(ByVal message As String, ByVal source As String) As Boolean
            Dim e As New GraphicsUserInterfaceEventArgs(message, source)
            RaiseEvent ShowConfirmation(Me, e)
            Return e.Confirmed
        End Function

        Friend Sub ReportError(ByVal message As String, ByVal source As String)
            RaiseEvent ShowError(Me, New GraphicsUserInterfaceEventArgs(message, source))
        End Sub
    End Class

    ''' <summary>Selection and editing of one composition; points are in that composition's coordinates.</summary>
    Public Class GraphicsEditor
        Private ReadOnly m_Composition As GraphicsCompositionRenderBase
        Private ReadOnly m_Selected As New List(Of GraphicsObject)
        Private Shared s_Clipboard As String
        Private m_Dragging As Boolean
        Private m_Moved As Boolean
        Private m_DragStart As GraphicsVector2
        Private m_DragLast As GraphicsVector2
        Private m_DragExtent As GraphicsRectangleF
        Private Const SNAP As Single = 8
        Private m_Creating As GraphicsObject

        ''' <summary>Shared by every editor; when set, dragged objects snap to the edges and centres of the composition and the other objects.</summary>
        Public Shared Property AlignLock As Boolean

        ''' <summary>The type (tool name) the next mouse-down creates; "" selects and moves.</summary>
        Public Property CreateObject As String

        Friend Sub New(ByVal c As GraphicsCompositionRenderBase)
            m_Composition = c
        End Sub

        Private ReadOnly Property IsRoot As Boolean
            Get
                Return m_Composition.GetOwner() Is Nothing
            End Get
        End Property

        Private ReadOnly Property Root As GraphicsComposition
            Get
                Return m_Composition.GetRootComposition()
            End Get
        End Property

        Private ReadOnly Property UI As GraphicsUserInterface
            Get
                If Root Is Nothing Then Return Nothing
                Return Root.UserInterface
            End Get
        End Property

#Region "Selection"
        Public ReadOnly Property SelectedObjects As GraphicsObject()
            Get
                m_Selected.RemoveAll(Function(o) o.OwnerComposition IsNot m_Composition)
                Return m_Selected.ToArray()
            End Get
        End Property

        Public ReadOnly Property SelectedCount As Integer
            Get
                Return SelectedObjects.Length
            End Get
        End Property

        Public Sub SelectObject(ByVal o As GraphicsObject)
            If o IsNot Nothing AndAlso Not m_Selected.Contains(o) Then m_Selected.Add(o)
            m_Composition.OnObjectChanged(o)
        End Sub

        Public Sub UnselectObject(ByVal o As GraphicsObject)
            m_Selected.Remove(o)
            m_Composition.OnObjectChanged(o)
        End Sub

        Public Sub UnselectAll(ByVal except As Object)
            m_Selected.RemoveAll(Function(o) o IsNot except)
            m_Composition.OnObjectChanged(Nothing)
        End Sub

        Public Function IsSelected(ByVal o As GraphicsObject) As Boolean
            Return m_Selected.Contains(o)
        End Function

        Private Sub ClickSelect(ByVal o As GraphicsObject, ByVal shift As Boolean, ByVal ctrl As Boolean)
            If ctrl Then
                If IsSelected(o) Then UnselectObject(o) Else SelectObject(o)
            ElseIf shift Then
                SelectObject(o)
            ElseIf Not IsSelected(o) Then
                UnselectAll(Nothing)
                SelectObject(o)
            End If
        End Sub

        Public Sub ObjectClick(ByVal o As GraphicsObject, ByVal shift As Boolean, ByVal ctrl As Boolean)
            ClickSelect(o, shift, ctrl)
        End Sub

        ''' <summary>A plain click on one of several selected objects leaves it selected alone.</summary>
        Public Sub ObjectClickUp(ByVal o As GraphicsObject)
            If IsSelected(o) AndAlso Control.ModifierKeys = Keys.None Then
                UnselectAll(Nothing)
                SelectObject(o)
            End If
        End Sub

        Public Sub OnVisibilityChanged(ByVal o As GraphicsObject)
            If Not o.Visible Then UnselectObject(o)
            If UI IsNot Nothing Then UI.RaiseObjectsEdited()
        End Sub
#End Region

#Region "Mouse"
        ''' <summary>Label notches (the handles of data labels) are not drawn by this engine.</summary>
        Public Function LabelNotchHitTest(ByVal v As GraphicsVector2) As Boolean
            Return False
        End Function

        ''' <summary>Creates the pending object, or selects the object under v and starts moving it.</summary>
        Public Function MouseDown(ByVal v As GraphicsVector2, ByVal shift As Boolean, ByVal ctrl As Boolean) As Boolean
            m_Dragging = False
            m_Moved = False
            If Not String.IsNullOrEmpty(CreateObject) Then
                Dim o As GraphicsObject = NewObject(CreateObject, v)
                If o Is Nothing Then Return False
                m_Composition.Add(o)
                UnselectAll(Nothing)
                SelectObject(o)
                m_Creating = o
                m_DragStart = v
                Return True
            End If
            Dim hit As GraphicsObject = m_Composition.HitTest(v)
            If hit Is Nothing Then
                If Not shift AndAlso Not ctrl Then UnselectAll(Nothing)
                Return False
            End If
            ClickSelect(hit, shift, ctrl)
            ' Layers are picked in the root editor but moved only through the format boxes.
            If Not IsRoot Then
                m_Dragging = True
                m_DragStart = v
                m_DragLast = v
                m_DragExtent = GraphicsObject.GetExtent(SelectedObjects, True)
            End If
            Return True
        End Function

        ''' <summary>Moves the selection (or sizes the object being created); False when nothing is moving.</summary>
        Public Function MouseMove(ByVal v As GraphicsVector2, ByVal shift As Boolean) As Boolean
            If m_Creating IsNot Nothing Then
                If Math.Abs(v.X - m_DragStart.X) > 2 OrElse Math.Abs(v.Y - m_DragStart.Y) > 2 Then
                    m_Creating.SetBounds(New GraphicsRectangleF(Math.Min(v.X, m_DragStart.X), Math.Min(v.Y, m_DragStart.Y),
                                                                Math.Abs(v.X - m_DragStart.X), Math.Abs(v.Y - m_DragStart.Y)))
                    If UI IsNot Nothing Then UI.RaiseObjectsEdited()
                End If
                Return True
            End If
            If Not m_Dragging Then Return False
            Dim target As GraphicsVector2 = v
            If shift Then
                If Math.Abs(v.X - m_DragStart.X) >= Math.Abs(v.Y - m_DragStart.Y) Then target.Y = m_DragStart.Y Else target.X = m_DragStart.X
            End If
            If AlignLock Then target = SnapTarget(target)
            Dim dx As Single = target.X - m_DragLast.X
            Dim dy As Single = target.Y - m_DragLast.Y
            If dx = 0 AndAlso dy = 0 Then Return True
            If Not m_Moved Then
                Root.Undo.Begin("移动")
                For Each o In SelectedObjects
                    If Not o.Locked Then Root.Undo.Add(o, "Location")
                Next
                m_Moved = True
            End If
            MoveSelection(dx, dy)
            m_DragLast = target
            Return True
        End Function

        ''' <summary>Ends a move, or records the object just created (at the size it was dragged to).</summary>
        Public Sub MouseUp(ByVal shift As Boolean, ByVal ctrl As Boolean)
            If m_Moved Then Root.Undo.Commit(False)
            If m_Creating IsNot Nothing AndAlso m_Creating.OwnerComposition Is m_Composition Then
                Root.Undo.Begin("创建 " & CreateObject)
                Root.Undo.Add(m_Creating, GraphicsEditorChangeType.Add)
                Root.Undo.Commit(False)
                CreateObject = ""
            End If
            m_Creating = Nothing
            m_Dragging = False
            m_Moved = False
        End Sub

        Public Sub DoubleClick(ByVal v As GraphicsVector2)
            Dim hit As GraphicsObject = m_Composition.HitTest(v)
            If hit IsNot Nothing Then
                UnselectAll(Nothing)
                SelectObject(hit)
            End If
        End Sub

        Private Sub MoveSelection(ByVal dx As Single, ByVal dy As Single)
            For Each o In SelectedObjects
                If Not o.Locked Then
                    Dim l = o.Location
                    o.Location = New GraphicsVector(l.X + dx, l.Y + dy, l.Z)
                End If
            Next
            If UI IsNot Nothing Then UI.RaiseObjectsEdited()
        End Sub

        ''' <summary>Moves target so that the dragged selection's edge or centre meets a near guide, on each axis.</summary>
        Private Function SnapTarget(ByVal target As GraphicsVector2) As GraphicsVector2
            Dim s As GraphicsSize = m_Composition.Size
            Dim gx As New List(Of Single) From {0, s.Width / 2.0F, s.Width}
            Dim gy As New List(Of Single) From {0, s.Height / 2.0F, s.Height}
            For Each o In m_Composition.Objects
                If IsSelected(o) OrElse Not o.Visible Then Continue For
                Dim b = o.GetBounds()
                gx.AddRange({b.X, b.X + b.Width / 2, b.Right})
                gy.AddRange({b.Y, b.Y + b.Height / 2, b.Bottom})
            Next
            Dim e = m_DragExtent
            target.X += SnapOffset({e.X, e.X + e.Width / 2, e.Right}, target.X - m_DragStart.X, gx)
            target.Y += SnapOffset({e.Y, e.Y + e.Height / 2, e.Bottom}, target.Y - m_DragStart.Y, gy)
            Return target
        End Function

        Private Shared Function SnapOffset(ByVal edges() As Single, ByVal moved As Single, ByVal guides As List(Of Single)) As Single
            Dim best As Single = SNAP + 1, offset As Single = 0
            For Each e In edges
                For Each g In guides
                    If Math.Abs(g - e - moved) < best Then
                        best = Math.Abs(g - e - moved)
                        offset = g - e - moved
                    End If
                Next
            Next
            Return If(best <= SNAP, offset, 0)
        End Function

        ''' <summary>A new object of a tool or type name at v, sized to suit its kind.</summary>
        Private Function NewObject(ByVal typeName As String, ByVal v As GraphicsVector2) As GraphicsObject
            Dim t As Type = GraphicsTypeRegistry.FindType(typeName)
            If t Is Nothing OrElse Not GetType(GraphicsObject).IsAssignableFrom(t) Then Return Nothing
            Dim o = DirectCast(Activator.CreateInstance(t, True), GraphicsObject)
            Dim size As New GraphicsVector(200, 200, 0)
            If TypeOf o Is TickerObject Then
                size = New GraphicsVector(Math.Max(200, m_Composition.Size.Width - v.X), 80, 0)
            ElseIf TypeOf o Is TextObjectBase Then
                size = New GraphicsVector(400, 80, 0)
            End If
            o.Location = New GraphicsVector(v.X, v.Y, 0)
            o.Dimensions = size
            Return o
        End Function
#End Region

#Region "Keys"
        ''' <summary>Ctrl+Z / Ctrl+Y undo and redo; other characters are typed into selected text.</summary>
        Public Function KeyPress(ByVal k As Char) As Boolean
            Select Case AscW(k)
                Case 26
                    Root.Undo.Undo()
                    Return True
                Case 25
                    Root.Undo.Redo()
                    Return True
            End Select
            Dim targets = Array.FindAll(SelectedObjects, Function(o) TypeOf o Is TextObjectBase OrElse TypeOf o Is QRObject)
            If targets.Length = 0 OrElse (AscW(k) < 32 AndAlso AscW(k) <> 8) Then Return False
            Root.Undo.Begin("文本")
            For Each o In targets
                Root.Undo.Add(o, "Text")
                Dim s As String = If(CStr(o.GetValue("Text")), "")
                If AscW(k) = 8 Then
                    If s.Length > 0 Then s = s.Substring(0, s.Length - 1)
                Else
                    s &= k
                End If
                o.SetValue("Text", s)
            Next
            Root.Undo.Commit(False)
            Return True
        End Function

        ''' <summary>Arrows move the selection one pixel; Delete removes it (layers only after asking).</summary>
        Public Sub CommandPress(ByVal k As GraphicsCommandKey)
            Dim sel = SelectedObjects
            If sel.Length = 0 Then Exit Sub
            Select Case k
                Case GraphicsCommandKey.Up, GraphicsCommandKey.Down, GraphicsCommandKey.Left, GraphicsCommandKey.Right
                    Root.Undo.Begin("移动")
                    For Each o In sel
                        If Not o.Locked Then Root.Undo.Add(o, "Location")
                    Next
                    Root.Undo.Commit(False)
                    Select Case k
                        Case GraphicsCommandKey.Up : MoveSelection(0, -1)
                        Case GraphicsCommandKey.Down : MoveSelection(0, 1)
                        Case GraphicsCommandKey.Left : MoveSelection(-1, 0)
                        Case GraphicsCommandKey.Right : MoveSelection(1, 0)
                    End Select
                Case GraphicsCommandKey.Delete
                    DeleteSelection()
            End Select
        End Sub

        Private Function DeleteSelection() As Boolean
            Dim sel = SelectedObjects
            If sel.Length = 0 Then Return False
            If IsRoot Then
                If Root.LayerCount - sel.Length < 1 Then
                    If UI IsNot Nothing Then UI.ReportError("文档至少需要 1 个图层", "Delete")
                    Return False
                End If
                If UI Is Nothing OrElse Not UI.Confirm("删除所选图层?", "Delete") Then Return False
            End If
            Root.Undo.Begin("删除")
            For Each o In sel
                Root.Undo.Add(o, GraphicsEditorChangeType.Remove)
                m_Composition.RemoveObject(o)
            Next
            Root.Undo.Commit(False)
            Return True
        End Function
#End Region

#Region "Clipboard"
        Public Sub Copy()
            Dim sel = SelectedObjects
            If sel.Length = 0 Then Exit Sub
            Dim doc As New XmlDocument
            Dim el As XmlElement = doc.CreateElement("Clipboard")
            For Each o In sel
                el.AppendChild(o.ToXML(doc, GraphicsXMLFlags.Children))
            Next
            s_Clipboard = el.OuterXml
        End Sub

        Public Sub Cut()
            Copy()
            DeleteSelection()
        End Sub

        ''' <summary>Adds the copied objects on top and selects them (then reports the change); copied layers go to the root composition.</summary>
        Public Sub Paste()
            If String.IsNullOrEmpty(s_Clipboard) Then Exit Sub
            Dim doc As New XmlDocument
            doc.LoadXml(s_Clipboard)
            Dim objs As New List(Of GraphicsObject)
            For Each n As XmlNode In doc.DocumentElement.ChildNodes
                If TypeOf n Is XmlElement Then objs.Add(DirectCast(GraphicsXMLSerializer.Create(DirectCast(n, XmlElement)), GraphicsObject))
            Next
            If objs.Count = 0 Then Exit Sub
            Dim target As GraphicsCompositionRenderBase = m_Composition
            If TypeOf objs(0) Is LayerObject Then target = Root
            Root.Undo.Begin("粘贴")
            For Each o In objs
                o.Name = ""
                target.Add(o)
                Root.Undo.Add(o, GraphicsEditorChangeType.Add)
            Next
            Root.Undo.Commit(False)
            target.Editor.UnselectAll(Nothing)
            For Each o In objs
                target.Editor.SelectObject(o)
            Next
            If UI IsNot Nothing Then UI.RaiseObjectsChanged()
        End Sub
#End Region

        ''' <summary>Adds an image object (sized to its picture), selects it and reports the change.</summary>
        Public Sub AddImageObject(ByVal io As ImageObject)
            Dim img As Image = io.Bitmap.GetImage()
            If img IsNot Nothing Then io.Dimensions = New GraphicsVector(img.Width, img.Height, 0)
            Dim u = Root.Undo
            u.Begin("图片")
            m_Composition.Add(io)
            u.Add(io, GraphicsEditorChangeType.Add)
            u.Commit(False)
            UnselectAll(Nothing)
            SelectObject(io)
            If UI IsNot Nothing Then UI.RaiseObjectsChanged()
        End Sub

        Public Sub ClearPendingObject()
            CreateObject = ""
            m_Creating = Nothing
        End Sub
    End Class

End Namespace
