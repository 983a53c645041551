' Stand-in for the graphics engine (GraphicsEngine): the value types (vectors, sizes, ranges, colours, rates).
' They are Structures because callers copy them and edit the copies. Their public fields, in order, are what
' the XML serializer writes ("x,y,z"); each has a constructor taking those fields in that order.
Namespace GraphicsEngine

    Public Structure GraphicsVector
        Public X As Single
        Public Y As Single
        Public Z As Single

        Public Sub New(ByVal x As Single, ByVal y As Single, ByVal z As Single)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub

        Public Shared Operator =(ByVal a As GraphicsVector, ByVal b As GraphicsVector) As Boolean
            Return a.X = b.X AndAlso a.Y = b.Y AndAlso a.Z = b.Z
        End Operator

        Public Shared Operator <>(ByVal a As GraphicsVector, ByVal b As GraphicsVector) As Boolean
            Return Not a = b
        End Operator

        Public Overrides Function ToString() As String
            Return X & "," & Y & "," & Z
        End Function
    End Structure

    Public Structure GraphicsVector2
        Public X As Single
        Public Y As Single

        Public Shared ReadOnly Zero As New GraphicsVector2(0, 0)

        Public Sub New(ByVal x As Single, ByVal y As Single)
            Me.X = x
            Me.Y = y
        End Sub

        Public Shared Operator =(ByVal a As GraphicsVector2, ByVal b As GraphicsVector2) As Boolean
            Return a.X = b.X AndAlso a.Y = b.Y
        End Operator

        Public Shared Operator <>(ByVal a As GraphicsVector2, ByVal b As GraphicsVector2) As Boolean
            Return Not a = b
        End Operator

        Public Overrides Function ToString() As String
            Return X & "," & Y
        End Function
    End Structure

    Public Structure GraphicsSize
        Public Width As Integer
        Public Height As Integer

        Public Sub New(ByVal width As Integer, ByVal height As Integer)
            Me.Width = width
            Me.Height = height
        End Sub

        Public Overrides Function ToString() As String
            Return Width & "x" & Height
        End Function
    End Structure

    ''' <summary>Four edges: X0 left, X1 right, Y0 top, Y1 bottom.</summary>
    Public Structure GraphicsRange
        Public X0 As Single
        Public X1 As Single
        Public Y0 As Single
        Public Y1 As Single

        Public Sub New(ByVal x0 As Single, ByVal x1 As Single, ByVal y0 As Single, ByVal y1 As Single)
            Me.X0 = x0
            Me.X1 = x1
            Me.Y0 = y0
            Me.Y1 = y1
        End Sub

        Public Shared Operator =(ByVal a As GraphicsRange, ByVal b As GraphicsRange) As Boolean
            Return a.X0 = b.X0 AndAlso a.X1 = b.X1 AndAlso a.Y0 = b.Y0 AndAlso a.Y1 = b.Y1
        End Operator

        Public Shared Operator <>(ByVal a As GraphicsRange, ByVal b As GraphicsRange) As Boolean
            Return Not a = b
        End Operator
    End Structure

    Public Structure GraphicsRectangleF
        Public X As Single
        Public Y As Single
        Public Width As Single
        Public Height As Single

        Public Sub New(ByVal x As Single, ByVal y As Single, ByVal width As Single, ByVal height As Single)
            Me.X = x
            Me.Y = y
            Me.Width = width
            Me.Height = height
        End Sub

        Public ReadOnly Property Right As Single
            Get
                Return X + Width
            End Get
        End Property

        Public ReadOnly Property Bottom As Single
            Get
                Return Y + Height
            End Get
        End Property

        Public Function Contains(ByVal p As GraphicsVector2) As Boolean
            Return p.X >= X AndAlso p.X <= Right AndAlso p.Y >= Y AndAlso p.Y <= Bottom
        End Function

        Public Function ToRectangleF() As RectangleF
            Return New RectangleF(X, Y, Width, Height)
        End Function
    End Structure

    ''' <summary>A colour with 0..1 channels.</summary>
    Public Structure ColorF
        Public R As Single
        Public G As Single
        Public B As Single
        Public A As Single

        Public Sub New(ByVal r As Single, ByVal g As Single, ByVal b As Single, ByVal a As Single)
            Me.R = r
            Me.G = g
            Me.B = b
            Me.A = a
        End Sub

        Public Shared ReadOnly Property Black As ColorF
            Get
                Return New ColorF(0, 0, 0, 1)
            End Get
        End Property

        Public Shared ReadOnly Property White As ColorF
            Get
                Return New ColorF(1, 1, 1, 1)
            End Get
        End Property

        Public Shared ReadOnly Property Red As ColorF
            Get
                Return New ColorF(1, 0, 0, 1)
            End Get
        End Property

        Public Shared ReadOnly Property Yellow As ColorF
            Get
                Return New ColorF(1, 1, 0, 1)
            End Get
        End Property

        Public Shared Operator =(ByVal a As ColorF, ByVal b As ColorF) As Boolean
            Return a.R = b.R AndAlso a.G = b.G AndAlso a.B = b.B AndAlso a.A = b.A
        End Operator

        Public Shared Operator <>(ByVal a As ColorF, ByVal b As ColorF) As Boolean
            Return Not a = b
        End Operator
    End Structure

    ''' <summary>A frame rate as a fraction, e.g. 30/1.</summary>
    Public Structure GraphicsRational
        Public Numerator As Integer
        Public Denominator As Integer

        Public Sub New(ByVal numerator As Integer, ByVal denominator As Integer)
            Me.Numerator = numerator
            Me.Denominator = denominator
        End Sub
    End Structure

End Namespace
