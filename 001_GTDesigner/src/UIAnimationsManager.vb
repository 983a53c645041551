' Drives the animation tab of the ribbon and its toolbar twins, using the current composition's
' events, the selected objects and the numbered transition slots. The constructor wires the
' controls and fills the fixed combos. SetComposition selects the first event, and the event-type
' handler then refills the gallery and calls UpdateUI. UpdateUI reads the first selected object's
' builder for m_CurrentEvent and m_CurrentIndex and shows it in the gallery, the slot icons and
' the option groups. The edit handlers return while Updating is set; otherwise they write to the
' builder in that slot for every selected object, record an undo step, and restart continuous
' storyboards.
Imports C1.Win.C1Ribbon
Imports GraphicsEngine
Imports GraphicsUI

Partial Public Class UIAnimationsManager
    Inherits UIManagerBase

    ''' <summary>
    ''' Lists the transition types compatible with the current event type; each item's Tag holds its
    ''' GraphicsType, and selecting one replaces the builder in the current slot.
    ''' </summary>
    Private WithEvents m_Gallery As RibbonGallery
    Private WithEvents m_PlayStop As RibbonButton
    Private WithEvents m_PlayInOut As RibbonButton
    ''' <summary>
    ''' Toolbar counterparts of the ribbon play buttons, declared WithEvents so their clicks share
    ''' the ribbon buttons' handlers.
    ''' </summary>
    Private WithEvents m_PlayStopTB As UIButton
    Private WithEvents m_PlayInOutTB As UIButton
    Private WithEvents m_EventType As RibbonComboBox
    ''' <summary>
    ''' Stays Nothing until SetComposition; PlayStop, PlayInOut, m_Next_Click and the event list
    ''' dereference it without a check.
    ''' </summary>
    Private WithEvents m_Composition As GraphicsComposition
    ''' <summary>
    ''' Starts as Show with an empty data name; the event combo and CopyToClick match events against
    ''' it by ToString.
    ''' </summary>
    Private m_CurrentEvent As New GraphicsEventItem(GraphicsEventType.Show, "")
    ''' <summary>
    ''' Slot index into each object's builders for the current event, and also an index into
    ''' m_TransitionIndexToggles, so it must stay below that array's length.
    ''' </summary>
    Private m_CurrentIndex As Integer = 0
    ''' <summary>
    ''' Nothing until SelectTransition finds a gallery match; UpdateOptionsVisibility treats Nothing
    ''' the same as the "无" entry.
    ''' </summary>
    Private m_CurrentTransition As GraphicsType

    ''' <summary>
    ''' Timing combos behind wrappers whose Value is filled from a builder's numbers and read back
    ''' with Single.TryParse in SetOptions.
    ''' </summary>
    Private WithEvents m_Delay As RibbonComboWrapper
    Private WithEvents m_Duration As RibbonComboWrapper
    Private WithEvents m_Reverse As RibbonCheckBox
    Private WithEvents m_Style As RibbonComboBox
    Private WithEvents m_Speed As RibbonComboWrapper
    Private WithEvents m_Play As RibbonButton
    Private WithEvents m_Pause As RibbonButton
    Private m_DirectionGroup As RibbonGroup
    ''' <summary>
    ''' Taken from the first item of the direction group in the constructor; its DirectionChanged
    ''' writes to DirectionBuilder instances.
    ''' </summary>
    Private WithEvents m_Direction As UIDirection
    Private m_Options As RibbonGroup
    Private m_OptionsContinuous As RibbonGroup
    Private m_Transitions As RibbonGroup
    ''' <summary>
    ''' One toggle per slot, each tagged with its own index by the constructor.
    ''' </summary>
    Private m_TransitionIndexToggles As RibbonToggleButton()
    Private WithEvents m_Previous As RibbonButton
    Private WithEvents m_Next As RibbonButton
    Private WithEvents m_CopyTo As RibbonMenu

    Private m_Tab As RibbonTab
    ''' <summary>
    ''' Fixed at construction: it sets the toolbar buttons' first visibility and is reapplied to the
    ''' tab on every UpdateUI.
    ''' </summary>
    Private m_Enabled As Boolean

    ''' <summary>
    ''' Shown only for a Reveal transition whose direction is roll; m_Axis edits that builder's
    ''' CenterAxis.
    ''' </summary>
    Private m_ExtraGroup As RibbonGroup
    Private WithEvents m_Axis As RibbonComboBox

    ''' <summary>
    ''' Attached with AddHandler because the toggles come as an array. Only a toggle becoming
    ''' pressed moves the slot: its Tag gives the new index, and UpdateUI reloads the gallery and
    ''' options for that slot.
    ''' </summary>
    Private Sub m_TransitionIndexToggles_PressedChange(ByVal sender As Object, ByVal e As EventArgs)
        If Not Updating Then
            Dim b As RibbonToggleButton = CType(sender, RibbonToggleButton)
            If b.Pressed Then
                m_CurrentIndex = CType(b.Tag, Integer)
                UpdateUI()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Restarts the Continuous storyboard with an empty data name.
    ''' </summary>
    Public Sub UpdateAnimations()
        UpdateContinuous()
    End Sub

    ''' <summary>
    ''' The direction group's first item must be a UIDirectionControlHost, or the cast below throws.
    ''' The combos are filled before the closing UpdateUI, which reads every field set here.
    ''' </summary>
    Public Sub New(ByVal enabled As Boolean, _
                   ByVal tb As RibbonTab, _
                   ByVal gTransitions As RibbonGroup, _
                   ByVal r As RibbonGallery, _
                   ByVal playStop As RibbonButton, _
                   ByVal playInOut As RibbonButton, _
                   ByVal eventType As RibbonComboBox, _
                   ByVal delay As RibbonComboBox, _
                   ByVal duration As RibbonComboBox, _
                   ByVal reverse As RibbonCheckBox, _
                   ByVal style As RibbonComboBox, _
                   ByVal play As RibbonButton, _
                   ByVal pause As RibbonButton, _
                   ByVal direction As RibbonGroup, _
                   ByVal speed As RibbonComboBox, _
                   ByVal options As RibbonGroup, _
                   ByVal optionsC As RibbonGroup, _
                   ByVal transitionIndexToggles As RibbonToggleButton(), _
                   ByVal prev As RibbonButton, _
                   ByVal nxt As RibbonButton, _
                   ByVal mnuCopyTo As RibbonMenu, _
                   ByVal playStopTB As UIButton, _
                   ByVal playInOutTB As UIButton, _
                   ByVal gExtra As RibbonGroup, _
                   ByVal cboAxis As RibbonComboBox)

        m_Enabled = enabled
        m_Transitions = gTransitions
        m_Options = options
        m_OptionsContinuous = optionsC
        m_TransitionIndexToggles = transitionIndexToggles
        ' The index written to Tag is the slot number that the PressedChange handler copies into
        ' m_CurrentIndex.
        For i As Integer = 0 To m_TransitionIndexToggles.Length - 1
            Dim transitionIndexToggle As RibbonToggleButton = m_TransitionIndexToggles(i)
            transitionIndexToggle.Tag = i
            AddHandler transitionIndexToggle.PressedChanged, AddressOf m_TransitionIndexToggles_PressedChange
        Next
        m_ExtraGroup = gExtra

        m_Axis = cboAxis
        UIHelper.FillComboFromEnum(m_Axis, GraphicsAxis.X, GraphicsAxis.X)

        m_Previous = prev
        m_Next = nxt

        m_Tab = tb
        m_Gallery = r

        m_PlayStop = playStop
        m_PlayStopTB = playStopTB
        m_PlayInOut = playInOut
        m_PlayInOutTB = playInOutTB
        ' UpdateUI later sets the ribbon and toolbar PlayInOut visibility again, by event type.
        m_PlayInOutTB.Visible = m_Enabled
        m_PlayStopTB.Visible = m_Enabled

        m_EventType = eventType
        m_Style = style

        ' Each gallery item is 105 by 25 pixels, and six items show at once.
        r.ItemSize = New Size(105, 25)
        r.VisibleItems = 6

        ' Runs with the starting Show event, so the gallery holds the types compatible with Show.
        FillAnimations()

        m_Delay = New RibbonComboWrapper(delay)
        m_Duration = New RibbonComboWrapper(duration)
        m_Reverse = reverse
        m_Play = play
        m_Pause = pause
        m_Speed = New RibbonComboWrapper(speed)

        ' Delay offers and starts at 0; duration has no 0 entry and starts at 1.
        FillDuration(m_Delay.ComboBox, True)
        FillDuration(m_Duration.ComboBox, False)
        FillSpeed(m_Speed.ComboBox)

        UIHelper.FillComboFromEnum(m_Style, GraphicsInterpolation.Default, GraphicsInterpolation.Default)

        m_DirectionGroup = direction
        Dim c As UIDirectionControlHost = CType(m_DirectionGroup.Items(0), UIDirectionControlHost)
        m_Direction = CType(c.Control, UIDirection)

        m_CopyTo = mnuCopyTo
        UpdateUI()
    End Sub

    ''' <summary>
    ''' Replaces the first selected object's builders on the chosen event with clones of its
    ''' builders on the current event, as one undo step. All deletions are recorded before all
    ''' additions, each pass numbering from 0: with 3 builders on the target and 2 on the current
    ''' event, the entries are Delete 0, 1, 2, then Add 0, 1.
    ''' </summary>
    Private Sub CopyToClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim copyEventItem As GraphicsEventItem = CType(CType(sender, RibbonButton).Tag, GraphicsEventItem)
        Dim o As GraphicsObject = GetFirstObject()
        ' Copying an event onto itself would delete the builders it is about to read. The
        ' check by event name (as FillEventItems matches) skips it.
        If o Is Nothing OrElse m_CurrentEvent.ToString = copyEventItem.ToString Then Return

        Dim undo As GraphicsEditorUndo = GetEditorUndo()

        undo.Begin("AnimationCopyTo")

        ' Both storyboards come from the root composition and are filtered by the object's name.
        Dim sbCurrent As GraphicsStoryboard = GetStoryboard(o, m_CurrentEvent)
        Dim sbCopy As GraphicsStoryboard = GetStoryboard(o, copyEventItem)

        'delete
        Dim animationBuilders() As GraphicsAnimationBuilder = sbCopy.GetAnimationBuildersForObject(o.Name)
        ' The array is taken before the loop, so removing builders from sbCopy.Animations does not
        ' disturb the For Each.
        Dim index As Integer = 0
        For Each a As GraphicsAnimationBuilder In animationBuilders
            undo.Add(o.OwnerComposition.GetRootComposition, o.Name, copyEventItem, index, GraphicsEditorChangeStoryboardType.Delete)
            sbCopy.Animations.Remove(a)
            index += 1
        Next

        'copy
        animationBuilders = sbCurrent.GetAnimationBuildersForObject(o.Name)
        index = 0
        For Each a As GraphicsAnimationBuilder In animationBuilders
            undo.Add(o.OwnerComposition.GetRootComposition, o.Name, copyEventItem, index, GraphicsEditorChangeStoryboardType.Add)
            Dim clone As GraphicsAnimationBuilder = CType(a.Clone, GraphicsAnimationBuilder)
            sbCopy.Animations.Add(clone)
            index += 1
        Next

        undo.Commit(False)
    End Sub

    ''' <summary>
    ''' Two passes put the "无" entry first and keep the rest in the order
    ''' GetCompatibleAnimationBuilders returns them; for example, Fade, 无, Wipe becomes 无, Fade,
    ''' Wipe.
    ''' </summary>
    Private Sub FillAnimations()
        m_Gallery.Items.Clear()
        For Each a As GraphicsType In GraphicsStoryboard.GetCompatibleAnimationBuilders(m_CurrentEvent.EventType)
            If a.DisplayName = "无" Then
                CType(m_Gallery.Items.Add(a.DisplayName), RibbonItem).Tag = a
            End If
        Next
        For Each a As GraphicsType In GraphicsStoryboard.GetCompatibleAnimationBuilders(m_CurrentEvent.EventType)
            If a.DisplayName <> "无" Then
                CType(m_Gallery.Items.Add(a.DisplayName), RibbonItem).Tag = a
            End If
        Next
    End Sub

    ''' <summary>
    ''' Fractional entries come from Single.ToString under the current culture, so SetOptions can
    ''' read them back with TryParse under that same culture. The text starts at 1.
    ''' </summary>
    Private Sub FillSpeed(ByVal c As RibbonComboBox)
        c.Items.Clear()
        c.Text = "1"
        c.Items.Add((0.05F).ToString)
        c.Items.Add((0.1F).ToString)
        c.Items.Add((0.2F).ToString)
        c.Items.Add((0.3F).ToString)
        c.Items.Add((0.4F).ToString)
        c.Items.Add((0.5F).ToString)
        c.Items.Add("1")
        c.Items.Add("2")
        c.Items.Add("4")
    End Sub

    ''' <summary>
    ''' The zero flag adds a 0 entry and makes it the starting text (delay); without it the combo
    ''' starts at 1 (duration).
    ''' </summary>
    Private Sub FillDuration(ByVal c As RibbonComboBox, ByVal zero As Boolean)
        c.Items.Clear()
        If zero Then
            c.Items.Add("0")
            c.Text = "0"
        Else
            c.Text = "1"
        End If
        c.Items.Add((0.5F).ToString)
        c.Items.Add("1")
        c.Items.Add("2")
        c.Items.Add("3")
        c.Items.Add("4")
        c.Items.Add("5")
        c.Items.Add("10")
    End Sub

    ''' <summary>
    ''' Assigning the WithEvents field moves the TimelinesCompleted handler to the new composition.
    ''' ResetTimelineUI does nothing while the event combo is still empty.
    ''' </summary>
    Public Sub SetComposition(ByVal c As GraphicsComposition)
        m_Composition = c
        ResetTimelineUI()
    End Sub

    ''' <summary>
    ''' Switching events resets the slot to 0 and refills the gallery, because the compatible types
    ''' depend on the event type. The Tag holds the GraphicsEventItem stored by FillEventItems.
    ''' </summary>
    Private Sub m_EventType_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_EventType.SelectedIndexChanged
        If Updating Then Return

        Dim item As RibbonItem = m_EventType.SelectedItem
        If item Is Nothing Then Return

        m_CurrentEvent = CType(item.Tag, GraphicsEventItem)
        m_CurrentIndex = 0
        UpdateTransitionsIndexUI()
        FillAnimations()
        UpdateUI()
    End Sub

    ''' <summary>
    ''' Presses the current slot's toggle between BeginUpdate and EndUpdate, so the PressedChange
    ''' handler, which checks Updating, makes no change.
    ''' </summary>
    Private Sub UpdateTransitionsIndexUI()
        BeginUpdate()
        m_TransitionIndexToggles(m_CurrentIndex).Pressed = True
        EndUpdate()
    End Sub

    Private Sub cmdTransitionsPlayStop_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_PlayStop.Click, m_PlayStopTB.Click
        PlayStop()
    End Sub

    ''' <summary>
    ''' The button text acts as the state: UpdateTimelineUI sets "播放" when the timeline is Stopped.
    ''' With that text, the clock starts and the current event's storyboard begins; with any other
    ''' text the storyboard ends with True. The refresh then swaps the text.
    ''' </summary>
    Public Sub PlayStop()
        If m_PlayStop.Text = "播放" Then
            m_Composition.GetClock.Play()
            m_Composition.BeginStoryboard(m_CurrentEvent)
        Else
            m_Composition.EndStoryboard(True)
        End If
        UpdateTimelineUI()
        UpdateClockUI()
    End Sub

    ''' <summary>
    ''' Runs when the composition's timelines finish and ends the storyboard with False, whereas a
    ''' user stop in PlayStop passes True.
    ''' </summary>
    Private Sub m_Composition_TimelinesCompleted(ByVal sender As Object, ByVal e As EventArgs) Handles m_Composition.TimelinesCompleted
        If Not m_Composition Is Nothing Then
            m_Composition.EndStoryboard(False)
        End If
    End Sub

    Private Sub UpdateContinuous()
        m_Composition.BeginStoryboard(GraphicsEventType.Continuous, "")
    End Sub

    Private Sub m_PlayInOut_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_PlayInOut.Click, m_PlayInOutTB.Click
        PlayInOut()
    End Sub
    ''' <summary>
    ''' For Show or ShowFinished, ends the running storyboard and starts both Show storyboards with
    ''' an empty data name. For the DataHide pair, it does the same with the current data name. Any
    ''' other event type only starts the clock; UpdateUI hides these buttons for such types.
    ''' </summary>
    Public Sub PlayInOut()
        m_Composition.GetClock.Play()
        Select Case m_CurrentEvent.EventType
            Case GraphicsEventType.Show, GraphicsEventType.ShowFinished
                m_Composition.EndStoryboard(True)
                m_Composition.BeginStoryboard(GraphicsEventType.Show, "")
                m_Composition.BeginStoryboard(GraphicsEventType.ShowFinished, "")
            Case GraphicsEventType.DataHide, GraphicsEventType.DataHideFinished
                m_Composition.EndStoryboard(True)
                m_Composition.BeginStoryboard(GraphicsEventType.DataHide, m_CurrentEvent.DataName)
                m_Composition.BeginStoryboard(GraphicsEventType.DataHideFinished, m_CurrentEvent.DataName)
        End Select
        UpdateTimelineUI()
        UpdateClockUI()
    End Sub

    ''' <summary>
    ''' Steps through the events in the order Show, Showing up to DataShowFinished, then
    ''' ShowFinished, skipping events whose storyboard with an empty data name has no animations.
    ''' Show and ShowFinished are always stopping points. For example, Next from Show tries Showing
    ''' and stops there if it has animations; Next from ShowFinished leaves the event unchanged.
    ''' </summary>
    Private Sub m_Next_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_Next.Click, m_Previous.Click
        Dim t As GraphicsEventType = m_CurrentEvent.EventType
        If ReferenceEquals(m_Previous, sender) Then
            Select Case t
                Case GraphicsEventType.Showing
                    t = GraphicsEventType.Show
                ' Relies on the enum values from Showing to DataShowFinished being consecutive, so
                ' subtracting 1 gives the previous event.
                Case GraphicsEventType.Showing + 1 To GraphicsEventType.DataShowFinished
                    t -= 1
                Case GraphicsEventType.ShowFinished
                    t = GraphicsEventType.DataShowFinished
            End Select
            ' The scan moves one enum value at a time and exits at Show even when Show has no
            ' animations.
            Do While t <> GraphicsEventType.Show
                If t = GraphicsEventType.Show OrElse m_Composition.GetStoryboard(t, "").HasAnimations Then
                    Exit Do
                End If
                t -= 1
            Loop
        Else
            Select Case t
                Case GraphicsEventType.Show
                    t = GraphicsEventType.Showing
                Case GraphicsEventType.Showing To GraphicsEventType.DataShowFinished - 1
                    t += 1
                Case GraphicsEventType.DataShowFinished
                    t = GraphicsEventType.ShowFinished
            End Select
            Do While t <> GraphicsEventType.ShowFinished
                If t = GraphicsEventType.ShowFinished OrElse m_Composition.GetStoryboard(t, "").HasAnimations Then
                    Exit Do
                End If
                t += 1
            Loop
        End If

        ' Selects the combo item whose text equals the enum name. The restart below reads
        ' m_CurrentEvent after that selection, so it starts the event that the selection handler
        ' loaded.
        If m_CurrentEvent.EventType <> t Then
            For Each evt As RibbonButton In m_EventType.Items
                If evt.Text = t.ToString Then
                    m_EventType.SelectedItem = evt
                    Exit For
                End If
            Next
            ' During playback, the newly reached event's storyboard starts at once; when stopped,
            ' only the selection changes.
            If m_Composition.TimelineState <> GraphicsTimelineState.Stopped Then
                m_Composition.BeginStoryboard(m_CurrentEvent.EventType, "")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing when no storyboard exists for the event; otherwise returns the builders that
    ''' the storyboard reports for the object's name.
    ''' </summary>
    Private Function GetAnimationBuilders(ByVal o As GraphicsObject, ByVal evt As GraphicsEventItem) As GraphicsAnimationBuilder()
        Dim sb As GraphicsStoryboard = GetStoryboard(o, evt)
        If sb IsNot Nothing Then
            Return sb.GetAnimationBuildersForObject(o.Name)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Looks up one builder by object name and slot index; Nothing means the storyboard is missing
    ''' or GetAnimationBuilderByIndex found nothing for that slot.
    ''' </summary>
    Private Function GetAnimationBuilder(ByVal o As GraphicsObject, ByVal evt As GraphicsEventItem, ByVal index As Integer) As GraphicsAnimationBuilder
        Dim sb As GraphicsStoryboard = GetStoryboard(o, evt)
        If sb IsNot Nothing Then
            Return sb.GetAnimationBuilderByIndex(o.Name, index)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Storyboards belong to the root composition, so an object in a nested composition is found
    ''' there by its name.
    ''' </summary>
    Private Function GetStoryboard(ByVal o As GraphicsObject, ByVal evt As GraphicsEventItem) As GraphicsStoryboard
        Return o.OwnerComposition.GetRootComposition.GetStoryboard(evt)
    End Function

    ''' <summary>
    ''' The direction group is disabled first; UpdateTransition then reaches UpdateOptions, which
    ''' re-enables it only for a DirectionBuilder. With no selected objects, the transitions group
    ''' is disabled and both option groups are hidden.
    ''' </summary>
    Protected Overrides Sub UpdateUI()
        BeginUpdate()

        m_Tab.Enabled = m_Enabled
        m_DirectionGroup.Enabled = False
        If m_Objects.Length > 0 Then
            m_Transitions.Enabled = True


            UpdateEventUI()
            UpdateTransition()
            UpdateTransitionIcons()
            UpdateOptionsVisibility()

            ' Previous and Next appear only for event values from Show to ShowFinished, the range
            ' m_Next_Click walks.
            If m_CurrentEvent.EventType >= GraphicsEventType.Show And m_CurrentEvent.EventType <= GraphicsEventType.ShowFinished Then
                m_Previous.Visible = True
                m_Next.Visible = True
            Else
                m_Previous.Visible = False
                m_Next.Visible = False
            End If

            ' PlayInOut appears only for the four event types that PlayInOut handles.
            Select Case m_CurrentEvent.EventType
                Case GraphicsEventType.Show, GraphicsEventType.ShowFinished, GraphicsEventType.DataHide, GraphicsEventType.DataHideFinished
                    m_PlayInOut.Visible = True
                    m_PlayInOutTB.Visible = True
                Case Else
                    m_PlayInOut.Visible = False
                    m_PlayInOutTB.Visible = False
            End Select

            UpdateClockUI()
        Else
            m_Transitions.Enabled = False
            m_Options.Visible = False
            m_OptionsContinuous.Visible = False
        End If

        EndUpdate()
    End Sub

    ''' <summary>
    ''' Continuous events get the continuous options group and lose play/stop and the extra group;
    ''' other events get the normal options and play/stop. In both cases the options group is hidden
    ''' when there is no transition or the "无" entry is shown.
    ''' </summary>
    Private Sub UpdateOptionsVisibility()
        If GraphicsStoryboard.GetAnimationBuilderType(m_CurrentEvent.EventType) = GraphicsAnimationBuilderType.Continuous Then
            If m_CurrentTransition Is Nothing OrElse m_CurrentTransition.DisplayName = "无" Then
                m_OptionsContinuous.Visible = False
            Else
                m_OptionsContinuous.Visible = True
            End If
            m_Options.Visible = False
            m_PlayStop.Visible = False
            m_PlayStopTB.Visible = False
            m_ExtraGroup.Visible = False
        Else
            If m_CurrentTransition Is Nothing OrElse m_CurrentTransition.DisplayName = "无" Then
                m_Options.Visible = False
            Else
                m_Options.Visible = True
            End If
            m_OptionsContinuous.Visible = False
            m_PlayStop.Visible = True
            m_PlayStopTB.Visible = True

            ' Hidden first, so every case except a Reveal builder with roll direction leaves the
            ' axis group hidden; that case also refills the axis combo from CenterAxis.
            m_ExtraGroup.Visible = False
            Dim r As RevealTransition = GetRevealTransition()
            If r IsNot Nothing Then
                If r.Direction = GraphicsDirection.roll Then
                    m_ExtraGroup.Visible = True
                    UIHelper.FillComboFromEnum(m_Axis, r.CenterAxis, r.CenterAxis)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Looks only at the first selected object's builder in the current slot, and tests its XML
    ''' type name before casting.
    ''' </summary>
    Private Function GetRevealTransition() As RevealTransition
        Dim o As GraphicsObject = GetFirstObject()
        If Not o Is Nothing Then
            Dim a As GraphicsAnimationBuilder = GetAnimationBuilder(o, m_CurrentEvent, m_CurrentIndex)
            If Not a Is Nothing Then
                If a.XMLAttribute.TypeName = "Reveal" Then
                    Return CType(a, RevealTransition)
                End If
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' An empty slot shows the "无" entry; otherwise the gallery item whose display name equals the
    ''' builder's XML type name.
    ''' </summary>
    Private Sub UpdateTransition()
        Dim o As GraphicsObject = GetFirstObject()
        If o Is Nothing Then Return

        Dim a As GraphicsAnimationBuilder = GetAnimationBuilder(o, m_CurrentEvent, m_CurrentIndex)
        If a Is Nothing Then
            SelectTransition("无")
        Else
            SelectTransition(a.XMLAttribute.TypeName)
        End If
    End Sub

    ''' <summary>
    ''' Checks every slot for the first selected object: green when a builder exists whose type name
    ''' is not "无", black otherwise.
    ''' </summary>
    Private Sub UpdateTransitionIcons()
        Dim o As GraphicsObject = GetFirstObject()
        If o Is Nothing Then Return

        For i As Integer = 0 To m_TransitionIndexToggles.Length - 1
            Dim a As GraphicsAnimationBuilder = GetAnimationBuilder(o, m_CurrentEvent, i)
            If a Is Nothing OrElse a.XMLAttribute.TypeName = "无" Then
                SetTransitionIcon(m_TransitionIndexToggles(i), i, False)
            Else
                SetTransitionIcon(m_TransitionIndexToggles(i), i, True)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Index 1 gets the "2" image and index 2 the "3" image; index 0, or any index above 2, gets
    ''' the "1" image.
    ''' </summary>
    Private Sub SetTransitionIcon(ByVal t As RibbonToggleButton, ByVal index As Integer, ByVal enabled As Boolean)
        If enabled Then
            Select Case index
                Case 1
                    t.SmallImage = My.Resources._2green16
                Case 2
                    t.SmallImage = My.Resources._3green16
                Case Else
                    t.SmallImage = My.Resources._1green16
            End Select
        Else
            Select Case index
                Case 1
                    t.SmallImage = My.Resources._2black16
                Case 2
                    t.SmallImage = My.Resources._3black16
                Case Else
                    t.SmallImage = My.Resources._1black16
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Shows exactly one of Play and Pause, with Pause while the clock is running; makes no change
    ''' when there is no composition or clock.
    ''' </summary>
    Private Sub UpdateClockUI()
        If Not m_Composition Is Nothing Then
            Dim c As GraphicsClock = m_Composition.GetClock
            If Not c Is Nothing Then
                If c.Running Then
                    m_Pause.Visible = True
                    m_Play.Visible = False
                Else
                    m_Play.Visible = True
                    m_Pause.Visible = False
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Loads the option controls from the first selected object's builder in the current slot. In
    ''' the shown callers it runs between BeginUpdate and EndUpdate, so the change handlers do not
    ''' write these values back. With no builder, the controls keep their old values and the
    ''' direction group stays disabled.
    ''' </summary>
    Private Sub UpdateOptions()
        m_DirectionGroup.Enabled = False

        Dim o As GraphicsObject = GetFirstObject()
        If o IsNot Nothing Then
            Dim animationBuilder As GraphicsAnimationBuilder = GetAnimationBuilder(o, m_CurrentEvent, m_CurrentIndex)
            If animationBuilder IsNot Nothing Then
                m_Duration.Value = animationBuilder.Duration
                m_Delay.Value = animationBuilder.Delay
                m_Reverse.Checked = animationBuilder.Reverse
                m_Speed.Value = animationBuilder.Speed
                UIHelper.FillComboFromEnum(m_Style, animationBuilder.Interpolation, animationBuilder.Interpolation)
                If TypeOf (animationBuilder) Is DirectionBuilder Then
                    m_Direction.Direction = CType(animationBuilder, DirectionBuilder).Direction
                    m_DirectionGroup.Enabled = True
                End If
            End If
        End If

        UpdateOptionsVisibility()
    End Sub

    ''' <summary>
    ''' Applies the option controls to the builder in the current slot of every selected object. The
    ''' undo step is opened before the loop and committed only if at least one builder changed.
    ''' Objects whose five values already match are skipped. For example, duration text "2" against
    ''' a builder duration of 1 changes that builder, while text "abc" leaves its duration as it
    ''' was.
    ''' </summary>
    Private Sub SetOptions()
        Dim allObjects() As GraphicsObject = GetAllObjects()
        If allObjects Is Nothing Then Return

        BeginAnimationUndo("AnimationOptions", allObjects, GraphicsEditorChangeStoryboardType.Modified)

        Dim modified As Boolean = False
        For Each o As GraphicsObject In allObjects
            Dim animationBuilder As GraphicsAnimationBuilder = GetAnimationBuilder(o, m_CurrentEvent, m_CurrentIndex)
            If animationBuilder Is Nothing Then Continue For

            Dim duration As Single = animationBuilder.Duration
            Dim delay As Single = animationBuilder.Delay
            Dim speed As Single = animationBuilder.Speed
            Dim reverse As Boolean = m_Reverse.Checked
            Dim style As GraphicsInterpolation = CType(UIHelper.GetEnumFromCombo(m_Style, animationBuilder.Interpolation), GraphicsInterpolation)

            ' The combo texts were produced with ToString under the current culture, and TryParse
            ' reads them back under the same culture. Text that is no number keeps the builder's value.
            If Not Single.TryParse(m_Duration.Value, duration) Then duration = animationBuilder.Duration
            If Not Single.TryParse(m_Delay.Value, delay) Then delay = animationBuilder.Delay
            If Not Single.TryParse(m_Speed.Value, speed) Then speed = animationBuilder.Speed

            If duration = animationBuilder.Duration And _
                delay = animationBuilder.Delay And _
                speed = animationBuilder.Speed And _
                reverse = animationBuilder.Reverse And _
                style = animationBuilder.Interpolation Then
                Continue For
            End If

            modified = True

            animationBuilder.Duration = duration
            animationBuilder.Delay = delay
            animationBuilder.Speed = speed
            animationBuilder.Reverse = reverse
            animationBuilder.Interpolation = style
        Next

        ' Continuous storyboards are restarted so the edit shows at once; other events wait for a
        ' manual play.
        If modified Then
            CommitAnimationUndo()
            OnSettingsChanged()
        End If
    End Sub

    Private Sub OnSettingsChanged()
        If m_CurrentEvent.EventType = GraphicsEventType.Continuous Then
            UpdateContinuous()
        End If
    End Sub

    ''' <summary>
    ''' Writes the chosen direction to the DirectionBuilder in the current slot of each selected
    ''' object and skips other builder types. The undo entry is begun and committed before the
    ''' builders change.
    ''' </summary>
    Private Sub m_Direction_DirectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_Direction.DirectionChanged
        Dim allObjects() As GraphicsObject = GetAllObjects()
        If allObjects Is Nothing Then Return

        AddAnimationUndo("AnimationDirection", allObjects, GraphicsEditorChangeStoryboardType.Modified)

        For Each o As GraphicsObject In allObjects
            Dim animationBuilder As GraphicsAnimationBuilder = GetAnimationBuilder(o, m_CurrentEvent, m_CurrentIndex)
            If animationBuilder Is Nothing Then Continue For
            If Not TypeOf (animationBuilder) Is DirectionBuilder Then Continue For

            CType(animationBuilder, DirectionBuilder).Direction = m_Direction.Direction
            ' Re-evaluated so the axis group appears or disappears when the direction becomes or
            ' stops being roll.
            UpdateOptionsVisibility()
        Next

        OnSettingsChanged()
    End Sub

    ''' <summary>
    ''' Callers pass "无" or a builder's XML type name, so a match needs that name to equal a gallery
    ''' display name. Without a match, m_CurrentTransition keeps its old value, but the gallery text
    ''' still shows the name.
    ''' </summary>
    Private Sub SelectTransition(ByVal szName As String)
        For Each item As RibbonGalleryItem In m_Gallery.Items
            Dim t As GraphicsType = CType(item.Tag, GraphicsType)
            If t.DisplayName = szName Then
                item.Selected = True
                m_CurrentTransition = t
                Exit For
            End If
        Next
        m_Gallery.Text = szName
        UpdateOptions()
    End Sub

    ''' <summary>
    ''' Selecting the first event outside an update fires m_EventType_SelectedIndexChanged, which
    ''' loads that event into the UI.
    ''' </summary>
    Private Sub ResetTimelineUI()
        If Not m_Composition Is Nothing AndAlso m_EventType.Items.Count > 0 Then
            m_EventType.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the event combo from the composition, leaving out None. It selects the item whose
    ''' text matches the given event, or the first item when none matches, all between BeginUpdate
    ''' and EndUpdate.
    ''' </summary>
    Private Sub FillEventItems(ByVal selected As GraphicsEventItem)
        BeginUpdate()
        m_EventType.Items.Clear()
        For Each e As GraphicsEventItem In m_Composition.GetEventItems
            If e.EventType = GraphicsEventType.None Then Continue For

            m_EventType.Items.Add(e.ToString).Tag = e
            If e.ToString = selected.ToString Then
                m_EventType.SelectedIndex = m_EventType.Items.Count - 1
            End If
        Next
        If m_EventType.SelectedIndex < 0 Then
            m_EventType.SelectedIndex = 0
        End If
        EndUpdate()
    End Sub

    Private Sub UpdateEventUI()
        FillEventItems(m_CurrentEvent)
    End Sub

    ''' <summary>
    ''' Sets the play/stop text and images from the timeline state; PlayStop reads that text back to
    ''' decide what to do.
    ''' </summary>
    Private Sub UpdateTimelineUI()
        If Not m_Composition Is Nothing Then
            If m_Composition.TimelineState <> GraphicsTimelineState.Stopped Then
                m_PlayStop.Text = "停止"
                m_PlayStop.LargeImage = My.Resources.Stop32
                m_PlayStopTB.Image = My.Resources.Stop32
            Else
                m_PlayStop.Text = "播放"
                m_PlayStop.LargeImage = My.Resources.Play32
                m_PlayStopTB.Image = My.Resources.Play32
            End If
        End If
    End Sub

    ''' <summary>
    ''' Public refresh that re-reads the timeline state and the clock, so the buttons follow a
    ''' timeline that ends by itself.
    ''' </summary>
    Public Sub Tick()
        UpdateTimelineUI()
        UpdateClockUI()
    End Sub

    ''' <summary>
    ''' Begins, adds one entry for the current event and slot, and commits in one call; returns
    ''' silently when GetEditorUndo gives Nothing.
    ''' </summary>
    Private Sub AddAnimationUndo(ByVal desc As String, ByVal o As GraphicsObject, ByVal t As GraphicsEditorChangeStoryboardType)
        Dim undo As GraphicsEditorUndo = GetEditorUndo()
        If undo Is Nothing Then Return

        undo.Begin(desc)
        undo.Add(o.OwnerComposition.GetRootComposition, o.Name, m_CurrentEvent, m_CurrentIndex, t)
        undo.Commit(False)
    End Sub

    ''' <summary>
    ''' Same as the single-object form, with one entry per object under one description.
    ''' </summary>
    Private Sub AddAnimationUndo(ByVal desc As String, ByVal o As GraphicsObject(), ByVal t As GraphicsEditorChangeStoryboardType)
        Dim undo As GraphicsEditorUndo = GetEditorUndo()
        If undo Is Nothing Then Return

        undo.Begin(desc)
        For Each a As GraphicsObject In o
            undo.Add(a.OwnerComposition.GetRootComposition, a.Name, m_CurrentEvent, m_CurrentIndex, t)
        Next
        undo.Commit(False)
    End Sub

    ''' <summary>
    ''' Leaves the step open; SetOptions closes it with CommitAnimationUndo only when a builder
    ''' changed.
    ''' </summary>
    Private Sub BeginAnimationUndo(ByVal desc As String, ByVal o As GraphicsObject(), ByVal t As GraphicsEditorChangeStoryboardType)
        Dim undo As GraphicsEditorUndo = GetEditorUndo()
        If undo Is Nothing Then Return

        undo.Begin(desc)
        For Each a As GraphicsObject In o
            undo.Add(a.OwnerComposition.GetRootComposition, a.Name, m_CurrentEvent, m_CurrentIndex, t)
        Next
    End Sub

    Private Sub CommitAnimationUndo()
        Dim undo As GraphicsEditorUndo = GetEditorUndo()
        If undo Is Nothing Then Return

        undo.Commit(False)
    End Sub

    ''' <summary>
    ''' Creates a new builder of the chosen type for each selected object, names it after the
    ''' object, and stores it in the current slot. Choosing "无" also creates a builder by that name,
    ''' which UpdateTransitionIcons shows as an empty slot.
    ''' </summary>
    Private Sub m_Gallery_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_Gallery.SelectedIndexChanged
        If Updating Then Return

        Dim gi As RibbonGalleryItem = m_Gallery.SelectedItem
        If gi Is Nothing Then Return

        Dim allObjects() As GraphicsObject = GetAllObjects()
        If allObjects Is Nothing Then Return

        Dim t As GraphicsType = CType(gi.Tag, GraphicsType)
        If gi Is Nothing Then Return

        AddAnimationUndo("SelectAnimation", allObjects, GraphicsEditorChangeStoryboardType.Add)

        For Each o As GraphicsObject In allObjects
            Dim s As GraphicsStoryboard = GetStoryboard(o, m_CurrentEvent)
            Dim b As GraphicsAnimationBuilder = s.Create(t.DisplayName)
            b.Object = o.Name
            s.SetAnimationBuilderByIndex(m_CurrentIndex, b)
        Next

        'Call UpdateTransitions is not needed as we are only updating values of current event
        m_CurrentTransition = t
        m_Gallery.Text = t.DisplayName

        ' UpdateOptions loads the new builders' defaults into the controls between BeginUpdate and
        ' EndUpdate, so no change handler writes them back.
        BeginUpdate()
        UpdateOptions()
        UpdateTransitionIcons()
        EndUpdate()

        OnSettingsChanged()
    End Sub

    ''' <summary>
    ''' Delay, duration and speed all end in SetOptions, which rewrites every option field, not only
    ''' the one that changed.
    ''' </summary>
    Private Sub m_Delay_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_Delay.ValueChanged, m_Duration.ValueChanged, m_Speed.ValueChanged
        If Updating Then Return

        SetOptions()
    End Sub
    Private Sub m_Reverse_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_Reverse.CheckedChanged
        If Updating Then Return

        SetOptions()
    End Sub
    Private Sub m_Style_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_Style.SelectedIndexChanged
        If Updating Then Return

        SetOptions()
    End Sub

    ''' <summary>
    ''' Play and Pause share one handler that toggles the clock from its Running state, then swaps
    ''' which button is visible.
    ''' </summary>
    Private Sub m_Clock_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_Play.Click, m_Pause.Click
        If Not m_Composition Is Nothing Then
            Dim c As GraphicsClock = m_Composition.GetClock
            If Not c Is Nothing Then
                If c.Running Then
                    c.Pause()
                Else
                    c.Play()
                End If
                UpdateClockUI()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the axis only to the Reveal builder of the first selected object in the current slot.
    ''' </summary>
    Private Sub m_Axis_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_Axis.SelectedIndexChanged
        If Updating Then Return
        Dim r As RevealTransition = GetRevealTransition()
        If Not r Is Nothing Then
            r.CenterAxis = UIHelper.GetEnumFromCombo(m_Axis, r.CenterAxis)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilt each time the menu opens, so it lists the composition's current events except None.
    ''' The handlers from the last fill are detached before the old buttons are cleared.
    ''' </summary>
    Private Sub m_CopyTo_DropDown(ByVal sender As Object, ByVal e As EventArgs) Handles m_CopyTo.DropDown
        For Each b As RibbonButton In m_CopyTo.Items
            RemoveHandler b.Click, AddressOf CopyToClick
        Next
        m_CopyTo.Items.Clear()
        For Each evt As GraphicsEventItem In m_Composition.GetEventItems
            If evt.EventType = GraphicsEventType.None Then Continue For
            Dim b As RibbonButton = CType(m_CopyTo.Items.Add(evt.ToString), RibbonButton)
            ' CopyToClick reads the event item back from Tag and compares it with m_CurrentEvent.
            b.Tag = evt
            AddHandler b.Click, AddressOf CopyToClick
        Next
    End Sub

End Class
