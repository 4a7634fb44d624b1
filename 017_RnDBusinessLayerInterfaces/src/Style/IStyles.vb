' Declares collection-level style operations keyed by visual style. They list styles, list the
' option strings for one property, list the styles of a chart type, and bulk-update from new and
' old style sets with an optional id and version.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Style
    Public Interface IStyles
        Function GetStyles(ByVal aVisualStyle As String) As IEnumerable(Of StyleDto)

        Function GetStyleOptions(ByVal aVisualStyle As String, ByVal aPropertyName As String) As List(Of String)
        Function GetChartTypeStyles(ByVal aVisualStyle As String, aChartTypeId As Decimal, aChartTypeVersion As Decimal) As IEnumerable(Of StyleDto)
        Sub Update(ByVal aNewStyles As IEnumerable(Of StyleDto), ByVal aOldStyles As IEnumerable(Of StyleDto), ByVal aId As Decimal?, ByVal aVersion As Decimal?)

    End Interface
End Namespace
