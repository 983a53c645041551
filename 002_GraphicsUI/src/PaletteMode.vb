''' <summary>
''' The palette a UIButton is said to follow in the designers. UIButton.PaletteMode keeps it as an
''' Integer and ignores it; the button always draws from its BackColor.
''' </summary>
Public Enum PaletteMode
    [Default]
    Inherit
    Custom
    Control
    WindowsDefault
End Enum
