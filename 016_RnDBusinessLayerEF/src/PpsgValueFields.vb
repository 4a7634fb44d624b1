''' <summary>
''' Names the PPSG value fields; Undefined is zero, the default.
''' </summary>
Public Enum PpsgValueFields
    Undefined
    LowLimit
    HighLimit
    LowSpec
    HighSpec
    Target
    LowDeviation
    HighDeviation
    ValueS
End Enum
