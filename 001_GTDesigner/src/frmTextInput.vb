Imports GraphicsEngine

''' <summary>
''' Modeless editor for the text of one object (3D text, ticker or QR code). The object's Text is
''' read when EditObject is set and written back on OK.
''' </summary>
Public Class frmTextInput

    Private m_Object As GraphicsObject

    Public Property EditObject As GraphicsObject
        Get
            Return m_Object
        End Get
        Set(value As GraphicsObject)
            m_Object = value
            Dim o As Object = value
            txtText.Text = o.Text
        End Set
    End Property

    Private Sub frmTextInput_Load(sender As Object, e As EventArgs) Handles Me.Load
        GraphicsUI.ThemeManager.SetupForm(Me)
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        Try
            Dim o As Object = m_Object
            o.Text = txtText.Text
            Close()
        Catch ex As Exception
            UIHelper.ShowError(ex, "文本")
        End Try
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Close()
    End Sub

End Class
