Imports GraphicsUI

Public Class ThemeAndButtonTests

    <Fact>
    Public Sub ButtonIsFlatWhiteWithColoursFromBackColorAndExtraTextOnASecondLine()
        Using b As New UIButton With {.Size = New Size(120, 40), .Text = "", .ExtraText = "Second"}
            b.BackColor = Color.FromArgb(26, 60, 117)
            b.ForeColor = Color.Black
            ' Standard is refused: the button stays Flat, and its ForeColor is forced to white
            ' despite Black above.
            b.FlatStyle = FlatStyle.Standard
            Assert.Equal(FlatStyle.Flat, b.FlatStyle)
            Assert.Equal(Color.White.ToArgb, b.ForeColor.ToArgb)
            ' The hover and pressed colours follow BackColor. The back colour 26, 60, 117 times
            ' 1.5 gives 39, 90, 175.5, which matches the expected 39, 90, 176.
            Assert.Equal(Color.FromArgb(39, 90, 176).ToArgb, b.FlatAppearance.MouseOverBackColor.ToArgb)
            Assert.Equal(Color.FromArgb(39, 90, 176).ToArgb, b.FlatAppearance.MouseDownBackColor.ToArgb)
            Using bmp As New Bitmap(120, 40)
                b.DrawToBitmap(bmp, New Rectangle(0, 0, 120, 40))
                ' The pixel at the left edge, at mid-height, is painted in that same derived
                ' colour.
                Assert.Equal(Color.FromArgb(39, 90, 176).ToArgb, bmp.GetPixel(0, 20).ToArgb)
                ' Empty Text leaves the upper rows without bright pixels, while ExtraText puts
                ' more than 10 bright pixels in the lower rows.
                Assert.Equal(0, BrightPixels(bmp, 2, 18))
                Assert.True(BrightPixels(bmp, 20, 38) > 10)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Counts pixels brighter than 0.8 in rows y0 to y1 inclusive, skipping two columns at each
    ''' side.
    ''' </summary>
    Private Function BrightPixels(ByVal bmp As Bitmap, ByVal y0 As Integer, ByVal y1 As Integer) As Integer
        Dim n As Integer = 0
        For y As Integer = y0 To y1
            For x As Integer = 2 To bmp.Width - 3
                If bmp.GetPixel(x, y).GetBrightness > 0.8 Then n += 1
            Next
        Next
        Return n
    End Function

    <Fact>
    Public Sub SetupFormRemapsKnownThemeColoursAndFillThemeSelectsOne()
        Using frm As New Form With {.BackColor = Color.FromArgb(40, 81, 155)}
            Dim bottom As New Panel With {.BackColor = Color.FromArgb(26, 60, 117)}
            Dim ok As New UIButton With {.BackColor = Color.FromArgb(26, 60, 117)}
            Dim white As New Panel With {.BackColor = Color.White}
            Dim plain As New Button With {.BackColor = Color.Red}
            Dim other As New TextBox With {.BackColor = Color.Red}
            Dim strip As New ToolStrip
            bottom.Controls.Add(ok)
            white.Controls.Add(plain)
            frm.Controls.AddRange(New Control() {bottom, white, other, strip})
            ' Only the known theme colours change. The form's blue and the panel's blue become
            ' dark greys, and a UIButton with the panel's colour becomes 64, 75, 86 instead. The
            ' red Button and TextBox keep their red, and the ToolStrip turns black.
            ThemeManager.SetupForm(frm)
            Assert.Equal(Color.FromArgb(30, 35, 40).ToArgb, frm.BackColor.ToArgb)
            Assert.Equal(Color.FromArgb(10, 15, 20).ToArgb, bottom.BackColor.ToArgb)
            Assert.Equal(Color.FromArgb(64, 75, 86).ToArgb, ok.BackColor.ToArgb)
            Assert.Equal(Color.Red.ToArgb, plain.BackColor.ToArgb)
            Assert.Equal(Color.Red.ToArgb, other.BackColor.ToArgb)
            Assert.Equal(Color.Black.ToArgb, strip.BackColor.ToArgb)
        End Using
        Using cbo As New ComboBox
            ' Fills the three theme names in this order and selects the one named.
            ThemeManager.FillTheme(cbo, "Charcoal7")
            Assert.Equal({"蓝色", "Charcoal7", "Charcoal8"}, cbo.Items.Cast(Of String).ToArray)
            Assert.Equal("Charcoal7", cbo.SelectedItem)
            ' An unknown name selects Charcoal8, the last entry.
            ThemeManager.FillTheme(cbo, "none")
            Assert.Equal("Charcoal8", cbo.SelectedItem)
        End Using
    End Sub
End Class
