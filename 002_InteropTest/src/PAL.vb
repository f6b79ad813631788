Module PAL

    ''' <summary>
    ''' Horizontal alignment codes, as Utils.HAlignToString shows them.
    ''' </summary>
    Public Enum eAlign
        CenterCenter = 1
        Left = 2
        Right = 3
    End Enum

End Module
