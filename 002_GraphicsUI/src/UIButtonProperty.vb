''' <summary>
''' Base for the wrapper classes; it holds the UIButton they all forward to.
''' </summary>
Public Class UIButtonProperty
    Protected m_Button As UIButton
    Public Sub New(ByVal b As UIButton)
        m_Button = b
    End Sub
End Class
