' Forwards Text, ExtraText and Image to the wrapped button, so setting ExtraText also repaints it.
' Description and Heading always read as empty and ignore writes.
Imports System.Drawing
Public Class UIButtonValues
    Inherits UIButtonProperty
    Public Sub New(ByVal b As UIButton)
        MyBase.New(b)
    End Sub
    Public Property Text As String
        Get
            ' A read made during the button's base paint returns an empty string, because the
            ' button hides its text then.
            Return m_Button.Text
        End Get
        Set(value As String)
            m_Button.Text = value
        End Set
    End Property
    Public Property ExtraText As String
        Get
            Return m_Button.ExtraText
        End Get
        Set(value As String)
            m_Button.ExtraText = value
        End Set
    End Property
    Public Property Image As Image
        Get
            Return m_Button.Image
        End Get
        Set(value As Image)
            m_Button.Image = value
        End Set
    End Property
    Public Property Description As String
        Get
            Return ""
        End Get
        Set(value As String)
            'nop
        End Set
    End Property
    Public Property Heading As String
        Get
            Return ""
        End Get
        Set(value As String)
            'nop
        End Set
    End Property
End Class
