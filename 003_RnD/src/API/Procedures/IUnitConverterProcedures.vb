Namespace API.Procedures
  ''' <summary>
  ''' Interface for the UnitConverter API Class
  ''' </summary>
  ''' <remarks></remarks>
  Public Interface IUnitConverterProcedures
    ''' <summary>
    ''' Converts a value from one unit to another.
    ''' If one of the units don't exist anymore, a ArgumentException will be thrown.
    ''' </summary>
    ''' <param name="aFromUnit">The current unit.</param>
    ''' <param name="aNumberToConvert">The amount to convert.</param>
    ''' <param name="aToUnit">The target unit.</param>
    ''' <returns>The converted value.</returns>
    Function Convert(ByVal aFromUnit As String, ByVal aNumberToConvert As Double, ByVal aToUnit As String) As Double

    ''' <summary>
    ''' Checks if it is possible to convert from one unit to another.
    ''' </summary>
    ''' <param name="aFromUnit">The first unit.</param>
    ''' <param name="aToUnit">The second unit.</param>
    ''' <returns>A boolean indicating if the conversion can be performed.</returns>
    Function CanConvert(ByVal aFromUnit As String, ByVal aToUnit As String) As Boolean
  End Interface
End Namespace
