' Stand-in for the graphics engine's licence check (GraphicsLicensing): there is no licence to find, so it always
' refuses - the program is not enabled, and neither animations nor PSD import are.
Namespace GraphicsEngine

    Public Class GraphicsLicensing

        ''' <summary>Whether a licence was found; never, so the program does not start.</summary>
        Public ReadOnly Property Enabled As Boolean
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property Animations As Boolean
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property PSDImport As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>The name shown in the window title and message boxes.</summary>
        Public ReadOnly Property Title As String
            Get
                Return "标题设计器"
            End Get
        End Property
    End Class

End Namespace
