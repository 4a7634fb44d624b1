''' <summary>
''' Calculation options whose values double at each step, so they can be combined bitwise.
''' </summary>
Public Enum INCalcOptions
    None = 1
    IgnoreCase = 2
    NoCache = 4
    IterateParameters = 8
    RoundAwayFromZero = 16
End Enum
