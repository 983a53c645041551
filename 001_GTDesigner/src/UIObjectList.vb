''' <summary>
''' Shows a composition's layers, and each layer's child objects, as one list of 30-pixel rows, each
''' with a visibility eye, a lock icon and a name, and turns mouse actions into events for the host.
''' UpdateItems rebuilds the rows from m_Composition through BuildObjects and lays out their
''' rectangles, while Clear does the same but carries the current selection over by matching
''' elements by reference. Mouse down never sets a row's Selected flag itself: it raises ObjectClick
''' with the objects involved, and selection changes only through UnselectAll, SelectLayers,
''' SelectObject and Clear. Dragging collects the selected rows when the mouse first moves, starts a
''' drag whose data is the string "Object", and on drop raises ObjectDragged with the sources sorted
''' by ZIndex and the row under the cursor as target. Double-clicking a name opens a TextBox over
''' it, and EndEdit reports any new name through ObjectNameChanged.
''' </summary>
Public Class UIObjectList
    Inherits UIDBControl
    ''' <summary>
    ''' Source of the rows; assigning it through Composition rebuilds the list, but changes inside
    ''' the composition show only after Clear or UpdateItems.
    ''' </summary>
    Private m_Composition As GraphicsEngine.GraphicsComposition
    ''' <summary>
    ''' Rows in display order, top to bottom, each layer row directly followed by its children; hit
    ''' testing and the shift-range scan both rely on this order.
    ''' </summary>
    Private m_Items As New List(Of ObjectItem)

    Public Event VisibilityChanged(ByVal sender As Object, ByVal e As UIObjectEventArgs)
    Public Event ObjectClick(ByVal sender As Object, ByVal e As UIObjectEventArgs)
    Public Event ObjectClickUp(ByVal sender As Object, ByVal e As UIObjectEventArgs)
    Public Event ObjectDragged(ByVal sender As Object, ByVal e As UIObjectEventArgs)
    Public Event ObjectNameChanged(ByVal sender As Object, ByVal e As UIObjectEventArgs)
    Public Event MenuClick(ByVal sender As Object, ByVal e As MouseEventArgs)

    ''' <summary>
    ''' Created on the first double click and then reused; WithEvents lets LostFocus and Enter end
    ''' the edit.
    ''' </summary>
    Private WithEvents m_Text As TextBox
    Public Sub New()
        Me.AllowDrop = True

        ' Lets the control take focus, which OnMouseDown requests.
        SetStyle(ControlStyles.Selectable, True)
    End Sub


    ''' <summary>
    ''' Only reports the new name; the element's Name is not changed here, so handlers must apply
    ''' it.
    ''' </summary>
    Protected Sub OnObjectNameChanged(ByVal o As GraphicsEngine.GraphicsObject, ByVal newName As String)
        Dim args As New UIObjectEventArgs(o)
        args.NewName = newName
        RaiseEvent ObjectNameChanged(Me, args)
    End Sub
    Protected Sub OnVisibilityChanged(ByVal o As GraphicsEngine.GraphicsObject)
        RaiseEvent VisibilityChanged(Me, New UIObjectEventArgs(o))
    End Sub

    ''' <summary>
    ''' Takes an array because a click on a child can report its owner layer and a shift range as
    ''' well.
    ''' </summary>
    Protected Sub OnObjectClick(ByVal o() As GraphicsEngine.GraphicsObject)
        RaiseEvent ObjectClick(Me, New UIObjectEventArgs(o))
    End Sub
    Protected Sub OnObjectClickUp(ByVal o As GraphicsEngine.GraphicsObject)
        RaiseEvent ObjectClickUp(Me, New UIObjectEventArgs(o))
    End Sub
    ''' <summary>
    ''' Editor and drag rows are dropped because they point at rows about to be replaced, and the
    ''' selection is read before UpdateItems since rebuilding makes new rows with Selected False.
    ''' Elements no longer in the composition lose their selection.
    ''' </summary>
    Public Overloads Sub Clear()
        If m_Text IsNot Nothing Then m_Text.Visible = False
        m_DraggedItems.Clear()
        Dim selectedObjects() As GraphicsEngine.GraphicsObject = Me.SelectedObjects
        Dim selectedLayers() As GraphicsEngine.GraphicsObject = Me.SelectedLayers

        UpdateItems()

        For Each item As ObjectItem In m_Items
            For Each o As GraphicsEngine.GraphicsObject In selectedObjects
                If Object.ReferenceEquals(o, item.Element) Then
                    item.Selected = True
                    Exit For
                End If
            Next
            For Each o As GraphicsEngine.GraphicsObject In selectedLayers
                If Object.ReferenceEquals(o, item.Element) Then
                    item.Selected = True
                    Exit For
                End If
            Next
        Next
    End Sub
    Public Sub UnselectAll()
        For Each item As ObjectItem In m_Items
            item.Selected = False
        Next
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Only layer rows are touched: each becomes selected exactly when its element is in o, and
    ''' child selection is left as it is.
    ''' </summary>
    Public Sub SelectLayers(ByVal o() As GraphicsEngine.GraphicsObject)
        For Each item As ObjectItem In m_Items
            If item.Level = 0 Then
                item.Selected = False
                For Each g As GraphicsEngine.GraphicsObject In o
                    If Object.ReferenceEquals(g, item.Element) Then
                        item.Selected = True
                    End If
                Next
            End If
        Next
        Me.Invalidate()
    End Sub
    ''' <summary>
    ''' Adds to the selection without clearing other rows.
    ''' </summary>
    Public Sub SelectObject(ByVal o As GraphicsEngine.GraphicsObject)
        For Each item As ObjectItem In m_Items
            If Object.ReferenceEquals(item.Element, o) Then
                item.Selected = True
            End If
        Next
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Returns the first selected layer in display order, i.e. the one nearest the end of the
    ''' composition's Objects array.
    ''' </summary>
    Public Function GetFirstSelectedLayer() As GraphicsEngine.LayerObject
        For Each item As ObjectItem In m_Items
            If item.Level = 0 AndAlso item.Selected Then
                Return CType(item.Element, GraphicsEngine.LayerObject)
            End If
        Next
        Return Nothing
    End Function

    Private Function ContainsObject(ByVal o As GraphicsEngine.GraphicsObject) As Boolean
        For Each item As ObjectItem In m_Items
            If Object.ReferenceEquals(item.Element, o) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Rows stack at y = 30 * index. Example for a child row (Level 1) at index 2: row y 60, eye at
    ''' x 17, y 67; lock at x 37 (eye Right 33 plus 4); label at x 58 (lock Right 53 plus 5) with
    ''' width Width - 58.
    ''' </summary>
    Public Sub UpdateItems()
        Dim items() As ObjectItem = BuildObjects()

        ' New rows replace the old ones with Selected False, so callers that need to keep the
        ' selection must restore it, as Clear does.
        m_Items.Clear()

        Dim cury As Integer = 0
        Dim rect As Rectangle
        For Each item As ObjectItem In items
            rect = New Rectangle
            rect.X = 0
            rect.Y = cury
            rect.Height = 30
            ' Widths are fixed here, so resizing the control does not widen rows until UpdateItems
            ' runs again.
            rect.Width = Me.Width

            item.Rectangle = rect

            Dim eyerect As Rectangle = New Rectangle
            eyerect.X = rect.X + (item.Level * 10) + 7
            eyerect.Y = rect.Y + 7
            eyerect.Width = 16
            eyerect.Height = 16
            item.EyeRectangle = eyerect

            Dim lockrect As Rectangle = New Rectangle
            lockrect.X = eyerect.Right + 4
            lockrect.Y = eyerect.Y
            lockrect.Width = 16
            lockrect.Height = 16
            item.LockRectangle = lockrect

            Dim labelrect As Rectangle = New Rectangle
            labelrect.X = lockrect.Right + 5
            labelrect.Y = cury
            labelrect.Width = rect.Width - lockrect.Right - 5
            labelrect.Height = rect.Height
            item.LabelRectangle = labelrect

            cury += 30
        Next

        m_Items.AddRange(items)

        ' Height follows the row count; an empty list (cury 0) leaves the height unchanged.
        If cury > 0 AndAlso Me.Height <> cury Then
            Me.Height = cury
        End If

        Me.Invalidate()
    End Sub
    ''' <summary>
    ''' Only top-level LayerObject entries produce rows, and other top-level objects are skipped.
    ''' Each layer's direct children get Level 1 rows whose Owner is the layer row; children are not
    ''' expanded further.
    ''' </summary>
    Private Function BuildObjects() As ObjectItem()
        Dim objs As New List(Of ObjectItem)

        If m_Composition IsNot Nothing Then
            Dim gos() As GraphicsEngine.GraphicsObject = m_Composition.Objects
            If gos IsNot Nothing Then
                ' Walks backwards, so the last object becomes the first row. Example: Objects {L1,
                ' L2} gives L2, L2's children last to first, then L1 and its children.
                For n As Integer = gos.Length - 1 To 0 Step -1
                    Dim go As GraphicsEngine.GraphicsObject = gos(n)
                    If TypeOf go Is GraphicsEngine.LayerObject Then
                        Dim lo As GraphicsEngine.LayerObject = go

                        Dim item As New ObjectItem
                        item.Level = 0
                        item.Element = lo
                        objs.Add(item)

                        Dim childObjects() As GraphicsEngine.GraphicsObject = lo.Composition.Objects
                        If childObjects IsNot Nothing Then
                            For i As Integer = childObjects.Length - 1 To 0 Step -1
                                Dim childItem As New ObjectItem
                                childItem.Level = 1
                                childItem.Element = childObjects(i)
                                childItem.Owner = item
                                objs.Add(childItem)
                            Next
                        End If
                    End If
                Next
            End If
        End If

        Return objs.ToArray
    End Function

    Public Property Composition() As GraphicsEngine.GraphicsComposition
        Get
            Return m_Composition
        End Get
        Set(ByVal value As GraphicsEngine.GraphicsComposition)
            ' Re-assigning the same composition does nothing, so it cannot be used to refresh.
            If Not (Object.ReferenceEquals(value, m_Composition)) Then
                m_Composition = value

                Clear()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns the elements of the selected rows at the given level, in row order.
    ''' </summary>
    Private Function GetSelectedObjects(ByVal level As Integer) As GraphicsEngine.GraphicsObject()
        Dim res As New List(Of GraphicsEngine.GraphicsObject)
        For Each item As ObjectItem In m_Items
            If (item.Selected And item.Level = level) Then
                res.Add(item.Element)
            End If
        Next
        Return res.ToArray
    End Function
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property SelectedLayers() As GraphicsEngine.GraphicsObject()
        Get
            Return GetSelectedObjects(0)
        End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property SelectedObjects() As GraphicsEngine.GraphicsObject()
        Get
            Return GetSelectedObjects(1)
        End Get
    End Property

    ''' <summary>
    ''' Fills the whole client area black, then for each row draws the selection fill (green for
    ''' layers, blue for children), the eye and lock icons, and the name.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim rect As Rectangle = Me.ClientRectangle

        e.Graphics.FillRectangle(Brushes.Black, rect)

        If m_Composition IsNot Nothing Then
            For Each item As ObjectItem In m_Items
                Dim itemRect As Rectangle = item.Rectangle
                If (item.Level = 0 And item.Selected) Then
                    e.Graphics.FillRectangle(Brushes.DarkGreen, itemRect)
                ElseIf (item.Level = 1 And item.Selected) Then
                    e.Graphics.FillRectangle(Brushes.DarkBlue, itemRect)
                End If
                rect = item.EyeRectangle
                If item.Element.GetProperty("Visible").StaticValue = True Then
                    e.Graphics.DrawImage(My.Resources.eye16, rect)
                Else
                    e.Graphics.DrawImage(My.Resources.eye16off, rect)
                End If
                rect = item.LockRectangle
                If item.Element.Locked Then
                    e.Graphics.DrawImage(My.Resources.securitylock, rect)
                Else
                    e.Graphics.DrawImage(My.Resources.securityunlock, rect)
                End If

                ' Moves the text start past the lock icon; the rectangle's width is not reduced.
                itemRect.X = rect.Right + 5

                Using sf As New StringFormat
                    sf.Alignment = StringAlignment.Near
                    sf.LineAlignment = StringAlignment.Center
                    e.Graphics.DrawString(item.Element.Name, Me.Font, Brushes.White, itemRect, sf)
                End Using
            Next
        End If

    End Sub

    ''' <summary>
    ''' Steps run in this order: take focus, commit any open name edit, forget the previous click,
    ''' then hit-test. Eye and lock clicks toggle and return without raising ObjectClick or setting
    ''' m_ClickedItem, so the matching mouse up raises no ObjectClickUp.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        If Me.CanFocus Then
            Me.Focus()
        End If

        EndEdit()
        SetClickedItem(Nothing)
        ' A drag ended without a drop leaves its rows until here, as the drop itself can still
        ' arrive after DoDragDrop returns; the next drag gathers its rows again.
        m_DraggedItems.Clear()

        Dim item As ObjectItem = HitTest(e.Location)
        If item IsNot Nothing Then
            Dim rect As Rectangle = item.EyeRectangle
            If rect.Contains(e.Location) Then
                item.Element.Visible = Not item.Element.Visible
                OnVisibilityChanged(item.Element)
                Me.Invalidate()
                Return
            End If

            rect = item.LockRectangle
            If rect.Contains(e.Location) Then
                item.Element.Locked = Not item.Element.Locked
                Me.Invalidate()
                Return
            End If

            ' A layer click reports only that layer.
            If item.Level = 0 Then
                OnObjectClick(New GraphicsEngine.GraphicsObject() {item.Element})
                SetClickedItem(item)
                Return
            End If

            Dim gos As New List(Of GraphicsEngine.GraphicsObject)


            ' A child row always has Owner set by BuildObjects. An unselected owner layer is
            ' listed first, so handlers receive owner, then shift range, then the clicked object.
            If Not item.Owner.Selected Then
                gos.Add(item.Owner.Element)
            End If

            ' Shift extends the click to siblings between an already selected sibling and the
            ' clicked row.
            If UIHelper.IsShiftKey Then
                For Each rangeItem As ObjectItem In GetShiftSelectedItems(item)
                    gos.Add(rangeItem.Element)
                Next
            End If

            gos.Add(item.Element)


            OnObjectClick(gos.ToArray)

            SetClickedItem(item)
        End If
    End Sub
    ''' <summary>
    ''' Row hit by the last mouse down, used by OnMouseUp; m_ClickedItemDragged is set by
    ''' OnObjectDragged so a drop suppresses the click-up.
    ''' </summary>
    Private m_ClickedItem As ObjectItem
    Private m_ClickedItemDragged As Boolean
    ''' <summary>
    ''' Each new click also resets the dragged flag.
    ''' </summary>
    Private Sub SetClickedItem(ByVal o As ObjectItem)
        If o IsNot Nothing Then
            m_ClickedItem = o
        Else
            m_ClickedItem = Nothing
        End If
        m_ClickedItemDragged = False
    End Sub
    ''' <summary>
    ''' Position of the row in m_Items, or -1 if it is not there.
    ''' </summary>
    Private Function GetItemIndex(ByVal o As ObjectItem)
        For n As Integer = 0 To m_Items.Count - 1
            If Object.ReferenceEquals(m_Items(n), o) Then Return n
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Among rows with the same Owner, scans down from the top to the clicked row; the first
    ''' selected sibling becomes the anchor and the siblings after it are collected, anchor and
    ''' clicked row excluded. If no selected sibling lies above, it scans up from the bottom
    ''' instead. Example: siblings C1 to C5 with C2 selected, shift-click C5 returns C3, C4; with C4
    ''' selected, shift-click C1 returns C3, C2.
    ''' </summary>
    Private Function GetShiftSelectedItems(ByVal finalObject As ObjectItem) As ObjectItem()
        Dim res As New List(Of ObjectItem)

        Dim isSelect As Boolean = False

        For n As Integer = 0 To m_Items.Count - 1
            If Object.ReferenceEquals(m_Items(n), finalObject) Then Exit For
            If Object.ReferenceEquals(m_Items(n).Owner, finalObject.Owner) Then
                If Not isSelect Then
                    If m_Items(n).Selected Then
                        isSelect = True
                    End If
                Else
                    res.Add(m_Items(n))
                End If
            End If
        Next

        If Not isSelect Then
            For n As Integer = m_Items.Count - 1 To 0 Step -1
                If Object.ReferenceEquals(m_Items(n), finalObject) Then Exit For
                If Object.ReferenceEquals(m_Items(n).Owner, finalObject.Owner) Then
                    If Not isSelect Then
                        If m_Items(n).Selected Then
                            isSelect = True
                        End If
                    Else
                        res.Add(m_Items(n))
                    End If
                End If
            Next
        End If

        Return res.ToArray
    End Function

    ''' <summary>
    ''' The right button always raises MenuClick. Otherwise ObjectClickUp fires only for a plain
    ''' click on a row: not on the eye or lock, no drop in between, and neither Shift nor Ctrl held.
    ''' </summary>
    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseUp(e)

        If e.Button = Windows.Forms.MouseButtons.Right Then
            RaiseEvent MenuClick(Me, e)
        ElseIf m_ClickedItem IsNot Nothing AndAlso Not m_ClickedItemDragged AndAlso Not UIHelper.IsShiftKey And Not UIHelper.IsCtrlKey Then
            OnObjectClickUp(m_ClickedItem.Element)
        End If
    End Sub

    ''' <summary>
    ''' Returns the row whose full rectangle contains p; with no composition it returns Nothing even
    ''' if rows remain.
    ''' </summary>
    Private Function HitTest(ByVal p As Point) As ObjectItem
        If m_Composition IsNot Nothing Then
            Dim rect As Rectangle
            For Each item As ObjectItem In m_Items
                rect = item.Rectangle
                If rect.Contains(p) Then
                    Return item
                End If
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Level 0 is a layer row and Level 1 a child row; Owner is Nothing for layers. The rectangles
    ''' are in client coordinates and are set by UpdateItems.
    ''' </summary>
    Private Class ObjectItem
        Public Level As Integer
        Public Element As GraphicsEngine.GraphicsObject
        Public Owner As ObjectItem
        Public Rectangle As Rectangle
        Public EyeRectangle As Rectangle
        Public LockRectangle As Rectangle
        Public LabelRectangle As Rectangle
        Public Selected As Boolean
    End Class

    ''' <summary>
    ''' Filled on the first left-button move; while it holds rows, further moves do not start
    ''' another drag.
    ''' </summary>
    Private m_DraggedItems As New List(Of ObjectItem)
    ''' <summary>
    ''' Selected child rows are dragged if there are any; otherwise the selected layers are. The
    ''' rows come from the Selected flags, not from the row under the cursor.
    ''' </summary>
    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Left Then
            If m_DraggedItems.Count = 0 Then
                For Each item As ObjectItem In m_Items
                    If item.Level = 1 And item.Selected Then
                        m_DraggedItems.Add(item)
                    End If
                Next

                If m_DraggedItems.Count = 0 Then
                    For Each item As ObjectItem In m_Items
                        If item.Level = 0 And item.Selected Then
                            m_DraggedItems.Add(item)
                        End If
                    Next
                End If

                ' The plain string "Object" is what IsObjectDrag recognises on drag over and drop.
                DoDragDrop("Object", DragDropEffects.Move)
            End If
        End If
    End Sub

    Protected Overrides Sub OnDragOver(ByVal drgevent As System.Windows.Forms.DragEventArgs)
        If IsObjectDrag(drgevent) Then
            drgevent.Effect = Windows.Forms.DragDropEffects.Move
        End If
    End Sub
    ''' <summary>
    ''' True only when the data holds a string equal to "Object"; null data gives False.
    ''' </summary>
    Private Function IsObjectDrag(ByVal e As DragEventArgs) As Boolean
        Dim obj As IDataObject = e.Data
        If obj IsNot Nothing Then
            Dim data As String = obj.GetData(GetType(String))
            If data IsNot Nothing AndAlso data = "Object" Then
                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Setting the flag here stops the pending mouse up from also raising ObjectClickUp.
    ''' </summary>
    Protected Sub OnObjectDragged(ByVal src() As GraphicsEngine.GraphicsObject, ByVal dst As GraphicsEngine.GraphicsObject)
        Dim args As New UIObjectEventArgs(src)
        args.DestObject = dst
        m_ClickedItemDragged = True
        RaiseEvent ObjectDragged(Me, args)
    End Sub
    ''' <summary>
    ''' The drop point arrives in screen coordinates and is converted before hit testing. A drop
    ''' outside the rows or onto one of the dragged rows raises nothing, and Finally empties the
    ''' drag list on every path, including that Return.
    ''' </summary>
    Protected Overrides Sub OnDragDrop(ByVal drgevent As System.Windows.Forms.DragEventArgs)
        If IsObjectDrag(drgevent) AndAlso m_DraggedItems.Count > 0 Then
            Try
                Dim p As New Point(drgevent.X, drgevent.Y)
                p = Me.PointToClient(p)

                Dim item As ObjectItem = HitTest(p)
                If item IsNot Nothing Then
                    For Each dragItem As ObjectItem In m_DraggedItems
                        If Object.ReferenceEquals(dragItem, item) Then
                            Return
                        End If
                    Next

                    Dim l As New List(Of GraphicsEngine.GraphicsObject)
                    For Each dragItem As ObjectItem In m_DraggedItems
                        l.Add(dragItem.Element)
                    Next

                    ' Sources go out in ascending ZIndex, whatever order the rows were selected
                    ' in.
                    l.Sort(New DraggedItemSorter)

                    OnObjectDragged(l.ToArray, item.Element)
                End If

            Finally
                m_DraggedItems.Clear()
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Rows are stacked without overlap, so at most one label contains the point.
    ''' </summary>
    Protected Overrides Sub OnMouseDoubleClick(ByVal e As System.Windows.Forms.MouseEventArgs)
        If m_Composition IsNot Nothing Then
            For Each item As ObjectItem In m_Items
                Dim rect As Rectangle = item.LabelRectangle
                If rect.Contains(e.Location) Then
                    If m_Text Is Nothing Then
                        m_Text = New TextBox
                        m_Text.ForeColor = Color.White
                        m_Text.BackColor = Color.Black
                        ' Typed names are limited to 15 characters.
                        m_Text.MaxLength = 15
                        Me.Controls.Add(m_Text)
                    End If

                    ' Tag holds the row so EndEdit knows which element is being renamed.
                    m_Text.Tag = item
                    m_Text.Text = item.Element.Name
                    m_Text.Location = rect.Location
                    m_Text.Size = rect.Size
                    m_Text.Visible = True
                    m_Text.Focus()
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Raises ObjectNameChanged only when the text differs from the current name, then hides the
    ''' editor either way; it runs on mouse down, when the editor loses focus, and on Enter.
    ''' </summary>
    Private Sub EndEdit()
        If m_Text IsNot Nothing AndAlso m_Text.Visible Then
            Dim item As ObjectItem = m_Text.Tag
            If item IsNot Nothing Then
                If item.Element.Name <> m_Text.Text Then OnObjectNameChanged(item.Element, m_Text.Text)
            End If
            m_Text.Visible = False
        End If
    End Sub
    Private Sub m_Text_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_Text.LostFocus
        EndEdit()
    End Sub
    Private Sub m_Text_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles m_Text.KeyDown
        If e.KeyCode = Keys.Enter Then
            EndEdit()
        End If
    End Sub
    ''' <summary>
    ''' Orders by ascending ZIndex; equal indexes compare as 0, and List.Sort is not stable, so
    ''' their relative order may change.
    ''' </summary>
    Private Class DraggedItemSorter
        Implements IComparer(Of GraphicsEngine.GraphicsObject)

        Public Function Compare(ByVal x As GraphicsEngine.GraphicsObject, ByVal y As GraphicsEngine.GraphicsObject) As Integer Implements IComparer(Of GraphicsEngine.GraphicsObject).Compare
            Dim ziX As Integer = x.ZIndex
            Dim ziY As Integer = y.ZIndex

            If ziX < ziY Then
                Return -1
            ElseIf ziX > ziY Then
                Return 1
            Else
                Return 0
            End If
        End Function
    End Class
End Class
