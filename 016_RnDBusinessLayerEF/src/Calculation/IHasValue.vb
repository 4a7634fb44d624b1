' Three one-method getters: a nullable numeric value, a string value and a nullable raw decimal
' value.
Namespace Calculation
Public Interface IHasNumericValue
    Function GetNumericValue() As Decimal?
End Interface

Public Interface IHasStringValue
    Function GetStringValue() As String
End Interface

Public Interface IHasRawValue
    Function GetRawValue() As Decimal?
End Interface

End Namespace
