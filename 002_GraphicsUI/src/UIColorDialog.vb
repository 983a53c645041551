' A color picker that keeps several editors in sync around one current color, m_Color: RGBA
' sliders, HSV sliders, a color box, a hex text box and two palettes. Each editor's change handler
' rebuilds m_Color from that editor and then writes it into the other editors between BeginUpdate
' and EndUpdate. Only the text box handler checks IsUpdating, so programmatic slider writes still
' re-enter the slider handlers. Setting Color or choosing a palette entry refreshes every editor
' through UpdateAll. The constructor builds the fixed palette from thirteen base colors, and the
' RecentColors property fills the recent palette.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D

Public Class UIColorDialog

    Public Event ColorChanged(ByVal sender As Object, ByVal e As EventArgs)
    ''' <summary>
    ''' The single current color; every Update* method reads it and every handler writes it first.
    ''' </summary>
    Private m_Color As Color

    ''' <summary>
    ''' Hidden from the designer's property grid; assigning it rebuilds the recent palette at once,
    ''' and Nothing leaves that palette empty.
    ''' </summary>
    <Browsable(False)> _
    Public Property RecentColors() As Color()
        Get
            Return m_RecentColors
        End Get
        Set(ByVal value As Color())
            m_RecentColors = value
            FillCustomPalette()
        End Set
    End Property

    ''' <summary>
    ''' Nesting counter, so BeginUpdate/EndUpdate pairs may nest; any value above zero means editors
    ''' are being written by code.
    ''' </summary>
    Private m_Updating As Integer = 0

    Private Sub BeginUpdate()
        m_Updating += 1
    End Sub

    Private Sub EndUpdate()
        m_Updating -= 1
    End Sub

    Private Function IsUpdating() As Boolean
        If m_Updating > 0 Then
            Return True
        End If
        Return False
    End Function

    Protected Sub OnColorChanged()
        RaiseEvent ColorChanged(Me, EventArgs.Empty)
    End Sub

    Private m_PrimaryColors() As Color = New Color() {Color.Black, Color.FromArgb(128, 128, 128), _
                            Color.FromArgb(255, 0, 0), _
                             Color.FromArgb(255, 128, 0), _
                             Color.FromArgb(255, 255, 0), _
                             Color.FromArgb(128, 255, 0), _
                             Color.FromArgb(0, 255, 0), _
                             Color.FromArgb(0, 255, 128), _
                             Color.FromArgb(0, 255, 255), _
                             Color.FromArgb(0, 128, 255), _
                             Color.FromArgb(0, 0, 255), _
                             Color.FromArgb(128, 0, 255), _
                             Color.FromArgb(255, 0, 255)}

    Private m_PalettePosition As Point

    ''' <summary>
    ''' Adds colors in array order; once the palette reports six or more rows, a new row is started
    ''' after every further color.
    ''' </summary>
    Private Sub FillCustomPalette()
        pRecent.Clear()
        If m_RecentColors IsNot Nothing Then
            For Each c As Color In m_RecentColors
                AddPalette(c, pRecent)

                If pRecent.RowCount >= 6 Then
                    pRecent.AddNewRow()
                End If
            Next
        End If
    End Sub

    Private Sub AddPalette(ByVal c As Color, ByVal p As UIColorPalette)
        p.AddColor(c)
    End Sub

    ''' <summary>
    ''' Builds five rows of the thirteen base colors: unchanged, scaled to 75% and 50%, then
    ''' lightened by 25% and 50% of full scale.
    ''' </summary>
    Private Sub FillPalette()
        pPalette.Clear()
        For Each c As Color In m_PrimaryColors
            AddPalette(c, pPalette)
        Next
        pPalette.AddNewRow()

        For Each c As Color In m_PrimaryColors
            AddPalette(SetBrightness(c, 0.75F), pPalette)
        Next
        pPalette.AddNewRow()


        For Each c As Color In m_PrimaryColors
            AddPalette(SetBrightness(c, 0.5F), pPalette)
        Next
        pPalette.AddNewRow()


        For Each c As Color In m_PrimaryColors
            AddPalette(AddBrightness(c, 0.25F), pPalette)
        Next
        pPalette.AddNewRow()

        For Each c As Color In m_PrimaryColors
            AddPalette(AddBrightness(c, 0.5F), pPalette)
        Next
    End Sub

    ''' <summary>
    ''' Multiplies each channel and clamps to 0–255, dropping alpha; e.g. (255,128,0) at 0.75 gives
    ''' 191.25, 96, 0, which converts to (191,96,0).
    ''' </summary>
    Private Function SetBrightness(ByVal c As Color, ByVal brightness As Single) As Color
        Dim r As Single
        Dim cols() As Single = New Single() {c.R, c.G, c.B}
        For i As Integer = 0 To cols.Length - 1
            r = cols(i)
            r *= brightness
            If r > 255 Then r = 255
            If r < 0 Then r = 0
            cols(i) = r
        Next
        Return Color.FromArgb(cols(0), cols(1), cols(2))
    End Function

    ''' <summary>
    ''' Adds brightness*255 to each channel and clamps; e.g. 0.5 on (255,0,0) gives
    ''' (255,127.5,127.5), stored as (255,128,128).
    ''' </summary>
    Private Function AddBrightness(ByVal c As Color, ByVal brightness As Single) As Color
        Dim r As Single
        Dim cols() As Single = New Single() {c.R, c.G, c.B}
        For i As Integer = 0 To cols.Length - 1
            r = cols(i)
            r += brightness * 255
            If r > 255 Then r = 255
            If r < 0 Then r = 0
            cols(i) = r
        Next
        Return Color.FromArgb(cols(0), cols(1), cols(2))
    End Function


    Public Sub New()
        InitializeComponent()
        ' Runs after InitializeComponent because every Update* method writes to the child
        ' controls.
        UpdateAll()
        FillPalette()
    End Sub

    Dim m_RecentColors As Color()

    ''' <summary>
    ''' Shared by all four RGBA sliders; alpha is taken from sliderA.
    ''' </summary>
    Private Sub sliderR_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles sliderR.ValueChanged, sliderG.ValueChanged, sliderB.ValueChanged, sliderA.ValueChanged
        m_Color = Color.FromArgb(sliderA.Value, sliderR.Value, sliderG.Value, sliderB.Value)

        BeginUpdate()
        UpdateHSV()
        UpdateBox()
        UpdateColor()
        UpdateHTML()
        EndUpdate()
        OnColorChanged()
    End Sub

    Private Sub UpdateHSV()
        Dim hsv As HSVA = HSVA.FromColor(m_Color)
        sliderH.Value = hsv.H
        ' HSV saturation and value are fractions, so they are scaled to the 0–100 slider range.
        sliderS.Value = hsv.S * 100
        sliderV.Value = hsv.V * 100
    End Sub

    Private Sub UpdateRGBA()
        sliderR.Value = m_Color.R
        sliderG.Value = m_Color.G
        sliderB.Value = m_Color.B
        sliderA.Value = m_Color.A
    End Sub

    Private Sub UpdateBox()
        cColorBox.Color = m_Color
    End Sub

    Private Sub UpdateColor()
        ' Reuses the preview bitmap once one exists; a new one is sized to the control only when
        ' none is set.
        Dim bmp As Bitmap = CType(pctColor.BackgroundImage, Bitmap)
        If bmp Is Nothing Then
            bmp = New Bitmap(pctColor.Size.Width, pctColor.Size.Height)
        End If

        UIColorHelper.CreateColorPreview(m_Color, bmp)
        pctColor.BackgroundImage = bmp
        pctColor.Invalidate()

        pPalette.SelectedColor = m_Color
        pRecent.SelectedColor = m_Color
    End Sub

    Private Sub UpdateHTML()
        Dim html As String = UIColorHelper.ToRGBA(m_Color)
        SetHTMLText(html)
    End Sub

    Private Sub SetHTMLText(ByVal value As String)
        value = FormatHTMLText(value)

        ' Skipping equal text avoids a TextChanged round trip and keeps the caret where it is.
        If Not (txtHTML.Text = value) Then
            Dim selectAtEnd As Boolean = False

            ' Remembers whether the caret was at the end so that typing at the end continues there
            ' after the text is replaced.
            If (txtHTML.SelectionStart = txtHTML.TextLength) Then selectAtEnd = True

            txtHTML.Text = value

            If selectAtEnd Then txtHTML.SelectionStart = txtHTML.TextLength
        End If
    End Sub

    Private Function FormatHTMLText(ByVal value As String) As String
        ' Only one leading '#' is removed; the rest of the text is unchanged.
        If (value.StartsWith("#")) Then value = value.Substring(1)

        Return value
    End Function

    Private Sub sliderH_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles sliderH.ValueChanged, sliderV.ValueChanged, sliderS.ValueChanged
        ' Starting from the current color keeps any fields the HSV sliders don't overwrite.
        Dim hsv As HSVA = HSVA.FromColor(m_Color)
        hsv.H = sliderH.Value
        hsv.V = sliderV.Value / 100.0F
        hsv.S = sliderS.Value / 100.0F

        m_Color = hsv.ToColor()

        BeginUpdate()
        UpdateRGBA()
        UpdateBox()
        UpdateColor()
        UpdateHTML()
        EndUpdate()
        OnColorChanged()
    End Sub

    Private Sub cColorBox_ColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cColorBox.ColorChanged
        m_Color = cColorBox.Color

        BeginUpdate()
        UpdateRGBA()
        UpdateHSV()
        UpdateColor()
        UpdateHTML()
        EndUpdate()
        OnColorChanged()
    End Sub

    Public Property Color() As Color
        Get
            Return m_Color
        End Get
        Set(ByVal value As Color)
            ' Equal values cause no refresh.
            If Not value = m_Color Then
                m_Color = value
                UpdateAll()
            End If
        End Set
    End Property

    Private Sub UpdateAll()
        BeginUpdate()
        UpdateRGBA()
        UpdateHSV()
        UpdateBox()
        UpdateColor()
        UpdateHTML()
        EndUpdate()
    End Sub

    Private Sub pPalette_ColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles pPalette.ColorChanged, pRecent.ColorChanged
        ' The cast holds because both handled controls are UIColorPalette instances.
        Color = CType(sender, UIColorPalette).SelectedColor
    End Sub

    Private Sub txtHTML_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtHTML.TextChanged
        ' Writes made by SetHTMLText during an update are ignored here, so they are not parsed
        ' again.
        If Not IsUpdating() Then
            Try
                ' Text that fails to parse throws, and the empty Catch leaves the color unchanged;
                ' this lets partial input stay while the user types.
                Dim c As Color = UIColorHelper.FromRGBA(txtHTML.Text)

                If Not c = m_Color Then
                    m_Color = c

                    BeginUpdate()
                    UpdateRGBA()
                    UpdateHSV()
                    UpdateBox()
                    UpdateColor()
                    ' Rewrites the box with its own text, which removes a leading '#'.
                    SetHTMLText(txtHTML.Text)
                    EndUpdate()
                End If
            Catch ex As Exception

            End Try
        End If
    End Sub
End Class
