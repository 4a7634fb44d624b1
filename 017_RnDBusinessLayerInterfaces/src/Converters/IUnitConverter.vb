' Converts a Double between named units, with CanConvert available to check a unit pair
' beforehand.
Namespace Converters
    Public Interface IUnitConverter
        Function Convert(aFromUnit As String, aNumberToConvert As Double, aToUnit As String) As Double
        Function CanConvert(aFromUnit As String, aToUnit As String) As Boolean
    End Interface
End Namespace
