Imports System.Reflection
Imports System.Xml
Imports C1.Win.C1Ribbon
Imports GraphicsEngine
Imports GTDesigner

''' <summary>
''' The Effects and Styles tabs on objects drawn with the rectangle tool in the main window: each
''' change lands on the selected object, goes on the undo stack where the code records it and
''' shows in the saved document. Each test works on a new document (File, New) and leaves one.
''' </summary>
Public Class EffectsStylesTests
    Implements IDisposable

    ''' <summary>
    ''' The window is built once by GTHarness.MainForm and shared by every test in the class.
    ''' Because the constructor and Dispose both replace its document, no drawn object or undo step
    ''' carries over from one test to the next.
    ''' </summary>
    Private Shared ReadOnly Frm As frmmain = GTHarness.MainForm()

    ''' <summary>
    ''' xUnit makes a new instance of the class for each test, so this runs before every test and
    ''' Dispose runs after it.
    ''' </summary>
    Public Sub New()
        NewDocument()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        NewDocument()
    End Sub

    Private Shared Sub NewDocument()
        ' Invokes the window's non-public CreateNew through reflection with an HD1080 format, on
        ' the window's thread through GTHarness.Run. Shown later reads a 1920x1080 thumbnail of
        ' this document.
        GTHarness.Run(Sub() GetType(frmmain).GetMethod("CreateNew", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Frm, {GraphicsFormat.HD1080}))
    End Sub

    Private Shared ReadOnly Property Objects As UIObjectsManager
        Get
            ' Read from the window's field on every access rather than cached, so it always refers
            ' to the manager as it stands after the latest CreateNew.
            Return DirectCast(GTHarness.FormField("_m_Objects"), UIObjectsManager)
        End Get
    End Property

    Private Shared ReadOnly Property Undo As GraphicsEditorUndo
        Get
            ' The undo stack belongs to the current document's composition and is looked up
            ' through m_Instance each time it is used.
            Return DirectCast(GTHarness.FormField("m_Instance"), GraphicsInstance).Composition.Undo
        End Get
    End Property

    Private Shared Function LastUndo() As String
        ' Last throws on an empty stack, so this is called only after an action that the test
        ' expects to have recorded a step.
        Return Undo.GetItems().Last().GetFriendlyName()
    End Function

    ''' <summary>Draws a rectangle on the first layer with the rectangle tool; it is then the selection.</summary>
    Private Shared Function Draw(x As Single, y As Single) As GraphicsObject
        ' Brings the manager's selection up to date first, so that GetFirstSelectedLayer finds a
        ' layer of the current document.
        Objects.UpdateSelectedObjects()
        Frm.toolRectangle.PerformClick()
        ' The mouse gesture goes straight to the composition editor of the first selected layer,
        ' in document coordinates, bypassing the canvas control.
        Dim ed = Objects.GetFirstSelectedLayer().Composition.Editor
        ed.MouseDown(New GraphicsVector2(x, y), False, False)
        ' The drag ends 160 to the right of and 90 below the press, so Draw(100, 100) spans
        ' (100,100) to (260,190), and the other tests pick their pixel checks inside or outside
        ' such boxes.
        ed.MouseMove(New GraphicsVector2(x + 160, y + 90), False)
        ed.MouseUp(False, False)
        ' Refreshes the selection a second time so that GetFirstSelectedObject returns the
        ' rectangle just drawn, not what was selected before the draw.
        Objects.UpdateSelectedObjects()
        Return Objects.GetFirstSelectedObject()
    End Function

    ''' <summary>A drag of a slider to v, ended as the mouse button is let go.</summary>
    Private Shared Sub Slide(host As RibbonControlHost, v As Integer)
        Dim bar = DirectCast(host.Control, UITrackTextBar)
        ' Setting the track value moves the slider. The non-public EndGesture, called with a null
        ' sender and empty arguments, then commits the change as the release of the mouse button
        ' would.
        bar.tbTrack.Value = v
        GetType(UITrackTextBar).GetMethod("EndGesture", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(bar, {Nothing, EventArgs.Empty})
    End Sub

    ''' <summary>A click on a ribbon item's button (a menu drops down its items).</summary>
    Private Shared Sub Press(item As RibbonItem)
        ' The value of View is discarded. It is read so that the view has been asked for before
        ' OnViewClick runs, in the same order a real click has.
        GetType(RibbonItem).GetProperty("View", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(item)
        GetType(RibbonItem).GetMethod("OnViewClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(item, Nothing)
    End Sub

    ''' <summary>Saves the document as .gtxml the way Save does and gives back the saved object.</summary>
    Private Shared Function Saved(o As GraphicsObject) As XmlElement
        ' A new file name on each call keeps saves from colliding, and the file is deleted as soon
        ' as it has been loaded.
        Dim path = IO.Path.Combine(IO.Path.GetTempPath(), "effects-" & Guid.NewGuid().ToString("N") & ".gtxml")
        ' The overload of SaveDocument is selected by its single String parameter, so the document
        ' goes through the window's own save path.
        GetType(frmmain).GetMethod("SaveDocument", BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {GetType(String)}, Nothing).Invoke(Frm, {path})
        Dim xml As New XmlDocument
        xml.Load(path)
        IO.File.Delete(path)
        ' The XPath matches the first Object element anywhere whose Name child equals the object's
        ' name. When nothing matches, the result is Nothing.
        Return DirectCast(xml.SelectSingleNode("//Object[Name='" & o.Name & "']"), XmlElement)
    End Function

    ''' <summary>Whether anything is drawn at (x, y) of the document, as in its saved thumbnail.</summary>
    Private Shared Function Shown(x As Integer, y As Integer) As Boolean
        Dim inst = DirectCast(GTHarness.FormField("m_Instance"), GraphicsInstance)
        Using bmp = inst.CreateThumbnail(New GraphicsSize(1920, 1080), True)
            ' A pixel counts as drawn when its ARGB differs from opaque black, so the empty
            ' background must render pure black for the False checks to hold.
            Return bmp.GetPixel(x, y).ToArgb() <> Color.Black.ToArgb()
        End Using
    End Function

    ''' <summary>How many of a gallery's previews differ from each other.</summary>
    Private Shared Function DistinctPreviews(g As RibbonGallery) As Integer
        ' Each preview is encoded as PNG and then as Base64, so Distinct compares image content
        ' rather than Image references.
        Return g.Items.Cast(Of RibbonGalleryItem).Select(Function(i)
                                                             Using ms As New IO.MemoryStream
                                                                 i.LargeImage.Save(ms, Imaging.ImageFormat.Png)
                                                                 Return Convert.ToBase64String(ms.ToArray())
                                                             End Using
                                                         End Function).Distinct().Count()
    End Function

    Private Shared Function Effect(o As GraphicsObject, t As GraphicsEffectType) As GraphicsEffect
        ' SingleOrDefault gives Nothing when the object has no effect of that type and throws if
        ' it has two. The flip test relies on the Nothing.
        Return o.Effects.Cast(Of GraphicsEffect).SingleOrDefault(Function(e) e.Type = t)
    End Function

    Private Shared Function SavedEffect(x As XmlElement, t As GraphicsEffectType) As XmlNode
        ' A relative path: the Object under the element's Effects child whose Type text equals the
        ' enum name. It gives Nothing when that effect was not saved.
        Return x.SelectSingleNode("Effects/Object[Type='" & t.ToString() & "']")
    End Function

    <Fact>
    Public Sub SkewItsResetAndOpacity()
        GTHarness.Run(Sub()
                          Dim o = Draw(100, 100)
                          ' The Effects group becomes enabled once a drawn rectangle is selected.
                          Assert.True(Frm.rEffects.Enabled)
                          ' The skewX slider at 20 sets the X angle of the skew effect and leaves
                          ' its Y angle at 0.
                          Slide(Frm.skewX, 20)
                          Assert.Equal(New GraphicsVector2(20, 0), Effect(o, GraphicsEffectType.Skew).Angle)
                          Assert.Equal("倾斜", LastUndo())
                          Press(Frm.cmdSkewReset)
                          Assert.Equal(GraphicsVector2.Zero, Effect(o, GraphicsEffectType.Skew).Angle)
                          Assert.Equal("SkewReset", LastUndo())
                          ' After the reset, only Y is skewed, which is why the saved angle reads
                          ' "0,-10".
                          Slide(Frm.skewY, -10)
                          ' The transparency slider at 40 leaves Opacity at 0.4. Undo brings back
                          ' 1.0 and Redo restores 0.4, so the save below is taken from the redone
                          ' state.
                          Slide(Frm.tbTransparencyHost, 40)
                          Assert.Equal(0.4F, o.Opacity)
                          Assert.Equal("Opacity", LastUndo())
                          Undo.Undo()
                          Assert.Equal(1.0F, o.Opacity)
                          Undo.Redo()
                          Dim x = Saved(o)
                          Assert.Equal("0.4", x("Opacity").InnerText)
                          Assert.Equal("0,-10", SavedEffect(x, GraphicsEffectType.Skew)("Angle").InnerText)
                      End Sub)
    End Sub

    <Fact>
    Public Sub ReflectionShadowAndShadowColour()
        GTHarness.Run(Sub()
                          ' The galleries are counted before anything is drawn, so their previews
                          ' exist without a selection.
                          Assert.Equal(4, DistinctPreviews(Frm.galReflection))
                          Assert.Equal(12, DistinctPreviews(Frm.galShadow))
                          Dim o = Draw(400, 100)
                          ' (480,210) lies 20 below the rectangle, which spans (400,100) to
                          ' (560,190), so it stays black until a reflection is added.
                          Assert.False(Shown(480, 210))
                          ' Setting SelectedIndex alone applies the item, with no click. Item 2
                          ' gives a reflection depth of 0.5.
                          Frm.galReflection.SelectedIndex = 2
                          Assert.Equal(0.5F, Effect(o, GraphicsEffectType.Reflection).Depth)
                          Assert.Equal("倒影", LastUndo())
                          Assert.True(Shown(480, 210))
                          ' Shadow item 4 gives an offset of (5,5) and a black colour.
                          Frm.galShadow.SelectedIndex = 4
                          Dim sh = Effect(o, GraphicsEffectType.Shadow)
                          Assert.Equal(New GraphicsVector2(5, 5), sh.Offset)
                          Assert.Equal(ColorF.Black, sh.Color)
                          Assert.Equal("阴影", LastUndo())
                          ' The colour picker sits in the shadow gallery's menu; a pick recolours the shadow.
                          Dim picker = Frm.galShadow.MenuItems.OfType(Of RibbonColorPickerItem).First()
                          ' The colour pick must change the existing shadow without adding an undo
                          ' step, so the count taken here must still hold after it.
                          Dim steps = Undo.GetItems().Length
                          ' Pick is non-public. Red reaches the shadow as ColorF(1, 0, 0, 1),
                          ' which is saved in the same order as "1,0,0,1".
                          picker.GetType().GetMethod("Pick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(picker, {Color.Red})
                          Assert.Equal(New ColorF(1, 0, 0, 1), sh.Color)
                          Assert.Equal(steps, Undo.GetItems().Length)
                          Dim x = Saved(o)
                          Assert.Equal("0.5", SavedEffect(x, GraphicsEffectType.Reflection)("Depth").InnerText)
                          Assert.Equal("1,0,0,1", SavedEffect(x, GraphicsEffectType.Shadow)("Color").InnerText)
                      End Sub)
    End Sub

    <Fact>
    Public Sub FlipVerticalAndHorizontal()
        GTHarness.Run(Sub()
                          ' The rectangle spans (700,100) to (860,190), so (780,145) is its
                          ' centre.
                          Dim o = Draw(700, 100)
                          ' Each press toggles one flip effect. Only the undo name of the second
                          ' press is checked.
                          Press(Frm.chkVertical)
                          Press(Frm.chkHorizontal)
                          Assert.NotNull(Effect(o, GraphicsEffectType.FlipVertical))
                          Assert.NotNull(Effect(o, GraphicsEffectType.FlipHorizontal))
                          Assert.Equal("翻转", LastUndo())
                          Assert.True(Shown(780, 145))
                          ' Reflection item 3 must draw below the flipped rectangle, at (780,230).
                          Frm.galReflection.SelectedIndex = 3
                          Assert.True(Shown(780, 230))
                          ' A second press on the vertical toggle removes that effect entirely, so
                          ' it is also absent from the save, while the horizontal flip stays.
                          Press(Frm.chkVertical)
                          Assert.Null(Effect(o, GraphicsEffectType.FlipVertical))
                          Dim x = Saved(o)
                          Assert.Null(SavedEffect(x, GraphicsEffectType.FlipVertical))
                          Assert.NotNull(SavedEffect(x, GraphicsEffectType.FlipHorizontal))
                      End Sub)
    End Sub

    <Fact>
    Public Sub MaskByNameAndNone()
        GTHarness.Run(Sub()
                          ' m spans (100,400) to (260,490). o is drawn after it, spans (150,420)
                          ' to (310,510), and ends up as the selection.
                          Dim m = Draw(100, 400)
                          Dim o = Draw(150, 420)
                          ' Pressing the menu fills its items. The first item is the "none" entry,
                          ' followed by the other objects, and the selected object is not offered
                          ' as its own mask.
                          Press(Frm.mnuMask)
                          Dim names = Frm.mnuMask.Items.Cast(Of RibbonItem).Select(Function(i) i.Text).ToList()
                          Assert.Equal("无", names(0))
                          Assert.Contains(m.Name, names)
                          Assert.DoesNotContain(o.Name, names)
                          Press(Frm.mnuMask.Items(names.IndexOf(m.Name)))
                          Assert.Equal(m.Name, o.Mask.Object)
                          ' (200,450) lies in both rectangles and stays drawn. (300,500) lies in o
                          ' only, outside m, and is hidden by the mask.
                          Assert.True(Shown(200, 450))
                          Assert.False(Shown(300, 500))
                          Assert.Equal("遮罩", LastUndo())
                          Assert.Equal(m.Name, Saved(o)("Mask").InnerText)
                          ' The selection is refreshed before the menu is reopened, so the rebuilt
                          ' items belong to o again.
                          Objects.UpdateSelectedObjects()
                          Press(Frm.mnuMask)
                          ' Item 0 is the "none" entry, which clears the mask to an empty or null
                          ' name.
                          Press(Frm.mnuMask.Items(0))
                          Assert.True(String.IsNullOrEmpty(o.Mask.Object))
                      End Sub)
    End Sub

    <Fact>
    Public Sub CropFeatherAndTheirReset()
        GTHarness.Run(Sub()
                          Dim o = Draw(400, 400)
                          ' The rotation is set before cropping, so the pixel checks below test a
                          ' crop on a turned object.
                          o.Transform.Rotate = New GraphicsVector(0, 0, 0.3F)
                          ' Crop sliders run in hundredths: 10, 80, 20 and 90 become the range
                          ' (0.1, 0.8, 0.2, 0.9) in the order X0, X1, Y0, Y1. The single feather
                          ' slider at 5 sets all four sides to 5.
                          Slide(Frm.tbCropX0, 10)
                          Slide(Frm.tbCropX1, 80)
                          Slide(Frm.tbCropY0, 20)
                          Slide(Frm.tbCropY1, 90)
                          Slide(Frm.tbCropFeather, 5)
                          Assert.Equal(New GraphicsRange(0.1F, 0.8F, 0.2F, 0.9F), o.Crop.Range)
                          Assert.Equal(New GraphicsRange(5, 5, 5, 5), o.Crop.Feather)
                          Assert.Equal("裁剪", LastUndo())
                          ' A turned, cropped object shows what is left of it.
                          Assert.True(Shown(472, 450))
                          Assert.False(Shown(408, 423))
                          Dim x = Saved(o)
                          Assert.Equal("0.1,0.8,0.2,0.9", x.SelectSingleNode("Crop/Object/Range").InnerText)
                          Assert.Equal("5,5,5,5", x.SelectSingleNode("Crop/Object/Feather").InnerText)
                          ' The selection is refreshed before the reset. The reset returns the
                          ' range to the full 0 to 1 on both axes and the feather to zero.
                          Objects.UpdateSelectedObjects()
                          Press(Frm.cmdCropReset)
                          Assert.Equal(New GraphicsRange(0, 1, 0, 1), o.Crop.Range)
                          Assert.Equal(New GraphicsRange(0, 0, 0, 0), o.Crop.Feather)
                          Assert.Equal("CropReset", LastUndo())
                      End Sub)
    End Sub

    <Fact>
    Public Sub StylesFromTheStylesFileKeepPlaceSizeRotationNameAndAnchor()
        GTHarness.Run(Sub()
                          ' DirectCast throws unless the rectangle tool produced a
                          ' RectangleObject.
                          Dim o = DirectCast(Draw(700, 400), RectangleObject)
                          Dim names = Frm.galStyles.Items.Cast(Of RibbonGalleryItem).Select(Function(i) i.Text).ToList()
                          Dim shipped = Xml.Linq.XDocument.Load(IO.Path.Combine(My.Application.Info.DirectoryPath, "styles", "basic.gtxml"))
                          ' Skip(1) passes over the first Objects element of the styles file. The
                          ' gallery must list the names of the Object elements in every later
                          ' Objects element, in document order.
                          Assert.Equal(shipped.Descendants("Objects").Skip(1).Elements("Object").Select(Function(e) e.Element("Name").Value), names)
                          Assert.All(Frm.galStyles.Items.Cast(Of RibbonGalleryItem), Sub(i) Assert.NotNull(i.LargeImage))

                          ' Rotation and anchor are set before the style is applied, so the checks
                          ' below show that both survive it.
                          o.Transform.Rotate = New GraphicsVector(0, 0, 0.5F)
                          o.Anchor = GraphicsAnchor.Center
                          Dim place = o.Location, size = o.Dimensions, name = o.Name
                          ' The style is chosen by its name, not its position. It removes the fill
                          ' and sets a stroke.
                          Frm.galStyles.SelectedIndex = names.IndexOf("描边")
                          Assert.Equal(GraphicsBrushType.None, o.Fill.Type)
                          Assert.True(o.StrokeThickness > 0)
                          Assert.Equal("应用样式", LastUndo())
                          ' The gallery drops back to no selection after a style is applied, so
                          ' the same style can be chosen again.
                          Assert.Equal(-1, Frm.galStyles.SelectedIndex)
                          ' The arrays are compared element by element, so location and dimensions
                          ' must both be unchanged.
                          Assert.Equal({place, size}, {o.Location, o.Dimensions})
                          Assert.Equal(0.5F, o.Transform.Rotate.Z)
                          Assert.Equal(GraphicsAnchor.Center, o.Anchor)
                          Assert.Equal(name, o.Name)
                          Assert.Equal("None", Saved(o).SelectSingleNode("Fill/Object/Type").InnerText)

                          ' A click on the layer's row in the layers list selects the layer alone.
                          GetType(Control).GetMethod("OnMouseDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Frm.oObjects, {New MouseEventArgs(MouseButtons.Left, 1, Frm.oObjects.Width \ 2, 10, 0)})
                          Assert.IsType(Of LayerObject)(Objects.GetFirstSelectedObject())
                          Assert.False(Frm.tStyles.Enabled)
                          Assert.False(Frm.rEffects.Enabled)
                      End Sub)
    End Sub

End Class
