Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports C1.Win.C1Ribbon
Imports GraphicsEngine
Imports GTDesigner

''' <summary>
''' The Transitions (storyboards) tab. The licence refuses its Animations flag, so each test first
''' builds the animations manager as frmmain.SetupTransitionsTab does but with the flag on, in
''' frmmain's place; the one built at start is unhooked from the shared ribbon controls.
''' </summary>
Public Class TransitionsTests
    Implements IDisposable

    Private Const Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
    Private Shared s_Manager As UIAnimationsManager

    ''' <summary>Leaves the shared window with a blank document, as it starts.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        GTHarness.Run(Sub() GetType(frmmain).GetMethod("CreateNew", Flags).Invoke(GTHarness.MainForm(), {Nothing}))
    End Sub

    ''' <summary>
    ''' A new document (frmmain.CreateNew) holding two rectangles drawn with the tool, both
    ''' selected, under the animations manager built with the flag on.
    ''' </summary>
    Private Shared Function NewDocumentWithTwoRectangles(frm As frmmain) As GraphicsObject()
        If s_Manager Is Nothing Then
            Dim old = DirectCast(GTHarness.FormField("m_Transitions"), UIAnimationsManager)
            For Each p In GetType(UIAnimationsManager).GetProperties(Flags Or BindingFlags.DeclaredOnly)
                p.SetValue(old, Nothing)
            Next
            Dim h = DirectCast([Delegate].CreateDelegate(GetType(EventHandler), old, GetType(UIAnimationsManager).GetMethod("m_TransitionIndexToggles_PressedChange", Flags)), EventHandler)
            For Each t In {frm.tbTransition1, frm.tbTransition2, frm.tbTransition3}
                RemoveHandler t.PressedChanged, h
            Next
            s_Manager = New UIAnimationsManager(True, frm.rStoryboards, frm.gTransitions, frm.glTransitions, frm.cmdTransitionsPlayStop, frm.cmdPlayInOut,
                                                frm.cboTransition, frm.cboTransitionDelay, frm.cboTransitionDuration, frm.chkReverse, frm.cboAnimationStyle,
                                                frm.cmdClockPlay, frm.cmdClockPause, frm.gDirection, frm.cboTransitionSpeed, frm.gTransitionOptions,
                                                frm.gTransitionOptionsContinuous, New RibbonToggleButton() {frm.tbTransition1, frm.tbTransition2, frm.tbTransition3},
                                                frm.cmdPrevEvent, frm.cmdNextEvent, frm.mnuStoryboardCopyTo, frm.cmdPlayTransitions, frm.cmdPlayInOutTransitions,
                                                frm.gTransitionExtra, frm.cboAxis)
            GetType(frmmain).GetField("m_Transitions", Flags).SetValue(frm, s_Manager)
            frm.rMenu.GetType().GetMethod("SelectTab", Flags).Invoke(frm.rMenu, {frm.rStoryboards})
        End If
        GetType(frmmain).GetMethod("CreateNew", Flags).Invoke(frm, {Nothing})
        Dim layer = DirectCast(Root().Objects(0), LayerObject)
        Dim om = DirectCast(GTHarness.FormField("_m_Objects"), UIObjectsManager)
        om.SelectSingleLayer(layer)
        For Each x In {-80, 80}
            frm.toolRectangle.PerformClick()
            For Each m In {"OnMouseDown", "OnMouseUp"}
                GetType(Control).GetMethod(m, Flags).Invoke(frm.pctPreview, {New MouseEventArgs(MouseButtons.Left, 1, frm.pctPreview.Width \ 2 + x, frm.pctPreview.Height \ 2, 0)})
            Next
        Next
        Dim rects = layer.Composition.Objects
        Assert.Equal(2, rects.Length)
        layer.Composition.Editor.SelectObject(rects(0))
        om.UpdateSelectedObjects()
        Return rects
    End Function

    Private Shared Function Root() As GraphicsComposition
        Return DirectCast(GTHarness.FormField("m_Instance"), GraphicsInstance).Composition
    End Function

    ''' <summary>A click on a ribbon item, as its button raises it.</summary>
    Private Shared Sub Click(item As RibbonItem)
        GetType(RibbonItem).GetMethod("PerformClick", Flags).Invoke(item, Nothing)
    End Sub

    ''' <summary>Raises an event of a ribbon item (e.g. a menu's DropDown) as the item does.</summary>
    Private Shared Sub Raise(item As Object, name As String)
        DirectCast(item.GetType().GetField(name & "Event", Flags).GetValue(item), EventHandler).Invoke(item, EventArgs.Empty)
    End Sub

    ''' <summary>Chooses the event in the list, the slot, then the transition in the gallery.</summary>
    Private Shared Sub Pick(frm As frmmain, evt As GraphicsEventType, slot As Integer, transition As String)
        frm.cboTransition.SelectedItem = frm.cboTransition.Items.First(Function(i) i.Text = evt.ToString())
        Dim toggles = {frm.tbTransition1, frm.tbTransition2, frm.tbTransition3}
        toggles(slot).Pressed = True
        frm.glTransitions.Items.First(Function(i) i.Text = transition).Selected = True
    End Sub

    Private Shared Function Builder(o As GraphicsObject, evt As GraphicsEventType, slot As Integer) As GraphicsAnimationBuilder
        Return Root().GetStoryboard(evt, "").GetAnimationBuilderByIndex(o.Name, slot)
    End Function

    ''' <summary>Waits (the window's loop running) until f is true or 10 seconds pass.</summary>
    Private Shared Function WaitFor(f As Func(Of Boolean)) As Boolean
        Dim until = DateTime.Now.AddSeconds(10)
        Do Until GTHarness.Run(f)
            If DateTime.Now > until Then Return False
            Thread.Sleep(100)
        Loop
        Return True
    End Function

    <Fact>
    Public Sub GalleryPickGivesSelectedObjectsTheTransitionOnEventAndSlotWithUndoAndSavesIt()
        Dim frm = GTHarness.MainForm()
        Dim gtxml = Path.Combine(Path.GetTempPath(), "transitions-test.gtxml")
        GTHarness.Run(Sub()
                          Dim objs = NewDocumentWithTwoRectangles(frm)
                          Assert.True(frm.rStoryboards.Enabled)
                          Pick(frm, GraphicsEventType.Showing, 1, "Slide")
                          For Each o In objs
                              Assert.IsType(Of SlideTransition)(Builder(o, GraphicsEventType.Showing, 1))
                              Assert.Null(Builder(o, GraphicsEventType.Showing, 0))
                          Next
                          Assert.Equal("SelectAnimation", Root().Undo.GetItems().Last().ToString())
                          Root().Undo.Undo()
                          Assert.Null(Builder(objs(1), GraphicsEventType.Showing, 1))
                          Root().Undo.Redo()

                          GetType(frmmain).GetMethod("SaveDocument", Flags, Nothing, {GetType(String)}, Nothing).Invoke(frm, {gtxml})
                          GetType(frmmain).GetMethod("OpenDocument", Flags).Invoke(frm, {gtxml})
                          For Each o In objs
                              Assert.IsType(Of SlideTransition)(Builder(o, GraphicsEventType.Showing, 1))
                          Next
                          File.Delete(gtxml)
                      End Sub)
    End Sub

    <Fact>
    Public Sub DelayDurationSpeedReverseStyleDirectionAndAxisChangeTheCurrentSlotsBuilder()
        Dim frm = GTHarness.MainForm()
        GTHarness.Run(Sub()
                          Dim objs = NewDocumentWithTwoRectangles(frm)
                          Pick(frm, GraphicsEventType.Show, 2, "Reveal")
                          frm.cboTransitionDelay.Text = "2"
                          frm.cboTransitionDuration.Text = "3"
                          frm.cboTransitionSpeed.Text = "4"
                          frm.chkReverse.Checked = True
                          frm.cboAnimationStyle.SelectedItem = frm.cboAnimationStyle.Items.First(Function(i) i.Text = "EaseIn")
                          DirectCast(DirectCast(frm.gDirection.Items(0), UIDirectionControlHost).Control, UIDirection).cmdTop.PerformClick()
                          For Each o In objs
                              Dim b = DirectCast(Builder(o, GraphicsEventType.Show, 2), RevealTransition)
                              Assert.Equal({2.0F, 3.0F, 4.0F}, {b.Delay, b.Duration, b.Speed})
                              Assert.True(b.Reverse)
                              Assert.Equal(GraphicsInterpolation.EaseIn, b.Interpolation)
                              Assert.Equal(GraphicsDirection.TopCenter, b.Direction)
                              Assert.Null(Builder(o, GraphicsEventType.Show, 0))
                          Next

                          ' No button gives roll; a rolling reveal comes from a document.
                          Dim om = DirectCast(GTHarness.FormField("_m_Objects"), UIObjectsManager)
                          Dim first = DirectCast(Builder(om.GetFirstSelectedObject(), GraphicsEventType.Show, 2), RevealTransition)
                          first.Direction = GraphicsDirection.roll
                          om.Refresh()
                          Assert.True(frm.gTransitionExtra.Visible)
                          frm.cboAxis.SelectedItem = frm.cboAxis.Items.First(Function(i) i.Text = "Y")
                          Assert.Equal(GraphicsAxis.Y, first.CenterAxis)
                      End Sub)
    End Sub

    <Fact>
    Public Sub PlayStopFromRibbonAndToolbarPlayInOutAndHomeKeyCaptionReturnsToPlayAtTheEnd()
        Dim frm = GTHarness.MainForm()
        Dim playStop = frm.cmdTransitionsPlayStop
        GTHarness.Run(Sub()
                          NewDocumentWithTwoRectangles(frm)
                          Pick(frm, GraphicsEventType.Show, 0, "Fade")
                          Pick(frm, GraphicsEventType.ShowFinished, 0, "Wipe")
                          Click(playStop)
                          Assert.Equal("停止", playStop.Text)
                          Assert.Equal(GraphicsTimelineState.Playing, Root().TimelineState)
                          Click(playStop)
                          Assert.Equal("播放", playStop.Text)
                          Assert.Equal(GraphicsTimelineState.Stopped, Root().TimelineState)
                          frm.cmdPlayTransitions.PerformClick()
                          Assert.Equal("停止", playStop.Text)
                      End Sub)
        Assert.True(WaitFor(Function() playStop.Text = "播放"))
        ' Each start is read in the same call as its click: the animation's timer ticks only between calls.
        GTHarness.Run(Sub()
                          Click(frm.cmdPlayInOut)
                          Assert.Equal("停止", playStop.Text)
                      End Sub)
        Assert.True(WaitFor(Function() playStop.Text = "播放"))
        GTHarness.Run(Sub()
                          frm.cmdPlayInOutTransitions.PerformClick()
                          Assert.Equal(GraphicsTimelineState.Playing, Root().TimelineState)
                      End Sub)
        Assert.True(WaitFor(Function() playStop.Text = "播放"))
        GTHarness.Run(Sub()
                          GetType(Control).GetMethod("OnKeyDown", Flags).Invoke(frm.pctPreview, {New KeyEventArgs(Keys.Home)})
                          Assert.Equal(GraphicsTimelineState.Playing, Root().TimelineState)
                      End Sub)
        Assert.True(WaitFor(Function() playStop.Text = "播放"))
    End Sub

    <Fact>
    Public Sub PreviousAndNextStepThroughTheEventsThatHaveAnimations()
        Dim frm = GTHarness.MainForm()
        GTHarness.Run(Sub()
                          NewDocumentWithTwoRectangles(frm)
                          Pick(frm, GraphicsEventType.Show, 0, "Fade")
                          Pick(frm, GraphicsEventType.DataShow, 0, "Zoom")
                          Dim seen As New List(Of String)
                          For Each b In {frm.cmdNextEvent, frm.cmdPrevEvent, frm.cmdPrevEvent, frm.cmdNextEvent}
                              Click(b)
                              seen.Add(frm.cboTransition.Text)
                          Next
                          Assert.Equal({"ShowFinished", "DataShow", "Show", "DataShow"}, seen)
                          ' A stopped preview stays stopped.
                          Assert.Equal(GraphicsTimelineState.Stopped, Root().TimelineState)
                      End Sub)
    End Sub

    <Fact>
    Public Sub ClockPausesAndPlaysTheStoryboard()
        Dim frm = GTHarness.MainForm()
        GTHarness.Run(Sub()
                          NewDocumentWithTwoRectangles(frm)
                          Pick(frm, GraphicsEventType.Show, 0, "Fade")
                          Click(frm.cmdTransitionsPlayStop)
                          Assert.True(frm.cmdClockPause.Visible)
                          Click(frm.cmdClockPause)
                          Assert.False(Root().GetClock().Running)
                          Assert.True(frm.cmdClockPlay.Visible AndAlso Not frm.cmdClockPause.Visible)
                      End Sub)
        Thread.Sleep(1500)
        Assert.Equal(GraphicsTimelineState.Playing, GTHarness.Run(Function() Root().TimelineState))
        GTHarness.Run(Sub() Click(frm.cmdClockPlay))
        Assert.True(GTHarness.Run(Function() Root().GetClock().Running AndAlso frm.cmdClockPause.Visible))
        Assert.True(WaitFor(Function() Root().TimelineState = GraphicsTimelineState.Stopped))
    End Sub

    <Fact>
    Public Sub CopyToGivesAnotherEventClonesOfTheCurrentEventsAnimations()
        Dim frm = GTHarness.MainForm()
        GTHarness.Run(Sub()
                          NewDocumentWithTwoRectangles(frm)
                          Pick(frm, GraphicsEventType.Show, 0, "Slide")
                          Pick(frm, GraphicsEventType.Show, 1, "Fade")
                          Raise(frm.mnuStoryboardCopyTo, "DropDown")
                          Click(frm.mnuStoryboardCopyTo.Items.First(Function(i) i.Text = "ShowFinished"))
                          Dim o = DirectCast(GTHarness.FormField("_m_Objects"), UIObjectsManager).GetFirstSelectedObject()
                          Dim copied = Root().GetStoryboard(GraphicsEventType.ShowFinished, "").GetAnimationBuildersForObject(o.Name)
                          Assert.Equal({"Slide", "Fade"}, copied.Select(Function(b) b.ToString()))
                          Assert.NotSame(Builder(o, GraphicsEventType.Show, 0), copied(0))
                          Assert.Equal("AnimationCopyTo", Root().Undo.GetItems().Last().ToString())
                      End Sub)
    End Sub

    ''' <summary>
    ''' Copying onto the event being edited leaves its animations alone, also when that event was
    ''' never chosen in the list since the document was made.
    ''' </summary>
    <Fact>
    Public Sub CopyToTheCurrentEventKeepsItsAnimations()
        Dim frm = GTHarness.MainForm()
        GTHarness.Run(Sub()
                          Dim objs = NewDocumentWithTwoRectangles(frm)
                          frm.glTransitions.Items.First(Function(i) i.Text = "Slide").Selected = True
                          Raise(frm.mnuStoryboardCopyTo, "DropDown")
                          Click(frm.mnuStoryboardCopyTo.Items.First(Function(i) i.Text = "Show"))
                          Assert.All(objs, Sub(o) Assert.IsType(Of SlideTransition)(Builder(o, GraphicsEventType.Show, 0)))
                      End Sub)
    End Sub

    <Fact>
    Public Sub AnimationReportListsEveryObjectsStoryboards()
        Dim frm = GTHarness.MainForm()
        Dim rows As New List(Of String())
        GTHarness.Run(Sub()
                          Dim objs = NewDocumentWithTwoRectangles(frm)
                          Pick(frm, GraphicsEventType.Show, 0, "Slide")
                          Pick(frm, GraphicsEventType.ShowFinished, 1, "Fade")
                          frm.chkReverse.Checked = True
                          Dim t As New Windows.Forms.Timer With {.Interval = 100}
                          AddHandler t.Tick, Sub()
                                                 Dim f = Application.OpenForms.OfType(Of frmAnimationView)().FirstOrDefault()
                                                 If f Is Nothing Then Return
                                                 t.Stop()
                                                 For Each i As ListViewItem In f.lstAnimations.Items
                                                     rows.Add(i.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(c) c.Text).ToArray())
                                                 Next
                                                 f.Close()
                                             End Sub
                          t.Start()
                          Click(frm.cmdAnimationReport)
                          Assert.Equal(4, rows.Count)
                          Assert.Contains({objs(0).Name, "Show", "(1) Slide", "0", "1", "Default", "CenterLeft", ""}, rows)
                          Assert.Contains({objs(1).Name, "ShowFinished", "(1) Fade", "0", "1", "Default", "", "反向"}, rows)
                      End Sub)
    End Sub

End Class
