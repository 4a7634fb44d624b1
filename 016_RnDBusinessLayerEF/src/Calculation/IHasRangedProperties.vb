' For a parsed variable, returns a flag, an Antlr Interval and a template string.
Imports Antlr4.Runtime.Misc

Namespace Calculation
Public Interface IHasRangedProperties
    Function GetRangeAndTemplate(ByVal context As CalculationParser.VariableContext) As Tuple(Of Boolean, Interval, String)
End Interface
End Namespace
