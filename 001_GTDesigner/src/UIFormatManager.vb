''' <summary>
''' Binds a set of ribbon controls, plus one context-menu item, to the first selected graphics
''' object, showing its location, size, rotation, radius, ticker, image, compositing, anchor and
''' bounding settings and writing edits back. UpdateUI copies the object into the controls between
''' BeginUpdate and EndUpdate, and the change handlers check Updating so that those writes are not
''' treated as user edits. Drag boxes use a two-step undo: BeginChange opens an undo entry, and each
''' later ValueChanged applies the value and calls CommitUndo. List and button edits record undo
''' with AddUndo or a CreateUndo scope just before they change the object. SetupContextMenu reads
''' the browse button's text, so it must run after the constructor, and it must run before UpdateUI
''' sees a selected object, because UpdateUI toggles the menu items it creates.
''' </summary>
Public Class UIFormatManager
    Inherits UIManagerBase


    ''' <summary>
    ''' The whole Format tab; UpdateUI enables it only while there is a first object and disables it
    ''' otherwise.
    ''' </summary>
    Private m_Format As C1.Win.C1Ribbon.RibbonTab
    ''' <summary>
    ''' Location boxes; all three raise ValueChanged into one handler, which rebuilds the full
    ''' location vector from all three.
    ''' </summary>
    Private WithEvents m_LocationX As UIDragNumberBox
    Private WithEvents m_LocationY As UIDragNumberBox
    Private WithEvents m_LocationZ As UIDragNumberBox
    ''' <summary>
    ''' Size boxes; the constructor gives X and Y a minimum of 1, and Z keeps whatever minimum it
    ''' was created with.
    ''' </summary>
    Private WithEvents m_DimensionsX As UIDragNumberBox
    Private WithEvents m_DimensionsY As UIDragNumberBox
    Private WithEvents m_DimensionsZ As UIDragNumberBox


    Private m_RotateGroup As C1.Win.C1Ribbon.RibbonGroup
    ''' <summary>
    ''' Rotation boxes show degrees, while the object's Transform.Rotate holds radians; conversion
    ''' happens in both directions in this class.
    ''' </summary>
    Private WithEvents m_RotateX As UIDragNumberBox
    Private WithEvents m_RotateY As UIDragNumberBox
    Private WithEvents m_RotateZ As UIDragNumberBox

    Private m_RadiusGroup As C1.Win.C1Ribbon.RibbonGroup
    ''' <summary>
    ''' Corner radius boxes, shown only for RadiusObjectBase objects and limited to a minimum of 0
    ''' by the constructor.
    ''' </summary>
    Private WithEvents m_RadiusX As UIDragNumberBox
    Private WithEvents m_RadiusY As UIDragNumberBox
    Private WithEvents m_RadiusReset As C1.Win.C1Ribbon.RibbonButton

    Private m_GeometryGroup As C1.Win.C1Ribbon.RibbonGroup
    Private WithEvents m_Geometry As C1.Win.C1Ribbon.RibbonGallery


    Private m_TickerGroup As C1.Win.C1Ribbon.RibbonGroup
    ''' <summary>
    ''' Wrapper around the speed combo, whose text is read and set through Value; the ticker handler
    ''' parses that text as a Single.
    ''' </summary>
    Private WithEvents m_TickerSpeed As RibbonComboWrapper
    Private WithEvents m_TickerType As C1.Win.C1Ribbon.RibbonComboBox
    Private WithEvents m_TickerDirection As C1.Win.C1Ribbon.RibbonComboBox


    ''' <summary>
    ''' Image group; it is disabled at construction and enabled only while the first object is an
    ''' ImageObject.
    ''' </summary>
    Private m_Image As C1.Win.C1Ribbon.RibbonGroup


    Private WithEvents m_ImageBrowse As C1.Win.C1Ribbon.RibbonButton
    Private WithEvents m_ImageSize As C1.Win.C1Ribbon.RibbonComboBox

    ''' <summary>
    ''' Context-menu copy of the image browse button, created in SetupContextMenu; its Click shares
    ''' the ribbon button's handler.
    ''' </summary>
    Private WithEvents m_ImageBrowseMenu As ToolStripItem
    Private m_ImageBrowseMenuSpacer As ToolStripItem

    Private m_AdvancedGroup As C1.Win.C1Ribbon.RibbonGroup
    Private WithEvents m_CompositingMode As C1.Win.C1Ribbon.RibbonComboBox

    Private m_BoundingGroup As C1.Win.C1Ribbon.RibbonGroup
    ''' <summary>
    ''' Drop-down that is refilled by FillObjectMenu every time it opens; picking an entry sets the
    ''' object that the bounding box follows.
    ''' </summary>
    Private WithEvents m_BoundingSource As C1.Win.C1Ribbon.RibbonMenu
    ''' <summary>
    ''' Padding edges of the bounding box; each box edits one field of Bounding.Padding.
    ''' </summary>
    Private WithEvents m_BoundX0 As UIDragNumberBox
    Private WithEvents m_BoundX1 As UIDragNumberBox
    Private WithEvents m_BoundY0 As UIDragNumberBox
    Private WithEvents m_BoundY1 As UIDragNumberBox
    Private WithEvents m_Anchor As C1.Win.C1Ribbon.RibbonComboBox

    ''' <summary>
    ''' Puts the image browse item and a separator at the top of the given menu, and both stay
    ''' hidden until UpdateUI sees an ImageObject. Inserting at 0 and then at 1 keeps the separator
    ''' directly below the item.
    ''' </summary>
    Public Overrides Sub SetupContextMenu(ctx As ContextMenuStrip)
        m_ImageBrowseMenu = New ToolStripMenuItem(m_ImageBrowse.Text)
        m_ImageBrowseMenu.Image = My.Resources.image16
        ctx.Items.Insert(0, m_ImageBrowseMenu)
        m_ImageBrowseMenuSpacer = New ToolStripSeparator
        ctx.Items.Insert(1, m_ImageBrowseMenuSpacer)
        m_ImageBrowseMenu.Visible = False
        m_ImageBrowseMenuSpacer.Visible = False
    End Sub

    ''' <summary>
    ''' Stores the designer's controls and seeds the gallery, the speed list and the box limits. No
    ''' object is read here, so the controls show nothing meaningful until UpdateUI runs.
    ''' </summary>
    Public Sub New(fmt As C1.Win.C1Ribbon.RibbonTab, _
                   lx As UIDragNumberBox, _
                   ly As UIDragNumberBox, _
                   lz As UIDragNumberBox, _
                   dx As UIDragNumberBox, _
                   dy As UIDragNumberBox, _
                   dz As UIDragNumberBox, _
                   geo As C1.Win.C1Ribbon.RibbonGallery, _
                   rg As C1.Win.C1Ribbon.RibbonGroup, _
                   rx As UIDragNumberBox, _
                   ry As UIDragNumberBox, _
                   rreset As C1.Win.C1Ribbon.RibbonButton, _
                   gRotate As C1.Win.C1Ribbon.RibbonGroup, _
                   rtx As UIDragNumberBox, _
                   rty As UIDragNumberBox, _
                   rtz As UIDragNumberBox, _
                   gtick As C1.Win.C1Ribbon.RibbonGroup, _
                   ticktype As C1.Win.C1Ribbon.RibbonComboBox, _
                   tickspeed As C1.Win.C1Ribbon.RibbonComboBox, _
                   tickdir As C1.Win.C1Ribbon.RibbonComboBox, _
                   gImage As C1.Win.C1Ribbon.RibbonGroup, _
                   cmdImageBrowse As C1.Win.C1Ribbon.RibbonButton, _
                   cboImageSize As C1.Win.C1Ribbon.RibbonComboBox, _
                   cboCompositingMode As C1.Win.C1Ribbon.RibbonComboBox, _
                   geoGroup As C1.Win.C1Ribbon.RibbonGroup, _
                   advGroup As C1.Win.C1Ribbon.RibbonGroup, _
                   boundingGroup As C1.Win.C1Ribbon.RibbonGroup, _
                   mnuBoundingSource As C1.Win.C1Ribbon.RibbonMenu, _
                   bndX0 As UIDragNumberBox, _
                   bndX1 As UIDragNumberBox, _
                   bndY0 As UIDragNumberBox, _
                   bndY1 As UIDragNumberBox, _
                   anchor As C1.Win.C1Ribbon.RibbonComboBox)

        m_Format = fmt
        m_AdvancedGroup = advGroup
        m_GeometryGroup = geoGroup
        m_BoundingGroup = boundingGroup
        m_BoundingSource = mnuBoundingSource
        m_BoundX0 = bndX0
        m_BoundX1 = bndX1
        m_BoundY0 = bndY0
        m_BoundY1 = bndY1

        m_LocationX = lx
        m_LocationY = ly
        m_LocationZ = lz

        m_DimensionsX = dx
        m_DimensionsY = dy
        m_DimensionsZ = dz
        ' Width and height cannot go below 1 through these boxes; no limit is set for depth here.
        m_DimensionsX.Minimum = 1
        m_DimensionsY.Minimum = 1

        m_RotateGroup = gRotate
        m_RotateX = rtx
        m_RotateY = rty
        m_RotateZ = rtz

        m_RadiusGroup = rg
        m_RadiusX = rx
        m_RadiusX.Minimum = 0
        m_RadiusY = ry
        m_RadiusY.Minimum = 0
        m_RadiusReset = rreset

        ' The gallery is rebuilt with two items whose Tag holds the geometry type. UpdateUI and
        ' the selection handler match on Tag, not on the item text.
        geo.Items.Clear()
        Dim Flat = geo.Items.Add("平面")
        Flat.Tag = GraphicsEngine.GraphicsGeometryType.Flat
        Dim Box = geo.Items.Add("立方体")
        Box.Tag = GraphicsEngine.GraphicsGeometryType.Cuboid
        m_Geometry = geo

        m_TickerGroup = gtick
        m_TickerType = ticktype

        ' Speed choices are 0.5 followed by 1 to 20, which makes 21 entries. The text comes from
        ' ToString, which uses the current culture, and the handler's Single.TryParse reads it
        ' back with that same culture.
        tickspeed.Items.Clear()
        tickspeed.Items.Add((0.5F).ToString())
        For i = 1 To 20
            tickspeed.Items.Add(i.ToString)
        Next
        m_TickerSpeed = New RibbonComboWrapper(tickspeed)

        m_TickerDirection = tickdir

        m_Image = gImage
        m_ImageBrowse = cmdImageBrowse
        m_ImageSize = cboImageSize
        ' Stays disabled until UpdateUI finds an ImageObject.
        m_Image.Enabled = False
        m_CompositingMode = cboCompositingMode

        m_Anchor = anchor

    End Sub

    ''' <summary>
    ''' Refreshes only the size, location and rotation boxes, which is lighter than a full UpdateUI;
    ''' the anchor handler uses it after re-expressing the location. BeginUpdate and EndUpdate keep
    ''' the box writes from reaching the edit handlers.
    ''' </summary>
    Public Sub OnObjectsEdited()
        BeginUpdate()
        Dim obj = GetFirstObject()
        If obj IsNot Nothing Then
            UpdateDimensionsLocationRotateUI(obj)
        End If
        EndUpdate()
    End Sub

    ''' <summary>
    ''' Reads static values by property name; rotation comes from the Transform and is shown in
    ''' degrees.
    ''' </summary>
    Private Sub UpdateDimensionsLocationRotateUI(o As GraphicsEngine.GraphicsObject)
        SetFromVector(m_DimensionsX, m_DimensionsY, m_DimensionsZ, o.GetProperty("Dimensions").StaticValue)
        SetFromVector(m_LocationX, m_LocationY, m_LocationZ, o.GetProperty("Location").StaticValue)
        SetFromVectorRadians(m_RotateX, m_RotateY, m_RotateZ, o.Transform.GetProperty("Rotate").StaticValue)
    End Sub

    ''' <summary>
    ''' Copies every shown setting from the first selected object into the controls, shows or hides
    ''' groups by the object's type, and then lets the base class update. With nothing selected,
    ''' only the tab is disabled and the other controls keep their last values.
    ''' </summary>
    Protected Overrides Sub UpdateUI()
        BeginUpdate()
        Dim obj = GetFirstObject()
        If obj IsNot Nothing Then
            m_Format.Enabled = True

            Dim type = obj.Geometry.Type
            ' Selects the gallery item whose Tag equals the geometry type. If no item matches,
            ' none is selected, but the gallery text still shows the type name.
            For Each item As C1.Win.C1Ribbon.RibbonGalleryItem In m_Geometry.Items
                If item.Tag = type Then
                    item.Selected = True
                    Exit For
                End If
            Next
            m_Geometry.Text = type.ToString()
            UpdateDimensionsLocationRotateUI(obj)


            ' Each type check sets visibility in both branches, so a group that was hidden for one
            ' object appears again for the next.
            If TypeOf obj Is GraphicsEngine.RadiusObjectBase Then
                Dim rad As GraphicsEngine.RadiusObjectBase = obj

                m_RadiusGroup.Visible = True
                m_RadiusX.Value = rad.RadiusX
                m_RadiusY.Value = rad.RadiusY
            Else
                m_RadiusGroup.Visible = False
            End If

            If TypeOf obj Is GraphicsEngine.TickerObject Then
                Dim t As GraphicsEngine.TickerObject = obj

                m_TickerGroup.Visible = True

                Dim ticktype = t.TickerType
                UIHelper.FillComboFromEnum(Me.m_TickerType, ticktype, CInt(ticktype))

                Dim tickdir = t.TickerDirection
                UIHelper.FillComboFromEnum(Me.m_TickerDirection, tickdir, CInt(tickdir))

                ' Speed is set as text, so it lines up with a list entry only when ToString gives
                ' the same string; for example, 3 gives "3".
                m_TickerSpeed.Value = t.TickerSpeed.ToString()
            Else
                m_TickerGroup.Visible = False
            End If


            ' The context-menu item and its separator are toggled together with the ribbon image
            ' group.
            If TypeOf obj Is GraphicsEngine.ImageObject Then
                Dim img As GraphicsEngine.ImageObject = obj
                m_Image.Enabled = True
                m_ImageBrowseMenu.Visible = True
                m_ImageBrowseMenuSpacer.Visible = True
                UIHelper.FillComboFromEnum(m_ImageSize, img.SizeMode, CInt(img.SizeMode))
            Else
                m_Image.Enabled = False
                m_ImageBrowseMenu.Visible = False
                m_ImageBrowseMenuSpacer.Visible = False
            End If

            ' Layer objects hide the rotation, geometry, advanced and bounding groups. This block
            ' runs before the bounding block below, which can hide the bounding group again for an
            ' object without Bounding.
            If TypeOf obj Is GraphicsEngine.LayerObject Then
                m_RotateGroup.Visible = False
                m_GeometryGroup.Visible = False
                m_AdvancedGroup.Visible = False
                m_BoundingGroup.Visible = False
            Else
                m_RotateGroup.Visible = True
                m_GeometryGroup.Visible = True
                m_AdvancedGroup.Visible = True
                m_BoundingGroup.Visible = True
            End If

            UIHelper.FillComboFromEnum(m_CompositingMode, obj.CompositingMode, CInt(obj.CompositingMode))

            UIHelper.FillComboFromEnum(m_Anchor, obj.Anchor, CInt(obj.Anchor))

            ' With no Bounding, the bounding group is hidden even for non-layer objects, and the
            ' padding boxes keep their previous values. An empty object name is shown with the
            ' same label that BoundingItemClick treats as clearing the object.
            Dim b = obj.Bounding
            If b IsNot Nothing Then
                If String.IsNullOrEmpty(b.Object) Then
                    m_BoundingSource.Text = "无"
                Else
                    m_BoundingSource.Text = b.Object
                End If
                Dim r = b.Padding
                m_BoundX0.Value = r.X0
                m_BoundX1.Value = r.X1
                m_BoundY1.Value = r.Y1
                m_BoundY0.Value = r.Y0
            Else
                m_BoundingGroup.Visible = False
            End If

        Else
            m_Format.Enabled = False
        End If
        EndUpdate()

        ' The base update runs after EndUpdate, outside this class's update bracket.
        MyBase.UpdateUI()

    End Sub

    ''' <summary>
    ''' Copies X, Y and Z into the three boxes without conversion. Callers run it inside BeginUpdate
    ''' so the writes do not count as edits.
    ''' </summary>
    Private Sub SetFromVector(txtX As UIDragNumberBox, txtY As UIDragNumberBox, txtZ As UIDragNumberBox, v As GraphicsEngine.GraphicsVector)
        txtX.Value = v.X
        txtY.Value = v.Y
        txtZ.Value = v.Z
    End Sub

    ''' <summary>
    ''' Starts from the current vector and overwrites only the components whose box holds a valid
    ''' value. For example, current (10, 20, 30) with X=5, Y invalid and Z=7 gives (5, 20, 7).
    ''' </summary>
    Private Function GetVector(current As GraphicsEngine.GraphicsVector, txtX As UIDragNumberBox, txtY As UIDragNumberBox, txtZ As UIDragNumberBox) As GraphicsEngine.GraphicsVector
        GetVector = current
        If txtX.IsValueValid Then GetVector.X = txtX.Value
        If txtY.IsValueValid Then GetVector.Y = txtY.Value
        If txtZ.IsValueValid Then GetVector.Z = txtZ.Value
    End Function

    Private Function GetVectorDegrees(current As GraphicsEngine.GraphicsVector, txtX As UIDragNumberBox, txtY As UIDragNumberBox, txtZ As UIDragNumberBox) As GraphicsEngine.GraphicsVector
        ' The boxes are in degrees and Transform.Rotate holds radians, so each component is
        ' converted on the way back. For example, 90 in a box becomes about 1.5708.
        ' A box holding an invalid value keeps that component, already in radians.
        GetVectorDegrees = GetVector(current, txtX, txtY, txtZ)
        If txtX.IsValueValid Then GetVectorDegrees.X = GraphicsEngine.GraphicsHelper.DegreesToRadians(GetVectorDegrees.X)
        If txtY.IsValueValid Then GetVectorDegrees.Y = GraphicsEngine.GraphicsHelper.DegreesToRadians(GetVectorDegrees.Y)
        If txtZ.IsValueValid Then GetVectorDegrees.Z = GraphicsEngine.GraphicsHelper.DegreesToRadians(GetVectorDegrees.Z)
    End Function

    ''' <summary>
    ''' Display counterpart of GetVectorDegrees: each radian component is turned into degrees, so
    ''' 3.14159 shows as about 180.
    ''' </summary>
    Private Sub SetFromVectorRadians(txtX As UIDragNumberBox, txtY As UIDragNumberBox, txtZ As UIDragNumberBox, v As GraphicsEngine.GraphicsVector)
        txtX.Value = GraphicsEngine.GraphicsHelper.RadiansToDegrees(v.X)
        txtY.Value = GraphicsEngine.GraphicsHelper.RadiansToDegrees(v.Y)
        txtZ.Value = GraphicsEngine.GraphicsHelper.RadiansToDegrees(v.Z)
    End Sub

    ''' <summary>
    ''' Handles all three location boxes. If the box that changed is invalid, the event is ignored;
    ''' otherwise the whole location is rebuilt from all three boxes and the undo opened by
    ''' BeginChange is committed.
    ''' </summary>
    Private Sub m_LocationX_TextChanged(sender As Object, e As System.EventArgs) Handles m_LocationX.ValueChanged, m_LocationY.ValueChanged, m_LocationZ.ValueChanged
        If Not Updating AndAlso CType(sender, UIDragNumberBox).IsValueValid Then
            Dim obj = GetFirstObject()
            If obj IsNot Nothing Then
                obj.Location = GetVector(obj.Location, m_LocationX, m_LocationY, m_LocationZ)
                CommitUndo()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens a location undo entry when a change starts. This entry is committed by each following
    ''' ValueChanged.
    ''' </summary>
    Private Sub m_LocationX_BeginChange(sender As Object, e As System.EventArgs) Handles m_LocationX.BeginChange, m_LocationY.BeginChange, m_LocationZ.BeginChange
        If Not Updating Then
            BeginUndo("Location", "Location", True)
        End If
    End Sub


    ''' <summary>
    ''' Same pattern as location, for the size boxes.
    ''' </summary>
    Private Sub m_DimensionsX_BeginChange(sender As Object, e As System.EventArgs) Handles m_DimensionsX.BeginChange, m_DimensionsY.BeginChange, m_DimensionsZ.BeginChange
        If Not Updating Then
            BeginUndo("Dimensions", "Dimensions", True)
        End If
    End Sub

    ''' <summary>
    ''' Opens one radius undo entry for either radius box.
    ''' </summary>
    Private Sub m_RadiusX_BeginChange(sender As Object, e As System.EventArgs) Handles m_RadiusX.BeginChange, m_RadiusY.BeginChange
        If Not Updating Then
            BeginUndo("Radius", "Radius", True)
        End If
    End Sub

    ''' <summary>
    ''' Unlike location and size, the rotation undo names the first object and the Transform.Rotate
    ''' path, because rotation is stored on the Transform.
    ''' </summary>
    Private Sub m_RotateX_BeginChange(sender As Object, e As System.EventArgs) Handles m_RotateX.BeginChange, m_RotateY.BeginChange, m_RotateZ.BeginChange
        If Not Updating Then
            Dim obj = GetFirstObject()
            If obj IsNot Nothing Then
                BeginUndo("Rotate", obj, "Transform.Rotate")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Degrees from the boxes go through GetVectorDegrees, so the stored rotation stays in radians.
    ''' </summary>
    Private Sub m_RotateX_TextChanged(sender As Object, e As System.EventArgs) Handles m_RotateX.ValueChanged, m_RotateY.ValueChanged, m_RotateZ.ValueChanged
        If Not Updating AndAlso CType(sender, UIDragNumberBox).IsValueValid Then
            Dim obj = GetFirstObject()
            If obj IsNot Nothing Then
                obj.Transform.Rotate = GetVectorDegrees(obj.Transform.Rotate, m_RotateX, m_RotateY, m_RotateZ)
                CommitUndo()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as location; the X and Y minimum of 1 set in the constructor limits the values
    ''' that arrive here.
    ''' </summary>
    Private Sub m_DimensionsX_TextChanged(sender As Object, e As System.EventArgs) Handles m_DimensionsX.ValueChanged, m_DimensionsY.ValueChanged, m_DimensionsZ.ValueChanged
        If Not Updating AndAlso CType(sender, UIDragNumberBox).IsValueValid Then
            Dim obj = GetFirstObject()
            If obj IsNot Nothing Then
                obj.Dimensions = GetVector(obj.Dimensions, m_DimensionsX, m_DimensionsY, m_DimensionsZ)
                CommitUndo()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Undo is added only when the chosen type differs from the current one. A full UpdateUI
    ''' follows, so the gallery text and all groups reflect the new geometry.
    ''' </summary>
    Private Sub m_Geometry_SelectedIndexChanged(sender As Object, e As EventArgs) Handles m_Geometry.SelectedIndexChanged
        If Not Updating Then
            Dim obj = GetFirstObject()
            If obj IsNot Nothing Then
                Dim type = CType(m_Geometry.SelectedItem.Tag, GraphicsEngine.GraphicsGeometryType)
                If obj.Geometry.Type <> type Then
                    AddUndo("Geometry", obj, "Geometry.Type")
                    obj.Geometry.Type = type
                    UpdateUI()
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Sets both radii to zero in one undoable step, and an already-zero radius adds no undo entry.
    ''' UpdateUI then writes 0 into both boxes while Updating is set, so their ValueChanged handler
    ''' does nothing.
    ''' </summary>
    Private Sub m_RadiusReset_Click(sender As Object, e As EventArgs) Handles m_RadiusReset.Click
        If Not Updating Then
            Dim obj = GetFirstObject()
            If obj IsNot Nothing AndAlso TypeOf (obj) Is GraphicsEngine.RadiusObjectBase Then
                Dim rad As GraphicsEngine.RadiusObjectBase = obj

                If rad.Radius <> GraphicsEngine.GraphicsVector2.Zero Then
                    AddUndo("RadiusReset", obj)
                    rad.Radius = GraphicsEngine.GraphicsVector2.Zero
                    UpdateUI()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The sender decides which radius changes. CommitUndo runs even when that box is invalid, and
    ''' in that case the radius is left as it was.
    ''' </summary>
    Private Sub m_RadiusX_TextChanged(sender As Object, e As EventArgs) Handles m_RadiusX.ValueChanged, m_RadiusY.ValueChanged
        If Not Updating Then
            Dim obj = GetFirstObject()
            If obj IsNot Nothing AndAlso TypeOf (obj) Is GraphicsEngine.RadiusObjectBase Then
                Dim rad As GraphicsEngine.RadiusObjectBase = obj
                Dim txt As UIDragNumberBox = sender
                If txt Is m_RadiusX Then
                    If txt.IsValueValid Then rad.RadiusX = txt.Value

                Else
                    If txt.IsValueValid Then rad.RadiusY = txt.Value

                End If
                CommitUndo()
            End If
        End If
    End Sub

    ''' <summary>
    ''' One handler serves three ticker controls and tells them apart by sender; the last branch is
    ''' the speed wrapper. Each branch adds undo only when the new value differs, so selecting the
    ''' current entry again records nothing.
    ''' </summary>
    Private Sub m_TickerDirection_SelectedIndexChanged(sender As Object, e As EventArgs) Handles m_TickerDirection.SelectedIndexChanged,
                                                                                                m_TickerType.SelectedIndexChanged,
                                                                                                m_TickerSpeed.ValueChanged
        If Not Updating Then
            Dim obj = GetFirstObject()
            If obj IsNot Nothing AndAlso TypeOf obj Is GraphicsEngine.TickerObject Then
                Dim t As GraphicsEngine.TickerObject = obj
                If sender Is m_TickerDirection Then
                    Dim d = CType(UIHelper.GetEnumFromCombo(m_TickerDirection, t.TickerDirection), GraphicsEngine.GraphicsTickerDirection)
                    If t.TickerDirection <> d Then
                        AddUndo("滚动方向", t, "Direction")
                        t.TickerDirection = d
                    End If
                ElseIf sender Is m_TickerType Then
                    Dim ttype = CType(UIHelper.GetEnumFromCombo(m_TickerType, t.TickerType), GraphicsEngine.GraphicsTickerType)
                    If t.TickerType <> ttype Then
                        AddUndo("滚动类型", t, "Type")
                        t.TickerType = ttype
                    End If
                Else
                    ' Speed text that does not parse as a Single is ignored, with no undo and no
                    ' change.
                    Dim tspeed As Single = 0.0
                    If Single.TryParse(m_TickerSpeed.Value, tspeed) AndAlso t.TickerSpeed <> tspeed Then
                        AddUndo("滚动速度", t, "速度")
                        t.TickerSpeed = tspeed
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the chosen size mode with an undo entry only when it differs from the image's
    ''' current mode.
    ''' </summary>
    Private Sub m_ImageSize_SelectedIndexChanged(sender As Object, e As EventArgs) Handles m_ImageSize.SelectedIndexChanged
        If Not Updating Then
            Dim obj = GetFirstObject()
            If obj IsNot Nothing AndAlso TypeOf obj Is GraphicsEngine.ImageObject Then
                Dim img As GraphicsEngine.ImageObject = obj
                Dim m = CType(UIHelper.GetEnumFromCombo(m_ImageSize, img.SizeMode), GraphicsEngine.GraphicsBitmapSizeMode)

                If m <> img.SizeMode Then
                    AddUndo("图像缩放模式", img, "SizeMode")
                    img.SizeMode = m
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the chosen compositing mode with an undo entry only when it differs from the current
    ''' one.
    ''' </summary>
    Private Sub m_CompositingMode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles m_CompositingMode.SelectedIndexChanged
        If Not Updating Then
            Dim obj = GetFirstObject()
            If obj IsNot Nothing Then
                Dim m = CType(UIHelper.GetEnumFromCombo(m_CompositingMode, obj.CompositingMode), GraphicsEngine.GraphicsCompositingMode)

                If m <> obj.CompositingMode Then
                    AddUndo("CompositingMode", obj, "CompositingMode")
                    obj.CompositingMode = m
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Changing the anchor also re-expresses the location: it is converted with ConvertToAnchored
    ''' under the old anchor, then with ConvertFromAnchored under the new one, using the current
    ''' dimensions, all inside one undo scope.
    ''' </summary>
    Private Sub m_Anchor_SelectedIndexChanged(sender As Object, e As EventArgs) Handles m_Anchor.SelectedIndexChanged
        If Not Updating Then
            Dim obj = GetFirstObject()
            If obj IsNot Nothing Then
                Dim m = CType(UIHelper.GetEnumFromCombo(m_Anchor, obj.Anchor), GraphicsEngine.GraphicsAnchor)

                If m <> obj.Anchor Then
                    Using CreateUndo("Anchor")
                        ' The conversion needs the old anchor, so obj.Anchor is assigned only
                        ' after the new location has been stored.
                        Dim v = obj.Location
                        GraphicsEngine.GraphicsObject.ConvertToAnchored(v, obj.Dimensions, obj.Anchor)
                        GraphicsEngine.GraphicsObject.ConvertFromAnchored(v, obj.Dimensions, m)
                        obj.Location = v
                        obj.Anchor = m
                    End Using
                    ' The location boxes show the re-expressed location.
                    OnObjectsEdited()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shared by the ribbon button and the context-menu item. It passes the composition and the
    ''' bitmap to BrowseBitmap, and no undo is recorded here.
    ''' </summary>
    Private Sub m_ImageBrowse_Click(sender As Object, e As EventArgs) Handles m_ImageBrowse.Click, m_ImageBrowseMenu.Click
        If Not Updating Then
            Dim obj = GetFirstObject()
            If obj IsNot Nothing AndAlso TypeOf obj Is GraphicsEngine.ImageObject Then
                Dim img As GraphicsEngine.ImageObject = obj
                D2DEngine.UIGraphicsHelper.BrowseBitmap(obj.OwnerComposition, img.Bitmap)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Refilling on every opening keeps the entries in step with the objects at that moment.
    ''' </summary>
    Private Sub m_BoundingSource_DropDown(sender As Object, e As EventArgs) Handles m_BoundingSource.DropDown
        FillObjectMenu(m_BoundingSource, AddressOf BoundingItemClick)
    End Sub

    ''' <summary>
    ''' The entry with the none label clears the bounding object, and any other entry's text becomes
    ''' the name of the object to follow. The change happens inside an XML undo scope, and the
    ''' drop-down text is updated to match.
    ''' </summary>
    Private Sub BoundingItemClick(sender As Object, e As EventArgs)
        Dim btn As C1.Win.C1Ribbon.RibbonButton = sender
        Dim obj = GetFirstObject()
        If obj IsNot Nothing Then
            Using CreateUndoXML("边界框")
                If btn.Text = "无" Then
                    obj.Bounding.Object = Nothing
                Else
                    obj.Bounding.Object = btn.Text
                End If

                m_BoundingSource.Text = btn.Text
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Reads the padding into r, changes the one edge that matches the sender, and assigns r back
    ''' to Padding. For example, padding X0 2, X1 3, Y0 4, Y1 5 with the X1 box set to 8 gives 2, 8,
    ''' 4, 5.
    ''' </summary>
    Private Sub m_BoundX0_ValueChanged(sender As Object, e As System.EventArgs) Handles m_BoundX0.ValueChanged, m_BoundX1.ValueChanged, m_BoundY0.ValueChanged, m_BoundY1.ValueChanged
        If Not Updating Then
            Dim obj = GetFirstObject()
            If obj IsNot Nothing Then
                Dim txt As UIDragNumberBox = sender
                If txt.IsValueValid Then
                    Dim b = obj.Bounding
                    If b IsNot Nothing Then
                        Dim r = b.Padding
                        If txt Is m_BoundX0 Then
                            r.X0 = txt.Value
                        ElseIf txt Is m_BoundX1 Then
                            r.X1 = txt.Value
                        ElseIf txt Is m_BoundY0 Then
                            r.Y0 = txt.Value
                        ElseIf txt Is m_BoundY1 Then
                            r.Y1 = txt.Value
                        End If
                        b.Padding = r
                        CommitUndo()
                    End If

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens a padding undo entry on the first object, which the padding ValueChanged handler
    ''' commits.
    ''' </summary>
    Private Sub m_BoundX0_BeginChange(sender As Object, e As System.EventArgs) Handles m_BoundX0.BeginChange, m_BoundX1.BeginChange, m_BoundY0.BeginChange, m_BoundY1.BeginChange
        If Not Updating Then
            Dim obj = GetFirstObject()
            If obj IsNot Nothing Then
                BeginUndo("BoundingPadding", obj, "Bounding.Padding")
            End If
        End If
    End Sub
End Class
