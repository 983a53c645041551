Imports GraphicsUI

Public Class ColorDialogTests

    ''' <summary>
    ''' Traced through the steps below: each slider, box, swatch and hex change must be read back at
    ''' once through SelectedColor. The sliders follow changes made elsewhere.
    ''' </summary>
    <Fact>
    Public Sub UserPicksColourBySlidersBoxSwatchesAndHexThenAppliesAndConfirms()
        ' recent(0) is half-transparent red and recent(1) is opaque blue. Only recent(1) is picked
        ' later, and the final assert expects the dialog to hand back the same array contents.
        Dim recent As Color() = {Color.FromArgb(128, 255, 0, 0), Color.FromArgb(0, 0, 255)}
        Dim applied As New List(Of Color)
        Using dlg As New frmColorDialog
            ' Reads SelectedColor at the moment the event fires. Apply and then OK each raise the
            ' event, which gives the count of 2 checked after the dialog closes.
            AddHandler dlg.ColorApplied, Sub(s, e) applied.Add(dlg.SelectedColor)
            dlg.RecentColors = recent
            dlg.SelectedColor = Color.FromArgb(255, 64, 75, 86)
            Dim d As UIColorDialog = dlg.cDialog
            Dim result As DialogResult = RunModal(dlg,
                Sub()
                    ' Pressing at the slider's full width drives red to 255, while green, blue and
                    ' alpha keep 75, 86 and 255.
                    UserInput.Mouse(d.sliderR, "OnMouseDown", d.sliderR.Width, 15)
                    Assert.Equal(Color.FromArgb(255, 255, 75, 86).ToArgb, dlg.SelectedColor.ToArgb)
                    UserInput.Mouse(d.sliderA, "OnMouseDown", 0, 15)
                    Assert.Equal(0, dlg.SelectedColor.A)
                    ' A value of 0 makes every channel 0, and the red slider then reads 0. This
                    ' shows the sliders are updated from the colour, not only the other way round.
                    UserInput.Mouse(d.sliderV, "OnMouseDown", 0, 15)
                    Assert.Equal(Color.FromArgb(0, 0, 0, 0).ToArgb, dlg.SelectedColor.ToArgb)
                    Assert.Equal(0, d.sliderR.Value)

                    ' Clicks a third of the way across the bottom row of the box. The hue check
                    ' accepts 115 to 125 rather than one exact value, and the green slider must
                    ' match the new G.
                    UserInput.Mouse(d.cColorBox, "OnMouseClick", d.cColorBox.Width \ 3, d.cColorBox.Height - 1)
                    Assert.InRange(dlg.SelectedColor.GetHue, 115, 125)
                    Assert.Equal(d.sliderG.Value, CInt(dlg.SelectedColor.G))

                    ' Clicks at x = 2 * 18 + 5 = 41, y = 5. The test expects that point on the
                    ' palette to be opaque pure red.
                    UserInput.Mouse(d.pPalette, "OnMouseClick", 2 * 18 + 5, 5)
                    Assert.Equal(Color.FromArgb(255, 0, 0).ToArgb, dlg.SelectedColor.ToArgb)
                    ' 18 + 5 = 23 must fall on the second recent swatch, since the expected colour
                    ' is recent(1).
                    UserInput.Mouse(d.pRecent, "OnMouseClick", 18 + 5, 5)
                    Assert.Equal(recent(1).ToArgb, dlg.SelectedColor.ToArgb)
                    ' The hex box reads RRGGBBAA: blue 0000FF followed by alpha FF.
                    Assert.Equal("0000FFFF", d.txtHTML.Text)

                    ' Text that is not valid hex leaves the colour as it was.
                    d.txtHTML.Text = "12zz"
                    Assert.Equal(recent(1).ToArgb, dlg.SelectedColor.ToArgb)
                    ' Traced: 33, 66 and CC give 51, 102 and 204, and the trailing 80 gives alpha
                    ' 128. The red slider follows with 51.
                    d.txtHTML.Text = "3366CC80"
                    Assert.Equal(Color.FromArgb(128, 51, 102, 204).ToArgb, dlg.SelectedColor.ToArgb)
                    Assert.Equal(51, d.sliderR.Value)

                    ' Apply keeps the dialog open and sets HasApplied. Only OK ends ShowDialog.
                    dlg.cmdApply.PerformClick()
                    Assert.True(dlg.Visible)
                    Assert.True(dlg.HasApplied)
                    dlg.cmdOK.PerformClick()
                End Sub)
            Assert.Equal(DialogResult.OK, result)
            Assert.Equal(2, applied.Count)
            Assert.Equal(Color.FromArgb(128, 51, 102, 204).ToArgb, dlg.SelectedColor.ToArgb)
            Assert.Equal(recent, dlg.RecentColors)
        End Using
    End Sub

    <Fact>
    Public Sub ColourBoxLargerThanItsBitmapTakesItsLastPixel()
        ' Clicking the bottom-right point 799, 599 of an 800x600 box must still yield a colour,
        ' with red at 255.
        Using box As New UIColorBox With {.Size = New Size(800, 600)}
            UserInput.Mouse(box, "OnMouseClick", 799, 599)
            Assert.Equal(255, CInt(box.Color.R))
        End Using
    End Sub

    ''' <summary>
    ''' Cancel must return Cancel, leave HasApplied False and keep the colour set before the dialog
    ''' was shown.
    ''' </summary>
    <Fact>
    Public Sub CancelLeavesTheColourUnapplied()
        Using dlg As New frmColorDialog
            dlg.SelectedColor = Color.FromArgb(10, 20, 30)
            Dim result As DialogResult = RunModal(dlg, Sub() dlg.cmdCancel.PerformClick())
            Assert.Equal(DialogResult.Cancel, result)
            Assert.False(dlg.HasApplied)
            Assert.Equal(Color.FromArgb(10, 20, 30).ToArgb, dlg.SelectedColor.ToArgb)
        End Using
    End Sub

    <Fact>
    Public Sub ColorPickerOpensTheColourDialogAndTakesTheAppliedColour()
        Dim changed As Integer = 0
        Using host As New Form, picker As New UIColorPicker
            picker.Color = Color.White
            picker.ApplyVisible = False
            AddHandler picker.ColorChanged, Sub(s, e) changed += 1
            host.Controls.Add(picker)
            host.Show()
            ' The picker opens the dialog modally, so OnClick below does not return until this
            ' timer closes it. The timer ticks inside the modal loop.
            Dim t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   t.Stop()
                                   ' Single fails if no colour dialog, or more than one, is open
                                   ' at the tick.
                                   Dim dlg As frmColorDialog = Application.OpenForms.OfType(Of frmColorDialog).Single
                                   dlg.SelectedColor = Color.Green
                                   ' With ApplyVisible False the Apply button is expected to be
                                   ' hidden, so OK is pressed.
                                   If Not dlg.cmdApply.Visible Then dlg.cmdOK.PerformClick()
                               End Sub
            t.Start()
            ' OnClick is protected on Control, so it is reached by reflection.
            GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(picker, {EventArgs.Empty})
            Assert.Equal(Color.Green, picker.Color)
            ' Taking the dialog's colour must raise ColorChanged exactly once.
            Assert.Equal(1, changed)
        End Using
    End Sub
End Class
