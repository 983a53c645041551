Imports System.IO
Imports System.Reflection
Imports System.Xml
Imports C1.Win.C1Ribbon
Imports GraphicsEngine
Imports GTDesigner

''' <summary>
''' The Home tab's jobs on shapes drawn with the creation tools: text formatting, fill and stroke
''' brushes, arrange, and the right-click menu's brush and arrange items.
''' </summary>
Public Class HomeTabTests

    Private Const NonPublic As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance

    <Fact>
    Public Sub TextFormattingLandsOnTheSelectedText()
        ' The line height is typed into its drop-down first, Enter going through the message loop between the two runs.
        GTHarness.Run(Sub()
                          Draw(NewDocument().toolText, 100, 100, 800, 300)
                          TypeAndEnter(GTHarness.MainForm().mnuTextLineHeight, Member(Of UITrackTextBar)(GTHarness.FormField("m_Text"), "m_LineHeightValue"), "150")
                      End Sub)
        OnUI(AddressOf TextJob)
    End Sub

    <Fact>
    Public Sub FillTakesColoursGradientAndPicture()
        OnUI(AddressOf FillJob)
    End Sub

    ''' <summary>With texture folders stripes and stripes2, each category of the picture dialog lists only its own pictures.</summary>
    <Fact>
    Public Sub PictureCategoriesListOnlyTheirOwnFolder()
        Dim textures = Path.Combine(Path.GetDirectoryName(GetType(frmBitmap).Assembly.Location), "textures")
        For Each name In {"stripes/a.png", "stripes2/b.png"}
            Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(textures, name)))
            Using b As New Bitmap(8, 8)
                b.Save(Path.Combine(textures, name), Imaging.ImageFormat.Png)
            End Using
        Next
        ' The dialog reads the folders once a process: it is made to read them again.
        Dim cache = Function(name As String) GetType(frmBitmap).GetField(name, BindingFlags.NonPublic Or BindingFlags.Static)
        Dim reload = Sub()
                         cache("m_TextureList").SetValue(Nothing, Nothing)
                         DirectCast(cache("m_TabList").GetValue(Nothing), List(Of String)).Clear()
                     End Sub
        reload()
        Dim listed As New Dictionary(Of String, String)
        Try
            OnUI(Sub()
                     Draw(NewDocument().toolRectangle, 200, 200, 400, 300)
                     WhenShown(Of frmBitmap)(
                         Sub(d)
                             For Each c In {"stripes", "stripes2"}
                                 d.lstCategories.SelectedItem = c
                                 listed(c) = String.Join(",", d.lstTextures.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
                             Next
                             d.cmdCancel.PerformClick()
                         End Sub)
                     Click(Member(Of RibbonButton)(GTHarness.FormField("m_FillBrush"), "m_Bitmap"))
                 End Sub)
        Finally
            Directory.Delete(Path.Combine(textures, "stripes"), True)
            Directory.Delete(Path.Combine(textures, "stripes2"), True)
            reload()
        End Try
        Assert.Equal("a", listed("stripes"))
        Assert.Equal("b", listed("stripes2"))
    End Sub

    <Fact>
    Public Sub StrokeTakesColourThicknessDashAndCorners()
        OnUI(AddressOf StrokeJob)
    End Sub

    <Fact>
    Public Sub ArrangeOrdersAlignsDocksAndGroups()
        OnUI(AddressOf ArrangeJob)
    End Sub

    <Fact>
    Public Sub RightClickMenuEditsBrushesAndArranges()
        OnUI(AddressOf MenuJob)
    End Sub

    Private Shared Sub TextJob()
        Dim f = GTHarness.MainForm(), t = DirectCast(f.oObjects.SelectedObjects.Single(), TextObject)
        Member(Of ContextMenuStrip)(f.mnuTextLineHeight, "m_Popup").Close()
        ' The font box opens the selector, whose rows (30 pixels) show the fonts: the current one on white, the others on black.
        Dim fonts = DirectCast(f.cboRFontName.Control, UIFontComboBox)
        Invoke(fonts, "OnClick", EventArgs.Empty)
        Dim sel = Member(Of frmFontSelector)(fonts, "m_Form"), top = sel.vertScroll.Value
        ' Fewer fonts than the 20 rows also start at the first.
        Assert.InRange(top, 0, Math.Max(0, fonts.Items.Count - 20))
        Dim cur = sel.m_SelectedIndex, other = If(cur = 0, 1, cur - 1)
        Dim rows = Member(Of Bitmap)(sel, "m_Bitmap")
        Assert.Equal({Color.White.ToArgb(), Color.Black.ToArgb()}, {rows.GetPixel(1, (cur - top) * 30 + 1).ToArgb(), rows.GetPixel(1, (other - top) * 30 + 1).ToArgb()})
        Invoke(sel, "OnMouseClick", New MouseEventArgs(MouseButtons.Left, 1, 10, (other - top) * 30 + 15, 0))
        Assert.Equal(fonts.Items(other), t.FontFamily)
        DirectCast(f.cboRFontSize.Control, ComboBox).Text = "36"
        Pick(f.cboFontWeight, "Bold")
        For Each b In {f.cmdItalic, f.cmdUnderline, f.cmdStrikethrough, f.cmdTextCenter, f.cmdTextVAlignBottom, f.cmdWordWrapping, f.cmdUppercase, f.cmdRTL}
            Click(b)
        Next
        Assert.Equal(New Object() {36.0F, GraphicsFontWeight.Bold, GraphicsFontStyle.Italic, True, True, GraphicsTextAlign.Center, GraphicsVerticalAlign.Bottom,
                                   GraphicsWordWrapping.NoWrap, GraphicsTextEffect.UpperCase, GraphicsReadingDirection.FlowDirectionRightToLeft, 1.5F},
                     New Object() {t.FontSize, t.FontWeight, t.FontStyle, t.HasDecoration(GraphicsTextDecorationLocation.Underline), t.HasDecoration(GraphicsTextDecorationLocation.Strikethrough),
                                   t.TextAlign, t.VerticalAlign, t.WordWrapping, t.TextEffect, t.ReadingDirection, t.LineSpacing})
        For Each mode As RibbonToggleButton In f.mnuTextAutoSize.Items
            Click(mode)
            Assert.Equal(mode.Tag, t.AutoSize)
        Next
        Assert.Equal({"行距", "字体", "字号", "FontWeight", "斜体", "文本效果", "文本效果", "文本水平对齐", "文本垂直对齐", "文本自动换行", "文本大写", "文本从右到左", "文本自动缩放"},
                     UndoNames().Skip(1).Take(13))
        Dim x = Saved().SelectSingleNode("//Object[@Type='TextBlock']")
        Assert.Equal({"36", "Bold", "Italic", "Center", "1.5", "Fit"}, {"FontSize", "FontWeight", "FontStyle", "TextAlign", "LineSpacing", "AutoSize"}.Select(Function(n) x(n).InnerText))
        ' The text is drawn in its fill colour (white) within its box.
        Dim frame = Canvas()
        Assert.Contains(Enumerable.Range(0, 800 * 300), Function(i) frame.GetPixel(100 + i Mod 800, 100 + i \ 800).R > 200)
    End Sub

    Private Shared Sub FillJob()
        Dim f = NewDocument(), fill = GTHarness.FormField("m_FillBrush")
        Dim br = DirectCast(Draw(f.toolRectangle, 200, 200, 400, 300), RectangleObject).Fill
        PickColor(Member(Of RibbonColorPickerItem)(fill, "m_ColorPicker"), Color.Red)
        Slide(Member(Of UITrackTextBar)(fill, "m_ColorPickerAlpha"), 50)
        Assert.Equal(Color.FromArgb(128, 255, 0, 0).ToArgb(), Argb(br.Color))
        ' Opened again, the menu shows the colour just picked first among the recent ones.
        Member(Of EventHandler)(f.mnuFillBrush, "DropDownEvent").Invoke(f.mnuFillBrush, EventArgs.Empty)
        Dim recent = Member(Of RibbonColorPickerItem)(fill, "m_ColorPickerRecent")
        Assert.Equal(Color.Red.ToArgb(), recent.Palette(0).ToArgb())
        PickColor(recent, Color.Blue)
        Assert.Equal(Color.Blue.ToArgb(), Argb(br.Color))
        ' 更多颜色...: the colour dialog's pick lands on OK and is kept first among the recent colours in the settings.
        WhenShown(Of GraphicsUI.frmColorDialog)(
            Sub(d)
                d.SelectedColor = Color.Lime
                DirectCast(d.Controls.Find("cmdOK", True)(0), Button).PerformClick()
            End Sub)
        Click(Member(Of RibbonButton)(fill, "m_ColorPickerMore"))
        Assert.Equal(Color.Lime.ToArgb(), Argb(br.Color))
        GTDesigner.My.MySettings.Default.Reload()
        Assert.Equal(Color.Lime.ToArgb(), GraphicsUI.UIColorHelper.RecentColorsFromString(GTDesigner.My.MySettings.Default.RecentColors)(0).ToArgb())
        Click(Member(Of RibbonButton)(fill, "m_Transparent"))
        Assert.Equal(GraphicsBrushType.None, br.Type)
        ' The gradient dialog: a stop added, radial, 45 degrees, mirrored; Apply shows it at once, then OK.
        Dim applied As GraphicsBrushType
        WhenShown(Of frmGradient)(
            Sub(d)
                d.cmdAddStop.PerformClick()
                ' A stop added and removed again: the selection moves to a stop still there.
                d.cmdAddStop.PerformClick()
                d.cmdRemoveStop.PerformClick()
                Assert.Contains(d.gStops.SelectedItem, d.gStops.Items)
                d.cboGradientType.Text = "RadialGradient"
                d.tAngle.Value = 45
                d.cboWrap.Text = "Mirror"
                d.cmdApply.PerformClick()
                applied = br.Type
                d.cmdOK.PerformClick()
            End Sub)
        Click(Member(Of RibbonButton)(fill, "m_Gradient"))
        Assert.Equal(GraphicsBrushType.RadialGradient, applied)
        Assert.Equal({0, 0.1F, 1}, br.Stops.Cast(Of GraphicsGradientStop)().Select(Function(s) s.Position).OrderBy(Function(p) p))
        Assert.Equal(New Object() {45.0F, GraphicsWrap.Mirror, GraphicsWrap.Mirror}, New Object() {br.GradientAngle, br.WrapX, br.WrapY})
        ' The picture dialog lists the texture folder; a picture file, size mode, wrap and scale land on OK.
        Dim png = Path.Combine(Path.GetTempPath(), "fill" & Guid.NewGuid().ToString("N") & ".png"), listed As Integer
        Using b As New Bitmap(8, 8)
            Graphics.FromImage(b).Clear(Color.Red)
            b.Save(png, Imaging.ImageFormat.Png)
        End Using
        WhenShown(Of frmBitmap)(
            Sub(d)
                listed = d.lstTextures.Items.Count
                d.txtSource.Text = png
                d.cboSizeMode.Text = "UniformToFill"
                d.cboWrapX.Text = "Repeat"
                d.txtScaleX.Text = "2"
                d.cmdOK.PerformClick()
            End Sub)
        Click(Member(Of RibbonButton)(fill, "m_Bitmap"))
        Assert.Equal(1, listed)
        Assert.Equal(New Object() {GraphicsBrushType.Bitmap, png, GraphicsSizeMode.UniformToFill, GraphicsWrap.Repeat, 2.0F},
                     New Object() {br.Type, br.Bitmap.Source, br.BitmapSizeMode, br.WrapX, br.BitmapScale.X})
        Assert.Equal(Color.Red.ToArgb(), Canvas().GetPixel(400, 350).ToArgb())
        Assert.Equal({"笔刷颜色", "颜色透明度", "笔刷颜色", "笔刷颜色", "笔刷类型", "渐变", "渐变", "图片切换", "笔刷类型"}, UndoNames().Skip(1))
        Dim x = Saved().SelectSingleNode("//Object[@Type='Rectangle']/Fill/Object")
        Assert.Equal({"Bitmap", png, "UniformToFill", "3"}, {x("Type").InnerText, x("Bitmap").InnerText, x("BitmapSizeMode").InnerText, x("Stops").ChildNodes.Count.ToString()})
        File.Delete(png)
    End Sub

    Private Shared Sub StrokeJob()
        Dim f = NewDocument(), stroke = GTHarness.FormField("m_StrokeBrush")
        Dim r = DirectCast(Draw(f.toolRectangle, 200, 200, 400, 300), RectangleObject)
        Assert.True(f.cboStrokeCorners.Visible)
        ' A new shape's outline takes a palette colour as it is, opaque.
        PickColor(Member(Of RibbonColorPickerItem)(stroke, "m_ColorPicker"), Color.Yellow)
        f.cboStrokeThickness.Text = "12"
        Assert.Equal(Color.Yellow.ToArgb(), Argb(r.StrokeBrush.Color))
        Assert.Equal(Color.Yellow.ToArgb(), Canvas().GetPixel(204, 350).ToArgb())
        Pick(f.cboStrokeStyle, "虚线")
        Pick(f.cboStrokeCorners, "方形")
        Assert.Equal(New Object() {12.0F, GraphicsDashStyle.Dash, GraphicsCornerStyle.Square}, New Object() {r.StrokeThickness, r.StrokeStyle.DashStyle, r.CornerStyle})
        Assert.Equal({"笔刷颜色", "描边粗细", "描边样式", "圆角样式"}, UndoNames().Skip(1))
        Inst().Composition.Undo.Undo()
        Assert.Equal(GraphicsCornerStyle.Round, r.CornerStyle)
        Dim x = Saved().SelectSingleNode("//Object[@Type='Rectangle']")
        Assert.Equal({"12", "Dash", "1,1,0,1"}, {"StrokeThickness", "StrokeStyle/Object/DashStyle", "StrokeBrush/Object/Color"}.Select(Function(n) x.SelectSingleNode(n).InnerText))
        ' Only rectangles have corners.
        Draw(f.toolEllipse, 700, 200, 300, 300)
        Assert.False(f.cboStrokeCorners.Visible)
    End Sub

    Private Shared Sub ArrangeJob()
        Dim f = NewDocument()
        Dim a = Draw(f.toolRectangle, 100, 100, 200, 100), b = Draw(f.toolEllipse, 500, 300, 200, 100)
        Dim w = a.Width, h = a.Height
        ClickCanvas(150, 150)
        Dim order As New List(Of Integer)
        For Each cmd In {f.cmdBringForward, f.cmdSendBackward, f.cmdBringForward.Items(1), f.cmdSendBackward.Items(1)}
            Click(cmd)
            order.Add(a.ZIndex)
        Next
        Assert.Equal({1, 0, 1, 0}, order)
        Click(f.cmdAlignRight)
        Click(f.cmdAlignBottom)
        Assert.Equal(String.Join(",", 1920 - w, 1080 - h, w, h), Bounds(a))
        ' A locked object refuses alignment and records nothing.
        a.Locked = True
        Dim steps = UndoNames().Length
        Click(f.cmdAlignLeft)
        Assert.Equal({1920 - w, steps}, {a.X, UndoNames().Length})
        a.Locked = False
        Click(f.cmdDockLeft)
        Assert.Equal("0,0," & w & ",1080", Bounds(a))
        Click(f.cmdDockRight)
        Assert.Equal(1920 - w & ",0," & w & ",1080", Bounds(a))
        ' Both shapes go into a new layer cropped to them.
        Dim bx = b.X
        SelectBoth(f, a, b)
        Click(f.cmdGroup)
        Dim group = Assert.IsType(Of LayerObject)(Inst().Composition.Objects.Last())
        Assert.Equal({a, b}, group.Composition.Objects)
        Assert.Equal(bx & ",0," & (1920 - bx) & ",1080", Bounds(group))
        Assert.Equal({"BringForward", "SendBackward", "BringToFront", "SendToBack", "Align Right", "Align Bottom", "Dock Left", "Dock Right", "CreateGroup"}, UndoNames().Skip(2))
        Assert.Equal(2, Saved().SelectNodes("/*/Objects/Object[@Type='Layer']").Count)
    End Sub

    Private Shared Sub MenuJob()
        Dim f = NewDocument()
        Dim item = Function(path As String) As ToolStripItem
                       Dim items = f.ctxRightClick.Items, found As ToolStripItem = Nothing
                       For Each t In path.Split(">"c)
                           found = items.Cast(Of ToolStripItem)().First(Function(i) i.Text = t)
                           If TypeOf found Is ToolStripMenuItem Then items = DirectCast(found, ToolStripMenuItem).DropDownItems
                       Next
                       Return found
                   End Function
        Dim a = Draw(f.toolRectangle, 100, 100, 200, 100), b = Draw(f.toolRectangle, 500, 300, 200, 100)
        ClickCanvas(150, 150, MouseButtons.Right)
        Assert.True(f.ctxRightClick.Visible)
        ' 编辑填充 / 编辑描边 open the Home tab's fill or stroke menu.
        For Each t In {"编辑填充", "编辑描边"}
            item(t).PerformClick()
            Dim popup = Member(Of ContextMenuStrip)(If(t = "编辑填充", f.mnuFillBrush, f.mnuStrokeBrush), "m_Popup")
            Assert.True(popup IsNot Nothing AndAlso popup.Visible, t)
            popup.Close()
        Next
        For Each t In {"上移一层>置于顶层", "下移一层>置于底层", "上移一层>上移一层", "下移一层>下移一层", "上移一层"}
            item(t).PerformClick()
        Next
        Assert.Equal(1, a.ZIndex)
        item("对齐>底部对齐").PerformClick()
        Assert.Equal(1080 - a.Height, a.Y)
        item("停靠>右").PerformClick()
        Assert.Equal(1920 - a.Width & ",0," & a.Width & ",1080", Bounds(a))
        SelectBoth(f, a, b)
        item("创建组图层").PerformClick()
        Assert.Equal(2, Inst().Composition.LayerCount)
        Assert.Equal({"BringToFront", "SendToBack", "BringForward", "SendBackward", "BringForward", "Align Bottom", "Dock Right", "CreateGroup"}, UndoNames().Skip(2))
    End Sub

#Region "Helpers"
    ' Runs a job on the window's thread and leaves a blank document for the next test.
    Private Shared Sub OnUI(job As Action)
        GTHarness.Run(Sub()
                          Try
                              job()
                          Finally
                              NewDocument()
                          End Try
                      End Sub)
    End Sub

    Private Shared Function Inst() As GraphicsInstance
        Return DirectCast(GTHarness.FormField("m_Instance"), GraphicsInstance)
    End Function

    ' A non-public field or WithEvents member of o or of its base classes.
    Private Shared Function Member(Of T)(o As Object, name As String) As T
        Dim ty = o.GetType()
        Do Until ty.GetMember(name, NonPublic).Length > 0
            ty = ty.BaseType
        Loop
        Return DirectCast(If(ty.GetField(name, NonPublic)?.GetValue(o), ty.GetProperty(name, NonPublic)?.GetValue(o)), T)
    End Function

    Private Shared Sub Invoke(o As Object, method As String, arg As Object)
        GetType(Control).GetMethod(method, NonPublic).Invoke(o, {arg})
    End Sub

    ' A new blank document, as 新建 makes it.
    Private Shared Function NewDocument() As frmmain
        Dim f = GTHarness.MainForm()
        GetType(frmmain).GetMethod("CreateNew", NonPublic).Invoke(f, {Nothing})
        f.oObjects.Clear()
        Return f
    End Function

    ' The canvas point over a document point (the document fits the canvas, unzoomed).
    Private Shared Function ToCanvas(x As Single, y As Single) As Point
        Dim c = GTHarness.MainForm().pctPreview, s = Inst().Size
        Dim w As Single = Math.Min(c.Width, c.Height / 9.0F * 16), h As Single = w / 16 * 9
        Return New Point(CInt((c.Width - w) / 2 + x / (s.Width - 1) * (w - 1)), CInt((c.Height - h) / 2 + y / (s.Height - 1) * (h - 1)))
    End Function

    Private Shared Sub Mouse(what As String, x As Single, y As Single, Optional b As MouseButtons = MouseButtons.Left)
        Dim p = ToCanvas(x, y)
        Invoke(GTHarness.MainForm().pctPreview, what, New MouseEventArgs(b, 1, p.X, p.Y, 0))
    End Sub

    Private Shared Sub ClickCanvas(x As Single, y As Single, Optional b As MouseButtons = MouseButtons.Left)
        Mouse("OnMouseDown", x, y, b)
        Mouse("OnMouseUp", x, y, b)
    End Sub

    ' Picks a creation tool and drags it over the canvas; returns the new, selected object.
    Private Shared Function Draw(tool As ToolStripButton, x As Single, y As Single, w As Single, h As Single) As GraphicsObject
        tool.PerformClick()
        Mouse("OnMouseDown", x, y)
        Mouse("OnMouseMove", x + w, y + h)
        Mouse("OnMouseUp", x + w, y + h)
        Return GTHarness.MainForm().oObjects.SelectedObjects.Last()
    End Function

    ' Both objects selected, as a shift-click on the canvas leaves them.
    Private Shared Sub SelectBoth(f As frmmain, a As GraphicsObject, b As GraphicsObject)
        a.OwnerComposition.Editor.SelectObject(a)
        a.OwnerComposition.Editor.SelectObject(b)
        Member(Of UIObjectsManager)(f, "m_Objects").UpdateSelectedObjects()
    End Sub

    ' A click on a ribbon button (a toggle flips).
    Private Shared Sub Click(item As RibbonItem)
        Dim t = TryCast(item, RibbonToggleButton)
        If t IsNot Nothing Then t.Pressed = Not t.Pressed Else GetType(RibbonItem).GetMethod("PerformClick", NonPublic).Invoke(item, Nothing)
    End Sub

    ' An entry of a ribbon combo picked.
    Private Shared Sub Pick(combo As RibbonComboBox, text As String)
        combo.Text = text
        Member(Of EventHandler)(combo, "ChangeCommittedEvent").Invoke(combo, EventArgs.Empty)
    End Sub

    Private Shared Sub PickColor(p As RibbonColorPickerItem, c As Color)
        GetType(RibbonColorPickerItem).GetMethod("Pick", NonPublic).Invoke(p, {c})
    End Sub

    ' A slider dragged to v.
    Private Shared Sub Slide(bar As UITrackTextBar, v As Integer)
        Dim tb = DirectCast(bar.Controls.Find("tbTrack", True)(0), TrackBar)
        tb.Value = v
        Invoke(tb, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
    End Sub

    ' Opens a ribbon drop-down, types text into the box of the slider it hosts and sends Enter
    ' there; the window's message loop hands the key on once this run ends.
    Private Shared Sub TypeAndEnter(menu As RibbonMenu, bar As UITrackTextBar, text As String)
        GetType(RibbonMenu).GetMethod("OpenDropDown", NonPublic).Invoke(menu, {GetType(RibbonItem).GetProperty("View", NonPublic).GetValue(menu)})
        ' The pointer over the box selects its item; a click there gives the box the focus.
        Member(Of ContextMenuStrip)(menu, "m_Popup").Items.OfType(Of ToolStripControlHost)().Single(Function(h) h.Control Is bar).Select()
        bar.tbValue.Focus()
        bar.tbValue.Text = text
        Dim ui = GetType(Form).Assembly, msg = ui.GetType("System.Windows.Forms.Msg")
        ui.GetType("System.Windows.Forms.XplatUI").GetMethod("PostMessage", BindingFlags.NonPublic Or BindingFlags.Static, Nothing, {GetType(IntPtr), msg, GetType(IntPtr), GetType(IntPtr)}, Nothing).Invoke(Nothing,
            {bar.tbValue.Handle, [Enum].ToObject(msg, &H100), New IntPtr(Keys.Enter), IntPtr.Zero})
    End Sub

    ' Does what a modal dialog of type T needs once it shows.
    Private Shared Sub WhenShown(Of T As Form)(act As Action(Of T))
        Dim tm As New Timer With {.Interval = 50}
        AddHandler tm.Tick, Sub()
                                Dim f = Application.OpenForms.OfType(Of T)().FirstOrDefault()
                                If f Is Nothing OrElse Not f.Visible Then Return
                                tm.Dispose()
                                act(f)
                            End Sub
        tm.Start()
    End Sub

    Private Shared Function UndoNames() As String()
        Return Inst().Composition.Undo.GetItems().Select(Function(s) s.GetFriendlyName()).ToArray()
    End Function

    ' The document saved as .gtxml and read back.
    Private Shared Function Saved() As XmlDocument
        Dim path = IO.Path.Combine(IO.Path.GetTempPath(), "home" & Guid.NewGuid().ToString("N") & ".gtxml")
        GetType(frmmain).GetMethod("SaveDocument", NonPublic, Nothing, {GetType(String)}, Nothing).Invoke(GTHarness.MainForm(), {path})
        Dim x As New XmlDocument
        x.Load(path)
        File.Delete(path)
        Return x
    End Function

    ' The canvas's frame, once redrawn.
    Private Shared Function Canvas() As Bitmap
        GTHarness.MainForm().pctPreview.Refresh()
        Return Inst().Target.Surface.Bitmap
    End Function

    Private Shared Function Bounds(o As GraphicsObject) As String
        Dim r = o.GetBounds()
        Return String.Join(",", r.X, r.Y, r.Width, r.Height)
    End Function

    Private Shared Function Argb(c As ColorF) As Integer
        Return D2DEngine.GDIHelper.ToColor(c).ToArgb()
    End Function
#End Region

End Class
