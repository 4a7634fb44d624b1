' Builds a single visualization code string from several chart short descriptions.
Namespace CustomFunctionTypes
  Public Interface ICustomChartMergeVisualizationFunction
    Inherits Common.CustomFunctions.IBaseCustomFunction
    Function GetVisualizationCode(aChartShortDescriptions As List(Of String)) As String
  End Interface
End Namespace
