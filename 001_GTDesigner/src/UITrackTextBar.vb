Imports System.ComponentModel
''' <summary>
''' A labelled slider with a value box. BeginChange is raised once when the user starts a change
''' (a drag, a key or a typed value), ValueChanged on every change the user makes. Setting Value
''' in code raises neither, and the value is kept inside Minimum..Maximum.
''' </summary>
Public Class UITrackTextBar

    Private m_Minimum As Single = 0
    Private m_Maximum As Single = 100
    Private m_Value As Single
    ''' <summary>
    ''' Set while UpdateUI writes to the controls, so tbTrack_ValueChanged does not treat those
    ''' writes as user input.
    ''' </summary>
    Private m_Updating As Boolean
    ''' <summary>
    ''' True from the first user value of a gesture until the mouse or key is released, or until a
    ''' typed value is committed; it makes BeginChange fire once per gesture.
    ''' </summary>
    Private m_Changing As Boolean

    Public Event ValueChanged(sender As Object, e As EventArgs)
    Public Event BeginChange(sender As Object, e As EventArgs)

    Public Sub New()
        Call InitializeComponent()
        UpdateUI()
    End Sub

    Public Property Label As String
        Get
            Return lblTitle.Text
        End Get
        Set(value As String)
            lblTitle.Text = value
        End Set
    End Property

    <Browsable(False)> _
    Public Property Minimum As Single
        Get
            Return m_Minimum
        End Get
        Set(value As Single)
            m_Minimum = value
            ' Re-applying the current value clamps it into the new range and refreshes the
            ' controls.
            Me.Value = m_Value
        End Set
    End Property

    <Browsable(False)> _
    Public Property Maximum As Single
        Get
            Return m_Maximum
        End Get
        Set(value As Single)
            m_Maximum = value
            Me.Value = m_Value
        End Set
    End Property

    Public Property Value As Single
        Get
            Return m_Value
        End Get
        Set(value As Single)
            If value < m_Minimum Then value = m_Minimum
            If value > m_Maximum Then value = m_Maximum
            m_Value = value
            UpdateUI()
        End Set
    End Property

    Private Sub UpdateUI()
        m_Updating = True
        ' The track works in whole numbers, so the range is widened outward. For example,
        ' 0.5..10.2 becomes 0..11, and a value of 10.2 shows as 10.
        tbTrack.Minimum = CInt(Math.Floor(m_Minimum))
        ' Math.Max keeps the track's maximum from falling below its minimum when Maximum is set
        ' under Minimum.
        tbTrack.Maximum = Math.Max(tbTrack.Minimum, CInt(Math.Ceiling(m_Maximum)))
        ' The rounded value is clamped as well, so it always lies within the track's own range.
        tbTrack.Value = Math.Min(tbTrack.Maximum, Math.Max(tbTrack.Minimum, CInt(Math.Round(m_Value))))
        tbValue.Text = m_Value.ToString
        m_Updating = False
    End Sub

    ''' <summary>
    ''' A value the user gave: the first one of a gesture raises BeginChange before ValueChanged.
    ''' </summary>
    Private Sub OnUserValue(v As Single)
        If Not m_Changing Then
            m_Changing = True
            RaiseEvent BeginChange(Me, EventArgs.Empty)
        End If
        ' The setter clamps the value and refreshes the controls under m_Updating, so the track's
        ' change event does not come back here.
        Value = v
        RaiseEvent ValueChanged(Me, EventArgs.Empty)
    End Sub

    Private Sub EndGesture(sender As Object, e As EventArgs) Handles tbTrack.MouseUp, tbTrack.KeyUp
        m_Changing = False
    End Sub

    Private Sub tbTrack_ValueChanged(sender As Object, e As EventArgs) Handles tbTrack.ValueChanged
        If Not m_Updating Then OnUserValue(tbTrack.Value)
    End Sub

    Private Sub CommitText()
        Dim v As Single
        ' Text that does not parse, or that equals the current value, is discarded by redrawing
        ' the box and raises no event.
        If Single.TryParse(tbValue.Text, v) AndAlso v <> m_Value Then
            OnUserValue(v)
            ' A typed value is a whole gesture, so the next change raises BeginChange again.
            m_Changing = False
        Else
            UpdateUI()
        End If
    End Sub

    Private Sub tbValue_KeyDown(sender As Object, e As KeyEventArgs) Handles tbValue.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            CommitText()
        End If
    End Sub

    Private Sub tbValue_Leave(sender As Object, e As EventArgs) Handles tbValue.Leave
        CommitText()
    End Sub

End Class

Public Class UITrackBarControlHost : Inherits C1.Win.C1Ribbon.RibbonControlHost
    Sub New()
        MyBase.New(New GTDesigner.UITrackTextBar())
    End Sub
End Class
