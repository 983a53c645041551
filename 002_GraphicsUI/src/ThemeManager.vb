' Keeps a shared, fixed list of themes and applies the default one to forms. The shared
' constructor builds three themes and makes the last one the default, which the Theme property
' returns. SetupForm recolours a form by recognising colours that belong to any known theme and
' replacing them with the default theme's colour for the same role. FillTheme lists the theme
' names in a combo box.
Imports System.Drawing

Public Class ThemeManager

    Shared m_Themes As New List(Of Theme)
    Shared Sub New()
        Dim t As Theme = New Theme("蓝色", Color.SteelBlue, Color.DodgerBlue, Color.FromArgb(26, 60, 117), Color.FromArgb(40, 81, 155), Color.FromArgb(26, 60, 117), False)
        m_Themes.Add(t)
        t = New Theme("Charcoal7", Color.FromArgb(30, 35, 40), Color.FromArgb(30, 35, 40), Color.FromArgb(10, 15, 20), Color.FromArgb(30, 35, 40), Color.FromArgb(10, 15, 20), False)
        m_Themes.Add(t)

        t = New Theme("Charcoal8", Color.FromArgb(30, 35, 40), Color.FromArgb(64, 75, 86), Color.FromArgb(41, 48, 56), Color.FromArgb(30, 35, 40), Color.FromArgb(10, 15, 20), True)

        m_Themes.Add(t)
        m_DefaultTheme = t
    End Sub

    Shared m_DefaultTheme As Theme
    ''' <summary>
    ''' Collects only controls whose exact runtime type is in the list, so subclasses other than
    ''' UIButton are skipped, but the recursion still descends into every child.
    ''' </summary>
    Private Shared Sub _GetAllThemeControls(ByVal l As List(Of Control), ByVal parent As Control)
        For Each c As Control In parent.Controls
            If c IsNot Nothing Then
                If c.GetType.Equals(GetType(UIButton)) _
                    Or c.GetType.Equals(GetType(Panel)) _
                    Or c.GetType.Equals(GetType(TableLayoutPanel)) _
                    Or c.GetType.Equals(GetType(SplitContainer)) _
                    Or c.GetType.Equals(GetType(Button)) _
                    Or c.GetType.Equals(GetType(TextBox)) _
                    Or c.GetType.Equals(GetType(ToolStrip)) Then
                    l.Add(c)
                End If
                _GetAllThemeControls(l, c)
            End If
        Next
    End Sub
    Sub New()
    End Sub
    Public Shared Sub SetupForm(ByVal frm As Form)
        For Each t As Theme In m_Themes
            ' The form is recoloured only when its background equals some theme's light
            ' background.
            If frm.BackColor = t.LightBackground Then
                frm.BackColor = Theme.LightBackground
                Exit For
            End If
        Next
        Dim l As New List(Of Control)
        _GetAllThemeControls(l, frm)
        For Each c As Control In l
            If TypeOf c Is Panel Or TypeOf c Is TableLayoutPanel Or TypeOf c Is SplitContainer Or TypeOf c Is TextBox Then
                For Each t As Theme In m_Themes
                    ' For each theme in list order, light is checked before dark. For example, a
                    ' Panel at (40, 81, 155) matches the first theme's light background and
                    ' becomes (30, 35, 40).
                    If c.BackColor = t.LightBackground Then
                        c.BackColor = Theme.LightBackground
                        Exit For
                    ElseIf c.BackColor = t.DarkBackground Then
                        c.BackColor = Theme.DarkBackground
                        Exit For
                    End If
                Next
            ElseIf TypeOf c Is Button Then
                ' Buttons on white or system-default parents keep their colours. Others take the
                ' accent colour, which for a UIButton also resets its border and hover colours.
                If c.Parent Is Nothing OrElse (c.Parent.BackColor <> Color.White And c.Parent.BackColor <> SystemColors.Window And c.Parent.BackColor <> SystemColors.Control And c.Parent.BackColor <> Color.Transparent) Then
                    c.BackColor = Theme.Light
                    c.ForeColor = Color.White
                End If
            ElseIf TypeOf c Is ToolStrip Then
                DirectCast(c, ToolStrip).BackColor = Color.Black
            End If
        Next
    End Sub

    Shared ReadOnly Property Theme As Theme
        Get
            Return m_DefaultTheme
        End Get
    End Property

    Shared Sub FillTheme(ByVal cbo As ComboBox, ByVal selected As String)
        cbo.Items.Clear()
        For Each t In m_Themes
            cbo.Items.Add(t.Name)
            If selected = t.Name Then cbo.SelectedItem = t.Name
        Next
        ' An unknown or empty selection falls back to the default theme's name.
        If cbo.SelectedIndex < 0 Then cbo.SelectedItem = m_DefaultTheme.Name
    End Sub

End Class
