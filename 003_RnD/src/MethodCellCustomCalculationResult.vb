' Empty abstract layer that puts the Boolean, numeric and string calculation results under
' BaseValueType.
Option Explicit On
Option Strict On

Public MustInherit Class MethodCellCustomCalculationResult
    Inherits BaseValueType

End Class
