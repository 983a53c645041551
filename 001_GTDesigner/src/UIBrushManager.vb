''' <summary>
''' Keeps a ribbon brush menu, and in stroke mode the stroke thickness, dash style and corner style
''' combos, in step with the first selected graphics object. It also writes user edits back to that
''' object inside undo scopes. UpdateBrushUI is the hub: it re-reads the selection into m_Brush,
''' m_Stroke and m_Fill and refreshes every control, and every edit path calls it again once the
''' brush type changes. Gradient and bitmap edits run through modal dialogs whose Applied events are
''' caught while the form is held in a WithEvents field. The constructor picks fill or stroke mode
''' by whether a thickness combo is passed in.
''' </summary>
Public Class UIBrushManager : Inherits UIManagerBase

    ''' <summary>
    ''' Assigned only at the end of the constructor, once all its items are built; UpdateBrushUI
    ''' reads its Text and SmallImage.
    ''' </summary>
    Private WithEvents m_Menu As C1.Win.C1Ribbon.RibbonMenu
    Private WithEvents m_Transparent, m_Gradient, m_Bitmap As C1.Win.C1Ribbon.RibbonButton
    ''' <summary>
    ''' Non-Nothing only in stroke mode, and IsStroke depends on that.
    ''' </summary>
    Private WithEvents m_StrokeThickness As RibbonComboWrapper
    Private WithEvents m_StrokeStyle As C1.Win.C1Ribbon.RibbonComboBox
    Private WithEvents m_GradientForm As frmGradient
    Private WithEvents m_CornerStyle As C1.Win.C1Ribbon.RibbonComboBox

    ''' <summary>
    ''' The brush being edited: the stroke brush in stroke mode, otherwise the fill. UpdateBrushUI
    ''' clears it and sets it again from the selection, so Nothing means the first selected object
    ''' has no brush of the kind this manager handles.
    ''' </summary>
    Private m_Brush As GraphicsEngine.GraphicsBrush
    Private m_Stroke As GraphicsEngine.StrokeObjectBase
    Private m_Fill As GraphicsEngine.BrushObjectBase

    ''' <summary>
    ''' Set only while the bitmap dialog is open, so its Applied event reaches m_BitmapForm_Applied.
    ''' </summary>
    Private WithEvents m_BitmapForm As frmBitmap
    Private WithEvents m_ShowBrush As ToolStripItem

    ''' <summary>
    ''' Cached after the first successful lookup; a failed lookup stays Nothing and is tried again
    ''' on the next click.
    ''' </summary>
    Private m_BrushAccess As AccessibleObject
    Private m_HomeAccess As AccessibleObject

    ''' <summary>
    ''' Stroke mode is fixed at construction by passing a thickness combo, and it decides whether
    ''' UpdateBrushUI looks for stroke objects or fill objects.
    ''' </summary>
    Protected ReadOnly Property IsStroke As Boolean
        Get
            Return m_StrokeThickness IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Opens the brush menu from the context menu item by driving the ribbon through accessibility.
    ''' It first triggers the default action of the element named "rHome", then that of the element
    ''' named like this menu. Either step is skipped if its element is not found.
    ''' </summary>
    Private Sub m_ShowBrush_Click(sender As Object, e As EventArgs) Handles m_ShowBrush.Click
        If m_HomeAccess Is Nothing Then
            m_HomeAccess = UIHelper.FindAccessibleObject(m_Menu.Ribbon.AccessibilityObject, "rHome")
        End If
        If m_HomeAccess IsNot Nothing Then
            m_HomeAccess.DoDefaultAction()
        End If

        If m_BrushAccess Is Nothing Then
            m_BrushAccess = UIHelper.FindAccessibleObject(m_Menu.Ribbon.AccessibilityObject, m_Menu.Name)
        End If
        If m_BrushAccess IsNot Nothing Then
            m_BrushAccess.DoDefaultAction()
        End If
    End Sub

    Protected Overrides Sub UpdateUI()
        UpdateBrushUI()
        MyBase.UpdateUI()
    End Sub

    Public Overrides Sub SetupContextMenu(ctx As ContextMenuStrip)
        ' m_StrokeStyle is assigned only in stroke mode, so this branch adds the fill label after
        ' a separator, and the other branch adds the stroke label.
        If m_StrokeStyle Is Nothing Then
            ctx.Items.Add("-")
            m_ShowBrush = ctx.Items.Add("编辑填充")
        Else
            m_ShowBrush = ctx.Items.Add("编辑描边")
        End If
    End Sub

    ''' <summary>
    ''' In stroke mode the thickness list gets 0 to 15 in steps of 1, then 16 to 48 in steps of 2,
    ''' which makes 33 entries. The dash-style buttons carry the same labels that UpdateBrushUI and
    ''' m_StrokeStyle_TextChanged map to and from GraphicsDashStyle. The corner combo likewise gets
    ''' the two corner labels. In both modes the menu is cleared and refilled with the color picker,
    ''' a separator, and the transparent, gradient and bitmap buttons.
    ''' </summary>
    Public Sub New(ByVal mnu As C1.Win.C1Ribbon.RibbonMenu, ByVal strokeStyle As C1.Win.C1Ribbon.RibbonComboBox, ByVal strokeThickness As C1.Win.C1Ribbon.RibbonComboBox, ByVal groups As C1.Win.C1Ribbon.RibbonGroup(), ByVal cornerStyle As C1.Win.C1Ribbon.RibbonComboBox)
        m_Groups = groups
        With mnu
            .Items.Clear()
            If strokeThickness IsNot Nothing Then
                m_StrokeThickness = New RibbonComboWrapper(strokeThickness)
                For i = 0 To 15
                    m_StrokeThickness.ComboBox.Items.Add(i.ToString)
                Next
                For i = 16 To 48 Step 2
                    m_StrokeThickness.ComboBox.Items.Add(i.ToString)
                Next
            End If

            ' strokeStyle and cornerStyle are used only when strokeThickness is given, so in fill
            ' mode they are ignored even if passed.
            If strokeThickness IsNot Nothing Then
                m_StrokeStyle = strokeStyle

                Dim btn As New C1.Win.C1Ribbon.RibbonButton
                With btn
                    .Text = "实线"
                    .SmallImage = My.Resources.solid16
                    m_StrokeStyle.Items.Add(btn)
                End With
                btn = New C1.Win.C1Ribbon.RibbonButton
                With btn
                    .Text = "虚线"
                    .SmallImage = My.Resources.dash16
                    m_StrokeStyle.Items.Add(btn)
                End With
                btn = New C1.Win.C1Ribbon.RibbonButton
                With btn
                    .Text = "点线"
                    .SmallImage = My.Resources.dot16
                    m_StrokeStyle.Items.Add(btn)
                End With
                btn = New C1.Win.C1Ribbon.RibbonButton
                With btn
                    .Text = "点划线"
                    .SmallImage = My.Resources.dashdot16
                    m_StrokeStyle.Items.Add(btn)
                End With

                btn = New C1.Win.C1Ribbon.RibbonButton
                With btn
                    .Text = "双点划线"
                    .SmallImage = My.Resources.dashdotdot16
                    m_StrokeStyle.Items.Add(btn)
                End With

                m_CornerStyle = cornerStyle
                m_CornerStyle.Items.Add("圆角")
                m_CornerStyle.Items.Add("方形")
            End If
            CreateColorPicker(.Items)

            Dim sep As New C1.Win.C1Ribbon.RibbonSeparator
            .Items.Add(sep)

            m_Transparent = New C1.Win.C1Ribbon.RibbonButton
            With m_Transparent
                .Text = "透明"
                .SmallImage = My.Resources.transparent16
            End With
            .Items.Add(m_Transparent)
            m_Gradient = New C1.Win.C1Ribbon.RibbonButton
            With m_Gradient
                .Text = "渐变"
                .SmallImage = My.Resources.gradient16
            End With
            .Items.Add(m_Gradient)
            m_Bitmap = New C1.Win.C1Ribbon.RibbonButton
            With m_Bitmap
                .Text = "图片"
                .SmallImage = My.Resources.image16
            End With
            .Items.Add(m_Bitmap)
        End With
        m_Menu = mnu
        UpdateBrushUI()
    End Sub

    ''' <summary>
    ''' The undo scope is opened only when undo is True and closed through Dispose at the end, which
    ''' is why Using is not used here. Setting a color on a non-color brush also switches its type
    ''' to Color and refreshes the UI so the menu shows the color state.
    ''' </summary>
    Protected Overrides Sub SetColor(c As GraphicsEngine.ColorF, ByVal undo As Boolean)
        If m_Brush IsNot Nothing Then
            Dim mgr As GraphicsEngine.GraphicsEditorUndoMonitor = Nothing
            If (undo) Then mgr = CreateUndo("笔刷颜色")
            m_Brush.Color = c
            If m_Brush.Type <> GraphicsEngine.GraphicsBrushType.Color Then
                m_Brush.Type = GraphicsEngine.GraphicsBrushType.Color
                UpdateBrushUI()
            End If
            If mgr IsNot Nothing Then mgr.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' BeginUpdate/EndUpdate bracket the refresh; the change handlers below do nothing while
    ''' Updating is True, so filling the combos here records no undo steps.
    ''' </summary>
    Private Sub UpdateBrushUI()
        BeginUpdate()
        m_Fill = Nothing
        m_Brush = Nothing
        m_Stroke = Nothing
        ' Only the first selected object is looked at. In stroke mode it must be a
        ' StrokeObjectBase and in fill mode a BrushObjectBase; any other object, or no selection,
        ' turns the groups off and leaves all three fields Nothing.
        Dim obj = GetFirstObject()
        If obj IsNot Nothing Then
            If IsStroke Then
                If TypeOf obj Is GraphicsEngine.StrokeObjectBase Then
                    Dim stroke = DirectCast(obj, GraphicsEngine.StrokeObjectBase)
                    m_Stroke = stroke
                    m_Brush = stroke.StrokeBrush
                    SetGroups(True)
                Else
                    SetGroups(False)
                End If
            Else
                If TypeOf obj Is GraphicsEngine.BrushObjectBase Then
                    Dim b = DirectCast(obj, GraphicsEngine.BrushObjectBase)
                    m_Brush = b.Fill
                    m_Fill = b
                    SetGroups(True)
                Else
                    SetGroups(False)
                End If
            End If
        Else
            SetGroups(False)
        End If
        If m_Brush IsNot Nothing Then
            ' Alpha editing is turned on again only for solid color brushes; for gradient, bitmap
            ' and transparent brushes the menu just shows that type's label and icon.
            m_ColorPickerAlphaHost.Enabled = False
            Select Case m_Brush.Type
                Case GraphicsEngine.GraphicsBrushType.Color
                    m_Menu.Text = "Color"
                    m_Menu.SmallImage = My.Resources.color16b
                    SetColorUI(m_Brush.Color)
                    m_ColorPickerAlphaHost.Enabled = True
                Case GraphicsEngine.GraphicsBrushType.LinearGradient, GraphicsEngine.GraphicsBrushType.RadialGradient
                    m_Menu.Text = "渐变"
                    m_Menu.SmallImage = My.Resources.gradient16
                Case GraphicsEngine.GraphicsBrushType.Bitmap
                    m_Menu.Text = "图片"
                    m_Menu.SmallImage = My.Resources.image16
                Case GraphicsEngine.GraphicsBrushType.None
                    m_Menu.Text = "透明"
                    m_Menu.SmallImage = My.Resources.transparent16
            End Select
        End If
        ' m_Stroke is set only in stroke mode, so the thickness, dash and corner controls, which
        ' exist only then, are touched only when present.
        If m_Stroke IsNot Nothing Then
            m_StrokeThickness.Value = m_Stroke.StrokeThickness.ToString
            Select Case m_Stroke.StrokeStyle.DashStyle
                Case GraphicsEngine.GraphicsDashStyle.Solid
                    m_StrokeStyle.Text = "实线"
                Case GraphicsEngine.GraphicsDashStyle.Dash
                    m_StrokeStyle.Text = "虚线"
                Case GraphicsEngine.GraphicsDashStyle.DashDot
                    m_StrokeStyle.Text = "点划线"
                Case GraphicsEngine.GraphicsDashStyle.Dot
                    m_StrokeStyle.Text = "点线"
                Case GraphicsEngine.GraphicsDashStyle.DashDotDot
                    m_StrokeStyle.Text = "双点划线"
            End Select
            ' The corner combo is shown only for rectangles, whose CornerStyle it mirrors; for any
            ' other stroke object it is hidden.
            If TypeOf m_Stroke Is GraphicsEngine.RectangleObject Then
                Select Case DirectCast(m_Stroke, GraphicsEngine.RectangleObject).CornerStyle
                    Case GraphicsEngine.GraphicsCornerStyle.Round
                        m_CornerStyle.Text = "圆角"
                    Case GraphicsEngine.GraphicsCornerStyle.Square
                        m_CornerStyle.Text = "方形"
                End Select
                m_CornerStyle.Visible = True
            Else
                m_CornerStyle.Visible = False
            End If
        End If
        EndUpdate()
    End Sub

    ''' <summary>
    ''' The undo monitor is opened even when the type is already t, but the brush and the UI change
    ''' only on a real type change.
    ''' </summary>
    Private Sub SetType(t As GraphicsEngine.GraphicsBrushType)
        If m_Brush IsNot Nothing Then
            Using m As GraphicsEngine.GraphicsEditorUndoMonitor = CreateUndo("笔刷类型")
                If m_Brush.Type <> t Then
                    m_Brush.Type = t
                    UpdateBrushUI()
                End If
            End Using
        End If
    End Sub

    Private Sub m_Transparent_Click(sender As Object, e As EventArgs) Handles m_Transparent.Click
        SetType(GraphicsEngine.GraphicsBrushType.None)
    End Sub

    Private Sub m_Gradient_Click(sender As Object, e As EventArgs) Handles m_Gradient.Click
        ' A brush that is not yet a gradient opens the dialog as linear. For example, a Bitmap
        ' brush shows LinearGradient, while a RadialGradient brush keeps its type.
        If m_Brush Is Nothing Then Exit Sub
        Dim t = m_Brush.Type
        If t <> GraphicsEngine.GraphicsBrushType.LinearGradient And t <> GraphicsEngine.GraphicsBrushType.RadialGradient Then
            t = GraphicsEngine.GraphicsBrushType.LinearGradient
        End If
        Using frm As New frmGradient
            m_GradientForm = frm
            ' The brush type is converted to GraphicsGradientType by its numeric value.
            Dim gt As GraphicsEngine.GraphicsGradientType = CType(t, GraphicsEngine.GraphicsGradientType)
            UIHelper.FillComboFromEnum(frm.cboGradientType, gt, gt)
            Dim wrap As GraphicsEngine.GraphicsWrap = m_Brush.WrapX
            UIHelper.FillComboFromEnum(frm.cboWrap, wrap, wrap)
            ' A brush with no stops gets default stops so the dialog always has something to show.
            If m_Brush.Stops.Count = 0 Then m_Brush.CreateDefaultStops()
            frm.tAngle.Value = CInt(m_Brush.GradientAngle)
            Dim arr = frm.gStops.Items
            ' Stops at position 0 and 1 recolor the dialog's first and last items, and every stop
            ' in between is added as a new item. This fits a stop list whose ends already exist in
            ' gStops.
            With m_Brush.Stops
                For i = 0 To .Count - 1
                    Dim item As UIGradientItem = Nothing
                    Dim st = DirectCast(.Item(i), GraphicsEngine.GraphicsGradientStop)
                    If st.Position = 0 Then
                        item = arr(0)
                        item.Color = D2DEngine.GDIHelper.ToColor(st.Color)
                    ElseIf st.Position = 1 Then
                        item = arr(arr.Length - 1)
                        item.Color = D2DEngine.GDIHelper.ToColor(st.Color)
                    Else
                        item = New UIGradientItem(st.Position, D2DEngine.GDIHelper.ToColor(st.Color))
                        frm.gStops.Add(item)
                    End If
                Next
            End With

            frm.ShowDialog()

            ' Cleared after the modal dialog closes so later Applied events from a stale form are
            ' not handled.
            m_GradientForm = Nothing
        End Using
    End Sub

    ''' <summary>
    ''' Runs while the gradient dialog is still open. The stop list is rebuilt from the dialog items
    ''' in their order. The single wrap combo sets both WrapX and WrapY. The type is assigned last,
    ''' after stops, wrap and angle, so the brush turns into a gradient already fully set up. The UI
    ''' refresh comes after the XML undo scope has closed.
    ''' </summary>
    Private Sub m_GradientForm_Applied(sender As Object, e As EventArgs) Handles m_GradientForm.Applied
        Using mgr = CreateUndoXML("渐变")
            Dim f = m_GradientForm
            Dim t As GraphicsEngine.GraphicsGradientType
            t = CType(UIHelper.GetEnumFromCombo(f.cboGradientType, t), GraphicsEngine.GraphicsGradientType)

            m_Brush.Stops.Clear()
            Dim items = f.gStops.Items
            For Each i In items
                Dim st As New GraphicsEngine.GraphicsGradientStop
                st.Position = i.Position
                st.Color = D2DEngine.GDIHelper.FromColor(i.Color)
                m_Brush.Stops.Add(st)
            Next
            Dim w As GraphicsEngine.GraphicsWrap = m_Brush.WrapX
            m_Brush.WrapX = CType(UIHelper.GetEnumFromCombo(f.cboWrap, w), GraphicsEngine.GraphicsWrap)
            m_Brush.WrapY = CType(UIHelper.GetEnumFromCombo(f.cboWrap, w), GraphicsEngine.GraphicsWrap)
            m_Brush.GradientAngle = f.tAngle.Value
            m_Brush.Type = t
        End Using
        UpdateBrushUI()
    End Sub

    Private Sub m_Bitmap_Click(sender As Object, e As EventArgs) Handles m_Bitmap.Click
        If m_Brush IsNot Nothing Then
            Using f As New frmBitmap
                m_BitmapForm = f
                f.txtSource.Text = D2DEngine.UIGraphicsHelper.GetBitmapSource(m_Brush.Bitmap)
                UIHelper.FillComboFromEnum(f.cboSizeMode, m_Brush.BitmapSizeMode, m_Brush.BitmapSizeMode)
                UIHelper.FillComboFromEnum(f.cboWrapX, m_Brush.WrapX, m_Brush.WrapX)
                UIHelper.FillComboFromEnum(f.cboWrapY, m_Brush.WrapY, m_Brush.WrapY)
                f.txtScaleX.Text = m_Brush.BitmapScale.X
                f.txtScaleY.Text = m_Brush.BitmapScale.Y

                f.ShowDialog()
            End Using
        End If
    End Sub

    ''' <summary>
    ''' The undo step is recorded before any property changes. BitmapScale is written back only when
    ''' both scale fields parse, so a bad entry in either leaves the scale as it was. SetType then
    ''' opens its own undo monitor and refreshes the UI only if the brush was not already a Bitmap
    ''' brush.
    ''' </summary>
    Private Sub m_BitmapForm_Applied(sender As Object, e As EventArgs) Handles m_BitmapForm.Applied
        AddUndo("图片切换")
        Dim f = DirectCast(sender, frmBitmap)
        D2DEngine.UIGraphicsHelper.SetBitmapSource(m_Brush.Composition, m_Brush.Bitmap, f.txtSource.Text)
        m_Brush.BitmapSizeMode = CType(UIHelper.GetEnumFromCombo(f.cboSizeMode, m_Brush.BitmapSizeMode), GraphicsEngine.GraphicsSizeMode)
        m_Brush.WrapX = CType(UIHelper.GetEnumFromCombo(f.cboWrapX, m_Brush.WrapX), GraphicsEngine.GraphicsWrap)
        m_Brush.WrapY = CType(UIHelper.GetEnumFromCombo(f.cboWrapY, m_Brush.WrapY), GraphicsEngine.GraphicsWrap)
        Dim p = m_Brush.BitmapScale
        If GraphicsEngine.GraphicsXML.SingleTryParse(f.txtScaleX.Text, p.X) AndAlso GraphicsEngine.GraphicsXML.SingleTryParse(f.txtScaleY.Text, p.Y) Then
            m_Brush.BitmapScale = p
        End If
        SetType(GraphicsEngine.GraphicsBrushType.Bitmap)
    End Sub

    ''' <summary>
    ''' Text that does not parse as a Single, such as an empty field, is ignored and no undo step is
    ''' made; otherwise every committed value goes through its own undo scope.
    ''' </summary>
    Private Sub m_StrokeThickness_TextChanged(sender As Object, e As EventArgs) Handles m_StrokeThickness.ValueChanged
        If Not Me.Updating AndAlso m_Stroke IsNot Nothing Then
            Dim th As Single = 0
            If Single.TryParse(m_StrokeThickness.Value, th) Then
                Using m As GraphicsEngine.GraphicsEditorUndoMonitor = CreateUndo("描边粗细")
                    m_Stroke.StrokeThickness = th
                End Using
            End If
        End If
    End Sub

    ''' <summary>
    ''' The selected text is mapped back to a dash style by the same labels the constructor gave the
    ''' buttons. Unknown text sets nothing but still opens the undo monitor.
    ''' </summary>
    Private Sub m_StrokeStyle_TextChanged(sender As Object, e As EventArgs) Handles m_StrokeStyle.ChangeCommitted
        If Not Updating Then
            Using m As GraphicsEngine.GraphicsEditorUndoMonitor = CreateUndo("描边样式")
                Select Case m_StrokeStyle.Text
                    Case "实线"
                        SetStrokeDashStyle(GraphicsEngine.GraphicsDashStyle.Solid)
                    Case "虚线"
                        SetStrokeDashStyle(GraphicsEngine.GraphicsDashStyle.Dash)
                    Case "点线"
                        SetStrokeDashStyle(GraphicsEngine.GraphicsDashStyle.Dot)
                    Case "点划线"
                        SetStrokeDashStyle(GraphicsEngine.GraphicsDashStyle.DashDot)
                    Case "双点划线"
                        SetStrokeDashStyle(GraphicsEngine.GraphicsDashStyle.DashDotDot)
                End Select
            End Using
        End If
    End Sub

    Private Sub m_CornerStyle_TextChanged(sender As Object, e As EventArgs) Handles m_CornerStyle.ChangeCommitted
        If Not Updating Then
            Using m As GraphicsEngine.GraphicsEditorUndoMonitor = CreateUndo("圆角样式")
                Select Case m_CornerStyle.Text
                    Case "圆角"
                        SetStrokeCornerStyle(GraphicsEngine.GraphicsCornerStyle.Round)
                    Case "方形"
                        SetStrokeCornerStyle(GraphicsEngine.GraphicsCornerStyle.Square)
                End Select
            End Using
        End If
    End Sub

    Private Sub SetStrokeDashStyle(s As GraphicsEngine.GraphicsDashStyle)
        If m_Stroke IsNot Nothing Then
            m_Stroke.StrokeStyle.DashStyle = s
        End If
    End Sub

    ''' <summary>
    ''' Quietly does nothing unless the current stroke object is a rectangle, matching the combo
    ''' being hidden for every other shape.
    ''' </summary>
    Private Sub SetStrokeCornerStyle(s As GraphicsEngine.GraphicsCornerStyle)
        If m_Stroke IsNot Nothing AndAlso TypeOf m_Stroke Is GraphicsEngine.RectangleObject Then
            DirectCast(m_Stroke, GraphicsEngine.RectangleObject).CornerStyle = s
        End If
    End Sub

    ''' <summary>
    ''' Refreshes the recent-colors list each time the menu opens so it shows colors picked since
    ''' the last drop-down.
    ''' </summary>
    Private Sub m_Menu_DropDown(sender As Object, e As EventArgs) Handles m_Menu.DropDown
        UpdateRecentColors()
    End Sub
End Class

''' <summary>
''' Adds no members to ComboBox.
''' </summary>
Public Class UIComboBox
    Inherits ComboBox

End Class
