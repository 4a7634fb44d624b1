' Holds a string value and a nullable raw value, with function-found and evaluated flags and a
' read-only dummy flag.
Namespace Calculation
  Public Interface IValueSetHandler
    Property StringValue As String
    Property RawValue As Nullable(Of Double)
    Property FunctionFound As Boolean
    Property IsEvaluated As Boolean
    ReadOnly Property IsDummy As Boolean

  End Interface
End Namespace
