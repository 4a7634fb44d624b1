''' <summary>
''' Boxed value with empty and resolved flags and a ValueTypes kind.
''' </summary>
Public Interface IValueType
    Function GetValue() As Object
    ReadOnly Property IsEmpty() As Boolean
    ReadOnly Property IsResolved() As Boolean
    ReadOnly Property ValueType As ValueTypes
End Interface
