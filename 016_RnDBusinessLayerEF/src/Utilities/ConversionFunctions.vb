' Translates short format codes into values of the Format enumeration, such as "F" to Float and
' "NLC" to NonLocalizableFixedLengthText.
Imports RnD.Common.Formatting

Namespace Utilities
Public Class ConversionFunctions
    Public Shared Function ConvertFormat(aValue As String) As Format
        Select Case aValue
            Case "F"
                Return Format.Float
            Case "I"
                Return Format.Integer
            Case "R"
                Return Format.Round
            Case "r"
                Return Format.Significance
            Case "E"
                Return Format.Exponential
            Case "f"
                Return Format.AsIs
            Case "D"
                Return Format.Date
            Case "C"
                Return Format.FixedLengthText
            Case "NLC"
                Return Format.NonLocalizableFixedLengthText
            Case "L"
                Return Format.Lookup
            Case "V"
                Return Format.Variable
            Case "M"
                Return Format.Mask
            Case "N"
                Return Format.Numeric
            ' Any other code, for example "X", an empty string or Nothing, yields Format.Undefined
            ' instead of raising an error.
            Case Else
                Return Format.Undefined
        End Select
    End Function
End Class
End Namespace
