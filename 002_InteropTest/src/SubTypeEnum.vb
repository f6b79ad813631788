''' <summary>
''' Spot file types, as the index files.ImportFile takes: 0 the Unicode .sptx, 1 the single-byte .spt.
''' </summary>
Public Enum SubTypeEnum
    Stx = 0
    SpotText = 1
End Enum
