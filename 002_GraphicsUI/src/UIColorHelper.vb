Imports System.Globalization

''' <summary>
''' Colour text and previews. Colours are written as hex "#RRGGBBAA"; the recent colours are kept
''' as those codes joined by ";".
''' </summary>
Public Class UIColorHelper

    Public Const MaxRecentColors As Integer = 30

    ''' <summary>
    ''' Fills the bitmap with the colour over a grey checkerboard, so the alpha shows.
    ''' </summary>
    Public Shared Sub CreateColorPreview(ByVal c As Color, ByVal bmp As Bitmap)
        Using g As Graphics = Graphics.FromImage(bmp)
            g.Clear(Color.White)
            For y As Integer = 0 To bmp.Height - 1 Step 8
                For x As Integer = 0 To bmp.Width - 1 Step 8
                    If ((x + y) \ 8) Mod 2 = 1 Then g.FillRectangle(Brushes.LightGray, x, y, 8, 8)
                Next
            Next
            Using b As New SolidBrush(c)
                g.FillRectangle(b, 0, 0, bmp.Width, bmp.Height)
            End Using
        End Using
    End Sub

    Public Shared Function ToRGBA(ByVal c As Color) As String
        Return "#" & c.R.ToString("X2") & c.G.ToString("X2") & c.B.ToString("X2") & c.A.ToString("X2")
    End Function

    ''' <summary>
    ''' Takes RRGGBB (opaque) or RRGGBBAA, with or without "#". Anything else throws.
    ''' </summary>
    Public Shared Function FromRGBA(ByVal s As String) As Color
        s = s.Trim()
        If s.StartsWith("#") Then s = s.Substring(1)
        If s.Length <> 6 AndAlso s.Length <> 8 Then Throw New FormatException("Not a colour code: " & s)
        Dim v(3) As Integer
        v(3) = 255
        For i As Integer = 0 To s.Length \ 2 - 1
            v(i) = Integer.Parse(s.Substring(i * 2, 2), NumberStyles.AllowHexSpecifier)
        Next
        Return Color.FromArgb(v(3), v(0), v(1), v(2))
    End Function

    ''' <summary>
    ''' Returns Nothing when the text holds no colour. Codes that do not parse are skipped.
    ''' </summary>
    Public Shared Function RecentColorsFromString(ByVal s As String) As Color()
        If String.IsNullOrEmpty(s) Then Return Nothing
        Dim l As New List(Of Color)
        For Each part As String In s.Split(";"c)
            Try
                l.Add(FromRGBA(part))
            Catch ex As Exception
            End Try
        Next
        If l.Count = 0 Then Return Nothing
        Return l.ToArray
    End Function

    ''' <summary>
    ''' Writes the recent colours into s with c first; an equal colour further on is dropped.
    ''' </summary>
    Public Shared Sub RecentColorsToString(ByVal c As Color, ByVal recent As Color(), ByRef s As String)
        Dim l As New List(Of String)
        l.Add(ToRGBA(c))
        If recent IsNot Nothing Then
            For Each r As Color In recent
                Dim code As String = ToRGBA(r)
                If Not l.Contains(code) AndAlso l.Count < MaxRecentColors Then l.Add(code)
            Next
        End If
        s = String.Join(";", l.ToArray)
    End Sub
End Class
