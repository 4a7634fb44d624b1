' Custom chart assignment: given a chart type short description, its context key values and an
' item assignable to a chart, it returns ChartAssignmentResults.
Namespace CustomFunctionTypes
  Public Interface ICustomChartAssignmentFunction
    Inherits Common.CustomFunctions.IBaseCustomFunction

    Function Execute(ByVal aChartTypeShortDescription As String,
                     ByVal aContextKeyValues As List(Of Model.IChartContextKeyValue),
                     ByVal aAssignableToChart As Model.IAssignableToChart) As ChartAssignmentResults

  End Interface
End Namespace
