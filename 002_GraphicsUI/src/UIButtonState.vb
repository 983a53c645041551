''' <summary>
''' Exposes Content and Back for one button; each read returns a new wrapper around the same
''' UIButton, so no state is kept here.
''' </summary>
Public Class UIButtonState
    Inherits UIButtonProperty

    Public Sub New(ByVal b As UIButton)
        MyBase.New(b)
    End Sub

    Public ReadOnly Property Content As UIButtonContent
        Get
            Return New UIButtonContent(m_Button)
        End Get
    End Property
    Public ReadOnly Property Back As UIButtonValues
        Get
            Return New UIButtonValues(m_Button)
        End Get
    End Property

End Class
