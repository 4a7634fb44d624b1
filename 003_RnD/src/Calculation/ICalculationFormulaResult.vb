Imports RnD.Model
Imports RnD.Common

Namespace Calculation
  ''' <summary>
  ''' Formula result definition, represents a component in the result packet manager (RPM).
  ''' </summary>
  Public Interface ICalculationFormulaResult
    ''' <summary>
    ''' contains the name (also the short description) of the parameter which holds the result.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>name (also shortDescription)</remarks>
    Property ParameterName() As String
    ''' <summary>
    ''' contains the value of the parameter.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>contains the value as decimal</remarks>
    Property ParameterValue As Nullable(Of Decimal)

    ''' <summary>
    ''' contains information of the result if it has been processed (T/F).
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>contains information of the result if it has been processed (T/F)</remarks>
    ReadOnly Property IsEvaluated As Boolean

    ''' <summary>
    ''' contains result value as string.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>contains result value as string</remarks>
    Property ParameterStringValue As String

    ''' <summary>
    ''' contains the raw result value.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>contains the unit value </remarks>
    Property ParameterRawValue As Nullable(Of Decimal)

  End Interface

End Namespace
