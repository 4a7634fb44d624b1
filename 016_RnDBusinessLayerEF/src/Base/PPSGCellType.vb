' Distinguishes two kinds of PPSG cell; Request is the default zero value.
Namespace Base
Public Enum PPSGCellType
    Request
    Specification
End Enum
End Namespace
