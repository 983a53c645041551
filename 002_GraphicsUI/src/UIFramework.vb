' Shared colour helpers: Brighten scales each RGB channel and Add offsets it, both capping
' channels at 255 and returning an opaque colour. For example, Brighten of (200, 100, 50) by 1.5
' gives (255, 150, 75).
Imports System.Drawing

Public Class UIFramework

    Public Shared Function Brighten(ByVal c As Color, ByVal brightness As Single) As Color
        Dim r As Integer = c.R * brightness
        Dim g As Integer = c.G * brightness
        Dim b As Integer = c.B * brightness
        If r > 255 Then r = 255
        If g > 255 Then g = 255
        If b > 255 Then b = 255
        Return Color.FromArgb(r, g, b)
    End Function
    Public Shared Function Add(ByVal c As Color, ByVal amount As Integer) As Color
        Dim r As Integer = c.R + amount
        Dim g As Integer = c.G + amount
        Dim b As Integer = c.B + amount
        If r > 255 Then r = 255
        If g > 255 Then g = 255
        If b > 255 Then b = 255
        Return Color.FromArgb(r, g, b)
    End Function

    Sub New()

    End Sub


End Class
