' Declares value formatting into FormattedValueDTO for results and info fields, lookup value lists
' by name or in full, and decimal conversion.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Model

Namespace Common
    Public Interface IValueFormatter
        Function FormatResult(aValue As Decimal?, aTextValue As String, aFormat As String) As FormattedValueDTO
        Function FormatInfoFieldResult(aId As Decimal, aTextValue As String, aValue As Decimal?) As FormattedValueDTO

        Function GetLookUpValues(aLookUp As String) As ValueList(Of LookUpDTO)
        Function GetLookUpValues() As ValueList(Of LookUpDTO)
        ''' <summary>
        ''' Returns a Boolean and writes the converted value back through the ByRef nullable
        ''' argument.
        ''' </summary>
        Function ConvertToDecimal(aStringValue As String, ByRef aDecimalValue As Decimal?) As Boolean
    End Interface
End Namespace
