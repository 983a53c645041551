' Lets the user pick one of nine anchor positions from a grid of buttons, showing the current
' choice in dark green and the other buttons in gray. Each button's click handler sets Direction,
' which repaints the buttons only when the value actually differs, and then raises
' DirectionChanged. As a result, the event fires on every click, even when the direction is
' unchanged. Setting Direction from code repaints the buttons but raises no event. The buttons are
' created by InitializeComponent.
Imports GraphicsEngine

Public Class UIDirection
    ''' <summary>
    ''' The constructor does not repaint, so no button is recolored until Direction first changes to
    ''' a different value.
    ''' </summary>
    Private m_Direction As GraphicsDirection

#Region "Construct"
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
#End Region

#Region "Properties"
    Public Event DirectionChanged(ByVal sender As Object, ByVal e As EventArgs)
    Public Property Direction() As GraphicsDirection
        Get
            Return m_Direction
        End Get
        Set(ByVal value As GraphicsDirection)
            If (value <> m_Direction) Then
                m_Direction = value
                UpdateDirectionUI()
            End If
        End Set
    End Property
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Each click handler calls this after setting Direction, so subscribers that read Direction
    ''' from the sender get the new value.
    ''' </summary>
    Protected Sub OnDirectionChanged()
        RaiseEvent DirectionChanged(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Maps a direction to its button; any value other than the nine listed returns Nothing, and
    ''' UpdateDirectionUI then leaves every button gray.
    ''' </summary>
    Private Function GetButtonByDirection(ByVal d As GraphicsDirection) As Button
        Select Case d
            Case GraphicsDirection.BottomCenter
                Return Me.cmdBottom
            Case GraphicsDirection.TopCenter
                Return Me.cmdTop
            Case GraphicsDirection.CenterLeft
                Return Me.cmdLeft
            Case GraphicsDirection.TopLeft
                Return Me.cmdTopLeft
            Case GraphicsDirection.TopRight
                Return Me.cmdTopRight
            Case GraphicsDirection.CenterRight
                Return Me.cmdRight
            Case GraphicsDirection.BottomLeft
                Return Me.cmdBottomLeft
            Case GraphicsDirection.BottomRight
                Return Me.cmdBottomRight
            Case GraphicsDirection.Center
                Return Me.cmdCenter
            Case Else
                Return Nothing
        End Select
    End Function

    Private Sub UpdateDirectionUI()
        ' Only Buttons directly in this control's Controls collection are reset; for example,
        ' choosing TopLeft grays them all and then turns cmdTopLeft dark green.
        For Each ctrl As Control In Me.Controls
            If (TypeOf ctrl Is Button) Then ctrl.ForeColor = Color.Gray
        Next

        Dim b As Button = GetButtonByDirection(m_Direction)
        If (Not b Is Nothing) Then b.ForeColor = Color.DarkGreen
    End Sub

    ''' <summary>
    ''' Each handler below sets its direction first and raises the event second; that order lets
    ''' listeners see the updated Direction.
    ''' </summary>
    Private Sub cmdTopLeft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTopLeft.Click
        Direction = GraphicsDirection.TopLeft
        OnDirectionChanged()
    End Sub
    Private Sub cmdTop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTop.Click
        Direction = GraphicsDirection.TopCenter
        OnDirectionChanged()
    End Sub
    Private Sub cmdTopRight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTopRight.Click
        Direction = GraphicsDirection.TopRight
        OnDirectionChanged()
    End Sub
    Private Sub cmdLeft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLeft.Click
        Direction = GraphicsDirection.CenterLeft
        OnDirectionChanged()
    End Sub
    Private Sub cmdRight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRight.Click
        Direction = GraphicsDirection.CenterRight
        OnDirectionChanged()
    End Sub
    Private Sub cmdBottomLeft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBottomLeft.Click
        Direction = GraphicsDirection.BottomLeft
        OnDirectionChanged()
    End Sub
    Private Sub cmdBottom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBottom.Click
        Direction = GraphicsDirection.BottomCenter
        OnDirectionChanged()
    End Sub
    Private Sub cmdBottomRight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBottomRight.Click
        Direction = GraphicsDirection.BottomRight
        OnDirectionChanged()
    End Sub
    Private Sub cmdCenter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCenter.Click
        Direction = GraphicsDirection.Center
        OnDirectionChanged()
    End Sub
#End Region

End Class
