' Wraps a new UIDirection picker so it can be placed inside a ribbon.
Imports C1.Win.C1Ribbon

Public Class UIDirectionControlHost
    Inherits RibbonControlHost

    Public Sub New()
        MyBase.New(New UIDirection())
    End Sub
End Class
