Imports RnD.Calculation
Namespace CustomFunctionTypes
  ''' <summary>
  ''' Besides the arguments, the implementation also receives the method and the calculated cell it
  ''' is working on.
  ''' </summary>
  Public Interface ICustomFunctionCalculationWithContext
    Inherits ICustomFunctionCalculationBase

    ''' <summary>
    ''' Params: Value, UnitShortDescription, Context (Nothing when above as first item in cell contributors) / Return: Value, UnitShortDescription
    ''' </summary>
    ''' <param name="aArguments"></param>
    ''' <param name="aMethod"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function Execute(ByVal aArguments As List(Of ICalculationArgument), ByVal aMethod As Model.IMethod, ByVal aCalculatedCell As Model.IMethodCell) As CustomCalculationResult

  End Interface
End Namespace
