' Kinds of calculation error; Undefined is explicitly zero, the default.
Namespace Exceptions
Public Enum CalculationErrorType
    Undefined = 0
    BaseQuantityCalculationError
    ConversionQuantityCalculationError
    CalculationError
End Enum
End Namespace
