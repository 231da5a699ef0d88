''' <summary>
''' Graph kinds: line, bar or pie, each as Flash or JPEG.
''' </summary>
Public Enum GraphType
    FlashLine
    FlashBar
    FlashPie
    JpgLine
    JpgBar
    JpgPie
End Enum
