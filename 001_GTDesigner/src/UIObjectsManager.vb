' Connects the designer's canvas, layer/object list, ribbon buttons and context menu to a
' two-level graphics composition: a root composition whose objects are layers, each holding its
' own composition and editor. Mouse and key input on the canvas is mapped from control pixels into
' root coordinates, then into layer coordinates, and offered to layer editors before the root
' editor. After each edit, UpdateSelectedObjects copies the editors' selections back into the list
' and raises SelectedObjectsChanged. Undo, redo, cut, copy and paste all act through the first
' selected layer, so SetInstance must run before any input arrives.
Imports System.Windows.Forms
Imports System.Drawing
Imports GraphicsEngine
Imports C1.Win.C1Ribbon

Public Class UIObjectsManager
    Inherits UIManagerBase
    ''' <summary>
    ''' Mouse and key events from this canvas drive editing; MouseDown, MouseMove and
    ''' MouseDoubleClick all pass its points through ConvertPoint first.
    ''' </summary>
    Private WithEvents m_RenderTarget As UIRenderTarget
    ''' <summary>
    ''' The list shows layers and their child objects. Its selection is rebuilt from the editors in
    ''' UpdateSelectedObjects rather than kept as separate state.
    ''' </summary>
    Private WithEvents m_ObjectsList As UIObjectList
    Private WithEvents m_AddLayer As GraphicsUI.UIButton
    Private WithEvents m_RemoveLayer As GraphicsUI.UIButton
    Private WithEvents m_Ribbon As C1Ribbon
    Public Event SelectedObjectsChanged(sender As Object, e As EventArgs)
    Public Event SelectedObjectsEdited(sender As Object, e As EventArgs)
    Public Event FunctionKeyPress(sender As Object, e As KeyEventArgs)

    ''' <summary>
    ''' Shows the cursor position in the first selected layer's coordinates; only MouseMove updates
    ''' it.
    ''' </summary>
    Private m_Position As RibbonLabel
    Private WithEvents m_UI As GraphicsEngine.GraphicsUserInterface
    ''' <summary>
    ''' Small and big undo/redo buttons share one set of handlers, and UpdateUndo enables each pair
    ''' together.
    ''' </summary>
    Private WithEvents m_Undo As RibbonSplitButton
    Private WithEvents m_Redo As RibbonSplitButton

    Private WithEvents m_Cut As RibbonButton
    Private WithEvents m_Copy As RibbonButton
    Private WithEvents m_Paste As RibbonButton

    Private WithEvents m_UndoBig As RibbonSplitButton
    Private WithEvents m_RedoBig As RibbonSplitButton

    Private WithEvents m_CutBig As RibbonButton
    Private WithEvents m_CopyBig As RibbonButton
    Private WithEvents m_PasteBig As RibbonButton

    ''' <summary>
    ''' These stay Nothing until SetupContextMenu runs; once assigned, WithEvents routes their Click
    ''' to m_Cut_Click.
    ''' </summary>
    Private WithEvents m_CutMenu As ToolStripItem
    Private WithEvents m_CopyMenu As ToolStripItem
    Private WithEvents m_PasteMenu As ToolStripItem

    Public ReadOnly Property UI As GraphicsEngine.GraphicsUserInterface
        Get
            Return m_UI
        End Get
    End Property

    ''' <summary>
    ''' The list's composition is cleared before the base class disposes.
    ''' </summary>
    Protected Overrides Sub DisposeInternal()
        m_ObjectsList.Composition = Nothing
        MyBase.DisposeInternal()
    End Sub

    ''' <summary>
    ''' Every undo/redo button must be assigned before the call to UpdateUndo at the end, because
    ''' that call sets Enabled on all four of them.
    ''' </summary>
    Sub New(fac As GraphicsEngine.GraphicsFactory, rt As UIRenderTarget, ol As UIObjectList, addLayer As GraphicsUI.UIButton, removeLayer As GraphicsUI.UIButton, rb As C1Ribbon, pos As RibbonLabel,
            undo As RibbonSplitButton, redo As RibbonSplitButton,
            cut As RibbonButton, copy As RibbonButton, paste As RibbonButton,
            undoBig As RibbonSplitButton, redoBig As RibbonSplitButton,
            cutBig As RibbonButton, copyBig As RibbonButton, pasteBig As RibbonButton)

        m_UI = fac.Device.GetUserInterface
        m_Position = pos
        m_RenderTarget = rt
        m_ObjectsList = ol
        m_AddLayer = addLayer
        m_RemoveLayer = removeLayer
        m_Ribbon = rb

        m_Cut = cut
        m_Copy = copy
        m_Paste = paste

        m_Undo = undo
        m_Redo = redo

        m_CutBig = cutBig
        m_CopyBig = copyBig
        m_PasteBig = pasteBig

        m_UndoBig = undoBig
        m_RedoBig = redoBig

        UpdateUndo()

    End Sub

    Private m_ContextMenu As ContextMenuStrip

    ''' <summary>
    ''' Keeps the menu so ShowContextMenu can show it later. Assigning the returned items to the
    ''' WithEvents fields is what hooks up their clicks.
    ''' </summary>
    Public Overrides Sub SetupContextMenu(ctx As System.Windows.Forms.ContextMenuStrip)
        m_ContextMenu = ctx
        m_CutMenu = ctx.Items.Add("剪切")
        m_CopyMenu = ctx.Items.Add("复制")
        m_PasteMenu = ctx.Items.Add("粘贴")
    End Sub

    ''' <summary>
    ''' Gives the first selected layer's editor when that layer has selected objects. If the layer
    ''' has none selected, it gives the root editor so that keys act on the layer itself. It gives
    ''' Nothing when no layer is selected.
    ''' </summary>
    Private Function GetSelectedEditor() As GraphicsEditor
        Dim ed = GetLayerEditor()
        If ed IsNot Nothing AndAlso ed.SelectedCount = 0 Then
            ed = m_Composition.Editor
        End If
        Return ed
    End Function

    Private Function GetLayerEditor() As GraphicsEditor
        Dim l = GetFirstSelectedLayer()
        If l IsNot Nothing Then
            Return l.Composition.Editor
        Else
            Return Nothing
        End If
    End Function


    ''' <summary>
    ''' Handles keys for both the canvas and the list. KeyData includes modifiers, so only
    ''' unmodified arrows and Delete reach the editor. The selection is then re-synced because
    ''' Delete or a move may change it.
    ''' </summary>
    Private Sub m_RenderTarget_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles m_RenderTarget.KeyDown, m_ObjectsList.KeyDown
        Select Case e.KeyData
            Case Keys.Left, Keys.Up, Keys.Right, Keys.Down, Keys.Delete
                Dim ed = GetSelectedEditor()
                If ed IsNot Nothing Then
                    Dim c As GraphicsCommandKey = GraphicsCommandKey.None
                    Select Case e.KeyData
                        Case Keys.Up
                            c = GraphicsCommandKey.Up
                        Case Keys.Down
                            c = GraphicsCommandKey.Down
                        Case Keys.Left
                            c = GraphicsCommandKey.Left
                        Case Keys.Right
                            c = GraphicsCommandKey.Right
                        Case Keys.Delete
                            c = GraphicsCommandKey.Delete
                    End Select
                    ed.CommandPress(c)
                    e.Handled = True
                    UpdateSelectedObjects()
                End If
            Case Keys.Home
                ' Home is not handled here; it is passed to subscribers of FunctionKeyPress.
                RaiseEvent FunctionKeyPress(Me, e)
        End Select
    End Sub

    ''' <summary>
    ''' Marking arrows as input keys makes the canvas receive them in KeyDown instead of WinForms
    ''' using them for focus navigation.
    ''' </summary>
    Private Sub m_RenderTarget_PreviewKeyDown(sender As Object, e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles m_RenderTarget.PreviewKeyDown
        Select Case e.KeyCode
            Case Keys.Left, Keys.Up, Keys.Right, Keys.Down
                e.IsInputKey = True
        End Select
    End Sub

    ''' <summary>
    ''' Both are set only by SetInstance. Before that, handlers that read m_Composition or
    ''' m_Instance have no composition to work on.
    ''' </summary>
    Private m_Instance As GraphicsInstance, m_Composition As GraphicsComposition

    ''' <summary>
    ''' The list gets the new composition before the change event and the undo refresh, so listeners
    ''' see the new document.
    ''' </summary>
    Public Sub SetInstance(c As GraphicsInstance)
        m_Instance = c
        m_Composition = c.Composition
        m_ObjectsList.Composition = m_Composition
        OnSelectedObjectsChanged()
        UpdateUndo()
    End Sub

    Protected Sub OnSelectedObjectsChanged()
        RaiseEvent SelectedObjectsChanged(Me, EventArgs.Empty)
    End Sub

    Public Sub Refresh()
        OnSelectedObjectsChanged()
    End Sub

    Public Function GetSelectedObjects() As GraphicsEngine.GraphicsObject()
        Return m_ObjectsList.SelectedObjects
    End Function

    Public Function GetSelectedLayers() As GraphicsEngine.GraphicsObject()
        Return m_ObjectsList.SelectedLayers
    End Function

    ''' <summary>
    ''' A selected child object wins over a selected layer; returns Nothing when neither list has an
    ''' entry.
    ''' </summary>
    Public Function GetFirstSelectedObject() As GraphicsObject
        For Each obj In GetSelectedObjects()
            Return obj
        Next
        For Each obj In GetSelectedLayers()
            Return obj
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Clears the list, then ensures the root editor has a selection by selecting the first root
    ''' object when none is chosen. It then re-selects each selected layer and that layer's own
    ''' selected children in the list. Each root selection is cast to LayerObject, so root
    ''' selections must be layers.
    ''' </summary>
    Public Sub UpdateSelectedObjects()
        m_ObjectsList.UnselectAll()
        If m_Composition.Editor.SelectedCount = 0 Then
            Dim objs = m_Composition.Objects
            If objs IsNot Nothing AndAlso objs.Length > 0 Then
                m_Composition.Editor.SelectObject(objs(0))
            End If
        End If

        For Each obj In m_Composition.Editor.SelectedObjects
            Dim l = DirectCast(obj, LayerObject)
            m_ObjectsList.SelectObject(l)
            For Each child In l.Composition.Editor.SelectedObjects
                m_ObjectsList.SelectObject(child)
            Next
        Next


        DoSelectedObjectsChanged()
    End Sub

    Public Sub DoSelectedObjectsChanged()
        OnSelectedObjectsChanged()
        UpdateUI()
    End Sub

    ''' <summary>
    ''' Looks only at children selected inside the selected layers; for example, t =
    ''' GetType(GraphicsObject) returns all of them, while a type no child derives from gives an
    ''' empty array.
    ''' </summary>
    Public Function GetSelectedObjectsOfType(ByVal t As Type) As GraphicsObject()
        Dim l As New List(Of GraphicsObject)
        For Each layer In m_ObjectsList.SelectedLayers
            For Each obj In DirectCast(layer, LayerObject).Composition.Editor.SelectedObjects
                If t.IsAssignableFrom(obj.GetType) Then l.Add(obj)
            Next
        Next
        Return l.ToArray
    End Function
    ''' <summary>
    ''' 获取被选中或最后选中的图层
    ''' </summary>
    Public Function GetFirstSelectedLayer() As LayerObject
        Return m_ObjectsList.GetFirstSelectedLayer
    End Function

    ''' <summary>
    ''' 获取所有图层，根据选择的顺序排序
    ''' </summary>
    Public Function GetAllLayersSelectionOrder() As LayerObject()
        ' The first selected layer is listed first, then every layer from the highest index down.
        ' With layers L0, L1, L2 and L1 selected, the result is L1, L2, L1, L0.
        Dim ls As New List(Of LayerObject)
        Dim l = GetFirstSelectedLayer()
        If l IsNot Nothing Then ls.Add(l)
        Dim objs = m_Composition.Objects
        For i = objs.Length - 1 To 0 Step -1
            If TypeOf objs(i) Is LayerObject Then ls.Add(objs(i))
        Next
        Return ls.ToArray
    End Function

    ''' <summary>
    ''' A click is offered to each layer in GetAllLayersSelectionOrder order, and the first layer
    ''' editor that accepts it wins. If none accepts, or a label notch on the root is hit, the root
    ''' editor gets the raw point.
    ''' </summary>
    Private Sub m_RenderTarget_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles m_RenderTarget.MouseDown
        Dim p = ConvertPoint(e.Location)
        Dim ptr As New GraphicsVector2(p.X, p.Y)
        If Not m_Composition.Editor.LabelNotchHitTest(ptr) Then
            For Each layer In GetAllLayersSelectionOrder()
                ' ptr2 starts again from the root-space point for each layer before ConvertPoint
                ' maps it into that layer; a False result skips the layer.
                Dim ptr2 = ptr
                If DirectCast(layer, GraphicsObject).ConvertPoint(ptr2) Then
                    If layer.Composition.Editor.MouseDown(ptr2, UIHelper.IsShiftKey(), UIHelper.IsCtrlKey()) Then
                        ' Clicking into an unselected layer makes it the only selected layer.
                        ' Clicking into an already selected layer keeps it and clears the other
                        ' layers along with their object selections.
                        If Not m_Composition.Editor.IsSelected(layer) Then
                            SelectSingleLayer(layer)
                        Else
                            UnselectAllObjects(layer, True)
                        End If
                        UpdateSelectedObjects()
                        Exit Sub
                    End If
                End If
            Next
        End If

        If m_Composition.Editor.MouseDown(ptr, UIHelper.IsShiftKey(), UIHelper.IsCtrlKey()) Then
            ' A root-level hit clears object selections inside every layer but leaves the layers'
            ' own root selection to the root editor.
            UnselectAllObjects(Nothing, False)
            UpdateSelectedObjects()
        End If
    End Sub

    Private Sub UpdateSelectedLayerUI()
        m_ObjectsList.SelectLayers(m_Composition.Editor.SelectedObjects)
    End Sub

    ''' <summary>
    ''' Uses the current instance's render target, so SetInstance must have run.
    ''' </summary>
    Protected Function ConvertPoint(p As Point) As Point
        Return ConvertPoint(m_RenderTarget, p, m_Instance.Target)
    End Function

    ''' <summary>
    ''' Fits a 16:9 frame inside the control and scales it by the zoom. It then removes the centring
    ''' margin, normalises the point, and scales it to the surface size plus the pan offset.
    ''' Example: a 1600x900 control with zoom 1 has no margin, so (800,450) becomes about 800/1599
    ''' of a 1920-wide surface, which is about 960. The results are rounded to whole pixels because
    ''' Point holds integers.
    ''' </summary>
    Protected Function ConvertPoint(c As Control, p As Point, dst As GraphicsRenderTarget) As Point
        Dim xx As Single = 0, yy As Single = 0
        Dim cas As Single = c.Width / c.Height
        Dim cad As Single = 16 / 9
        ' A control wider than 16:9 keeps full height and gets side margins; a narrower one keeps
        ' full width and gets margins above and below.
        If cas >= cad Then
            yy = c.Height
            xx = c.Height / 9 * 16
        Else
            xx = c.Width
            yy = c.Width / 16 * 9
        End If

        xx *= dst.PanZoom.Z
        yy *= dst.PanZoom.Z

        p.X -= (c.Width - xx) / 2
        p.Y -= (c.Height - yy) / 2

        ' Dividing by size minus one maps the last pixel to 1, matching the surface scale by its
        ' size minus one below.
        Dim x2 As Single = p.X / (xx - 1)
        Dim y2 As Single = p.Y / (yy - 1)

        p.X = x2 * (dst.Surface.Size.Width - 1)
        p.Y = y2 * (dst.Surface.Size.Height - 1)

        p.X += dst.PanZoom.X
        p.Y += dst.PanZoom.Y

        Return p
    End Function

    Private Sub m_RenderTarget_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles m_RenderTarget.MouseMove
        Dim p = ConvertPoint(e.Location)
        Dim ptr As New GraphicsVector2(p.X, p.Y)

        Dim shift = UIHelper.IsShiftKey()

        ' While the cursor is over a label notch, only the root editor sees the move, so layer
        ' hover state is not updated.
        If m_Composition.Editor.LabelNotchHitTest(ptr) Then
            m_Composition.Editor.MouseMove(ptr, shift)
            Return
        End If

        Dim l = GetFirstSelectedLayer()
        If l IsNot Nothing Then
            Dim p2 = ptr
            If DirectCast(l, GraphicsObject).ConvertPoint(p2) Then
                m_Position.Text = p2.X & "," & p2.Y
                ' The root editor gets the move only when the layer editor does not handle it.
                ' Nothing happens when no layer is selected or the point falls outside it.
                If Not l.Composition.Editor.MouseMove(p2, shift) Then
                    m_Composition.Editor.MouseMove(ptr, shift)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The layer editor finishes its drag first and the list is refreshed. Then the root editor
    ''' always gets MouseUp, and a right button release opens the context menu.
    ''' </summary>
    Private Sub m_RenderTarget_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles m_RenderTarget.MouseUp
        Dim l = GetFirstSelectedLayer()
        If l IsNot Nothing Then
            l.Composition.Editor.MouseUp(UIHelper.IsShiftKey(), UIHelper.IsCtrlKey())
            m_ObjectsList.UpdateItems()
            UpdateSelectedObjects()
        End If

        m_Composition.Editor.MouseUp(UIHelper.IsShiftKey(), UIHelper.IsCtrlKey())
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ShowContextMenu(sender, e)
        End If

    End Sub

    ''' <summary>
    ''' The menu appears only when a layer is selected and SetupContextMenu has supplied a menu.
    ''' </summary>
    Protected Sub ShowContextMenu(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        If GetFirstSelectedLayer() IsNot Nothing AndAlso m_ContextMenu IsNot Nothing Then
            m_ContextMenu.Show(DirectCast(sender, Control), e.Location)
        End If
    End Sub

    ''' <summary>
    ''' Typed characters go only to the selected layer's editor, never to the root. The selection is
    ''' re-synced only when the editor reports it used the key.
    ''' </summary>
    Public Sub KeyPress(k As Char)
        Dim ed = GetLayerEditor()
        If ed IsNot Nothing Then
            If ed.KeyPress(k) Then
                UpdateSelectedObjects()
            End If
        End If
    End Sub

    Private Sub m_RenderTarget_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles m_RenderTarget.KeyPress, m_ObjectsList.KeyPress
        KeyPress(e.KeyChar)
    End Sub


    ''' <summary>
    ''' UpdateItems runs before selecting so the list already holds the new layer when
    ''' UpdateSelectedObjects selects it.
    ''' </summary>
    Private Sub m_AddLayer_Click(sender As Object, e As EventArgs) Handles m_AddLayer.Click
        Dim l = m_Composition.AddLayer
        m_ObjectsList.UpdateItems()
        SelectSingleLayer(l)
        UpdateSelectedObjects()
    End Sub

    Private Sub m_RemoveLayer_Click(sender As Object, e As EventArgs) Handles m_RemoveLayer.Click
        Dim l = GetFirstSelectedLayer()
        If l Is Nothing Then Return

        ' The last layer cannot be removed; an error is shown instead.
        If m_Composition.LayerCount <= 1 Then
            UIHelper.ShowError("文档至少需要 1 个图层", "RemoveLayer")
            Return
        End If

        If UIHelper.ShowConfirmation("Delete layer " + l.Name + "?") Then
            ' The removal is recorded while the layer is still in the composition, and committed
            ' before Remove is called.
            Dim ut = GetEditorUndo()
            If ut IsNot Nothing Then
                ut.Begin("删除图层")
                ut.Add(l, GraphicsEditorChangeType.Remove)
                ut.Commit(False)
            End If

            m_Composition.Remove(l, False, True)
            m_ObjectsList.UpdateItems()
            UpdateSelectedObjects()
        End If
    End Sub

    ''' <summary>
    ''' The visibility toggle is forwarded to the editor of the composition that owns the object,
    ''' which may be the root or a layer.
    ''' </summary>
    Private Sub m_ObjectsList_VisibilityChanged(sender As Object, e As UIObjectEventArgs) Handles m_ObjectsList.VisibilityChanged
        e.TheObject.OwnerComposition.Editor.OnVisibilityChanged(e.TheObject)
    End Sub

    ''' <summary>
    ''' Only one text input window is kept; opening another closes the previous one.
    ''' </summary>
    Private m_TextInput As frmTextInput

    Private Sub m_RenderTarget_MouseDoubleClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles m_RenderTarget.MouseDoubleClick
        Dim p = ConvertPoint(e.Location)
        Dim l = GetFirstSelectedLayer()
        If l IsNot Nothing Then
            Dim ptr As New GraphicsVector2(p.X, p.Y)
            If DirectCast(l, GraphicsObject).ConvertPoint(ptr) Then
                Dim obj = l.Composition.HitTest(ptr)
                ' Double-clicking text, ticker or QR objects opens the text window for that
                ' object; any other hit, or empty space, goes to the layer editor's DoubleClick.
                If obj IsNot Nothing AndAlso (TypeOf obj Is Text3DObject Or TypeOf obj Is TickerObject Or TypeOf obj Is QRObject) Then
                    If m_TextInput IsNot Nothing Then
                        m_TextInput.Close()
                    End If
                    m_TextInput = New frmTextInput
                    m_TextInput.EditObject = obj
                    m_TextInput.Show()
                Else
                    l.Composition.Editor.DoubleClick(ptr)
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Clears object selections inside every layer except excludeLayer. When unselectLayers is set,
    ''' it also removes those layers from the root selection. Root objects that are not layers are
    ''' skipped.
    ''' </summary>
    Public Sub UnselectAllObjects(excludeLayer As GraphicsObject, unselectLayers As Boolean)
        For Each l In m_Composition.Objects
            If TypeOf l Is LayerObject Then
                Dim lo = DirectCast(l, LayerObject)
                If Not Object.ReferenceEquals(lo, excludeLayer) Then
                    lo.Composition.Editor.UnselectAll(Nothing)
                    If unselectLayers Then
                        m_Composition.Editor.UnselectObject(lo)
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Leaves l's own child selection intact but makes l the only object selected in the root
    ''' editor.
    ''' </summary>
    Public Sub SelectSingleLayer(l As GraphicsEngine.LayerObject)
        UnselectAllObjects(l, False)
        m_Composition.Editor.UnselectAll(Nothing)
        m_Composition.Editor.SelectObject(l)
    End Sub

    ''' <summary>
    ''' A click on a layer clears child selections everywhere and lets the root editor handle it. A
    ''' click on a child makes its owner layer the only selected layer and lets that layer's editor
    ''' handle it. The list is re-synced once after all source objects.
    ''' </summary>
    Private Sub m_ObjectsList_ObjectClick(sender As Object, e As UIObjectEventArgs) Handles m_ObjectsList.ObjectClick
        If e.SrcObjects IsNot Nothing Then
            For Each obj In e.SrcObjects
                Dim ed As GraphicsEditor = Nothing
                If TypeOf obj Is LayerObject Then
                    ed = m_Composition.Editor

                    UnselectAllObjects(Nothing, False)
                Else
                    Dim l As LayerObject = obj.OwnerComposition.GetOwner()
                    ed = l.Composition.Editor

                    SelectSingleLayer(l)
                End If
                If ed IsNot Nothing Then
                    ed.ObjectClick(obj, UIHelper.IsShiftKey(), UIHelper.IsCtrlKey())
                End If
            Next
            UpdateSelectedObjects()
        End If
    End Sub

    Private Sub m_ObjectsList_ObjectClickUp(sender As Object, e As UIObjectEventArgs) Handles m_ObjectsList.ObjectClickUp
        Dim ed As GraphicsEditor = Nothing
        If TypeOf e.TheObject Is LayerObject Then
            ed = m_Composition.Editor
        Else
            ' A child object's owning composition must belong to a LayerObject; the cast assumes
            ' this.
            ed = CType(e.TheObject.OwnerComposition.GetOwner(), LayerObject).Composition.Editor
        End If
        If ed IsNot Nothing Then
            ed.ObjectClickUp(e.TheObject)
            UpdateSelectedObjects()
        End If
    End Sub

    ''' <summary>
    ''' Undo history is kept on the root composition, reached through the first selected layer. With
    ''' no layer selected it is Nothing, which disables undo and redo.
    ''' </summary>
    Public Overrides Function GetEditorUndo() As GraphicsEngine.GraphicsEditorUndo
        Dim l = GetFirstSelectedLayer()
        If l IsNot Nothing Then
            Return l.OwnerComposition.GetRootComposition().Undo
        Else
            Return Nothing
        End If
    End Function

    Private Sub m_Undo_DropDown(sender As Object, e As EventArgs) Handles m_Undo.DropDown, m_Redo.DropDown, m_RedoBig.DropDown, m_UndoBig.DropDown
        ConfigureUndoDropdown(sender)
    End Sub

    ''' <summary>
    ''' Rebuilds the dropdown from the current history each time it opens. The old items' click
    ''' handlers are removed before Clear so that stale buttons no longer point to a handler.
    ''' </summary>
    Private Sub ConfigureUndoDropdown(rb As RibbonSplitButton)
        Dim eu = GetEditorUndo()
        If eu IsNot Nothing Then
            Dim click As New EventHandler(AddressOf UndoItemClick)
            ' The redo buttons list the redo history and use RedoItemClick; all others list undo
            ' entries.
            If Object.ReferenceEquals(rb, m_Redo) Or Object.ReferenceEquals(rb, m_RedoBig) Then
                eu = eu.GetRedo()
                click = New EventHandler(AddressOf RedoItemClick)
            End If

            For Each i As RibbonButton In rb.Items
                RemoveHandler i.Click, click
            Next
            rb.Items.Clear()

            If eu IsNot Nothing Then
                Dim items = eu.GetItems()
                ' Reverses the order that GetItems returns before the menu items are added.
                Array.Reverse(items)
                For Each c In items
                    Dim b = DirectCast(rb.Items.Add(c.GetFriendlyName()), RibbonButton)
                    b.Tag = c
                    AddHandler b.Click, click
                Next
            End If


        End If
    End Sub

    ''' <summary>
    ''' Each menu item carries its change set in Tag, so undo runs up to that entry.
    ''' </summary>
    Private Sub UndoItemClick(sender As Object, e As EventArgs)
        Dim btn = DirectCast(sender, RibbonButton)
        Dim und = GetEditorUndo()
        If und IsNot Nothing Then
            Dim i = DirectCast(btn.Tag, GraphicsEditorChangeSet)
            If i IsNot Nothing Then
                und.Undo(i)
            End If
        End If
    End Sub


    Private Sub RedoItemClick(sender As Object, e As EventArgs)
        Dim btn = DirectCast(sender, RibbonButton)
        Dim und = GetEditorUndo()
        If und IsNot Nothing Then
            Dim i = DirectCast(btn.Tag, GraphicsEditorChangeSet)
            If i IsNot Nothing Then
                und.Redo(i)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Clears the list fully before rebuilding the selection, so objects added or removed by an
    ''' undo or an engine change show up.
    ''' </summary>
    Private Sub UpdateObjects()
        m_ObjectsList.Clear()
        UpdateSelectedObjects()
    End Sub

    Private Sub m_Undo_Click(sender As Object, e As EventArgs) Handles m_Undo.Click, m_UndoBig.Click
        Dim eu = GetEditorUndo
        If eu IsNot Nothing Then
            eu.Undo()
        End If
    End Sub

    Private Sub m_Redo_Click(sender As Object, e As EventArgs) Handles m_Redo.Click, m_RedoBig.Click
        Dim eu = GetEditorUndo
        If eu IsNot Nothing Then
            eu.Redo()
        End If
    End Sub

    ''' <summary>
    ''' With no undo history, all four buttons are disabled.
    ''' </summary>
    Private Sub UpdateUndo()
        Dim eu = GetEditorUndo()
        If eu IsNot Nothing Then
            m_Redo.Enabled = eu.CanRedo()
            m_Undo.Enabled = eu.CanUndo()
            m_RedoBig.Enabled = eu.CanRedo()
            m_UndoBig.Enabled = eu.CanUndo()
        Else
            m_Redo.Enabled = False
            m_Undo.Enabled = False
            m_RedoBig.Enabled = False
            m_UndoBig.Enabled = False
        End If
    End Sub

    Private Sub m_UI_UndoUpdated(sender As Object, e As EventArgs) Handles m_UI.UndoUpdated

        UpdateUndo()
    End Sub

    Private Sub m_UI_UndoApplied(sender As Object, e As EventArgs) Handles m_UI.UndoApplied
        UpdateUndo()
        UpdateObjects()
    End Sub

    ''' <summary>
    ''' The engine may raise this off the UI thread; BeginInvoke moves the list rebuild onto the
    ''' canvas's thread.
    ''' </summary>
    Private Sub m_UI_ObjectsChanged(sender As Object, e As EventArgs) Handles m_UI.ObjectsChanged
        If m_RenderTarget.InvokeRequired Then
            m_RenderTarget.BeginInvoke(New System.Action(Sub()
                                                             UpdateObjects()
                                                         End Sub))
        Else
            UpdateObjects()
        End If

    End Sub

    ''' <summary>
    ''' One handler serves nine buttons and menu items; sender picks the action. Cut and copy fall
    ''' back to the root editor when no child object is selected, so they act on the layers.
    ''' </summary>
    Private Sub m_Cut_Click(sender As Object, e As EventArgs) Handles m_CutBig.Click, m_CopyBig.Click, m_PasteBig.Click,
        m_Cut.Click, m_Copy.Click, m_Paste.Click, m_CutMenu.Click, m_CopyMenu.Click, m_PasteMenu.Click

        Dim l = GetFirstSelectedLayer()
        If l IsNot Nothing Then
            Dim ed = l.Composition.Editor

            If Object.ReferenceEquals(m_Cut, sender) Or Object.ReferenceEquals(m_CutBig, sender) Or Object.ReferenceEquals(m_CutMenu, sender) Then
                If GetSelectedObjects().Length = 0 Then
                    ed = m_Composition.Editor
                End If
                ' Cut is skipped when it would remove the selected layer while it is the only
                ' object in its owner composition. This matches the rule that a document keeps at
                ' least one layer.
                If Not ed.IsSelected(l) OrElse l.OwnerComposition.Count > 1 Then
                    ed.Cut()
                Else
                    Return
                End If
            ElseIf Object.ReferenceEquals(m_Copy, sender) Or Object.ReferenceEquals(m_CopyBig, sender) Or Object.ReferenceEquals(m_CopyMenu, sender) Then
                If GetSelectedObjects().Length = 0 Then
                    ed = m_Composition.Editor
                End If
                ed.Copy()
            Else
                ' Paste always goes to the first selected layer's editor.
                ed.Paste()
            End If

            UpdateSelectedLayerUI()
        End If
    End Sub

    ''' <summary>
    ''' Dropping children onto a layer moves them into that layer at index 0, unless they are
    ''' already in it. Dropping layers onto a child moves them next to that child's owner layer.
    ''' Otherwise they take the drop target's index.
    ''' </summary>
    Private Sub m_ObjectsList_ObjectDragged(sender As Object, e As UIObjectEventArgs) Handles m_ObjectsList.ObjectDragged
        Dim src = e.SrcObjects
        Dim dest = e.DestObject
        Dim srcc = src(0).OwnerComposition
        Dim dstc = dest.OwnerComposition
        Dim idx = dest.ZIndex
        If TypeOf dest Is LayerObject Then
            If Not TypeOf src(0) Is LayerObject Then
                dstc = DirectCast(dest, LayerObject).Composition
                idx = 0
                If Object.ReferenceEquals(srcc, dstc) Then
                    Return
                End If
            End If
        Else
            If TypeOf src(0) Is LayerObject Then
                dstc = srcc
                dest = dest.OwnerComposition.GetOwner
                idx = dest.ZIndex
            End If
        End If

        ' BeginObjectsUpdating and EndObjectsUpdating bracket the change in Try/Finally so the
        ' update ends even if a move throws. The undo step is committed only after the list is
        ' re-synced.
        Dim eu = GetEditorUndo()
        eu.Begin("ChangeOrder")
        m_Instance.Factory.Device.GetUserInterface.BeginObjectsUpdating()
        Try
            If Not Object.ReferenceEquals(srcc, dstc) Then
                For Each l In src
                    eu.Add(l, GraphicsEditorChangeType.Remove)

                    srcc.Editor.UnselectObject(l)
                    ' Each object is recorded as removed from the source and as added under its
                    ' new instance. Raising idx keeps the dragged objects in their original order.
                    Dim moved = srcc.MoveTo(l, dstc, idx)
                    eu.Add(moved, GraphicsEditorChangeType.Add)

                    dstc.Editor.SelectObject(moved)
                    idx += 1
                Next
                Dim ownerLayer = DirectCast(dstc.GetOwner, LayerObject)
                If ownerLayer IsNot Nothing Then
                    SelectSingleLayer(ownerLayer)
                End If

            Else
                ' Within one composition only the z-order changes. For example, three objects
                ' dropped on index 4 get 4, 5 and 6.
                For Each l In src
                    eu.Add(l, GraphicsEditorChangeType.ZIndex)
                    l.ZIndex = idx
                    idx += 1
                Next
            End If
        Finally
            m_Instance.Factory.Device.GetUserInterface.EndObjectsUpdating()
        End Try
        UpdateSelectedObjects()
        eu.Commit(False)
    End Sub

    Private Sub m_ObjectsList_ObjectNameChanged(sender As Object, e As UIObjectEventArgs) Handles m_ObjectsList.ObjectNameChanged
        Try
            ' The old name is read before renaming so UpdateReferences can rewrite references from
            ' the root composition down.
            Dim c = e.TheObject.OwnerComposition.GetRootComposition()
            Dim old = e.TheObject.Name
            ' The undo step records the object before it is renamed and its references are
            ' updated. A step that throws shows the error.
            Dim u = GetEditorUndo()
            u.Begin("NameChange")
            u.Add(e.TheObject, GraphicsEditorChangeType.Property)
            e.TheObject.Name = e.NewName
            c.UpdateReferences(old, e.NewName)
            u.Commit(False)
        Catch ex As Exception
            UIHelper.ShowError(ex, "NameChange")
        End Try

    End Sub

    Private Sub m_ObjectsList_MenuClick(sender As Object, e As MouseEventArgs) Handles m_ObjectsList.MenuClick
        ShowContextMenu(sender, e)
    End Sub

    ''' <summary>
    ''' Engine confirmation requests are answered with the user's choice from a dialog.
    ''' </summary>
    Private Sub m_UI_ShowConfirmation(sender As Object, e As GraphicsUserInterfaceEventArgs) Handles m_UI.ShowConfirmation
        If UIHelper.ShowConfirmation(e.Message) Then
            e.Confirmed = True
        Else
            e.Confirmed = False
        End If
    End Sub

    Private Sub m_UI_ShowError(sender As Object, e As GraphicsUserInterfaceEventArgs) Handles m_UI.ShowError
        UIHelper.ShowError(e.Message, e.Source)
    End Sub

    ''' <summary>
    ''' Engine edit notifications are raised again as SelectedObjectsEdited, keeping the engine's
    ''' sender.
    ''' </summary>
    Private Sub m_UI_ObjectsEdited(sender As Object, e As EventArgs) Handles m_UI.ObjectsEdited
        RaiseEvent SelectedObjectsEdited(sender, e)
    End Sub

    Private Sub m_ObjectsList_SizeChanged(sender As Object, e As EventArgs) Handles m_ObjectsList.SizeChanged

    End Sub
End Class
