' Wraps a new standard ComboBox so it can be placed inside a ribbon.
Imports C1.Win.C1Ribbon

Public Class UIComboControlHost
    Inherits RibbonControlHost

    Public Sub New()
        MyBase.New(New ComboBox())
    End Sub
End Class
