' Contract returning the attribute headers of one chart type version.
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IChartTypeAttributes

	Function GetHeaders(aChartTypeId As Decimal?, aChartTypeVersion As Decimal?) as IQueryable(Of AttributeDTO)

End Interface
