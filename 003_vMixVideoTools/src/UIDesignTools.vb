Namespace UIDesignTools

    ''' <summary>
    ''' Palette choice the designer writes into UIButton.PaletteMode.
    ''' </summary>
    Public Enum DGVPaletteMode
        [Default]
    End Enum

End Namespace
