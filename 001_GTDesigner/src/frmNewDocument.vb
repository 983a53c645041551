Imports GraphicsEngine
Imports GraphicsUI

''' <summary>
''' Asks for a document format; cboFormat lists the GraphicsFormat names, so the caller reads the
''' choice back with UIHelper.GetEnumFromCombo. Also used, retitled, for resizing a document.
''' </summary>
Public Class frmNewDocument

    Private Sub frmNewDocument_Load(sender As Object, e As EventArgs) Handles Me.Load
        ThemeManager.SetupForm(Me)
        UIHelper.FillComboFromEnum(cboFormat, CType(0, GraphicsFormat), 0)
    End Sub

End Class
