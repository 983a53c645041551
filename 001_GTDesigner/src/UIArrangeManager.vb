' Connects the ribbon's arrange controls and the canvas context menu to the selected graphics
' objects: alignment, docking, stacking-order changes and grouping into a new layer. The
' constructor stores the ribbon buttons and tags the align and dock buttons with their enum
' values. SetupContextMenu later mirrors those menus into context items that carry the same tags,
' so the ribbon and the context menu both reach DoAlign or DoDock with the same value. Each edit
' records undo state before it changes any objects. UpdateUI enables or disables the ribbon groups
' and context items together, depending on whether GetFirstObject returns an object.
Imports C1.Win.C1Ribbon
Imports GraphicsEngine

Public Class UIArrangeManager
    Inherits UIManagerBase

    Private WithEvents m_Left As RibbonButton
    Private WithEvents m_Center As RibbonButton
    Private WithEvents m_Right As RibbonButton
    Private WithEvents m_Top As RibbonButton
    Private WithEvents m_Middle As RibbonButton
    Private WithEvents m_Bottom As RibbonButton
    Private WithEvents m_BringForward As RibbonSplitButton
    Private WithEvents m_SendBackward As RibbonSplitButton
    Private WithEvents m_BringToFront As RibbonButton
    Private WithEvents m_SendToBack As RibbonButton

    Private WithEvents m_BringForwardMenu As RibbonButton
    Private WithEvents m_SendBackwardMenu As RibbonButton

    Private WithEvents m_BringForwardCMenu As ToolStripMenuItem
    Private WithEvents m_SendBackwardCMenu As ToolStripMenuItem
    Private WithEvents m_BringToFrontCMenu As ToolStripItem
    Private WithEvents m_SendToBackCMenu As ToolStripItem
    Private WithEvents m_BringForwardCMenu2 As ToolStripItem
    Private WithEvents m_SendBackwardCMenu2 As ToolStripItem
    Private WithEvents m_RenderTarget As UIRenderTarget

    Private WithEvents m_DockTop As RibbonButton
    Private WithEvents m_DockFill As RibbonButton
    Private WithEvents m_DockLeft As RibbonButton
    Private WithEvents m_DockRight As RibbonButton
    Private WithEvents m_DockBottom As RibbonButton

    Private WithEvents m_Group As RibbonButton
    Private WithEvents m_GroupMenu As ToolStripItem

    Private m_AlignMenu As RibbonMenu
    Private m_DockMenu As RibbonMenu

    Private m_ObjectsManager As UIObjectsManager

    ''' <summary>
    ''' Starts as an empty array so UpdateEnabled can run before SetupContextMenu without touching
    ''' anything. Afterwards it holds every context item that UpdateEnabled toggles.
    ''' </summary>
    Private m_Menus As ToolStripItem() = New ToolStripItem() {}

    Private WithEvents m_AlignCMenu As ToolStripMenuItem
    Private WithEvents m_DockCMenu As ToolStripMenuItem

    ''' <summary>
    ''' Reads the text of m_AlignMenu, m_DockMenu and m_Group, so it must run after the constructor
    ''' has stored them.
    ''' </summary>
    Public Overrides Sub SetupContextMenu(ByVal ctx As System.Windows.Forms.ContextMenuStrip)
        ctx.Items.Add("-")
        m_BringForwardCMenu = ctx.Items.Add("上移一层")
        ' The parent item's dropdown repeats the parent's own action as its first entry, and both
        ' items are wired to the same handler.
        m_BringForwardCMenu2 = m_BringForwardCMenu.DropDownItems.Add("上移一层")
        m_BringToFrontCMenu = m_BringForwardCMenu.DropDownItems.Add("置于顶层")
        m_SendBackwardCMenu = ctx.Items.Add("下移一层")
        m_SendBackwardCMenu2 = m_SendBackwardCMenu.DropDownItems.Add("下移一层")
        m_SendToBackCMenu = m_SendBackwardCMenu.DropDownItems.Add("置于底层")
        ctx.Items.Add("-")
        m_AlignCMenu = ctx.Items.Add(m_AlignMenu.Text)
        m_DockCMenu = ctx.Items.Add(m_DockMenu.Text)
        ' Only RibbonButton entries are mirrored. Copying Tag lets the dropdown click handler pass
        ' the same value that the ribbon button carries.
        For Each item As RibbonItem In m_AlignMenu.Items
            If TypeOf item Is RibbonButton Then
                Dim btn As RibbonButton = item
                Dim mnu As ToolStripMenuItem = m_AlignCMenu.DropDownItems.Add(btn.Text)
                mnu.Image = btn.SmallImage
                mnu.Tag = btn.Tag
            End If
        Next
        For Each item As RibbonItem In m_DockMenu.Items
            If TypeOf item Is RibbonButton Then
                Dim btn As RibbonButton = item
                Dim mnu As ToolStripMenuItem = m_DockCMenu.DropDownItems.Add(btn.Text)
                mnu.Image = btn.SmallImage
                mnu.Tag = btn.Tag
            End If
        Next
        ctx.Items.Add("-")
        m_GroupMenu = ctx.Items.Add(m_Group.Text)
        ' Replaces the empty placeholder, so UpdateEnabled now toggles these nine context items
        ' along with the ribbon groups.
        m_Menus = New ToolStripItem() {m_BringForwardCMenu, m_BringForwardCMenu2, m_BringToFrontCMenu, m_SendBackwardCMenu, m_SendBackwardCMenu2, m_SendToBackCMenu, m_AlignCMenu, m_DockCMenu, m_GroupMenu}
    End Sub

    Public Sub SetObjectManager(ByVal o As UIObjectsManager)
        m_ObjectsManager = o
    End Sub

    Public Sub New(ByVal rt As UIRenderTarget, ByVal fwd As RibbonSplitButton, ByVal bckwd As RibbonSplitButton, ByVal lft As RibbonButton, ByVal cntr As RibbonButton, ByVal rght As RibbonButton, ByVal top As RibbonButton, ByVal middle As RibbonButton, ByVal bottom As RibbonButton, ByVal dockTop As RibbonButton, ByVal dockFill As RibbonButton, ByVal dockLeft As RibbonButton, ByVal dockRight As RibbonButton, ByVal dockBottom As RibbonButton, ByVal groups As RibbonGroup(), ByVal cmdGroup As RibbonButton, ByVal algnMenu As RibbonMenu, ByVal dckMenu As RibbonMenu)
        m_AlignMenu = algnMenu
        m_DockMenu = dckMenu
        m_Groups = groups
        m_RenderTarget = rt
        m_BringForward = fwd
        m_SendBackward = bckwd
        m_Left = lft
        m_Center = cntr
        m_Right = rght
        m_Top = top
        m_Middle = middle
        m_Bottom = bottom
        ' Storing the enum value in Tag lets one shared click handler tell the buttons apart.
        m_Left.Tag = GraphicsEngine.GraphicsAlign.Left
        m_Center.Tag = GraphicsEngine.GraphicsAlign.Center
        m_Right.Tag = GraphicsEngine.GraphicsAlign.Right
        m_Top.Tag = GraphicsEngine.GraphicsAlign.Top
        m_Middle.Tag = GraphicsEngine.GraphicsAlign.Middle
        m_Bottom.Tag = GraphicsEngine.GraphicsAlign.Bottom
        m_DockTop = dockTop
        m_DockFill = dockFill
        m_DockLeft = dockLeft
        m_DockRight = dockRight
        m_DockBottom = dockBottom
        m_DockTop.Tag = GraphicsEngine.GraphicsDock.Top
        m_DockFill.Tag = GraphicsEngine.GraphicsDock.Fill
        m_DockLeft.Tag = GraphicsEngine.GraphicsDock.Left
        m_DockRight.Tag = GraphicsEngine.GraphicsDock.Right
        m_DockBottom.Tag = GraphicsEngine.GraphicsDock.Bottom
        m_Group = cmdGroup
        ' The first entry in each split button's dropdown repeats the button's own action and
        ' shares its handler. The second entry moves objects to the extreme front or back.
        m_BringForwardMenu = m_BringForward.Items.Add("上移一层")
        m_SendBackwardMenu = m_SendBackward.Items.Add("下移一层")
        m_BringToFront = m_BringForward.Items.Add("置于顶层")
        m_SendToBack = m_SendBackward.Items.Add("置于底层")
    End Sub

    Protected Overrides Sub UpdateUI()
        BeginUpdate()
        ' Arrange commands are usable only while an object is selected.
        If GetFirstObject() IsNot Nothing Then
            UpdateEnabled(True)
        Else
            UpdateEnabled(False)
        End If
        ' EndUpdate closes the BeginUpdate bracket before the base class refreshes.
        EndUpdate()
        MyBase.UpdateUI()
    End Sub

    Protected Sub UpdateEnabled(ByVal enabled As Boolean)
        SetGroups(enabled)
        For Each m In m_Menus
            m.Enabled = enabled
        Next
    End Sub

    ''' <summary>
    ''' CInt unboxes the GraphicsAlign tag to Integer, which is then converted back to GraphicsAlign
    ''' when it is passed to DoAlign.
    ''' </summary>
    Private Sub m_Left_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_Center.Click, m_Bottom.Click, m_Middle.Click, m_Right.Click, m_Left.Click, m_Top.Click
        Dim btn As RibbonButton = sender
        DoAlign(CInt(btn.Tag))
    End Sub

    Private Sub m_BringForward_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_BringForwardMenu.Click, m_BringForward.Click, m_BringForwardCMenu.Click, m_BringForwardCMenu2.Click
        Dim uedit As GraphicsEditorUndo = GetEditorUndo()
        uedit.Begin("BringForward")
        ' Each object is added to the undo batch before it moves, so its previous stacking order
        ' is captured. The whole selection becomes one undo step.
        For Each o In m_Objects
            uedit.Add(o, GraphicsEditorChangeType.Order)
            o.MoveForward()
        Next
        uedit.Commit(False)
    End Sub

    Private Sub m_SendBackward_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_SendBackwardMenu.Click, m_SendBackward.Click, m_SendBackwardCMenu.Click, m_SendBackwardCMenu2.Click
        Dim uedit As GraphicsEditorUndo = GetEditorUndo()
        uedit.Begin("SendBackward")
        For Each o In m_Objects
            uedit.Add(o, GraphicsEditorChangeType.Order)
            o.MoveBack()
        Next
        uedit.Commit(False)
    End Sub

    Private Sub m_SendToBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_SendToBack.Click, m_SendToBackCMenu.Click
        Dim uedit As GraphicsEditorUndo = GetEditorUndo()
        uedit.Begin("SendToBack")
        For Each o In m_Objects
            uedit.Add(o, GraphicsEditorChangeType.Order)
            o.MoveToBack()
        Next
        uedit.Commit(False)
    End Sub

    Private Sub m_BringToFront_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_BringToFront.Click, m_BringToFrontCMenu.Click
        Dim uedit As GraphicsEditorUndo = GetEditorUndo()
        uedit.Begin("BringToFront")
        For Each o In m_Objects
            uedit.Add(o, GraphicsEditorChangeType.Order)
            o.MoveToFront()
        Next
        uedit.Commit(False)
    End Sub

    Private Sub DoDock(ByVal t As GraphicsDock)
        ' Location and Dimensions are both recorded before docking because docking is undone by
        ' restoring position and size.
        AddUndo("Dock " + t.ToString, New String() {"Location", "Dimensions"}, False)
        For Each o In m_Objects
            o.Dock(t)
        Next
        ' Notifies the objects manager so views of the selection pick up the new geometry.
        m_ObjectsManager.DoSelectedObjectsChanged()
    End Sub

    Private Sub DoAlign(ByVal a As GraphicsAlign)

        ' A single locked object aborts the whole alignment before any undo entry is recorded, so
        ' the selection is never partly aligned.
        For Each o As GraphicsObject In m_Objects
            If o.Locked = True Then Exit Sub
        Next

        AddUndo("Align " + a.ToString, "Location", False)
        ' The first object's composition is the alignment reference, so the selection must not be
        ' empty.
        Dim lc As GraphicsCompositionRenderBase = m_Objects(0).OwnerComposition
        Dim bounds As GraphicsRectangleF = GraphicsEngine.GraphicsObject.GetExtent(m_Objects, True)
        Dim b As GraphicsRectangleF = lc.Align(a, bounds)
        ' Every object moves by the same offset, which keeps the selection's internal layout. For
        ' example, if bounds.X is 40 and the aligned rectangle's X is 0, each object's X drops by
        ' 40.
        For Each o In m_Objects
            o.X += (b.X - bounds.X)
            o.Y += (b.Y - bounds.Y)
        Next
        m_ObjectsManager.DoSelectedObjectsChanged()

    End Sub

    Private Sub m_AlignCMenu_DropDownItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles m_AlignCMenu.DropDownItemClicked
        Dim item As ToolStripItem = e.ClickedItem
        DoAlign(CInt(item.Tag))
    End Sub

    Private Sub m_DockRight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_DockTop.Click, m_DockBottom.Click, m_DockFill.Click, m_DockLeft.Click, m_DockRight.Click
        Dim btn As RibbonButton = sender
        ' Tag is typed as Object and is converted implicitly to GraphicsDock.
        DoDock(btn.Tag)
    End Sub

    Private Sub m_DockCMenu_DropDownItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles m_DockCMenu.DropDownItemClicked
        Dim item As ToolStripItem = e.ClickedItem
        DoDock(item.Tag)
    End Sub

    Private Sub m_Group_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_Group.Click, m_GroupMenu.Click
        ' Sorting first fixes the order in which the objects are moved into the new layer.
        SortObjects()
        Dim objects As GraphicsObject() = GetAllObjects()
        If objects Is Nothing Then Exit Sub
        ' Paired with EndObjectsUpdating in the Finally block, so the Exit Sub paths inside Try
        ' still end the update.
        m_ObjectsManager.UI.BeginObjectsUpdating()
        Try
            ' Grouping is skipped when the first object is already a layer.
            If TypeOf objects(0) Is LayerObject Then Exit Sub

            ' The new layer is created in the root composition, not inside the layer that
            ' currently owns the objects.
            Dim clayer As LayerObject = objects(0).OwnerComposition.GetOwner
            Dim c As GraphicsComposition = objects(0).OwnerComposition.GetRootComposition

            Dim uedit As GraphicsEditorUndo = GetEditorUndo()
            uedit.Begin("CreateGroup")

            Dim layer As LayerObject = c.AddLayer()
            uedit.Add(layer, GraphicsEditorChangeType.Add)
            Dim index As Integer = 0

            ' All originals are recorded as deletions, last to first, before any move takes place.
            ' The objects returned by MoveTo are then recorded as additions.
            For i As Integer = objects.Length - 1 To 0 Step -1
                Dim o As GraphicsObject = objects(i)
                uedit.Add(o, GraphicsEditorChangeType.Delete)
            Next

            For Each o In objects
                Dim oc As GraphicsCompositionRenderBase = o.OwnerComposition
                ' Index increases with each move, so the objects keep their sorted order inside
                ' the new layer's composition.
                Dim n As GraphicsObject = oc.MoveTo(o, layer.Composition, index)
                uedit.Add(n, GraphicsEditorChangeType.Add)
                index += 1
            Next

            ' After cropping, the layer is shifted by the former owning layer's position, because
            ' the new layer sits in the root composition rather than inside that layer.
            layer.CropLayer()
            layer.X += clayer.X
            layer.Y += clayer.Y
            uedit.Commit(False)
            ' Unlocked after the commit so the new group can be edited.
            layer.Locked = False
            c.Editor.UnselectAll(Nothing)
            ' Selects the new group in place of the objects that were grouped.
            c.Editor.SelectObject(layer)
        Finally
            m_ObjectsManager.UI.EndObjectsUpdating()
        End Try
        ' Runs after the Finally block, so selected-object state refreshes only once updating has
        ' ended and grouping finished without an early exit.
        m_ObjectsManager.UpdateSelectedObjects()
    End Sub

End Class
