' Holds one named colour scheme as public fields: a small-accent colour, light and dark accent
' colours, light and dark backgrounds, and a flat flag kept privately.
Imports System.Drawing

Public Class Theme

    Public Name As String
    Public LightSmall As Color
    Public Light As Color
    Public Dark As Color
    Public LightBackground As Color
    Public DarkBackground As Color
    Dim m_Flat As Boolean = False

    Public Sub New(ByVal n As String, ByVal ls As Color, ByVal l As Color, ByVal d As Color, ByVal lb As Color, ByVal db As Color, ByVal flat As Boolean)
        Name = n
        LightSmall = ls
        Light = l
        Dark = d
        LightBackground = lb
        DarkBackground = db
        m_Flat = flat
    End Sub

End Class
