' Dialog form that passes its selected colour and recent colours through to the cDialog control.
' Apply raises ColorApplied and leaves the form open; OK raises it, then closes with
' DialogResult.OK. Cancel closes with Cancel and raises nothing.
Imports System.Windows.Forms

Public Class frmColorDialog
    Public Event ColorApplied(ByVal sender As Object, ByVal e As EventArgs)
    ''' <summary>
    ''' Once set by any apply, this stays true even if the dialog is cancelled afterwards, so
    ''' callers can tell whether listeners already saw a colour.
    ''' </summary>
    Private m_Applied As Boolean = False
    Public Property SelectedColor() As Color
        Get
            Return cDialog.Color
        End Get
        Set(ByVal value As Color)
            cDialog.Color = value
        End Set
    End Property
    Public ReadOnly Property HasApplied() As Boolean
        Get
            Return m_Applied
        End Get
    End Property
    Public Property RecentColors() As Color()
        Get
            Return cDialog.RecentColors
        End Get
        Set(ByVal Value As Color())
            cDialog.RecentColors = Value
        End Set
    End Property
    Public Property ApplyVisible() As Boolean
        Get
            Return cmdApply.Visible
        End Get
        Set(ByVal Value As Boolean)
            cmdApply.Visible = Value
        End Set
    End Property
    Protected Sub OnColorApplied()
        m_Applied = True
        RaiseEvent ColorApplied(Me, EventArgs.Empty)
    End Sub
    Private Sub frmColorDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ThemeManager.SetupForm(Me)
    End Sub

    Private Sub cmdApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdApply.Click
        OnColorApplied()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' The event is raised before closing, so handlers can still read SelectedColor from the
        ' open form.
        OnColorApplied()
        DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub
End Class
