' Lists every animation in a composition. Every object is paired with every storyboard, and the
' builders that storyboard holds for that object become rows in lstAnimations. NoneTransition
' builders are skipped. The columns are object name, event, numbered builder, delay, duration,
' interpolation, direction and a reverse marker.
Imports GraphicsEngine

Public Class frmAnimationView

    Private Sub frmAnimationView_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        GraphicsUI.ThemeManager.SetupForm(Me)
    End Sub

    Public Sub Fill(c As GraphicsComposition)
        Dim aStoryboards = c.GetAllStoryboards
        Dim aObjects = c.GetAllObjects

        ' Clear makes each call replace the list rather than append to it. BeginUpdate and
        ' EndUpdate hold off repainting while it is rebuilt.
        lstAnimations.BeginUpdate()

        lstAnimations.Items.Clear()

        For Each item In aObjects
            For Each storyboard In aStoryboards

                Dim eventItem = New GraphicsEventItem(storyboard.Type, storyboard.DataName)

                Dim aBuilders = storyboard.GetAnimationBuildersForObject(item.Name)

                If aBuilders IsNot Nothing Then

                    For i = 0 To aBuilders.Length - 1
                        Dim ga = aBuilders(i)
                        If TypeOf ga Is NoneTransition Then
                        Else
                            Dim row = lstAnimations.Items.Add(item.Name)
                            row.SubItems.Add(eventItem.ToString)
                            ' The number is the builder's 1-based index among all of them, so a
                            ' skipped NoneTransition still uses a number: for builders [None,
                            ' Fade], Fade shows as "(2)".
                            row.SubItems.Add("(" & i + 1 & ") " & ga.ToString)

                            row.SubItems.Add(ga.Delay.ToString)
                            row.SubItems.Add(ga.Duration.ToString)
                            row.SubItems.Add(ga.Interpolation.ToString)
                            If TypeOf ga Is DirectionBuilder Then
                                Dim dt = DirectCast(ga, DirectionBuilder)
                                row.SubItems.Add(dt.Direction.ToString)
                            Else
                                ' Empty cells keep every row's column count the same.
                                row.SubItems.Add("")
                            End If
                            If ga.Reverse Then
                                row.SubItems.Add("反向")
                            Else
                                row.SubItems.Add("")
                            End If
                        End If
                    Next
                End If
            Next
        Next

        lstAnimations.EndUpdate()

    End Sub

End Class
