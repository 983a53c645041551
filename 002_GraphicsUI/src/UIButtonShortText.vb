' Forwards Font reads and writes to the wrapped button, while Trim always reads 0 and ignores
' writes; the object itself keeps no state.
Imports System.Drawing

Public Class UIButtonShortText
    Inherits UIButtonProperty
    Public Sub New(ByVal b As UIButton)
        MyBase.New(b)
    End Sub
    Public Property Font As Font
        Get
            Return m_Button.Font
        End Get
        Set(value As Font)
            m_Button.Font = value
        End Set
    End Property
    Public Property Trim As Integer
        Get
            Return 0
        End Get
        Set(value As Integer)
            'nop
        End Set
    End Property
End Class
