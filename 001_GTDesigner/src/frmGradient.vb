' Edits the stops of a gradient shown in gStops. Selecting a stop loads its color and position
' into cColor and txtPosition, and edits in those two controls write back to the selected stop and
' repaint gStops. The first and last stops keep their positions: their position box and remove
' button are disabled, and typed positions are ignored for them. OK and Apply both raise Applied
' and set a flag, and on closing that flag decides whether recent colors are written to settings.
Imports GraphicsUI

Public Class frmGradient
    Public Delegate Sub AppliedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Public Event Applied As AppliedEventHandler
    ''' <summary>
    ''' This flag is set by OK or Apply and is never cleared, so an Apply followed by Cancel still
    ''' saves recent colors when the form closes.
    ''' </summary>
    Private m_Applied As Boolean = False

#Region "Control Events"
    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        m_Applied = True
        RaiseEvent Applied(Me, e)
        ' Unlike Apply, OK also sets DialogResult, which closes the modal dialog after listeners
        ' have handled Applied.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
    Private Sub gStops_ItemChanged(sender As Object, e As UIGradientEventArgs) Handles gStops.ItemChanged
        Dim item As UIGradientItem = e.Item
        ' Only a change to the selected stop refreshes the editors, so edits to other stops leave
        ' the shown color and position alone.
        If item IsNot Nothing AndAlso Object.ReferenceEquals(item, gStops.SelectedItem) Then
            UpdateSelectedStop()
        End If
    End Sub
    Private Sub UpdateSelectedStop()
        Dim item As UIGradientItem = gStops.SelectedItem
        If item IsNot Nothing Then
            cColor.Color = item.Color
            txtPosition.Text = item.Position.ToString()
            If gStops.IsFirstOrLast(item) Then
                cmdRemoveStop.Enabled = False
                txtPosition.Enabled = False
            Else
                cmdRemoveStop.Enabled = True
                txtPosition.Enabled = True
            End If
        End If
    End Sub
    Private Sub cColor_ColorChanged(sender As Object, e As EventArgs) Handles cColor.ColorChanged
        Dim item As UIGradientItem = gStops.SelectedItem
        If item IsNot Nothing Then
            item.Color = cColor.Color
            gStops.Invalidate()
        End If
    End Sub
    Private Sub txtPosition_TextChanged(sender As Object, e As EventArgs) Handles txtPosition.TextChanged
        Dim item As UIGradientItem = gStops.SelectedItem
        If item IsNot Nothing Then
            If gStops.IsFirstOrLast(item) Then
                Exit Sub
            End If
            Dim p As Single = 0
            ' Text that fails to parse leaves the stop unchanged. A parsed value is clamped to
            ' 0..1, so "1.5" becomes 1 and "-2" becomes 0.
            If Single.TryParse(txtPosition.Text, p) Then
                If p < 0 Then p = 0
                If p > 1 Then p = 1
                item.Position = p
                gStops.Invalidate()
            End If
        End If
    End Sub
    Private Sub gStops_SelectedItemChanged(sender As Object, e As EventArgs) Handles gStops.SelectedItemChanged
        UpdateSelectedStop()
    End Sub
    Private Sub frmGradient_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ThemeManager.SetupForm(Me)
        UpdateSelectedStop()
        LoadRecentColors()
        cColor.ApplyVisible = False
    End Sub
    Private Sub LoadRecentColors()
        cColor.RecentColors = UIColorHelper.RecentColorsFromString(My.Settings.RecentColors)
    End Sub
    Private Sub SaveRecentColors()
        UIColorHelper.RecentColorsToString(cColor.Color, cColor.RecentColors, My.Settings.RecentColors)
        My.Settings.Save()
    End Sub
    Private Sub cmdAddStop_Click(sender As Object, e As EventArgs) Handles cmdAddStop.Click
        Dim currentItem As UIGradientItem = gStops.SelectedItem
        If currentItem Is Nothing Then
            ' With no selection, the new stop is based on the first stop.
            currentItem = gStops.Items(0)
        End If
        Dim p As Single = currentItem.Position
        ' The new stop sits 0.1 from its source, moving inward near the end: 0.95 gives 0.85,
        ' while 0.4 gives 0.5.
        If p >= 0.9 Then
            p = p - 0.1
        Else
            p = p + 0.1
        End If
        Dim newItem As New UIGradientItem(p, currentItem.Color)
        gStops.Add(newItem)
    End Sub

    Private Sub cmdRemoveStop_Click(sender As Object, e As EventArgs) Handles cmdRemoveStop.Click
        Dim currentItem As UIGradientItem = gStops.SelectedItem
        If currentItem IsNot Nothing Then
            gStops.Remove(currentItem)
        End If
    End Sub

    Private Sub cmdApply_Click(sender As Object, e As EventArgs) Handles cmdApply.Click
        m_Applied = True
        RaiseEvent Applied(Me, e)
    End Sub
    Private Sub frmGradient_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Recent colours are saved only if Apply or OK was clicked.
        If m_Applied Then
            SaveRecentColors()
        End If
    End Sub
#End Region

End Class
