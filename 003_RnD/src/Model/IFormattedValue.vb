Namespace Model
    ''' <summary>
    ''' This interface is implemented by data moels that need to handle values which can be either Fixed or Formatted.
    ''' </summary>
    Public Interface IFormattedValue

        ReadOnly Property StringValue() As String
        ''' <summary>
        ''' Both numeric forms are nullable. Check IsValid and HasValue before using them.
        ''' </summary>
        ReadOnly Property DecimalValue() As Nullable(Of Decimal)
        ReadOnly Property RawValue() As Nullable(Of Decimal)

        ReadOnly Property IsValid() As Boolean

    End Interface


End Namespace
