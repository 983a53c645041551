' A WinForms dialog that edits a caller-supplied font object in place. On load it fills the font,
' size, line-spacing, style and weight lists and copies the font's current values into text boxes;
' picking a list entry only rewrites the matching text box. Apply reads the text boxes and
' selections back into the same object, so OK and Apply both change the caller's font, and Cancel
' does not undo earlier Apply clicks. EditFont must be set before the form loads, because loading
' reads it.
Imports GraphicsEngine
Public Class frmFontDialog
    Private m_Font As GraphicsEngine.IGraphicsFont
    Public Property EditFont As GraphicsEngine.IGraphicsFont
        Get
            Return m_Font
        End Get
        Set(ByVal value As GraphicsEngine.IGraphicsFont)
            m_Font = value
        End Set
    End Property
    ''' <summary>
    ''' Filled by FillFonts on load; Apply looks display names up in this list, so it depends on
    ''' FillFonts having run.
    ''' </summary>
    Private m_Fonts() As GraphicsFontBase

    Private Sub frmFontDialog_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        Call ThemeManager.SetupForm(Me)

        Call FillFonts()
        Call FillSizes()
        Call FillLineSpacing()
        Call FillStyle(m_Font.Style)
        Call FillWeight(m_Font.Weight)


        txtFont.Text = GraphicsEngine.GraphicsFontBase.GetDisplayName(m_Font.Name, m_Font.Stretch)
        txtSize.Text = m_Font.Size.ToString()

        ' A stored spacing of 0 is shown as 1, and Apply turns an entered 1 back into 0, so the
        ' two forms match up on each round trip.
        Dim d As Single = m_Font.LineSpacing
        If d = 0 Then d = 1
        txtLineSpacing.Text = Math.Round(d, 2)

        chkUnderline.Checked = m_Font.Decorations(GraphicsTextDecorationLocation.Underline)
        chkStrikethrough.Checked = m_Font.Decorations(GraphicsTextDecorationLocation.Strikethrough)
    End Sub

    Public Sub Apply()
        ' The typed text is matched against the loaded list, and the name and stretch are taken
        ' from the matched entry, not from the text itself.
        Dim FontInfo As GraphicsFontBase = GraphicsFontBase.GetFontByDisplayName(txtFont.Text, m_Fonts)
        m_Font.Name = FontInfo.FamilyName
        m_Font.Stretch = FontInfo.Stretch
        Dim dSize As Single = 0
        ' Text that does not parse leaves the previous size unchanged.
        If Single.TryParse(txtSize.Text, dSize) Then
            m_Font.Size = dSize
        End If

        m_Font.Decorations(GraphicsTextDecorationLocation.Underline) = chkUnderline.Checked
        m_Font.Decorations(GraphicsTextDecorationLocation.Strikethrough) = chkStrikethrough.Checked

        ' Style is found by comparing the selected text with each enum name; with no selection or
        ' no match the style stays as it was.
        Dim sStyle As String = CType(lstStyle.SelectedItem, String)
        For Each mFontStyle As GraphicsEngine.GraphicsFontStyle In [Enum].GetValues(GetType(GraphicsEngine.GraphicsFontStyle))
            If sStyle = mFontStyle.ToString Then
                m_Font.Style = mFontStyle
            End If
        Next

        Dim sWeight As String = CType(lstFontWeight.SelectedItem, String)
        For Each mFontWeight As GraphicsEngine.GraphicsFontWeight In [Enum].GetValues(GetType(GraphicsEngine.GraphicsFontWeight))
            If sWeight = mFontWeight.ToString Then
                m_Font.Weight = mFontWeight
            End If
        Next

        ' dSize is reused here. For example, "1.5" stores 1.5, "1" stores 0, and text that does
        ' not parse leaves the spacing unchanged.
        If Single.TryParse(txtLineSpacing.Text, dSize) Then
            If dSize = 1 Then dSize = 0
            m_Font.LineSpacing = dSize
        End If

    End Sub

    Private Sub FillFonts()
        lstFonts.BeginUpdate()
        lstFonts.Items.Clear()

        m_Fonts = m_Font.GetDisplayFonts
        For Each mFontInfo As GraphicsFontBase In m_Fonts
            Dim itmAdd As ListViewItem = lstFonts.Items.Add(mFontInfo.DisplayName)

            ' Building a preview Font can throw for some families; the item then keeps the list's
            ' default font.
            Try
                itmAdd.Font = New Font(mFontInfo.FamilyName, 14)
            Catch ex As Exception

            End Try

        Next

        lstFonts.EndUpdate()
    End Sub

    ''' <summary>
    ''' Sizes are listed as 8 to 12 in steps of 1, then 14 to 28 in steps of 2, then fixed larger
    ''' sizes.
    ''' </summary>
    Private Sub FillSizes()
        lstSize.Items.Clear()
        For mSize As Integer = 8 To 12
            lstSize.Items.Add(mSize.ToString)
        Next
        For mSize As Integer = 14 To 28 Step 2
            lstSize.Items.Add(mSize.ToString)
        Next
        lstSize.Items.Add("36")
        lstSize.Items.Add("48")
        lstSize.Items.Add("72")
        lstSize.Items.Add("84")
        lstSize.Items.Add("96")
        lstSize.Items.Add("108")
        lstSize.Items.Add("144")
    End Sub

    Private Sub FillLineSpacing()
        lstLineSpacing.Items.Clear()
        For mSize As Integer = 1 To 20
            ' The / operator divides as floating point, so 1..20 become 0.1..2.0; for example, 15
            ' gives "1.5".
            Dim dSize As Single = mSize / 10
            lstLineSpacing.Items.Add(Math.Round(dSize, 1).ToString)
        Next
    End Sub

    Private Sub FillStyle(ByVal selected As GraphicsFontStyle)
        lstStyle.Items.Clear()
        For Each mFontStyle As GraphicsEngine.GraphicsFontStyle In [Enum].GetValues(GetType(GraphicsEngine.GraphicsFontStyle))
            lstStyle.Items.Add(mFontStyle.ToString)
            ' Items are added in enum order, so the entry just added is at Count - 1 and is
            ' selected when it matches the current style.
            If mFontStyle = selected Then
                lstStyle.SelectedIndex = lstStyle.Items.Count - 1
            End If
        Next
    End Sub

    Private Sub FillWeight(ByVal selected As GraphicsFontWeight)
        lstFontWeight.Items.Clear()
        For Each mFontWeight As GraphicsEngine.GraphicsFontWeight In [Enum].GetValues(GetType(GraphicsEngine.GraphicsFontWeight))
            lstFontWeight.Items.Add(mFontWeight.ToString)
            If mFontWeight = selected Then
                lstFontWeight.SelectedIndex = lstFontWeight.Items.Count - 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Apply runs before the dialog closes, so OK commits the edits to the caller's font.
    ''' </summary>
    Private Sub cmdOK_Click(sender As System.Object, e As System.EventArgs) Handles cmdOK.Click
        Apply()

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(sender As System.Object, e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Commits the edits while the dialog stays open.
    ''' </summary>
    Private Sub cmdApply_Click(sender As System.Object, e As System.EventArgs) Handles cmdApply.Click
        Apply()

    End Sub

    Private Sub lstSize_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles lstSize.SelectedIndexChanged
        Dim sSize As String = lstSize.SelectedItem
        ' SelectedItem is Nothing when the selection is cleared, so the text box is left alone.
        If sSize Is Nothing Then Exit Sub

        txtSize.Text = sSize
    End Sub

    Private Sub lstFonts_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles lstFonts.SelectedIndexChanged
        If lstFonts.SelectedItems.Count > 0 Then
            Dim itmActive As ListViewItem = lstFonts.SelectedItems.Item(0)
            txtFont.Text = itmActive.Text
        End If
    End Sub

    Private Sub lstLineSpacing_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles lstLineSpacing.SelectedIndexChanged
        Dim sSize As String = lstLineSpacing.SelectedItem
        If sSize Is Nothing Then Exit Sub

        txtLineSpacing.Text = sSize
    End Sub
End Class
