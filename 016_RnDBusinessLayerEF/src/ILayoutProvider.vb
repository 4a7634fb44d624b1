''' <summary>
''' Lists the layouts of one layout type as DTOs.
''' </summary>
Public Interface ILayoutProvider
    Function GetLayoutsByType(ByVal aLayoutType As RnD.Common.Enums.LayoutType) As IEnumerable(Of LayoutForTaskPreferenceDTO)
End Interface
