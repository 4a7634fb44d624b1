' Custom report data function whose Execute returns a date.
Imports RnD.Model

Namespace CustomFunctionTypes
  Public Interface ICustomReportData
    Inherits Common.CustomFunctions.IBaseCustomFunction
    Function Execute() As Date
  End Interface
End Namespace
