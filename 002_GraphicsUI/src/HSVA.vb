''' <summary>
''' Holds a colour as a hue in degrees plus saturation, value and alpha as fractions from 0 to 1,
''' and converts to and from System.Drawing.Color. FromColor takes the hue from Color.GetHue and
''' derives S and V from the largest and smallest channels. ToColor rebuilds the channels by hue
''' sector and scales each fraction back to a byte through the private Clamp overloads.
''' </summary>
Public Structure HSVA

    Public H As Single
    Public S As Single
    Public V As Single
    Public A As Single

    Public Shared Function FromColor(ByVal c As Color) As HSVA
        Dim ret As HSVA
        ret.A = Clamp(c.A)
        Dim max As Single = Math.Max(CSng(c.R), Math.Max(CSng(c.G), CSng(c.B)))
        Dim min As Single = Math.Min(CSng(c.R), Math.Min(CSng(c.G), CSng(c.B)))
        ret.H = c.GetHue
        ' A max of zero means black, so saturation is set to 0 here rather than dividing by zero.
        If max = 0 Then
            ret.S = 0
        Else
            ' For example, RGB (255,128,0) gives min/max = 0/255, so S = 1, and V = 255/255 = 1.
            ret.S = 1 - (1 * min / max)
        End If
        ret.V = max / 255
        Return ret
    End Function

    Public Function ToColor() As Color
        Dim v(2) As Single
        Dim hsv As Single = Me.H / 60
        ' The 60-degree sector picks which channel gets V, p, q or t, and f is the position inside
        ' that sector. For example, H=90, S=1 and V=1 give i=1, f=0.5, p=0, q=0.5 and t=0.5, so
        ' the channels are (0.5, 1, 0), which scale to (128, 255, 0).
        Dim i As Integer = Math.Floor(hsv)
        Dim f As Single = hsv - i
        Dim p As Single = Me.V * (1 - Me.S)
        Dim q As Single = Me.V * (1 - (Me.S * f))
        Dim t As Single = Me.V * (1 - (Me.S * (1 - f)))
        Select Case i
            Case 0
                v(0) = Me.V
                v(1) = t
                v(2) = p
                Exit Select
            Case 1
                v(0) = q
                v(1) = Me.V
                v(2) = p
                Exit Select
            Case 2
                v(0) = p
                v(1) = Me.V
                v(2) = t
                Exit Select
            Case 3
                v(0) = p
                v(1) = q
                v(2) = Me.V
                Exit Select
            Case 4
                v(0) = t
                v(1) = p
                v(2) = Me.V
                Exit Select
            Case 5
                v(0) = Me.V
                v(1) = p
                v(2) = q
                Exit Select
            ' Sector 6 comes from H equal to 360 and sector -1 from small negative hues; they
            ' repeat sectors 0 and 5 so the hue wraps around.
            Case 6
                v(0) = Me.V
                v(1) = t
                v(2) = p
                Exit Select
            Case -1
                v(0) = Me.V
                v(1) = p
                v(2) = q
                Exit Select
            ' Hues below -60 or from 420 up give a gray of brightness V.
            Case Else
                v(0) = Me.V
                v(1) = Me.V
                v(2) = Me.V
                Exit Select
        End Select
        Return Color.FromArgb(CInt(Clamp(Me.A)), _
                    CInt(Clamp(v(0))), _
                    CInt(Clamp(v(1))), _
                    CInt(Clamp(v(2))))
    End Function

    ''' <summary>
    ''' Maps a 0..1 fraction to 0..255 and pins out-of-range input to the ends. CByte rounds half to
    ''' even, so 0.5 becomes 127.5 and then 128.
    ''' </summary>
    Private Shared Function Clamp(ByVal input As Single) As Byte
        If input > 1 Then
            Return 255
        Else
            If input < 0 Then
                Return 0
            Else
                Return (CByte(input * 255))
            End If
        End If
    End Function

    ''' <summary>
    ''' Goes the other way, from a byte channel to a 0..1 fraction; FromColor uses it for alpha.
    ''' </summary>
    Private Shared Function Clamp(ByVal input As Byte) As Single
        Return input / 255
    End Function

    Public Overrides Function ToString() As String
        Return Me.H.ToString + "," + _
                Me.S.ToString + "," + _
                Me.V.ToString + "," + _
                Me.A.ToString
    End Function
End Structure
