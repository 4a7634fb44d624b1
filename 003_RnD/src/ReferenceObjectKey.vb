' Lists the reference object kinds from Method to Constituent, numbered from zero.
Option Explicit On
Option Strict On

Public Enum ReferenceObjectKey

    Method
    Performance_Method
    Substance
    Specification
    Worksheet
    Batch
    Plate
    Constituent

End Enum
