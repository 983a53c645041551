' Stand-in for the ribbon library's input controls (C1.Win.C1Input): the numeric edit is a WinForms NumericUpDown.
Namespace C1.Win.C1Input

    Public Class C1NumericEdit
        Inherits NumericUpDown
    End Class

End Namespace
