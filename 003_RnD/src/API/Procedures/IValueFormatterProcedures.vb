' Formats a result from a nullable decimal, a text value and a format string.
Imports RnD.Model

Namespace API.Procedures
  Public Interface IValueFormatterProcedures
    Function FormatResult(ByVal aValue As Nullable(Of Decimal),
                          ByVal aTextValue As String,
                          ByVal aFormat As String) As IFormattedValue
  End Interface

End Namespace
