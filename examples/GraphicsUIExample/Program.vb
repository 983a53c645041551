Imports GraphicsEngine
Imports GraphicsUI

''' <summary>
''' Opens the colour dialog, then the font dialog, and prints what each gives back.
''' </summary>
Module Program
    <STAThread>
    Sub Main()
        Application.EnableVisualStyles()

        ' Recent colours in the "#RRGGBBAA;..." text form that RecentColorsFromString parses.
        Dim recent As String = "#FF000080;#00FF00FF"
        Using dlg As New frmColorDialog
            ' Printed on each Apply or OK, so it can appear several times before ShowDialog
            ' returns.
            AddHandler dlg.ColorApplied, Sub(s, e) Console.WriteLine("ColorApplied: " & UIColorHelper.ToRGBA(dlg.SelectedColor))
            dlg.RecentColors = UIColorHelper.RecentColorsFromString(recent)
            dlg.SelectedColor = Color.FromArgb(255, 64, 75, 86)
            Dim result As DialogResult = dlg.ShowDialog()
            Console.WriteLine("Colour dialog: " & result.ToString & ", colour " & UIColorHelper.ToRGBA(dlg.SelectedColor) & ", applied " & dlg.HasApplied)
            ' Only an applied colour is stored. It goes first, an equal code later in the list is
            ' dropped, at most 30 are kept, and the text is written back into recent by reference.
            ' If the dialog's list is still the two parsed colours, applying the start colour
            ' gives "#404B56FF;#FF000080;#00FF00FF".
            If dlg.HasApplied Then UIColorHelper.RecentColorsToString(dlg.SelectedColor, dlg.RecentColors, recent)
            Console.WriteLine("Recent colours: " & recent)
        End Using

        Dim font As New GraphicsFontBase(GraphicsFontBase.GetInstalledFonts()(0).Name, GraphicsFontStretch.Normal)
        Using dlg As New frmFontDialog
            dlg.EditFont = font
            Dim result As DialogResult = dlg.ShowDialog()
            ' Printed whatever the dialog result, from the same object that was given as EditFont.
            Console.WriteLine("Font dialog: " & result.ToString & ", " & font.Name & " " & font.Size & ", " & font.Style.ToString & ", " & font.Weight.ToString &
                              ", underline " & font.Decorations(GraphicsTextDecorationLocation.Underline) &
                              ", strikethrough " & font.Decorations(GraphicsTextDecorationLocation.Strikethrough) & ", line spacing " & font.LineSpacing)
        End Using
    End Sub
End Module
