' Mirrors three data flags of the first selected graphics object onto three ribbon check boxes,
' and writes user edits back to that object. UpdateUI reads the flags into the boxes between
' BeginUpdate and EndUpdate. Because of that bracket, the shared CheckedChanged handler sees
' Updating and does not write back while the boxes are being set from the object. When a box is
' changed by the user, the handler rebuilds the whole flag value from all three boxes and assigns
' it to the object.
Imports GraphicsEngine
Imports C1.Win.C1Ribbon

Public Class UIDataManager
    Inherits UIManagerBase

    Private m_DataTab As RibbonTab
    Private WithEvents m_Hidden As RibbonCheckBox
    Private WithEvents m_NoEvents As RibbonCheckBox
    Private WithEvents m_Visible As RibbonCheckBox

    Public Sub New(ByVal tData As RibbonTab, ByVal chkHidden As RibbonCheckBox, ByVal chkNoEvents As RibbonCheckBox, ByVal chkVisible As RibbonCheckBox)
        m_DataTab = tData
        m_Hidden = chkHidden
        m_NoEvents = chkNoEvents
        m_Visible = chkVisible

        UpdateUI()
    End Sub

    Protected Overrides Sub UpdateUI()
        BeginUpdate()

        Dim myObj As GraphicsObject = GetFirstObject()
        ' The tab is disabled when nothing is selected or the first object is a layer; in that
        ' case the boxes keep whatever state they last had.
        If (Not myObj Is Nothing AndAlso Not TypeOf myObj Is LayerObject) Then
            m_DataTab.Enabled = True
            If ((myObj.DataFlags And GraphicsDataFlags.Hidden) = GraphicsDataFlags.Hidden) Then
                Me.m_Hidden.Checked = True
            Else
                Me.m_Hidden.Checked = False
            End If
            If ((myObj.DataFlags And GraphicsDataFlags.NoEvents) = GraphicsDataFlags.NoEvents) Then
                Me.m_NoEvents.Checked = True
            Else
                Me.m_NoEvents.Checked = False
            End If
            If ((myObj.DataFlags And GraphicsDataFlags.Visible) = GraphicsDataFlags.Visible) Then
                Me.m_Visible.Checked = True
            Else
                Me.m_Visible.Checked = False
            End If
        Else
            m_DataTab.Enabled = False
        End If

        EndUpdate()
    End Sub

    ''' <summary>
    ''' One handler serves all three boxes, so a change to any of them rewrites the complete flag
    ''' set rather than a single bit.
    ''' </summary>
    Private Sub m_Hidden_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Hidden.CheckedChanged, m_NoEvents.CheckedChanged, m_Visible.CheckedChanged
        If (Not Updating) Then
            Dim myObj As GraphicsObject = GetFirstObject()
            If (Not myObj Is Nothing) Then
                ' Because the value is built up from None, the assigned DataFlags holds only the
                ' bits these three boxes set; for example, Hidden and Visible checked gives Hidden
                ' Or Visible.
                Dim flags As GraphicsEngine.GraphicsDataFlags = GraphicsEngine.GraphicsDataFlags.None
                If (Me.m_Hidden.Checked = True) Then flags = flags Or GraphicsEngine.GraphicsDataFlags.Hidden
                If (Me.m_NoEvents.Checked = True) Then flags = flags Or GraphicsEngine.GraphicsDataFlags.NoEvents
                If (Me.m_Visible.Checked = True) Then flags = flags Or GraphicsEngine.GraphicsDataFlags.Visible
                myObj.DataFlags = flags
            End If
        End If
    End Sub
End Class
