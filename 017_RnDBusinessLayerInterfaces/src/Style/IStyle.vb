' Declares lookups of a single style by visual style and property name, either in general or for a
' chart type identified by id and version. It also declares an update for that chart type that
' takes the new and old style.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Style
    Public Interface IStyle
        Function GetStyleDefDto(ByVal aVisualStyle As String, ByVal aPropertyName As String) As StyleDto

        Function GetChartTypeStyleDto(ByVal aChartType As Decimal, aChartTypeVersion As Decimal, ByVal aVisualStyle As String, ByVal aPropertyName As String) As StyleDto
        ''' <summary>
        ''' Returns only the property value as a String, not the whole StyleDto.
        ''' </summary>
        Function GetChartTypeStylePropertyValue(ByVal aChartType As Decimal, aChartTypeVersion As Decimal, ByVal aVisualStyle As String, ByVal aPropertyName As String) As String

        Sub UpdateChartTypeStyle(ByVal aNewStyle As StyleDto, ByVal aOldStyle As StyleDto, ByVal aChartType As Decimal, aChartTypeVersion As Decimal)

    End Interface
End Namespace
