' Stand-in for the graphics engine (GraphicsEngine, GraphicsEngine.GraphicsAnimation): events and their
' storyboards, the animation builders (transitions and continuous animations) with their timing options, the
' clock, and the timeline that plays queued storyboards one after another and reports when they are done. The
' canvas shows objects at rest; playing takes each storyboard's length on the clock.
Imports System.Xml
Imports GraphicsEngine.GraphicsAnimation
Imports GraphicsEngine.GraphicsSerialization
Imports GraphicsEngine.GraphicsTypes

Namespace GraphicsEngine

    ''' <summary>The events a title goes through; Show .. ShowFinished are consecutive stages.</summary>
    Public Enum GraphicsEventType
        None = 0
        Show
        Showing
        DataShow
        DataShowFinished
        ShowFinished
        DataHide
        DataHideFinished
        Hide
        HideFinished
        Continuous
    End Enum

    Public Enum GraphicsDirection
        TopLeft
        TopCenter
        TopRight
        CenterLeft
        Center
        CenterRight
        BottomLeft
        BottomCenter
        BottomRight
        roll
    End Enum

    Public Enum GraphicsAxis
        X
        Y
        Z
    End Enum

    Public Enum GraphicsInterpolation
        [Default]
        Linear
        EaseIn
        EaseOut
        EaseInOut
    End Enum

    Public Enum GraphicsAnimationBuilderType
        Transition
        Continuous
    End Enum

    Public Enum GraphicsTimelineState
        None
        Playing
        Stopped
    End Enum

    ''' <summary>An event, with the data item it belongs to ("" for plain events).</summary>
    Public Class GraphicsEventItem
        Public Sub New(ByVal eventType As GraphicsEventType, ByVal dataName As String)
            Me.EventType = eventType
            Me.DataName = If(dataName, "")
        End Sub

        Public ReadOnly Property EventType As GraphicsEventType
        Public ReadOnly Property DataName As String

        Public Overrides Function ToString() As String
            If DataName = "" Then Return EventType.ToString()
            Return EventType.ToString() & " " & DataName
        End Function
    End Class

    ''' <summary>A kind of animation builder, by its display name.</summary>
    Public Class GraphicsType
        Friend Sub New(ByVal t As Type)
            BuilderType = t
            DisplayName = GraphicsTypeRegistry.GetTypeName(t)
        End Sub

        Public ReadOnly Property DisplayName As String
        Public ReadOnly Property BuilderType As Type

        Public Overrides Function ToString() As String
            Return DisplayName
        End Function
    End Class

    ''' <summary>The composition's clock; storyboards advance only while it runs.</summary>
    Public Class GraphicsClock
        Private ReadOnly m_Watch As Stopwatch = Stopwatch.StartNew()

        Public ReadOnly Property Running As Boolean
            Get
                Return m_Watch.IsRunning
            End Get
        End Property

        Public Sub Play()
            m_Watch.Start()
        End Sub

        Public Sub Pause()
            m_Watch.Stop()
        End Sub

        ''' <summary>Seconds the clock has run.</summary>
        Public ReadOnly Property Time As Single
            Get
                Return CSng(m_Watch.Elapsed.TotalSeconds)
            End Get
        End Property
    End Class

    ''' <summary>One animation of one object (Object, by name) in a storyboard slot (Index).</summary>
    Public Class GraphicsAnimationBuilder
        Inherits GraphicsPropertyObject

        Public Sub New()
            AddProperty("Object", "")
            AddProperty("Index", 0)
            AddProperty("Delay", 0.0F)
            AddProperty("Duration", 1.0F)
            AddProperty("Speed", 1.0F)
            AddProperty("Reverse", False)
            AddProperty("Interpolation", GraphicsInterpolation.Default)
        End Sub

        Public Property [Object] As String
            Get
                Return GetValue("Object")
            End Get
            Set(ByVal value As String)
                SetValue("Object", value)
            End Set
        End Property

        Public Property Index As Integer
            Get
                Return GetValue("Index")
            End Get
            Set(ByVal value As Integer)
                SetValue("Index", value)
            End Set
        End Property

        Public Property Delay As Single
            Get
                Return GetValue("Delay")
            End Get
            Set(ByVal value As Single)
                SetValue("Delay", value)
            End Set
        End Property

        Public Property Duration As Single
            Get
                Return GetValue("Duration")
            End Get
            Set(ByVal value As Single)
                SetValue("Duration", value)
            End Set
        End Property

        Public Property Speed As Single
            Get
                Return GetValue("Speed")
            End Get
            Set(ByVal value As Single)
                SetValue("Speed", value)
            End Set
        End Property

        Public Property Reverse As Boolean
            Get
                Return GetValue("Reverse")
            End Get
            Set(ByVal value As Boolean)
                SetValue("Reverse", value)
            End Set
        End Property

        Public Property Interpolation As GraphicsInterpolation
            Get
                Return GetValue("Interpolation")
            End Get
            Set(ByVal value As GraphicsInterpolation)
                SetValue("Interpolation", value)
            End Set
        End Property

        ''' <summary>Seconds from the storyboard's start to this animation's end.</summary>
        Public Overridable ReadOnly Property Length As Single
            Get
                Return Delay + Duration
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return XMLAttribute.TypeName
        End Function
    End Class

    ''' <summary>The empty slot ("无").</summary>
    <GraphicsTypeName("无", "None")>
    Public Class NoneTransition
        Inherits GraphicsAnimationBuilder

        Public Overrides ReadOnly Property Length As Single
            Get
                Return 0
            End Get
        End Property
    End Class

    ''' <summary>A transition that comes from or goes to a side (Direction).</summary>
    Public MustInherit Class DirectionBuilder
        Inherits GraphicsAnimationBuilder

        Protected Sub New()
            AddProperty("Direction", GraphicsDirection.CenterLeft)
        End Sub

        Public Property Direction As GraphicsDirection
            Get
                Return GetValue("Direction")
            End Get
            Set(ByVal value As GraphicsDirection)
                SetValue("Direction", value)
            End Set
        End Property
    End Class

    <GraphicsTypeName("Fade")>
    Public Class FadeTransition
        Inherits GraphicsAnimationBuilder
    End Class

    <GraphicsTypeName("Zoom")>
    Public Class ZoomTransition
        Inherits GraphicsAnimationBuilder
    End Class

    <GraphicsTypeName("Slide")>
    Public Class SlideTransition
        Inherits DirectionBuilder
    End Class

    <GraphicsTypeName("Wipe")>
    Public Class WipeTransition
        Inherits DirectionBuilder
    End Class

    ''' <summary>Uncovers the object from a side; rolling (Direction roll) turns about CenterAxis.</summary>
    <GraphicsTypeName("Reveal")>
    Public Class RevealTransition
        Inherits DirectionBuilder

        Public Sub New()
            AddProperty("CenterAxis", GraphicsAxis.X)
        End Sub

        Public Property CenterAxis As GraphicsAxis
            Get
                Return GetValue("CenterAxis")
            End Get
            Set(ByVal value As GraphicsAxis)
                SetValue("CenterAxis", value)
            End Set
        End Property
    End Class

    <GraphicsTypeName("Pulse")>
    Public Class PulseAnimation
        Inherits GraphicsAnimationBuilder
    End Class

    <GraphicsTypeName("Spin")>
    Public Class SpinAnimation
        Inherits GraphicsAnimationBuilder
    End Class

    <GraphicsTypeName("Blink")>
    Public Class BlinkAnimation
        Inherits GraphicsAnimationBuilder
    End Class

    ''' <summary>The animations one event plays, per object and slot.</summary>
    Public Class GraphicsStoryboard
        Private Shared ReadOnly s_Transitions As Type() = {GetType(NoneTransition), GetType(FadeTransition), GetType(SlideTransition),
                                                          GetType(WipeTransition), GetType(RevealTransition), GetType(ZoomTransition)}
        Private Shared ReadOnly s_Continuous As Type() = {GetType(NoneTransition), GetType(PulseAnimation), GetType(SpinAnimation), GetType(BlinkAnimation)}

        Friend Sub New(ByVal type As GraphicsEventType, ByVal dataName As String)
            Me.Type = type
            Me.DataName = If(dataName, "")
        End Sub

        Public ReadOnly Property Type As GraphicsEventType
        Public ReadOnly Property DataName As String
        Public ReadOnly Property Animations As New List(Of GraphicsAnimationBuilder)

        Public ReadOnly Property HasAnimations As Boolean
            Get
                Return Animations.Exists(Function(b) Not TypeOf b Is NoneTransition)
            End Get
        End Property

        ''' <summary>Seconds until the last animation ends.</summary>
        Public ReadOnly Property Length As Single
            Get
                Dim l As Single = 0
                For Each b In Animations
                    l = Math.Max(l, b.Length)
                Next
                Return l
            End Get
        End Property

        Public Shared Function GetAnimationBuilderType(ByVal t As GraphicsEventType) As GraphicsAnimationBuilderType
            If t = GraphicsEventType.Continuous Then Return GraphicsAnimationBuilderType.Continuous
            Return GraphicsAnimationBuilderType.Transition
        End Function

        ''' <summary>The builder kinds an event can use, "无" first.</summary>
        Public Shared Function GetCompatibleAnimationBuilders(ByVal t As GraphicsEventType) As GraphicsType()
            Dim types() As Type = If(GetAnimationBuilderType(t) = GraphicsAnimationBuilderType.Continuous, s_Continuous, s_Transitions)
            Return Array.ConvertAll(types, Function(x) New GraphicsType(x))
        End Function

        Public Function Create(ByVal displayName As String) As GraphicsAnimationBuilder
            Return DirectCast(GraphicsTypeRegistry.Create(displayName), GraphicsAnimationBuilder)
        End Function

        ''' <summary>The object's animations in slot order (an empty array when it has none).</summary>
        Public Function GetAnimationBuildersForObject(ByVal objectName As String) As GraphicsAnimationBuilder()
            Dim l = Animations.FindAll(Function(b) String.Equals(b.Object, objectName, StringComparison.OrdinalIgnoreCase))
            l.Sort(Function(a, b) a.Index.CompareTo(b.Index))
            Return l.ToArray()
        End Function

        Public Function GetAnimationBuilderByIndex(ByVal objectName As String, ByVal index As Integer) As GraphicsAnimationBuilder
            Return Array.Find(GetAnimationBuildersForObject(objectName), Function(b) b.Index = index)
        End Function

        ''' <summary>Puts b in slot index of its object, replacing what was there.</summary>
        Public Sub SetAnimationBuilderByIndex(ByVal index As Integer, ByVal b As GraphicsAnimationBuilder)
            Dim old = GetAnimationBuilderByIndex(b.Object, index)
            If old IsNot Nothing Then Animations.Remove(old)
            b.Index = index
            Animations.Add(b)
        End Sub
    End Class

    Partial Public Class GraphicsComposition
        Private ReadOnly m_Storyboards As New List(Of GraphicsStoryboard)
        Private m_EventItems As GraphicsEventItem()
        Private ReadOnly m_Clock As New GraphicsClock
        Private m_Timeline As GraphicsTimeline
        Private m_Continuous As GraphicsStoryboard

        ''' <summary>Every storyboard begun after the other has run to its end.</summary>
        Public Event TimelinesCompleted(ByVal sender As Object, ByVal e As EventArgs)

        Public Function GetClock() As GraphicsClock
            Return m_Clock
        End Function

        ''' <summary>The events of the composition (the same items on every call).</summary>
        Public Function GetEventItems() As GraphicsEventItem()
            If m_EventItems Is Nothing Then
                m_EventItems = Array.ConvertAll(DirectCast([Enum].GetValues(GetType(GraphicsEventType)), GraphicsEventType()), Function(t) New GraphicsEventItem(t, ""))
            End If
            Return m_EventItems
        End Function

        ''' <summary>The event's storyboard, made when first asked for.</summary>
        Public Function GetStoryboard(ByVal t As GraphicsEventType, ByVal dataName As String) As GraphicsStoryboard
            Dim sb = m_Storyboards.Find(Function(s) s.Type = t AndAlso String.Equals(s.DataName, If(dataName, ""), StringComparison.OrdinalIgnoreCase))
            If sb Is Nothing Then
                sb = New GraphicsStoryboard(t, dataName)
                m_Storyboards.Add(sb)
            End If
            Return sb
        End Function

        Public Function GetStoryboard(ByVal item As GraphicsEventItem) As GraphicsStoryboard
            Return GetStoryboard(item.EventType, item.DataName)
        End Function

        Public Function GetAllStoryboards() As GraphicsStoryboard()
            Return m_Storyboards.ToArray()
        End Function

        Public ReadOnly Property TimelineState As GraphicsTimelineState
            Get
                If m_Timeline IsNot Nothing AndAlso m_Timeline.IsRunning Then Return GraphicsTimelineState.Playing
                Return GraphicsTimelineState.Stopped
            End Get
        End Property

        Public Sub BeginStoryboard(ByVal item As GraphicsEventItem)
            BeginStoryboard(item.EventType, item.DataName)
        End Sub

        ''' <summary>Plays the event's storyboard, after the ones already playing; Continuous loops apart.</summary>
        Public Sub BeginStoryboard(ByVal t As GraphicsEventType, ByVal dataName As String)
            Dim sb As GraphicsStoryboard = GetStoryboard(t, dataName)
            If t = GraphicsEventType.Continuous Then
                m_Continuous = sb
                RaiseChanged()
                Exit Sub
            End If
            If m_Timeline Is Nothing Then
                m_Timeline = New GraphicsTimeline(m_Clock)
                AddHandler m_Timeline.Completed, Sub(s, e) RaiseEvent TimelinesCompleted(Me, EventArgs.Empty)
            End If
            m_Timeline.Enqueue(sb)
        End Sub

        ''' <summary>Stops the storyboards; force also drops the looping one.</summary>
        Public Sub EndStoryboard(ByVal force As Boolean)
            If m_Timeline IsNot Nothing Then m_Timeline.Stop()
            If force Then m_Continuous = Nothing
            RaiseChanged()
        End Sub

        Friend Sub UpdateAnimationReferences(ByVal oldName As String, ByVal newName As String)
            For Each sb In m_Storyboards
                For Each b In sb.Animations
                    If String.Equals(b.Object, oldName, StringComparison.OrdinalIgnoreCase) Then b.Object = newName
                Next
            Next
        End Sub

        Private Sub WriteStoryboards(ByVal root As XmlElement)
            Dim doc As XmlDocument = root.OwnerDocument
            Dim all As XmlElement = doc.CreateElement("Storyboards")
            For Each sb In m_Storyboards
                If sb.Animations.Count = 0 Then Continue For
                Dim el As XmlElement = doc.CreateElement("Storyboard")
                el.SetAttribute("Type", sb.Type.ToString())
                el.SetAttribute("DataName", sb.DataName)
                For Each b In sb.Animations
                    el.AppendChild(b.ToXML(doc, GraphicsXMLFlags.None))
                Next
                all.AppendChild(el)
            Next
            root.AppendChild(all)
        End Sub

        Private Sub ReadStoryboards(ByVal root As XmlElement)
            Dim all = TryCast(root("Storyboards"), XmlElement)
            If all Is Nothing Then Exit Sub
            For Each el As XmlElement In all.GetElementsByTagName("Storyboard")
                Dim t As GraphicsEventType
                If Not [Enum].TryParse(el.GetAttribute("Type"), t) Then Continue For
                Dim sb = GetStoryboard(t, el.GetAttribute("DataName"))
                For Each n As XmlNode In el.ChildNodes
                    Dim b = TryCast(If(TypeOf n Is XmlElement, GraphicsXMLSerializer.Create(DirectCast(n, XmlElement)), Nothing), GraphicsAnimationBuilder)
                    If b IsNot Nothing Then sb.Animations.Add(b)
                Next
            Next
        End Sub
    End Class

End Namespace

Namespace GraphicsEngine.GraphicsAnimation

    ''' <summary>
    ''' Plays queued storyboards one after another on a clock: each takes its length in clock seconds. Completed
    ''' is raised (on the thread that queued) when the last one ends. Checks run on a timer of the queuing thread.
    ''' </summary>
    Public Class GraphicsTimeline
        Private ReadOnly m_Clock As GraphicsClock
        Private ReadOnly m_Queue As New Queue(Of GraphicsStoryboard)
        Private m_Current As GraphicsStoryboard
        Private m_Start As Single
        Private m_Timer As System.Windows.Forms.Timer

        Public Event Completed(ByVal sender As Object, ByVal e As EventArgs)

        Public Sub New(ByVal clock As GraphicsClock)
            m_Clock = clock
        End Sub

        Public ReadOnly Property IsRunning As Boolean
            Get
                Return m_Current IsNot Nothing
            End Get
        End Property

        Public Sub Enqueue(ByVal sb As GraphicsStoryboard)
            m_Queue.Enqueue(sb)
            If m_Current Is Nothing Then StartNext()
            If m_Timer Is Nothing Then
                m_Timer = New System.Windows.Forms.Timer()
                m_Timer.Interval = 40
                AddHandler m_Timer.Tick, AddressOf Tick
            End If
            m_Timer.Start()
        End Sub

        Public Sub [Stop]()
            m_Queue.Clear()
            m_Current = Nothing
            If m_Timer IsNot Nothing Then m_Timer.Stop()
        End Sub

        Private Sub StartNext()
            m_Current = m_Queue.Dequeue()
            m_Start = m_Clock.Time
        End Sub

        Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs)
            If m_Current Is Nothing Then
                m_Timer.Stop()
                Exit Sub
            End If
            If m_Clock.Time - m_Start < m_Current.Length Then Exit Sub
            If m_Queue.Count > 0 Then
                StartNext()
            Else
                m_Timer.Stop()
                m_Current = Nothing
                RaiseEvent Completed(Me, EventArgs.Empty)
            End If
        End Sub
    End Class

End Namespace
