' Saves a value given as an optional double and a string; format and unit default to empty strings
' and aSkipFormatting defaults to False.
Namespace Model
    Namespace BaseTypes
        Public Interface ISupportsValueSaving
            Sub SaveValue(ByVal aFloatValue As Double?, ByVal aStringValue As String, Optional ByVal aFormat As String = "", Optional ByVal aUnit As String = "", Optional ByVal aSkipFormatting As Boolean = False)
        End Interface
    End Namespace
End Namespace
