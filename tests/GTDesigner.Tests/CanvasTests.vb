Imports System.Reflection
Imports System.Threading.Tasks
Imports C1.Win.C1Ribbon
Imports GraphicsEngine
Imports GTDesigner

''' <summary>
''' The canvas, the layers list and the object commands, used with the mouse and keys on
''' frmmain's own controls; each test starts a new blank document.
''' </summary>
Public Class CanvasTests
    Implements IDisposable

    Private Const NP As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
    Private Shared ReadOnly X11Driver As Type = GetType(Form).Assembly.GetType("System.Windows.Forms.XplatUIX11")
    Private ReadOnly frm As frmmain = GTHarness.MainForm()

    ''' <summary>Leaves a blank document, the align lock on and the window idle (one still drawing keeps the run from ending).</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        GTHarness.Run(
            Sub()
                NewDocument()
                frm.cmdAlignLock.Pressed = True
                Application.DoEvents()
            End Sub)
    End Sub

    ''' <summary>A new blank document, as File > New makes it.</summary>
    Private Sub NewDocument()
        GetType(frmmain).GetMethod("CreateNew", NP).Invoke(frm, {CType(0, GraphicsFormat)})
    End Sub

    Private Function Root() As GraphicsComposition
        Return DirectCast(GTHarness.FormField("m_Instance"), GraphicsInstance).Composition
    End Function

    Private Function Layer(Optional i As Integer = 0) As GraphicsComposition
        Return DirectCast(Root().Objects(i), LayerObject).Composition
    End Function

    ''' <summary>Where a document point is shown on the canvas, at the current zoom and pan.</summary>
    Private Function Pt(x As Single, y As Single) As Point
        Dim c = frm.pctPreview, t = DirectCast(GTHarness.FormField("m_Instance"), GraphicsInstance).Target
        Dim w As Single = If(c.Width / c.Height >= 16 / 9, c.Height / 9 * 16, c.Width) * t.PanZoom.Z, h As Single = w / 16 * 9
        Return New Point(CInt((x - t.PanZoom.X) / (t.Surface.Size.Width - 1) * (w - 1) + (c.Width - w) / 2),
                         CInt((y - t.PanZoom.Y) / (t.Surface.Size.Height - 1) * (h - 1) + (c.Height - h) / 2))
    End Function

    ''' <summary>A mouse event (OnMouseDown, OnMouseMove, ...) on a control, as the mouse sends it.</summary>
    Private Sub Mouse(c As Control, handler As String, p As Point, Optional b As MouseButtons = MouseButtons.Left, Optional clicks As Integer = 1, Optional delta As Integer = 0)
        GetType(Control).GetMethod(handler, NP).Invoke(c, {New MouseEventArgs(b, clicks, p.X, p.Y, delta)})
    End Sub

    Private Sub Click(c As Control, p As Point, Optional b As MouseButtons = MouseButtons.Left)
        Mouse(c, "OnMouseDown", p, b)
        Mouse(c, "OnMouseUp", p, b)
    End Sub

    Private Sub Drag(a As Point, b As Point)
        Mouse(frm.pctPreview, "OnMouseDown", a)
        Mouse(frm.pctPreview, "OnMouseMove", New Point((a.X + b.X) \ 2, (a.Y + b.Y) \ 2))
        Mouse(frm.pctPreview, "OnMouseMove", b)
        Mouse(frm.pctPreview, "OnMouseUp", b)
    End Sub

    Private Sub Key(c As Control, k As Keys)
        GetType(Control).GetMethod("OnKeyDown", NP).Invoke(c, {New KeyEventArgs(k)})
    End Sub

    ''' <summary>Picks a creation tool and drags a box with it on the canvas (document points).</summary>
    Private Function Draw(tool As ToolStripButton, x0 As Single, y0 As Single, x1 As Single, y1 As Single) As GraphicsObject
        tool.PerformClick()
        Drag(Pt(x0, y0), Pt(x1, y1))
        Return frm.oObjects.GetFirstSelectedLayer().Composition.Objects.Last()
    End Function

    ''' <summary>Runs a with Shift or Ctrl held, as the keyboard state records a pressed key.</summary>
    Private Sub Holding(k As Keys, a As Action)
        Dim kb = X11Driver.GetField("Keyboard", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        Dim table = DirectCast(kb.GetType().GetField("key_state_table", NP).GetValue(kb), Byte())
        Dim i = If(k = Keys.Shift, &H10, &H11)
        table(i) = &H80
        Try
            a()
        Finally
            table(i) = 0
        End Try
    End Sub

    ''' <summary>
    ''' Runs a while a timer answers the dialog it opens: types text (if any) into its editable
    ''' combo box and clicks its button captioned answer; gives back its buttons' captions. A file
    ''' dialog's thumbnail maker is stopped first from another thread: the dialog's close waits for
    ''' it while it waits for this thread.
    ''' </summary>
    Private Function Answering(answer As String, a As Action, Optional text As String = Nothing) As String
        Dim seen As String = Nothing, stopping As Task = Nothing
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick,
            Sub()
                Dim f = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(x) x.Modal AndAlso x.Visible)
                If f Is Nothing Then Return
                Dim fd = TryCast(f.GetType().GetField("owner", NP)?.GetValue(f), FileDialog)
                If fd IsNot Nothing AndAlso stopping Is Nothing Then
                    Dim view = GetType(FileDialog).GetField("mwfFileView", NP).GetValue(fd)
                    stopping = Task.Run(Sub() view.GetType().GetMethod("StopThumbnailCreation", NP).Invoke(view, Nothing))
                End If
                If stopping IsNot Nothing AndAlso Not stopping.IsCompleted Then Return
                t.Stop()
                Dim all = Descendants(f)
                If text IsNot Nothing Then all.OfType(Of ComboBox).First(Function(x) x.DropDownStyle = ComboBoxStyle.DropDown).Text = text
                Dim btns = all.OfType(Of Button).ToList()
                seen = String.Join(",", btns.Select(Function(x) x.Text.Replace("&", "")))
                Dim btn = btns.FirstOrDefault(Function(x) x.Text.Replace("&", "") = answer)
                If btn Is Nothing Then f.Close() Else btn.PerformClick()
            End Sub
        t.Start()
        a()
        t.Dispose()
        Return seen
    End Function

    Private Function Descendants(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) {x}.Concat(Descendants(x)))
    End Function

    ''' <summary>
    ''' Drags a row of the layers list onto another: the row under the pointer takes the drop, then the drag ends.
    ''' With leaving, the pointer leaves the list and comes back before the drop; with late, the drop is handled
    ''' after DoDragDrop has returned, as Mono's X11 drag and drop can do.
    ''' </summary>
    Private Sub DragRow(fromRow As Integer, toRow As Integer, Optional leaving As Boolean = False, Optional late As Boolean = False)
        Dim list = frm.oObjects, p = list.PointToScreen(New Point(100, toRow * 30 + 15))
        Dim drop = Sub() GetType(Control).GetMethod("OnDragDrop", NP).Invoke(list, {New DragEventArgs(New DataObject("Object"), 1, p.X, p.Y, DragDropEffects.Move, DragDropEffects.Move)})
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick,
            Sub()
                t.Stop()
                If leaving Then GetType(Control).GetMethod("OnDragLeave", NP).Invoke(list, {EventArgs.Empty})
                If Not late Then drop()
                Dim dnd = X11Driver.GetField("Dnd", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
                dnd.GetType().GetField("tracking", NP).SetValue(dnd, False)
            End Sub
        t.Start()
        Mouse(list, "OnMouseDown", New Point(100, fromRow * 30 + 15))
        Mouse(list, "OnMouseMove", New Point(100, fromRow * 30 + 20))
        If late Then drop()
        Mouse(list, "OnMouseUp", New Point(100, toRow * 30 + 15))
        t.Dispose()
    End Sub

    ''' <summary>Clicks a ribbon item: a button, a split button's main part, a drop-down's entry or a toggle.</summary>
    Private Sub Press(item As RibbonItem)
        GetType(RibbonItem).GetMethod(If(TypeOf item Is RibbonToggleButton, "OnViewClick", "PerformClick"), NP).Invoke(item, Nothing)
    End Sub

    ''' <summary>Opens a split button's drop-down and gives back its entries' captions.</summary>
    Private Function DropDown(m As RibbonMenu) As String()
        GetType(RibbonMenu).GetMethod("OpenDropDown", NP).Invoke(m, {GetType(RibbonItem).GetProperty("View", NP).GetValue(m)})
        DirectCast(GetType(RibbonMenu).GetField("m_Popup", NP).GetValue(m), ContextMenuStrip).Close()
        Return m.Items.Cast(Of RibbonItem).Select(Function(i) i.Text).ToArray()
    End Function

    Private Function Names() As String
        Return String.Join(",", Layer().Objects.Select(Function(o) o.Name))
    End Function

    Private Sub Near(expected As Single, actual As Single)
        Assert.InRange(actual, expected - 4, expected + 4)
    End Sub

    ''' <summary>
    ''' Each creation tool draws its object where dragged, in the selected layer, lists it selected
    ''' and gives the cursor back; a QR code's typed text saves and opens again; the image tool
    ''' inserts the picture chosen in the file dialog.
    ''' </summary>
    <Fact>
    Public Sub CreationToolsDrawWhereDraggedAndImageToolInsertsPicture()
        Dim pic = IO.Path.Combine(IO.Path.GetTempPath(), "gt-canvas-test.png")
        Using b As New Bitmap(40, 30)
            b.Save(pic, Imaging.ImageFormat.Png)
        End Using
        GTHarness.Run(
            Sub()
                NewDocument()
                Dim tools = {frm.toolText, frm.toolRectangle, frm.toolEllipse, frm.toolTriangle, frm.toolRightTriangle, frm.toolText3D, frm.toolTicker, frm.toolQRCode}
                Dim types = {GetType(TextObject), GetType(RectangleObject), GetType(EllipseObject), GetType(TriangleObject), GetType(RightTriangleObject), GetType(Text3DObject), GetType(TickerObject), GetType(QRObject)}
                For i = 0 To tools.Length - 1
                    Dim o = Draw(tools(i), 100 + i * 200, 100 + i * 100, 250 + i * 200, 180 + i * 100)
                    Assert.IsType(types(i), o)
                    Dim r = o.GetBounds()
                    Near(100 + i * 200, r.X) : Near(100 + i * 100, r.Y) : Near(150, r.Width) : Near(80, r.Height)
                    Assert.Equal({o}, frm.oObjects.SelectedObjects)
                    Assert.True(frm.toolCursor.Checked AndAlso Not tools(i).Checked)
                Next
                Assert.Equal(30 * 9, frm.oObjects.Height)
                ' A double-click on the 3D text opens its text for editing; so does one on the QR code.
                Mouse(frm.pctPreview, "OnMouseDoubleClick", Pt(1175, 640), clicks:=2)
                Dim input = Application.OpenForms.OfType(Of frmTextInput).Single()
                Assert.IsType(Of Text3DObject)(input.EditObject)
                Mouse(frm.pctPreview, "OnMouseDoubleClick", Pt(1575, 840), clicks:=2)
                input = Application.OpenForms.OfType(Of frmTextInput).Single()
                input.txtText.Text = "https://example.org/qr"
                input.cmdOK.PerformClick()

                Answering("Open", Sub() frm.toolImage.PerformClick(), pic)
                Dim img = Assert.IsType(Of ImageObject)(Layer().Objects.Last())
                Assert.Equal(New GraphicsVector(40, 30, 0), img.Dimensions)
                Assert.Equal({img}, frm.oObjects.SelectedObjects)

                Dim doc = IO.Path.Combine(IO.Path.GetTempPath(), "gt-canvas-test.gtxml")
                GetType(frmmain).GetMethod("SaveDocument", NP, Nothing, {GetType(String)}, Nothing).Invoke(frm, {doc})
                NewDocument()
                GetType(frmmain).GetMethod("OpenDocument", NP).Invoke(frm, {doc})
                Assert.Equal("https://example.org/qr", Layer().Objects.OfType(Of QRObject).Single().Text)
                IO.File.Delete(doc)
            End Sub)
        IO.File.Delete(pic)
    End Sub

    ''' <summary>
    ''' Clicks select on the canvas (Shift adds) and in the list (Shift takes the range); a drag
    ''' moves the selection, showing the position in the status bar; arrows nudge; Delete removes.
    ''' </summary>
    <Fact>
    Public Sub SelectOnCanvasAndListMoveNudgeAndDelete()
        GTHarness.Run(
            Sub()
                NewDocument()
                Dim a = Draw(frm.toolRectangle, 100, 100, 300, 200)
                Dim b = Draw(frm.toolEllipse, 400, 100, 600, 200)
                Dim c = Draw(frm.toolTriangle, 700, 100, 900, 200)
                Click(frm.pctPreview, Pt(200, 150))
                Assert.Equal({a}, frm.oObjects.SelectedObjects)
                Holding(Keys.Shift, Sub() Click(frm.pctPreview, Pt(800, 150)))
                Assert.Equal({c, a}, frm.oObjects.SelectedObjects)
                ' Rows: Layer1, the triangle, the ellipse, the rectangle.
                Click(frm.oObjects, New Point(100, 45))
                Holding(Keys.Shift, Sub() Click(frm.oObjects, New Point(100, 105)))
                Assert.Equal({c, b, a}, frm.oObjects.SelectedObjects)

                Dim ax = a.X, ay = a.Y, bx = b.X, cx = c.X
                Drag(Pt(500, 150), Pt(600, 400))
                Near(100, a.X - ax) : Near(250, a.Y - ay)
                Assert.Equal({a.X - ax, a.X - ax}, {b.X - bx, c.X - cx})
                Dim shown = frm.lblPosition.Text.Split(","c)
                Near(600, CSng(shown(0))) : Near(400, CSng(shown(1)))
                Dim x = a.X
                Key(frm.pctPreview, Keys.Right)
                Assert.Equal(x + 1, a.X)
                Key(frm.pctPreview, Keys.Delete)
                Assert.Empty(Layer().Objects)
            End Sub)
    End Sub

    ''' <summary>
    ''' The layers list: rename a row inline (and undo it), the eye and the lock, add a layer, drag
    ''' a row onto another layer and onto another row, delete a layer after asking, never the last
    ''' (with the button or the Delete key).
    ''' </summary>
    <Fact>
    Public Sub LayersListRenameEyeLockAddDragAndDelete()
        GTHarness.Run(
            Sub()
                NewDocument()
                Dim l1 = Root().Objects(0)
                Dim a = Draw(frm.toolRectangle, 100, 100, 300, 200)
                ' Rows: Layer1, Rectangle1.
                Mouse(frm.oObjects, "OnMouseDoubleClick", New Point(100, 45), clicks:=2)
                Dim box = frm.oObjects.Controls.OfType(Of TextBox).Single()
                box.Text = "Box"
                Key(box, Keys.Enter)
                Assert.Equal("Box", a.Name)
                Press(frm.cmdUndoSmall)
                Assert.Equal("Rectangle1", a.Name)

                Click(frm.oObjects, New Point(25, 45))
                Assert.False(a.Visible)
                Click(frm.pctPreview, Pt(200, 150))
                Assert.Empty(frm.oObjects.SelectedObjects)
                Click(frm.oObjects, New Point(25, 45))
                Click(frm.oObjects, New Point(45, 45))
                Assert.True(a.Visible AndAlso a.Locked)
                Drag(Pt(200, 150), Pt(400, 150))
                Near(100, a.X)

                frm.cmdAddObject.PerformClick()
                Assert.Equal({Root().Objects(1)}, frm.oObjects.SelectedLayers)
                Dim b = Draw(frm.toolEllipse, 400, 100, 600, 200)
                ' Rows: Layer2, Ellipse1, Layer1, Rectangle1; then Layer2, Layer1, Rectangle1, Ellipse1.
                DragRow(1, 2)
                Assert.Equal({b, a}, Layer(0).Objects)
                DragRow(3, 2, leaving:=True)
                Assert.Equal({a, b}, Layer(0).Objects)
                DragRow(2, 3, late:=True)
                Assert.Equal({b, a}, Layer(0).Objects)

                Click(frm.oObjects, New Point(100, 15))
                Assert.Equal("Yes,No", Answering("No", Sub() frm.cmdDeleteObject.PerformClick()))
                Assert.Equal(2, Root().LayerCount)
                Answering("Yes", Sub() frm.cmdDeleteObject.PerformClick())
                Assert.Equal({l1}, Root().Objects)
                Assert.Equal("OK", Answering("OK", Sub() frm.cmdDeleteObject.PerformClick()))
                ' The Delete key on a layer: the engine refuses the last one, and asks for another.
                Assert.Equal("OK", Answering("OK", Sub() Key(frm.oObjects, Keys.Delete)))
                frm.cmdAddObject.PerformClick()
                Assert.Equal("Yes,No", Answering("Yes", Sub() Key(frm.oObjects, Keys.Delete)))
                Assert.Equal({l1}, Root().Objects)
            End Sub)
    End Sub

    ''' <summary>
    ''' Undo and redo with the small and big buttons, their history drop-downs, Ctrl+Z and Ctrl+Y;
    ''' the buttons are enabled only while there is something to undo or redo.
    ''' </summary>
    <Fact>
    Public Sub UndoRedoWithButtonsHistoriesAndKeys()
        GTHarness.Run(
            Sub()
                NewDocument()
                Dim buttons = Function() {frm.cmdUndoSmall.Enabled, frm.cmdUndoBig.Enabled, frm.cmdRedoSmall.Enabled, frm.cmdRedoBig.Enabled}
                Assert.Equal({False, False, False, False}, buttons())
                Draw(frm.toolRectangle, 100, 100, 300, 200)
                Draw(frm.toolEllipse, 400, 100, 600, 200)
                Draw(frm.toolTriangle, 700, 100, 900, 200)
                Assert.Equal({True, True, False, False}, buttons())
                Press(frm.cmdUndoSmall)
                Assert.Equal("Rectangle1,Ellipse1", Names())
                Assert.Equal({True, True, True, True}, buttons())
                Press(frm.cmdRedoBig)
                Assert.Equal("Rectangle1,Ellipse1,Triangle1", Names())

                Assert.Equal({"创建 三角形", "创建 椭圆", "创建 矩形"}, DropDown(frm.cmdUndoBig))
                Press(frm.cmdUndoBig.Items(2))
                Assert.Equal("", Names())
                Assert.Equal({False, False, True, True}, buttons())
                Assert.Equal({"创建 矩形", "创建 椭圆", "创建 三角形"}, DropDown(frm.cmdRedoSmall))
                Press(frm.cmdRedoSmall.Items(1))
                Assert.Equal("Rectangle1,Ellipse1", Names())

                Dim keyPress = Sub(k As Char) GetType(Control).GetMethod("OnKeyPress", NP).Invoke(frm, {New KeyPressEventArgs(k)})
                keyPress(ChrW(26))
                Assert.Equal("Rectangle1", Names())
                keyPress(ChrW(25))
                Assert.Equal("Rectangle1,Ellipse1", Names())
            End Sub)
    End Sub

    ''' <summary>Copy, cut and paste from the ribbon and the canvas's right-click menu; a pasted object lands on top, selected.</summary>
    <Fact>
    Public Sub CutCopyPasteFromRibbonAndRightClickMenu()
        GTHarness.Run(
            Sub()
                NewDocument()
                Dim a = Draw(frm.toolRectangle, 100, 100, 300, 200)
                Press(frm.cmdCopy)
                Press(frm.cmdPasteSmall)
                Dim b = Layer().Objects.Last()
                Assert.Equal("Rectangle1,Rectangle2", Names())
                Assert.Equal({b}, frm.oObjects.SelectedObjects)
                Press(frm.cmdCutSmall)
                Assert.Equal({a}, Layer().Objects)

                Dim menu = Function(text As String) frm.ctxRightClick.Items.Cast(Of ToolStripItem).First(Function(i) i.Text = text)
                Click(frm.pctPreview, Pt(200, 150), MouseButtons.Right)
                Assert.True(frm.ctxRightClick.Visible)
                menu("粘贴").PerformClick()
                Assert.Equal(2, Layer().Count)
                Click(frm.pctPreview, Pt(200, 150), MouseButtons.Right)
                menu("剪切").PerformClick()
                Click(frm.pctPreview, Pt(200, 150), MouseButtons.Right)
                menu("复制").PerformClick()
                frm.ctxRightClick.Close()
                Press(frm.cmdPaste)
                Assert.Equal({a.GetBounds(), a.GetBounds()}, Layer().Objects.Select(Function(o) o.GetBounds()))
            End Sub)
    End Sub

    ''' <summary>
    ''' Ctrl+wheel and the slider zoom; the wheel and the scroll bars pan; clicks hit what is shown
    ''' under the pointer; fit to window shows the whole document again. Safe areas and the align
    ''' lock (a dragged object snaps to the centre) turn on and off.
    ''' </summary>
    <Fact>
    Public Sub ZoomPanFitSafeAreasAndAlignLock()
        GTHarness.Run(
            Sub()
                NewDocument()
                Dim inst = DirectCast(GTHarness.FormField("m_Instance"), GraphicsInstance)
                Dim a = Draw(frm.toolRectangle, 1000, 560, 1200, 660)
                Holding(Keys.Control, Sub() Mouse(frm.pctPreview, "OnMouseWheel", Pt(960, 540), MouseButtons.None, 0, 120))
                Assert.Equal(112, frm.tbZoom.Value)
                Assert.Equal(1.12F, inst.Target.PanZoom.Z)
                Assert.True(frm.ContentHScroll.Visible AndAlso frm.ContentVScroll.Visible)
                DirectCast(GetType(RibbonItem).GetProperty("View", NP).GetValue(frm.tbZoom), TrackBar).Value = 300
                Assert.Equal(3.0F, inst.Target.PanZoom.Z)

                Mouse(frm.pctPreview, "OnMouseWheel", Pt(960, 540), MouseButtons.None, 0, -120)
                Assert.Equal(12 / 1000.0F * 540, inst.Target.PanZoom.Y)
                frm.ContentHScroll.Value = 100
                GetType(ScrollBar).GetMethod("OnScroll", NP).Invoke(frm.ContentHScroll, {New ScrollEventArgs(ScrollEventType.ThumbPosition, 100)})
                Assert.Equal(96.0F, inst.Target.PanZoom.X)
                Click(frm.pctPreview, Pt(900, 500))
                Assert.Empty(frm.oObjects.SelectedObjects)
                Click(frm.pctPreview, Pt(1100, 610))
                Assert.Equal({a}, frm.oObjects.SelectedObjects)
                Press(frm.cmdFitWindow)
                Assert.Equal(New GraphicsVector(0, 0, 1), inst.Target.PanZoom)
                Assert.False(frm.ContentHScroll.Visible OrElse frm.ContentVScroll.Visible)

                Press(frm.cmdSafeAreas)
                Assert.False(inst.SafeAreasVisible)
                Press(frm.cmdSafeAreas)
                Assert.True(inst.SafeAreasVisible)

                ' On from the start: the centre 1100 dragged to about 965 snaps to 960.
                Dim centre = Function() a.X + a.Dimensions.X / 2
                Assert.True(GraphicsEditor.AlignLock)
                Drag(Pt(1100, 610), Pt(965, 610))
                Assert.Equal(960, centre(), 3)
                Press(frm.cmdAlignLock)
                Assert.False(GraphicsEditor.AlignLock)
                Drag(Pt(960, 610), Pt(955, 610))
                Assert.InRange(centre(), 950, 958)
            End Sub)
    End Sub

End Class
