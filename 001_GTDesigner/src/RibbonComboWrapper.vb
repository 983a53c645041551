Imports C1.Win.C1Ribbon

''' <summary>
''' Gives an editable ribbon combo a string Value and one ValueChanged event, raised when the user
''' picks an item or types into it (and when Value is set in code; callers guard with Updating).
''' </summary>
Public Class RibbonComboWrapper

    Private WithEvents m_Combo As RibbonComboBox

    Public Event ValueChanged(sender As Object, e As EventArgs)

    Public Sub New(ByVal combo As RibbonComboBox)
        m_Combo = combo
    End Sub

    Public ReadOnly Property ComboBox As RibbonComboBox
        Get
            Return m_Combo
        End Get
    End Property

    Public Property Value As String
        Get
            Return m_Combo.Text
        End Get
        Set(value As String)
            m_Combo.Text = value
        End Set
    End Property

    Private Sub m_Combo_TextChanged(sender As Object, e As EventArgs) Handles m_Combo.TextChanged
        RaiseEvent ValueChanged(Me, EventArgs.Empty)
    End Sub
End Class
