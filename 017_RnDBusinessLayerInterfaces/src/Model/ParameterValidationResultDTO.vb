Imports RnD.Common.Enums
Imports RnD.Common.Model

Namespace Model
Public Class ParameterValidationResultDTO
    Inherits MessageInformation

    ''' <summary>
    ''' One ValidationType per string key.
    ''' </summary>
    Public Property ValidationSpecs As Dictionary(Of String, ValidationType)

    ''' <summary>
    ''' If an alarm, then client validation on ranges should be overruled.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property OverruleClientValidation As Boolean

    Public Property AlarmOrder As String

    Public Property StringValue As String

    Public Property NumericValue As Double?

    ''' <summary>
    ''' Starts as False, so a result reports no change until it is set.
    ''' </summary>
    Public Property HasChanged As Boolean = False

End Class
End Namespace
