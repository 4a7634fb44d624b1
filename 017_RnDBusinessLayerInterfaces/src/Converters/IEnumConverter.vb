' Converts text to a target type given either as the generic parameter T or as a runtime Type,
' with the latter returning Object.
Namespace Converters
    Public Interface IEnumConverter
        Function ConvertStringTo(Of T)(aTextualValue As String) As T
        Function ConvertStringTo(aConvertToType As Type, aTextualValue As String) As Object
    End Interface
End Namespace
