' Passes formatting requests on to the session's ValueFormatter and wraps its result in a
' FormattedValue.
Imports RnD.API.Procedures
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.Common
Imports RnD.Model

Class ValueFormatterProcedures
  Inherits Procedure
  Implements IValueFormatterProcedures

  Public Sub New(ByVal aBusinessFactorySession As BusinessObjectFactory)
    MyBase.New(aBusinessFactorySession)
  End Sub


  Public Function FormatResult(aValue As Decimal?, aTextValue As String, aFormat As String) As IFormattedValue Implements IValueFormatterProcedures.FormatResult
    ' The numeric value, its text form and the format string are passed through unchanged.
    Return New FormattedValue(BusinessObjectFactory.ValueFormatter.FormatResult(aValue, aTextValue, aFormat))
  End Function

End Class
