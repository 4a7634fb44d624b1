' Contract for fetching the detail rows of one layout, selected by id and version.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Layout
    Public Interface ILayoutDetails


#Region "Methods"

        Function GetLayoutDetails(ByVal aId As Decimal, aVersion As Decimal) As List(Of LayoutDetailDTO)

#End Region

    End Interface
End Namespace
