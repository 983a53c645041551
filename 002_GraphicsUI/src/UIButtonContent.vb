''' <summary>
''' Wrapper for one UIButton whose ShortText accessor returns a new font-forwarding object on each
''' read.
''' </summary>
Public Class UIButtonContent
    Inherits UIButtonProperty
    Public Sub New(ByVal b As UIButton)
        MyBase.New(b)
    End Sub

    Public ReadOnly Property ShortText As UIButtonShortText
        Get
            Return New UIButtonShortText(m_Button)
        End Get
    End Property

End Class
