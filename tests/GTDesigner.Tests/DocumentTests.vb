Imports System.Collections.ObjectModel
Imports System.IO
Imports System.IO.Compression
Imports System.Reflection
Imports GraphicsEngine
Imports GTDesigner
Imports C1.Win.C1Ribbon

''' <summary>
''' The document jobs of the file menu, run on the harness window through its own handlers. The
''' dialogs they open are answered from a timer, as a user would answer them.
''' </summary>
Public Class DocumentTests
    Implements IDisposable

    ' Capitals in the folder name: the recent list must keep them to reopen the file.
    Private Shared ReadOnly Dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "GTDocs-" & Guid.NewGuid().ToString("N"))).FullName
    ''' <summary>
    ''' Every test touches this form only inside Run, and reads the values it collects there only
    ''' after Run returns.
    ''' </summary>
    Private ReadOnly frm As frmmain = MainForm()
    ''' <summary>
    ''' The timer is shared because xUnit builds a new instance of this class for each test. The
    ''' constructor starts it once, and nothing stops it, so it keeps watching for the rest of the
    ''' run.
    ''' </summary>
    Private Shared s_Watchdog As Timer

    Public Sub New()
        ' A dialog no answer expects would block the window for good: one still open ten seconds on
        ' is closed, so that the test fails instead.
        Run(Sub()
                ' Only the first constructor creates the watchdog; later tests reuse the running
                ' timer.
                If s_Watchdog IsNot Nothing Then Return
                ' Holds the forms other than the main window that were visible at the previous
                ' tick.
                Dim seen As New List(Of Form)
                s_Watchdog = New Timer With {.Interval = 10000}
                AddHandler s_Watchdog.Tick, Sub()
                                                Dim shown = Application.OpenForms.Cast(Of Form)().Where(Function(x) x IsNot frm AndAlso x.Visible).ToList()
                                                ' A form is closed only when it was also visible at
                                                ' the tick before. So a dialog that appears at 3
                                                ' seconds is noted at the 10-second tick and closed
                                                ' at the 20-second tick if it is still open: it gets
                                                ' between ten and twenty seconds.
                                                shown.Intersect(seen).ToList().ForEach(Sub(f) f.Close())
                                                seen = shown
                                            End Sub
                s_Watchdog.Start()
            End Sub)
    End Sub

    ''' <summary>Leaves the window as it starts: a blank HD1080 document with no name.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Run(Sub()
                Blank()
                ' UpdateTitle is not public, so it is reached by reflection, like CreateNew inside
                ' Blank.
                GetType(frmmain).GetMethod("UpdateTitle", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, Nothing)
            End Sub)
    End Sub

#Region "Helpers"
    Private Shared Function Inst() As GraphicsInstance
        ' m_Instance is read afresh on each call, so after New, Open or Resize this gives the
        ' replacing instance. Tests compare it with Assert.Same or NotSame to tell whether the
        ' document was replaced.
        Return DirectCast(FormField("m_Instance"), GraphicsInstance)
    End Function

    Private Shared Function Layer() As LayerObject
        ' Assumes the root composition's first object is a layer, as in a blank document. Draw and
        ' the assertions all work in that layer.
        Return DirectCast(Inst().Composition.Objects(0), LayerObject)
    End Function

    ''' <summary>A click on a ribbon item, as its button raises it.</summary>
    Private Shared Sub Click(item As RibbonItem)
        ' GetMethod with NonPublic finds only a non-public PerformClick; a public one would give
        ' Nothing here.
        GetType(RibbonItem).GetMethod("PerformClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(item, Nothing)
    End Sub

    ''' <summary>A blank, unchanged HD1080 document, as the window has after its start.</summary>
    Private Sub Blank()
        GetType(frmmain).GetMethod("CreateNew", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, {GraphicsFormat.HD1080})
    End Sub

    ''' <summary>
    ''' What the canvas tools make: a red rectangle at (100,100) 400x200, a text and a 64x48 orange
    ''' picture at (600,300), each as an undoable change.
    ''' </summary>
    Private Shared Sub Draw()
        ' The editor makes both objects as the mouse would: a press at (100,100) and a release at
        ' (500,300), giving each a 400x200 box.
        Dim ed = Layer().Composition.Editor
        For Each t In {"Rectangle", "TextBlock"}
            ed.CreateObject = t
            ed.MouseDown(New GraphicsVector2(100, 100), False, False)
            ed.MouseMove(New GraphicsVector2(500, 300), False)
            ed.MouseUp(False, False)
        Next
        Dim objs = Layer().Composition.Objects
        ' Opaque red, so the thumbnail and export checks can compare pixels with Color.Red
        ' exactly.
        DirectCast(objs(0), RectangleObject).Fill.Color = New ColorF(1, 0, 0, 1)
        DirectCast(objs(1), TextObject).Text = "Hello"
        ' The text is moved down to (100,600) so it does not cover the rectangle's pixels that the
        ' tests sample.
        objs(1).Location = New GraphicsVector(100, 600, 0)
        ' The picture is written into the test folder as pic.png. The zip test looks for it as
        ' resources/pic.png, and the open test deletes this copy.
        Dim png = Path.Combine(Dir, "pic.png")
        Using b As New Bitmap(64, 48), g As Graphics = Graphics.FromImage(b)
            g.Clear(Color.Orange)
            b.Save(png, Imaging.ImageFormat.Png)
        End Using
        Dim io As New ImageObject(Layer().Composition)
        io.Bitmap.Source = png
        ed.AddImageObject(io)
        ' The location is set after AddImageObject, so the picture sits at (600,300) at its 64x48
        ' size.
        io.Location = New GraphicsVector(600, 300, 0)
    End Sub

    Private Shared Function DocXml() As String
        ' Tests compare this serialised form before saving and after loading to show that a file
        ' holds the same document.
        Return Inst().Composition.ToDocument().Xml.OuterXml
    End Function

    Private Shared Function AllControls(c As Control) As IEnumerable(Of Control)
        ' Recursive walk of the control tree; each control comes before its own children.
        Return c.Controls.Cast(Of Control)().SelectMany(Function(k) {k}.Concat(AllControls(k)))
    End Function

    ''' <summary>
    ''' Answers, in turn, the dialogs that the next call on the window's thread shows (a modal dialog
    ''' blocks its caller), from a timer. An answer that fails closes its dialog.
    ''' </summary>
    Private Sub Answer(ParamArray answers() As Action(Of Form))
        ' i counts the answers given so far. ticks counts the ticks a file dialog has been
        ' waiting.
        Dim i As Integer = 0, ticks As Integer = 0
        Dim last As Form = Nothing
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               ' The form just answered is skipped because it can still be visible
                               ' at the next tick, which would otherwise answer it twice.
                               Dim f = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(x) x IsNot frm AndAlso x IsNot last AndAlso x.Visible)
                               If f Is Nothing Then Exit Sub
                               ' Mono's file dialog (the one with a file list) hangs when answered within
                               ' about half a second of showing; it is given a second.
                               ticks += 1
                               ' A ListView marks the file dialog. With a 100 ms interval, waiting
                               ' until the tenth tick gives it about a second.
                               If AllControls(f).OfType(Of ListView)().Any() AndAlso ticks < 10 Then Exit Sub
                               ticks = 0
                               ' The state moves on before the answer runs, so a tick that comes
                               ' while the answer is still running (its click can start another
                               ' modal loop) takes the next answer instead of repeating this one.
                               last = f
                               i += 1
                               ' After the last answer no more dialogs are expected, so the timer
                               ' goes before that answer runs.
                               If i = answers.Length Then t.Dispose()
                               Try
                                   answers(i - 1)(f)
                               Catch
                                   ' Closing the dialog lets the blocked call return, so the test
                                   ' fails on its assertions instead of hanging.
                                   f.Close()
                               End Try
                           End Sub
        t.Start()
    End Sub

    Private Shared Function Press(text As String) As Action(Of Form)
        ' Matches the caption exactly, with no mnemonic stripping. A missing button throws, and
        ' Answer then closes the dialog.
        Return Sub(f) AllControls(f).OfType(Of Button)().First(Function(b) b.Text = text).PerformClick()
    End Function

    ''' <summary>Types the path into a file dialog and accepts it.</summary>
    Private Shared Function FileName(file As String) As Action(Of Form)
        Return Sub(f)
                   ' The file dialog's only editable combo box is taken as its file name box.
                   AllControls(f).OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = file
                   f.AcceptButton.PerformClick()
               End Sub
    End Function

    ''' <summary>Picks the format in the format dialog and accepts it.</summary>
    Private Shared Function Format(name As String) As Action(Of Form)
        Return Sub(f)
                   ' The items are the GraphicsFormat names (see the New test), so a name selects
                   ' its format.
                   DirectCast(f, frmNewDocument).cboFormat.SelectedItem = name
                   f.AcceptButton.PerformClick()
               End Sub
    End Function

    Private Sub SaveAs(file As String)
        ' The answer has to be armed before the click, because the click does not return while the
        ' modal dialog is open.
        Answer(FileName(file))
        Click(frm.cmdSaveAs)
    End Sub

    Private Function Title(name As String) As String
        ' Window captions take the form "licensed title - document name".
        Return GTMain.Licensing.Title & " - " & name
    End Function
#End Region

    <Fact>
    Public Sub NewOffersFormatsAndGivesBlankDocumentOfThatSize()
        Dim offered As String() = Nothing
        Run(Sub()
                Blank()
                Dim old = Inst()
                Answer(Sub(f)
                           ' The items are read before Format accepts the dialog and closes it.
                           offered = DirectCast(f, frmNewDocument).cboFormat.Items.Cast(Of String)().ToArray()
                           Format("PAL")(f)
                       End Sub)
                          Click(frm.cmdNew)
                          ' A new instance replaces the old one rather than the old one being
                          ' cleared.
                          Assert.NotSame(old, Inst())
                      End Sub)
        ' Every format is offered, in the enum's order.
        Assert.Equal([Enum].GetNames(GetType(GraphicsFormat)), offered)
        Run(Sub()
                ' PAL gives a 720x576 document.
                Assert.Equal(New GraphicsSize(720, 576), Inst().Size)
                Assert.Empty(Layer().Composition.Objects)
                ' A new document has the unnamed caption.
                Assert.Equal(Title("未命名"), frm.Text)
                Assert.Equal("PAL", frm.lblFormat.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub SaveAsWritesEveryObjectThenSaveWritesTheSameFileAgain()
        Dim gtxml = Path.Combine(Dir, "Saved.gtxml"), gtzip = Path.Combine(Dir, "Saved.gtzip")
        Dim saved As String = Nothing
        Run(Sub()
                Blank()
                Draw()
                ' The XML is captured before any save, so both files are checked against the drawn
                ' document.
                saved = DocXml()
                SaveAs(gtxml)
                Assert.Equal(Title("Saved.gtxml"), frm.Text)
                SaveAs(gtzip)
                Assert.Equal(Title("Saved.gtzip"), frm.Text)
                ' The most recently saved file heads the recent list.
                Assert.Equal(gtzip, New GraphicsUI.GraphicsSettings().GetRecent()(0))
            End Sub)
        Assert.Equal(saved, GraphicsDocumentXML.Load(gtxml).Xml.OuterXml)
        Using zip As New ZipArchive(IO.File.OpenRead(gtzip))
            ' The thumbnail is a third of 1920x1080. The rectangle (100,100) to (500,300) becomes
            ' (33,33) to (167,100), so (100,66) is red. The picture (600,300) to (664,348) becomes
            ' about (200,100) to (221,116), so (205,105) is orange.
            Using s = zip.GetEntry("thumbnail.png").Open(), thumb As New Bitmap(s)
                Assert.Equal(New Size(640, 360), thumb.Size)
                Assert.Equal(Color.Red.ToArgb(), thumb.GetPixel(100, 66).ToArgb())
                Assert.Equal(Color.Orange.ToArgb(), thumb.GetPixel(205, 105).ToArgb())
            End Using
            ' The picture is copied into the zip as a resource.
            Assert.NotNull(zip.GetEntry("resources/pic.png"))
        End Using
        Assert.Equal(saved, GraphicsDocumentXML.Load(gtzip).Xml.OuterXml)

        Run(Sub()
                Layer().Composition.Objects(0).Location = New GraphicsVector(300, 300, 0)
                saved = DocXml()
                ' Save asks for no file and writes to the last Save As target, the gtzip.
                Click(frm.cmdSave)
            End Sub)
        Assert.Equal(saved, GraphicsDocumentXML.Load(gtzip).Xml.OuterXml)
    End Sub

    <Fact>
    Public Sub OpenByDialogCommandLineAndRecentBringsObjectsBackAndRefusesOtherFiles()
        Dim file = Path.Combine(Dir, "Opened.gtzip"), bad = Path.Combine(Dir, "Bad.gtxml")
        ' A file with the document extension but no document in it.
        IO.File.WriteAllText(bad, "<html>not a document</html>")
        Dim saved As String = Nothing
        Run(Sub()
                Blank()
                Draw()
                saved = DocXml()
                SaveAs(file)
            End Sub)
        ' The picture is read back from the zip once it is gone from its own place.
        IO.File.Delete(Path.Combine(Dir, "pic.png"))
        ' My.Application is one per thread: the window's.
        Dim app = Run(Function() GetType(frmmain).Assembly.GetType("GTDesigner.My.MyProject").GetProperty("Application", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing))
        ' InternalCommandLine is not public. It is set to the file before OnLoad runs again, so
        ' the window opens the file as at its start, and it is emptied afterwards so a later
        ' OnLoad opens nothing.
        Dim cmd = GetType(ApplicationServices.ConsoleApplicationBase).GetProperty("InternalCommandLine", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim byDialog As Action = Sub()
                                     Answer(FileName(file))
                                     Click(frm.cmdOpen)
                                 End Sub
        Dim byCommandLine As Action = Sub()
                                          cmd.SetValue(app, New ReadOnlyCollection(Of String)({file}))
                                          GetType(Form).GetMethod("OnLoad", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, {EventArgs.Empty})
                                          cmd.SetValue(app, New ReadOnlyCollection(Of String)({}))
                                      End Sub
        ' Three routes: the open dialog, the command line, and the first entry of the application
        ' menu's right pane, which is the file saved last.
        For Each open In {byDialog, byCommandLine, Sub() Click(frm.rAppMenu.RightPaneItems(0))}
            Run(Sub()
                    Blank()
                    open()
                    Assert.Equal(Title("Opened.gtzip"), frm.Text)
                    ' Index 2 is the picture, added after the rectangle and the text.
                    Dim img = DirectCast(Layer().Composition.Objects(2), ImageObject).Bitmap
                    ' The original pic.png was deleted, so these pixels can only come from the
                    ' zip.
                    Assert.Equal(Color.Orange.ToArgb(), DirectCast(img.GetImage(), Bitmap).GetPixel(1, 1).ToArgb())
                    ' After opening, Source points to the picture's new place; putting the old
                    ' path back makes the XML comparable.
                    Assert.Equal(saved, DocXml().Replace(img.Source, Path.Combine(Dir, "pic.png")))
                End Sub)
        Next
        Run(Sub()
                Dim before = Inst()
                ' Two dialogs: the file dialog, then the message about the bad file, answered with
                ' OK.
                Answer(FileName(bad), Press("OK"))
                Click(frm.cmdOpen)
                ' A refused file leaves the current instance and caption untouched.
                Assert.Same(before, Inst())
                Assert.Equal(Title("Opened.gtzip"), frm.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub SavePromptYesSavesNoGoesOnCancelStopsNewOpenAndClose()
        Dim file = Path.Combine(Dir, "Prompted.gtxml")
        Run(Sub()
                Blank()
                Draw()
                Dim before = Inst()
                ' Cancel in the save prompt stops New, Open and Close alike, and the window stays
                ' up with the same document.
                Answer(Press("Cancel"))
                Click(frm.cmdNew)
                Answer(Press("Cancel"))
                Click(frm.cmdOpen)
                Answer(Press("Cancel"))
                frm.Close()
                Assert.True(frm.Visible)
                Assert.Same(before, Inst())
                ' Yes, then Cancel in the file dialog, also keeps the window and the document.
                Answer(Press("Yes"), Press("Cancel"))
                frm.Close()
                Assert.True(frm.Visible)

                ' No skips saving and goes straight on to the format dialog.
                Answer(Press("No"), Format("HD1080"))
                Click(frm.cmdNew)
                Assert.NotSame(before, Inst())
                Assert.Empty(Layer().Composition.Objects)

                Draw()
                ' The document has no name, so Yes leads to a file dialog before the format
                ' dialog.
                Answer(Press("Yes"), FileName(file), Format("HD1080"))
                Click(frm.cmdNew)
                Assert.Empty(Layer().Composition.Objects)
            End Sub)
        ' The first layer's objects in the saved file: the rectangle, the text and the picture.
        Assert.Equal(3, GraphicsDocumentXML.Load(file).Root.SelectSingleNode("Objects/Object/Objects").ChildNodes.Count)
    End Sub

    <Fact>
    Public Sub ExportPngDrawsTheDocumentAtItsSize()
        Dim file = Path.Combine(Dir, "Export.png")
        Run(Sub()
                Blank()
                Draw()
                Answer(FileName(file))
                Click(frm.cmdExportPNG)
            End Sub)
        Using png As New Bitmap(file)
            ' Exported at the document's own size.
            Assert.Equal(New Size(1920, 1080), png.Size)
            ' (300,200) lies inside the rectangle (100,100) to (500,300), and (630,320) inside the
            ' picture (600,300) to (664,348).
            Assert.Equal(Color.Red.ToArgb(), png.GetPixel(300, 200).ToArgb())
            Assert.Equal(Color.Orange.ToArgb(), png.GetPixel(630, 320).ToArgb())
            ' (1500,900) is outside every object, and uncovered areas export fully transparent.
            Assert.Equal(0, png.GetPixel(1500, 900).A)
        End Using
    End Sub

    <Fact>
    Public Sub ResizeScalesObjectsIntoNewUnnamedDocument()
        Dim caption As String = Nothing
        Run(Sub()
                Blank()
                Draw()
                ' Saving under a name first shows that the resized document loses that name.
                SaveAs(Path.Combine(Dir, "Resized.gtxml"))
                Answer(Sub(f)
                           caption = f.Text
                           Format("HD720")(f)
                       End Sub)
                          Click(frm.cmdResize)
                          Assert.Equal(New GraphicsSize(1280, 720), Inst().Size)
                          Dim r = Layer().Composition.Objects(0)
                          ' 1920 to 1280 scales by two thirds: 100 gives 66.67, 400 gives 266.67,
                          ' 200 gives 133.33.
                          Assert.Equal({66.67, 66.67, 266.67, 133.33}, {r.Location.X, r.Location.Y, r.Dimensions.X, r.Dimensions.Y}.Select(Function(v) Math.Round(v, 2)))
                          Assert.Equal(Title("未命名"), frm.Text)
                          Assert.Equal("HD720", frm.lblFormat.Text)
                      End Sub)
        Assert.Equal("调整大小", caption)
    End Sub

    <Fact>
    Public Sub ImportPsdBehindItsLicenceFlagOpensUnnamedDocumentOfItsSize()
        Dim psd = Path.Combine(Dir, "Art.psd")
        ' ImageMagick draws a 640x480 navy image with an orange 100x100 square at its top-left
        ' corner.
        Using p = Process.Start(New ProcessStartInfo("convert", "-size 640x480 xc:navy -fill orange -draw ""rectangle 0,0 99,99"" -depth 8 """ & psd & """") With {.UseShellExecute = False})
            p.WaitForExit()
        End Using
        Run(Sub()
                Blank()
                ' The test licence leaves PSD import off.
                Assert.False(frm.cmdImportPSD.Enabled)
                ' What Load does when the licence has the PSD flag.
                frm.cmdImportPSD.Enabled = True
                Answer(FileName(psd))
                Click(frm.cmdImportPSD)
                ' Restored from the licence so later tests see the button as the window sets it.
                frm.cmdImportPSD.Enabled = GTMain.Licensing.PSDImport
                Assert.Equal(New GraphicsSize(640, 480), Inst().Size)
                ' The PSD becomes one picture that fills the document.
                Dim pic = Assert.IsType(Of ImageObject)(Assert.Single(Layer().Composition.Objects))
                Assert.Equal(New GraphicsVector(640, 480, 0), pic.Dimensions)
                ' (50,50) falls in the orange square, and (300,300) in the navy background.
                Assert.Equal(Color.Orange.ToArgb(), DirectCast(pic.Bitmap.GetImage(), Bitmap).GetPixel(50, 50).ToArgb())
                Assert.Equal(Color.Navy.ToArgb(), DirectCast(pic.Bitmap.GetImage(), Bitmap).GetPixel(300, 300).ToArgb())
                Assert.Equal(Title("未命名"), frm.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub HelpHandsItsAddressToTheShellAndLogShowsTheLogSoFar()
        Dim shown As String = Nothing, caret As Integer
        Run(Sub()
                ' Mono has no shell handler for a web address here, so the attempt is logged.
                Dim before = GTMain.Log.ToString().Length
                Click(frm.cmdHelp)
                Assert.Contains("[Error] BrowseURL: System.ComponentModel.Win32Exception", GTMain.Log.ToString().Substring(before))
                Answer(Sub(f)
                           shown = DirectCast(f, frmLog).txtLog.Text
                           ' The caret position is read so the test can check that the log opens
                           ' scrolled to its end.
                           caret = DirectCast(f, frmLog).txtLog.SelectionStart
                           f.Close()
                       End Sub)
                          Click(frm.cmdLog)
                      End Sub)
        Assert.Equal(GTMain.Log.ToString(), shown)
        Assert.Contains("BrowseURL", shown)
        ' The caret sits after the last character.
        Assert.Equal(shown.Length, caret)
    End Sub

End Class
