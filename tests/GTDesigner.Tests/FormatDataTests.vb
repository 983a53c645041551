Imports System.IO
Imports System.Reflection
Imports System.Xml
Imports C1.Win.C1Ribbon
Imports GraphicsEngine
Imports GTDesigner

''' <summary>
''' The Format and Data tabs of the main window (built as GTMain builds it behind the licence
''' check) on objects drawn on the canvas with the toolbar, driven through the window's own
''' controls. Each test starts and ends on a new blank document.
''' </summary>
Public Class FormatDataTests

    ''' <summary>
    ''' The window is shared by all tests here. Each test body runs inside OnNewDocument instead of
    ''' a constructor and Dispose.
    ''' </summary>
    Private Shared ReadOnly Frm As frmmain = GTHarness.MainForm()

    Private Shared Sub Raise(target As Object, name As String, ParamArray args() As Object)
        ' Finds an instance method by name, public or not. An overloaded name would make GetMethod
        ' throw, so only single-overload handlers are raised this way.
        target.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).Invoke(target, args)
    End Sub

    Private Shared Function Inst() As GraphicsInstance
        Return DirectCast(GTHarness.FormField("m_Instance"), GraphicsInstance)
    End Function

    ''' <summary>Runs a test on the window's thread between two new blank documents.</summary>
    Private Shared Sub OnNewDocument(test As Action)
        GTHarness.Run(Sub()
                          ' CreateNew gets Nothing as its argument here.
                          Raise(Frm, "CreateNew", New Object() {Nothing})
                          Try
                              test()
                          Finally
                              ' In Finally, so a failed assertion still leaves a blank document
                              ' for the next test.
                              Raise(Frm, "CreateNew", New Object() {Nothing})
                              ' Drawn now, not while the test host shuts down after the last test.
                              Application.DoEvents()
                          End Try
                      End Sub)
    End Sub

    Private Shared Sub Canvas(what As String, x As Integer, y As Integer)
        ' Calls the canvas control's protected mouse handlers, so x and y are control pixels
        ' rather than document units.
        Raise(Frm.pctPreview, what, New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
    End Sub

    ''' <summary>Picks the tool and drags out an object on the canvas; gives the new object.</summary>
    Private Shared Function Draw(tool As ToolStripButton) As GraphicsObject
        ' Drags from (100,100) to (200,160) on the canvas. Single throws if the draw leaves no
        ' object or several selected.
        tool.PerformClick()
        Canvas("OnMouseDown", 100, 100)
        Canvas("OnMouseMove", 200, 160)
        Canvas("OnMouseUp", 200, 160)
        Return Frm.oObjects.GetFirstSelectedLayer().Composition.Editor.SelectedObjects.Single()
    End Function

    ''' <summary>Double-click into the number box, type, Enter.</summary>
    Private Shared Sub TypeInto(host As UIDragNumberBoxHost, text As String)
        Dim txt = DirectCast(host.Control, UIDragNumberBox).txtValue
        ' The double-click puts the box into typing, and Enter commits the typed text.
        Raise(txt, "OnDoubleClick", EventArgs.Empty)
        txt.Text = text
        Raise(txt, "OnKeyDown", New KeyEventArgs(Keys.Enter))
    End Sub

    Private Shared Sub DragBox(host As UIDragNumberBoxHost, dx As Integer)
        Dim txt = DirectCast(host.Control, UIDragNumberBox).txtValue
        ' Drags the box's text horizontally by dx pixels. In the tests, one pixel moves the value
        ' by one unit: width typed as 350 then dragged by 50 ends at 400.
        Raise(txt, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 10, 5, 0))
        Raise(txt, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, 10 + dx, 5, 0))
        Raise(txt, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 10 + dx, 5, 0))
    End Sub

    ''' <summary>A click on a row of the objects list (0 is the first layer).</summary>
    Private Shared Sub ClickList(row As Integer)
        ' Rows are 30 pixels high and the click lands on a row's vertical centre, so row 1 is hit
        ' at y 45.
        Dim e As New MouseEventArgs(MouseButtons.Left, 1, 100, row * 30 + 15, 0)
        Raise(Frm.oObjects, "OnMouseDown", e)
        Raise(Frm.oObjects, "OnMouseUp", e)
    End Sub

    Private Shared Function Shown(host As UIDragNumberBoxHost) As Single
        ' Gives the value the box displays, so the tests can compare it with the object's own
        ' property.
        Return DirectCast(host.Control, UIDragNumberBox).Value
    End Function

    ''' <summary>A click on a ribbon item, as its view gives it.</summary>
    Private Shared Sub ClickItem(item As RibbonItem)
        Raise(item, "OnViewClick")
    End Sub

    Private Shared Function LastUndo() As String
        Return Inst().Composition.Undo.GetItems().Last().GetFriendlyName()
    End Function

    ''' <summary>The text of a property of o in the document saved as .gtxml.</summary>
    Private Shared Function Saved(o As GraphicsObject, path As String) As String
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), "FormatDataTests.gtxml")
        Inst().Composition.ToDocument().Save(file)
        Dim xml As New XmlDocument
        xml.Load(file)
        IO.File.Delete(file)
        ' path is appended below the matched Object. A missing node makes SelectSingleNode return
        ' Nothing, and reading InnerText then throws.
        Return xml.SelectSingleNode("//Object[Name='" & o.Name & "']/" & path).InnerText
    End Function

    Private Shared Function Pixel(x As Integer, y As Integer) As Integer
        ' Invalidate is called before the read so that the pixel reflects the latest change. Only
        ' the green channel is returned, and the tests compare it against bright and dark
        ' thresholds.
        Inst().Invalidate()
        Return Inst().Target.Surface.Bitmap.GetPixel(x, y).G
    End Function

    ''' <summary>
    ''' Answers the next (modal) file dialog with path, from a timer on the window's thread. The
    ''' dialog is answered on the timer's second sight of it: Mono's dialog hangs when its Open
    ''' button is pressed before it has settled.
    ''' </summary>
    Private Shared Sub AnswerFileDialog(path As String)
        ' Must be started before the action that opens the dialog, because the modal dialog blocks
        ' that action until it is answered. The timer ticks every 500 ms.
        Dim t As New Timer With {.Interval = 500}
        Dim seen As Boolean
        AddHandler t.Tick, Sub()
                               ' The first visible modal form is taken to be the file dialog.
                               Dim dlg = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Modal AndAlso f.Visible)
                               If dlg Is Nothing Then Return
                               If Not seen Then
                                   seen = True
                                   Return
                               End If
                               ' Disposed before answering, so that it cannot answer a later
                               ' dialog.
                               t.Dispose()
                               dlg.ActiveControl.Text = path
                               dlg.AcceptButton.PerformClick()
                           End Sub
        t.Start()
    End Sub

    Private Shared Function Picture(w As Integer, h As Integer, c As Color) As String
        ' The width is part of the file name, so the 160-wide and 64-wide pictures are separate
        ' files.
        Dim file = Path.Combine(Path.GetTempPath(), "FormatDataTests" & w & ".png")
        Using b As New Bitmap(w, h), g = Graphics.FromImage(b)
            g.Clear(c)
            b.Save(file, Imaging.ImageFormat.Png)
        End Using
        Return file
    End Function

    <Fact>
    Public Sub LocationSizeRotationTypedDraggedAndFollowingTheCanvas()
        OnNewDocument(Sub()
                          Dim r = Draw(Frm.toolRectangle)
                          Dim drawn = r.Location
                          ' Moved on the canvas, the boxes follow.
                          Canvas("OnMouseDown", 150, 130)
                          Canvas("OnMouseMove", 170, 140)
                          Canvas("OnMouseUp", 170, 140)
                          Assert.True(r.Location.X > drawn.X AndAlso r.Location.Y > drawn.Y)
                          Assert.Equal(r.Location.X, Shown(Frm.txtLocationX))
                          Assert.Equal(r.Location.Y, Shown(Frm.txtLocationY))

                          TypeInto(Frm.txtLocationX, "100")
                          Assert.Equal("Location", LastUndo())
                          TypeInto(Frm.txtLocationY, "100")
                          TypeInto(Frm.txtDimensionsWidth, "350")
                          ' Width typed as 350 and then dragged by 50 gives the 400 asserted
                          ' below.
                          DragBox(Frm.txtDimensionsWidth, 50)
                          Assert.Equal("Dimensions", LastUndo())
                          TypeInto(Frm.txtDimensionsHeight, "100")
                          TypeInto(Frm.txtDimensionsDepth, "7")
                          ' 90 is typed in degrees, but the object stores π/2 for Z, which is
                          ' saved as "0,0,1.57…".
                          TypeInto(Frm.txtRotateZ, "90")
                          Assert.Equal("Rotate", LastUndo())
                          ' The depth of the location starts from where the drag leaves it and
                          ' ends at 3, as asserted next.
                          DragBox(Frm.txtLocationZ, 3)
                          Assert.Equal(New GraphicsVector(100, 100, 3), r.Location)
                          Assert.Equal(New GraphicsVector(400, 100, 7), r.Dimensions)
                          Assert.Equal(Math.PI / 2, r.Transform.Rotate.Z, 4)
                          Assert.Equal("100,100,3", Saved(r, "Location"))
                          Assert.StartsWith("0,0,1.57", Saved(r, "Transform/Object/Rotate"))
                          ' A 400x100 box at (100,100) turned a quarter about its centre (300,150).
                          Assert.True(Pixel(300, 300) > 200)
                          ' Turned a quarter, the box spans x 250 to 350 and y -50 to 350.
                          ' (300,300) falls inside it, while (150,150), inside the unturned box,
                          ' now falls outside.
                          Assert.True(Pixel(150, 150) < 100)
                      End Sub)
    End Sub

    <Fact>
    Public Sub GeometryAndCornerRadiusOnARectangle()
        OnNewDocument(Sub()
                          Dim r = DirectCast(Draw(Frm.toolRectangle), RectangleObject)
                          ' The corner-radius group shows only because a rectangle is selected.
                          Assert.True(Frm.gRadius.Visible)
                          ' Selecting gallery item 1 switches the geometry to Cuboid and records
                          ' an undo step.
                          Frm.galGeometry.Items(1).Selected = True
                          Assert.Equal("Geometry", LastUndo())
                          Assert.Equal("Cuboid", Saved(r, "Geometry/Object/Type"))

                          TypeInto(Frm.txtRadiusX, "20")
                          Assert.Equal("Radius", LastUndo())
                          DragBox(Frm.txtRadiusY, 10)
                          Assert.Equal(New GraphicsVector2(20, 10), r.Radius)
                          Assert.Equal("20,10", Saved(r, "Radius"))
                          ' The reset zeroes both radii, and the X box is refreshed to show 0.
                          ClickItem(Frm.cmdRadiusReset)
                          Assert.Equal(GraphicsVector2.Zero, r.Radius)
                          Assert.Equal("RadiusReset", LastUndo())
                          Assert.Equal(0, Shown(Frm.txtRadiusX))
                      End Sub)
    End Sub

    <Fact>
    Public Sub TickerTypeDirectionAndSpeed()
        OnNewDocument(Sub()
                          Dim t = DirectCast(Draw(Frm.toolTicker), TickerObject)
                          Assert.True(Frm.gTicker.Visible)
                          ' Setting a combo's Text applies the choice at once, and each of the
                          ' three records its own undo step under the name asserted.
                          Frm.cboTickerType.Text = "Roll"
                          Assert.Equal("滚动类型", LastUndo())
                          Frm.cboTickerDirection.Text = "Up"
                          Assert.Equal("滚动方向", LastUndo())
                          Frm.cboTickerSpeed.Text = "5"
                          Assert.Equal("滚动速度", LastUndo())
                          Assert.Equal("Roll", Saved(t, "TickerType"))
                          Assert.Equal("Up", Saved(t, "TickerDirection"))
                          Assert.Equal("5", Saved(t, "TickerSpeed"))
                      End Sub)
    End Sub

    <Fact>
    Public Sub ImageSizeModeAndBrowse()
        OnNewDocument(Sub()
                          Dim wide = Picture(160, 90, Color.White)
                          ' Armed before the image tool is clicked, because the file dialog that
                          ' click opens is modal.
                          AnswerFileDialog(wide)
                          Frm.toolImage.PerformClick()
                          ' Row 0 is the layer, so row 1 is the image object just added.
                          ClickList(1)
                          Dim img = DirectCast(Frm.oObjects.SelectedObjects.Single(), ImageObject)
                          Assert.Equal(wide, img.Bitmap.Source)
                          Assert.True(Frm.gImage.Enabled)
                          Frm.cboImageSize.Text = "Uniform"
                          Assert.Equal("图像缩放模式", LastUndo())
                          Assert.Equal("Uniform", Saved(img, "SizeMode"))
                          ' Uniform fitting keeps the 160x90 picture at its aspect ratio, so it
                          ' fills a 90-pixel band centred in the 300-pixel height and leaves 105
                          ' pixels above it.
                          TypeInto(Frm.txtDimensionsHeight, "300")
                          ' 160x90 fitted into 160x300 lies across the middle, black above.
                          Assert.True(Pixel(80, 150) > 200 AndAlso Pixel(80, 80) < 50)

                          AnswerFileDialog(Picture(64, 64, Color.Lime))
                          ' The 64x64 lime square fitted into 160x300 becomes 160x160, centred
                          ' between y 70 and 230, so (80,80) turns bright green.
                          ClickItem(Frm.cmdImageBrowse)
                          Assert.True(Pixel(80, 80) > 200)
                          AnswerFileDialog(wide)
                          ' The first item of the right-click menu browses for the picture too.
                          ' Choosing the wide picture again brings back the dark area above its
                          ' band.
                          Dim browse = Frm.ctxRightClick.Items(0)
                          Assert.True(browse.Available)
                          browse.PerformClick()
                          Assert.True(Pixel(80, 80) < 50)
                          Assert.Equal(wide, Saved(img, "Bitmap/Object/Source"))
                      End Sub)
    End Sub

    <Fact>
    Public Sub CompositingAnchorBoundingSourceAndPadding()
        OnNewDocument(Sub()
                          ' The ellipse is drawn first, so it is the only other object the
                          ' bounding menu can offer.
                          Dim other = Draw(Frm.toolEllipse)
                          Dim r = Draw(Frm.toolRectangle)
                          Frm.cboCompositingMode.Text = "Additive"
                          Assert.Equal("CompositingMode", LastUndo())
                          Assert.Equal("Additive", Saved(r, "CompositingMode"))

                          ' Changing the anchor must not move the object on screen. Only the
                          ' reference point changes, so the X box then shows the right edge of the
                          ' bounds.
                          Dim onScreen = r.GetBounds()
                          Frm.cboAnchor.Text = "BottomRight"
                          Assert.Equal(onScreen, r.GetBounds())
                          Assert.Equal(onScreen.Right, Shown(Frm.txtLocationX))
                          Assert.Equal("Anchor", LastUndo())
                          Assert.Equal("BottomRight", Saved(r, "Anchor"))

                          ClickItem(Frm.mnuBoundingSource)
                          ' ClickItem opens the menu's popup, which is reached through the
                          ' non-public m_Popup field and closed so that it does not stay open.
                          Dim popup = DirectCast(GetType(RibbonMenu).GetField("m_Popup", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(Frm.mnuBoundingSource), ContextMenuStrip)
                          popup.Close()
                          Assert.Equal({"无", other.Name}, Frm.mnuBoundingSource.Items.Cast(Of RibbonItem).Select(Function(i) i.Text))
                          ' Item 1 is the ellipse. Choosing it puts the ellipse's name on the
                          ' menu's own text.
                          ClickItem(Frm.mnuBoundingSource.Items(1))
                          Assert.Equal(other.Name, Frm.mnuBoundingSource.Text)
                          Assert.Equal("边界框", LastUndo())
                          Assert.Equal(other.Name, Saved(r, "Bounding/Object/Object"))

                          TypeInto(Frm.txtBoundingX0, "4")
                          Assert.Equal("BoundingPadding", LastUndo())
                          ' Dragging by 5 from zero gives the X1 padding of 5 asserted below.
                          DragBox(Frm.txtBoundingX1, 5)
                          TypeInto(Frm.txtBoundingY0, "6")
                          TypeInto(Frm.txtBoundingY1, "7")
                          Assert.Equal(New GraphicsRange(4, 5, 6, 7), r.Bounding.Padding)
                          Assert.Equal("4,5,6,7", Saved(r, "Bounding/Object/Padding"))

                          ClickItem(Frm.mnuBoundingSource)
                          popup.Close()
                          ' Item 0 is the "none" entry, which clears the bounding object, saved as
                          ' empty text.
                          ClickItem(Frm.mnuBoundingSource.Items(0))
                          Assert.Equal("", Saved(r, "Bounding/Object/Object"))
                      End Sub)
    End Sub

    <Fact>
    Public Sub DataFlagsOnAnObjectAndNoneOnALayer()
        OnNewDocument(Sub()
                          Dim r = Draw(Frm.toolRectangle)
                          Assert.True(Frm.tData.Enabled)
                          ' Each click toggles one flag, so the second click on Hidden clears it
                          ' again. The save writes the enum's text, "NoEvents, Visible".
                          ClickItem(Frm.chkDataHidden)
                          ClickItem(Frm.chkDataNoEvents)
                          ClickItem(Frm.chkDataVisible)
                          Assert.Equal(GraphicsDataFlags.Hidden Or GraphicsDataFlags.NoEvents Or GraphicsDataFlags.Visible, r.DataFlags)
                          ClickItem(Frm.chkDataHidden)
                          Assert.Equal(GraphicsDataFlags.NoEvents Or GraphicsDataFlags.Visible, r.DataFlags)
                          Assert.Equal("NoEvents, Visible", Saved(r, "DataFlags"))

                          ' Selecting the layer row disables the Data tab. Selecting the object
                          ' again refills the three boxes from its flags.
                          ClickList(0)
                          Assert.False(Frm.tData.Enabled)
                          ClickList(1)
                          Assert.True(Frm.tData.Enabled)
                          Assert.False(Frm.chkDataHidden.Checked)
                          Assert.True(Frm.chkDataNoEvents.Checked AndAlso Frm.chkDataVisible.Checked)
                      End Sub)
    End Sub

    ''' <summary>
    ''' A typed edit is one undo step however many keystrokes it takes, text that is no number
    ''' leaves the object alone, Ctrl+Z shows the undone value in the boxes, and a layer gets no
    ''' rotation, geometry or bounding groups.
    ''' </summary>
    <Fact>
    Public Sub TypedEditIsOneUndoStepAndLayersHideObjectGroups()
        OnNewDocument(Sub()
                          Dim r = Draw(Frm.toolRectangle)
                          Dim x = r.Location.X
                          Dim steps = Inst().Composition.Undo.GetItems().Length
                          Dim txt = DirectCast(Frm.txtLocationX.Control, UIDragNumberBox).txtValue
                          Raise(txt, "OnDoubleClick", EventArgs.Empty)
                          ' Each assignment applies at once, since 120 is reached with no Enter.
                          ' "12x" is no number and leaves the object as it was, and all four
                          ' entries together add just one undo step.
                          For Each typed In {"1", "12", "12x", "120"}
                              txt.Text = typed
                          Next
                          Assert.Equal(120, r.Location.X)
                          Assert.Equal(steps + 1, Inst().Composition.Undo.GetItems().Length)
                          ' Character 26 is what Ctrl+Z produces as a key press. The undo puts
                          ' both the object and its box back to the X from before the typing.
                          Raise(Frm, "OnKeyPress", New KeyPressEventArgs(ChrW(26)))
                          Assert.Equal(x, r.Location.X)
                          Assert.Equal(x, Shown(Frm.txtLocationX))

                          ' On a layer the Format group stays enabled, but its rotation, geometry
                          ' and bounding groups are hidden.
                          ClickList(0)
                          Assert.True(Frm.rFormat.Enabled)
                          Assert.False(Frm.gRotate.Visible OrElse Frm.gGeometry.Visible OrElse Frm.gBounding.Visible)
                      End Sub)
    End Sub

End Class
