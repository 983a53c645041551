' Lists a font collection by display name and shows a selector form in place of the drop-down.
' Init must run before any click, because the form is given the same font list. The form reports
' its choice through OnCompleted, which sets SelectedIndex. GetSelectedFont maps the shown text
' back to a font.
Imports System
Imports System.Drawing
Imports System.Windows.Forms.Design
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports GraphicsEngine
Public Class UIFontComboBox
    Inherits UICustomComboBox
    Private m_FontList As GraphicsFontDisplayList
    Private m_Form As frmFontSelector
    Private m_Fonts() As GraphicsFontBase = New GraphicsFontBase() {}

    Public Sub Init(ByVal fontList As GraphicsFontDisplayList)
        m_FontList = fontList
        BeginUpdate()
        Items.Clear()
        m_Fonts = m_FontList.Fonts
        For Each f As GraphicsFontBase In m_Fonts
            Items.Add(f.DisplayName)
        Next
        ' An empty font list makes this assignment throw, since index 0 does not exist.
        SelectedIndex = 0
        EndUpdate()
    End Sub

    Public Function GetSelectedFont() As GraphicsFontBase
        Return GraphicsFontBase.GetFontByDisplayName(Text, m_Fonts)
    End Function

    Private Sub OnCompleted(ByVal state As Object)
        SelectedIndex = CInt(state)
    End Sub

    Protected Overrides Sub OnClick(ByVal e As EventArgs)
        ' The form is reused until disposed; it starts at the font selected now.
        If m_Form Is Nothing OrElse m_Form.IsDisposed Then
            m_Form = New frmFontSelector()
            m_Form.m_FontRenderer = m_FontList
            m_Form.m_Callback = AddressOf OnCompleted
        End If
        m_Form.m_SelectedIndex = SelectedIndex

        ' This is the screen point of the combo's top-left corner, moved down by Height so the
        ' form opens just beneath the box.
        Dim p As Point = PointToScreen(Point.Empty)
        p.Y += Height
        m_Form.StartPosition = FormStartPosition.Manual
        m_Form.Location = p
        m_Form.Show()
    End Sub

End Class
