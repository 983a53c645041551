' Main designer window logic: it creates, opens, imports, saves and closes graphics documents, and
' keeps one live GraphicsInstance drawing into the preview box through an HwndWindow. Each ribbon
' tab is handed to a UI manager built in the Setup*Tab methods. Selection changes from the object
' manager are fanned out to all the other managers. UpdateInstance is the single point where a new
' instance replaces the old one and every manager is re-pointed at it. Zoom and pan live in
' m_PanZoom and are mirrored by the two scrollbars, with the m_Updating counter suppressing
' feedback loops between them.
Imports System.IO
Imports GraphicsUI
Imports GraphicsEngine
Imports D2DEngine

Partial Public Class frmmain
    Inherits Form

    ''' <summary>
    ''' Increments a nesting counter, so nested Begin/End pairs stay in update mode until the
    ''' outermost EndUpdate runs.
    ''' </summary>
    Public Sub BeginUpdate()
        m_Updating += 1
    End Sub
    ''' <summary>
    ''' Must pair with BeginUpdate; an extra call drives the counter negative, and IsUpdating then
    ''' stays False until enough BeginUpdate calls bring it back above zero.
    ''' </summary>
    Public Sub EndUpdate()
        m_Updating -= 1
    End Sub
    Public Function IsUpdating() As Boolean
        If m_Updating > 0 Then Return True
        Return False
    End Function
#Region "Transitions"
    ''' <summary>
    ''' Hands every transitions-tab control, including the three transition toggle buttons, to a
    ''' UIAnimationsManager that owns their behaviour; the manager is later re-pointed at each new
    ''' composition in UpdateInstance.
    ''' </summary>
    Private Sub SetupTransitionsTab()
        m_Transitions = New UIAnimationsManager(GTMain.Licensing.Animations, _
                                                rStoryboards, _
                                                gTransitions, _
                                                glTransitions, _
                                                cmdTransitionsPlayStop, _
                                                cmdPlayInOut, _
                                                cboTransition, _
                                                cboTransitionDelay, _
                                                cboTransitionDuration, _
                                                chkReverse, _
                                                cboAnimationStyle, _
                                                cmdClockPlay, _
                                                cmdClockPause, _
                                                gDirection, _
                                                cboTransitionSpeed, _
                                                gTransitionOptions, _
                                                gTransitionOptionsContinuous, _
                                                New C1.Win.C1Ribbon.RibbonToggleButton() {tbTransition1, tbTransition2, tbTransition3}, _
                                                cmdPrevEvent, cmdNextEvent, _
                                                mnuStoryboardCopyTo, _
                                                cmdPlayTransitions, _
                                                cmdPlayInOutTransitions, _
                                                gTransitionExtra, cboAxis)
    End Sub
#End Region
    Private WithEvents m_Objects As UIObjectsManager

    ''' <summary>
    ''' Re-lays out the preview whenever the window is reactivated, so the render surface matches
    ''' the current client size.
    ''' </summary>
    Private Sub frmmain_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ResizePreview()
    End Sub
    ''' <summary>
    ''' Releases the document instance before the window it renders into, and only then shuts down
    ''' the global GTMain services. Each field is null-checked because closing can follow a failed
    ''' load.
    ''' </summary>
    Private Sub frmmain_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        If m_Instance IsNot Nothing Then
            m_Instance.Dispose()
        End If
        If m_Objects IsNot Nothing Then
            m_Objects.Dispose()
        End If
        If m_Text IsNot Nothing Then
            m_Text.Dispose()
        End If
        If m_Window IsNot Nothing Then
            m_Window.Dispose()
        End If
        GTMain.Shutdown()
    End Sub
    ''' <summary>
    ''' Starts an unsaved document sized from the chosen format; clearing m_Filename first makes the
    ''' next Save ask for a file name.
    ''' </summary>
    Private Sub CreateNew(fmt As GraphicsFormat)
        m_Filename = Nothing
        Dim z As GraphicsSize = GraphicsHelper.GetSizeFromFormat(fmt)
        Dim doc As New GraphicsDocument(z.Width, z.Height)
        UpdateInstance(GTMain.Factory.CreateInstance(doc))
    End Sub
    ''' <summary>
    ''' Swaps in a new instance: it is attached to the preview window, and the object and transition
    ''' managers are re-bound before the old instance is disposed. The ReferenceEquals check keeps
    ''' the instance alive when the same one is passed again. FitToWindow then resets the zoom to
    ''' 100%.
    ''' </summary>
    Private Sub UpdateInstance(i As GraphicsInstance)
        Dim old As GraphicsInstance
        old = m_Instance
        m_Instance = i
        m_Instance.SetWindowDestination(m_Window)
        m_Instance.GridVisible = True
        m_Instance.SafeAreasVisible = cmdSafeAreas.Pressed
        m_Objects.SetInstance(m_Instance)
        m_Transitions.SetComposition(m_Instance.Composition)
        m_Transitions.UpdateAnimations()
        m_Instance.Invalidate()
        If old IsNot Nothing AndAlso Not Object.ReferenceEquals(m_Instance, old) Then old.Dispose()
        FitToWindow()
    End Sub
    ''' <summary>
    ''' Must run before the form loads, because frmmain_Load reaches m_Objects through
    ''' UpdateInstance. SetupTabs has to come first so that m_Styles and m_Arrange exist when they
    ''' receive the object manager.
    ''' </summary>
    Public Sub Startup()
        SetupTabs()
        m_Objects = New UIObjectsManager(GTMain.Factory, _
                                         pctPreview, _
                                         oObjects, _
                                         cmdAddObject, _
                                         cmdDeleteObject, _
                                         rMenu, _
                                         lblPosition, _
                                         cmdUndoSmall, _
                                         cmdRedoSmall, _
                                         cmdCutSmall, _
                                         cmdCopySmall, _
                                         cmdPasteSmall, _
                                         cmdUndoBig, _
                                         cmdRedoBig, _
                                         cmdCut, _
                                         cmdCopy, _
                                         cmdPaste)

        m_Styles.SetObjectManager(m_Objects)
        m_Arrange.SetObjectManager(m_Objects)

        'Connect all the context menus
        m_Objects.SetupContextMenu(ctxRightClick)
        m_FillBrush.SetupContextMenu(ctxRightClick)
        m_StrokeBrush.SetupContextMenu(ctxRightClick)
        m_Arrange.SetupContextMenu(ctxRightClick)
        m_Format.SetupContextMenu(ctxRightClick)
    End Sub
    ''' <summary>
    ''' Order matters: m_Window must exist before CreateNew, because UpdateInstance binds the new
    ''' instance to it. Any failure during load shows the error and ends the application.
    ''' </summary>
    Private Sub frmmain_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            ThemeManager.SetupForm(Me)
            UIHelper.Title = GTMain.Licensing.Title
            cmdImportPSD.Enabled = GTMain.Licensing.PSDImport
            m_Window = New HwndWindow(pctPreview.Handle)
            CreateNew(Nothing)
            UpdateTitle()
            timTick.Enabled = True
            RefreshRecent()
            ' Exactly one command-line argument is treated as a document path and opened over the
            ' blank document just created.
            If My.Application.CommandLineArgs.Count = 1 Then
                OpenDocument(My.Application.CommandLineArgs(0))
            End If
        Catch ex As Exception
            UIHelper.ShowError(ex, "载入")
            End
        End Try
    End Sub
    ''' <summary>
    ''' When the selection list is empty but the manager still reports a first selected object, that
    ''' object is wrapped in a one-element array. Every property manager then works on the same set.
    ''' </summary>
    Private Sub m_Objects_SelectedObjectsChanged(sender As Object, e As EventArgs) Handles m_Objects.SelectedObjectsChanged
        Dim objs() As GraphicsObject
        objs = m_Objects.GetSelectedObjects()
        Dim fo As GraphicsObject
        fo = m_Objects.GetFirstSelectedObject()
        If objs.Length = 0 AndAlso fo IsNot Nothing Then objs = {fo}
        m_Transitions.SetObjects(objs)
        m_Effects.SetObjects(objs)
        m_Format.SetObjects(objs)
        m_Arrange.SetObjects(objs)
        m_FillBrush.SetObjects(objs)
        m_StrokeBrush.SetObjects(objs)
        m_Text.SetObjects(objs)
        m_Styles.SetObjects(objs)
        m_Data.SetObjects(objs)
    End Sub
    Private Sub pContent_ClientSizeChanged(sender As Object, e As EventArgs) Handles pContent.ClientSizeChanged
        ResizePreview()
    End Sub
    ''' <summary>
    ''' Recomputes scrollbar placement and preview bounds from the content panel size and pushes
    ''' m_PanZoom to the instance. At zoom 1 or below, pan is forced to zero and the scrollbars are
    ''' hidden. Above zoom 1, the preview shrinks to leave room for the scrollbars along the right
    ''' and bottom edges.
    ''' </summary>
    Private Sub ResizePreview()
        Try
            Dim s As Size = pContent.Size
            If m_PanZoom.Z <= 1 Then
                m_PanZoom.X = 0
                m_PanZoom.Y = 0
            End If
            ' Setting scrollbar values here raises ValueChanged. The update guard stops those
            ' handlers from writing pan back and re-entering ResizePreview.
            BeginUpdate()
            ContentVScroll.Left = s.Width - ContentVScroll.Width
            ContentVScroll.Top = 0
            ContentVScroll.Height = s.Height - ContentHScroll.Height
            ContentVScroll.Value = ScrollFromPan(m_PanZoom.Y, True)
            ContentHScroll.Left = 0
            ContentHScroll.Top = s.Height - ContentHScroll.Height
            ContentHScroll.Width = s.Width - ContentVScroll.Width
            ContentHScroll.Value = ScrollFromPan(m_PanZoom.X, False)
            If m_PanZoom.Z > 1 Then
                ContentVScroll.Visible = True
                ContentHScroll.Visible = True
                s.Width = ContentHScroll.Width
                s.Height = ContentVScroll.Height
            Else
                ContentVScroll.Visible = False
                ContentHScroll.Visible = False
            End If
            EndUpdate()
            pctPreview.SetBounds(0, 0, s.Width, s.Height)

            ' Tells the window wrapper that the preview control's client area changed, so the
            ' render target follows the new size.
            Dim hwnd As HwndWindow = DirectCast(Me.m_Window, HwndWindow)
            If hwnd IsNot Nothing Then
                hwnd.UpdateClientSize()
            End If
            If m_Instance IsNot Nothing Then
                m_Instance.SetPanZoom(m_PanZoom)
            End If
        Catch ex As Exception
            GraphicsLogging.WriteError(ex, "ResizePreview")
        End Try
    End Sub
    ''' <summary>
    ''' Maps pan into the scrollbar range -1000..1000, where ±1000 means half the document size.
    ''' Example: height 1080 and pan 270 give 270 / 540 = 0.5, so the result is 500. A pan of 800
    ''' would give 1481, which is clamped to 1000.
    ''' </summary>
    Public Function ScrollFromPan(pan As Single, y As Boolean) As Integer
        Dim value As Single = pan
        If m_Instance Is Nothing Then Return 0
        If y Then
            value /= (m_Instance.Size.Height / 2)
        Else
            value /= (m_Instance.Size.Width / 2)
        End If
        value *= 1000
        If value > 1000 Then
            Return 1000
        ElseIf value < -1000 Then
            Return -1000
        Else
            Return value
        End If
    End Function
    ''' <summary>
    ''' Inverse of ScrollFromPan. Example: scroll 500 on a document 1080 high gives 0.5 × 540 = 270.
    ''' Returns 0 when there is no instance.
    ''' </summary>
    Public Function PanFromScroll(i As Integer, y As Boolean) As Single
        Dim value As Single
        value = i
        If m_Instance Is Nothing Then Return 0
        value /= 1000
        If y Then
            value *= (m_Instance.Size.Height / 2)
        Else
            value *= (m_Instance.Size.Width / 2)
        End If
        Return value
    End Function
    Private Sub Benchmark(d As String)
        If m_StopWatch Is Nothing Then
            m_StopWatch = Stopwatch.StartNew()
        End If
    End Sub
    ''' <summary>
    ''' Builds the tab managers in a fixed order; Startup depends on m_Styles and m_Arrange existing
    ''' once this returns.
    ''' </summary>
    Private Sub SetupTabs()
        SetupHomeTab()
        SetupFormatTab()
        SetupTransitionsTab()
        SetupEffectsTab()
        SetupStylesTab()
        SetupDataTab()
    End Sub
    Private Sub SetupDataTab()
        m_Data = New UIDataManager(tData, chkDataHidden, chkDataNoEvents, chkDataVisible)
    End Sub
    ''' <summary>
    ''' The ribbon hosts the number boxes as wrapped controls, so each one's Control is cast to
    ''' UIDragNumberBox. A host holding a different control type would throw here.
    ''' </summary>
    Private Sub SetupFormatTab()
        m_Format = New UIFormatManager(rFormat, _
                                       DirectCast(txtLocationX.Control, UIDragNumberBox), _
                                       DirectCast(txtLocationY.Control, UIDragNumberBox), _
                                       DirectCast(txtLocationZ.Control, UIDragNumberBox), _
                                       DirectCast(txtDimensionsWidth.Control, UIDragNumberBox), _
                                       DirectCast(txtDimensionsHeight.Control, UIDragNumberBox), _
                                       DirectCast(txtDimensionsDepth.Control, UIDragNumberBox), _
                                       galGeometry, gRadius, _
                                       DirectCast(txtRadiusX.Control, UIDragNumberBox), _
                                       DirectCast(txtRadiusY.Control, UIDragNumberBox), _
                                       cmdRadiusReset, gRotate, _
                                       DirectCast(txtRotateX.Control, UIDragNumberBox), _
                                       DirectCast(txtRotateY.Control, UIDragNumberBox), _
                                       DirectCast(txtRotateZ.Control, UIDragNumberBox), _
                                       gTicker, cboTickerType, cboTickerSpeed, cboTickerDirection, _
                                       gImage, cmdImageBrowse, cboImageSize, cboCompositingMode, _
                                       gGeometry, gAdvanced, gBounding, mnuBoundingSource, _
                                       DirectCast(txtBoundingX0.Control, UIDragNumberBox), DirectCast(txtBoundingX1.Control, UIDragNumberBox), _
                                       DirectCast(txtBoundingY0.Control, UIDragNumberBox), DirectCast(txtBoundingY1.Control, UIDragNumberBox), cboAnchor)
    End Sub
    Private Sub SetupHomeTab()

        ' Passes a ComboBox for font size and a UIFontComboBox for font name, both unwrapped from
        ' their ribbon hosts.
        m_Text = New UITextManager(GTMain.UIDevice, _
                                   DirectCast(cboRFontName.Control, UIFontComboBox), _
                                   DirectCast(cboRFontSize.Control, ComboBox), _
                                   cmdItalic, cmdUnderline, cmdStrikethrough, _
                                   cmdTextLeft, cmdTextCenter, cmdTextRight, cmdTextJustify, _
                                   cmdTextVAlignTop, cmdTextVAlignMiddle, cmdTextVAlignBottom, _
                                   cmdWordWrapping, cmdUppercase, _
                                   {gFont, gText}, mnuTextAutoSize, _
                                   cmdRTL, cboFontWeight, mnuTextLineHeight)

        m_Arrange = New UIArrangeManager(pctPreview, _
                                         cmdBringForward, cmdSendBackward, _
                                         cmdAlignLeft, cmdAlignCenter, cmdAlignRight, _
                                         cmdAlignTop, cmdAlignMiddle, cmdAlignBottom, _
                                         cmdDockTop, cmdDockFill, cmdDockLeft, cmdDockRight, cmdDockBottom, {gArrange}, cmdGroup, mnuAlign, mnuDock)

        ' The fill brush manager gets Nothing for the stroke-only style, thickness and corner
        ' controls, which only the stroke brush manager uses.
        m_FillBrush = New UIBrushManager(mnuFillBrush, Nothing, Nothing, {gFillBrush}, Nothing)
        m_StrokeBrush = New UIBrushManager(mnuStrokeBrush, cboStrokeStyle, cboStrokeThickness, {gStrokeBrush}, cboStrokeCorners)
    End Sub
    Private Sub SetupEffectsTab()
        ' The four crop track bars are passed as one array, in the order X0, X1, Y0, Y1.
        m_Effects = New UIEffectsManager(GTMain.Preview, _
                                         rEffects, _
                                         skewX, skewY, _
                                         galReflection, galShadow, _
                                         chkVertical, chkHorizontal, _
                                         mnuMask, _
                                         tbTransparencyHost, _
                                         {DirectCast(tbCropX0.Control, UITrackTextBar), DirectCast(tbCropX1.Control, UITrackTextBar), DirectCast(tbCropY0.Control, UITrackTextBar), DirectCast(tbCropY1.Control, UITrackTextBar)}, _
                                         DirectCast(tbCropFeather.Control, UITrackTextBar), _
                                         cmdCropReset, cmdSkewReset)
    End Sub
    Private Sub SetupStylesTab()
        m_Styles = New UIStylesManager(GTMain.Factory, tStyles, mnuStyleSets, galStyles)
    End Sub
    ''' <summary>
    ''' One handler serves every drawing tool button. The image tool browses for a bitmap
    ''' immediately and adds it, disposing the object if the dialog is cancelled. The other tools
    ''' arm the editor with the button's Text as the object kind to create. Nothing happens when no
    ''' layer is selected.
    ''' </summary>
    Private Sub toolRectangle_Click(sender As Object, e As EventArgs) Handles toolRectangle.Click, toolImage.Click, toolEllipse.Click, toolText3D.Click, toolTicker.Click, toolText.Click, toolCursor.Click, toolTriangle.Click, toolRightTriangle.Click, toolQRCode.Click
        Dim l As LayerObject
        Dim tool As ToolStripButton
        Try
            l = oObjects.GetFirstSelectedLayer()
            If l IsNot Nothing Then
                If Object.ReferenceEquals(sender, toolImage) Then
                    Dim io As New ImageObject(l.Composition)
                    If UIGraphicsHelper.BrowseBitmap(l.Composition, io.Bitmap) Then
                        l.Composition.Editor.AddImageObject(io)
                    Else
                        io.Dispose()
                    End If
                    ' Runs whether or not an image was added, so no half-created object stays
                    ' pending in the editor.
                    l.Composition.Editor.ClearPendingObject()
                Else
                    tool = DirectCast(sender, ToolStripButton)
                    UncheckAllTools()
                    l = oObjects.GetFirstSelectedLayer()
                    ' The layer is fetched again just before the button's caption is assigned as
                    ' the object kind to create. Captions therefore act as keys to the editor.
                    l.Composition.Editor.CreateObject = tool.Text
                    tool.Checked = True
                End If
            End If
        Catch ex As Exception
            UIHelper.ShowError(ex, "NewObject")
        End Try
    End Sub
    ''' <summary>
    ''' Every item in tControls is cast to ToolStripButton by the loop, so any other kind of item
    ''' placed there would throw.
    ''' </summary>
    Private Sub UncheckAllTools()
        For Each tool As ToolStripButton In tControls.Items
            tool.Checked = False
        Next
    End Sub
    ''' <summary>
    ''' Needs m_Instance to be set. m_Title keeps the short file name, or the untitled label, for
    ''' the save prompt.
    ''' </summary>
    Private Sub UpdateTitle()
        Dim szFilename As String
        szFilename = "未命名"
        If Not String.IsNullOrEmpty(m_Filename) Then
            szFilename = Path.GetFileName(m_Filename)
        End If
        Me.Text = UIHelper.Title + " - " + szFilename
        lblFormat.Text = m_Instance.Document.Format.ToString()
        m_Title = szFilename
    End Sub
    ''' <summary>Asks for a file name and saves there; False when the dialog was cancelled.</summary>
    Private Function SaveDocument() As Boolean

        Using sav As New SaveFileDialog
            sav.DefaultExt = ".gtzip"
            sav.Filter = GT_FILTER
            If sav.ShowDialog() = DialogResult.OK Then
                SaveDocument(sav.FileName)
                Return True
            End If
        End Using
        Return False

    End Function
    ''' <summary>
    ''' A .gtzip extension, in any letter case, writes a zip document with a 640×360 thumbnail; any
    ''' other extension writes the plain XML document. After saving, the instance is updated with
    ''' the saved document, the object list is cleared, and the path becomes current and enters the
    ''' recent list.
    ''' </summary>
    Private Sub SaveDocument(szFilename As String)
        Dim doc As GraphicsDocumentXML = Nothing
        If Path.GetExtension(szFilename).ToLower() = ".gtzip" Then
            doc = m_Instance.Composition.ToZip(True)
            DirectCast(doc, GraphicsDocumentZip).Thumbnail = m_Instance.CreateThumbnail(New GraphicsSize(640, 360), True)
        Else
            doc = m_Instance.Composition.ToDocument()
        End If
        doc.Save(szFilename)
        m_Instance.UpdateDocument(doc)
        m_Filename = szFilename
        oObjects.Clear()
        UpdateTitle()
        AddRecent(szFilename)
    End Sub
    ''' <summary>
    ''' Drives transition playback on every timer tick and shows the renderer's frame rate.
    ''' </summary>
    Private Sub timTick_Tick(sender As Object, e As EventArgs) Handles timTick.Tick
        m_Transitions.Tick()
        If GTMain.Factory IsNot Nothing Then
            lblFPS.Text = GTMain.Factory.Renderer.FPS & " FPS"
        End If
    End Sub
    ''' <summary>
    ''' The current document may be saved or kept first. The format is read from the dialog's combo
    ''' box only when the dialog returns OK.
    ''' </summary>
    Private Sub cmdNew_Click(sender As Object, e As EventArgs) Handles cmdNew.Click
        Dim fmt As GraphicsFormat
        Try
            If PromptSave() Then
                Using nd As New frmNewDocument
                    If nd.ShowDialog() = DialogResult.OK Then
                        fmt = DirectCast(UIHelper.GetEnumFromCombo(nd.cboFormat, fmt), GraphicsFormat)
                        CreateNew(fmt)
                        oObjects.Clear()
                        UpdateTitle()
                    End If
                End Using
            End If
        Catch ex As Exception
            UIHelper.ShowError(ex, "新建")
        End Try
    End Sub
    Private Sub cmdOpen_Click(sender As Object, e As EventArgs) Handles cmdOpen.Click
        Try
            If Not PromptSave() Then Exit Sub
            Using opn As New OpenFileDialog
                opn.CheckFileExists = True
                opn.DefaultExt = ".gtzip"
                opn.Filter = GT_FILTER
                If opn.ShowDialog() = DialogResult.OK Then
                    OpenDocument(opn.FileName)
                End If
            End Using
        Catch ex As Exception
            UIHelper.ShowError(ex, "打开")
        End Try
    End Sub
    ''' <summary>
    ''' UpdateInstance runs first, so if opening throws, the current file name, title and recent
    ''' list stay unchanged.
    ''' </summary>
    Private Sub OpenDocument(szFilename As String)
        UpdateInstance(GTMain.Factory.OpenInstance(szFilename))
        m_Filename = szFilename
        oObjects.Clear()
        UpdateTitle()
        AddRecent(szFilename)
    End Sub
    ''' <summary>
    ''' Persists the path through a fresh settings object, then rebuilds the recent menu from the
    ''' stored list.
    ''' </summary>
    Private Sub AddRecent(szFilename As String)
        Dim settings As New GraphicsSettings
        settings.AddRecent(szFilename)
        settings.Save()
        RefreshRecent()
    End Sub
    ''' <summary>
    ''' Rebuilds the recent-files pane from scratch. Each entry shows the file name, keeps the full
    ''' path as description, tooltip and Tag, and opens through RecentClick. The loop stops after
    ''' index 9, so at most ten entries appear.
    ''' </summary>
    Private Sub RefreshRecent()
        rAppMenu.RightPaneItems.ClearAndDisposeItems()
        Dim ra() As String
        Dim settings As New GraphicsSettings
        ra = settings.GetRecent()
        For i As Integer = 0 To ra.Length - 1
            Dim t As String
            t = ra(i)
            Dim rb As New C1.Win.C1Ribbon.RibbonListItem()
            Dim rc As New C1.Win.C1Ribbon.RibbonLabel()
            rc.Text = Path.GetFileName(t)
            rc.SmallImage = Nothing
            rc.Description = t
            rc.ToolTip = t
            rb.Tag = t
            rb.Items.Add(rc)
            AddHandler rb.Click, AddressOf RecentClick
            rAppMenu.RightPaneItems.Add(rb)
            If i > 8 Then Exit For
        Next
    End Sub
    ''' <summary>
    ''' The item's Tag holds the full path saved by RefreshRecent. The current document may be saved
    ''' before the file is opened.
    ''' </summary>
    Private Sub RecentClick(sender As Object, e As EventArgs)
        Dim rb As C1.Win.C1Ribbon.RibbonListItem
        Try
            rb = DirectCast(sender, C1.Win.C1Ribbon.RibbonListItem)
            If rb IsNot Nothing Then
                If Not PromptSave() Then Exit Sub
                OpenDocument(rb.Tag)
            End If
        Catch ex As Exception
            UIHelper.ShowError(ex, "Recent")
        End Try

    End Sub
    ''' <summary>
    ''' The PSD is converted into a document file that is then opened. m_Filename is set empty so a
    ''' later Save asks for a location instead of writing over the converted file.
    ''' </summary>
    Private Sub cmdImportPSD_Click(sender As Object, e As EventArgs) Handles cmdImportPSD.Click
        Try
            If Not PromptSave() Then Exit Sub
            Using sel As New OpenFileDialog
                sel.CheckFileExists = True
                sel.DefaultExt = ".psd"
                sel.Filter = "Photoshop 文档 *.psd|*.psd"
                If sel.ShowDialog() = DialogResult.OK Then
                    Dim gtxmlPath As String
                    gtxmlPath = PSDImport.Import(sel.FileName)
                    UpdateInstance(GTMain.Factory.OpenInstance(gtxmlPath))
                    m_Filename = ""
                    oObjects.Clear()
                    UpdateTitle()
                End If
            End Using
        Catch ex As Exception
            UIHelper.ShowError(ex, "ImportPSD")
        End Try
    End Sub
    ''' <summary>
    ''' With no current file name this falls back to the Save dialog, just as Save As always does.
    ''' </summary>
    Private Sub cmdSave_Click(sender As Object, e As EventArgs) Handles cmdSave.Click
        Try
            If Not String.IsNullOrEmpty(m_Filename) Then
                SaveDocument(m_Filename)
            Else
                SaveDocument()
            End If
        Catch ex As Exception
            UIHelper.ShowError(ex, "保存")
        End Try
    End Sub
    Private Sub cmdSaveAs_Click(sender As Object, e As EventArgs) Handles cmdSaveAs.Click
        Try
            SaveDocument()
        Catch ex As Exception
            UIHelper.ShowError(ex, "SaveAs")
        End Try
    End Sub
    ''' <summary>
    ''' The track bar holds a percentage: 150 becomes zoom 1.5, which shows the scrollbars in
    ''' ResizePreview.
    ''' </summary>
    Private Sub tbZoom_ValueChanged(sender As Object, e As EventArgs) Handles tbZoom.ValueChanged
        m_PanZoom.Z = tbZoom.Value / 100
        ResizePreview()
    End Sub
    ''' <summary>
    ''' Invalidates again after each render, so the preview keeps redrawing and animations keep
    ''' playing.
    ''' </summary>
    Private Sub pctPreview_Rendered(sender As Object, e As PaintEventArgs) Handles pctPreview.Rendered
        If m_Instance IsNot Nothing Then
            m_Instance.Invalidate()
        End If
    End Sub
    Private Sub cmdExportPNG_Click(sender As Object, e As EventArgs) Handles cmdExportPNG.Click
        Try
            Using sav As New SaveFileDialog
                sav.Filter = "PNG 文件 (*.png)|*.png"
                If sav.ShowDialog() = DialogResult.OK Then
                    m_Instance.SaveSnapshot(sav.FileName)
                End If
            End Using
        Catch ex As Exception
            UIHelper.ShowError(ex, "ExportPNG")
        End Try
    End Sub
    ''' <summary>
    ''' Installs the custom renderer used to draw the tool strip.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        tControls.Renderer = New UITSRenderer
    End Sub
    Private Sub toggleActualSize_PressedChanged(sender As Object, e As EventArgs)
        ResizePreview()
    End Sub
    ''' <summary>
    ''' Only closes started by the user ask about saving; cancelling keeps the window open. Other
    ''' close reasons skip the prompt.
    ''' </summary>
    Private Sub frmmain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            If Not PromptSave() Then e.Cancel = True
        End If
    End Sub
    ''' <summary>
    ''' Returns True when the caller may go on. Any undo checkpoint counts as unsaved work; choosing
    ''' No discards the changes and proceeds.
    ''' </summary>
    Public Function PromptSave() As Boolean
        Dim result As MsgBoxResult
        If m_Instance IsNot Nothing Then
            If m_Instance.Composition.Undo.CheckpointCount > 0 Then
                ' Yes always opens the Save dialog, even when the document already has a file
                ' name. Cancel, here or in that dialog, returns False and stops the caller.
                result = UIHelper.MessageBox("是否保存对以下文档的更改：" + Me.m_Title + "?", MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question)
                If result = MsgBoxResult.Yes Then
                    If Not SaveDocument() Then Return False
                ElseIf result = MsgBoxResult.Cancel Then
                    Return False
                End If
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Any mouse release on the preview returns to the cursor tool, so a shape tool draws one
    ''' object and is then dropped.
    ''' </summary>
    Private Sub pctPreview_MouseUp(sender As Object, e As MouseEventArgs) Handles pctPreview.MouseUp
        UncheckAllTools()
        Me.toolCursor.Checked = True
    End Sub
    ''' <summary>
    ''' Loads the log text into the dialog and scrolls to the end so the newest entries are visible.
    ''' </summary>
    Private Sub cmdLog_Click(sender As Object, e As EventArgs) Handles cmdLog.Click
        frmLog.txtLog.Text = GTMain.Log.ToString()
        frmLog.txtLog.SelectionStart = frmLog.txtLog.TextLength
        frmLog.txtLog.ScrollToCaret()
        frmLog.ShowDialog()
    End Sub
    ''' <summary>
    ''' Characters 25 and 26 are the control characters typed with Ctrl+Y and Ctrl+Z. They go to the
    ''' object manager, and marking them handled keeps them from reaching other controls.
    ''' </summary>
    Private Sub frmmain_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress
        Select Case AscW(e.KeyChar)
            Case 25, 26
                m_Objects.KeyPress(e.KeyChar)
                e.Handled = True
        End Select

    End Sub
    ''' <summary>
    ''' Opens the online help for the application's major version.
    ''' </summary>
    Private Sub cmdHelp_Click(sender As Object, e As EventArgs) Handles cmdHelp.Click
        GTMain.BrowseURL("https://help.example/graphics/" + My.Application.Info.Version.Major.ToString() + "/")
    End Sub
    ''' <summary>
    ''' Redraws at once so the safe-area overlay appears or disappears without waiting for another
    ''' change.
    ''' </summary>
    Private Sub cmdSafeAreas_PressedChanged(sender As Object, e As EventArgs) Handles cmdSafeAreas.PressedChanged
        If m_Instance IsNot Nothing Then
            m_Instance.SafeAreasVisible = cmdSafeAreas.Pressed
            m_Instance.Invalidate()
        End If
    End Sub
    ''' <summary>
    ''' Lets the format tab refresh its fields after objects are moved or resized in the preview.
    ''' </summary>
    Private Sub m_Objects_SelectedObjectsEdited(sender As Object, e As EventArgs) Handles m_Objects.SelectedObjectsEdited
        If m_Format IsNot Nothing Then m_Format.OnObjectsEdited()
    End Sub
    ''' <summary>
    ''' Home plays the in/out transition sequence.
    ''' </summary>
    Private Sub m_Objects_FunctionKeyPress(sender As Object, e As KeyEventArgs) Handles m_Objects.FunctionKeyPress
        Select Case e.KeyData
            Case Keys.Home
                If m_Transitions IsNot Nothing Then
                    m_Transitions.PlayInOut()
                End If
        End Select
    End Sub
    ''' <summary>
    ''' The horizontal bar reacts to Scroll, which the user raises, while the vertical bar uses
    ''' ValueChanged, which code also raises. The IsUpdating guard keeps ResizePreview's own writes
    ''' from being read back as pan.
    ''' </summary>
    Private Sub ContentHScroll_Scroll(sender As Object, e As EventArgs) Handles ContentHScroll.Scroll
        If IsUpdating() = False Then
            m_PanZoom.X = PanFromScroll(ContentHScroll.Value, False)
            ResizePreview()
        End If
    End Sub
    Private Sub ContentVScroll_ValueChanged(sender As Object, e As EventArgs) Handles ContentVScroll.ValueChanged
        If IsUpdating() = False Then
            m_PanZoom.Y = PanFromScroll(ContentVScroll.Value, True)
            ResizePreview()
        End If
    End Sub
    Private Sub cmdFitWindow_Click(sender As Object, e As EventArgs) Handles cmdFitWindow.Click
        FitToWindow()
    End Sub
    ''' <summary>
    ''' ResizePreview is also called directly, because setting a zoom that is already 100 raises no
    ''' ValueChanged.
    ''' </summary>
    Private Sub FitToWindow()
        tbZoom.Value = 100
        ResizePreview()
    End Sub
    ''' <summary>
    ''' A standard wheel notch of 120 gives a step of 12. With Ctrl held, this step is added to the
    ''' zoom percentage, clamped to the track bar range and never allowed below 100. Without Ctrl,
    ''' the visible vertical bar moves 12 units against the wheel direction, and its ValueChanged
    ''' handler then pans the view.
    ''' </summary>
    Private Sub pctPreview_MouseWheel(sender As Object, e As MouseEventArgs) Handles pctPreview.MouseWheel, Me.MouseWheel
        Dim p As Integer
        p = e.Delta / 10
        If UIHelper.IsCtrlKey() Then
            p += tbZoom.Value
            If p > tbZoom.Maximum Then p = tbZoom.Maximum
            If p < tbZoom.Minimum Then p = tbZoom.Minimum
            If p < 100 Then p = 100
            tbZoom.Value = p
        Else
            If ContentVScroll.Visible Then
                p = -p
                p += ContentVScroll.Value
                If p > ContentVScroll.Maximum Then p = ContentVScroll.Maximum
                If p < ContentVScroll.Minimum Then p = ContentVScroll.Minimum
                ContentVScroll.Value = p
            End If
        End If
    End Sub
    Private Sub pObjectsHolder_Paint(sender As Object, e As PaintEventArgs) Handles pObjectsHolder.Paint

    End Sub
    Private Sub pObjectsHolder_Resize(sender As Object, e As EventArgs) Handles pObjectsHolder.Resize

    End Sub

    ''' <summary>
    ''' AlignLock is set on the GraphicsEditor type itself, so the toggle applies to every editor,
    ''' not one composition.
    ''' </summary>
    Private Sub cmdAlignLock_PressedChanged(sender As Object, e As EventArgs) Handles cmdAlignLock.PressedChanged
        GraphicsEditor.AlignLock = cmdAlignLock.Pressed
    End Sub

    ''' <summary>
    ''' Shows a modal report of the current composition's animations; the form is disposed when it
    ''' closes.
    ''' </summary>
    Private Sub cmdAnimationReport_Click(sender As Object, e As EventArgs) Handles cmdAnimationReport.Click
        Using t As New frmAnimationView()
            t.Fill(m_Instance.Composition)
            t.ShowDialog()
        End Using

    End Sub
End Class
