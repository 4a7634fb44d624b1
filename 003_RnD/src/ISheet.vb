''' <summary>
''' Variable solver interface
''' </summary>
Public Interface ISheet
    Function GetVariable(aVariableName As String) As CellVariable
    Function GetCalculatedCells() As IEnumerable(Of Tuple(Of Calculation.ICellBase, String))
    ''' <summary>
    ''' Receives one cell's computed result together with its string and raw value sets.
    ''' </summary>
    Sub AddResult(aCell As Calculation.ICellBase, aResult As IValueType, aStringValueSet As IValueType, aRawValueSet As IValueType)
    Sub ExpressionFailed(aCell As Calculation.ICellBase)
    ''' <summary>
    ''' Receives the list of failing cells and returns whether recalculation should take place.
    ''' </summary>
    Function ShouldRecalculate(aFailingCells As List(Of Calculation.ICellBase)) As Boolean
    ''' <summary>
    ''' Resolves a named function from cell calculation arguments and returns the result as an
    ''' IValueType.
    ''' </summary>
    Function EvaluateFunction(aFunctionName As String, aArguments As List(Of Calculation.ICellCalculationArgument), aValueSetHandler As Calculation.IValueSetHandler, aCalculatedCell As Calculation.ICellBase) As IValueType
End Interface
