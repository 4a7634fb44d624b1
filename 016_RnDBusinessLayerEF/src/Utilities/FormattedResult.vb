' Holds a formatted value as text and, optionally, as a decimal. Only code inside the same
' assembly can create instances or set the values.
Namespace Utilities
Public Class FormattedResult

  Private mStringValue As String
  Private mDecimalValue As Decimal?

  Friend Sub New()
  End Sub

  Public Property StringValue As String
    Get
      Return mStringValue
    End Get
    Friend Set(ByVal value As String)
      mStringValue = value
    End Set
  End Property

  Public Property DecimalValue As Decimal?
    Get
      Return mDecimalValue
    End Get
    Friend Set(ByVal value As Decimal?)
      mDecimalValue = value
    End Set
  End Property

End Class
End Namespace
