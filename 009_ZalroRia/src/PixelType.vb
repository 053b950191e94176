''' <summary>
''' The edge GetNonWhitePixel scans an image from, in the numbering AddSymbol's copy of the scan
''' uses: 1 top, 2 left, 3 bottom, 4 right.
''' </summary>
Public Enum PixelType
    FromTop_Y_Change = 1
    FromLeft_X_Change = 2
    FromBottom_Y_Change = 3
    FromRight_X_Change = 4
End Enum
