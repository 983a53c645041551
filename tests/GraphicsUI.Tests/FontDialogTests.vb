Imports GraphicsEngine
Imports GraphicsUI

Public Class FontDialogTests

    <Fact>
    Public Sub UserChoosesFontSettingsAndOkWritesThemOntoTheFont()
        Dim font As New GraphicsFontBase()
        Dim family As String = Nothing
        Using dlg As New frmFontDialog
            dlg.EditFont = font
            Dim result As DialogResult = RunModal(dlg,
                Sub()
                    ' Selecting a row in the font list copies its text into the font box.
                    dlg.lstFonts.Items(1).Selected = True
                    family = dlg.lstFonts.Items(1).Text
                    Assert.Equal(family, dlg.txtFont.Text)
                    dlg.lstSize.SelectedItem = "24"
                    dlg.lstStyle.SelectedItem = "Italic"
                    dlg.lstFontWeight.SelectedItem = "Bold"
                    dlg.chkUnderline.Checked = True
                    dlg.chkStrikethrough.Checked = True
                    dlg.lstLineSpacing.SelectedItem = "1.5"
                    ' Apply writes onto EditFont at once: the size is already 24 while the dialog
                    ' is still visible.
                    dlg.cmdApply.PerformClick()
                    Assert.Equal(24.0F, font.Size)
                    Assert.True(dlg.Visible)
                    ' This is unticked after Apply, so the final assert shows that OK writes the
                    ' state at that moment, replacing what Apply wrote.
                    dlg.chkStrikethrough.Checked = False
                    dlg.cmdOK.PerformClick()
                End Sub)
            Assert.Equal(DialogResult.OK, result)
        End Using
        ' Checked after the dialog is disposed: the chosen values stay on the GraphicsFontBase
        ' that was passed in.
        Assert.Equal(family, font.Name)
        Assert.Equal(GraphicsFontStyle.Italic, font.Style)
        Assert.Equal(GraphicsFontWeight.Bold, font.Weight)
        Assert.True(font.Decorations(GraphicsTextDecorationLocation.Underline))
        Assert.False(font.Decorations(GraphicsTextDecorationLocation.Strikethrough))
        Assert.Equal(1.5F, font.LineSpacing)
    End Sub

    <Fact>
    Public Sub CancelLeavesTheFontAndLineSpacingOneIsStoredAsZero()
        ' Starts from the first installed font with line spacing 1.2. The size of 12 asserted
        ' below is what this constructor leaves.
        Dim font As New GraphicsFontBase(GraphicsFontBase.GetInstalledFonts()(0).Name, GraphicsFontStretch.Normal) With {.LineSpacing = 1.2F}
        Using dlg As New frmFontDialog
            dlg.EditFont = font
            Dim result As DialogResult = RunModal(dlg,
                Sub()
                    dlg.lstSize.SelectedItem = "72"
                    dlg.lstFontWeight.SelectedItem = "Light"
                    ' Size 72 and Light are chosen, but Cancel must not write them.
                    dlg.cmdCancel.PerformClick()
                End Sub)
            Assert.Equal(DialogResult.Cancel, result)
        End Using
        Assert.Equal(12.0F, font.Size)
        Assert.Equal(GraphicsFontWeight.Normal, font.Weight)
        ' A second dialog on the same font: choosing line spacing 1 and pressing OK stores 0, not
        ' 1.
        Using dlg As New frmFontDialog
            dlg.EditFont = font
            RunModal(dlg, Sub()
                              dlg.lstLineSpacing.SelectedItem = "1"
                              dlg.cmdOK.PerformClick()
                          End Sub)
        End Using
        Assert.Equal(0.0F, font.LineSpacing)
    End Sub
End Class
