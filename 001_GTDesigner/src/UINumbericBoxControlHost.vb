' Wraps a C1NumericEdit so a numeric input box can be placed on the ribbon.
Imports GraphicsEngine, D2DEngine, C1.Win.C1Ribbon, C1.Win.C1Input

Public Class UINumbericBoxControlHost
    Inherits RibbonControlHost
    Public Sub New()
        MyBase.New(New C1NumericEdit())
    End Sub
End Class
