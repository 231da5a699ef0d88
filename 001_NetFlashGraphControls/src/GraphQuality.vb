''' <summary>
''' Quality levels, ordered from Best (0) down to Lowest (6).
''' </summary>
Public Enum GraphQuality
    Best
    High
    MediumHigh
    Medium
    MediumLow
    Low
    Lowest
End Enum
