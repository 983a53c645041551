' Binds one ribbon tab's controls to the visual effects of the first selected graphics object:
' skew, opacity, reflection, shadow, flips, mask and crop. The constructor fills the two galleries
' with preset GraphicsEffectProperties kept in each item's Tag, renders a thumbnail per preset,
' and then calls UpdateUI. UpdateUI copies the object's state into the controls between
' BeginUpdate and EndUpdate, and every write-back handler exits while Updating is set, so that
' refresh never edits the object. Edits are recorded for undo before they change anything, and
' every change to an object's Effects list happens under a SyncLock on its SyncRoot.
Imports GraphicsEngine
Imports GraphicsUI
Imports C1.Win.C1Ribbon

Public Class UIEffectsManager : Inherits UIManagerBase

    Private WithEvents m_SkewX As UITrackTextBar
    Private WithEvents m_SkewY As UITrackTextBar
    Private WithEvents m_ReflectionGallery As C1.Win.C1Ribbon.RibbonGallery
    Private WithEvents m_ShadowGallery As C1.Win.C1Ribbon.RibbonGallery
    Private WithEvents m_FlipVertical As C1.Win.C1Ribbon.RibbonCheckBox
    Private WithEvents m_FlipHorizontal As C1.Win.C1Ribbon.RibbonCheckBox
    Private WithEvents m_Mask As C1.Win.C1Ribbon.RibbonMenu
    Private WithEvents m_Opacity As UITrackTextBar
    Private WithEvents m_CropX1 As UITrackTextBar
    Private WithEvents m_CropX0 As UITrackTextBar
    Private WithEvents m_CropY0 As UITrackTextBar
    Private WithEvents m_CropY1 As UITrackTextBar
    Private WithEvents m_CropFeather As UITrackTextBar
    Private WithEvents m_CropReset As C1.Win.C1Ribbon.RibbonButton
    Private WithEvents m_SkewReset As C1.Win.C1Ribbon.RibbonButton
    ''' <summary>
    ''' Enabled only while a non-layer object is selected, as decided in UpdateUI.
    ''' </summary>
    Private m_Tab As C1.Win.C1Ribbon.RibbonTab
    Private m_Preview As GraphicsEngine.GraphicsPreview
    ''' <summary>
    ''' Scale between the stored fractions (opacity, crop edges in the range 0 to 1) and the track
    ''' bars' 0 to 100 range. For example, a crop edge of 0.2 shows as 20.
    ''' </summary>
    Private Const CROP_MAX As Single = 100
    ''' <summary>
    ''' The crop array must hold at least four bars, in the order X0, X1, Y0, Y1. The galleries must
    ''' be filled before CreatePreviews runs, because it reads each item's Tag.
    ''' </summary>
    Public Sub New(ByVal p As GraphicsEngine.GraphicsPreview, ByVal t As RibbonTab, ByVal skewX As UITrackBarControlHost, ByVal skewY As UITrackBarControlHost, ByVal reflectionGallery As RibbonGallery, ByVal shadowGallery As RibbonGallery, ByVal flipVertical As RibbonCheckBox, ByVal flipHorizontal As RibbonCheckBox, ByVal mask As RibbonMenu, ByVal opacity As UITrackBarControlHost, ByVal crop() As UITrackTextBar, ByVal cropFeather As UITrackTextBar, ByVal cropReset As RibbonButton, ByVal skewReset As RibbonButton)
        m_Preview = p
        m_Tab = t
        m_SkewX = skewX.Control
        m_SkewY = skewY.Control
        m_Opacity = opacity.Control
        ConfigureTrackbar("X", m_SkewX, -45, 45)
        ConfigureTrackbar("Y", m_SkewY, -45, 45)
        ' The opacity bar gets an empty label and a zero title width, so no caption space is
        ' reserved.
        ConfigureTrackbar("", m_Opacity, 0, CROP_MAX, 0)
        m_SkewReset = skewReset
        m_CropReset = cropReset
        m_ReflectionGallery = reflectionGallery
        ' Any items already in the designer's gallery are dropped, so that the item indexes line
        ' up with the presets added here.
        m_ReflectionGallery.Items.Clear()
        ' Each preset differs only in Depth. UpdateUI matches the selected object back to a preset
        ' by exact Depth, so a depth not in this list selects nothing new.
        AddReflectionOption("无", 0.0F)
        AddReflectionOption("小", 0.25F)
        AddReflectionOption("一半", 0.5F)
        AddReflectionOption("完整", 1.0F)
        m_ShadowGallery = shadowGallery
        m_ShadowGallery.Items.Clear()
        ' Each shadow preset is an offset plus a blur. Zero offset with blur gives a glow, and
        ' SetShadow treats zero offset with zero blur as no shadow.
        AddShadowOption("无", GraphicsVector2.Zero, 0)
        AddShadowOption("小发光", New GraphicsVector2(0, 0), 3)
        AddShadowOption("中发光", New GraphicsVector2(0, 0), 5)
        AddShadowOption("大发光", New GraphicsVector2(0, 0), 9)
        AddShadowOption("右下直角", New GraphicsVector2(5, 5), 0)
        AddShadowOption("右下圆角", New GraphicsVector2(5, 5), 3)
        AddShadowOption("左下直角", New GraphicsVector2(-5, 5), 0)
        AddShadowOption("左下圆角", New GraphicsVector2(-5, 5), 3)
        AddShadowOption("底部直角", New GraphicsVector2(0, 5), 0)
        AddShadowOption("底部圆角", New GraphicsVector2(0, 5), 3)
        AddShadowOption("顶部直角", New GraphicsVector2(0, -5), 0)
        AddShadowOption("顶部圆角", New GraphicsVector2(0, -5), 3)
        CreatePreviews()
        ' Puts a color picker in the shadow gallery's menu. Its color reaches SetColor and the
        ' shadow handler through GetColorUI.
        CreateColorPicker(m_ShadowGallery.MenuItems)
        m_FlipVertical = flipVertical
        m_FlipHorizontal = flipHorizontal
        m_Mask = mask
        m_CropX0 = crop(0)
        m_CropX1 = crop(1)
        m_CropY0 = crop(2)
        m_CropY1 = crop(3)
        m_CropFeather = cropFeather
        ConfigureTrackbar("X0", m_CropX0, 0, CROP_MAX, 20)
        ConfigureTrackbar("X1", m_CropX1, 0, CROP_MAX, 20)
        ConfigureTrackbar("Y0", m_CropY0, 0, CROP_MAX, 20)
        ConfigureTrackbar("Y1", m_CropY1, 0, CROP_MAX, 20)
        ConfigureTrackbar("Feather", m_CropFeather, 0, CROP_MAX, 50)
        UpdateUI()
    End Sub
    ''' <summary>
    ''' Called with the color picker's choice. It only recolors a shadow that already exists and
    ''' does not add one.
    ''' </summary>
    Protected Overrides Sub SetColor(ByVal c As ColorF, ByVal undo As Boolean)
        UpdateShadow(c)
    End Sub
    ''' <summary>
    ''' Reflection presets use Highlighted mode. GetEffect and SetReflection look the effect up by
    ''' the same type and mode pair.
    ''' </summary>
    Private Sub AddReflectionOption(ByVal szName As String, ByVal depth As Single)
        Dim ep As GraphicsEffectProperties = GraphicsEffectProperties.Defaults
        ep.Depth = depth
        ep.Type = GraphicsEffectType.Reflection
        ep.Mode = GraphicsEffectMode.Highlighted
        AddEffectOption(m_ReflectionGallery, szName, ep)
    End Sub
    ''' <summary>
    ''' Shadow presets are always black here. The real color is put in from the picker when a preset
    ''' is applied.
    ''' </summary>
    Private Sub AddShadowOption(ByVal szName As String, ByVal offset As GraphicsVector2, ByVal blur As Single)
        Dim ep As GraphicsEffectProperties = GraphicsEffectProperties.Defaults
        ep.Offset = offset
        ep.BlurAmount = blur
        ep.Type = GraphicsEffectType.Shadow
        ep.Mode = GraphicsEffectMode.Solid
        ep.Color = ColorF.Black
        AddEffectOption(m_ShadowGallery, szName, ep)
    End Sub
    ''' <summary>
    ''' The Tag carries the full properties. UpdateUI, the selection handlers and CreatePreviews all
    ''' read it back.
    ''' </summary>
    Private Sub AddEffectOption(ByVal g As RibbonGallery, ByVal szName As String, ByVal e As GraphicsEffectProperties)
        Dim rbi As RibbonItem = g.Items.Add(szName)
        rbi.Tag = e
    End Sub
    ''' <summary>
    ''' Each thumbnail comes from a temporary rectangle in the preview's composition, with the
    ''' preset applied and rendered through GetThumbnail. The rectangle is disposed after each item.
    ''' </summary>
    Private Sub CreatePreviews()
        m_ShadowGallery.ItemSize = New Size(128, 128)
        For Each rbi As RibbonGalleryItem In m_ShadowGallery.Items
            Using shp As New RectangleObject(m_Preview.Composition)
                shp.Dimensions = New GraphicsVector(64, 36, 0)
                ' The zero-offset, zero-blur preset adds no effect, so its thumbnail shows the
                ' plain rectangle.
                SetShadow(shp, rbi.Tag)
                Using str As System.IO.Stream = m_Preview.GetThumbnail(shp)
                    ' A copy, since an image read from a stream needs that stream open.
                    Using img As Image = Image.FromStream(str)
                        rbi.LargeImage = New Bitmap(img)
                    End Using
                End Using
            End Using
        Next
        m_ReflectionGallery.ItemSize = New Size(128, 128)
        For Each rbi As RibbonGalleryItem In m_ReflectionGallery.Items
            Using shp As New RectangleObject(m_Preview.Composition)
                ' Reflection thumbnails use a red-to-yellow 45-degree gradient on a smaller 48x27
                ' rectangle, which leaves room in the 128x128 cell for the reflection below it.
                shp.Fill.Type = GraphicsBrushType.LinearGradient
                shp.Fill.GradientAngle = 45
                shp.Fill.Stops.Clear()
                Dim st As New GraphicsGradientStop
                st.Position = 0
                st.Color = GraphicsEngine.ColorF.Red
                shp.Fill.Stops.Add(st)
                st = New GraphicsGradientStop
                st.Position = 1
                st.Color = GraphicsEngine.ColorF.Yellow
                shp.Fill.Stops.Add(st)
                shp.Dimensions = New GraphicsVector(48, 27, 0)
                SetReflection(shp, rbi.Tag)
                Using str As System.IO.Stream = m_Preview.GetThumbnail(shp)
                    ' A copy, since an image read from a stream needs that stream open.
                    Using img As Image = Image.FromStream(str)
                        rbi.LargeImage = New Bitmap(img)
                    End Using
                End Using
            End Using
        Next
    End Sub
    ''' <summary>
    ''' Maximum is set before Minimum. w is the width of the title label, in pixels.
    ''' </summary>
    Private Sub ConfigureTrackbar(ByVal name As String, ByVal s As UITrackTextBar, Optional ByVal min As Single = -45, Optional ByVal max As Single = 45, Optional ByVal w As Integer = 20)
        s.Label = name
        s.BackColor = Color.Transparent
        s.tbValue.BackColor = Color.FromArgb(250, 250, 250)
        s.Maximum = max
        s.Minimum = min
        s.lblTitle.Width = w
    End Sub
    ''' <summary>
    ''' Scans from the end so that removing an item never shifts an index still to be visited. It
    ''' keeps the highest-index match and removes every other match. For example, with [ShadowA,
    ''' Skew, ShadowB], i=2 returns ShadowB and i=0 removes ShadowA. So a lookup also leaves at most
    ''' one effect per type and mode. Returns Nothing for a null object or when nothing matches.
    ''' </summary>
    Private Function GetEffect(ByVal o As GraphicsObject, ByVal t As GraphicsEffectType, ByVal m As GraphicsEffectMode) As GraphicsEffect
        Dim ret As GraphicsEffect = Nothing
        If o IsNot Nothing Then
            SyncLock o.Effects.SyncRoot
                For i = o.Effects.Count - 1 To 0 Step -1
                    Dim z As GraphicsEffect = o.Effects(i)
                    If z.Type = t And z.Mode = m Then
                        If ret Is Nothing Then
                            ret = z
                        Else
                            o.Effects.Remove(z)
                        End If
                    End If
                Next
            End SyncLock
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Removes every effect with this type and mode. Callers use it before inserting one fresh
    ''' effect, so only one remains.
    ''' </summary>
    Private Sub RemoveEffects(ByVal o As GraphicsObject, ByVal t As GraphicsEffectType, ByVal m As GraphicsEffectMode)
        If o IsNot Nothing Then
            SyncLock o.Effects.SyncRoot
                For i = o.Effects.Count - 1 To 0 Step -1
                    Dim z As GraphicsEffect = o.Effects(i)
                    If z.Type = t And z.Mode = m Then
                        o.Effects.Remove(z)
                    End If
                Next
            End SyncLock
        End If
    End Sub
    Private Function GetEffect(ByVal o As GraphicsObject, ByVal p As GraphicsEffectProperties) As GraphicsEffect
        Return GetEffect(o, p.Type, p.Mode)
    End Function
    ''' <summary>
    ''' Refresh runs inside BeginUpdate and EndUpdate. The value setters below raise change events,
    ''' and those handlers exit while Updating is set.
    ''' </summary>
    Protected Overrides Sub UpdateUI()
        BeginUpdate()
        Dim o As GraphicsObject = Me.GetFirstObject
        ' Layer objects and an empty selection disable the whole tab, and the controls keep their
        ' old values.
        If o IsNot Nothing AndAlso Not TypeOf o Is LayerObject Then
            m_Tab.Enabled = True
            Dim ge As GraphicsEffect
            ge = GetEffect(o, GraphicsEffectType.Skew, GraphicsEffectMode.Unhighlighted)
            If ge IsNot Nothing Then
                m_SkewX.Value = ge.Angle.X
                m_SkewY.Value = ge.Angle.Y
            Else
                m_SkewX.Value = 0
                m_SkewY.Value = 0
            End If

            ' Maximum is set again before the value, so that a value up to 100 is always accepted.
            ' For example, an opacity of 0.4 shows as 40.
            m_Opacity.Maximum = 100
            m_Opacity.Value = o.Opacity * CROP_MAX

            ge = GetEffect(o, GraphicsEffectType.Reflection, GraphicsEffectMode.Highlighted)
            Dim ep As GraphicsEffectProperties = GraphicsEffectProperties.Defaults
            If ge IsNot Nothing Then
                ep = ge.ToProperties
            Else
                ' With no reflection, Depth 0 selects the preset that has zero depth.
                ep.Depth = 0
            End If
            For i = 0 To m_ReflectionGallery.Items.Count - 1
                Dim rbi As RibbonGalleryItem = m_ReflectionGallery.Items(i)
                Dim e As GraphicsEffectProperties = rbi.Tag
                ' The match uses exact Single equality against the preset depths. If nothing
                ' matches, SelectedIndex keeps whatever it held before.
                If e.Depth = ep.Depth Then
                    m_ReflectionGallery.SelectedIndex = i
                    Exit For
                End If
            Next
            ' The fallback text is used only when the gallery has no selection at all.
            If m_ReflectionGallery.SelectedItem IsNot Nothing Then
                m_ReflectionGallery.Text = m_ReflectionGallery.SelectedItem.Text
            Else
                m_ReflectionGallery.Text = "无"
            End If

            ge = GetEffect(o, GraphicsEffectType.Shadow, GraphicsEffectMode.Solid)
            ep = GraphicsEffectProperties.Defaults
            If ge IsNot Nothing Then
                ep = ge.ToProperties
            End If
            For i = 0 To m_ShadowGallery.Items.Count - 1
                Dim rbi As RibbonGalleryItem = m_ShadowGallery.Items(i)
                Dim e As GraphicsEffectProperties = rbi.Tag
                ' Shadows are matched by offset and blur only, because color is kept apart in the
                ' color picker.
                If e.Offset = ep.Offset And e.BlurAmount = ep.BlurAmount Then
                    m_ShadowGallery.SelectedIndex = i
                    Exit For
                End If
            Next
            ' With no shadow, the picker shows the Defaults color.
            SetColorUI(ep.Color)
            If m_ShadowGallery.SelectedItem IsNot Nothing Then
                m_ShadowGallery.Text = m_ShadowGallery.SelectedItem.Text
            Else
                m_ShadowGallery.Text = "无"
            End If

            ge = GetEffect(o, GraphicsEffectType.FlipVertical, GraphicsEffectMode.Unhighlighted)
            If ge IsNot Nothing Then
                m_FlipVertical.Checked = True
            Else
                m_FlipVertical.Checked = False
            End If
            ge = GetEffect(o, GraphicsEffectType.FlipHorizontal, GraphicsEffectMode.Unhighlighted)
            If ge IsNot Nothing Then
                m_FlipHorizontal.Checked = True
            Else
                m_FlipHorizontal.Checked = False
            End If
            ' An empty mask name shows the same text that MaskItemClick treats as clearing the
            ' mask.
            If String.IsNullOrEmpty(o.Mask.Object) Then
                m_Mask.Text = "无"
            Else
                m_Mask.Text = o.Mask.Object
            End If
            Dim c As GraphicsCrop = o.Crop
            Dim cr As GraphicsRange = c.GetProperty("Range").StaticValue
            Dim cf As GraphicsRange = c.GetProperty("Feather").StaticValue
            ' Range edges are stored as fractions and shown scaled by CROP_MAX.
            m_CropX0.Value = cr.X0 * CROP_MAX
            m_CropX1.Value = cr.X1 * CROP_MAX
            m_CropY0.Value = cr.Y0 * CROP_MAX
            m_CropY1.Value = cr.Y1 * CROP_MAX
            ' Feather is shown unscaled and only X0 is read, since the crop handler always writes
            ' the same value to all four sides.
            m_CropFeather.Value = cf.X0


        Else
            m_Tab.Enabled = False
        End If
        EndUpdate()
    End Sub
    ''' <summary>
    ''' The bar's 0 to 100 value is divided back into a fraction. For example, 40 gives an opacity
    ''' of 0.4.
    ''' </summary>
    Private Sub m_Opacity_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Opacity.ValueChanged
        If Me.Updating = True Then Exit Sub
        Dim o As GraphicsObject = Me.GetFirstObject
        If o IsNot Nothing Then
            o.Opacity = m_Opacity.Value / 100
        End If
    End Sub
    ''' <summary>
    ''' BeginChange fires once at the start of a drag, so a whole drag gives one undo step rather
    ''' than one per value.
    ''' </summary>
    Private Sub m_Opacity_BeginChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Opacity.BeginChange
        AddUndo("Opacity")
    End Sub
    ''' <summary>
    ''' Undo and refresh happen only when a skew effect exists with a nonzero angle, so a click with
    ''' nothing to reset records nothing.
    ''' </summary>
    Private Sub m_SkewReset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_SkewReset.Click
        Dim o As GraphicsObject = Me.GetFirstObject
        If o IsNot Nothing Then
            Dim p As GraphicsEffectProperties = GraphicsEffectProperties.Defaults
            p.Type = GraphicsEffectType.Skew
            p.Mode = GraphicsEffectMode.Unhighlighted
            Dim ge As GraphicsEffect = GetEffect(o, p)
            If ge IsNot Nothing AndAlso ge.Angle <> GraphicsVector2.Zero Then
                AddUndo("SkewReset")
                ge.Angle = GraphicsVector2.Zero
                UpdateUI()
            End If
        End If
    End Sub
    ''' <summary>
    ''' One handler serves both bars and always rebuilds the angle from both of them, so moving one
    ''' axis keeps the other.
    ''' </summary>
    Private Sub m_SkewX_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_SkewY.ValueChanged, m_SkewX.ValueChanged

        If Me.Updating = True Then Exit Sub
        Dim o As GraphicsObject = Me.GetFirstObject
        If o IsNot Nothing Then
            ' The lock is taken here and again inside GetEffect. Monitor locks are reentrant on
            ' the same thread, so the nested lock does not block.
            SyncLock o.Effects.SyncRoot
                Dim p As GraphicsEffectProperties = GraphicsEffectProperties.Defaults
                p.Type = GraphicsEffectType.Skew
                p.Mode = GraphicsEffectMode.Unhighlighted
                p.Angle = New GraphicsVector2(m_SkewX.Value, m_SkewY.Value)
                Dim ge As GraphicsEffect = GetEffect(o, p)

                ' Both angles at zero remove the skew effect instead of storing a no-op effect.
                If p.Angle.X = 0 And p.Angle.Y = 0 Then
                    If ge IsNot Nothing Then
                        o.Effects.Remove(ge)
                    End If
                Else
                    If ge Is Nothing Then
                        ge = New GraphicsEffect(o.OwnerComposition)
                        ' A new skew effect goes at index 0, at the front of the effect list, the
                        ' same as shadows and flips.
                        o.Effects.Insert(0, ge)
                    End If

                    ge.FromProperties(p)
                End If
            End SyncLock
        End If
    End Sub
    Private Sub m_SkewX_BeginChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_SkewY.BeginChange, m_SkewX.BeginChange
        AddUndo("倾斜")
    End Sub
    Private Sub m_ReflectionGallery_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_ReflectionGallery.SelectedIndexChanged
        If Me.Updating Then Exit Sub

        Dim o As GraphicsObject = Me.GetFirstObject
        If o IsNot Nothing Then
            ' Disposing the undo scope after the change ends the undo step.
            Using u = CreateUndoXML("倒影")
                Dim rbi As RibbonGalleryItem = m_ReflectionGallery.SelectedItem
                Dim ep As GraphicsEffectProperties = rbi.Tag
                SetReflection(o, ep)
                m_ReflectionGallery.Text = rbi.Text
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Depth 0 means no reflection, so any existing one is removed. Otherwise the single reflection
    ''' effect is created if missing, and it is appended at the end of the list instead of the
    ''' front.
    ''' </summary>
    Private Sub SetReflection(ByVal o As GraphicsObject, ByVal d As GraphicsEffectProperties)
        Dim ge As GraphicsEffect = GetEffect(o, d)
        SyncLock o.Effects.SyncRoot
            If d.Depth = 0 Then
                If ge IsNot Nothing Then
                    o.Effects.Remove(ge)
                End If
            Else
                If ge Is Nothing Then
                    ge = New GraphicsEffect(o.OwnerComposition)
                    o.Effects.Add(ge)
                End If
                ge.FromProperties(d)
            End If
        End SyncLock
    End Sub
    Private Sub m_ShadowGallery_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_ShadowGallery.SelectedIndexChanged
        If Me.Updating Then Exit Sub
        ' The preset's offset and blur are combined with the color currently in the picker.
        Using u = CreateUndoXML("阴影")
            SetShadow(GetColorUI)
        End Using
    End Sub
    Private Sub SetShadow(ByVal c As ColorF)
        Dim o As GraphicsObject = Me.GetFirstObject
        Dim rbi As RibbonGalleryItem = m_ShadowGallery.SelectedItem
        ' The Tag preset's black color is replaced by the given color before it is applied.
        Dim ep As GraphicsEffectProperties = rbi.Tag
        ep.Color = c
        SetShadow(o, ep)
        m_ShadowGallery.Text = rbi.Text
    End Sub
    Private Sub UpdateShadow(ByVal c As ColorF)
        Dim o As GraphicsObject = Me.GetFirstObject
        If o IsNot Nothing Then
            Dim ge As GraphicsEffect = GetEffect(o, GraphicsEffectType.Shadow, GraphicsEffectMode.Solid)
            If ge IsNot Nothing Then
                ge.Color = c
            End If
        End If
    End Sub
    ''' <summary>
    ''' Removes every solid shadow first, then inserts a new one at the front only if it has an
    ''' offset or a blur. For example, a glow preset (offset 0,0, blur 3) is added, while 0,0 with
    ''' blur 0 leaves the object with no shadow. CreatePreviews also calls this on temporary
    ''' rectangles.
    ''' </summary>
    Private Sub SetShadow(ByVal o As GraphicsObject, ByVal d As GraphicsEffectProperties)
        SyncLock o.Effects.SyncRoot
            RemoveEffects(o, GraphicsEffectType.Shadow, GraphicsEffectMode.Solid)
            If d.Offset <> GraphicsVector2.Zero Or d.BlurAmount <> 0 Then
                Dim ge As GraphicsEffect = New GraphicsEffect(o.OwnerComposition)
                ge.Type = GraphicsEffectType.Shadow
                ge.Mode = GraphicsEffectMode.Solid
                ge.Color = d.Color
                ge.BlurAmount = d.BlurAmount
                ge.Offset = d.Offset
                o.Effects.Insert(0, ge)
            End If
        End SyncLock
    End Sub
    Private Sub m_FlipVertical_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_FlipVertical.CheckedChanged, m_FlipHorizontal.CheckedChanged
        ' Both flip checkboxes share this handler. The sender decides whether the vertical or the
        ' horizontal flip type is changed.
        Dim chk As RibbonCheckBox = sender
        If Me.Updating Then Exit Sub
        Using p = CreateUndoXML("翻转")
            Dim t As GraphicsEffectType = GraphicsEffectType.FlipVertical
            If System.Object.ReferenceEquals(sender, m_FlipHorizontal) Then
                t = GraphicsEffectType.FlipHorizontal
            End If
            Dim o As GraphicsObject = Me.GetFirstObject
            If o IsNot Nothing Then
                SyncLock o.Effects.SyncRoot
                    ' Removing before adding keeps at most one flip effect of each type, whatever
                    ' the old state was.
                    RemoveEffects(o, t, GraphicsEffectMode.Unhighlighted)
                    If chk.Checked = True Then
                        Dim ge As GraphicsEffect = New GraphicsEffect(o.OwnerComposition)
                        ge.Type = t
                        ge.Mode = GraphicsEffectMode.Unhighlighted
                        o.Effects.Insert(0, ge)
                    End If
                End SyncLock
            End If
        End Using
    End Sub
    ''' <summary>
    ''' The menu is rebuilt every time it opens, so it lists the objects present at that moment.
    ''' Each entry calls MaskItemClick.
    ''' </summary>
    Private Sub m_Mask_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Mask.DropDown
        Me.FillObjectMenu(m_Mask, AddressOf Me.MaskItemClick)
    End Sub
    Private Sub MaskItemClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim rbb As RibbonButton = sender
        Dim o As GraphicsObject = Me.GetFirstObject
        If o IsNot Nothing Then
            Using u = CreateUndoXML("遮罩")
                ' The entry's text is taken as the mask object's name. The special no-mask text
                ' clears the mask to Nothing.
                If rbb.Text = "无" Then
                    o.Mask.Object = Nothing
                Else
                    o.Mask.Object = rbb.Text
                End If
                m_Mask.Text = rbb.Text
            End Using
        End If
    End Sub

    Private Sub m_CropReset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_CropReset.Click
        Dim o As GraphicsObject = Me.GetFirstObject
        If o IsNot Nothing Then
            Dim c As GraphicsCrop = o.Crop
            Dim rangeProperty As GraphicsProperty = c.GetProperty("Range")
            Dim featherProperty As GraphicsProperty = c.GetProperty("Feather")
            Dim range As GraphicsRange = CType(rangeProperty.StaticValue, GraphicsRange)
            Dim rangeDefault As GraphicsRange = CType(rangeProperty.DefaultValue, GraphicsRange)
            Dim feather As GraphicsRange = CType(featherProperty.StaticValue, GraphicsRange)
            Dim featherDefault As GraphicsRange = CType(featherProperty.DefaultValue, GraphicsRange)
            ' Only a crop that differs from its defaults records an undo step and writes the
            ' defaults back through each property's Value.
            If range <> rangeDefault Or feather <> featherDefault Then
                AddUndo("CropReset")
                rangeProperty.Value = rangeDefault
                featherProperty.Value = featherDefault
                UpdateUI()
            End If
        End If

    End Sub
    ''' <summary>
    ''' Shared by the four edge bars and the feather bar. The edge bars scale by CROP_MAX, so a
    ''' value of 25 sets that edge to 0.25. The other three edges come from the current static
    ''' range, so they stay unchanged.
    ''' </summary>
    Private Sub m_CropX0_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_CropX1.ValueChanged, m_CropY0.ValueChanged, m_CropY1.ValueChanged, m_CropX0.ValueChanged, m_CropFeather.ValueChanged
        If Me.Updating = True Then Exit Sub
        Dim o As GraphicsObject = Me.GetFirstObject
        If o IsNot Nothing Then
            Dim ts As UITrackTextBar = sender
            Dim v As Single = ts.Value / CROP_MAX
            Dim c As GraphicsCrop = o.Crop
            Dim cr As GraphicsRange = c.GetProperty("Range").StaticValue
            If System.Object.ReferenceEquals(ts, m_CropX0) Then
                cr.X0 = v
            ElseIf System.Object.ReferenceEquals(ts, m_CropX1) Then
                cr.X1 = v
            ElseIf System.Object.ReferenceEquals(ts, m_CropY0) Then
                cr.Y0 = v
            ElseIf System.Object.ReferenceEquals(ts, m_CropY1) Then
                cr.Y1 = v
            Else
                ' Feather is not scaled. The same value goes to all four sides, and the sub exits
                ' early so that Range is not written again.
                v = ts.Value
                Dim cf As GraphicsRange = c.GetProperty("Feather").StaticValue
                cf.X0 = v
                cf.X1 = v
                cf.Y0 = v
                cf.Y1 = v
                c.Feather = cf
                Exit Sub
            End If
            c.Range = cr
        End If
    End Sub
    Private Sub m_CropX0_BeginChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_CropX1.BeginChange, m_CropY0.BeginChange, m_CropY1.BeginChange, m_CropX0.BeginChange, m_CropFeather.BeginChange
        AddUndo("裁剪")
    End Sub
    ''' <summary>
    ''' Refreshes the recent colors in the picker that the constructor added to this gallery's menu,
    ''' each time the gallery opens.
    ''' </summary>
    Private Sub m_ShadowGallery_DropDown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_ShadowGallery.DropDown
        UpdateRecentColors()
    End Sub
End Class
