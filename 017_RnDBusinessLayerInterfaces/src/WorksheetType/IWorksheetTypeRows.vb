' Returns the rows of one worksheet type version as an IQueryable, found by type id and version,
' and either may be Nothing.
Imports System.Web.Http.OData.Query
Imports System.Web.Http.OData
Imports RnD.BusinessLayer.Interfaces.Model

Namespace WorksheetType
    Public Interface IWorksheetTypeRows

        Function GetFullRelations(ByVal aWorksheetTypeId As Decimal?, ByVal aWorksheetTypeVersion As Decimal?) As IQueryable(Of WorksheetTypeRowFullDTO)
    End Interface
End Namespace
